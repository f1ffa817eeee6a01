Option Explicit On
Option Infer Off

Namespace TLV
	''' <summary>
	''' Liste der zugelassenen Binären-TLV-Typen (TLV-Part)
	''' </summary>
	''' <remarks>
	''' Werte dürfen nicht geändert werden!<para/>
	''' Weitere Definitionen in Subracts (!) verwenden 
	''' </remarks>
	Public Enum DapTlvDataTypes AS Byte
		''' <summary>Byte-Array</summary>
		BinByteArray = &H0
		''' <summary>Byte</summary>
		BinByte = &H1
		''' <summary>Signed-Byte</summary>
		BinByteSigned = &H2

		''' <summary>Integer-16bit</summary>
		BinShortInt = &H3
		''' <summary>Integer-16bit-signed</summary>
		BinShortIntSigned = &H4

		''' <summary>Integer-32bit</summary>
		BinInteger = &H5
		''' <summary>Integer-32bit-signed</summary>
		BinIntegerSigned = &H6

		''' <summary>Integer-64bit</summary>
		BinLongInt = &H7
		''' <summary>Integer-64bit-signed</summary>
		BinLongIntSigned = &H8

		''' <summary>Float-singel</summary>
		BinSingle = &H9
		''' <summary>Float-double</summary>
		BinDouble = &HA '10
		''' <summary>Datum (64bit)</summary>
		BinDate = &HB '11
		''' <summary>Dezimal</summary>
		BinDecimal = &HC '12
		''' <summary>Boolean/Byte</summary>
		BinBool = &HD '13
		''' <summary>GUID (Global Unic ID) (128bit/16byte)</summary>
		BinGuid = &HE '14

		''' <summary>Binär-String (Unicode)</summary>
		BinString = &H20 '32
		''' <summary>Binär-String (Unicode)</summary>
		BinStringUC = &H20 '32
		''' <summary>Binär-String (Ascii)</summary>
		BinStringAscii = &H21 '33
    ''' <summary>Binär-String (Byte[] Endung '_bs')</summary>
    BinStringByte = &H22 '34
    ''' <summary>Binärer Base64-String (Byte[] Endung '_bs')</summary>
    BinStringB64bs = &H23 '35
		''' <summary>Binärer Base64-String (Unicode '_uc')</summary>
		BinStringB64uc = &H24 '36

		''' <summary>Binär-String im UTF8-Format</summary>
		BinStringUTF8 = &H25 '37
		''' <summary>Binär-String im UTF7-Format</summary>
		BinStringUTF7 = &H26 '38

		''' <summary>Binär-Container: DAP-UNIX-Datum-Zeit-String 'yyyyMMddHHmmsssssss'</summary>
		BinDateTMX = &H30 '48
		''' <summary>Binär-Container: ASCII-Float 'Int-float:Fract-float'</summary>
		BinFloatAscii = &H31 '49
		''' <summary>Binär-Container: 2xInteger-32 lo-hi</summary>
		BinDateTwoInt = &H32 '50

		''' <summary>Binäre IP-Adresse/-Port: 1 Byte-Word-Port & Byte-Array-IP(4/6 Bytes)</summary>
		BinIPAdress = &H40 '64

		''' <summary>Binary-Object-Container-Typ</summary>
		BinObjContainer = &H80 '128
		''' <summary>Binary-Object-Container-Named-Typ</summary>
		BinObjContNamed = &H81 '129

		''' <summary>Begin/End TLV'struct'-Zeichen</summary>
		BinTLVstruct = &H8F '143

		''' <summary>Raw-Ascii/Ansi: String [ff = escapen]</summary>
		AsciiString = &HA0
		''' <summary>Raw-Ascii/Ansi: Integer-number</summary>
		AsciiInteger = &HA1
		''' <summary>Raw-Ascii/Ansi: Floating-point-number</summary>
		AsciiFloat = &HA2

		''' <summary>Raw-Ascii/Ansi-CT: Ascii-Timestring [format: yyyy.MM.dd hh:mm:ss.ffffff]</summary>
		AsciiDate = &HA3

		''' <summary>Raw-Ascii/Ansi-CT: Base64-Stream; Uuencode-Data; Hex-Datasream; HEX[23AB97F...] Hexxa-Adr.</summary>
		AsciiBinary = &HA4
		''' <summary>Raw-Ascii/Ansi-CT: Unicode-String escaped [ff=esc./UC-hex4L]</summary>
		AsciiUnicode = &HA5

		''' <summary>Raw-Ascii/Ansi-CT: 2-Point-Version-string [x.y.r.v]</summary>
		AsciiVersionShort = &HA6
		''' <summary>Raw-Ascii/Ansi-CT: 3-Point-Version-string [x.y.r.v]</summary>
		AsciiVersion = &HA7
		''' <summary>Raw-Ascii/Ansi-CT: 4-Point-Version-string [x.y.r.v] -- Reserved</summary>
		AsciiVersionLong = &HA8

		''' <summary>Raw-Ascii/Ansi-CT: MD5-Prüfsummen-String</summary>
		AsciiMD5 = &HA9
		''' <summary>Raw-Ascii/Ansi-CT: IP-Adr-Port-String xxx.xxx.xxx.xxx:xxxxx / xxxx:...:xxxx:xxxxx</summary>
		AsciiIP = &HAA
		''' <summary>Raw-Ascii/Ansi-CT: IP-Adr-Port-Byte HEX[23 AB 45 BC] Hexadresse; Byte-Array IP:xxxxx </summary>
		AsciiIPbyte = &HAB


		''' <summary>B64-Unicode-String – [Base64:FF *60_seq ODER OFF(Base64=SEQ](FF[Base64-seq]FF]EOL)</summary>
		AscBase64String = &HB0
		Base64String = &HB0
		''' <summary>B64-Raw-Ascii/Ansi: Base64-Stream; Uuencode-Data; Hex-Datasream; Hexxa-Adr.</summary>
		AscBase64Binary = &HB4
		Base64Binary = &HB4

		''' <summary>B64-Raw-Ascii/Ansi: Unicode-String escaped [ff=esc./UC-hex4L]</summary>
		AscBase64Unicode = &HB5
		Base64Unicode = &HB5
		''' <summary>B64-Raw-Ascii/Ansi-CT: MD5-Prüfsummen-String</summary>
		AscBase64MD5 = &HB9
		Base64Hash = &HB9
		''' <summary>B64-Raw-Ascii/Ansi-CT: IP-Adr-Port-String xxx.xxx.xxx.xxx:xxxxx / xxxx:...:xxxx:xxxxx</summary>
		AscBase64IP = &HBA
		Base64IP = &HBA
		''' <summary>B64-Raw-Ascii/Ansi-CT: IP-Adr-Port-Byte HEX[23 AB 45 BC] Hexadresse; Byte-Array IP:xxxxx </summary>
		AscBase64IPbyte = &HBB
		Base64IPuc = &HBB

		''' <summary>Unbekannter Datentyp, keine weiteren Infos</summary>
		Unknown = &HFF
	End Enum
End Namespace
