' Presents a row of ucTmxCheck option boxes, each standing for a function ID, and treats the
' checked one as the current function. Stepping forward or back checks the sibling whose TabIndex
' is one higher or lower; it is triggered by TmxNext and TmxPrevios, by Ctrl+W and Ctrl+Z, or by
' step requests from a child. Whenever a child becomes checked, TmxFunctionChanged reports its ID
' and description, while close requests from children or Ctrl+B go out through TmxCtrlEvent.
' Functions are enabled, disabled, shown or hidden by ID, given as an integer array or a
' semicolon-separated string.
Option Strict On
Imports TmxGlobalDTC
Partial Public Class ucTmxStepper
    Inherits System.Windows.Forms.UserControl
    Implements ITmxGuiBaseMemberOld

#Region "Declarations"

    ''' <summary>
    ''' CheckChangeHandling raises this each time a child becomes checked, never on unchecking.
    ''' </summary>
    Public Event TmxFunctionChanged As TmxStepperFunctionChangeHandler
    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent

#End Region

#Region "Functions and Subs"
    ''' <summary>
    ''' Scans Controls in collection order, not tab order, and returns the ID of the first checked
    ''' child. A result of -1 means none is checked, or a child that is not a ucTmxCheck made the
    ''' cast throw.
    ''' </summary>
    Public Function TmxCurrentFunctionID() As Integer
        Try
            TmxCurrentFunctionID = -1
            For Each ctlC As System.Windows.Forms.Control In Me.Controls
                Dim ctlCc As ucTmxCheck = CType(ctlC, ucTmxCheck)
                If (ctlCc.Checked) Then
                    TmxCurrentFunctionID = ctlCc.TmxFunctionID
                    Exit For
                End If
            Next
        Catch ex As Exception
            TmxCurrentFunctionID = -1
        End Try
    End Function

    Public Function TmxSetToFunctionID(ByVal FunctionID As Integer) As Boolean
        Try
            TmxSetToFunctionID = False
            Dim CheckedCtrl As ucTmxCheck = Nothing
            ' All children are unchecked first and the match is checked afterwards; with duplicate
            ' IDs, the last one in collection order wins. Example: with IDs 10, 20 and 30,
            ' FunctionID 20 leaves only 20 checked and returns True, while FunctionID 40 leaves
            ' all three unchecked and returns False.
            For Each ctlC As System.Windows.Forms.Control In Me.Controls
                Dim ctlCc As ucTmxCheck = CType(ctlC, ucTmxCheck)
                ctlCc.Checked = False
                If (ctlCc.TmxFunctionID = FunctionID) Then CheckedCtrl = ctlCc
            Next
            If (CheckedCtrl Is Nothing) Then
                TmxSetToFunctionID = False
            Else
                CheckedCtrl.Checked = True
                TmxSetToFunctionID = True
            End If
        Catch ex As Exception
            ' A failed cast part way through returns False with some children already unchecked.
            TmxSetToFunctionID = False
        End Try
    End Function

    ''' <summary>
    ''' Example: if the checked child has TabIndex 2, the child with TabIndex 3 is checked, provided
    ''' it is enabled and visible. If it is disabled or hidden nothing moves, because the search
    ''' does not skip ahead to 4; with no child checked, the call does nothing.
    ''' </summary>
    Public Sub TmxNext()
        For Each ctlC As System.Windows.Forms.Control In Me.Controls
            If (TypeOf (ctlC) Is ucTmxCheck) Then
                Dim ctlCc As ucTmxCheck = CType(ctlC, ucTmxCheck)
                If (ctlCc.Checked) Then
                    Dim TmpNextTabIndex As Integer = ctlCc.TabIndex + 1
                    For Each ctlNext As System.Windows.Forms.Control In Me.Controls
                        If (ctlNext.TabIndex = TmpNextTabIndex) Then
                            If (ctlNext.Enabled And ctlNext.Visible) Then
                                ' Only the target is set here; this method does not uncheck the
                                ' current child.
                                CType(ctlNext, ucTmxCheck).Checked = True
                                Exit For
                            End If
                        End If
                    Next
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors TmxNext with TabIndex minus one; from TabIndex 0 it looks for -1, which no control
    ''' can have, so the first step stays put.
    ''' </summary>
    Public Sub TmxPrevios()
        For Each ctlC As System.Windows.Forms.Control In Me.Controls
            If (TypeOf (ctlC) Is ucTmxCheck) Then
                Dim ctlCc As ucTmxCheck = CType(ctlC, ucTmxCheck)
                If (ctlCc.Checked) Then
                    Dim TmpNextTabIndex As Integer = ctlCc.TabIndex - 1
                    For Each ctlNext As System.Windows.Forms.Control In Me.Controls
                        If (ctlNext.TabIndex = TmpNextTabIndex) Then
                            If (ctlNext.Visible And ctlNext.Enabled) Then
                                CType(ctlNext, ucTmxCheck).Checked = True
                                Exit For
                            End If
                        End If
                    Next
                    Exit For
                End If
            End If
        Next
    End Sub
    Public Overloads Sub TmxEnable(ByVal FctnNbrs() As Integer)
        SetAbleMode(FctnNbrs, True)
    End Sub
    ''' <summary>
    ''' Parses the list into IDs before enabling. Example: "1;3;x" gives {1, 3, -1}, so the
    ''' unparsable entry becomes -1 and matches only a child whose ID is -1. An empty string gives
    ''' {-1}, and Nothing makes Split throw, which the catch swallows, so nothing changes.
    ''' </summary>
    Public Overloads Sub TmxEnable(ByVal FctnNbrs As String)
        Try
            ' CType of the one-character string to Char() yields the single separator ';'.
            Dim SplitChar() As String = FctnNbrs.Split(CType(";", Char()))
            Dim Fctns(SplitChar.GetUpperBound(0)) As Integer
            For idx As Integer = Fctns.GetLowerBound(0) To Fctns.GetUpperBound(0)
                If (Integer.TryParse(SplitChar(idx), Fctns(idx))) Then
                Else
                    Fctns(idx) = -1
                End If
            Next
            SetAbleMode(Fctns, True)
        Catch ex As Exception
        End Try
    End Sub
    Public Overloads Sub TmxDisable(ByVal FctnNbrs() As Integer)
        SetAbleMode(FctnNbrs, False)
    End Sub
    ''' <summary>
    ''' Uses the same parsing as the string form of TmxEnable, with disabling as the result.
    ''' </summary>
    Public Overloads Sub TmxDisable(ByVal FctnNbrs As String)
        Try
            Dim SplitChar() As String = FctnNbrs.Split(CType(";", Char()))
            Dim Fctns(SplitChar.GetUpperBound(0)) As Integer
            For idx As Integer = Fctns.GetLowerBound(0) To Fctns.GetUpperBound(0)
                If (Integer.TryParse(SplitChar(idx), Fctns(idx))) Then
                Else
                    Fctns(idx) = -1
                End If
            Next
            SetAbleMode(Fctns, False)
        Catch ex As Exception
        End Try
    End Sub
    Public Overloads Sub TmxSetVisible(ByVal FctnNbrs() As Integer)
        SetVisibleMode(FctnNbrs, True)
    End Sub
    Public Overloads Sub TmxSetVisible(ByVal FctnNbrs As String)
        Try
            Dim SplitChar() As String = FctnNbrs.Split(CType(";", Char()))
            Dim Fctns(SplitChar.GetUpperBound(0)) As Integer
            For idx As Integer = Fctns.GetLowerBound(0) To Fctns.GetUpperBound(0)
                If (Integer.TryParse(SplitChar(idx), Fctns(idx))) Then
                Else
                    Fctns(idx) = -1
                End If
            Next
            SetVisibleMode(Fctns, True)
        Catch ex As Exception
        End Try
    End Sub
    Public Overloads Sub TmxSetUnVisible(ByVal FctnNbrs() As Integer)
        SetVisibleMode(FctnNbrs, False)
    End Sub
    Public Overloads Sub TmxSetUnVisible(ByVal FctnNbrs As String)
        Try
            Dim SplitChar() As String = FctnNbrs.Split(CType(";", Char()))
            Dim Fctns(SplitChar.GetUpperBound(0)) As Integer
            For idx As Integer = Fctns.GetLowerBound(0) To Fctns.GetUpperBound(0)
                If (Integer.TryParse(SplitChar(idx), Fctns(idx))) Then
                Else
                    Fctns(idx) = -1
                End If
            Next
            SetVisibleMode(Fctns, False)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Private routines"
    Private Sub ucTmxStepper_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlAdded
        Try
            ' A foreign control is only reported in a message box and stays in Controls unhooked;
            ' the loops that cast every child without a type test then throw on it and end in
            ' their catch blocks.
            If Not (TypeOf (e.Control) Is ucTmxCheck) Then
                MsgBox("Nur ucTmxCheck-Steuerelemente oder davon abgeleitete Steuerelemente zulässig!", MsgBoxStyle.Critical, "Ungültiger Typ")
                Return
            End If
            Dim ctChk As ucTmxCheck = CType(e.Control, ucTmxCheck)
            ' Every child is forced into option-box mode when it joins the stepper.
            ctChk.TmxIsOptionBox = True
            AddHandler ctChk.TmxCheckChanged, AddressOf CheckChangeHandling
            AddHandler ctChk.TmxCtrlEvent, AddressOf CtrlHandling
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Detaching both handlers keeps a removed check from driving selection or close requests.
    ''' </summary>
    Private Sub ucTmxStepper_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlRemoved
        If (TypeOf (e.Control) Is ucTmxCheck) Then
            Dim ctChk As ucTmxCheck = CType(e.Control, ucTmxCheck)
            RemoveHandler ctChk.TmxCheckChanged, AddressOf CheckChangeHandling
            RemoveHandler ctChk.TmxCtrlEvent, AddressOf CtrlHandling
        End If
    End Sub
    Private Sub CheckChangeHandling(ByVal Sender As Object, ByVal E As TmxCheckChangedEventArgs)
        ' Unchecking is ignored, so a switch between children reports only the newly checked one.
        If Not (E.Checked) Then Exit Sub
        Dim MyChk As ucTmxCheck = CType(Sender, ucTmxCheck)
        RaiseEvent TmxFunctionChanged(Me, New TmxStepperFunctionEventArgs(MyChk.TmxFunctionID, MyChk.TmxFunctionDescription))
    End Sub


    ''' <summary>
    ''' For each requested ID, only the first matching child in collection order changes; later
    ''' children with the same ID are left alone. A cast failure ends the whole call through the
    ''' catch, leaving the remaining IDs unprocessed.
    ''' </summary>
    Private Sub SetAbleMode(ByVal FctnNbrs() As Integer, ByVal Enable As Boolean)
        Try
            For Each FctnNo As Integer In FctnNbrs
                For Each ctlC As System.Windows.Forms.Control In Me.Controls
                    Dim ctlCc As ucTmxCheck = CType(ctlC, ucTmxCheck)
                    If (ctlCc.TmxFunctionID = FctnNo) Then
                        ctlCc.Enabled = Enable
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same matching and failure rules as SetAbleMode, applied to Visible; a hidden
    ''' child also stops TmxNext and TmxPrevios from stepping onto it.
    ''' </summary>
    Private Sub SetVisibleMode(ByVal FctnNbrs() As Integer, ByVal Visible As Boolean)
        Try
            For Each FctnNo As Integer In FctnNbrs
                For Each ctlC As System.Windows.Forms.Control In Me.Controls
                    Dim ctlCc As ucTmxCheck = CType(ctlC, ucTmxCheck)
                    If (ctlCc.TmxFunctionID = FctnNo) Then
                        ctlCc.Visible = Visible
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub
 
    Private Sub ucTmxStepper_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Ctrl+W and Ctrl+Z step inside the stepper instead of being raised; only Ctrl+B leaves as
        ' a close request.
        If (e.Control) Then
            Select Case e.KeyCode
                Case Keys.W
                    e.SuppressKeyPress = True
                    TmxNext()
                Case Keys.Z
                    e.SuppressKeyPress = True
                    TmxPrevios()
                Case Keys.B
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.CloseRequest))
                Case Else
                    e.SuppressKeyPress = False
            End Select
        End If
    End Sub
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld)
        ' Step requests from children are handled here and not passed on, so listeners on
        ' TmxCtrlEvent receive only close requests from this stepper.
        Select Case e.CommonGuiEventType
            Case TmxGuiCommonEventTypesOld.CloseRequest
                RaiseEvent TmxCtrlEvent(Me, e)
            Case TmxGuiCommonEventTypesOld.StepNextRequst
                TmxNext()
            Case TmxGuiCommonEventTypesOld.StepPrevRequst
                TmxPrevios()
        End Select
    End Sub
#End Region
End Class
