' Keeps user items in a 1-based VB Collection. Each item's key is its UserKey, else its UserName,
' else its zero-padded UserID, and an item with none of these is stored without a key. Users can
' be added directly, from a KsDataRow filled through the injected factory, or from a text line
' parsed into a row. Lookups and removals work by position, by collection key, or by a linear scan
' on UserID or UserName. The whole collection also converts to and from a KsDataRowSet, and adding
' from rows needs the factory given to the second constructor.
Imports System.Collections.Generic
Imports ObleZa.Common20.Logging.Server
Imports ObleZa.Common20.Data
Imports ObleZa.Common20.BinData


Namespace UserControl
Public Class UserItems
    Implements IKsDataSerialRowSet
    ''' <summary>
    ''' In a VB Collection, indices start at 1, keys are matched regardless of case, and adding a
    ''' duplicate key throws.
    ''' </summary>
    Private _UsrColl As New Collection
    ''' <summary>
    ''' The parameterless constructor leaves this as Nothing; AddUser(KsDataRow) then throws, and
    ''' the throw is caught and returned as False.
    ''' </summary>
    Private _UserFct As IKsUserFactory


#Region " Constructor "
    ''' <summary>
    ''' Without a factory only AddUser(IKsUserItem) can succeed; the row and string overloads return
    ''' False.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal UserFct As IKsUserFactory)
        _UserFct = UserFct
    End Sub
#End Region

#Region " Public: Properties "

    Public Sub Clear()
        _UsrColl.Clear()
    End Sub
    Public ReadOnly Property UserCount() As Integer
        Get
            Return _UsrColl.Count()
        End Get
    End Property
#End Region

#Region " Public: Add User "

    ''' <summary>
    ''' Key example: with UserKey and UserName empty and UserID 42, the key is "0000000042". Any
    ''' exception, such as a duplicate key or User being Nothing, returns False instead of
    ''' propagating.
    ''' </summary>
    Public Function AddUser(ByVal User As IKsUserItem) As Boolean
        Try
            Dim UsrKey As String = String.Empty
            ' Select Case True runs the first Case that is true, so a non-empty UserKey wins even
            ' when UserName and UserID are also set.
            Select Case True
                Case Not String.IsNullOrEmpty(User.UserKey)
                    UsrKey = User.UserKey
                Case Not String.IsNullOrEmpty(User.UserName)
                    UsrKey = User.UserName
                Case Not 0 = User.UserID
                    UsrKey = User.UserID.ToString("0000000000")
            End Select
            ' A user with no key, no name and UserID 0 is still stored, but can be reached only by
            ' position or by a scan, and RemoveUser(IKsUserItem) cannot remove it.
            If String.IsNullOrEmpty(UsrKey) Then
                _UsrColl.Add(User)
            Else
                _UsrColl.Add(User, UsrKey)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the factory for a blank item, lets the item fill itself from the row, then adds it
    ''' under the key rules above; returns False if FromKsData fails.
    ''' </summary>
    Public Function AddUser(ByVal UserRow As KsDataRow) As Boolean
        Try
            Dim NUser As IKsUserItem = _UserFct.NewUserItem
            If NUser.FromKsData(UserRow) Then
                Return Me.AddUser(NUser)
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overridable: parses the text into a new KsDataRow through FromDataLine, then passes it to
    ''' the row overload.
    ''' </summary>
    Public Overridable Function AddUser(ByVal Data As String) As Boolean
        Try
            Dim NRow As New KsDataRow
            If NRow.FromDataLine(Data) Then
                Return Me.AddUser(NRow)
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region " Public: Remove Entry "
    ''' <summary>
    ''' Recomputes the key exactly as AddUser does, so an item whose key fields changed after it was
    ''' added is looked up under the new key. A key that is not in the collection makes Remove
    ''' throw, which returns False.
    ''' </summary>
    Public Overloads Function RemoveUser(ByVal User As IKsUserItem) As Boolean
        Try
            Dim UsrKey As String = String.Empty
            Select Case True
                Case Not String.IsNullOrEmpty(User.UserKey)
                    UsrKey = User.UserKey
                Case Not String.IsNullOrEmpty(User.UserName)
                    UsrKey = User.UserName
                Case Not 0 = User.UserID
                    UsrKey = User.UserID.ToString("0000000000")
            End Select
            If String.IsNullOrEmpty(UsrKey) Then
                Return False
            Else
                _UsrColl.Remove(UsrKey)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The single-argument form treats the number as a UserID, not as a position.
    ''' </summary>
    Public Overloads Function RemoveUser(ByVal UserID As Integer) As Boolean
        Return RemoveUser(UserID, False)
    End Function
    ''' <summary>
    ''' IsIndex True removes by 1-based position, and a position outside 1 to Count throws and
    ''' returns False.
    ''' </summary>
    Public Overloads Function RemoveUser(ByVal UsrIdIdx As Integer, ByVal IsIndex As Boolean) As Boolean
        Try
            If IsIndex Then
                _UsrColl.Remove(UsrIdIdx)
            Else
                ' The scan never exits early, so when several users share a UserID the last match
                ' is removed; 0 can serve as the not-found marker because positions start at 1.
                Dim UsrIdx As Integer = 0
                For i As Integer = 1 To _UsrColl.Count
                    Dim NUser As IKsUserItem = CType(_UsrColl.Item(i), IKsUserItem)
                    If NUser.UserID = UsrIdIdx Then UsrIdx = i
                    NUser = Nothing
                Next
                If 0 < UsrIdx Then
                    _UsrColl.Remove(UsrIdx)
                    Return True
                Else
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' IsName True scans for a UserName match, and the last match wins. False removes by collection
    ''' key, which may be a UserKey, a name or a padded ID.
    ''' </summary>
    Public Overloads Function RemoveUser(ByVal UserKeyNme As String, ByVal IsName As Boolean) As Boolean
        Try
            If IsName Then
                Dim UsrIdx As Integer = 0
                For i As Integer = 1 To _UsrColl.Count
                    Dim NUser As IKsUserItem = CType(_UsrColl.Item(i), IKsUserItem)
                    If NUser.UserName = UserKeyNme Then UsrIdx = i
                    NUser = Nothing
                Next
                If 0 < UsrIdx Then
                    _UsrColl.Remove(UsrIdx)
                    Return True
                Else
                    Return False
                End If
            Else
                _UsrColl.Remove(UserKeyNme)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region " Public: Get Entry "

    ''' <summary>
    ''' Default property: users(5) finds the user whose UserID is 5 by scanning, not the fifth
    ''' position.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal UserId As Integer) As IKsUserItem
        Get
            Return Item(UserId, False)
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing instead of throwing for a bad position or an unmatched ID; in a scan the
    ''' last match wins.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal UserIdIdx As Integer, ByVal IsIndex As Boolean) As IKsUserItem
        Get
            Try
                If IsIndex Then
                    Return CType(_UsrColl.Item(UserIdIdx), IKsUserItem)
                Else
                    Dim UsrIdx As Integer = 0
                    For i As Integer = 1 To _UsrColl.Count
                        Dim NUser As IKsUserItem = CType(_UsrColl.Item(i), IKsUserItem)
                        If NUser.UserID = UserIdIdx Then UsrIdx = i
                        NUser = Nothing
                    Next
                    If 0 < UsrIdx Then
                        Return CType(_UsrColl.Item(UsrIdx), IKsUserItem)
                    Else
                        Return Nothing
                    End If
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' users("abc") scans on UserName and does not use the collection key.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal UserName As String) As IKsUserItem
        Get
            Return Item(UserName, False)
        End Get
    End Property
    ''' <summary>
    ''' IsKey True looks up by collection key, so a padded ID such as "0000000042" finds a user that
    ''' was stored under its UserID.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal UserKeyNme As String, ByVal IsKey As Boolean) As IKsUserItem
        Get
            Try
                If IsKey Then
                    Return CType(_UsrColl.Item(UserKeyNme), IKsUserItem)
                Else
                    Dim UsrIdx As Integer = 0
                    For i As Integer = 1 To _UsrColl.Count
                        Dim NUser As IKsUserItem = CType(_UsrColl.Item(i), IKsUserItem)
                        If NUser.UserName = UserKeyNme Then UsrIdx = i
                        NUser = Nothing
                    Next
                    If 0 < UsrIdx Then
                        Return CType(_UsrColl.Item(UsrIdx), IKsUserItem)
                    Else
                        Return Nothing
                    End If
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
#End Region

#Region " Public: ToKsData and FromKsData "

    ''' <summary>
    ''' Rows are read from 1 to RowCount. Existing users are not cleared first, and the loop stops
    ''' at the first failed add and returns False, keeping the users added before it.
    ''' </summary>
    Public Function FromKsData(ByVal RowSet As KsDataRowSet) As Boolean Implements IKsDataSerialRowSet.FromKsData
        Try
            For i As Integer = 1 To RowSet.RowCount
                If Not Me.AddUser(RowSet.Row(i)) Then Return False
            Next
            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' RowSet is always replaced with a new instance, so the caller's previous set is dropped even
    ''' if a later step fails; rows follow collection order.
    ''' </summary>
    Public Function ToKsData(ByRef RowSet As KsDataRowSet) As Boolean Implements IKsDataSerialRowSet.ToKsData
        Try
            RowSet = New KsDataRowSet
            Dim NRow As KsDataRow = Nothing
            For Each NUsr As IKsUserItem In _UsrColl
                ' The row is reset for each user because ToKsData takes it ByRef and each item
                ' must supply its own row; a failed conversion or an AddRow refusal stops the loop
                ' with False.
                NRow = Nothing
                If NUsr.ToKsData(NRow) Then
                    If Not RowSet.AddRow(NRow) Then Return False
                Else
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
End Namespace
