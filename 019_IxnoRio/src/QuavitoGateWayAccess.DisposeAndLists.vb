' Turns server row sets into typed lists and handles disposal of the gateway's connections. Two
' kinds of builder appear. One kind fetches selection items through pvtGetSelListItemsOfRS, caches
' them in _PersListSvr or _FzgListSvr, and parses each item's text. The other kind walks rows 1 to
' RowCount and lets each new item's FromDataRow or FromKsRow decide whether it is added. All
' builders return Nothing when an exception escapes their per-item handling. Disposal sets
' _IsDisposing first and marks the object disposed only after the connections are released.
Imports ObleZa.Common.Server.Data
Partial Friend Class QuavitoGateWayAccess
    Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass
    Implements IDisposable


    ''' <summary>
    ''' Mirrors _disposedValue, which only Dispose(Boolean) sets to True.
    ''' </summary>
    Public Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
        Private Set(ByVal value As Boolean)
            _disposedValue = value
        End Set
    End Property

    Private _IsDisposing As Boolean
    ''' <summary>
    ''' Once the first Dispose call sets this, it is never reset, so it stays True after disposal
    ''' completes.
    ''' </summary>
    Public ReadOnly Property IsDisposing As Boolean
        Get
            Return _IsDisposing
        End Get
    End Property


    ''' <summary>
    ''' Parses messages of the form "NNN text": three digits, one separator character, then the
    ''' payload. For example, "002 12345" gives Nbr 2, Msg "12345" and RawDataSize 12345.
    ''' </summary>
    Private Structure QuavitoPrgMsg
        Friend Sub New(ByVal DataStr As String)
            ' Parse failures are swallowed. Input shorter than three characters or non-numeric
            ' leaves Nbr at 0; exactly three digits sets Nbr but leaves _Msg as Nothing.
            Try
                _Nbr = Int32.Parse(DataStr.Substring(0, 3))
                _Msg = DataStr.Substring(4)
            Catch ex As Exception
            End Try
        End Sub
        Private _Nbr As Int32
        Friend ReadOnly Property Nbr As Int32
            Get
                Return _Nbr
            End Get
        End Property

        Private _Msg As String
        Friend ReadOnly Property Msg As String
            Get
                ' Concatenating with an empty string turns a Nothing _Msg into an empty string for
                ' callers.
                Return String.Concat(String.Empty, _Msg)
            End Get
        End Property

        ''' <summary>
        ''' Meaningful only for message number 2; any other number or an unparsable payload yields
        ''' -1.
        ''' </summary>
        Friend ReadOnly Property RawDataSize As Long
            Get
                If _Nbr = 2 Then
                    Try
                        Return Int64.Parse(_Msg)
                    Catch ex As Exception

                    End Try
                End If
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' The same rule as RawDataSize, but for message number 3.
        ''' </summary>
        Friend ReadOnly Property StrDataSize As Long
            Get
                If _Nbr = 3 Then
                    Try
                        Return Int64.Parse(_Msg)
                    Catch ex As Exception

                    End Try
                End If
                Return -1
            End Get
        End Property


    End Structure

#Region "Diese Member dienen zur Ermittlung überzähliger Aufrufe von Dispose. - Dieser Code wird von Visual Basic hinzugefügt, um das Muster korrekt zu implementieren."

    ' Dient zur Ermittlung redundanter Aufrufe.
    Private _disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Set before the guard, so repeated Dispose calls also pass through here.
        _IsDisposing = True
        If Not Me._disposedValue Then
            If disposing Then
                ' prtDataConn is released only on the explicit path, while _DallavelConn below is
                ' released and cleared on either path, but only on the first call.
                prtDataConn.Dispose()

            End If
            If Not _DallavelConn Is Nothing Then
                _DallavelConn.Dispose()
                _DallavelConn = Nothing
            End If
        End If
        ' If a Dispose above throws, this is not reached and a later call will attempt the cleanup
        ' again.
        Me._disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Objekt korrekt zu löschen.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)


    End Sub


#End Region

    ''' <summary>
    ''' Expects item text such as "Short, Long (42)". The ID comes from the last parenthesised
    ''' number, and the names come from either side of the last comma before it.
    ''' </summary>
    Private Function pvtGetPersListOfRS(ByVal RS As KsDataRowSet) As PersonalList
        Try
            ' Keeps the raw selection items in a field that outlives this call.
            _PersListSvr = pvtGetSelListItemsOfRS(RS)

            Dim NewPersListItems As New PersonalList()

            Dim NewPersListData2 As PersListItem
            For Each Item As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem In _PersListSvr
                Dim IDint32 As Integer = -1
                Dim StrShrtName As String = String.Empty
                Dim StrLngName As String = String.Empty
                ' Default validity bounds, kept when ValueString is empty or a half fails to
                ' parse.
                Dim BeginVerf As Date = #1/1/1900#
                Dim EndVerf As Date = #12/31/2100#
                Try
                    Dim ItemText As String = Item.ToString
                    Dim Pos0 As Integer = ItemText.LastIndexOf("(")
                    Dim Pos9 As Integer = ItemText.LastIndexOf(")")
                    ' If the parentheses hold no integer, the item's numeric value is used as the
                    ' ID; if they are missing, the ID stays -1 at this point.
                    If Pos0 > -1 And Pos9 > -1 And Pos0 < Pos9 Then
                        Dim ZahlStr As String = ItemText.Substring(Pos0 + 1, Pos9 - Pos0 - 1)
                        If Int32.TryParse(ZahlStr, IDint32) = False Then
                            IDint32 = Item.ValueNumeric
                        End If
                    End If
                    Pos9 = ItemText.LastIndexOf(",")
                    If Pos9 > -1 And Pos9 < Pos0 Then
                        StrShrtName = ItemText.Substring(0, Pos9).Trim
                        ' The length Pos0 - Pos9 includes the opening parenthesis, which the Trim
                        ' at the end of the loop strips.
                        StrLngName = ItemText.Substring(Pos9 + 1, Pos0 - Pos9).Trim
                    Else
                        ' With no "(" Pos0 is -1, so this Substring throws and the catch falls
                        ' back to the numeric value and the full text.
                        StrShrtName = ItemText.Substring(0, Pos0).Trim
                        StrLngName = String.Empty
                    End If
                    If Not String.IsNullOrEmpty(Item.ValueString) Then
                        Try
                            ' ValueString carries two 16-hex-digit Date.FromBinary values, begin
                            ' first and end second. Each half falls back to its own default
                            ' independently.
                            BeginVerf = Date.FromBinary(Int64.Parse(Item.ValueString.Substring(0, 16), System.Globalization.NumberStyles.AllowHexSpecifier))
                        Catch ex As Exception
                            BeginVerf = #1/1/1900#
                        End Try
                        Try
                            EndVerf = Date.FromBinary(Int64.Parse(Item.ValueString.Substring(16, 16), System.Globalization.NumberStyles.AllowHexSpecifier))
                        Catch ex As Exception
                            EndVerf = #12/31/2100#
                        End Try
                    End If
                Catch ex As Exception
                    IDint32 = Item.ValueNumeric
                    StrShrtName = Item.ToString
                End Try
                StrLngName = StrLngName.Trim("()".ToCharArray)
                ' The item's numeric value and the parsed ID go in as separate arguments; the
                ' clone keeps the original selection item.
                NewPersListData2 = New PersListItem(Item.ValueNumeric, IDint32, StrShrtName, StrLngName, Item.MyClone, BeginVerf, EndVerf)
                NewPersListData2.IsDeleted = Item.IsDeleted
                NewPersListItems.Add(NewPersListData2)
            Next
            Return NewPersListItems
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rows are 1-based. Rows whose FromDataRow returns False are skipped, and an empty row set
    ''' gives an empty list.
    ''' </summary>
    Private Function pvtGetPersListOfRS2(ByVal RS As KsDataRowSet) As PersonalList
        Try
            Dim NewList As New PersonalList
            Dim NewPersListData As PersListItem = Nothing
            For N1 = 1 To RS.RowCount
                NewPersListData = New PersListItem
                If NewPersListData.FromDataRow(RS.Row(N1)) Then
                    NewList.Add(NewPersListData)
                End If
            Next
            Return NewList
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Expects ValueString as "short|long/code". For example, "AB-12|Truck/7" gives short name
    ''' "AB-12" and long name "7", because a numeric code wins over the text before the slash.
    ''' </summary>
    Private Function pvtGetVehicleListOfRS(ByVal RS As KsDataRowSet) As FzgList
        Try
            Dim NewFzgList As New FzgList
            _FzgListSvr = pvtGetSelListItemsOfRS(RS)
            For Each Item As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem In _FzgListSvr
                Dim IDint32 As Integer = -1
                Dim StrShrtName As String = String.Empty
                Dim StrLngName As String = String.Empty
                Try
                    Dim ZahlStr As String = Item.ValueString
                    Dim ValueParts() As String = ZahlStr.Split("|".ToCharArray()(0))
                    StrShrtName = ValueParts(0)
                    ' Without a "/" the index 1 access throws, and the inner catch keeps the whole
                    ' part after "|" as the long name.
                    Dim LongNameParts() As String = ValueParts(1).Split("/".ToCharArray()(0))
                    Try
                        Dim codenum As Integer

                        If Int32.TryParse(LongNameParts(1), codenum) Then
                            StrLngName = codenum.ToString
                        ElseIf Int32.TryParse(LongNameParts(0), codenum) Then
                            StrLngName = codenum.ToString
                        Else
                            StrLngName = LongNameParts(0)
                        End If

                    Catch ex As Exception
                        StrLngName = ValueParts(1)
                    End Try
                Catch ex As Exception
                    ' Reached when ValueString is Nothing or has no "|", which makes ValueParts(1)
                    ' throw. The numeric value then serves as the long name.
                    IDint32 = Item.ValueNumeric
                    StrLngName = Item.ValueNumeric.ToString
                    StrShrtName = Item.ToString
                End Try
                ' The long name is passed before the short name, and the ID argument is the item's
                ' own IDint32 with -1 as the second value.
                NewFzgList.Add(New FzgListItem(Item.IDint32, -1, StrLngName, StrShrtName, Item.MyClone))
            Next
            Return NewFzgList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same row walk as the person list, but acceptance is decided by FzgListItem.FromKsRow.
    ''' </summary>
    Private Function pvtGetVehicleList2(ByVal RS As KsDataRowSet) As FzgList
        Try
            Dim NewList As New FzgList
            Dim NewFzgData As FzgListItem

            For N1 = 1 To RS.RowCount
                NewFzgData = New FzgListItem
                If NewFzgData.FromKsRow(RS.Row(N1)) Then NewList.Add(NewFzgData)
            Next

            Return NewList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each row becomes a DateFzgPersItem. Rows it rejects are dropped rather than stopping the
    ''' loop.
    ''' </summary>
    Private Function pvtGetDatesListOfRS(ByVal RS As KsDataRowSet) As DatesList
        Try

            Dim NewList As New DatesList

            Dim NewListItem As DateFzgPersItem = Nothing
            For N1 = 1 To RS.RowCount

                NewListItem = New DateFzgPersItem
                If NewListItem.FromDataRow(RS.Row(N1)) Then NewList.Add(NewListItem)
            Next
            Return NewList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the additional-data list one row at a time; only rows accepted by
    ''' QuavitoBlAddData.FromKsRow are kept.
    ''' </summary>
    Private Function pvtGetBLhnInitListOfRS(ByVal RS As KsDataRowSet) As BLhnInitItemList

        Try
            Dim NewList As New BLhnInitItemList
            Dim NewAddData As Weltenor.Common.DataAcc.DataTransportClasses.BruttoLohn.QuavitoBlAddData = Nothing
            For N1 = 1 To RS.RowCount
                NewAddData = New Weltenor.Common.DataAcc.DataTransportClasses.BruttoLohn.QuavitoBlAddData
                If NewAddData.FromKsRow(RS.Row(N1)) Then NewList.Add(NewAddData)
            Next
            Return NewList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for item types. An exception from any row discards the whole list and returns
    ''' Nothing.
    ''' </summary>
    Private Function pvtGetBLhnDtaTypesOfRS(ByVal RS As KsDataRowSet) As BLhnDtaTypeList
        Try
            Dim NewList As New BLhnDtaTypeList
            Dim NewItemType As Weltenor.Common.DataAcc.DataTransportClasses.BruttoLohn.QuavitoBlItemType = Nothing
            For N1 = 1 To RS.RowCount
                NewItemType = New Weltenor.Common.DataAcc.DataTransportClasses.BruttoLohn.QuavitoBlItemType
                If NewItemType.FromKsRow(RS.Row(N1)) Then NewList.Add(NewItemType)
            Next
            Return NewList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
