' Declares a parameterless callback type with no result, used for data-change notifications.
Imports System
Namespace BinData
Public Delegate Sub KsBinRowWrappDataChangeNotificationDelegate()
End Namespace
