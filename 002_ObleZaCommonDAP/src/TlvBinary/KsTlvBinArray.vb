Namespace TlvBinary
''' <summary>
''' Eine TLV Datenklasse zur Behandlung von Bytearrays
''' </summary>
<System.Serializable()> Public Class KsTlvBinArray
	Inherits KsTlvBinBase
	''' <summary>
	''' Standardkonstruktor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New()
		mBytTypId = KsTlvBinDataTypes.TypeRaw
	End Sub
	''' <summary>
	''' Konstruktor zur Übergabe eines Tag IDs
	''' </summary>
	''' <param name="TagID">Tag ID</param>
	''' <remarks></remarks>
	Public Sub New(ByVal TagID As Integer)
		MyBase.New()
		mBytTypId = KsTlvBinDataTypes.TypeRaw
		Me.TagID = TagID
	End Sub
	Public Sub New(ByVal TagID As Integer, ByVal Value As Byte())
		MyBase.New()
		mBytTypId = KsTlvBinDataTypes.TypeRaw
		Me.TagID = TagID
		Me.Value = Value
	End Sub
	''' <summary>
	''' Konstruktor zum Initialisieren des Objektes mittels eines TLV-Bytearrays
	''' </summary>
	''' <param name="Data">TLV-Bytearray (alle erforderlichen Informationen werden generiert)</param>
	''' <remarks></remarks>
	Public Sub New(ByRef Data As Byte())
		' MyBase.New() runs implicitly first; the type byte then comes from the data, not TypeRaw.
		FromTlvBytes(Data)
	End Sub
	''' <summary>
	''' Initialisiert das Objekt mit Daten eines externen ByteArrays
	''' </summary>
	''' <param name="Data">Bytearray (Arbeitsspeicher-Image)</param>
	''' <param name="Info">Informationen zur Datenbeschaffung</param>
	''' <remarks></remarks>
	Public Sub New(ByRef Data As Byte(), ByVal Info As KsTlvBinInfoEx)
		Dim tmpArr(Info.TotLength - 1) As Byte
		' ConstrainedCopy throws if Info.Start plus Info.TotLength runs past the end of Data, and
		' then copies nothing.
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
		Dim tmpArr(Info.TotLength - 1) As Byte
		DataStream.Position = Info.Start
		If DataStream.Read(tmpArr, 0, Info.TotLength) < Info.TotLength Then Throw New System.IO.EndOfStreamException()
		FromTlvBytes(tmpArr)
	End Sub
	''' <summary>
	''' Ermöglicht den Zugriff auf die gespeicherten Daten als ByteArray
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Value() As Byte()
		Get
			' Returns a copy of the stored bytes; Nothing when nothing is stored.
			Return GetDataBytes()
		End Get
		Set(ByVal Value As Byte())
			' Stores a copy, so later changes to the passed array do not reach this record.
			' Nothing clears the data.
			SetDataBytes(Value)
		End Set
	End Property
End Class
End Namespace
