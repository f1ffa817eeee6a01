' Carries the details of one received HTTP request (method, endpoints, agent, URI, protocol,
' receive time, content type and length, return code and message, machine ID) plus a byte payload
' held in a MemoryStream. GetDataFromRequest fills it from a KsHttpRequest, taking either the
' payload alone or the whole raw request. ToTrnspDataStr writes the fields as "Name:value" lines,
' ending with a Base64 data line, and FromTrnspDataStr reads such text back through the property
' setters. SetToTransportContainer and GetFromTransportContainer move that text, UTF-8 encoded, in
' and out of a KsDataTrnspContainer.
#Region "Imports"

Imports ObleZa.Common20.Text.Conversion

#End Region 
Namespace Data.Http
Public Class KsHttpRequestFwdTranspItem
#Region "Private Constants"

    ''' <summary>
    ''' Seven fraction digits give full tick resolution, so a receive time written and parsed back
    ''' keeps its exact ticks, e.g. "20240102030405" followed by seven digits.
    ''' </summary>
    Private Const cFmtDte As String = "yyyyMMddHHmmssfffffff"
    ''' <summary>
    ''' Content type stamped on a transport container by SetToTransportContainer.
    ''' </summary>
    Private Const cPrmFwdCntType As String = "KsHttpReqFwd"
    ''' <summary>
    ''' "Method:" cannot match a "MethodID:" line, because the character after "Method" is ":" in
    ''' one and "I" in the other, so the Select in FromTrnspDataStr tells them apart whatever the
    ''' case order.
    ''' </summary>
    Private Const cNmeMethod As String = "Method:"
    Private Const cNmeMethodID As String = "MethodID:"
    Private Const cNmeContType As String = "ContType:"
    Private Const cNmeEpLoc As String = "EpLoc:"
    Private Const cNmeEpRem As String = "EpRem:"
    Private Const cNmeRecDte As String = "RecDte:"
    Private Const cNmeRetCode As String = "RetCode:"
    Private Const cNmeRetMsg As String = "RetMsg:"
    Private Const cNmeMachineID As String = "MachineID:"
    Private Const cNmeContLength As String = "ContLength:"
    Private Const cNmeAgent As String = "Agent:"
    Private Const cNmeData As String = "Data:"
    Private Const cNmeURI As String = "URI:"
    Private Const cNmeProt As String = "Protocoll:"

#End Region
#Region "Private Fields"

    Private _CI As Globalization.CultureInfo
    Private _Method As String
    Private _MethodID As KsHttpMethods
    Private _ContType As String
    Private _EpLoc As String
    Private _EpRem As String
    Private _RecDte As Date
    Private _MachineID As String
    Private _ContLength As Integer
    Private _Agent As String
    Private _RetCode As Integer
    Private _RetMsg As String
    Private _Data As IO.MemoryStream
    Private _Uri As String
    Private _Protocoll As String

#End Region
#Region "Constructor"

#End Region
#Region "Public Properties"

    ''' <summary>
    ''' Fixed tag written to a transport container's ContentType.
    ''' </summary>
    ReadOnly Property MyType As String
        Get
            Return cPrmFwdCntType
        End Get
    End Property

    Property Protocoll As String
        Get
            Return _Protocoll
        End Get
        Set(value As String)
            ' Concatenating with String.Empty turns Nothing into "" before Trim, so a setter never
            ' throws on Nothing and never stores Nothing; the same pattern is used by every string
            ' setter here.
            _Protocoll = (String.Empty & value).Trim
        End Set
    End Property

    Property UserAgent As String
        Get
            Return _Agent
        End Get
        Set(value As String)
            _Agent = (String.Empty & value).Trim
        End Set
    End Property

    Property MethodStr As String
        Get
            ' Falls back to the upper-cased enum name when no method text was set, so MethodStr
            ' always yields something.
            If String.IsNullOrEmpty(_Method) Then
                Return _MethodID.ToString.ToUpper
            Else
                Return _Method
            End If
        End Get
        Set(value As String)
            _Method = (String.Empty & value).Trim
        End Set
    End Property

    Property MethodID As KsHttpMethods
        Get
            Return _MethodID
        End Get
        Set(value As KsHttpMethods)
            _MethodID = value
        End Set
    End Property

    Property ContentType As String
        Get
            Return _ContType
        End Get
        Set(value As String)
            _ContType = (String.Empty & value).Trim
        End Set
    End Property

    Property ContLength As Integer
        Get
            Return _ContLength
        End Get
        Set(value As Integer)
            ' Negative lengths are clamped, e.g. -5 is stored as 0.
            If value < 0 Then
                value = 0
            End If
            _ContLength = value
        End Set
    End Property

    Property EndpointRemote As String
        Get
            Return _EpRem
        End Get
        Set(value As String)
            _EpRem = (String.Empty & value).Trim
        End Set
    End Property

    Property EndpointLocal As String
        Get
            Return _EpLoc
        End Get
        Set(value As String)
            _EpLoc = (String.Empty & value).Trim
        End Set
    End Property

    Property URI As String
        Get
            Return _Uri
        End Get
        Set(value As String)
            _Uri = (String.Empty & value).Trim
        End Set
    End Property

    Property ReceiveDate As Date
        Get
            Return _RecDte
        End Get
        Set(value As Date)
            ' Normalizes to UTC: a Local time is converted, while an Unspecified time (as
            ' Date.ParseExact returns) keeps its ticks and is only relabeled Utc, so 10:00
            ' Unspecified stays 10:00.
            Select Case value.Kind
                Case DateTimeKind.Local
                    value = value.ToUniversalTime
                Case DateTimeKind.Unspecified
                    value = New Date(value.Ticks, DateTimeKind.Utc)
            End Select
            _RecDte = value
        End Set
    End Property

    Property ReturnCode As Integer
        Get
            Return _RetCode
        End Get
        Set(value As Integer)
            _RetCode = value
        End Set
    End Property

    Property ReturnMessage As String
        Get
            Return _RetMsg
        End Get
        Set(value As String)
            _RetMsg = (String.Empty & value).Trim
        End Set
    End Property

    Property MachineID As String
        Get
            Return _MachineID
        End Get
        Set(value As String)
            _MachineID = (String.Empty & value).Trim
        End Set
    End Property

#End Region
#Region "Set & Get Data"

    'Adds Data
    Function AddData(Buffer As Byte(), ResetContent As Boolean) _
    As Boolean
        Return AddData(Buffer, 0, Buffer.Length, ResetContent)
    End Function

    Function AddData(Buffer As Byte(), Offset As Integer, Count As Integer, _
    ResetContent As Boolean) As Boolean
        Try
            AddData = True
            ' Resetting replaces the stream; without it, Write goes to the current Position, which
            ' appends after earlier writes but overwrites if a read moved Position back.
            If ResetContent Then
                _Data.Dispose()
                _Data = New IO.MemoryStream
            End If
            ' A Nothing buffer writes nothing and still returns True, after any reset has already
            ' emptied the data.
            If Buffer Is Nothing = False Then
                _Data.Write(Buffer, Offset, Count)
            End If
        Catch ex As Exception
            AddData = False
        End Try
    End Function

    'Get Data
    Function GetData() As Byte()
        Try
            ' ToArray returns the whole content regardless of Position.
            GetData = _Data.ToArray
        Catch ex As Exception
            GetData = New Byte() {}
        End Try
    End Function

    Function GetData(ByRef Buffer As Byte(), Offset As Integer, Count As Integer, FromStart As Boolean) As Integer
        Try
            ' Without FromStart, reading continues from the current Position; right after AddData
            ' that is the end of the stream, so Read returns 0.
            If FromStart Then
                _Data.Position = 0
            End If
            ' Returns the number of bytes read, which can be fewer than Count near the end; any
            ' exception yields 0.
            GetData = _Data.Read(Buffer, Offset, Count)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Function GetData(ByRef Buffer As Byte(), FromStart As Boolean) As Integer
        Try
            If FromStart Then
                _Data.Position = 0
            End If
            GetData = _Data.Read(Buffer, 0, Buffer.Length)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Function GetDataFromRequest(Request As KsHttpRequest) As Boolean
        Return GetDataFromRequest(Request, False)
    End Function

    Function GetDataFromRequest(Request As KsHttpRequest, FullRequest As Boolean) As Boolean
        Try
            GetDataFromRequest = True
            If Request Is Nothing Then
                Return False
            End If
            EndpointLocal = Request.EndpointLocal
            EndpointRemote = Request.EndpointRemote
            MethodID = Request.Method
            UserAgent = Request.CtrlUsedProgram
            URI = Request.CtrlUri
            ReceiveDate = Request.TraceTransmEnd
            If Request.CtrlUseSSL = True Then
                Protocoll = "HTTPS"
            Else
                Protocoll = "HTTP"
            End If
            If FullRequest Then
                ' Marker content type showing that the data is the full raw request rather than
                ' just the payload.
                Me.ContentType = "KsHttpRequestComplete"
                Dim tMem As New IO.MemoryStream
                ' Copies the raw request in 10240-byte chunks, stopping at the first read that
                ' does not fill the buffer, e.g. 25000 bytes are read as 10240, 10240 and 4520.
                Request.GenerateRawData(False, True)
                Dim Buffer(10239) As Byte
                Dim tLen As Integer = 0
                Do
                    Request.GetData(Buffer, 0L, Buffer.Length, tLen)
                    tMem.Write(Buffer, 0, tLen)
                Loop While tLen >= Buffer.Length
                Me.ContLength = CInt(tMem.Length)
                Me.AddData(tMem.ToArray, True)
            Else
                Me.ContentType = Request.ContentType
                Me.ContLength = Request.ContentLenI32
                ' With no payload the existing data is left untouched rather than cleared.
                If Request.ContentLenI32 > 0 Then
                    Dim tDta() As Byte = Nothing
                    Request.GetPayLoad(tDta)
                    Me.AddData(tDta, True)
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Function ToTrnspDataStr(ByRef IsOk As Boolean) As String
        Try
            IsOk = True
            Dim tB As New System.Text.StringBuilder
            tB.AppendLine(cNmeMethodID & CInt(MethodID).ToString)
            ' Writes the raw _Method rather than MethodStr, so an unset method text stays empty in
            ' the output and does not come back as the enum name.
            tB.AppendLine(cNmeMethod & _Method)
            tB.AppendLine(cNmeEpLoc & EndpointLocal)
            tB.AppendLine(cNmeEpRem & EndpointRemote)
            tB.AppendLine(cNmeMachineID & MachineID)
            tB.AppendLine(cNmeAgent & UserAgent)
            tB.AppendLine(cNmeRecDte & ReceiveDate.ToString(cFmtDte))
            tB.AppendLine(cNmeContType & ContentType)
            tB.AppendLine(cNmeContLength & ContLength.ToString)
            tB.AppendLine(cNmeRetCode & ReturnCode.ToString)
            tB.AppendLine(cNmeRetMsg & ReturnMessage)
            tB.AppendLine(cNmeURI & URI)
            tB.AppendLine(cNmeProt & Protocoll)
            ' Appended without a line break as the last line; ToBase64String produces no line
            ' breaks, so the whole payload fits on one line.
            tB.Append(cNmeData & Convert.ToBase64String(Me.GetData))
            Return tB.ToString
        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function

    Function FromTrnspDataStr(Data As String) As Boolean
        Try
            FromTrnspDataStr = True
            ' Lines are read until ReadLine returns Nothing; empty lines and lines with no known
            ' prefix are skipped, and repeated prefixes let the last one win.
            Dim tR As New IO.StringReader(Data)
            Dim tLi As String = Nothing
            Do
                tLi = tR.ReadLine
                If String.IsNullOrEmpty(tLi) = False Then
                    Select Case True
                        Case tLi.StartsWith(cNmeAgent)
                            Me.UserAgent = tLi.Substring(cNmeAgent.Length)
                        Case tLi.StartsWith(cNmeContLength)
                            ' Numeric values are trimmed before Integer.Parse; a parse failure
                            ' jumps to the Catch and returns False, keeping the fields already set
                            ' from earlier lines.
                            Me.ContLength = Integer.Parse(tLi.Substring(cNmeContLength.Length).Trim)
                        Case tLi.StartsWith(cNmeContType)
                            Me.ContentType = tLi.Substring(cNmeContType.Length)
                        Case tLi.StartsWith(cNmeData)
                            ' The payload replaces any existing data rather than being appended.
                            Me.AddData(Convert.FromBase64String(tLi.Substring(cNmeData.Length)), True)
                        Case tLi.StartsWith(cNmeEpLoc)
                            Me.EndpointLocal = tLi.Substring(cNmeEpLoc.Length)
                        Case tLi.StartsWith(cNmeEpRem)
                            Me.EndpointRemote = tLi.Substring(cNmeEpRem.Length)
                        Case tLi.StartsWith(cNmeMachineID)
                            Me.MachineID = tLi.Substring(cNmeMachineID.Length)
                        Case tLi.StartsWith(cNmeMethod)
                            Me.MethodStr = tLi.Substring(cNmeMethod.Length)
                        Case tLi.StartsWith(cNmeMethodID)
                            Me.MethodID = CType(Integer.Parse(tLi.Substring(cNmeMethodID.Length).Trim), KsHttpMethods)
                        Case tLi.StartsWith(cNmeRecDte)
                            ' The parsed date comes back Unspecified and is relabeled UTC by the
                            ' ReceiveDate setter, matching the UTC value that was written.
                            Me.ReceiveDate = Date.ParseExact(tLi.Substring(cNmeRecDte.Length), cFmtDte, _CI)
                        Case tLi.StartsWith(cNmeRetCode)
                            Me.ReturnCode = Integer.Parse(tLi.Substring(cNmeRetCode.Length).Trim)
                        Case tLi.StartsWith(cNmeRetMsg)
                            Me.ReturnMessage = tLi.Substring(cNmeRetMsg.Length)
                        Case tLi.StartsWith(cNmeURI)
                            Me.URI = tLi.Substring(cNmeURI.Length)
                        Case tLi.StartsWith(cNmeProt)
                            Me.Protocoll = tLi.Substring(cNmeProt.Length)
                    End Select
                End If
            Loop Until tLi Is Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    Function SetToTransportContainer(ByRef TransCont As Common20.Transport.KsDataTrnspContainer) As Boolean
        Try
            SetToTransportContainer = True
            ' Being ByRef, a Nothing container is replaced by a new one that the caller receives.
            If TransCont Is Nothing Then
                TransCont = New Common20.Transport.KsDataTrnspContainer
            End If
            Dim tIsOk As Boolean = False
            Dim tAry() As Byte = New System.Text.UTF8Encoding().GetBytes(Me.ToTrnspDataStr(tIsOk))
            ' On a serialization failure the container is left unchanged, not cleared.
            If tIsOk = False Then
                Return False
            End If
            ' Clears the container before writing, then stamps it with MyType so the receiver can
            ' recognise this format.
            TransCont.ClearData()
            TransCont.ContentType = Me.MyType
            TransCont.AddData(tAry, True)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Function GetFromTransportContainer(TransCont As Common20.Transport.KsDataTrnspContainer) As Boolean
        Try
            GetFromTransportContainer = True
            If TransCont Is Nothing Then
                Return False
            End If
            ' The container's ContentType is not checked; whatever bytes it holds are decoded as
            ' UTF-8 and parsed, and the result of FromTrnspDataStr is returned.
            Dim tAry() As Byte = TransCont.GetDataArray
            Return FromTrnspDataStr(New System.Text.UTF8Encoding().GetString(tAry))
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Class
End Namespace
