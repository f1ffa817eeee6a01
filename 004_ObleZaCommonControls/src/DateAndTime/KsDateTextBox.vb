' A Windows Forms TextBox that holds one Date between MinValue and MaxValue and shows it using
' FormatString. Typed text goes through the Text setter into StringToVal, which accepts anything
' Date.TryParse reads plus short digit forms. The Value setter pulls a date into range and hands
' it to ValueCheck, which enforces the range and writes the display text. A shared empty flag
' marks a cleared value, backed by today, MaxValue or MinValue according to EmptyIsToday and
' EmptyIsMaxVal. Key handling filters typed characters and raises NextControl for the configured
' forward and backward keys.
Imports ObleZa.Common.Controls.Interfaces.IKsControlHandler

Namespace DateAndTime
<System.Drawing.ToolboxBitmap(GetType(KsDateTextBox), "KsNumDecTextBox.bmp")> Partial Public Class KsDateTextBox
    Inherits System.Windows.Forms.TextBox
    Implements IKsControlHandler
    ''' <summary>
    ''' Keys that move focus forward (_NextKey) or backward (_PrevKey); OnKeyDown checks them, and
    ''' the property setters replace Nothing with defaults.
    ''' </summary>
    Private _NextKey() As Keys
    Private _PrevKey() As Keys
    ''' <summary>
    ''' Character that OnKeyPress puts in place of comma, period, slash, backslash and colon.
    ''' </summary>
    Private _CharDateSep As Char
    Private _CharMilSep As Char
    Private _IntDecStell As Int32
    Private _dteMaxVal As Date
    Private _dteMinVal As Date
    ''' <summary>
    ''' Stored date, kept without a time part. While the control is empty it still holds the
    ''' fallback date (today, MinValue or MaxValue).
    ''' </summary>
    Private _DteValue As Date
    Private _BooEmptyIsToday As Boolean
    Private _BooFollowZeros As Boolean
    Private _BooShowFormat As Boolean
    Private _StrCtrlID As String
    Private _EnmTabState As KsCtrlTabStates
    Private _StrFormat As String
    Private _BooEmptyIsMax As Boolean
    ''' <summary>
    ''' Empty flag set and cleared by Value, Text, ValueIsEmpty and StringToVal. While it is set,
    ''' ValueCheck shows a blank box and Value may return EmptyValue.
    ''' </summary>
    Private _booIsEmpty As Boolean
    Private _booUseEmptyVal As Boolean
    Private _dteEmpVal As Date

    ''' <summary>
    ''' Runs the parameterless constructor first, then adds the control to the given container so
    ''' that disposing the container also disposes this control.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    ' Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base TextBox is disposed even if disposing components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Required by the Windows.Forms Class Composition Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows.Forms Class Composition Designer
    ' It can be modified using the Windows.Forms Class Composition Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#Region "Eigene Eigenschaften"
#Region "Werte-Eigenschaften"
    <System.ComponentModel.Description("Numerischer Wert des Eingabefeldes"), _
    System.ComponentModel.Category("ZEDWARE")> Public Property Value() As Date
        'Gibt den errechneten Wert zurück
        Get
            ' The empty flag alone does not change the result; EmptyValue is returned only when
            ' UseEmptyValue is also True. Otherwise the fallback date held in _DteValue is
            ' returned.
            If _booIsEmpty And _booUseEmptyVal = True Then
                Return _dteEmpVal
            Else
                Return _DteValue
            End If
        End Get
        'Schreibt den Wert und wandelt wenn erforderlich den Wert in einen Text um
        Set(ByVal value As Date)
            ' Only the date part is kept. An in-range date clears the empty flag. An out-of-range
            ' date becomes today if EmptyIsToday is set; otherwise the control is marked empty and
            ' the date is replaced by MaxValue or MinValue. For example, with MinValue 2020-01-01,
            ' EmptyIsMaxVal False and a value of 2019-05-05, the result is empty and backed by
            ' 2020-01-01.
            value = value.Date
            If value >= _dteMinVal AndAlso value <= _dteMaxVal Then _booIsEmpty = False
            If value < _dteMinVal Then
                If _BooEmptyIsToday = True Then
                    value = Today
                Else
                    If _BooEmptyIsMax Then
                        _booIsEmpty = True
                        value = _dteMaxVal
                    Else
                        _booIsEmpty = True
                        value = _dteMinVal
                    End If
                End If
            End If
            If value > _dteMaxVal Then
                If _BooEmptyIsToday = True Then
                    value = Today
                Else
                    If _BooEmptyIsMax Then
                        _booIsEmpty = True
                        value = _dteMaxVal
                    Else
                        _booIsEmpty = True
                        value = _dteMinVal
                    End If
                End If
            End If
            ' If the substituted Today itself lies outside the range, ValueCheck throws
            ' ArgumentOutOfRangeException.
            ValueCheck(value)
        End Set
    End Property
    <System.ComponentModel.Description("Untergrenze, die die Value-Eigenschaft nicht unterschreiten darf."), System.ComponentModel.Category("ZEDWARE")> Public Property MinValue() As Date
        Get
            Return _dteMinVal
        End Get
        Set(ByVal Value As Date)
            ' Swapping the two bounds keeps MinValue <= MaxValue whatever order they are set in.
            ' For example, setting MinValue to 2030-01-01 while MaxValue is 2025-01-01 gives
            ' MinValue 2025-01-01 and MaxValue 2030-01-01. The current Value is not checked again
            ' here.
            _dteMinVal = Value.Date
            If _dteMinVal > _dteMaxVal Then
                Dim dteTemp As Date
                dteTemp = _dteMaxVal
                _dteMaxVal = _dteMinVal
                _dteMinVal = dteTemp
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Obergrenze, die die Value-Eigenschaft nicht überschreiten darf."), _
    System.ComponentModel.Category("ZEDWARE")> Public Property MaxValue() As Date
        Get
            Return _dteMaxVal
        End Get
        Set(ByVal value As Date)
            ' The same swap as in MinValue, so setting a MaxValue below MinValue turns the old
            ' MinValue into the new maximum.
            _dteMaxVal = value.Date
            If _dteMinVal > _dteMaxVal Then
                Dim dteTemp As Date
                dteTemp = _dteMaxVal
                _dteMaxVal = _dteMinVal
                _dteMinVal = dteTemp
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Datumswert, der zurückgegeben wird, wenn der Wert als leer markiert ist (IsEmpty = TRUE)."), _
    System.ComponentModel.Category("ZEDWARE")> Public Property EmptyValue() As Date
        Get
            Return _dteEmpVal
        End Get
        Set(ByVal value As Date)
            _dteEmpVal = value.Date
        End Set
    End Property
    <System.ComponentModel.Description("Wenn TRUE wird bei einem als leer markiertem Wert (ValueIsEmpty = TRUE) in der Value-Eigenschaft der Wert, der in der EmptyValue-Eigenschaft hinterlegt ist, zurückgegeben."), _
    System.ComponentModel.Category("ZEDWARE")> Public Property UseEmptyValue() As Boolean
        Get
            Return _booUseEmptyVal
        End Get
        Set(ByVal value As Boolean)
            _booUseEmptyVal = value
        End Set
    End Property
    <System.ComponentModel.Description("Gibt an, ob bei leerem Feld der Minium-Wert gesetzt wird oder ob das Feld automatisch das aktuelle Datum erhält."), _
    System.ComponentModel.Category("ZEDWARE")> Public Property EmptyIsToday() As Boolean
        Get
            Return _BooEmptyIsToday
        End Get
        Set(ByVal value As Boolean)
            _BooEmptyIsToday = value
        End Set
    End Property
    <System.ComponentModel.Description("Gibt an, ob bei einem zugelassenen leeren Feld der maximale oder minimale Wert genommen wird."), _
        System.ComponentModel.Category("ZEDWARE")> Public Property EmptyIsMaxVal() As Boolean
        Get
            Return _BooEmptyIsMax
        End Get
        Set(ByVal value As Boolean)
            _BooEmptyIsMax = value
        End Set
    End Property
    Public Property ValueIsEmpty() As Boolean
        Get
            Return _booIsEmpty
        End Get
        Set(ByVal value As Boolean)
            ' Only the fields change here; the displayed text is not rewritten until Text, Value
            ' or validation runs. Setting True with EmptyIsToday does not leave the control empty:
            ' it clears the flag again and stores today.
            _booIsEmpty = value
            If value = True Then
                If _BooEmptyIsToday Then
                    _booIsEmpty = False
                    _DteValue = Today
                Else
                    If _BooEmptyIsMax = True Then
                        _DteValue = _dteMaxVal
                    Else
                        _DteValue = _dteMinVal
                    End If
                End If
            End If
        End Set
    End Property
    Public Property FormatString() As String
        Get
            Return _StrFormat
        End Get
        Set(ByVal value As String)
            ' String.Concat turns Nothing into an empty string before Trim. A blank pattern falls
            ' back to "dd/MM/yyyy". The trial ToString on the current date makes an unusable
            ' pattern raise ArgumentException from this setter.
            _StrFormat = String.Concat("", value).Trim
            If _StrFormat.Length = 0 Then _StrFormat = "dd/MM/yyyy"
            Try
                Dim Formatted As String = _DteValue.ToString(_StrFormat)
            Catch ex As System.Exception
                Throw New System.ArgumentException("Der Formatstring enthält keinen gültigen Eintrag und wird auf ""dd/MM/yyyy"" zurückgesetzt", "ksDateTextBox.FormatString")
            End Try
        End Set
    End Property
#End Region
#Region "Text-Eigenschaften"
    ''' <summary>
    ''' Browsable(False) hides Multiline from the designer's property grid; the value still reaches
    ''' the base TextBox.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property Multiline() As Boolean
        Get
            Return MyBase.Multiline
        End Get
        Set(ByVal value As Boolean)
            MyBase.Multiline = value
        End Set
    End Property
    Public Overrides Property MaxLength() As Integer
        Get
            Return MyBase.MaxLength
        End Get
        Set(ByVal value As Integer)
            ' Lengths are forced to 8 or 10. Values below 8 become 8, 8 stays 8, and 9 or more
            ' becomes 10. For example, 12 becomes 10 and 5 becomes 8.
            Select Case value
                Case Is < 8
                    value = 8
                Case 9, 10
                    value = 10
                Case Is > 10
                    value = 10
            End Select
            MyBase.MaxLength = value
        End Set
    End Property
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            Dim blnOK As Boolean
            ' Nothing and whitespace-only text are handled alike. With EmptyIsToday the box is
            ' filled with today and is not empty; otherwise it is flagged empty and backed by
            ' MaxValue or MinValue.
            If value Is Nothing Then
                If _BooEmptyIsToday Then
                    _DteValue = Today
                    _booIsEmpty = False
                Else
                    _booIsEmpty = True
                    If _BooEmptyIsMax Then
                        _DteValue = _dteMaxVal
                    Else
                        _DteValue = _dteMinVal
                    End If
                End If
            ElseIf value.Trim.Length = 0 Then
                If _BooEmptyIsToday Then
                    _DteValue = Today
                    _booIsEmpty = False
                Else
                    _booIsEmpty = True
                    If _BooEmptyIsMax Then
                        _DteValue = _dteMaxVal
                    Else
                        _DteValue = _dteMinVal
                    End If
                End If
            Else
                ' The text is always rewritten with _StrFormat, so a typed shortcut is replaced by
                ' the formatted date. Empty input shows the formatted MinValue, MaxValue or today
                ' rather than a blank box.
                ' The formatted date that an empty box holds keeps it empty; text that is no date
                ' empties the box like blank input.
                If value.Trim <> _DteValue.ToString(_StrFormat) Then _booIsEmpty = False
                ' StringToVal may itself set the empty flag, for example when the text is parsed
                ' but falls below MinValue.
                Dim dteTemp As Date = StringToVal(value, blnOK)
                If blnOK Then
                    _DteValue = dteTemp
                Else
                    ' Unparseable text is handled by setting Text to an empty string, which
                    ' re-enters this setter through the blank branch. Exit Property then skips the
                    ' final assignment, which that nested call has already made.
                    Me.Text = ""
                    Exit Property
                End If
            End If
            MyBase.Text = _DteValue.ToString(_StrFormat)
        End Set
    End Property
#End Region
#End Region
#Region "Event-Überschreibungen"
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim enmKey As Keys
        ' The forward list is checked first, so a key in both lists moves focus forward. A matched
        ' key is marked handled and is not passed to the base TextBox.
        For Each enmKey In _NextKey
            If enmKey = e.KeyCode Then
                e.Handled = True
                RaiseEvent NextControl(Me, New NextControlEventArgs)
                Exit Sub
            End If
        Next
        For Each enmKey In _PrevKey
            If enmKey = e.KeyCode Then
                e.Handled = True
                ' NextControlEventArgs(False) tells handlers to move backward; the constructor
                ' without arguments is used for forward.
                RaiseEvent NextControl(Me, New NextControlEventArgs(False))
                Exit Sub
            End If
        Next
        MyBase.OnKeyDown(e)
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' The base handler runs first, so KeyPress subscribers see the original character. Digits,
        ' backspace and minus pass through. Comma, period, slash, backslash and colon are all
        ' replaced by _CharDateSep, and every other character is suppressed.
        Select Case e.KeyChar
            Case Chr(48) To Chr(57), Chr(8), Chr(45)
                ' Handled is reset to False explicitly, so a digit, backspace or minus is accepted
                ' even if a KeyPress subscriber marked it handled.
                e.Handled = False
                _BooShowFormat = True
            Case Chr(44), Chr(46), Chr(47), Chr(92), Chr(58)
                ' Only the character is swapped; Handled keeps whatever value a subscriber gave
                ' it.
                e.KeyChar = _CharDateSep
                _BooShowFormat = True
            Case Else
                e.Handled = True
                _BooShowFormat = False
        End Select
    End Sub
    Protected Overrides Sub OnValidated(ByVal e As System.EventArgs)
        ' Assigning the typed text back to Text parses and reformats it. ValueCheck then redraws
        ' through ValToString, which blanks the box when it is empty, so after validation an empty
        ' control shows no text. The base call comes last, so Validated handlers see the final
        ' value.
        Me.Text = MyBase.Text
        ValueCheck(_DteValue)
        MyBase.OnValidated(e)
    End Sub
#End Region
#Region "Eigene Methoden"
    ''' <summary>
    ''' An empty control renders as an empty string instead of its fallback date.
    ''' </summary>
    Private Function ValToString(ByVal value As Date) As String
        If _booIsEmpty Then Return ""
        Return value.ToString(_StrFormat)
    End Function
    ''' <summary>
    ''' Valid starts True, and blank input returns the fallback date with the empty flag set. Parsed
    ''' dates below MinValue become MinValue and are flagged empty, or become today when
    ''' EmptyIsMaxVal is set. Parsed dates above MaxValue become MaxValue and are flagged empty, or
    ''' become today when EmptyIsMaxVal is not set.
    ''' </summary>
    Private Function StringToVal(ByVal value As String, ByRef Valid As Boolean) As Date
        Dim dteValue As Date
        Valid = True
        If value Is Nothing Then value = ""
        value = value.Trim
        If value.Length = 0 Then
            _booIsEmpty = True
            If _BooEmptyIsToday Then
                Return Date.Today
            ElseIf _BooEmptyIsMax Then
                Return MaxValue
            Else
                Return MinValue
            End If
        End If
        ' Date.TryParse uses the current culture, so the accepted separators and day/month order
        ' follow the user's settings.
        If Date.TryParse(value, dteValue) Then
            If dteValue < MinValue Then
                dteValue = MinValue()
                If Not _BooEmptyIsMax Then
                    _booIsEmpty = True
                Else
                    dteValue = Today
                End If
            End If
            If dteValue > MaxValue() Then
                dteValue = MaxValue()
                If _BooEmptyIsMax Then
                    _booIsEmpty = True
                Else
                    dteValue = Today
                End If
            End If
            Return dteValue
        Else
            Dim IntValue As Integer
            If Integer.TryParse(value, IntValue) Then
                ' Whole numbers from -10 to 10 are day offsets from today. For example, "3" gives
                ' today plus three days and "-1" gives yesterday.
                If IntValue > -11 And IntValue < 11 Then
                    Return Date.Today.AddDays(IntValue)
                Else
                    Dim StrTemp As String = value
                    Select Case StrTemp.Length
                        ' Two digits are a day of the current month. "15" gives the 15th; "31" is
                        ' not below 31, so it falls through to Valid = False.
                        Case 2
                            If Int32.Parse(StrTemp) < 31 Then
                                Try
                                    Return New Date(Now.Year, Now.Month, Int32.Parse(StrTemp))
                                Catch ex As System.Exception
                                    Valid = False
                                End Try
                            End If
                        ' Three digits are read as DD+M when the first two are below 31, otherwise
                        ' as D+MM. "123" gives 12 March; "456" gives day 4 of month 56, which
                        ' throws and sets Valid to False.
                        Case 3
                            If Int32.Parse(StrTemp.Substring(0, 2)) < 31 Then
                                Try
                                    Return New Date(Now.Year, Int32.Parse(StrTemp.Substring(2, 1)), Int32.Parse(StrTemp.Substring(0, 2)))
                                Catch ex As System.Exception
                                    Valid = False
                                End Try
                            Else
                                Try
                                    Return New Date(Now.Year, Int32.Parse(StrTemp.Substring(1, 2)), Int32.Parse(StrTemp.Substring(0, 1)))
                                Catch ex As System.Exception
                                    Valid = False
                                End Try
                            End If
                        ' Four digits are DDMM in the current year; for example, "1503" gives 15
                        ' March.
                        Case 4
                            Try
                                Return New Date(Now.Year, Int32.Parse(StrTemp.Substring(2, 2)), Int32.Parse(StrTemp.Substring(0, 2)))
                            Catch ex As System.Exception
                                Valid = False
                            End Try
                        ' Five digits are DDMM plus one year digit added to 2000; for example,
                        ' "15034" gives 2004-03-15.
                        Case 5
                            Try
                                Return New Date(2000 + Int32.Parse(StrTemp.Substring(4, 1)), Int32.Parse(StrTemp.Substring(2, 2)), Int32.Parse(StrTemp.Substring(0, 2)))
                            Catch ex As System.Exception
                                Valid = False
                            End Try
                        ' Six digits are DDMMYY with the year added to 2000; for example, "010224"
                        ' gives 2024-02-01.
                        Case 6
                            Try
                                Return New Date(2000 + Int32.Parse(StrTemp.Substring(4, 2)), Int32.Parse(StrTemp.Substring(2, 2)), Int32.Parse(StrTemp.Substring(0, 2)))
                            Catch ex As System.Exception
                                Valid = False
                            End Try
                    End Select
                End If
            Else
                Valid = False
            End If
        End If
        ' Any path that returns nothing above ends here, with Valid False and the default Date
        ' value returned. The Text setter then clears the box.
        Valid = False
    End Function
    Private Sub ValueCheck(ByVal value As Date)
        ' An empty control skips the range check and shows blank text, leaving _DteValue
        ' unchanged.
        If _booIsEmpty Then
            MyBase.Text = ValToString(_DteValue)
            Exit Sub
        End If
        ' Outside the range an ArgumentOutOfRangeException is thrown before anything is stored, so
        ' both _DteValue and the text keep their previous state.
        Select Case value
            Case Is < _dteMinVal
                Throw New ArgumentOutOfRangeException("KsNumDecTextBox.Value", "Der Wert unterschreitet den Minimalwert von " & _dteMinVal.ToString)
            Case Is > _dteMaxVal
                Throw New ArgumentOutOfRangeException("KsNumDecTextBox.Value", "Der Wert überschreitet den Maximalwert von " & _dteMaxVal.ToString)
        End Select
        _DteValue = value
        MyBase.Text = ValToString(_DteValue)
    End Sub
#End Region
#Region "Interface-Implementation"
#Region "IKsControlHandler"
#Region "Eigenschaften"
    Public Property ControlID() As String Implements IKsControlHandler.ControlID
        Get
            Return _StrCtrlID
        End Get
        Set(ByVal VALUE As String)
            ' String.Concat turns Nothing into an empty string, so ControlID never returns Nothing
            ' once it has been set.
            _StrCtrlID = String.Concat("", VALUE)
        End Set
    End Property
    Public Property ControlTabState() As KsCtrlTabStates Implements IKsControlHandler.ControlTabState
        Get
            Return _EnmTabState
        End Get
        Set(ByVal VALUE As KsCtrlTabStates)
            _EnmTabState = VALUE
        End Set
    End Property
#End Region
#Region "Methoden"
    Public Event NextControl As NextControlEventHander Implements IKsControlHandler.NextControl
    Public Property NextControlKeys() As System.Windows.Forms.Keys() Implements IKsControlHandler.NextControlKeys
        Get
            Return _NextKey
        End Get
        Set(ByVal value As System.Windows.Forms.Keys())
            If value Is Nothing Then
                ' Assigning Nothing restores the default forward keys, Enter and Down.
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
            If value Is Nothing Then
                ' Assigning Nothing restores the default backward key, Up.
                _PrevKey = New Keys() {Keys.Up}
            Else
                _PrevKey = value
            End If
        End Set
    End Property
    Public Sub ProcessNextKey(ByVal e As NextControlEventArgs) Implements IKsControlHandler.ProcessNextKey

    End Sub
#End Region
#End Region
#End Region
End Class
End Namespace
