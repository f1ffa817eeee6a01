' Turns one row of a shift's list into booking items, choosing account type, VAT index, sign and
' label from the row's type code. SetDataToBookItem first reads the payment type and tip from an
' optional special-data line in the row's "ADD" tag, or else from the "UB" and "failure" check
' boxes. It then fills the passed BkItm and may build companion items: a counter entry, a payment
' deduction and a tip entry. A fresh GUID string ties the companions to the main item through
' RelationID. The caller gets the items in a new ResultColl and a Boolean that is False when no
' VAT data exists for the shift's start date or any step throws.
Imports System.IO
Imports CmnHlp01
Imports CmnHlp02.CommonHelper01
Imports CmnHlp02.TextDateTime01
Imports CmnHlp02.TextFiles01
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.Gui

Partial Public Class ucShtDta2
    Inherits System.Windows.Forms.UserControl
    Implements ITmxGuiBaseMemberOld

#Region "Methods"
    ''' <summary>
    ''' ArtID chooses the booking case below. Values above -2 book against the given shift element.
    ''' -1 prepares BkItm but does not add it, and -2 or lower adds BkItm unchanged. BkItm is
    ''' changed in place and is the same object placed in ResultColl. ResultColl is replaced by a
    ''' new collection once the case handling finishes without error.
    ''' </summary>
    Private Function SetDataToBookItem( _
        ByVal Row As TmxCcListRow, _
        ByVal ArtID As Integer, _
        ByRef BkItm As TmxShiftAddBookItem, _
        ByRef Sht As TmxShiftAccountItemExt01, _
        ByRef Trip As TmxTripItem, _
        ByRef ResultColl As TmxShiftAddBookItemCol, _
        ByVal VATs As TmxVatDataItemCol) As Boolean
        ' Result stays True unless the VAT lookup fails or an exception is caught. It is the only
        ' return value; the items travel back through the ByRef parameters.
        Dim Result As Boolean = True
        Try

            ' TotalTip and TipForDriver keep their defaults (0 and False) when the row has no
            ' special data line. A tip can then only come from an amount object stored in the
            ' "failure" tag.
            Dim TotalTip As Decimal = 0
            Dim TipForDriver As Boolean = False
            ' PaymType 0 marks a booking without payment deduction (the 'Soll' branches below).
            ' Non-zero values make most cases link the deduction item BKAkt, but several cases
            ' test PaymType > 0 rather than <> 0.
            Dim PaymType As Integer
            ' Rates are looked up once for the shift's start date and later indexed by VatIDX: 1,
            ' 2 and 4 in the fixed cases, or the trip's own index in case 0. An index the rate
            ' table lacks throws, which ends in the catch.
            Dim VatData As TmxVatDataItem = VATs.GetVatItemForDate(Sht.StartDate)
            '
            If VatData Is Nothing Then
                ' Without rates no item can get a VATRate, so the method returns False at once and
                ' ResultColl stays as the caller passed it.
                Result = False
                GoTo Fin
            End If
            '
            Dim BitData As TmxSpecialBookData = Nothing
            ' The "ADD" tag may hold several text lines, and only a line starting with the
            ' BkDtaSpecial_v01: prefix, compared case-insensitively, is parsed. If several such
            ' lines exist, the last one wins because each match replaces BitData.
            If TypeOf Row.ListItem("ADD").Tag Is String Then
                Dim SRdr As New StringReader(CType(Row.ListItem("ADD").Tag, String))
                Dim Ln As String = Nothing
                ' ReadLine returns Nothing after the last line, which ends the loop; empty lines
                ' are skipped by the IsNullOrEmpty test.
                Do
                    Ln = SRdr.ReadLine
                    If Not String.IsNullOrEmpty(Ln) Then
                        If Ln.ToLower.StartsWith("BkDtaSpecial_v01:".ToLower) Then
                            BitData = New TmxSpecialBookData
                            BitData.FromDataLine(Ln)
                        End If
                    End If
                Loop Until Ln Is Nothing
            End If
            If BitData IsNot Nothing Then
                ' A checked "UB" box only fills in a missing payment type: an explicit ZahlartID
                ' from the data line is kept, and 0 becomes 9.
                If Row.ListItem("UB").Checked And (BitData.ZahlartID = 0) Then
                    BitData.ZahlartID = 9 'Unbar
                End If
                '
                PaymType = BitData.ZahlartID
                TotalTip = BitData.TipAmnt
                ' TipForDriver holds the negation of TipIsDriver. True selects the entrepreneur
                ' tip types 1141/1142 and their labels below; False selects the driver type 1140.
                TipForDriver = Not BitData.TipIsDriver
            Else
                ' Without a data line the payment type comes only from the "UB" box (9 or 0), and
                ' the tip stays 0.
                If Row.ListItem("UB").Checked Then
                    PaymType = 9
                Else
                    PaymType = 0
                End If
                ' A checked "failure" box with no data line gets a synthetic BitData. Later steps
                ' then use its BuchText as the label and append its data line to AddData, just as
                ' for a parsed line.
                If Row.ListItem("failure").Checked Then
                    BitData = New TmxSpecialBookData
                    With BitData
                        .ArtIDx = 0
                        .BuchText = "Ausbuchung Fehlfahrt"
                        .ZahlartID = 0
                    End With
                End If
                '
            End If
            '
            Dim RelID As String = System.Guid.NewGuid.ToString
            '
            Dim BKABKI As TmxShiftAddBookItem = Nothing 'Ausbuchung bar(ohne UST)/Ausbuchung unbar (mit UST)
            ' RelID (above) links the items of one call. The counter entry BKABKI and the
            ' deduction BKAkt carry it unchanged, while BkItm gets it prefixed with "!=>" in the
            ' cases that build companions. BKABKIAkt is the optional tip item, built only in case
            ' 50.
            Dim BKABKIAkt As TmxShiftAddBookItem = Nothing
            ' BKAkt is always created but only reaches ResultColl when a case sets BkAboUnb; for
            ' ArtID <= -2 it stays empty.
            Dim BKAkt As New TmxShiftAddBookItem 'Aktivierung der Ausbuchung
            ' These two flags decide, after the Select, which optional items are added to
            ' ResultColl.
            Dim BkAboUnb As Boolean = False
            Dim BkTipAdd As Boolean = False
            ' ZustzLabelling stays empty unless BitData exists. Each case tests its length to
            ' choose between a fixed German label and the user's BuchText.
            Dim ZustzLabelling As String = String.Empty
            Dim ZustzAddData As String = String.Empty
            ' Preise is only assigned when ArtID > -2, and the cases that read Preise.Tip or
            ' Preise.Sum rely on that.
            Dim Preise As TmxAmountData = Nothing
            '
            If ArtID > -2 Then
                '
                'Aufruf gehört zu einem bestimmten Shift-Element
                BkItm.Date = Sht.StartDate
                '
                If Trip Is Nothing Then
                    ' AddData records the shift, preceded by the trip when one is given, one data
                    ' line per line. AddDataFmt is then set to "Mixed" for this multi-line
                    ' content.
                    BkItm.AddData = New TmxBookItemAddDataRelatedShift(Sht).ToDataLine(True)
                Else
                    BkItm.AddData = _
                    New TmxBookItemAddDataRelatedTrip(Trip, Sht).ToDataLine(True) & vbNewLine & _
                    New TmxBookItemAddDataRelatedShift(Sht).ToDataLine(True)
                    With Trip
                        ' Trip is passed ByRef, so this DisplayMode change reaches the caller.
                        .DisplayMode = -1
                    End With
                    '
                    '
                End If
                BkItm.AddDataFmt = "Mixed"
                '
                If BitData IsNot Nothing Then
                    ZustzLabelling = BitData.BuchText
                    ZustzAddData = BitData.ToDataLine(True)
                    '
                    With BkItm
                        ' The special data line is appended after the trip and shift lines. Cases
                        ' 0, 1 and 9 later rebuild or copy AddData.
                        .AddData &= vbNewLine & BitData.ToDataLine(True)
                    End With
                    '
                End If
                '
                If TypeOf Row.ListItem("failure").Tag Is TmxAmountData Then
                    ' An amount object stored in the "failure" tag takes precedence over the
                    ' "betr" cell. Otherwise the amount is built from the cell value and the
                    ' parsed tip, and CDec throws if the cell value cannot be converted, ending in
                    ' a False result.
                    Preise = CType(Row.ListItem("failure").Tag, TmxAmountData)
                Else
                    Preise = New TmxAmountData
                    With Preise
                        .Sum = CDec(Row.ListItem("betr").Value)
                        .Tip = TotalTip
                        ' CalcClass in CalcBaseSumTip mode fills the remaining fields from Sum and
                        ' Tip. The Price read below is taken from this object after the call.
                        .CalcClass(TmxAmountData.CalcModes.CalcBaseSumTip)
                    End With
                End If
                '
                If ArtID <> 0 Then
                    ' The main item's amount is Preise.Price, except in case 0, which books the
                    ' trip's own price and therefore needs a Trip; a Nothing trip throws here.
                    BkItm.Amount = Preise.Price
                Else
                    BkItm.Amount = Trip.Price
                End If
                ' BKAkt is prefilled as a deduction of Preise.Sum with multiplier -1 and type
                ' 1300. The cases only add a label, and in case 1 also AddData and a tip
                ' reduction.
                With BKAkt
                    .RelationID = RelID
                    .Date = Sht.StartDate
                    .Amount = Preise.Sum
                    .fkDataTypeID = 1300
                    '
                    .BasePrice = Preise.Sum
                    .Quantity = 1
                    .Multiplier = -1
                End With
            End If
            '
            Select Case ArtID
                ' Case 0 reverses a trip. The account follows the trip's VAT index, e.g. VatIDX 2
                ' gives type 1102. The amount is negated, so a trip price of 25.00 books -25.00
                ' with multiplier 1.
                Case 0 'Fehlfahrt
                    With BkItm
                        .VatIDX = Trip.VatIDX
                        .fkDataTypeID = 1100 + Trip.VatIDX
                        .VATRate = VatData.VatRates(.VatIDX)
                        'Vorzeichenänderung:
                        .Amount = .Amount * -1
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            .Labelling = "Ausbuchung Fehlfahrt (" & VatData.VatRates(.VatIDX).ToString("#0.0") & " %)"
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                        ' AddData is rebuilt from the trip alone, dropping the shift line set
                        ' earlier; the special data line is then appended again if present.
                        .AddData = New TmxBookItemAddDataRelatedTrip(Trip, Sht).ToDataLine(True)
                        If BitData IsNot Nothing Then
                            .AddDataFmt = "Mixed"
                            .AddData &= vbNewLine & BitData.ToDataLine(True)
                        End If
                    End With
                ' Case 1 splits a courier trip into two items. The counter entry BKABKI removes
                ' the amount at VatIDX 2 (type 1102), and the main item is re-booked at VatIDX 1
                ' (type 1111). Example: a price of 30.00 gives BKABKI -30.00 and BkItm 30.00,
                ' linked by RelID.
                Case 1 'Botenfahrt
                    BKABKI = New TmxShiftAddBookItem
                    With BKABKI
                        .Date = Sht.StartDate
                        .Amount = -BkItm.Amount
                        .fkDataTypeID = 1102
                        .VatIDX = 2
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            .Labelling = "Abzug für ""Botenfahrt"""
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                        .RelationID = RelID
                    End With
                    Dim BkAbzgData As String = String.Empty
                    '
                    With BkItm
                        .fkDataTypeID = 1111
                        .VatIDX = 1
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If BitData IsNot Nothing Then
                            .Labelling = BitData.BuchText
                        Else
                            .Labelling = "Botenfahrt lt. Taxameter"
                        End If
                        .Multiplier = 1
                        .RelationID = "!=>" & RelID
                        ' BkAbzgData saves the AddData built above, including any special data
                        ' line, for BKAkt before BkItm's AddData is rebuilt without that line.
                        BkAbzgData = .AddData
                        If Trip Is Nothing Then
                            BkItm.AddData = New TmxBookItemAddDataRelatedShift(Sht).ToDataLine(True)
                        Else
                            BkItm.AddData = _
                            New TmxBookItemAddDataRelatedTrip(Trip, Sht).ToDataLine(True) & vbNewLine & _
                            New TmxBookItemAddDataRelatedShift(Sht).ToDataLine(True)
                        End If
                    End With
                    'Bar/UnBar:
                    If PaymType <> 0 Then
                        With BKAkt
                            .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Botenf. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                            .AddData = BkAbzgData
                            '
                            .fkDataTypeID = 1300
                            ' Only case 1 subtracts the tip from the deduction, so BKAkt books Sum
                            ' minus Tip. Example: Sum 30.00 and Tip 2.00 give 28.00 before the -1
                            ' multiplier.
                            .Amount -= Preise.Tip
                        End With
                        BkAboUnb = True
                    End If
                ' Cases 2, 4, 6, 8/10, 11 and 12 to 14 book only BkItm under a fixed type and VAT
                ' index. With a non-zero payment type they also link BKAkt, whose %%Zahlart%%
                ' placeholder is filled in after the Select.
                Case 2 'Botenfahrt ohne Taxameter
                    With BkItm
                        '
                        .fkDataTypeID = 1111
                        .VatIDX = 1
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            .Labelling = "Botenfahrt ohne Taxameter"
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                    End With
                    'Bar/UnBar:
                    If PaymType <> 0 Then
                        BkItm.RelationID = "!=>" & RelID
                        With BKAkt
                            .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Botenf. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                        End With
                        BkAboUnb = True
                    End If
                ' Case 3 with a positive payment type books the item out under type 1300 with
                ' multiplier -1. Otherwise it books only the tip, as a driver or entrepreneur tip
                ' at VatIDX 2.
                Case 3 'Trinkgeld
                    If PaymType > 0 Then
                        With BkItm
                            .fkDataTypeID = 1300
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            If ZustzLabelling.Length = 0 Then
                                .Labelling = "Ausbuchung Personenfahrt " & BkItm.VATRate.ToString("#0.0") & " % (" & GetTextOfPaymTypeID(PaymType) & ")"
                            Else
                                .Labelling = ZustzLabelling
                                Dim PaymName As String = GetTextOfPaymTypeID(PaymType)
                                ' The payment name is appended only when the user's label has none
                                ' of the listed ausbuchung markers, compared in lower case. A
                                ' label such as "Fahrt (Ausbuchung unbar)" is therefore left as it
                                ' is.
                                If (ZustzLabelling.ToLower.IndexOf(" ausbuchung ") < 0) And _
                                (ZustzLabelling.ToLower.IndexOf("(ausbuchung)") < 0) And _
                                (ZustzLabelling.ToLower.IndexOf("(ausbuchung unbar)") < 0) And _
                                (ZustzLabelling.ToLower.IndexOf("(ausbuchung/unbar)") < 0) And _
                                (ZustzLabelling.ToLower.IndexOf("(ausbuchung " & PaymName.ToLower & ")") < 0) And _
                                (ZustzLabelling.ToLower.IndexOf("(ausbuchung/" & PaymName.ToLower & ")") < 0) Then
                                    .Labelling &= " (Ausbuchung " & GetTextOfPaymTypeID(PaymType) & ")"
                                End If

                            End If
                            .Multiplier = -1
                        End With
                    Else 'Sollnatur
                        With BkItm
                            '
                            If TipForDriver Then
                                .fkDataTypeID = 1141
                                .Labelling = "Trinkgeld Unternehmer erm."
                            Else
                                .fkDataTypeID = 1140
                                .Labelling = "Trinkgeld Fahrer"
                            End If
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            ' In this tip branch BkItm's amount becomes Preise.Tip, so a zero tip
                            ' still yields an item with amount 0 in ResultColl.
                            .BasePrice = Preise.Tip
                            .Quantity = 1
                            .Multiplier = 1
                            .Amount = Preise.Tip
                        End With
                    End If
                Case 4 'Personenfahrt ohne Taxameter und weniger als 50 km
                    With BkItm
                        '
                        .fkDataTypeID = 1102
                        .VatIDX = 2
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            .Labelling = "Personenfahrt ohne Taxameter, weniger 50 km"
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                    End With
                    'Bar/UnBar:
                    If PaymType <> 0 Then
                        BkItm.RelationID = "!=>" & RelID
                        With BKAkt
                            .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) Persnenf. ohne Taxam. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                        End With
                        BkAboUnb = True
                    End If
                ' For 52, both payment branches add the counter entry BKABKI at VatIDX 2 and move
                ' the main item to VatIDX 1 (type 1101), and only the positive-payment branch also
                ' adds BKAkt. For 5, a positive payment type books out under 1300; otherwise only
                ' the tip is booked, at VatIDX 1.
                Case 5, 52 'Personenfahrt mehr als 50 km mit oder ohne Taxameter
                    If PaymType > 0 Then
                        If ArtID = 52 Then
                            BKABKI = New TmxShiftAddBookItem
                            With BKABKI
                                .Date = Sht.StartDate
                                .Amount = -BkItm.Amount
                                .fkDataTypeID = 1102
                                .VatIDX = 2
                                .VATRate = VatData.VatRates(.VatIDX)
                                .BasePrice = .Amount
                                .Quantity = 1
                                .Labelling = "Abzug für Personenfahrt " & .VATRate.ToString("#0.0") & " % mit Taxameter (" & BkItm.Amount.ToString("#,##0.00") & ")"
                                .Multiplier = 1
                                .RelationID = RelID
                            End With
                            '
                            With BkItm
                                .fkDataTypeID = 1101
                                .VatIDX = 1
                                .VATRate = VatData.VatRates(.VatIDX)
                                .BasePrice = .Amount
                                .Quantity = 1
                                If ZustzLabelling.Length = 0 Then
                                    .Labelling = "Personenfahrt weiter als 50 km mit Taxameter"
                                Else
                                    .Labelling = ZustzLabelling
                                End If
                                .Multiplier = 1
                                .RelationID = "!=>" & RelID
                            End With
                            ' Inside the PaymType > 0 branch this test always passes, so case 52
                            ' with a positive payment type always adds BKAkt.
                            If PaymType <> 0 Then
                                With BKAkt
                                    .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Personenf. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                                End With
                                BkAboUnb = True
                            End If
                            '
                        Else
                            'Aboutnehmung Fahrt:
                            With BkItm
                                .fkDataTypeID = 1300
                                .VatIDX = 1
                                .VATRate = VatData.VatRates(.VatIDX)
                                .BasePrice = .Amount
                                .Quantity = 1
                                If ZustzLabelling.Length = 0 Then
                                    .Labelling = "Ausbuchung Personenfahrt " & BkItm.VATRate.ToString("#0.0") & " % (" & GetTextOfPaymTypeID(PaymType) & ")"
                                Else
                                    .Labelling = ZustzLabelling
                                    Dim PaymName As String = GetTextOfPaymTypeID(PaymType)
                                    If (ZustzLabelling.ToLower.IndexOf(" ausbuchung ") < 0) And _
                                    (ZustzLabelling.ToLower.IndexOf("(ausbuchung)") < 0) And _
                                    (ZustzLabelling.ToLower.IndexOf("(ausbuchung unbar)") < 0) And _
                                    (ZustzLabelling.ToLower.IndexOf("(ausbuchung/unbar)") < 0) And _
                                    (ZustzLabelling.ToLower.IndexOf("(ausbuchung " & PaymName.ToLower & ")") < 0) And _
                                    (ZustzLabelling.ToLower.IndexOf("(ausbuchung/" & PaymName.ToLower & ")") < 0) Then
                                        .Labelling &= " (Ausbuchung " & GetTextOfPaymTypeID(PaymType) & ")"
                                    End If
                                End If
                                .Multiplier = -1
                            End With
                        End If
                    Else 'PaymType = 0(Sollbuchung)
                        ' With payment type 0 or below, case 52 builds the same pair without
                        ' BKAkt, so the counter entry and the main item are its only results.
                        If ArtID = 52 Then
                            BKABKI = New TmxShiftAddBookItem
                            With BKABKI
                                .Date = Sht.StartDate
                                .Amount = -BkItm.Amount
                                .fkDataTypeID = 1102
                                .VatIDX = 2
                                .VATRate = VatData.VatRates(.VatIDX)
                                .BasePrice = .Amount
                                .Quantity = 1
                                .Labelling = "Abzug für Personenfahrt " & .VATRate.ToString("#0.0") & " % mit Taxameter (" & BkItm.Amount.ToString("#,##0.00") & ")"
                                .Multiplier = 1
                                .RelationID = RelID
                            End With
                            '
                            With BkItm
                                .fkDataTypeID = 1101
                                .VatIDX = 1
                                .VATRate = VatData.VatRates(.VatIDX)
                                .BasePrice = .Amount
                                .Quantity = 1
                                If ZustzLabelling.Length = 0 Then
                                    .Labelling = "Personenfahrt weiter als 50 km mit Taxameter"
                                Else
                                    .Labelling = ZustzLabelling
                                End If
                                .Multiplier = 1
                                .RelationID = "!=>" & RelID
                            End With
                        Else
                            With BkItm
                                '
                                .Date = Sht.StartDate
                                If TipForDriver Then
                                    .fkDataTypeID = 1142
                                    .Labelling = "Trinkgeld Unternehmer voll"
                                Else
                                    .fkDataTypeID = 1140
                                    .Labelling = "Trinkgeld Fahrer"
                                End If
                                .VatIDX = 1
                                .VATRate = VatData.VatRates(.VatIDX)
                                .BasePrice = Preise.Tip
                                .Quantity = 1
                                .Multiplier = 1
                                .Amount = Preise.Tip
                            End With
                        End If
                    End If
                ' Case 50 mirrors case 52 with the VAT indexes swapped: BKABKI removes the amount
                ' at VatIDX 1 (type 1101) and BkItm books it at VatIDX 2 (type 1102). Both payment
                ' branches build this pair.
                Case 50 'Personenfahrt mehr als 50 km Pflichtb(Fahrtdaten aus Sht)
                    If PaymType > 0 Then
                        BKABKI = New TmxShiftAddBookItem
                        With BKABKI
                            .Date = Sht.StartDate
                            .Amount = -BkItm.Amount
                            .fkDataTypeID = 1101
                            .VatIDX = 1
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            .Labelling = "Abzug für Personenfahrt " & .VATRate.ToString("#0.0") & " % mit Taxameter (" & BkItm.Amount.ToString("#,##0.00") & ")"
                            .Multiplier = 1
                            .RelationID = RelID
                        End With
                        '
                        With BkItm
                            .fkDataTypeID = 1102
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            If ZustzLabelling.Length = 0 Then
                                .Labelling = "Personenf. weiter als 50 km mit Taxam. im Pfichtfahrgeb."
                            Else
                                .Labelling = ZustzLabelling
                            End If
                            .Multiplier = 1
                            .RelationID = "!=>" & RelID
                        End With
                        If PaymType <> 0 Then
                            With BKAkt
                                .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Personenf. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                            End With
                            BkAboUnb = True
                        End If
                        '
                    Else 'PaymType = 0(Sollbuchung)
                        '
                        BKABKI = New TmxShiftAddBookItem
                        With BKABKI
                            .Date = Sht.StartDate
                            .Amount = -BkItm.Amount
                            .fkDataTypeID = 1101
                            .VatIDX = 1
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            .Labelling = "Abzug für Personenfahrt " & .VATRate.ToString("#0.0") & " % mit Taxameter (" & BkItm.Amount.ToString("#,##0.00") & ")"
                            .Multiplier = 1
                            .RelationID = RelID
                        End With
                        With BkItm
                            .fkDataTypeID = 1102
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            If ZustzLabelling.Length = 0 Then
                                .Labelling = "Personenf. weiter als 50 km mit Taxam. im Pflichtfahrgeb."
                            Else
                                .Labelling = ZustzLabelling
                            End If
                            .Multiplier = 1
                            .RelationID = "!=>" & RelID
                        End With
                        'Trinkgeld:
                        '
                        BKABKIAkt = New TmxShiftAddBookItem
                        ' With payment type 0 a separate tip item is built here, unlike the
                        ' tip-only cases where BkItm itself carries the tip. BkTipAdd is set only
                        ' for a non-zero tip, so a zero tip adds nothing.
                        With BKABKIAkt
                            .Date = Sht.StartDate
                            If TipForDriver Then
                                .fkDataTypeID = 1141
                                .Labelling = "Trinkgeld Unternehmer erm."
                            Else
                                .fkDataTypeID = 1140
                                .Labelling = "Trinkgeld Fahrer"
                            End If
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = Preise.Tip
                            .Quantity = 1
                            .Multiplier = 1
                            .Amount = Preise.Tip
                            BkTipAdd = Preise.Tip <> 0
                        End With
                    End If
                Case 6 'Personenfahrt ohne Taxameter und mehr als 50 km
                    With BkItm
                        .fkDataTypeID = 1101
                        .VatIDX = 1
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            .Labelling = "Personenfahrt weiter als 50 km ohne Taxameter"
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                    End With
                    'UnBar:
                    If PaymType <> 0 Then
                        BkItm.RelationID = "!=>" & RelID
                        With BKAkt
                            .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Pers.fht. ohne Taxam. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                        End With
                        BkAboUnb = True
                    End If
                ' Case 7 books out with type 1303 and multiplier -1 for a positive payment type;
                ' otherwise it books only the tip at VatIDX 2. It never links BKAkt.
                Case 7 'Krankenfahrt mit Taxameter
                    If PaymType > 0 Then
                        With BkItm
                            .fkDataTypeID = 1303
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            If ZustzLabelling.Length = 0 Then
                                .Labelling = "Ausbuchung Krankenfahrt " & .VATRate.ToString("#0.0") & " % (" & GetTextOfPaymTypeID(PaymType) & ")"
                            Else
                                .Labelling = ZustzLabelling
                            End If
                            .Multiplier = -1
                        End With
                        '
                    Else 'Sollnatur
                        With BkItm
                            '
                            If TipForDriver Then
                                .fkDataTypeID = 1141
                                .Labelling = "Trinkgeld Unternehmer erm."
                            Else
                                .fkDataTypeID = 1140
                                .Labelling = "Trinkgeld Fahrer"
                            End If
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = Preise.Tip
                            .Quantity = 1
                            .Multiplier = 1
                            .Amount = Preise.Tip
                        End With
                    End If
                ' Cases 8 and 10 share type 1112 and differ only in VAT index (8 uses 2, 10 uses
                ' 1) and in the default label.
                Case 8, 10 'Krankenfahrt ohne Taxameter weniger als 50 km(8) oder mehr als 50 km(10)
                    With BkItm
                        .fkDataTypeID = 1112
                        If ArtID = 8 Then
                            .VatIDX = 2
                        Else
                            .VatIDX = 1
                        End If
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            If ArtID = 8 Then
                                .Labelling = "Krankenfahrt ohne Taxameter, kürzer 50 km"
                            Else
                                .Labelling = "Krankenfahrt ohne Taxameter, weiter als 50 km"
                            End If
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                    End With
                    'UnBar:
                    If PaymType <> 0 Then
                        BkItm.RelationID = "!=>" & RelID
                        With BKAkt
                            .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Krankenf. ohne Taxam. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                        End With
                        BkAboUnb = True
                    End If
                ' Case 9 follows the case 52 pattern for a medical trip: BKABKI at VatIDX 2 (type
                ' 1102) and BkItm at VatIDX 1 (type 1112). Unlike 52, a user label replaces the
                ' counter entry's label, and BkItm takes BuchText whenever BitData exists.
                Case 9 'Krankenfahrt mehr als 50 km mit Taxameter
                    If PaymType > 0 Then
                        BKABKI = New TmxShiftAddBookItem
                        With BKABKI
                            .Date = Sht.StartDate
                            .Amount = -BkItm.Amount
                            .fkDataTypeID = 1102
                            .VatIDX = 2
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            If ZustzLabelling.Length = 0 Then
                                .Labelling = "Abzug für Krankenfahrt " & .VATRate.ToString("#0.0") & " % mit Taxameter (" & BkItm.Amount.ToString("#,##0.00") & ")"
                            Else
                                .Labelling = ZustzLabelling
                            End If
                            .Multiplier = 1
                            .RelationID = RelID
                        End With
                        '
                        With BkItm
                            .fkDataTypeID = 1112
                            .VatIDX = 1
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = .Amount
                            .Quantity = 1
                            If BitData IsNot Nothing Then
                                .Labelling = BitData.BuchText
                            Else
                                .Labelling = "Krankenfahrt lt. Taxameter"
                            End If
                            .Multiplier = 1
                            .RelationID = "!=>" & RelID
                        End With
                        If PaymType <> 0 Then
                            With BKAkt
                                .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Krankenf. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                            End With
                            BkAboUnb = True
                        End If
                        '
                    Else 'PaymType = 0(Sollbuchung)
                        ' With payment type 0 or below, case 9 books only the tip at VatIDX 1,
                        ' with no counter entry.
                        With BkItm
                            '
                            If TipForDriver Then
                                .fkDataTypeID = 1142
                                .Labelling = "Trinkgeld Unternehmer voll"
                            Else
                                .fkDataTypeID = 1140
                                .Labelling = "Trinkgeld Fahrer"
                            End If
                            .VatIDX = 1
                            .VATRate = VatData.VatRates(.VatIDX)
                            .BasePrice = Preise.Tip
                            .Quantity = 1
                            .Multiplier = 1
                            .Amount = Preise.Tip
                        End With
                    End If
                ' Case 11 books under type 1104 at VatIDX 4, using whatever rate the VAT data
                ' holds at that index.
                Case 11 'Behindertenfahrt ohne USt.
                    With BkItm
                        .fkDataTypeID = 1104
                        .VatIDX = 4
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            .Labelling = "Behindertenfahrt ohne USt."
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                    End With
                    'UnBar:
                    If PaymType <> 0 Then
                        BkItm.RelationID = "!=>" & RelID
                        With BKAkt
                            .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Behind.fht. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                        End With
                        BkAboUnb = True
                    End If
                Case 12, 13, 14 'Schülerfahrt akt./pass.
                    'Only to book something!
                    With BkItm
                        ' ArtID - 12 maps 12, 13 and 14 to (1114, VatIDX 4), (1102, VatIDX 2) and
                        ' (1101, VatIDX 1).
                        Select Case (ArtID - 12)
                            Case 0
                                .fkDataTypeID = 1114
                                .VatIDX = 4
                            Case 1
                                .fkDataTypeID = 1102
                                .VatIDX = 2
                            Case 2
                                .fkDataTypeID = 1101
                                .VatIDX = 1
                        End Select
                        .VATRate = VatData.VatRates(.VatIDX)
                        .BasePrice = .Amount
                        .Quantity = 1
                        If ZustzLabelling.Length = 0 Then
                            .Labelling = "Schülerfahrt (MwSt. " & .VATRate.ToString("#0.0") & ")"
                        Else
                            .Labelling = ZustzLabelling
                        End If
                        .Multiplier = 1
                    End With
                    'UnBar:
                    If PaymType <> 0 Then
                        BkItm.RelationID = "!=>" & RelID
                        With BKAkt
                            .Labelling = "Abzug unb. Zhlg. (%%Zahlart%%) zur Schülerf. (" & BkItm.Amount.ToString("#,##0.00") & ", Tip: " & Preise.Tip.ToString("#,##0.00") & ")"
                        End With
                        BkAboUnb = True
                    End If
            End Select
            '
            'ResultColl will (usually) not be Nothing while returning from Me-Function!
            'and Precond: (ResultColl Is Nothing) is True
            ResultColl = New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.Adding)
            ' ResultColl has just been replaced by a new collection in Adding mode, so any
            ' collection the caller passed is discarded. Items are added in the order counter
            ' entry, main item, deduction, tip item. For ArtID <= -2, only BkItm is added, with no
            ' VAT calculation and none of the setup above.
            If ArtID > -2 Then
                'Aufruf gehört zu einem bestimmten Shift-Element
                '
                If BKABKI IsNot Nothing Then
                    With BKABKI
                        ' VAT is extracted from a gross amount as Amount - Amount / (100 + rate) *
                        ' 100, rounded to two places. Example: -119.00 at 19 % gives -119 - (-100)
                        ' = -19.00.
                        .VAT = Math.Round(.Amount - (.Amount / (100 + .VATRate)) * 100, 2)
                        If String.IsNullOrEmpty(.AddData) Then
                            ' A counter entry without AddData gets the trip data line. The format
                            ' is marked Mixed only when that line is non-empty.
                            .AddData = New TmxBookItemAddDataRelatedTrip(Trip, Sht).ToDataLine(True)
                            If .AddData.Length > 0 Then
                                .AddDataFmt = "Mixed"
                            End If
                        End If
                    End With
                    ResultColl.Add(BKABKI)
                End If
                '
                With BkItm
                    ' The main item's VAT uses the same formula with the rate its case chose. In
                    ' the tip branches this is the VAT contained in the tip.
                    .VAT = Math.Round(.Amount - (.Amount / (100 + .VATRate)) * 100, 2)
                End With
                ' ArtID -1 runs the common setup but matches no case. Its BkItm gets date,
                ' AddData, amount and VAT but is not added.
                If ArtID > -1 Then
                    ResultColl.Add(BkItm)
                End If
                '
                'BKAkt usually is not Nothing.
                '
                If BkAboUnb Then
                    With BKAkt
                        ' The deduction takes the main item's VAT index and rate, so it must be
                        ' finished after the case has set them. Its label placeholder is replaced
                        ' by the payment type's name only here.
                        .VatIDX = BkItm.VatIDX
                        .VATRate = BkItm.VATRate
                        .VAT = Math.Round(.Amount - (.Amount / (100 + .VATRate)) * 100, 2)
                        .Labelling = .Labelling.Replace("%%Zahlart%%", GetTextOfPaymTypeID(PaymType))
                        ' In case 1 AddData already holds the saved BkAbzgData; in the other cases
                        ' the trip data line is generated here.
                        If String.IsNullOrEmpty(.AddData) Then
                            .AddData = New TmxBookItemAddDataRelatedTrip(Trip, Sht).ToDataLine(True)
                            If .AddData.Length > 0 Then
                                .AddDataFmt = "Mixed"
                            End If
                        End If
                    End With
                    ResultColl.Add(BKAkt)
                End If
            Else
                'Botenaktivierung(wird wohl nicht mehr genutzt)
                ResultColl.Add(BkItm) '(ArtID=-2)
            End If
            ' BkTipAdd is only set in case 50 with payment type 0, so the tip item is appended
            ' last in that case alone.
            If BkTipAdd And (BKABKIAkt IsNot Nothing) Then
                ResultColl.Add(BKABKIAkt)
            End If
            '
        Catch ex As Exception
            ' Any exception, for example a Nothing Trip in case 0 or an unconvertible amount cell,
            ' yields False. ResultColl then holds either the caller's collection or the new one
            ' with whatever items were added before the failure.
            Result = False
        End Try
' The GoTo from the VAT check jumps here, past the Try block, so both exits share one Return.
Fin:
        Return Result
    End Function
#End Region

End Class
