' Builds a user control that lists the RFID chips of one person and lets the user add or edit a
' chip with its validity period. QuavitoInitCtrl must be called first, because it stores the
' gateway and person ID that every later load and save uses. The list is fetched through the
' gateway into a KsDataRowSet and drawn by FillList. Row 0 is always a "neuer Eintrag"
' placeholder. Double-clicking a row fills the entry fields, and btnSave checks the chip number
' and sends it through SaveData. SaveData's return code decides which message is shown and whether
' the fields are cleared. The _IsIntern flag is shared by the handlers and stops text changes made
' by the code from running the TextChanged logic.
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.QuavitoDallavelAPI
Imports Weltenor.QuavitoDexDataClient
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.Data

Public Class ucChldRFID
    ''' <summary>
    ''' Gateway that serves both the list query and the save call; it is set only in
    ''' QuavitoInitCtrl, so any load or save before that call throws and falls into a Catch.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess
    Private _FirstCall As Boolean = True
    ''' <summary>
    ''' Set while code writes into the entry fields, so txtRfID_TextChanged returns at once instead
    ''' of upper-casing the text and toggling the save button.
    ''' </summary>
    Private _IsIntern As Boolean = False
    ''' <summary>
    ''' Person whose chips are listed; it is passed to every GetRfidList and SaveRfidItem call.
    ''' </summary>
    Private _PersID As Integer
    ''' <summary>
    ''' ID of the chip being edited, or 0 for a new entry; ClearMask resets it to 0, and a
    ''' double-click on row 1 sets it from the row's "ID" field.
    ''' </summary>
    Private _RfidID As Integer = 0
    Private _DrawIntern As Boolean = False

#Region " Initialisation and common code..."
    ''' <summary>
    ''' Returns False only if one of the steps throws; the columns are built before the first
    ''' FillList so rows have headers to align with.
    ''' </summary>
    Friend Function QuavitoInitCtrl(ByVal GtwAcc As QuavitoGateWayAccess, ByVal PersID As Integer) As Boolean
        Try
            QuavitoInitCtrl = True
            InitList()
            _GtwAcc = GtwAcc
            ' Sets this control as the gateway's OwnerControl before the first request is made.
            _GtwAcc.OwnerControl = Me
            _PersID = PersID
            txtDteS.WorkYear = 0 : txtDteE.WorkYear = 0 ' chips run into other years
            FillList(GetList("", _PersID))
        Catch ex As Exception
            QuavitoInitCtrl = False
        End Try
    End Function
    ''' <summary>
    ''' An empty Rfid is passed by every caller here, so the query is limited only by person.
    ''' Returns Nothing when the call fails, gives no result or gives a result of another type;
    ''' FillList treats that the same as an empty set.
    ''' </summary>
    Private Function GetList(ByVal Rfid As String, ByVal PersIdx As Integer) As KsDataRowSet
        Try
            GetList = Nothing
            Dim DatSet As KsDataRowSet = Nothing

            If _GtwAcc.GetRfidList(Rfid, PersIdx) Then
                If _GtwAcc.HasResult Then
                    If TypeOf (_GtwAcc.Result) Is KsDataRowSet Then
                        DatSet = _GtwAcc.Result
                    End If
                End If
            End If
            GetList = DatSet

        Catch ex As Exception
            GetList = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the list from scratch. Row 0 is always the "neuer Eintrag" placeholder, and data
    ''' rows follow in set order, one per record. Any exception stops filling early, and the rows
    ''' added so far stay visible because Refresh runs in Finally.
    ''' </summary>
    Private Sub FillList(ByVal Data As KsDataRowSet)
        Try
            lvwSel.Rows.Clear()
            Dim NoRows As Boolean = Data Is Nothing
            If Not NoRows Then NoRows = (Data.RowCount = 0)

            Dim Row As QuavitoCcListRow = Nothing
            Dim It As QuavitoCcListItem = Nothing
            Dim Drv As String = String.Empty
            Dim OpID As String = String.Empty
            ' These starting values are replaced by each record's own dates before use.
            Dim Von As DateTime = New DateTime(599266080000000000)
            Dim Bis As DateTime = New DateTime(662380416000000000)
            Dim Deleted As Boolean = False

            If NoRows Then
                Row = lvwSel.Rows.Add
                Row.Add("neuer Eintrag")
                Row.Add("")
                Row.Add("")
                Row.Add("neuer Eintrag")
            Else
                Row = lvwSel.Rows.Add
                Row.Add("neuer Eintrag")
                Row.Add("")
                Row.Add("")
                Row.Add("neuer Eintrag")
                ' KsDataRowSet rows are read 1-based, so RX runs from 1 to RowCount inclusive.
                For RX As Integer = 1 To Data.RowCount
                    Drv = Data.Row(RX).Field("Vname").GetString
                    ' Shortens the first name to an initial. "Anna" becomes "A.", "A" becomes
                    ' "A.", an empty name becomes ".", and "./." is left unchanged. With Nname
                    ' "Berg" the cell then reads "Berg, A.".
                    If Not Drv.Equals("./.") Then
                        If Drv.Length > 1 Then
                            Drv = Drv.Substring(0, 1) & "."
                        Else : Drv = Drv & "."
                        End If
                    End If
                    Drv = Data.Row(RX).Field("Nname").GetString & ", " & Drv

                    OpID = Data.Row(RX).Field("OpID").GetString
                    Von = Data.Row(RX).Field("von").GetDateTime
                    Bis = Data.Row(RX).Field("bis").GetDateTime
                    Deleted = Data.Row(RX).Field("Del").GetBoolean
                    ' A leading "R" is cut off for display, so "R00A1F3" shows as "00A1F3"; the
                    ' double-click handler cuts it the same way.
                    If OpID.StartsWith("R") Then OpID = OpID.Substring(1)

                    Row = lvwSel.Rows.Add
                    ' The source record is kept in Tag so the double-click handler can read its
                    ' fields back.
                    Row.Tag = Data.Row(RX)
                    Row.Add(OpID)
                    ' A start year before 2010 or an end year after 2099 is shown as "offen"
                    ' instead of a date.
                    If Von.Year < 2010 Then
                        Row.Add("offen")
                    Else : Row.Add(Von.ToString("dd/MM/yyyy HH:mm"))
                    End If
                    If Bis.Year > 2099 Then
                        Row.Add("offen")
                    Else : Row.Add(Bis.ToString("dd/MM/yyyy HH:mm"))
                    End If
                    Row.Add(Drv)
                    ' Every data row after the first one in the set is greyed out; only that first
                    ' record, list index 1, can be edited by double-click.
                    If RX <> 1 Then
                        For CX As Integer = 0 To Row.Count - 1
                            It = Row.ListItem(CX)
                            It.FontColor = Color.Gray
                            It.UseStandardColor = False
                            It = Nothing
                        Next
                    End If
                    ' Records flagged "Del" stay in the list but are drawn struck through.
                    Row.IsStrikeOut = Deleted
                Next
            End If

        Catch ex As Exception
        Finally
            lvwSel.Refresh()
        End Try
    End Sub
    Private Sub InitList()
        Try
            ' InitList runs from both QuavitoInitCtrl and Load, so this guard keeps the four
            ' columns from being added twice.
            If lvwSel.Headers.Count = 0 Then
                With lvwSel
                    Dim HdrLst As QuavitoCcListColumn
                    HdrLst = New QuavitoCcListColumn
                    With HdrLst
                        .ColumnWidth = 100
                        .ColumnName = "Chip"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Chip-Nr."
                    End With
                    .Headers.Add(HdrLst)
                    ' _________________________________________
                    HdrLst = New QuavitoCcListColumn
                    With HdrLst
                        .ColumnWidth = 150
                        .ColumnName = "von"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "von"
                    End With
                    .Headers.Add(HdrLst)
                    ' _________________________________________
                    HdrLst = New QuavitoCcListColumn
                    With HdrLst
                        .ColumnWidth = 150
                        .ColumnName = "bis"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "bis"
                    End With
                    .Headers.Add(HdrLst)
                    ' _________________________________________
                    HdrLst = New QuavitoCcListColumn
                    With HdrLst
                        .ColumnWidth = 275
                        .ColumnName = "Drv"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Fahrer"
                    End With
                    .Headers.Add(HdrLst)
                    ' _________________________________________
                End With

            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Sets the fields for a new entry: start is today and the current time, end is empty, and
    ''' saving is off until a chip number is typed.
    ''' </summary>
    Private Sub ucChldRFID_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitList()
        Me.txtDteS.Value = Date.Today
        Me.txtTmeS.Value = Now.TimeOfDay
        Me.txtDteE.Text = String.Empty
        Me.txtTmeE.Text = String.Empty
        Me.btnSave.Enabled = False

    End Sub

    ''' <summary>
    ''' Assigning Text below raises TextChanged again, and the _IsIntern guard ends that nested call
    ''' at once.
    ''' </summary>
    Private Sub txtRfID_TextChanged(sender As Object, e As System.EventArgs) Handles txtRfID.TextChanged
        If _IsIntern Then Return
        _IsIntern = True
        ' Setting Text moves the caret, so its position is saved here and restored after the text
        ' is upper-cased.
        Dim CurSel As Integer = Me.txtRfID.SelectionStart
        Me.txtRfID.Text = Me.txtRfID.Text.ToUpper
        Me.btnSave.Enabled = (Me.txtRfID.Text.Length > 0)
        Me.txtRfID.SelectionStart = CurSel
        _IsIntern = False
    End Sub

    Private Sub txtRfID_Validated(sender As Object, e As System.EventArgs) Handles txtRfID.Validated
    End Sub

    ''' <summary>
    ''' Checks that the input is exactly six hex digits, saves it, and then acts on the return code.
    ''' Both checks run, and when both fail the hex message replaces the length message: "12G45"
    ''' shows the hex message, while "12345" shows the length message.
    ''' </summary>
    Private Sub btnSave_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnSave.QuavitoCtrlEvent
        Dim RfIDTxt As String = Me.txtRfID.Text
        Dim IstNumError As Boolean = False
        Dim ShowTxt As String = String.Empty

        If RfIDTxt.Length <> 6 Then
            IstNumError = True
            ShowTxt = "Eine Milavio RFID-Nummer muß immer 6 Zeichen haben!" & vbNewLine &
                      "Bitte geben Sie auch ggf. führende Nullen mit ein"
        End If
        Dim Num As Integer = 0
        ' AllowHexSpecifier accepts only the digits 0-9 and A-F, so "00A1F3" passes and "00G1F3"
        ' fails.
        If Not Integer.TryParse(RfIDTxt, Globalization.NumberStyles.AllowHexSpecifier, _
                                Globalization.CultureInfo.InvariantCulture, Num) Then
            IstNumError = True
            ShowTxt = "Dies ist kein gültiger RFID-Wert!" & vbNewLine &
                      "Es sind nur die Zeichen" & vbNewLine & vbNewLine &
                      "0 1 2 3 4 5 6 7 8 9  A B C D E F" & vbNewLine & vbNewLine &
                      "zur Eingabe erlaubt."
        End If
        If IstNumError Then
            QuavitoMsgBox.ShowHint(Me.ParentForm, ShowTxt, "Ungültige Eingabe", ucQuavitoMsg.SymbolMode.Particular)
            Me.txtRfID.Focus()
            Return
        End If

        Dim RetCode As Integer = 0
        Dim RetMsg As String = String.Empty
        Dim RetDte As DateTime = Now
        ' Each period is built from a date field plus a time field, for example a date at 00:00
        ' plus 08:30 gives 08:30 on that day.
        Dim Von As DateTime = Me.txtDteS.Value.Add(Me.txtTmeS.Value)
        Dim Bis As DateTime = Me.txtDteE.Value.Add(Me.txtTmeE.Value)
        Dim RawId As Integer = 0


        If Me.txtRfID.Tag Is Nothing Then
            RawId = 0
        Else : RawId = DirectCast(Me.txtRfID.Tag, KsDataRow).Field("ID").GetInt32
        End If

        ' _RfidID is passed as the ID, so a double-clicked record is saved under its own ID and a
        ' cleared mask sends 0.
        If Not SaveData(_RfidID, Me.txtRfID.Text, 1,
                 _PersID, Von, Bis, False, False, RetCode, RetMsg, RetDte) Then
            QuavitoMsgBox.ShowHint(Me.ParentForm, "Speichern fehlgeschlagen." & vbNewLine & vbNewLine & RetMsg, "System-Meldung")
            Return
        End If

        Select Case RetCode
            Case 0
            ' Codes from -1099 to -1000 only show the server message and leave the fields as they
            ' are.
            Case -1099 To -1000
                QuavitoMsgBox.ShowHint(Me.ParentForm, RetCode.ToString & vbNewLine & vbNewLine & RetMsg, "System-Meldung")
            ' For -1100 the start date and time are set from RetDte, and focus moves to the start
            ' date so the user can check it.
            Case -1100
                QuavitoMsgBox.ShowHint(Me.ParentForm, RetCode.ToString & vbNewLine & vbNewLine & RetMsg, "System-Meldung")
                _IsIntern = True
                Me.txtDteS.Value = RetDte.Date
                Me.txtTmeS.Value = RetDte.TimeOfDay
                _IsIntern = False
                Me.txtDteS.Focus()
            ' A second SaveData call replaces RetCode, so if it returns 0 the mask is cleared
            ' below.
            Case -2001
                Dim RetVal As MsgBoxResult = QuavitoMsgBox.ShowYesNo(Me.ParentForm, RetMsg, "Datenüberschneidung - Nachfrage", ucQuavitoMsg.SymbolMode.Particular)
                If RetVal = MsgBoxResult.Yes Then
                    ' Same save with IgnorePers True, made only after the user answers Yes. The
                    ' outcome of this second call shows a message only when the call fails.
                    If Not SaveData(_RfidID, Me.txtRfID.Text, 1,
                             _PersID, Von, Bis, False, True, RetCode, RetMsg, RetDte) Then
                        QuavitoMsgBox.ShowHint(Me.ParentForm, "Speichern fehlgeschlagen." & vbNewLine & vbNewLine & RetMsg, "System-Meldung")
                    End If
                End If
            Case Else
                QuavitoMsgBox.ShowHint(Me.ParentForm, RetCode.ToString & vbNewLine & vbNewLine & RetMsg, _
                                   "Unerwartete System-Meldung")
        End Select

        ' The list is reloaded whatever RetCode was; the mask is cleared only when RetCode is 0.
        FillList(GetList("", _PersID))

        If RetCode = 0 Then ClearMask()
    End Sub

    ''' <summary>
    ''' Resets the mask for a new entry. _IsIntern keeps the cleared text from re-enabling saving
    ''' through TextChanged, so the button is disabled here by hand.
    ''' </summary>
    Private Sub ClearMask()
        _IsIntern = True

        _RfidID = 0

        Me.txtRfID.Text = String.Empty

        Me.txtDteS.Value = Now.Date
        Me.txtTmeS.Value = Now.TimeOfDay
        Me.txtDteE.Text = String.Empty
        Me.txtTmeE.Text = String.Empty

        Me.btnSave.Enabled = False

        Me.txtRfID.Focus()

        _IsIntern = False
    End Sub

    ''' <summary>
    ''' Only the first result row is read. When the call fails or no row comes back, the ByRef
    ''' values keep the caller's values, except that an exception's message goes to RetMsg.
    ''' </summary>
    Private Function SaveData(ByVal ID As Integer,
                              ByVal RawOpID As String, ByVal RawOpType As Integer,
                              ByVal PersID As Integer,
                              ByVal Von As DateTime, ByVal Bis As DateTime,
                              ByVal Deleted As Boolean, ByVal IgnorePers As Boolean,
                              ByRef RetCode As Integer, ByRef RetMsg As String, ByRef RetDte As DateTime) As Boolean
        ' Returns False when the gateway call fails or gives a result that is not a KsDataRowSet.
        ' It returns True when the set is empty, leaving RetCode as the caller set it, which is 0
        ' in btnSave.
        Try
            SaveData = True
            If _GtwAcc.SaveRfidItem(ID, RawOpID, RawOpType, PersID, Von, Bis, Deleted, IgnorePers) Then
                If _GtwAcc.HasResult Then
                    If TypeOf (_GtwAcc.Result) Is KsDataRowSet Then
                        With DirectCast(_GtwAcc.Result, KsDataRowSet)
                            If .RowCount > 0 Then
                                With .Row(1)
                                    ' Reads the server's return code, message and date from fixed
                                    ' column names.
                                    RetCode = .Field("Return").GetInt32
                                    RetMsg = .Field("RetMsg").GetString
                                    RetDte = .Field("RetDte").GetDateTime
                                End With
                            End If
                        End With
                    Else : Return False
                    End If
                Else : Return False
                End If
            Else : Return False
            End If
        Catch ex As Exception
            RetMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Index 0, the placeholder, starts a new entry. Index 1 loads its record into the mask. Every
    ''' other row shows a hint and changes nothing.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Try
            Select Case e.Row.Index
                Case 0
                    'New element
                    ClearMask()
                Case 1
                    If TypeOf (e.Row.Tag) Is KsDataRow Then
                        Dim Row As KsDataRow = DirectCast(e.Row.Tag, KsDataRow)
                        With Row
                            Dim OpId As String = .Field("OpId").GetString
                            If OpId.StartsWith("R") Then OpId = OpId.Substring(1)
                            Dim Von As DateTime = .Field("von").GetDateTime
                            Dim Bis As DateTime = .Field("Bis").GetDateTime
                            _RfidID = .Field("ID").GetInt32

                            ' Filling the chip text with _IsIntern set skips TextChanged, so the
                            ' save button is enabled directly below.
                            _IsIntern = True

                            Me.txtRfID.Text = OpId

                            Me.txtDteS.Value = Von.Date
                            Me.txtTmeS.Value = Von.TimeOfDay
                            Me.txtDteE.Value = Bis.Date
                            Me.txtTmeE.Value = Bis.TimeOfDay

                            _IsIntern = False

                            Me.btnSave.Enabled = True
                        End With

                    End If
                Case Else
                    QuavitoMsgBox.ShowHint(Me.ParentForm, "Diese Zeile kann nicht bearbeitet werden!", "Verarbeitungshinweis", ucQuavitoMsg.SymbolMode.Notice)
                    Return
            End Select

        Catch ex As Exception

        End Try
        ' Clears the flag if an exception left it set while the mask was being filled.
        If _IsIntern Then _IsIntern = False

    End Sub
End Class
