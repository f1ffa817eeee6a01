' Hosts a shift selection (ShiftSel) and an account selection (AbrSel) for one person, and passes
' initialization, reset and refresh calls on to both. _PersID remembers the loaded person, so a
' full reload happens only when a different id arrives or after a reset. Events from the children
' are relayed with this control as sender. When an account is picked for editing, its shifts are
' first added to ShiftSel. Set QuavitoPersAddDataCol before QuavitoInitControl, because the
' collection reaches ShiftSel only during a person change.
#Region "Imports"

Imports System.Xml.XPath.Extensions
Imports WELTENOR.QuavitoDataAcc1.QuavitoDataAcc
Imports WELTENOR.QuavitoDataAcc1.Adb3
Imports System.Xml.XPath
Imports Weltenor.Common.DataAcc.CustomEvents
Imports Weltenor.Common
Imports Weltenor.Common.Utilities.CommonMethodPool
Imports System.ComponentModel
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.Abrechnung.Komponenten
Imports Weltenor.Common.DataAcc.DataTransportClasses.PSBaseData
Imports Weltenor.Common.DataAcc.DataTransportClasses.Tablet
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc.DataTransportClasses.Common
Imports Weltenor.Common.DataAcc.DataTransportClasses.Config
Imports Weltenor.Common.Gui
Imports Weltenor.Common.Utilities
Imports Weltenor.Common.Utilities.QuavitoValueCompare
Imports Weltenor.Common.Utilities.DATEMANIPUL
Imports Weltenor.Common.Utilities.XML_Creator
Imports Weltenor.Common.DataAcc.Personal
Imports Weltenor.Common.Quittierung

#End Region
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common.Gui.ucQuavitoMsg
Public Class ucShtAbrSel
    Implements IQuavitoGuiBaseMemberOld
    Private _GtwAcc As QuavitoGateWayAccess

#Region "Member"

    ''' <summary>
    ''' The loaded person. Both reset methods set it to -1, so the next QuavitoInitControl reloads
    ''' even for the same id.
    ''' </summary>
    Private _PersID As Integer
    Private _IsInternal As Boolean
    ''' <summary>
    ''' The account last delivered by AbrSel for editing. Its shifts have already been added to
    ''' ShiftSel.
    ''' </summary>
    Private _Abr As QuavitoAccountItemExt01
    Private _PersAddDataCol As New QuavitoPersonAddData01Col

#End Region

#Region "Properties"

    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            _GtwAcc = value
        End Set
    End Property

    Friend ReadOnly Property QuavitoSelectedShifts() As QuavitoShiftAccountListExt01
        Get
            ' Passes ShiftSel's current selection straight through. No copy is kept here.
            Return ShiftSel.QuavitoSelectedShifts
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the person additional data collection passed to the shift selection.
    ''' </summary>
    Friend Property QuavitoPersAddDataCol() As QuavitoPersonAddData01Col
        Get
            Return _PersAddDataCol
        End Get
        Set(ByVal value As QuavitoPersonAddData01Col)
            _PersAddDataCol = value
            ' Nothing is replaced by an empty collection, so the getter and ShiftSel never receive
            ' Nothing.
            If _PersAddDataCol Is Nothing Then
                _PersAddDataCol = New QuavitoPersonAddData01Col
            End If
        End Set
    End Property

#End Region

#Region "Native Control Methods"

    ''' <summary>
    ''' Returns False if any step throws, and the exception is swallowed. Example: calling with
    ''' person 12 twice reloads on the first call only; the second call just stores the gateway.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal xGtwAcc As QuavitoGateWayAccess, ByVal PersId As Integer) As Boolean

        Try

            QuavitoInitControl = True
            _GtwAcc = xGtwAcc
            If _PersID <> PersId Then
                _PersID = PersId
                ' The collection is assigned before ShiftSel's own init, so it is there while
                ' ShiftSel loads.
                ShiftSel.QuavitoPersAddDataCol = _PersAddDataCol
                ShiftSel.QuavitoInitControl(_GtwAcc, _PersID)
                AbrSel.QuavitoInitControl(_GtwAcc, _PersID)
                ' Runs after both children have loaded, and only on a person change, so the
                ' birthday hint appears once per switch.
                ShowGeb()
            End If

        Catch ex As Exception
            QuavitoInitControl = False
        End Try

    End Function

    Friend Function QuavitoCtrlReset() As Boolean

        Try

            QuavitoCtrlReset = True
            AbrSel.QuavitoCtrlReset()
            ShiftSel.QuavitoCtrlReset()
            _PersID = -1

        Catch ex As Exception
            QuavitoCtrlReset = False
        End Try

    End Function

    ''' <summary>
    ''' Each flag acts on its own. Example: (False, True, False, True, False) clears ShiftSel, keeps
    ''' the person and then refills ShiftSel.
    ''' </summary>
    Friend Function QuavitoCtrlReset(ByVal AccntRst As Boolean, ByVal ShiftRst As Boolean, ByVal PersRst As Boolean, ByVal RefillShifts As Boolean, ByVal RefillAccnt As Boolean) As Boolean
        Try
            QuavitoCtrlReset = True
            If AccntRst Then AbrSel.QuavitoCtrlReset()
            If ShiftRst Then ShiftSel.QuavitoCtrlReset()
            ' When PersRst is True, RefillShifts and RefillAccnt are ignored.
            If PersRst Then
                _PersID = -1
            Else
                ' Refilling happens only when the person is kept. After a person reset, the next
                ' QuavitoInitControl reloads everything.
                If RefillShifts Then ShiftSel.QuavitoActualize()
                If RefillAccnt Then AbrSel.QuavitoActualize()
            End If
        Catch ex As Exception
            QuavitoCtrlReset = False
        End Try
    End Function

#End Region

#Region "Events"

#Region "Definitions"

    ''' <summary>
    ''' Private event that satisfies the interface member.
    ''' </summary>
    Private Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent
    Public Event QuavitoSelectionChanged As TmxGuiCommonEventHandlerOld
    Public Event QuavitoAccntToEdit As TmxGuiCommonEventHandlerOld

#End Region

#Region "Handler Fremdkontrolle"

    Private Sub AbrSel_QuavitoAccntToEdit(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld) Handles AbrSel.QuavitoAccntToEdit
        ' For account items, the shifts are added to ShiftSel before the event is raised, so
        ' listeners already see them in the selection. Any other payload is relayed unchanged and
        ' _Abr is left as it was.
        If TypeOf (e.EventData) Is QuavitoAccountItemExt01 Then
            _Abr = DirectCast(e.EventData, QuavitoAccountItemExt01)
            ShiftSel.QuavitoAddAccountShifts(_Abr.Shifts)
            RaiseEvent QuavitoAccntToEdit(Me, e)
        Else
            RaiseEvent QuavitoAccntToEdit(Me, e)
        End If
    End Sub

    Private Sub ShiftSel_QuavitoSelectionChanged(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld) Handles ShiftSel.QuavitoSelectionChanged
        ' Raised with Me as sender, so listeners see this control rather than ShiftSel.
        RaiseEvent QuavitoSelectionChanged(Me, e)
    End Sub

#End Region

    ''' <summary>
    ''' Shows a hint if the person's birthday was today or up to four days ago. Any error is
    ''' swallowed so that QuavitoInitControl is not affected.
    ''' </summary>
    Private Sub ShowGeb()

        Try

            ' ***** ANFANG Geburtstag *****
            If _GtwAcc.Termine.PersHasBirthday(_PersID) Then
                Dim fzg As DateFzgPersItem
                Dim AnzahlTage As Integer
                Dim Info As String

                fzg = _GtwAcc.Termine.GetBirthday(_PersID)
                If fzg IsNot Nothing Then
                    ' A birthday date after today is skipped. Only the date parts are compared, so
                    ' the time of day does not matter.
                    If fzg.Ablauf.Date <= Now.Date Then
                        ' Example: a birthday three days ago gives 3, which selects the "3, 4"
                        ' case with the number inserted.
                        AnzahlTage = CInt((Now.Date - fzg.Ablauf.Date).TotalDays)
                        Info = String.Concat(fzg.ZielBez, vbCrLf, vbCrLf)
                        Select Case AnzahlTage
                            Case 0 ' heute
                                Info = String.Concat(Info, "hat heute Geburtstag!")
                            Case 1 ' gestern
                                Info = String.Concat(Info, "hatte gestern Geburtstag!")
                            Case 2 ' vorgestern
                                Info = String.Concat(Info, "hatte vorgestern Geburtstag!")
                            Case 3, 4 ' vor 3 oder 4 Tagen
                                Info = String.Concat(Info, "hatte vor ", AnzahlTage.ToString, " Tagen Geburtstag!")
                        End Select
                        ' This range matches the Select cases. From five days on, no hint is
                        ' shown.
                        If AnzahlTage >= 0 And AnzahlTage < 5 Then
                            QuavitoMsgBox.ShowHint(Me, Info, "Möchten Sie gratulieren?", ucQuavitoMsg.SymbolMode.Auszeichnung)
                        End If
                    End If
                End If
            End If
            ' ***** ENDE Geburtstag *****

        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
