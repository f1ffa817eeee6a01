''' <summary>
''' Holds the members of a JSON object as an ordered list of KsJsnElement entries and converts
''' between that list and JSON text. FromJson strips the outer braces, then repeatedly asks the
''' KsJsnStrHlp parser for the next element and appends it. ToJson asks each element for its own
''' text and joins the pieces, either compactly or with line breaks and a left pad. Level and Intent
''' together set that pad. Every public member catches exceptions and reports failure as False or
''' Nothing instead of throwing.
''' </summary>
Public Class KsJsnObject
    Implements IKsJsnConvert
    ''' <summary>
    ''' Insertion order is kept and duplicate names are allowed; lookups by name return the first
    ''' match.
    ''' </summary>
    Private _Content As New List(Of KsJsnElement)
    Private _Parser As New KsJsnStrHlp
    ''' <summary>
    ''' Pad width per nesting level, 4 by default.
    ''' </summary>
    Private _Intent As Integer = 4
    Private _Level As Integer = 0
    ''' <summary>
    ''' Cached Level * Intent, recomputed by both setters so they can be assigned in either order.
    ''' </summary>
    Private _TotIntent As Integer = 0

    Public Sub New()
        ' *** Nothing to do now
    End Sub

    Public Sub Clear()
        Try
            _Content.Clear()
        Catch ex As System.Exception

        End Try
    End Sub

    Public ReadOnly Property ItemCount() As Integer
        Get
            Return _Content.Count
        End Get
    End Property

    Public Function Add(ByVal Item As KsJsnElement) As Boolean
        Try
            _Content.Add(Item)
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Function Remove(ByVal Item As KsJsnElement) As Boolean
        Try
            Remove = True
            _Content.Remove(Item)
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            Remove = True
            _Content.RemoveAt(Index)
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An index outside the list makes the indexer return Nothing instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As KsJsnElement
        Get
            Try
                Return _Content(Index)
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Name As String) As KsJsnElement
        Get
            Try
                Dim RV As KsJsnElement = Nothing
                For Each I As KsJsnElement In _Content
                    If (I.Name = Name) Then
                        RV = I
                        Exit For
                    End If
                Next
                Return RV
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' When matching ignores case, both names are lowered before comparing. An element whose Name
    ''' is Nothing throws inside the loop, and the lookup then returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As String, ByVal CaseSensitive As Boolean) As KsJsnElement
        Get
            Try
                Dim RV As KsJsnElement = Nothing
                If (CaseSensitive) Then
                    For Each I As KsJsnElement In _Content
                        If (I.Name = Name) Then
                            RV = I
                            Exit For
                        End If
                    Next
                Else
                    Name = Name.ToLower
                    For Each I As KsJsnElement In _Content
                        If (I.Name.ToLower = Name) Then
                            RV = I
                            Exit For
                        End If
                    Next
                End If
                Return RV
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Any earlier content is discarded first. A failure part-way returns False but keeps the
    ''' elements already added.
    ''' </summary>
    Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
        Try
            _Content.Clear()
            ' Prefixing String.Empty turns Nothing into an empty string. Spaces, commas, tabs, CR
            ' and LF are trimmed from both ends.
            JsnTxt = (String.Empty & JsnTxt).Trim((" ," & vbCrLf & vbTab).ToCharArray())
            ' *** Wenn leer, false
            If (String.IsNullOrEmpty(JsnTxt)) Then
                Return False
            End If
            ' *** Wenn nicht mit { beginnen oder nicht mit } enden, false
            If (Not JsnTxt.StartsWith("{") Or Not JsnTxt.EndsWith("}")) Then
                Return False
            End If
            ' Removes the braces and trims again, so "{ }" becomes empty and counts as a valid
            ' empty object.
            JsnTxt = JsnTxt.Substring(1, JsnTxt.Length - 2).Trim((" ," & vbCrLf & vbTab).ToCharArray())
            ' *** Wenn leer dann leeres Objekt vorhanden
            If (JsnTxt.Length = 0) Then
                Return True
            End If
            ' *** Parse Elements
            Dim Pos As Integer = 0
            Dim NewPos As Integer = -1
            Dim E As IKsJsnConvert = Nothing
            While (Pos < JsnTxt.Length)
                E = Nothing
                ' The parser reads from Pos and passes back the element and the position after it.
                ' A result that is not a KsJsnElement stops parsing.
                If (_Parser.GetNextElement(JsnTxt, Pos, E, NewPos)) Then
                    If (TypeOf (E) Is KsJsnElement) Then
                        If (Add(CType(E, KsJsnElement))) Then
                            Pos = NewPos
                        Else
                            ' *** ADD Failed
                            Return False
                        End If
                    Else
                        ' *** Kein Element?
                        Return False
                    End If
                Else
                    Return False
                End If
            End While

            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
        Return False
    End Function

    ''' <summary>
    ''' JsnTxt is cleared first, so any failure leaves it empty.
    ''' </summary>
    Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
        Try
            JsnTxt = String.Empty
            Dim RV As New System.Text.StringBuilder
            If (WithFormat) Then
                ' The pad is never shorter than one space, because PadLeft leaves a string
                ' unchanged when the requested width is smaller. Level 0 gives " ", and Level 2
                ' with Intent 4 gives eight spaces.
                Dim Pad As String = " ".PadLeft(_TotIntent)
                RV.AppendLine("{")
                Dim Tmp As String = String.Empty
                ' Children are called with WithFormat but keep their own Level. The closing brace
                ' gets the same pad as the children, so with Level 1 two members a and b give "{",
                ' then four spaces before a and before b, each on its own line, then four spaces
                ' and "}".
                For I As Integer = 0 To _Content.Count - 1
                    Tmp = String.Empty
                    If (_Content(I).ToJson(Tmp, WithFormat)) Then
                        RV.Append(Pad & Tmp)
                        If (I = _Content.Count - 1) Then
                            RV.Append(vbCrLf & Pad & "}")
                        Else
                            RV.AppendLine(",")
                        End If
                    Else
                        Return False
                    End If
                Next
                ' An empty object still gets its own line: "{", a line break, then Pad and "}".
                If (_Content.Count = 0) Then
                    RV.Append(Pad & "}")
                End If

            Else
                ' Compact output joins the members with bare commas, for example "{a,b}", and an
                ' empty object gives "{}".
                RV.Append("{")
                Dim Tmp As String = String.Empty
                For I As Integer = 0 To _Content.Count - 1
                    Tmp = String.Empty
                    If (_Content(I).ToJson(Tmp, WithFormat)) Then
                        RV.Append(Tmp)
                        If (I = _Content.Count - 1) Then
                            RV.Append("}")
                        Else
                            RV.Append(",")
                        End If
                    Else
                        Return False
                    End If
                Next
                If (_Content.Count = 0) Then
                    RV.Append("}")
                End If

            End If
            JsnTxt = RV.ToString
            Return True
        Catch ex As System.Exception
            JsnTxt = String.Empty
            Return False
        End Try
    End Function

    Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
        Return True
    End Function

    Public Property Intent() As Integer Implements IKsJsnConvert.Intent
        Get
            Return _Intent
        End Get
        Set(ByVal value As Integer)
            ' Negative values are clamped to 0, which makes the pad a single space.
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
