' Measures one worker session. The session starts at construction and runs until StopMessure or
' ToDataString sets the end time; meanwhile ToggleState opens and closes KsDx2StatItem laps. The
' session counts as running while _End lies before _Start, which the 1900 initial end date
' ensures. GetTotalWorkTime sums the laps, GetTotalTime measures the whole session in
' milliseconds, and ToDataString/FromDataString convert the session to lines of text and back.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text

Namespace DEX2
Public Class KsDx2Stat
  Private _WrkrID As String = Guid.NewGuid.ToString
  Private _Start As Date = Now
  Private _End As Date = New Date(1900, 1, 1)
  Private _TimeMessureItem As KsDx2StatItem = Nothing
  Private _CollItems As New Collection

#Region "Constructor"
  Sub New()
    'Nothing
    _Start = Now
  End Sub

  Sub New(ByVal WorkerID As String)
    _Start = Now
    ' A Nothing or blank ID falls back to a fresh GUID, so the ID is never empty.
    _WrkrID = ("" & WorkerID).Trim
    If String.IsNullOrEmpty(_WrkrID) Then
      _WrkrID = Guid.NewGuid.ToString
    End If
  End Sub
#End Region

#Region "Public Methodes"
  ''' <summary>
  ''' Start or Stop time messurement
  ''' </summary>
  ''' <returns>Always False</returns>
  Public Function ToggleState() As Boolean
    ' Closing a lap moves the open item into the collection. A new lap is only opened while the
    ' session has not been stopped. The function has no Return, so it yields False.
    If Me.IsBussy Then
      'Stop time messurement
      _TimeMessureItem.StopMessure()
      _CollItems.Add(_TimeMessureItem)
      _TimeMessureItem = Nothing
    Else
      'Start time messurement
      If _End <= _Start Then
        _TimeMessureItem = New KsDx2StatItem(_WrkrID)
      End If
    End If
  End Function

  Public Function StopMessure() As Boolean
    Try
      ' A second call after a stop returns False and leaves the end time unchanged. Any open lap
      ' is closed before the end time is set.
      If _End > _Start Then
        Return False 'already stopped
      End If
      If Me.IsBussy Then
        'Stop time messurement
        Me.ToggleState()
      End If
      _End = Now
      Return True
    Catch ex As Exception
      'Nothing
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Gets the sum of the time laps from all StatItems
  ''' </summary>
  ''' <returns>-1 on error or the sum of the time laps</returns>
  Public Function GetTotalWorkTime() As Integer
    Try
      Dim Result As Integer = 0
      Dim ItmS As KsDx2StatItem
      For Each ItmS In _CollItems
        Result += ItmS.TimeLap
      Next
      Return Result
    Catch ex As Exception
      'Nothing
      Return -1
    End Try
  End Function

  ''' <summary>
  ''' Gets the difference endvalue - startvalue (now - startvalue while not stopped) in milliseconds
  ''' </summary>
  ''' <returns>-1 on error or number of milliseconds</returns>
  Public Function GetTotalTime() As Integer
    Try
      If _End < _Start Then
        ' CInt throws for spans beyond Integer.MaxValue milliseconds (about 24.8 days), and the
        ' catch then returns -1.
        Return CInt(Now.Subtract(_Start).TotalMilliseconds)
      Else
        Return CInt(_End.Subtract(_Start).TotalMilliseconds)
      End If
    Catch ex As Exception
      'Nothing
      Return -1
    End Try
  End Function

  Public Function ToDataString() As String
    Try
      ' Serializing also ends the session: an open lap is closed and the end time is set, so later
      ' ToggleState calls open no new laps.
      If Me.IsBussy Then
        'Stop time messurement
        Me.ToggleState()
        _End = Now
      End If
      If _End < _Start Then
        _End = Now
      End If
      Dim SB As New StringBuilder
      ' The header line is "x", then start and end as Date.ToBinary values and the worker ID,
      ' separated by "|". Each following line is one item's own data string.
      SB.AppendLine("x" & _Start.ToBinary.ToString & "|" & _End.ToBinary.ToString & "|" & _WrkrID)
      'Write StatitemsData
      Dim ItmS As KsDx2StatItem
      For Each ItmS In _CollItems
        SB.AppendLine(ItmS.ToDataString)
      Next
      Return SB.ToString
    Catch ex As Exception
      'Nothing
      Return String.Empty
    End Try
  End Function

  Public Function FromDataString(ByVal Data As String) As Boolean
    Try
      'Reset valurs
      _CollItems.Clear()
      'get buffer from data
      Dim RR As New IO.StringReader(Data)
      Dim zeile As String = Nothing
      Do
        zeile = RR.ReadLine
        ' Continue Do jumps to the Loop While test. A Nothing line at the end of the reader
        ' therefore ends the loop, while an empty line is skipped.
        If String.IsNullOrEmpty(zeile) Then
          Continue Do 'nothing found, read next
        ElseIf zeile.ToLower.StartsWith("x") Then
          'Found decrib
          Try
            Dim Teile() As String = zeile.Substring(1).Split("|".ToCharArray)
            Dim iTeil As Integer
            For iTeil = 0 To Teile.GetUpperBound(0)
              Select Case iTeil
                Case 0 : _Start = Date.FromBinary(Long.Parse(Teile(iTeil)))
                Case 1 : _End = Date.FromBinary(Long.Parse(Teile(iTeil)))
                Case 2 : _WrkrID = "" & Teile(iTeil)
              End Select
            Next
          Catch ex As Exception
            ' A malformed header clears zeile, which ends the loop, so item lines after it are
            ' never read. Header fields parsed before the error keep their new values.
            zeile = Nothing
          End Try
          Continue Do
        Else
          'Statistikdata
          Try
            ' Any line not starting with "x" or "X" is taken as an item. Lines the KsDx2StatItem
            ' constructor rejects are dropped silently.
            Dim NewItmS As New KsDx2StatItem(zeile, True)
            _CollItems.Add(NewItmS)
          Catch ex As Exception
            'Nothing
          End Try
        End If
      Loop While Not zeile Is Nothing
      Return True
    Catch ex As Exception
      'Nothing
      Return False
    End Try
  End Function
#End Region

#Region "Public properties"
  Public ReadOnly Property IsBussy As Boolean
    Get
      Return (Not _TimeMessureItem Is Nothing)
    End Get
  End Property

  Public ReadOnly Property IsStopped As Boolean
    Get
      Return _End > _Start
    End Get
  End Property

  Public ReadOnly Property Start As Date
    Get
      Return _Start
    End Get
  End Property

  Public ReadOnly Property [End] As Date
    Get
      Return _End
    End Get
  End Property
#End Region

End Class
End Namespace
