' Raises ThreadInterchangeEvent with fresh KsSvrThreadInterchangeEventArgs built from the stored
' thread name, exchange object and action. Afterwards it takes back whatever object the handlers
' left in the args, so handlers can swap the exchanged object. The shared lock makes FireEvent
' wait for the object and name setters, and the setters wait for FireEvent.
Imports System.Threading

Public Delegate Sub KscThrdInterchangeEventHandler(ByVal sender As Object, ByRef e As KsSvrThreadInterchangeEventArgs)

Public Class KsSvrThreadNotifyEventClass

    Public Event ThreadInterchangeEvent As KscThrdInterchangeEventHandler

    Public Sub New()
    End Sub

    Public Sub New(ByVal ThrdNme As String)
        _ThrdNme = (String.Empty & ThrdNme).Trim()
    End Sub

    Public Sub New(ByVal ThrdNme As String, ByVal ReqAction As String)
        _ThrdNme = (String.Empty & ThrdNme).Trim()
        _Action = (String.Empty & ReqAction).Trim()
    End Sub

    Private _xObj As Object
    Private _ThrdNme As String = String.Empty           'Name of the thread
    Private _Action As String = String.Empty            'The requested action, if needed...
    Private _objLock As New Object

    Public Property ObjectOfThread() As Object
        Get
            SyncLock _objLock
                Return _xObj
            End SyncLock
        End Get
        Set(ByVal Value As Object)
            SyncLock _objLock
                _xObj = Value
            End SyncLock
        End Set
    End Property

    Public WriteOnly Property ThreadName() As String
        Set(ByVal Value As String)
            SyncLock _objLock
                _ThrdNme = (String.Empty & Value).Trim()
            End SyncLock
        End Set
    End Property

    Public Property ReqestedAction() As String
        Get
            Return _Action
        End Get
        Set(ByVal Value As String)
            _Action = (String.Empty & Value).Trim()
        End Set
    End Property

    Public Function FireEvent() As Boolean
        Dim HdlThrIntchgArgs As KsSvrThreadInterchangeEventArgs
        SyncLock _objLock
            Try
                HdlThrIntchgArgs = New KsSvrThreadInterchangeEventArgs(_ThrdNme, _xObj, _Action)
                ' The lock is held while handlers run. A handler that sets ObjectOfThread or
                ' ThreadName on this instance from another thread blocks until FireEvent returns.
                RaiseEvent ThreadInterchangeEvent(Me, HdlThrIntchgArgs)
                _xObj = HdlThrIntchgArgs.ObjOfThread()
                Return True

            Catch ex As Exception
            End Try
            ' An exception from a handler is swallowed and reported only as False, and _xObj keeps
            ' its old value because the read-back is skipped. With no subscribers, the result is
            ' True and the object is unchanged.
            Return False
        End SyncLock
    End Function

End Class
