' Represents one named parameter as a TLV structure with tag &H1111 holding four child tags: an
' Int32 ID, a name, a target type and a byte array payload. Every constructor runs Initialize
' first, so TagDict holds the children under fixed keys that the properties and value methods read
' and write. Constructors that take a buffer or stream cut out the record described by a
' KsTlvBinInfoEx and pass it to FromTlvBytes. When SetBytesNotify is raised, the handler replaces
' the children with tags parsed from the data bytes.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports ObleZa.Common.DAP.Tools
Imports ObleZa.Common.DAP.TlvBinary

Namespace Client
#Region ":==: Parameter :================================================================================================================"
    <Serializable> _
    Public Class fParameter
        Inherits KsTlvBinBase

        ''' <summary>
        ''' Builds TagDict with child tags &amp;H1112 to &amp;H1115; every property, value method
        ''' and the notify handler look up these keys, so a renamed key must change in all of them.
        ''' </summary>
        Private Sub Initialize()
            mBytTypId = KsTlvBinDataTypes.TLVstruct
            TagID = &H1111
            TagDict = New KsTagCollector
            TagDict.Add("TagID", New KsTlvBinInt32(&H1112))
            TagDict.Add("pName", New KsTlvBinString(&H1113))
            TagDict.Add("TargetType", New KsTlvBinString(&H1114))
            TagDict.Add("Data", New KsTlvBinArray(&H1115))
        End Sub

        Sub New()
            Initialize()
        End Sub

        Sub New(ByVal TgID As Int32, ByVal TgtType As String)
            Initialize()
            pTagID = TgID
            TargetType = TgtType
        End Sub

        Sub New(ByVal pName As String, ByVal TgtType As String)
            Initialize()
            Me.pName = pName
            Me.TargetType = TgtType
        End Sub

        Sub New(ByRef Data() As Byte)
            Initialize()
            FromTlvBytes(Data)
        End Sub

        ''' <summary>
        ''' Copies the slice starting at Info.Start with length TotLength; for example, Start 10 and
        ''' TotLength 6 take bytes 10 to 15. A slice running past the end of Data makes
        ''' ConstrainedCopy throw.
        ''' </summary>
        Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            Initialize()
            Dim byTemp(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, byTemp, 0, Info.TotLength)
            FromTlvBytes(byTemp)
        End Sub

        Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            Initialize()
            Dim byTemp(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            ' Reads exactly TotLength bytes from the record start; a shorter read raises
            ' EndOfStreamException, and the stream is left positioned after the bytes read.
            If DataStream.Read(byTemp, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()
            FromTlvBytes(byTemp)
        End Sub

        Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            Initialize()
            Dim byTemp(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(byTemp, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()
            FromTlvBytes(byTemp)
        End Sub

        Public Property pTagID() As Int32
            Get
                Return TagDict.GetTag(Of KsTlvBinInt32)("TagID").Value
            End Get
            Set(ByVal value As Int32)
                TagDict.GetTag(Of KsTlvBinInt32)("TagID").Value = value
            End Set
        End Property

        Public Property pName() As String
            Get

                Return TagDict.GetTag(Of KsTlvBinString)("pName").value
            End Get
            Set(ByVal value As String)
                TagDict.GetTag(Of KsTlvBinString)("pName").value = value
            End Set
        End Property

        Public Property TargetType() As String
            Get
                Return TagDict.GetTag(Of KsTlvBinString)("TargetType").value
            End Get
            Set(ByVal value As String)
                TagDict.GetTag(Of KsTlvBinString)("TargetType").value = value
            End Set
        End Property


        ''' <summary>
        ''' Deserializes the Data payload into T with DapBinSerializer, so it matches what
        ''' SetTypeSaveValue stored only when both use the same T.
        ''' </summary>
        Function GetTypeSaveValue(Of T)() As T
            Return DapBinSerializer.BytesToObject(Of T)(TagDict.GetTag(Of KsTlvBinArray)("Data").Value)
        End Function

        Function GetValueAsBinary() As Byte()
            Return TagDict.GetTag(Of KsTlvBinArray)("Data").Value
        End Function

        Sub SetTypeSaveValue(Of T)(ByVal Data As T)
            TagDict.GetTag(Of KsTlvBinArray)("Data").Value = DapBinSerializer.ObjectToBytes(Of T)(Data)
        End Sub

        ''' <summary>
        ''' Stores the bytes unchanged, so GetTypeSaveValue works on them only if they are already
        ''' in DapBinSerializer's format.
        ''' </summary>
        Sub SetValueAsBinary(ByVal Data() As Byte)
            TagDict.GetTag(Of KsTlvBinArray)("Data").Value = Data
        End Sub

        Private Sub fParameter_SetBytesNotify(ByVal sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyClass.SetBytesNotify

            ' Parses the data bytes into child entries and swaps each known one into TagDict by
            ' tag ID; entries with other IDs are ignored.
            Dim byTemp() As Byte = GetDataBytes()

            ' Die Ergebnisliste erzeugen
            Dim nfp As New KsTlvBinNativeTypeFactory(byTemp)

            ' Vorbelegung des Ergebnis Status auf true
            e.IsHandled = True

            ' Die Ergebnis Liste mit den Taginformationen belegen
            Dim RslList As KsGenericCollection(Of KsTlvBinInfoEx)
            ' Checked after AnalyseData; when it is false, no child is replaced and the result is
            ' marked not OK.
            Dim bRslOK As Boolean = False
            RslList = nfp.AnalyseData(bRslOK)
            If bRslOK Then
                Try
                    For Each RsInfo As KsTlvBinInfoEx In RslList

                        ' The decimal cases equal the IDs set in Initialize, so an ID changed
                        ' there must change here too.
                        Select Case RsInfo.TagID
                            Case 4370 ' &H1112
                                TagDict("TagID") = New KsTlvBinInt32(byTemp, RsInfo)
                            Case 4371 ' &H1113 
                                TagDict("pName") = New KsTlvBinString(byTemp, RsInfo)
                            Case 4372 ' &H1114
                                TagDict("TargetType") = New KsTlvBinString(byTemp, RsInfo)
                            Case 4373 ' &H1115
                                TagDict("Data") = nfp.GetRefTypeTag(Of KsTlvBinArray)(RsInfo)
                        End Select
                    Next
                Catch ex As Exception
                    ' IsHandled stays true, and children replaced before the exception keep their
                    ' new values.
                    e.ResultOk = False
                End Try
            Else
                ' Status auf nicht in Ordnung
                e.ResultOk = False
            End If

        End Sub
    End Class
#End Region
End Namespace
