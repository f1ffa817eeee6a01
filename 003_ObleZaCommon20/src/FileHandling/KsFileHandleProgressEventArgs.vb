' Reports progress as a current and a maximum Long, with optional action text, and also offers
' both values scaled down to fit an Integer. Both constructors clamp negative inputs to 0 before
' they compute the scaling factor from the maximum.
Namespace FileHandling
Public Class KsFileHandleProgressEventArgs

    Inherits EventArgs

    Private _Crnt As Long
    Private _Max As Long
    Private _Fkt As Long = 1
    Private _Action As String = String.Empty


    Public Sub New(ByVal Crnt As Long, ByVal Max As Long)

        If Crnt < 0 Then
            _Crnt = 0
        Else
            _Crnt = Crnt
        End If

        If Max < 0 Then
            _Max = 0
        Else
            _Max = Max
        End If

        _Fkt = CalcFkt()

    End Sub


    Public Sub New(ByVal Crnt As Long, ByVal Max As Long, ByVal Actn As String)

        If Crnt < 0 Then
            _Crnt = 0
        Else
            _Crnt = Crnt
        End If

        If Max < 0 Then
            _Max = 0
        Else
            _Max = Max
        End If

        ' Nothing or padded text becomes a trimmed string, so Action is never Nothing.
        _Action = (String.Empty & Actn).Trim

        _Fkt = CalcFkt()

    End Sub


    ''' <summary>
    ''' Uses the same factor as ValMax, so the ratio between the two values is kept.
    ''' </summary>
    Public ReadOnly Property ValCrnt As Integer
        Get
            Return CInt(_Crnt \ _Fkt)
        End Get
    End Property


    Public ReadOnly Property ValMax As Integer
        Get
            Return CInt(_Max \ _Fkt)
        End Get
    End Property


    Public ReadOnly Property LongValCrnt As Long
        Get
            Return _Crnt
        End Get
    End Property


    Public ReadOnly Property LongValMax As Long
        Get
            Return _Max
        End Get
    End Property


    Public ReadOnly Property Action As String
        Get
            Return _Action
        End Get
    End Property


    Private Function CalcFkt() As Long

        If _Max <= Integer.MaxValue Then Return 1

        Dim Fkt As Long

        ' Example: _Max = 5,000,000,000 gives 5,000,000,000 \ 2,147,483,647 + 1 = 3, so ValMax =
        ' 1,666,666,666, which fits in an Integer.
        Fkt = _Max \ Integer.MaxValue + 1

        Return Fkt

    End Function

End Class
End Namespace
