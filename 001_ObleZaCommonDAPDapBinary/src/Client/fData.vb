' Holds a block of binary payload plus metadata as a TLV structure with default tag &H1120, marked
' with the TLVstruct type; cFunction stores one as its fData child. Five children are kept in the
' base tag dictionary: a target type string, three Int32 counters for total, start and end byte
' positions, and the byte array itself. Value constructors create defaults through Initialize,
' optionally override the tag, and fill the children through the properties. Byte and stream
' constructors decode instead, and the SetBytesNotify handler turns the decoded content back into
' the named children.
Imports ObleZa.Common.DAP.TlvBinary
Namespace Client
<Serializable()>Public Class fData

    Inherits KsTlvBinBase

    ''' <summary>
    ''' Sets the default tag and type marker and replaces the dictionary, discarding earlier
    ''' children; the handler relies on this to clear stale values before decoding.
    ''' </summary>
    Private Sub Initialize()
        MyBase.TagID = &H1120
        mBytTypId = KsTlvBinDataTypes.TLVstruct
        ' Initialize Tag Dictonary
        MyBase.TagDict = New KsTagCollector
        MyBase.TagDict.Add("TargetType", New KsTlvBinString(&H1114))
        MyBase.TagDict.Add("BytesTot", New KsTlvBinInt32(&H1121))
        MyBase.TagDict.Add("Start", New KsTlvBinInt32(&H1122))
        MyBase.TagDict.Add("End", New KsTlvBinInt32(&H1123))
        MyBase.TagDict.Add("Data", New KsTlvBinArray(&H1124))
    End Sub
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub
    ''' <summary>
    ''' A custom TgID is applied after Initialize because Initialize always writes &amp;H1120; the
    ''' handler keeps it when decoding.
    ''' </summary>
    Public Sub New(ByVal TgID As Int32)
        MyBase.New()
        Initialize()
        MyBase.TagID = TgID
    End Sub
    Public Sub New(ByVal TgtTyp As String, ByVal Data() As Byte)
        MyBase.New()
        Initialize()
        Me.TargetType = TgtTyp
        Me.Data = Data
    End Sub
    Public Sub New(ByVal TgID As Int32, ByVal TgtTyp As String, ByVal Data() As Byte)
        MyBase.New()
        Initialize()
        MyBase.TagID = TgID
        Me.TargetType = TgtTyp
        Me.Data = Data
    End Sub
    ''' <summary>
    ''' The counters go through the property setters, so a negative Total, Start or End is stored as
    ''' 0.
    ''' </summary>
    Public Sub New(ByVal TgtTyp As String, ByVal Data() As Byte, ByVal Total As Int32, ByVal Start As Int32, ByVal [End] As Int32)
        MyBase.New()
        Initialize()
        Me.TargetType = TgtTyp
        Me.Data = Data
        Me.BytesTotal = Total
        Me.BytesStart = Start
        Me.BytesEnd = [End]
    End Sub
    Public Sub New(ByVal TgID As Int32, ByVal TgtTyp As String, ByVal Data() As Byte, ByVal Total As Int32, ByVal Start As Int32, ByVal [End] As Int32)
        MyBase.New()
        Initialize()
        MyBase.TagID = TgID
        Me.TargetType = TgtTyp
        Me.Data = Data
        Me.BytesTotal = Total
        Me.BytesStart = Start
        Me.BytesEnd = [End]
    End Sub
    Public Sub New(ByRef Data() As Byte)
        MyBase.New()
        Initialize()
        MyBase.FromTlvBytes(Data)
    End Sub
    ''' <summary>
    ''' Copies Info.TotLength bytes from Info.Start into a new array and decodes only that slice; an
    ''' out-of-range slice makes ConstrainedCopy throw.
    ''' </summary>
    Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
        MyBase.New()
        Initialize()
        Dim mData(Info.TotLength - 1) As Byte
        Array.ConstrainedCopy(Data, Info.Start, mData, 0, Info.TotLength)
        MyBase.FromTlvBytes(mData)
    End Sub
    Public Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
        MyBase.New()
        Initialize()
        Dim mData(Info.TotLength - 1) As Byte
        DataStream.Position = Info.Start
        If DataStream.Read(mData, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
        MyBase.FromTlvBytes(mData)
    End Sub
    ''' <summary>
    ''' Works like the FileStream form: the position is set to Info.Start, one Read is made, and
    ''' EndOfStreamException is raised if fewer than Info.TotLength bytes come back.
    ''' </summary>
    Public Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
        MyBase.New()
        Initialize()
        Dim mData(Info.TotLength - 1) As Byte
        DataStream.Position = Info.Start
        If DataStream.Read(mData, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
        MyBase.FromTlvBytes(mData)
    End Sub

    Public Property TargetType() As String
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinString)("TargetType").value
        End Get
        Set(ByVal Value As String)
            MyBase.TagDict.GetTag(Of KsTlvBinString)("TargetType").value = Value
        End Set
    End Property
    ''' <summary>
    ''' Negative values are clamped, so setting -5 stores 0, while other values are stored
    ''' unchanged; the three counters are not compared with each other or with the length of Data.
    ''' </summary>
    Public Property BytesTotal() As Int32
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinInt32)("BytesTot").Value
        End Get
        Set(ByVal Value As Int32)
            If Value < 0 Then Value = 0
            MyBase.TagDict.GetTag(Of KsTlvBinInt32)("BytesTot").Value = Value
        End Set
    End Property
    Public Property BytesStart() As Int32
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinInt32)("Start").Value
        End Get
        Set(ByVal Value As Int32)
            If Value < 0 Then Value = 0
            MyBase.TagDict.GetTag(Of KsTlvBinInt32)("Start").Value = Value
        End Set
    End Property
    Public Property BytesEnd() As Int32
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinInt32)("End").Value
        End Get
        Set(ByVal Value As Int32)
            If Value < 0 Then Value = 0
            MyBase.TagDict.GetTag(Of KsTlvBinInt32)("End").Value = Value
        End Set
    End Property
    Public Property Data() As Byte()
        Get
            Return MyBase.TagDict.GetTag(Of KsTlvBinArray)("Data").Value
        End Get
        Set(ByVal Value As Byte())
            MyBase.TagDict.GetTag(Of KsTlvBinArray)("Data").Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the children from the received bytes. The current TagID is saved, Initialize resets
    ''' the dictionary, and the saved tag is restored so a custom TgID survives. The factory splits
    ''' the content into element descriptors; each recognised tag replaces its entry, others are
    ''' ignored, and missing ones keep their defaults. Non-TLV content still reports success, while
    ''' any exception sets ResultOk to False.
    ''' </summary>
    Private Sub fData_SetBytesNotify(ByVal sender As Object, ByRef e As GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify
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
                        Case &H1114
                            MyBase.TagDict.Item("TargetType") = New KsTlvBinString(TlvDataArray, Info)
                        Case &H1121
                            MyBase.TagDict.Item("BytesTot") = New KsTlvBinInt32(TlvDataArray, Info)
                        Case &H1122
                            MyBase.TagDict.Item("Start") = New KsTlvBinInt32(TlvDataArray, Info)
                        Case &H1123
                            MyBase.TagDict.Item("End") = New KsTlvBinInt32(TlvDataArray, Info)
                        Case &H1124
                            MyBase.TagDict.Item("Data") = New KsTlvBinArray(TlvDataArray, Info)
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
