Option Explicit On
Option Infer Off

Namespace TlvBinary
	''' <summary>
	''' Liste der zugelassenen Binären-TLV-Typen (TLV-Part)
	''' </summary>
	''' <remarks>
	''' Werte dürfen nicht geändert werden!<para/>
	''' Weitere Definitionen in Subracts (!) verwenden 
	''' </remarks>
	Public Enum KsTlvBinDataTypes As Byte
		''' <summary>Byte-Array</summary>
		ByteArray = &H0
		''' <summary>Byte-Array (KsTlvBinArray)</summary>
		TypeRaw = &H0
		''' <summary>Byte</summary>
		[Byte] = &H1
		''' <summary>Signed-Byte</summary>
		ByteSigned = &H2

		''' <summary>Integer-16bit</summary>
		ShortInt = &H3
		''' <summary>Integer-16bit-signed</summary>
		ShortIntSigned = &H4
		''' <summary>Integer-16bit-signed (KsTlvBinInt16)</summary>
		TypeINT16 = &H4
		''' <summary>Integer-16bit (KsTlvBinUInt16)</summary>
		TypeUINT16 = &H3

		''' <summary>Integer-32bit</summary>
		[Integer] = &H5
		''' <summary>Integer-32bit-signed</summary>
		IntegerSigned = &H6
		''' <summary>Integer-32bit-signed (KsTlvBinInt32)</summary>
		TypeINT32 = &H6

		''' <summary>Integer-64bit</summary>
		LongInt = &H7
		''' <summary>Integer-64bit-signed</summary>
		LongIntSigned = &H8

		''' <summary>Float-singel</summary>
		[Single] = &H9
		''' <summary>Float-double</summary>
		[Double] = &HA '10
		''' <summary>Datum (64bit)</summary>
		[Date] = &HB '11
		''' <summary>Dezimal</summary>
		[Decimal] = &HC '12
		''' <summary>Boolean/Byte</summary>
		Bool = &HD '13
		''' <summary>GUID (Global Unic ID) (128bit/16byte)</summary>
		Guid = &HE '14

		''' <summary>Binär-String (Unicode)</summary>
    [String] = &H20 '32
		''' <summary>Binär-String (Unicode)</summary>
    StringUC = &H20 '32
		''' <summary>Binär-String (Ascii)</summary>
    StringAscii = &H21 '33
    ''' <summary>Binär-String (Byte[])</summary>
    StringByte = &H22 '34
    ''' <summary>Binärer Base64-String im ByteArray-Format (bs)</summary>
    StringB64bs = &H23 '35
    ''' <summary>Binärer Base64-String im UC-String-Format(uc)</summary>
    StringB64uc = &H24 '36

		''' <summary>Binär-String im UTF8-Format</summary>
    StringUTF8 = &H25 '37
		''' <summary>Binär-String im UTF7-Format</summary>
    StringUTF7 = &H26 '38

		''' <summary>Binär-Container: DAP-UNIX-Datum-Zeit-String 'yyyyMMddHHmmsssssss'</summary>
		DateTMX = &H30 '48
		''' <summary>Binär-Container: ASCII-Float 'Int-float:Fract-float'</summary>
		FloatAscii = &H31 '49
    ''' <summary>Binär-Container: 2xInteger-32 lo-hi</summary>
    DateTwoInt = &H32 '50

    ''' <summary>Binäre IP-Adresse/-Port: 1 Byte-Word-Port & Byte-Array-IP(4/6 Bytes)</summary>
    IPAdress = &H40 '64

    ''' <summary>Binary-Object-Container-Typ</summary>
    ObjContainer = &H80 '128
    ''' <summary>Binary-Object-Container-Named-Typ</summary>
    ObjContNamed = &H81 '129

		''' <summary>Begin/End TLV'struct'-Zeichen</summary>
		TLVstruct = &H8F '143

		''' <summary>Unbekannter Datentyp, keine weiteren Infos</summary>
		Unknown = &HFF
	End Enum
End Namespace
