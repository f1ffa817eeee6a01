''' <summary>
''' Holds one list entry with a number, the Kennz, Konz and FunkNr texts and two flags, plus
''' read-only data that FromKsRow copies out of a server KsDataRow by matching column names.
''' ToString renders the entry in one of six formats picked by DisplMode, so a bound control can
''' show it. FzgList is a List of these entries. It adds an indexer that tolerates bad indexes,
''' lookups by ID, a deep copy through binary serialization, and nested comparers that sort by
''' FzgNr, Kennz, Konz or FunkNr in either direction. Both classes are marked Serializable because
''' MyClone round-trips the whole list, including each item's Tag.
''' </summary>
<Serializable()> Friend Class FzgListItem

    ''' <summary>
    ''' -1 stays in place for items built without an ID, so FindFzgByID(-1) or ContainsID(-1)
    ''' matches the first such item.
    ''' </summary>
    Private _ID As Integer = -1
    ''' <summary>
    ''' Only the constructors and the FzgNr property write this; FromKsRow does not touch it, so
    ''' items loaded from a row keep -1 here.
    ''' </summary>
    Private _FzgNr As Int32 = -1
    Private _Kennz As String = String.Empty
    Private _Konz As String = String.Empty
    Private _Funk As String = String.Empty
    ''' <summary>
    ''' Set from the row's FzgDel column by FromKsRow or through IsDeleted; the list keeps such
    ''' items, and the lookups and comparers below do not filter them out.
    ''' </summary>
    Private _Deleted As Boolean = False
    ''' <summary>
    ''' No initializer, so it starts False; FromKsRow does not fill it.
    ''' </summary>
    Private _Checked As Boolean

    Friend Sub New()
    End Sub
    ''' <summary>
    ''' Constructors without an xID leave ID at -1. Each one assigns through the property setters,
    ''' so Nothing passed for a text becomes an empty string.
    ''' </summary>
    Friend Sub New(xFzgNr As Int32, xKonz As String)
        FzgNr = xFzgNr
        Konz = xKonz
    End Sub
    Friend Sub New(xFzgNr As Int32, xKonz As String, xKennz As String)
        FzgNr = xFzgNr
        Konz = xKonz
        Kennz = xKennz
    End Sub
    Friend Sub New(xFzgNr As Int32, xKonz As String, xKennz As String, xTag As Object)
        FzgNr = xFzgNr
        Konz = xKonz
        Kennz = xKennz
        Tag = xTag
    End Sub

    Friend Sub New(xID As Integer, xFzgNr As Int32, xKonz As String)
        ID = xID
        FzgNr = xFzgNr
        Konz = xKonz
    End Sub
    Friend Sub New(xID As Integer, xFzgNr As Int32, xKonz As String, xKennz As String)
        ID = xID
        FzgNr = xFzgNr
        Konz = xKonz
        Kennz = xKennz
    End Sub
    Friend Sub New(xID As Integer, xFzgNr As Int32, xKonz As String, xKennz As String, xTag As Object)
        ID = xID
        FzgNr = xFzgNr
        Konz = xKonz
        Kennz = xKennz
        Tag = xTag
    End Sub
    ''' <summary>
    ''' Also fixes the ToString format at construction; see DisplMode for the accepted values.
    ''' </summary>
    Friend Sub New(xID As Integer, xFzgNr As Int32, xKonz As String, xKennz As String, xTag As Object, xDispl As Integer)
        ID = xID
        FzgNr = xFzgNr
        Konz = xKonz
        Kennz = xKennz
        Tag = xTag

        DisplMode = xDispl
    End Sub
    Friend Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property
    Friend Property FzgNr As Int32
        Get
            Return _FzgNr
        End Get
        Set(value As Int32)
            _FzgNr = value
        End Set
    End Property
    Friend Property Kennz As String
        Get
            Return _Kennz
        End Get
        Set(value As String)
            ' Concatenating with an empty string turns Nothing into "", so a set never stores
            ' Nothing.
            _Kennz = String.Empty & value
        End Set
    End Property
    Friend Property FunkNr As String
        Get
            Return _Funk
        End Get
        Set(value As String)
            ' Same null-to-empty conversion as Kennz, plus Trim, so "  12 " is stored as "12".
            _Funk = (String.Empty & value).Trim
        End Set
    End Property
    Friend Property Konz As String
        Get
            Return _Konz
        End Get
        Set(value As String)
            _Konz = String.Empty & value
        End Set
    End Property
    ''' <summary>
    ''' Holds any caller object. MyClone serializes it with the item, so a Tag whose type is not
    ''' serializable makes MyClone return Nothing.
    ''' </summary>
    Friend Property Tag As Object
    Friend Property IsDeleted As Boolean
        Get
            Return _Deleted
        End Get
        Set(value As Boolean)
            _Deleted = value
        End Set
    End Property
    Friend Property IsChecked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            _Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the ToString format: 0 Konz, 1 Kennz, 2 FunkNr, 3 "Konz / Kennz", 4 "Kennz / Konz",
    ''' 5 "FunkNr / Kennz". Any other value falls back to the base text, which is the type name.
    ''' </summary>
    Friend Property DisplMode As Integer = 0

    Public Overrides Function ToString() As String
        ' ret is preset to the base text, so on every path the Finally assignment hands back
        ' either the chosen format or the type name. Example: DisplMode 3 with Konz "12/AB" and
        ' Kennz "X1" gives "12/AB / X1"; mode 5 with an empty FunkNr gives " / X1".
        Dim ret As String = MyBase.ToString
        Try
            Select Case _DisplMode
                Case 0
                    ret = _Konz
                Case 1
                    ret = _Kennz
                Case 2
                    ret = _Funk
                Case 3
                    ret = _Konz & " / " & _Kennz
                Case 4
                    ret = _Kennz & " / " & _Konz
                Case 5
                    ret = _Funk & " / " & _Kennz


                ' Unknown modes return straight out of the Try; the Finally still runs, but ret
                ' already holds the same base text, so the result does not change.
                Case Else
                    Return MyBase.ToString
            End Select

        Catch ex As Exception
            ret = MyBase.ToString
        Finally
            ToString = ret
        End Try
    End Function

    '---------- ab 1.0.4.6
    ' change all member-variables to readonly-props:

    Friend ReadOnly Property fkClientID As Integer
        Get
            Return _ClientID
        End Get
    End Property
    ''' <summary>
    ''' This and the backing fields below have no setter and are written only by FromKsRow. Date
    ''' fields keep the default Date value until a row supplies them.
    ''' </summary>
    Private _ClientID As Integer

    Friend ReadOnly Property FzgVon As Date
        Get
            Return _FzgVon
        End Get
    End Property
    Private _FzgVon As Date


    Friend ReadOnly Property FzgBis As Date
        Get
            Return _FzgBis
        End Get
    End Property
    Private _FzgBis As Date


    Friend ReadOnly Property TimID As Integer
        Get
            Return _TimID
        End Get
    End Property
    Private _TimID As Integer


    Friend ReadOnly Property TpID As String
        Get
            Return _TpId
        End Get
    End Property
    ''' <summary>
    ''' TpID and KonzIDstr default to an empty string rather than Nothing, unlike the Date and
    ''' Integer fields, which default to their zero values.
    ''' </summary>
    Private _TpId As String = String.Empty


    Friend ReadOnly Property TpIdNr As Integer
        Get
            Return _TpIdNr
        End Get
    End Property
    Private _TpIdNr As Integer = 0


    Friend ReadOnly Property TimVon As Date
        Get
            Return _TimVon
        End Get
    End Property
    Private _TimVon As Date


    Friend ReadOnly Property TimBis As Date
        Get
            Return _TimBis
        End Get
    End Property
    Private _TimBis As Date


    Friend ReadOnly Property TimCrtBis As Date
        Get
            Return _CrtBis
        End Get
    End Property
    Private _CrtBis As Date


    Friend ReadOnly Property KnzID As Integer
        Get
            Return _KnzID
        End Get
    End Property
    Private _KnzID As Integer


    Friend ReadOnly Property KonzNr As Integer
        Get
            Return _KonzNr
        End Get
    End Property
    Private _KonzNr As Integer


    Friend ReadOnly Property KonzIDstr As String
        Get
            Return _KonzID
        End Get
    End Property
    Private _KonzID As String = String.Empty


    Friend ReadOnly Property KonzVon As Date
        Get
            Return _KnzVon
        End Get
    End Property
    Private _KnzVon As Date


    Friend ReadOnly Property KonzBis As Date
        Get
            Return _KnzBis
        End Get
    End Property
    Private _KnzBis As Date

    ''' <summary>
    ''' Copies one server row into this item by matching each column name, ignoring case, against a
    ''' fixed set of names. Columns with other names are ignored, and missing columns leave the
    ''' field at its current value. Returns False if reading any field throws; fields assigned
    ''' before the failure keep their new values, and the Konz rebuild at the end is skipped.
    ''' </summary>
    Friend Function FromKsRow(Data As ObleZa.Common.Server.Data.KsDataRow) As Boolean
        Dim ret As Boolean = True

        Try
            Dim n As String

            ' Field positions run from 1 to FieldCount, so the row's columns are addressed
            ' starting at 1 here.
            For ix As Integer = 1 To Data.FieldCount
                ' Both sides are lower-cased, so a column named "KONZNR" or "KonzNr" lands in the
                ' same branch as "KonzNR".
                n = Data.GetNameOfField(ix).ToLower
                If n = "ID".ToLower Then
                    Me._ID = Data.Field(ix).GetInt32
                ElseIf n = "CltID".ToLower Then
                    Me._ClientID = Data.Field(ix).GetInt32
                ElseIf n = "FzgVon".ToLower Then
                    Me._FzgVon = Data.Field(ix).GetDateTime
                ElseIf n = "FzgBis".ToLower Then
                    Me._FzgBis = Data.Field(ix).GetDateTime
                ElseIf n = "Kennz".ToLower Then
                    ' Row values are written to the backing fields directly, bypassing the
                    ' property setters, so the null-to-empty handling of Kennz does not apply to
                    ' row data.
                    Me._Kennz = Data.Field(ix).GetString
                ElseIf n = "FzgDel".ToLower Then
                    Me._Deleted = Data.Field(ix).GetBoolean
                ElseIf n = "TID".ToLower Then
                    Me._TimID = Data.Field(ix).GetInt32
                ElseIf n = "TpID".ToLower Then
                    Me._TpId = Data.Field(ix).GetString
                ElseIf n = "TpIDNr".ToLower Then
                    Me._TpIdNr = Data.Field(ix).GetInt32
                ElseIf n = "TimVon".ToLower Then
                    Me._TimVon = Data.Field(ix).GetDateTime
                ElseIf n = "TimBis".ToLower Then
                    Me._TimBis = Data.Field(ix).GetDateTime
                ElseIf n = "CrtBis".ToLower Then
                    Me._CrtBis = Data.Field(ix).GetDateTime
                ElseIf n = "KID".ToLower Then
                    Me._KnzID = Data.Field(ix).GetInt32
                ElseIf n = "KonzID".ToLower Then
                    Me._KonzID = Data.Field(ix).GetString
                ElseIf n = "KonzNR".ToLower Then
                    Me._KonzNr = Data.Field(ix).GetInt32
                ElseIf n = "KnzVon".ToLower Then
                    Me._KnzVon = Data.Field(ix).GetDateTime
                ElseIf n = "KnzBis".ToLower Then
                    Me._KnzBis = Data.Field(ix).GetDateTime
                End If

            Next
            ' Konz is rebuilt from the number and the ID text after the loop, whatever the column
            ' order was. Example: KonzNR 12 and KonzID "AB" give "12/AB"; on a fresh item a row
            ' without those columns gives "0/". Such a value never parses as an integer in
            ' SortKonzAsc/Desc, so these items sort as text.
            Me._Konz = Me._KonzNr.ToString & "/" & Me._KonzID

        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

End Class

<Serializable()> Friend Class FzgList
    Inherits List(Of FzgListItem)
    ''' <summary>
    ''' Hides the base indexer for callers typed as FzgList: an index out of range returns Nothing
    ''' instead of throwing. Code holding the list as List(Of FzgListItem) still gets the base
    ''' behavior.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(Index As Integer) As FzgListItem
        Get
            Try
                Return MyBase.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Deep copy: serializes the whole list into memory and reads it back, so the items and their
    ''' Tags are new objects, separate from this list. Any serialization failure, such as a Tag of a
    ''' non-serializable type, yields Nothing rather than an exception.
    ''' </summary>
    Public Function MyClone() As FzgList
        Try
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim xStream As New System.IO.MemoryStream
            bf.Serialize(xStream, Me)
            ' Rewinds the stream so Deserialize reads from the start of what Serialize just wrote.
            xStream.Position = 0
            Return DirectCast(bf.Deserialize(xStream), FzgList)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A linear scan that returns the first item with the given ID, or Nothing if none matches;
    ''' with duplicate IDs, later items are never returned.
    ''' </summary>
    Public Function FindFzgByID(ID As Integer) As FzgListItem
        Try
            Dim ret As FzgListItem = Nothing
            For Each fzg As FzgListItem In Me
                If fzg.ID = ID Then
                    ret = fzg
                    Exit For
                End If
            Next
            Return ret
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same scan as FindFzgByID, but it only reports whether a match exists.
    ''' </summary>
    Public Function ContainsID(ID As Integer) As Boolean
        Try
            Dim ret As Boolean = False
            For Each it As FzgListItem In Me
                If it.ID = ID Then
                    ret = True
                    Exit For
                End If
            Next
            Return ret
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Comparer for List.Sort: Nothing sorts before any item, and items sort by FzgNr ascending.
    ''' </summary>
    Public Class SortFzgNrAsc
        Implements IComparer(Of FzgListItem)

        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As Integer
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    ' t holds y's value, so a larger y means x goes first (-1). Example: x 7 and y
                    ' 3 give t < x.FzgNr, so the result is 1 and the item with 3 comes first.
                    t = y.FzgNr
                    If t > x.FzgNr Then
                        Compare = -1
                    ElseIf t = x.FzgNr Then
                        Compare = 0
                    ElseIf t < x.FzgNr Then
                        Compare = 1
                    End If
                End If
            End If
        End Function
    End Class
    Public Class SortFzgNrDesc
        Implements IComparer(Of FzgListItem)

        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As Integer
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    t = y.FzgNr
                    If t > x.FzgNr Then
                        Compare = -1
                    ElseIf t = x.FzgNr Then
                        Compare = 0
                    ElseIf t < x.FzgNr Then
                        Compare = 1
                    End If
                End If
            End If
            ' Negating the ascending result reverses both the FzgNr order and the Nothing rule, so
            ' Nothing entries end up after all others.
            Compare = Compare * -1
        End Function
    End Class
    '
    Public Class SortKennzAsc
        Implements IComparer(Of FzgListItem)

        ''' <summary>
        ''' Orders by Kennz with VB's string operators. Their result follows the project's Option
        ''' Compare setting: binary by default, where uppercase letters come before lowercase ones.
        ''' </summary>
        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As String
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    t = y.Kennz
                    ' An empty Kennz sorts before any non-empty one, since "" is less than every
                    ' other string.
                    If t > x.Kennz Then
                        Compare = -1
                    ElseIf t = x.Kennz Then
                        Compare = 0
                    ElseIf t < x.Kennz Then
                        Compare = 1
                    End If
                End If
            End If
        End Function
    End Class
    Public Class SortKennzDesc
        Implements IComparer(Of FzgListItem)

        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As String
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    t = y.Kennz
                    If t > x.Kennz Then
                        Compare = -1
                    ElseIf t = x.Kennz Then
                        Compare = 0
                    ElseIf t < x.Kennz Then
                        Compare = 1
                    End If
                End If
            End If
            ' Negated ascending result: Kennz in reverse order, with Nothing entries last.
            Compare = Compare * -1
        End Function
    End Class
    '
    Public Class SortKonzAsc
        Implements IComparer(Of FzgListItem)

        ''' <summary>
        ''' Compares numerically only when both Konz values parse as integers of at least 1;
        ''' otherwise the pair is compared as strings. Example: "9" vs "10" parse to 9 and 10 and
        ''' give -1, while "9" vs "10/AB" compare as strings and give 1 because "9" follows "1".
        ''' </summary>
        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As String

            Dim konzn1, konzn2 As Integer

            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    konzn1 = -1
                    konzn2 = -1
                    ' A failed parse writes 0 to the out argument; setting -1 marks the failure,
                    ' and the < 1 test below treats failure, 0 and negative numbers alike.
                    If Not Integer.TryParse(x.Konz, konzn1) Then
                        konzn1 = -1
                    End If
                    If Not Integer.TryParse(y.Konz, konzn2) Then
                        konzn2 = -1
                    End If
                    ' One non-numeric or non-positive side is enough to compare the whole pair as
                    ' text.
                    If konzn1 < 1 Or konzn2 < 1 Then
                        t = y.Konz
                        If t > x.Konz Then
                            Compare = -1
                        ElseIf t = x.Konz Then
                            Compare = 0
                        ElseIf t < x.Konz Then
                            Compare = 1
                        End If


                    Else
                        ' konzn2 is y's number, so a larger y gives -1 (x first), the same sign
                        ' rule as the text branch.
                        Select Case konzn2
                            Case Is > konzn1
                                Compare = -1
                            Case Is = konzn1
                                Compare = 0
                            Case Is < konzn1
                                Compare = 1
                        End Select

                    End If
                End If
            End If
        End Function
    End Class
    Public Class SortKonzDesc
        Implements IComparer(Of FzgListItem)

        ''' <summary>
        ''' Same mixed numeric and text rule as SortKonzAsc, negated at the end, so larger numbers
        ''' come first and Nothing entries come last.
        ''' </summary>
        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As String
            Dim konzn1, konzn2 As Integer
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    konzn1 = -1
                    konzn2 = -1
                    If Not Integer.TryParse(x.Konz, konzn1) Then
                        konzn1 = -1
                    End If
                    If Not Integer.TryParse(y.Konz, konzn2) Then
                        konzn2 = -1
                    End If
                    If konzn1 < 1 Or konzn2 < 1 Then
                        t = y.Konz
                        If t > x.Konz Then
                            Compare = -1
                        ElseIf t = x.Konz Then
                            Compare = 0
                        ElseIf t < x.Konz Then
                            Compare = 1
                        End If


                    Else
                        Select Case konzn2
                            Case Is > konzn1
                                Compare = -1
                            Case Is = konzn1
                                Compare = 0
                            Case Is < konzn1
                                Compare = 1
                        End Select

                    End If
            End If
            End If

            Compare = Compare * -1

        End Function
    End Class
    '
    Public Class SortFunkAsc
        Implements IComparer(Of FzgListItem)

        ''' <summary>
        ''' Applies the SortKonzAsc rule to FunkNr: numeric order when both values parse to integers
        ''' of at least 1, text order otherwise. An empty FunkNr, the default, never parses, so it
        ''' compares as "" and comes before any non-empty value.
        ''' </summary>
        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As String
            Dim konzn1, konzn2 As Integer
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    konzn1 = -1
                    konzn2 = -1
                    If Not Integer.TryParse(x.FunkNr, konzn1) Then
                        konzn1 = -1
                    End If
                    If Not Integer.TryParse(y.FunkNr, konzn2) Then
                        konzn2 = -1
                    End If
                    If konzn1 < 1 Or konzn2 < 1 Then
                        t = y.FunkNr
                        If t > x.FunkNr Then
                            Compare = -1
                        ElseIf t = x.FunkNr Then
                            Compare = 0
                        ElseIf t < x.FunkNr Then
                            Compare = 1
                        End If


                    Else
                        Select Case konzn2
                            Case Is > konzn1
                                Compare = -1
                            Case Is = konzn1
                                Compare = 0
                            Case Is < konzn1
                                Compare = 1
                        End Select

                    End If
            End If
            End If

        End Function
    End Class
    Public Class SortFunkDesc
        Implements IComparer(Of FzgListItem)

        ''' <summary>
        ''' FunkNr comparison as in SortFunkAsc, negated at the end, so higher numbers come first
        ''' and Nothing entries come last.
        ''' </summary>
        Function Compare(x As FzgListItem, y As FzgListItem) As Integer Implements IComparer(Of FzgListItem).Compare

            Compare = 0
            Dim t As String
            Dim konzn1, konzn2 As Integer
            If (x Is Nothing) Then
                If (y Is Nothing) Then
                    Compare = 0
                Else
                    Compare = -1
                End If
            Else ' x is not nothing ...
                If (y Is Nothing) Then
                    Compare = 1
                Else
                    konzn1 = -1
                    konzn2 = -1
                    If Not Integer.TryParse(x.FunkNr, konzn1) Then
                        konzn1 = -1
                    End If
                    If Not Integer.TryParse(y.FunkNr, konzn2) Then
                        konzn2 = -1
                    End If
                    If konzn1 < 1 Or konzn2 < 1 Then
                        t = y.FunkNr
                        If t > x.FunkNr Then
                            Compare = -1
                        ElseIf t = x.FunkNr Then
                            Compare = 0
                        ElseIf t < x.FunkNr Then
                            Compare = 1
                        End If


                    Else
                        Select Case konzn2
                            Case Is > konzn1
                                Compare = -1
                            Case Is = konzn1
                                Compare = 0
                            Case Is < konzn1
                                Compare = 1
                        End Select

                    End If
            End If
            End If


            Compare = Compare * -1

        End Function
    End Class
End Class
