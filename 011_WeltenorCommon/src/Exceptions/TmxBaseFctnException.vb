' Application exception that can also carry the name of the function where an error arose, as
' TmxTools.StringTrim and GetAbsolutePath do with their fully qualified names. The name is set
' only through the constructors and read back through the Function property.
Option Explicit On
Imports System

Namespace Exceptions

    <Serializable(), TmxCodeInfo("Jan Beispiel", "2009-11-12", "1.0.0")>
    Public Class TmxBaseFctnException
        Inherits ApplicationException

        '--------------
        ' MEMBER-VARS
        '--------------
        Private mStrFunction As String = String.Empty

        '--------------
        ' CONSTRUCTORS
        '--------------
        Public Sub New()
            MyBase.New("Allgemeine Weltenor-Ausnahme")
        End Sub
        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
        Public Sub New(Message As String, [Function] As String)
            MyBase.New(Message)
            ' Concatenating with String.Empty turns a Nothing argument into an empty string, so
            ' Trim cannot fail and Function never returns Nothing.
            mStrFunction = (String.Empty & [Function]).Trim()
        End Sub
        Public Sub New(Message As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
        Public Sub New(Message As String, [Function] As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
            mStrFunction = (String.Empty & [Function]).Trim()
        End Sub

        '--------------
        ' PROPERTIES
        '--------------
        Public ReadOnly Property [Function]() As String
            Get
                Return mStrFunction
            End Get
        End Property
    End Class
End Namespace
