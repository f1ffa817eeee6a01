Imports System
Imports System.IO

Namespace TlvBinary

    Public Structure KsTlvBinInfoEx

        Private Const MaskNoKsTmx As Int32 = &H80000000
        Private Const MaskClient As Int32 = &H40000000
        Private Const MaskAscii As Int32 = &H30000000
        Private Const MaskCrypt As Int32 = &H8000000
        Private Const MaskCode2 As Int32 = &H4000000
        Private Const MaskCode1 As Int32 = &H2000000
        Private Const MaskType As Int32 = &H1000000

        Private Const MaskHigh As Int32 = &HFF000000
        Private Const MaskTagID As Int32 = &HFFFFFF

        Private Const HeaderLen As Int32 = 9

        Private mIntLength As UInt32
        Private mIntDtaTag As Int32
        Private mBytTypId As Byte
        Private mIntStart As Int32
        Private mIntTotLen As Int32

        Public Sub New(ByRef Data() As Byte)
            If Not Me.FromTlvBytes(Data) Then Throw New InvalidDataException("Incomplete TLV header.")
        End Sub

        Public Sub New(ByRef Data() As Byte, ByVal Start As Int32)
            If Not Me.FromTlvBytes(Data, Start) Then Throw New InvalidDataException("Incomplete TLV header.")
        End Sub

        Public Sub New(extBufferPos As Int32, ByRef data() As Byte)
            mIntStart = extBufferPos
            If Not Me.FromTlvBytes(data) Then Throw New InvalidDataException("Incomplete TLV header.")
        End Sub

        Public Sub New(ByRef DataStream As System.IO.FileStream, ByVal Start As Int32)
            Dim BytDat(HeaderLen - 1) As Byte
            DataStream.Position = Start
            If DataStream.Read(BytDat, 0, HeaderLen) < HeaderLen Then Throw New InvalidDataException("Incomplete TLV header.")
            If Not Me.FromTlvBytes(BytDat) Then Throw New InvalidDataException("Incomplete TLV header.")
            mIntStart = Start
        End Sub

        Public Sub New(ByRef DataStream As MemoryStream, ByVal Start As Int32)
            Dim BytDat(HeaderLen - 1) As Byte

            DataStream.Position = Start
            If DataStream.Read(BytDat, 0, HeaderLen) < HeaderLen Then Throw New InvalidDataException("Incomplete TLV header.")
            If Not Me.FromTlvBytes(BytDat) Then Throw New InvalidDataException("Incomplete TLV header.")
            mIntStart = Start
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

        ''' <summary>
        ''' Gets the type ID
        ''' </summary>
        ''' <value>The RefType ID.</value>
        Public ReadOnly Property TypeID() As Byte
            Get
                Return mBytTypId
            End Get
        End Property

        ''' <summary>
        ''' Gets the type ID as DataTypes
        ''' </summary>
        ''' <value>The RefType ID.</value>
        Public ReadOnly Property TypeIDenm() As KsTlvBinDataTypes
            Get
                Return mBytTypId
            End Get
        End Property

        ''' <summary>
        ''' Gets the length of the data (without header length).
        ''' </summary>
        ''' <value>The length.</value>
        Public ReadOnly Property Length() As UInt32
            Get
                Return mIntLength
            End Get
        End Property

        ''' <summary>
        ''' Gets the absolute start of the data byte after the header. _
        ''' You need a source to retrieve the data. 
        ''' </summary>
        ''' <value>The start.</value>
        Public ReadOnly Property Start() As Int32
            Get
                Return mIntStart
            End Get
        End Property

        ''' <summary>
        ''' Gets the total length including the header.
        ''' </summary>
        ''' <value>The total len.</value>
        Public ReadOnly Property TotLength() As Int32
            Get
                Return mIntTotLen
            End Get
        End Property

        ''' <summary>
        ''' Sets Data from the TLV byte sequence
        ''' </summary>
        ''' <param name="TlvData">The TLV data.</param>
        ''' <returns></returns>
        Public Function FromTlvBytes(ByRef TlvData() As Byte) As Boolean
            Try

                mIntDtaTag = BitConverter.ToInt32(TlvData, 0)
                mIntLength = BitConverter.ToUInt32(TlvData, 4)

                mBytTypId = TlvData(8)
                mIntTotLen = HeaderLen + CInt(mIntLength)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sets Data from the TLV byte sequence
        ''' </summary>
        ''' <param name="TlvData">The TLV data.</param>
        ''' <returns></returns>
        Public Function FromTlvBytes(ByRef TlvData() As Byte, ByVal Start As Int32) As Boolean
            Try

                mIntDtaTag = BitConverter.ToInt32(TlvData, Start)
                mIntLength = BitConverter.ToUInt32(TlvData, Start + 4)

                mBytTypId = TlvData(Start + 8)
                mIntTotLen = HeaderLen + CInt(mIntLength)

                mIntStart = Start

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Structure
End Namespace
