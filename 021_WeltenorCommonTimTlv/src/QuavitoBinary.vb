Imports System.Text

<Serializable()> _
Public Structure QuavitoBinary
    Implements IQuavitoTexDecoding


    ''' <summary>
    ''' Value type wrapping a MemoryStream reference. Copying the structure copies the reference, so
    ''' copies share one stream. A default instance has no stream and is invalid.
    ''' </summary>
    Private _Value As IO.MemoryStream
    Private _IsValid As Boolean


    Public Property Value() As Byte()
        Get
            Try
                ' No stream reads as an empty array, never Nothing.
                If _Value Is Nothing Then Return New Byte() {}
                ' ToArray returns a new array, so changing the result does not change the stored
                ' bytes.
                Return _Value.ToArray
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Get
        Set(value As Byte())
            Try
                ' The old stream is disposed before a new one is made. Nothing marks the value
                ' invalid, but a zero-length array is valid.
                If Not _Value Is Nothing Then
                    _Value.Close()
                    _Value.Dispose()
                End If
                If Not value Is Nothing Then
                    ' The stream wraps the given array; the bytes are not copied here.
                    _Value = New IO.MemoryStream(value)
                    _IsValid = True
                Else
                    _IsValid = False
                End If
            Catch ex As Exception
                _IsValid = False
                _Value = Nothing
            End Try
        End Set
    End Property

    Public Function GetTextValue() As String
        Try
            If Not _Value Is Nothing Then
                Dim utf8 As New UTF8Encoding()
                ' A UTF8Encoding created this way does not throw on invalid bytes; they decode as
                ' replacement characters.
                Return utf8.GetString(_Value.ToArray)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function SetTextValue(ByVal Text As String) As Boolean
        Dim l_Ok As Boolean
        Try
            l_Ok = True
            ' Nothing becomes "", which gives a valid zero-length value.
            Text = String.Empty & Text
            Value = (New UTF8Encoding).GetBytes(Text)
            _IsValid = True
        Catch ex As Exception
            l_Ok = False
        End Try
        Return l_Ok
    End Function

#Region "Interface - IQuavitoTexDecoding"

    ''' <summary>
    ''' Converts a string type to a byte type.
    ''' </summary>
    ''' <returns>String type or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString() As String Implements Common.TimTlv.IQuavitoTexDecoding.ToDataString
        ' The outcome flag goes to a temporary and is dropped.
        Return ToDataString(False)
    End Function

    ''' <summary>
    ''' Converts a string type to a byte type.
    ''' </summary>
    ''' <param name="IsOk">True: no error / False: on error.</param>
    ''' <returns>String type or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString(ByRef IsOk As Boolean) As String Implements Common.TimTlv.IQuavitoTexDecoding.ToDataString
        Try
            IsOk = True
            ' No stream gives an empty string with IsOk True, the same text as a zero-length
            ' value.
            If _Value Is Nothing Then Return String.Empty
            ' Written as one line without breaks; the bytes 72 105 give "SGk=".
            Return Convert.ToBase64String(_Value.ToArray)
        Catch ex As Exception
            _IsValid = False
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Converts a string back into a byte type.
    ''' </summary>
    ''' <param name="Data">Binary value as Base64String.</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks></remarks>
    Public Function FromDataString(ByVal Data As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString
        Return FromDataString(Data, "")
    End Function

    ''' <summary>
    ''' Converts a string back into a byte type.
    ''' </summary>
    ''' <param name="Data">Binary value as Base64String.</param>
    ''' <param name="Infos">Decoding errorinfo.</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks></remarks>
    Public Function FromDataString(ByVal Data As String, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString
        Dim a_Ok As Boolean
        Try
            a_Ok = True
            ' Concatenating with String.Empty means Nothing input becomes "", which decodes to a
            ' zero-length value. Malformed Base64 throws before Value is set, so the stored bytes
            ' stay as they were.
            Data = (String.Empty & Data).Trim
            Value = Convert.FromBase64String(Data)
        Catch ex As Exception
            ' Appends to Infos instead of replacing it.
            Infos &= "QuavitoTEXbinary - decoding ERROR -> " & ex.Message & vbNewLine
            a_Ok = False
        End Try
        Return a_Ok
    End Function

    ''' <summary>
    ''' Check values against min. / max. range. (Data length only)
    ''' </summary>
    ''' <param name="StartVal">Minimum (lower start value)</param>
    ''' <param name="EndVal">Maximum (higher end value)</param>
    ''' <param name="Infos">Error info.</param>
    ''' <returns>True on success / false on error (out of range)</returns>
    ''' <remarks></remarks>
    Public Function CheckRange(ByVal StartVal As Object, ByVal EndVal As Object, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.CheckRange
        Dim a_Ok As Boolean = True

        Try
            Dim ValStart As Integer = 0
            Dim ValEnd As Integer = Integer.MaxValue

            ' Bounds are byte counts and both are inclusive. The defaults allow any length.
            If Not StartVal Is Nothing Then ValStart = CInt(StartVal)
            If Not EndVal Is Nothing Then ValEnd = CInt(EndVal)

            '--- check value ---
            If _Value Is Nothing Then
                ' With no stream only the lower bound matters, so the default minimum of 0 lets an
                ' unset value pass.
                If ValStart > 0 Then
                    _IsValid = False
                    Infos &= "QuavitoTEXbinary - Checkrange -> Emptydata not allowed (required length: " & ValStart.ToString("#,##0") & " up to " & ValEnd.ToString("#,##0") & ")"
                    a_Ok = False
                End If
            Else
                ' A 10-byte value with bounds 16 and 32 fails here.
                If _Value.Length < ValStart Or _Value.Length > ValEnd Then
                    _IsValid = False
                    Infos &= "QuavitoTEXnumeric - Checkrange -> Datalength out of range (allowed length: " & ValStart.ToString("#,##0") & " up to " & ValEnd.ToString("#,##0") & ")"
                    a_Ok = False
                End If
            End If
        Catch ex As Exception
            _IsValid = False
            a_Ok = False
            Infos &= "QuavitoTEXbinary - Checkrange ERROR -> " & ex.Message & vbNewLine
        End Try

        Return a_Ok
    End Function

    Public Property IsValid() As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.IsValid
        Get
            Return _IsValid
        End Get
        Set(value As Boolean)
            _IsValid = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Returns a string from the actual date/time value 
    ''' as default representation in base 64 string.
    ''' Empty string is returned when the provided value 
    ''' is invalid.
    ''' </summary>
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        If _IsValid Then
            Return Convert.ToBase64String(Me.Value)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns a string from the actual data stream value 
    ''' as default representation in base 64 string or
    ''' as readable normal string. The value string is trimmed.
    ''' Empty string is returned when the provided value 
    ''' is invalid.
    ''' </summary>
    ''' <param name="AsBinary">True: Base64String 
    ''' false: readable string.</param>
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks></remarks>
    Public Overloads Function ToString(ByVal AsBinary As Boolean) As String
        Return ToString("", AsBinary, False)
    End Function
    ''' <summary>
    ''' Returns a string from the actual data stream value 
    ''' as default representation in base 64 string or
    ''' as readable normal string. The value string is trimmed.
    ''' Empty string is returned when the provided value 
    ''' is invalid.
    ''' </summary>
    ''' <param name="AsBinary">True: Base64String 
    ''' false: readable string.</param>
    ''' <param name="WithBreaks">With line breaks each 76 characters.</param>
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks></remarks>
    Public Overloads Function ToString(ByVal AsBinary As Boolean, ByVal WithBreaks As Boolean) As String
        Return ToString("", AsBinary, WithBreaks)
    End Function

    ''' <summary>
    ''' Returns a string from the actual data stream value 
    ''' as default representation in base 64 string or
    ''' as readable normal string. The value string is trimmed.
    ''' The ValName is correctly added with a : if required
    ''' before returning this string. Empty string is 
    ''' returned when the provided value is invalid.
    ''' </summary>
    ''' <param name="ValName">Value name.
    ''' An optional ":" is automatically added
    ''' with a space before the list.
    ''' </param>
    ''' <param name="AsBinary">True: Base64String 
    ''' false: readable string.</param>
    ''' <param name="WithBreaks">With line breaks each 76 characters.</param>
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks></remarks>
    Public Overloads Function ToString(ByVal ValName As String, _
                             ByVal AsBinary As Boolean, _
                             ByVal WithBreaks As Boolean) As String
        If _IsValid Then
            ValName = (String.Empty & ValName).Trim
            If ValName.Length > 0 Then
                If ValName.EndsWith(":") Then
                    ValName &= " "
                Else
                    ValName &= ": "
                End If
                If AsBinary Then
                    If WithBreaks Then
                        ' InsertLineBreaks wraps every 76 characters. The named form then starts
                        ' the Base64 text on a new line after the name.
                        Return ValName & vbNewLine & Convert.ToBase64String(Me.Value, Base64FormattingOptions.InsertLineBreaks)
                    Else
                        Return ValName & Convert.ToBase64String(Me.Value, Base64FormattingOptions.None)
                    End If
                Else
                    ' Text mode decodes the bytes as UTF-8.
                    Return ValName & Me.GetTextValue
                End If
            Else
                If AsBinary Then
                    If WithBreaks Then
                        Return Convert.ToBase64String(Me.Value, Base64FormattingOptions.InsertLineBreaks)
                    Else
                        Return Convert.ToBase64String(Me.Value, Base64FormattingOptions.None)
                    End If
                Else
                    Return Me.GetTextValue
                End If
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Sets the internal data and valid state to
    ''' the source value data and valid state.
    ''' </summary>
    ''' <param name="Source">Source (QuavitoTexBinary)</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Source As QuavitoBinary)
        ' Going through Base64 gives this instance its own new stream, so it no longer shares one
        ' with the source. An invalid source changes nothing.
        If Source.IsValid Then FromDataString(Source.ToDataString)
    End Sub

End Structure
