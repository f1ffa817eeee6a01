' ServerResponse is a TLV structure element with four named child elements: a return code, a
' session ID, a function session ID and server data. The children live in TagDict, keyed by name,
' and the properties read and write through it. Each constructor first calls Initialize, then
' either sets values or passes bytes to the base FromTlvBytes. Parsing then comes back through the
' SetBytesNotify handler, which rebuilds the children from the decoded payload.
Imports ObleZa.Common.DAP.TlvBinary

Namespace Server
  <Serializable()> _
  Public Class ServerResponse
    Inherits KsTlvBinBase

#Region "Members"
    ''' <summary>
    ''' Resets the tag ID and type and replaces TagDict with fresh default children, so any values
    ''' held before a call are discarded.
    ''' </summary>
    Private Sub Initialize()

      TagID = &H2100 'TAG_DAP_SERVER_RESPONSE 
      mBytTypId = KsTlvBinDataTypes.TLVstruct

      ' These key strings must match the ones used by the properties and the handler, since every
      ' lookup is by name.
      TagDict = New KsTagCollector
      TagDict.Add("ReturnCode", New KsTlvBinInt32(&H2101)) 'TAG_DAP_RETURN_CODE 
      TagDict.Add("SessionID", New KsTlvBinString(&H2102)) 'TAG_DAP_SESSION_ID
      TagDict.Add("fctSessionID", New KsTlvBinString(&H2103)) 'TAG_DAP_FUNCTION_SESSION_ID 
      TagDict.Add("svrData", New KsTlvBinString(&H2104)) 'TAG_DAP_SERVER_DATA 
    End Sub

#End Region

#Region "Constructors"

    Public Sub New()
      MyBase.New()
      Initialize()
    End Sub

    Public Sub New(ByVal RetCode As Integer)
      MyBase.New()
      Initialize()
      Me.ReturnCode = RetCode
    End Sub

    Public Sub New(ByVal RetCode As Integer, ByVal svrData As String)
      MyBase.New()
      Initialize()
      Me.ReturnCode = RetCode
      Me.svrDATA = svrData
    End Sub

    Public Sub New(ByVal RetCode As Integer, ByVal svrData As String, ByVal SessID As String, ByVal fSessID As String)
      MyBase.New()
      Initialize()
      Me.ReturnCode = RetCode
      Me.svrDATA = svrData
      Me.SessionID = SessID
      Me.FctSessionID = fSessID
    End Sub

    Public Sub New(ByRef Data As Byte())
      MyBase.New()
      Initialize()
      ' Parsing itself happens in the base class, which fills the children through the
      ' SetBytesNotify handler below.
      MyBase.FromTlvBytes(Data)
    End Sub

    Public Sub New(ByRef Data As Byte(), ByVal Info As KsTlvBinInfoEx)
      MyBase.New()
      Initialize()
      ' Copies only this element's bytes out of a larger buffer: with Start 10 and TotLength 20,
      ' bytes 10 to 29 land in x at 0 to 19.
      Dim x As Byte() = New Byte(Info.TotLength - 1) {}
      Array.ConstrainedCopy(Data, Info.Start, x, 0, Info.TotLength)
      MyBase.FromTlvBytes(x)
    End Sub

    Public Sub New(ByRef DataStream As IO.FileStream, ByVal Info As KsTlvBinInfoEx)
      MyBase.New()
      Initialize()
      Dim x As Byte() = New Byte(Info.TotLength - 1) {}
      DataStream.Position = Info.Start
      ' A read shorter than TotLength throws EndOfStreamException instead of parsing a partial
      ' buffer.
      If DataStream.Read(x, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()
      MyBase.FromTlvBytes(x)
    End Sub

    Public Sub New(ByRef DataStream As IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
      MyBase.New()
      Initialize()
      Dim x As Byte() = New Byte(Info.TotLength - 1) {}
      DataStream.Position = Info.Start
      If DataStream.Read(x, 0, Info.TotLength) < Info.TotLength Then Throw New IO.EndOfStreamException()
      MyBase.FromTlvBytes(x)
    End Sub
#End Region

#Region "Handle Properties"

    Public Property ReturnCode() As Integer
      Get
        Return TagDict.GetTag(Of KsTlvBinInt32)("ReturnCode").Value
      End Get
      Set(ByVal Value As Integer)
        ' Negative codes are clamped, so setting -5 stores 0.
        If Value < 0 Then
          Value = 0
        End If
        TagDict.GetTag(Of KsTlvBinInt32)("ReturnCode").Value = Value
      End Set
    End Property

    Public Property SessionID() As String
      Get
        Return TagDict.GetTag(Of KsTlvBinString)("SessionID").Value
      End Get
      Set(ByVal Value As String)
        TagDict.GetTag(Of KsTlvBinString)("SessionID").Value = Value
      End Set
    End Property

    Public Property FctSessionID() As String
      Get
        Return TagDict.GetTag(Of KsTlvBinString)("fctSessionID").Value
      End Get
      Set(ByVal Value As String)
        TagDict.GetTag(Of KsTlvBinString)("fctSessionID").Value = Value
      End Set
    End Property

    Public Property svrDATA() As String
      Get
        Return TagDict.GetTag(Of KsTlvBinString)("svrData").Value
      End Get
      Set(ByVal Value As String)
        TagDict.GetTag(Of KsTlvBinString)("svrData").Value = Value
      End Set
    End Property

#End Region

#Region "Underlying Serialization Handlers"

    Private Sub ServerResponse_SetBytesNotify(ByVal sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify

      Try
        e.IsHandled = True
        ' Resetting first means a tag absent from the incoming bytes keeps its default rather than
        ' an older value.
        Initialize()

        Dim Bytes As Byte() = GetDataBytes()
        Dim dFact As New KsTlvBinNativeTypeFactory(Bytes)

        Dim retVal As Boolean
        ' The factory splits the payload into sub-element descriptors, and retVal reports whether
        ' that analysis succeeded.
        Dim Subs As KsGenericCollection(Of KsTlvBinInfoEx) = dFact.AnalyseData(retVal)

        If retVal = True Then
          Dim Info As KsTlvBinInfoEx
          ' Each recognised tag replaces its entry with an element built from Bytes at the offsets
          ' in Info. Unknown tags are skipped, and for a repeated tag the last one wins.
          For Each Info In Subs
            Select Case Info.TagID
              Case &H2101 'TAG_DAP_RETURN_CODE 
                TagDict("ReturnCode") = New KsTlvBinInt32(Bytes, Info)
              Case &H2102 'TAG_DAP_SESSION_ID
                TagDict("SessionID") = New KsTlvBinString(Bytes, Info)
              Case &H2103 'TAG_DAP_FUNCTION_SESSION_ID 
                TagDict("fctSessionID") = New KsTlvBinString(Bytes, Info)
              Case &H2104 'TAG_DAP_SERVER_DATA 
                TagDict("svrData") = New KsTlvBinString(Bytes, Info)
            End Select
          Next
        End If

        ' This is reached even when retVal is False, in which case every child keeps its default.
        e.ResultOk = True

      Catch ex As Exception
        ' Release builds report failure only through ResultOk, while debug builds also rethrow.
        e.ResultOk = False
#If DEBUG Then
        Throw ex
#End If
      End Try
    End Sub

#End Region

  End Class
End Namespace
