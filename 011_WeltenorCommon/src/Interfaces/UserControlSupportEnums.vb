Option Explicit On
Option Strict On

Namespace Interfaces
    ''' <summary>Flag für Aktionen, die mit dem UserControl durchgeführt werden müssen.</summary>
    <Flags()> _
    <QuavitoCodeInfo("Max Beispiel", "03.02.2010", "0.1.2", LastChangeDesc:="CtrlDefAction hinzugefügt.")> _
    Public Enum QuavitoUiCtrlActions As Integer
        NoAction = 0  '0
        DataSave = 1 '2ˆ0
        DataDelete = 2 '2ˆ1
        DataLoad = 4 '2ˆ2
        UCClear = 8
        UCClose = 16
        UCCloseAll = 32
        UCCloseApp = 64
        UCHide = 128
        UCRefresh = 256
        RefreshTree = 512
        RefreshNode = 1024
        RefreshList = 2048
        RefreshPrntUC = 4096
        ''' <summary>Flag zeigt an, dass die Daten des UserControls als Message zur Ausgabe in die MsgBox gedacht sind.</summary>
        DataIsMsgForMsgBox = 8192
        ''' <summary>Flag zeigt an, dass die Daten des UserControls als Message zur Ausgabe in die StatusBar gedacht sind.</summary>
        DataIsMsgForStatusbar = 16384
        DataAdd = 32768
        DataRemove = 65536
        DataEdit = 131072
        SelDataLoad = 262144
        SelDataUpdt = 524288
        ''' <summary>Aktion, die ausschließlich an das UserControl gesendet wird. Müsste vom UserControl definiert werden.</summary>
        CtrlDefAction = 1048576
    End Enum

    ''' <summary>Flag für die Antwort des Parents auf eine Anfrage des UserControls.</summary>
    <Flags()> _
    Public Enum QuavitoUiCtrlParentAnswer As Integer
        OK = 0
        ExceptionOccurred = 1
        TaskCanceled = 2
        CancelInUC = 4
        RequestNotSupported = 8
        NotSuccessfull = 16
        FailureDescInMsgBox = 32
        ClearMask = 64
        ClearObjects = 128
        ClearAll = 192
    End Enum
End Namespace
