' Row-set KsData conversion contract; UserItems implements it and assigns a new row set in
' ToKsData.
Imports ObleZa.Common20.BinData
Namespace Data
Public Interface IKsDataSerialRowSet
    Function FromKsData(ByVal RowSet As KsDataRowSet) As Boolean
    Function ToKsData(ByRef RowSet As KsDataRowSet) As Boolean
End Interface
End Namespace
