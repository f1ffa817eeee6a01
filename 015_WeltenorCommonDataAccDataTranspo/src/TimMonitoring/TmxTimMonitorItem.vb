' Holds one monitoring record and moves it over two channels. The first is a named-parameter text,
' built and parsed with TmxParameters, for the TLV transport registered under cNUMTAG. The second
' is binary serialization, used for deep clones and for Base64 exchange. MakeTransportData and
' LoadFromTranspData must agree on every parameter name. All Deserial overloads end in the
' MemoryStream overload, which limits the types it will resolve through a nested binder. Property
' setters clamp, trim or condition their input, but the transport loader writes fields directly.
Imports Weltenor.Common.Interfaces
Imports ObleZa.Com.Xtra.Interfaces
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.FktHdl

Namespace TimMonitoring
  ''' <summary>
  ''' TmxTimMonitorItem.vb
  ''' </summary>
  <TmxCodeInfo("John Sample", "2010-10-07", "0.2.0",
               LastChangeDesc:="")>
  <Serializable()>
  <TmxHandleTlv(TmxTimMonitorItem.cNUMTAG, KsTlvBinDataTypes.Complex)>
  Public Class TmxTimMonitorItem
    Implements ITmxTTLVHandler

    ''' <summary>
    ''' Returned through DexDataType as the type name for the transport handler.
    ''' </summary>
    Private Const cDEXTYPE As String = "TmxTimMonitorItemTmxTLV"
    ''' <summary>
    ''' 3&lt;&lt;16 = 196608 and 47&lt;&lt;8 = 12032, so the tag is 208640 (&amp;H32F00). The class
    ''' attribute and TagNumeric both use this constant, so they always agree.
    ''' </summary>
    Friend Const cNUMTAG As Int32 = ((3 << 16) Or _
                                      (47 << 8) Or _
                                      (0))
    ''' <summary>
    ''' Created in the constructor and locked by both clone methods, so clones of one instance run
    ''' one at a time. Property setters do not take this lock.
    ''' </summary>
    Private _thrdObj As Object


#Region "     INTERFACE ITmxTTLVHandler "
    Public ReadOnly Property DexDataType As String Implements ITmxTTLVHandler.DexDataType
      Get
        Return cDEXTYPE
      End Get
    End Property

    ''' <summary>
    ''' Any parse or conversion exception returns False, and fields assigned before it stay changed.
    ''' Values bypass the setters, so no clamping to 0–100, trimming or DateConditioning happens
    ''' here.
    ''' </summary>
    Public Function LoadFromTranspData(Data As String) As Boolean Implements ITmxTTLVHandler.LoadFromTranspData
      Try
        Dim RetVal As Boolean = True
        Dim P As TmxParameters = New TmxParameters(Data)

        With P
          _fkTimID = .ParamByName("fkTimID").Int32
          _fkClientID = .ParamByName("fkClientID").Int32
          _fkDataType = .ParamByName("fkDataType").Int32
          _EventDate = .ParamByName("EventDate").Date

          _EvtLastLevel = .ParamByName("EvtLastLevel").Int32
          ' The transport keys end in "Secs" while the fields end in "Sec". The key must match the
          ' one written by MakeTransportData.
          _EvtDeltaSec = .ParamByName("EvtDeltaSecs").UInt64

          _RecDate = .ParamByName("RecDate").Date
          _RecLastLevel = .ParamByName("RecLastLevel").Int32
          _RecDeltaSec = .ParamByName("RecDeltaSecs").UInt64

          _TIM = .ParamByName("TIM").String
          _Kennz = .ParamByName("Kennz").String
          _ClientName = .ParamByName("ClientName").String
        End With

        Return RetVal
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Returns String.Empty on any failure, which callers can test for.
    ''' </summary>
    Public Function MakeTransportData() As String Implements ITmxTTLVHandler.MakeTransportData
      Try
        Dim P As New TmxParameters

        With P
          .Add(New TmxParamItem("fkTimID", _fkTimID))
          .Add(New TmxParamItem("fkClientID", _fkClientID))
          .Add(New TmxParamItem("fkDataType", _fkDataType))
          .Add(New TmxParamItem("EventDate", _EventDate))

          .Add(New TmxParamItem("EvtLastLevel", _EvtLastLevel))
          .Add(New TmxParamItem("EvtDeltaSecs", _EvtDeltaSec))

          .Add(New TmxParamItem("RecDate", _RecDate))
          .Add(New TmxParamItem("RecLastLevel", _RecLastLevel))
          .Add(New TmxParamItem("RecDeltaSecs", _RecDeltaSec))

          ' String items pass an explicit TmxParamDataTypes.String; the other items pass only a
          ' name and a value.
          .Add(New TmxParamItem("TIM", _TIM, TmxParamDataTypes.String))
          .Add(New TmxParamItem("Kennz", _Kennz, TmxParamDataTypes.String))
          .Add(New TmxParamItem("ClientName", _ClientName, TmxParamDataTypes.String))
        End With
        Return P.ToString
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    Public ReadOnly Property TagNumeric As Integer Implements ITmxTTLVHandler.TagNumeric
      Get
        Return cNUMTAG
      End Get
    End Property
#End Region

#Region " Clone, Equals und ==, <> "
    ''' <summary>
    ''' Deep copy made by serializing into memory and reading the bytes back. Returns Nothing on any
    ''' failure. Unlike Deserial, no binder is set here.
    ''' </summary>
    Public Function MyClone() As TmxTimMonitorItem
      SyncLock _thrdObj
        Try
          ' Create an instance of the formatter.
          Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
          ' Create a stream to serialize the object to.
          Dim stream As New System.IO.MemoryStream()

          ' Serializes the object
          formatter.Serialize(stream, Me)

          ' Reset the stream to position 0
          stream.Position = 0

          ' Deserialize the cloned object into a TmxTimMonitorItem object
          Return DirectCast(formatter.Deserialize(stream), TmxTimMonitorItem)
        Catch ex As Exception
          Return Nothing
        End Try
      End SyncLock
    End Function

    ''' <summary>
    ''' Produces the Base64 form that Deserial(String) accepts. ToArray copies the whole buffer
    ''' whatever the position is.
    ''' </summary>
    Public Function MyCloneStrB64() As String
      SyncLock _thrdObj
        Try
          ' Create an instance of the formatter.
          Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
          ' Create a stream to serialize the object to.
          Dim stream As New System.IO.MemoryStream()

          ' Serializes the object
          formatter.Serialize(stream, Me)

          ' Reset the stream to position 0
          stream.Position = 0

          Return System.Convert.ToBase64String(stream.ToArray)
        Catch ex As Exception
          Return String.Empty
        End Try
      End SyncLock
    End Function

    ''' <summary>
    ''' Invalid Base64 raises FormatException, which is caught, so the result is Nothing.
    ''' </summary>
    Public Shared Function Deserial(DataB64 As String) As TmxTimMonitorItem
      Try
        Return Deserial(New System.IO.MemoryStream(System.Convert.FromBase64String(DataB64)))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    Public Shared Function Deserial(Data() As Byte) As TmxTimMonitorItem
      Try
        Return Deserial(New System.IO.MemoryStream(Data))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Rewinds the stream first, so a stream the caller has just written can be passed as is.
    ''' </summary>
    Public Shared Function Deserial(MS As System.IO.MemoryStream) As TmxTimMonitorItem
      Try
        ' Create an instance of the formatter.
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ' Only this item type may be read from foreign data
        formatter.Binder = New MonitorItemBinder
        ' Deserialize the cloned object into a TmxTimMonitorItem object
        MS.Position = 0
        Return DirectCast(formatter.Deserialize(MS), TmxTimMonitorItem)
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Types are matched by full name only, and assemblyName is not consulted. Besides this item
    ''' type, only System.Object resolves. Any other name throws SerializationException, which
    ''' Deserial turns into Nothing.
    ''' </summary>
    Private NotInheritable Class MonitorItemBinder
      Inherits System.Runtime.Serialization.SerializationBinder

      Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        If typeName = GetType(TmxTimMonitorItem).FullName Then Return GetType(TmxTimMonitorItem)
        If typeName = GetType(Object).FullName Then Return GetType(Object)
        Throw New System.Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
      End Function
    End Class
#End Region

#Region "Implements INSTANCE CODE"
    Private _fkTimID As Int32
    Private _fkClientID As Int32
    Private _fkDataType As Int32
    Private _EventDate As Date
    Private _RecDate As Date
    Private _TIM As String
    Private _Kennz As String
    Private _ClientName As String
    Private _RecLastLevel As Int32
    Private _EvtLastLevel As Int32
    Private _RecDeltaSec As UInt64
    Private _EvtDeltaSec As UInt64

    ''' <summary>
    ''' Dates start at a fixed early value and strings start empty. _thrdObj must be created here
    ''' because both clone methods lock on it.
    ''' </summary>
    Public Sub New()
      _EventDate = New Date(1900, 1, 1)
      _RecDate = New Date(1900, 1, 1)
      _TIM = String.Empty
      _Kennz = String.Empty
      _ClientName = String.Empty
      _RecLastLevel = 0
      _EvtLastLevel = 0
      _RecDeltaSec = 0
      _EvtDeltaSec = 0
      _thrdObj = New Object
    End Sub

    Public Property fkTimID As Integer
      Get
        Return _fkTimID
      End Get
      Set(value As Integer)
        _fkTimID = value
      End Set
    End Property

    Public Property fkClientID As Integer
      Get
        Return _fkClientID
      End Get
      Set(value As Integer)
        _fkClientID = value
      End Set
    End Property

    Public Property fkDataType As Integer
      Get
        Return _fkDataType
      End Get
      Set(value As Integer)
        _fkDataType = value
      End Set
    End Property

    Public Property EventDate As Date
      Get
        Return _EventDate
      End Get
      Set(value As Date)
        ' DateConditioning runs only through this setter. LoadFromTranspData and deserialization
        ' store dates unconditioned.
        _EventDate = TmxGlobalConsts.DateConditioning(value)
      End Set
    End Property

    Public Property RecDate As Date
      Get
        Return _RecDate
      End Get
      Set(value As Date)
        _RecDate = TmxGlobalConsts.DateConditioning(value)
      End Set
    End Property

    Public Property TIM As String
      Get
        Return _TIM
      End Get
      Set(value As String)
        ' Nothing becomes "" before Trim, so "  AB 12 " is stored as "AB 12" and Nothing is stored
        ' as "".
        _TIM = (String.Empty & value).Trim
      End Set
    End Property

    Public Property Kennz As String
      Get
        Return _Kennz
      End Get
      Set(value As String)
        _Kennz = (String.Empty & value).Trim
      End Set
    End Property

    Public Property ClientName As String
      Get
        Return _ClientName
      End Get
      Set(value As String)
        _ClientName = (String.Empty & value).Trim
      End Set
    End Property

    Public Property RecLastLevel As Integer
      Get
        Return _RecLastLevel
      End Get
      Set(value As Integer)
        ' Clamps to 0..100, so 150 is stored as 100, -5 as 0, and 42 as 42.
        Select Case value
          Case Is < 0 : _RecLastLevel = 0
          Case Is > 100 : _RecLastLevel = 100
          Case Else : _RecLastLevel = value
        End Select
      End Set
    End Property

    Public Property EvtLastLevel As Integer
      Get
        Return _EvtLastLevel
      End Get
      Set(value As Integer)
        Select Case value
          Case Is < 0 : _EvtLastLevel = 0
          Case Is > 100 : _EvtLastLevel = 100
          Case Else : _EvtLastLevel = value
        End Select
      End Set
    End Property

    ''' <summary>
    ''' Unsigned with no bounds check, so any value from 0 up to UInt64.MaxValue is stored
    ''' unchanged.
    ''' </summary>
    Public Property RecDeltaSecs As UInt64
      Get
        Return _RecDeltaSec
      End Get
      Set(value As UInt64)
        _RecDeltaSec = value
      End Set
    End Property

    Public Property EvtDeltaSecs As UInt64
      Get
        Return _EvtDeltaSec
      End Get
      Set(value As UInt64)
        _EvtDeltaSec = value
      End Set
    End Property

#End Region
  End Class
End Namespace
