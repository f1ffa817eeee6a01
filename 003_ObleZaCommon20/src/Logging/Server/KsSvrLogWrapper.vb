' Turns logging calls into typed entry objects and hands each one to an attached KsSvrLoggerBase
' through the single private WriteData method. Most Add methods build one entry, stamp it with the
' current context tag and DateTime.UtcNow, and optionally copy the connection data held in the
' wrapper (local and remote endpoint text and protocol). They then return WriteData's result.
' Connection data captured by SetConnData or the address properties, and the context tag derived
' from LogContext, are shared by all later entries, so they must be set before the entries that
' should carry them. Exceptions inside the worker overloads are caught and reported as False, or
' as Nothing for the request-traffic overload, rather than thrown.
Namespace Logging.Server

    ''' <summary>
    ''' Wrapper and serialibted Writer to LogFile
    ''' </summary>
    Public Class KsSvrLogWrapper
#Region "Def_Const"

        ''' <summary>
        ''' Compared with the requested Length before any clamping to the data actually present. A
        ''' request above the limit is therefore refused even when the array or stream is shorter: a
        ''' 5-byte array with Length 20,000,000 returns False.
        ''' </summary>
        Private Const cMaxDataLen As Integer = 10 * 1024 * 1024
#End Region

#Region "Declarations"
        ''' <summary>
        ''' Receives the formatted lines and may stay Nothing; WriteData then writes nothing and
        ''' still reports True.
        ''' </summary>
        Private _Logger As KsSvrLoggerBase
        ''' <summary>
        ''' Endpoint texts are read when an entry is built, so changing them later does not alter
        ''' entries already written.
        ''' </summary>
        Private _RemAddr As String = String.Empty
        Private _LocAddr As String = String.Empty
        ''' <summary>
        ''' Same placeholder that SetConnData uses for an empty protocol, so an unset protocol and
        ''' an explicitly empty one look alike in the log.
        ''' </summary>
        Private _CnnProt As String = "NotSet.."
        ''' <summary>
        ''' Passed to ProtLineOut on each write and has no effect on TimeStampUTC.
        ''' </summary>
        Private _UseUTC As Boolean = True
        Private _Contxt As KsSvrLogContext = KsSvrLogContext.Unknown
        ''' <summary>
        ''' Five-character tag copied into Context of each new entry. Only the LogContext setter
        ''' keeps it in step with _Contxt, so the two start here as a matching pair.
        ''' </summary>
        Private _ContxtStr As String = "UKNWN"
#End Region

#Region "Constructor'n Destructor"
        ''' <summary>
        ''' Leaves Logger as Nothing, so entries are not written anywhere until a logger is
        ''' assigned.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(xLogger As KsSvrLoggerBase)
            Me.Logger = xLogger
        End Sub

        ''' <summary>
        ''' ByRef is not used to replace the caller's TcpClient, because SetConnData only reads its
        ''' endpoints. The Boolean result of SetConnData is not checked here, so call SetConnData
        ''' directly when that outcome matters.
        ''' </summary>
        Public Sub New(xLogger As KsSvrLoggerBase, ByRef TcpConn As System.Net.Sockets.TcpClient, Protocoll As String)
            Me.Logger = xLogger
            Me.SetConnData(TcpConn, Protocoll)
        End Sub


        ''' <summary>
        ''' Captures connection data but, like the parameterless constructor, leaves Logger as
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByRef TcpConn As System.Net.Sockets.TcpClient, Protocoll As String)
            Me.SetConnData(TcpConn, Protocoll)
        End Sub

        Public Sub New(UTCuse As Boolean, xLogger As KsSvrLoggerBase)
            Me.Logger = xLogger
            Me.UseUTC = UTCuse
        End Sub

        ''' <summary>
        ''' The three assignments touch separate fields, so their order does not matter.
        ''' </summary>
        Public Sub New(UTCuse As Boolean, xLogger As KsSvrLoggerBase, ByRef TcpConn As System.Net.Sockets.TcpClient, Protocoll As String)
            Me.Logger = xLogger
            Me.SetConnData(TcpConn, Protocoll)
            Me.UseUTC = UTCuse
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Can be replaced at any time; each write uses whichever logger is set at that moment.
        ''' </summary>
        Public Property Logger() As KsSvrLoggerBase
            Get
                Return _Logger
            End Get
            Set(ByVal value As KsSvrLoggerBase)
                _Logger = value
            End Set
        End Property

        Public Property AddrRem() As String
            Get
                Return _RemAddr
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so this setter never stores Nothing.
                _RemAddr = (String.Empty + value).Trim
            End Set
        End Property

        Public Property AddrLoc() As String
            Get
                Return _LocAddr
            End Get
            Set(ByVal value As String)
                _LocAddr = (String.Empty + value).Trim
            End Set
        End Property

        Public Property ConnProt() As String
            Get
                Return _CnnProt
            End Get
            Set(ByVal value As String)
                ' Unlike SetConnData, this setter stores an empty or Nothing value as an empty
                ' string instead of the "NotSet.." placeholder, and it does not trim.
                _CnnProt = String.Empty + value
            End Set
        End Property

        Public Property UseUTC() As Boolean
            Get
                Return _UseUTC
            End Get
            Set(ByVal value As Boolean)
                _UseUTC = value
            End Set
        End Property

        ''' <summary>
        ''' Changing the context affects only entries created afterwards, because the tag is copied
        ''' into each entry when it is built.
        ''' </summary>
        Public Property LogContext() As KsSvrLogContext
            Get
                Return _Contxt
            End Get
            Set(ByVal value As KsSvrLogContext)
                _Contxt = value
                ' A value outside these four cases leaves the previous tag in _ContxtStr while
                ' _Contxt takes the new value.
                Select Case _Contxt
                    Case KsSvrLogContext.DataLog : _ContxtStr = "DTALG"
                    Case KsSvrLogContext.Trace : _ContxtStr = "TRACE"
                    Case KsSvrLogContext.Trafic : _ContxtStr = "TRAFC"
                    Case KsSvrLogContext.Unknown : _ContxtStr = "UKNWN"
                End Select
            End Set
        End Property

#End Region   ' End Properties

#Region "Funktions"
        ''' <summary>
        ''' Reads both endpoints from the socket beneath the TcpClient, formatted by
        ''' EndPoint.ToString as address and port. If reading an endpoint throws, the method returns
        ''' False. Fields assigned before the throw keep their new values, while later ones,
        ''' including the protocol, keep their old ones.
        ''' </summary>
        Public Function SetConnData(ByRef TcpConn As System.Net.Sockets.TcpClient, ByVal ConnProt As String) As Boolean
            Try
                SetConnData = True
                ' A Nothing connection clears both addresses but still goes on to set the protocol
                ' below.
                If (TcpConn Is Nothing) Then
                    _LocAddr = String.Empty
                    _RemAddr = String.Empty
                Else
                    _LocAddr = TcpConn.Client.LocalEndPoint.ToString
                    _RemAddr = TcpConn.Client.RemoteEndPoint.ToString
                End If
                ' An empty or Nothing protocol falls back to the same placeholder the field starts
                ' with.
                If (String.IsNullOrEmpty(ConnProt) = True) Then
                    _CnnProt = "NotSet.."
                Else
                    _CnnProt = ConnProt
                End If
            Catch ex As Exception
                SetConnData = False
            End Try
        End Function

        ''' <summary>
        ''' Builds a KsSvrLogEntryProt that carries only the context tag, text and current UTC time;
        ''' no connection data is attached.
        ''' </summary>
        Public Function AddEntryProt(Text As String) As Boolean
            Dim oEntr As KsSvrLogEntryProt
            Try
                AddEntryProt = True
                oEntr = New KsSvrLogEntryProt()
                With oEntr
                    .Context = _ContxtStr
                    .Text = Text
                    .TimeStampUTC = DateTime.UtcNow
                End With
                AddEntryProt = WriteData(oEntr)
            Catch ex As Exception
                AddEntryProt = False
            End Try
        End Function

        ''' <summary>
        ''' Same shape as AddEntryProt, but produces a KsSvrLogEntryInfo, so the two differ only in
        ''' the entry type handed to the logger.
        ''' </summary>
        Public Function AddEntryInfo(Text As String) As Boolean
            Dim oEntr As KsSvrLogEntryInfo
            Try
                AddEntryInfo = True
                oEntr = New KsSvrLogEntryInfo
                With oEntr
                    .Context = _ContxtStr
                    .Text = Text
                    .TimeStampUTC = DateTime.UtcNow
                End With
                AddEntryInfo = WriteData(oEntr)
            Catch ex As Exception
                AddEntryInfo = False
            End Try
        End Function

        ''' <summary>
        ''' Forwards to the (Exception, Integer, String, Boolean) overload with error number 0 and
        ''' an empty source.
        ''' </summary>
        Public Function AddEntryErr(Excpt As Exception) As Boolean
            Return Me.AddEntryErr(Excpt, 0, "", False)
        End Function

        Public Function AddEntryErr(Excpt As Exception, Source As String) As Boolean
            Return Me.AddEntryErr(Excpt, 0, Source, False)
        End Function

        ''' <summary>
        ''' Routes to the (Exception, String, String, Boolean) overload, where ErrMsg becomes
        ''' ExtraMsg; this Try only guards that forwarding call.
        ''' </summary>
        Public Function AddEntryErr(Excpt As Exception, ErrMsg As String, Source As String) As Boolean
            Try
                AddEntryErr = Me.AddEntryErr(Excpt, ErrMsg, Source, False)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        ''' <summary>
        ''' ErrNbr is not assigned here, so the entry keeps whatever default KsSvrLogEntryError
        ''' gives it. Connection data is copied only when WithCnnDta is True.
        ''' </summary>
        Public Function AddEntryErr(Excpt As Exception, ErrMsg As String, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryError

            Try
                AddEntryErr = True
                oEntr = New KsSvrLogEntryError
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Exception = Excpt
                    .Source = Source
                    .ExtraMsg = ErrMsg
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryErr = WriteData(oEntr)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        Public Function AddEntryErr(Excpt As Exception, ErrNbr As Integer) As Boolean
            Return Me.AddEntryErr(Excpt, ErrNbr, "", False)
        End Function

        Public Function AddEntryErr(Excpt As Exception, ErrNbr As Integer, Source As String) As Boolean
            Return Me.AddEntryErr(Excpt, ErrNbr, Source, False)
        End Function

        ''' <summary>
        ''' Counterpart of the ErrMsg overload: it sets ErrNbr but leaves ExtraMsg unset.
        ''' </summary>
        Public Function AddEntryErr(Excpt As Exception, ErrNbr As Integer, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryError
            Try
                AddEntryErr = True
                oEntr = New KsSvrLogEntryError
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Exception = Excpt
                    .Source = Source
                    .ErrNbr = ErrNbr
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryErr = WriteData(oEntr)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        ''' <summary>
        ''' Puts the exception, ExtraMsg and ErrNbr together on one entry.
        ''' </summary>
        Public Function AddEntryErr(Excpt As Exception, ErrMsg As String, ErrNbr As Integer, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryError
            Try
                AddEntryErr = True
                oEntr = New KsSvrLogEntryError
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Exception = Excpt
                    .ExtraMsg = ErrMsg
                    .Source = Source
                    .ErrNbr = ErrNbr
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryErr = WriteData(oEntr)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        ''' <summary>
        ''' Here a non-empty Link, not a flag, decides whether connection data is attached, and Link
        ''' is stored as ConnLink. Link comes before Source, so a call with (ex, 5, "a", "b") binds
        ''' "a" to Link. The form (ex, 5, "src", True) instead reaches the WithCnnDta overload.
        ''' </summary>
        Public Function AddEntryErr(Excpt As Exception, ErrNbr As Integer, Link As String, Source As String) As Boolean
            Dim oEntr As KsSvrLogEntryError
            Try
                AddEntryErr = True
                oEntr = New KsSvrLogEntryError
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Exception = Excpt
                    .Source = Source
                    .ErrNbr = ErrNbr
                    If (String.IsNullOrEmpty(Link) = False) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                        .ConnLink = Link
                    End If
                End With
                AddEntryErr = WriteData(oEntr)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        ''' <summary>
        ''' Same Link rule as the overload above, with ErrMsg added as ExtraMsg.
        ''' </summary>
        Public Function AddEntryErr(Excpt As Exception, ErrMsg As String, ErrNbr As Integer, Link As String, Source As String) As Boolean
            Dim oEntr As KsSvrLogEntryError
            Try
                AddEntryErr = True
                oEntr = New KsSvrLogEntryError
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Exception = Excpt
                    .Source = Source
                    .ErrNbr = ErrNbr
                    .ExtraMsg = ErrMsg
                    If (String.IsNullOrEmpty(Link) = False) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                        .ConnLink = Link
                    End If
                End With
                AddEntryErr = WriteData(oEntr)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        ''' <summary>
        ''' Message-only error entries put the text into ErrMsg instead of ExtraMsg and set no
        ''' Exception. All four shortcuts end in the (String, Integer, String, Boolean) overload,
        ''' using 0 and an empty source where those are omitted.
        ''' </summary>
        Public Function AddEntryErr(ErrMsg As String) As Boolean
            Return Me.AddEntryErr(ErrMsg, 0, "", False)
        End Function

        Public Function AddEntryErr(ErrMsg As String, Source As String) As Boolean
            Return Me.AddEntryErr(ErrMsg, 0, Source, False)
        End Function

        Public Function AddEntryErr(ErrMsg As String, ErrNbr As Integer) As Boolean
            Return Me.AddEntryErr(ErrMsg, ErrNbr, "", False)
        End Function

        Public Function AddEntryErr(ErrMsg As String, ErrNbr As Integer, Source As String) As Boolean
            Return Me.AddEntryErr(ErrMsg, ErrNbr, Source, False)
        End Function

        ''' <summary>
        ''' Leaving Exception unset and filling ErrMsg is what separates these entries from the
        ''' exception-based overloads.
        ''' </summary>
        Public Function AddEntryErr(ErrMsg As String, ErrNbr As Integer, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryError
            Try
                AddEntryErr = True
                oEntr = New KsSvrLogEntryError
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .ErrMsg = ErrMsg
                    .Source = Source
                    .ErrNbr = ErrNbr
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryErr = WriteData(oEntr)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        ''' <summary>
        ''' Message-only form of the Link rule: a non-empty Link copies the wrapper's connection
        ''' fields and stores the link.
        ''' </summary>
        Public Function AddEntryErr(ErrMsg As String, ErrNbr As Integer, Link As String, Source As String) As Boolean
            Dim oEntr As KsSvrLogEntryError
            Try
                AddEntryErr = True
                oEntr = New KsSvrLogEntryError
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .ErrMsg = ErrMsg
                    .Source = Source
                    .ErrNbr = ErrNbr
                    If (String.IsNullOrEmpty(Link) = False) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                        .ConnLink = Link
                    End If
                End With
                AddEntryErr = WriteData(oEntr)
            Catch ex As Exception
                AddEntryErr = False
            End Try
        End Function

        ''' <summary>
        ''' The shortcuts pass an empty source and no connection data to the worker overload.
        ''' </summary>
        Public Function AddEntryWarn(Text As String) As Boolean
            Return Me.AddEntryWarn(Text, "", False)
        End Function

        Public Function AddEntryWarn(Text As String, Source As String) As Boolean
            Return Me.AddEntryWarn(Text, Source, False)
        End Function

        ''' <summary>
        ''' Text is stored as WarnMsg; connection data is copied only when WithCnnDta is True.
        ''' </summary>
        Public Function AddEntryWarn(Text As String, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryWarn
            Try
                AddEntryWarn = True
                oEntr = New KsSvrLogEntryWarn
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .WarnMsg = Text
                    .Source = Source
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryWarn = WriteData(oEntr)
            Catch ex As Exception
                AddEntryWarn = False
            End Try
        End Function

        ''' <summary>
        ''' Trace entries have no connection-data option at all.
        ''' </summary>
        Public Function AddEntryTrace(Text As String) As Boolean
            Return Me.AddEntryTrace(Text, "")
        End Function

        ''' <summary>
        ''' Text is stored as TraceMsg along with the context tag and time.
        ''' </summary>
        Public Function AddEntryTrace(Text As String, Source As String) As Boolean
            Dim oEntr As KsSvrLogEntryTrace
            Try
                AddEntryTrace = True
                oEntr = New KsSvrLogEntryTrace
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .TraceMsg = Text
                    .Source = Source
                End With
                AddEntryTrace = WriteData(oEntr)
            Catch ex As Exception
                AddEntryTrace = False
            End Try
        End Function

        ''' <summary>
        ''' Both shortcuts pass an empty Link; in the two-argument form the second argument goes to
        ''' Source, not to Link.
        ''' </summary>
        Public Function AddEntryConn(Text As String) As Boolean
            Return Me.AddEntryConn(Text, "", "")
        End Function

        Public Function AddEntryConn(Text As String, Source As String) As Boolean
            Return Me.AddEntryConn(Text, "", Source)
        End Function

        ''' <summary>
        ''' Connection entries always carry the wrapper's endpoints and protocol, whereas for the
        ''' other entry kinds this is optional. Link is stored even when empty.
        ''' </summary>
        Public Function AddEntryConn(Text As String, Link As String, Source As String) As Boolean
            Dim oEntr As KsSvrLogEntryConn
            Try
                AddEntryConn = True
                oEntr = New KsSvrLogEntryConn
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .ConnMsg = Text
                    .Source = Source
                    .ConnAddrLoc = _LocAddr
                    .ConnAddrRem = _RemAddr
                    .ConnProt = _CnnProt
                    .ConnLink = Link
                End With
                AddEntryConn = WriteData(oEntr)
            Catch ex As Exception
                AddEntryConn = False
            End Try
        End Function

        ''' <summary>
        ''' Byte-array shortcuts cover the whole array from index 0. Data.Length is read here,
        ''' outside any Try, so the array must not be Nothing or a NullReferenceException reaches
        ''' the caller.
        ''' </summary>
        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, "", "", False)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, GID As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, "", False)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, Start As Integer, Length As Integer, GID As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, Start, Length, GID, "", False)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, GID As String, Source As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, Source, False)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, Start As Integer, Length As Integer, GID As String, Source As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, Start, Length, GID, Source, False)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, "", "", WithCnnDta)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, GID As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, "", WithCnnDta)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, Start As Integer, Length As Integer, GID As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, Start, Length, GID, "", WithCnnDta)
        End Function

        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, GID As String, Source As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, Source, WithCnnDta)
        End Function

        ''' <summary>
        ''' Worker for every byte-array overload; it logs the slice from Start with at most Length
        ''' bytes as one data entry.
        ''' </summary>
        Public Function AddEntryXData(Data As Byte(), IsInp As Boolean, DataType As String, Start As Integer, Length As Integer, GID As String, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryData
            Try
                AddEntryXData = True
                ' The check runs on the requested Length, before the clamp further down.
                If (Length > cMaxDataLen) Then
                    AddEntryXData = False
                    Exit Function
                End If
                oEntr = New KsSvrLogEntryData
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Source = Source
                    .DataIsInput = IsInp
                    .DataGuid = GID
                    .DataType = DataType
                    ' Clamps a range that runs past the array end. A 100-byte array with Start 90
                    ' and Length 20 gives Length 10, a payload of bytes 90 to 99 and DataEnd 99. A
                    ' Start beyond the array makes Length negative, so ToBase64String throws and
                    ' the Catch returns False.
                    If (Start + Length) > Data.Length Then
                        Length = Data.Length - Start
                    End If
                    ' The raw bytes are stored as Base64 text, which turns every 3 bytes into 4
                    ' characters.
                    .DataPayload = Convert.ToBase64String(Data, Start, Length)
                    ' This is the full array length, not the length of the logged slice, so a
                    ' reader can tell a partial dump from a complete one.
                    .DataLengthTot = Data.Length
                    .DataStart = Start
                    ' DataEnd is inclusive; with Length 0 it becomes Start - 1 and the payload is
                    ' empty.
                    .DataEnd = Start + Length - 1
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryXData = WriteData(oEntr)
            Catch ex As Exception
                AddEntryXData = False
            End Try
        End Function

        ''' <summary>
        ''' Stream shortcuts start at position 0 and use the stream's whole Length, read here
        ''' outside any Try. Data must therefore not be Nothing, and a stream that cannot report its
        ''' length throws NotSupportedException to the caller.
        ''' </summary>
        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, "", "", False)
        End Function

        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, GID As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, "", False)
        End Function

        ''' <summary>
        ''' Length is Integer in this overload and the Source variant, but Long in the WithCnnDta
        ''' variants; both widen into the Long worker.
        ''' </summary>
        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, Start As Long, Length As Integer, GID As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, Start, Length, GID, "", False)
        End Function

        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, GID As String, Source As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, Source, False)
        End Function

        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, Start As Long, Length As Integer, GID As String, Source As String) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, Start, Length, GID, Source, False)
        End Function

        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, "", "", WithCnnDta)
        End Function

        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, GID As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, "", WithCnnDta)
        End Function

        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, Start As Long, Length As Long, GID As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, Start, Length, GID, "", WithCnnDta)
        End Function

        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, GID As String, Source As String, WithCnnDta As Boolean) As Boolean
            Return AddEntryXData(Data, IsInp, DataType, 0, Data.Length, GID, Source, WithCnnDta)
        End Function

        ''' <summary>
        ''' Worker for every stream overload; it reads the requested range into a buffer and logs it
        ''' like the byte-array worker does.
        ''' </summary>
        Public Function AddEntryXData(Data As System.IO.Stream, IsInp As Boolean, DataType As String, Start As Long, Length As Long, GID As String, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryData
            Dim eData() As Byte
            Dim eLen As Integer
            Dim ePos As Long
            Try
                AddEntryXData = True
                ' The same 10 MiB (10,485,760 bytes) limit cMaxDataLen as for byte arrays.
                ' Oversized requests are refused with False and nothing is logged.
                If (Length > cMaxDataLen) Then
                    AddEntryXData = False
                    Exit Function
                End If
                oEntr = New KsSvrLogEntryData
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Source = Source
                    .DataIsInput = IsInp
                    .DataGuid = GID
                    .DataType = DataType
                    ' The caller's position is saved and restored around the read, so logging does
                    ' not move the stream for the code that owns it. The stream must support
                    ' seeking, or setting Position throws and the Catch returns False.
                    ePos = Data.Position
                    Data.Position = Start
                    ' ReDim takes an upper bound, so this allocates exactly Length bytes; Length 0
                    ' gives an empty array and an empty payload.
                    ReDim eData(Length - 1)
                    ' Only one Read call is made, and the payload holds just the bytes it
                    ' returned, which near the end of the stream is fewer than requested. A
                    ' 50-byte stream with Start 40 and Length 20 reads 10 bytes, so DataEnd
                    ' becomes 49.
                    eLen = Data.Read(eData, 0, eData.Length)
                    Data.Position = ePos
                    ' Length is overwritten with the count actually read, so DataEnd describes the
                    ' logged bytes and not the request.
                    Length = eLen
                    .DataPayload = Convert.ToBase64String(eData, 0, eLen)
                    .DataLengthTot = Data.Length
                    .DataStart = Start
                    .DataEnd = Start + Length - 1
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryXData = WriteData(oEntr)
            Catch ex As Exception
                AddEntryXData = False
            End Try
        End Function

        ''' <summary>
        ''' The shortcuts default Task and Source to empty strings and leave out connection data
        ''' unless WithCnnDta is passed.
        ''' </summary>
        Public Function AddEntryTime(Start As DateTime, [End] As DateTime) As Boolean
            Return Me.AddEntryTime(Start, [End], "", "", False)
        End Function

        Public Function AddEntryTime(Start As DateTime, [End] As DateTime, Task As String) As Boolean
            Return Me.AddEntryTime(Start, [End], Task, "", False)
        End Function

        Public Function AddEntryTime(Start As DateTime, [End] As DateTime, Task As String, Source As String) As Boolean
            Return Me.AddEntryTime(Start, [End], Task, Source, False)
        End Function

        Public Function AddEntryTime(Start As DateTime, [End] As DateTime, WithCnnDta As Boolean) As Boolean
            Return Me.AddEntryTime(Start, [End], "", "", WithCnnDta)
        End Function

        Public Function AddEntryTime(Start As DateTime, [End] As DateTime, Task As String, WithCnnDta As Boolean) As Boolean
            Return Me.AddEntryTime(Start, [End], Task, "", WithCnnDta)
        End Function

        Public Function AddEntryTime(Start As DateTime, [End] As DateTime, Task As String, Source As String, WithCnnDta As Boolean) As Boolean
            Dim oEntr As KsSvrLogEntryTime
            Try
                AddEntryTime = True
                oEntr = New KsSvrLogEntryTime
                With oEntr
                    .Context = _ContxtStr
                    .TimeStampUTC = DateTime.UtcNow
                    .Source = Source
                    ' ToUniversalTime converts Local values, treats Unspecified ones as local, and
                    ' leaves Utc values unchanged. Callers therefore need to pass Utc or Local
                    ' kinds for the stored start and end to be correct.
                    .StartTime = Start.ToUniversalTime
                    .EndTime = [End].ToUniversalTime
                    .TaskData = Task
                    If (WithCnnDta = True) Then
                        .ConnAddrLoc = _LocAddr
                        .ConnAddrRem = _RemAddr
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryTime = WriteData(oEntr)
            Catch ex As Exception
                AddEntryTime = False
            End Try
        End Function

        ''' <summary>
        ''' Writes a request entry and returns an object for the later response. With RtrnRespTrafic
        ''' True it returns a new, unwritten entry built from the request with arguments 0, an empty
        ''' string and 0, which can be passed to AddEntryTrafic(RespTrfc). Otherwise it returns the
        ''' request itself, usable as xRequest. Nothing means the request was not written or an
        ''' exception occurred.
        ''' </summary>
        Public Function AddEntryTrafic(xCommand As String, xLink As String, xProgramm As String, xDataLen As Long, xRequestID As String, RtrnRespTrafic As Boolean) As KsSvrLogEntryTrafic
            Dim oEntrRqst As KsSvrLogEntryTrafic
            Dim oEntrResp As KsSvrLogEntryTrafic
            Try
                AddEntryTrafic = Nothing
                oEntrRqst = New KsSvrLogEntryTrafic(xCommand, xLink, xProgramm, xDataLen, xRequestID)
                With oEntrRqst
                    ' Traffic entries always take the wrapper's addresses; the protocol is filled
                    ' in only when the constructor left it empty.
                    .ConnAddrLoc = _LocAddr
                    .ConnAddrRem = _RemAddr
                    If (String.IsNullOrEmpty(.ConnProt) = True) Then
                        .ConnProt = _CnnProt
                    End If
                End With
                ' No response object is handed out for a request that never reached the log.
                If (WriteData(oEntrRqst) = False) Then
                    AddEntryTrafic = Nothing
                    Exit Function
                End If

                If (RtrnRespTrafic = True) Then
                    oEntrResp = New KsSvrLogEntryTrafic(0, "", 0, oEntrRqst)
                    AddEntryTrafic = oEntrResp
                Else
                    AddEntryTrafic = oEntrRqst
                End If
            Catch ex As Exception
                AddEntryTrafic = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Response without a linked request, with the same address and protocol handling as the
        ''' request overload.
        ''' </summary>
        Public Function AddEntryTrafic(xRespCode As Integer, xRespMsg As String, xDataLen As Long) As Boolean
            Dim oEntrResp As KsSvrLogEntryTrafic
            Try
                AddEntryTrafic = False
                oEntrResp = New KsSvrLogEntryTrafic(xRespCode, xRespMsg, xDataLen)
                With oEntrResp
                    .ConnAddrLoc = _LocAddr
                    .ConnAddrRem = _RemAddr
                    If (String.IsNullOrEmpty(.ConnProt) = True) Then
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryTrafic = WriteData(oEntrResp)
            Catch ex As Exception
                AddEntryTrafic = False
            End Try
        End Function

        ''' <summary>
        ''' Response that carries the request's command, link, start time and ID as separate values
        ''' instead of as a request entry.
        ''' </summary>
        Public Function AddEntryTrafic(xRespCode As Integer, xRespMsg As String, xDataLen As Long, xRqstCmd As String, xRqstLnk As String, xRqstStt As DateTime, xRqstID As String) As Boolean
            Dim oEntrResp As KsSvrLogEntryTrafic
            Try
                AddEntryTrafic = False
                oEntrResp = New KsSvrLogEntryTrafic(xRespCode, xRespMsg, xDataLen, xRqstCmd, xRqstLnk, xRqstStt, xRqstID)
                With oEntrResp
                    .ConnAddrLoc = _LocAddr
                    .ConnAddrRem = _RemAddr
                    If (String.IsNullOrEmpty(.ConnProt) = True) Then
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryTrafic = WriteData(oEntrResp)
            Catch ex As Exception
                AddEntryTrafic = False
            End Try
        End Function

        ''' <summary>
        ''' Response built from a request entry, such as the one returned by the first
        ''' AddEntryTrafic overload with RtrnRespTrafic False.
        ''' </summary>
        Public Function AddEntryTrafic(xRespCode As Integer, xRespMsg As String, xDataLen As Long, xRequest As KsSvrLogEntryTrafic) As Boolean
            Dim oEntrResp As KsSvrLogEntryTrafic
            Try
                AddEntryTrafic = False
                oEntrResp = New KsSvrLogEntryTrafic(xRespCode, xRespMsg, xDataLen, xRequest)
                With oEntrResp
                    .ConnAddrLoc = _LocAddr
                    .ConnAddrRem = _RemAddr
                    If (String.IsNullOrEmpty(.ConnProt) = True) Then
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryTrafic = WriteData(oEntrResp)
            Catch ex As Exception
                AddEntryTrafic = False
            End Try
        End Function

        ''' <summary>
        ''' Writes a prepared traffic entry after overwriting its addresses with the wrapper's
        ''' current ones, keeping its protocol if it is already set. A Nothing entry fails on the
        ''' first member access and returns False.
        ''' </summary>
        Public Function AddEntryTrafic(RespTrfc As KsSvrLogEntryTrafic) As Boolean
            Try
                With RespTrfc
                    .ConnAddrLoc = _LocAddr
                    .ConnAddrRem = _RemAddr
                    If (String.IsNullOrEmpty(.ConnProt) = True) Then
                        .ConnProt = _CnnProt
                    End If
                End With
                AddEntryTrafic = WriteData(RespTrfc)
            Catch ex As Exception
                AddEntryTrafic = False
            End Try
        End Function

        ''' <summary>
        ''' Passes any prepared entry straight to WriteData, without adding context, time or
        ''' connection data, so those stay as the caller set them.
        ''' </summary>
        Public Function AddEntryXXClass(Entry As KsSvrLogEntryBase) As Boolean
            Try
                AddEntryXXClass = WriteData(Entry)
            Catch ex As Exception
                AddEntryXXClass = False
            End Try
        End Function

        ''' <summary>
        ''' Every entry reaches the logger only through this method. Without a logger it returns
        ''' True and writes nothing. When the logger's AddData reports False, the result is False
        ''' regardless of LineOk.
        ''' </summary>
        Private Function WriteData(Entry As KsSvrLogEntryBase) As Boolean

            Dim LineOk As Boolean
            Try
                WriteData = True
                If (_Logger IsNot Nothing) Then
                    ' On success the result is whatever LineOk holds after ProtLineOut. It starts
                    ' False. UseUTC takes effect only here, when the line is formatted;
                    ' TimeStampUTC is always taken from UtcNow.
                    If (_Logger.AddData(Entry.ProtLineOut(LineOk, _UseUTC)) = True) Then
                        WriteData = LineOk
                    Else
                        WriteData = False
                    End If
                End If
            Catch ex As Exception
                WriteData = False
            End Try
        End Function
#End Region   ' End Funktions

    End Class
End Namespace
