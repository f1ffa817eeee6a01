Imports System.Globalization

Partial Public Structure QuavitoDate

    ''' <summary>
    ''' Makes a QuavitoTexDate type from the given input string.
    ''' </summary>
    ''' <param name="Data">Date and or time string.</param>
    ''' <param name="Infos">Decoding errorinfo.</param>
    ''' <returns>True on success / false on error.</returns>
    ''' <remarks>
    ''' Accepted formats: yyyyMMdd (DateOnly), HHmmss (TimeOnly, date part 1900-01-01),
    ''' yyyyMMddHHmmss (DateAndTime). Invalidates the valid flag on errors.
    ''' </remarks>
    Public Function FromDataString(ByVal Data As String, ByRef Infos As String) As Boolean Implements Common.TimTlv.IQuavitoTexDecoding.FromDataString
        Try
            Data = (String.Empty & Data).Trim
            Dim tMode As StrgMode
            Dim tValue As Date

            Select Case Data.Length
                Case 14
                    tMode = StrgMode.DateAndTime
                    tValue = Date.ParseExact(Data, "yyyyMMddHHmmss", CultureInfo.InvariantCulture)
                Case 8
                    tMode = StrgMode.DateOnly
                    tValue = Date.ParseExact(Data, "yyyyMMdd", CultureInfo.InvariantCulture)
                Case 6
                    tMode = StrgMode.TimeOnly
                    tValue = New DateTime(1900, 1, 1).Add(Date.ParseExact(Data, "HHmmss", CultureInfo.InvariantCulture).TimeOfDay)
                Case Else
                    _IsValid = False
                    Infos &= "QuavitoTEXdate - decoding: unknown format (" & Data & ")" & vbNewLine
                    Return False
            End Select

            _Value = tValue
            _Mode = tMode
            _IsValid = True
            Return True
        Catch ex As Exception
            _IsValid = False
            Infos &= "QuavitoTEXdate - decoding ERROR -> " & ex.Message & vbNewLine
            Return False
        End Try
    End Function

End Structure
