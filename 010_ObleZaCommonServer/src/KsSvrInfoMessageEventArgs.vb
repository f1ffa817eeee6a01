' Holds a server info message for event handlers: a message type that is always trimmed, plus
' either a text message or a send-data object, depending on which constructor is used. The type,
' message and send data are fixed once the object is created. ReturnData and ReturnCode stay
' writable, so a handler can store a reply on the same instance.
Imports System.Xml.Serialization
''' <summary>
''' del Events scheinen ohne ein Serializable in der Klasse nicht zu funktionieren. 
''' </summary>
<Serializable()> _
Public Class KsSvrInfoMessageEventArgs
    Inherits System.EventArgs
    Private _MsgType As String = String.Empty
    Private _Message As String = String.Empty
    Private _SndData As IKsDexCommDataInterf = Nothing
    Private _RetData As IKsDexCommDataInterf = Nothing
    Private _RetCode As Integer
    Public Sub New(ByVal MsgType As String, ByVal Message As String)
        ' Joining with String.Empty turns a Nothing argument into an empty string, so Trim cannot
        ' fail. For example, Nothing gives "" and " INFO " gives "INFO".
        _MsgType = (String.Empty & MsgType).Trim
        ' The message text is not trimmed.
        _Message = String.Empty & Message
    End Sub
    Public Sub New(ByVal MsgType As String, ByVal SendData As IKsDexCommDataInterf)
        _MsgType = (String.Empty & MsgType).Trim
        ' With this constructor, Message stays empty. With the other constructor, SendData stays
        ' Nothing. Handlers should therefore check whichever one applies.
        _SndData = SendData
    End Sub
#Region "Properties"
    Public ReadOnly Property MsgType() As String
        Get
            Return _MsgType
        End Get
    End Property
    Public ReadOnly Property Message() As String
        Get
            Return _Message
        End Get
    End Property
    Public ReadOnly Property SendData() As IKsDexCommDataInterf
        Get
            Return _SndData
        End Get
    End Property
    ''' <summary>
    ''' dient zum Zurückschicken an Sender
    ''' </summary>
    Public Property ReturnData() As IKsDexCommDataInterf
        Get
            Return _RetData
        End Get
        Set(ByVal value As IKsDexCommDataInterf)
            _RetData = value
        End Set
    End Property
    Public Property ReturnCode() As Integer
        Get
            Return _RetCode
        End Get
        Set(ByVal value As Integer)
            _RetCode = value
        End Set
    End Property
#End Region
End Class
