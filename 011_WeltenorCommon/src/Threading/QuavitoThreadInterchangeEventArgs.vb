' Carries data between a worker thread and the code listening to it. QuavitoThreadNotifyEventClass
' holds a thread name, a requested action and an exchange object. FireEvent packs these into a
' QuavitoThreadInterchangeEventArgs, raises ThreadInterchangeEvent and takes back whatever object
' the handlers left in the args. Each instance guards its fields with its own private lock object.
Imports System
Imports Weltenor.Common.Diagnostics

Namespace Threading
''' <summary>
''' Parameter enthält den Eventargument, mit dem der Mainthread über die Vorgänge
''' in dem Thread benachrichtigt wird. Extra für Datenaustausch.
''' </summary>
<Serializable(), QuavitoCodeInfo("Max Beispiel", "2009-11-26", "0.8.1")> _
 Public Class QuavitoThreadInterchangeEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The exchange object; handlers may replace it through ObjOfThread so the raiser can read the
    ''' new value back.
    ''' </summary>
    Private _xObj As [Object]
    Private _ThreadName As String = String.Empty
    Private _ReqAction As String = String.Empty

    Private _objLock As New [Object]

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ThreadNme As String)
        MyBase.New()
        SyncLock Me._objLock
            ' Concatenating with String.Empty turns Nothing into "" before Trim, so a null name
            ' gives "" instead of throwing; " Worker1 " becomes "Worker1".
            _ThreadName = (String.Empty & ThreadNme).Trim
        End SyncLock
    End Sub

    Public Sub New(ByVal ThreadNme As String, ByVal ObjOfThrd As [Object])
        MyBase.New()
        SyncLock Me._objLock
            _ThreadName = (String.Empty & ThreadNme).Trim
            _xObj = ObjOfThrd
        End SyncLock
    End Sub

    Public Sub New(ByVal ThreadNme As String, ByVal ObjOfThrd As [Object], ByVal ReqActn As String)
        MyBase.New()
        SyncLock Me._objLock
            _ThreadName = (String.Empty & ThreadNme).Trim
            _xObj = ObjOfThrd
            ' Nothing becomes "", but unlike the name, surrounding whitespace is kept.
            _ReqAction = String.Empty & ReqActn
        End SyncLock
    End Sub

    Public ReadOnly Property ThreadName() As String
        Get
            SyncLock Me._objLock
                Return _ThreadName
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Thread kann eine Aktion auslösen lassen
    ''' </summary>
    Public ReadOnly Property RequestedAction() As String
        Get
            Return _ReqAction
        End Get
    End Property

    ''' <summary>
    ''' Hier wird ein Objekt übergeben, das der Mainthread für den 
    ''' Thread bereitstellt, bevor der Thread das Objekt zurückgibt.
    ''' </summary>
    Public Property ObjOfThread() As [Object]
        Set(ByVal value As [Object])
            SyncLock Me._objLock
                _xObj = value
            End SyncLock
        End Set
        Get
            SyncLock Me._objLock
                Return _xObj
            End SyncLock
        End Get
    End Property
End Class

<Serializable(), QuavitoCodeInfo("Max Beispiel", "2009-11-26", "0.8.2")> _
Public Class QuavitoThreadNotifyEventClass

    Private _xObj As Object
    Private _ThrdNme As String = String.Empty
    Private _Action As String = String.Empty

    Private _objLock As New [Object]

    Public Sub New()
    End Sub

    Public Sub New(ByVal ThrdNme As String)
        ' Same Nothing-to-empty and trim rule as the args class, so a null name is stored as "".
        Me._ThrdNme = (String.Empty & ThrdNme).Trim
    End Sub

    Public Sub New(ByVal ThrdNme As String, ByVal ReqAction As String)
        Me._ThrdNme = (String.Empty & ThrdNme).Trim
        Me._Action = (String.Empty & ReqAction).Trim
    End Sub

    Public Event ThreadInterchangeEvent As QuavitoThrdInterchangeEventHandler

    Public Property ObjectOfThread() As Object
        Get
            SyncLock Me._objLock
                Return _xObj
            End SyncLock
        End Get
        Set(ByVal value As Object)
            SyncLock Me._objLock
                _xObj = value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' QuavitoThreadWrapperBase.FireNotifyEvent sets this from its thread's name just before
    ''' calling FireEvent.
    ''' </summary>
    Public WriteOnly Property ThreadName() As String
        Set(ByVal value As String)
            SyncLock Me._objLock
                _ThrdNme = (String.Empty & value).Trim
            End SyncLock
        End Set
    End Property

    Public Property ReqestedAction() As String
        Set(ByVal value As String)
            _Action = (String.Empty & value).Trim
        End Set
        Get
            Return _Action
        End Get
    End Property


    Public Function FireEvent() As Boolean
        Dim Args As QuavitoThreadInterchangeEventArgs
        ' The lock is held while the handlers run, so other threads that get or set ObjectOfThread
        ' or ThreadName on this instance wait until every handler has returned.
        SyncLock Me._objLock
            Try
                Args = New QuavitoThreadInterchangeEventArgs(_ThrdNme, _xObj, _Action)
                ' Handlers run synchronously on the calling thread; with no subscribers nothing
                ' runs and the method still returns True.
                RaiseEvent ThreadInterchangeEvent(Me, Args)
                ' Copies back the object a handler may have swapped in; if a handler throws, this
                ' line is skipped and _xObj keeps its old value while False is returned.
                _xObj = Args.ObjOfThread
                Return True
            Catch ex As Exception
                Return False
            End Try
        End SyncLock
    End Function
End Class
End Namespace
