' Builds prefixed log lines and passes them to the base class queue, which cuts them to length and
' writes them in the background. Every line from the trace and exception methods starts with
' GetPrefix: a 17-character type column, a timestamp and a source ending in ": ". Entry objects
' may already carry a prefix, and the logger's UseUTC setting is copied onto each entry before its
' line is built.
Imports System.Runtime.CompilerServices

Namespace Logging
  Public Class KsStandardLogger : Inherits KsLoggerBase

    ''' <summary>
    ''' With _CI as de-DE, each "/" in this format becomes that culture's date separator, so lines
    ''' show a day such as 17.05 and not 17/05.
    ''' </summary>
    Private Const cTimeFmt As String = "dd/MM/yyyy\ HH:mm:ss.fff"
    Private _CI As New System.Globalization.CultureInfo("de-DE")



    Public Function AddLogEntry(ByVal Entry As IKsLogEntry) As Boolean
      Try
        If Entry Is Nothing Then Return False
        ' Copying UseUTC keeps the entry's own time text consistent with this logger's prefixes.
        Entry.UseUTC = UseUTC
        Dim loc_Line As String = Entry.GetDataLine()
        If String.IsNullOrEmpty(loc_Line) Then Return False
        ' The prefix is added only when the entry reports it has none, so no line gets two
        ' prefixes.
        If Not (Entry.ContainsPreFix) Then loc_Line = GetPrefix("", "") & loc_Line
        Return AddData(loc_Line)
      Catch ex As Exception
        Return False
      End Try
    End Function


    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddTrace(ByVal TraceMsg As String) As Boolean
      Try
        If String.IsNullOrEmpty(TraceMsg) Then Return False
        Dim loc_Line As String = GetPrefix("", "") & TraceMsg
        Return AddData(loc_Line)
      Catch ex As Exception
        Return False
      End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddTrace(ByVal Source As String, ByVal TraceMsg As String) As Boolean
      Try
        If String.IsNullOrEmpty(TraceMsg) Then Return False
        Dim loc_Line As String = GetPrefix("", Source) & TraceMsg
        Return AddData(loc_Line)
      Catch ex As Exception
        Return False
      End Try
    End Function


    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddException(ByVal Excpt As Exception) As Boolean
      Try
        If Excpt Is Nothing Then Return False
        Dim loc_Line As String = String.Empty
        ' An empty Source would also turn into "No source: " in GetPrefix, so both branches give
        ' the same prefix layout.
        If Not String.IsNullOrEmpty(Excpt.Source) Then
          loc_Line = GetPrefix("EXCPT", Excpt.Source) & KsStdHelper.GetErrMsgToLine(Excpt)
        Else
          loc_Line = GetPrefix("EXCPT", "") & KsStdHelper.GetErrMsgToLine(Excpt)
        End If
        Return AddData(loc_Line)
      Catch ex As Exception
        Return False
      End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddException(ByVal Source As String, ByVal Excpt As Exception) As Boolean
      Try
        If Excpt Is Nothing Then Return False
        Dim loc_Line As String = GetPrefix("EXCPT", Source) & KsStdHelper.GetErrMsgToLine(Excpt)
        Return AddData(loc_Line)
      Catch ex As Exception
        Return False
      End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddException(ByVal Source As String, ByVal ExMsg As String, ByVal ExType As String) As Boolean
      Try
        If String.IsNullOrEmpty(ExMsg) Then Return False
        Dim loc_Line As String = GetPrefix("EXCPT", Source)
        ' A missing type becomes the marker "[NoType]", so the type column in the message keeps
        ' the same form.
        If String.IsNullOrEmpty(ExType) Then
          loc_Line = loc_Line & "[NoType] -> "
        Else
          loc_Line = loc_Line & "[" & ExType & "] -> "
        End If
        loc_Line = loc_Line & KsStdHelper.GetErrMsgToLine(ExMsg)
        Return AddData(loc_Line)
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Example: Type "" and Source "Net" give "TRACELOG" padded to 17 characters, then the
    ''' timestamp and a space, then "Net: ".
    ''' </summary>
    Private Function GetPrefix(ByVal Type As String, ByVal Source As String) As String
      Try
        Dim loc_Line As String = String.Empty
        If String.IsNullOrEmpty(Type) Then
          loc_Line = "TRACELOG".PadRight(17)
        Else
          ' Types longer than 16 characters are cut to 16 plus a space, so the column is always 17
          ' wide.
          If (Type.Length > 16) Then
            loc_Line = Type.Substring(0, 16) & " "
          Else
            loc_Line = Type.PadRight(17)
          End If
        End If
        If Me.UseUTC Then
          loc_Line = loc_Line & DateTime.UtcNow.ToString(cTimeFmt, _CI) & " "
        Else
          loc_Line = loc_Line & Now.ToString(cTimeFmt, _CI) & " "
        End If
        If String.IsNullOrEmpty(Source) Then
          Source = "No source: "
        Else
          ' A source that already ends in ": " is left as is, so the separator is never doubled.
          If Not Source.EndsWith(": ") Then Source = Source & ": "
        End If
        loc_Line = loc_Line & Source
        Return loc_Line
      Catch ex As Exception
        ' If formatting fails, the line still gets this fixed marker in place of a prefix.
        Return "INTERNAL ERROR! --- > "
      End Try
    End Function


  End Class
End Namespace
