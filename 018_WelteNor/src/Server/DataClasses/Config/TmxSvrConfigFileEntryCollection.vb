' Stores configuration entries keyed by their lowercased raw name, so an entry added under a name
' already present replaces the old one instead of sitting beside it. Lookups by name or by
' position return Nothing rather than throwing, and EntryExt returns an entry as a
' TmxSvrConfigItemVar. The companion enumerator makes For Each yield the stored entries, and the
' path and name queries loop over those entries.
Option Explicit On
Option Strict On

Imports System.Collections.Specialized
Imports WelteNor.Server.DataClasses.Config

Namespace Server.DataClasses.Config

    ''' <summary>
    ''' Kennzeichnung, dass spezielle Kapselung für Eintrag verwendet
    ''' </summary>
    Public Class TmxSvrConfigFileEntryCollection
        Inherits NameObjectCollectionBase

        Public Sub Clear()
            MyBase.BaseClear()
        End Sub

        ''' <summary>
        ''' Any failure returns False, including a Nothing entry, whose GetItemRawName call throws.
        ''' BaseAdd accepts duplicate keys, so a name that is already present is overwritten with
        ''' BaseSet and keeps its index; a new name is appended at the end.
        ''' </summary>
        Public Function Add(ByVal Entry As TmxSvrConfigItemBase) As Boolean
            Try
                'SWITCH BASE COLLECTION BEHAVIOUR
                If Me.BaseGet(Entry.GetItemRawName.ToLower) Is Nothing Then
                    Me.BaseAdd(Entry.GetItemRawName.ToLower, Entry)
                Else
                    Me.BaseSet(Entry.GetItemRawName.ToLower, Entry)
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Read only property returns reference or NULL on error
        ''' </summary>
        Default Public ReadOnly Property Entry(ByVal RawName As String) As TmxSvrConfigItemBase
            Get
                Try
                    ' Lowercasing matches the keys written by Add, so lookups ignore case. A
                    ' missing name gives Nothing from BaseGet, and a Nothing RawName is caught and
                    ' also gives Nothing.
                    Return CType(Me.BaseGet(RawName.ToLower), TmxSvrConfigItemBase)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Read only property returns reference or NULL on error
        ''' </summary>
        Default Public ReadOnly Property Entry(ByVal Index As Integer) As TmxSvrConfigItemBase
            Get
                Try
                    ' An index outside 0 to Count - 1 throws inside BaseGet and becomes Nothing;
                    ' the enumerator's Current reads through this overload.
                    Return CType(Me.BaseGet(Index), TmxSvrConfigItemBase)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Return as variable
        ''' </summary>
        Public ReadOnly Property EntryExt(ByVal RawName As String) As TmxSvrConfigItemVar
            Get
                Try
                    ' An item of TmxSvrConfigItemBase is rebuilt from its ToFileString text into a
                    ' new variable object, so the caller does not receive the stored entry. An
                    ' item of type TmxSvrConfigItemVar is returned as is. Anything else, including
                    ' a missing name, gives Nothing.
                    Dim ret As Object = Me.BaseGet(RawName.ToLower)
                    Select Case True
                        Case TypeOf ret Is TmxSvrConfigItemBase
                            Dim xRet As TmxSvrConfigItemBase = CType(ret, TmxSvrConfigItemBase)
                            Return New TmxSvrConfigItemVar(xRet.ToFileString)
                        Case TypeOf ret Is TmxSvrConfigItemVar
                            Return CType(ret, TmxSvrConfigItemVar)
                        Case Else
                            Return Nothing
                    End Select
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Return as variable
        ''' </summary>
        Public ReadOnly Property EntryExt(ByVal Index As Integer) As TmxSvrConfigItemVar
            Get
                Try
                    ' Same conversion as the name overload, chosen by position instead of by name.
                    Dim ret As Object = Me.BaseGet(Index)
                    Select Case True
                        Case TypeOf ret Is TmxSvrConfigItemBase
                            Dim xRet As TmxSvrConfigItemBase = CType(ret, TmxSvrConfigItemBase)
                            Return New TmxSvrConfigItemVar(xRet.ToFileString)
                        Case TypeOf ret Is TmxSvrConfigItemVar
                            Return CType(ret, TmxSvrConfigItemVar)
                        Case Else
                            Return Nothing
                    End Select
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public Function Remove(ByVal RawName As String) As Boolean
            Try
                ' The name is lowercased to match the keys from Add. Removing a name that is not
                ' present leaves the collection unchanged and still returns True.
                Me.BaseRemove(RawName.ToLower)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Collects each entry's lowercased raw name once, in enumeration order. Any failure, such
        ''' as an enumerated Nothing, returns Nothing rather than a partial list.
        ''' </summary>
        Public Function GetPaths() As StringCollection
            Try
                Dim scPaths As New StringCollection

                For Each Entry As TmxSvrConfigItemBase In Me
                    If Not scPaths.Contains(Entry.GetItemRawName.ToLower) Then
                        scPaths.Add(Entry.GetItemRawName.ToLower)
                    End If
                Next

                Return scPaths
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Entries whose ItemPath equals Path, ignoring case, are keyed by their lowercased
        ''' ItemName. Two matches with the same name make Collection.Add throw, and the result is
        ''' then Nothing; a Nothing Path fails at ToLower with the same result.
        ''' </summary>
        Public Function GetEntriesOfPath(ByVal Path As String) As Collection
            Try
                Dim colEntries As New Collection

                Path = Path.ToLower
                For Each Entry As TmxSvrConfigItemBase In Me
                    If Path.Equals(Entry.ItemPath.ToLower) Then
                        colEntries.Add(Entry, Entry.ItemName.ToLower)
                    End If
                Next

                Return colEntries
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Names keep their original case and repeats are allowed, so a duplicate name within the
        ''' path does not end in Nothing.
        ''' </summary>
        Public Function GetNamesOfPath(ByVal Path As String) As StringCollection
            Try
                Dim scNames As New StringCollection

                Path = Path.ToLower
                For Each Entry As TmxSvrConfigItemBase In Me
                    If Path.Equals(Entry.ItemPath.ToLower) Then
                        scNames.Add(Entry.ItemName)
                    End If
                Next

                Return scNames
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Provide custom collection enumeration (typed)
        ''' </summary>
        Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
            ' The base class's enumerator yields keys; this one yields the stored entries, which
            ' the For Each loops above cast to TmxSvrConfigItemBase.
            Return New TmxSvrConfigFileEntryCollectionEnumerator(Me)
        End Function
    End Class

    Public Class TmxSvrConfigFileEntryCollectionEnumerator
        Implements IEnumerator

        ''' <summary>
        ''' Starts at -1 so the first MoveNext reaches index 0; with three entries, MoveNext returns
        ''' True for 0, 1 and 2 and False at 3. Count is reread on each call, so it follows entries
        ''' added or removed during the loop.
        ''' </summary>
        Private EnumCounter As Integer = -1
        Private NmedColl As TmxSvrConfigFileEntryCollection

        Public Sub New(ByVal Data As TmxSvrConfigFileEntryCollection)
            Me.NmedColl = Data
        End Sub

        ''' <summary>
        ''' Provide typed access to current element in enumeration
        ''' </summary>
        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Try
                    Return Me.NmedColl(EnumCounter)
                Catch ex As IndexOutOfRangeException
                    Throw New InvalidOperationException
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Define current element by increasing counter
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            EnumCounter += 1
            Return (EnumCounter < NmedColl.Count)
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            EnumCounter = -1
        End Sub
    End Class
End Namespace
