' Provides a user control for editing the wage templates of one person, each valid from a "von"
' date to a "bis" date, with 1/1/1900 and 1/1/2100 standing for open ends. TmxInitCtrl must run
' first: it stores the gateway and person key, fills the list through GetList and FillList, and
' loads a prefilled new item into the mask. Row 0 of the list is always the "neuer Eintrag"
' placeholder with no Tag, and the other rows carry their template object in Tag. HndlMaskValues
' moves values between _CrntItem and the input fields in either direction. Save and delete go
' through CheckLastItem and WriteToDb, then the list is reloaded and a fresh item is prepared.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api
Imports ucTmxMsg = Weltenor.Common.Gui.ucQuavitoMsg


Partial Public Class ucChldBrtLhn
    ''' <summary>
    ''' Gateway used for every list, save and base-data call; it is Nothing until TmxInitCtrl has
    ''' run.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

  Private _FirstCall As Boolean = True
  ''' <summary>
  ''' Set while HndlMaskValues fills chkPause15 from data, so the change handler can tell that
  ''' change apart from a user click and skip the warning.
  ''' </summary>
  Private _IsIntern As Boolean = False
  ''' <summary>
  ''' Database key of the edited person; it stays -1 until TmxInitCtrl sets it and is written into
  ''' every item before saving.
  ''' </summary>
  Private _PersID As Integer = -1
  Private _DrawIntern As Boolean = False
  ''' <summary>
  ''' Item shown in the mask. For an existing row it is the same object as that row's Tag, so
  ''' copying mask values into it also changes the listed object.
  ''' </summary>
  Private _CrntItem As BLA.QuavitoBlaTmplData = Nothing
  ''' <summary>
  ''' Decides whether the short-pause warning is shown and records when it was last shown.
  ''' </summary>
  Private _RegHdl As TmxRegHdlAllg = New TmxRegHdlAllg()

#Region " Die überschriebenen Standart-Methoden "

  ''' <summary>
  ''' Initialisierung des Controls (anlegen der Listspalten udgl.)
  ''' </summary>
  ''' <param name="GtwAcc">Aktuelles Zugriffsobjekt mit allen Berechtigungen</param>
  ''' <param name="PersID">Datenbankschlüssel der zu bearbeitenden Person</param>
  ''' <returns>TRUE wenn die Initialisierung erfolgreich war</returns>
  ''' <remarks></remarks>
  Friend Function TmxInitCtrl(ByVal GtwAcc As TmxGateWayAccess, ByVal PersID As Integer) As Boolean
    ' Any exception during setup returns False, but fields assigned before the failure keep their
    ' new values.
    Dim Success As Boolean
    Try
      Success = True

      ' The columns must exist before FillList adds rows.
      InitList()
      ' The gateway must be stored before GetList and InitNewItem, since both call through it.
      _GtwAcc = GtwAcc
      _GtwAcc.OwnerControl = Me
      _PersID = PersID

      ' FillList must run before InitNewItem, which derives the new item's dates from the rows in
      ' the list.
      FillList(GetList(_PersID))
      _CrntItem = InitNewItem()
      HndlMaskValues(_CrntItem, True)
      ' A new, unsaved item cannot be deleted, so delete starts disabled.
      Me.tmxDel.Enabled = False
      ' The short-pause option is only offered for work years from 2018 onward.
      chkPause15.Visible = _GtwAcc.WorkYear >= 2018

    Catch ex As Exception
      Success = False

    End Try

    Return Success
  End Function
#End Region

#Region " Die Listbefüllungsmethoden "
  ''' <summary>
  ''' Initialisierung des Control
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub InitList()
    ' Guarded by the header count so that a second init call does not add the two columns again.
    If LvwSel.Headers.Count = 0 Then
      Dim HdrIdx As TmxCcListColumn
      With LvwSel
        'Die Spalten definieren
        HdrIdx = New TmxCcListColumn()
        With HdrIdx
          .ColumnWidth = 150
          .ColumnName = "von"
          .ColumnDataType = tmxCciListDataTypes.datDateAsDate
          .HeaderAlignment = ContentAlignment.MiddleCenter
          .RowAlignment = ContentAlignment.MiddleLeft
          .HeaderFont = Me.Font
          .Text = "von"
        End With
        .Headers.Add(HdrIdx)
        '
        HdrIdx = New TmxCcListColumn()
        With HdrIdx
          .ColumnWidth = 150
          .ColumnName = "bis"
          .ColumnDataType = tmxCciListDataTypes.datDateAsDate
          .HeaderAlignment = ContentAlignment.MiddleCenter
          .RowAlignment = ContentAlignment.MiddleLeft
          .HeaderFont = Me.Font
          .Text = "bis"
        End With
        .Headers.Add(HdrIdx)
      End With
    End If
  End Sub


  ''' <summary>
  ''' Holt die Liste der Lohnvorlagen der Person
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function GetList(ByVal PersIdx As Integer) As Collection
    ' Returns Nothing when the gateway call fails, has no result, returns something other than a
    ' Collection, or throws; FillList treats Nothing like an empty list.
    Dim Items As Collection

    Try
      Items = Nothing

      'Liste holen
      If _GtwAcc.BLhnGetTmplListDALLAVEL(PersIdx) Then
        If _GtwAcc.HasResult Then
          If TypeOf _GtwAcc.Result Is Collection Then
            Items = CType(_GtwAcc.Result, Collection)
          End If
        End If
      End If

    Catch ex As Exception
      Items = Nothing
    End Try

    Return Items
  End Function


  ''' <summary>
  ''' Die Liste auffüllen
  ''' </summary>
  ''' <param name="Data">Collection von TmxBlaTmplData</param>
  ''' <remarks></remarks>
  Private Sub FillList(ByVal Data As Collection)
    Try
      With LvwSel
        Try
          'Altes löschen
          .Rows.Clear()
          '
          Dim NoDat As Boolean = (Data Is Nothing)
          ' Nothing and an empty collection both lead to the placeholder-only list.
          If Not NoDat Then NoDat = (Data.Count = 0)
          '
          Dim LvRow As TmxCcListRow = Nothing
          Dim LvItm As TmxCcListItem = Nothing
          Dim NewFrom As String = String.Empty
          Dim NewTo As String = String.Empty
          Dim ZgDatum As Date = #1/1/1900#
          Dim VgDatum As Date = #1/1/2100#
          Dim PassiveEntry As Boolean = False
          '
          If NoDat Then
            'Leere Liste
            LvRow = .Rows.Add
            ' The placeholder row has no Tag; the row-click handler and InitNewItem rely on this.
            LvRow.Add("neuer Eintrag")
            LvRow.Add("")
          Else
            'Neuer Eintrag
            LvRow = .Rows.Add
            LvRow.Add("neuer Eintrag")
            LvRow.Add("")
            'Vorhandene Rows abarbeiten
            Dim BLcT As BLA.QuavitoBlaTmplData = Nothing
            ' Collection is 1-based and is walked from last to first, so the collection's last
            ' item becomes row 1, directly below the placeholder, which CheckLastItem treats as
            ' the latest entry.
            For BLc As Integer = Data.Count To 1 Step -1
              BLcT = CType(Data(BLc), BLA.QuavitoBlaTmplData)
              '
              LvRow = .Rows.Add
              LvRow.Tag = BLcT
              '
              If BLcT.Von.Year < 1901 Then
                LvRow.Add("offen")
              Else
                LvRow.Add(BLcT.Von.ToString("dd/MM/yyyy"))
              End If
              '
              If BLcT.Bis.Year > 2099 Then
                LvRow.Add("offen")
              Else
                LvRow.Add(BLcT.Bis.ToString("dd/MM/yyyy"))
              End If
            Next

          End If

        Catch ex As Exception

        End Try

      End With

    Finally
      ' Refresh runs even when filling failed, because exceptions inside the inner Try are
      ' swallowed.
      LvwSel.Refresh()
    End Try
  End Sub
#End Region

#Region " Daten in Maske oder in Datentransportobjek übertragen "

  ''' <summary>
  ''' ToMask = True copies Data into the controls; False copies the controls into Data and can
  ''' return False only through DataCheck when CheckData is set. Exceptions on the copy-back path
  ''' reach the calling click handler.
  ''' </summary>
  Private Function HndlMaskValues(ByRef Data As BLA.QuavitoBlaTmplData, ByVal ToMask As Boolean, Optional ByVal CheckData As Boolean = False) As Boolean
    Dim Success As Boolean = True
    With Data
      If ToMask Then
        'Werte in Maske einlesen
        Try
          txtDteVon.Value = .Von
          txtDteBis.Value = .Bis
          txtDecStdLhn.Value = .StdLohn
          chkUseProv.Checked = .ZhlgPerProv
          txtDecProv.Value = .ProvisionPrz
          chkProvNtt.Checked = .ZhlgProvNetto
          chkUseArbWeg.Checked = .ArbWegNutzen
          txtTmeArbWeg.Value = New TimeSpan(0, 0, .ArbWegSek)
          chkUseMVA.Checked = .MvA
          txtZuNacht.Value = .ZschlgNacht
          txtZuNachPlus.Value = .ZschlgNachtErh
          txtZuSonn.Value = .ZschlgSonntag
          txtZuFeier.Value = .ZschlgFeiertag
          txtZuWeihn.Value = .ZschlgWeihn
          txtZuMax.Value = .MaxProzent
          chkAddZuschl.Checked = .ZschlgAddieren
          chkUseZuBegr.Checked = .ProzentNutzen
          chkNacht2306.Checked = .Nacht2306
          chkZuMin2.Checked = .NachtMin2Std
          ' Raising _IsIntern around this assignment keeps chkPause15_TmxCheckChanged from showing
          ' its warning when an item is merely loaded.
          _IsIntern = True
          chkPause15.Checked = .KurzePause
          _IsIntern = False

        Catch ex As Exception
          ' Success stays True here, so a partly filled mask is not reported to the caller.
          TmxMsgBox.ShowHint(Me, "Ein oder mehrere Datenfelder konnten nicht eingelesen werden!", "Verarbeitungsfehler")
        End Try

      Else
        'Inhalte der Maske übertragen
        If CheckData Then If Not DataCheck() Then Return False
        '
        .fkPersID = _PersID
        .Von = txtDteVon.Value
        .Bis = txtDteBis.Value
        .StdLohn = txtDecStdLhn.Value
        .ZhlgPerProv = chkUseProv.Checked
        .ProvisionPrz = txtDecProv.Value
        .ZhlgProvNetto = chkProvNtt.Checked
        .ArbWegSek = CInt(txtTmeArbWeg.Value.TotalSeconds)
        .ArbWegNutzen = chkUseArbWeg.Checked
        .MvA = chkUseMVA.Checked
        .ZschlgNacht = txtZuNacht.Value
        .ZschlgNachtErh = txtZuNachPlus.Value
        .ZschlgSonntag = txtZuSonn.Value
        .ZschlgFeiertag = txtZuFeier.Value
        .ZschlgWeihn = txtZuWeihn.Value
        .ZschlgAddieren = chkAddZuschl.Checked
        .ProzentNutzen = chkUseZuBegr.Checked
        .MaxProzent = txtZuMax.Value
        .Nacht2306 = chkNacht2306.Checked
        .NachtMin2Std = chkZuMin2.Checked
        .KurzePause = chkPause15.Checked

      End If

    End With

    Return Success
  End Function


  ''' <summary>
  ''' Führt die Plausibilisierungen durch
  ''' </summary>
  ''' <returns>TRUE wenn Überprüfung erfolgreich war</returns>
  ''' <remarks>Wenn FALSE dann Abbruch des speicherns der Daten!</remarks>
  Private Function DataCheck() As Boolean

    ' Returning False here would make HndlMaskValues stop before any mask value is copied, and the
    ' save would be cancelled.
    Return True

  End Function
#End Region

#Region " Die Methoden zum Hinzufügen, Speichern und Löschen "
  ''' <summary>
  ''' Shows or hides the fields that depend on each of the three option boxes.
  ''' </summary>
  Private Sub CheckBox_TmxCheckChanged(Sender As Object, e As EventArgs) Handles chkUseArbWeg.QuavitoCheckChanged,
                                                                                 chkUseProv.QuavitoCheckChanged,
                                                                                 chkUseZuBegr.QuavitoCheckChanged
    Dim Cf As ccTmxCheck = DirectCast(Sender, ccTmxCheck)


    Select Case True
      Case Sender.Equals(chkUseArbWeg)
        lblUseAbrWeg.Visible = Cf.Checked
        txtTmeArbWeg.Visible = Cf.Checked

      Case Sender.Equals(chkUseProv)
        lblUseProv.Visible = Cf.Checked
        txtDecProv.Visible = Cf.Checked
        chkProvNtt.Visible = Cf.Checked

      Case Sender.Equals(chkUseZuBegr)
        lblUseProzZu.Visible = Cf.Checked
        txtZuMax.Visible = Cf.Checked
        ' Unchecking the surcharge-limit option also zeroes the maximum, so a later save stores
        ' MaxProzent = 0.
        If Not Cf.Checked Then txtZuMax.Value = Decimal.Zero

      Case Else

    End Select

  End Sub

  ''' <summary>
  ''' Aktuelles Item initialisieren
  ''' </summary>
  ''' <returns>Referenz auf das initialisierte Daten-Transportobjekt</returns>
  ''' <remarks></remarks>
  Private Function InitNewItem() As BLA.QuavitoBlaTmplData
    ' Builds the item for the placeholder row: dates come from the existing rows, other settings
    ' come from the latest template or from defaults, and the gateway's base data for the start
    ' month then overrides the wage and surcharge values.
    Try
      Dim NewItm As BLA.QuavitoBlaTmplData = New BLA.QuavitoBlaTmplData()
      Dim Template As BLA.QuavitoBlaTmplData = Nothing
      NewItm.fkPersID = _PersID

      'Neues Objekt initialisieren
      Dim MaxDate As Date = #1/1/1900#
      ' A count of 1 means only the placeholder is listed, so the person has no templates yet.
      If LvwSel.Rows.Count = 1 Then
        'Nur "neuer Eintrag" in der Liste
        NewItm.Von = New Date(Now.Year, Now.Month, 1)
        NewItm.Bis = #1/1/2100#
        ' Base data is looked up for the new item's start month and year; when it is Nothing,
        ' those fields keep the values of a freshly constructed item.
        Dim TmBlhn As TmxBlaBaseData = _GtwAcc.GetBLhnBaseData(NewItm.Von.Month, NewItm.Von.Year)
        If Not TmBlhn Is Nothing Then
          With NewItm
            .MvA = True
            .MvABetrg14 = TmBlhn.Mehrverpflg
            .StdLohn = TmBlhn.StdLohnMin
            .ZschlgFeiertag = TmBlhn.ZulFeiertag
            .ZschlgNacht = TmBlhn.ZulNacht
            .ZschlgNachtErh = TmBlhn.ZulNachtErh
            .ZschlgSonntag = TmBlhn.ZulSonntag
            .ZschlgWeihn = TmBlhn.ZulWeihn1Mai
          End With
        End If

      Else
        'es existieren Zeilen in der Liste
        For Each LRow As TmxCcListRow In LvwSel.Rows
          If Not LRow.Tag Is Nothing Then
            If TypeOf LRow.Tag Is BLA.QuavitoBlaTmplData Then
              With CType(LRow.Tag, BLA.QuavitoBlaTmplData)
                If .Bis > MaxDate Then
                  MaxDate = .Bis
                  Template = CType(LRow.Tag, BLA.QuavitoBlaTmplData)
                End If
              End With
            End If
          End If
        Next
        NewItm.Bis = #1/1/2100#
        ' A closed latest period starts the new item on the first of the following month; for
        ' example bis 15/03/2023 gives von 01/04/2023.
        If MaxDate.Year < 2100 Then
          NewItm.Von = New Date(MaxDate.Year, MaxDate.Month, 1).AddMonths(1)

        Else
          ' When the latest period is open-ended, the new item starts this month during days 1 to
          ' 6, and next month from day 7 on; for example on the 10th of May it starts on 1 June.
          If Now.Day < 7 Then
            NewItm.Von = New Date(Now.Year, Now.Month, 1)
          Else
            NewItm.Von = New Date(Now.Year, Now.Month, 1).AddMonths(1)
          End If

        End If
        '
        If Not Template Is Nothing Then
          'Dateninhalte von "Template" übertragen
          NewItm.ArbWegNutzen = Template.ArbWegNutzen
          ' Only these settings are copied; the hourly wage and surcharge rates are taken from the
          ' base data below.
          NewItm.ArbWegSek = Template.ArbWegSek
          NewItm.MaxProzent = Template.MaxProzent
          NewItm.MvA = Template.MvA
          NewItm.MvABetrg14 = Template.MvABetrg14
          NewItm.Nacht2306 = Template.Nacht2306
          NewItm.NachtMin2Std = Template.NachtMin2Std
          NewItm.ProvisionPrz = Template.ProvisionPrz
          NewItm.ZhlgPerProv = Template.ZhlgPerProv
          NewItm.ZhlgProvNetto = Template.ZhlgProvNetto
          NewItm.ZschlgAddieren = Template.ZschlgAddieren

        Else
          'Initiale Standartdaten 
          NewItm.ArbWegNutzen = True
          NewItm.ArbWegSek = 0 'Sek
          NewItm.MaxProzent = 300D
          NewItm.MvA = True
          NewItm.Nacht2306 = True
          NewItm.NachtMin2Std = False
          NewItm.ProvisionPrz = Decimal.Zero
          NewItm.ZhlgPerProv = False
          NewItm.ZhlgProvNetto = True
          NewItm.ZschlgAddieren = True

        End If

        ' Runs after the template copy, so when base data exists its MvA and rates override the
        ' template values.
        Dim TmBlhn As TmxBlaBaseData = _GtwAcc.GetBLhnBaseData(NewItm.Von.Month, NewItm.Von.Year)
        If Not TmBlhn Is Nothing Then
          With NewItm
            .MvA = True
            .MvABetrg14 = TmBlhn.Mehrverpflg
            .StdLohn = TmBlhn.StdLohnMin
            .ZschlgFeiertag = TmBlhn.ZulFeiertag
            .ZschlgNacht = TmBlhn.ZulNacht
            .ZschlgNachtErh = TmBlhn.ZulNachtErh
            .ZschlgSonntag = TmBlhn.ZulSonntag
            .ZschlgWeihn = TmBlhn.ZulWeihn1Mai
          End With
        End If

      End If
      '
      Return NewItm

    Catch ex As Exception
      ' On any error an unfilled item is returned, so callers never receive Nothing.
      Return New BLA.QuavitoBlaTmplData()
    End Try
  End Function


  ''' <summary>
  ''' Alle Eingabefelder leeren
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ClearMask()
    ' Resets the input fields before a reload; the values loaded afterwards by HndlMaskValues
    ' replace them.
    txtDecProv.Value = Decimal.Zero
    txtDecStdLhn.Value = Decimal.Zero
    txtDteBis.Value = #1/1/2100#
    txtDteVon.Value = #1/1/1900#
    txtTmeArbWeg.Value = Nothing
    txtZuFeier.Value = Decimal.Zero
    txtZuMax.Value = Decimal.Zero
    txtZuNachPlus.Value = Decimal.Zero
    txtZuNacht.Value = Decimal.Zero
    txtZuSonn.Value = Decimal.Zero
    txtZuWeihn.Value = Decimal.Zero
    chkNacht2306.Checked = False
    chkProvNtt.Checked = False
    chkUseArbWeg.Checked = False
    chkUseMVA.Checked = False
    chkUseProv.Checked = False
    chkUseZuBegr.Checked = False
    chkZuMin2.Checked = False
  End Sub


  ''' <summary>
  ''' Row 0 is the placeholder and starts a new item; any other row must carry a template in Tag to
  ''' be loaded.
  ''' </summary>
  Private Sub LvwSel_TmxRowClicked(Sender As Object, e As TmxCcListEventArgs) Handles LvwSel.QuavitoRowClicked
    Dim RowIdx As Integer = e.Row.Index
    Select Case True

      Case RowIdx = 0
        ClearMask()
        _CrntItem = InitNewItem()
        HndlMaskValues(_CrntItem, True)
        Me.tmxDel.Enabled = False

      Case TypeOf (e.Row.Tag) Is BLA.QuavitoBlaTmplData
        _CrntItem = CType(e.Row.Tag, BLA.QuavitoBlaTmplData)
        HndlMaskValues(_CrntItem, True)
        ' Only items with a positive ID can be deleted, since those have a stored record.
        Me.tmxDel.Enabled = (_CrntItem.ID > 0)

      Case Else

    End Select

  End Sub


  Private Sub tmxSave_Click(sender As Object, e As EventArgs) Handles tmxSave.Click
    Try
      ' The mask is copied into _CrntItem with checking on; only a successful write through
      ' CheckLastItem reloads the list and resets the mask to a new item.
      If HndlMaskValues(_CrntItem, False, True) Then
        If CheckLastItem(_CrntItem) Then
          ClearMask()
          FillList(GetList(_PersID))
          tmxDel.Enabled = False
          _CrntItem = InitNewItem()
          HndlMaskValues(_CrntItem, True)
        End If
      End If

    Catch ex As Exception
      ' On an exception the list and mask are left as they were.
      TmxMsgBox.ShowHint(Me, "Die Daten wurden NICHT in die Datenbank übernommen!", "Verarbeitungsfehler", ucTmxMsg.SymbolMode.Warning)

    End Try

  End Sub


  Private Sub tmxDel_Click(sender As Object, e As EventArgs) Handles tmxDel.Click
    Try
      ' The current mask values are copied into the item before the delete request is sent.
      If HndlMaskValues(_CrntItem, False, False) Then
        If WriteToDb(_CrntItem, True) Then
          ClearMask()
          FillList(GetList(_PersID))
          tmxDel.Enabled = False
          _CrntItem = InitNewItem()
          HndlMaskValues(_CrntItem, True)
        End If
      End If

    Catch ex As Exception
      TmxMsgBox.ShowHint(Me, "Die Daten wurden NICHT in die Datenbank übernommen!", "Verarbeitungsfehler", ucTmxMsg.SymbolMode.Warning)

    End Try

  End Sub


  ''' <summary>
  ''' Returns True only when the gateway call succeeds and returns a TmxDbAccResult that is not an
  ''' error and has DbRetVal 0. Every other outcome shows a message and returns False, except a
  ''' success call with no result or with another result type, which returns False without a
  ''' message.
  ''' </summary>
  Private Function WriteToDb(ByVal Item As BLA.QuavitoBlaTmplData, ByVal Delete As Boolean) As Boolean
    Dim Success As Boolean = False
    '
    If Not _GtwAcc.BLhnSaveTmplDALLAVEL(Item, Delete) Then
      '502 auswerten
      If _GtwAcc.HasResult Then
        ' A server error object supplies the code, the text and an optional title that replaces
        ' "Serverfehler".
        If TypeOf _GtwAcc.Result Is TmxDallavelErrorObj Then
          Dim TeObj As TmxDallavelErrorObj = CType(_GtwAcc.Result, TmxDallavelErrorObj)
          Dim EMsg As String = "Fehlernummer: " & TeObj.ErrCode & _
                               vbCrLf & vbCrLf & TeObj.ErrMessage
          Dim EHdr As String = "Serverfehler"
          If Not String.IsNullOrEmpty(TeObj.ErrTitle) Then EHdr = TeObj.ErrTitle
          TmxMsgBox.ShowHint(Me, EMsg, EHdr, ucTmxMsg.SymbolMode.Critic)
          TeObj = Nothing

        Else
          ' Names the type of the unexpected result object in the message.
          Dim EMsg As String = "Beim Speichern der Daten trat ein nicht näher bezeichneter Fehler auf!" & _
               vbCrLf & vbCrLf & "Es wurde ein unerwartetes Objek" & _
               vbCrLf & vbCrLf & "        " & _GtwAcc.Result.GetType.Name & _
               vbCrLf & vbCrLf & "zurückgegeben."
          TmxMsgBox.ShowHint(Me, EMsg, "Serverfehler", ucTmxMsg.SymbolMode.Error)
        End If
      Else
        TmxMsgBox.ShowHint(Me, "Beim Speichern der Daten trat ein nicht näher bezeichneter Fehler auf!", "Serverfehler", ucTmxMsg.SymbolMode.Error)
      End If
      ' After a failed request the focus goes back to the start-date field.
      txtDteVon.Focus()

    Else
      '200 auswerten!
      If _GtwAcc.HasResult Then
        If TypeOf _GtwAcc.Result Is TmxDbAccResult Then
          Dim DbRes As TmxDbAccResult = CType(_GtwAcc.Result, TmxDbAccResult)
          '
          If DbRes.IsError Then
            Dim EMsg As String = "Fehlernummer: " & DbRes.DbRetVal & _
                                 vbCrLf & vbCrLf & DbRes.DbMessage
            Dim EHdr As String = "Serverfehler"
            If Not String.IsNullOrEmpty(DbRes.ErrTitle) Then EHdr = DbRes.ErrTitle
            TmxMsgBox.ShowHint(Me, EMsg, EHdr, ucTmxMsg.SymbolMode.Critic)

          ElseIf (DbRes.DbRetVal <> 0) Then
            'Meldung der Datenbank mit Rückgabekode ungleich 0
            Dim EMsg As String = "Rückgabekode: " & DbRes.DbRetVal & _
                                 vbCrLf & vbCrLf & DbRes.DbMessage
            Dim EHdr As String = "Datenbank-Meldung"
            TmxMsgBox.ShowHint(Me, EMsg, EHdr, ucTmxMsg.SymbolMode.Information)

          Else
            'Result ist TRUE
            Success = True

          End If
          DbRes = Nothing
        End If
      End If

    End If
    Return Success
  End Function


  ''' <summary>
  ''' Handles overlap with the latest stored entry before writing. Fewer than 2 rows means only the
  ''' placeholder exists, so nothing can overlap.
  ''' </summary>
  Private Function CheckLastItem(ByVal ItemToWrite As BLA.QuavitoBlaTmplData) As Boolean
    Try

      Dim Success As Boolean = False
      If LvwSel.Rows.Count < 2 Then
        Success = WriteToDb(ItemToWrite, False)

      Else
        'Der erste Eintrag muß ein TmxBlaTmplData sein
        Dim FirstItem As BLA.QuavitoBlaTmplData
        Dim ChkMsg As String = String.Empty
        ' Row 1 holds the collection's last item; when its Tag is not a template, Success stays
        ' False and nothing is written.
        If TypeOf LvwSel.Rows(1).Tag Is BLA.QuavitoBlaTmplData Then
          FirstItem = CType(LvwSel.Rows(1).Tag, BLA.QuavitoBlaTmplData)
          ' Saving the same record again never prompts.
          If FirstItem.ID = ItemToWrite.ID Then
            'Gleicher Datensatz wie zuvor speichern!
            Success = WriteToDb(ItemToWrite, False)

          ElseIf FirstItem.Bis > ItemToWrite.Von And FirstItem.Von < ItemToWrite.Von Then
            ChkMsg = "Der letztgültige Eintrag dauert bis in den neuen Eintrag an." & _
                     vbCrLf & vbCrLf & _
                     "Soll der bisherige Eintrag an den neuen Eintrag angepaßt werden?"
            ' When the user answers No, nothing is written and False is returned, so the mask
            ' keeps its values.
            If TmxMsgBox.ShowYesNo(Me, ChkMsg, "Hinweis zur Zeitraumüberschneidung", ucTmxMsg.SymbolMode.Question) = MsgBoxResult.Yes Then
              'Item muß zwischengespeichert werden
              FirstItem.Bis = ItemToWrite.Von.AddDays(-1).Date
              If Me.WriteToDb(FirstItem, False) Then
                Success = WriteToDb(ItemToWrite, False)
              Else
                Success = False
              End If
            End If

          Else
            'Kein Zeitüberlapp -> Kein Problem
            Success = WriteToDb(ItemToWrite, False)

          End If

        End If

      End If

      Return Success

    Catch ex As Exception
      TmxMsgBox.ShowHint(Me, "Die Funktion zur Zeitraum-Anpassung konnte nicht ausgeführt werden. Der Vorgang wird abgebrochen!", "Verarbeitungsfehler", ucTmxMsg.SymbolMode.Warning)
      Return False

    End Try
  End Function

#End Region

  Private Sub ucChldBrtLhn_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Makes the control invalidate its whole surface on resize instead of only the newly exposed
    ' area.
    Me.SetStyle(ControlStyles.ResizeRedraw, True)
  End Sub

  ''' <summary>
  ''' Draws a border and a separator line under the header label on both panels.
  ''' </summary>
  Private Sub Panels_Paint(sender As Object, e As PaintEventArgs) Handles pnlGrnd.Paint,
                                                                          pnlZul.Paint
    Try
      Dim Sndr As Panel = CType(sender, Panel)
      Dim dRct As Rectangle = Sndr.ClientRectangle
      With dRct
        ' Inset by 1 pixel and shrunk by 2 so the 2-pixel pen, which is centered on the rectangle
        ' edge, stays inside the client area; for example 200x100 becomes (1,1,198,98).
        .X = .X + 1
        .Y = .Y + 1
        .Width = .Width - 2
        .Height = .Height - 2
      End With
      Using BrdPen As New Pen(Color.DarkGray, 2)
        e.Graphics.DrawRectangle(BrdPen, dRct)
      End Using
      Using LnPen As New Pen(Color.DarkGray, 1)
        e.Graphics.DrawLine(LnPen, dRct.X, lblHdrGrnd.Bottom + 5, dRct.Right, lblHdrGrnd.Bottom + 5)
      End Using

    Catch ex As Exception
    End Try
  End Sub


  ''' <summary>
  ''' The legal warning appears only for a user check of a visible box, and only when
  ''' _RegHdl.ZeigeWarnung allows it; the time it was shown is then stored in BestLHNstd.
  ''' </summary>
  Private Sub chkPause15_TmxCheckChanged(Sender As Object, e As EventArgs) Handles chkPause15.QuavitoCheckChanged
    If Not _IsIntern AndAlso (chkPause15.Checked And chkPause15.Visible) AndAlso _RegHdl.ZeigeWarnung(TmxRegHdlAllg.QuavitoEnumWarnAusw.Lohnstammdaten) Then
      Dim MsgText As String = "Der Einsatz der Option" & vbCrLf & vbCrLf &
                 "    ""mit kurzen Pausen""" & vbCrLf & vbCrLf &
                 "kann im Wirkbetrieb unter Umständen" & vbCrLf &
                 "gesetzlich nicht zulässig sein!" & vbCrLf & vbCrLf &
                 "Bitte beraten Sie sich mit Ihrem Rechtsanwalt oder" & vbCrLf &
                 "Steuerberater bevor Sie eine Bruttolohnabrechnung mit" & vbCrLf &
                 "dieser Option erstellen!"
      TmxMsgBox.ShowHint(Me, MsgText, "WICHTIGER HINWEIS!", ucTmxMsg.SymbolMode.Question)
      _RegHdl.BestLHNstd = Now
    End If

  End Sub

End Class
