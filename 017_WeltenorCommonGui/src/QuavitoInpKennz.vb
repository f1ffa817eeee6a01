''' <summary>Eingabecontrol für Kfz-Kennzeichen.</summary>
Public Class QuavitoInpKennz

    'Echtzeitprüfung
    ''' <summary>Erlaubte Zeichen.</summary>
    Private Const cALLOWED = "abcdefghijklmnopqrstuvwxyzäöüABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜ?"

    ''' <summary>Wahr, wenn sich ein Text gerade intern ändert.</summary>
    Private _IsInternal As Boolean = False

    ''' <summary>
    ''' Builds the child fields; the plate is shown and entered in three parts: district, letters
    ''' and number.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raised only for edits made by the user. Programmatic changes set _IsInternal and stay
    ''' silent.
    ''' </summary>
    Public Event QuavitoDataChangedEvent As EventHandler

    Private Sub ThisControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Zentrieren
        Dim TopKante As Integer
        Me.BackColor = Color.White
        Try
            ' Centres the three fields vertically in the control, using integer division.
            TopKante = (Me.ClientRectangle.Height - Me.txtKrs.Height) \ 2
            Me.txtKrs.Top = TopKante
            Me.txtB.Top = TopKante
            Me.txtZ.Top = TopKante
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ThisControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'Rechteck und Label links, Strich mittels y=h/2-1.
        Dim rctClnt As Rectangle
        Dim y As Integer
        Dim xL As Integer, xR As Integer
        Try
            'Rechteck
            rctClnt = Me.ClientRectangle
            ' Insets the frame by 5 pixels on every side so the 2-pixel pen is not clipped at the
            ' edge.
            rctClnt.X += 5
            rctClnt.Y += 5
            rctClnt.Height -= 10
            rctClnt.Width -= 10
            Using penRahmen As New Pen(Color.Black, 2)
                e.Graphics.DrawRectangle(penRahmen, rctClnt)
            End Using

            'Strich
            y = Me.ClientRectangle.Height \ 2 - 1
            xL = Me.txtKrs.ClientRectangle.Right + 12
            xR = txtB.Left - 12
            Using penStrich As New Pen(Color.Black, 3)
                e.Graphics.DrawLine(penStrich, xL, y, xR, y)
            End Using

            'D-Label
            Label2.Top = rctClnt.Y + 1
            Label2.Left = rctClnt.X + 1
            Label2.Height = rctClnt.Height - 2
        Catch ex As Exception
        End Try
    End Sub

    Public Function QuavitoIsTmpKennz() As Boolean
        ' A "?" marks a temporary plate. It can be typed, and txtB_Validated inserts "??" into an
        ' empty letters field.
        Return Me.QuavitoKennz.IndexOf("?") > -1
    End Function

    ''' <summary>Gibt den Wert des Kennzeichens zurück bzw. setzt diesen.</summary>
    Public Property QuavitoKennz As String
        'Gibt das Kennzeichen aus.
        Get
            ' Output format is "KRS - B Z", which the setter reads back. The number comes from
            ' txtZ.Value, not from its text.
            Return _
                Me.txtKrs.Text.ToUpper & " - " & _
                Me.txtB.Text.ToUpper & " " & _
                Me.txtZ.Value.ToString
        End Get

        'Setzt das Kennzeichen. Fester Trenner zwischen Kreis und Buchstaben:  -
        Set(ByVal Value As String)
            Dim ary() As String
            Dim nTeile As Integer
            Dim i As Integer
            Try
                ' Suppresses the change event while fields are filled from code, and stops
                ' txtB_Validated from inserting "??".
                _IsInternal = True
                ' Prefixing String.Empty turns Nothing into an empty string, so Trim cannot fail
                ' on a null value.
                Value = (String.Empty & Value).Trim

                'Teilen
                ary = Value.Split(" "c)
                Me.txtKrs.Text = String.Empty
                Me.txtB.Text = String.Empty
                Me.txtZ.Value = 1

                'Weitergabe
                nTeile = 0
                ' Counts non-empty parts. A "-" always forces the count to 2, so the next part
                ' goes to the letters field. Example: "B - AB 123" gives B / AB / 123. Without the
                ' dash, "B AB 123" drops "AB" and puts "123" into txtZ. A numeric third part goes
                ' to the number field. Parts after the fourth are ignored.
                For i = ary.GetLowerBound(0) To ary.GetUpperBound(0)
                    If Not String.IsNullOrEmpty(ary(i).Trim) Then
                        nTeile += 1
                        If ary(i).Equals("-") Then nTeile = 2
                        Select Case nTeile
                            Case 1
                                Me.txtKrs.Text = ary(i).ToUpper
                            Case 2 'erwartet "-" daher übergehen
                            Case 3
                                If IsNumeric(ary(i)) Then
                                    Me.txtZ.Text = ary(i)
                                    nTeile = 4
                                Else
                                    Me.txtB.Text = ary(i).ToUpper
                                End If
                            Case 4
                                Me.txtZ.Text = ary(i)
                        End Select
                    End If
                Next

                'Okay
                _IsInternal = False
            Catch ex As Exception
                'Alles löschen
                _IsInternal = False
                Me.txtKrs.Text = String.Empty
                Me.txtB.Text = String.Empty
                Me.txtZ.Value = 1
            End Try
        End Set
    End Property

    ''' <summary>Setzt den Wert für den Kreisteil.</summary>
    ''' <remarks>Ändert an den anderen Inhalte nichts.</remarks>
    Public WriteOnly Property QuavitoKreis As String
        Set(ByVal Value As String)
            _IsInternal = True
            ' Changes only the district field. No change event is raised, and the text is not
            ' uppercased here.
            Me.txtKrs.Text = (String.Empty & Value).Trim
            _IsInternal = False
        End Set
    End Property

    ''' <summary>Löscht alle Eingabefelder.</summary>
    Public Sub QuavitoClear()
        Try
            _IsInternal = True
            'Leeren
            Me.txtKrs.Text = String.Empty
            Me.txtB.Text = String.Empty
            Me.txtZ.Value = 1
            _IsInternal = False
        Catch ex As Exception
        End Try
        ' Reset again so that an exception in the block above cannot leave change events
        ' suppressed.
        _IsInternal = False
    End Sub

    ''' <summary>Hervorhebung und Fokus.</summary>
    Private Sub txtInp_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKrs.Enter, txtB.Enter, txtZ.Enter
        DirectCast(sender, TextBox).BorderStyle = BorderStyle.FixedSingle
        'Hervorhebung verwalten
        Select Case True
            Case sender.Equals(Me.txtB)
                Me.txtKrs.BorderStyle = BorderStyle.None
                Me.txtZ.BorderStyle = BorderStyle.None
            Case sender.Equals(Me.txtKrs)
                Me.txtB.BorderStyle = BorderStyle.None
                Me.txtZ.BorderStyle = BorderStyle.None
            Case sender.Equals(Me.txtZ)
                Me.txtKrs.BorderStyle = BorderStyle.None
                Me.txtB.BorderStyle = BorderStyle.None
        End Select

        'Fokus beibehalten
        DirectCast(sender, TextBox).Focus()
    End Sub

    ''' <summary>Zeichenprüfung.</summary>
    Private Sub txtB_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtKrs.KeyPress, txtB.KeyPress
        'Wenn erlaubtes Zeichen, dann in Großbuchstaben umwandeln
        If cALLOWED.IndexOf(e.KeyChar) > -1 Then
            ' Letters and "?" pass through uppercased. Backspace passes unchanged, and every other
            ' key is swallowed.
            e.KeyChar = Char.ToUpper(e.KeyChar)
        ElseIf e.KeyChar = vbBack.ToCharArray()(0) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>Maskenwert hat sich geändert.</summary>
    Private Sub TextBoxes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKrs.TextChanged, txtB.TextChanged, txtZ.TextChanged
        ' Fires once for each field whose text changes, so a single user edit can raise the event
        ' several times.
        If Not _IsInternal Then RaiseEvent QuavitoDataChangedEvent(Me, e)
    End Sub

    ''' <summary>Leeres Feld beim Verlassen wird mit zwei Fragezeichen besetzt.</summary>
    Private Sub txtB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtB.Validated
        If String.IsNullOrEmpty(Me.txtB.Text) Then
            If Not _IsInternal Then Me.txtB.Text = "??"
        End If
    End Sub

End Class
