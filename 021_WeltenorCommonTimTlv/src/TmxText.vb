''' <summary>
''' Holds a string field with a validity flag, for text that must stay printable on the wire.
''' FromDataString strips leading white space, rejects input containing character codes 0-31 or
''' 127-159 and reports the first offending position. ToDataString applies the same test before
''' writing the text. Setting Value marks the instance valid, CheckRange limits the text length, and
''' the ToString overloads return an empty string while the flag is false.
''' </summary>
<Serializable> _
Public Structure TmxText
  Implements ITmxTexDecoding

  Private _Value As String
  ''' <summary>
  ''' Nothing is stored and returned as an empty string.
  ''' </summary>
  Public Property Value() As String
    Get
      Return String.Empty & Me._Value
    End Get
    Set(ByVal value As String)
      _Value = String.Empty & value
      _IsValid = True
    End Set
  End Property

  Public Function ToDataString() As String Implements ITmxTexDecoding.ToDataString
    Return Me.ToDataString(False)
  End Function

  ''' <summary>
  ''' On a default instance _Value is Nothing, so Length throws and the catch marks the text
  ''' invalid. No escaping happens here; MakeLine escapes the text for XML.
  ''' </summary>
  Public Function ToDataString(ByRef IsOk As Boolean) As String Implements ITmxTexDecoding.ToDataString
    Dim retVal As String
    Try
      IsOk = True
      Dim encoder As New System.Text.ASCIIEncoding()

      'TEST for non printable chars
      For i As Integer = 1 To _Value.Length
        Dim chrCode As Integer = Asc(Me._Value.Substring(i - 1, 1))
        If ((chrCode >= 0) AndAlso (chrCode <= 31)) OrElse ((chrCode >= 127) AndAlso (chrCode <= 159)) Then
          IsOk = False
          Return String.Empty
        End If
      Next

      retVal = Me._Value

    Catch ex As Exception
      _IsValid = False
      IsOk = False
      retVal = String.Empty
    End Try
    Return retVal
  End Function

  Public Function FromDataString(Data As String) As Boolean Implements ITmxTexDecoding.FromDataString
    Return Me.FromDataString(Data, "")
  End Function

  Public Function FromDataString(Data As String, ByRef Infos As String) As Boolean Implements ITmxTexDecoding.FromDataString
    Dim retVal As Boolean
    Try
      retVal = True
      Infos = String.Empty
      ' Only leading white space is removed, so "  Hi  " is stored as "Hi  ".
      Data = (String.Empty & Data).TrimStart()

      'TEST for non printable chars
      For i As Integer = 1 To Data.Length
        Dim chrCode As Integer = Asc(Data.Substring(i - 1, 1))
        If ((chrCode >= 0) AndAlso (chrCode <= 31)) OrElse ((chrCode >= 127) AndAlso (chrCode <= 159)) Then
          ' The position is 1-based and counted after trimming; a tab as the third character gives
          ' "position 3 (0x09)". The previous _Value stays, but the flag becomes false.
          Infos &= "TmxTEXtext - decoding: Not printable data found at position " & i.ToString & " (0x" & Asc(Data.Substring(i - 1, 1)).ToString("X2") & ")" & vbCrLf
          _IsValid = False
          retVal = False
          Exit Try
        End If
      Next

      Me._Value = Data
      Me._IsValid = True

    Catch ex As Exception
      Infos &= "TmxTEXtext - decoding ERROR -> " & ex.Message & vbCrLf
      _IsValid = False
      retVal = False
    End Try
    Return retVal
  End Function

  ''' <summary>
  ''' Bounds are inclusive lengths that default to 0 and Integer.MaxValue. Checking "ABCDE" against
  ''' 1 and 4 fails with "(1 up to 4 characters)" and clears the flag.
  ''' </summary>
  Public Function CheckRange(StartVal As Object, EndVal As Object, ByRef Infos As String) As Boolean Implements ITmxTexDecoding.CheckRange
    Dim retVal As Boolean = True
    Dim Start As Integer = 0
    Dim ende As Integer = Integer.MaxValue
    Try
      If StartVal IsNot Nothing Then
        Start = CInt(StartVal)
      End If
      If EndVal IsNot Nothing Then
        ende = CInt(EndVal)
      End If

      If Not ((Me._Value.Length >= Start) And (Me._Value.Length <= ende)) Then
        Me._IsValid = False
        Infos &= "TmxTEXtext - Checkrange -> Textlength out of range (" & Start.ToString("#,##0") & " up to " & ende.ToString("#,##0") & " characters)"
        Return False
      End If
    Catch ex As Exception
      _IsValid = False
      retVal = False
      Infos &= "TmxTEXtext - Checkrange ERROR -> " & ex.Message & vbCrLf
    End Try
    Return retVal
  End Function

  Public Property IsValid() As Boolean Implements ITmxTexDecoding.IsValid
    Get
      Return Me._IsValid
    End Get
    Set(ByVal value As Boolean)
      Me._IsValid = value
    End Set
  End Property
  Private _IsValid As Boolean

  ''' <summary>
  ''' An invalid Source leaves this instance unchanged.
  ''' </summary>
  Public Sub SetData(ByVal Source As TmxText)
    If Source.IsValid Then
      Me.Value = Source.Value
    End If
  End Sub

  Public Overrides Function ToString() As String
    If Me._IsValid Then
      Return Me.Value
    End If
    Return String.Empty
  End Function

  ''' <summary>
  ''' A name gets ": " appended, or a space if it ends in a colon. A blank name returns the bare
  ''' text.
  ''' </summary>
  Public Overloads Function ToString(ByVal ValName As String) As String
    If Me._IsValid Then
      ValName = (String.Empty & ValName).Trim
      If ValName.Length > 0 Then
        If ValName.EndsWith(":") Then
          Return ValName & " " & Me.Value
        Else
          Return ValName & ": " & Me.Value
        End If

      Else
        Return Me.Value
      End If
    End If

    Return String.Empty
  End Function

End Structure
