Imports System.Reflection

''' <summary>
''' Class with (again) some small help-functions.
''' </summary>
''' <remarks>
''' 31.08.2013
''' </remarks>
Public Class KsSvrHelpers

#Region "Public Methodes"

    ''' <summary>
    ''' Liefert ein String-Komponente zum anhängen an Datei/en (am ehesten natürlich die Logger-Dateien), gemäß der
    ''' Einstellung im Logger [Helpers: KshsLoggerFileChangeInterv]
    ''' </summary>
    ''' <param name="Interval">Duration of change</param>
    ''' <returns>String for Append/Compare the current FileName</returns>
    Public Shared Function GetNewDateString(ByVal Interval As KshsLoggerFileChangeInterv) As String
        Try
            Dim Nw As DateTime = Now
            Select Case Interval
                Case KshsLoggerFileChangeInterv.Halfyearly
                    ' This case uses Minute \ 30, so the suffix changes every 30 minutes: at 14:40
                    ' it ends in "_14_01jHS". The result is used to build or compare file names,
                    ' so changing a format starts a new file.
                    Return Nw.ToString("yyyy\_MM\_dd\_HH") & "_" & (Nw.Minute \ 30).ToString("00") & "jHS"
                Case KshsLoggerFileChangeInterv.Hourly
                    Return Now.ToString("yyyy\_MM\_dd\_HH") & "j1"
                Case KshsLoggerFileChangeInterv._02Hours
                    ' The number is the slot index, not the starting hour. At 14:00 with _06Hours,
                    ' 14 \ 6 = 2 gives "_02j06". The backslashes in the format make the
                    ' underscores literal.
                    Return Nw.ToString("yyyy\_MM\_dd") & "_" & (Nw.Hour \ 2).ToString("00") & "j02"
                Case KshsLoggerFileChangeInterv._03Hours
                    Return Nw.ToString("yyyy\_MM\_dd") & "_" & (Nw.Hour \ 3).ToString("00") & "j03"
                Case KshsLoggerFileChangeInterv._04Hours
                    Return Nw.ToString("yyyy\_MM\_dd") & "_" & (Nw.Hour \ 4).ToString("00") & "j04"
                Case KshsLoggerFileChangeInterv._06Hours
                    Return Nw.ToString("yyyy\_MM\_dd") & "_" & (Nw.Hour \ 6).ToString("00") & "j06"
                Case KshsLoggerFileChangeInterv._08Hours
                    Return Nw.ToString("yyyy\_MM\_dd") & "_" & (Nw.Hour \ 8).ToString("00") & "j08"
                Case KshsLoggerFileChangeInterv._12Hours
                    Return Nw.ToString("yyyy\_MM\_dd") & "_" & (Nw.Hour \ 12).ToString("00") & "j12"
                Case KshsLoggerFileChangeInterv.Daily
                    Return Now.ToString("yyyy\_MM\_dd") & "jTg"
                Case KshsLoggerFileChangeInterv.QuarterHourly
                    Return Nw.ToString("yyyy\_MM\_dd\_HH") & "_" & (Nw.Minute \ 15).ToString("00") & "jVS"
                Case KshsLoggerFileChangeInterv.None
                    Return String.Empty
                Case Else : Return String.Empty
            End Select
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Shared Function ExceptMsgToLineFormat(ByVal Msg As String) As String
        ' Only messages that contain CR LF are changed; a message with bare LF passes through
        ' unchanged. A Nothing Msg throws here, outside the Try.
        If Msg.Contains(vbCrLf) Then
            Try
                Msg = Msg.Replace(vbCr, String.Empty)
                Dim MsgA As String() = Msg.Split(vbLf.ToCharArray())
                Msg = String.Empty
                For Each Item As String In MsgA
                    Msg &= Item & "<LF>"
                Next
                ' Removes the "<LF>" added after the last part, so "a" CR LF "b" becomes "a<LF>b".
                If Msg.Length > 4 Then
                    Msg = Msg.Substring(0, Msg.Length - 4)
                End If
            Catch ex As Exception
                Msg = "INTERNAL CONDITION-EXCEPTION!"
            End Try
        End If
        Return Msg
    End Function

    ''' <summary>
    ''' Wandelt die Exceptionnachricht so um, dassdiese als Ganzes das Handling übersteht
    ''' </summary>
    ''' <param name="Message">Exceptionnachricht</param>
    Public Shared Function GetErrMsgToLine(ByVal Message As String) As String
        Dim Msg As String = String.Empty
        Try
            Msg = Message.Replace(vbCr, "")
            ' This overload marks breaks as "<CrLf>", while ExceptMsgToLineFormat uses "<LF>".
            ' Anything reading the log must expect the marker of the routine that wrote it. A
            ' Nothing Message ends in the Catch.
            Msg = Msg.Replace(vbLf, "<CrLf>")
        Catch ex As Exception
            Msg = "MESSAGE CONVERSION ERROR! (1)"
        End Try
        Return Msg
    End Function

    ''' <summary>
    ''' Wandelt die Exceptionnachricht so um, dassdiese als Ganzes das Handling übersteht
    ''' </summary>
    Public Shared Function GetErrMsgToLine(ByVal Excpt As Exception) As String
        Dim Msg As String = String.Empty
        If Excpt IsNot Nothing Then
            Try
                ' Uses the short type name. An Excpt of Nothing returns an empty string.
                Msg = KsSvrHelpers.GetErrMsgToLine("[" & Excpt.GetType().Name & "] -> " & KsSvrHelpers.GetErrMsgToLine(Excpt.Message))
            Catch ex As Exception
                Msg = "MESSAGE CONVERSION ERROR! (2)"
            End Try
        End If
        Return Msg
    End Function

    Public Shared Function GetErrMsgToLine(ByVal Excpt As Exception, ByVal Source As String) As String
        Dim Msg As String = String.Empty
        If Excpt IsNot Nothing Then
            Try
                Msg = KsSvrHelpers.GetErrMsgToLine("[" & Excpt.GetType().Name & "] -> " & KsSvrHelpers.GetErrMsgToLine(Excpt.Message))
                ' Source "Load" yields "Load: [IOException] -> ...". An empty or Nothing Source
                ' adds no prefix.
                If Not String.IsNullOrEmpty(Source) Then
                    If Not Source.EndsWith(": ") Then Source &= ": "
                End If
                Msg = Source & Msg
            Catch ex As Exception
                Msg = "MESSAGE CONVERSION ERROR! (2)"
            End Try
        End If
        Return Msg
    End Function

    Public Shared Function MakeExceptTree(ByVal Excpt As Exception) As String
        Try
            ' Uses the namespace-qualified type name and joins inner exceptions with " // ",
            ' outermost first. A Nothing Excpt ends in the Catch and returns an empty string.
            Dim Tree As String = "[" & Excpt.GetType().ToString & "]->" & ExceptMsgToLineFormat(Excpt.Message)
            If Excpt.InnerException IsNot Nothing Then Tree &= " // " & MakeExceptTree(Excpt.InnerException)
            Return Tree
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Funktion, die den Namen der aufrufenden Prozedur / der aufrufenden Funktion
    ''' liefert
    ''' </summary>
    Public Shared Function GetSourceName() As String
        Try
            ' Frame 1 is the direct caller, so call this from the method to be named and not
            ' through another helper. JIT inlining of the caller can also shift the frame.
            Dim mb As MethodBase = New StackTrace().GetFrame(1).GetMethod()
            Return mb.DeclaringType.Name & "." & mb.Name
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Shared Function GetSourceName(ByVal Extension As String) As String
        Try
            Dim mb As MethodBase = New StackTrace().GetFrame(1).GetMethod()
            Dim Retrn As String = mb.DeclaringType.Name & "." & mb.Name
            If String.IsNullOrEmpty(Extension) Then Return Retrn
            ' With Extension "Retry" the result is "Class.Method.[Retry]".
            If Not Extension.StartsWith("[") Then Extension = "[" & Extension
            If Not Extension.StartsWith(".") Then Extension = "." & Extension
            If Not Extension.EndsWith("]") Then Extension = Extension & "]"
            Return (Retrn & Extension)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Extrahiert die Start- und End-Angabe eines Range-Eintrags aus dem Http-HEADER
    ''' </summary>
    ''' <param name="Range">Range-Angabe aus dem Http-Header, "Bytes"</param>
    ''' <param name="Start">Wird auf den Start-Wert gesetzt</param>
    ''' <param name="End">Wird auf den End-Wert gesetzt</param>
    ''' <returns>true - wenn gefunden und extrahiert</returns>
    ''' <remarks>
    ''' Falls zur Range-String (='Range'?'Start'-'End') nicht vorhanden oder untypisch geschrieben
    ''' wird, wird sofort mit dem fehlerfreien Fall []Start='0', []End='-1') beantwortet.
    ''' Eine Suffix-Angabe 'bytes=-N' (die letzten N Bytes) liefert Start='-N', End='-1'.
    ''' </remarks>
    Public Shared Function GetRange(ByVal Range As String, ByRef Start As Long, ByRef [End] As Long) As Boolean
        Try
            GetRange = True
            ' Vorbereitung
            Range = (String.Empty & Range).Trim()
            If String.IsNullOrEmpty(Range) Then
                Start = 0
                [End] = -1
                Return True
            End If
            If Not Range.ToLower().StartsWith("bytes") Then
                ' Keine Bytes-Anfrage, am kann also sofort aufhören
                Return False
            End If
            Dim SDx As Integer = Range.IndexOf("=")
            If SDx < 0 Then
                ' Kein "=" schließt ggf. den Bytes-Initial ein, also abbrechen
                Return False
            End If
            ' Key="bytes", also kappen
            Range = Range.Substring(SDx + 1)
            ' Jetzt liegt [Range] so aus: [Start]-[End]
            ' Also noch mal anschauen
            Dim SE() As String = Range.Split("-"c)
            ' Zähle auf, was wichtig ist
            If Not Long.TryParse(SE(0).Trim(), Start) Then Start = 0
            If Not Long.TryParse(SE(1).Trim(), [End]) Then [End] = -1
            ' "bytes=-N" fordert die letzten N Bytes an: Start wird -N (vom Ende gezählt), End bleibt offen
            If SE(0).Trim().Length = 0 And [End] > 0 Then Start = -[End] : [End] = -1
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Class
