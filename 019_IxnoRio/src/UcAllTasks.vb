' Shows a grouped ListView of task tiles, highlights the tile under the mouse, and reports a
' double-clicked tile as a task number plus text through QuavitoNewSelection. The hover handlers
' and ResetItem share _HooveredItem and _HooveredOrgImage: hovering appends "_A" to an item's
' ImageKey after saving the old key, and the reset paths put the saved key back. LoadItems builds
' the tile set from the login state and the rights in GtwAcc. SetUpdateItem later swaps the icon
' of the tile whose Tag starts with "106;", and it keeps the hover suffix if that tile is
' highlighted.
Imports Weltenor.Common.Gui


Public Class UcAllTasks
    ''' <summary>
    ''' Set to True only while the control assigns its own BackColor, then cleared again.
    ''' </summary>
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' The item currently shown with its "_A" image, or Nothing when no tile is highlighted.
    ''' </summary>
    Private _HooveredItem As ListViewItem = Nothing
    ''' <summary>
    ''' The item's ImageKey from before "_A" was appended, so ResetItem or a move to another item
    ''' can restore it.
    ''' </summary>
    Private _HooveredOrgImage As String = String.Empty
    Friend Event QuavitoNewSelection As QuavitoMainSelectEventHandler


    ''' <summary>
    ''' Keeps at most one highlighted item. The previous item gets its saved key back before the new
    ''' item's key is saved and suffixed, so "FhrStd" shows as "FhrStd_A" only while hovered. Any
    ''' exception is swallowed, so a failed highlight never reaches the caller.
    ''' </summary>
    Private Sub lvwSel_ItemMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemMouseHoverEventArgs) Handles lvwSel.ItemMouseHover
        Try
            If _HooveredItem IsNot Nothing Then
                If Not _HooveredItem.Equals(e.Item) Then
                    ' Restores the previous item first, since _HooveredOrgImage is overwritten
                    ' just below.
                    _HooveredItem.ImageKey = _HooveredOrgImage
                    _HooveredItem = Nothing
                    _HooveredItem = e.Item
                    _HooveredOrgImage = e.Item.ImageKey
                    e.Item.ImageKey = e.Item.ImageKey + "_A"
                Else
                    Try
                        ' Hovering the same item again re-applies the suffix only if its key was
                        ' replaced without "_A". This check keeps it from becoming "X_A_A" and
                        ' keeps the saved original from holding a suffixed key.
                        If Not e.Item.ImageKey.EndsWith("_A") Then
                            _HooveredOrgImage = e.Item.ImageKey
                            e.Item.ImageKey = e.Item.ImageKey + "_A"
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Else
                _HooveredItem = e.Item
                _HooveredOrgImage = e.Item.ImageKey
                e.Item.ImageKey = e.Item.ImageKey + "_A"
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvwSel_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.Leave
        ResetItem()
    End Sub

    Private Sub lvwSel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.LostFocus
        ResetItem()
    End Sub

    ''' <summary>
    ''' Acts only when the point hit is an item that is also selected; a double-click on empty space
    ''' or on an unselected item raises nothing.
    ''' </summary>
    Private Sub lvwSel_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSel.MouseDoubleClick
        Dim SelItem As ListViewItem = CType(lvwSel.GetItemAt(e.X, e.Y), ListViewItem)
        If SelItem IsNot Nothing Then
            If SelItem.Selected Then
                Dim Args As QuavitoMainSelectEventArgs
                Dim IntVal As Integer = -1
                Dim ConText As String = String.Empty
                Try
                    ' A Tag of "104;Fahrer-Stammdaten" yields IntVal 104 and ConText
                    ' "Fahrer-Stammdaten". With a Tag of "106" the parse succeeds but Result(1)
                    ' throws, so IntVal stays 106 and ConText stays empty. A Nothing Tag throws
                    ' here and leaves -1 and an empty text.
                    Dim Result() As String = CType(SelItem.Tag, String).Split(";")
                    If Integer.TryParse(Result(0), IntVal) = False Then
                        ' A non-numeric prefix reports -1 and skips reading the text part.
                        IntVal = -1
                    Else
                        ConText = Result(1).Trim
                    End If
                Catch ex As Exception
                End Try
                Args = New QuavitoMainSelectEventArgs(IntVal, ConText)
                ' Raised even when parsing failed, so handlers must expect -1 and an empty text.
                RaiseEvent QuavitoNewSelection(Me, Args)
            End If
        End If
    End Sub

    Private Sub lvwSel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSel.MouseLeave
        ResetItem()
    End Sub

    ''' <summary>
    ''' Puts the saved key back and forgets the item. When nothing is hovered the access throws and
    ''' is swallowed, which makes repeated calls from Leave, LostFocus, MouseLeave and MouseMove
    ''' harmless.
    ''' </summary>
    Private Sub ResetItem()
        Try
            _HooveredItem.ImageKey = _HooveredOrgImage
            _HooveredItem = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvwSel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSel.MouseMove
        ' Moving over empty space between tiles clears the highlight, because ItemMouseHover does
        ' not fire there.
        If lvwSel.GetItemAt(e.X, e.Y) Is Nothing Then
            ResetItem()
        End If
    End Sub

    ''' <summary>
    ''' Forces the background back to quavitoGuiColors.CtrlWindowBackground whenever anything
    ''' changes it. Finally clears _IsInternal even if the assignment throws.
    ''' </summary>
    Private Sub UcAllTasks_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        Try
            _IsInternal = True
            Me.BackColor = quavitoGuiColors.CtrlWindowBackground
        Catch ex As Exception
        Finally
            _IsInternal = False
        End Try


    End Sub

    ''' <summary>
    ''' Applies the background and empties the list. Tiles appear only after LoadItems is called.
    ''' </summary>
    Private Sub UcAllTasks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _IsInternal = True
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
        _IsInternal = False
        lvwSel.ShowGroups = True
        lvwSel.Sorting = SortOrder.None

        Dim LvwItm As ListViewItem = Nothing
        lvwSel.Items.Clear()
        lvwSel.Groups.Clear()


    End Sub

    ''' <summary>
    ''' Stops at the first item whose Tag starts with "106;". It returns True whether or not such an
    ''' item exists, and False only if enumerating the items fails. Per-item errors, such as a
    ''' Nothing Tag, are swallowed so the search goes on.
    ''' </summary>
    Friend Function SetUpdateItem(ByVal HasUpdate As Boolean) As Boolean
        Try
            For Each LvwItm As ListViewItem In lvwSel.Items
                Try
                    If CType(LvwItm.Tag, String).StartsWith("106;") Then
                        If HasUpdate Then
                            LvwItm.ImageKey = "PrgUpd2"
                        Else
                            LvwItm.ImageKey = "PrgUpd"
                        End If
                        ' If the update tile is highlighted, the new key becomes the one to
                        ' restore and the suffix is re-applied, e.g. "PrgUpd2" shows as
                        ' "PrgUpd2_A".
                        If LvwItm.Equals(_HooveredItem) Then
                            _HooveredOrgImage = LvwItm.ImageKey
                            LvwItm.ImageKey = LvwItm.ImageKey + "_A"
                        End If
                        lvwSel.Refresh()
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds every tile from scratch, filtered by the rights in GtwAcc. The number before ";" in
    ''' each Tag is what QuavitoNewSelection reports.
    ''' </summary>
    Friend Function LoadItems(ByVal IsLoggedIn As Boolean, ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            ' Sorting None keeps tiles in the order they are added below within each group.
            lvwSel.ShowGroups = True
            lvwSel.Sorting = SortOrder.None

            Dim LvwItm As ListViewItem = Nothing
            lvwSel.Items.Clear()
            lvwSel.Groups.Clear()

            ' Group keys added here are the ones each tile looks up by name, so the two must stay
            ' identical.
            With lvwSel.Groups
                .Add("lvwGrpAllg", "Allgemein")
                .Add("lvwGrpFhr", "Fahrer")
                .Add("lvwGrpFzg", "Fahrzeuge")
                .Add("lvwGrpSet", "Einstellungen")
            End With

            ' Both a login and a non-null GtwAcc are required; otherwise only the reduced set in
            ' the Else branch is built.
            If IsLoggedIn And (GtwAcc Is Nothing = False) Then

                'Allgemein
                LvwItm = lvwSel.Items.Add("Benutzeranmeldung", "LogIn")
                LvwItm.Tag = "100;Benutzeranmeldung"
                LvwItm.Group = lvwSel.Groups("lvwGrpAllg")

                LvwItm = lvwSel.Items.Add("Jahr", "BearbJahr")
                LvwItm.Tag = "109;Benutzeranmeldung"
                LvwItm.Group = lvwSel.Groups("lvwGrpAllg")

                ' Each right-gated tile is added only when HandleRight returns True for its path,
                ' with False passed as the second argument.
                If GtwAcc.HandleRight("FtClt\1.0\Shift\DsplOnl", False) Then
                    LvwItm = lvwSel.Items.Add("Schichtzettel", "SchichtZ")
                    LvwItm.Tag = "108;Schichtzettel"
                    LvwItm.Group = lvwSel.Groups("lvwGrpAllg")
                End If


                LvwItm = lvwSel.Items.Add("Datenexport", "DataExp")
                LvwItm.Tag = "110;Datenexport"
                LvwItm.Group = lvwSel.Groups("lvwGrpAllg")


                'Kassenexport
                If GtwAcc.HandleRight("FtClt\1.0\Drv\Account", False) Then
                    LvwItm = lvwSel.Items.Add("Kassenexport", "DataExp")
                    LvwItm.Tag = "116;Kassenexport"
                    LvwItm.Group = lvwSel.Groups("lvwGrpAllg")
                End If

                LvwItm = lvwSel.Items.Add("Aktuelle Termine", "BearbJahr")
                LvwItm.Tag = "113;Aktuelle Termine anzeigen"
                LvwItm.Group = lvwSel.Groups("lvwGrpAllg")

                'FAhrer
                If GtwAcc.HandleRight("FtClt\1.0\Drv\Account", False) Then
                    LvwItm = lvwSel.Items.Add("Abrechnung", "FhrAbr")
                    LvwItm.Tag = "1;Fahrerabrechnung"
                    LvwItm.Group = lvwSel.Groups("lvwGrpFhr")
                End If

                ' Or means either right alone is enough to show the driver evaluation tile; the
                ' vehicle evaluation tile below accepts any one of four rights.
                If GtwAcc.HandleRight("FtClt\1.0\Drv\Ctrl\Total", False) Or GtwAcc.HandleRight("FtClt\1.0\Drv\Ctrl\Shift", False) Then
                    LvwItm = lvwSel.Items.Add("Auswertung", "FhrAusw")
                    LvwItm.Tag = "4;Fahrerauswertung"
                    LvwItm.Group = lvwSel.Groups("lvwGrpFhr")
                End If

                If GtwAcc.HandleRight("FtClt\1.0\Drv\Account", False) Then
                    LvwItm = lvwSel.Items.Add("Bruttolohnabrechnung", "FhrAusw")
                    LvwItm.Tag = "114;Fahrer-Bruttolohn"
                    LvwItm.Group = lvwSel.Groups("lvwGrpFhr")
                End If

                LvwItm = lvwSel.Items.Add("Stammdaten", "FhrStd")
                LvwItm.Tag = "104;Fahrer-Stammdaten"
                LvwItm.Group = lvwSel.Groups("lvwGrpFhr")

                If GtwAcc.HandleRight("FtClt\1.0\Drv\App\WebAcc", False) Then
                    LvwItm = lvwSel.Items.Add("Fahrer-Webzugang", "FhrStd")
                    LvwItm.Tag = "115;Fahrer-Webzugangdaten"
                    LvwItm.Group = lvwSel.Groups("lvwGrpFhr")
                End If


                'Fahrzeuge
                If GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Activity", False) Then
                    LvwItm = lvwSel.Items.Add("Aktivität", "FzgAkt")
                    LvwItm.Tag = "2;Fahrzeugaktivität"
                    LvwItm.Group = lvwSel.Groups("lvwGrpFzg")
                End If

                If GtwAcc.HandleRight("FtClt\1.0\Car\Chck\EmpKM", False) Or GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Shift", False) Or GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Total", False) Or GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\TurnOvDay", False) Then
                    LvwItm = lvwSel.Items.Add("Auswertung", "FzgAusw")
                    LvwItm.Tag = "5;Fahrzeugauswertung"
                    LvwItm.Group = lvwSel.Groups("lvwGrpFzg")
                End If

                LvwItm = lvwSel.Items.Add("Stammdaten", "FzgStd")
                LvwItm.Tag = "102;Fahrzeug-Stammdaten"
                LvwItm.Group = lvwSel.Groups("lvwGrpFzg")


                LvwItm = lvwSel.Items.Add("Hilfe", "HlpOnl")
                LvwItm.Tag = "107;Online-Hilfe"
                LvwItm.Group = lvwSel.Groups("lvwGrpSet")

                ' The tile SetUpdateItem searches for through its "106;" Tag prefix.
                LvwItm = lvwSel.Items.Add("Programm-Update", "PrgUpd")
                LvwItm.Tag = "106;Updates"
                LvwItm.Group = lvwSel.Groups("lvwGrpSet")

                LvwItm = lvwSel.Items.Add("Kommunikationsdaten verwalten", "PrgEinst")
                LvwItm.Tag = "112;Kommunikationsdaten verwalten"
                LvwItm.Group = lvwSel.Groups("lvwGrpSet")

                LvwItm = lvwSel.Items.Add("Passwort ändern", "PrgEinst")
                LvwItm.Tag = "111;Passwort ändern"
                LvwItm.Group = lvwSel.Groups("lvwGrpSet")

                LvwItm = lvwSel.Items.Add("Programm", "PrgEinst")
                LvwItm.Tag = "105;Programm-Einstellungen"
                LvwItm.Group = lvwSel.Groups("lvwGrpSet")

                lvwSel.Refresh()


            Else
                'Allgemein
                LvwItm = lvwSel.Items.Add("Benutzeranmeldung", "LogIn")
                LvwItm.Tag = "100;Benutzeranmeldung"
                LvwItm.Group = lvwSel.Groups("lvwGrpAllg")

                LvwItm = lvwSel.Items.Add("Hilfe", "HlpOnl")
                LvwItm.Tag = "107;Online-Hilfe"
                LvwItm.Group = lvwSel.Groups("lvwGrpSet")

                LvwItm = lvwSel.Items.Add("Programm", "PrgEinst")
                LvwItm.Tag = "105;Programm-Einstellungen"
                LvwItm.Group = lvwSel.Groups("lvwGrpSet")

                lvwSel.Refresh()

            End If

            Return True
        Catch ex As Exception
            ' Any failure while building returns False and may leave the list partly filled.
            Return False
        End Try
    End Function


End Class
