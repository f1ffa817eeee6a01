''' <summary>
''' Wraps a Boolean with a validity flag so that a field can be left unset. A default instance is
''' invalid until Value is assigned or a text is parsed successfully. FromDataString accepts
''' True/False or 1/0 and sets the flag to match the result. ToDataString always writes "1" or "0".
''' The ToString overloads return an empty string while the flag is false, and SetData copies
''' another instance only when that one is valid.
''' </summary>
<Serializable> _
Public Structure TmxBoolean
  Implements ITmxTexDecoding

  Private _Value As Boolean
  ''' <summary>
  ''' Assigning a value marks the instance valid, even after an earlier failed parse.
  ''' </summary>
  Public Property Value() As Boolean
    Get
      Return _Value
    End Get
    Set(ByVal value As Boolean)
      _Value = value
      _IsValid = True
    End Set
  End Property

  Public Function ToDataString() As String Implements ITmxTexDecoding.ToDataString
    Return Me.ToDataString(False)
  End Function

  ''' <summary>
  ''' Produces the wire form "1" or "0". IsOk is set to True before the branch, so callers such as
  ''' TmxTexDataFields.MakeLine append the text.
  ''' </summary>
  Public Function ToDataString(ByRef IsOk As Boolean) As String Implements ITmxTexDecoding.ToDataString
    Dim retVal As String
    Try
      IsOk = True
      If _Value Then
        retVal = "1"
      Else
        retVal = "0"
      End If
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

  ''' <summary>
  ''' White space at both ends is removed first, and a Nothing Data becomes an empty string, which
  ''' is rejected. Example: " TRUE " gives True and "1" gives True, while "yes" returns False and
  ''' leaves the instance invalid.
  ''' </summary>
  Public Function FromDataString(Data As String, ByRef Infos As String) As Boolean Implements ITmxTexDecoding.FromDataString
    Infos = String.Empty
    Dim retVal As Boolean
    Try
      retVal = True
      Data = (String.Empty & Data).Trim

      ' Boolean.TryParse accepts "True"/"False" in any case. When it fails, it sets _Value to
      ' False, and only "0" or "1" can still change it. Any other text is rejected.
      If Not Boolean.TryParse(Data, _Value) Then
        Data = (String.Empty & Data).Trim
        'May be 1/0 or On/Off
        If Data.Equals("0") Or Data.Equals("1") Then
          retVal = True
          _Value = Data.Equals("1")
        Else
          retVal = False
        End If
      End If
      _IsValid = retVal

    Catch ex As Exception
      Infos &= "TmxTEXboolean - decoding ERROR -> " & ex.Message & vbCrLf
      _IsValid = False
      retVal = False
    End Try
    Return retVal
  End Function

  ''' <summary>
  ''' A Boolean has no range, so both bounds are ignored and the check always passes.
  ''' </summary>
  Public Function CheckRange(StartVal As Object, EndVal As Object, ByRef Infos As String) As Boolean Implements ITmxTexDecoding.CheckRange
    Return True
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
  ''' An invalid Source leaves this instance unchanged, including its own flag.
  ''' </summary>
  Public Sub SetData(ByVal Source As TmxBoolean)
    If Source.IsValid Then
      Me.Value = Source.Value
    End If
  End Sub

#Region "ToString"
  Public Overrides Function ToString() As String
    If Me._IsValid Then
      Return Me.Value.ToString()
    End If
    Return String.Empty
  End Function

  Public Overloads Function ToString(ByVal AsText As Boolean) As String
    If Me._IsValid Then
      If AsText Then
        Return Value.ToString()
      Else
        If Me.Value Then
          Return ("1")
        Else
          Return ("0")
        End If
      End If
    End If

    Return String.Empty
  End Function

  ''' <summary>
  ''' A non-blank name gets ": " appended, or only a space if it already ends in a colon. For
  ''' example, ("Seat", False) on True gives "Seat: 1". An all-blank name yields the bare value.
  ''' </summary>
  Public Overloads Function ToString(ByVal ValName As String, ByVal AsText As Boolean) As String
    If Me._IsValid Then
      ValName = (String.Empty & ValName).Trim
      If ValName.Length > 0 Then
        If ValName.EndsWith(":") Then
          ValName &= " "
        Else
          ValName &= ": "
        End If
        If AsText Then
          Return ValName & Me.Value.ToString
        Else
          If Me.Value Then
            Return ValName & "1"
          Else
            Return ValName & "0"
          End If
        End If
      Else
        'No name
        If AsText Then
          Return Value.ToString()
        Else
          If Me.Value Then
            Return ("1")
          Else
            Return ("0")
          End If
        End If
      End If
    End If

    Return String.Empty
  End Function

#End Region

End Structure
