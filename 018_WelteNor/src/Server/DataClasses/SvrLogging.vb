' Defines three serializable server records whose properties carry TLV tag attributes: a trace-log
' entry that can hold an exception both as text and as a Base64 BinaryFormatter payload, a
' load-indicator entry with duration and byte counts, and a task item keyed by connection and
' request ID. Both log classes override the same Date, ServerIP, SvrPort, SvrTypeName and Duration
' members of QuavitoSvrLogBase, and each gives them tags &H10001 to &H10005. Its own fields take
' the tags that follow. In the trace log, the exception constructors call SetExcptObject, which
' fills ExcptMsg and ExcptType and stores the serialized object. GetExcptObject reverses that
' through a private binder that admits only a narrow set of types. Most string setters turn
' Nothing into an empty string and trim; the few that do not are noted.
Imports System.IO
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Server.DataClasses

   ''' <summary>
   ''' este objeto conserva una excepción original (con todos sus datos)
   ''' </summary>
   <Serializable()>
   <QuavitoHandleTlv(&H1010A, KsTlvBinDataTypes.TlvClass)>
   <QuavitoCodeInfo("John Sample", "10.03.2010", "0.1.0", LastChangeDesc:="")>
   Public Class QuavitoSvrTraceLog
      Inherits QuavitoSvrLogBase

      ''' <summary>
      ''' Field initializers run for every constructor, so even the parameterless one stamps the
      ''' entry with its creation time; the other constructors set it again, either to Now or to a
      ''' date the caller supplies.
      ''' </summary>
      Private _Date As DateTime = Now
      Private _SvrIp As String = String.Empty
      Private _Port As Integer = 0
      Private _SvrTypeName As String = String.Empty
      Private _LogLevel As Integer = 0
      Private _Function As String = String.Empty
      Private _WorkMsg As String = String.Empty
      ' info about exceptions of special interest	
      Private _ExcptType As String = String.Empty
      Private _ExcptMsg As String = String.Empty
      ''' <summary>
      ''' Holds the Base64 text of the BinaryFormatter payload written by SerializeExcept; an empty
      ''' string means no object is stored, and GetExcptObject then returns Nothing.
      ''' </summary>
      Private _FullExcptData As String = String.Empty
      ''' <summary>
      ''' Starts at -1, a value the Duration setter can never produce because it raises negatives to
      ''' 0, so -1 remains only while Duration has not been assigned through the property.
      ''' </summary>
      Private _Duration As Integer = -1

      Sub New()
         MyBase.New()
      End Sub

      ''' <summary>
      ''' xMsg goes to WorkMsg, not ExcptMsg. The three-argument overload with a Dummy object never
      ''' uses Dummy; it only makes the signature differ so that the same two strings land in
      ''' ExcptMsg instead.
      ''' </summary>
      Public Sub New(ByVal xFunction As String, ByVal xMsg As String)
         [Date] = Now
         [Function] = xFunction
         WorkMsg = xMsg
      End Sub

      Public Sub New(ByVal xLogLevel As Integer, ByVal xFunction As String, ByVal xMsg As String)
         [Date] = Now
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xMsg
      End Sub

      Public Sub New(ByVal xDate As DateTime, ByVal xServerIP As String, ByVal xSvrPort As Integer, ByVal xSvrTypeName As String, ByVal xLogLevel As Integer, _
                     ByVal xFunction As String, ByVal xMsg As String)
         [Date] = xDate
         ServerIP = xServerIP
         SvrPort = xSvrPort
         SvrTypeName = xSvrTypeName
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xMsg
      End Sub

      ''' <summary>
      ''' The Exception and Object overloads do the same work, and an argument typed as Exception
      ''' selects this one. Any other object goes through SetExcptObject, which still tries to
      ''' serialize it but leaves ExcptMsg empty.
      ''' </summary>
      Public Sub New(ByVal xFunction As String, ByVal ExcptObj As Exception)
         [Date] = Now
         [Function] = xFunction
         SetExcptObject(ExcptObj)
      End Sub

      Public Sub New(ByVal xFunction As String, ByVal ExcptObj As Object)
         [Date] = Now
         [Function] = xFunction
         SetExcptObject(ExcptObj)
      End Sub

      Public Sub New(ByVal xFunction As String, ByVal xExcptMsg As String, ByVal Dummy As Object)
         [Date] = Now
         [Function] = xFunction
         ExcptMsg = xExcptMsg
      End Sub

      Public Sub New(ByVal xLogLevel As Integer, ByVal xFunction As String, ByVal ExcptObj As Exception)
         [Date] = Now
         LogLevel = xLogLevel
         [Function] = xFunction
         SetExcptObject(ExcptObj)
      End Sub

      Public Sub New(ByVal xLogLevel As Integer, ByVal xFunction As String, ByVal ExcptObj As Object)
         [Date] = Now
         LogLevel = xLogLevel
         [Function] = xFunction
         SetExcptObject(ExcptObj)
      End Sub

      ''' <summary>
      ''' Argument order decides the target field: (function, message, level) stores the text as
      ''' ExcptMsg, while the (level, function, message) overload stores it as WorkMsg.
      ''' </summary>
      Public Sub New(ByVal xFunction As String, ByVal xExcptMsg As String, ByVal xLogLevel As Integer)
         [Date] = Now
         LogLevel = xLogLevel
         [Function] = xFunction
         ExcptMsg = xExcptMsg
      End Sub

      ''' <summary>
      ''' xParams goes into WorkMsg, next to the exception data that SetExcptObject fills in.
      ''' </summary>
      Public Sub New(ByVal xLogLevel As Integer, ByVal xFunction As String, ByVal ExcptObj As Exception, ByVal xParams As String)
         [Date] = Now
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xParams
         SetExcptObject(ExcptObj)
      End Sub

      Public Sub New(ByVal xLogLevel As Integer, ByVal xFunction As String, ByVal ExcptObj As Object, ByVal xParams As String)
         [Date] = Now
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xParams
         SetExcptObject(ExcptObj)
      End Sub

      Public Sub New(ByVal xLogLevel As Integer, ByVal xFunction As String, ByVal xExcptMsg As String, ByVal xParams As String)
         [Date] = Now
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xParams
         ExcptMsg = xExcptMsg
      End Sub

      ''' <summary>
      ''' These full overloads take the date and server identity from the caller instead of
      ''' defaulting Date to Now; the trace log's SvrPort setter keeps the port exactly as given,
      ''' without the 0 to 65535 clamp used by the load-indicator class.
      ''' </summary>
      Public Sub New(ByVal xDate As DateTime, ByVal xServerIP As String, ByVal xSvrPort As Integer, ByVal xSvrTypeName As String, ByVal xLogLevel As Integer, _
                             ByVal xFunction As String, ByVal ExcptObj As Exception, ByVal xParams As String)
         [Date] = xDate
         ServerIP = xServerIP
         SvrPort = xSvrPort
         SvrTypeName = xSvrTypeName
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xParams
         SetExcptObject(ExcptObj)
      End Sub

      Public Sub New(ByVal xDate As DateTime, ByVal xServerIP As String, ByVal xSvrPort As Integer, ByVal xSvrTypeName As String, ByVal xLogLevel As Integer, _
                             ByVal xFunction As String, ByVal ExcptObj As Object, ByVal xParams As String)
         [Date] = xDate
         ServerIP = xServerIP
         SvrPort = xSvrPort
         SvrTypeName = xSvrTypeName
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xParams
         SetExcptObject(ExcptObj)
      End Sub

      Public Sub New(ByVal xDate As DateTime, ByVal xServerIP As String, ByVal xSvrPort As Integer, ByVal xSvrTypeName As String, ByVal xLogLevel As Integer, _
                             ByVal xFunction As String, ByVal xExcptMsg As String, ByVal xParams As String)
         [Date] = xDate
         ServerIP = xServerIP
         SvrPort = xSvrPort
         SvrTypeName = xSvrTypeName
         LogLevel = xLogLevel
         [Function] = xFunction
         WorkMsg = xParams
         ExcptMsg = xExcptMsg
      End Sub

      ''' <summary>
      ''' Tags &amp;H10001 to &amp;H10005 are used for the same base-class members in
      ''' QuavitoSvrLoadIndictItem; the trace log's own fields continue from &amp;H10006 to
      ''' &amp;H1000B.
      ''' </summary>
      <QuavitoHandleTlv(&H10001, KsTlvBinDataTypes.Date)>
      Public Overrides Property [Date]() As DateTime
         Get
            Return _Date
         End Get
         Set(ByVal Value As DateTime)
            _Date = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10002, KsTlvBinDataTypes.AnsiText)>
      Public Overrides Property ServerIP() As String
         Get
            Return _SvrIp
         End Get
         Set(ByVal Value As String)
            ' Concatenating with an empty string turns Nothing into an empty string before Trim,
            ' so after assignment ServerIP is neither Nothing nor padded with spaces; the other
            ' trimming setters use the same pattern.
            _SvrIp = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10003, KsTlvBinDataTypes.I32)>
      Public Overrides Property SvrPort() As Integer
         Get
            Return _Port
         End Get
         Set(ByVal Value As Integer)
            _Port = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10004, KsTlvBinDataTypes.UnicodeText)>
      Public Overrides Property SvrTypeName() As String
         Get
            Return _SvrTypeName
         End Get
         Set(ByVal Value As String)
            _SvrTypeName = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10005, KsTlvBinDataTypes.I32)>
      Public Overrides Property Duration() As Integer
         Get
            Return _Duration
         End Get
         Set(ByVal Value As Integer)
            ' A negative input such as -250 is stored as 0. QuavitoSvrLoadIndictItem differs here:
            ' it stores -1 for negatives.
            If (Value < 0) Then Value = 0
            _Duration = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10006, KsTlvBinDataTypes.UnicodeText)>
      Public Property [Function]() As String
         Get
            Return _Function
         End Get
         Set(ByVal Value As String)
            _Function = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10007, KsTlvBinDataTypes.I32)>
      Public Property LogLevel() As Integer
         Get
            Return _LogLevel
         End Get
         Set(ByVal Value As Integer)
            _LogLevel = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10008, KsTlvBinDataTypes.UnicodeText)>
      Public Property WorkMsg() As String
         Get
            Return _WorkMsg
         End Get
         Set(ByVal Value As String)
            _WorkMsg = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10009, KsTlvBinDataTypes.UnicodeText)>
      Public Property ExcptType() As String
         Get
            Return _ExcptType
         End Get
         Set(ByVal Value As String)
            _ExcptType = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H1000A, KsTlvBinDataTypes.UnicodeText)>
      Public Property ExcptMsg() As String
         Get
            Return _ExcptMsg
         End Get
         Set(ByVal Value As String)
            _ExcptMsg = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H1000B, KsTlvBinDataTypes.AnsiText)>
      Public Property FullExcptDataB64() As String
         Get
            Return _FullExcptData
         End Get
         Set(ByVal Value As String)
            ' Only Nothing is normalised here; there is no Trim, so the Base64 text is kept
            ' exactly as given.
            _FullExcptData = "" & Value
         End Set
      End Property

      ''' <summary>
      ''' Rebuilds the stored object from the Base64 payload. Any failure is caught and yields
      ''' Nothing, as are an empty payload and a successful read; failures include text that is not
      ''' valid Base64, a payload naming a type the binder rejects, and a corrupt stream. Callers
      ''' therefore cannot tell an empty record from a failed read.
      ''' </summary>
      Public Function GetExcptObject() As Object
         Try
            If (_FullExcptData.Length = 0) Then Return Nothing
            ' -----
            Dim wMemStream As New MemoryStream(Convert.FromBase64String(_FullExcptData))
            Dim wBinFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder is asked about each type named in the payload and throws for anything
            ' outside its allowed set, which stops deserialization and lands in the Catch below.
            wBinFormatter.Binder = New ExcptBinder()
            Dim wObjData As Object = wBinFormatter.Deserialize(wMemStream)
            If (Not (wMemStream Is Nothing)) Then
               wMemStream.Close()
               wMemStream.Dispose()
            End If
            Return wObjData
         Catch ex As Exception
            Return Nothing
         End Try
      End Function

      ''' <summary>
      ''' Returns whether the object was serialized. The cast to Exception only feeds ExcptMsg. For
      ''' a non-Exception argument the cast throws, the Catch clears _ExcptMsg, and serialization is
      ''' still attempted. For Nothing, wExcp.Message throws and the Catch runs. SerializeExcept
      ''' then fails on GetType, so the result is False and FullExcptDataB64 is empty.
      ''' </summary>
      Public Function SetExcptObject(ByVal ExcptObj As Object) As Boolean
         Try
            Dim wExcp As Exception = ExcptObj
            ExcptMsg = wExcp.Message
            Return SerializeExcept(ExcptObj)
         Catch ex As Exception
            ' Writes the field directly rather than through ExcptMsg; the outcome is the same
            ' empty string.
            _ExcptMsg = String.Empty
            Return SerializeExcept(ExcptObj)
         End Try
      End Function

      Private Function SerializeExcept(ByVal Data As Object) As Boolean
         Try
            ' ExcptType is assigned before serializing, so when Serialize fails, for example on a
            ' type not marked serializable, the record keeps the type name while FullExcptDataB64
            ' is reset to empty.
            _ExcptType = Data.GetType.FullName
            Dim wBinFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim wMemStream As New MemoryStream
            ' ------
            wBinFormatter.Serialize(wMemStream, Data)
            ' ------
            wMemStream.Position = 0
            ' ------
            FullExcptDataB64 = Convert.ToBase64String(wMemStream.ToArray())
            If (Not (wMemStream Is Nothing)) Then
               wMemStream.Close()
               wMemStream.Dispose()
            End If

            Return True
         Catch ex As Exception
            FullExcptDataB64 = String.Empty
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Limits which types BinaryFormatter may create when GetExcptObject reads a payload. Allowed
      ''' are Exception and its subclasses, primitive types, String, and types whose full name
      ''' begins with System.Collections.ListDictionaryInternal. That last rule covers the
      ''' dictionary behind Exception.Data, and because it matches a prefix it also covers that
      ''' dictionary's nested types.
      ''' </summary>
      Private NotInheritable Class ExcptBinder
         Inherits System.Runtime.Serialization.SerializationBinder

         Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' throwOnError is False, so a name that cannot be resolved yields Nothing here and
            ' falls through to the SerializationException below rather than raising a type-load
            ' error.
            Dim wType As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If (Not (wType Is Nothing)) Then
               If (GetType(Exception).IsAssignableFrom(wType) OrElse wType.IsPrimitive OrElse wType Is GetType(String) _
                   OrElse ("" & wType.FullName).StartsWith("System.Collections.ListDictionaryInternal", StringComparison.Ordinal)) Then
                  Return wType
               End If
            End If
            Throw New System.Runtime.Serialization.SerializationException("type not allowed: " & typeName)
         End Function
      End Class

   End Class

   ' --- === ---
   ' --- === ---
   ' === === === 

   ''' <summary>
   ''' object for collecting indicators for server performance
   ''' </summary>
   <Serializable()>
   <QuavitoHandleTlv(&H1010B, KsTlvBinDataTypes.TlvClass)>
   <QuavitoCodeInfo("John Sample", "13.03.2010", "0.1.0", LastChangeDesc:="")>
   Public Class QuavitoSvrLoadIndictItem
      Inherits QuavitoSvrLogBase

      Private _Date As DateTime = Now
      Private _SvrIp As String = String.Empty
      Private _Port As Integer = 0
      Private _SvrTypeName As String = String.Empty
      ''' <summary>
      ''' In this class, negative durations collapse to -1, so -1 means either never set or set to a
      ''' negative value.
      ''' </summary>
      Private _Duration As Integer = -1
      ''' <summary>
      ''' There is no initializer, so Function returns Nothing until it is assigned, and its setter
      ''' stores the value untouched, unlike the trimming setters elsewhere in the file.
      ''' </summary>
      Private _function As String
      Private _BytesSent As ULong
      Private _BytesRec As ULong

      Sub New()
         MyBase.New()
      End Sub

      ''' <summary>
      ''' The short overloads leave the server identity fields empty or zero and keep Date at the
      ''' creation time set by the field initializer.
      ''' </summary>
      Public Sub New(ByVal xFunction As String)
         [Function] = xFunction
      End Sub

      Public Sub New(ByVal xFunction As String, ByVal xDuration As Integer)
         [Function] = xFunction
         Duration = xDuration
      End Sub

      Public Sub New(ByVal xFunction As String, ByVal xDuration As Integer, ByVal xBytesSent As ULong, ByVal xBytesRec As ULong)
         [Function] = xFunction
         Duration = xDuration
         BytesSent = xBytesSent
         BytesRec = xBytesRec
      End Sub

      Public Sub New(ByVal xDate As DateTime, ByVal xSvrIp As String, ByVal xPort As Integer, ByVal xSvrTypeName As String, ByVal xFunction As String, ByVal xDuration As Integer, _
                     ByVal xBytesSent As ULong, ByVal xBytesRec As ULong)
         [Date] = xDate
         ServerIP = xSvrIp
         SvrPort = xPort
         SvrTypeName = xSvrTypeName
         [Function] = xFunction
         Duration = xDuration
         BytesSent = xBytesSent
         BytesRec = xBytesRec
      End Sub

      <QuavitoHandleTlv(&H10001, KsTlvBinDataTypes.Date)>
      Public Overrides Property [Date]() As DateTime
         Get
            Return _Date
         End Get
         Set(ByVal Value As DateTime)
            _Date = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10002, KsTlvBinDataTypes.AnsiText)>
      Public Overrides Property ServerIP() As String
         Get
            Return _SvrIp
         End Get
         Set(ByVal Value As String)
            _SvrIp = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10003, KsTlvBinDataTypes.I32)>
      Public Overrides Property SvrPort() As Integer
         Get
            Return _Port
         End Get
         Set(ByVal Value As Integer)
            ' Clamps to the port range 0 to &HFFFF: -5 becomes 0, 70000 becomes 65535, and 8080 is
            ' kept.
            If (Value < 0) Then
               _Port = 0
            ElseIf (Value > &HFFFF) Then
               _Port = &HFFFF
            Else
               _Port = Value
            End If
         End Set
      End Property

      <QuavitoHandleTlv(&H10004, KsTlvBinDataTypes.UnicodeText)>
      Public Overrides Property SvrTypeName() As String
         Get
            Return _SvrTypeName
         End Get
         Set(ByVal Value As String)
            _SvrTypeName = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10005, KsTlvBinDataTypes.I32)>
      Public Overrides Property Duration() As Integer
         Get
            Return _Duration
         End Get
         Set(ByVal Value As Integer)
            If (Value < 0) Then
               _Duration = -1
            Else
               _Duration = Value
            End If
         End Set
      End Property

      <QuavitoHandleTlv(&H10006, KsTlvBinDataTypes.UnicodeText)>
      Public Property [Function]() As String
         Get
            Return _function
         End Get
         Set(ByVal Value As String)
            _function = Value
         End Set
      End Property

      ''' <summary>
      ''' The byte counters are the only U64-tagged values in the file; the Integer views further
      ''' down carry no tag attribute.
      ''' </summary>
      <QuavitoHandleTlv(&H10007, KsTlvBinDataTypes.U64)>
      Public Property BytesSent() As ULong
         Get
            Return _BytesSent
         End Get
         Set(ByVal Value As ULong)
            _BytesSent = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10008, KsTlvBinDataTypes.U64)>
      Public Property BytesRec() As ULong
         Get
            Return _BytesRec
         End Get
         Set(ByVal Value As ULong)
            _BytesRec = Value
         End Set
      End Property

      ''' <summary>
      ''' This is an Integer view of BytesSent, and counts above Integer.MaxValue read as 0 instead
      ''' of overflowing: 3,000,000,000 reads 0, while 1,500 reads 1500. A negative value cannot be
      ''' represented as ULong, so under VB's default overflow checking the setter's conversion
      ''' throws OverflowException.
      ''' </summary>
      Public Property BytesSentI32() As Integer
         Get
            If (_BytesSent > Integer.MaxValue) Then Return 0
            Return CType(_BytesSent, Integer)
         End Get
         Set(ByVal Value As Integer)
            _BytesSent = CType(Value, ULong)
         End Set
      End Property

      ''' <summary>
      ''' Same mapping as BytesSentI32, applied to BytesRec.
      ''' </summary>
      Public Property BytesRecI32() As Integer
         Get
            If (_BytesRec > Integer.MaxValue) Then Return 0
            Return CType(_BytesRec, Integer)
         End Get
         Set(ByVal Value As Integer)
            _BytesRec = CType(Value, ULong)
         End Set
      End Property

   End Class

   ' === === ===
   ' === === ===
   ' --- === ---

   <Serializable()>
   <QuavitoCodeInfo("John Sample", "12.03.2010", "0.1.0", LastChangeDesc:="")>
   <QuavitoHandleTlv(&H1010C, KsTlvBinDataTypes.TlvClass)>
   Public Class QuavitoSvrTaskItem

      ''' <summary>
      ''' The task item does not derive from QuavitoSvrLogBase and numbers its tags from &amp;H10001
      ''' again; ConnID and RequestID together form the key returned by GetKey.
      ''' </summary>
      Private _ConnID As String = String.Empty
      Private _RequestID As Integer
      Private _Data As String = String.Empty
      Private _Function As String = String.Empty
      Private _IsRequest As Boolean
      Private _RetCode As Integer
      Private _RetMsg As String = String.Empty
      ''' <summary>
      ''' Starts at 5. Retries and PleaseRetry carry no tag attribute, unlike the properties above
      ''' them.
      ''' </summary>
      Private _Retries As Integer = 5
      Private _PleaseRetry As Boolean = False

      Sub New()
      End Sub

      ''' <summary>
      ''' Assigns through the Retries setter, so out-of-range counts are clamped: -3 becomes 0, and
      ''' 250 becomes 100.
      ''' </summary>
      Public Sub New(ByVal xRetries As Integer)
         Retries = xRetries
      End Sub

      <QuavitoHandleTlv(&H10001, KsTlvBinDataTypes.UnicodeText)>
      Public Property ConnID() As String
         Get
            Return _ConnID
         End Get
         Set(ByVal Value As String)
            _ConnID = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10002, KsTlvBinDataTypes.I32)>
      Public Property RequestID() As Integer
         Get
            Return _RequestID
         End Get
         Set(ByVal Value As Integer)
            _RequestID = Value
         End Set
      End Property

      ''' <summary>
      ''' Trimmed like the other text fields, so any leading or trailing whitespace around the
      ''' Base64 text is dropped.
      ''' </summary>
      <QuavitoHandleTlv(&H10003, KsTlvBinDataTypes.AnsiText)>
      Public Property DataB64() As String
         Get
            Return _Data
         End Get
         Set(ByVal Value As String)
            _Data = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10004, KsTlvBinDataTypes.UnicodeText)>
      Public Property [Function]() As String
         Get
            Return _Function
         End Get
         Set(ByVal Value As String)
            _Function = ("" & Value).Trim()
         End Set
      End Property

      <QuavitoHandleTlv(&H10005, KsTlvBinDataTypes.Bool)>
      Public Property IsRequest() As Boolean
         Get
            Return _IsRequest
         End Get
         Set(ByVal Value As Boolean)
            _IsRequest = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10006, KsTlvBinDataTypes.I32)>
      Public Property ReturnCode() As Integer
         Get
            Return _RetCode
         End Get
         Set(ByVal Value As Integer)
            _RetCode = Value
         End Set
      End Property

      <QuavitoHandleTlv(&H10007, KsTlvBinDataTypes.UnicodeText)>
      Public Property ReturnMsg() As String
         Get
            Return _RetMsg
         End Get
         Set(ByVal Value As String)
            _RetMsg = ("" & Value).Trim()
         End Set
      End Property

      Public Function GetKey() As String
         ' Pads RequestID to ten digits, the width of Integer.MaxValue, so a non-negative ID never
         ' overflows the field: ConnID "abc" with RequestID 42 gives "abc0000000042". The custom
         ' format keeps the sign, so -42 gives "abc-0000000042".
         Return _ConnID & _RequestID.ToString("0000000000")
      End Function

      Public Property Retries() As Integer
         Get
            Return _Retries
         End Get
         Set(ByVal Value As Integer)
            ' Clamps to 0 through 100, as in the constructor example above.
            If (Value < 0) Then Value = 0
            If (Value > 100) Then Value = 100
            _Retries = Value
         End Set
      End Property

      Public Property PleaseRetry() As Boolean
         Get
            Return _PleaseRetry
         End Get
         Set(ByVal Value As Boolean)
            _PleaseRetry = Value
         End Set
      End Property

   End Class

End Namespace
