' Holds the progress report of one task (counters, state, package number, timestamp, type and
' inner-user fields) plus an optional binary payload, and turns it into, or rebuilds it from, a
' line-based text body carried by HTTP or DEX requests and responses. The payload lives in a
' MemoryStream that WriteData appends to and that can be filled from a file or saved to one.
' ToResponse and ToRequest call ToContentStr, which writes one tag=value line per field, then a
' PayLoad line and the Base64 payload. DecodeFromResponse and DecodeFromRequest check the content
' type, parse that text with FromContentStr, and then require the carried ID to equal the parsed
' TaskID.
Imports ObleZa.Common.Server.Http
Imports ObleZa.Common.Server.DEX

Public Class KsPrgrResponse

#Region "Data/Constants"

    ''' <summary>
    ''' Labels outgoing messages and, compared case-insensitively, is the only content type the
    ''' decode methods accept.
    ''' </summary>
    Private Const cHTTPContentType As String = "xKsProgressResponse"
    ''' <summary>
    ''' FromContentStr matches these prefixes with StartsWith, so no tag may be a prefix of another.
    ''' A line "InnerTaskID=x" does not start with "TaskID=", so the two stay apart.
    ''' </summary>
    Private Const cTAGTASKID As String = "TaskID="
    Private Const cTAGPRGRCRNT As String = "PrgrCrnt="
    Private Const cTAGPRGRMAX As String = "PrgrMax="
    Private Const cTAGPRGRSTATE As String = "PrgrState="
    Private Const cTAGPACKNR As String = "DataPackNr="
    Private Const cTAGDATE As String = "StateDate="
    Private Const cTAGDATATYPE As String = "DataType="
    Private Const cTAGINNERUSER As String = "InnerUser="
    Private Const cTAGINNERTASKID As String = "InnerTaskID="
    ''' <summary>
    ''' Has no '=' and is compared whole. Everything after its line is read as one Base64 block.
    ''' </summary>
    Private Const cTAGPAYLOAD As String = "PayLoad"

    Private _TaskID As String = String.Empty
    Private _CrntPrgr As Integer = 0
    Private _MaxProgr As Integer = 100
    Private _PrgrState As KsPrgrStates = KsPrgrStates.Unknown
    Private _DataPackNr As Integer = 0
    ''' <summary>
    ''' Evaluated when each instance is created, in local time, so an unset StateDate is the
    ''' creation moment.
    ''' </summary>
    Private _StateDate As Date = Now
    ''' <summary>
    ''' Stays Nothing until the first write. HasData, both ReadData forms and MakeDataStr treat
    ''' Nothing as an empty payload.
    ''' </summary>
    Private _Data As IO.MemoryStream = Nothing
    Private _DataType As String = String.Empty
    Private _InnerUser As String = String.Empty
    Private _InnerTaskID As String = String.Empty
    ''' <summary>
    ''' While True, ToContentStr returns empty text but still reports success.
    ''' </summary>
    Private _IsSent As Boolean = False
#End Region
#Region "Con-/Destructor"
    Public Sub New()
    End Sub

    Public Sub New(ByVal TskID As String)
        Me.New()
        Me.TaskID = TskID
    End Sub

    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer)
        Me.New(TskID)
        Me.DataPackageNr = PackNr
    End Sub

    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer, ByVal PrgrCrnt As Integer, ByVal PrgrMax As Integer)
        Me.New(TskID, PackNr)
        Me.ProgressCurrent = PrgrCrnt
        Me.ProgressMax = PrgrMax
    End Sub

    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer, ByVal PrgrCrnt As Integer, ByVal PrgrMax As Integer, ByVal State As KsPrgrStates)
        Me.New(TskID, PackNr, PrgrCrnt, PrgrMax)
        Me.ProgressState = State
    End Sub
    ''' <summary>
    ''' xDta must not be Nothing. The one-argument WriteData reads its Length outside any Try, so
    ''' the exception leaves this constructor.
    ''' </summary>
    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer, ByVal PrgrCrnt As Integer, ByVal PrgrMax As Integer, ByVal State As KsPrgrStates, ByVal xDta As Byte())
        Me.New(TskID, PackNr, PrgrCrnt, PrgrMax, State)
        Me.WriteData(xDta)
    End Sub
    ''' <summary>
    ''' The Boolean result of the file read is dropped, so a missing or unreadable file leaves the
    ''' instance without a payload.
    ''' </summary>
    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer, ByVal PrgrCrnt As Integer, ByVal PrgrMax As Integer, ByVal State As KsPrgrStates, ByVal xDataFile As String)
        Me.New(TskID, PackNr, PrgrCrnt, PrgrMax, State)
        Me.ReadDataFromFile(xDataFile)
    End Sub

    ''' <summary>
    ''' ToPrgrData receives this instance after TaskID and package number are set, so anything it
    ''' assigns overrides those values.
    ''' </summary>
    Public Sub New(ByVal TskID As String, ByVal ErrObj As KsHttpErrObject, ByVal PackNr As Integer)
        Me.New(TskID, PackNr)
        If ErrObj IsNot Nothing Then
            ErrObj.ToPrgrData(Me)
        End If
    End Sub

    ''' <summary>
    ''' InnerUser and InnerTaskID are not copied and stay empty. In-memory data takes precedence,
    ''' and DataFile is read only when HasInternalData is False.
    ''' </summary>
    Public Sub New(ByVal CtrlItem As KsPrgrCtrlEntry)
        Me.New()
        If CtrlItem IsNot Nothing Then
            With CtrlItem
                Me.StateDate = .EntryDate
                Me.DataPackageNr = .EntryNr
                Me.ProgressCurrent = .ProgressCurrent
                Me.ProgressMax = .ProgressMax
                Me.TaskID = .TaskID
                Me.ProgressState = .TaskState
                Me.DataType = .DataType
                If .HasInternalData Then
                    Me.WriteData(.Data)
                ElseIf Not String.IsNullOrEmpty(.DataFile) Then
                    Me.ReadDataFromFile(.DataFile)
                End If
            End With
        End If
    End Sub
#End Region
#Region "Interface"
    ''' <summary>
    ''' Shared, so a caller can test an incoming message's type without an instance. It returns the
    ''' same value as HttpContentType.
    ''' </summary>
    Public Shared ReadOnly Property ContentType() As String
        Get
            Return cHTTPContentType
        End Get
    End Property

    Public ReadOnly Property HttpContentType() As String
        Get
            Return cHTTPContentType
        End Get
    End Property
    Public Property ProgressCurrent() As Integer
        Get
            Return _CrntPrgr
        End Get
        Set(ByVal value As Integer)
            _CrntPrgr = value
        End Set
    End Property

    Public Property ProgressMax() As Integer
        Get
            Return _MaxProgr
        End Get
        Set(ByVal value As Integer)
            _MaxProgr = value
        End Set
    End Property

    Public Property ProgressState() As KsPrgrStates
        Get
            Return _PrgrState
        End Get
        Set(ByVal value As KsPrgrStates)
            _PrgrState = value
        End Set
    End Property

    ''' <summary>
    ''' Negative numbers are clamped, so setting -5 stores 0.
    ''' </summary>
    Public Property DataPackageNr() As Integer
        Get
            Return _DataPackNr
        End Get
        Set(ByVal value As Integer)
            _DataPackNr = value
            If _DataPackNr < 0 Then
                _DataPackNr = 0
            End If
        End Set
    End Property

    Public Property StateDate() As Date
        Get
            Return _StateDate
        End Get
        Set(ByVal value As Date)
            _StateDate = value
        End Set
    End Property
    ''' <summary>
    ''' Concatenating with String.Empty turns Nothing into "" before trimming, so " T1 " is stored
    ''' as "T1". The decode methods compare the carried ID against this trimmed value.
    ''' </summary>
    Public Property TaskID() As String
        Get
            Return _TaskID
        End Get
        Set(ByVal value As String)
            _TaskID = (String.Empty & value).Trim
        End Set
    End Property
    Public Property IsSent() As Boolean
        Get
            Return _IsSent
        End Get
        Set(ByVal value As Boolean)
            _IsSent = value
        End Set
    End Property
    Public Property DataType() As String
        Get
            Return _DataType
        End Get
        Set(ByVal value As String)
            _DataType = (String.Empty & value).Trim
        End Set
    End Property
    Public Property InnerUser() As String
        Get
            Return _InnerUser
        End Get
        Set(ByVal value As String)
            _InnerUser = (String.Empty & value).Trim
        End Set
    End Property
    Public Property InnerTaskID() As String
        Get
            Return _InnerTaskID
        End Get
        Set(ByVal value As String)
            _InnerTaskID = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Replaces nothing: the whole array is appended to any existing payload.
    ''' </summary>
    Public Function WriteData(ByVal Data() As Byte) As Boolean
        Return Me.WriteData(Data, 0, Data.Length, False)
    End Function

    Public Function WriteData(ByVal Data() As Byte, ByVal OffSet As Integer, ByVal Length As Integer) As Boolean
        Return Me.WriteData(Data, OffSet, Length, False)
    End Function


    ''' <summary>
    ''' Appends Length bytes from Data(OffSet) to the payload. Clear disposes the old stream first.
    ''' Any exception, such as an out-of-range offset, returns False, possibly after Clear has
    ''' already discarded the old data.
    ''' </summary>
    Public Function WriteData(ByVal Data() As Byte, ByVal OffSet As Integer, ByVal Length As Integer, ByVal Clear As Boolean) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            If Clear Then
                If Me._Data IsNot Nothing Then
                    Me._Data.Dispose()
                    Me._Data = Nothing
                End If
            End If
            If Me._Data Is Nothing Then
                Me._Data = New IO.MemoryStream
            End If
            ' Writing always goes to the end, even after a read moved the position. The position
            ' is left at the end, so a following ReadData without Pos returns 0.
            Me._Data.Position = Me._Data.Length
            Me._Data.Write(Data, OffSet, Length)
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads from wherever the stream position currently is, because -1 means "do not seek".
    ''' </summary>
    Public Function ReadData(ByRef Buff() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Integer
        Return ReadData(Buff, Offset, Length, -1)
    End Function
    ''' <summary>
    ''' Returns the number of bytes read into Buff(Offset). It returns 0 when there is no payload,
    ''' at the end of the stream, or on any exception such as a Pos beyond what Integer positions
    ''' allow.
    ''' </summary>
    Public Function ReadData(ByRef Buff() As Byte, ByVal Offset As Integer, ByVal Length As Integer, ByVal Pos As Integer) As Integer
        'Fertig
        Try
            If Me._Data Is Nothing Then
                Return 0
            End If
            If Pos > -1 Then
                Me._Data.Position = Pos
            End If
            Return Me._Data.Read(Buff, Offset, Length)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Copies the whole payload regardless of the current position, and returns an empty array
    ''' rather than Nothing.
    ''' </summary>
    Public Function ReadData() As Byte()
        'Fertig
        Try
            If Me._Data Is Nothing Then
                Return New Byte() {}
            Else
                Return Me._Data.ToArray
            End If
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    Public Function HasData() As Boolean
        'Fertig
        Try
            If Me._Data IsNot Nothing Then
                Return Me._Data.Length > 0
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the payload with the file's bytes in 128 KiB chunks. A missing file returns False
    ''' and leaves the old payload untouched.
    ''' </summary>
    Public Function ReadDataFromFile(ByVal FileName As String) As Boolean
        Dim fs As IO.FileStream = Nothing
        Try
            Dim xRet As Boolean = True
            Dim fI As New IO.FileInfo(FileName)
            If Not fI.Exists Then
                Return False
            End If
            fs = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim xBuff(131071) As Byte
            Dim xRead As Integer = 0
            Dim bFirst As Boolean = True
            Do
                xRead = fs.Read(xBuff, 0, xBuff.Length)
                ' Only the first chunk passes Clear=True, so earlier data is dropped once and the
                ' later chunks append. An empty file therefore leaves an empty stream.
                If Me.WriteData(xBuff, 0, xRead, bFirst) Then
                    bFirst = False
                Else
                    xRet = False
                    Exit Do
                End If
            Loop While xRead >= xBuff.Length
            Return xRet
        Catch ex As Exception
            Return False
        Finally
            If fs IsNot Nothing Then
                Try
                    If fs.CanRead Or fs.CanWrite Then
                        fs.Close()
                    End If
                Finally
                    fs.Dispose()
                    fs = Nothing
                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' An existing file is truncated, or appended to when Append is True. A new file gets its
    ''' directory created first. The file is opened with FileShare.None, so other openers are
    ''' blocked until it is closed.
    ''' </summary>
    Public Function WriteDataToFile(ByVal FileName As String, ByVal Append As Boolean) As Boolean
        Dim fs As IO.FileStream = Nothing
        Try
            Dim fI As New IO.FileInfo(FileName)
            If fI.Exists Then
                If Not Append Then
                    fs = New IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
                Else
                    fs = New IO.FileStream(FileName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)
                End If
            Else
                If Not fI.Directory.Exists Then
                    fI.Directory.Create()
                End If
                fs = New IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
            End If
            ' With no payload the file is still created or truncated to empty, and True is
            ' returned.
            If Me._Data IsNot Nothing Then
                Dim xBuff(131071) As Byte
                Dim xRead As Integer = 0
                ' Rewinds so the whole payload is copied. The same chunk-size stop rule as
                ' ReadDataFromFile applies, and the stream position is left at the end.
                Me._Data.Position = 0
                Do
                    xRead = Me._Data.Read(xBuff, 0, xBuff.Length)
                    fs.Write(xBuff, 0, xRead)
                Loop While xRead >= xBuff.Length
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            If fs IsNot Nothing Then
                Try
                    If fs.CanWrite Then
                        Try
                            fs.Flush()
                        Finally
                            fs.Close()
                        End Try
                    End If
                Finally
                    fs.Dispose()
                    fs = Nothing
                End Try
            End If
        End Try
    End Function


    ''' <summary>
    ''' The parsed fields overwrite this instance before the ETag check, so a False result can still
    ''' leave the fields changed. Parse errors and missing headers end in the Catch and return
    ''' False.
    ''' </summary>
    Public Function DecodeFromResponse(ByVal Resp As KsHttpResponse) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            If Resp Is Nothing Then
                Return False
            End If
            If Not Resp.ContentType.ToUpper.Equals(cHTTPContentType.ToUpper) Then
                Return False
            End If
            If Not Me.FromContentStr(Resp.ContentISO8859_1) Then
                Return False
            End If
            ' The ETag header must equal the TaskID just parsed from the body. ToResponse sets
            ' exactly this pair.
            If Not Resp.Headers(KsHttpHeaderFields.RspETag).Equals(Me.TaskID) Then
                Return False
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DEX form of the same check, using DataType, DataIso8859 and RequestID in place of the HTTP
    ''' content type, body and ETag.
    ''' </summary>
    Public Function DecodeFromResponse(ByVal Resp As KsDexResponse) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            If Resp Is Nothing Then
                Return False
            End If
            If Not Resp.DataType.ToUpper.Equals(cHTTPContentType.ToUpper) Then
                Return False
            End If
            If Not Me.FromContentStr(Resp.DataIso8859) Then
                Return False
            End If
            If Not Resp.RequestID.Equals(Me.TaskID) Then
                Return False
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Request form of the HTTP decode, with the same three checks in the same order.
    ''' </summary>
    Public Function DecodeFromRequest(ByVal Reqst As KsHttpRequest) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            If Reqst Is Nothing Then
                Return False
            End If
            If Not Reqst.ContentType.ToUpper.Equals(cHTTPContentType.ToUpper) Then
                Return False
            End If
            If Not Me.FromContentStr(Reqst.ContentISO8859_1) Then
                Return False
            End If
            If Not Reqst.Headers(KsHttpHeaderFields.RspETag).Equals(Me.TaskID) Then
                Return False
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DecodeFromRequest(ByVal Reqst As KsDexRequest) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            If Reqst Is Nothing Then
                Return False
            End If
            If Not Reqst.DataType.ToUpper.Equals(cHTTPContentType.ToUpper) Then
                Return False
            End If
            If Not Me.FromContentStr(Reqst.DataIso8859) Then
                Return False
            End If
            If Not Reqst.RequestID.Equals(Me.TaskID) Then
                Return False
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the response if Resp is Nothing, which is why it is ByRef. On success the body and
    ''' type are filled, ETag is set to TaskID, and the status is 200.
    ''' </summary>
    Public Function ToResponse(ByRef Resp As KsHttpResponse) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            Dim bOk As Boolean
            If Resp Is Nothing Then
                Resp = New KsHttpResponse
            End If
            Resp.ContentISO8859_1 = Me.ToContentStr(bOk)
            Resp.ContentType = Me.HttpContentType
            ' If serialization failed, the body and type are blanked and status 500 is set. When
            ' IsSent is True, bOk stays True, so the response goes out with an empty body and
            ' status 200.
            If Not bOk Then
                Resp.ContentISO8859_1 = String.Empty
                Resp.ContentType = String.Empty
                Resp.StatusCode = 500
                Resp.StatusMsg = "Internal Error"
                btRet = False
            Else
                Resp.Headers(KsHttpHeaderFields.RspETag) = Me.TaskID
                Resp.StatusCode = 200
                Resp.StatusMsg = "OK"
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same as ToResponse for a request, without any status fields. Failure only blanks the body
    ''' and type.
    ''' </summary>
    Public Function ToRequest(ByRef Resp As KsHttpRequest) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            Dim bOk As Boolean
            If Resp Is Nothing Then
                Resp = New KsHttpRequest
            End If
            Resp.ContentISO8859_1 = Me.ToContentStr(bOk)
            Resp.ContentType = Me.HttpContentType
            If Not bOk Then
                Resp.ContentISO8859_1 = String.Empty
                Resp.ContentType = String.Empty
                btRet = False
            Else
                Resp.Headers(KsHttpHeaderFields.RspETag) = Me.TaskID
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DEX response form. RequestID carries TaskID in place of the ETag, and
    ''' ReturnCode/ReturnMessage are set to 1/"OK" on success or 105/"Internal Error" on failure.
    ''' </summary>
    Public Function ToResponse(ByRef Resp As KsDexResponse) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            Dim bOk As Boolean
            If Resp Is Nothing Then
                Resp = New KsDexResponse
            End If
            Resp.DataIso8859 = Me.ToContentStr(bOk)
            Resp.DataType = Me.HttpContentType
            If Not bOk Then
                Resp.DataType = String.Empty
                Resp.DataType = String.Empty
                Resp.ReturnCode = 105
                Resp.ReturnMessage = "Internal Error"
                btRet = False
            Else
                Resp.RequestID = Me.TaskID
                Resp.ReturnCode = 1
                Resp.ReturnMessage = "OK"
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' DEX request form. RequestID carries TaskID, and on failure only DataType is blanked.
    ''' </summary>
    Public Function ToRequest(ByRef Resp As KsDexRequest) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            Dim bOk As Boolean
            If Resp Is Nothing Then
                Resp = New KsDexRequest
            End If
            Resp.DataIso8859 = Me.ToContentStr(bOk)
            Resp.DataType = Me.HttpContentType
            If Not bOk Then
                Resp.DataType = String.Empty
                Resp.DataType = String.Empty
                btRet = False
            Else
                Resp.RequestID = Me.TaskID
            End If
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds lines such as "TaskID=T1", "PrgrCrnt=40", "PrgrMax=100", then "PayLoad" and the
    ''' Base64 payload with no trailing newline. The order matches no requirement of FromContentStr,
    ''' which accepts lines in any order.
    ''' </summary>
    Private Function ToContentStr(ByRef IsOk As Boolean) As String
        'Fertig
        Try
            Dim xRet As String = String.Empty
            IsOk = True
            Dim sb As New Text.StringBuilder
            sb.AppendLine(cTAGTASKID & Me.TaskID)
            sb.AppendLine(cTAGPRGRCRNT & Me.ProgressCurrent.ToString)
            sb.AppendLine(cTAGPRGRMAX & Me.ProgressMax.ToString)
            ' The enum is written as its integer value, so both sides must use the same
            ' KsPrgrStates numbering.
            sb.AppendLine(cTAGPRGRSTATE & CInt(Me.ProgressState).ToString)
            sb.AppendLine(cTAGPACKNR & Me.DataPackageNr.ToString)
            ' ToBinary keeps the Date's Kind along with its ticks, and FromBinary restores both.
            sb.AppendLine(cTAGDATE & Me.StateDate.ToBinary.ToString)
            sb.AppendLine(cTAGDATATYPE & Me.DataType)
            sb.AppendLine(cTAGINNERUSER & Me.InnerUser)
            sb.AppendLine(cTAGINNERTASKID & Me.InnerTaskID)
            sb.AppendLine(cTAGPAYLOAD)
            sb.Append(Me.MakeDataStr(IsOk))
            ' Either a payload encoding failure or IsSent yields empty text. Only the former
            ' clears IsOk.
            If Not IsOk Or Me._IsSent Then
                xRet = String.Empty
            Else
                xRet = sb.ToString
            End If

            Return xRet
        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Reads line by line and sets each recognised field through its property, so trimming and
    ''' clamping apply. Unknown or empty lines are skipped, and absent tags keep their current
    ''' values. A parse error returns False with the earlier fields already changed.
    ''' </summary>
    Private Function FromContentStr(ByVal Content As String) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            Dim sr As New IO.StringReader(Content)
            Dim s As String = Nothing
            Do
                s = sr.ReadLine
                If Not String.IsNullOrEmpty(s) Then
                    ' Select Case True runs the first case whose test holds, so the order of these
                    ' StartsWith checks decides which tag wins.
                    Select Case True
                        Case s.StartsWith(cTAGDATE)
                            Me.StateDate = Date.FromBinary(Long.Parse(s.Substring(cTAGDATE.Length)))
                        Case s.StartsWith(cTAGPACKNR)
                            Me.DataPackageNr = Integer.Parse(s.Substring(cTAGPACKNR.Length))
                        ' Consumes the rest of the text as the payload. The next ReadLine then
                        ' returns Nothing and ends the loop. An empty remainder keeps the existing
                        ' payload.
                        Case s.Equals(cTAGPAYLOAD)
                            s = sr.ReadToEnd
                            If Not String.IsNullOrEmpty(s) Then
                                btRet = Me.DataFromStr(s)
                            End If
                        Case s.StartsWith(cTAGPRGRCRNT)
                            Me.ProgressCurrent = Integer.Parse(s.Substring(cTAGPRGRCRNT.Length))
                        Case s.StartsWith(cTAGPRGRMAX)
                            Me.ProgressMax = Integer.Parse(s.Substring(cTAGPRGRMAX.Length))
                        Case s.StartsWith(cTAGPRGRSTATE)
                            Me.ProgressState = CType(Integer.Parse(s.Substring(cTAGPRGRSTATE.Length)), KsPrgrStates)
                        Case s.StartsWith(cTAGTASKID)
                            Me.TaskID = s.Substring(cTAGTASKID.Length)
                        Case s.StartsWith(cTAGDATATYPE)
                            Me.DataType = s.Substring(cTAGDATATYPE.Length)
                        Case s.StartsWith(cTAGINNERUSER)
                            Me.InnerUser = s.Substring(cTAGINNERUSER.Length)
                        Case s.StartsWith(cTAGINNERTASKID)
                            Me.InnerTaskID = s.Substring(cTAGINNERTASKID.Length)
                        Case Else
                    End Select
                End If
            Loop While s IsNot Nothing
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Encodes the whole payload as Base64, for example bytes 1, 2, 3 become "AQID". No payload
    ''' gives an empty string with IsOk still True.
    ''' </summary>
    Private Function MakeDataStr(ByRef IsOk As Boolean) As String
        'Fertig
        Try
            IsOk = True
            If Me._Data IsNot Nothing Then
                Return Convert.ToBase64String(Me._Data.ToArray)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Disposes the old payload before decoding, so invalid Base64 returns False and leaves _Data
    ''' as Nothing, making HasData False.
    ''' </summary>
    Private Function DataFromStr(ByVal Data As String) As Boolean
        'Fertig
        Try
            Dim btRet As Boolean = True
            If Me._Data IsNot Nothing Then
                Me._Data.Dispose()
                Me._Data = Nothing
            End If
            Dim xD() As Byte = Convert.FromBase64String(Data)
            Me._Data = New IO.MemoryStream
            Me._Data.Write(xD, 0, xD.Length)
            Return btRet
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Class
