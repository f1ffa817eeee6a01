Namespace BinData
Public Enum KsBinDataValueType As Integer
    ''' <summary>
    ''' &amp;H40000000 marks an array type: ByteArray = 2 Or &amp;H40000000 = 1073741826.
    ''' </summary>
    KsArrayFlag = 1073741824  '&H40000000&
    ''' <summary>
    ''' This is the sign bit of an Integer.
    ''' </summary>
    KsExternDefFlag = -2147483648  '&H80000000&
    ''' <summary>
    ''' The mask is &amp;HC0000000; And Not this mask gives the base type, for example Int32Array
    ''' gives 7.
    ''' </summary>
    KsExtrnTypMask = KsExternDefFlag Or KsArrayFlag
    'KsDataFieldValueType:
    UnknownOrEmpty = 0
    [Boolean] = 1
    [Byte] = 2
    TimeSpan = 3
    [SByte] = 4
    [Int16] = 5
    [UInt16] = 6
    [Int32] = 7
    [UInt32] = 8
    [Int64] = 9
    [Uint64] = 10
    [Single] = 11
    [Double] = 12
    [Decimal] = 13
    [DateTime] = 14
    [String] = 15
    DbNull = 16
    KsBinObject = 17
    KsBinValue = 18
    KsBinNamedValue = 19
    ''' <summary>
    ''' No member has the value 20.
    ''' </summary>
    KsBinNamedDataRow = 21
    KsBinRowset = 22
    KsBinMultiRowset = 23

    ''' <summary>
    ''' Array members exist only for base types 1 to 19.
    ''' </summary>
    BooleanArray = 1073741825   '1 Or &H40000000
    ByteArray = 1073741826  '2 Or &H40000000
    TimeSpanArray = 1073741827   '3 Or &H40000000
    SByteArray = 1073741828   '4 Or &H40000000
    Int16Array = 1073741829   '5 Or &H40000000
    UInt16Array = 1073741830   '6 Or &H40000000
    Int32Array = 1073741831   '7 Or &H40000000
    UInt32Array = 1073741832   '8 Or &H40000000
    Int64Array = 1073741833   '9 Or &H40000000
    Uint64Array = 1073741834   '10 Or &H40000000
    SingleArray = 1073741835   '11 Or &H40000000
    DoubleArray = 1073741836   '12 Or &H40000000
    DecimalArray = 1073741837  '13 Or &H40000000
    DateTimeArray = 1073741838  '14 Or &H40000000
    StringArray = 1073741839  '15 Or &H40000000
    DbNullArray = 1073741840  '16 Or &H40000000
    KsBinObjectArray = 1073741841   '17 Or &H40000000
    KsBinValueArray = 1073741842   '18 Or &H40000000
    KsBinNamedValueArray = 1073741843 '19 Or &H40000000
End Enum
End Namespace
