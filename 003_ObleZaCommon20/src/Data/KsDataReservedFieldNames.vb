' Declares one reserved field name as a public string constant.
Namespace Data


Public Class KsDataReservedFieldNames

  Public Const KSObjTypeName As String = "§KsObjType"

End Class


End Namespace
