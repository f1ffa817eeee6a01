' Holds a structured TLV record, tag 8960 by default, carrying a target type string, four integers
' and a byte array, each stored by name in TagDict. Every constructor runs Initialize first to
' create those default children, then applies the TagID or fields it was given; the integer
' setters clamp negatives to zero. The byte-based constructors cut one record out of an array or
' stream for the base FromTlvBytes, and the SetBytesNotify handler rebuilds TagDict from the
' payload. ServerAnswer keeps one instance under its SystemRequestedData entry and decodes tag
' 8960 into it.
Imports ObleZa.Common.DAP.TlvBinary
Imports System.IO

Namespace Server
    <Serializable()>
    Public Class SystemRequestedData
        Inherits KsTlvBinBase
        ''' <summary>
        '''     SystemRequestedData: Initialization...
        ''' </summary>
        Private Sub Initialize()

            Me.TagID = 8960

            Me.mBytTypId = KsTlvBinDataTypes.TLVstruct

            Me.TagDict = New KsTagCollector

            ' These tag IDs must match the Cases in SystemRequestedData_SetBytesNotify, or the field is not
            ' filled when decoding.
            Me.TagDict.Add("TargetType", New KsTlvBinString(8961))
            Me.TagDict.Add("CryptType", New KsTlvBinInt32(8962))        'This should hold the encoder/decoder object

            Me.TagDict.Add("BytesTot", New KsTlvBinInt32(8963))       'If the data(in byte) are higher than the length, it can passed as portions
            Me.TagDict.Add("Start", New KsTlvBinInt32(8964))
            Me.TagDict.Add("End", New KsTlvBinInt32(8965))

            ' BytesTot, Start and End are stored independently of Data. This class never checks
            ' them against the array's length or against each other.
            Me.TagDict.Add("Data", New KsTlvBinArray(8966))

        End Sub

        Public Sub New()
            MyBase.New()

            Call Me.Initialize()

        End Sub

        ''' <summary>
        ''' TgID replaces the 8960 set by Initialize, so the record is written under another tag.
        ''' The SetBytesNotify handler runs Initialize without saving that ID, so after decoding
        ''' TagID is 8960 again.
        ''' </summary>
        Public Sub New(ByVal TgID As Integer)
            MyBase.New()

            Call Me.Initialize()

            Me.TagID = TgID

        End Sub

        Public Sub New(ByVal TgtTyp As String, ByVal Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            Me.ReqDataType = TgtTyp
            Me.sysReqData = Data

        End Sub

        Public Sub New(ByVal TgID As Integer, ByVal TgtTyp As String, ByVal Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            Me.TagID = TgID
            Me.ReqDataType = TgtTyp
            Me.sysReqData = Data

        End Sub

        ''' <summary>
        ''' The three integers go through the clamping setters. Total -1, Start -5 and End 10 are
        ''' stored as 0, 0 and 10, and no order between Start and End is enforced.
        ''' </summary>
        Public Sub New(ByVal TgtTyp As String, ByVal Data() As Byte, ByVal Total As Integer, ByVal Start As Integer, ByVal [End] As Integer)
            MyBase.New()
            Call Me.Initialize()

            Me.ReqDataType = TgtTyp
            Me.sysReqData = Data
            Me.BytesTotal = Total
            Me.BytesStart = Start
            Me.BytesEnd = [End]

        End Sub

        Public Sub New(ByVal TgID As Integer, ByVal TgtTyp As String, ByVal Data() As Byte, ByVal Total As Integer, ByVal Start As Integer, ByVal [End] As Integer)
            MyBase.New()
            Call Me.Initialize()

            Me.TagID = TgID
            Me.ReqDataType = TgtTyp
            Me.sysReqData = Data
            Me.BytesTotal = Total
            Me.BytesStart = Start
            Me.BytesEnd = [End]

        End Sub

        Public Sub New(ByRef Data() As Byte)
            MyBase.New()
            Call Me.Initialize()

            MyBase.FromTlvBytes(Data)

        End Sub

        ''' <summary>
        ''' Copies Info.TotLength bytes from Info.Start into a new zero-based buffer, so the base
        ''' class sees exactly one complete record. With Start 4 and TotLength 12, Data(4) to
        ''' Data(15) become indexes 0 to 11.
        ''' </summary>
        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            Array.ConstrainedCopy(Data, Info.Start, tmpTlvVal, 0, Info.TotLength)
            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub

        ''' <summary>
        ''' Positions the stream at Info.Start and reads the whole record in one Read call. Getting
        ''' fewer than TotLength bytes throws EndOfStreamException, and the stream is left past the
        ''' bytes read.
        ''' </summary>
        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            DataStream.Position = Info.Start
            If DataStream.Read(tmpTlvVal, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub

        ''' <summary>
        ''' Same steps as the FileStream overload, applied to an in-memory stream whose Position is
        ''' changed.
        ''' </summary>
        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Call Me.Initialize()

            Dim tmpTlvVal(Info.TotLength - 1) As Byte

            DataStream.Position = Info.Start
            If DataStream.Read(tmpTlvVal, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            MyBase.FromTlvBytes(tmpTlvVal)

        End Sub
#Region "Properties"

        Public Property ReqDataType() As String
            Get
                ' Reads the current TargetType child from TagDict each time. Because the handler
                ' replaces entries rather than editing them, decoded values are returned directly.
                Return Me.TagDict.GetTag(Of KsTlvBinString)("TargetType").value
            End Get
            Set(value As String)
                Me.TagDict.GetTag(Of KsTlvBinString)("TargetType").value = value
            End Set
        End Property

        Public Property DataCryptType() As Integer
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinInt32)("CryptType").Value
            End Get
            Set(value As Integer)
                ' Negative values are stored as 0 (for example, -3 becomes 0), while zero and
                ' positive values pass unchanged. BytesTotal, BytesStart and BytesEnd apply the
                ' same clamp.
                If value < 0 Then
                    value = 0
                End If
                Me.TagDict.GetTag(Of KsTlvBinInt32)("CryptType").Value = value
            End Set
        End Property

        Public Property BytesTotal() As Integer
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinInt32)("BytesTot").Value
            End Get
            Set(value As Integer)
                If value < 0 Then
                    value = 0
                End If

                Me.TagDict.GetTag(Of KsTlvBinInt32)("BytesTot").Value = value
            End Set
        End Property

        Public Property BytesStart() As Integer
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinInt32)("Start").Value
            End Get
            Set(value As Integer)
                If value < 0 Then
                    value = 0
                End If
                Me.TagDict.GetTag(Of KsTlvBinInt32)("Start").Value = value
            End Set
        End Property

        Public Property BytesEnd() As Integer
            Get
                Return Me.TagDict.GetTag(Of KsTlvBinInt32)("End").Value
            End Get
            Set(value As Integer)
                If value < 0 Then
                    value = 0
                End If
                Me.TagDict.GetTag(Of KsTlvBinInt32)("End").Value = value
            End Set
        End Property

        Public Property sysReqData() As Byte()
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
        Private Sub SystemRequestedData_SetBytesNotify(ByVal sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify
            Try
                ' IsHandled is set first, so it remains True even if the decoding below fails.
                e.IsHandled = True


                'now reinit with sender tlv type, otherwise the factory won't be able to approve if tlv is ok
                Call Me.Initialize()

                'get tlv self content, skipping the tlv id and length byte(s)
                Dim tmpTlvVal() As Byte = GetDataBytes()

                'Get tlv values
                Dim tmpTlvDecoder As New KsTlvBinNativeTypeFactory(tmpTlvVal)
                Dim tmpExist As Boolean

                ' Initialize above has already reset every child to its default and TagID to 8960,
                ' so fields absent from the payload decode as defaults. If tmpExist comes back
                ' False, the loop is skipped and ResultOk is still True.
                Dim tmpTlvCol As KsGenericCollection(Of KsTlvBinInfoEx) = tmpTlvDecoder.AnalyseData(tmpExist)

                If tmpExist = True Then
                    For Each tlvDef As KsTlvBinInfoEx In tmpTlvCol

                        ' Each Case must match an ID given in Initialize. Unmatched tags are
                        ' skipped, and a repeated tag overwrites the earlier one because entries
                        ' are assigned in payload order.
                        Select Case tlvDef.TagID
                            Case 8961
                                Me.TagDict.Item("TargetType") = New KsTlvBinString(tmpTlvVal, tlvDef)

                            Case 8962
                                Me.TagDict.Item("CryptType") = New KsTlvBinInt32(tmpTlvVal, tlvDef)

                            Case 8963
                                Me.TagDict.Item("BytesTot") = New KsTlvBinInt32(tmpTlvVal, tlvDef)

                            Case 8964
                                Me.TagDict.Item("Start") = New KsTlvBinInt32(tmpTlvVal, tlvDef)

                            Case 8965
                                Me.TagDict.Item("End") = New KsTlvBinInt32(tmpTlvVal, tlvDef)

                            Case 8966
                                Me.TagDict.Item("Data") = New KsTlvBinArray(tmpTlvVal, tlvDef)

                        End Select

                    Next
                End If
                e.ResultOk = True

            Catch ex As Exception
                ' On any exception, children decoded before the failure stay in TagDict and the
                ' rest keep their defaults.
                e.ResultOk = False
            End Try

        End Sub

#End Region
    End Class
End Namespace
