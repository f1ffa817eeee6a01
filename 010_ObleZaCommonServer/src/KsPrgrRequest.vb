Imports ObleZa.Common.Utility
Imports System.IO
Imports System.Text
Imports ObleZa.Common.GlobalData

''' <summary>
''' One progress message. It is encoded as "Tag=value" lines, followed by a "PayLoad" line and the
''' Base64 text of the data stream.
''' </summary>
Public Class KsPrgrRequest

    Public Sub New()

    End Sub

    Public Sub New(ByVal TskID As String)
        MyBase.New()
        Me.TaskID = TskID
    End Sub

    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer)
        MyBase.New()
        Me.TaskID = TskID
        Me.DataPackageNr = PackNr
    End Sub

    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer, ByVal xDta As Byte())
        MyBase.New()
        Me.TaskID = TskID
        Me.DataPackageNr = PackNr
        ' Data.Length is read outside the Try of the four-argument overload, so a Nothing array
        ' throws here instead of returning False.
        Call Me.WriteData(xDta)
    End Sub

    Public Sub New(ByVal TskID As String, ByVal PackNr As Integer, ByVal xDataFile As String)
        MyBase.New()
        Me.TaskID = TskID
        Me.DataPackageNr = PackNr
        ' The Boolean result is dropped, so the object is still built when the file is missing or
        ' cannot be read.
        Call Me.ReadDataFromFile(xDataFile)
    End Sub

    Public Sub New(ByVal TskID As String, ByVal ErrObj As KsHttpErrObject, ByVal PackNr As Integer)
        MyBase.New()
        Me.TaskID = TskID
        Me.DataPackageNr = PackNr
        ' With ErrObj Nothing, only TaskID and DataPackageNr are set.
        If (ErrObj IsNot Nothing) Then
            Call ErrObj.ToPrgrData(Me)
        End If
    End Sub

    Private Const cHTTPContentType As String = "xKsProgressRequest"

    ''' <summary>
    ''' Each tag opens its own line and is matched with StartsWith. Field values must not contain
    ''' line breaks, because one line holds one field.
    ''' </summary>
    Private Const cTAGTASKID As String = "TaskID="
    Private Const cTAGDATAPACKNR As String = "DataPackNr="
    Private Const cTAGLASTPACKNR As String = "LastPackNr="
    Private Const cTAGSENDDATA As String = "SendData="
    Private Const cTAGABORTREQ As String = "AbortReq="
    Private Const cTAGDATATYPE As String = "DataType="
    Private Const cTAGINNERUSER As String = "InnerUser="
    Private Const cTAGINNERTASKID As String = "InnerTaskID="
    ''' <summary>
    ''' This tag has no "=" and is matched with Equals. All text after its line is taken as the
    ''' payload, so it must be written last.
    ''' </summary>
    Private Const cTAGPAYLOAD As String = "PayLoad"


    Private _IsSendingData As Boolean = False
    Private _DataPackNr As Integer = 0
    Private _LastPackNr As Integer = 0
    Private _TaskID As String = String.Empty
    Private _Abort As Boolean = False
    Private _Data As MemoryStream = Nothing

    Private _DataType As String = String.Empty
    Private _InnerUser As String = String.Empty
    Private _InnerTaskID As String = String.Empty

    ''' <summary>The HTTP content type to be used for this data type ("xKsProgressRequest")</summary>
    Public ReadOnly Property HttpContentType() As String
        Get
            Return cHTTPContentType
        End Get
    End Property

    Public Shared ReadOnly Property ContentType() As String
        Get
            ' The shared form lets callers check a content type without building an instance.
            Return cHTTPContentType
        End Get
    End Property

    ''' <summary>Number of the next or last package, depending on whether used in the response or in the next request</summary>
    Public Property DataPackageNr() As Integer
        Get
            Return _DataPackNr
        End Get
        Set(ByVal value As Integer)
            _DataPackNr = value
            ' Negative package numbers are stored as 0, for example -3 becomes 0.
            If (_DataPackNr < 0) Then _DataPackNr = 0
        End Set
    End Property

    Public Property LastPackageNr() As Integer
        Get
            Return _LastPackNr
        End Get
        Set(ByVal value As Integer)
            If (value < 0) Then
                _LastPackNr = 0
            Else
                _LastPackNr = value
            End If
        End Set
    End Property

    Public Property IsDataSending() As Boolean
        Get
            Return Me._IsSendingData
        End Get
        Set(ByVal value As Boolean)
            Me._IsSendingData = value
        End Set
    End Property

    Public Property AbortTask() As Boolean
        Get
            Return Me._Abort
        End Get
        Set(ByVal value As Boolean)
            Me._Abort = value
        End Set
    End Property

    Public Property TaskID() As String
        Get
            Return Me._TaskID
        End Get
        Set(ByVal Value As String)
            ' Concatenating with String.Empty turns Nothing into "", so TaskID is never Nothing.
            ' Example: " 42 " becomes "42".
            Me._TaskID = (String.Empty & Value).Trim
        End Set
    End Property

    Public Property DataType() As String
        Get
            Return Me._DataType
        End Get
        Set(ByVal Value As String)
            Me._DataType = (String.Empty & Value).Trim
        End Set
    End Property

    Public Property InnerUser() As String
        Get
            Return Me._InnerUser
        End Get
        Set(ByVal Value As String)
            Me._InnerUser = (String.Empty & Value).Trim
        End Set
    End Property

    Public Property InnerTaskID() As String
        Get
            Return Me._InnerTaskID
        End Get
        Set(ByVal Value As String)
            Me._InnerTaskID = (String.Empty & Value).Trim
        End Set
    End Property

    ''' <summary>Writes Data to the data stream</summary>
    ''' <param name="Data">The bytes to be written</param>
    ''' <returns>True if bytes were successfully written to the data stream, false otherwise</returns>
    Public Function WriteData(ByVal Data As Byte()) As Boolean
        Return Me.WriteData(Data, 0, Data.Length, False)
    End Function

    ''' <summary>Writes a sequence of bytes to the data stream</summary>
    ''' <param name="Data">The bytes to be written</param>
    ''' <param name="OffSet">Starting position within the Data byte array</param>
    ''' <param name="Length">Number of bytes to be written to the data stream</param>
    ''' <returns>True if the bytes were successfully written to the stream, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function WriteData(ByVal Data As Byte(), ByVal OffSet As Integer, ByVal Length As Integer) As Boolean
        Return Me.WriteData(Data, OffSet, Length, False)
    End Function

    ''' <summary>Writes a sequence of bytes to the data stream, maybe by clearing data beforehand</summary>
    ''' <param name="Data">The bytes to be written</param>
    ''' <param name="OffSet">Starting position within the Data byte array</param>
    ''' <param name="Length">Number of bytes to be written to the data stream</param>
    ''' <param name="Clear">If true, all entries in the data stream will be deleted before writing the data to the stream</param>
    ''' <returns>True if the bytes were successfully written to the stream, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function WriteData(ByVal Data As Byte(), ByVal OffSet As Integer, ByVal Length As Integer, ByVal Clear As Boolean) As Boolean
        Try
            Dim xRC As Boolean = True
            ' With Clear set, the old stream is disposed and a fresh empty one is created below.
            If (Clear) Then
                If (Me._Data IsNot Nothing) Then
                    Me._Data.Dispose()
                    Me._Data = Nothing
                End If
            End If
            If (Me._Data Is Nothing) Then
                Me._Data = New MemoryStream
            End If
            ' Moving to the end makes every write append, even after a read has moved Position.
            Me._Data.Position = Me._Data.Length
            Me._Data.Write(Data, OffSet, Length)
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>Reads available data from the data stream</summary>
    ''' <param name="Buff">Data buffer to read the bytes into</param>
    ''' <param name="Offset">Starting position within the data buffer</param>
    ''' <param name="Length">Number of bytes to be read from the data stream</param>
    ''' <returns>Number of bytes that actually have been read from the stream</returns>
    Public Function ReadData(ByRef Buff As Byte(), ByVal Offset As Integer, ByVal Length As Integer) As Integer
        Return Me.ReadData(Buff, Offset, Length, -1)
    End Function

    ''' <summary>Reads available data from the data stream</summary>
    ''' <param name="Buff">Data buffer to read the bytes into</param>
    ''' <param name="Offset">Starting position within the data buffer</param>
    ''' <param name="Length">Number of bytes to be read from the data stream</param>
    ''' <param name="Pos">Data stream position to read from. If less than 0, data is read from actual stream position</param>
    ''' <returns>Number of bytes that actually have been read from the stream</returns>
    Public Function ReadData(ByRef Buff As Byte(), ByVal Offset As Integer, ByVal Length As Integer, ByVal Pos As Integer) As Integer
        Try
            If (Me._Data Is Nothing) Then
                Return 0
            Else
                ' After WriteData, Position sits at the end, so a read with Pos -1 straight after
                ' writing returns 0. Pass 0 to read from the start.
                If (Pos > -1) Then Me._Data.Position = Pos
                Return Me._Data.Read(Buff, Offset, Length)
            End If
        Catch e As Exception
            Return 0
        End Try
    End Function


    ''' <summary>Reads the whole array of bytes stored in the data stream</summary>
    ''' <returns>The data stream as a byte array</returns>
    Public Function ReadData() As Byte()
        Try
            If (Me._Data Is Nothing) Then
                Return New Byte() {}
            Else
                ' ToArray returns the whole content regardless of Position.
                Return Me._Data.ToArray
            End If
        Catch e As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>Checks, whether in the data stream any bytes are stored or not</summary>
    ''' <returns>True if the data stream contains any bytes, false otherwise</returns>
    Public Function HasData() As Boolean
        Try
            If (Me._Data IsNot Nothing) Then
                Return Me._Data.Length > 0
            Else
                Return False
            End If
        Catch e As Exception
            Return False
        End Try
    End Function


    ''' <summary>Empties the data stream and reads in the bytes from the given file</summary>
    ''' <param name="FileName">File to read the data from</param>
    ''' <returns>True if the bytes could be successfully read from the file, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function ReadDataFromFile(ByVal FileName As String) As Boolean
        Dim xRC As Boolean = True
        Dim myFS As FileStream = Nothing
        Try
            Dim xFInfo As New FileInfo(FileName)
            ' A missing file returns False before the stream is touched, so the existing data is
            ' kept.
            If Not (xFInfo.Exists) Then
                xRC = False
                Exit Function
            End If
            myFS = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' The upper bound is 131071, so the buffer holds 131072 bytes.
            Dim xBuff(131071) As Byte
            Dim xCnt As Integer = 0
            Dim xFirst As Boolean = True
            Do
                ' Only the first chunk is written with Clear, which replaces the old data. Later
                ' chunks append. The loop stops on a short read. Example: a 300000-byte file is
                ' read as 131072, 131072 and 37856 bytes. An empty file leaves an empty stream.
                xCnt = myFS.Read(xBuff, 0, xBuff.Length)
                If (Me.WriteData(xBuff, 0, xCnt, xFirst)) Then
                    xFirst = False
                Else
                    xRC = False
                    Exit Do
                End If
            Loop Until (xCnt < xBuff.Length)
        Catch e As Exception
            xRC = False
        Finally
            If (myFS IsNot Nothing) Then
                Try
                    ' Close is only called on a stream that is still open. Dispose runs in every
                    ' case.
                    If (myFS.CanRead Or myFS.CanWrite) Then
                        myFS.Close()
                    End If
                Finally
                    myFS.Dispose()
                    myFS = Nothing
                End Try
            End If
        End Try
        Return xRC
    End Function

    ''' <summary>Write the whole content of the data stream to the specified file</summary>
    ''' <param name="FileName">The file, where the data stream should be stored in</param>
    ''' <param name="Append">If true, data is added to an existing file. If false, the given file will be overwritten.</param>
    ''' <returns>True if data has been successfully be written to the file, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function WriteDataToFile(ByVal FileName As String, ByVal Append As Boolean) As Boolean
        Dim xRC As Boolean = True
        Dim myFS As FileStream = Nothing
        Try
            Dim xFInfo As New FileInfo(FileName)
            ' For an existing file, FileMode.Create truncates it and FileMode.Append adds to its
            ' end. For a missing file, the directory is created before the file.
            If (xFInfo.Exists) Then
                If Not (Append) Then
                    myFS = New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.None)
                Else
                    myFS = New FileStream(FileName, FileMode.Append, FileAccess.Write, FileShare.None)
                End If
            Else
                If Not (xFInfo.Directory.Exists) Then
                    xFInfo.Directory.Create()
                End If
                myFS = New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.None)
            End If
            ' With no data, the file is still created, or truncated to zero length when Append is
            ' False.
            If (Me._Data IsNot Nothing) Then
                ' Reading starts at 0 so the whole stream is written. Afterwards Position is left
                ' at the end.
                Me._Data.Position = 0
                Dim xBuff(131071) As Byte
                Dim xLen As Integer = 0
                Do
                    xLen = Me._Data.Read(xBuff, 0, xBuff.Length)
                    myFS.Write(xBuff, 0, xLen)
                Loop Until (xLen < xBuff.Length)
            End If
        Catch e As Exception
            xRC = False
        Finally
            If (myFS IsNot Nothing) Then
                Try
                    ' Flush is only attempted while the stream is still writable. Close runs even
                    ' if Flush throws.
                    If (myFS.CanWrite) Then
                        Try
                            myFS.Flush()
                        Finally
                            myFS.Close()
                        End Try
                    End If
                Finally
                    myFS.Dispose()
                    myFS = Nothing
                End Try
            End If
        End Try
        Return xRC
    End Function

    ''' <summary>Reads the data from a http response object with the appropriate content type</summary>
    ''' <param name="Resp">The http response object which contains the data</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function DecodeFromResponse(ByVal Resp As Http.KsHttpResponse) As Boolean
        Try
            Dim xRC As Boolean = True
            If (Resp Is Nothing) Then
                xRC = False
                Exit Function
            End If
            ' The content type is compared case-insensitively. A Nothing content type throws and
            ' gives False.
            If Not (Resp.ContentType.ToUpper.Equals(cHTTPContentType.ToUpper)) Then
                xRC = False
                Exit Function
            End If
            ' Fields and payload are overwritten before the ETag check. On a mismatch False is
            ' returned, but the object already holds the decoded values.
            If Not (Me.FromContentStr(Resp.ContentISO8859_1)) Then
                xRC = False
                Exit Function
            End If
            ' The ETag header must equal the TaskID parsed from the body.
            If Not (Resp(Http.KsHttpHeaderFields.RspETag).Equals(Me.TaskID)) Then
                xRC = False
                Exit Function
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>Reads the data from a Data Exchange response object with the appropriate content type</summary>
    ''' <param name="Resp">The DEX response object which contains the data</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function DecodeFromResponse(ByVal Resp As DEX.KsDexResponse) As Boolean
        Try
            Dim xRC As Boolean = True
            If (Resp Is Nothing) Then
                xRC = False
                Exit Function
            End If
            If Not (Resp.DataType.ToUpper.Equals(cHTTPContentType.ToUpper)) Then
                xRC = False
                Exit Function
            End If
            If Not (Me.FromContentStr(Resp.DataIso8859)) Then
                xRC = False
                Exit Function
            End If
            ' Data Exchange messages carry the task ID in RequestID instead of an ETag header.
            If Not (Resp.RequestID.Equals(Me.TaskID)) Then
                xRC = False
                Exit Function
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>Reads the data from a http request object with the appropriate content type</summary>
    ''' <param name="Reqst">The http request object which contains the data</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function DecodeFromRequest(ByVal Reqst As Http.KsHttpRequest) As Boolean
        Try
            Dim xRC As Boolean = True
            If (Reqst Is Nothing) Then
                xRC = False
                Exit Function
            End If
            If Not (Reqst.ContentType.ToUpper.Equals(cHTTPContentType.ToUpper)) Then
                xRC = False
                Exit Function
            End If
            If Not (Me.FromContentStr(Reqst.ContentISO8859_1)) Then
                xRC = False
                Exit Function
            End If
            If Not (Reqst.Headers(Http.KsHttpHeaderFields.RspETag).Equals(Me.TaskID)) Then
                xRC = False
                Exit Function
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function


    ''' <summary>Reads the data from a Data Exchange request object with the appropriate content type</summary>
    ''' <param name="Reqst">The DEX request object which contains the data</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function DecodeFromRequest(ByVal Reqst As DEX.KsDexRequest) As Boolean
        Try
            Dim xRC As Boolean = True
            If (Reqst Is Nothing) Then
                xRC = False
                Exit Function
            End If
            If Not (Reqst.DataType.ToUpper.Equals(cHTTPContentType.ToUpper)) Then
                xRC = False
                Exit Function
            End If
            If Not (Me.FromContentStr(Reqst.DataIso8859)) Then
                xRC = False
                Exit Function
            End If
            If Not (Reqst.RequestID.Equals(Me.TaskID)) Then
                xRC = False
                Exit Function
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>Encodes the PrgrRequest object to the given http response</summary>
    ''' <param name="Resp">To be used to return the PrgrReq object</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function ToResponse(ByRef Resp As Http.KsHttpResponse) As Boolean
        Try
            Dim xRC As Boolean = True
            Dim xOK As Boolean
            ' Resp is ByRef, so when it is Nothing the caller receives the newly created response.
            If (Resp Is Nothing) Then Resp = New Http.KsHttpResponse
            Resp.ContentISO8859_1 = Me.ToContentStr(xOK)
            Resp.ContentType = Me.HttpContentType
            ' On an encoding failure the body and type are cleared, and status 500 "Internal
            ' Error" is set.
            If Not (xOK) Then
                Resp.ContentISO8859_1 = String.Empty
                Resp.ContentType = String.Empty
                Resp.StatusCode = 500
                Resp.StatusMsg = "Internal Error"
                xRC = False
            Else
                Resp(Http.KsHttpHeaderFields.RspETag) = Me.TaskID
                Resp.StatusCode = 200
                Resp.StatusMsg = "OK"
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>Encodes the PrgrRequest object to the given http request object</summary>
    ''' <param name="Resp">To be used to return the PrgrReq object</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function ToRequest(ByRef Resp As Http.KsHttpRequest) As Boolean
        Try
            Dim xRC As Boolean = True
            Dim xOK As Boolean
            If (Resp Is Nothing) Then Resp = New Http.KsHttpRequest
            Resp.ContentISO8859_1 = Me.ToContentStr(xOK)
            Resp.ContentType = Me.HttpContentType
            If Not (xOK) Then
                Resp.ContentISO8859_1 = String.Empty
                Resp.ContentType = String.Empty
                xRC = False
            Else
                Resp.Headers(Http.KsHttpHeaderFields.RspETag) = Me.TaskID
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>Encodes the PrgrRequest object to the given dex response object</summary>
    ''' <param name="Resp">To be used to return the PrgrReq object</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function ToResponse(ByRef Resp As DEX.KsDexResponse) As Boolean
        Try
            Dim xRC As Boolean = True
            Dim xOK As Boolean
            If (Resp Is Nothing) Then Resp = New DEX.KsDexResponse
            Resp.DataIso8859 = Me.ToContentStr(xOK)
            Resp.DataType = Me.HttpContentType
            ' ToContentStr already returned an empty string when xOK is False, so DataIso8859 is
            ' empty here.
            If Not (xOK) Then
                Resp.DataType = String.Empty
                Resp.DataType = String.Empty
                ' Failure is reported with ReturnCode 105 and success with ReturnCode 1.
                Resp.ReturnCode = 105
                Resp.ReturnMessage = "Internal Error"
                xRC = False
            Else
                Resp.RequestID = Me.TaskID
                Resp.ReturnCode = 1
                Resp.ReturnMessage = "OK"
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>Encodes the PrgrRequest object to the given dex request object</summary>
    ''' <param name="Resp">To be used to return the PrgrReq object</param>
    ''' <returns>True, if the operation succeeded, false otherwise</returns>
    Public Function ToRequest(ByRef Resp As DEX.KsDexRequest) As Boolean
        Try
            Dim xRC As Boolean = True
            Dim xOK As Boolean
            If (Resp Is Nothing) Then Resp = New DEX.KsDexRequest
            Resp.DataIso8859 = Me.ToContentStr(xOK)
            Resp.DataType = Me.HttpContentType
            If Not (xOK) Then
                Resp.DataType = String.Empty
                Resp.DataType = String.Empty
                xRC = False
            Else
                Resp.RequestID = Me.TaskID
            End If
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Example output: "TaskID=A1", "DataPackNr=2", "LastPackNr=5", "SendData=1", "AbortReq=0",
    ''' "DataType=", "InnerUser=", "InnerTaskID=", "PayLoad", then the Base64 text. AppendLine uses
    ''' Environment.NewLine, and StringReader.ReadLine accepts it.
    ''' </summary>
    Private Function ToContentStr(ByRef IsOk As Boolean) As String
        Try
            ToContentStr = String.Empty
            IsOk = True
            Dim xSB As New System.Text.StringBuilder
            Call xSB.AppendLine(cTAGTASKID & TaskID)
            Call xSB.AppendLine(cTAGDATAPACKNR & DataPackageNr.ToString())
            Call xSB.AppendLine(cTAGLASTPACKNR & LastPackageNr.ToString())
            If (Me.IsDataSending) Then
                ' These literals must match cTAGSENDDATA and cTAGABORTREQ, because the parser only
                ' treats a value of exactly "1" as True.
                Call xSB.AppendLine("SendData=1")
            Else
                Call xSB.AppendLine("SendData=0")
            End If
            If (Me.AbortTask) Then
                Call xSB.AppendLine("AbortReq=1")
            Else
                Call xSB.AppendLine("AbortReq=0")
            End If
            Call xSB.AppendLine(cTAGDATATYPE & Me.DataType)
            Call xSB.AppendLine(cTAGINNERUSER & Me.InnerUser)
            Call xSB.AppendLine(cTAGINNERTASKID & Me.InnerTaskID)
            Call xSB.AppendLine(cTAGPAYLOAD)
            ' The payload gets no trailing line break, and FromContentStr reads it with ReadToEnd.
            ' An empty stream gives an empty payload.
            Call xSB.Append(Me.MakeDataStr(IsOk))
            If Not (IsOk) Then
                ToContentStr = String.Empty
            Else
                ToContentStr = xSB.ToString
            End If
        Catch e As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Unknown and empty lines are ignored. Missing tags keep the current values. A failed
    ''' Integer.Parse returns False, but lines parsed before it stay applied. Without a PayLoad line
    ''' the result is True and the data is kept.
    ''' </summary>
    Private Function FromContentStr(ByVal Content As String) As Boolean
        Try
            FromContentStr = True
            Dim xSR As New StringReader(Content)
            Dim xLine As String = Nothing
            Do
                xLine = xSR.ReadLine
                If Not (String.IsNullOrEmpty(xLine)) Then
                    Select Case (True)
                        Case (xLine.StartsWith(cTAGDATAPACKNR))
                            Me.DataPackageNr = Integer.Parse(xLine.Substring(cTAGDATAPACKNR.Length))
                        Case (xLine.StartsWith(cTAGLASTPACKNR))
                            Me.LastPackageNr = Integer.Parse(xLine.Substring(cTAGLASTPACKNR.Length))
                        Case (xLine.Equals(cTAGPAYLOAD))
                            ' Everything after the PayLoad line is payload, so tag lines placed
                            ' after it are not parsed. An empty payload leaves the existing data
                            ' untouched.
                            xLine = xSR.ReadToEnd
                            If Not (String.IsNullOrEmpty(xLine)) Then
                                FromContentStr = Me.DataFromStr(xLine)
                            End If

                        Case (xLine.StartsWith(cTAGSENDDATA))
                            Me.IsDataSending = xLine.Substring(cTAGSENDDATA.Length).Equals("1")
                        Case (xLine.StartsWith(cTAGABORTREQ))
                            Me.AbortTask = xLine.Substring(cTAGABORTREQ.Length).Equals("1")
                        Case (xLine.StartsWith(cTAGTASKID))
                            Me.TaskID = xLine.Substring(cTAGTASKID.Length)
                        Case (xLine.StartsWith(cTAGDATATYPE))
                            Me.DataType = xLine.Substring(cTAGDATATYPE.Length)
                        Case (xLine.StartsWith(cTAGINNERUSER))
                            Me.InnerUser = xLine.Substring(cTAGINNERUSER.Length)
                        Case (xLine.StartsWith(cTAGINNERTASKID))
                            Me.InnerTaskID = xLine.Substring(cTAGINNERTASKID.Length)
                    End Select
                End If
            Loop Until (xLine Is Nothing)
        Catch e As Exception
            Return False
        End Try
    End Function

    Private Function MakeDataStr(ByRef IsOk As Boolean) As String
        Try
            IsOk = True
            If (Me._Data IsNot Nothing) Then
                ' Base64 grows by a factor of 4/3. Example: 3 bytes become 4 characters, and
                ' 131072 bytes become 174764 characters.
                Return Convert.ToBase64String(Me._Data.ToArray)
            Else
                Return String.Empty
            End If
        Catch e As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function

    Private Function DataFromStr(ByVal Data As String) As Boolean
        Try
            DataFromStr = True
            ' The old stream is disposed before decoding. If the text is not valid Base64,
            ' FromBase64String throws, _Data stays Nothing and False is returned.
            If (Me._Data IsNot Nothing) Then
                Me._Data.Dispose()
                Me._Data = Nothing
            End If
            Dim xBuff As Byte() = Convert.FromBase64String(Data)
            Me._Data = New MemoryStream
            ' After this write, Position is at the end of the stream.
            Me._Data.Write(xBuff, 0, xBuff.Length)
        Catch e As Exception
            Return False
        End Try
    End Function

End Class
