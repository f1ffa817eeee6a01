' Single-row part of the KsData conversion contract; ToKsData may assign a new row to the caller's
' variable.
Imports ObleZa.Common20.Data
Imports ObleZa.Common20.BinData
Namespace Data
Public Interface IKsDataSerialRow
    Function FromKsData(ByVal Row As KsDataRow) As Boolean
    Function ToKsData(ByRef Row As KsDataRow) As Boolean
End Interface
End Namespace
