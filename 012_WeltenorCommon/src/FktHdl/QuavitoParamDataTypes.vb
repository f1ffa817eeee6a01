#Region " --- Imports "


Imports System

#End Region

Namespace FktHdl

#Region " --- Enum ParamDataTypes "

  ''' <summary>
  ''' Byte codes. Numeric types run 0x00–0x0D and string encodings start at 0x20. Later kinds get
  ''' single codes, and UnKnown 0xFF is the catch-all for user types.
  ''' </summary>
  Public Enum QuavitoParamDataTypes As Byte

    ' XX Numeric pure data types ...
    ByteStream = &H0
    ' data carried as Base64 text (TmxGatewayAccessBaseClass.GetOK)
    Base64 = ByteStream
    [Byte] = &H1
    [SByte] = &H2
    UInt16 = &H3
    Int16 = &H4
    UInt32 = &H5
    Int32 = &H6
    UInt64 = &H7
    Int64 = &H8
    [Single] = &H9
    [Double] = &HA
    [Date] = &HB
    [Decimal] = &HC
    [Boolean] = &HD

    ' XX String data types ...
    StrUnicode = &H20
    StrAscii = &H21
    StrIso8859 = &H22
    StrUTF8 = &H25
    StrUTF7 = &H26
    ' the text of a data type line (TmxParameters)
    Ksh_Text = StrUTF8
    ' a plain string, as a String value takes it (TmxGatewayAccessBaseClass, 015, 019)
    [String] = StrUnicode

    ' XX Date & Time ...
    DateQUAVITO = &H30

    ' XX IpAdress ...
    IpAdress = &H40

    ' XX Serial Obj ...
    SerialObj = &H70
    ' XX XML Data Obj ...
    XML_Data = &H71
    ' XX TLV Data - Strucat ...
    TlvStruct = &H8F

    ' XX User Type - dont care ...
    UnKnown = &HFF

    ' XX the names the callers use for the types above (013, 014, 015, 019) ...
    Keine = UnKnown
    Blob = ByteStream
    Blob_InitData = ByteStream
    TlvBin64 = ByteStream
    QUAVITO_PRPMD_BLOBTLV = TlvStruct
    KsObj = SerialObj
    C_Long = Int32
    [Integer] = Int32
    Int = Int32
    Integer32 = Int32
    is4ByteInteger = Int32
    Ganzzahl = Int32
    TmxPInt32 = Int32
    QUAVITO_PRPMD_LNG32 = Int32
    TmxUInt32 = UInt32
    Number = Int64
    isDecimal = [Decimal]
    C_Boolean = [Boolean]
    isBoolean = [Boolean]
    Bool01 = [Boolean]
    TmxPBool = [Boolean]
    TmxBoolean = [Boolean]
    boolQuavitoParamDataType = [Boolean]
    QUAVITO_PRPMD_BOOL1 = [Boolean]
    DateTime = [Date]
    DateTime02 = [Date]
    isDateTime = [Date]
    C_Date = [Date]
    Date_ddMMyyyyTHHmmss = [Date]
    datetimeQuavitoParamDataType = [Date]
    QUAVITO_PRPMD_DATL64 = [Date]
    Str = StrUnicode
    Text = StrUnicode
    AnyStr = StrUnicode
    tString = StrUnicode
    tPDTString = StrUnicode
    isString = StrUnicode
    isShortString = StrUnicode
    String_Single = StrUnicode
    UnicodeText = StrUnicode
    TmxPStr = StrUnicode
    TmxPStr01 = StrUnicode
    C_VarCharVariable = StrUnicode
    strgQuavitoParamDataType = StrUnicode
    QUAVITO_PRPMD_NTS = StrUnicode
    QUAVITO_PRPMD_CHR = StrUnicode
    QUAVITO_PRPMD_ARR32 = StrUnicode
    tStringASC = StrAscii
    tStringUTF8 = StrUTF8
    STRING_AS_UTF8 = StrUTF8
    StringUTF7 = StrUTF7

  End Enum

#End Region

End Namespace
