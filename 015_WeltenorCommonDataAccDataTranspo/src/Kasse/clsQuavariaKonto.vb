' Holds a collection of TmxQuavariaKonto accounts, a booking record with its amounts and four
' groups of account fields, and a collection of those records, all marked serializable. The two
' collections wrap CollectionBase, and their Add, Remove, indexer and lookups catch every
' exception, returning False or Nothing instead of throwing. Each type copies itself with a
' BinaryFormatter round trip in memory (MyClone) or turns itself into Base64 text (MyCloneStrB64).
' The three Deserial overloads per type chain from Base64 string to byte array to MemoryStream.
' Only the stream overload does the work, under TmxQuavariaBinder, which limits the types a stream
' may create.
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Kasse

    ''' <summary>
    ''' Account list on CollectionBase, with two comparers (SortAsc, SortDesc) for sorting a List(Of
    ''' TmxQuavariaKonto) by the key chosen in TmxQuavariaKtoSortModes.
    ''' </summary>
    <Serializable()> Public Class TmxQuavariaKontenCol
        Inherits CollectionBase

        ''' <summary>
        ''' Same value as the constant in TmxQuavariaBookItemCol.
        ''' </summary>
        Private Const cTAGID As Int32 = &H31C00

        ''' <summary>
        ''' Lock target for MyClone and MyCloneStrB64 only, so two serializations of one instance
        ''' never run at once; Add, Remove and the lookups take no lock.
        ''' </summary>
        Private _thrdObj As New Object

        ''' <summary>
        ''' Picks the key the comparers order by. KtoNr is the enum's zero value and the default,
        ''' and the comparers' Case Else also covers it.
        ''' </summary>
        Public Enum TmxQuavariaKtoSortModes
            KtoNr
            KtoBez
            KtoDtv
            KtoIDx
        End Enum


#Region "sortedListClasses"

        ''' <summary>
        ''' Ascending comparer: Nothing sorts before any account, two Nothings are equal, and
        ''' otherwise the key chosen by _SortMode decides.
        ''' </summary>
        Class SortAsc
            Implements IComparer(Of TmxQuavariaKonto)
            ''' <summary>
            ''' The parameterless constructor keeps this default, so New SortAsc() orders by account
            ''' number.
            ''' </summary>
            Private _SortMode As TmxQuavariaKontenCol.TmxQuavariaKtoSortModes = TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoNr
            Public Sub New()
            End Sub
            Public Sub New(SortMode As TmxQuavariaKontenCol.TmxQuavariaKtoSortModes)
                _SortMode = SortMode
            End Sub
            Public Function Compare(x As TmxQuavariaKonto, y As TmxQuavariaKonto) As Integer _
                Implements System.Collections.Generic.IComparer(Of TmxQuavariaKonto).Compare
                ' Preset to 0, so the function has a result even if no branch below assigns one.
                Compare = 0
                ' Null handling comes first so the key reads below never touch a missing account.
                If x Is Nothing Then
                    If y Is Nothing Then
                        Compare = 0
                    Else
                        Compare = -1
                    End If
                Else
                    If y Is Nothing Then
                        Compare = 1
                    Else
                        Select Case _SortMode
                            Case TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoBez
                                ' Names are compared with the VB string operators, which follow
                                ' the project's Option Compare setting and treat a Nothing name as
                                ' an empty string.
                                Dim Bez_y As String = y.KtoBez
                                ' The tests are written from y's side, so y greater means x goes
                                ' first: x "Bank" and y "Kasse" give -1.
                                If Bez_y > x.KtoBez Then
                                    Compare = -1
                                ElseIf Bez_y = x.KtoBez Then
                                    Compare = 0
                                ElseIf Bez_y < x.KtoBez Then
                                    Compare = 1
                                End If
                            Case TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoDtv
                                ' Numeric order of DatevKto. With x at 4400 and y at 1200, y is
                                ' the smaller, which gives 1, so x is placed after y.
                                Dim DtvNr_y As Int32 = y.DatevKto
                                If DtvNr_y > x.DatevKto Then
                                    Compare = -1
                                ElseIf DtvNr_y = x.DatevKto Then
                                    Compare = 0
                                ElseIf DtvNr_y < x.DatevKto Then
                                    Compare = 1
                                End If
                            ' Orders by the ID property, the same key GetKontoByID searches on.
                            Case TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoIDx
                                Dim IDx_y As Int32 = y.ID
                                If IDx_y > x.ID Then
                                    Compare = -1
                                ElseIf IDx_y = x.ID Then
                                    Compare = 0
                                ElseIf IDx_y < x.ID Then
                                    Compare = 1
                                End If
                            Case Else
                                ' Default branch, KtoNr. With x at 1200 and y at 1000, the first
                                ' two tests fail and the third gives 1, so 1000 sorts before 1200.
                                Dim KtoNr_y As Int32 = y.KtoNr
                                If KtoNr_y > x.KtoNr Then
                                    Compare = -1
                                ElseIf KtoNr_y = x.KtoNr Then
                                    Compare = 0
                                ElseIf KtoNr_y < x.KtoNr Then
                                    Compare = 1
                                End If
                        End Select
                    End If
                End If
            End Function
        End Class

        ''' <summary>
        ''' Descending comparer. It repeats SortAsc's logic and negates the result at the end, so
        ''' every ordering flips, null placement included.
        ''' </summary>
        Class SortDesc
            Implements IComparer(Of TmxQuavariaKonto)
            Private _SortMode As TmxQuavariaKontenCol.TmxQuavariaKtoSortModes = TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoNr
            Public Sub New()
            End Sub
            Public Sub New(SortMode As TmxQuavariaKontenCol.TmxQuavariaKtoSortModes)
                _SortMode = SortMode
            End Sub
            Public Function Compare(x As TmxQuavariaKonto, y As TmxQuavariaKonto) As Integer _
                Implements System.Collections.Generic.IComparer(Of TmxQuavariaKonto).Compare
                Compare = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        Compare = 0
                    Else
                        Compare = -1
                    End If
                Else
                    If y Is Nothing Then
                        Compare = 1
                    Else
                        Select Case _SortMode
                            Case TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoBez
                                Dim Bez_y As String = y.KtoBez
                                If Bez_y > x.KtoBez Then
                                    Compare = -1
                                ElseIf Bez_y = x.KtoBez Then
                                    Compare = 0
                                ElseIf Bez_y < x.KtoBez Then
                                    Compare = 1
                                End If
                            Case TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoDtv
                                Dim DtvNr_y As Int32 = y.DatevKto
                                If DtvNr_y > x.DatevKto Then
                                    Compare = -1
                                ElseIf DtvNr_y = x.DatevKto Then
                                    Compare = 0
                                ElseIf DtvNr_y < x.DatevKto Then
                                    Compare = 1
                                End If
                            Case TmxQuavariaKontenCol.TmxQuavariaKtoSortModes.KtoIDx
                                Dim IDx_y As Int32 = y.ID
                                If IDx_y > x.ID Then
                                    Compare = -1
                                ElseIf IDx_y = x.ID Then
                                    Compare = 0
                                ElseIf IDx_y < x.ID Then
                                    Compare = 1
                                End If
                            Case Else
                                Dim KtoNr_y As Int32 = y.KtoNr
                                If KtoNr_y > x.KtoNr Then
                                    Compare = -1
                                ElseIf KtoNr_y = x.KtoNr Then
                                    Compare = 0
                                ElseIf KtoNr_y < x.KtoNr Then
                                    Compare = 1
                                End If
                        End Select
                    End If
                End If
                ' The sign flip turns the ascending result into a descending one. With x at 1000
                ' and y at 1200 the inner result is -1 and becomes 1, so 1200 comes first. A
                ' Nothing x against a real y also becomes 1, so Nothing sorts last here.
                Compare *= -1
            End Function
        End Class

#End Region

        ''' <summary>
        ''' Goes through CollectionBase's List, whose validation rejects Nothing. That exception is
        ''' caught and gives False. Duplicates are accepted.
        ''' </summary>
        Public Function Add(Konto As TmxQuavariaKonto) As Boolean
            Try
                List.Add(Konto)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' CollectionBase removes the first element equal to Konto and throws if it finds none or
        ''' gets Nothing. Either case ends here as False, so False also means "not in the list".
        ''' </summary>
        Public Function Remove(Konto As TmxQuavariaKonto) As Boolean
            Try
                List.Remove(Konto)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' An index outside 0 to Count-1 throws ArgumentOutOfRangeException, which is caught and
        ''' gives False.
        ''' </summary>
        Public Function Remove(Index As Int32) As Boolean
            Try
                List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing for an index out of range, so callers can't tell a bad index from a
        ''' missing item.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Int32) As TmxQuavariaKonto
            Get
                Try
                    ' If the element is not a TmxQuavariaKonto, the cast fails and the caller also
                    ' gets Nothing.
                    Return DirectCast(List.Item(Index), TmxQuavariaKonto)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Linear scan that returns the first account whose ID matches, or Nothing if none does.
        ''' Any exception during the scan, such as a null element, also yields Nothing.
        ''' </summary>
        Public Function GetKontoByID(ID As Int32) As TmxQuavariaKonto
            Try
                ' Setting the result first makes a scan with no match return Nothing.
                GetKontoByID = Nothing
                Dim K As TmxQuavariaKonto
                For Each K In Me
                    If K.ID = ID Then
                        GetKontoByID = K
                        Exit For
                    End If
                Next
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Same first-match scan as GetKontoByID, keyed on KtoNr. If two accounts share a number,
        ''' the earlier one in the list wins.
        ''' </summary>
        Public Function GetKontoByKtoNr(KtoNr As Int32) As TmxQuavariaKonto
            Try
                GetKontoByKtoNr = Nothing
                Dim K As TmxQuavariaKonto
                For Each K In Me
                    If K.KtoNr = KtoNr Then
                        GetKontoByKtoNr = K
                        Exit For
                    End If
                Next
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Same first-match scan, keyed on DatevKto.
        ''' </summary>
        Public Function GetKontoByDatev(DatevKto As Int32) As TmxQuavariaKonto
            Try
                GetKontoByDatev = Nothing
                Dim K As TmxQuavariaKonto
                For Each K In Me
                    If K.DatevKto = DatevKto Then
                        GetKontoByDatev = K
                        Exit For
                    End If
                Next
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Deep copy made by serializing the whole collection, inner list and lock object included,
        ''' and reading it back. Every reachable object must be serializable, or the exception gives
        ''' Nothing. This read uses the default type binding, not TmxQuavariaBinder.
        ''' </summary>
        Public Function MyClone() As TmxQuavariaKontenCol
            SyncLock _thrdObj
                Try
                    Dim formatter As New BinaryFormatter
                    Dim stream As New IO.MemoryStream()
                    formatter.Serialize(stream, Me)
                    ' Serialize leaves the position at the end of the stream, so it must be
                    ' rewound before Deserialize can read from the start.
                    stream.Position = 0
                    MyClone = formatter.Deserialize(stream)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Gives the serialized form as Base64 text, to be read back with Deserial(String). An
        ''' empty string means serialization failed.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim formatter As New BinaryFormatter
                    Dim stream As New IO.MemoryStream()
                    formatter.Serialize(stream, Me)
                    stream.Position = 0
                    ' ToArray copies the whole buffer whatever Position is, so the text always
                    ' holds the complete stream.
                    MyCloneStrB64 = System.Convert.ToBase64String(stream.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Entry point for MyCloneStrB64 output. Nothing or text that is not valid Base64 throws in
        ''' FromBase64String, which is caught and gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(DataB64 As String) As TmxQuavariaKontenCol
            Try
                Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Wraps the bytes in a stream and passes them to the stream overload. A Nothing array
        ''' throws in the MemoryStream constructor and gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(Data As Byte()) As TmxQuavariaKontenCol
            Try
                Return Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Core of the three overloads. It reads under TmxQuavariaBinder, so any type outside the
        ''' binder's rules aborts the read.
        ''' </summary>
        Public Shared Function Deserial(MS As IO.MemoryStream) As TmxQuavariaKontenCol
            Try
                Dim formatter As New BinaryFormatter
                formatter.Binder = New TmxQuavariaBinder
                ' Rewinds so a stream the caller has just written can be passed as is; reading
                ' always starts at byte 0.
                MS.Position = 0
                ' A stream holding some other allowed type fails this cast and gives Nothing.
                Return DirectCast(formatter.Deserialize(MS), TmxQuavariaKontenCol)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    ''' <summary>
    ''' One booking record: dates, debit and credit amounts, VAT data, and four account groups
    ''' suffixed S, H, V and U, each with ID, number, DatevKto number and name. It also holds
    ''' reference numbers and details of the user, machine and program that wrote it.
    ''' </summary>
    <Serializable()> Public Class TmxQuavariaBookItem
        Private _thrdObj As New Object

        Private _ID As Int32
        Private _SatzArt As Int32
        Private _DatBuch As DateTime
        Private _DatBearb As DateTime
        Private _IDRef As Int32
        ''' <summary>
        ''' The deleted flag is kept as the text "0" or "1" and exposed as a Boolean through IsDel.
        ''' </summary>
        Private _IsDel As String = "0"
        Private _BText As String = String.Empty
        Private _Beleg As String = String.Empty
        Private _SollB As Decimal
        Private _SollN As Decimal
        Private _HabenB As Decimal
        Private _HabenN As Decimal
        Private _QuellFeld As Int32
        Private _KtoIDS As Int32
        Private _KtoNrS As Int32
        Private _KtoDtvS As Int32
        Private _KtoBezS As String = String.Empty
        Private _KtoIDH As Int32
        Private _KtoNrH As Int32
        Private _KtoDtvH As Int32
        Private _KtoBezH As String = String.Empty
        Private _MwStSatz As Decimal
        Private _MwStIDx As Int32
        Private _VSt As Decimal
        Private _KtoIDV As Int32
        Private _KtoNrV As Int32
        Private _KtoDtvV As Int32
        Private _KtoBezV As String = String.Empty
        Private _USt As Decimal
        Private _KtoIDU As Int32
        Private _KtoNrU As Int32
        Private _KtoDtvU As Int32
        Private _KtoBezU As String = String.Empty
        Private _RefJahr As Int32
        Private _RefAbrId As Int32
        Private _RefShtID As Int32
        Private _RefAddData As Int32
        Private _Bem As String = String.Empty
        Private _DataUser As Int32
        Private _DataComp As String = String.Empty
        Private _DataProg As String = String.Empty
        Private _DataTime As DateTime

        ''' <summary>
        ''' Left out of serialization, so MyClone and the Base64 round trip always return this value
        ''' as 0.
        ''' </summary>
        <NonSerialized()> Private _xDsplBest As Decimal

        Public Sub New()
        End Sub
        Public Property ID() As Int32
            Get
                Return _ID
            End Get
            Set(value As Int32)
                _ID = value
            End Set
        End Property
        Public Property SatzArt() As Int32
            Get
                Return _SatzArt
            End Get
            Set(value As Int32)
                _SatzArt = value
            End Set
        End Property
        Public Property DatBuch() As DateTime
            Get
                Return _DatBuch
            End Get
            Set(value As DateTime)
                _DatBuch = value
            End Set
        End Property
        Public Property DatBearb() As DateTime
            Get
                Return _DatBearb
            End Get
            Set(value As DateTime)
                _DatBearb = value
            End Set
        End Property
        Public Property IdRef() As Int32
            Get
                Return _IDRef
            End Get
            Set(value As Int32)
                _IDRef = value
            End Set
        End Property
        Public Property IsDel As Boolean
            Get
                ' Only the exact text "1" counts as deleted. Any other stored value reads as
                ' False.
                Return _IsDel.Equals("1")
            End Get
            Set(value As Boolean)
                If value Then
                    _IsDel = "1"
                Else
                    _IsDel = "0"
                End If
            End Set
        End Property
        Public Property BText() As String
            Get
                Return _BText
            End Get
            Set(value As String)
                ' Joining with String.Empty turns Nothing into "" before Trim, so Trim can't throw
                ' and the field never holds Nothing: "  Miete " is stored as "Miete". Every string
                ' setter in this class uses the same step.
                _BText = (String.Empty + value).Trim
            End Set
        End Property
        Public Property Beleg() As String
            Get
                Return _Beleg
            End Get
            Set(value As String)
                _Beleg = (String.Empty + value).Trim
            End Set
        End Property
        Public Property SollB() As Decimal
            Get
                Return _SollB
            End Get
            Set(value As Decimal)
                ' Negative amounts are stored as 0, so setting -5 keeps 0. SollN, HabenB and
                ' HabenN clamp the same way, but MwStSatz, VSt and USt take any value.
                If value < 0 Then _SollB = 0 Else _SollB = value
            End Set
        End Property
        Public Property SollN() As Decimal
            Get
                Return _SollN
            End Get
            Set(value As Decimal)
                If value < 0 Then _SollN = 0 Else _SollN = value
            End Set
        End Property
        Public Property HabenB() As Decimal
            Get
                Return _HabenB
            End Get
            Set(value As Decimal)
                If value < 0 Then _HabenB = 0 Else _HabenB = value
            End Set
        End Property
        Public Property HabenN() As Decimal
            Get
                Return _HabenN
            End Get
            Set(value As Decimal)
                If value < 0 Then _HabenN = 0 Else _HabenN = value
            End Set
        End Property
        Public Property QuellFeld() As Int32
            Get
                Return _QuellFeld
            End Get
            Set(value As Int32)
                _QuellFeld = value
            End Set
        End Property
        Public Property KtoIdS() As Int32
            Get
                Return _KtoIDS
            End Get
            Set(value As Int32)
                _KtoIDS = value
            End Set
        End Property
        Public Property KtoNrS() As Int32
            Get
                Return _KtoNrS
            End Get
            Set(value As Int32)
                _KtoNrS = value
            End Set
        End Property
        Public Property KtoDtvS() As Int32
            Get
                Return _KtoDtvS
            End Get
            Set(value As Int32)
                _KtoDtvS = value
            End Set
        End Property
        Public Property KtoBezS() As String
            Get
                Return _KtoBezS
            End Get
            Set(value As String)
                _KtoBezS = (String.Empty + value).Trim
            End Set
        End Property
        Public Property KtoIdH() As Int32
            Get
                Return _KtoIDH
            End Get
            Set(value As Int32)
                _KtoIDH = value
            End Set
        End Property
        Public Property KtoNrH() As Int32
            Get
                Return _KtoNrH
            End Get
            Set(value As Int32)
                _KtoNrH = value
            End Set
        End Property
        Public Property KtoDtvH() As Int32
            Get
                Return _KtoDtvH
            End Get
            Set(value As Int32)
                _KtoDtvH = value
            End Set
        End Property
        Public Property KtoBezH() As String
            Get
                Return _KtoBezH
            End Get
            Set(value As String)
                _KtoBezH = (String.Empty + value).Trim
            End Set
        End Property
        Public Property MwStSatz() As Decimal
            Get
                Return _MwStSatz
            End Get
            Set(value As Decimal)
                _MwStSatz = value
            End Set
        End Property
        Public Property MwStIdX() As Int32
            Get
                Return _MwStIDx
            End Get
            Set(value As Int32)
                _MwStIDx = value
            End Set
        End Property
        Public Property VSt() As Decimal
            Get
                Return _VSt
            End Get
            Set(value As Decimal)
                _VSt = value
            End Set
        End Property
        Public Property KtoIdV() As Int32
            Get
                Return _KtoIDV
            End Get
            Set(value As Int32)
                _KtoIDV = value
            End Set
        End Property
        Public Property KtoNrV() As Int32
            Get
                Return _KtoNrV
            End Get
            Set(value As Int32)
                _KtoNrV = value
            End Set
        End Property
        Public Property KtoDtvV() As Int32
            Get
                Return _KtoDtvV
            End Get
            Set(value As Int32)
                _KtoDtvV = value
            End Set
        End Property
        Public Property KtoBezV() As String
            Get
                Return _KtoBezV
            End Get
            Set(value As String)
                _KtoBezV = (String.Empty + value).Trim
            End Set
        End Property
        Public Property USt() As Decimal
            Get
                Return _USt
            End Get
            Set(value As Decimal)
                _USt = value
            End Set
        End Property
        Public Property KtoIdU() As Int32
            Get
                Return _KtoIDU
            End Get
            Set(value As Int32)
                _KtoIDU = value
            End Set
        End Property
        Public Property KtoNru() As Int32
            Get
                Return _KtoNrU
            End Get
            Set(value As Int32)
                _KtoNrU = value
            End Set
        End Property
        Public Property KtoDtvU() As Int32
            Get
                Return _KtoDtvU
            End Get
            Set(value As Int32)
                _KtoDtvU = value
            End Set
        End Property
        Public Property KtoBezU() As String
            Get
                Return _KtoBezU
            End Get
            Set(value As String)
                _KtoBezU = (String.Empty + value).Trim
            End Set
        End Property
        Public Property RefJahr() As Int32
            Get
                Return _RefJahr
            End Get
            Set(value As Int32)
                _RefJahr = value
            End Set
        End Property
        Public Property RefAbrID() As Int32
            Get
                Return _RefAbrId
            End Get
            Set(value As Int32)
                _RefAbrId = value
            End Set
        End Property
        Public Property RefShtId() As Int32
            Get
                Return _RefShtID
            End Get
            Set(value As Int32)
                _RefShtID = value
            End Set
        End Property
        Public Property RefAddData() As Int32
            Get
                Return _RefAddData
            End Get
            Set(value As Int32)
                _RefAddData = value
            End Set
        End Property
        Public Property Bem() As String
            Get
                Return _Bem
            End Get
            Set(value As String)
                _Bem = (String.Empty + value).Trim
            End Set
        End Property
        Public Property DataUser() As Int32
            Get
                Return _DataUser
            End Get
            Set(value As Int32)
                _DataUser = value
            End Set
        End Property
        Public Property DataComp() As String
            Get
                Return _DataComp
            End Get
            Set(value As String)
                _DataComp = (String.Empty + value).Trim
            End Set
        End Property
        Public Property DataProg() As String
            Get
                Return _DataProg
            End Get
            Set(value As String)
                _DataProg = (String.Empty + value).Trim
            End Set
        End Property
        Public Property DataTime() As DateTime
            Get
                Return _DataTime
            End Get
            Set(value As DateTime)
                _DataTime = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by the non-serialized field, so the value lives only in the current instance and
        ''' is lost on copy or transfer.
        ''' </summary>
        Public Property xDsplTotAmount() As Decimal
            Get
                Return _xDsplBest
            End Get
            Set(value As Decimal)
                _xDsplBest = value
            End Set
        End Property

        ''' <summary>
        ''' Per-record deep copy by serializing and reading back in memory, under this record's own
        ''' lock. Failure gives Nothing.
        ''' </summary>
        Public Function MyClone() As TmxQuavariaBookItem
            SyncLock _thrdObj
                Try
                    Dim formatter As New BinaryFormatter
                    Dim stream As New IO.MemoryStream()
                    formatter.Serialize(stream, Me)
                    stream.Position = 0
                    MyClone = formatter.Deserialize(stream)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Base64 form of the record for Deserial(String). An empty string means serialization
        ''' failed.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim formatter As New BinaryFormatter
                    Dim stream As New IO.MemoryStream()
                    formatter.Serialize(stream, Me)
                    stream.Position = 0
                    MyCloneStrB64 = System.Convert.ToBase64String(stream.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Same chain as the account collection: Base64 to bytes to stream. Bad or Nothing input
        ''' gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(DataB64 As String) As TmxQuavariaBookItem
            Try
                Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Nothing data throws when the stream is built, and the caller gets Nothing.
        ''' </summary>
        Public Shared Function Deserial(Data As Byte()) As TmxQuavariaBookItem
            Try
                Return Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Reads from position 0 under TmxQuavariaBinder. Disallowed types, broken data or a
        ''' different root type all give Nothing.
        ''' </summary>
        Public Shared Function Deserial(MS As IO.MemoryStream) As TmxQuavariaBookItem
            Try
                Dim formatter As New BinaryFormatter
                formatter.Binder = New TmxQuavariaBinder
                MS.Position = 0
                Return DirectCast(formatter.Deserialize(MS), TmxQuavariaBookItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    ''' <summary>
    ''' List of booking records. Besides the records it carries NxtBookDate, which is serialized
    ''' with them.
    ''' </summary>
    <Serializable()> Public Class TmxQuavariaBookItemCol
        Inherits CollectionBase

        ''' <summary>
        ''' Same value as the constant in TmxQuavariaKontenCol.
        ''' </summary>
        Private Const cTAGID As Int32 = &H31C00

        Private _thrdObj As New Object
        ''' <summary>
        ''' An ordinary field, so MyClone and MyCloneStrB64 carry it along with the records.
        ''' </summary>
        Private _NxtBookDate As DateTime

        Public Property NxtBookDate As DateTime
            Get
                Return _NxtBookDate
            End Get
            Set(value As DateTime)
                _NxtBookDate = value
            End Set
        End Property

        ''' <summary>
        ''' The parameter is named Konto but takes a booking record. Nothing is rejected by
        ''' CollectionBase's validation and gives False.
        ''' </summary>
        Public Function Add(Konto As TmxQuavariaBookItem) As Boolean
            Try
                List.Add(Konto)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Removes the first equal element. Nothing, or an item not in the list, gives False.
        ''' </summary>
        Public Function Remove(Konto As TmxQuavariaBookItem) As Boolean
            Try
                List.Remove(Konto)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Out-of-range indexes give False instead of throwing.
        ''' </summary>
        Public Function Remove(Index As Int32) As Boolean
            Try
                List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Nothing for an index out of range or an element of another type.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Int32) As TmxQuavariaBookItem
            Get
                Try
                    Return DirectCast(List.Item(Index), TmxQuavariaBookItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Despite the name, returns the first booking record whose ID matches, or Nothing if none
        ''' matches or the scan throws.
        ''' </summary>
        Public Function GetKontoByID(ID As Int32) As TmxQuavariaBookItem
            Try
                GetKontoByID = Nothing
                Dim K As TmxQuavariaBookItem
                For Each K In Me
                    If K.ID = ID Then
                        GetKontoByID = K
                        Exit For
                    End If
                Next
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Deep copy of the list and NxtBookDate through BinaryFormatter. Failure gives Nothing.
        ''' </summary>
        Public Function MyClone() As TmxQuavariaBookItemCol
            SyncLock _thrdObj
                Try
                    Dim formatter As New BinaryFormatter
                    Dim stream As New IO.MemoryStream()
                    formatter.Serialize(stream, Me)
                    stream.Position = 0
                    MyClone = formatter.Deserialize(stream)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Base64 text of the whole collection, or an empty string if serialization fails.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim formatter As New BinaryFormatter
                    Dim stream As New IO.MemoryStream()
                    formatter.Serialize(stream, Me)
                    stream.Position = 0
                    MyCloneStrB64 = System.Convert.ToBase64String(stream.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Decodes Base64 and passes the bytes down. Invalid or Nothing input gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(DataB64 As String) As TmxQuavariaBookItemCol
            Try
                Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))

            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Byte-array entry. A Nothing array ends as Nothing.
        ''' </summary>
        Public Shared Function Deserial(Data As Byte()) As TmxQuavariaBookItemCol
            Try
                Return Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Reads under TmxQuavariaBinder from position 0. Any failure, including a root that is not
        ''' TmxQuavariaBookItemCol, gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(MS As IO.MemoryStream) As TmxQuavariaBookItemCol
            Try
                Dim formatter As New BinaryFormatter
                formatter.Binder = New TmxQuavariaBinder
                MS.Position = 0
                Return DirectCast(formatter.Deserialize(MS), TmxQuavariaBookItemCol)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Called by BinaryFormatter for each type named in a stream. It resolves only non-generic
    ''' types of this assembly plus the listed core types and throws for any other. The Deserial
    ''' methods catch that throw and return Nothing.
    ''' </summary>
    Friend NotInheritable Class TmxQuavariaBinder
        Inherits SerializationBinder
        ''' <summary>
        ''' Exact full names matched against typeName. ArrayList is the inner list of
        ''' CollectionBase, and the rest cover the field and array types these classes serialize. A
        ''' generic or differently written name does not match.
        ''' </summary>
        Private Shared ReadOnly _CoreTypes As String() = {"System.Collections.ArrayList", "System.Object", "System.Object[]", "System.String", "System.String[]", "System.Int32[]", "System.Byte[]", "System.Decimal", "System.DateTime", "System.Boolean", "System.Int32", "System.Int64", "System.Double", "System.Guid", "System.TimeSpan", "System.DBNull"}
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            ' Parsing keeps only the simple assembly name, so version, culture and key in the
            ' stream do not affect the match.
            Dim AsmName As String = New Reflection.AssemblyName(assemblyName).Name
            Dim OwnAsm As Reflection.Assembly = GetType(TmxQuavariaBinder).Assembly
            If AsmName = OwnAsm.GetName().Name Then
                ' GetType with False returns Nothing for an unknown name instead of throwing, and
                ' that case falls through to the throw.
                Dim T As Type = OwnAsm.GetType(typeName, False)
                ' Generic types from this assembly are refused even when found.
                If T IsNot Nothing AndAlso Not T.IsGenericType Then Return T
            ElseIf (AsmName = "mscorlib" OrElse AsmName = GetType(Object).Assembly.GetName().Name) AndAlso Array.IndexOf(_CoreTypes, typeName) >= 0 Then
                ' A bare type name resolves against the core library.
                Return Type.GetType(typeName)
            End If
            ' Every name not allowed above ends here, with the refused type name as the message.
            Throw New SerializationException(typeName)
        End Function
    End Class

End Namespace
