Imports ObleZa.Common.Json
Imports ObleZa.Common20.BinData

Namespace Data.DB

  ''' <summary> information about the usage of a database connection </summary>
  Public Class KsDbConnInfoItem
    Implements ObleZa.Common.Json.IKsJsnItem
    Implements ObleZa.Common20.BinData.IKsBinSerial
#Region "V&T"
#Region "V"

    '''<summary> Binary serialization type identifier </summary>
    Private Const cBinSerType As Integer = &H80000200

    '''<summary> Name of ProgName/Json ID</summary>
    Private Const cNmeProgName As String = "ProgName"
    '''<summary> Name of StartTime/Json ID</summary>
    Private Const cNmeStartTime As String = "StartTime"
    '''<summary> Name of LastCnnStart/Json ID</summary>
    Private Const cNmeLastCnnStart As String = "LastCnnStart"
    '''<summary> Name of Duration/Json ID</summary>
    Private Const cNmeDuration As String = "Duration"
    '''<summary> Name of 'CnnDurLast'/Json ID</summary>
    Private Const cNmeCnnDurLast As String = "CnnDurLast"
    '''<summary> Name of 'CnnDurTotal'/Json ID</summary>
    Private Const cNmeCnnDurTotal As String = "CnnDurTotal"
    '''<summary> Name of LastAccess/Json ID</summary>
    Private Const cNmeLastAccess As String = "LastAccess"
    '''<summary> Name of InstanceID/Json ID</summary>
    Private Const cNmeInstanceID As String = "InstanceID"
    '''<summary> Name of Context/Json ID</summary>
    Private Const cNmeContext As String = "Context"
    '''<summary> Name of ConnectionName/Json ID </summary>
    Private Const cNmeConnectionName As String = "ConnectionName"
    '''<summary> Name of InUse/Json ID</summary>
    Private Const cNmeInUse As String = "InUse"
    '''<summary> Name of IsConn/Json ID</summary>
    Private Const cNmeIsConn As String = "IsConn"
    '''<summary> Name of IsDisp/Json ID</summary>
    Private Const cNmeIsDisp As String = "IsDisp"

    '''<summary> Memberfield for ProgName (Name of program or process or service which has opened the connection) </summary>
    Private _ProgName As String = String.Empty
    '''<summary> Memberfield for StartTime (application start time) </summary>
    Private _StartTime As DateTime
    '''<summary> Memberfield for LastCnnStart (last connection open time) </summary>
    Private _LastCnnStart As DateTime
    '''<summary> Memberfield for Duration (application time duration) </summary>
    Private _Duration As TimeSpan
    '''<summary> Memberfield for CnnDurLast (connection time duration of the last opened connection) </summary>
    Private _CnnDurLast As TimeSpan
    '''<summary> Memberfield for CnnDurTotal (total of connection times for this connection i
    '''.e. not more than application duration) </summary>
    Private _CnnDurTotal As TimeSpan
    '''<summary> Memberfield for LastAccess (time of last action access for connection,
    ''' e.g. closing the connection) </summary>
    Private _LastAccess As DateTime = DateTime.UtcNow
    '''<summary> Memberfield for InstanceID </summary>
    Private _InstanceID As String = String.Empty
    '''<summary> Memberfield for Context, likely as caller method name or purpose </summary>
    Private _Context As String = String.Empty
    '''<summary> Memberfield for ConnectionName </summary>
    Private _ConnectionName As String = String.Empty
    '''<summary> Memberfield for InUse </summary>
    Private _InUse As Boolean = False
    '''<summary> Memberfield for IsConn </summary>
    Private _IsConn As Boolean = False
    '''<summary> Memberfield for IsDisp </summary>
    Private _IsDisp As Boolean = False
#End Region ' V

    '''<summary> Text handler to provide string converting function </summary>
    Private _TxtHdl As New KsBinConvertHelper
#End Region ' V&T
#Region "P"

    ''' <summary> Context, likely as caller method name or purpose </summary>
    ''' <value>This is a context string for the connection and is read/write property, based on memberfield Context</value>
    Public Property Context As String
      Get
        Return _Context
      End Get
      Set(value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string, so Trim never fails
        ' on Nothing and the field is never Nothing. The same applies to the other string setters.
        _Context = (String.Empty & value).Trim
      End Set
    End Property

    ''' <summary> Time instant of application start, UTC time </summary>
    ''' <value>This is the UTC time of the application start</value>
    ''' <remarks>Read/write property, based on memberfield StartTime</remarks>
    Public Property StartTime As System.DateTime
      Get
        Return _StartTime
      End Get
      Set(value As DateTime)
        _StartTime = value
      End Set
    End Property

    ''' <summary> time duration for application </summary>
    ''' <value>The value time span represents the duration of an application</value>
    ''' <remarks>Read/write property, based on memberfield Duration</remarks>
    Public Property Duration As System.TimeSpan
      Get
        Return _Duration
      End Get
      Set(value As TimeSpan)
        _Duration = value
      End Set
    End Property

    ''' <summary> Time instant of last connection open </summary>
    ''' <value>This is the UTC time of the last opening the connection</value>
    ''' <remarks>Read/write property, based on memberfield LastCnnStart</remarks>
    Public Property ConnStart As System.DateTime
      Get
        Return _LastCnnStart
      End Get
      Set(value As DateTime)
        _LastCnnStart = value
      End Set
    End Property

    ''' <summary> Time duration for this connections open </summary>
    ''' <value>The value time span represents the duration of this connection 
    ''' which is valid until next access</value>
    ''' <remarks>Read/write property, based on memberfield CnnDurLast</remarks>
    Public Property ConnDurationActual As System.TimeSpan
      Get
        Return _CnnDurLast
      End Get
      Set(value As TimeSpan)
        _CnnDurLast = value
      End Set
    End Property

    ''' <summary> Time duration of all connections sum </summary>
    ''' <value>The value time span represents the duration of all
    ''' already made connections</value>
    ''' <remarks>Read/write property, based on memberfield CnnDurTotal</remarks>
    Public Property ConnDurationTotal As System.TimeSpan
      Get
        Return _CnnDurTotal
      End Get
      Set(value As TimeSpan)
        _CnnDurTotal = value
      End Set
    End Property

    ''' <summary> Time instant of last access to connection in UTC time </summary>
    ''' <value>Get or sets the last access time, saved in UTC time </value>
    ''' <returns>Returns the last access time, given in UTC time </returns>
    ''' <remarks>Read/write property, based on memberfield LastAccess</remarks>
    Public Property LastAccess As System.DateTime
      Get
        Return _LastAccess
      End Get
      Set(value As DateTime)
        ' Only LastAccess is normalised to UTC. Values of Kind Unspecified are treated as local by
        ' ToUniversalTime and shifted, while the other DateTime properties store their value
        ' exactly as given.
        If value.Kind = DateTimeKind.Utc Then
          _LastAccess = value
        Else
          _LastAccess = value.ToUniversalTime
        End If
      End Set
    End Property

    ''' <summary> name of program or process or service which has opened the connection </summary>
    ''' <value>This is the name of program or process or service which has opened the connection</value>
    ''' <remarks>Read/write property, based on memberfield ProgName</remarks>
    Public Property ProgramName As String
      Get
        Return _ProgName
      End Get
      Set(value As String)
        _ProgName = (String.Empty & value).Trim
      End Set
    End Property

    ''' <summary> identification as common in the network or inter-process communication (IPC) </summary>
    ''' <value>This is the identification as common in the network or inter-process communication (IPC)</value>
    ''' <remarks>Read/write property, based on memberfield ConnectionName</remarks>
    Public Property ConnectionName As String
      Get
        Return _ConnectionName
      End Get
      Set(value As String)
        _ConnectionName = (String.Empty & value).Trim
      End Set
    End Property

    ''' <summary> identification as unique within the own process </summary>
    ''' <value>This is the identification as unique within the own process</value>
    ''' <remarks>Read/write property, based on memberfield InstanceID</remarks>
    Public Property InstanceID As String
      Get
        Return _InstanceID
      End Get
      Set(value As String)
        _InstanceID = (String.Empty & value).Trim
      End Set
    End Property

    ''' <summary> identification InUse </summary>
    ''' <value>This is the identification as InUse</value>
    ''' <remarks>Read/write property, based on memberfield InUse</remarks>
    Public Property InUse As Boolean
      Get
        Return _InUse
      End Get
      Set(value As Boolean)
        _InUse = value
      End Set
    End Property

    ''' <summary> true when connection opened </summary>
    Public Property IsConnected As Boolean
      Get
        Return _IsConn
      End Get
      Set(value As Boolean)
        _IsConn = value
      End Set
    End Property

    ''' <summary> true when connection disposed </summary>
    Public Property IsDispose As Boolean
      Get
        Return _IsDisp
      End Get
      Set(value As Boolean)
        _IsDisp = value
      End Set
    End Property
#End Region ' P
#Region "M"

    ''' <summary> method gives the object as string representation </summary>
    Public Overrides Function ToString() As String
      Dim sRes As String = ToString(False)
      ' An empty result means the formatting threw, so the default type name is returned instead.
      If String.IsNullOrEmpty(sRes) Then
        Return MyBase.ToString()
      End If
      Return sRes
    End Function

    ''' <summary> method gives the object as string representation </summary>
    ''' <param name="GetHeader">When true, the string contains the column titles
    ''' With false sends a data line</param>
    ''' <returns>Returns the string or empty string on error</returns>
    Public Overloads Function ToString(GetHeader As Boolean) As String
      Try
        Dim sRes As String = String.Empty
        If GetHeader Then
          sRes = " " & "ID".PadRight(40) & " | " _
                      & "Start".PadRight(25) & " | " _
                      & "Last Access".PadRight(25) & " | " _
                      & "tot. accessdur.".PadLeft(20) & " | " _
                      & "last accessdur.".PadLeft(20) & " | IsCnn | IsDsp | " _
                      & "Name".PadRight(40) & vbNewLine _
                      & " " & "-".PadRight(40, "-"c) & "-+-" _
                      & "-".PadRight(25, "-"c) & "-+-" _
                      & "-".PadRight(25, "-"c) & "-+-" _
                      & "-".PadLeft(20, "-"c) & "-+-" _
                      & "-".PadLeft(20, "-"c) & "-+-------+-------+-" _
                      & "".PadRight(40, "-"c)
        Else
          ' Columns are padded to the widths used in the header line, and both parts must keep the
          ' same widths. PadRight and PadLeft never truncate, so a value longer than its column
          ' (for example an InstanceID over 40 characters) shifts every later column to the right.
          ' The "/" in the date formats is replaced by the current culture's date separator, and
          ' times are printed as stored, without any conversion.
          sRes = " " & _InstanceID.PadRight(40) & " | " _
                      & _StartTime.ToString("dd/MM/yy HH:mm:ss.fff").PadRight(25) & " | " _
                      & _LastAccess.ToString("dd/MM/yy HH:mm:ss.fff").PadRight(25) & " | " _
                      & _CnnDurTotal.TotalSeconds.ToString("#,##0.00").PadLeft(20) & " | " _
                      & _CnnDurLast.TotalSeconds.ToString("#,##0.00").PadLeft(20) & " |   " _
                      & KsStdHelper.BoolToString(_IsConn) & "   |   " _
                      & KsStdHelper.BoolToString(_IsDisp) & "   | " _
                      & _ConnectionName.PadRight(40)
        End If
        Return sRes
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    ''' <summary> interface member to populate the object data from a json text </summary>
    ''' <param name="JsnText">Json text to populate from</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>Similar to IJsonItem members, see partner classes</remarks>
    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
      Try
        Dim JsnObj As New KsJsnObject
        ' The text is parsed before any field is touched, so a parse failure leaves the object
        ' unchanged.
        If JsnObj.FromJson(JsnText) Then
          Return SetItemDataFromJsnObj(JsnObj)
        Else
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary> interface member to populate the object data from a json object </summary>
    ''' <param name="JsnObj">Json object to populate from</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>Similar to IJsonItem members, see partner classes</remarks>
    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
      Try
        Dim Res As Boolean = True
        Dim sBase As String = String.Empty
        ' DirectCast throws if JsnObj is a different IKsJsnConvert implementation; the Catch turns
        ' that into False.
        Dim JO As KsJsnObject = DirectCast(JsnObj, KsJsnObject)
        Dim JH As New KsJsnObjHandler
        Dim B As New KsBoolFlag(True)
        B.TriggerTrue = False

        Dim Val64 As Int64 = 0
        With JH
          ' Every field is looked up, even after an earlier lookup has failed. Fields that were
          ' found stay set, even when the overall result is False.
          B.BoolVal = .GetValOfObjString(JO, cNmeProgName, _ProgName)
          B.BoolVal = .GetValOfObjDate(JO, cNmeStartTime, "", _StartTime)
          B.BoolVal = .GetValOfObjDate(JO, cNmeLastCnnStart, "", _LastCnnStart)
          ' Durations travel as tick counts of 100 ns each, for example 1.5 s is 15,000,000 ticks.
          B.BoolVal = .GetValOfObjInt64(JO, cNmeDuration, Val64) : _Duration = TimeSpan.FromTicks(Val64)
          B.BoolVal = .GetValOfObjInt64(JO, cNmeCnnDurLast, Val64) : _CnnDurLast = TimeSpan.FromTicks(Val64)
          B.BoolVal = .GetValOfObjInt64(JO, cNmeCnnDurTotal, Val64) : _CnnDurTotal = TimeSpan.FromTicks(Val64)
          B.BoolVal = .GetValOfObjDate(JO, cNmeLastAccess, "", _LastAccess)
          B.BoolVal = .GetValOfObjString(JO, cNmeInstanceID, _InstanceID)
          B.BoolVal = .GetValOfObjString(JO, cNmeContext, _Context)
          B.BoolVal = .GetValOfObjString(JO, cNmeConnectionName, _ConnectionName)
          B.BoolVal = .GetValOfObjBool(JO, cNmeInUse, _InUse)
          B.BoolVal = .GetValOfObjBool(JO, cNmeIsConn, _IsConn)
          B.BoolVal = .GetValOfObjBool(JO, cNmeIsDisp, _IsDisp)
        End With
        Return B.BoolVal
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary> interface member to populate the json object from object data </summary>
    ''' <param name="JsnObj">json object to populate to</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>Similar to IJsonItem members, see partner classes</remarks>
    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
      Try
        Dim Res As Boolean = True

        ' A new object is filled here, and the caller's reference is replaced only at the end. On
        ' failure it is set to Nothing rather than left partly filled.
        Dim JO As New KsJsnObject
        Dim JH As New KsJsnObjHandler
        Dim B As New KsBoolFlag(True)
        B.TriggerTrue = False

        With JH
          B.BoolVal = .SetValOfObjString(JO, cNmeProgName, _ProgName)
          B.BoolVal = .SetValOfObjDate(JO, cNmeStartTime, "", _StartTime)
          B.BoolVal = .SetValOfObjDate(JO, cNmeLastCnnStart, "", _LastCnnStart)
          B.BoolVal = .SetValOfObjInt64(JO, cNmeDuration, _Duration.Ticks)
          B.BoolVal = .SetValOfObjInt64(JO, cNmeCnnDurLast, _CnnDurLast.Ticks)
          B.BoolVal = .SetValOfObjInt64(JO, cNmeCnnDurTotal, _CnnDurTotal.Ticks)
          B.BoolVal = .SetValOfObjDate(JO, cNmeLastAccess, "", _LastAccess)
          B.BoolVal = .SetValOfObjString(JO, cNmeInstanceID, _InstanceID)
          B.BoolVal = .SetValOfObjString(JO, cNmeContext, _Context)
          B.BoolVal = .SetValOfObjString(JO, cNmeConnectionName, _ConnectionName)
          B.BoolVal = .SetValOfObjBool(JO, cNmeInUse, _InUse)
          B.BoolVal = .SetValOfObjBool(JO, cNmeIsConn, _IsConn)
          B.BoolVal = .SetValOfObjBool(JO, cNmeIsDisp, _IsDisp)
        End With

        If B.BoolVal Then
          JsnObj = JO
        Else
          JsnObj = Nothing
        End If

        Return B.BoolVal
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary> get object data as json encoded string </summary>
    ''' <param name="JsnText">Will be filled with the json encoded string</param>
    ''' <returns>Returns True on success, false on error</returns>
    ''' <remarks>Similar to IJsonItem members, see partner classes</remarks>
    Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
      Try
        Dim JO As IKsJsnConvert = Nothing
        If Me.SetJsnObjFromItemData(JO) Then
          Return JO.ToJson(JsnText, WithFormat)
        Else
          Return False
        End If
      Catch ex As Exception
        ' JsnText is cleared only when an exception occurs. When SetJsnObjFromItemData returns
        ' False, JsnText is left as the caller passed it.
        JsnText = String.Empty
        Return False
      End Try
    End Function

    ''' <summary> read an object from a byte field </summary>
    ''' <param name="Buffer">byte buffer with data, which will be moved For each read operation, no
    '''         check For Is end of buffer will be done, because the length of an entry is
    '''         given by the structure</param>
    ''' <param name="Offset">Position in the buffer to read from, Is also moved with every operation, so
    '''         the position after reading the last data value can be used</param>
    ''' <returns>True On success, False On error</returns>
    ''' <remarks>Similar to IBinSerial members, see partner classes</remarks>
    Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
      Try
        Dim Res As Boolean = True
        ' The stored length is read at Offset, and 4 is added so the window also covers the prefix
        ' itself, because the stream overload reads the prefix again. For example, a prefix of 120
        ' at Offset 10 gives a window over bytes 10 to 133 (124 bytes). If Offset plus that count
        ' runs past the end of Buffer, the MemoryStream constructor throws and the method returns
        ' False.
        Dim MyLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
        Dim MS As New IO.MemoryStream(Buffer, Offset, MyLen)
        ' Position 0 of this window is the byte at Offset in Buffer, where the length prefix
        ' begins.
        MS.Position = 0

        Dim MyStream As IO.Stream = MS
        Return FromBytes(MyStream)
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary> read an object from a file or memorystream, which must be open </summary>
    ''' <param name="Stream">open stream to read from</param>
    ''' <returns>True On success, False On error</returns>
    ''' <remarks>Similar to IBinSerial members, see partner classes, 
    ''' stream position will be changed accordingly</remarks>
    Public Function FromBytes(ByRef Stream As IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
      Try
        Dim Res As Boolean = True

        Dim MR As New IO.BinaryReader(Stream)

        Dim MyLen As Long = MR.ReadInt32
        Dim MyStartPos As Long = Stream.Position
        Dim MyTyp As Integer = MR.ReadInt32
        ' The type tag is checked before any field is touched, so a mismatch leaves the object
        ' unchanged. The stream has still moved 8 bytes past the prefix and the tag.
        If MyTyp <> cBinSerType Then Return False

        Dim MyStrLen As Integer = 0
        With MR
          ' Fields are read back in exactly the order GetBytes writes them, with no markers
          ' between them, so both methods must change together. If an exception occurs partway
          ' through, the fields already read stay overwritten and the method returns False.
          _ProgName = _TxtHdl.ReadStringUTF8(.BaseStream)
          ' FromBinary restores the DateTimeKind stored by ToBinary. Local values are converted to
          ' the local time of the machine that reads them.
          _StartTime = DateTime.FromBinary(.ReadInt64)
          _LastCnnStart = DateTime.FromBinary(.ReadInt64)
          _Duration = TimeSpan.FromTicks(.ReadInt64)
          _CnnDurLast = TimeSpan.FromTicks(.ReadInt64)
          _CnnDurTotal = TimeSpan.FromTicks(.ReadInt64)
          _LastAccess = DateTime.FromBinary(.ReadInt64)
          _InstanceID = _TxtHdl.ReadStringUTF8(.BaseStream)
          _Context = _TxtHdl.ReadStringUTF8(.BaseStream)
          _ConnectionName = _TxtHdl.ReadStringUTF8(.BaseStream)
          ' Any nonzero byte reads as True; the writer uses 255 for True and 0 for False.
          _InUse = If(.ReadByte = 0, False, True)
          _IsConn = If(.ReadByte = 0, False, True)
          _IsDisp = If(.ReadByte = 0, False, True)
        End With

        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary> get the byte data for the object or an empty byte field on error </summary>
    ''' <returns>The byte field with data</returns>
    Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
      Try
        Dim Res As Byte()
        Dim MS As New IO.MemoryStream
        Dim MyStream As IO.Stream = MS
        ' On failure the result is an empty array, never Nothing.
        If GetBytes(MyStream) Then
          Res = MS.ToArray
        Else
          Res = New Byte() {}
        End If
        MS.Dispose()
        Return Res
      Catch ex As Exception
        Return New Byte() {}
      End Try
    End Function

    ''' <summary> write an object to a memorystream or file which must be open </summary>
    ''' <param name="Stream">stream to write to</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>Similar to IBinSerial members, see partner classes as well as
    ''' stream position is modified accordingly to new addon</remarks>
    Public Function GetBytes(ByRef Stream As IO.Stream) As Boolean Implements IKsBinSerial.GetBytes
      Try
        Dim Res As Boolean = True
        Dim MW As New IO.BinaryWriter(Stream)
        ' The prefix is calculated before writing rather than measured afterwards. If
        ' GetPayLoadLen stops matching the bytes actually written below, anything that relies on
        ' the prefix to find or skip this record gets a wrong length. GetPayLoadLen returns 0 on
        ' error, which makes the prefix 4.
        Dim MyLen As Int32 = GetTotalLen()
        With MW
          .Write(MyLen)
          .Write(cBinSerType)

          Dim MyError As Boolean = False
          ' String write failures are collected here, but the remaining fields are still written.
          ' On failure the stream holds a full-length record while the method returns False.
          MyError = MyError Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ProgName)
          .Write(_StartTime.ToBinary)
          .Write(_LastCnnStart.ToBinary)
          .Write(_Duration.Ticks)
          .Write(_CnnDurLast.Ticks)
          .Write(_CnnDurTotal.Ticks)
          .Write(_LastAccess.ToBinary)
          MyError = MyError Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _InstanceID)
          MyError = MyError Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Context)
          MyError = MyError Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ConnectionName)
          ' True is written as 255 and False as 0; the reader accepts any nonzero byte as True.
          .Write(CByte(If(_InUse, 255, 0)))
          .Write(CByte(If(_IsConn, 255, 0)))
          .Write(CByte(If(_IsDisp, 255, 0)))

          Return Not MyError
        End With
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary> calculate object payload length </summary>
    ''' <returns>Returns the payload length or 0 on error</returns>
    ''' <remarks>Total length, see GetTotalLen()</remarks>
    Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
      Try
        Dim ResLen As Integer = 0

        ' This is a fixed byte count added to the UTF-8 string sizes. It must be kept in step with
        ' the non-string fields that GetBytes writes after the type tag; GetTotalLen adds the tag.
        ResLen = 51
        With _TxtHdl
          ResLen += .GetSizeUTF8(_ProgName) +
                    .GetSizeUTF8(_InstanceID) +
                    .GetSizeUTF8(_Context) +
                    .GetSizeUTF8(_ConnectionName)
        End With
        Return ResLen
      Catch ex As Exception
        Return 0
      End Try
    End Function

    ''' <summary> calculate object total length including length prefix </summary>
    ''' <returns>Returns the total length of the object or 0 on error
    ''' This isn't serialized data length containing 4 bytes prefix</returns>
    Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
      ' This is the value that GetBytes writes as the length prefix.
      Return GetPayLoadLen() + 4
    End Function
#End Region ' M
  End Class
End Namespace
