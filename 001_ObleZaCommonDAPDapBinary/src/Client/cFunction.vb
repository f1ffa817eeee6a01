' Models a function call as a TLV binary structure with tag &H1100. Its child elements live in the
' base class's tag dictionary under fixed names: session ID, crypt type, numeric function tag,
' function name, a parameter list and an fData payload. Objects are built either from values,
' where each constructor first calls Initialize to create default children and then overwrites
' them through the properties, or from encoded bytes passed to FromTlvBytes. When the base raises
' SetBytesNotify, the handler rebuilds the dictionary and replaces each child whose tag it
' recognises, so the properties then read the decoded values.
Imports ObleZa.Common.DAP.TLV
Imports ObleZa.Common.DAP.TlvBinary
Namespace Client

<Serializable()>Public Class cFunction
    Inherits KsTlvBinBase


    ''' <summary>
    ''' Sets TagID and replaces the whole dictionary with default children, so any earlier values
    ''' are dropped. Every constructor calls it before setting fields, and the parse handler calls
    ''' it to clear state before decoding.
    ''' </summary>
    Private Sub Initialize()
        MyBase.TagID = &H1100
        ' Initialize Tag Dictonary
        MyBase.TagDict = New KsTagCollector
        MyBase.TagDict.Add("SessID", New KsTlvBinString(&H1101))
        MyBase.TagDict.Add("Crypt", New KsTlvBinInt32(&H1102))
        MyBase.TagDict.Add("fctTag", New KsTlvBinInt32(&H1103))
        MyBase.TagDict.Add("fctNme", New KsTlvBinString(&H1104))
        MyBase.TagDict.Add("Params", New fParameterList())
        MyBase.TagDict.Add("fData", New fData())
    End Sub
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub
    ''' <summary>
    ''' Identifies the function by numeric tag, and the name child keeps its default from
    ''' Initialize; the constructors taking fctNme do the reverse.
    ''' </summary>
    Public Sub New(ByVal SessID As String, ByVal Crypt As Int32, ByVal fctTag As Int32)
        MyBase.New()
        Initialize()
        SessionID = SessID
        CryptType = Crypt
        Me.FctTag = fctTag
    End Sub
    ''' <summary>
    ''' DtaTLV goes to the fData constructor taking a single byte array, which decodes it with
    ''' FromTlvBytes, so it must hold an encoded fData structure rather than raw payload bytes. The
    ''' Boolean from SetParamList is discarded.
    ''' </summary>
    Public Sub New(ByVal SessID As String, ByVal Crypt As Int32, ByVal fctTag As Int32, ByVal Params As KsGenericCollection(Of fParameter), ByVal DtaTLV() As Byte)
        MyBase.New()
        Initialize()
        SessionID = SessID
        CryptType = Crypt
        Me.FctTag = fctTag
        SetParamList(Params)
        MyBase.TagDict.Item("fData") = New fData(DtaTLV)
    End Sub
    Public Sub New(ByVal SessID As String, ByVal Crypt As Int32, ByVal fctNme As String)
        MyBase.New()
        Initialize()
        SessionID = SessID
        CryptType = Crypt
        FctName = fctNme
    End Sub
    Public Sub New(ByVal SessID As String, ByVal Crypt As Int32, ByVal fctNme As String, ByVal Params As KsGenericCollection(Of fParameter), ByVal DtaTLV() As Byte)
        MyBase.New()
        Initialize()
        SessionID = SessID
        CryptType = Crypt
        FctName = fctNme
        SetParamList(Params)
        MyBase.TagDict.Item("fData") = New fData(DtaTLV)
    End Sub
    Public Sub New(ByRef Data() As Byte)
        MyBase.New()
        Initialize()
        MyBase.FromTlvBytes(Data)
    End Sub
    ''' <summary>
    ''' Decodes the element described by Info out of a larger buffer by first copying Info.TotLength
    ''' bytes from Info.Start into a private array; ConstrainedCopy throws if that range runs past
    ''' the end of Data.
    ''' </summary>
    Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
        MyBase.New()
        Initialize()
        Dim mData(Info.TotLength - 1) As Byte
        Array.ConstrainedCopy(Data, Info.Start, mData, 0, Info.TotLength)
        MyBase.FromTlvBytes(mData)
    End Sub
    ''' <summary>
    ''' Seeks to Info.Start and reads Info.TotLength bytes in one call; a short read raises
    ''' EndOfStreamException before any decoding happens.
    ''' </summary>
    Public Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
        MyBase.New()
        Initialize()
        Dim mData(Info.TotLength - 1) As Byte
        DataStream.Position = Info.Start
        If DataStream.Read(mData, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
        MyBase.FromTlvBytes(mData)
    End Sub
    Public Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
        MyBase.New()
        Initialize()
        Dim mData(Info.TotLength - 1) As Byte
        DataStream.Position = Info.Start
        If DataStream.Read(mData, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
        MyBase.FromTlvBytes(mData)
    End Sub

    Public Property SessionID() As String
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinString)("SessID").value
        End Get
        Set(ByVal Value As String)
            MyBase.TagDict.GetTag(Of KsTlvBinString)("SessID").value = Value
        End Set
    End Property
    Public Property CryptType() As Int32
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinInt32)("Crypt").Value
        End Get
        Set(ByVal Value As Int32)
            MyBase.TagDict.GetTag(Of KsTlvBinInt32)("Crypt").Value = Value
        End Set
    End Property
    Public Property FctTag() As Int32
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinInt32)("fctTag").Value
        End Get
        Set(ByVal Value As Int32)
            MyBase.TagDict.GetTag(Of KsTlvBinInt32)("fctTag").Value = Value
        End Set
    End Property
    Public Property FctName() As String
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinString)("fctNme").value
        End Get
        Set(ByVal Value As String)
            MyBase.TagDict.GetTag(Of KsTlvBinString)("fctNme").value = Value
        End Set
    End Property

    ''' <summary>
    ''' Any failure, such as a missing key or a Params entry of another type, yields Nothing instead
    ''' of an exception.
    ''' </summary>
    Public Function GetParamList() As KsGenericCollection(Of fParameter)
        Try
            Return MyBase.TagDict.GetTag(Of fParameterList)("Params").GetParamList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' If the Params entry is missing it is added as an empty list and the set is retried; any
    ''' other exception returns False.
    ''' </summary>
    Public Function SetParamList(ByVal Params As KsGenericCollection(Of fParameter)) As Boolean
        Try
            Return MyBase.TagDict.GetTag(Of fParameterList)("Params").SetParamList(Params)
        Catch KeyEx As Collections.Generic.KeyNotFoundException
            MyBase.TagDict.Add("Params", New fParameterList())
            Return MyBase.TagDict.GetTag(Of fParameterList)("Params").SetParamList(Params)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Property fctParamList() As fParameterList
        Get
            Try
                Return MyBase.TagDict.GetTag(Of fParameterList)("Params")
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value As fParameterList)
            Try
                MyBase.TagDict.Item("Params") = value
            Catch keyEx As Collections.Generic.KeyNotFoundException
                MyBase.TagDict.Add("Params", New fParameterList())
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Reads or writes the byte payload inside the fData child; a failing read returns Nothing.
    ''' </summary>
    Public Property fctPayLoadData() As Byte()
        Get
            Try
                Return MyBase.TagDict.GetTag(Of fData)("fData").Data
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value() As Byte)
            Try
                MyBase.TagDict.GetTag(Of fData)("fData").Data = value
            Catch keyEx As Collections.Generic.KeyNotFoundException
                MyBase.TagDict.Add("fData", New fData("", value))
            End Try
        End Set
    End Property
    Public Property fctData() As fData
        Get
            Try
                Return MyBase.TagDict.GetTag(Of fData)("fData")
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value As fData)
            Try
                MyBase.TagDict.Item("fData") = value
            Catch keyEx As Collections.Generic.KeyNotFoundException
                MyBase.TagDict.Add("fData", New fData())
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Decodes the children after the base receives new bytes. TagID is saved around Initialize,
    ''' which would otherwise reset it to &amp;H1100. The factory splits the content bytes into
    ''' element descriptors; each known tag replaces its named entry, unknown tags are skipped, and
    ''' absent tags keep their Initialize defaults. If the data is not TLV binary the result is
    ''' still reported OK with all defaults, while any exception reports failure.
    ''' </summary>
    Private Sub cFunction_SetBytesNotify(ByVal sender As Object, ByRef e As GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify
        Try
            Dim TlvDataArray() As Byte
            Dim DataInfo As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim IsTLVbinary As Boolean
            Dim myFactory As KsTlvBinNativeTypeFactory
            e.IsHandled = True
            Dim fTag As Int32 = MyBase.TagID
            Initialize()
            MyBase.TagID = fTag
            TlvDataArray = MyBase.GetDataBytes
            myFactory = New KsTlvBinNativeTypeFactory(TlvDataArray)
            DataInfo = myFactory.AnalyseData(IsTLVbinary)
            If IsTLVbinary Then
                For Each Info As KsTlvBinInfoEx In DataInfo
                    Select Case Info.TagID
                        Case &H1101
                            MyBase.TagDict.Item("SessID") = New KsTlvBinString(TlvDataArray, Info)
                        Case &H1102
                            MyBase.TagDict.Item("Crypt") = New KsTlvBinInt32(TlvDataArray, Info)
                        Case &H1103
                            MyBase.TagDict.Item("fctTag") = New KsTlvBinInt32(TlvDataArray, Info)
                        Case &H1104
                            MyBase.TagDict.Item("fctNme") = New KsTlvBinString(TlvDataArray, Info)
                        ' The parameter list and payload arrive as nested structures and are
                        ' decoded by their own Info-taking constructors.
                        Case &H1110
                            MyBase.TagDict.Item("Params") = New fParameterList(TlvDataArray, Info)
                        Case &H1120
                            MyBase.TagDict.Item("fData") = New fData(TlvDataArray, Info)
                    End Select
                Next
            End If
            e.ResultOk = True
        Catch ex As Exception
            e.ResultOk = False
            Return
        End Try
    End Sub
End Class
End Namespace
