' Holds staff records as PersListItem objects and keeps them in PersonalList, a generic list with
' lookup, sorting and deep-copy helpers. An item is filled either through its constructors and
' property setters or in one pass from a KsDataRow with FromDataRow. The setters turn Nothing
' strings into empty ones, and they keep Eintritt no later than Austritt. ToString formats the
' name according to DisplMode. The nested comparers order items by PersNr or by name for
' List.Sort, and MyClone copies the whole list through binary serialization, so every item and its
' Tag must be serializable.
Imports ObleZa.Common.Server.Data
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable()> _
Friend Class PersListItem
    ''' <summary>
    ''' ID and PersNr stay at -1 until a constructor, a setter or FromDataRow assigns them, so
    ''' FindPersByDbID(-1) matches every item that was never given an ID.
    ''' </summary>
    Private _ID As Integer = -1
    Private _PersNr As Integer = -1
    Private _fkNat As Integer = -1
    Private _Nation As String = String.Empty
    Private _Vorname As String = String.Empty
    Private _Nachname As String = String.Empty
    ''' <summary>
    ''' The two default dates span a wide range, so a new item starts with Eintritt before Austritt
    ''' and SortDates leaves it unchanged.
    ''' </summary>
    Private _Eintritt As Date = #1/1/1900#
    Private _Austritt As Date = #12/31/2100#
    Private _Locked As Boolean = False   ' "Lock"feld(Boolean)
    Private _Deleted As Boolean = False  ' "Del"-Feld(Boolean)
    Private _RFIDtag As String = String.Empty
    ''' <summary>
    ''' _Checked and _Tag are caller-owned state that nothing in this class reads; _Tag is still
    ''' serialized by MyClone.
    ''' </summary>
    Private _Checked As Boolean
    Private _Tag As Object = Nothing
    ''' <summary>
    ''' Selects the ToString format: 0 to 3 are the known layouts, and any other value gives the
    ''' base type name.
    ''' </summary>
    Private _DisplMode As Integer = 0

    Friend Sub New()
    End Sub

    Friend Sub New(ByVal xPnr As Integer, ByVal xNachN As String)
        PersNr = xPnr
        NachName = xNachN
    End Sub

    Friend Sub New(ByVal xPnr As Integer, ByVal xNachN As String, ByVal xVorN As String)
        PersNr = xPnr
        NachName = xNachN
        VorName = xVorN
    End Sub

    Friend Sub New(ByVal xPnr As Integer, ByVal xNachN As String, ByVal xVorN As String, _
                   ByVal xTag As Object)
        PersNr = xPnr
        NachName = xNachN
        VorName = xVorN
        Tag = xTag
    End Sub

    Friend Sub New(ByVal xID As Integer, ByVal xPnr As Integer, ByVal xNachN As String)
        ID = xID
        PersNr = xPnr
        NachName = xNachN
    End Sub

    Friend Sub New(ByVal xID As Integer, ByVal xPnr As Integer, ByVal xNachN As String, _
                   ByVal xVorN As String)
        ID = xID
        PersNr = xPnr
        NachName = xNachN
        VorName = xVorN
    End Sub

    Friend Sub New(ByVal xID As Integer, ByVal xPnr As Integer, ByVal xNachN As String, _
                   ByVal xVorN As String, ByVal xTag As Object)
        ID = xID
        PersNr = xPnr
        NachName = xNachN
        VorName = xVorN
        Tag = xTag
    End Sub

    Friend Sub New(ByVal xID As Integer, ByVal xPnr As Integer, ByVal xNachN As String, _
                   ByVal xVorN As String, ByVal xTag As Object, ByVal xDispl As Integer)
        ID = xID
        PersNr = xPnr
        NachName = xNachN
        VorName = xVorN
        Tag = xTag
        DisplMode = xDispl
    End Sub

    ''' <summary>
    ''' Eintritt is assigned before Austritt, and each setter calls SortDates. With the default
    ''' Austritt far in the future, passing an xEintr later than xAustr first stores xEintr, then
    ''' the Austritt assignment swaps the pair, so the item ends with the two dates in ascending
    ''' order.
    ''' </summary>
    Friend Sub New(ByVal xID As Integer, ByVal xPnr As Integer, ByVal xNachN As String, _
                   ByVal xVorN As String, ByVal xTag As Object, ByVal xEintr As Date, _
                   ByVal xAustr As Date)
        ID = xID
        PersNr = xPnr
        NachName = xNachN
        VorName = xVorN
        Tag = xTag
        Eintritt = xEintr
        Austritt = xAustr
    End Sub

    Friend Sub New(ByVal xID As Integer, ByVal xPnr As Integer, ByVal xNachN As String, _
                   ByVal xVorN As String, ByVal xTag As Object, ByVal xDispl As Integer, _
                   ByVal xEintr As Date, ByVal xAustr As Date)
        ID = xID
        PersNr = xPnr
        NachName = xNachN
        VorName = xVorN
        Tag = xTag
        DisplMode = xDispl
        Eintritt = xEintr
        Austritt = xAustr
    End Sub

    Friend Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Friend Property fkNatID() As Integer
        Get
            Return _fkNat
        End Get
        Set(ByVal value As Integer)
            _fkNat = value
        End Set
    End Property

    Friend Property Nation() As String
        Get
            Return _Nation
        End Get
        Set(ByVal value As String)
            ' Concatenating with "" turns Nothing into an empty string before Trim, so Nation is
            ' never Nothing when set through this property.
            _Nation = ("" & value).Trim
        End Set
    End Property

    Friend Property PersNr() As Integer
        Get
            Return _PersNr
        End Get
        Set(ByVal value As Integer)
            _PersNr = value
        End Set
    End Property

    Friend Property VorName() As String
        Get
            Return _Vorname
        End Get
        Set(ByVal value As String)
            ' The "" & value pattern keeps the name fields non-Nothing, which ToString relies on
            ' when it reads .Length and Substring.
            _Vorname = "" & value
        End Set
    End Property

    Friend Property NachName() As String
        Get
            Return _Nachname
        End Get
        Set(ByVal value As String)
            _Nachname = "" & value
        End Set
    End Property

    Friend Property Eintritt() As Date
        Get
            Return _Eintritt
        End Get
        Set(ByVal value As Date)
            _Eintritt = value
            ' Setting either date can swap both, so reading Eintritt back after setting it may
            ' return the value that was just given to Austritt.
            SortDates()
        End Set
    End Property

    Friend Property Austritt() As Date
        Get
            Return _Austritt
        End Get
        Set(ByVal value As Date)
            _Austritt = value
            SortDates()
        End Set
    End Property

    Friend Property IsLocked() As Boolean
        Get
            Return _Locked
        End Get
        Set(ByVal value As Boolean)
            _Locked = value
        End Set
    End Property

    Friend Property IsDeleted() As Boolean
        Get
            Return _Deleted
        End Get
        Set(ByVal value As Boolean)
            _Deleted = value
        End Set
    End Property

    Friend Property RFIDtag() As String
        Get
            Return _RFIDtag
        End Get
        Set(ByVal value As String)
            _RFIDtag = "" & value
        End Set
    End Property

    Friend Property IsChecked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            _Checked = value
        End Set
    End Property

    Friend Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property

    Friend Property DisplMode() As Integer
        Get
            Return _DisplMode
        End Get
        Set(ByVal value As Integer)
            _DisplMode = value
        End Set
    End Property

    ''' <summary>
    ''' Walks the row's fields from 1 to FieldCount and matches each field name after lowercasing,
    ''' so column names are case-insensitive and unknown columns are ignored. Values go straight
    ''' into the backing fields, so SortDates and the Trim/Nothing handling in the setters do not
    ''' run here. If a column appears twice, the later one wins. An exception stops the loop and
    ''' returns False, but fields assigned before the failure keep their new values.
    ''' </summary>
    Friend Function FromDataRow(ByVal RS As KsDataRow) As Boolean
        Dim success As Boolean = True
        Dim i As Integer
        Dim n As Integer
        Dim sFldName As String

        Try
            n = RS.FieldCount
            For i = 1 To n
                sFldName = RS.GetNameOfField(i).ToLower
                With Me
                    If sFldName = "ID".ToLower Then ._ID = RS.Field(i).GetInt32
                    If sFldName = "PersNr".ToLower Then ._PersNr = RS.Field(i).GetInt32
                    ' A PersID column is skipped explicitly, so it can never be read into ID or
                    ' PersNr.
                    If sFldName = "PersID".ToLower Then
                        Continue For
                    End If
                    If sFldName = "NatID".ToLower Then ._fkNat = RS.Field(i).GetInt32
                    If sFldName = "Nat".ToLower Then ._Nation = RS.Field(i).GetString
                    If sFldName = "Vorname".ToLower Then ._Vorname = RS.Field(i).GetString
                    If sFldName = "Nachname".ToLower Then ._Nachname = RS.Field(i).GetString
                    If sFldName = "Eintritt".ToLower Then ._Eintritt = RS.Field(i).GetDateTime
                    If sFldName = "Austritt".ToLower Then ._Austritt = RS.Field(i).GetDateTime
                    If sFldName = "Lock".ToLower Then ._Locked = RS.Field(i).GetBoolean
                    If sFldName = "Del".ToLower Then ._Deleted = RS.Field(i).GetBoolean
                    If sFldName = "RFID".ToLower Then ._RFIDtag = RS.Field(i).GetString
                    If sFldName = "TypeLabel".ToLower Then
                        ' generiertes Feld vom SqlServer ignorieren
                    End If
                End With
            Next i
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' RV starts as the base type name, so both the Case Else return and a caught exception give
    ''' the same result. With NachName "Doe" and VorName "Jane", modes 0 to 3 give "Doe, Jane",
    ''' "Doe, (J.)", "Jane Doe" and "J. Doe". With an empty VorName, each mode gives just "Doe";
    ''' mode 2 reaches this through Trim removing the leading space.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim RV As String = MyBase.ToString
        Try
            Select Case _DisplMode
                Case 0
                    RV = _Nachname
                    If _Vorname.Length > 0 Then RV &= ", " & _Vorname
                Case 1
                    RV = _Nachname
                    If _Vorname.Length > 0 Then RV &= ", (" & _Vorname.Substring(0, 1) & ".)"
                Case 2
                    RV = (_Vorname & " " & _Nachname).Trim
                Case 3
                    If _Vorname.Length > 0 Then
                        RV = _Vorname.Substring(0, 1) & ". " & _Nachname
                    Else
                        RV = _Nachname
                    End If
                Case Else
                    Return MyBase.ToString
            End Select
        Catch ex As Exception
            RV = MyBase.ToString
        Finally
            ToString = RV
        End Try

    End Function

    ''' <summary>
    ''' Keeps the invariant Eintritt &lt;= Austritt by swapping the two values instead of rejecting
    ''' the new one.
    ''' </summary>
    Private Sub SortDates()
        If _Eintritt > _Austritt Then
            Dim tmpdate As Date = _Eintritt
            _Eintritt = _Austritt
            _Austritt = tmpdate
        End If
    End Sub
End Class


<Serializable()> _
Class PersonalList : Inherits List(Of PersListItem)

#Region " Default Comparer"
    ''' <summary>
    ''' Ascending by PersNr, with Nothing ordered before any item. Because b holds y's number, x = 5
    ''' and y = 9 gives -1, so x sorts first. Equal numbers give 0, so List.Sort may reorder them.
    ''' </summary>
    Public Class SortPnrAsc : Implements Collections.Generic.IComparer(Of PersListItem)
        Public Function Compare(ByVal x As PersListItem, ByVal y As PersListItem) As Integer _
            Implements Collections.Generic.IComparer(Of PersListItem).Compare
            Dim RV As Integer = 0
            Dim b As Integer
            If x Is Nothing Then
                If y Is Nothing Then
                    RV = 0
                Else
                    RV = -1
                End If
            Else
                If y Is Nothing Then
                    RV = 1
                Else
                    b = y.PersNr
                    ' (test b is bigger PersNr)
                    If b > x.PersNr Then
                        RV = -1
                    ElseIf b = x.PersNr Then
                        RV = 0
                    ElseIf b < x.PersNr Then
                        RV = 1
                    End If
                End If
            End If
            Return RV
        End Function
    End Class

    ''' <summary>
    ''' Same test as SortPnrAsc with the sign flipped at the end, so higher numbers come first and
    ''' Nothing entries end up last rather than first.
    ''' </summary>
    Public Class SortPnrDesc : Implements Collections.Generic.IComparer(Of PersListItem)
        Public Function Compare(ByVal x As PersListItem, ByVal y As PersListItem) As Integer _
            Implements Collections.Generic.IComparer(Of PersListItem).Compare
            Dim RV As Integer = 0
            Dim b As Integer
            If x Is Nothing Then
                If y Is Nothing Then
                    RV = 0
                Else
                    RV = -1
                End If
            Else
                If y Is Nothing Then
                    RV = 1
                Else
                    b = y.PersNr
                    ' (test b is bigger PersNr)
                    If b > x.PersNr Then
                        RV = -1
                    ElseIf b = x.PersNr Then
                        RV = 0
                    ElseIf b < x.PersNr Then
                        RV = 1
                    End If
                End If
            End If
            Return RV * -1
        End Function
    End Class

    ''' <summary>
    ''' The key is NachName followed directly by VorName with no separator: "Doe" and "Jane" compare
    ''' as "DoeJane". String order follows the project's Option Compare setting for the = and &gt;
    ''' operators.
    ''' </summary>
    Public Class SortNameAsc : Implements Collections.Generic.IComparer(Of PersListItem)
        Public Function Compare(ByVal x As PersListItem, ByVal y As PersListItem) As Integer _
            Implements Collections.Generic.IComparer(Of PersListItem).Compare
            Dim RV As Integer = 0
            Dim b As String
            If x Is Nothing Then
                If y Is Nothing Then
                    RV = 0
                Else
                    RV = -1
                End If
            Else
                If y Is Nothing Then
                    RV = 1
                Else
                    b = y.NachName & y.VorName
                    If b > x.NachName & x.VorName Then
                        RV = -1
                    ElseIf b = x.NachName & x.VorName Then
                        RV = 0
                    ElseIf b < x.NachName & x.VorName Then
                        RV = 1
                    End If
                End If
            End If
            Return RV
        End Function
    End Class

    ''' <summary>
    ''' Negates the SortNameAsc result, which reverses the name order and also moves Nothing entries
    ''' to the end.
    ''' </summary>
    Public Class SortNameDesc : Implements Collections.Generic.IComparer(Of PersListItem)
        Public Function Compare(ByVal x As PersListItem, ByVal y As PersListItem) As Integer _
            Implements Collections.Generic.IComparer(Of PersListItem).Compare
            Dim RV As Integer = 0
            Dim b As String
            If x Is Nothing Then
                If y Is Nothing Then
                    RV = 0
                Else
                    RV = -1
                End If
            Else
                If y Is Nothing Then
                    RV = 1
                Else
                    b = y.NachName & y.VorName
                    If b > x.NachName & x.VorName Then
                        RV = -1
                    ElseIf b = x.NachName & x.VorName Then
                        RV = 0
                    ElseIf b < x.NachName & x.VorName Then
                        RV = 1
                    End If
                End If
            End If
            Return RV * -1
        End Function
    End Class
#End Region

    ''' <summary>
    ''' Shadows the base indexer as read-only: an out-of-range index returns Nothing instead of
    ''' throwing, so callers must test for Nothing. Items are replaced through the base list, not
    ''' through this property.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) _
                                             As PersListItem
        Get
            Try
                Return MyBase.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Linear search that returns the first item with a matching PersNr, so with duplicates the
    ''' later ones are unreachable here. It returns Nothing when nothing matches, or when a Nothing
    ''' entry in the list raises an exception that is caught.
    ''' </summary>
    Public Function FindPersByNbr(ByVal PersNr As Integer) As PersListItem
        Try
            Dim RV As PersListItem = Nothing
            For Each pI As PersListItem In Me
                If pI.PersNr = PersNr Then
                    RV = pI
                    Exit For
                End If
            Next
            Return RV
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same first-match search as FindPersByNbr, keyed on the database ID instead; items still
    ''' holding the default -1 all match a search for -1.
    ''' </summary>
    Public Function FindPersByDbID(ByVal DbID As Integer) As PersListItem
        Try
            Dim RV As PersListItem = Nothing
            For Each pI As PersListItem In Me
                If pI.ID = DbID Then
                    RV = pI
                    Exit For
                End If
            Next
            Return RV
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Serializing the whole list and reading it back from the same stream gives an independent
    ''' deep copy, so changing a cloned item does not touch the original. Position must be reset to
    ''' 0 before Deserialize, or the read starts at the end of the stream. If any item or Tag is not
    ''' serializable, the exception is caught and the result is Nothing.
    ''' </summary>
    Public Function MyClone() As PersonalList
        Try
            Dim oBinaryFormatter As BinaryFormatter = New BinaryFormatter
            Dim oMemoryStream As New IO.MemoryStream
            oBinaryFormatter.Serialize(oMemoryStream, Me)
            oMemoryStream.Position = 0
            MyClone = CType(oBinaryFormatter.Deserialize(oMemoryStream), PersonalList)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
