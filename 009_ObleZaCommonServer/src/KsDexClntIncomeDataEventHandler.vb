''' <summary>It defines the Signature for the Data Receiving Operation Event</summary>
Public Delegate Sub KsDexClntIncomeDataEventHandler(ByVal Sender As Object, ByVal e As KsDexClntIncomeDataEventArgs)
