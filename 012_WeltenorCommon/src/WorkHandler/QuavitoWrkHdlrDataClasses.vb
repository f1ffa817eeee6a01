' Defines serializable error, message and progress payloads, plus a data item that carries one of
' them, or any object, as a text string. ToDataString writes a header of prefixed lines, encoded
' as Base64 over UTF-16 bytes, then "|", then the payload. A subclass may serialize the payload
' through SerialObjToStr; otherwise it falls back to BinaryFormatter plus Base64. FromDataString
' splits on the first "|", parses the header back through the property setters and restores the
' payload, trying DeserialStrToObj before the binary path, whose binder accepts only the three
' payload classes. QuavitoWHItemColl queues data items, numbering them in order and tracking
' whether the last item has arrived.
Namespace WorkHandler
#Region "Error Handling"
   ''' <summary>
   ''' Error payload. Its string setters trim input and replace an empty or Nothing value with a
   ''' default text, so ErrType, ErrMsg and ErrSrc never read back as empty once set.
   ''' </summary>
   <Serializable()> _
   Public Class QuavitoWrkHdlrDtaError

      Public Sub New()
         _ErrNr = 0
         _ErrSource = "not set"
         _ErrType = "unknown"
         _ErrMsg = "Internal Error"
         _IntErrMsg = String.Empty
         _IsFailed = "0"
      End Sub

      ''' <summary>
      ''' Fields not passed keep their initializer values, so ErrType stays "unknown" and ErrSrc
      ''' stays "not set".
      ''' </summary>
      Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String)
         ErrNr = xErrNr
         ErrMsg = xErrMsg
      End Sub

      Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String, ByVal xErrType As String)
         ErrNr = xErrNr
         ErrMsg = xErrMsg
         ErrType = xErrType
      End Sub

      Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String, ByVal xErrType As String, ByVal xIntMsg As String)
         ErrNr = xErrNr
         ErrMsg = xErrMsg
         InternErrMsg = xIntMsg
         ErrType = xErrType
      End Sub

      ''' <summary>
      ''' A Nothing exception leaves every field at its initializer value, because SetFromException
      ''' returns at once.
      ''' </summary>
      Public Sub New(ByVal Excpt As System.Exception)
         SetFromException(Excpt)
      End Sub

      Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String, ByVal Excpt As System.Exception)
         SetFromException(Excpt, xErrNr, xErrMsg)
      End Sub

#Region "private variables"
      Private Const cDataType As String = "xQuavito.WorkHandlerError"

      Private Const cERRNR As String = "ErrNR:"
      Private Const cERRTYP As String = "ErrTyp:"
      Private Const cERRMSG As String = "ErrMsg:"
      Private Const cERRINTMSG As String = "IntMsg:"
      Private Const cERRSRC As String = "ErrSrc:"
      Private Const cFailed As String = "RqstFail:"

      Private _ErrNr As Integer = 0
      Private _ErrSource As String = "not set"
      Private _ErrType As String = "unknown"
      Private _ErrMsg As String = "Internal Error"
      Private _IntErrMsg As String = String.Empty
      Private _IsFailed As String = "0"
#End Region

#Region "properties"
      Public ReadOnly Property DataType() As String
         Get
            Return cDataType
         End Get
      End Property

      Public Property ErrNr() As Integer
         Get
            Return _ErrNr
         End Get
         Set(ByVal value As Integer)
            _ErrNr = value
         End Set
      End Property

      Public Property ErrType() As String
         Get
            Return _ErrType
         End Get
         Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "", so Trim can't throw; a value
            ' of "   " is stored as "Unknown".
            _ErrType = (String.Empty & value).Trim
            If String.IsNullOrEmpty(_ErrType) Then _ErrType = "Unknown"
         End Set
      End Property

      Public Property ErrMsg() As String
         Get
            Return _ErrMsg
         End Get
         Set(ByVal value As String)
            _ErrMsg = (String.Empty & value).Trim
            If String.IsNullOrEmpty(_ErrMsg) Then _ErrMsg = "Internal Error"
         End Set
      End Property

      Public Property ErrSrc() As String
         Get
            Return _ErrSource
         End Get
         Set(ByVal value As String)
            _ErrSource = (String.Empty & value).Trim
            If String.IsNullOrEmpty(_ErrSource) Then _ErrSource = "Not set"
         End Set
      End Property

      Public Property InternErrMsg() As String
         Get
            Return _IntErrMsg
         End Get
         Set(ByVal value As String)
            _IntErrMsg = (String.Empty & value).Trim
         End Set
      End Property

      ''' <summary>
      ''' Stored as the text "1" or "0"; only "1" reads back as True.
      ''' </summary>
      Public Property RequestFailed() As Boolean
         Get
            Return _IsFailed.Equals("1")
         End Get
         Set(ByVal value As Boolean)
            If value Then
               _IsFailed = "1"
            Else
               _IsFailed = "0"
            End If
         End Set
      End Property
#End Region

#Region "some methodes"
      ''' <summary>
      ''' The fixed number 999 and the generic message fill the public-facing fields. The
      ''' exception's short type name, such as "IOException", goes into ErrType and its Message into
      ''' InternErrMsg; ErrSrc is left as it was.
      ''' </summary>
      Public Sub SetFromException(ByVal Excpt As System.Exception)
         Try
            If Excpt Is Nothing Then Return
            _ErrNr = 999
            _ErrMsg = "Internal Error"
            ErrType = Excpt.GetType.Name
            InternErrMsg = Excpt.Message
         Catch ex As Exception
         End Try
      End Sub

      ''' <summary>
      ''' Unlike the one-argument form, this takes the number and message from the caller; ErrMsg
      ''' still falls back to "Internal Error" if xErrMsg is empty.
      ''' </summary>
      Public Sub SetFromException(ByVal Excpt As System.Exception, ByVal xErrNr As Integer, ByVal xErrMsg As String)
         Try
            If Excpt Is Nothing Then Return
            _ErrNr = xErrNr
            ErrMsg = xErrMsg
            ErrType = Excpt.GetType.Name
            InternErrMsg = Excpt.Message
         Catch ex As Exception
         End Try
      End Sub
#End Region

   End Class

   ''' <summary>
   ''' Message payload. Each constructor resets the three fields before applying its arguments
   ''' through the trimming setters.
   ''' </summary>
   <Serializable()> _
   Public Class QuavitoWrkHdlrDtaMessage

      Public Sub New()
         _Source = "Not set"
         _Msg = "No Message"
         _MsgID = 0
      End Sub

      Public Sub New(ByVal xMsg As String)
         _Source = "Not set"
         _Msg = "No Message"
         _MsgID = 0
         Messeage = xMsg

      End Sub

      Public Sub New(ByVal xMsg As String, ByVal xSource As String)
         _Source = "Not set"
         _Msg = "No Message"
         _MsgID = 0
         Source = xSource
         Messeage = xMsg
      End Sub

      Public Sub New(ByVal xMsg As String, ByVal xID As Integer)
         _Source = "Not set"
         _Msg = "No Message"
         _MsgID = 0
         Messeage = xMsg
         MsgID = xID
      End Sub

      Public Sub New(ByVal xMsg As String, ByVal xSource As String, ByVal xID As Integer)
         _Source = "Not set"
         _Msg = "No Message"
         _MsgID = 0
         Source = xSource
         Messeage = xMsg
         MsgID = xID
      End Sub

#Region "private variables"
      Private Const cDataType As String = "xQuavito.WorkHandlerMessage"

      Private _Source As String = "Not set"
      Private _Msg As String = "No Message"
      Private _MsgID As Integer = 0
#End Region

#Region "properties"
      Public Property Source() As String
         Get
            Return _Source
         End Get
         Set(ByVal value As String)
            _Source = (String.Empty & value).Trim
            If String.IsNullOrEmpty(_Source) Then _Source = "Not set"
         End Set
      End Property

      Public Property Messeage() As String
         Get
            Return _Msg
         End Get
         Set(ByVal value As String)
            _Msg = (String.Empty & value).Trim
            ' An empty or Nothing value is stored as "Not set"; "No Message" remains only when no
            ' message argument was applied.
            If String.IsNullOrEmpty(_Msg) Then _Msg = "Not set"
         End Set
      End Property

      Public Property MsgID() As Integer
         Get
            Return _MsgID
         End Get
         Set(ByVal value As Integer)
            _MsgID = value
         End Set
      End Property
#End Region

   End Class

   ''' <summary>
   ''' Progress payload. Values are stored as given, with no check that CurrentValue stays within
   ''' MaxValue, and Unit is trimmed with Nothing read as "".
   ''' </summary>
   <Serializable()> _
   Public Class QuavitoWrkHdlrDtaProgress

      Public Sub New()
         _MaxVal = 0
         _CrntVal = 0
         _Unit = String.Empty
      End Sub

      Public Sub New(ByVal xCrnt As Integer, ByVal xMax As Integer)
         _CrntVal = xCrnt
         _MaxVal = xMax
      End Sub

      Public Sub New(ByVal xCrnt As Integer, ByVal xMax As Integer, ByVal xUnit As String)
         _CrntVal = xCrnt
         _MaxVal = xMax
         Unit = xUnit
      End Sub

#Region "private variables"
      Private Const cDataType As String = "xQuavito.WorkHandlerProgress"

      Private _MaxVal As Integer = 0
      Private _CrntVal As Integer = 0
      Private _Unit As String = String.Empty
#End Region

#Region "properties"
      Public Property Unit() As String
         Get
            Return _Unit
         End Get
         Set(ByVal value As String)
            _Unit = (String.Empty & value).Trim
         End Set
      End Property

      Public Property CurrentValue() As Integer
         Get
            Return _CrntVal
         End Get
         Set(ByVal value As Integer)
            _CrntVal = value
         End Set
      End Property

      Public Property MaxValue() As Integer
         Get
            Return _MaxVal
         End Get
         Set(ByVal value As Integer)
            _MaxVal = value
         End Set
      End Property
#End Region

   End Class

#End Region

#Region "DataItem Classes"
   ''' <summary>
   ''' Carries one payload together with its request ID and its position in a sequence. These header
   ''' fields plus DataType make up the text written by ToDataString.
   ''' </summary>
   Public Class QuavitoWHdataItem

#Region "constructors"
      Public Sub New()
      End Sub

      Public Sub New(ByVal xReqstID As String, ByVal xData As Object)
         Data = xData
         RequestID = xReqstID
      End Sub

      Public Sub New(ByVal xReqstID As String, ByVal IsLast As Boolean, ByVal xData As Object)
         Data = xData
         RequestID = xReqstID
         IsLastItem = IsLast
      End Sub

      Public Sub New(ByVal xReqstID As String, ByVal xCrntNr As Integer, ByVal xData As Object)
         Data = xData
         RequestID = xReqstID
         CurrentItemNr = xCrntNr
      End Sub

      Public Sub New(ByVal xReqstID As String, ByVal IsLast As Boolean, ByVal xCrntNr As Integer, ByVal xData As Object)
         Data = xData
         RequestID = xReqstID
         IsLastItem = IsLast
         CurrentItemNr = xCrntNr
      End Sub

      Public Sub New(ByVal xReqstID As String, ByVal xCrntNr As Integer, ByVal xMaxCrntNr As Integer, ByVal xData As Object)
         Data = xData
         RequestID = xReqstID
         CurrentItemNr = xCrntNr
         MaxItemNr = xMaxCrntNr
      End Sub

      Public Sub New(ByVal xReqstID As String, ByVal IsLast As Boolean, ByVal xCrntNr As Integer, ByVal xMaxCrntNr As Integer, ByVal xData As Object)
         Data = xData
         RequestID = xReqstID
         IsLastItem = IsLast
         CurrentItemNr = xCrntNr
         MaxItemNr = xMaxCrntNr
      End Sub


      ''' <summary>
      ''' Rebuilds an item from a ToDataString result. Any parse failure, including a Nothing string
      ''' or one without "|", surfaces as ArgumentException instead of a returned object.
      ''' </summary>
      Public Sub New(ByVal xStrData As String)
         If Not FromDataString(xStrData) Then
            Throw New ArgumentException("The data string could not be parsed.", "xStrData")
         End If
      End Sub

#End Region


#Region "private variables"

      ''' <summary>
      ''' These are the header line prefixes. FromDataString matches them with StartsWith, so no
      ''' prefix may begin with another.
      ''' </summary>
      Private Const cCNTITMNR As String = "CrntItm:"
      Private Const cMAXITMNR As String = "MaxItm:"
      Private Const cLASTITEM As String = "LstItm:"
      Private Const cREQSTID As String = "ReqstID:"
      Private Const cDTATYPE As String = "DtaType:"

      Private _crntItmNr As Integer
      ''' <summary>
      ''' -1 marks an unknown total; the setter maps any negative value back to -1.
      ''' </summary>
      Private _MaxItmNr As Integer = -1
      Private _IsLastItm As String = "0"
      Private _ReqstID As String = String.Empty
      Private _DataType As String = String.Empty
      Private _Data As Object = Nothing

#End Region

#Region "properties"
      Public Property CurrentItemNr() As Integer
         Get
            Return _crntItmNr
         End Get
         Set(ByVal value As Integer)
            ' Negative numbers clamp to 0, which QuavitoWHItemColl.AddRequest treats as not yet
            ' numbered.
            If value < 0 Then
               _crntItmNr = 0
            Else
               _crntItmNr = value

            End If
         End Set
      End Property

      Public Property MaxItemNr() As Integer
         Get
            Return _MaxItmNr
         End Get
         Set(ByVal value As Integer)
            If value < 0 Then
               _MaxItmNr = -1
            Else
               _MaxItmNr = value
            End If
         End Set
      End Property

      Public Property IsLastItem() As Boolean
         Get
            Return _IsLastItm.Equals("1")
         End Get
         Set(ByVal value As Boolean)
            If value Then
               _IsLastItm = "1"
            Else
               _IsLastItm = "0"
            End If
         End Set
      End Property

      Public Property RequestID() As String
         Get
            Return _ReqstID
         End Get
         Set(ByVal value As String)
            _ReqstID = (String.Empty & value).Trim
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

      Public Property Data() As Object
         Get
            Return _Data
         End Get
         Set(ByVal value As Object)
            _Data = value
         End Set
      End Property
#End Region

#Region "Methodes"

      ''' <summary>
      ''' IsOk is set on every path, and on failure the result is String.Empty. Example: ReqstID
      ''' "A7", item 2, unknown total, not last, empty DataType and no Data give Base64 of the CR-LF
      ''' lines "ReqstID:A7", "CrntItm:2", "MaxItm:-1", "LstItm:0", "DtaType:", followed by "|" and
      ''' nothing.
      ''' </summary>
      Public Function ToDataString(ByRef IsOk As Boolean) As String
         Try
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(cREQSTID & _ReqstID)
            sb.AppendLine(cCNTITMNR & _crntItmNr.ToString)
            sb.AppendLine(cMAXITMNR & _MaxItmNr.ToString)
            sb.AppendLine(cLASTITEM & _IsLastItm)
            sb.AppendLine(cDTATYPE & _DataType)
            Dim SerDta As String = String.Empty
            Dim IsSerDtaOk As Boolean = False
            ' Without Data the payload part stays empty. Otherwise the subclass hook runs first,
            ' and BinaryFormatter runs only if the hook reports failure; if both fail, the whole
            ' call fails.
            If _Data IsNot Nothing Then
               SerDta = SerialObjToStr(IsSerDtaOk)
               If Not IsSerDtaOk Then
                  SerDta = BaseSerialData(IsSerDtaOk)
                  If Not IsSerDtaOk Then
                     IsOk = False
                     Return String.Empty
                  End If
               End If
            End If

            IsOk = True
            ' Base64 contains no "|", so the first "|" in the result always ends the header, which
            ' FromDataString relies on.
            Return Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(sb.ToString)) & "|" & SerDta
         Catch ex As Exception
            IsOk = False
            Return String.Empty
         End Try
      End Function

      ''' <summary>
      ''' Returns False on any exception; header fields set before the failure keep their new
      ''' values.
      ''' </summary>
      Public Function FromDataString(ByVal Data As String) As Boolean
         Try
            ' Without a "|" this is -1 and Substring throws, so the call returns False.
            Dim Cntr As Integer = Data.IndexOf("|")
            Dim HeaderStr As String = New System.Text.UnicodeEncoding().GetString(Convert.FromBase64String(Data.Substring(0, Cntr)))
            Dim SerStr As String = Data.Substring(Cntr + 1)
            Dim sr As New System.IO.StringReader(HeaderStr)
            Dim Linie As String = Nothing
            Do
               Linie = sr.ReadLine
               If Not String.IsNullOrEmpty(Linie) Then
                  ' Unknown prefixes are skipped. Integer.Parse throws on a non-numeric value,
                  ' which ends the call with False.
                  Select Case True
                     Case Linie.StartsWith(cCNTITMNR)
                        CurrentItemNr = Integer.Parse(Linie.Substring(cCNTITMNR.Length))
                     Case Linie.StartsWith(cMAXITMNR)
                        MaxItemNr = Integer.Parse(Linie.Substring(cMAXITMNR.Length))
                     Case Linie.StartsWith(cLASTITEM)
                        IsLastItem = String.Equals(Linie.Substring(cLASTITEM.Length), "1")
                     Case Linie.StartsWith(cDTATYPE)
                        DataType = Linie.Substring(cDTATYPE.Length)
                     Case Linie.StartsWith(cREQSTID)
                        RequestID = Linie.Substring(cREQSTID.Length)
                  End Select
               End If
            Loop While Linie IsNot Nothing

            ' An empty payload part clears Data and succeeds. Otherwise, when the override returns
            ' False, the binary fallback decides the result.
            If Not String.IsNullOrEmpty(SerStr) Then
               If Not DeserialStrToObj(SerStr) Then
                  Return BaseDeserialData(SerStr)
               Else
                  Return True
               End If
            End If
            _Data = Nothing
            Return True

         Catch ex As Exception
            Return False
         End Try
      End Function

#End Region

#Region "Overrideables"

      ''' <summary>
      ''' The base versions always fail, so a plain QuavitoWHdataItem always takes the
      ''' BinaryFormatter path; a subclass overrides both to supply its own text form.
      ''' </summary>
      Protected Overridable Function SerialObjToStr(ByRef IsOk As Boolean) As String
         IsOk = False
         Return String.Empty
      End Function

      Protected Overridable Function DeserialStrToObj(ByVal DataStr As String) As Boolean
         Return False
      End Function

#End Region

#Region "private base functions"

      ''' <summary>
      ''' ToDataString reaches this only with non-null _Data. A type the formatter cannot serialize
      ''' throws here and yields IsOk False.
      ''' </summary>
      Private Function BaseSerialData(ByRef IsOk As Boolean) As String
         Try
            IsOk = True
            If _Data Is Nothing Then
               Return String.Empty
            End If
            Dim Fmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Dim cstrm As New IO.MemoryStream()
            Fmt.Serialize(cstrm, _Data)
            cstrm.Position = 0
            Return Convert.ToBase64String(cstrm.ToArray)
         Catch ex As Exception
            IsOk = False
            Return String.Empty
         End Try
      End Function

      ''' <summary>
      ''' Decodes the Base64 text and deserializes it through the restricted binder; any failure,
      ''' including a rejected type, clears Data and returns False.
      ''' </summary>
      Private Function BaseDeserialData(ByVal Data As String) As Boolean
         Try
            Dim strm As System.IO.MemoryStream
            Dim Fmt As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            If String.IsNullOrEmpty(Data) Then
               _Data = Nothing
               Return True
            End If
            strm = New IO.MemoryStream(Convert.FromBase64String(Data))
            Fmt = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Fmt.Binder = New WHdataItemBinder()
            strm.Position = 0
            _Data = Fmt.Deserialize(strm)
            Return True
         Catch ex As Exception
            _Data = Nothing
            Return False
         End Try
      End Function

      'only the work handler's own data classes may be created from a data string
      Private NotInheritable Class WHdataItemBinder
         Inherits System.Runtime.Serialization.SerializationBinder

         ''' <summary>
         ''' Matches on the full type name only and ignores the assembly name; any other name
         ''' throws, which BaseDeserialData turns into False.
         ''' </summary>
         Public Overrides Function BindToType(ByVal asmName As String, ByVal tpName As String) As Type
            If tpName = GetType(QuavitoWrkHdlrDtaError).FullName Then Return GetType(QuavitoWrkHdlrDtaError)
            If tpName = GetType(QuavitoWrkHdlrDtaMessage).FullName Then Return GetType(QuavitoWrkHdlrDtaMessage)
            If tpName = GetType(QuavitoWrkHdlrDtaProgress).FullName Then Return GetType(QuavitoWrkHdlrDtaProgress)
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type: " & tpName)
         End Function
      End Class
#End Region

   End Class

#End Region

#Region "data item list helper class"
   ''' <summary>
   ''' First-in, first-out store of data items; HasData, AddRequest and RemRequest take the lock on
   ''' the queue itself.
   ''' </summary>
   Public Class QuavitoWHItemColl
      Private _dtaQueue As New System.Collections.Generic.Queue(Of QuavitoWHdataItem)
      ''' <summary>
      ''' Once an item flagged IsLastItem is added, this stays True; no member clears it.
      ''' </summary>
      Private _LastItemAdded As Boolean
      Private _Cntr As Integer = 0

      Public ReadOnly Property LastItemAdded() As Boolean
         Get
            Return _LastItemAdded
         End Get
      End Property

      Public ReadOnly Property HasData() As Boolean
         Get
            SyncLock _dtaQueue
               Return _dtaQueue.Count > 0
            End SyncLock
         End Get
      End Property
      ''' <summary>
      ''' True only after the last item was added and every queued item has been taken out.
      ''' </summary>
      Public ReadOnly Property IsReady() As Boolean
         Get
            Return LastItemAdded And Not HasData
         End Get
      End Property

      Public Function AddRequest(ByVal Data As QuavitoWHdataItem) As Boolean
         Try
            Dim IsOk As Boolean = True
            ' Given numbers must rise strictly. With _Cntr at 3, an item numbered 7 is queued and
            ' moves _Cntr to 7, one numbered 2 or 3 is rejected with False, and one numbered 0 is
            ' renumbered 4. A Nothing item throws, which returns False.
            If Data.CurrentItemNr > 0 Then
               If Data.CurrentItemNr > _Cntr Then
                  _Cntr = Data.CurrentItemNr
               Else
                  Return False
               End If
            Else
               _Cntr += 1
               Data.CurrentItemNr = _Cntr
            End If
            If Data.IsLastItem Then
               If Not _LastItemAdded Then
                  _LastItemAdded = True
               End If
            End If
            SyncLock _dtaQueue
               _dtaQueue.Enqueue(Data)
            End SyncLock
            Return IsOk
         Catch ex As Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Returns Nothing on an empty queue, because the exception from Dequeue is caught; HasData
      ''' shows beforehand whether an item is waiting.
      ''' </summary>
      Public Function RemRequest() As QuavitoWHdataItem
         Try
            SyncLock _dtaQueue
               Return _dtaQueue.Dequeue
            End SyncLock
         Catch ex As Exception
            Return Nothing
         End Try
      End Function
   End Class


#End Region

End Namespace
