Friend Class ucPSel2
    Inherits System.Windows.Forms.UserControl
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld

    Protected _IsInitialized As Boolean = False

    Protected _WithNewPersInList As Boolean = False
    Protected _WithDel As Boolean = False
    Protected _WithChk As Boolean = False        'Checkbox verwenden
    Protected _KeyHandled As Boolean = False
    Protected _IsInternal As Boolean = False
    Protected _Checked As Boolean = False
    ''' <summary>
    ''' lvwSel is created only in InitializeComponent, so it stays Nothing until this constructor
    ''' has run.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
    End Sub

#Region " QuavitoCtrlBaseMember "

    ''' <summary>
    ''' Required by IQuavitoGuiBaseMemberOld; the hosting screen subscribes here to receive control
    ''' events.
    ''' </summary>
    Friend Event QuavitoCtrlEvent As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld _
     Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent

#End Region

End Class
