' Row and row-set conversion to and from KsData containers; ToKsData takes its target ByRef, so an
' implementation may assign a new one.
Imports ObleZa.Common20.BinData
Namespace Data
Public Interface IKsDataSerial
    Function FromKsData(ByVal Row As KsDataRow) As Boolean
    Function FromKsData(ByVal RowSet As KsDataRowSet) As Boolean
    Function ToKsData(ByRef Row As KsDataRow) As Boolean
    Function ToKsData(ByRef RowSet As KsDataRowSet) As Boolean

End Interface
End Namespace
