Namespace Server.DataClasses

''' <summary>
''' The type byte of a TmxSvrCtrlParam line ("Name|Type[Hex]|Value"), with the codes its value
''' conversion names: 0x00 byte array, 0x01-0x0A the numbers, 0x0B/0x30 date, 0x0C decimal, 0x0D
''' boolean, 0x20-0x26 the strings, 0xFF binary.
''' </summary>
Public Enum KS_TLV_Bin_DataTypes As Byte
    Undefined = &H0
    [Byte] = &H1
    [sByte] = &H2
    [uShort] = &H3
    [Short] = &H4
    [uInteger] = &H5
    [Integer] = &H6
    [uLong] = &H7
    [Long] = &H8
    Float = &H9
    [Double] = &HA
    DateTime = &HB
    [Decimal] = &HC
    Bool = &HD
    ''' <summary>Unicode text, Base64-coded in the line</summary>
    [String] = &H20
    StringAnsi = &H21
    StringOem = &H22
    ''' <summary>Base64 text, kept as it is</summary>
    Base64 = &H23
    ''' <summary>Unicode text, kept as it is</summary>
    StringUnitycode = &H24
    StringUtf8 = &H25
    StringUtf7 = &H26
    ''' <summary>Date and time with milliseconds as text (dd.MM.yyyy HH:mm:ss.fff)</summary>
    DateTimeMs = &H30
    TmxBinary = &HFF
End Enum

End Namespace
