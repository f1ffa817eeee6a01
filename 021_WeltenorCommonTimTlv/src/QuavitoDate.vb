Imports System.Xml.Serialization

<Serializable()> _
Partial Public Structure QuavitoDate
    Implements IQuavitoTexDecoding


    ''' <summary>
    ''' A value type: assignments copy it. A default instance holds Date.MinValue, mode DateAndTime
    ''' and IsValid False.
    ''' </summary>
    Private _Value As Date
    Private _Mode As StrgMode
    Private _IsValid As Boolean


    ''' <summary>
    ''' Chooses the data-string layout. For 2009-07-19 12:35:00, DateAndTime gives "20090719123500",
    ''' DateOnly gives "20090719" and TimeOnly gives "123500".
    ''' </summary>
    Public Enum StrgMode
        DateAndTime = 0
        DateOnly = 1
        TimeOnly = 2
    End Enum

    ''' <summary>
    ''' Gets Or sets the date / time value of the Weltenor custom value.
    ''' </summary>
    ''' <value>Date / Time VALUE.</value>
    ''' <returns>Value (Date/Time)</returns>
    ''' <remarks></remarks>
    Public Property Value As Date
        Get
            Return _Value
        End Get
        Set(value As Date)
            ' Any assignment marks the value valid, with no range check. A date part of 1900-01-01
            ' switches the mode to TimeOnly; any other date keeps the mode that was already set.
            _Value = value

            '--- check if time-only ---
            If _Value.Date = New DateTime(1900, 1, 1) Then _Mode = StrgMode.TimeOnly
            _IsValid = True
        End Set
    End Property

    ''' <summary>
    ''' Gets the storage mode of the date value.
    ''' </summary>
    ''' <value>DateAndTime / DateOnly / TimeOnly</value>
    ''' <returns>Mode</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Mode As StrgMode
        Get
            Return _Mode
        End Get
    End Property

    ''' <summary>
    ''' Gets the storage mode of the date value.
    ''' </summary>
    ''' <value>DateAndTime / DateOnly / TimeOnly</value>
    ''' <returns>Mode</returns>
    ''' <remarks></remarks>
    Friend Property InternalMode As StrgMode
        Get
            Return _Mode
        End Get
        Set(value As StrgMode)
            _Mode = value
        End Set
    End Property

#Region "Interface - IQuavitoTexDecoding"

    ''' <summary>
    ''' Generates a string of this QuavitoTexDate type or
    ''' an empty string if an error occured.
    ''' </summary>
    ''' <returns>Stringcontent or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString() As String Implements Common.TimTlv.IQuavitoTexDecoding.ToDataString
        Return ToDataString(_Mode, False)
    End Function

    ''' <summary>
    ''' Generates a string of this QuavitoTexDate type or
    ''' an empty string depending on internal valid state
    ''' and error situation.
    ''' </summary>
    ''' <param name="IsOk">True: no error / False: on error.</param>
    ''' <returns>Stringcontent or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString(ByRef IsOk As Boolean) As String Implements Common.TimTlv.IQuavitoTexDecoding.ToDataString
        Return ToDataString(_Mode, IsOk)
    End Function

    ''' <summary>
    ''' Generates a string of this QuavitoTexDate type using 
    ''' the given storage mode or an empty string if an error occured.
    ''' </summary>
    ''' <param name="Mode">DateAndTime / DateOnly / TimeOnly</param>
    ''' <returns>Stringcontent or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString(ByVal Mode As StrgMode) As String
        ' The outcome flag goes to a temporary and is dropped, so a failure shows only as an empty
        ' string.
        Return ToDataString(Mode, False)
    End Function

    ''' <summary>
    ''' Generates a string of this QuavitoTexDate type using 
    ''' the given storage mode depending on internal valid 
    ''' state and error situation.
    ''' </summary>
    ''' <param name="Mode">DateAndTime / DateOnly / TimeOnly</param>
    ''' <param name="IsOk">True: no error / False: on error.</param>
    ''' <returns>Stringcontent or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString(ByVal Mode As StrgMode, ByRef IsOk As Boolean) As String
        Try
            IsOk = True
            ' The given mode is stored, so later calls without a mode keep using it, even after an
            ' empty result.
            _Mode = Mode

            If Not _IsValid Then Return String.Empty

            Select Case Mode

                Case StrgMode.DateAndTime
                    ' HH is the 24-hour clock, so 15:56:40 is written as 155640.
                    Return _Value.ToString("yyyyMMddHHmmss")

                Case StrgMode.DateOnly
                    Return _Value.ToString("yyyyMMdd")

                Case StrgMode.TimeOnly
                    Return _Value.ToString("HHmmss")

                Case Else
                    ' A mode outside the enum returns an empty string while IsOk stays True.
                    Return String.Empty

            End Select
        Catch ex As Exception
            _IsValid = False
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Makes a QuavitoTexDate type from the given input string.
    ''' </summary>
    ''' <param name="Data">Date and or time string.</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks>
    ''' Accepted formats: <br/>
    ''' yyyyMMdd <br/>
    ''' HHmmss <br/>
    ''' yyyyMMddHHmmss <br/>
    ''' Invalidates the valid flag on errors.
    ''' </remarks>
    Public Function FromDataString(ByVal Data As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString
        ' The error text goes to a temporary and is dropped.
        Return FromDataString(Data, "")
    End Function


    ''' <summary>
    ''' Check value against min. / max. range. (Value only)
    ''' </summary>
    ''' <param name="StartVal">Minimum (lower start value)</param>
    ''' <param name="EndVal">Maximum (higher end value)</param>
    ''' <param name="Infos"></param>
    ''' <returns>True on success / false on error (out of range)</returns>
    ''' <remarks></remarks>
    Public Function CheckRange(ByVal StartVal As Object, ByVal EndVal As Object, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.CheckRange
        Dim a_Ok As Boolean = True

        Try
            ' Without a lower bound the minimum is 1900-01-01, not Date.MinValue, so a default
            ' instance fails this check. Without an upper bound there is no maximum.
            Dim ValStart As Date = New DateTime(1900, 1, 1)
            Dim ValEnd As Date = Date.MaxValue

            ' CDate throws for values it cannot convert; the Catch then marks the value invalid.
            If Not StartVal Is Nothing Then ValStart = CDate(StartVal)
            If Not EndVal Is Nothing Then ValEnd = CDate(EndVal)

            '--- check value ---
            If _Value < ValStart Or _Value > ValEnd Then
                ' Both bounds are inclusive, so a value equal to either one passes.
                _IsValid = False
                Infos &= "QuavitoTEXdate - Checkrange -> Value out of range (" & ValStart.ToString & " up to " & ValEnd.ToString & ")"
                a_Ok = False
            End If
        Catch ex As Exception
            _IsValid = False
            a_Ok = False
            Infos &= "QuavitoTEXdate - Checkrange ERROR -> " & ex.Message & vbNewLine
        End Try

        Return a_Ok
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
    ''' Sets the internal data and valid state to
    ''' the source value data and valid state.
    ''' </summary>
    ''' <param name="Source">Source (QuavitoTexDate)</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Source As QuavitoDate)
        ' An invalid source leaves this instance unchanged. Mode is copied after Value because the
        ' Value setter may force TimeOnly, and the source mode must win.
        If Source.IsValid Then
            Me.Value = Source.Value
            Me.InternalMode = Source.InternalMode
        End If
    End Sub


    ''' <summary>
    ''' Returns a string from the actual date/time value 
    ''' as default representation yyyy-MM-dd HH:mm:ss.
    ''' Empty string is returned when the provided value 
    ''' is invalid.
    ''' </summary>
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        If _IsValid Then
            ' Uses the current culture's general date/time pattern, not the data-string layout,
            ' and ignores Mode.
            Return Value.ToString()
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
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks>
    ''' See 'Custom date and time formats' and various 
    ''' standard date and time formats.
    ''' </remarks>
    Public Overloads Function ToString(ByVal Format As String) As String
        If _IsValid Then
            Return Value.ToString(Format)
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
    ''' <returns>String value or emtpy on error.</returns>
    ''' <remarks>
    ''' See 'Custom date and time formats' and various 
    ''' standard date and time formats.
    ''' </remarks>
    Public Overloads Function ToString(ByVal ValName As String, ByVal Format As String) As String
        If _IsValid Then
            ' Concatenating with String.Empty turns Nothing into "", so a missing name gives the
            ' bare value.
            ValName = (String.Empty & ValName).Trim
            If ValName.Length > 0 Then
                ' A name ending in ":" gets only a space, so "Start" and "Start:" both give
                ' "Start: ...".
                If ValName.EndsWith(":") Then
                    Return ValName & " " & Value.ToString(Format)
                Else
                    Return ValName & ": " & Value.ToString(Format)
                End If
            Else
                Return Value.ToString(Format)
            End If
        Else
            Return String.Empty
        End If
    End Function


End Structure
