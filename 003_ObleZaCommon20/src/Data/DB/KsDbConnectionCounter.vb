' Keeps a running tally of database connections that report their state through a callback.
' AddConnection hands a per-instance GUID and the HandleData delegate to a connection's
' AddCounter; the connection then calls the delegate with an ID plus Add, Remove and IsConnect
' flags. Connections with an ID get one ConnItem each in a dictionary, those reporting an empty ID
' are only counted in two integers, and the count methods add both parts together. Every change to
' this state happens under a lock on the dictionary.
Option Explicit On
Option Strict On
Option Infer Off

Imports ObleZa.Common20.Data.DB

Namespace Data.DB
Public Class KsDbConnectionCounter
    ''' <summary>
    ''' Per-ID record of whether that connection last reported itself as connected.
    ''' </summary>
    Private Class ConnItem
        Private _ID As String = String.Empty
        Private _IsConn As Boolean = False
        Public Sub New()
        End Sub
        Friend Property ID() As String
            Get
                Return _ID
            End Get
            Set(ByVal value As String)
                _ID = (String.Empty & value).Trim
            End Set
        End Property
        Friend Property IsConnect() As Boolean
            Get
                Return _IsConn
            End Get
            Set(ByVal value As Boolean)
                _IsConn = value
            End Set
        End Property
        Friend Function AddData(ByVal ID As String, ByVal IsConn As Boolean) As Boolean
            Try
                Dim RetVal As Boolean = True
                ' Rejects an empty ID so no item exists without a key.
                If (String.IsNullOrEmpty(ID)) Then Return False
                Me.ID = ID
                Me.IsConnect = IsConn
                Return RetVal
            Catch ex As Exception
                Return False
            End Try

        End Function
    End Class
    ''' <summary>
    ''' One GUID per counter instance, sent together with the delegate in AddConnection.
    ''' </summary>
    Private _myID As String = Guid.NewGuid().ToString
    ''' <summary>
    ''' Delegate created once so every AddConnection registers the same instance.
    ''' </summary>
    Private _DlgtHandler As KsDbServerCounterDelegate = AddressOf HandleData
    Private _NoIdCnt As Integer = 0
    Private _NoIdConn As Integer = 0
    Private _ConnDict As New Dictionary(Of String, ConnItem)
    Public ReadOnly Property Handler() As KsDbServerCounterDelegate
        Get
            Return _DlgtHandler
        End Get
    End Property
    Public ReadOnly Property MyID() As String
        Get
            Return _myID
        End Get
    End Property
    ''' <summary>
    ''' Counts dictionary entries flagged connected and adds the ID-less connected count; -1 signals
    ''' an exception.
    ''' </summary>
    Public Function CountDbAccConnected() As Integer
        Try
            Dim Sum As Integer = 0
            SyncLock (_ConnDict)
                For Each Item As ConnItem In _ConnDict.Values
                    If (Item.IsConnect) Then Sum += 1
                Next
            End SyncLock
            Return (Sum + _NoIdConn)
        Catch ex As Exception
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Every known connection, connected or not: dictionary entries plus the ID-less count.
    ''' </summary>
    Public Function CountDbAcc() As Integer
        Try
            Return (_ConnDict.Count + _NoIdCnt)
        Catch ex As Exception
            Return -1
        End Try

    End Function
    Public Function AddConnection(ByRef Conn As IKsDbServerConnection) As Boolean
        Try
            Dim RetVal As Boolean = True
            If (Conn Is Nothing) Then Return False
            ' Only registers the callback; the counts change when the connection later calls
            ' HandleData.
            Return Conn.AddCounter(_myID, _DlgtHandler)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub HandleData(ByVal ID As String, ByVal Add As Boolean, ByVal Remove As Boolean, ByVal IsConnect As Boolean)
        Try
            ' Both flags set is contradictory and ignored; neither flag set means a state change
            ' for a connection already counted.
            If (Add And Remove) Then Exit Sub
            If (Not Add And Not Remove) Then
                ' ID-less state changes move _NoIdConn by one and clamp it at 0; _NoIdCnt is
                ' untouched, so a stray disconnect cannot drive the count negative.
                If (String.IsNullOrEmpty(ID)) Then
                    SyncLock (_ConnDict)
                        If (IsConnect) Then
                            _NoIdConn += 1
                        Else
                            _NoIdConn -= 1
                        End If
                        If (_NoIdConn < 0) Then
                            _NoIdConn = 0
                            Exit Sub
                        End If
                    End SyncLock
                Else
                    SyncLock (_ConnDict)
                        ' Unknown IDs are ignored here, so only an Add registers a connection.
                        If (_ConnDict.ContainsKey(ID)) Then
                            _ConnDict(ID).IsConnect = IsConnect
                        End If
                    End SyncLock
                End If
                Exit Sub
            End If
            If (Add) Then
                If (String.IsNullOrEmpty(ID)) Then
                    SyncLock (_ConnDict)
                        _NoIdCnt += 1
                        If (IsConnect) Then
                            _NoIdConn += 1
                        End If
                    End SyncLock
                Else
                    SyncLock (_ConnDict)
                        ' A repeated Add for a known ID only refreshes its state, so duplicates
                        ' are not counted twice.
                        If (_ConnDict.ContainsKey(ID)) Then
                            _ConnDict(ID).IsConnect = IsConnect
                            Exit Sub
                        End If
                        Dim NwItm As New ConnItem
                        If (NwItm.AddData(ID, IsConnect)) Then
                            _ConnDict.Add(ID, NwItm)
                        End If
                    End SyncLock
                End If
                Exit Sub
            End If
            If (Remove) Then
                If (String.IsNullOrEmpty(ID)) Then
                    SyncLock (_ConnDict)
                        ' With 2 ID-less entries both connected, a Remove with IsConnect False
                        ' gives count 1 and connected still 2, and the last step caps connected at
                        ' 1 so it never exceeds the count.
                        _NoIdCnt -= 1
                        If (_NoIdCnt < 0) Then _NoIdCnt = 0
                        If (IsConnect And _NoIdConn > 0) Then _NoIdConn -= 1
                        If (_NoIdConn > _NoIdCnt) Then _NoIdConn = _NoIdCnt
                    End SyncLock
                Else
                    SyncLock (_ConnDict)
                        ' An entry is dropped whatever its connected state, which also takes it
                        ' out of CountDbAccConnected.
                        If (_ConnDict.ContainsKey(ID)) Then
                            _ConnDict.Remove(ID)
                        End If
                    End SyncLock
                End If
                Exit Sub
            End If

        Catch ex As Exception

        End Try

    End Sub
End Class
End Namespace
