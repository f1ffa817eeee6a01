' Carries progress figures for an event, keeping exact 64-bit values alongside 32-bit copies for
' handlers that need Integer. When the maximum exceeds Integer.MaxValue, both values are divided
' by a power-of-ten factor so the copies fit, and the factor is exposed so handlers can scale
' back. A settable Abort flag lets a handler signal a request the raising code can read back.
Option Strict On
Namespace Logging.Server
    Public Class KsSvrLogProgrEventArgs : Inherits EventArgs
        ' Konstruktoren
        Public Sub New(ByVal Current As Long, ByVal Max As Long)
            ' Current is clamped to Max, so Current never reports more than complete.
            If Current > Max Then Current = Max
            _Crrnt64 = Current
            _Max64 = Max
            ' Evtl. Werte verkleinern
            If Max <= Integer.MaxValue Then
                ' Werte passen so in Integer hinein
                _Fakt = 1
            Else
                ' Finde kleinsten passenden Umrechnungsfaktor
                Dim Fk As Long = 10L
                ' Finds the smallest power of ten that brings Max into range, e.g. Max
                ' 5,000,000,000 gives 500,000,000 at factor 10, which fits, so Factor is 10.
                While (Max \ Fk) > Integer.MaxValue
                    Fk *= 10L
                End While
                _Fakt = CInt(Fk)
            End If
            _Max32 = CInt((Max \ _Fakt))
            ' Integer division truncates, so Current 3,000,000,009 at factor 10 becomes
            ' 300,000,000.
            _Crrnt32 = CInt((Current \ _Fakt))
        End Sub
        Public Sub New(ByVal Current As Integer, ByVal Max As Integer)
            ' Konstruktor für Kompatibilität
            If Current > Max Then Current = Max
            _Crrnt32 = Current
            _Max32 = Max
            _Crrnt64 = Current
            _Max64 = Max
            ' Integer inputs always fit, so the factor stays 1 and both pairs hold identical
            ' values.
            _Fakt = 1
        End Sub
        ' Properties
        Public ReadOnly Property Max32() As Integer
            Get
                Return _Max32
            End Get
        End Property
        Public ReadOnly Property Current32() As Integer
            Get
                Return _Crrnt32
            End Get
        End Property
        Public ReadOnly Property Current64() As Long
            Get
                Return _Crrnt64
            End Get
        End Property
        Public ReadOnly Property Max64() As Long
            Get
                Return _Max64
            End Get
        End Property
        Public ReadOnly Property Factor() As Integer
            Get
                Return _Fakt
            End Get
        End Property
        ''' <summary>
        ''' The only mutable member, so a handler can flag an abort on the shared args instance.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Return _Abort
            End Get
            Set(ByVal value As Boolean)
                _Abort = value
            End Set
        End Property

        ' Variable
        Private _Crrnt64 As Long, _Max64 As Long, _Crrnt32 As Integer, _Max32 As Integer, _Fakt As Integer = 1, _Abort As Boolean
    End Class
End Namespace
