''' <summary>
''' Carries a work item to a worker event handler and brings its outcome back on the same instance.
''' The input object, its type name and an optional requested action are fixed when the object is
''' created. The type name is trimmed, with Nothing turned into an empty string, while the action is
''' stored as given. The two-argument constructor leaves the action empty. Result, ResultObject and
''' ResultObjectType are writable so the handler can fill them in. ResultObjectType stores Nothing
''' as an empty string, but it stays Nothing until it is first set.
''' </summary>
Public Class KsSvrWorkerEventArgs
    Inherits System.EventArgs
    Private _DataObj As Object
    Private _DataObjType As String = String.Empty
    Private _ResultObj As Object
    Private _ResultObjType As String
    Private _ReqAction As String = String.Empty
    Private _Result As Integer
#Region "Constructor"
    Public Sub New(ByVal xDataObj As Object, _
                   ByVal xDataObjType As String)
        _DataObj = xDataObj
        _DataObjType = (String.Empty & xDataObjType).Trim
    End Sub
    Public Sub New(ByVal xDataObj As Object, _
                   ByVal xDataObjType As String, _
                   ByVal ReqAction As String)
        _DataObj = xDataObj
        _DataObjType = (String.Empty & xDataObjType).Trim
        _ReqAction = ReqAction
    End Sub
#End Region
#Region "Properties"
    Public ReadOnly Property DataObject() As Object
        Get
            Return _DataObj
        End Get
    End Property
    Public ReadOnly Property DataObjectType() As String
        Get
            Return _DataObjType
        End Get
    End Property
    Public ReadOnly Property RequestedAction() As String
        Get
            Return _ReqAction
        End Get
    End Property
    Public Property Result() As Integer
        Get
            Return _Result
        End Get
        Set(ByVal value As Integer)
            _Result = value
        End Set
    End Property
    Public Property ResultObject() As Object
        Get
            Return _ResultObj
        End Get
        Set(ByVal value As Object)
            _ResultObj = value
        End Set
    End Property
    Public Property ResultObjectType() As String
        Get
            Return _ResultObjType
        End Get
        Set(ByVal value As String)
            _ResultObjType = String.Empty & value
        End Set
    End Property
#End Region
End Class
