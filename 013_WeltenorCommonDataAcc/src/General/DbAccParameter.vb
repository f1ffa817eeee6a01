' Defines a parameter record that serialises as a TLV structure with tag 0x1111 and four child
' tags: an Int32 tag ID, a name, a target-type string and a byte array of serialised data.
' Initialize fills TagDict with these children under fixed string keys. The properties and the
' Get/SetTypeSaveValue methods read and write through those keys. When the base class raises
' SetBytesNotify, the handler parses incoming bytes and swaps in new child tags matched by tag ID.
Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.DAP.General
Imports Weltenor.Common.Tools.Misc


Namespace General
    ''' <summary>
    ''' Summary description for DbAccParameter.
    ''' </summary>
    <Serializable(), QuavitoCodeInfoAttribute("Jan Beispiel", "2009-11-14", "1.0.0")> _
    Public Class DbAccParameter
        Inherits KsTlvBinBase

#Region " Interne Gruppe der Individuellen Typen Tag-ID "

        ''' <summary>
        ''' The keys "TagID", "pName", "TargetType" and "Data" must stay identical here, in the
        ''' properties and in the handler. Child IDs 0x1112 to 0x1115 must also match the Case
        ''' values in DbAccParameter_SetBytesNotify.
        ''' </summary>
        Private Sub Initialize()
            mBytTypId = KsTlvBinDataTypes.TLVstruct
            MyBase.TagID = &H1111
            TagDict = New KsTagCollector
            TagDict.Add("TagID", New KsTlvBinInt32(&H1112))
            TagDict.Add("pName", New KsTlvBinString(&H1113))
            TagDict.Add("TargetType", New KsTlvBinString(&H1114))
            TagDict.Add("Data", New KsTlvBinArray(&H1115))
        End Sub

#End Region '" Interne Gruppe der Individuellen Typen Tag-ID "

#Region " Konstruktor und Starter "

        ''' <summary>
        ''' Initialize runs after the base constructor so that TagDict and the child tags exist
        ''' before any property is touched.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Initialize()
        End Sub

#End Region '" Konstruktor und Starter "

#Region " Properties "

        ''' <summary>
        ''' This is the child tag 0x1112, not the struct's own MyBase.TagID, which Initialize sets
        ''' to 0x1111.
        ''' </summary>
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
        ''' Turns the raw Data bytes back into a T through QuavitoSerialiser. Use the same T that
        ''' was passed to SetTypeSaveValue, for example Set(Of Int32)(5) followed by Get(Of
        ''' Int32)().
        ''' </summary>
        Public Function GetTypeSaveValue(Of T)() As T
            Return QuavitoSerialiser.BytesToObject(Of T)(TagDict.GetTag(Of KsTlvBinArray)("Data").Value)
        End Function
        Public Sub SetTypeSaveValue(Of T)(ByVal Data As T)
            TagDict.GetTag(Of KsTlvBinArray)("Data").Value = QuavitoSerialiser.ObjectToBytes(Of T)(Data)
        End Sub

#End Region '" Properties "

#Region " ByteANomanlyHandler "

        ''' <summary>
        ''' A recognised tag ID replaces its dictionary entry. Unknown IDs are skipped, and a child
        ''' absent from the bytes keeps its earlier value.
        ''' </summary>
        Private Sub DbAccParameter_SetBytesNotify(ByVal sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify
            Dim arrTlvBytes As Byte() = GetDataBytes()
            Dim oTlvTypes As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim oTlvBinNatTypFct As New KsTlvBinNativeTypeFactory(arrTlvBytes)

            ' Set before parsing, so the event counts as handled even when analysis or tag
            ' construction fails. Failure is reported through e.ResultOk instead.
            e.IsHandled = True
            Dim bolAnalyseOK As Boolean = False
            oTlvTypes = oTlvBinNatTypFct.AnalyseData(bolAnalyseOK)

            If bolAnalyseOK Then
                Try
                    For Each oInfo As KsTlvBinInfoEx In oTlvTypes
                        Select Case oInfo.TagID
                            Case &H1112
                                TagDict("TagID") = New KsTlvBinInt32(arrTlvBytes, oInfo)
                            Case &H1113
                                TagDict("pName") = New KsTlvBinString(arrTlvBytes, oInfo)
                            Case &H1114
                                TagDict("TargetType") = New KsTlvBinString(arrTlvBytes, oInfo)
                            Case &H1115
                                ' Unlike the other three children, the array tag is obtained from
                                ' the factory rather than built from arrTlvBytes and oInfo.
                                TagDict("Data") = oTlvBinNatTypFct.GetRefTypeTag(Of KsTlvBinArray)(oInfo)
                        End Select
                    Next
                Catch ex As Exception
                    ' Tags replaced before the exception stay replaced, so a failed parse can
                    ' leave a mix of new and old values.
                    e.ResultOk = False
                End Try
            Else
                e.ResultOk = False
            End If
        End Sub

#End Region '" ByteANomanlyHandler "
    End Class
End Namespace
