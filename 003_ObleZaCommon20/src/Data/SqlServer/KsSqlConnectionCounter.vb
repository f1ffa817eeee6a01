' Tallies how many SQL connections have reported to it and how many of them are up. AddConnection
' registers Handler through a connection's AddCounter under this counter's own GUID, and from then
' on the connection calls HandleData with its instance ID plus add, remove and connected flags.
' Connections with an ID get one entry each in _ConnDict, while those with an empty ID only move
' the _NoIdCnt and _NoIdConn totals. The two Count methods combine both kinds.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient
Imports ObleZa.Common20.Data

Namespace Data.SqlServer

Public Class KsSqlConnectionCounter

#Region "Declarations"

    ''' <summary>
    ''' A new GUID per counter, used as the key under which a connection stores this counter's
    ''' delegate, so one connection can feed several counters.
    ''' </summary>
    Private _myID As String = Guid.NewGuid.ToString
    ''' <summary>
    ''' One delegate instance is reused for every connection, so all of them report into the same
    ''' dictionary.
    ''' </summary>
    Private _DlgtHandler As New KsSqlServerCounterDelegate(AddressOf Me.HandleData)

    Private Class ConnItem
        Private _ID As String = String.Empty
        Private _IsConn As Boolean = False
        Friend Property ID() As String
            Get
                Return _ID
            End Get
            Set(ByVal Value As String)
                _ID = (String.Empty & Value).Trim()
            End Set
        End Property
        Friend Property IsConnect() As Boolean
            Get
                Return _IsConn
            End Get
            Set(ByVal Value As Boolean)
                _IsConn = Value
            End Set
        End Property
        ''' <summary>
        ''' An empty ID makes this return False, and HandleData then adds no dictionary entry.
        ''' </summary>
        Friend Function AddData(ByVal ID As String, _
            ByVal IsConn As Boolean) As Boolean
            Try
                AddData = True
                If String.IsNullOrEmpty(ID) Then
                    AddData = False
                    Exit Try
                End If
                Me.ID = ID
                Me.IsConnect = IsConn
            Catch ex As Exception
                AddData = False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Totals for connections that report an empty ID and so cannot be told apart; HandleData
    ''' changes them only under the _ConnDict lock.
    ''' </summary>
    Private _NoIdCnt As Integer = 0
    Private _NoIdConn As Integer = 0
    Private _ConnDict As New Dictionary(Of String, ConnItem)

#End Region '"Declarations"

#Region "Properties"

    Public ReadOnly Property Handler() As KsSqlServerCounterDelegate
        Get
            Return _DlgtHandler
        End Get
    End Property

    Public ReadOnly Property MyID() As String
        Get
            Return _myID
        End Get
    End Property

#End Region '"Properties"

#Region "Methods"

    Public Function CountDbAccConnected() As Integer
        Dim cnt As Integer
        Dim ci As ConnItem
        Try
            cnt = 0
            SyncLock _ConnDict
                For Each ci In _ConnDict.Values
                    If ci.IsConnect Then cnt += 1
                Next ci
            End SyncLock
            ' Counts entries flagged connected under the lock, then adds the anonymous connected
            ' total; -1 signals a failure.
            Return cnt + _NoIdConn
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function CountDbAcc() As Integer
        Try
            ' Read without taking the lock; -1 signals a failure.
            Return _ConnDict.Count + _NoIdCnt
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function AddConnection(ByRef Conn As IKsSqlServerConnection) As Boolean
        Try
            AddConnection = True
            If (Conn Is Nothing) Then
                AddConnection = False
                Exit Try
            End If
            ' Returns AddCounter's result; a connection that already holds this counter's ID keeps
            ' the old registration and still returns True.
            Return Conn.AddCounter(_myID, _DlgtHandler)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub HandleData(ByVal ID As String, _
        ByVal Add As Boolean, ByVal Remove As Boolean, _
        ByVal IsConnect As Boolean)
        Try

            ' Both flags set is ignored; neither flag set means a connect or disconnect status
            ' change.
            If (Add And Remove) Then Exit Try

            If (Not Add And Not Remove) Then  ' connected status
                If String.IsNullOrEmpty(ID) Then
                    SyncLock _ConnDict
                        ' Anonymous status changes adjust one shared total, e.g. a disconnect at 0
                        ' would give -1 and is clamped back to 0.
                        If IsConnect Then _NoIdConn += 1 Else _NoIdConn -= 1
                        If _NoIdConn < 0 Then
                            _NoIdConn = 0
                            Exit Try
                        End If
                    End SyncLock
                Else
                    SyncLock _ConnDict
                        ' Status reports for an unknown ID are dropped, so a connection must have
                        ' been added first.
                        If _ConnDict.ContainsKey(ID) Then
                            _ConnDict(ID).IsConnect = IsConnect
                        End If
                    End SyncLock
                End If
                Exit Try
            End If

            If Add Then
                If String.IsNullOrEmpty(ID) Then
                    SyncLock _ConnDict
                        _NoIdCnt += 1
                        If IsConnect Then _NoIdConn += 1
                    End SyncLock
                Else
                    SyncLock _ConnDict
                        ' A repeated add for a known ID only refreshes its state instead of adding
                        ' a duplicate key.
                        If _ConnDict.ContainsKey(ID) Then
                            _ConnDict(ID).IsConnect = IsConnect
                            Exit Try
                        End If

                        Dim ci As New ConnItem
                        If ci.AddData(ID, IsConnect) Then _ConnDict.Add(ID, ci)
                    End SyncLock
                End If
                Exit Try
            End If

            If Remove Then
                If String.IsNullOrEmpty(ID) Then
                    SyncLock _ConnDict
                        ' Connections send IsConnect False on remove. Worked case: totals 2 and 2,
                        ' then such a remove leaves 1 registered, and the connected total is
                        ' clamped from 2 to 1 so it never exceeds the registered count.
                        _NoIdCnt -= 1
                        If _NoIdCnt < 0 Then _NoIdCnt = 0
                        If IsConnect AndAlso _NoIdConn > 0 Then _NoIdConn -= 1
                        If _NoIdConn > _NoIdCnt Then _NoIdConn = _NoIdCnt
                    End SyncLock
                Else
                    SyncLock _ConnDict
                        If _ConnDict.ContainsKey(ID) Then
                            _ConnDict.Remove(ID)
                        End If
                    End SyncLock
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region '"Methods"

End Class
End Namespace
