Namespace TlvBinary
''' <summary>
''' Eine TLV Datenklasse zur Behandlung von Integer Werten
''' </summary>
<System.Serializable()> Public Class KsTlvBinUInt16
	Inherits KsTlvBinBase
	''' <summary>
	''' Standardkonstruktor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New()
		' The type byte is set only here; a record built from TLV bytes takes its type from byte 8
		' of the data instead.
		mBytTypId = KsTlvBinDataTypes.TypeUINT16
	End Sub
	''' <summary>
	''' Konstruktor zur Übergabe eines Tag IDs
	''' </summary>
	''' <param name="TagID">Tag ID</param>
	''' <remarks></remarks>
	Public Sub New(ByVal TagID As Integer)
		MyBase.New()
		mBytTypId = KsTlvBinDataTypes.TypeUINT16
		Me.TagID = TagID
	End Sub
	Public Sub New(ByVal TagID As Integer, ByVal Value As UInt16)
		MyBase.New()
		mBytTypId = KsTlvBinDataTypes.TypeUINT16
		Me.TagID = TagID
		' VB names ignore case, so this reaches the lower-case value property below.
		Me.value = Value
	End Sub
	''' <summary>
	''' Konstruktor zum Initialisieren des Objektes mittels eines TLV-Bytearrays
	''' </summary>
	''' <param name="Data">TLV-Bytearray (alle erforderlichen Informationen werden generiert)</param>
	''' <remarks></remarks>
	Public Sub New(ByRef Data As Byte())
		MyBase.New()
		FromTlvBytes(Data)
	End Sub
	''' <summary>
	''' Initialisiert das Objekt mit Daten eines externen ByteArrays
	''' </summary>
	''' <param name="Data">Bytearray (Arbeitsspeicher-Image)</param>
	''' <param name="Info">Informationen zur Datenbeschaffung</param>
	''' <remarks></remarks>
	Public Sub New(ByRef Data As Byte(), ByVal Info As KsTlvBinInfoEx)
		MyBase.New()
		' Info.TotLength covers header and payload, so for a UInt16 record this buffer is 9 + 2 =
		' 11 bytes.
		Dim tmpArr(Info.TotLength - 1) As Byte
		Array.ConstrainedCopy(Data, Info.Start, tmpArr, 0, Info.TotLength)
		FromTlvBytes(tmpArr)
	End Sub
	''' <summary>
	''' Initialisiert das Objekt via strukturbezogenem Tiefzugriff (Partial File Access) an einem existierenden TLV-Datenstrom
	''' </summary>
	''' <param name="DataStream">Externer Datenstrom</param>
	''' <param name="Info">Positionsinformationen des zu lesenden Datenbereiches</param>
	''' <remarks></remarks>
	Public Sub New(ByRef DataStream As System.IO.FileStream, ByVal Info As KsTlvBinInfoEx)
		MyBase.New()
		Dim tmpArr(Info.TotLength - 1) As Byte
		' Seeking moves the caller's stream; after Read its position lies behind this record.
		DataStream.Position = Info.Start
		If DataStream.Read(tmpArr, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
		FromTlvBytes(tmpArr)
	End Sub
	''' <summary>
	''' Initialisiert das Objekt via strukturbezogenem Tiefzugriff (Partial File Access) an einem existierenden TLV-Datenstrom
	''' </summary>
	''' <param name="DataStream">Externer Datenstrom</param>
	''' <param name="Info">Positionsinformationen des zu lesenden Datenbereiches</param>
	''' <remarks></remarks>
	Public Sub New(ByRef DataStream As System.IO.MemoryStream, ByVal Info As KsTlvBinInfoEx)
		MyBase.New()
		Dim tmpArr(Info.TotLength - 1) As Byte
		DataStream.Position = Info.Start
		If DataStream.Read(tmpArr, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
		FromTlvBytes(tmpArr)
	End Sub
	''' <summary>
	''' Ermöglicht den Zugriff auf die gespeicherten Daten<br/>
	''' Es findet eine automatische Typumwandlung statt
	''' </summary>
	''' <value>Integer-Wert</value>
	''' <returns>Integer-Wert</returns>
	''' <remarks>Enthält die DataClass keine oder unzureichende Daten wird der Returnwert "0" übergeben'</remarks>
	Public Shadows Property value() As UInt16
		Get
			Try
				' At least 2 stored bytes are needed. With none or fewer the conversion throws and
				' 0 is returned, which looks the same as a stored 0.
				Return BitConverter.ToUInt16(GetDataBytes(), 0)
			Catch ex As Exception
				Return 0
			End Try
		End Get
		Set(ByVal Value As UInt16)
			' Always stores exactly 2 bytes, in the machine's byte order.
			SetDataBytes(BitConverter.GetBytes(Value))
		End Set
	End Property
End Class
End Namespace
