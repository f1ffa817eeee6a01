Imports ObleZa.Common.Server.Http

Namespace Data
    ''' <summary>
    ''' Public interface to implement methods for access to user type objects.  
    ''' </summary>
    Public Interface IKsDataAccess

        ''' <summary>
        ''' Fill user type object from data row in XML (KsData) format.
        ''' </summary>
        ''' <param name="Row">Row in KsDataRow format</param>
        ''' <returns>True on success</returns>
        Function FromKsData(ByVal Row As KsDataRow) As Boolean

        ''' <summary>
        ''' Fill user type object from one row data in XML (KsData) format.
        ''' </summary>
        ''' <param name="RowSet">KsDataRowSet with at least one row</param>
        ''' <returns>True on success</returns>
        Function FromKsData(ByVal RowSet As KsDataRowSet) As Boolean

        ''' <summary>
        ''' Fill data row in XML (KsData) format with data from user type object.
        ''' </summary>
        ''' <param name="Row">Reference var of row in KsDataRow format</param>
        ''' <returns>True on success</returns>
        Function ToKsData(ByRef Row As KsDataRow) As Boolean

        ''' <summary>
        ''' Fill data row in XML (KsData) format with data from user type object.
        ''' </summary>
        ''' <param name="RowSet">Reference var of KsDataRowSet with at least one row</param>
        ''' <returns>True on success</returns>
        Function ToKsData(ByRef RowSet As KsDataRowSet) As Boolean
    End Interface

    ''' <summary>
    ''' Defines valid type of a single field in a KsDataRow.
    ''' </summary>
    Public Enum KsDataFieldValueType
        ''' <summary>
        ''' Members are numbered implicitly from 0 in declaration order, so UnknownOrEmpty is 0 and
        ''' is what an unassigned variable of this type holds.
        ''' </summary>
        UnknownOrEmpty
        [Boolean]
        [Byte]
        ByteArray
        [SByte]
        [Int16]
        UInt16
        [Int32]
        [UInt32]
        [Int64]
        Uint64
        [Single]
        [Double]
        [Decimal]
        [DateTime]
        [String]
        ''' <summary>
        ''' Object is the last member, with value 16. Adding a member anywhere but after it shifts
        ''' the number of every later member, which changes any type stored as an integer.
        ''' </summary>
        [Object]
    End Enum
End Namespace
