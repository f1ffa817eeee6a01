Option Strict On
Option Explicit On
''' <summary>
''' Basis-Exception, von welcher Exceptions abgeleitet werden können.
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Marked Serializable and given the serialization constructor so that instances serialize like
''' other exceptions. Derived exceptions must chain their own serialization constructor to it.
''' </summary>
<System.Serializable()> Public Class KsBaseException : Inherits System.Exception

    Public Sub New()
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    ''' <summary>
    ''' The given Source replaces the value the base class would otherwise report.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal Source As String)
        MyBase.New(Message)
        MyBase.Source = Source
    End Sub

    Public Sub New(ByVal Message As String, ByVal Inner As System.Exception)
        MyBase.New(Message, Inner)
    End Sub

    Public Sub New(ByVal Message As String, ByVal Inner As System.Exception, ByVal Source As String)
        MyBase.New(Message, Inner)
        MyBase.Source = Source
    End Sub

    Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(Info, Context)
    End Sub

    Public Overrides Function ToString() As String
        Return MyBase.ToString
    End Function

End Class
