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

  End Enum

#End Region

End Namespace
