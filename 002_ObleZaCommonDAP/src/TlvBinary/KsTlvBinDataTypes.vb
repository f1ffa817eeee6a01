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

		''' <summary>Datum/Zeit im Format von KsTlvBinDateTmx (8 Bytes: 1/100 s, s, min, h, Tag, Monat, Jahr 16bit)</summary>
		DateTimeTmx = &H16 '22

		''' <summary>Binary-Object-Container aus Teilstrukturen (Grundwert der Block-Kennung, wie ObjContainer)</summary>
		Block = &H80 '128
		''' <summary>Kennbits, die mit Block Or fMasked Or subType1 die TLV'struct'-Kennung (&amp;H8F) ergeben</summary>
		fMasked = &HF '15
		subType1 = &H1 '1
		''' <summary>Keine Typangabe (nur in Oder-Verknüpfung mit einer Container-Kennung)</summary>
		None = &H0 '0
		''' <summary>Benutzerdefinierter Container (als vorzeichenbehaftetes Byte: -19)</summary>
		TlvCustomNeg19 = &HED '237

#Region " Weitere Namen der Typen, wie die Aufrufer sie verwenden "
		''' <summary>Byte-Array (KsTlvBinArray)</summary>
		Array = &H0
		Bin = &H0
		Binary = &H0
		''' <summary>Signed-Byte</summary>
		[Char] = &H2
		''' <summary>Integer-16bit (KsTlvBinUInt16)</summary>
		UInt16 = &H3
		Word = &H3
		''' <summary>Integer-16bit-signed (KsTlvBinInt16)</summary>
		Int16 = &H4
		[Short] = &H4
		T_Short = &H4
		IN2 = &H4
		cType_I16 = &H4
		''' <summary>Integer-32bit (KsTlvBinUInt32)</summary>
		UInt32 = &H5
		DWord = &H5
		TlvDtUint32 = &H5
		''' <summary>Integer-32bit-signed (KsTlvBinInt32)</summary>
		Int32 = &H6
		I32 = &H6
		Int = &H6
		SInt = &H6
		cType_I32 = &H6
		kbt_int32 = &H6
		ksTypeSignedLong = &H6
		''' <summary>Integer-64bit (KsTlvBinUInt64)</summary>
		UInt64 = &H7
		U64 = &H7
		[Long] = &H7
		''' <summary>Integer-64bit-signed (KsTlvBinInt64)</summary>
		Int64 = &H8
		''' <summary>Float-single</summary>
		TimeStampEra = &H9
		''' <summary>Datum (64bit, KsTlvBinDate)</summary>
		DateTime = &HB
		DateAndTime = &HB
		DateTimeMs = &HB
		T_DateTimeUtc = &HB
		TlvDtDate = &HB
		cType_DateTime = &HB
		kbt_datetime = &HB
		ksTypeDateTime = &HB
		''' <summary>Datum im Format von KsTlvBinDateTmx/KsTlvBinDateQuavito</summary>
		DateQuavito = &H16
		TimeStampLong = &H16
		''' <summary>Dezimal (KsTlvBinDecimal)</summary>
		DBDecimal = &HC
		ksTypeDecimal = &HC
		''' <summary>Boolean (KsTlvBinBoolean)</summary>
		[Boolean] = &HD
		ExBool = &HD
		RecBool = &HD
		TLBOOL = &HD
		T_ShortBoolean = &HD
		TlvDtBool = &HD
		cType_Boolean = &HD
		kbt_yesno = &HD
		ksTypeBoolean = &HD
		''' <summary>Binär-String (Unicode, KsTlvBinUCStr)</summary>
		UCStr = &H20
		UcString = &H20
		StringU = &H20
		UnicodeText = &H20
		StringUnitycode = &H20
		LongString = &H20
		String255 = &H20
		StringFix32 = &H20
		T_ShortString = &H20
		TlvDtString = &H20
		cType_Chars = &H20
		kbt_str = &H20
		ksTypeString = &H20
		ucStr32sInfoEx = &H20
		''' <summary>Binär-String (Ascii, KsTlvBinAsciiStr)</summary>
		ASCII1Str = &H21
		AnsiText = &H21
		GenericString = &H21
		''' <summary>Binär-String (Byte[])</summary>
		BinString = &H22
		''' <summary>Binärer Base64-String im ByteArray-Format (bs)</summary>
		TlvDtBinary = &H23
		''' <summary>Binärer Base64-String im UC-String-Format (uc)</summary>
		UniString = &H24
		''' <summary>Binär-String im UTF8-/UTF7-Format</summary>
		UTF8 = &H25
		UTF7 = &H26
		''' <summary>Binär-Container: Datum-Zeit-String</summary>
		DateTime48 = &H30
		DateTimeStr = &H30
		''' <summary>Binär-Container: ASCII-Float (KsTlvBinAsciiFloat)</summary>
		AsciiFloat = &H31
		''' <summary>Begin/End TLV'struct': Objekte, Klassen und Sammlungen aus Teilstrukturen</summary>
		TlvObject = &H8F
		TlvClass = &H8F
		TlvBinList = &H8F
		KsTlvBinColection = &H8F
		Container = &H8F
		Contnr = &H8F
		Complex = &H8F
		Meta = &H8F
		StructuredData = &H8F
		BinBlob = &H8F
		BinaryData = &H8F
		ExBinRecord = &H8F
		DEContainer = &H8F
		CstlvTC_ObjClass = &H8F
		Group2 = &H8F
		KsTlvTAITAV = &H8F
		RecordConstSimple = &H8F
		SKH = &H8F
		TmxDataClass = &H8F
		TmxHistoDataRowBinary = &H8F
		TlvDtTimeDate = &H8F
		cContainerIsTagedItems = &H8F
		cContainerIsTimMonTlv = &H8F
		kbt_capsule = &H8F
		ksTypeQuavitoTripItem = &H8F
#End Region

		''' <summary>Unbekannter Datentyp, keine weiteren Infos</summary>
		Unknown = &HFF
	End Enum
End Namespace
