Imports System.Threading
Imports System.Threading.Thread

''' <summary>
''' Carries a thread name, an exchange object and a requested action between a worker and its
''' host. The handler may replace ObjOfThread, and the raiser reads it back.
''' </summary>
Public Class KsSvrThreadInterchangeEventArgs

    Inherits EventArgs

    Private _xObj As Object
    Private _ThreadName As String = String.Empty              'Name of the Interchange ThreadObj

    Private _ReqAction As String = String.Empty

    'Lock alle Threads bis dieser Thread den Inhalt des Structs abgeholt hat oder mitteilt, dass er nur Info geholt hat.
    Private _objLock As New Object

    ''' <summary>
    ''' Leaves the name and action empty and the exchange object Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ' Variables of Event args are declared Private with corresponding Get/Set Functions for Sync Stuff
    Public Sub New(ByVal ThreadNme As String)
        SyncLock _objLock
            ' The name is trimmed, and a Nothing name becomes an empty string.
            _ThreadName = (String.Empty & ThreadNme).Trim()
        End SyncLock
    End Sub

    Public Sub New(ByVal ThreadNme As String, ByVal ObjOfThrd As Object)
        SyncLock _objLock
            _ThreadName = (String.Empty & ThreadNme).Trim()
            _xObj = ObjOfThrd
        End SyncLock
    End Sub

    Public Sub New(ByVal ThreadNme As String, ByVal ObjOfThrd As Object, ByVal ReqActn As String)
        SyncLock _objLock
            _ThreadName = (String.Empty & ThreadNme).Trim()
            _xObj = ObjOfThrd
            _ReqAction = String.Empty & ReqActn
        End SyncLock
    End Sub

    Public ReadOnly Property ThreadName() As String
        Get
            SyncLock _objLock
                Return (_ThreadName)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property RequestedAction() As String
        Get
            ' Read without the lock, because it is only assigned in the constructors.
            Return (_ReqAction)
        End Get
    End Property

    Public Property ObjOfThread() As Object
        Get
            SyncLock _objLock
                Return (_xObj)
            End SyncLock
        End Get
        Set(ByVal Value As Object)
            SyncLock _objLock
                _xObj = Value
            End SyncLock
        End Set
    End Property

End Class
