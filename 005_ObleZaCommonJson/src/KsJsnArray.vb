''' <summary>
''' A JSON array: values, objects and arrays in insertion order. Named elements are not
''' allowed as items.
''' </summary>
Public Class KsJsnArray
    Implements IKsJsnConvert
    Private _Content As New List(Of IKsJsnConvert)
    Private _Parser As New KsJsnStrHlp
    Private _Intent As Integer = 4
    Private _Level As Integer = 0
    Private _TotIntent As Integer = 0

    Public Sub New()
        ' *** Nothing to do now
    End Sub

    Public Sub Clear()
        _Content.Clear()
    End Sub

    Public ReadOnly Property ItemCount() As Integer
        Get
            Return _Content.Count
        End Get
    End Property

    Public Function Add(ByVal Item As IKsJsnConvert) As Boolean
        If Item Is Nothing OrElse TypeOf Item Is KsJsnElement Then Return False
        _Content.Add(Item)
        Return True
    End Function

    Public Function Remove(ByVal Item As IKsJsnConvert) As Boolean
        Try
            _Content.Remove(Item)
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            _Content.RemoveAt(Index)
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the first item whose unformatted JSON text equals JsnTxt, for lists that hold JSON
    ''' copies of the objects added. False when no item matches.
    ''' </summary>
    Public Function RemoveJsonText(ByVal JsnTxt As String) As Boolean
        Dim ItemTxt As String = String.Empty
        For Idx As Integer = 0 To _Content.Count - 1
            If _Content(Idx).ToJson(ItemTxt, False) AndAlso ItemTxt = JsnTxt Then Return Remove(Idx)
        Next
        Return False
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As IKsJsnConvert
        Get
            If Index < 0 OrElse Index >= _Content.Count Then Return Nothing
            Return _Content(Index)
        End Get
    End Property

    Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
        Try
            _Content.Clear()
            JsnTxt = (String.Empty & JsnTxt).Trim((" ," & vbCrLf & vbTab).ToCharArray())
            If (Not JsnTxt.StartsWith("[") Or Not JsnTxt.EndsWith("]")) Then
                Return False
            End If
            JsnTxt = JsnTxt.Substring(1, JsnTxt.Length - 2).Trim((" ," & vbCrLf & vbTab).ToCharArray())
            Dim Pos As Integer = 0
            Dim NewPos As Integer = -1
            Dim E As IKsJsnConvert = Nothing
            While (Pos < JsnTxt.Length)
                E = Nothing
                If Not _Parser.GetNextElement(JsnTxt, Pos, E, NewPos) OrElse NewPos <= Pos Then
                    Return False
                End If
                If Not Add(E) Then Return False
                Pos = NewPos
            End While
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
        Return False
    End Function

    Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
        Try
            JsnTxt = String.Empty
            Dim RV As New System.Text.StringBuilder
            Dim Pad As String = If(WithFormat, " ".PadLeft(_TotIntent), String.Empty)
            RV.Append("[")
            If WithFormat Then RV.AppendLine()
            For I As Integer = 0 To _Content.Count - 1
                Dim Tmp As String = String.Empty
                If WithFormat Then
                    _Content(I).Intent = _Intent
                    _Content(I).Level = _Level
                End If
                If Not _Content(I).ToJson(Tmp, WithFormat) Then Return False
                RV.Append(Pad & Tmp)
                If I < _Content.Count - 1 Then
                    RV.Append(",")
                    If WithFormat Then RV.AppendLine()
                ElseIf WithFormat Then
                    RV.Append(vbCrLf)
                End If
            Next
            RV.Append(Pad & "]")
            JsnTxt = RV.ToString
            Return True
        Catch ex As System.Exception
            JsnTxt = String.Empty
            Return False
        End Try
    End Function

    Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
        Try
            Dim JsnTxt As String = String.Empty
            If Not ToJson(JsnTxt, False) Then Return False
            Dim Raw As Byte() = System.Text.Encoding.UTF8.GetBytes(JsnTxt)
            Stream.Write(Raw, 0, Raw.Length)
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Property Intent() As Integer Implements IKsJsnConvert.Intent
        Get
            Return _Intent
        End Get
        Set(ByVal value As Integer)
            If (value < 0) Then value = 0
            _Intent = value
            _TotIntent = _Level * _Intent
        End Set
    End Property

    Public Property Level As Integer Implements IKsJsnConvert.Level
        Get
            Return _Level
        End Get
        Set(value As Integer)
            If (value < 0) Then value = 0
            _Level = value
            _TotIntent = _Level * _Intent
        End Set
    End Property

End Class
