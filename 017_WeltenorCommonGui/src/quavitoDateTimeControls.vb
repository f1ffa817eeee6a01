''' <summary>
''' Two TextBox controls for typing a date and a time of day. Keystrokes are filtered as they are
''' typed: separator characters are rewritten and other characters are blocked. CheckValue runs when
''' Enter is pressed, when Tab is pressed and when the control validates. It rewrites the text into
''' a normalized form. If the text is rejected, it shows a message box (when ShowWarning is set) and
''' focus stays in the box. On a successful Enter, the optional QuavitoEnterPressed event is raised
''' before focus moves on. Both boxes override any outside BackColor change, except for the hover
''' colour set in MouseEnter.
''' </summary>
Public Class ccQuavitoTextBoxDate

    Inherits TextBox

#Region "local variables"

    ''' <summary>
    ''' Characters the date box lets through as typed: digits, "." as the only stored separator, and
    ''' "+"/"-" for day offsets from today.
    ''' </summary>
    Const cALLOWED As String = "0123456789.-+"

    ''' <summary>
    ''' Set while the control changes its own BackColor, so Internal_BackColorChanged does not undo
    ''' that change.
    ''' </summary>
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Set by an Enter KeyDown so that the KeyPress which follows for the same key is swallowed and
    ''' no carriage-return character reaches the text.
    ''' </summary>
    Private _KeyHandled As Boolean = False

    ''' <summary>
    ''' Set when CheckValue throws or when Validating fails. While it is set, Enter and Tab do not
    ''' raise QuavitoEnterPressed and Enter does not move focus.
    ''' </summary>
    Private _InternalAbbord As Boolean = False
    Private _FireEnterEvent As Boolean = False
    Private _ShowWarning As Boolean = True
    Private _IgnoreWrongInp As Boolean = False
    Private _HandleTabInternal As Boolean = False


    Private _Format As String = "dd/MM/yyyy"
    ''' <summary>
    ''' Taken once, when the control is constructed. CheckValue uses it as the year for partial
    ''' dates only while it lies between the years of MinimumDate and MaximumDate; otherwise the
    ''' current year is used.
    ''' </summary>
    Private _WorkYear As Integer = Now.Year
    Private _MaxDate As Date = #1/1/2100#
    Private _MinDate As Date = #1/1/2000#
    ''' <summary>
    ''' Date that Value returns for text that cannot be parsed. Assigning it to Value clears the
    ''' box, or shows MinimumDate when AllowEmpty is off.
    ''' </summary>
    Private _EmptDte As Date = #1/1/1900#
    Private _AllowEmpty As Boolean = True
    Private _EmptyIsNow As Boolean = True


#End Region


#Region "class events"

    ''' <summary>
    ''' Raised on a successful Enter or Tab when FireEnterEvent is set. On Enter, a handler that
    ''' sets e.Handled stops the automatic move to the next control.
    ''' </summary>
    Public Event QuavitoEnterPressed As QuavitoCcCtrlKeyEventHandler

#End Region

#Region "Constructor"

    Public Sub New()
        Me.TextAlign = HorizontalAlignment.Left
        Me.BorderStyle = BorderStyle.FixedSingle
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
        Me.FontHeight = 10
    End Sub

#End Region


#Region "Class Properties"

    Public Property FireEnterEvent() As Boolean
        Get
            Return _FireEnterEvent
        End Get
        Set(ByVal value As Boolean)
            _FireEnterEvent = value
        End Set
    End Property

    Public Property ShowWarning() As Boolean
        Get
            Return _ShowWarning
        End Get
        Set(ByVal value As Boolean)
            _ShowWarning = value
        End Set
    End Property

    Public Property IgnoreInpErrors() As Boolean
        Get
            Return _IgnoreWrongInp
        End Get
        Set(ByVal value As Boolean)
            _IgnoreWrongInp = value
        End Set
    End Property

    Public Property HandleTabInternal() As Boolean
        Get
            Return _HandleTabInternal
        End Get
        Set(ByVal value As Boolean)
            _HandleTabInternal = value
        End Set
    End Property

    ''' <summary>
    ''' True for text that is empty or only whitespace. Any exception while reading the text also
    ''' counts as empty.
    ''' </summary>
    Public ReadOnly Property ValueEmpty() As Boolean
        Get
            Dim ret As Boolean
            Try
                ret = String.IsNullOrEmpty(Me.Text.Trim())
            Catch ex As Exception
                ret = True
            End Try
            Return ret
        End Get
    End Property


    ''' <summary>
    ''' The minimum and maximum are swapped by SortMinMax whenever they cross, so reading back may
    ''' return the other bound. For example, setting MinimumDate to 1/1/2200 while MaximumDate is
    ''' 1/1/2100 gives a minimum of 2100 and a maximum of 2200.
    ''' </summary>
    Public Property MinimumDate() As DateTime
        Get
            Return _MinDate
        End Get
        Set(ByVal value As DateTime)
            _MinDate = value
            SortMinMax()
        End Set
    End Property


    Public Property MaximumDate() As DateTime
        Get
            Return _MaxDate
        End Get
        Set(ByVal value As DateTime)
            _MaxDate = value
            SortMinMax()
        End Set
    End Property

    Public Property WorkYear() As Integer
        Get
            Return _WorkYear
        End Get
        Set(ByVal value As Integer)
            _WorkYear = value
        End Set
    End Property

    ''' <summary>
    ''' Sentinel that the Value getter and setter treat as "no date".
    ''' </summary>
    Public Property EmptyDate() As DateTime
        Get
            Return _EmptDte
        End Get
        Set(ByVal value As DateTime)
            _EmptDte = value
        End Set
    End Property

    Public Property AllowEmpty() As Boolean
        Get
            Return _AllowEmpty
        End Get
        Set(ByVal value As Boolean)
            _AllowEmpty = value
        End Set
    End Property

    Public Property EmptyIsNow() As Boolean
        Get
            Return _EmptyIsNow
        End Get
        Set(ByVal value As Boolean)
            _EmptyIsNow = value
        End Set
    End Property

    Public Property Format() As String
        Get
            Return _Format
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns a Nothing assignment into an empty string.
            _Format = String.Empty & value
        End Set
    End Property


    ''' <summary>
    ''' The getter parses the current text with DateTime.TryParse under the current culture. The
    ''' setter keeps dates inside MinimumDate..MaximumDate; any other date, or a formatting failure,
    ''' shows MinimumDate instead.
    ''' </summary>
    Public Property Value() As Date
        Get
            Dim testDate As DateTime
            If (Not DateTime.TryParse(Me.Text, testDate)) Then
                Return _EmptDte
            Else
                Return testDate
            End If
        End Get
        Set(ByVal Datum As Date)
            Try
                ' Exact match with EmptyDate is checked first, so the sentinel is never
                ' range-checked or formatted as a real date.
                If (Date.Compare(Datum, _EmptDte) = 0) Then
                    If (_AllowEmpty) Then
                        Me.Text = String.Empty
                    Else
                        Me.Text = _MinDate.ToString(_Format)
                    End If
                ElseIf ((Date.Compare(Datum, _MinDate)) >= 0 And (Date.Compare(Datum, _MaxDate) <= 0)) Then
                    Me.Text = Datum.ToString(_Format)
                Else
                    Me.Text = _MinDate.ToString(_Format)
                End If
            Catch ex As Exception
                Me.Text = _MinDate.ToString(_Format)
            End Try
        End Set
    End Property


#End Region


#Region "Local events Control"

    ''' <summary>
    ''' Enter and Tab both run CheckValue. A failed check sets e.Handled to True, which swallows the
    ''' key, and CheckValue has already shown its warning.
    ''' </summary>
    Private Sub ccQuavitoTextBoxDate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If (CheckValue()) Then
                    ' CheckValue clears _InternalAbbord whenever it gets past the IgnoreInpErrors
                    ' test, so after a True result this flag can only still be set when that early
                    ' return was taken.
                    If (Not _InternalAbbord) Then
                        If (_FireEnterEvent) Then RaiseEvent QuavitoEnterPressed(Me, e)
                        If (Not e.Handled) Then
                            ' Moving on to the next control is done by sending Tab. It only
                            ' happens when no QuavitoEnterPressed handler set e.Handled.
                            System.Windows.Forms.SendKeys.Send("{TAB}")
                            e.Handled = True
                        End If
                    End If
                Else
                    e.Handled = True
                End If
                ' Set for both outcomes of Enter, so the KeyPress that follows always discards the
                ' Enter character.
                _KeyHandled = True
            ' Tab only arrives here when IsInputKey reports it as an input key, which happens when
            ' HandleTabInternal is set.
            Case Keys.Tab
                If (CheckValue()) Then
                    If (Not _InternalAbbord) Then
                        If (_FireEnterEvent) Then RaiseEvent QuavitoEnterPressed(Me, e)
                    End If
                Else
                    e.Handled = True
                End If
            Case Else
                _KeyHandled = False
        End Select
    End Sub

    ''' <summary>
    ''' Digits, ".", "+" and "-" pass unchanged. The listed punctuation is turned into ".", so "3/4"
    ''' becomes "3.4". Backspace passes, and every other character, Tab included, is dropped.
    ''' </summary>
    Private Sub ccQuavitoTextBoxDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If (_KeyHandled) Then
            _KeyHandled = False
            e.Handled = True
        ElseIf (cALLOWED.IndexOf(e.KeyChar) > -1) Then
            'handled by the textbox
        Else
            Select Case e.KeyChar
                Case ";", ",", "/", "\", "#", ":"
                    e.KeyChar = "."
                    e.Handled = False
                Case vbBack.ToCharArray()(0)
                    e.Handled = False
                Case Else
                    e.Handled = True
            End Select
        End If
    End Sub

#End Region

#Region "Local Events Form"

    ''' <summary>
    ''' Claiming Tab as an input key keeps the form from moving focus on its own, so the KeyDown
    ''' handler sees Tab and can check the value first.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If (_HandleTabInternal And keyData = Keys.Tab) Then
            Return True
        Else
            Return MyBase.IsInputKey(keyData)
        End If
    End Function

    ''' <summary>
    ''' A failed check cancels validation and puts focus back in the box. Because the Reset argument
    ''' is False, _InternalAbbord stays set until CheckValue runs again.
    ''' </summary>
    Private Sub ccQuavitoTextBoxDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        If (Not CheckValue()) Then
            e.Cancel = True
            _InternalAbbord = True
            ReturnToSender(False)
        End If
    End Sub

#End Region

#Region "Local functions"

    ''' <summary>
    ''' Keeps the invariant MinimumDate &lt;= MaximumDate by exchanging the two fields when they
    ''' cross.
    ''' </summary>
    Private Sub SortMinMax()
        If (Date.Compare(_MinDate, _MaxDate) > 0) Then
            Dim dummy As Date = _MinDate
            _MinDate = _MaxDate
            _MaxDate = dummy
        End If
    End Sub

    ''' <summary>
    ''' Refocuses and selects the control only while _InternalAbbord is set. Passing True would also
    ''' clear the flag.
    ''' </summary>
    Private Sub ReturnToSender(ByVal Reset As Boolean)
        If (_InternalAbbord) Then
            Me.Focus()
            Me.Select()
            If (Reset) Then _InternalAbbord = False
        End If
    End Sub

    ''' <summary>
    ''' Interprets the typed text, writes the result back in Format, and returns False when the
    ''' input is rejected. IgnoreInpErrors makes it return True without looking at the text or
    ''' touching _InternalAbbord. The typed date is not compared with MinimumDate or MaximumDate;
    ''' those bounds only decide which year is filled in.
    ''' </summary>
    Private Function CheckValue() As Boolean
        Dim OK As Boolean = True
        If (_IgnoreWrongInp) Then Return True
        Try
            _InternalAbbord = False
            Dim WYear As Integer
            ' Example: with MinimumDate 1/1/2000, MaximumDate 1/1/2100 and WorkYear 2150, the year
            ' 2150 is out of range, so partial dates get the current year.
            If (_WorkYear >= _MinDate.Year And _WorkYear <= _MaxDate.Year) Then
                WYear = _WorkYear
            Else
                WYear = Now.Year
            End If

            If (Not String.IsNullOrEmpty(Me.Text.Trim())) Then
                Dim AllowedSeparators As String = Me.Text.Trim()
                Dim elems() As String
                Try
                    elems = AllowedSeparators.Split(".".ToCharArray)
                Catch ex As Exception
                    elems = {}
                End Try
                ' Fewer than two "." means a day-only entry, an offset or a short date. Three or
                ' more parts are handled as a full date in the Else branch.
                If (elems.Count < 3) Then
                    Dim dummy = Me.Text.Trim()
                    Dim day As Integer = 0
                    ' A lone "+" or "-" means tomorrow or yesterday. "+3" and "-5" parse as
                    ' integers and are later taken as offsets from today because of their leading
                    ' sign.
                    If (dummy = "+") Then
                        day = 1
                    ElseIf (dummy = "-") Then
                        day = -1
                    ElseIf (Not Integer.TryParse(Me.Text, day)) Then
                        day = 0
                    End If

                    ' A day of 0 covers text that is not an integer, such as "3.4", and also a
                    ' literal "0". Such text is parsed as a date and then placed in the work year.
                    If (day = 0) Then
                        Dim dteTest2 As Date
                        If (Not Date.TryParse(Me.Text, dteTest2)) Then
                            If (_ShowWarning) Then MsgBox("Bitte ein gültiges Datum eingeben", MsgBoxStyle.Information, "Hinweis zur Dateneingabe")
                            OK = False
                        Else
                            ' Replacing the year can throw, for example for 29 February in a
                            ' non-leap work year. That case ends in the Catch block as a rejected
                            ' entry.
                            dteTest2 = New Date(WYear, dteTest2.Month, dteTest2.Day)
                            Me.Text = dteTest2.ToString(_Format)
                        End If
                    Else
                        Dim newDate As Date
                        If (dummy.StartsWith("+") Or dummy.StartsWith("-")) Then
                            newDate = Now.Date.AddDays(day)
                        Else
                            ' An unsigned number is a day of the current month in the work year.
                            ' For example, "15" in March with work year 2024 gives 15/03/2024. A
                            ' day that month does not have, such as "45", throws and is rejected.
                            newDate = New Date(WYear, Now.Month, day)
                        End If
                        Me.Text = newDate.ToString(_Format)
                    End If
                Else
                    Dim dteTest As Date
                    If (Not Date.TryParse(Me.Text, dteTest)) Then
                        If (_ShowWarning) Then MsgBox("Bitte ein gültiges Datum eingeben", MsgBoxStyle.Information, "Hinweis zur Dateneingabe")
                        OK = False
                    Else
                        ' A full date keeps its year when that year equals the work year or the
                        ' current year. Otherwise the year is replaced. For example, with work
                        ' year 2023 in 2024, "1.3.2019" becomes 01/03/2023, while "1.3.2024" stays
                        ' as typed.
                        If (_WorkYear > 0) Then
                            If (Not dteTest.Year = WYear) Then
                                If (Not dteTest.Year = Now.Year) Then
                                    dteTest = New Date(WYear, dteTest.Month, dteTest.Day)
                                End If
                            End If
                        End If

                        Me.Text = dteTest.ToString(_Format)
                    End If
                End If
            Else 'IstNix
                ' Empty text is rejected when AllowEmpty is off. Otherwise it becomes the current
                ' date or stays empty, depending on EmptyIsNow.
                If (Not _AllowEmpty) Then
                    If (_ShowWarning) Then MsgBox("Leere Eingaben sind hier nicht erlaubt." & vbNewLine & "Bitte ein gültiges Datum eingeben", MsgBoxStyle.Information, "Hinweis zur Dateneingabe")
                    OK = False
                Else
                    If (_EmptyIsNow) Then
                        Me.Text = Now.ToString(_Format)
                    Else
                        Me.Text = ""
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception inside the check, such as an impossible day or month for the work
            ' year, counts as a rejection and also sets _InternalAbbord.
            If (_ShowWarning) Then MsgBox("Bitte ein gültiges Datum eingeben", MsgBoxStyle.Information, "Hinweis zur Dateneingabe")
            _InternalAbbord = True
            OK = False
        Finally
            CheckValue = OK
        End Try
    End Function

#End Region

#Region "Local Events"

    ''' <summary>
    ''' The hover colour sticks only because _IsInternal is set around the assignment, so the
    ''' BackColorChanged handler lets it through.
    ''' </summary>
    Private Sub Internal_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        _IsInternal = True
        Me.BackColor = quavitoGuiColors.CtrlItemListLineDark
        _IsInternal = False
    End Sub

    ''' <summary>
    ''' Restoring the input colour also fires BackColorChanged, which assigns the same colour again.
    ''' </summary>
    Private Sub Internal_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
    End Sub

    ''' <summary>
    ''' Any BackColor change made outside this control's own guarded assignments is reverted to the
    ''' input colour. The flag stops the reverting assignment from recursing into this handler.
    ''' </summary>
    Private Sub Internal_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        If (Not _IsInternal) Then
            Try
                _IsInternal = True
                Me.BackColor = quavitoGuiColors.CtrlBckgdInp
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub


#End Region

End Class

''' <summary>
''' Time-of-day counterpart of the date box. It accepts hh:mm or hh:mm:ss depending on WithSeconds,
''' and it caps values at MaximumValue.
''' </summary>
Public Class ccQuavitoTextBoxTime

    Inherits TextBox

#Region "local variables"

    ''' <summary>
    ''' Only digits pass unchanged. Separators are mapped to ":" in KeyPress, subject to how many
    ''' colons the text already holds.
    ''' </summary>
    Const cALLOWED As String = "0123456789"

    Private _IsInternal As Boolean = False
    Private _KeyHandled As Boolean = False

    Private _InternalAbbord As Boolean = False
    Private _FireEnterEvent As Boolean = False
    Private _ShowWarning As Boolean = True
    Private _IgnoreWrongInp As Boolean = False
    Private _HandleTabInternal As Boolean = False

    Private _Format As String = "dd/MM/yyyy"
    Private _WorkYear As Integer = -1
    Private _AllowEmpty As Boolean = True
    Private _EmptyIsNow As Boolean = False

    ''' <summary>
    ''' Chooses between hh:mm:ss and hh:mm both in TimeSpanToString and in how many ":" KeyPress
    ''' allows.
    ''' </summary>
    Private _WithSeconds As Boolean = True

    ''' <summary>
    ''' Upper bound for Value and CheckValue. The MaximumValue setter never lets it exceed 23:59:59.
    ''' </summary>
    Private _MaxValue As TimeSpan = New TimeSpan(23, 59, 59)

#End Region

#Region "class events"

    Public Event QuavitoEnterPressed As QuavitoCcCtrlKeyEventHandler

#End Region


#Region "Class Properties"

    Public Property FireEnterEvent() As Boolean
        Get
            Return _FireEnterEvent
        End Get
        Set(ByVal value As Boolean)
            _FireEnterEvent = value
        End Set
    End Property

    Public Property HandleTabInternal() As Boolean
        Get
            Return _HandleTabInternal
        End Get
        Set(ByVal value As Boolean)
            _HandleTabInternal = value
        End Set
    End Property


    Public Property ShowWarning() As Boolean
        Get
            Return _ShowWarning
        End Get
        Set(ByVal value As Boolean)
            _ShowWarning = value
        End Set
    End Property

    Public Property IgnoreInpErrors() As Boolean
        Get
            Return _IgnoreWrongInp
        End Get
        Set(ByVal value As Boolean)
            _IgnoreWrongInp = value
        End Set
    End Property

    Public Property IsEmpty() As Boolean
        Get
            Dim ret As Boolean
            Try
                ret = String.IsNullOrEmpty(Me.Text.Trim())
            Catch ex As Exception
                ret = True
            End Try
            Return ret
        End Get
        Set(value As Boolean)
            ' Assigning True clears the text only when AllowEmpty is set. Assigning False has no
            ' effect.
            If (value And _AllowEmpty) Then Me.Text = String.Empty
        End Set
    End Property

    Public Property MaximumValue() As TimeSpan
        Get
            Return _MaxValue
        End Get
        Set(ByVal value As TimeSpan)
            If (value > New TimeSpan(23, 59, 59)) Then
                value = New TimeSpan(23, 59, 59)
            End If
            _MaxValue = value
        End Set
    End Property


    Public Property AllowEmpty() As Boolean
        Get
            Return _AllowEmpty
        End Get
        Set(ByVal value As Boolean)
            _AllowEmpty = value
        End Set
    End Property

    Public Property EmptyIsNow() As Boolean
        Get
            Return _EmptyIsNow
        End Get
        Set(ByVal value As Boolean)
            _EmptyIsNow = value
        End Set
    End Property


    Public Property WithSeconds() As Boolean
        Get
            Return _WithSeconds
        End Get
        Set(ByVal value As Boolean)
            _WithSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns a zero TimeSpan for text that does not parse. The setter caps the value
    ''' at MaximumValue and shows anything below one second as empty when AllowEmpty is on. For
    ''' example, 00:00:00.5 becomes "".
    ''' </summary>
    Public Property Value() As TimeSpan
        Get
            Dim Zeit As TimeSpan
            If (Not TimeSpan.TryParse(Me.Text, Zeit)) Then
                Return New TimeSpan
            Else
                Return Zeit
            End If
        End Get
        Set(ByVal value As TimeSpan)
            Try
                If (value > _MaxValue) Then value = _MaxValue
                If (_AllowEmpty And value.TotalSeconds < 1) Then
                    Me.Text = String.Empty
                Else
                    Me.Text = TimeSpanToString(value)
                End If
            Catch ex As Exception
                Me.Text = TimeSpanToString(New TimeSpan)
            End Try
        End Set
    End Property

#End Region


#Region "Local Events control"

    ''' <summary>
    ''' Same Enter/Tab flow as the date box: a failed check swallows the key, and Enter afterwards
    ''' always suppresses its KeyPress.
    ''' </summary>
    Private Sub ccQuavitoTextBoxTime_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If (CheckValue()) Then
                    If (Not _InternalAbbord) Then
                        If (_FireEnterEvent) Then RaiseEvent QuavitoEnterPressed(Me, e)
                        If (Not e.Handled) Then
                            System.Windows.Forms.SendKeys.Send("{TAB}")
                            e.Handled = True
                        End If
                    End If
                Else
                    e.Handled = True
                End If
                _KeyHandled = True
            Case Keys.Tab
                If (CheckValue()) Then
                    If (Not _InternalAbbord) Then
                        If (_FireEnterEvent) Then RaiseEvent QuavitoEnterPressed(Me, e)
                    End If
                Else
                    e.Handled = True
                End If
            Case Else
                _KeyHandled = False
        End Select
    End Sub

    Private Sub ccQuavitoTextBoxTime_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If (_KeyHandled) Then
            _KeyHandled = False
            e.Handled = True
        ElseIf (cALLOWED.IndexOf(e.KeyChar) > -1) Then
            'handled by the textbox
        Else
            Select Case e.KeyChar
                ' Any separator, "." included, becomes ":" while the text holds no colon yet. A
                ' second colon is allowed only with WithSeconds, and a third is never allowed.
                ' Colons are counted over the whole text, including any selected part about to be
                ' replaced.
                Case ";", ",", "/", "\", "#", ":", "."
                    Dim cnt = CountSperators()    'Trennzeichen anzahl zählen
                    Select Case cnt
                        ' A negative count is CountSperators' error signal, so the character is
                        ' blocked.
                        Case Is < 0
                            e.Handled = True
                        Case 0
                            e.KeyChar = ":"
                            e.Handled = False
                        Case 1
                            If (_WithSeconds) Then
                                e.KeyChar = ":"
                                e.Handled = False
                            Else
                                e.Handled = True
                            End If
                        Case Else
                            e.Handled = True
                    End Select
                Case vbBack.ToCharArray()(0)
                    e.Handled = False
                Case Else
                    e.Handled = True
            End Select
        End If
    End Sub


    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If (_HandleTabInternal And keyData = Keys.Tab) Then
            Return True
        Else
            Return MyBase.IsInputKey(keyData)
        End If
    End Function


    Private Sub ccQuavitoTextBoxTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        If (Not CheckValue()) Then
            e.Cancel = True
            _InternalAbbord = True
            ReturnToSender(False)
        End If
    End Sub

#End Region

#Region "Local functions"

    Private Sub ReturnToSender(ByVal Reset As Boolean)
        If (_InternalAbbord) Then
            Me.Focus()
            Me.Select()
            If (Reset) Then _InternalAbbord = False
        End If
    End Sub

    ''' <summary>
    ''' For a non-negative span under one day, TimeSpan.ToString starts with "hh:mm:ss", so 9:05:30
    ''' becomes "09:05:30", or "09:05" without seconds. If the string is too short to cut, an empty
    ''' string is returned, which CheckValue treats as invalid.
    ''' </summary>
    Private Function TimeSpanToString(ByVal TimeSp As TimeSpan) As String
        Try
            Dim newTime As String = TimeSp.ToString()
            If (_WithSeconds) Then
                newTime = newTime.Substring(0, 8)
            Else
                newTime = newTime.Substring(0, 5)
            End If
            Return newTime
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Counts ":" characters in the current text. Returns -1 if reading the text throws.
    ''' </summary>
    Private Function CountSperators() As Integer
        Try
            Dim ret As Integer = 0
            For pos = 0 To Me.Text.Length - 1
                If (Me.Text.Substring(pos, 1).Equals(":")) Then ret += 1
            Next
            Return ret
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Parses the text with TimeSpan.Parse, rewrites it through TimeSpanToString and enforces
    ''' MaximumValue. A parse exception is caught, warned about and sets _InternalAbbord.
    ''' IgnoreInpErrors skips everything and returns True.
    ''' </summary>
    Private Function CheckValue() As Boolean
        Dim OK As Boolean = True
        If (_IgnoreWrongInp) Then Return True
        Try
            _InternalAbbord = False
            Dim dummy = Me.Text.Trim()
            If (String.IsNullOrEmpty(dummy)) Then
                If (_AllowEmpty) Then
                    If (_EmptyIsNow) Then
                        ' With EmptyIsNow, empty text becomes the current time of day, capped at
                        ' MaximumValue. For example, at 19:00 with a maximum of 18:00 it shows
                        ' 18:00:00.
                        If (Now.TimeOfDay > _MaxValue) Then
                            Me.Text = TimeSpanToString(_MaxValue)
                        Else
                            Me.Text = TimeSpanToString(Now.TimeOfDay)
                        End If
                    Else
                        Me.Text = String.Empty
                    End If
                Else
                    If (_ShowWarning) Then MsgBox("Leere Zeitangaben sind hier nicht gestattet!" & vbNewLine & "Bitte geben Sie eine gültige Zeitangabe ein ...", MsgBoxStyle.Information, "Hinweis zur Dateneingabe")
                    OK = False
                End If
            Else
                ' Normalizes the input. For example, "7:5" parses to 07:05:00 and is shown as
                ' "07:05:00", or as "07:05" when seconds are off.
                dummy = TimeSpanToString(TimeSpan.Parse(dummy))
                If (String.IsNullOrEmpty(dummy)) Then
                    If (_ShowWarning) Then MsgBox("Die Zeitangabe ist nicht korrekt!" & vbNewLine & "Bitte geben Sie eine gültige Zeitangabe ein ...", MsgBoxStyle.Information, "Hinweis zur Dateneingabe")
                    OK = False
                ElseIf (TimeSpan.Parse(dummy) > _MaxValue) Then
                    ' The normalized text is still written back even though the check fails. For
                    ' example, "19:30" with a maximum of 18:00 shows "19:30:00", returns False,
                    ' and Validating then keeps focus in the box.
                    If (_ShowWarning) Then MsgBox("Bitte geben Sie einen Wert zwischen " & vbNewLine & vbNewLine _
                                                  & vbTab & "0:0[:0]" & vbNewLine & vbNewLine _
                                                  & "und" & vbNewLine & vbNewLine & vbTab _
                                                  & _MaxValue.ToString() & vbNewLine & vbNewLine _
                                                  & "ein!", MsgBoxStyle.Exclamation, "Eingabe außerhalb des zulässigen Bereiches")
                    Me.Text = dummy
                    OK = False
                Else
                    Me.Text = dummy
                End If
            End If
            CheckValue = OK
        Catch ex As Exception
            If (_ShowWarning) Then MsgBox("Die Zeitangabe ist nicht korrekt!" & vbNewLine & "Bitte geben Sie eine gültige Zeitangabe ein ...", MsgBoxStyle.Information, "Hinweis zur Dateneingabe")
            _InternalAbbord = True
            CheckValue = False
        End Try
    End Function

#End Region

#Region "Local Events"

    Private Sub Internal_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        _IsInternal = True
        Me.BackColor = quavitoGuiColors.CtrlItemListLineDark
        _IsInternal = False
    End Sub

    Private Sub Internal_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
    End Sub

    ''' <summary>
    ''' Reverts any outside BackColor change to the input colour. The _IsInternal guard stops the
    ''' handler's own assignment, and the MouseEnter hover colour, from being reverted.
    ''' </summary>
    Private Sub Internal_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        If (Not _IsInternal) Then
            Try
                _IsInternal = True
                Me.BackColor = quavitoGuiColors.CtrlBckgdInp
            Catch ex As Exception
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub

#End Region

#Region "Constructor"

    Sub New()
        Me.TextAlign = HorizontalAlignment.Left
        Me.BorderStyle = BorderStyle.FixedSingle
        Me.BackColor = quavitoGuiColors.CtrlBckgdInp
        Me.FontHeight = 10
    End Sub

#End Region

End Class
