Imports System

Namespace TlvBinary

    Public Structure KsTlvBinInfo

        Private Const MaskNoKsTmx As Int32 = &H80000000
        Private Const MaskClient As Int32 = &H40000000
        Private Const MaskAscii As Int32 = &H30000000
        Private Const MaskCrypt As Int32 = &H8000000
        Private Const MaskCode2 As Int32 = &H4000000
        Private Const MaskCode1 As Int32 = &H2000000
        Private Const MaskType As Int32 = &H1000000

        Private Const MaskHigh As Int32 = &HFF000000
        Private Const MaskTagID As Int32 = &HFFFFFF

        Private mBytData() As Byte
        Private mIntDtaTag As Int32
        Private mBytTypId As Byte

        Public Sub New(ByVal Data() As Byte)
            If Not Me.FromTlvBytes(Data) Then
                Throw New ArgumentException("Invalid TLV data.", "Data")
            End If
        End Sub

        ''' <summary>
        ''' Gets the tag.
        ''' </summary>
        ''' <value>The tag.</value>
        Public ReadOnly Property Tag() As Int32
            Get
                Return mIntDtaTag
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether this instance has the KsTmx System bit set _
        ''' false means- this is a special user defined tag.
        ''' </summary>
        ''' <value><c>true</c> if [is ks TMX]; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsKsTmx() As Boolean
            Get
                Return (mIntDtaTag And MaskNoKsTmx) <> MaskNoKsTmx
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether this instance is client defined.
        ''' </summary>
        ''' <value><c>true</c> if this instance is client; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsClient() As Boolean
            Get
                Return (mIntDtaTag And MaskClient) = MaskClient
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the data field is crypted.
        ''' </summary>
        ''' <value><c>true</c> if this instance is crypted; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsCrypted() As Boolean
            Get
                Return (mIntDtaTag And MaskCrypt) = MaskCrypt
            End Get
        End Property

        ''' <summary>
        ''' Gets the Tag ID Value without any masking info. The default _
        ''' format is MSB: TAG (3 Bytes) TID (1 Byte) LSB
        ''' </summary>
        ''' <value>The tag ID.</value>
        Public ReadOnly Property TagID() As Int32
            Get
                Return mIntDtaTag And MaskTagID
            End Get
        End Property

        Public ReadOnly Property TypeID() As Byte
            Get
                Return mBytTypId
            End Get
        End Property

        Public ReadOnly Property TypeIDenm() As KsTlvBinDataTypes
            Get
                Return mBytTypId
            End Get
        End Property

        Public ReadOnly Property Length() As UInt32
            Get
                If mBytData Is Nothing Then Return 0
                Return CType(mBytData.Length, UInt32)
            End Get
        End Property

        ''' <summary>
        ''' Sets Data from the TLV byte sequence
        ''' </summary>
        ''' <param name="TlvData">The TLV data.</param>
        ''' <returns></returns>
        Public Function FromTlvBytes(ByVal TlvData() As Byte) As Boolean
            Try

                mIntDtaTag = BitConverter.ToInt32(TlvData, 0)
                Dim ULen As UInt32 = BitConverter.ToUInt32(TlvData, 4)

                mBytData = Nothing
                ReDim mBytData(CInt(ULen) - 1)
                mBytTypId = TlvData(8)

                Array.ConstrainedCopy(TlvData, 9, mBytData, 0, CInt(ULen))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Structure
End Namespace
