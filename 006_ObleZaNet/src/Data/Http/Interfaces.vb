Imports ObleZa.Common20.BinData
Imports ObleZa.Common20.Terminal
Imports ObleZa.Net.Data.Http
Imports System.IO
Imports System.Text

Namespace Data.Http
    ''' <summary> helper class that carries a 'ObleZa Process message'
    ''' This class is intended to carry error messages or status
    ''' messages from the server, even in 'local commands' that
    ''' dont have a response handler
    ''' NOTE ::
    ''' - request message is not logged
    ''' - response message is the SAME object. No need for another
    ''' initialization of the object
    ''' it contains
    '''    - int32      :: errornumber      (leave 0 for no error or status/message only)
    '''    - string     :: errortype        (eg. network, system, object, database, etc)
    '''    - string     :: message          (the server message, eg. in a server 'info')
    '''    - string     :: source           (the server system or source. Best specify the
    '''                                      server class that sends the message (so server
    '''                                      and source classname can be returned)
    '''    - string     :: commandID        ID of the command that has sent the message (if any, lowercase!)
    '''    - string     :: title            the title of the message (MsgBox Title)
    '''    - bool       :: show dialog      if true, a dialog will be shown to the user
    '''    - MsgBoxstyle:: Dialog Style     Style of dialog. If not specified, a reasonable style for an error will be set </summary>
    Public Class KsHttpProcessMessage
        Implements IKsHttpDataSet
        Implements ObleZa.Common20.BinData.IKsBinSerial

        ''' <summary> type of serializer (used in Bin and textserializers) </summary>
        Const cBinSerType As Integer = &H81000700

        Public Const cMyType As String = "KsMSG"
        Private Const cHttpContTyp1 As String = "xApplication/" & cMyType
        Private Const cHttpContTyp2 As String = "xApplication/" & cMyType & "bin"

#Region "private properties"
        ''' <summary> helper to convert string to bytes </summary>
        Private _TxtHdl As New KsBinConvertHelper
        ''' <summary> message number</summary>
        Private _ErrNr As Integer = 0
        ''' <summary> message type/number </summary>
        Private _ErrType As String = String.Empty
        ''' <summary> detailed message from the process</summary>
        Private _Msg As String = String.Empty
        ''' <summary> System or program that sends the message</summary>
        Private _Src As String = String.Empty
        ''' <summary> ID of the command that has sent the message (lowercase!)</summary>
        Private _CmdID As String = String.Empty
        ''' <summary> additional info about the message </summary>
        Private _Title As String = String.Empty
        ''' <summary> if true, a dialog is shown. If false only the message is shown</summary>
        Private _ShowDlg As Boolean = False
        ''' <summary> Style of the message box </summary>
        Private _DlgStyle As MsgBoxStyle = vbOKOnly
#End Region

#Region "constructors"
        Public Sub New()
        End Sub
        Public Sub New(ByVal Msg As String, ByVal xTitle As String)
            Message = Msg
            Title = xTitle
        End Sub

        Public Sub New(ByVal Msg As String, ByVal xTitle As String, ByVal Src As String)
            Message = Msg
            Title = xTitle
            Source = Src
        End Sub

        Public Sub New(ByVal Style As MsgBoxStyle, ByVal Msg As String, ByVal xTitle As String)
            Message = Msg
            Title = xTitle
            DialogStyle = Style
        End Sub

        Public Sub New(ByVal Style As MsgBoxStyle, ByVal Msg As String, ByVal xTitle As String, ByVal Src As String)
            Message = Msg
            Title = xTitle
            Source = Src
            DialogStyle = Style
        End Sub

        Public Sub New(ByVal ErrNr As Integer, _
                       ByVal ErrType As String, _
                       ByVal Style As MsgBoxStyle, ByVal Msg As String, ByVal xTitle As String, ByVal Src As String)
            ErrorNr = ErrNr
            ErrorType = ErrType
            Message = Msg
            Title = xTitle
            Source = Src
            DialogStyle = Style
        End Sub

        Public Sub New(ByVal Excpt As Exception)
            ' A Nothing exception leaves every field at its default, with ErrorNr at 0, so the
            ' message counts as a plain status note.
            If Not Excpt Is Nothing Then
                ' Setting -1 marks the message as an error even when no number is given.
                ErrorNr = -1
                ErrorType = Excpt.GetType.Name
                Message = Excpt.Message
                ' Exception.Source can be Nothing. The Source setter turns that into "".
                Source = Excpt.Source
            End If
        End Sub
        Public Sub New(ByVal Excpt As Exception, ByVal ErrNr As Integer)
            If Not Excpt Is Nothing Then
                ErrorNr = ErrNr
                ErrorType = Excpt.GetType.Name
                Message = Excpt.Message
                Source = Excpt.Source
            End If
        End Sub
        Public Sub New(ByVal Excpt As Exception, ByVal xTitle As String)
            If Not Excpt Is Nothing Then
                ErrorNr = -1
                ErrorType = Excpt.GetType.Name
                Message = Excpt.Message
                Source = Excpt.Source
                Title = xTitle
            End If
        End Sub
        Public Sub New(ByVal Excpt As Exception, ByVal ErrNr As Integer, ByVal xTitle As String)
            If Not Excpt Is Nothing Then
                ErrorNr = ErrNr
                ErrorType = Excpt.GetType.Name
                Message = Excpt.Message
                Source = Excpt.Source
                Title = xTitle
            End If
        End Sub
#End Region
#Region "public properties"
        ''' <summary> contains any errornumber. Not needed, leave 0 for no errors</summary>
        Public Property ErrorNr() As Integer
            Get
                Return _ErrNr
            End Get
            Set(ByVal value As Integer)
                _ErrNr = value
            End Set
        End Property
        ''' <summary> text that contains the errortype. This property is automatically
        ''' filled in by the server. Legal characters are [a-zA-Z]{0}
        ''' No spaces, No numbers etc allowed
        ''' </summary>
        Public Property ErrorType() As String
            Get
                Return _ErrType
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "", so the getters never
                ' return Nothing.
                _ErrType = (String.Empty & value).Trim
            End Set
        End Property
        ''' <summary> Message from the server. This containts a detailed message sent from the server,
        ''' For example the message string in a exceptionclass on the server  </summary>
        Public Property Message() As String
            Get
                Return _Msg
            End Get
            Set(ByVal value As String)
                _Msg = (String.Empty & value).Trim
            End Set
        End Property
        ''' <summary> Containts a detailed source of the message from the server. In no source is
        ''' given, set to the classname or function that generates the response (myserver.mysub) </summary>
        Public Property Source() As String
            Get
                Return _Src
            End Get
            Set(ByVal value As String)
                _Src = (String.Empty & value).Trim
            End Set
        End Property
        ''' <summary> optional Command ID </summary>
        Public Property CommandID() As String
            Get
                Return _CmdID
            End Get
            Set(ByVal value As String)
                ' CommandID is lowercased but, unlike the other strings, not trimmed.
                _CmdID = (String.Empty & value).ToLower
            End Set
        End Property
        ''' <summary> contains the MsgBox Title.
        ''' Can be anything and the server will never interpret this </summary>
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = (String.Empty & value).Trim
            End Set
        End Property
        ''' <summary> if set true, the server should show a messagebox to the user
        ''' if false, the user should not be interrupted and no message should be shown </summary>
        Public Property ShowDialog() As Boolean
            Get
                Return _ShowDlg
            End Get
            Set(ByVal value As Boolean)
                _ShowDlg = value
            End Set
        End Property
        ''' <summary> contains a style that is interpreted by ObleZa Terminal </summary>
        Public Property DialogStyle() As MsgBoxStyle
            Get
                Return _DlgStyle
            End Get
            Set(ByVal value As MsgBoxStyle)
                _DlgStyle = value
            End Set
        End Property
#End Region
#Region "public functions"
        ''' <summary> if Showdialog is set, the messagebox will be shown
        ''' this is not used in the server
        ''' </summary>
        Public Function ShowMsgBox() As MsgBoxResult
            If Me.ShowDialog Then
                Dim MsgText As String = String.Empty
                Dim xlocType As String = _ErrType
                Dim xlocMsg As String = _Msg
                Dim xlocStyle As MsgBoxStyle = _DlgStyle
                Dim xlocTitl As String = Title
                Dim xlocSource As String = _Src
                If String.IsNullOrEmpty(xlocMsg) Then xlocMsg = "No message"
                If String.IsNullOrEmpty(xlocSource) Then xlocSource = "Source not set"

                ' Any nonzero number, including the -1 set by the exception constructors, is shown
                ' with the error layout.
                If Not (_ErrNr = 0) Then ' error or warning
                    If String.IsNullOrEmpty(xlocType) Then xlocType = "unknown"
                    If String.IsNullOrEmpty(xlocTitl) Then xlocTitl = "ERROR " & _ErrNr.ToString & ", type: " & xlocType
                    ' This changes the stored DialogStyle, so later calls to ToData or GetBytes
                    ' carry Critical instead of OK-only.
                    If _DlgStyle = MsgBoxStyle.OkOnly Then _DlgStyle = MsgBoxStyle.Critical
                    xlocStyle = _DlgStyle
                    MsgText = "Source: " & xlocSource & vbNewLine & vbNewLine & "Message:" & vbNewLine & "================" & vbNewLine & xlocMsg
                Else
                    If String.IsNullOrEmpty(xlocTitl) Then xlocTitl = "Servermessage"
                    If xlocStyle = MsgBoxStyle.OkOnly Then xlocStyle = MsgBoxStyle.Information
                    If Not String.IsNullOrEmpty(_Src) Then MsgText = xlocSource & vbNewLine & vbNewLine
                    MsgText &= xlocMsg
                End If
                Return MsgBox(MsgText, xlocStyle, xlocTitl)
            Else
                ' Ignore lets callers tell "no dialog shown" apart from any button the user could
                ' press.
                Return MsgBoxResult.Ignore
            End If
        End Function
#End Region
#Region "interfaces"
        ' --------------------------------------------------------
        ' Text serialization, Terminal message
        ' --------------------------------------------------------
        Public Function FromData(ByVal Buffer() As Byte) As Boolean
            Try
                Dim Enc As New UTF8Encoding
                ' A null buffer or a decode failure returns False instead of throwing.
                Return FromData(Enc.GetString(Buffer))
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function FromData(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
            Try
                Dim Enc As New UTF8Encoding
                Return FromData(Enc.GetString(Buffer, Offset, Count))
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function FromData(ByVal Data As String) As Boolean
            Try
                ' The result stays True unless an exception occurs. An empty string changes no
                ' field and still returns True.
                FromData = True

                ' If Data is Nothing, StringReader throws, and the method returns False.
                Dim xStrRead As New StringReader(Data)
                Dim xLine As String = Nothing
                Dim idx As Integer = 0
                Dim Enc As New UTF8Encoding

                Do
                    xLine = xStrRead.ReadLine
                    ' Fields are assigned directly and bypass the property setters, so no trimming
                    ' or lowercasing happens. Lines that are missing leave the earlier values in
                    ' place.
                    If Not xLine Is Nothing Then
                        Select Case idx
                            Case 0 : If Not Integer.TryParse(xLine, _ErrNr) Then _ErrNr = 0
                            ' Invalid Base64 throws and returns False, but the fields before it
                            ' have already been overwritten.
                            Case 1 : _ErrType = Enc.GetString(Convert.FromBase64String(xLine))
                            Case 2 : _Src = Enc.GetString(Convert.FromBase64String(xLine))
                            Case 3 : _CmdID = Enc.GetString(Convert.FromBase64String(xLine))
                            Case 4 : _Msg = Enc.GetString(Convert.FromBase64String(xLine))
                            Case 5 : _Title = Enc.GetString(Convert.FromBase64String(xLine))
                            ' Only "1" turns the dialog on; any other text turns it off.
                            Case 6 : _ShowDlg = xLine.Trim.Equals("1")
                            Case 7
                                Try
                                    ' CType does not check the enum range, so any integer is kept
                                    ' as a style. Only text that will not parse falls back to
                                    ' OK-only.
                                    _DlgStyle = CType(Integer.Parse(xLine.Trim), MsgBoxStyle)
                                Catch ex As Exception
                                    _DlgStyle = vbOKOnly
                                End Try
                        End Select
                    End If
                    idx += 1
                Loop Until xLine Is Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function ToData() As String
            Try
                ' The line order must match the cases in FromData: number, type, source, command
                ' ID, message, title, flag, style. Strings are Base64 encoded, so embedded line
                ' breaks cannot split a field.
                ToData = _ErrNr.ToString & vbNewLine
                Dim Enc As New UTF8Encoding
                ToData &= Convert.ToBase64String(Enc.GetBytes(_ErrType)) & vbNewLine
                ToData &= Convert.ToBase64String(Enc.GetBytes(_Src)) & vbNewLine
                ToData &= Convert.ToBase64String(Enc.GetBytes(_CmdID)) & vbNewLine
                ToData &= Convert.ToBase64String(Enc.GetBytes(_Msg)) & vbNewLine
                ToData &= Convert.ToBase64String(Enc.GetBytes(_Title)) & vbNewLine
                If _ShowDlg Then ToData &= "1" & vbNewLine Else ToData &= "0" & vbNewLine
                ToData &= CInt(_DlgStyle).ToString
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function
        ' --------------------------------------------------------
        ' Implementation of IKsHttpDataSet
        ' --------------------------------------------------------
        Public Function GetFromHttpObj(ByRef HttpBase As KsHttpMessageBase) As Boolean Implements IKsHttpDataSet.GetFromHttpObj
            Try
                If HttpBase Is Nothing Then Return False
                With HttpBase
                    ' Only the binary content type is accepted, compared case-insensitively. A
                    ' payload marked with the text type cHttpContTyp1 returns False.
                    If Not ((String.Empty & .ContentType).ToLower.Equals(cHttpContTyp2.ToLower)) Then Return False
                    ' setup a premade array and let http message fill it to save memory
                    Dim Buf(.ContentLenI32 - 1) As Byte
                    .GetPayLoad(Buf)
                    Return Me.FromBytes(Buf, 0)
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function SetToHttpObj(ByRef HttpBase As KsHttpMessageBase) As Boolean Implements IKsHttpDataSet.SetToHttpObj
            Try
                If HttpBase Is Nothing Then Return False
                With HttpBase
                    Dim tmpBuf() As Byte = Me.GetBytes
                    ' Memory saving method that inserts the tmpBuf as reference (so dont
                    ' use this var after) THis saves copying 2 MB of memory for 1 MB messages
                    If .AddPayLoad(tmpBuf, True) Then
                        ' ok, configure the rest of the message
                        .ContentLenI32 = tmpBuf.Length
                        .ContentType = cHttpContTyp2
                        Return True
                    End If
                    Return False
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function
        ' --------------------------------------------------------
        ' Implementation of IKsBinSerial
        ' NOTE: cannot implement copy interface cause of UTF8
        ' encoding 
        ' --------------------------------------------------------
        Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
            Try
                ' The stored length excludes its own 4 bytes, so 4 is added back to size the
                ' slice. A stored value of 40 gives a 44-byte view starting at Offset.
                Dim TotLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
                ' The stream covers only this record, so reading cannot run past it into data that
                ' follows in Buffer. Position 0 here equals Offset in Buffer.
                Dim MemStream As New MemoryStream(Buffer, Offset, TotLen)
                MemStream.Position = 0

                ' The stream overload reads the length field again, because the view starts at the
                ' length and not after it.
                Return Me.FromBytes(CType(MemStream, Stream))
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function FromBytes(ByRef Stream As Stream) As Boolean Implements IKsBinSerial.FromBytes
            Try
                Dim binReader As New BinaryReader(Stream)
                Dim TotLen As Integer = binReader.ReadInt32
                Dim xPos As Long = Stream.Position

                ' control ID
                Dim sType As Integer = binReader.ReadInt32
                ' Any buffer not written by GetBytes of this class is rejected here, before any
                ' field is overwritten.
                If Not (sType = cBinSerType) Then Return False

                Dim idx As Integer = 0

                With binReader
                    ' The read order must match the write order in GetBytes exactly: number,
                    ' style, flag, then the five strings. This order differs from the line order
                    ' in ToData.
                    _ErrNr = .ReadInt32
                    _DlgStyle = CType(.ReadInt32, MsgBoxStyle)
                    ' GetBytes writes CByte(True), which is 255, so only zero counts as false.
                    _ShowDlg = Not (.ReadByte = 0)

                    ' Strings are read in the order written: ErrType, Msg, Src, Title, CmdID.
                    ' Reordering either side corrupts every later field.
                    _ErrType = _TxtHdl.ReadStringUTF8(.BaseStream)
                    _Msg = _TxtHdl.ReadStringUTF8(.BaseStream)
                    _Src = _TxtHdl.ReadStringUTF8(.BaseStream)
                    _Title = _TxtHdl.ReadStringUTF8(.BaseStream)
                    _CmdID = _TxtHdl.ReadStringUTF8(.BaseStream)
                End With
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
            Try
                Dim b As New MemoryStream
                If Me.GetBytes(CType(b, Stream)) = True Then
                    ' A failed write returns an empty array, never Nothing, so callers can check
                    ' Length.
                    GetBytes = b.ToArray
                Else
                    GetBytes = New Byte() {}
                End If
                b.Dispose()
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Function
        ''' <summary>
        ''' The BinaryWriter is not disposed, because disposing it would close the caller's stream.
        ''' </summary>
        Public Function GetBytes(ByRef Stream As Stream) As Boolean Implements IKsBinSerial.GetBytes
            Try
                GetBytes = True

                ' begin writing to stream
                Dim binWriter As New BinaryWriter(Stream)
                Dim TotLen As Integer = Me.GetTotalLen
                With binWriter
                    ' write totallength without the first long (4 bytes)
                    .Write(TotLen)
                    ' write a sequence to make bitconverted data easier to distinquish
                    .Write(cBinSerType)

                    .Write(_ErrNr)
                    .Write(CInt(_DlgStyle))
                    ' CByte(True) gives 255 in VB, not 1.
                    .Write(CByte(_ShowDlg))

                    ' Or does not short-circuit, so all five strings are written even after one
                    ' fails. The result is False, but the stream still holds the full record.
                    If _
                        Not _TxtHdl.WriteStringUTF8(.BaseStream, _ErrType) _
                        Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Msg) _
                        Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Src) _
                        Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Title) _
                        Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _CmdID) _
                         Then Return False

                    Return True
                End With
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
            Try
                GetPayLoadLen = 0
                ' id = 4 bytes
                ' int = errnr       4 bytes 
                ' int = MsgStyle    4 bytes
                ' byte = showdlg    1 byte
                GetPayLoadLen = 9
                With _TxtHdl
                    GetPayLoadLen += .GetSizeUTF8(_ErrType) _
                        + .GetSizeUTF8(_Msg) _
                        + .GetSizeUTF8(_Src) _
                        + .GetSizeUTF8(_Title) _
                        + .GetSizeUTF8(_CmdID)
                End With
            Catch ex As Exception
                Return 0
            End Try
        End Function
        Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
            GetTotalLen = Me.GetPayLoadLen + 4
        End Function
#End Region
    End Class ' KsHttpProcessMessage
End Namespace
