' A Windows Forms user control that shows one shift at a time from a shift list, with a list of
' the shift's trips above a list of fuel and other bookings, and a panel holding previous and next
' buttons, a status picture and an info label. QuavitoSetListData is the entry point: it resets
' the lists, stores the VAT items, person data and shift list, then shows the shift at index 0.
' The properties pass in the chief flag, processing year and person data from outside. Control
' events leave through QuavitoCtrlEvent, which fulfils the interface's event.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.BaseClasses.FormCollection
Imports Weltenor.Common.DataAcc.DataTransportClasses.FareDataItemBase
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc.DataTransportClasses.Fare.QuavitoFareDataItemBaseExt
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucShtDta2
    Inherits System.Windows.Forms.UserControl
    Implements IQuavitoGuiBaseMemberOld

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The check skips the container when disposing is False (finalizer path) or when no
            ' component container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Dispose sits in Finally, so it still runs when disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PnlNav = New System.Windows.Forms.Panel()
        Me.picState = New System.Windows.Forms.PictureBox()
        Me.lblShtInfo = New System.Windows.Forms.Label()
        Me.LvwSelKst = New Weltenor.Common.Gui.ccQuavitoList()
        Me.lvwSelFare = New Weltenor.Common.Gui.ccQuavitoList()
        Me.quavitoNavNext = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoNavPrev = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.PnlNav.SuspendLayout()
        CType(Me.picState, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PnlNav
        '
        Me.PnlNav.Controls.Add(Me.picState)
        Me.PnlNav.Controls.Add(Me.quavitoNavNext)
        Me.PnlNav.Controls.Add(Me.quavitoNavPrev)
        Me.PnlNav.Controls.Add(Me.lblShtInfo)
        Me.PnlNav.Location = New System.Drawing.Point(6, 10)
        Me.PnlNav.Name = "PnlNav"
        Me.PnlNav.Size = New System.Drawing.Size(971, 80)
        Me.PnlNav.TabIndex = 0
        '
        'picState
        '
        Me.picState.Location = New System.Drawing.Point(660, 34)
        Me.picState.Name = "picState"
        Me.picState.Size = New System.Drawing.Size(32, 32)
        Me.picState.TabIndex = 4
        Me.picState.TabStop = False
        '
        'lblShtInfo
        '
        Me.lblShtInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShtInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShtInfo.Location = New System.Drawing.Point(87, 12)
        Me.lblShtInfo.Name = "lblShtInfo"
        Me.lblShtInfo.Size = New System.Drawing.Size(536, 68)
        Me.lblShtInfo.TabIndex = 1
        Me.lblShtInfo.Text = "Label1"
        Me.lblShtInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LvwSelKst
        '
        Me.LvwSelKst.ColumnSpace = 15
        Me.LvwSelKst.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.LvwSelKst.DisplayFromIndex = -1
        Me.LvwSelKst.EnterIsDblClick = True
        Me.LvwSelKst.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSelKst.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSelKst.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSelKst.ImageList = Nothing
        Me.LvwSelKst.ItemHeight = 20
        Me.LvwSelKst.Location = New System.Drawing.Point(11, 344)
        Me.LvwSelKst.MinimumSize = New System.Drawing.Size(150, 120)
        Me.LvwSelKst.Name = "LvwSelKst"
        Me.LvwSelKst.SearchCaseSensitive = False
        Me.LvwSelKst.SearchHeader = Nothing
        Me.LvwSelKst.SearchWrap = True
        Me.LvwSelKst.SelectedIndex = -1
        Me.LvwSelKst.SelectedRow = Nothing
        Me.LvwSelKst.Size = New System.Drawing.Size(966, 204)
        Me.LvwSelKst.TabIndex = 2
        Me.LvwSelKst.Text = "Tanken und sonstige Buchungen"
        Me.LvwSelKst.UseFooter = True
        Me.LvwSelKst.UseHeader = True
        Me.LvwSelKst.UseTitle = True
        Me.LvwSelKst.WithMouseHover = False
        '
        'lvwSelFare
        '
        Me.lvwSelFare.ColumnSpace = 15
        Me.lvwSelFare.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSelFare.DisplayFromIndex = -1
        Me.lvwSelFare.EnterIsDblClick = True
        Me.lvwSelFare.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSelFare.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSelFare.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSelFare.ImageList = Nothing
        Me.lvwSelFare.ItemHeight = 20
        Me.lvwSelFare.Location = New System.Drawing.Point(11, 94)
        Me.lvwSelFare.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lvwSelFare.Name = "lvwSelFare"
        Me.lvwSelFare.SearchCaseSensitive = False
        Me.lvwSelFare.SearchHeader = Nothing
        Me.lvwSelFare.SearchWrap = True
        Me.lvwSelFare.SelectedIndex = -1
        Me.lvwSelFare.SelectedRow = Nothing
        Me.lvwSelFare.Size = New System.Drawing.Size(966, 244)
        Me.lvwSelFare.TabIndex = 1
        Me.lvwSelFare.Text = "Fahrten der Schicht"
        Me.lvwSelFare.UseFooter = True
        Me.lvwSelFare.UseHeader = True
        Me.lvwSelFare.UseTitle = True
        Me.lvwSelFare.WithMouseHover = False
        '
        'quavitoNavNext
        '
        Me.quavitoNavNext.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoNavNext.FireEnterEvent = False
        Me.quavitoNavNext.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoNavNext.Location = New System.Drawing.Point(727, 20)
        Me.quavitoNavNext.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoNavNext.Name = "quavitoNavNext"
        Me.quavitoNavNext.Size = New System.Drawing.Size(227, 46)
        Me.quavitoNavNext.TabIndex = 3
        Me.quavitoNavNext.Text = "nächste"
        Me.quavitoNavNext.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.quavitoNavNext.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.arrowRight
        Me.quavitoNavNext.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoCciMoveButton
        Me.quavitoNavNext.QuavitoDrawFocusRect = True
        Me.quavitoNavNext.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoUnknownEvent
        Me.quavitoNavNext.QuavitoIsMover = False
        Me.quavitoNavNext.QuavitoWithShaddow = True
        '
        'quavitoNavPrev
        '
        Me.quavitoNavPrev.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoNavPrev.FireEnterEvent = False
        Me.quavitoNavPrev.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoNavPrev.Location = New System.Drawing.Point(16, 20)
        Me.quavitoNavPrev.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoNavPrev.Name = "quavitoNavPrev"
        Me.quavitoNavPrev.Size = New System.Drawing.Size(105, 46)
        Me.quavitoNavPrev.TabIndex = 2
        Me.quavitoNavPrev.Text = "vorherige"
        Me.quavitoNavPrev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.quavitoNavPrev.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.arrowLeft
        Me.quavitoNavPrev.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoCciMoveButton
        Me.quavitoNavPrev.QuavitoDrawFocusRect = True
        Me.quavitoNavPrev.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoUnknownEvent
        Me.quavitoNavPrev.QuavitoIsMover = False
        Me.quavitoNavPrev.QuavitoWithShaddow = True
        Me.quavitoNavPrev.Visible = False
        '
        'ucShtDta2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LvwSelKst)
        Me.Controls.Add(Me.lvwSelFare)
        Me.Controls.Add(Me.PnlNav)
        Me.Name = "ucShtDta2"
        Me.Size = New System.Drawing.Size(990, 620)
        Me.PnlNav.ResumeLayout(False)
        CType(Me.picState, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' WithEvents lets handlers attach to these designer-created controls through Handles clauses.
    ''' </summary>
    Friend WithEvents PnlNav As System.Windows.Forms.Panel
    Friend WithEvents quavitoNavPrev As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lblShtInfo As System.Windows.Forms.Label
    Friend WithEvents quavitoNavNext As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lvwSelFare As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents LvwSelKst As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents picState As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Negative row sentinel, distinct from the -1 "nothing edited" value used for the edit rows
    ''' below.
    ''' </summary>
    Private Const cDSPLlastRow As Integer = -2
    ''' <summary>
    ''' Fixed visible row counts for the trip list and the cost list.
    ''' </summary>
    Private Const cDspFareLines As Integer = 8 ' anzahl angezeigter Zeilen =ListBreite\quavitoRowHeigt
    Private Const cDspCostLines As Integer = 4

    ''' <summary>
    ''' Internal flag, kept separate from the edit-mode flag below.
    ''' </summary>
    Private _isIntern As Boolean

    ''' <summary>
    ''' Defaults to the current year when the control is created; QuavitoBearbJahr overrides it.
    ''' </summary>
    Private _BearbJahr As Integer = Now.Year

    ''' <summary>
    ''' Supplied by QuavitoSetListData together with the shift list, so it is only set once data has
    ''' been loaded.
    ''' </summary>
    Private _VatItemCol As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol

    'Die Daten, die angezeigt werden. 
    Private _ShiftList As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01

    ''' <summary>
    ''' Zero-based index of the shown shift in _ShiftList.
    ''' </summary>
    Private _ShiftNbr As Integer = 0

    ''' <summary>
    ''' The shift item currently on display, the one selected by _ShiftNbr.
    ''' </summary>
    Private _ShiftCrnt As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01

    'die Daten, die Stornierungen hinzugefügt werden!
    Private _StornoCol As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol = New QuavitoShiftAddBookItemCol()
    ''' <summary>
    ''' Defaults to False until QuavitoDrvIsChief is set from outside.
    ''' </summary>
    Private _DrvIsChief As Boolean = False
    ''' <summary>
    ''' -1 means no person is set.
    ''' </summary>
    Private _PersID As Integer = -1

    Private _PersAddData As Personal.TmxPersonAddData01Col = New Personal.TmxPersonAddData01Col


    ''' <summary>
    ''' Plain read/write access to the chief flag, with no side effects on the shown lists.
    ''' </summary>
    Friend Property QuavitoDrvIsChief() As Boolean
        Get
            Return _DrvIsChief
        End Get
        Set(value As Boolean)
            _DrvIsChief = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: the year can only be set from outside and is read only within the control.
    ''' </summary>
    Friend WriteOnly Property QuavitoBearbJahr() As Integer
        Set(value As Integer)
            _BearbJahr = value
        End Set
    End Property

    Friend Property QuavitoPersAddData() As Personal.TmxPersonAddData01Col
        Get
            Return _PersAddData
        End Get
        Set(value As Personal.TmxPersonAddData01Col)
            _PersAddData = value
            ' A Nothing value is replaced by an empty collection, so the getter never returns
            ' Nothing.
            If _PersAddData Is Nothing Then
                _PersAddData = New Personal.TmxPersonAddData01Col
            End If
        End Set
    End Property

    Private _KeyShortCuts As String = String.Empty
    ''' <summary>
    ''' The text is built once in the constructor and cannot be changed from outside.
    ''' </summary>
    Friend ReadOnly Property KeyShortCuts() As String
        Get
            Return _KeyShortCuts
        End Get
    End Property

    ''' <summary>
    ''' Friend, so only code in the same assembly can create the control. InitializeComponent must
    ''' run first so that every child control exists before anything else touches it.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _KeyShortCuts = "Tastaturkürzel:" & vbNewLine _
            & """B"" = Botenfahrt ohne Taxameter" & vbNewLine _
            & """P"" = Personenfahrt ohne Taxameter; ""K"" = Krankenfahrt ohne Taxameter; ""S"" = Schülerfahrt ohne Taxameter" & vbNewLine _
            & """T"" = Tankbeleg erfassen; ""A"" = Andere Kosten erfassen; ""<SHIFT + T>"" = Trinkgeld erfassen"
    End Sub

    ''' <summary>
    ''' Starts outside edit mode; it works together with the last-edited row indexes below.
    ''' </summary>
    Private _IsEditMode As Boolean = False

    ''' <summary>
    ''' -1 means no trip row has been edited yet; the cost row below uses the same rule.
    ''' </summary>
    Private _LastEditTripRow As Integer = -1
    Private _LastEditCostRow As Integer = -1


    ''' <summary>
    ''' Callers must pass a non-Nothing SelectedShifts, because Count is read on it at the end.
    ''' VATList and PersAddData are stored as given, except that a Nothing PersAddData is replaced.
    ''' </summary>
    Friend Function QuavitoSetListData(ByVal SelectedShifts As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountListExt01, ByVal VATList As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol, ByVal PersAddData As Personal.TmxPersonAddData01Col) As Boolean
        ' The result is set to True up front and no later step sets it to False, so the function
        ' returns True unless an exception propagates.
        QuavitoSetListData = True
        ' The lists are reset before any new data is stored, so nothing from the previous shift
        ' list remains on screen.
        InitLists()

        _VatItemCol = VATList

        _PersAddData = PersAddData
        ' Same rule as the property setter: a missing collection becomes an empty one, so later
        ' reads need no Nothing check.
        If _PersAddData Is Nothing Then _PersAddData = New Personal.TmxPersonAddData01Col

        _ShiftList = SelectedShifts

        ' Each new shift list is always shown from its first entry, index 0.
        _ShiftNbr = 0
        ' Runs only after _ShiftList and _ShiftNbr have been set, so it receives index 0 of the
        ' new list.
        SetShiftData(_ShiftNbr)
        ' With an empty shift list the next button stays disabled.
        quavitoNavNext.Enabled = _ShiftList.Count > 0
    End Function

    ''' <summary>
    ''' The event's own name differs from the interface member; the Implements clause is what binds
    ''' it to TmxCtrlEvent.
    ''' </summary>
    Public Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent
End Class
