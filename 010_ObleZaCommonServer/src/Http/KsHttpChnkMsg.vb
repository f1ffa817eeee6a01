Namespace Http

    ''' <summary>
    ''' Message a server sends in a chunk with the extension "KsMSG": the chunk data is the
    ''' message text, UTF-8 coded.
    ''' </summary>
    Public Class KsHttpChnkMsg

        Private _Message As String = String.Empty

        Public ReadOnly Property Message() As String
            Get
                Return _Message
            End Get
        End Property

        ''' <summary>False when the data is empty or no valid UTF-8.</summary>
        Public Function FromData(ByVal Data As Byte()) As Boolean
            Try
                If Data Is Nothing OrElse Data.Length = 0 Then Return False
                _Message = New System.Text.UTF8Encoding(False, True).GetString(Data)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
