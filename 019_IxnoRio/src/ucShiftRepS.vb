' Shows the start and end readings of a submitted shift side by side, lets the user correct one
' side, and then builds a repair record from the corrected values. QuavitoSetData fills both
' columns of boxes from a data row and the raw data stored with it, and the row's AddAsStart flag
' decides which side comes from the row and is locked. It then builds one calculator per pair of
' boxes. Each calculator clamps the editable side against its first value and shows the difference
' in a label, wrapping counters at a fixed overflow value. TextChanged handlers attached on Load
' rerun the matching calculator, and QuavitoGetRepairData later copies the calculators' Start or
' Ende values into a QuavitoShiftRepairItem, so QuavitoSetData must run first.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports ObleZa.Common.Server.Data

''' <summary> 
''' The detail view of a submitted shift input.
''' </summary>
Public Class ucShiftRepS

    ''' <summary>
    ''' _Row is set before the fields are read, so it holds the new row even if QuavitoSetData
    ''' fails. It stays Nothing until the first call.
    ''' </summary>
    Private _Row As KsDataRow

    ''' <summary>
    ''' Culture used for every date text in the control. With it, the slash in "dd/MM/yyyy HH:mm"
    ''' becomes the culture's date separator, a dot, and CalcDates parses the text back with the
    ''' same culture.
    ''' </summary>
    Private CI As CultureInfo = CultureInfo.GetCultureInfo("de-DE")
    ''' <summary>
    ''' Reentrancy flag shared by QuavitoSetData and txt_TextChanged. While it is True, TextChanged
    ''' events are ignored, so text written from code does not start a recalculation.
    ''' </summary>
    Private _IsIntern As Boolean = False


    ''' <summary>
    ''' There is one calculator per pair of start and end boxes. Each QuavitoSetData call rebuilds
    ''' them from the box values at that moment, and QuavitoGetRepairData reads their Start or Ende.
    ''' </summary>
    Private _clcKmTot As CalcDecs
    Private _clcKmBes As CalcDecs
    Private _clcTour As CalcInts
    Private _clcZushl As CalcDecs
    Private _clcUmstz As CalcDecs
    Private _clcTim1 As CalcDecs
    Private _clcTim2 As CalcDecs
    Private _clcTim3 As CalcDecs
    Private _clcTim4 As CalcDecs
    ''' <summary>
    ''' Calculator for the shift's start and end time. Unlike the others it has no overflow value,
    ''' and it colors its label by the length of the shift.
    ''' </summary>
    Private _clcSE As CalcDates

    ''' <summary>
    ''' Returns True when all boxes and calculators were set up and False when any step threw. The
    ''' exception is dropped, and _IsIntern is reset after the Try in both cases.
    ''' </summary>
    Friend Function QuavitoSetData(ByVal Data As KsDataRow) As Boolean
        _IsIntern = True
        Try
            QuavitoSetData = True
            _Row = Data

            Dim IsErr As Boolean = False

            ' Every call re-enables all boxes first, because an earlier row may have locked the
            ' other side. Only direct children of the control are visited.
            For Each C As Control In Me.Controls
                If TypeOf C Is ccQuavitoTextBox Then CType(C, ccQuavitoTextBox).Enabled = True
                If TypeOf C Is ccQuavitoTextBoxDec Then CType(C, ccQuavitoTextBoxDec).Enabled = True
                If TypeOf C Is ccQuavitoTextBoxInt32 Then CType(C, ccQuavitoTextBoxInt32).Enabled = True
            Next

            With Data
                ' When AddAsStart is True, the row holds the end values, so they go into the end
                ' boxes and are locked, and the start values come from AddRawData. Otherwise the
                ' sides swap. IsErr later becomes each calculator's StartFix, so False here leaves
                ' the start side editable.
                If .Field("AddAsStart").GetBoolean Then
                    IsErr = False
                    ' Times are shown to the minute. Seconds in Datum are dropped from the box and
                    ' from the date calculator built from its text.
                    txtDatE.Text = .Field("Datum").GetDateTime.ToString("dd/MM/yyyy HH:mm", CI)
                    txtKmTe.Value = .Field("KmTot").GetDecimal
                    txtKmBe.Value = .Field("KmBes").GetDecimal
                    txtTim1e.Value = .Field("Umsatz1").GetDecimal
                    txtTim2e.Value = .Field("Umsatz2").GetDecimal
                    txtTim3e.Value = .Field("Umsatz3").GetDecimal
                    txtTim4e.Value = .Field("Umsatz4").GetDecimal
                    txtTourE.Value = .Field("Tour").GetInt32
                    txtUmsE.Value = .Field("Fahrpreis").GetDecimal
                    txtZuE.Value = .Field("Zuschlag").GetDecimal

                    txtDatE.Enabled = False
                    txtKmTe.Enabled = False
                    txtKmBe.Enabled = False
                    txtTim1e.Enabled = False
                    txtTim2e.Enabled = False
                    txtTim3e.Enabled = False
                    txtTim4e.Enabled = False
                    txtTourE.Enabled = False
                    txtUmsE.Enabled = False
                    txtZuE.Enabled = False


                    Dim TD As New QuavitoShiftRepairItem
                    ' If AddRawData does not parse, the start boxes keep whatever they held
                    ' before, from an earlier row or their initial state, and the calculators
                    ' below take those values as their base.
                    If TD.FromTimData(.Field("AddRawData").GetString) Then
                        With TD
                            txtDatS.Text = .EventDate.ToString("dd/MM/yyyy HH:mm", CI)
                            txtKmTs.Value = .KmTotal
                            txtKmBs.Value = .KmBesetzt
                            txtTim1s.Value = .UmsatzUhr(1)
                            txtTim2s.Value = .UmsatzUhr(2)
                            txtTim3s.Value = .UmsatzUhr(3)
                            txtTim4s.Value = .UmsatzUhr(4)
                            txtTourS.Value = .Touren
                            TxtUmsS.Value = .FahrPreis
                            TxtZuS.Value = .Zuschlag
                        End With
                    End If

                Else
                    ' True makes every calculator start-fixed. The row's values form the locked
                    ' start, and only the end side taken from AddRawData can be edited and
                    ' checked.
                    IsErr = True
                    txtDatS.Text = .Field("Datum").GetDateTime.ToString("dd/MM/yyyy HH:mm", CI)
                    txtKmTs.Value = .Field("KmTot").GetDecimal
                    txtKmBs.Value = .Field("KmBes").GetDecimal
                    txtTim1s.Value = .Field("Umsatz1").GetDecimal
                    txtTim2s.Value = .Field("Umsatz2").GetDecimal
                    txtTim3s.Value = .Field("Umsatz3").GetDecimal
                    txtTim4s.Value = .Field("Umsatz4").GetDecimal
                    txtTourS.Value = .Field("Tour").GetInt32
                    TxtUmsS.Value = .Field("Fahrpreis").GetDecimal
                    TxtZuS.Value = .Field("Zuschlag").GetDecimal

                    txtDatS.Enabled = False
                    txtKmTs.Enabled = False
                    txtKmBs.Enabled = False
                    txtTim1s.Enabled = False
                    txtTim2s.Enabled = False
                    txtTim3s.Enabled = False
                    txtTim4s.Enabled = False
                    txtTourS.Enabled = False
                    TxtUmsS.Enabled = False
                    TxtZuS.Enabled = False


                    Dim TD As New QuavitoShiftRepairItem
                    ' As in the other branch, an AddRawData that does not parse leaves the end
                    ' boxes unchanged.
                    If TD.FromTimData(.Field("AddRawData").GetString) Then
                        With TD
                            txtDatE.Text = .EventDate.ToString("dd/MM/yyyy HH:mm", CI)
                            txtKmTe.Value = .KmTotal
                            txtKmBe.Value = .KmBesetzt
                            txtTim1e.Value = .UmsatzUhr(1)
                            txtTim2e.Value = .UmsatzUhr(2)
                            txtTim3e.Value = .UmsatzUhr(3)
                            txtTim4e.Value = .UmsatzUhr(4)
                            txtTourE.Value = .Touren
                            txtUmsE.Value = .FahrPreis
                            txtZuE.Value = .Zuschlag
                        End With
                    End If

                End If
            End With

            ' The calculators are built only after all boxes are filled, because each constructor
            ' reads its initial start and end from the boxes. CalcInputs is called here because
            ' the TextChanged handler ignores changes while _IsIntern is True.
            _clcSE = New CalcDates(txtDatS, txtDatE, lblDat, IsErr)
            _clcSE.CalcInputs()

            ' The fourth argument is the value a counter wraps at. With 100000, a start of 99990
            ' and an end of 10 give a difference of 10 + 100000 - 99990 = 20.
            _clcKmBes = New CalcDecs(txtKmBs, txtKmBe, lblKmB, 100000, IsErr)
            _clcKmBes.CalcInputs()

            _clcKmTot = New CalcDecs(txtKmTs, txtKmTe, lblKmT, 100000, IsErr)
            _clcKmTot.CalcInputs()

            _clcTour = New CalcInts(txtTourS, txtTourE, lblTour, 100000, IsErr)
            _clcTour.CalcInputs()

            ' Fare and surcharge wrap at 10000, a tenth of the distance and tour counters.
            _clcZushl = New CalcDecs(TxtZuS, txtZuE, lblZu, 10000, IsErr)
            _clcZushl.CalcInputs()

            _clcUmstz = New CalcDecs(TxtUmsS, txtUmsE, lblUms, 10000, IsErr)
            _clcUmstz.CalcInputs()

            ' The four meter pairs use a much larger wrap value of 1000000000.
            _clcTim1 = New CalcDecs(txtTim1s, txtTim1e, lblTim1, 1000000000, IsErr)
            _clcTim1.CalcInputs()

            _clcTim2 = New CalcDecs(txtTim2s, txtTim2e, lblTim2, 1000000000, IsErr)
            _clcTim2.CalcInputs()

            _clcTim3 = New CalcDecs(txtTim3s, txtTim3e, lblTim3, 1000000000, IsErr)
            _clcTim3.CalcInputs()

            _clcTim4 = New CalcDecs(txtTim4s, txtTim4e, lblTim4, 1000000000, IsErr)
            _clcTim4.CalcInputs()

        Catch ex As Exception
            QuavitoSetData = False
        End Try
        _IsIntern = False

    End Function

    ''' <summary>
    ''' Data is replaced with a new item before any check, so the caller's previous reference is
    ''' lost even when False is returned. Header fields come from the row and the raw data. Value
    ''' fields come from the calculators' Start or Ende, depending on which side the database still
    ''' lacks.
    ''' </summary>
    Friend Function QuavitoGetRepairData(ByRef Data As QuavitoShiftRepairItem) As Boolean
        Dim D1 As QuavitoShiftRepairItem
        Dim D2 As QuavitoShiftRepairItem

        Try
            QuavitoGetRepairData = True

            Data = New QuavitoShiftRepairItem

            ' _Row stays Nothing until QuavitoSetData has run once.
            If _Row Is Nothing Then
                QuavitoGetRepairData = False
                Exit Function
            End If

            D1 = New QuavitoShiftRepairItem
            ' RawData and AddRawData must both parse. D1 supplies TpID, TpIdNr and one transaction
            ' bound, and D2 supplies meters 5 and 6 and the other bound.
            If D1.FromTimData(_Row.Field("RawData").GetString) = False Then
                QuavitoGetRepairData = False
                Exit Function
            End If

            D2 = New QuavitoShiftRepairItem
            If D2.FromTimData(_Row.Field("AddRawData").GetString) = False Then
                QuavitoGetRepairData = False
                Exit Function
            End If

            With Data
                .fkPersID = _Row.Field("fkPersID").GetInt32
                .fkTarifID = _Row.Field("fkTarifID").GetInt32
                .fkTaxiID = _Row.Field("fkFzgID").GetInt32

                ' IsShiftStart uses the same fkRdStart test that picks the branch below.
                .IsShiftStart = _Row.Field("fkRdStart").GetInt32 < 1
                .RawDriver = _Row.Field("OrgDriver").GetString

                .ShiftDbID = _Row.Field("ID").GetInt32
                .ShiftTypeDB = KsContappshifttype.RpSchicht
                .StartDate = _Row.Field("StartDate").GetDateTime

                .TpID = D1.TpID
                .TpIdNr = D1.TpIdNr

            End With

            ' Start branch: the corrected start values are taken. Meters 5 and 6 are copied
            ' unchanged from AddRawData because no box edits them. The transaction range runs from
            ' AddRawData's last number up to RawData's.
            If _Row.Field("fkRdStart").GetInt32 < 1 Then 'RdStart not in DB yet
                With Data
                    .EventDate = _clcSE.Start
                    .FahrPreis = _clcUmstz.Start
                    .KmBesetzt = _clcKmBes.Start
                    .KmTotal = _clcKmTot.Start
                    .Touren = _clcTour.Start
                    .UmsatzUhr(1) = _clcTim1.Start
                    .UmsatzUhr(2) = _clcTim2.Start
                    .UmsatzUhr(3) = _clcTim3.Start
                    .UmsatzUhr(4) = _clcTim4.Start
                    .UmsatzUhr(5) = D2.UmsatzUhr(5)
                    .UmsatzUhr(6) = D2.UmsatzUhr(6)
                    .Zuschlag = _clcZushl.Start
                    .TransActnSqNrFrom = D2.TransActnSqNrUpTo
                    .TransActnSqNrUpTo = D1.TransActnSqNrUpTo
                End With
                ' When both fkRdStart and fkRdEnde are below 1, only the start values above are
                ' set, matching IsShiftStart.
            ElseIf _Row.Field("fkRdEnde").GetInt32 < 1 Then 'RdEnde not in the DB yet
                ' End branch: the corrected end values are taken, and the transaction range is
                ' reversed, from RawData's last number up to AddRawData's. If fkRdStart and
                ' fkRdEnde are both 1 or more, no value fields are set and the function still
                ' returns True.
                With Data
                    .EventDate = _clcSE.Ende
                    .FahrPreis = _clcUmstz.Ende
                    .KmBesetzt = _clcKmBes.Ende
                    .KmTotal = _clcKmTot.Ende
                    .Touren = _clcTour.Ende
                    .UmsatzUhr(1) = _clcTim1.Ende
                    .UmsatzUhr(2) = _clcTim2.Ende
                    .UmsatzUhr(3) = _clcTim3.Ende
                    .UmsatzUhr(4) = _clcTim4.Ende
                    .UmsatzUhr(5) = D2.UmsatzUhr(5)
                    .UmsatzUhr(6) = D2.UmsatzUhr(6)
                    .Zuschlag = _clcZushl.Ende
                    .TransActnSqNrFrom = D1.TransActnSqNrUpTo
                    .TransActnSqNrUpTo = D2.TransActnSqNrUpTo
                End With
            End If

        Catch ex As Exception
            ' This is also reached when a calculator is still Nothing, because reading its Start
            ' or Ende then throws.
            QuavitoGetRepairData = False
        End Try
    End Function

    ''' <summary>
    ''' Attached on Load to every box's TextChanged. It finds the pair the sender belongs to and
    ''' reruns only that calculator, which reads the editable side and may write a clamped value
    ''' back.
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Writing a clamped value back into a textbox raises TextChanged again. This guard stops
        ' that recursion, and it also stops handling while QuavitoSetData fills the boxes.
        If _IsIntern Then Exit Sub
        _IsIntern = True
        Try
            ' Either box of a pair triggers the same calculator. CalcInputs reads only the side
            ' that StartFix leaves editable, so a change in the locked box recomputes with the
            ' editable box's current value.
            If sender.Equals(txtDatE) OrElse sender.Equals(txtDatS) Then
                _clcSE.CalcInputs()

            ElseIf sender.Equals(txtKmBe) OrElse sender.Equals(txtKmBs) Then
                _clcKmBes.CalcInputs()

            ElseIf sender.Equals(txtKmTe) OrElse sender.Equals(txtKmTs) Then
                _clcKmTot.CalcInputs()

            ElseIf sender.Equals(txtTourE) OrElse sender.Equals(txtTourS) Then
                _clcTour.CalcInputs()

            ElseIf sender.Equals(txtZuE) OrElse sender.Equals(TxtZuS) Then
                _clcZushl.CalcInputs()

            ElseIf sender.Equals(txtUmsE) OrElse sender.Equals(TxtUmsS) Then
                _clcUmstz.CalcInputs()

            ElseIf sender.Equals(txtTim1e) OrElse sender.Equals(txtTim1s) Then
                _clcTim1.CalcInputs()

            ElseIf sender.Equals(txtTim2e) OrElse sender.Equals(txtTim2s) Then
                _clcTim2.CalcInputs()

            ElseIf sender.Equals(txtTim3e) OrElse sender.Equals(txtTim3s) Then
                _clcTim3.CalcInputs()

            ElseIf sender.Equals(txtTim4e) OrElse sender.Equals(txtTim4s) Then
                _clcTim4.CalcInputs()
            End If

            ' Other queued events may run here. _IsIntern is cleared first, so any TextChanged
            ' raised by them is handled.
            _IsIntern = False
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
        End Try
        ' This is also reached when CalcInputs throws, so the flag never stays set after an
        ' exception. The exception itself is dropped.
        _IsIntern = False

    End Sub

    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Calculator for a pair of Decimal boxes. With StartFix False, only the start is read from its
    ''' box and may not fall below its initial value. With StartFix True, only the end is read and
    ''' may not rise above its initial value. Diff is end minus start, plus the overflow value when
    ''' the counter has wrapped.
    ''' </summary>
    Private Class CalcDecs
        Private CI As CultureInfo = CultureInfo.GetCultureInfo("de-DE")
        Private _txtS As ccQuavitoTextBoxDec = Nothing
        Private _txtE As ccQuavitoTextBoxDec = Nothing
        Private _LblDiff As Label

        Private _InitS As Decimal
        Private _InitE As Decimal
        ''' <summary>
        ''' Value a counter wraps at. It is added to the difference when the end reading lies below
        ''' the start.
        ''' </summary>
        Private _Overfl As Decimal

        Private _StartFix As Boolean
        Private _Start As Decimal
        Private _Ende As Decimal
        Private _Diff As Decimal

        ''' <summary>
        ''' Set when the last input had to be clamped. CalcInputs uses it to write the clamped value
        ''' back into the box.
        ''' </summary>
        Private _IsOverfl As Boolean = False

        Friend Sub New(ByVal xStart As ccQuavitoTextBoxDec, ByVal xEnde As ccQuavitoTextBoxDec, ByVal lblDiff As Label, ByVal xOverfl As Decimal, ByVal xStartFix As Boolean)
            _txtS = xStart
            _txtE = xEnde
            _LblDiff = lblDiff

            ' _InitS and _InitE are the clamping bounds and are fixed at construction. Later input
            ' changes only _Start and _Ende.
            _InitS = xStart.Value
            _Start = xStart.Value
            _InitE = xEnde.Value
            _Ende = xEnde.Value

            _Overfl = xOverfl
            _StartFix = xStartFix
        End Sub


        Friend Property Start() As Decimal
            Get
                Return _Start
            End Get
            Set(ByVal value As Decimal)
                ' When the end side is the editable one, the new value is ignored but the
                ' difference is still recomputed. Example: with an initial start of 5000, typing
                ' 4990 leaves _Start at 5000 and sets _IsOverfl.
                If Not _StartFix Then
                    _Start = value
                    If _Start < _InitS Then
                        _IsOverfl = True
                        _Start = _InitS
                    Else
                        _IsOverfl = False
                    End If
                End If
                CalcValues()
            End Set
        End Property


        Friend Property Ende() As Decimal
            Get
                Return _Ende
            End Get
            Set(ByVal value As Decimal)
                ' When StartFix is False, the value is stored without clamping and without
                ' recomputing the difference.
                _Ende = value
                If _StartFix Then
                    _Ende = value
                    ' Example: with an initial end of 5200, typing 5300 sets _Ende back to 5200
                    ' and _IsOverfl to True.
                    If _Ende > _InitE Then
                        _IsOverfl = True
                        _Ende = _InitE
                    Else
                        _IsOverfl = False
                    End If
                    CalcValues()
                End If
            End Set
        End Property


        Friend ReadOnly Property Diff() As Decimal
            Get
                Return _Diff
            End Get
        End Property

        Friend ReadOnly Property StartFix() As Boolean
            Get
                Return _StartFix
            End Get
        End Property

        ''' <summary>
        ''' The editable box is read through the property so that clamping applies. A clamped value
        ''' is written back into the box, which raises TextChanged again while the caller still
        ''' holds _IsIntern.
        ''' </summary>
        Friend Sub CalcInputs()
            If _StartFix Then
                Ende = _txtE.Value
                If _IsOverfl Then _txtE.Value = Ende
            Else
                Start = _txtS.Value
                If _IsOverfl Then _txtS.Value = Start
            End If
        End Sub

        Private Sub CalcValues()
            If _StartFix Then
                'ENDE INPUT VARIABLE
                If _Start > _Ende Then
                    ' Example: Start 99950, Ende 30 and an overflow of 100000 give 30 + 100000 -
                    ' 99950 = 80. Equal start and end take the other branch and give 0.
                    _Diff = _Ende + _Overfl - _Start
                Else
                    _Diff = _Ende - Start
                End If
            Else
                If _Ende < _Start Then
                    _Diff = _Ende + _Overfl - _Start
                Else
                    _Diff = Ende - Start
                End If
            End If
            If _LblDiff IsNot Nothing Then
                ' The difference uses the end box's Format so it matches the boxes' own display.
                _LblDiff.Text = _Diff.ToString(_txtE.Format, CI)
                _LblDiff.Refresh()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Integer version of CalcDecs with the same clamping and wrap rules, used for the tour
    ''' counter.
    ''' </summary>
    Private Class CalcInts
        Private CI As CultureInfo = CultureInfo.GetCultureInfo("de-DE")
        Private _txtS As ccQuavitoTextBoxInt32 = Nothing
        Private _txtE As ccQuavitoTextBoxInt32 = Nothing
        Private _LblDiff As Label

        Private _InitS As Integer
        Private _InitE As Integer
        Private _Overfl As Integer

        Private _StartFix As Boolean
        Private _Start As Integer
        Private _Ende As Integer
        Private _Diff As Integer

        Private _IsOverfl As Boolean = False

        Friend Sub New(ByVal xStart As ccQuavitoTextBoxInt32, ByVal xEnde As ccQuavitoTextBoxInt32, ByVal lblDiff As Label, ByVal xOverfl As Integer, ByVal xStartFix As Boolean)
            _txtS = xStart
            _txtE = xEnde
            _LblDiff = lblDiff

            _InitS = xStart.Value
            _Start = xStart.Value
            _InitE = xEnde.Value
            _Ende = xEnde.Value

            _Overfl = xOverfl
            _StartFix = xStartFix
        End Sub


        Friend Property Start() As Integer
            Get
                Return _Start
            End Get
            Set(ByVal value As Integer)
                ' Same clamp as in CalcDecs: with an initial 120 tours, typing 118 resets the
                ' start to 120 and marks the box for rewriting.
                If Not _StartFix Then
                    _Start = value
                    If _Start < _InitS Then
                        _IsOverfl = True
                        _Start = _InitS
                    Else
                        _IsOverfl = False
                    End If
                End If
                CalcValues()
            End Set
        End Property


        Friend Property Ende() As Integer
            Get
                Return _Ende
            End Get
            Set(ByVal value As Integer)
                _Ende = value
                If _StartFix Then
                    _Ende = value
                    If _Ende > _InitE Then
                        _IsOverfl = True
                        _Ende = _InitE
                    Else
                        _IsOverfl = False
                    End If
                    CalcValues()
                End If
            End Set
        End Property


        Friend ReadOnly Property Diff() As Integer
            Get
                Return _Diff
            End Get
        End Property

        Friend ReadOnly Property StartFix() As Boolean
            Get
                Return _StartFix
            End Get
        End Property

        Friend Sub CalcInputs()
            If _StartFix Then
                Ende = _txtE.Value
                If _IsOverfl Then _txtE.Value = Ende
            Else
                Start = _txtS.Value
                If _IsOverfl Then _txtS.Value = Start
            End If
        End Sub

        Private Sub CalcValues()
            If _StartFix Then
                'ENDE INPUT VARIABLE
                If _Start > _Ende Then
                    ' Example with the tour wrap of 100000: start 99998 and end 3 give 3 + 100000
                    ' - 99998 = 5.
                    _Diff = _Ende + _Overfl - _Start
                Else
                    _Diff = _Ende - Start
                End If
            Else
                If _Ende < _Start Then
                    _Diff = _Ende + _Overfl - _Start
                Else
                    _Diff = Ende - Start
                End If
            End If
            If _LblDiff IsNot Nothing Then
                _LblDiff.Text = _Diff.ToString(_txtE.Format, CI)
                _LblDiff.Refresh()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Date calculator for a pair of text boxes holding texts in cFMT. Clamping follows CalcDecs,
    ''' but there is no wrap, so an end before the start gives a negative Diff.
    ''' </summary>
    Private Class CalcDates
        Private Const cFMT As String = "dd/MM/yyyy HH:mm"

        Private CI As CultureInfo = CultureInfo.GetCultureInfo("de-DE")
        Private _txtS As ccQuavitoTextBox = Nothing
        Private _txtE As ccQuavitoTextBox = Nothing
        Private _LblDiff As Label

        Private _InitS As DateTime
        Private _InitE As DateTime

        Private _StartFix As Boolean
        Private _Start As DateTime
        Private _Ende As DateTime
        Private _Diff As TimeSpan

        Private _IsOverfl As Boolean = False

        ''' <summary>
        ''' Takes the dates directly and leaves the boxes and the label Nothing.
        ''' </summary>
        Friend Sub New(ByVal xStart As DateTime, ByVal xEnde As DateTime, ByVal xStartFix As Boolean)
            _InitS = xStart
            _Start = xStart
            _InitE = xEnde
            _Ende = xEnde

            _StartFix = xStartFix
        End Sub

        Friend Sub New(ByVal xStart As ccQuavitoTextBox, ByVal xEnde As ccQuavitoTextBox, ByVal lblDiff As Label, ByVal xStartFix As Boolean)
            _txtS = xStart
            _txtE = xEnde
            _LblDiff = lblDiff

            ' A date text that does not parse throws here. QuavitoSetData then returns False, and
            ' the calculators after _clcSE are not rebuilt for this row.
            _InitS = DateTime.Parse(xStart.Text, CI)
            _Start = _InitS
            ' Both texts were just written by QuavitoSetData in the same culture and format, so
            ' they parse back to the minute.
            _InitE = DateTime.Parse(xEnde.Text, CI)
            _Ende = _InitE

            _StartFix = xStartFix
        End Sub

        Friend Property Start() As DateTime
            Get
                Return _Start
            End Get
            Set(ByVal value As DateTime)
                If Not _StartFix Then
                    _Start = value
                    If _Start < _InitS Then
                        _IsOverfl = True
                        _Start = _InitS
                    Else
                        _IsOverfl = False
                    End If
                End If
                CalcValues()
            End Set
        End Property

        ''' <summary>
        ''' Start as text in cFMT. The setter parses with CI. Text that does not parse is ignored,
        ''' leaving Start, the difference and _IsOverfl as they were. Concatenating with
        ''' String.Empty turns Nothing into an empty string before Trim.
        ''' </summary>
        Friend Property StartTxt() As String
            Get
                Return _Start.ToString(cFMT, CI)
            End Get
            Set(ByVal value As String)
                Try
                    Start = DateTime.Parse((String.Empty & value).Trim, CI)
                Catch ex As Exception
                End Try
            End Set
        End Property

        Friend Property Ende() As DateTime
            Get
                Return _Ende
            End Get
            Set(ByVal value As DateTime)
                _Ende = value
                If _StartFix Then
                    _Ende = value
                    If _Ende > _InitE Then
                        _IsOverfl = True
                        _Ende = _InitE
                    Else
                        _IsOverfl = False
                    End If
                    CalcValues()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same as StartTxt, but for the end date, with the clamp and recalculation of Ende.
        ''' </summary>
        Friend Property EndeTxt() As String
            Get
                Return _Ende.ToString(cFMT, CI)
            End Get
            Set(ByVal value As String)
                Try
                    Ende = DateTime.Parse((String.Empty & value).Trim, CI)
                Catch ex As Exception
                End Try
            End Set
        End Property


        Friend ReadOnly Property Diff() As TimeSpan
            Get
                Return _Diff
            End Get
        End Property

        Friend ReadOnly Property StartFix() As Boolean
            Get
                Return _StartFix
            End Get
        End Property

        ''' <summary>
        ''' Dates are read and written as text. A clamped value is written back in cFMT, so clamped
        ''' input is shown again in the full format.
        ''' </summary>
        Friend Sub CalcInputs()
            If _StartFix Then
                EndeTxt = _txtE.Text
                If _IsOverfl Then _txtE.Text = EndeTxt
            Else
                StartTxt = _txtS.Text
                If _IsOverfl Then _txtS.Text = StartTxt
            End If
        End Sub

        Private Sub CalcValues()
            ' Diff is end minus start with no wrap. The label color grades the shift length: under
            ' 8.75 hours it takes the parent's color, 8.75 to 10 hours gives Goldenrod, 10.001 to
            ' 12 gives LightCoral, and above 12 gives Red. Example: 06:00 to 15:30 is 9.5 hours,
            ' so Goldenrod.
            _Diff = _Ende.Subtract(_Start)
            Dim D As Double = _Diff.TotalHours
            If D < 8.75 Then
                _LblDiff.BackColor = _LblDiff.Parent.BackColor
            ElseIf D >= 8.75 AndAlso D <= 10.0 Then
                _LblDiff.BackColor = Color.Goldenrod
            ElseIf D >= 10.001 AndAlso D <= 12.0 Then
                _LblDiff.BackColor = Color.LightCoral
            ElseIf D > 12.0 Then
                _LblDiff.BackColor = Color.Red
            End If

            If _LblDiff IsNot Nothing Then
                ' TimeSpan's default text, so 9.5 hours shows as 09:30:00 and a negative span gets
                ' a leading minus.
                _LblDiff.Text = _Diff.ToString
                _LblDiff.Refresh()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The handlers are attached only on Load. Values set before Load raise no recalculation, which
    ''' is why QuavitoSetData calls CalcInputs itself.
    ''' </summary>
    Private Sub ucShiftRepS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Only direct children get handlers. A box inside a panel or group box is neither
            ' recalculated by txt_TextChanged nor re-enabled by QuavitoSetData.
            For Each C As Control In Me.Controls
                If TypeOf C Is ccQuavitoTextBox Then
                    AddHandler CType(C, ccQuavitoTextBox).TextChanged, AddressOf txt_TextChanged
                    AddHandler CType(C, ccQuavitoTextBox).Validated, AddressOf txt_Validated
                End If
                If TypeOf C Is ccQuavitoTextBoxDec Then
                    AddHandler CType(C, ccQuavitoTextBoxDec).TextChanged, AddressOf txt_TextChanged
                    AddHandler CType(C, ccQuavitoTextBoxDec).Validated, AddressOf txt_Validated
                End If
                If TypeOf C Is ccQuavitoTextBoxInt32 Then
                    AddHandler CType(C, ccQuavitoTextBoxInt32).TextChanged, AddressOf txt_TextChanged
                    AddHandler CType(C, ccQuavitoTextBoxInt32).Validated, AddressOf txt_Validated
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub


End Class
