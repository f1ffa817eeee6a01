' Shows a history result as a list view with one column per visible field, plus two checked lists
' (chkCtrl for fields flagged IsUsrCtrl, chkData for the rest) that pick which fields appear as
' columns. SetData stores the result in _HistoResult and runs pvtSetData, which fills the check
' lists, then builds the columns from the checked fields, then fills the rows. The order matters:
' column visibility is read from the check lists, and each row reads its values through the field
' definition stored in each column's Tag. When the user changes a check, the MouseUp and
' Validating handlers rebuild columns and rows from the same stored result. _ChangeBySet keeps
' these handlers from reacting while the lists are being refilled, and the Close button only
' raises TmxMainEvent with UCClose.
Imports Weltenor.Common.DataAcc.DataExchange
Imports ObleZa.Common.DAP.TlvBinary.Logging

''' <summary>
''' Holds the last history result in _HistoResult, which SetData, UcDataObject and the check-list
''' handlers share; the visible column set is rebuilt from it whenever the user changes the field
''' checks.
''' </summary>
Public Class ucHistorie
    Implements DataAcc.Interfaces.ITmxDtaAccUcInterf
    Implements ObleZa.Common.Controls.IKsControlHandler

    Private Const cCLASSID As String = "Weltenor.Common.Gui.UcHistorie"
    ''' <summary>
    ''' Default keys that count as next-control keys, Enter and Down; the NextControlKeys setter
    ''' restores this pair when given Nothing.
    ''' </summary>
    Private _NextKey() As Windows.Forms.Keys = {Keys.Enter, Keys.Down}
    ''' <summary>
    ''' Default previous-control key, Up; the PrevControlKeys setter restores it when given Nothing.
    ''' </summary>
    Private _PrevKey() As Windows.Forms.Keys = {Keys.Up}
    Private _EnmTabState As ObleZa.Common.Controls.KsCtrlTabStates = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
    ''' <summary>
    ''' Kept non-null: the ControlID setter concatenates with "" so that assigning Nothing stores an
    ''' empty string.
    ''' </summary>
    Private _StrCtrlID As String = String.Empty

    ''' <summary>
    ''' Both logs may stay Nothing; AddExcept and _AddCommon then drop entries instead of failing.
    ''' </summary>
    Private _CommonLog As LogMashine
    Private _ExcpetLog As LogMashine


#Region "IKsControlHandler"
    Private _UcNode As Windows.Forms.TreeNode
    Private _UcParentNode As Windows.Forms.TreeNode
    Public Property UcNode() As System.Windows.Forms.TreeNode Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.UcNode
        Get
            Return _UcNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            _UcNode = value
        End Set
    End Property
    Public Property UcParentNode() As System.Windows.Forms.TreeNode Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.UcParentNode
        Get
            Return _UcParentNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            _UcParentNode = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Nothing until SetData or UcDataObject assigns it; the check-list handlers rebuild the
    ''' display from this object, not from the list view contents.
    ''' </summary>
    Private _HistoResult As DataExchange.QuavitoHistoDataResult
    ''' <summary>
    ''' Set by ItemCheck when the user toggles a field, then consumed and cleared by MouseUp, so
    ''' that a click leads to exactly one rebuild.
    ''' </summary>
    Private _FlagChkChge As Boolean
    ''' <summary>
    ''' True only while pvtSetCheck refills the check lists, so that any ItemCheck raised during the
    ''' refill is not taken as a user change.
    ''' </summary>
    Private _ChangeBySet As Boolean = False

#Region "ITmxDtaAccUcInterf"
    Public Event TmxDataAccessEvent As DataAcc.Interfaces.TmxDtaAccUcDataEventHandler Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.TmxDataAccessEvent

    Public Function AcuatalizeUCDataObject(ByVal SetData As Boolean) As Boolean Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.AcuatalizeUCDataObject

    End Function


    Public Function CauseAction(ByVal Action As String) As Boolean Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.CauseAction

    End Function

    Public Function CauseAction(ByVal Action As Interfaces.QuavitoUiCtrlActions) As Boolean Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.CauseAction

    End Function

    Public WriteOnly Property CommonLog() As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.CommonLog
        Set(ByVal value As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine)
            _CommonLog = value
        End Set
    End Property

    Public WriteOnly Property DataConn() As DataAcc.General.TmxDataConnection Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.DataConn
        Set(ByVal value As DataAcc.General.TmxDataConnection)

        End Set
    End Property

    ''' <summary>
    ''' Always False, matching SupportDataHasChangedProperty, because the control only displays data
    ''' and never edits it.
    ''' </summary>
    ReadOnly Property DataHasChanged() As Boolean Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.DataHasChanged
        Get
            Return False
        End Get
    End Property

    Public Function GetData(ByRef IsOk As Boolean) As Object Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.GetData

    End Function

    Public Property ListEntry() As Object Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.ListEntry
        Get

        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public WriteOnly Property ExecptionLog() As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.ExecptionLog
        Set(ByVal value As ObleZa.Common.DAP.TlvBinary.Logging.LogMashine)
            _ExcpetLog = value
        End Set
    End Property

    ''' <summary>
    ''' Data is converted implicitly to a history result; a value of another type throws at the
    ''' assignment and is logged, returning False. If Data is Nothing, _HistoResult becomes Nothing,
    ''' pvtSetData fails on FieldDefs, and the exception is logged here.
    ''' </summary>
    Public Function SetData(ByRef Data As Object) As Boolean Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.SetData
        Try
            _HistoResult = Data
            ' The result of the whole fill sequence (checks, columns, rows) is returned, so False
            ' means one of those steps failed.
            Return pvtSetData(_HistoResult)
        Catch ex As Exception
            AddExcept(New AppLogExceptEntry(KsLogLevel.Errors, "Exception while set history-data (external)", ex, "Weltenor.Common.Gui.UcHistorie [pvtSetData]"))
            Return False
        End Try

    End Function

    ReadOnly Property SupportDataHasChangedProperty() As Boolean Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.SupportDataHasChangedProperty
        Get
            Return False
        End Get
    End Property
    Public WriteOnly Property SessionID() As String Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.SessionID
        Set(ByVal value As String)

        End Set
    End Property

#End Region

#Region "ITmxUiCtrlBase"

    Public Event TmxMainEvent As Interfaces.QuavitoUiCtrlMainEventHandler Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.QuavitoMainEvent

    Public Event TmxParentRefresh As Interfaces.QuavitoUiCtrlRefeshEventHandler Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.QuavitoParentRefresh

    ''' <summary>
    ''' Setting this only replaces the stored result; nothing is redrawn until a check-list change
    ''' or Validating triggers a rebuild, and the check lists still hold the previous field
    ''' definitions.
    ''' </summary>
    Public Property UcDataObject() As Object Implements DataAcc.Interfaces.ITmxDtaAccUcInterf.UcDataObject
        Get
            Return _HistoResult
        End Get
        Set(ByVal value As Object)
            _HistoResult = value
        End Set
    End Property

#End Region

#Region "IKsControlHandler"

    Public Property ControlID() As String Implements ObleZa.Common.Controls.IKsControlHandler.ControlID
        Get
            Return _StrCtrlID
        End Get
        Set(ByVal value As String)
            ' Concatenating with "" turns a Nothing value into an empty string, so the getter
            ' never returns Nothing.
            _StrCtrlID = "" & value
        End Set
    End Property

    Public Property ControlTabState() As ObleZa.Common.Controls.KsCtrlTabStates Implements ObleZa.Common.Controls.IKsControlHandler.ControlTabState
        Get
            Return _EnmTabState
        End Get
        Set(ByVal value As ObleZa.Common.Controls.KsCtrlTabStates)
            _EnmTabState = value
        End Set
    End Property

    Public Event NextControl(ByVal sender As Object, ByVal e As ObleZa.Common.Controls.NextControlEventArgs) Implements ObleZa.Common.Controls.IKsControlHandler.NextControl

    ''' <summary>
    ''' An empty array is stored as given; only Nothing brings back the Enter/Down default.
    ''' </summary>
    Public Property NextControlKeys() As System.Windows.Forms.Keys() Implements ObleZa.Common.Controls.IKsControlHandler.NextControlKeys
        Get
            Return _NextKey
        End Get
        Set(ByVal value As System.Windows.Forms.Keys())
            If value Is Nothing Then
                _NextKey = {Keys.Enter, Keys.Down}
            Else
                _NextKey = value
            End If
        End Set
    End Property

    Public Property PrevControlKeys() As System.Windows.Forms.Keys() Implements ObleZa.Common.Controls.IKsControlHandler.PrevControlKeys
        Get
            Return _PrevKey
        End Get
        Set(ByVal value As System.Windows.Forms.Keys())
            If value Is Nothing Then
                _PrevKey = {Keys.Up}
            Else
                _PrevKey = value
            End If
        End Set
    End Property

    Public Sub ProcessNextKey(ByVal e As ObleZa.Common.Controls.NextControlEventArgs) Implements ObleZa.Common.Controls.IKsControlHandler.ProcessNextKey

    End Sub

#End Region

#Region "myOwnStuff"
    ''' <summary>
    ''' Runs the three fill steps in the required order and stops at the first one that fails,
    ''' leaving the earlier steps' changes in place, e.g. refilled check lists with the old columns
    ''' still shown.
    ''' </summary>
    Private Function pvtSetData(ByVal Data As DataExchange.QuavitoHistoDataResult) As Boolean
        If Not pvtSetCheck(Data.FieldDefs) Then Return False

        If Not pvtSetColums(Data.FieldDefs) Then Return False

        If Not pvtSetListData(Data) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Clears all rows and adds one item per entry of RowCollection, whose own text is the empty
    ''' cell under the "img" column. A sub-item is then added for every column carrying a field
    ''' definition in its Tag, so the cells line up with the current headers.
    ''' </summary>
    Private Function pvtSetListData(ByVal Data As DataExchange.QuavitoHistoDataResult) As Boolean
        Try
            lvwHist.Items.Clear()
            Dim myFldDefsArr(Data.FieldDefs.Count - 1) As TmxHistoFieldDef
            For nrFld As Integer = 0 To Data.FieldDefs.Count - 1
                Dim Fld As TmxHistoFieldDef = Data.FieldDefs(nrFld)
                myFldDefsArr(nrFld) = Fld
            Next

            Dim myLvi As Windows.Forms.ListViewItem = Nothing
            Dim mylisviItemSub As Windows.Forms.ListViewItem.ListViewSubItem = Nothing

            ' Alternates row colours: the first row is white, the second pale turquoise, the third
            ' white again, and so on.
            Dim FlgImageA As Boolean = False


            ' An entry that is neither a binary nor a text row still gets a coloured item, but
            ' with only its empty first cell, because the Select Case below has no Case Else.
            For Each Entry As Object In Data.RowCollection
                myLvi = lvwHist.Items.Add("")
                If FlgImageA = True Then
                    myLvi.BackColor = Color.PaleTurquoise
                Else
                    myLvi.BackColor = Color.White
                End If
                FlgImageA = Not FlgImageA

                ' Select Case True runs the first Case whose TypeOf test holds, so the row type
                ' picks how cells are read.
                Select Case True

                    Case TypeOf Entry Is DataExchange.TmxHistoDataRowBinary
                        Dim RowObj As DataExchange.TmxHistoDataRowBinary = Entry


                        ' Walks the columns rather than the field definitions, so hidden fields
                        ' are skipped and the sub-item order follows the column order.
                        For Each Col As ColumnHeader In lvwHist.Columns

                            Dim FldDef As TmxHistoFieldDef = Nothing
                            Try
                                ' Tag is converted implicitly; the "img" column has no Tag and so
                                ' gives Nothing, and a Tag of another type is caught and also
                                ' treated as Nothing, so both are skipped.
                                FldDef = Col.Tag
                            Catch ex As Exception
                                FldDef = Nothing
                            End Try

                            If Not FldDef Is Nothing Then
                                Dim ItemObj As ObleZa.Common.DAP.TlvBinary.KsTlvBinBase = RowObj.GetItemByNr(FldDef.FldNr)
                                ' The sub-item count before this field lets the check after the
                                ' type switch detect that nothing was added and insert an empty
                                ' cell, so later values do not shift into the wrong column.
                                Dim myCntSub As Integer = myLvi.SubItems.Count
                                Select Case True

                                    ' Boolean values are shown as the words "Ja" or "Nein" rather
                                    ' than True/False.
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinBoolean
                                        If CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinBoolean).Value Then
                                            mylisviItemSub = myLvi.SubItems.Add("Ja")
                                        Else
                                            mylisviItemSub = myLvi.SubItems.Add("Nein")
                                        End If

                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinAsciiFloat
                                        ' Type 1013 shows exactly two decimals with grouping, e.g.
                                        ' "1234.5" becomes "1,234.50". Type 1014 shows one or two,
                                        ' e.g. "1234.567" becomes "1,234.57". Parsing follows the
                                        ' current culture, and text that does not parse throws,
                                        ' which ends the whole fill in the outer Catch.
                                        Select Case FldDef.DataType
                                            Case 1013
                                                Dim myDEZ As Decimal = Decimal.Parse(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinAsciiFloat).value)
                                                mylisviItemSub = myLvi.SubItems.Add(myDEZ.ToString("#,##0.00"))
                                            Case 1014
                                                Dim myDEZ As Decimal = Decimal.Parse(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinAsciiFloat).value)
                                                mylisviItemSub = myLvi.SubItems.Add(myDEZ.ToString("#,##0.0#"))
                                            Case Else
                                                mylisviItemSub = myLvi.SubItems.Add(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinAsciiFloat).value)
                                        End Select

                                    ' Type 1004 shows the date only and 1006 the date with time;
                                    ' in both, values not strictly between 1900-01-01 and
                                    ' 2100-01-01 appear as "offen". The "/" in the format is
                                    ' replaced by the culture's date separator. Type 1005 shows
                                    ' the time only, without a range check, and any other type
                                    ' falls through to the empty-cell padding.
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinDateTmx
                                        Select Case FldDef.DataType
                                            Case 1004
                                                Dim myDt As DateTime = CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDateTmx).Value
                                                If myDt > #1/1/1900# And myDt < #1/1/2100# Then
                                                    mylisviItemSub = myLvi.SubItems.Add(myDt.ToString("dd/MM/yyyy"))
                                                Else
                                                    mylisviItemSub = myLvi.SubItems.Add("offen")
                                                End If
                                            Case 1005
                                                mylisviItemSub = myLvi.SubItems.Add((CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDateTmx).Value).ToString("HH:mm:ss"))
                                            Case 1006
                                                Dim myDt As DateTime = CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDateTmx).Value
                                                If myDt > #1/1/1900# And myDt < #1/1/2100# Then
                                                    mylisviItemSub = myLvi.SubItems.Add(myDt.ToString("dd/MM/yyyy HH:mm:ss"))
                                                Else
                                                    mylisviItemSub = myLvi.SubItems.Add("offen")
                                                End If

                                        End Select

                                    ' Types 1007 to 1011 read the number as days, hours, minutes,
                                    ' seconds or milliseconds and show the TimeSpan text, e.g. 1.5
                                    ' with 1008 gives "01:30:00" and 2.25 with 1007 gives
                                    ' "2.06:00:00". A value too large for TimeSpan throws and ends
                                    ' the fill in the outer Catch.
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinDouble
                                        Select Case FldDef.DataType
                                            Case 1007
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromDays(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDouble).value).ToString)
                                            Case 1008
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromHours(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDouble).value).ToString)
                                            Case 1009
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMinutes(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDouble).value).ToString)
                                            Case 1010
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromSeconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDouble).value).ToString)
                                            Case 1011
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMilliseconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDouble).value).ToString)
                                            Case Else
                                                mylisviItemSub = myLvi.SubItems.Add(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinDouble).value.ToString)
                                        End Select

                                    ' Same unit mapping as for doubles; the integer is widened to
                                    ' Double before the TimeSpan conversion, so 90 with 1009 gives
                                    ' "01:30:00".
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinInt16
                                        Select Case FldDef.DataType
                                            Case 1007
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromDays(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt16).Value).ToString)
                                            Case 1008
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromHours(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt16).Value).ToString)
                                            Case 1009
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMinutes(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt16).Value).ToString)
                                            Case 1010
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromSeconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt16).Value).ToString)
                                            Case 1011
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMilliseconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt16).Value).ToString)
                                            Case Else
                                                mylisviItemSub = myLvi.SubItems.Add(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt16).Value.ToString)
                                        End Select

                                    ' Same unit mapping for 32-bit values, with the raw number
                                    ' shown for any other data type.
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinInt32
                                        Select Case FldDef.DataType
                                            Case 1007
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromDays(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt32).Value).ToString)
                                            Case 1008
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromHours(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt32).Value).ToString)
                                            Case 1009
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMinutes(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt32).Value).ToString)
                                            Case 1010
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromSeconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt32).Value).ToString)
                                            Case 1011
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMilliseconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt32).Value).ToString)
                                            Case Else
                                                mylisviItemSub = myLvi.SubItems.Add(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt32).Value.ToString)
                                        End Select
                                    ' Same unit mapping for 64-bit values; very large values can
                                    ' exceed the TimeSpan range and throw.
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinInt64
                                        Select Case FldDef.DataType
                                            Case 1007
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromDays(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt64).Value).ToString)
                                            Case 1008
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromHours(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt64).Value).ToString)
                                            Case 1009
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMinutes(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt64).Value).ToString)
                                            Case 1010
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromSeconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt64).Value).ToString)
                                            Case 1011
                                                mylisviItemSub = myLvi.SubItems.Add(TimeSpan.FromMilliseconds(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt64).Value).ToString)
                                            Case Else
                                                mylisviItemSub = myLvi.SubItems.Add(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinInt64).Value.ToString)
                                        End Select

                                    ' Type 1000 shows the text, 1001 and 1002 show the placeholder
                                    ' "<BINÄR>" instead of the content, and any other type gets an
                                    ' empty cell through the padding below.
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinUCStr
                                        Select Case FldDef.DataType
                                            Case 1000
                                                mylisviItemSub = myLvi.SubItems.Add(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinUCStr).value)
                                            Case 1001, 1002
                                                mylisviItemSub = myLvi.SubItems.Add("<BINÄR>")
                                        End Select


                                    ' Handled like the string type above: text for 1000, the
                                    ' placeholder for 1001 and 1002, and an empty cell otherwise.
                                    Case TypeOf ItemObj Is ObleZa.Common.DAP.TlvBinary.KsTlvBinString
                                        Select Case FldDef.DataType
                                            Case 1000
                                                mylisviItemSub = myLvi.SubItems.Add(CType(ItemObj, ObleZa.Common.DAP.TlvBinary.KsTlvBinString).value)
                                            Case 1001, 1002
                                                mylisviItemSub = myLvi.SubItems.Add("<BINÄR>")
                                        End Select

                                End Select
                                ' Pads with an empty cell whenever no branch produced a value,
                                ' e.g. an unknown item type or a date of type 1003, keeping one
                                ' sub-item per tagged column.
                                If myLvi.SubItems.Count = myCntSub Then mylisviItemSub = myLvi.SubItems.Add("")
                            End If


                        Next


                    ' Text rows show only string-typed items, with no formatting by DataType; any
                    ' other item type becomes an empty cell.
                    Case TypeOf Entry Is DataExchange.QuavitoHistoDataRowText
                        Dim RowObj As DataExchange.QuavitoHistoDataRowText = Entry


                        Dim myStrVal As ObleZa.Common.DAP.TlvBinary.KsTlvBinString = Nothing
                        Dim myStrVal2 As ObleZa.Common.DAP.TlvBinary.KsTlvBinUCStr = Nothing

                        For Each Col As ColumnHeader In lvwHist.Columns
                            Dim FldDef As TmxHistoFieldDef = Nothing
                            Try
                                FldDef = Col.Tag
                            Catch ex As Exception
                                FldDef = Nothing
                            End Try

                            If Not FldDef Is Nothing Then
                                Dim myCntSub As Integer = myLvi.SubItems.Count
                                ' The row is indexed by the field number from the column's
                                ' definition, not by the column's position.
                                If TypeOf RowObj(FldDef.FldNr) Is ObleZa.Common.DAP.TlvBinary.KsTlvBinString Then
                                    myStrVal = RowObj(FldDef.FldNr)
                                    mylisviItemSub = myLvi.SubItems.Add(myStrVal.value)
                                End If
                                If TypeOf RowObj(FldDef.FldNr) Is ObleZa.Common.DAP.TlvBinary.KsTlvBinUCStr Then
                                    myStrVal2 = RowObj(FldDef.FldNr)
                                    mylisviItemSub = myLvi.SubItems.Add(myStrVal2.value)
                                End If
                                ' Same padding as for binary rows, so a missing or non-string item
                                ' still takes up its column.
                                If myLvi.SubItems.Count = myCntSub Then mylisviItemSub = myLvi.SubItems.Add("")
                            End If
                        Next
                End Select

            Next
            ' Reached only if every entry was added; any exception stops the loop and leaves the
            ' rows added so far in the list.
            Return True

        Catch ex As Exception
            ' Failures here are logged, unlike those in pvtSetCheck and pvtSetColums, which return
            ' False silently.
            AddExcept(New AppLogExceptEntry(KsLogLevel.Errors, "Exception while set history-data (rows)", ex, "Weltenor.Common.Gui.UcHistorie [pvtSetListData]"))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Clears both check lists and adds every field definition, checked, to chkCtrl or chkData
    ''' according to IsUsrCtrl, so all fields are visible after SetData. The definition objects
    ''' themselves are the list items, which is what pvtFieldIsVisible looks up.
    ''' </summary>
    Private Function pvtSetCheck(ByVal Data As DataExchange.TmxHistoFieldDefDictionary) As Boolean
        Try
            ' Raised before the lists are cleared and reset in Finally, so it is cleared again
            ' even if filling throws.
            _ChangeBySet = True
            chkData.Items.Clear()
            chkCtrl.Items.Clear()
            Dim myFldDefsArr(Data.Count - 1) As TmxHistoFieldDef
            For nrFld As Integer = 0 To Data.Count - 1
                Dim Fld As TmxHistoFieldDef = Data(nrFld)
                If Fld.IsUsrCtrl Then
                    chkCtrl.Items.Add(Fld, True)
                Else
                    chkData.Items.Add(Fld, True)
                End If
                myFldDefsArr(nrFld) = Fld
            Next

            Return True
        Catch ex As Exception
            ' Returns False without logging, which makes pvtSetData and SetData return False
            ' without an exception log entry.
            Return False
        Finally
            _ChangeBySet = False
        End Try

    End Function


    ''' <summary>
    ''' Rebuilds the header from scratch: a fixed 20-pixel "img" column with no Tag, then one column
    ''' per checked field, keyed by its field number and tagged with its definition for
    ''' pvtSetListData.
    ''' </summary>
    Private Function pvtSetColums(ByVal Data As DataExchange.TmxHistoFieldDefDictionary) As Boolean
        Try
            lvwHist.Columns.Clear()
            lvwHist.Columns.Add("img", "", 20)
            For nrFld As Integer = 0 To Data.Count - 1
                Dim Fld As TmxHistoFieldDef = Data(nrFld)
                With lvwHist.Columns
                    If pvtFieldIsVisible(Fld) Then
                        Dim ColHead As ColumnHeader = .Add(Fld.FldNr.ToString, Fld.HeaderText)
                        ColHead.Tag = Fld
                        ' A HeaderAlign of 0, 1 or 2 is cast straight to HorizontalAlignment
                        ' (Left, Right, Center); any other value makes the alignment come from
                        ' DataType below.
                        If Fld.HeaderAlign >= 0 And Fld.HeaderAlign < 3 Then
                            ColHead.TextAlign = Fld.HeaderAlign
                        Else
                            ' Cases are tested in order, so 1004 is caught by the 1004/1006 branch
                            ' before the "< 1015" branch; e.g. 1000 is Left, 1005 Right, 1012
                            ' Center, 1013 Right, 1020 Left.
                            Select Case Fld.DataType
                                Case Is < 1003
                                    ColHead.TextAlign = HorizontalAlignment.Left
                                Case 1003, 1005
                                    ColHead.TextAlign = HorizontalAlignment.Right
                                Case 1004, 1006
                                    ColHead.TextAlign = HorizontalAlignment.Left
                                Case 1012
                                    ColHead.TextAlign = HorizontalAlignment.Center
                                Case Is < 1015
                                    ColHead.TextAlign = HorizontalAlignment.Right
                                Case Else
                                    ColHead.TextAlign = HorizontalAlignment.Left
                            End Select
                        End If


                    End If
                End With
            Next
            Return True

        Catch ex As Exception
            ' Any failure leaves the columns as built so far and returns False with no log entry.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads the field's check state from the list that pvtSetCheck put it in. A field not found
    ''' there gives index -1, which makes GetItemCheckState throw; that is caught and treated as
    ''' hidden.
    ''' </summary>
    Private Function pvtFieldIsVisible(ByVal Fld As TmxHistoFieldDef) As Boolean
        Try
            If Fld.IsUsrCtrl Then
                Return chkCtrl.GetItemCheckState(chkCtrl.Items.IndexOf(Fld)) = CheckState.Checked
            Else
                Return chkData.GetItemCheckState(chkData.Items.IndexOf(Fld)) = CheckState.Checked
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "logging"
    ''' <summary>
    ''' Drops the entry when no exception log has been assigned through ExecptionLog.
    ''' </summary>
    Private Sub AddExcept(ByVal ksEx As AppLogExceptEntry)
        If Not _ExcpetLog Is Nothing Then _ExcpetLog.Enqueue(ksEx)
    End Sub

    ''' <summary>
    ''' Drops the entry when no common log has been assigned through CommonLog.
    ''' </summary>
    Private Sub _AddCommon(ByVal KsLg As AppLogEntry)
        If Not _CommonLog Is Nothing Then _CommonLog.Enqueue(KsLg)

    End Sub
#End Region


    ''' <summary>
    ''' ItemCheck fires before the new check state is stored, so a rebuild here would still see the
    ''' old state; the flag defers the rebuild to MouseUp, when the new state is in place.
    ''' </summary>
    Private Sub chkCtrl_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkCtrl.ItemCheck, chkData.ItemCheck
        If Not _ChangeBySet Then
            _FlagChkChge = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds columns and rows once after a mouse toggle, then clears the flag even when the
    ''' lists were being refilled, so a stale flag cannot trigger a later rebuild.
    ''' </summary>
    Private Sub chkCtrl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkData.MouseUp, chkCtrl.MouseUp
        If _FlagChkChge Then
            If Not _ChangeBySet Then
                lvwHist.Items.Clear()
                pvtSetColums(_HistoResult.FieldDefs)
                pvtSetListData(_HistoResult)
            End If
            _FlagChkChge = False
        End If
    End Sub

    ''' <summary>
    ''' This rebuilds whenever focus leaves a check list, whether or not a check changed, unless the
    ''' lists are being refilled or no data has been set.
    ''' </summary>
    Private Sub chkCtrl_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles chkData.Validating, chkCtrl.Validating
        If Not _ChangeBySet AndAlso Not _HistoResult Is Nothing Then
            lvwHist.Items.Clear()
            pvtSetColums(_HistoResult.FieldDefs)
            pvtSetListData(_HistoResult)
        End If
    End Sub

    ''' <summary>
    ''' Only raises TmxMainEvent with the UCClose action; closing or removing the control is left to
    ''' whoever handles that event.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim Arg As New Interfaces.TmxUICtrlMainEventArgs(Me, Interfaces.QuavitoUiCtrlActions.UCClose)
        RaiseEvent TmxMainEvent(Me, Arg)
    End Sub

End Class
