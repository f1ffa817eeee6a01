' Provides a right-aligned text box for decimal numbers that keeps a Decimal value alongside the
' shown text. OnKeyPress filters typing. The Text setter parses whatever text is set into the
' stored value, while the Value setter and OnValidated pass it through ValueCheck. ValueCheck
' rounds the value with RoundVal according to RoundMode and Decimals, rejects it outside MinValue
' and MaxValue, and writes it back formatted by ValToString. The thousands and decimal separators
' are read from the current culture once, in the constructor.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Math

Namespace Numeric
    <ToolboxBitmap(GetType(ObleZa.Common.Controls.Numeric.KsNumDecTextBox), "KsNumDecTextBox.bmp")> _
    Public Class KsNumDecTextBox

        Inherits System.Windows.Forms.TextBox
        Implements IKsControlHandler

        ''' <summary>
        ''' Chooses how RoundVal treats places beyond Decimals; ClipOnly and ToSmaler both truncate
        ''' toward zero, and Mathematical leaves the value unrounded.
        ''' </summary>
        Public Enum KsNumTBRoundMode
            ClipOnly = 0
            Business = 1
            ToHeigher = 2
            ToSmaler = 3
            Mathematical = 4 ' Wird gegenwärtig noch nicht behandelt
        End Enum


#Region "Private member vars and properties"

        ''' <summary>
        ''' Enter or Down moves forward and Up moves back; Left and Right are left out so they still
        ''' reach the text box for moving the caret.
        ''' </summary>
        Private mNextKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Down}
        Private mPrevKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Up}
        ''' <summary>
        ''' Filled in the constructor from the current culture and used by OnKeyPress to remap typed
        ''' '.' and ',' keys.
        ''' </summary>
        Private mCharDecSep As Char
        Private mCharMilSep As Char
        Private mIntDecStell As Integer = 2
        ''' <summary>
        ''' The defaults span the whole Decimal range, so no value is rejected until MinValue or
        ''' MaxValue is set.
        ''' </summary>
        Private mDecMaxVal As Decimal = Decimal.MaxValue
        Private mDecMinVal As Decimal = Decimal.MinValue
        ''' <summary>
        ''' Backing value for Value; the Text setter updates it without rounding or range check, and
        ''' ValueCheck updates it with both.
        ''' </summary>
        Private mDecValue As Decimal
        Private mBooDispWithSep As Boolean = True
        Private mBooFollowZeros As Boolean = False
        Private mBooShowFormat As Boolean = False
        Private mStrCtrlID As String = ""
        Private mEnmTabState As KsCtrlTabStates = KsCtrlTabStates.MiddleElement
        Private mEnmRoundMode As KsNumTBRoundMode = KsNumTBRoundMode.ClipOnly

#End Region

#Region "Initialisation code"

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New(ByVal container As System.ComponentModel.IContainer)

            MyClass.New()

            If (container IsNot Nothing) Then
                container.Add(Me)
            End If

        End Sub

        ''' <summary>
        ''' Aligns the box right through MyBase, since this class's own TextAlign setter ignores
        ''' every value. The separators are read only once, so a later culture change does not
        ''' affect them.
        ''' </summary>
        Public Sub New()

            MyBase.New()
            Dim TmpStr As String
            'This call is required by the Win Form Designer.
            InitializeComponent()
            'Add any initialization after the InitializeComponent() call

            MyBase.TextAlign = HorizontalAlignment.Right

            ' Get sys settings
            TmpStr = (1000.15D).ToString("#,##0.00")
            ' The sample is formatted with the current culture; in en-US it gives "1,000.15", so
            ' index 1 holds the thousands separator and index 5 the decimal separator.
            mCharMilSep = TmpStr.Substring(1, 1).ToCharArray()(0)
            mCharDecSep = TmpStr.Substring(5, 1).ToCharArray()(0)

        End Sub

#End Region

#Region "Properties"

        <Description("Numerischer Wert des Eingabefeldes"), Category("OBLEZA")> _
        Public Property Value() As Decimal
            Get
                Return mDecValue
            End Get
            Set(ByVal Value As Decimal)
                ' ValueCheck throws ArgumentOutOfRangeException when the rounded value lies
                ' outside MinValue..MaxValue, and the stored value and text then stay as they
                ' were.
                ValueCheck(Value)
            End Set
        End Property

        <Description("Legt fest, wie überschüssige Stellen ggf. gerundet werden."), Category("OBLEZA")> _
        Public Property RoundMode() As KsNumTBRoundMode
            Get
                Return mEnmRoundMode
            End Get
            Set(ByVal Value As KsNumTBRoundMode)
                mEnmRoundMode = Value
            End Set
        End Property

        <Description("Untergrenze, die die Value-Eigenschaft nicht unterschreiten darf."), Category("OBLEZA")> _
        Public Property MinValue() As Decimal
            Get
                Return mDecMinVal
            End Get
            Set(ByVal Value As Decimal)
                Dim TmpVal As Decimal

                ' Swaps the bounds when they cross, so MinValue never exceeds MaxValue: with
                ' MaxValue 10, setting MinValue to 20 leaves MinValue 10 and MaxValue 20. The
                ' current Value is not rechecked.
                mDecMinVal = Value
                If (mDecMinVal > mDecMaxVal) Then
                    TmpVal = mDecMaxVal
                    mDecMaxVal = mDecMinVal
                    mDecMinVal = TmpVal
                End If
            End Set
        End Property

        <Description("Obergrenze, die die Value-Eigenschaft nicht überschreiten darf."), Category("OBLEZA")> _
        Public Property MaxValue() As Decimal
            Get
                Return mDecMaxVal
            End Get
            Set(ByVal Value As Decimal)
                Dim TmpVal As Decimal

                ' This is the same swap as in MinValue: with MinValue 5, setting MaxValue to 1
                ' leaves MinValue 1 and MaxValue 5.
                mDecMaxVal = Value
                If (mDecMinVal > mDecMaxVal) Then
                    TmpVal = mDecMaxVal
                    mDecMaxVal = mDecMinVal
                    mDecMinVal = TmpVal
                End If
            End Set
        End Property

        <Description("Legt die Anzahl der Nachkommastellen fest."), Category("OBLEZA")> _
        Public Property Decimals() As Integer
            Get
                Return mIntDecStell
            End Get
            Set(ByVal Value As Integer)
                ' Clamps to 0..15, so -3 becomes 0 and 20 becomes 15. Unlike WithSeparators and
                ' ShowZeros, the shown text is not reformatted until the next ValueCheck.
                Select Case Value
                    Case Is < 0
                        mIntDecStell = 0
                    Case Is > 15
                        mIntDecStell = 15
                    Case Else
                        mIntDecStell = Value
                End Select
            End Set
        End Property

        <Description("Gibt an, ob die Ausgabe ggf. mit Tausender-Trennzeichen erfolgt."), Category("OBLEZA")> _
        Public Property WithSeparators() As Boolean
            Get
                Return mBooDispWithSep
            End Get
            Set(ByVal Value As Boolean)
                mBooDispWithSep = Value
                ' Reformats the current value at once so the display follows the new setting.
                MyBase.Text = ValToString(mDecValue)
            End Set
        End Property

        <Description("True, wenn alle folgenden Stellen mit Nullen aufgefüllt werden sollen."), Category("OBLEZA")> _
        Public Property ShowZeros() As Boolean
            Get
                Return mBooFollowZeros
            End Get
            Set(ByVal Value As Boolean)
                mBooFollowZeros = Value
                MyBase.Text = ValToString(mDecValue)
            End Set
        End Property

        <Browsable(False)> _
        Public Overloads Property TextAlign() As HorizontalAlignment
            Get
                Return MyBase.TextAlign
            End Get
            Set(ByVal Value As HorizontalAlignment)
                ' Hiermit wird vermieden, das durch Drag-And-Drop im DesignTime die Eigenschaft verändert wird.
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the property browser but still passed through to the base TextBox when set
        ''' in code; MaxLength below works the same way.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides Property Multiline() As Boolean
            Get
                Return MyBase.Multiline
            End Get
            Set(ByVal Value As Boolean)
                MyBase.Multiline = Value
            End Set
        End Property

        <Browsable(False)> _
        Public Overrides Property MaxLength() As Integer
            Get
                Return MyBase.MaxLength
            End Get
            Set(ByVal Value As Integer)
                MyBase.MaxLength = Value
            End Set
        End Property

        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                ' Nothing or whitespace-only text is replaced by "0" before it is displayed and
                ' parsed.
                If (Value Is Nothing) Then
                    Value = "0"
                Else
                    If ("" & Value).Trim.Length = 0 Then Value = "0"
                End If

                ' The text is shown exactly as given; only mDecValue is updated, without rounding
                ' or range check, which OnValidated or the Value setter apply later.
                MyBase.Text = Value
                mDecValue = StringToVal(Value)
            End Set
        End Property

#End Region

#Region "Overriden Methods"

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Dim ChkKey As Windows.Forms.Keys

            ' Take QuickKeys for () into account.
            For Each ChkKey In mNextKey
                ' Checked before mPrevKey, so a key listed in both arrays moves forward; matched
                ' keys skip MyBase.OnKeyDown and never reach KeyDown subscribers.
                If (ChkKey = e.KeyCode) Then
                    e.Handled = True
                    RaiseEvent NextControl(Me, New NextControlEventArgs())
                    Exit Sub
                End If
            Next
            For Each ChkKey In mPrevKey
                If (ChkKey = e.KeyCode) Then
                    e.Handled = True
                    RaiseEvent NextControl(Me, New NextControlEventArgs(False))
                    Exit Sub
                End If
            Next

            MyBase.OnKeyDown(e)

        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

            ' The base call runs first, so KeyPress subscribers see the original character before
            ' it is filtered or remapped.
            MyBase.OnKeyPress(e)

            ' Digits, Backspace and minus are let through wherever the caret is; any other
            ' character is swallowed by setting Handled.
            Select Case e.KeyChar
                Case ControlChars.Back
                    e.Handled = False
                    mBooShowFormat = True
                Case "0"C To "9"C
                    e.Handled = False
                    mBooShowFormat = True
                Case "-"C
                    e.Handled = False
                    mBooShowFormat = True
                Case "."C
                    ' A typed '.' becomes the decimal separator when the culture uses '.' for
                    ' thousands, as in "1.234,5" style cultures, so either key enters a decimal
                    ' point; Handled is left as the base call set it.
                    If (mCharMilSep = "."C) Then
                        e.KeyChar = mCharDecSep
                    End If
                    mBooShowFormat = True
                ' The mirror case: where ',' groups thousands, as in en-US, a typed ',' is turned
                ' into the decimal separator.
                Case ","C
                    If (mCharMilSep = ","C) Then
                        e.KeyChar = mCharDecSep
                    End If
                    mBooShowFormat = True
                Case Else
                    e.Handled = True
                    mBooShowFormat = False
            End Select

        End Sub

        ''' <summary>
        ''' Me.Text runs the Text setter, which reparses the typed text into mDecValue before
        ''' ValueCheck rounds, checks and reformats it. If ValueCheck rejects the value as out of
        ''' range, the previous value and its text are restored.
        ''' </summary>
        Protected Overrides Sub OnValidated(ByVal e As System.EventArgs)
            ' Do rounding and show result
            Dim OldVal As Decimal = mDecValue

            ' Feststellen und ggf. korrigieren
            Try
                Me.Text = MyBase.Text
                ValueCheck(mDecValue)
            Catch ex As ArgumentOutOfRangeException
                mDecValue = OldVal
                MyBase.Text = ValToString(mDecValue)
            End Try

            ' Called after the correction, so Validated subscribers see the rounded, range-checked
            ' value and text.
            MyBase.OnValidated(e)
        End Sub

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Rounds to Decimals places by scaling with a power of ten. ToHeigher scales through
        ''' Double, so its result carries Double precision. OverflowException is thrown when the
        ''' scaled value leaves the Decimal range, e.g. above about 7.9E26 with two places.
        ''' </summary>
        Private Function RoundVal(ByVal Tmp As Decimal) As Decimal

            Select Case mEnmRoundMode
                ' Rounds half a step away from zero. With 2 places, 0.125 gives 12.5, rounded to 13,
                ' so 0.13.
                Case KsNumTBRoundMode.Business
                    Tmp = Decimal.Round(Tmp * CDec(System.Math.Pow(10, mIntDecStell)), 0, System.MidpointRounding.AwayFromZero)
                    Tmp = Tmp / CDec(System.Math.Pow(10, mIntDecStell))
                    Return Tmp
                Case KsNumTBRoundMode.ClipOnly
                    ' ClipOnly drops extra places toward zero: 1.239 with 2 places gives 123.9,
                    ' truncated to 123, so 1.23, and -1.239 gives -1.23.
                    Tmp = Decimal.Truncate(Tmp * CDec(System.Math.Pow(10, mIntDecStell)))
                    Tmp = Tmp / CDec(System.Math.Pow(10, mIntDecStell))
                    Return Tmp
                ' Returned unchanged, so the stored value keeps every place and only the display
                ' format limits what is shown.
                Case KsNumTBRoundMode.Mathematical
                    Return Tmp
                Case KsNumTBRoundMode.ToHeigher
                    ' Adds 0.9 before Floor, so the value goes up only when the scaled fraction is
                    ' at least 0.1. With 2 places, 1.235 gives 123.5 + 0.9 = 124.4, floored to
                    ' 124, so 1.24. 1.2305 gives 123.95, floored to 123, so 1.23. -1.235 gives
                    ' -122.6, floored to -123, so -1.23.
                    Tmp = CDec(System.Math.Floor(System.Convert.ToDouble(Tmp) * System.Math.Pow(10, mIntDecStell) + 0.9))
                    Tmp = CDec(System.Convert.ToDouble(Tmp) / System.Math.Pow(10, mIntDecStell))
                    Return Tmp
                Case KsNumTBRoundMode.ToSmaler
                    ' ToSmaler truncates toward zero exactly like ClipOnly, so -1.239 becomes
                    ' -1.23, not -1.24.
                    Tmp = Decimal.Truncate(Tmp * CDec(System.Math.Pow(10, mIntDecStell)))
                    Tmp = Tmp / CDec(System.Math.Pow(10, mIntDecStell))
                    Return Tmp
            End Select

            ' Reached only for a RoundMode outside the five listed values; Nothing converts to a
            ' Decimal 0.
            Return Nothing

        End Function

        ''' <summary>
        ''' Builds a custom format from the settings. With separators, 2 places and ShowZeros off it
        ''' is "#,##0.##", so 1234.5 shows as "1,234.5" in en-US. With ShowZeros on it is "#,##0.00"
        ''' and shows "1,234.50". Without separators the prefix is "0.".
        ''' </summary>
        Private Function ValToString(ByVal value As Decimal) As String

            Dim TmpFormat As String = ""

            If mBooDispWithSep Then
                TmpFormat = "#,##0."
            Else
                TmpFormat = "0."
            End If

            If (mBooFollowZeros) Then
                TmpFormat = TmpFormat & "".PadLeft(mIntDecStell, Chr(&H30))
            Else
                TmpFormat = TmpFormat & "".PadLeft(mIntDecStell, Chr(&H23))
            End If

            Return value.ToString(TmpFormat)

        End Function

        Private Function StringToVal(ByVal value As String) As Decimal

            Dim TmpRet As Decimal
            Dim TmpConv As Decimal

            If (value Is Nothing) Then
                value = "0"
            Else
                If ("" & value).Trim.Length = 0 Then value = "0"
            End If

            ' TryParse uses the current culture and allows thousands separators, so formatted text
            ' like "1,234.50" reads back; a failed parse, such as "1-2", leaves TmpRet at 0
            ' instead of throwing.
            If Decimal.TryParse(value, TmpConv) Then
                TmpRet = TmpConv
            End If

            Return TmpRet

        End Function

        Private Sub ValueCheck(ByVal value As Decimal)

            Dim TmpVal As Decimal

            TmpVal = RoundVal(value)

            ' Bounds are compared with the rounded value: with MaxValue 10, 2 places and ClipOnly,
            ' 10.009 becomes 10.00 and passes.
            Select Case TmpVal
                Case Is < mDecMinVal
                    Throw New ArgumentOutOfRangeException("KsNumDecTextBox.Value", _
                        "Der Wert unterschreitet den Minimalwert von " & mDecMinVal.ToString)
                Case Is > mDecMaxVal
                    Throw New ArgumentOutOfRangeException("KsNumDecTextBox.Value", _
                        "Der Wert überschreitet den Maximalwert von " & mDecMaxVal.ToString)
            End Select

            ' Value and text change only after both checks pass, so a rejected value leaves the
            ' control as it was.
            mDecValue = TmpVal
            MyBase.Text = ValToString(mDecValue)

        End Sub

#End Region

#Region "Implementation of IKsControlHandler"

        Public Property ControlID() As String Implements IKsControlHandler.ControlID
            Set(ByVal Value As String)
                mStrCtrlID = "" & Value
            End Set
            Get
                ControlID = mStrCtrlID
            End Get
        End Property

        Public Property ControlTabState() As ObleZa.Common.Controls.KsCtrlTabStates Implements ObleZa.Common.Controls.IKsControlHandler.ControlTabState
            Get
                ControlTabState = mEnmTabState
            End Get
            Set(ByVal Value As ObleZa.Common.Controls.KsCtrlTabStates)
                mEnmTabState = Value
            End Set
        End Property

        Public Event NextControl As NextControlEventHander Implements _
            IKsControlHandler.NextControl

        Public Property NextControlKeys() As Windows.Forms.Keys() Implements _
            IKsControlHandler.NextControlKeys
            Get
                Return mNextKey
            End Get
            Set(ByVal Value As Windows.Forms.Keys())
                ' Nothing restores the Enter/Down default; any other array, even an empty one that
                ' disables forward keys, is stored as given.
                If (Value Is Nothing) Then
                    mNextKey = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Down}
                Else
                    mNextKey = Value
                End If
            End Set
        End Property

        Public Property PrevControlKeys() As Windows.Forms.Keys() Implements _
            IKsControlHandler.PrevControlKeys
            Get
                Return mPrevKey
            End Get
            Set(ByVal Value As Windows.Forms.Keys())
                If (Value Is Nothing) Then
                    mPrevKey = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Up}
                Else
                    mPrevKey = Value
                End If
            End Set
        End Property

        Public Sub ProcessNextKey(ByVal e As NextControlEventArgs) Implements IKsControlHandler.ProcessNextKey

        End Sub

#End Region

    End Class
End Namespace
