Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Partial Public Class ucShtDta2
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Trägt eine Liste einer Ausgabekategorie in die Kategorienauwahlliste ein uns sezt die Einträge anteilig nach Währung, MwSt-Satz Anrechenbar... auf
    ''' </summary>
    ''' <param name="Bkitm"></param>
    ''' <remarks></remarks>
    Private Sub SetCostListEdtData(ByVal BkItm As QuavitoShiftAddBookItem)
        ''' mod 170630 - Anpassung für Storno vor 
        Dim val As New QuavitoCcListItem
        Dim Row As QuavitoCcListRow
        ' Reversal lines (fkStornoID > 0) are kept in _StornoCol and never shown in the list.
        If BkItm.fkStornoID > 0 Then
            Me._StornoCol.Add(BkItm)
            Exit Sub
        End If
        ' A line with a RelationID is shown only if it starts with "!=>". Lines with any other
        ' non-empty RelationID stay hidden.
        If Not String.IsNullOrEmpty(BkItm.RelationID) Then
            If Not BkItm.RelationID.StartsWith("!=>") Then
                '' Hier diesbetreffende Einträge nicht anzeigen - die sind Storno
                Exit Sub
            End If
        End If
        Row = LvwSelKst.Rows.Add()
        ' Row.Tag keeps the MyCloneStrB64 value of the line at load time, while the BETR cell tag
        ' set at the end holds the live object.
        Row.Tag = BkItm.MyCloneStrB64()
        Select Case BkItm.fkDataTypeID
            ' For tips the VAT rate comes from the data type ID (1120, 1121, 1122), not from
            ' VatIDX.
            Case 1120 To 1122
                val = Row.Add("Trinkgeld")
                val.Tag = "tip"
                Row.Add(BkItm.Labelling)
                Row.Add(BkItm.Amount)
                Select Case BkItm.fkDataTypeID
                    Case 1120
                        ' The cell shows the percentage, but its tag is a rate index: 0 for 0 %, 1
                        ' for 19 %, 2 for 7 %. Code reading the tag must use the index, not the
                        ' percent value.
                        val = Row.Add(0)
                        val.Tag = 0
                    Case 1121
                        val = Row.Add(7)
                        val.Tag = 2
                    Case 1122
                        val = Row.Add(19)
                        val.Tag = 1
                    Case Else
                        val = Row.Add(19)
                        val.Tag = 1
                End Select
                Row.Add("--,--")
                Row.Add("--,--")
                Row.Add("--,--")
            Case 1200
                val = Row.Add("Tanken")
                val.Tag = "tanken"
                Row.Add(BkItm.Labelling)
                Row.Add(BkItm.Amount)
                ' VatIDX 4 maps to 0 %, 2 to 7 %, 1 to 19 %. Any other value, including 0, falls
                ' back to 19 %.
                Select Case BkItm.VatIDX
                    Case 4
                        val = Row.Add(0)
                        val.Tag = 0
                    Case 2
                        val = Row.Add(7)
                        val.Tag = 2
                    Case 1
                        val = Row.Add(19)
                        val.Tag = 1
                    Case Else
                        val = Row.Add(19)
                        val.Tag = 1
                End Select
                ' Fuel rows fill the three extra columns with quantity, a fixed 0.0 and base
                ' price. Zero or missing values show the "--,--" placeholder.
                If BkItm.Quantity > 0 Then
                    Row.Add(BkItm.Quantity.ToString("#,##0.00"))
                Else
                    Row.Add("--,--")
                End If
                Row.Add(0.ToString("#,##0.0"))
                If BkItm.BasePrice <> 0 Then
                    Row.Add(BkItm.BasePrice)
                Else
                    Row.Add("--,--")
                End If
            Case Else
                val = Row.Add("Sontiges")
                val.Tag = "sonst"
                Row.Add(BkItm.Labelling)
                Row.Add(BkItm.Amount)
                Select Case BkItm.VatIDX
                    Case 4
                        val = Row.Add(0)
                        val.Tag = 0
                    Case 2
                        val = Row.Add(7)
                        val.Tag = 2
                    Case 1
                        val = Row.Add(19)
                        val.Tag = 1
                    Case Else
                        val = Row.Add(19)
                        val.Tag = 1
                End Select
                Row.Add("--,--")
                Row.Add("--,--")
                Row.Add("--,--")
        End Select
        ' The BETR cell tag holds the line object itself, so later edits reach the shift data
        ' through it.
        Row.ListItem("BETR").Tag = BkItm
    End Sub
    ''' <summary>
    ''' Ließt aus Daten eines additiven Buchungszeileninhaltes spez. Zusatzinformationen und gibt diese in Objektform zurück
    ''' Hier spezielle Zusatzdaten
    ''' </summary>
    ''' <param name="Data">Inhalt</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAddBkData(ByVal Data As String) As QuavitoSpecialBookData
        Try
            Dim Prefix As String = QuavitoSpecialBookData.TypePrefix
            Dim temp As QuavitoSpecialBookData = Nothing
            Dim sr As New System.IO.StringReader(Data)
            Dim s As String = Nothing
            Do
                s = sr.ReadLine
                ' The prefix test is case-insensitive and ignores surrounding blanks. If several
                ' lines match, the last one wins.
                If Not String.IsNullOrEmpty(s) AndAlso s.Trim.ToLower.StartsWith(Prefix.ToLower) Then
                    temp = New QuavitoSpecialBookData(s)
                End If
            Loop Until s Is Nothing
            Return temp
        Catch ex As Exception
            ' A Nothing input makes StringReader throw. That case, and any parse failure, yields
            ' Nothing, the same as when no line matches.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Ließt aus Daten eines additiven Buchungszeileninhaltes spez. Zusatzinformationen und gibt diese in Objektform zurück
    ''' Hier KM-Std Einträge verarbeiten!
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAddTripData(ByVal Data As String) As QuavitoBookItemAddDataRelatedTrip
        Try
            Dim Prefix As String = QuavitoBookItemAddDataRelatedTrip.TypePrefix
            Dim temp As QuavitoBookItemAddDataRelatedTrip = Nothing
            Dim sr As New System.IO.StringReader(Data)
            Dim s As String = Nothing
            Do
                s = sr.ReadLine
                ' Same scan as GetAddBkData: the last line starting with the trip-data prefix is
                ' parsed. Nothing comes back when none matches or parsing fails.
                If Not String.IsNullOrEmpty(s) AndAlso s.Trim.ToLower.StartsWith(Prefix.ToLower) Then
                    temp = New QuavitoBookItemAddDataRelatedTrip(s)
                End If
            Loop Until s Is Nothing
            Return temp
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' entfernt die aktuelle Buchungszeile beim Ändern eines Wertes o.a.
    ''' liefert als Referenzwert eine neu erstellte
    ''' löscht STORNO-Zeile aus gleichbleibender Referenz
    ''' </summary>
    ''' <param name="CrntBookItem">Referenz als Outvar in der CrntBookItem wird später die geänderte Buchungszeile dieser Kategorie stehen
    '''   ein identischer Inhalt muss zu diesem Zweck vorerst erst einmal entfernt werden</param>
    ''' <returns>Erfolgt eine Entfernung der Daten, wird aus den ausgelesenen keys eine neue Zeile für die Kategorie erstellt und per OutVar zurückgegeben</returns>
    ''' <remarks>Stationen:
    ''' 1. Lesen der Auslese- und Zuornungsdaten (RelationID des ursprünglichen Datenbuchungssatzes und der zugehörigen STORNO-Zeile)
    ''' 2. Entfernen des Originalsatzes wenn es den satz schon in DB gibt - in dem Fall Anhängen des Storno-Datensatzes
    '''    Existiert der Originalsatz aber nicht in der DB sondern nur in Arbeitsliste, 
    ''' 3. Zu bearbeitenden Datensatz setzen
    ''' </remarks>
    Private Function DeleteCrntData(ByRef CrntBookItem As QuavitoShiftAddBookItem) As Boolean
        Try
            DeleteCrntData = True
            Dim CrntShift As QuavitoShiftAccountItemExt01 = Nothing
            Dim CrntTrip As QuavitoTripItem = Nothing
            Dim CrntBIList As QuavitoShiftAddBookItemCol = Nothing
            Dim CrntTripId As Integer = -1
            ''' 1. Vorbereiten der Löschroutine
            '''    Schichtsatz und Fahrtsatz bestimmen in der der CrntBookItem zugeordet ist
            '''    Typ der Buchungszeile beachten ob zufuz- oder Fahrtbezogen
            If Not CrntBookItem Is Nothing Then
                ''' mod 170709 - Storno vor eine Schlussbuchung verstehen
                If CrntBookItem.fkStornoID > 0 Then
                    ''' Storno vor nur löschen wenn nicht in DB-Liste und aus Grid-View löschen
                    '' wird über ucSboGrid-Event Grid_Entry_FromFunc_DeleteCrntData geregelt
                    Return True
                End If
                Dim FtData As New QuavitoBookItemAddDataRelatedTrip(CrntBookItem.AddData)
                Dim frData As New QuavitoBookItemAddDataRelatedShift(CrntBookItem.AddData)
                Dim CrntShiftID As Integer = -1
                ' Shift ID precedence: the ShiftID in the trip data first, then the DbID in the
                ' shift data, then fkShiftID on the line itself.
                If Not FtData Is Nothing Then
                    CrntTripId = FtData.TripID
                    If FtData.ShiftID > 0 Then CrntShiftID = FtData.ShiftID
                End If
                If Not frData Is Nothing Then
                    If frData.DbID > 0 And CrntShiftID < 1 Then
                        CrntShiftID = frData.DbID
                    End If
                End If
                If CrntShiftID < 1 Then
                    CrntShiftID = CrntBookItem.fkShiftID
                End If
                For Each Shft As QuavitoShiftAccountItemExt01 In Me._ShiftList
                    If Shft.IDint32 = CrntShiftID Then
                        CrntShift = Shft
                        Exit For
                    End If
                Next
                If CrntShift Is Nothing Then
                    ' If no matching shift is loaded, removal goes ahead only for a line that is
                    ' both unsaved and without a shift ID. Otherwise the user sees a hint and
                    ' nothing is removed.
                    If Not (CrntBookItem.IDint32 <= 0 And CrntShiftID <= 0) Then
                        ''' Die Buchungszeile gibt es bereits in DB - es gibt aber 
                        ''' keine Schicht dazu im Programm. Die Buchungszeile darf daher nicht entfernt werden
                        QuavitoMsgBox.ShowHint(Me, "Die zugehörige Schicht wurde nicht gefunden!" + vbCrLf + "Die Daten werden nicht entfernt", "weltenor - Meldung", 2)
                        Exit Function
                    End If
                Else
                    If CrntTripId <> -1 Then
                        For Each CrntTrip In CrntShift.Trips
                            If CrntTrip.IDint32 = CrntTripId Then
                                ' DisplayMode 2 is set on the trip the line belongs to, and only
                                ' when that trip is found in the shift.
                                CrntTrip.DisplayMode = 2
                                Exit For
                            End If
                        Next
                    End If
                End If
                ''' 2. Bestimmen, welche Datensätze überhaupt betroffen sind
                ''' a) KdCtrlList (für die einfachen Ausgabedaten (nicht Verkehrsmittelbezogenes))
                ''' b) KmStdList
                Dim BkItem = CrntBookItem
                Dim RelLabel As String = String.Empty
                Dim SetBkItemList As New Collection
                ' Reversal lines store the original's RelationID behind "!=>". Either way RelLabel
                ' ends up as the bare relation key.
                If BkItem.RelationID.StartsWith("!=>") Then
                    ''' -> 1. Storno-Zeile (Original befindet sich in Delete-Liste, nur noch im Falle des Schicht-Status-Updates in DB)
                    RelLabel = BkItem.RelationID.Substring("!=>".Length, BkItem.RelationID.Length - "!=>".Length)
                Else
                    ''' -> 1a. Original selbst in dieser Funk geänderte Datenzeile
                    RelLabel = BkItem.RelationID
                End If
                SetBkItemList.Add(BkItem, BkItem.IDint32.ToString)
                If RelLabel.Length > 0 Then
                    ''' Key-Abgleich zwischen Liste mit Datenzeilen, deren Storno außerhlab der Liste ist
                    ''' d.h, man sucht Datenzeilen mit gleichen Verwendungsdaten, eine weitere Datenzeile, die nur teilweise STorno ist 
                    ''' im Fall einer weitern Storno-Zeile
                    For Each BI As QuavitoShiftAddBookItem In CrntShift.BookItemCol
                        ' Matching by suffix picks up both the original ("K17") and its reversals
                        ' ("!=>K17") in one pass.
                        If BI.RelationID.EndsWith(RelLabel) Then
                            If Not SetBkItemList.Contains(BI.IDint32.ToString) Then
                                SetBkItemList.Add(BI, Nothing)
                            End If
                        End If
                    Next
                End If
                ''' 3. CrntShift.... -> nur diejenigen löschen, die noch nur in der Ai-Liste
                If BkItem.IDint32 < 0 Then
                    For Each BI As QuavitoShiftAddBookItem In SetBkItemList
                        If BI.RelationID.EndsWith(RelLabel) Then
                            Try
                                Dim RmvBkItem = CrntShift.BookItemCol.GetItemByBookItemIdx(BI.IDint32)
                                If Not RmvBkItem Is Nothing Then
                                    CrntShift.BookItemCol.Remove(RmvBkItem)
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Else
                    ''' Wenn Eintrag in DB - die Storno-Zeile erstellen
                    Dim LookRelId As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing
                    Dim LookupRel As String = BkItem.RelationID
                    If LookupRel.StartsWith("!=>") Then LookupRel = LookupRel.Substring("!=>".Length)
                    For Each RemBk As QuavitoShiftAddBookItem In SetBkItemList
                        ' A line already cancelled (e.g. by DeleteForChange) or itself a reversal is
                        ' not cancelled again.
                        If RemBk.RelationID.EndsWith(LookupRel) And Not RemBk.IsStorno And RemBk.fkStornoID < 1 Then
                            ''' Storno-Datensatz erstellen
                            Try
                                LookRelId = RemBk.MyClone
                                ' The reversal gets a fresh temporary index and points to the
                                ' saved line through fkStornoID.
                                LookRelId.IDint32 = CrntShift.BookItemCol.GetNewTempIndex
                                LookRelId.fkStornoID = RemBk.IDint32
                                LookRelId.RowAction = DataExchange.TmxRowAction.None
                                LookRelId.Amount = LookRelId.Amount * -1
                                CrntShift.BookItemCol.Add(LookRelId)
                                ''' Dazusetzen des neuen QuavitoShiftAddBookItem in diese Liste geschieht 
                                ''' über Rückgabe von CrntBookItem mit outvar
                                ''' Änderung von RemBk Änderung
                                Dim orgItem As QuavitoShiftAddBookItem = CrntShift.BookItemCol.GetItemByBookItemIdx(RemBk.IDint32)
                                RemBk.IsStorno = True
                                RemBk.RowAction = DataExchange.TmxRowAction.UpdateValuesInDb
                                ' If the original is not found in the shift collection by its
                                ' index, it is added back so its reversed flag and update action
                                ' get written.
                                If orgItem Is Nothing Then
                                    CrntShift.BookItemCol.Add(RemBk)
                                Else
                                    orgItem.IsStorno = RemBk.IsStorno
                                    orgItem.RowAction = RemBk.RowAction
                                End If

                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Löscht zum Zwecke der Änderung einer Wertezeilne die originalen Buchungszeilens- einträge in der Schicht und liefert eine 
    ''' Referenz auf eine neue Buchungszeile zurück, die anstatt der entfernten als neue oder als Update auf die Originalinformation
    ''' aufbaut bzw. geschrieben wird.
    ''' </summary>
    ''' <param name="Row">Die Zeile, die die entsprechenden Referenzinformationen enthält</param>
    ''' <returns>-1 = nichts zu tuen (für neu hinzugefügte Daten), 0=Fehler, 1 = Erfolgreich</returns>
    ''' <remarks>Ausgangspunkt:
    '''   gleicher key bei allen änderbaren Items
    '''   Datum
    '''   fkRelationID
    '''   fkStornoID  -1 = l-nsch; 
    ''' </remarks>
    Private Function DeleteForChange(ByVal Row As QuavitoCcListRow) As Boolean
        Try
            Dim BkRelation As QuavitoTripItem = Nothing
            ' A row without a tag has no trip to cancel, so there is nothing to do.
            If Row.Tag Is Nothing Then Return True
            ' The row tag must be a QuavitoTripItem. Any other type throws here and the function
            ' returns False.
            BkRelation = CType(Row.Tag, QuavitoTripItem)
            If BkRelation Is Nothing Then Return False
            ''' Ablauf:
            ''' Scannen-> alle Buchungszeilen mit frm. Marker O 
            ''' Collection für Datenübertrag erstellen
            ''' Durchsetzen der Storno-Stummel  x   (kann mehrere Originalbuchungssätze stornieren
            ''' als ATRIBUT mit fk zur OBSATZ DBID mit =>  DBIDTEMP am besten identisch negativ, da zur Ai-Liste passend.
            Dim lKey As New Collection
            Dim lNKey As New Collection
            Dim lStorno As QuavitoBookItemAddDataRelatedTrip = Nothing
            Dim lStornKey As String = String.Empty
            Dim lStornPref As String = "!=>"
            '' vorbereiten Keys für Cut
            For Each bItm As QuavitoShiftAddBookItem In Me._ShiftCrnt.BookItemCol
                lStorno = New QuavitoBookItemAddDataRelatedTrip
                If lStorno.FromDataLine(bItm.AddData) Then
                    If lStorno.TripID = BkRelation.IDint32 Then
                        If Not lKey.Contains(bItm.IDint32.ToString) Then
                            lKey.Add(bItm, bItm.IDint32.ToString)
                        End If
                    End If
                End If
            Next
            '' durchsetzen STUMMEL
            For Each exBy As QuavitoShiftAddBookItem In lKey
                ' A "!=>" prefix marks a reversal whose RelationID points to its original. Strip
                ' the prefix, e.g. "!=>K17" gives "K17", to find that original. A line without it
                ' points to none and pulls in nothing.
                If exBy.RelationID.StartsWith("!=>") Then
                    lStornKey = exBy.RelationID.Substring("!=>".Length)
                Else
                    Continue For
                End If
                For Each bItm As QuavitoShiftAddBookItem In Me._ShiftCrnt.BookItemCol
                    ' Only non-reversal lines (fkStornoID = -1) whose RelationID equals the key
                    ' count as originals to pull in.
                    If bItm.RelationID = lStornKey And bItm.fkStornoID = -1 Then
                        If Not lNKey.Contains(bItm.IDint32.ToString) Then
                            lNKey.Add(bItm, bItm.IDint32.ToString)
                        End If
                    End If
                Next
            Next
            '' In lNKey sind jetzt alle Buchungszeilen von der orginal- buchung gestriped
            ''  müssen allerdings in an den Stummel angebunden werden
            For Each kvB As QuavitoShiftAddBookItem In lNKey
                If Not lKey.Contains(kvB.IDint32.ToString) Then
                    lKey.Add(kvB, kvB.IDint32.ToString)
                End If
            Next
            ' Skip every line that some reversal already points to through its fkStornoID, so a
            ' saved line is never cancelled a second time.
            For Each bItm As QuavitoShiftAddBookItem In Me._ShiftCrnt.BookItemCol
                If bItm.fkStornoID <> -1 Then
                    If lKey.Contains(bItm.fkStornoID.ToString) Then
                        lKey.Remove(bItm.fkStornoID.ToString)
                    End If
                End If
            Next
            lNKey.Clear()
            ' Saved lines (positive ID) get a negative reversal line and stay in the shift as
            ' reversed. Unsaved lines are only collected here and removed afterwards. A line with
            ' ID 0 is neither reversed nor removed.
            For Each Kv As QuavitoShiftAddBookItem In lKey
                If Kv.IDint32 > 0 Then
                    ''' Wenn Eintrag in DB - die Storno-Zeile erstellen
                    Dim LookRelId As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem
                    LookRelId = Kv.MyClone
                    LookRelId.IDint32 = Me._ShiftCrnt.BookItemCol.GetNewTempIndex
                    LookRelId.fkStornoID = Kv.IDint32
                    LookRelId.RowAction = DataExchange.TmxRowAction.AppendNewInDb
                    ' The reversal carries the negated amount, e.g. 12.50 becomes -12.50, so the
                    ' original and its reversal sum to zero.
                    LookRelId.Amount = LookRelId.Amount * -1
                    Me._ShiftCrnt.BookItemCol.Add(LookRelId)
                    ''' Ergibt neuen eintrag - der zweite QuavitoShiftAddBookItem wird als Storno Für dden ersten gekennzeichnet
                    Kv.IsStorno = True
                    Kv.RowAction = DataExchange.TmxRowAction.UpdateValuesInDb
                Else
                    lNKey.Add(Kv, vbNullString)
                End If
            Next
            For Each kvB As QuavitoShiftAddBookItem In lNKey
                If kvB.IDint32 < 0 Then
                    Me._ShiftCrnt.BookItemCol.Remove(kvB)
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        ''Protokollausgabe
        Dim logOut As String = String.Empty
        For Each kvB As QuavitoShiftAddBookItem In Me._ShiftCrnt.BookItemCol
            logOut = logOut + kvB.IDint32.ToString + "; " + kvB.Labelling + " -> " + kvB.IsStorno.ToString + " -> " + kvB.fkStornoID.ToString + " -> " + kvB.GetValue.ToString + vbCrLf
        Next
        logOut = logOut
    End Function
End Class
