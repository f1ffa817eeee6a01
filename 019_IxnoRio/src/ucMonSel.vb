Option Strict On
Option Explicit On

Imports Weltenor.Common.Gui

''' <summary>
''' Eine Auswahl von Monaten
''' </summary>
Public Class ucMonSel

    ''' Änderung der Selektierung des Monates
    Friend Event QuavitoMarkingChanged As Weltenor.Common.Gui.QuavitoCcListRowEventHandler
    ''' <summary>
    ''' Set while this control changes the list itself. It stops lvwSel_Resize from re-entering and
    ''' keeps the marking event from the host during preselection.
    ''' </summary>
    Private _IsInternal As Boolean = False
    Private _OnlyMonth As Boolean = False

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen erst nach dem InitializeComponent()-Aufruf vornehmen.

    End Sub
    ''' <summary>
    ''' Liefert oder setzt die Fahigkeit, dass mit dem Mauszeiger über die Zeilen
    ''' gefahren werden und so eine Zeile ansich selektiert werden kann
    ''' </summary>
    ''' <remarks>
    ''' Dieser Wert sollte immer auf true stehen
    ''' </remarks>
    Friend Property QuavitoWithHoverEffect() As Boolean
        Get
            Return lvwSel.WithMouseHover
        End Get
        Set(ByVal value As Boolean)
            lvwSel.WithMouseHover = value
        End Set
    End Property

    ''' <summary>
    ''' Wenn zutrue, dann nur Monat auswaehlbar
    ''' </summary>
    Friend Property QuavitoOnlyMonth() As Boolean
        Get
            Return _OnlyMonth
        End Get
        Set(ByVal value As Boolean)
            ' The same value again does not rebuild the list. A change reloads all rows through
            ' LoadMonth.
            If value = _OnlyMonth Then Exit Property
            _OnlyMonth = value
            LoadMonth(_OnlyMonth)
        End Set
    End Property
    ''' <summary>
    ''' Liefert den Namen des selektierten Monates
    ''' </summary>
    ''' <remarks>
    ''' Die Namesgebung muss konsistent mit GetMonth() des
    ''' DayOffListsClient-Projektes sein
    ''' </remarks>
    Friend Function GetMonthName() As String
        Try
            ' Index plus one gives the period number while rows stay in Tag order. For example,
            ' index 12 gives 13, which is "Qrtl1". With no selection (-1) the number is 0, and
            ' Case Else returns the current month.
            Return GetMonthName(Me.lvwSel.SelectedIndex + 1)
        Catch ex As Exception
            Return "Unvalid"
        End Try
    End Function
    ''' <summary>
    ''' Liefert den Namen der Monatsnummer
    ''' </summary>
    Friend Function GetMonthName(ByVal MonthNr As Integer) As String
        Try
            ' Examples: 14 gives "Qrtl2", 18 gives "HJ2", 19 gives "JahrKmpl". Months 1 to 12 give
            ' the abbreviated month name of the current culture.
            Select Case MonthNr
                Case 1 To 12
                    Return MonthName(MonthNr, True)
                Case 13, 14, 15, 16
                    Return "Qrtl" & (MonthNr - 12).ToString
                Case 17, 18
                    Return "HJ" & (MonthNr - 16).ToString
                Case 19
                    Return "JahrKmpl"

                Case Else
                    Return MonthName(Now.Month, True)
            End Select
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Setzt die Höhe der Liste. Wenn die Höhe grösser als die des Steuerelementes
    ''' ist, dann werden Scrollbars angezeigt
    ''' </summary>
    ''' <param name="ListHeight"></param>
    Friend Sub QuavitoSetListHeight(ByVal ListHeight As Integer)
        Try
            ' Keeps lvwSel_Resize from stretching the list back to the full control height.
            ' Finally always clears the flag.
            Me._IsInternal = True
            lvwSel.Height = ListHeight
        Catch ex As Exception

        Finally
            Me._IsInternal = False
        End Try
    End Sub
    Private Sub ucMonSel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' ListView
        With Me.lvwSel
            .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = Me.lvwSel.DataRectangle.Width, .ColumnName = "Zeitr", _
                .ColumnDataType = quavitoCciListDataTypes.Text, .HeaderAlignment = ContentAlignment.MiddleLeft, _
                .RowAlignment = ContentAlignment.MiddleLeft, .HeaderFont = Me.Font, _
                .Text = "", .ColumnChecked = False, .SortMode = QuavitoCcListSortMode.NoSort})
            ' Monate ins Grid eintragen
            LoadMonth(_OnlyMonth)

            Try
                ' Selecting the current month raises the list's marking event. The flag keeps the
                ' host from being told about this preselection.
                Me._IsInternal = True
                Me.lvwSel.DisplayedRows.SelectedIndex = Now.Month - 1
                Me._IsInternal = False
            Catch ex As Exception

            End Try

        End With
    End Sub
    ''' <summary>
    ''' Laden der Monate
    ''' </summary>
    Private Sub LoadMonth(ByVal OnlyMonth As Boolean)
        Dim Zeile As QuavitoCcListRow
        Try
            With lvwSel
                ' vorher löschen....
                .Rows.Clear()
                Zeile = Nothing
                Zeile = .Rows.Add : Zeile.Add("Januar") : Zeile.Tag = 1
                Zeile = .Rows.Add : Zeile.Add("Februar") : Zeile.Tag = 2
                Zeile = .Rows.Add : Zeile.Add("März") : Zeile.Tag = 3
                Zeile = .Rows.Add : Zeile.Add("April") : Zeile.Tag = 4
                Zeile = .Rows.Add : Zeile.Add("Mai") : Zeile.Tag = 5
                Zeile = .Rows.Add : Zeile.Add("Juni") : Zeile.Tag = 6
                Zeile = .Rows.Add : Zeile.Add("Juli") : Zeile.Tag = 7
                Zeile = .Rows.Add : Zeile.Add("August") : Zeile.Tag = 8
                Zeile = .Rows.Add : Zeile.Add("September") : Zeile.Tag = 9
                Zeile = .Rows.Add : Zeile.Add("Oktober") : Zeile.Tag = 10
                Zeile = .Rows.Add : Zeile.Add("November") : Zeile.Tag = 11
                Zeile = .Rows.Add : Zeile.Add("Dezember") : Zeile.Tag = 12
                ' With OnlyMonth the list ends after December, so only the period numbers 1 to 12
                ' can be selected.
                If OnlyMonth Then Exit Sub
                Zeile = .Rows.Add : Zeile.Add("Erstes Quartal") : Zeile.Tag = 13
                Zeile = .Rows.Add : Zeile.Add("Zweites Quartal") : Zeile.Tag = 14
                Zeile = .Rows.Add : Zeile.Add("Drittes Quartal") : Zeile.Tag = 15
                Zeile = .Rows.Add : Zeile.Add("Viertes Quartal") : Zeile.Tag = 16
                Zeile = .Rows.Add : Zeile.Add("Erstes Halbjahr") : Zeile.Tag = 17
                Zeile = .Rows.Add : Zeile.Add("Zweites Halbjahr") : Zeile.Tag = 18
                Zeile = .Rows.Add : Zeile.Add("Komplettes Jahr") : Zeile.Tag = 19

            End With
        Catch ex As Exception

        End Try
    End Sub
    Private Sub lvwSel_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwSel.Resize
        Try
            Try
                If Me._IsInternal Then Exit Sub
                With Me.lvwSel
                    ' nur neu setzen, wenn der nicht sichtbare Bereich
                    ' des Monates kleiner als die Höhe der Elemnte ist
                    If Me.Height - (.Top + .Height) > .ItemHeight Then
                        Me._IsInternal = True
                        .Height = Me.Height
                    End If
                    .Headers(0).ColumnWidth = .DataRectangle.Width
                    .Redraw()
                End With
            Catch ex As Exception

            End Try
        Finally
            ' wichtig, sonst löst er hinterher....(für immer)
            Me._IsInternal = False
        End Try
    End Sub

    Private Sub lvwSel_QuavitoMarkingChanged(ByVal Sender As System.Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoMarkingChanged
        ' Changes made by this control itself are not passed on.
        If Me._IsInternal Then Exit Sub
        RaiseEvent QuavitoMarkingChanged(Me, e)
    End Sub
End Class
