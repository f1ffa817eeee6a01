Imports System.IO
Imports System.Text

Namespace DEX2

    ''' <summary>
    ''' Base of the DEX/2 transmission objects. A transmission is a block of lines:
    ''' "$$Dx2Start$$", "Dx2Type:&lt;type&gt;", the header lines of KsDx2TransmHeaders, "§§Dx2End§§".
    ''' The derived class writes its block in GetDataToSend and reads it in SetReceivedData;
    ''' received text is collected by AddReceivedData until the end marker has come.
    ''' </summary>
    Public MustInherit Class KsDx2DataTransmissionBase

        Private ReadOnly _Dx2Type As String
        Private _RecData As New StringBuilder
        Private _IsComplete As Boolean = False
        Private _FormatErr As Boolean = False
        Private _MustAnswer As Boolean = False
        Private _RemoteEndpoint As String = String.Empty
        Private _SenderSoftware As String = String.Empty

        Protected Sub New(ByVal Dx2Type As String)
            _Dx2Type = Dx2Type
        End Sub

        Protected MustOverride Function GetDataToSend(ByRef Data As String) As Boolean
        Protected MustOverride Function SetReceivedData(ByRef Data As String) As Boolean

        Public ReadOnly Property Dx2Datatype() As String
            Get
                Return _Dx2Type
            End Get
        End Property

        Public Property IsComplete() As Boolean
            Get
                Return _IsComplete
            End Get
            Set(ByVal value As Boolean)
                _IsComplete = value
            End Set
        End Property

        Public Property FormatErr() As Boolean
            Get
                Return _FormatErr
            End Get
            Set(ByVal value As Boolean)
                _FormatErr = value
            End Set
        End Property

        Public Property MustAnswer() As Boolean
            Get
                Return _MustAnswer
            End Get
            Set(ByVal value As Boolean)
                _MustAnswer = value
            End Set
        End Property

        ''' <summary>Endpoint of the other side; kept locally, not transmitted.</summary>
        Public Property RemoteEndpoint() As String
            Get
                Return _RemoteEndpoint
            End Get
            Set(ByVal value As String)
                _RemoteEndpoint = String.Empty & value
            End Set
        End Property

        Public Property SenderSoftware() As String
            Get
                Return _SenderSoftware
            End Get
            Set(ByVal value As String)
                _SenderSoftware = String.Empty & value
            End Set
        End Property

        Public Function ToSendData(ByRef SendData As String) As Boolean
            Return GetDataToSend(SendData)
        End Function

        ''' <summary>Writes the transmission UTF-8 coded into the stream and rewinds it.</summary>
        Public Function ToSendData(ByVal SendData As MemoryStream) As Boolean
            Try
                Dim Data As String = String.Empty
                If Not GetDataToSend(Data) Then Return False
                Dim Buf As Byte() = New UTF8Encoding().GetBytes(Data)
                SendData.Write(Buf, 0, Buf.Length)
                SendData.Position = 0
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Collects received text. Returns False on a format error or when the transmission is of
        ''' another type; True otherwise. IsComplete is set once the whole block was read.
        ''' </summary>
        Public Function AddReceivedData(ByVal Data As String) As Boolean
            Try
                If _FormatErr Then Return False
                _RecData.Append(Data)
                Dim Txt As String = _RecData.ToString
                If Txt.Length >= KsDx2TransmHeaders.cHdrTransmStart.Length AndAlso Not Txt.StartsWith(KsDx2TransmHeaders.cHdrTransmStart) Then
                    _FormatErr = True
                    Return False
                End If
                If Txt.IndexOf(KsDx2TransmHeaders.cHdrTransmEnd) < 0 Then Return True

                Dim TypeOk As Boolean = False
                Dim Sr As New StringReader(Txt)
                Dim Line As String = Sr.ReadLine
                Do While Not Line Is Nothing
                    If Line.StartsWith(KsDx2TransmHeaders.cHdrDexType) Then
                        TypeOk = Line.Substring(KsDx2TransmHeaders.cHdrDexType.Length).Trim.Equals(_Dx2Type)
                    ElseIf Line.StartsWith(KsDx2TransmHeaders.cHdrSoftWare) Then
                        _SenderSoftware = FromB64(Line.Substring(KsDx2TransmHeaders.cHdrSoftWare.Length))
                    ElseIf Line.StartsWith(KsDx2TransmHeaders.cHdrMustAnswer) Then
                        _MustAnswer = Line.Substring(KsDx2TransmHeaders.cHdrMustAnswer.Length).Trim.Equals("1")
                    End If
                    Line = Sr.ReadLine
                Loop
                If Not TypeOk Then
                    _FormatErr = True
                    Return False
                End If
                If Not SetReceivedData(Txt) Then Return False
                _IsComplete = True
                Return True
            Catch ex As Exception
                _FormatErr = True
                Return False
            End Try
        End Function

        ''' <summary>Start marker, type, sender and answer flag: the lines every transmission begins with.</summary>
        Protected Sub AppendHeader(ByVal Sb As StringBuilder)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrTransmStart)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrDexType & _Dx2Type)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrSoftWare & ToB64(_SenderSoftware))
            Sb.AppendLine(KsDx2TransmHeaders.cHdrMustAnswer & If(_MustAnswer, "1", "0"))
        End Sub

        Protected Shared Function ToB64(ByVal Value As String) As String
            Return Convert.ToBase64String(New UnicodeEncoding().GetBytes(String.Empty & Value))
        End Function

        Protected Shared Function FromB64(ByVal Value As String) As String
            Return New UnicodeEncoding().GetString(Convert.FromBase64String(Value.Trim))
        End Function

        ''' <summary>Value of the first line that begins with Key, Nothing if there is none.</summary>
        Protected Shared Function GetValue(ByVal Data As String, ByVal Key As String) As String
            Dim Sr As New StringReader(Data)
            Dim Line As String = Sr.ReadLine
            Do While Not Line Is Nothing
                If Line.StartsWith(Key) Then Return Line.Substring(Key.Length)
                Line = Sr.ReadLine
            Loop
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Common part of request and response: task, content part (with its position in the whole
    ''' data) and content coding. With a CryptionObj the content is sent encoded, with a check
    ''' value ("CryptChk:") to detect a changed content; without, it is sent as Base64 of UTF-8.
    ''' </summary>
    Public MustInherit Class KsDx2ContentTransmission
        Inherits KsDx2DataTransmissionBase

        Private _IsDecoded As Boolean = False
        Private _IsCryptFailed As Boolean = False

        Protected Sub New(ByVal Dx2Type As String, ByVal CrptObj As IKsDx2CryptionInterf)
            MyBase.New(Dx2Type)
            CryptionObj = CrptObj
        End Sub

        Public Property TaskID As String = String.Empty
        Public Property ContentData As String = String.Empty
        Public Property ContentDataType As String = String.Empty
        Public Property DataPosStart As ULong = 0
        Public Property DataPosEnd As ULong = 0
        Public Property DataComplete As Boolean = False
        Public Property IsCrypted As Boolean = False
        Public Property CryptionObj As IKsDx2CryptionInterf = Nothing

        Public ReadOnly Property IsDecoded() As Boolean
            Get
                Return _IsDecoded
            End Get
        End Property

        Public ReadOnly Property IsCryptFailed() As Boolean
            Get
                Return _IsCryptFailed
            End Get
        End Property

        Public ReadOnly Property IsFormatErr() As Boolean
            Get
                Return FormatErr
            End Get
        End Property

        ''' <summary>Lines of the derived transmission, written after the content lines.</summary>
        Protected Overridable Sub AppendOwnLines(ByVal Sb As StringBuilder)
        End Sub

        ''' <summary>Reads the lines of the derived transmission.</summary>
        Protected Overridable Sub ReadOwnLines(ByVal Data As String)
        End Sub

        Protected Overrides Function GetDataToSend(ByRef Data As String) As Boolean
            Try
                Dim Sb As New StringBuilder
                AppendHeader(Sb)
                Sb.AppendLine(KsDx2TransmHeaders.cHdrTasKID & TaskID)
                Sb.AppendLine(KsDx2TransmHeaders.cHdrCententType & ContentDataType)
                Sb.AppendLine(KsDx2TransmHeaders.cHdrDataStart & DataPosStart.ToString)
                Sb.AppendLine(KsDx2TransmHeaders.cHdrDataEnd & DataPosEnd.ToString)
                Sb.AppendLine(KsDx2TransmHeaders.cHdrDataTransmCmpl & If(DataComplete, "1", "0"))
                IsCrypted = Not CryptionObj Is Nothing
                If IsCrypted Then
                    Dim Enc As String = String.Empty
                    CryptionObj.Clear(True, False)
                    If Not (CryptionObj.AddDataToEncode(ContentData, False) AndAlso CryptionObj.DataEncode AndAlso CryptionObj.GetEncodedData(Enc, True)) Then Return False
                    Sb.AppendLine(KsDx2TransmHeaders.cHdrContent & Enc)
                    Sb.AppendLine(KsDx2TransmHeaders.cHdrCryptChk & CryptionObj.GetCodeChkData(ContentData))
                Else
                    Sb.AppendLine(KsDx2TransmHeaders.cHdrContent & Convert.ToBase64String(New UTF8Encoding().GetBytes(ContentData)))
                End If
                Sb.AppendLine(KsDx2TransmHeaders.cHdrIsCrypted & If(IsCrypted, "1", "0"))
                AppendOwnLines(Sb)
                Sb.AppendLine(KsDx2TransmHeaders.cHdrTransmEnd)
                Data = Sb.ToString
                Return True
            Catch ex As Exception
                Data = String.Empty
                Return False
            End Try
        End Function

        Protected Overrides Function SetReceivedData(ByRef Data As String) As Boolean
            Try
                _IsDecoded = False
                _IsCryptFailed = False
                TaskID = (String.Empty & GetValue(Data, KsDx2TransmHeaders.cHdrTasKID)).Trim
                ContentDataType = (String.Empty & GetValue(Data, KsDx2TransmHeaders.cHdrCententType)).Trim
                DataPosStart = ULong.Parse(GetValue(Data, KsDx2TransmHeaders.cHdrDataStart))
                DataPosEnd = ULong.Parse(GetValue(Data, KsDx2TransmHeaders.cHdrDataEnd))
                DataComplete = GetValue(Data, KsDx2TransmHeaders.cHdrDataTransmCmpl).Trim.Equals("1")
                IsCrypted = GetValue(Data, KsDx2TransmHeaders.cHdrIsCrypted).Trim.Equals("1")
                Dim Content As String = (String.Empty & GetValue(Data, KsDx2TransmHeaders.cHdrContent)).Trim
                ReadOwnLines(Data)
                If Not IsCrypted Then
                    ContentData = New UTF8Encoding().GetString(Convert.FromBase64String(Content))
                    Return True
                End If
                ContentData = Content
                ' Without a cryption object the content stays encoded (IsDecoded False).
                If CryptionObj Is Nothing Then Return True
                Dim Clear As String = String.Empty
                CryptionObj.Clear(False, True)
                If Not (CryptionObj.AddDataToDecode(Content, True) AndAlso CryptionObj.DataDecode AndAlso CryptionObj.GetDecodedData(Clear, False)) Then
                    _IsCryptFailed = True
                    Return False
                End If
                Dim Chk As String = GetValue(Data, KsDx2TransmHeaders.cHdrCryptChk)
                If Not String.IsNullOrEmpty(Chk) AndAlso Not CryptionObj.ChkData(Clear, Chk.Trim) Then
                    _IsCryptFailed = True
                    Return False
                End If
                ContentData = Clear
                _IsDecoded = True
                Return True
            Catch ex As Exception
                FormatErr = True
                Return False
            End Try
        End Function

    End Class

    ''' <summary>A request of a client to a task ("Dx2Rqst").</summary>
    Public Class KsDx2Request
        Inherits KsDx2ContentTransmission

        Public Sub New()
            MyBase.New(KsDx2TransmDataTypes.cDTypeRqst, Nothing)
        End Sub

        Public Sub New(ByVal CrptObj As IKsDx2CryptionInterf)
            MyBase.New(KsDx2TransmDataTypes.cDTypeRqst, CrptObj)
        End Sub

        Public Property UserId As String = String.Empty

        Protected Overrides Sub AppendOwnLines(ByVal Sb As StringBuilder)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrUserID & ToB64(UserId))
        End Sub

        Protected Overrides Sub ReadOwnLines(ByVal Data As String)
            Dim Usr As String = GetValue(Data, KsDx2TransmHeaders.cHdrUserID)
            UserId = If(Usr Is Nothing, String.Empty, FromB64(Usr))
        End Sub

    End Class

    ''' <summary>The answer of the server ("Dx2Resp"): status, task progress and a content part.</summary>
    Public Class KsDx2Response
        Inherits KsDx2ContentTransmission

        Public Sub New()
            MyBase.New(KsDx2TransmDataTypes.cDTypeResp, Nothing)
        End Sub

        Public Sub New(ByVal CrptObj As IKsDx2CryptionInterf)
            MyBase.New(KsDx2TransmDataTypes.cDTypeResp, CrptObj)
        End Sub

        Public Property Status As Integer = 0
        Public Property StatusMsg As String = String.Empty
        Public Property TaskCurrent As Integer = 0
        Public Property TaskMax As Integer = 0

        Protected Overrides Sub AppendOwnLines(ByVal Sb As StringBuilder)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrStatusCde & Status.ToString)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrStatusMsg & ToB64(StatusMsg))
            Sb.AppendLine(KsDx2TransmHeaders.cHdrTskCrnt & TaskCurrent.ToString)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrTskMax & TaskMax.ToString)
        End Sub

        Protected Overrides Sub ReadOwnLines(ByVal Data As String)
            Status = Integer.Parse(GetValue(Data, KsDx2TransmHeaders.cHdrStatusCde))
            StatusMsg = FromB64(GetValue(Data, KsDx2TransmHeaders.cHdrStatusMsg))
            TaskCurrent = Integer.Parse(GetValue(Data, KsDx2TransmHeaders.cHdrTskCrnt))
            TaskMax = Integer.Parse(GetValue(Data, KsDx2TransmHeaders.cHdrTskMax))
        End Sub

    End Class

    ''' <summary>
    ''' Transmissions without content: open/close a connection, alive check, data poll and task
    ''' abort. Each carries the task and user it is for (empty where it has none).
    ''' </summary>
    Public MustInherit Class KsDx2ControlTransmission
        Inherits KsDx2DataTransmissionBase

        Protected Sub New(ByVal Dx2Type As String)
            MyBase.New(Dx2Type)
        End Sub

        Public Property TaskID As String = String.Empty
        Public Property UserID As String = String.Empty

        Protected Overrides Function GetDataToSend(ByRef Data As String) As Boolean
            Dim Sb As New StringBuilder
            AppendHeader(Sb)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrTasKID & TaskID)
            Sb.AppendLine(KsDx2TransmHeaders.cHdrUserID & ToB64(UserID))
            Sb.AppendLine(KsDx2TransmHeaders.cHdrTransmEnd)
            Data = Sb.ToString
            Return True
        End Function

        Protected Overrides Function SetReceivedData(ByRef Data As String) As Boolean
            Try
                TaskID = (String.Empty & GetValue(Data, KsDx2TransmHeaders.cHdrTasKID)).Trim
                Dim Usr As String = GetValue(Data, KsDx2TransmHeaders.cHdrUserID)
                UserID = If(Usr Is Nothing, String.Empty, FromB64(Usr))
                Return True
            Catch ex As Exception
                FormatErr = True
                Return False
            End Try
        End Function

    End Class

    Public Class KsDx2ConnOpen : Inherits KsDx2ControlTransmission
        Public Sub New()
            MyBase.New(KsDx2TransmDataTypes.cDTypeConnOpen)
        End Sub
    End Class

    Public Class KsDx2ConnClose : Inherits KsDx2ControlTransmission
        Public Sub New()
            MyBase.New(KsDx2TransmDataTypes.cDTypeConnClose)
        End Sub
    End Class

    Public Class KsDx2IsAlive : Inherits KsDx2ControlTransmission
        Public Sub New()
            MyBase.New(KsDx2TransmDataTypes.cDTypeLive)
        End Sub
    End Class

    Public Class KsDx2DataPoll : Inherits KsDx2ControlTransmission
        Public Sub New()
            MyBase.New(KsDx2TransmDataTypes.cDTypePoll)
        End Sub

        Public Sub New(ByVal xTaskID As String, ByVal xUserID As String)
            MyBase.New(KsDx2TransmDataTypes.cDTypePoll)
            TaskID = xTaskID
            UserID = xUserID
        End Sub
    End Class

    Public Class KsDx2TaskAbort : Inherits KsDx2ControlTransmission
        Public Sub New()
            MyBase.New(KsDx2TransmDataTypes.cDTypeTskAbort)
        End Sub

        Public Sub New(ByVal xTaskID As String)
            MyBase.New(KsDx2TransmDataTypes.cDTypeTskAbort)
            TaskID = xTaskID
        End Sub
    End Class

End Namespace
