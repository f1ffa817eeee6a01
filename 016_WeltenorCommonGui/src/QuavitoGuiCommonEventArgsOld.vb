' Event arguments that carry four values: a trimmed event-type string, a common event-type enum
' that defaults to Normal, an arbitrary payload, and an abort flag. Each constructor sets some of
' these, and the rest keep their field defaults. The two type values are fixed once the object is
' built. The payload and the abort flag stay writable, so any code holding the same instance sees
' changes made to them.
Option Explicit On

<Serializable()> _
Public Class QuavitoGuiCommonEventArgsOld
    Inherits EventArgs

    Private _EventType As String = String.Empty
    Private _EventData As Object = Nothing
    Private _Abbort As Boolean = False
    ''' <summary>
    ''' Stays Normal unless a constructor taking the enum overrides it.
    ''' </summary>
    Private _CmnEvtType As QuavitoGuiCommonEventTypesOld = QuavitoGuiCommonEventTypesOld.Normal


    Public Sub New()
        'nop
    End Sub

    Public Sub New(ByVal xCmnEvtType As QuavitoGuiCommonEventTypesOld)
        _CmnEvtType = xCmnEvtType
    End Sub

    Public Sub New(ByVal xEventType As String)
        ' Concatenating with String.Empty turns Nothing into "", so Trim never sees a null; for
        ' example, "  Save " becomes "Save".
        _EventType = (String.Empty & xEventType).Trim()
    End Sub

    ''' <summary>
    ''' A String argument binds to the String overload instead, so a string payload cannot be passed
    ''' through this constructor.
    ''' </summary>
    Public Sub New(ByVal xEventData As Object)
        _EventData = xEventData
    End Sub

    Public Sub New(ByVal xAbbort As Boolean)
        _Abbort = xAbbort
    End Sub

    Public Sub New(ByVal xEventType As String, ByVal xAbbort As Boolean)
        _EventType = (String.Empty & xEventType).Trim()
        _Abbort = xAbbort
    End Sub

    Public Sub New(ByVal xCmnEvtType As QuavitoGuiCommonEventTypesOld, ByVal xEventData As Object)
        _EventData = xEventData
        _CmnEvtType = xCmnEvtType
    End Sub


    Public Sub New(ByVal xEventType As String, ByVal xEventData As Object)
        _EventType = (String.Empty & xEventType).Trim()
        _EventData = xEventData
    End Sub

    Public Sub New(ByVal xEventType As String, ByVal xCmnEvtType As QuavitoGuiCommonEventTypesOld, ByVal xEventData As Object)
        _EventType = (String.Empty & xEventType).Trim()
        _EventData = xEventData
        _CmnEvtType = xCmnEvtType
    End Sub

    Public Sub New(ByVal xEventType As String, ByVal xCmnEvtType As QuavitoGuiCommonEventTypesOld, ByVal xEventData As Object, ByVal xAbbort As Boolean)
        _EventType = (String.Empty & xEventType).Trim()
        _EventData = xEventData
        _Abbort = xAbbort
        _CmnEvtType = xCmnEvtType
    End Sub

    Public ReadOnly Property EventType() As String
        Get
            Return _EventType
        End Get
    End Property

    Public ReadOnly Property CommonGuiEventType() As QuavitoGuiCommonEventTypesOld
        Get
            Return _CmnEvtType
        End Get
    End Property


    Public Property EventData() As Object
        Get
            Return _EventData
        End Get
        Set(ByVal value As Object)
            _EventData = value
        End Set
    End Property

    Public Property Abbort() As Boolean
        Get
            Return _Abbort
        End Get
        Set(ByVal value As Boolean)
            _Abbort = value
        End Set
    End Property


End Class
