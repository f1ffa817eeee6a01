''' <summary>
''' Records wall-clock timings of a named operation. Start, or the two-argument constructor, stamps
''' a start time, and each AddMessureStep stores the ticks elapsed since the previous step or since
''' the start. Stop closes the measurement and stores the total time since the start. GetLogEntry
''' calls Stop itself, so once a report is built no further steps are recorded and Start cannot
''' reopen the measurement. MyClone copies every field and step into a new instance.
''' </summary>
<Serializable()> _
Public Class KsTcpSvrMessureClass

#Region "Declarations"

    Private _MainFctnName As String = String.Empty

    ''' <summary>
    ''' Holds boxed MessureSteps values in insertion order, and GetLogEntry prints them in that
    ''' order.
    ''' </summary>
    Private _Entries As New Collection
    ''' <summary>
    ''' Each step overwrites this with its own duration, and Stop then overwrites it with the total,
    ''' so after Stop it holds the total.
    ''' </summary>
    Private _LastTickCount As Int64 = 0

    Private _IsStarted As Boolean = False
    Private _IsClosed As Boolean = False

    Private _Comment As String = String.Empty

    Private _LastTime As DateTime
    Private _StartTime As DateTime

    <Serializable()> Private Structure MessureSteps
        Friend StepName As String
        Friend TickDiff As Int64
    End Structure

#End Region

#Region "Properties"

    Public Property Comment() As String
        Get
            Comment = _Comment
        End Get
        Set(ByVal value As String)
            _Comment = (String.Empty & value).Trim
        End Set
    End Property

#End Region

#Region "Public procedures"

    Public Sub New(ByVal MainFunction As String)
        _MainFctnName = (String.Empty & MainFunction).Trim
        If _MainFctnName.Length = 0 Then _MainFctnName = "Unknown function, no name set"
    End Sub
    Public Sub New(ByVal MainFunction As String, ByVal StartNow As Boolean)
        _MainFctnName = (String.Empty & MainFunction).Trim
        If _MainFctnName.Length = 0 Then _MainFctnName = "Unknown function, no name set"
        If StartNow Then
            _IsStarted = True
            _StartTime = Now
            _LastTime = _StartTime
        End If
    End Sub

    Public Sub Start()
        ' Once Stop has closed the measurement, this never restarts it.
        If Not _IsStarted And Not _IsClosed Then
            _IsStarted = True
            _StartTime = Now
            _LastTime = _StartTime
        End If
    End Sub

    Public Sub [Stop]()
        If _IsStarted Then
            _IsStarted = False
            _IsClosed = True
        End If
        ' This runs even when the measurement is already stopped, so each call, including each
        ' GetLogEntry, measures the total up to the current time.
        _LastTickCount = Now.Subtract(_StartTime).Ticks
    End Sub

    Public Sub AddMessureStep(ByVal StepName As String)

        Try
            ' Steps added after Stop are silently dropped, and any exception below is also
            ' swallowed.
            If _IsClosed Then Exit Sub

            Dim ts As System.TimeSpan = Now.Subtract(_LastTime)
            Dim TickDiff As Long = ts.Ticks

            Dim MS As MessureSteps
            MS.StepName = (String.Empty & StepName).Trim
            If MS.StepName.Length = 0 Then MS.StepName = "???"

            MS.TickDiff = TickDiff
            _LastTickCount = TickDiff

            _Entries.Add(MS)

            _LastTime = Now



        Catch ex As Exception

        End Try

    End Sub

    Public Function GetLogEntry() As String
        Return GetLogEntry("")
    End Function

    Public Function GetLogEntry(ByVal xComment As String) As String

        Try

            ' Closing here means that building the report freezes the step list.
            Me.Stop()

            If (String.Empty & xComment).Trim.Length > 0 Then
                If Comment.Length > 0 Then
                    Comment &= vbCrLf & (String.Empty & xComment).Trim
                Else
                    ' The Comment setter trims this value.
                    Comment = xComment
                End If
            End If

            Dim sb As New System.Text.StringBuilder
            Dim ts As New System.TimeSpan


            sb.AppendLine("<Messure>")

            ' For example, 12,345,670 ticks prints as "1,234.567" and "00:00:01.234"; the format
            ' shows only the Hours component, so whole days are not printed.
            ts = New System.TimeSpan(_LastTickCount)
            sb.AppendLine("    Functionname: " & _MainFctnName)
            sb.AppendLine("    Total: " & ts.TotalMilliseconds.ToString("#,##0.000"))
            sb.AppendLine("    Total time: " & String.Format("{0:00}:{1:00}:{2:00}.{3:000}", ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds))
            sb.AppendLine("")

            For Each S As MessureSteps In _Entries
                ts = New System.TimeSpan(S.TickDiff)
                sb.AppendLine("        Step: " & S.StepName & " -> " & ts.TotalMilliseconds.ToString("#,##0.000") & " | " & String.Format("{0:00}:{1:00}:{2:00}.{3:000}", ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds))
            Next


            sb.AppendLine("")
            sb.AppendLine("    Comment: " & vbCrLf & Comment)
            sb.AppendLine("</Messure>")

            GetLogEntry = sb.ToString()

        Catch ex As Exception
            GetLogEntry = "<ERROR>" & vbCrLf & ex.Message & vbCrLf & "</ERROR>"
        End Try

    End Function

    Public Function MyClone() As KsTcpSvrMessureClass
        Try
            Dim cl As New KsTcpSvrMessureClass(_MainFctnName)
            cl._LastTickCount = _LastTickCount
            cl._IsStarted = _IsStarted
            cl._IsClosed = _IsClosed
            cl._Comment = _Comment
            cl._LastTime = _LastTime
            cl._StartTime = _StartTime
            For Each S As MessureSteps In _Entries
                ' Structure values are copied on Add, so the clone's steps are independent of the
                ' original's.
                cl._Entries.Add(S)
            Next
            Return cl
        Catch ex As Exception
            ' Callers get Nothing instead of an exception.
            Return Nothing
        End Try

    End Function

#End Region

End Class
