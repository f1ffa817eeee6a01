' Builds a remote-access command message: a command string, a client-side command ID, user and
' gateway credentials and session IDs, client and gateway software details, and a named parameter
' row. The message is turned into a length-prefixed binary record and sent as the payload of an
' HTTP message. On the sending side, SetToHttpObj calls GetBytes, and the Stream overload writes
' the total length (from GetTotalLen and GetPayLoadLen), the type number, three Int64 IDs, fifteen
' UTF-8 strings and then the parameters. On the receiving side, GetFromHttpObj checks the content
' type, copies the payload and calls FromBytes, which reads the fields back in the same order.
' That order must stay identical in GetBytes, FromBytes and GetPayLoadLen.
Imports System.IO


Namespace ProgAcc

   ''' <summary>
   ''' Most public methods catch exceptions and report failure as False, an empty array or an empty
   ''' value instead of throwing. RemoveParam is the one method here without a Try block.
   ''' </summary>
   Public Class KsRemAccCmd
      Implements ObleZa.Common20.BinData.IKsBinSerial
      Implements IKsHttpDataSet
      ''' <summary>
      ''' ContentType of the Request/Response HttpObject
      ''' </summary>
      Private Const cHttpContType As String = "xApplication/KsRemAccCmd"
      ''' <summary>
      ''' fixed Type Number for Stream Serialization
      ''' </summary>
      Private Const cBinSerType As Int32 = &H81000500
      ''' <summary>
      ''' fixed Type for Routing and Selection
      ''' </summary>
      Public Const cHttpType As String = cHttpContType
      Private _TxtEnc As New System.Text.UTF8Encoding()
      ''' <summary>
      ''' One helper writes, reads and sizes every string field, so the byte count from
      ''' GetPayLoadLen matches what GetBytes writes only while its GetSizeUTF8 and WriteStringUTF8
      ''' agree.
      ''' </summary>
      Private _TxtHdl As New Common20.BinData.KsBinConvertHelper()

      ''' <summary>
      ''' the command to process
      ''' </summary>
      Private _Cmd As String = String.Empty
      ''' <summary>
      ''' Client Tagging / to identify out of Order response
      ''' </summary>
      Private _CmdID As String = Guid.NewGuid().ToString()
      ''' <summary>
      ''' the loginname/Email of the current user
      ''' </summary>
      Private _UserNme As String = String.Empty
      ''' <summary>
      ''' the users password
      ''' </summary>
      Private _UserPwd As String = String.Empty
      ''' <summary>
      ''' the users DB RefID
      ''' </summary>
      Private _UserID As Int64 = -1
      ''' <summary>
      ''' tHe UserSessionID of the Client
      ''' </summary>
      Private _UserSID As String = String.Empty

      ''' <summary>
      ''' RefID of the ClientDataDB
      ''' </summary>
      Private _ClntRefID As String = String.Empty
      ''' <summary>
      ''' RowID in ClientDataDB
      ''' </summary>
      Private _ClntDbID As Int64 = -1
      ''' <summary>
      ''' tHe GatewayID of the Client
      ''' </summary>
      Private _GtwUsr As String = String.Empty
      ''' <summary>
      ''' The gateway password is serialized in plain form along with the other strings, between the
      ''' gateway user and the gateway session ID.
      ''' </summary>
      Private _GtwPwd As String = String.Empty
      ''' <summary>
      ''' Unlike the user and client row IDs, which start at -1, this starts at 1. Its setter still
      ''' clamps anything below -1 to -1.
      ''' </summary>
      Private _GtwUID As Int64 = 1
      Private _GtwSid As String = String.Empty

      ''' <summary>
      ''' These six software, version and OS strings go on the wire in this field order, right after
      ''' the gateway session ID.
      ''' </summary>
      Private _CltSw As String = String.Empty
      Private _CltVs As String = String.Empty
      Private _CltOS As String = String.Empty
      Private _GtwSw As String = String.Empty
      Private _GtwVS As String = String.Empty
      Private _GtwOS As String = String.Empty


      ''' <summary>
      ''' the parameters for the command
      ''' </summary>
      Private _Params As New Common20.BinData.KsBinDataRow()

      ''' <summary>
      ''' Every string setter in this class concatenates with String.Empty, which turns Nothing into
      ''' an empty string, and then trims. So " ping " is stored as "ping" and the getters never
      ''' return Nothing.
      ''' </summary>
      Public Property Command() As String
         Get
            Return _Cmd
         End Get
         Set(ByVal value As String)
            _Cmd = (String.Empty & value).Trim()
         End Set
      End Property

      ''' <summary>
      ''' Each new instance starts with a fresh GUID string. FromBytes overwrites it with the
      ''' received value, so a deserialized message carries the sender's ID.
      ''' </summary>
      Public ReadOnly Property CommandID() As String
         Get
            Return _CmdID
         End Get
      End Property

      Public Property UserSessionID() As String
         Get
            Return _UserSID
         End Get
         Set(ByVal value As String)
            _UserSID = (String.Empty & value).Trim()
         End Set
      End Property

      ''' <summary>
      ''' Values below -1 are clamped: setting -7 stores -1, so -1 is the lowest value that can be
      ''' stored. ClientDbID and GatewayDbID follow the same rule.
      ''' </summary>
      Public Property UserDbID() As Int64
         Get
            Return _UserID
         End Get
         Set(ByVal value As Int64)
            If value < -1 Then value = -1
            _UserID = value
         End Set
      End Property
      Public Property UserName() As String
         Get
            Return _UserNme
         End Get
         Set(ByVal value As String)
            _UserNme = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property UserPwd() As String
         Get
            Return _UserPwd
         End Get
         Set(ByVal value As String)
            _UserPwd = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property ClientRefID() As String
         Get
            Return _ClntRefID
         End Get
         Set(ByVal value As String)
            _ClntRefID = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property ClientDbID() As Int64
         Get
            Return _ClntDbID
         End Get
         Set(ByVal value As Int64)
            If value < -1 Then value = -1
            _ClntDbID = value
         End Set
      End Property
      Public Property GatewayUser() As String
         Get
            Return _GtwUsr
         End Get
         Set(ByVal value As String)
            _GtwUsr = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property GatewayPwd() As String
         Get
            Return _GtwPwd
         End Get
         Set(ByVal value As String)
            _GtwPwd = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property GatewayDbID() As Int64
         Get
            Return _GtwUID
         End Get
         Set(ByVal value As Int64)
            If value < -1 Then value = -1
            _GtwUID = value
         End Set
      End Property
      Public Property GatewaySessionID() As String
         Get
            Return _GtwSid
         End Get
         Set(ByVal value As String)
            _GtwSid = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property ClientSW() As String
         Get
            Return _CltSw
         End Get
         Set(ByVal value As String)
            _CltSw = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property ClientVers() As String
         Get
            Return _CltVs
         End Get
         Set(ByVal value As String)
            _CltVs = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property ClientOS() As String
         Get
            Return _CltOS
         End Get
         Set(ByVal value As String)
            _CltOS = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property GatewaySW() As String
         Get
            Return _GtwSw
         End Get
         Set(ByVal value As String)
            _GtwSw = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property GatewayVers() As String
         Get
            Return _GtwVS
         End Get
         Set(ByVal value As String)
            _GtwVS = (String.Empty & value).Trim()
         End Set
      End Property
      Public Property GatewayOS() As String
         Get
            Return _GtwOS
         End Get
         Set(ByVal value As String)
            _GtwOS = (String.Empty & value).Trim()
         End Set
      End Property
      ''' <summary>
      ''' Returns whatever the parameter row's Add reports. An exception from Add, such as one
      ''' caused by an unusable value or name, becomes False.
      ''' </summary>
      Public Function AddParameter(ByVal Value As Object, ByVal Name As String) As Boolean

         Try
            Return _Params.Add(Value, Name)
         Catch ex As System.Exception
            Return False
         End Try
      End Function
      ''' <summary>
      ''' Exceptions from the row's Remove are not caught here and reach the caller.
      ''' </summary>
      Public Function RemoveParam(ByVal Name As String) As Boolean
         Return _Params.Remove(Name)
      End Function

      ''' <summary>
      ''' Any exception raised while clearing is swallowed, so the caller gets no signal that it
      ''' happened.
      ''' </summary>
      Public Sub ClearParams()
         Try
            _Params.Clear()
         Catch ex As System.Exception
         End Try
      End Sub

      ''' <summary>
      ''' Never returns Nothing. An unknown name gives a new value whose Name is "NotFound", while
      ''' an exception gives a new default value with no name set. Callers should therefore check
      ''' Name before using the result.
      ''' </summary>
      Public Function GetParam(ByVal Name As String) As Common20.BinData.KsBinNamedValue
         Try
            Dim Params As Common20.BinData.KsBinNamedValue = _Params.Field(Name)
            If Params Is Nothing Then
               Params = New Common20.BinData.KsBinNamedValue()
               Params.Name = "NotFound"
            End If
            Return Params
         Catch ex As System.Exception
            Return New Common20.BinData.KsBinNamedValue()
         End Try
      End Function

      ''' <summary>
      ''' Reads the Int32 at Offset, adds 4 and wraps that many bytes starting at Offset in a
      ''' MemoryStream. For example, a prefix of 100 at offset 8 covers bytes 8 to 111. If the
      ''' buffer is shorter than that, the constructor throws and the method returns False.
      ''' </summary>
      Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements Common20.BinData.IKsBinSerial.FromBytes
         Try
            Dim Success As Boolean = True
            Dim TotalLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
            Dim memStream As New MemoryStream(Buffer, Offset, TotalLen)
            ' The position is relative to the slice, so the Stream overload starts reading at the
            ' length prefix.
            memStream.Position = 0
            Dim tmpStream As Stream = memStream
            Success = FromBytes(tmpStream)
            Return Success
         Catch ex As System.Exception
            Return False
         End Try
      End Function
      ''' <summary>
      ''' Reads fields from the stream's current position. Fields assigned before a failure keep
      ''' their new values, so a False result can leave the object partly overwritten.
      ''' </summary>
      Public Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements Common20.BinData.IKsBinSerial.FromBytes
         Try
            Dim Success As Boolean
            Dim binRdr As New BinaryReader(Stream)

            Dim TotalLen As Int64 = binRdr.ReadInt32()
            Dim TotalChk As Int64 = Stream.Position
            Dim TypeInt32 As Int32 = binRdr.ReadInt32()
            ' A mismatched type number returns before any field changes, leaving the object
            ' intact.
            If TypeInt32 <> cBinSerType Then Return False
            Dim tmpPos As Int32 = 0
            With binRdr

               ' The three Int64 IDs come first, in exactly the order GetBytes writes them. No
               ' clamping is applied here, unlike in the property setters.
               _UserID = .ReadInt64()
               _GtwUID = .ReadInt64()
               _ClntDbID = .ReadInt64()

               ' The strings are read in exactly the order GetBytes writes them. Swapping any two
               ' here or there would silently put values into the wrong fields.
               _Cmd = _TxtHdl.ReadStringUTF8(.BaseStream)
               _CmdID = _TxtHdl.ReadStringUTF8(.BaseStream)
               _UserNme = _TxtHdl.ReadStringUTF8(.BaseStream)
               _UserPwd = _TxtHdl.ReadStringUTF8(.BaseStream)
               _UserSID = _TxtHdl.ReadStringUTF8(.BaseStream)
               _ClntRefID = _TxtHdl.ReadStringUTF8(.BaseStream)
               _GtwUsr = _TxtHdl.ReadStringUTF8(.BaseStream)
               _GtwPwd = _TxtHdl.ReadStringUTF8(.BaseStream)
               _GtwSid = _TxtHdl.ReadStringUTF8(.BaseStream)
               _CltSw = _TxtHdl.ReadStringUTF8(.BaseStream)
               _CltVs = _TxtHdl.ReadStringUTF8(.BaseStream)
               _CltOS = _TxtHdl.ReadStringUTF8(.BaseStream)
               _GtwSw = _TxtHdl.ReadStringUTF8(.BaseStream)
               _GtwVS = _TxtHdl.ReadStringUTF8(.BaseStream)
               _GtwOS = _TxtHdl.ReadStringUTF8(.BaseStream)

               ' The parameter row comes last, and its result becomes the result of the whole
               ' read.
               Success = _Params.FromBytes(.BaseStream)
            End With

            Return Success
         Catch ex As System.Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Serializes into memory. A failed write gives an empty array rather than a partial record.
      ''' </summary>
      Public Function GetBytes() As Byte() Implements Common20.BinData.IKsBinSerial.GetBytes
         Try
            Dim bRet() As Byte
            Dim tmpMemStream As New MemoryStream
            Dim tmpStream As Stream = tmpMemStream

            If GetBytes(tmpStream) Then
               bRet = tmpMemStream.ToArray()
            Else
               bRet = New Byte() {}
            End If
            tmpMemStream.Dispose()
            Return bRet
         Catch ex As System.Exception
            Return New Byte() {}
         End Try
      End Function

      ''' <summary>
      ''' Writes at the stream's current position. The length prefix is computed before anything is
      ''' written, so it is correct only if GetPayLoadLen sizes every field exactly as written
      ''' below.
      ''' </summary>
      Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements Common20.BinData.IKsBinSerial.GetBytes
         Try
            Dim bRet As Boolean = True
            Dim binWrt As New BinaryWriter(Stream)

            Dim TotalLen As Int32 = GetTotalLen()
            Dim bErr As Boolean
            With binWrt
               .Write(TotalLen)
               .Write(cBinSerType)

               .Write(_UserID)
               .Write(_GtwUID)
               .Write(_ClntDbID)

               bErr = False
               ' Or, unlike OrElse, evaluates both sides, so every later field is still written
               ' after an earlier write fails. The failure is only reflected in the returned flag.
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _Cmd)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _CmdID)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _UserNme)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _UserPwd)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _UserSID)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _ClntRefID)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _GtwUsr)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _GtwPwd)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _GtwSid)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _CltSw)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _CltVs)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _CltOS)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _GtwSw)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _GtwVS)
               bErr = bErr Or Not _TxtHdl.WriteStringUTF8(.BaseStream, _GtwOS)

               bErr = bErr Or Not _Params.GetBytes(.BaseStream)

               bRet = Not bErr
            End With
            Return bRet
         Catch ex As System.Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Counts every byte after the length prefix. The 24 covers the three Int64 IDs, then come
      ''' the fifteen string sizes, then the parameter row's total. The extra 4 accounts for the
      ''' Int32 type number.
      ''' </summary>
      Public Function GetPayLoadLen() As Integer Implements Common20.BinData.IKsBinSerial.GetPayLoadLen
         Try
            Dim iRet As Integer = 0
            iRet += 24
            With _TxtHdl
               iRet += .GetSizeUTF8(_Cmd) + .GetSizeUTF8(_CmdID) + .GetSizeUTF8(_UserNme)
               iRet += .GetSizeUTF8(_UserPwd) + .GetSizeUTF8(_UserSID) + .GetSizeUTF8(_ClntRefID)
               iRet += .GetSizeUTF8(_GtwUsr) + .GetSizeUTF8(_GtwPwd) + .GetSizeUTF8(_GtwSid)
               iRet += .GetSizeUTF8(_CltSw) + .GetSizeUTF8(_CltVs) + .GetSizeUTF8(_CltOS)
               iRet += .GetSizeUTF8(_GtwSw) + .GetSizeUTF8(_GtwVS) + .GetSizeUTF8(_GtwOS)
            End With
            iRet += _Params.GetTotalLen() + 4
            Return iRet
         Catch ex As System.Exception
            ' Any sizing exception returns 0, which makes GetTotalLen return 4.
            Return 0
         End Try
      End Function

      ''' <summary>
      ''' Adds the 4-byte length prefix, so the value GetBytes writes as the prefix is the full
      ''' record size including the prefix itself.
      ''' </summary>
      Public Function GetTotalLen() As Integer Implements Common20.BinData.IKsBinSerial.GetTotalLen
         Return GetPayLoadLen() + 4
      End Function

      Public Function GetFromHttpObj(ByRef HttpBase As Data.Http.KsHttpMessageBase) As Boolean Implements IKsHttpDataSet.GetFromHttpObj
         Try
            Dim Success As Boolean = True


            If HttpBase Is Nothing Then Return False
            ' The content type is compared case-insensitively by lowercasing both sides. A message
            ' with any other type is rejected before its payload is touched.
            If Not HttpBase.ContentType.ToLower().Equals(cHttpContType.ToLower()) Then Return False

            ' The buffer is sized from the HTTP content length. A length of 0 declares an empty
            ' array, which holds no readable prefix, so the call ends in False.
            Dim Buffer(HttpBase.ContentLenI32 - 1) As Byte
            If HttpBase.GetPayLoad(Buffer) Then
               ' The payload buffer starts with the record, so parsing begins at offset 0.
               Return FromBytes(Buffer, 0)
            End If

            Return False
         Catch ex As System.Exception
            Return False
         End Try

      End Function

      ''' <summary>
      ''' Serializes this object into the message's payload. The content length and content type are
      ''' set only after AddPayLoad succeeds.
      ''' </summary>
      Public Function SetToHttpObj(ByRef HttpBase As Data.Http.KsHttpMessageBase) As Boolean Implements IKsHttpDataSet.SetToHttpObj

         Try
            If HttpBase Is Nothing Then Return False

            ' This first serialization is used only for its length. The payload is added from a
            ' second call, and the two match because nothing changes this object in between.
            Dim Buffer() As Byte = GetBytes()
            If HttpBase.AddPayLoad(GetBytes(), True) Then
               HttpBase.ContentLenI32 = Buffer.Length
               HttpBase.ContentType = cHttpContType
               Return True
            End If
            Return False

         Catch ex As System.Exception
            Return False
         End Try
      End Function
   End Class


End Namespace
