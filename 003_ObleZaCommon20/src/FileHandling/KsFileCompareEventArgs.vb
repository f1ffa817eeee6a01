' Carries one byte position and the two byte values found there for a file-comparison event.
' Position, Value1 and Value2 are fixed by the constructor, while Abort starts False and is the
' only writable member, so an event handler can set it and the code that raised the event can read
' it back.
Option Explicit On
Option Infer On
Option Strict On



Namespace FileHandling
Public Class KsFileCompareEventArgs

    Inherits EventArgs

    Private _Pos As Long
    Private _Val1 As Byte
    Private _Val2 As Byte
    Private _Abort As Boolean = False


    Public Sub New(ByVal Pos As Long, ByVal V1 As Byte, ByVal V2 As Byte)

        _Val1 = V1
        _Val2 = V2

        _Pos = Pos

    End Sub


    Public ReadOnly Property Value1 As Byte
        Get
            Return _Val1
        End Get
    End Property

    Public ReadOnly Property Value2 As Byte
        Get
            Return _Val2
        End Get
    End Property

    Public ReadOnly Property Position As Long
        Get
            Return _Pos
        End Get
    End Property

    Public Property Abort As Boolean
        Get
            Return _Abort
        End Get
        Set(ByVal value As Boolean)
            _Abort = value
        End Set
    End Property

End Class
End Namespace
