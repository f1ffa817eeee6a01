<Serializable()> _
Public Class QuavitoTariffStages
Implements IQuavitoTexDecoding


    ''' <summary>
    ''' Reference type, unlike the other value types here. The collection maps the stage number, as
    ''' a string key, to its summed meters as an Integer. Output, range check and cloning visit keys
    ''' 1 to 999 only.
    ''' </summary>
    Private _DtaCol As New Collection
    Private _IsValid As Boolean = True
    Private _ExpXml As Boolean = False

#Region "Public interface"

    ''' <summary>
    ''' Clears the stage collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        _DtaCol.Clear()
    End Sub

    ''' <summary>
    ''' Adds a new "stage" meter value to the internal tariffstage
    ''' collection.
    ''' Note: Equal 'Stage' information is added together for
    ''' sumtariffstage value.
    ''' </summary>
    ''' <param name="StageNr">Stage number.</param>
    ''' <param name="Meter">Meters (distance).</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks></remarks>
    Public Function AddStage(ByVal StageNr As Integer, _
                             ByVal Meter As Integer) As Boolean
        Dim l_Ok As Boolean
        Try
            ' Stage numbers below 1 return False with no change. Meters are not checked, so zero
            ' and negative values are stored and summed.
            l_Ok = True

            '--- check stage number ---
            If StageNr < 1 Then Return False

            '--- add or change value ---
            Dim a_Nr As String = StageNr.ToString

            ' A repeated stage adds to the stored total: AddStage(2, 150) then AddStage(2, 300)
            ' leaves 450. Collection items cannot be replaced in place, hence the Remove and Add.
            ' The sum is formed before Remove, so an Integer overflow throws while the old entry
            ' is still present, and the call returns False.
            If _DtaCol.Contains(a_Nr) Then
                '--- add value to the other one ---
                Dim a_Met As Integer = CInt(_DtaCol(a_Nr))
                a_Met += Meter
                _DtaCol.Remove(a_Nr)
                _DtaCol.Add(a_Met, a_Nr)
            Else
                '--- create a new entry ---
                _DtaCol.Add(Meter, a_Nr)
            End If

        Catch ex As Exception
            l_Ok = False
        End Try
        Return l_Ok
    End Function

    ''' <summary>
    ''' Removes a stage from the collection (if exists).
    ''' </summary>
    ''' <param name="StageNr">Stage number.</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks></remarks>
    Public Function RemoveState(ByVal StageNr As Integer) As Boolean
        Dim l_Ok As Boolean
        Try
            ' Collection.Remove throws for a missing key, so a stage that does not exist returns
            ' False.
            l_Ok = True

            '--- check stage number ---
            If StageNr < 1 Then Return False

            '--- check if exists ---
            _DtaCol.Remove(StageNr.ToString)

        Catch ex As Exception
            l_Ok = False
        End Try
        Return l_Ok
    End Function

#End Region

#Region "Interface - IQuavitoTexDecoding"

    ''' <summary>
    ''' Not implemented.
    ''' </summary>
    ''' <param name="Data">Not implemented.</param>
    ''' <returns>Not implemented.</returns>
    ''' <remarks></remarks>
    Public Function FromDataString(ByVal Data As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString
        Return FromDataString(Data, "")
    End Function

    ''' <summary>
    ''' Not implemented.
    ''' </summary>
    ''' <param name="Data">Not implemented.</param>
    ''' <param name="Infos">Not implemented.</param>
    ''' <returns>Not implemented.</returns>
    ''' <remarks></remarks>
    Public Function FromDataString(ByVal Data As String, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString
        ' Always fails, so the text forms cannot be read back into stages.
        Infos &= "QuavitoTEXTariffstage - decoding ERROR -> Not implemented in this class" & vbNewLine
        Return False
    End Function

    ''' <summary>
    ''' Check values against min. / max. range.
    ''' </summary>
    ''' <param name="StartVal">Minimum (lower start value)</param>
    ''' <param name="EndVal">Maximum (higher end value)</param>
    ''' <param name="Infos">Error info.</param>
    ''' <returns>True on success / false on error (out of range)</returns>
    ''' <remarks></remarks>
    Public Function CheckRange(ByVal StartVal As Object, ByVal EndVal As Object, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.CheckRange
        Dim a_Ok As Boolean = True

        Try
            ' Bounds apply to each stage's meters and both are inclusive. With no stages the check
            ' passes.
            Dim ValMin As Integer = 0
            Dim ValMax As Integer = Integer.MaxValue

            If Not StartVal Is Nothing Then ValMin = CInt(StartVal)
            If Not EndVal Is Nothing Then ValMax = CInt(EndVal)

            Dim l_Itm As Integer = 0

            For i As Integer = 1 To 999
                If _DtaCol.Contains(i.ToString) Then
                    l_Itm = CInt(_DtaCol(i.ToString))

                    If l_Itm < ValMin Or l_Itm > ValMax Then
                        _IsValid = False
                        Infos &= "QuavitoTEXTarifStage - Checkrange -> Stage " & i.ToString & " out of range (" & ValMin.ToString("#,##0") & " up to " & ValMax.ToString("#,##0") & ")"
                        a_Ok = False
                    End If
                End If
            Next

        Catch ex As Exception
            _IsValid = False
            a_Ok = False
            Infos &= "QuavitoTEXTarifStage - Checkrange ERROR -> " & ex.Message & vbNewLine
        End Try

        Return a_Ok
    End Function
    Public Property IsValid() As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.IsValid
        Get
            ' Valid means the stored flag is set and at least one stage is stored.
            Return _IsValid AndAlso _DtaCol.Count > 0
        End Get
        Set(value As Boolean)
            _IsValid = value
        End Set
    End Property
#End Region

#Region "Internal interface"

    Public Property ExportAsXml As Boolean
        Get
            Return _ExpXml
        End Get
        Set(value As Boolean)
            _ExpXml = value
        End Set
    End Property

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
    ''' <returns>String type or empty on error.</returns>
    ''' <remarks></remarks>
    Public Function ToDataString(ByRef IsOk As Boolean) As String Implements Common.TimTlv.IQuavitoTexDecoding.ToDataString
        Try
            IsOk = True
            Dim a_Str As String = String.Empty

            For i As Integer = 1 To 999
                If _DtaCol.Contains(i.ToString) Then
                    If _ExpXml Then
                        a_Str &= QuavitoTexDataFields.MakeXmlO("TripTariffStage", i) & _
                                 CInt(_DtaCol(i.ToString)).ToString & _
                                 QuavitoTexDataFields.MakeXmlC("TripTariffStage") & vbNewLine
                    Else
                        ' Stage 7 with 1250 gives "TripTariffStage007: 1250".
                        a_Str &= "TripTariffStage" & i.ToString("000") & ": " & CInt(_DtaCol(i.ToString)).ToString & vbNewLine
                    End If
                End If
            Next

            ' Trim removes only CR and LF at the ends. With no stages the result is "" and IsOk
            ' stays True.
            Return a_Str.Trim(vbNewLine.ToCharArray)
        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns a string from the actual date/time value 
    ''' as default representation.
    ''' String returned when the provided value 
    ''' is invalid.
    ''' </summary>
    ''' <returns>String values or emtpy on error.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        If IsValid Then
            Dim a_Str As New System.Text.StringBuilder

            For i As Integer = 1 To 999
                If _DtaCol.Contains(i.ToString) Then
                    ' Stage 7 with 1250 gives "Stage   7 = 1250    ".
                    a_Str.AppendLine("Stage " & i.ToString.PadLeft(3) & " = " & _
                                     CInt(_DtaCol(i.ToString)).ToString.PadRight(8))
                End If
            Next

            Return a_Str.ToString.Trim(vbNewLine.ToCharArray)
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
        If IsValid Then
            Dim a_Str As New System.Text.StringBuilder
            Dim l_Val As Double

            ValName = (String.Empty & ValName).Trim
            If ValName.Length > 0 Then
                If ValName.EndsWith(":") Then
                    ValName &= " "
                Else
                    ValName &= ": "
                End If
                ' The name stands on its own line above the stages.
                a_Str.AppendLine(ValName)
            End If

            For i As Integer = 1 To 999
                If _DtaCol.Contains(i.ToString) Then
                    ' Meters are divided by 100 before formatting, so 1250 with Format "0.00"
                    ' gives "12.50".
                    l_Val = CInt(_DtaCol(i.ToString)) / 100
                    a_Str.AppendLine("Stage " & i.ToString.PadLeft(3) & " = " & _
                                     l_Val.ToString(Format).PadRight(10))
                End If
            Next

            Return a_Str.ToString.Trim(vbNewLine.ToCharArray)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Creates a full clone into new allocated memory.
    ''' </summary>
    ''' <returns>New object without any reference.</returns>
    ''' <remarks></remarks>
    Public Function MyClone() As QuavitoTariffStages

        Try
            Dim l_Clone As New QuavitoTariffStages
            ' The values are Integers, so the clone shares nothing with this collection's items;
            ' it holds the same stages 1 to 999.
            l_Clone._IsValid = _IsValid
            l_Clone._ExpXml = _ExpXml

            For i As Integer = 1 To 999
                If _DtaCol.Contains(i.ToString) Then
                    l_Clone._DtaCol.Add(CInt(_DtaCol(i.ToString)), i.ToString)
                End If
            Next

            Return l_Clone
        Catch ex As Exception
            ' Callers get Nothing on failure, not an empty instance.
            Return Nothing
        End Try
    End Function

#End Region

End Class
