<Serializable()> _
Public Structure QuavitoTimeSpan
    Implements IQuavitoTexDecoding


    ''' <summary>
    ''' Value type holding a start and an end QuavitoDate. A default instance has both halves at
    ''' Date.MinValue and is invalid.
    ''' </summary>
    Private _StartVal As QuavitoDate
    Private _EndVal As QuavitoDate
    Private _IsValid As Boolean


    ''' <summary>
    ''' Sets the datestorage mode both for the start and endvalue.
    ''' </summary>
    ''' <param name="Mode">Datestorage mode.</param>
    ''' <remarks></remarks>
    Public Sub SetMode(ByVal Mode As QuavitoDate.StrgMode)
        ' Changes only the output layout of both halves; their values and valid states stay as
        ' they are.
        _StartVal.InternalMode = Mode
        _EndVal.InternalMode = Mode
    End Sub

    ''' <summary>
    ''' Gets or sets the start value of the string.
    ''' </summary>
    ''' <value>Date</value>
    ''' <returns>StartDate</returns>
    ''' <remarks></remarks>
    Public Property StartVal() As Date
        Get
            Return _StartVal.Value
        End Get
        Set(value As Date)
            ' The end half takes the start half's mode so both halves are written in the same
            ' layout. A start dated 1900-01-01 turns both into TimeOnly. The span is marked valid
            ' even if the end was never set.
            _StartVal.Value = value
            _EndVal.InternalMode = _StartVal.Mode
            _IsValid = True
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the end value of the string.
    ''' </summary>
    ''' <value>Date</value>
    ''' <returns>EndDate</returns>
    ''' <remarks></remarks>
    Public Property EndVal() As Date
        Get
            Return _EndVal.Value
        End Get
        Set(value As Date)
            ' Mirror of StartVal: here the start half takes the end half's mode.
            _EndVal.Value = value
            _StartVal.InternalMode = _EndVal.Mode
            _IsValid = True
        End Set
    End Property

#Region "Interface - IQuavitoTexDecoding"

    ''' <summary>
    ''' Converts a string of start and end dates to 
    ''' an instance of this struct.
    ''' Accepted dateformats are "yyyyMMddHHmmss" or "yyyyMMdd" or "HHmmss" <br/>
    ''' examples: <br/>
    ''' " 20090719123500 20090719155640 " <br/>
    ''' " 20090719123500 155640 " <br/>
    ''' " 20090719 20090921 " <br/>
    ''' </summary>
    ''' <param name="Data">Timespan string.</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks></remarks>
    Public Function FromDataString(ByVal Data As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString
        ' The error text goes to a temporary and is dropped.
        Return FromDataString(Data, "")
    End Function

    ''' <summary>
    ''' Converts a string of start and end dates to 
    ''' an instance of this struct.
    ''' Accepted dateformats are "yyyyMMddHHmmss" or "yyyyMMdd" or "HHmmss" <br/>
    ''' examples: <br/>
    ''' " 20090719123500 20090719155640 " <br/>
    ''' " 20090719123500 155640 " <br/>
    ''' " 20090719 20090921 " <br/>
    ''' </summary>
    ''' <param name="Data">Timespan string.</param>
    ''' <param name="Infos">Decoding errorinfo.</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks></remarks>
    Public Function FromDataString(ByVal Data As String, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString

        Dim a_Ok As Boolean = True
        ' Infos is cleared here, whereas the other decoders in this library append to it.
        Infos = String.Empty

        Try
            ' Splitting on a single space means two adjacent spaces give an empty item and fail
            ' the count check: "20090719  20090921" has three items. Nothing or blank input gives
            ' one empty item.
            Data = (String.Empty & Data).Trim
            Dim f() As String = Data.Split(" ".ToCharArray)

            If f.Length <> 2 Then
                Infos &= "QuavitoTEXtimespan - decoding: Number of items not equal to two (itemcount: " & f.Length.ToString & ")" & vbNewLine
                a_Ok = False
                _IsValid = False
            Else
                Dim l_LastInfo As String = String.Empty
                ' The start is decoded first; if it fails, the end half is not touched. On any
                ' failure the span is invalid, even if one half was already overwritten.
                If _StartVal.FromDataString(f(0), l_LastInfo) Then
                    If _EndVal.FromDataString(f(1), l_LastInfo) Then
                        _IsValid = True
                        a_Ok = True
                    Else
                        If Not String.IsNullOrEmpty(l_LastInfo) Then
                            Infos &= "QuavitoTEXtimespan - decoding: Can't decode enddate (info enddate: " & l_LastInfo & ")" & vbNewLine
                        Else
                            Infos &= "QuavitoTEXtimespan - decoding: Decoding enddate failed (not detailed info)" & vbNewLine
                        End If
                        a_Ok = False
                        _IsValid = False
                    End If
                Else
                    If Not String.IsNullOrEmpty(l_LastInfo) Then
                        Infos &= "QuavitoTEXtimespan - decoding: Can't decode startdate (info startdate: " & l_LastInfo & ")" & vbNewLine
                    Else
                        Infos &= "QuavitoTEXtimespan - decoding: Decoding startdate failed (not detailed info)" & vbNewLine
                    End If
                    a_Ok = False
                    _IsValid = False
                End If
            End If
        Catch ex As Exception
            Infos &= "QuavitoTEXtimespan - decoding ERROR -> " & ex.Message & vbNewLine
            _IsValid = False
            a_Ok = False
        End Try

        Return a_Ok
    End Function


    ''' <summary>
    ''' Check values against min. / max. range. (Value only)
    ''' </summary>
    ''' <param name="StartVal">Minimum (lower start value)</param>
    ''' <param name="EndVal">Maximum (higher end value)</param>
    ''' <param name="Infos">Error info.</param>
    ''' <returns>True on success / false on error (out of range)</returns>
    ''' <remarks></remarks>
    Public Function CheckRange(ByVal StartVal As Object, ByVal EndVal As Object, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.CheckRange
        Dim a_Ok As Boolean = True

        Try
            ' Same defaults as QuavitoDate: the lower bound is 1900-01-01 when StartVal is
            ' Nothing, and there is no upper bound when EndVal is Nothing.
            Dim ValStart As Date = New DateTime(1900, 1, 1)
            Dim ValEnd As Date = Date.MaxValue

            If Not StartVal Is Nothing Then ValStart = CDate(StartVal)
            If Not EndVal Is Nothing Then ValEnd = CDate(EndVal)

            '--- check value ---
            If _StartVal.Value < ValStart Or _StartVal.Value > ValEnd Then
                _IsValid = False
                Infos &= "QuavitoTEXTimeSpan - Checkrange -> Startvalue out of range (" & ValStart.ToString & " up to " & ValEnd.ToString & ")"
                a_Ok = False
            End If
            If _EndVal.Value < ValStart Or _EndVal.Value > ValEnd Then
                _IsValid = False
                Infos &= "QuavitoTEXTimeSpan - Checkrange -> Endvalue out of range (" & ValStart.ToString & " up to " & ValEnd.ToString & ")"
                a_Ok = False
            End If
        Catch ex As Exception
            _IsValid = False
            a_Ok = False
            Infos &= "QuavitoTEXTimeSpan - Checkrange ERROR -> " & ex.Message & vbNewLine
        End Try

        Return a_Ok
    End Function

    ''' <summary>
    ''' Converts a QuavitoTimeSpan back to a string type.
    ''' </summary>
    ''' <returns>String type or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString() As String Implements Common.TimTlv.IQuavitoTexDecoding.ToDataString
        Return ToDataString(False)
    End Function

    ''' <summary>
    ''' Converts a QuavitoTimeSpan back to a string type.
    ''' </summary>
    ''' <param name="IsOk">True: no error / False: on error.</param>
    ''' <returns>String type or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString(ByRef IsOk As Boolean) As String Implements Common.TimTlv.IQuavitoTexDecoding.ToDataString
        Try
            IsOk = True
            If Not _IsValid Then Return String.Empty
            ' Swaps the stored halves when start is later than end, so writing changes this
            ' instance. Start 20090921 with end 20090719 gives "20090719 20090921".
            CheckDates()
            ' Each half is written in its own stored mode. The end is appended only when the start
            ' succeeds, and any failure returns an empty string.
            Dim l_Str As String = _StartVal.ToDataString(IsOk)

            If IsOk Then
                l_Str &= " " & _EndVal.ToDataString(IsOk)
                If Not IsOk Then l_Str = String.Empty
            End If

            Return l_Str
        Catch ex As Exception
            _IsValid = False
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Gets or sets the valid state for date/time value.
    ''' </summary>
    ''' <value>True: valid / False: invalid.</value>
    ''' <returns>Valid state.</returns>
    ''' <remarks></remarks>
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
    ''' as default representation yyyy-MM-dd HH:mm:ss -> yyyy-MM-dd HH:mm:ss.
    ''' Empty string is returned when the provided value 
    ''' is invalid.
    ''' </summary>
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        If _IsValid Then
            ' ToString also reorders the stored halves before output.
            CheckDates()
            Return _StartVal.ToString & " " & _EndVal.ToString
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns a string from the actual date/time value using
    ''' the given format or empty string when the value is
    ''' invalid.
    ''' </summary>
    ''' <param name="Format">
    ''' See 'Custom date and time formats' and
    ''' 'Standard date and time formats' enumerations.
    ''' </param>
    ''' <returns>String values or emtpy on error. <br/>
    ''' Example 1 = "2009-11-21 11:50:00"</returns>
    ''' <remarks>
    ''' See 'Custom date and time formats' and various 
    ''' standard date and time formats.
    ''' </remarks>
    Public Overloads Function ToString(ByVal Format As String) As String
        If _IsValid Then
            ' This overload does not reorder, so the halves appear in stored order.
            Return _StartVal.ToString(Format) & " -> " & _EndVal.ToString(Format)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns a string from the actual date/time value using
    ''' the given format or empty string when the value is
    ''' invalid. Inserts the ValName at the front of the string
    ''' after trimming. An optional ":" is automatically added
    ''' with a space before the value string.
    ''' </summary>
    ''' <param name="ValName">Add name
    ''' An optional ":" is automatically added
    ''' with a space before the list.
    ''' </param>
    ''' <param name="Format">
    ''' See 'Custom date and time formats' and
    ''' 'Standard date and time formats' enumerations.
    ''' </param>
    ''' <returns>String values with names or
    ''' emtpy on error. <br/>
    ''' Example 1 = "Zusatz 1: 2009-11-21 11:50:00"</returns>
    ''' <remarks>
    ''' See 'Custom date and time formats' and various 
    ''' standard date and time formats.
    ''' </remarks>
    Public Overloads Function ToString(ByVal ValName As String, ByVal Format As String) As String
        If _IsValid Then
            ValName = (String.Empty & ValName).Trim
            If ValName.Length > 0 Then
                If ValName.EndsWith(":") Then
                    Return ValName & " " & _StartVal.ToString(Format) & " -> " & _EndVal.ToString(Format)
                Else
                    Return ValName & ": " & _StartVal.ToString(Format) & " -> " & _EndVal.ToString(Format)
                End If
            Else
                Return _StartVal.ToString(Format) & " -> " & _EndVal.ToString(Format)
            End If
        Else
            Return String.Empty
        End If
    End Function


    ''' <summary>
    ''' Sets the internal data and valid state to
    ''' the source value data and valid state.
    ''' </summary>
    ''' <param name="Source">Source (QuavitoTexTimeSpan)</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Source As QuavitoTimeSpan)
        ' Copies through the data string, so the result is ordered with start before end and holds
        ' only what the string layout keeps. Source is a copy, so reordering it leaves the
        ' caller's value unchanged. An invalid source changes nothing.
        If Source.IsValid Then FromDataString(Source.ToDataString)
    End Sub


    ''' <summary>
    ''' Check for correct start / endate sequence and swap
    ''' data when necessary.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckDates()
        ' Strictly greater, so equal values stay in place. The whole QuavitoDate moves, including
        ' its mode and valid flag.
        If _StartVal.Value > _EndVal.Value Then
            Dim Tmp As QuavitoDate = _StartVal
            _StartVal = _EndVal
            _EndVal = Tmp
        End If
    End Sub
End Structure
