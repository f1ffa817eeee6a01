Namespace DateAndTime
Partial Public Class KsDateTextBox

    ' The parameterless constructor that Sub New(container) calls: sets the defaults the
    ' property setters fall back to (format dd/MM/yyyy, next keys Enter/Down, previous key Up).
    Public Sub New()
        MyBase.New()
        'This call is required by the Win Form Designer.
        InitializeComponent()

        _dteMinVal = Date.MinValue
        _dteMaxVal = Date.MaxValue.Date
        _DteValue = Today
        _StrFormat = "dd/MM/yyyy"
        _StrCtrlID = ""
        _NextKey = New Keys() {Keys.Enter, Keys.Down}
        _PrevKey = New Keys() {Keys.Up}
        ' Typed separators are replaced by the date separator of the current culture.
        _CharDateSep = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator.Chars(0)
    End Sub

End Class
End Namespace
