Imports Telerik.WinControls.UI
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Obleza_Net.Communication
Imports ObleZa.Common.Server.Data
Imports Weltenor.Server.Clients.QuavitoKonzern


Partial Class QuavitoMainForm

'*************************************************************************************
'*************************************************************************************

  Friend Sub ShowDallavelNachtListData()
    Dim regc2 As Weltenor.DevExt.QuavitoResourceDB

    ' Does nothing unless the current node is a night-watch node.
    If CurrentNodeType = ixnoRioParam.pdcNodeType.PersDataC1NachtWache Then

      lastActiveNetWGpt = CurrentNodeItem.PGptData

    ' Any exception from here on is caught and reported in a message box, so labels already set
    ' keep their new values while the grids may still show the previous data.
    Try
      netWListHdl.AddNetWorkGptElems(lastActiveNetWGpt)

        lblBereich.Text = CurrentNodeItem.PGptData.OrgUnitScTiName
        lblPersNr.Text = CurrentNode.Text
        lblHidden.Text = CurrentNodeItem.PGptData.ID.ToString()

      lblArbZeitModell.Text = CurrentNodeItem.PGptData.WrkTmeMdlScTiName

        'get orgunittime off from orgunit
        _CurrOrgUnitTmOffChildID = CurrentNodeItem.PGptData.OrgUnitTOffItemID
        _CurrOrgUnitTmOffID = CurrentNodeItem.PGptData.OrgUnitTmOffID


        'get active orgunit via org. timeoff item from orgunits dict.
        Dim actOrgUnit As QuavitoOrgUnit
        actOrgUnit = netWListHdl.CurrFirmTimeOffHdc.GetOrgUnitByTimeOffItmID(_CurrOrgUnitTmOffChildID)
        If Not actOrgUnit Is Nothing Then

          _CurrActOrgUnitID = actOrgUnit.ID
          CurrentC2WorkControllPlugins.CurrOrgUnit = actOrgUnit

        Else

          ShowMessageBox("get org unit", "Organisationseinheit konnte nicht gefunden werden!" & vbCrLf & _
          "src: UC rePerson, method cmdSuchePerson_Click", MessageBoxButtons.OK, MessageBoxIcon.Warning)

          ' Returning here leaves both data sources bound to their previous lists.
          Return
        End If

        CurrencyManagerReport.DataSource = netWListHdl.PersListViewList


        'set shift texts
        'resourceDB holen
        regc2 = CurrWeltenorCompany.DBResourceManager.GetQuavitoResourceDB("SqlResC2")

        regmApp.CurrentApp = Weltenor.Server.Data.QuavitoServerApplication.Weltenor_AP004_ALT_SWW_C2
        regmApp.CurrentAppModule = 0
        regmApp.CurrentAppFunction = Weltenor.Server.Data.QuavitoServerApplicationFunction.Person_C2_Standort


        Me.CurrencyManagerC2.DataSource = netWListHdl.GetC2WorkControllForMonat(_CurrentWrkCntrDat, _CurrActOrgUnitID, CurrentNodeItem.PGptData.ID)
        Me.ThinGridC2Solltime.DataSource = Me.CurrencyManagerC2.DataSource


        'set the scroll bar
        Try
          clm01_01.MinValue = 0
          clm01_01.MaxValue = 0

          chgClmFValues()

        Catch ex As Exception

          ShowMessageBox("setClmBands:", ex.Message)

        End Try

        ' If GetItemByID finds no person, the next line throws and the outer Catch ends the method
        ' with a message.
        CurrentC2WorkControllPlugins.CurrPerson = netWListHdl.CurrPersCollection.GetItemByID(CurrentNodeItem.PGptData.ID)
        CurrentC2WorkControllPlugins.CurrPerson.WrkTmeMdlData = netWListHdl.CurrWrkTmeMdlVrsnHdc.GetWrkTmeMdl(0, CurrentNodeItem.PGptData.WrkTmeMdlID)
        CurrentC2WorkControllPlugins.CurrPerson.UebStdProzHdc = netWListHdl.GetOwUebStdProzHdc(_CurrentWrkCntrDat)

          ' Overwrites the earlier model label with the name from the loaded model version, so the
          ' first value only remains when loading fails.
          lblArbZeitModell.Text = CurrentC2WorkControllPlugins.CurrPerson.WrkTmeMdlData.ScTiName


    Catch ex As Exception

      ShowMessageBox("ShowDallavelNachtListData:", ex.Message)

    End Try


    End If


  End Sub


  Private Function getPersShtTotal(ByVal stdwert As Double, ByVal datdat As Date, ByVal pershid As Integer) As QuavitoPlugInV423_21

    Dim templst As List(Of Integer)
    Dim PersShtHdc_Nachtwache As QuavitoPersShtHdc
    Dim mystring As String

    Dim outlst As List(Of String)
    Dim dienstplanHdc As QuavitoDienstplanHdc
    Dim plpos As Integer

    templst = New List(Of Integer)
    PersShtHdc_Nachtwache = New QuavitoPersShtHdc
    plpos = 0

    Dim tmpPlugin As New QuavitoPlugInV423_21
      ' stdwert is used only for this label.
      lblZd.Text = stdwert.ToString
    Dim datenbereichMa As Integer

    outlst = New List(Of String)

    datenbereichMa = DateDiff(DateInterval.Day, CDate(datdat), StartOfMonth(CDate(datdat))) + 1


    'welche forder für die mitarbeiter des aktuell ausgwählten datenbereiches (aktuell aktuelles datum) sollen angezeigt werden
    For Each netWpr As QuavitoNetWorkPartner In netWListHdl.CurrNetWorkPartnerHdc.ItemList

      'Wenn Von, Bis im ma Bereich Liegt, denn Anzeigen von/bis

      If netWpr.ValidByDate(StartOfMonth(CDate(datdat))) Then
        'durchsuche die liste der aktuell ausgewählten personen
        For Each Persitm As QuavitoListViewPersGpt In netWListHdl.PersListViewList

          ' Only partners of pershid that are valid at the start of the month and appear in
          ' PersListViewList set plpos; the last such match wins, and with none plpos stays 0.
          If netWpr.FkPersID = pershid Then

            If netWpr.fkPersID = Persitm.fkPersID Then

              plpos = netWpr.fkDienstPlanPos

            End If
          End If
        Next
      End If

    Next


    'Datum des zu suchenden shifts, monatserstes datum minus datum geht bis zum ersten des monats...
    'weil wir die tagesplan pos nutzen ist das datum nicht unbedingt wichtig.......

    For Each elem As QuavitoListViewShift In lstShifts
      datenbereichMa = DateDiff(DateInterval.Day, CDate(datdat), StartOfMonth(CDate(datdat))) + 1

      'monatsdatum der anfang parameter
      'tagesplan pos als parameter
      dienstplanHdc = netWListHdl.GetDienstPlanHdcFromList(StartOfMonth(CDate(_CurrentHdcDat)))
      mystring = dienstplanHdc.GetDPlanPosOnDay(datdat, plpos)

      'schicht mit tagesplan pos suchen


      If Not netWListHdl.CurrShfts.GetSchichtKuerzelByID(mystring, elem.ShiftID) Is Nothing Then

        ' A shift is kept only when the code read from the plan equals its own short code.
        If mystring = elem.KzShift Then

          templst.Add(elem.ShiftID)
        End If

      End If
    Next

    'nachtdienst immer erfassen

    templst.Remove(3)
    templst.Add(3)


    'Liste der ausgewählten Schichten elemente, durchsuche die liste der schichtelemente !!!!! NebenBelegung
    For Each C2NebenBelg As Integer In templst

      ' Every new tmpPlugin gets the same outlst, so the returned plugin lists the codes of all
      ' matched IDs in templst order. Its strKzShift is that of the last ID found in lstShifts,
      ' which is shift 3 whenever lstShifts holds it.
      For Each C2BelegungAnzeige As QuavitoListViewShift In lstShifts


        'wenn das element in der liste der zu suchenden schichtelemente enthalten ist, dann erfasse in der jeweiligen liste
        If C2NebenBelg = C2BelegungAnzeige.ShiftID Then

          outlst.Add(C2BelegungAnzeige.KzShift)


          'Liste mit Nebenbelegungen hinzufügen
          tmpPlugin = New QuavitoPlugInV423_21
          tmpPlugin.lstNebenBelegung = outlst
          tmpPlugin.strKzShift = C2BelegungAnzeige.KzShift


        End If

      Next

      'für jedes element der sonder spalten eine _01, _02, _03 Datebind spalte erzeugen, für die daten pro spalte
      'Liste der ausgewählten Schichten elemente, durchsuche die liste der schichtelemente für Schicht selber

      For Each C2BelegungAnzeige As QuavitoListViewShift In lstShifts


        'wenn das element in der liste der zu suchenden schichtelemente enthalten ist, dann erfasse in der jeweiligen liste
        If C2NebenBelg = C2BelegungAnzeige.ShiftID Then

          tmpPlugin.strKzShift = C2BelegungAnzeige.KzShift

        End If

      Next

    Next

    getPersShtTotal = tmpPlugin

    getPersShtTotal.strKzShift = tmpPlugin.strKzShift

  End Function

  ''' <summary>
  ''' Clears every weekday, hour, _6 and _6nwl text box of the C2 view.
  ''' </summary>
  Private Sub initTxtboxC2()
    'initialisiere die textboxen

    txtBoxMo.Text = ""
    txtBoxDi.Text = ""
    txtBoxMi.Text = ""
    txtBoxDo.Text = ""
    txtBoxFr.Text = ""
    txtBoxSa.Text = ""
    txtBoxSo.Text = ""
    txtBoxMoStd.Text = ""
    txtBoxDiStd.Text = ""
    txtBoxMiStd.Text = ""
    txtBoxDoStd.Text = ""
    txtBoxFrStd.Text = ""
    txtBoxSaStd.Text = ""
    txtBoxSoStd.Text = ""

    txtBoxFr_6.Text = ""
    txtBoxSa_6.Text = ""
    txtBoxSo_6.Text = ""
    txtBoxMo_6.Text = ""
    txtBoxDi_6.Text = ""
    txtBoxMi_6.Text = ""

    txtBoxFr_6nwl.Text = ""
    txtBoxSa_6nwl.Text = ""
    txtBoxSo_6nwl.Text = ""
    txtBoxMo_6nwl.Text = ""
    txtBoxDi_6nwl.Text = ""
    txtBoxMi_6nwl.Text = ""
  End Sub

  ''' <summary>
  ''' Upper bound is fixed at 30 and the lower bound trails the row count by 30: with 45 rows
  ''' MinValue becomes 15, with 20 rows it becomes -10.
  ''' </summary>
  Private Sub chgClmFValues()

    If Not clm01_01 Is Nothing Then

      clm01_01.MaxValue = 30
      clm01_01.MinValue = Me.CurrencyManagerC2.Count - 30
    End If

  End Sub
End Class
