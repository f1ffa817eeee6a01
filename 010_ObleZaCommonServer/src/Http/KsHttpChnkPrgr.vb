Namespace Http

    ''' <summary>
    ''' One progress record carried in a chunk extension: "Min,Max,Val,Base64(UTF-8 Message)",
    ''' an empty record is written as ",,,". Same record format as ObleZa.Net's chunk progress.
    ''' </summary>
    Public Structure KsHttpChnkPrgr
        Private _Min As Long
        Private _Max As Long
        Private _Val As Long
        Private _Msg As String
        Private _IsEmpty As Boolean

        Public ReadOnly Property MinI32() As Integer
            Get
                Return CInt(Math.Max(Math.Min(_Min, Integer.MaxValue), Integer.MinValue))
            End Get
        End Property

        Public ReadOnly Property MaxI32() As Integer
            Get
                Return CInt(Math.Max(Math.Min(_Max, Integer.MaxValue), Integer.MinValue))
            End Get
        End Property

        Public ReadOnly Property ValI32() As Integer
            Get
                Return CInt(Math.Max(Math.Min(_Val, Integer.MaxValue), Integer.MinValue))
            End Get
        End Property

        Public ReadOnly Property Message() As String
            Get
                Return String.Empty & _Msg
            End Get
        End Property

        Public Property IsEmpty() As Boolean
            Get
                Return _IsEmpty
            End Get
            Set(ByVal value As Boolean)
                _IsEmpty = value
            End Set
        End Property

        Public Function ToData() As String
            If _IsEmpty Then Return ",,,"
            Return _Min.ToString & "," & _Max.ToString & "," & _Val.ToString & "," & _
                   Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(Message))
        End Function

        Public Function FromData(ByVal Data As String) As Boolean
            Try
                Dim DatArr() As String = Data.Split(","c)
                _Min = 0 : _Max = 0 : _Val = 0 : _Msg = String.Empty
                _IsEmpty = DatArr(0).Length = 0 And DatArr(1).Length = 0 And DatArr(2).Length = 0 And DatArr(3).Length = 0
                If _IsEmpty Then Return True
                Long.TryParse(DatArr(0), _Min)
                Long.TryParse(DatArr(1), _Max)
                Long.TryParse(DatArr(2), _Val)
                Try
                    _Msg = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(DatArr(3)))
                Catch ex As Exception
                    _Msg = String.Empty
                End Try
                Return True
            Catch ex As Exception
                _IsEmpty = True
                Return False
            End Try
        End Function
    End Structure

    ''' <summary>
    ''' Chunk extension with up to three progress records and a data type:
    ''' "KsPROGR=" + Base64(UTF-8 "rec0;rec1;rec2;KsDTYPE:type").
    ''' </summary>
    Public Class KsHttpPrgrChnk
        Public Const cMyType As String = "KsPROGR="
        Private Const cDtaTypTokken As String = "KsDTYPE:"
        Private _Prgs(2) As KsHttpChnkPrgr
        Private _DataType As String = String.Empty

        Public Sub New()
            For I As Integer = 0 To 2
                _Prgs(I).IsEmpty = True
            Next
        End Sub

        Public ReadOnly Property Item(ByVal Index As Integer) As KsHttpChnkPrgr
            Get
                If Index < 0 Or Index > 2 Then Return New KsHttpChnkPrgr With {.IsEmpty = True}
                Return _Prgs(Index)
            End Get
        End Property

        Public ReadOnly Property DataType() As String
            Get
                Return _DataType
            End Get
        End Property

        Public Function ToData() As String
            Dim Dat As String = _Prgs(0).ToData & ";" & _Prgs(1).ToData & ";" & _Prgs(2).ToData & ";" & cDtaTypTokken & _DataType
            Return cMyType & Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(Dat))
        End Function

        Public Function FromData(ByVal Data As String) As Boolean
            Try
                If String.IsNullOrEmpty(Data) OrElse Not Data.StartsWith(cMyType) Then Return False
                Dim DatArr() As String = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data.Substring(cMyType.Length))).Split(";"c)
                For I As Integer = 0 To 2
                    _Prgs(I).IsEmpty = True
                Next
                _DataType = String.Empty
                For I As Integer = 0 To DatArr.Length - 1
                    If DatArr(I).StartsWith(cDtaTypTokken) Then
                        _DataType = DatArr(I).Substring(cDtaTypTokken.Length).Trim
                    ElseIf I <= 2 Then
                        If Not _Prgs(I).FromData(DatArr(I)) Then _Prgs(I).IsEmpty = True
                    End If
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    Public Class KsHttpChnkPrgsEventArgs : Inherits EventArgs
        Private _Prgr As KsHttpChnkPrgr
        Private _Index As Integer

        Public Sub New(ByVal Idx As Integer, ByVal xPrgr As KsHttpChnkPrgr)
            _Index = Idx
            _Prgr = xPrgr
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return _Index
            End Get
        End Property

        Public ReadOnly Property Progress() As KsHttpChnkPrgr
            Get
                Return _Prgr
            End Get
        End Property

        ''' <summary>Set by a handler to stop the receive.</summary>
        Public Property Abort() As Boolean
    End Class

    Public Class KsHttpChnkCrntDataEventArgs : Inherits EventArgs
        Private _Data As Byte()
        Private _DataType As String

        Public Sub New(ByVal Data As Byte(), ByVal xDataType As String)
            _Data = Data
            _DataType = (String.Empty & xDataType).Trim
        End Sub

        Public ReadOnly Property Data() As Byte()
            Get
                Return _Data
            End Get
        End Property

        Public ReadOnly Property DataType() As String
            Get
                Return _DataType
            End Get
        End Property

        ''' <summary>Set by a handler to stop the receive.</summary>
        Public Property Abort() As Boolean
    End Class

End Namespace
