' Wraps a Decimal with a validity flag for numeric fields and also exposes it through Int32 and
' Int64 views. Parsing and the wire text use the invariant culture, so the decimal separator there
' is a point, while the formatted ToString overloads use the current culture. CheckRange chooses
' Decimal, Int32 or Int64 bounds from the runtime type of StartVal and clears the flag when the
' value falls outside them. The Value, Int32Val and Int64Val setters and a successful parse set
' the flag; a failed parse or range check clears it.
Imports System.Globalization

<Serializable> _
Public Structure TmxNumeric
  Implements ITmxTexDecoding

  ''' <summary>
  ''' Reading truncates any fraction toward zero, so 12.9 gives 12. It throws OverflowException when
  ''' the Decimal lies outside the Int32 range.
  ''' </summary>
  Public Property Int32Val() As Integer
    Get
      Return Decimal.ToInt32(Me._Value)
    End Get
    Set(ByVal value As Integer)
      Me._Value = value
      Me._IsValid = True
    End Set
  End Property

  ''' <summary>
  ''' Reading truncates toward zero like Int32Val and throws OverflowException outside the Int64
  ''' range.
  ''' </summary>
  Public Property Int64Val() As Int64
    Get
      Return Decimal.ToInt64(Me._Value)
    End Get
    Set(ByVal value As Int64)
      Me._Value = value
      Me._IsValid = True
    End Set
  End Property

  Private _Value As Decimal
  Public Property Value() As Decimal
    Get
      Return Me._Value
    End Get
    Set(ByVal value As Decimal)
      Me._Value = value
      Me._IsValid = True
    End Set
  End Property

  Public Function ToDataString() As String Implements ITmxTexDecoding.ToDataString
    Return Me.ToDataString(False)
  End Function

  ''' <summary>
  ''' Decimal keeps its scale, so 12.50 is written as "12.50", with no group separators.
  ''' </summary>
  Public Function ToDataString(ByRef IsOk As Boolean) As String Implements ITmxTexDecoding.ToDataString
    Dim retVal As String
    Try
      IsOk = True
      retVal = Me._Value.ToString(CultureInfo.InvariantCulture)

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
  ''' Only an optional leading sign, a decimal point and surrounding white space are allowed, with
  ''' no thousands separators or exponent: "-12.5" parses, but "1,000" and "1e3" fail. On failure
  ''' TryParse resets the stored value to 0, and the flag becomes false.
  ''' </summary>
  Public Function FromDataString(Data As String, ByRef Infos As String) As Boolean Implements ITmxTexDecoding.FromDataString
    Dim retVal As Boolean
    Try
      Infos = String.Empty
      retVal = True
      Data = (String.Empty & Data).Trim

      retVal = Decimal.TryParse(Data, NumberStyles.AllowLeadingSign _
                                          Or NumberStyles.AllowDecimalPoint _
                                          Or NumberStyles.AllowLeadingWhite _
                                          Or NumberStyles.AllowTrailingWhite, _
                                CultureInfo.InvariantCulture, _
                                Me._Value)

      Me._IsValid = retVal
    Catch ex As Exception
      Infos &= "TmxTEXNumeric - decoding ERROR -> " & ex.Message & vbCrLf
      _IsValid = False
      retVal = False
    End Try
    Return retVal
  End Function

  Public Function CheckRange(StartVal As Object, EndVal As Object, ByRef Infos As String) As Boolean Implements ITmxTexDecoding.CheckRange
    Dim retVal As Boolean = True
    Dim d0 As Decimal
    Dim d1 As Decimal
    Dim i0 As Integer
    Dim i1 As Integer
    Dim l0 As Int64
    Dim l1 As Int64

    Try
      ' Select Case True runs the first branch whose test holds, so the boxed type of StartVal
      ' decides the comparison. A Nothing StartVal, or another type such as Double, matches no
      ' branch, and the check returns True.
      Select Case True

        Case TypeOf (StartVal) Is Decimal
          ' A missing EndVal leaves the upper bound at the type's maximum. Both bounds are
          ' inclusive.
          d0 = Nothing
          d1 = Decimal.MaxValue
          If StartVal IsNot Nothing Then
            d0 = CDec(StartVal)
          End If
          If EndVal IsNot Nothing Then
            d1 = CDec(EndVal)
          End If

          If Not ((Me._Value >= d0) And (Me._Value <= d1)) Then
            Me._IsValid = False
            Infos &= "TmxTEXnumeric - Checkrange -> Value out of range (" & d0.ToString("#,##0") & " up to " & d1.ToString("#,##0") & ")"
            Return False
          End If

        ' Integer bounds are compared against the truncated Int32Val. With StartVal 1 and EndVal
        ' 10, a value of 10.7 passes as 10, while 12 fails and Infos gets "(1 up to 10)". A value
        ' beyond the Int32 range makes Int32Val throw, and the catch marks the instance invalid.
        Case TypeOf (StartVal) Is Integer
          i0 = 0
          i1 = Integer.MaxValue
          If StartVal IsNot Nothing Then
            i0 = CInt(StartVal)
          End If
          If EndVal IsNot Nothing Then
            i1 = CInt(EndVal)
          End If

          If Not ((Me.Int32Val >= i0) And (Me.Int32Val <= i1)) Then
            Me._IsValid = False
            Infos &= "TmxTEXnumeric - Checkrange -> Value out of range (" & i0.ToString("#,##0") & " up to " & i1.ToString("#,##0") & ")"
            Return False
          End If

        Case TypeOf (StartVal) Is Int64
          l0 = 0
          l1 = Int64.MaxValue
          If StartVal IsNot Nothing Then
            l0 = CLng(StartVal)
          End If
          If EndVal IsNot Nothing Then
            l1 = CLng(EndVal)
          End If

          If Not ((Me.Int64Val >= l0) And (Me.Int64Val <= l1)) Then
            Me._IsValid = False
            Infos &= "TmxTEXnumeric - Checkrange -> Value out of range (" & l0.ToString("#,##0") & " up to " & l1.ToString("#,##0") & ")"
            Return False
          End If

      End Select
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
  Public Sub SetData(ByVal Source As TmxNumeric)
    If Source.IsValid Then
      Me.Value = Source.Value
    End If
  End Sub

#Region "ToString()"

  Public Overrides Function ToString() As String
    If Me._IsValid Then
      Return Me.Value.ToString
    End If
    Return String.Empty
  End Function

  ''' <summary>
  ''' Format is applied with the current culture.
  ''' </summary>
  Public Overloads Function ToString(ByVal Format As String) As String
    If Me._IsValid Then
      Return Me.Value.ToString(Format)
    End If

    Return String.Empty
  End Function

  Public Overloads Function ToString(ByVal ValName As String, _
                                     ByVal Format As String, _
                                     Optional ByVal AsMoney As Boolean = False) As String
    If Me._IsValid Then
      ValName = (String.Empty & ValName).Trim
      If ValName.Length > 0 Then
        If ValName.EndsWith(":") Then
          ValName &= " "
        Else
          ValName &= ": "
        End If
      End If
      ' AsMoney treats the value as hundredths: 1250 with format "0.00" gives "12.50", using the
      ' separator of the current culture.
      If AsMoney Then
        Return ValName & (Me.Value / 100).ToString(Format)
      Else
        Return ValName & Me.Value.ToString(Format)
      End If
    End If

    Return String.Empty
  End Function

#End Region

End Structure
