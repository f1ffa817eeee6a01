' Base exception for the Weltenor code. It derives from ApplicationException, adds nothing of its
' own, and uses a German general-exception text when no message is given.
Option Explicit On
Imports System

Namespace Exceptions

    <Serializable(), TmxCodeInfo("Jan Beispiel", "2009-11-12", "1.0.0")>
    Public Class TmxBaseException
        Inherits ApplicationException

        Public Sub New()
            MyBase.New("Allgemeine Weltenor-Ausnahme")
        End Sub
        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
        Public Sub New(Message As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
