Namespace Data
  ''' <summary>
  ''' Hilfsklasse welche bei Fehlermeldungen innerhalb der Netzwerkklasse(n) im Ergebnis (Return-Type) von Funktionen
  ''' oder als Parameter eines Events verwendet wird.
  ''' </summary>
  Public Class KsDataClassError
    Private _Except As Exception
    Private _Source As String = ""
    ''' <summary>Konstruktor</summary>
    ''' <param name="Excpt">Wert für 'Exception'</param>
    Public Sub New(ByVal Excpt As Exception)
      _Except = Excpt
      _Source = ""
    End Sub
    ''' <summary>Konstruktor</summary>
    ''' <param name="Excpt">Wert für 'Exception'</param>
    ''' <param name="xSrc">Wert für 'Source'</param>
    Public Sub New(ByVal Excpt As Exception, ByVal xSrc As String)
      _Except = Excpt
      _Source = ("" & xSrc).Trim()
    End Sub
    ''' <summary>Die aufgetretene Exception</summary>
    Public ReadOnly Property Exception() As Exception
      Get
        Return _Except
      End Get
    End Property
    ''' <summary>True if 'Exception' Property is set</summary>
    Public ReadOnly Property HasException() As Boolean
      Get
        Return Not _Except Is Nothing
      End Get
    End Property
    Public ReadOnly Property Source() As String
      Get
        Return _Source
      End Get
    End Property
  End Class
End Namespace
