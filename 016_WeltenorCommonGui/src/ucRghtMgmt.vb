' Shows one communication item (TmxCommItem) in a data-entry mask and passes save and delete
' requests to its host. The host sets the item through SetData or UcDataObject, which clears the
' child input controls first. The OK and Delete buttons build or take an item and raise
' TmxMainEvent. After the handler returns, the control reads the bit flags it set in
' ParentUCAnswer and either shows a failure message box or resets the mask or the held item.
' Errors go to optional log queues, and focus-movement keys default to Enter/Down forward and Up
' back.
Imports Weltenor.Common.Interfaces
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common.DataAcc.Interfaces
Imports Weltenor.Common.DataAcc.General

Imports ObleZa.Common.DAP.TlvBinary.Logging

Imports ObleZa.Common.Controls
Imports ObleZa.Common.Controls.Lists
Imports ObleZa.Common.Controls.Text
Imports ObleZa.Common.Controls.Flags

Public Class ucRghtMgmt : Implements ITmxDtaAccUcInterf : Implements IKsControlHandler
#Region " Constants "
    Private Const cCLASSID As String = "Weltenor.Common.Gui.UcKommDaten"
#End Region
#Region " Class members "
    'control movement
    Private _NextKey As Keys() = {Keys.Enter, Keys.Down}
    Private _PrevKey As Keys() = {Keys.Up}
    'ksCtrl Tab handler
    Private _EnmTabState As KsCtrlTabStates = KsCtrlTabStates.MiddleElement
    Private _StrCtrlID As String = String.Empty
    ''' <summary>
    ''' Only stored and returned through OwnerID.
    ''' </summary>
    Private _OwnerID As Integer = 0
    'log
    Private _CommonLog As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine
    Private _ExcpetLog As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine
    'Ui Node in treeview (the back-channel to mainForm controls)
    Private _UcNode As TreeNode
    Private _UcParentNode As TreeNode
    ''' <summary>
    ''' The item currently held. Nothing means no stored item: OK then builds a fresh item from the
    ''' mask, and Delete returns without raising an event.
    ''' </summary>
    Private _CommEntry As TmxCommItem
    Public Event TmxDataAccessEvent As TmxDtaAccUcDataEventHandler Implements ITmxDtaAccUcInterf.TmxDataAccessEvent
    ''' <summary>
    ''' Raised by the OK and Delete handlers. RaiseEvent runs handlers synchronously, so flags a
    ''' handler writes into the args' ParentUCAnswer can be read right after the call.
    ''' </summary>
    Public Event TmxMainEvent As QuavitoUiCtrlMainEventHandler Implements ITmxDtaAccUcInterf.QuavitoMainEvent
    Public Event TmxParentRefresh As QuavitoUiCtrlRefeshEventHandler Implements ITmxDtaAccUcInterf.QuavitoParentRefresh
    Public Event NextControl As NextControlEventHander Implements IKsControlHandler.NextControl
#End Region
#Region " Construction / Destruction "
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal VisEntries() As String, _
                   ByVal CommTypes As TmxSelectionItemCollection)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region
#Region " Implements to Interface (using 'this' interface methods) "
#Region " ITmxDataAccessUserControl"
#Region " Public properties "
    Public Property OwnerID() As Integer
        Get
            Return _OwnerID
        End Get
        Set(ByVal value As Integer)
            _OwnerID = value
        End Set
    End Property
    Public WriteOnly Property CommonLog() As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine Implements ITmxDtaAccUcInterf.CommonLog
        Set(ByVal value As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine)
            _CommonLog = value
        End Set
    End Property
    Public WriteOnly Property DataConn() As Weltenor.Common.DataAcc.General.TmxDataConnection Implements ITmxDtaAccUcInterf.DataConn

        Set(ByVal value As Weltenor.Common.DataAcc.General.TmxDataConnection)

            Return
        End Set
    End Property
    Public WriteOnly Property ExecptionLog() As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine Implements ITmxDtaAccUcInterf.ExecptionLog
        Set(ByVal value As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine)
            _ExcpetLog = value
        End Set
    End Property
    Public WriteOnly Property SessionID() As String Implements ITmxDtaAccUcInterf.SessionID

        Set(ByVal value As String)
            Return

        End Set
    End Property
#End Region
#Region " Public methods "
    ''' <summary>
    ''' True pushes the held item into the mask; False reads the mask into the held item. pvtGetData
    ''' takes the item ByRef, so it can replace _CommEntry itself.
    ''' </summary>
    Public Function AcuatalizeUCDataObject(ByVal SetData As Boolean) As Boolean Implements ITmxDtaAccUcInterf.AcuatalizeUCDataObject
        If SetData = True Then
            Return pvtSetData(_CommEntry)
        Else
            Return pvtGetData(_CommEntry)
        End If
    End Function
    Public Function CauseAction(ByVal Action As String) As Boolean Implements ITmxDtaAccUcInterf.CauseAction
    End Function
    Public Function CauseAction(ByVal Action As TmxUiCtrlActions) As Boolean Implements ITmxDtaAccUcInterf.CauseAction

    End Function
#End Region
#Region " Public properties "
    Public ReadOnly Property DataHasChanged() As Boolean Implements ITmxDtaAccUcInterf.DataHasChanged
        Get

            Return False
        End Get
    End Property
    ''' <summary>
    ''' Fills a new TmxCommItem rather than _CommEntry, so the held item is untouched. IsOk carries
    ''' pvtGetData's result back to the caller.
    ''' </summary>
    Public Function GetData(ByRef IsOk As Boolean) As Object Implements ITmxDtaAccUcInterf.GetData

        Dim MyRetVal As New TmxCommItem
        IsOk = pvtGetData(MyRetVal)
        Return MyRetVal
    End Function
    Public Property ListEntry() As Object Implements ITmxDtaAccUcInterf.ListEntry
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)
        End Set
    End Property
    ''' <summary>
    ''' CType throws InvalidCastException for anything that is not a TmxCommItem. That exception is
    ''' caught here, logged and turned into False, whereas a Nothing argument casts through
    ''' unchanged.
    ''' </summary>
    Public Function SetData(ByRef Data As Object) As Boolean Implements ITmxDtaAccUcInterf.SetData
        Try
            Return pvtSetData(CType(Data, TmxCommItem))
        Catch ex As Exception
            AddExcept(New AppLogExceptEntry(KsLogLevel.Errors, _
                                            "Exception while set address-data (external)", _
                                            ex, _
                                            "Weltenor.Common.Gui.UcKommDaten " & "[pvtSetData]"))
            Return False
        End Try
    End Function
    Public ReadOnly Property SupportDataHasChangedProperty() As Boolean Implements ITmxDtaAccUcInterf.SupportDataHasChangedProperty
        Get
            Return False
        End Get
    End Property
#End Region
#End Region
#Region " Public properties "
    ''' <summary>
    ''' Unlike SetData, the setter does not catch a failed cast, so a wrong type throws to the
    ''' caller. Setting Nothing makes the next Delete click do nothing.
    ''' </summary>
    Public Property UcDataObject() As Object Implements ITmxDtaAccUcInterf.UcDataObject
        Get
            Return _CommEntry
        End Get
        Set(ByVal value As Object)
            _CommEntry = CType(value, TmxCommItem)
        End Set
    End Property
    Public Property UcNode() As TreeNode Implements ITmxDtaAccUcInterf.UcNode
        Get
            Return _UcNode
        End Get
        Set(ByVal value As TreeNode)
            _UcNode = value
        End Set
    End Property
    Public Property UcParentNode() As TreeNode Implements ITmxDtaAccUcInterf.UcParentNode
        Get
            Return _UcParentNode
        End Get
        Set(ByVal value As TreeNode)
            _UcParentNode = value
        End Set
    End Property
#End Region
#End Region
#Region " IKsControlHandler "
#Region " implements "
    Public Property ControlID() As String Implements IKsControlHandler.ControlID
        Get

            Return _StrCtrlID
        End Get
        Set(ByVal value As String)

            ' Concatenating with "" turns Nothing into an empty string, so ControlID never returns
            ' Nothing.
            _StrCtrlID = "" & value
        End Set
    End Property
    Public Property ControlTabState() As KsCtrlTabStates Implements IKsControlHandler.ControlTabState
        Get

            Return _EnmTabState
        End Get
        Set(ByVal value As KsCtrlTabStates)

            _EnmTabState = value
        End Set
    End Property
    Public Property NextControlKeys() As System.Windows.Forms.Keys() Implements IKsControlHandler.NextControlKeys
        Get

            Return _NextKey
        End Get
        Set(ByVal value As System.Windows.Forms.Keys())

            ' Nothing is replaced by a new default array rather than stored, so the getter always
            ' returns an array.
            If value Is Nothing Then
                _NextKey = New Keys() {Keys.Enter, Keys.Down}
            Else
                _NextKey = value
            End If

        End Set
    End Property
    Public Property PrevControlKeys() As System.Windows.Forms.Keys() Implements IKsControlHandler.PrevControlKeys
        Get

            Return _PrevKey
        End Get
        Set(ByVal value As System.Windows.Forms.Keys())

            ' Same rule as NextControlKeys: Nothing restores a fresh {Up} array.
            If value Is Nothing Then
                _PrevKey = New Keys() {Keys.Up}
            Else
                _PrevKey = value
            End If

        End Set
    End Property
    Public Sub ProcessNextKey(ByVal e As NextControlEventArgs) Implements IKsControlHandler.ProcessNextKey
        Return
    End Sub
#End Region
#End Region
#Region " Private member "
#Region " Data handling "
    ''' <summary>
    ''' The mask is cleared before the item is applied so that values from a previous item cannot
    ''' remain. Any exception is logged and reported as False.
    ''' </summary>
    Private Function pvtSetData(ByVal Data As TmxCommItem) As Boolean
        Try

            ClearMask()
            With Data
            End With
        Catch ex As Exception
            AddExcept(New AppLogExceptEntry(KsLogLevel.Errors, _
                                            "Exception while set address-data", _
                                            ex, _
                                            "Weltenor.Common.Gui.UcKommDaten " & "[pvtSetData]"))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' ByRef lets this method replace the caller's item reference, not only change its members.
    ''' </summary>
    Private Function pvtGetData(ByRef Data As TmxCommItem) As Boolean
        Try
            With Data
            End With
        Catch ex As Exception
            AddExcept(New AppLogExceptEntry(KsLogLevel.Errors, _
                                            "Exception while get address-data", _
                                            ex, _
                                            "Weltenor.Common.Gui.UcKommDaten " & "[pvtGetData]"))
            Return False
        End Try
    End Function
#End Region
#Region " Logging "
    ''' <summary>
    ''' Enqueues only when an exception log was set; otherwise the entry is silently discarded.
    ''' </summary>
    Private Sub AddExcept(ByVal ksEx As AppLogExceptEntry)
        If _ExcpetLog Is Nothing = False Then
            _ExcpetLog.Enqueue(ksEx)
        End If
    End Sub
    ''' <summary>
    ''' Same rule as AddExcept, for the common log.
    ''' </summary>
    Private Sub _AddCommon(ByVal KsLg As AppLogEntry)
        If _CommonLog Is Nothing = False Then
            _CommonLog.Enqueue(KsLg)
        End If
    End Sub
#End Region
#End Region
#Region " Private helpers "
    ''' <summary>
    ''' Walks only the direct children in Me.Controls, not controls nested in containers. Text boxes
    ''' are emptied, check boxes and checked-list items unchecked, and list-view selections removed;
    ''' other control types keep their state.
    ''' </summary>
    Private Sub ClearMask()
        For Each ctrl As Control In Me.Controls
            Select Case True
                Case TypeOf ctrl Is KsOneLineTextBox
                    ctrl.Text = String.Empty

                Case TypeOf ctrl Is KsCheckBox
                    DirectCast(ctrl, KsCheckBox).Checked = False

                Case TypeOf ctrl Is KsCheckedListBox
                    Dim cmb As KsCheckedListBox = DirectCast(ctrl, KsCheckedListBox)
                    ' SetItemChecked works by index, so items stay and only their check state
                    ' resets. An empty list gives 0 To -1, and the loop body never runs.
                    For m As Integer = 0 To cmb.Items.Count - 1
                        cmb.SetItemChecked(m, False)

                    Next
                Case TypeOf ctrl Is ListView
                    Dim ksLsvw As ListView = DirectCast(ctrl, ListView)
                    ' Only the selection is cleared; the list view's items remain.
                    For Each vLi As ListViewItem In ksLsvw.Items
                        vLi.Selected = False
                    Next
            End Select
        Next

    End Sub
    ''' <summary>
    ''' OK handler: builds the item to save and lets the host decide what happens to the mask
    ''' afterwards.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim entry As TmxCommItem = Nothing

        If _CommEntry Is Nothing = True Then
            ' Passing the literal Nothing to the ByRef IsOk parameter makes VB use a temporary
            ' Boolean, so the success flag is discarded here.
            entry = GetData(Nothing)
        Else
            ' A new item is seeded from the held one through SetBaseData and given its IDint32
            ' before the mask values are read in. The held item is therefore not altered before
            ' the host answers.
            entry = New TmxCommItem
            _CommEntry.SetBaseData(CType(entry, TmxDbAccBase))
            entry.IDint32 = _CommEntry.IDint32
            pvtGetData(entry)
        End If


        ' The entry is passed as its base type together with the DataSave action; the handler
        ' writes its answer back into these args.
        Dim args As New TmxUICtrlMainEventArgs(DirectCast(entry, TmxDbAccBase), _
                                               TmxUiCtrlActions.DataSave)
        RaiseEvent TmxMainEvent(Me, args)
        ' ParentUCAnswer is a bit set. With the NotSuccessfull bit present, the only possible reaction
        ' is a message box, shown only if FailureDescInMsgBox is also set. Without NotSuccessfull, FailureDescInMsgBox
        ' is not looked at.
        If CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.NotSuccessfull Then
            If (CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.FailureDescInMsgBox) = Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.FailureDescInMsgBox Then
                MsgBox(args.MsgBoxText, args.MsgBoxStyle, args.MsgBoxTitle)
            End If
        Else
            ' Select Case True takes the first matching case. If both ClearMask and ClearObjects
            ' are set, only the mask reset happens.
            Select Case True
                Case (CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearMask) = Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearMask
                    ClearMask()
                Case (CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearObjects) = Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearObjects
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Delete handler: the held item itself, not a copy, is sent to the host with the DataDelete
    ''' action.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDel.Click
        Dim entry As TmxCommItem = Me._CommEntry
        If entry Is Nothing = True Then
            'Delete without Id=0 makes no sense
            Exit Sub
        Else
            ' An IDint32 of 0 is treated as no stored record, so no delete request is raised.
            If entry.IDint32 = 0 Then
                'Delete without Id=0 makes no sense
                Exit Sub
            End If
        End If


        'delete
        Dim args As New TmxUICtrlMainEventArgs(entry, _
                                               TmxUiCtrlActions.DataDelete)
        RaiseEvent TmxMainEvent(Me, args)
        ' Same flag handling as the OK handler. A NotSuccessfull answer skips all clearing even
        ' when clear flags are set too.
        If CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.NotSuccessfull Then
            If (CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.FailureDescInMsgBox) = Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.FailureDescInMsgBox Then
                MsgBox(args.MsgBoxText, args.MsgBoxStyle, args.MsgBoxTitle)
            End If
        Else
            ' Example: an answer with both ClearMask and ClearObjects set clears only the mask and
            ' keeps the held item, so a further Delete click would send the same item again.
            Select Case True
                Case (CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearMask) = Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearMask
                    ClearMask()
                Case (CInt(args.ParentUCAnswer) And Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearObjects) = Weltenor.Common.Interfaces.QuavitoUiCtrlParentAnswer.ClearObjects
                    ' Going through UcDataObject sets _CommEntry to Nothing, so a later Delete
                    ' returns early and a later OK builds a fresh item.
                    Me.UcDataObject = Nothing
            End Select
        End If

    End Sub
#End Region
End Class
