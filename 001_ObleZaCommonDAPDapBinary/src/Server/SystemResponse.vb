' Holds a structured TLV record, tag 8704 by default, with a return code, a target type string and
' a byte array stored by name in TagDict. Constructors run Initialize to create the default
' children before applying any TagID or fields. The byte-based constructors hand one complete
' record to the base FromTlvBytes, and the SetBytesNotify handler rebuilds TagDict from the
' payload. ServerAnswer stores one instance under its SystemResponse entry and decodes tag 8704
' into it.
Imports ObleZa.Common.DAP.TlvBinary
Imports System.IO

Namespace Server
    <Serializable()>
    Public Class SystemResponse
        Inherits KsTlvBinBase

        ''' <summary>
        '''     SystemResponse: Initialization...
        ''' </summary>
        Private Sub Initialize()

            Me.TagID = 8704

            Me.mBytTypId = KsTlvBinDataTypes.TLVstruct

            Me.TagDict = New KsTagCollector

            ' These tag IDs must match the Cases in SystemResponse_SetBytesNotify, or that field stays at
            ' its default after decoding.
            Me.TagDict.Add("ReturnCode", New KsTlvBinInt32(8705))
            Me.TagDict.Add("TargetType", New KsTlvBinString(8706))
            Me.TagDict.Add("Data", New KsTlvBinArray(8707))

        End Sub

        Public Sub New()
            MyBase.New()

            Call Me.Initialize()

        End Sub

        ''' <summary>
        ''' The given TgID replaces 8704 for encoding. Decoding through the handler resets it to
        ''' 8704, because Initialize runs there without saving the old ID.
        ''' </summary>
        Public Sub New(ByVal TgID As Integer)
            MyBase.New()

            Call Me.Initialize()

            Me.TagID = TgID

        End Sub

        Public Sub New(ByVal TgtTyp As String, ByVal Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            Me.RetDataType = TgtTyp
            Me.sysData = Data

        End Sub

        Public Sub New(ByVal TgID As Integer, ByVal TgtTyp As String, ByVal Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            Me.TagID = TgID
            Me.RetDataType = TgtTyp
            Me.sysData = Data

        End Sub

        Public Sub New(ByRef Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            MyBase.FromTlvBytes(Data)

        End Sub

        ''' <summary>
        ''' Slices TotLength bytes from Info.Start; Start 0 and TotLength 9 copy Data(0) to Data(8).
        ''' A range past the end of Data makes ConstrainedCopy throw.
        ''' </summary>
        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            Array.ConstrainedCopy(Data, Info.Start, tmpTlvVal, 0, Info.TotLength)
            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub

        ''' <summary>
        ''' A Read that returns fewer than TotLength bytes throws EndOfStreamException instead of
        ''' decoding a short record.
        ''' </summary>
        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            DataStream.Position = Info.Start
            If DataStream.Read(tmpTlvVal, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            DataStream.Position = Info.Start
            If DataStream.Read(tmpTlvVal, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub
#Region "Properties"

        Public Property RetDataType() As String
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinString)("TargetType").value
            End Get
            Set(value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("TargetType").value = value
            End Set
        End Property

        Public Property SysReturnCode() As Integer
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinInt32)("ReturnCode").Value
            End Get
            Set(value As Integer)
                ' A negative return code is stored as 0, so -1 reads back as 0; values set through
                ' this setter are never negative.
                If value < 0 Then
                    value = 0
                End If
                Me.TagDict.GetTag(Of KsTlvBinInt32)("ReturnCode").Value = value
            End Set
        End Property

        Public Property sysData() As Byte()
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinArray)("Data").Value
            End Get
            Set(value As Byte())
                Me.TagDict.GetTag(Of KsTlvBinArray)("Data").Value = value
            End Set
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' Data set tlv deserialization: Here we analyse the tlv bytes
        ''' </summary>
        Private Sub SystemResponse_SetBytesNotify(ByVal sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify
            Try
                ' IsHandled is set before decoding, so it stays True even when ResultOk ends
                ' False.
                e.IsHandled = True

                'now reinit with sender tlv type, otherwise the factory won't be able to approve if tlv is ok
                Call Me.Initialize()

                'get tlv self content, skipping the tlv id and length byte(s)
                Dim tmpTlvVal() As Byte = GetDataBytes()

                'Get tlv values
                Dim tmpTlvDecoder As New KsTlvBinNativeTypeFactory(tmpTlvVal)
                Dim tmpExist As Boolean

                ' Initialize has already replaced every child with its default, so fields missing
                ' from the payload read as defaults afterwards. When tmpExist is False, the loop
                ' is skipped and the result still counts as OK.
                Dim tmpTlvCol As KsGenericCollection(Of KsTlvBinInfoEx) = tmpTlvDecoder.AnalyseData(tmpExist)

                If tmpExist = True Then
                    For Each tlvDef As KsTlvBinInfoEx In tmpTlvCol

                        ' Case order does not matter, since each tag ID selects its own child.
                        ' Unknown IDs are skipped, and a repeated ID keeps its last occurrence.
                        Select Case tlvDef.TagID
                            Case 8706
                                Me.TagDict.Item("TargetType") = New KsTlvBinString(tmpTlvVal, tlvDef)

                            Case 8705
                                Me.TagDict.Item("ReturnCode") = New KsTlvBinInt32(tmpTlvVal, tlvDef)

                            Case 8707
                                Me.TagDict.Item("Data") = New KsTlvBinArray(tmpTlvVal, tlvDef)

                        End Select

                    Next
                End If
                e.ResultOk = True

            Catch ex As Exception
                ' Children decoded before an exception stay in TagDict; the rest keep their
                ' defaults.
                e.ResultOk = False
            End Try

        End Sub

#End Region
    End Class
End Namespace
