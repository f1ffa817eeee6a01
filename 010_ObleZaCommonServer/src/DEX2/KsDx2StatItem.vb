' Records one timed lap for a worker ID. The start is taken at construction, and StopMessure
' stamps the end and the elapsed milliseconds. ToDataString and FromDataString convert the item to
' and from a "start|end|worker" line built from DateTime.ToBinary values.
Namespace DEX2
    Public Class KsDx2StatItem
        Private _start As DateTime
        Private _End As DateTime
        ''' <summary>
        ''' -1 means no lap has been measured yet.
        ''' </summary>
        Private _mSecs As Integer = -1
        Private _WrikrID As String

        Public Sub New(ByVal WorkerID As String)
            _start = Now
            _WrikrID = (String.Empty & WorkerID).Trim
        End Sub

        Public Sub New(ByVal Data As String, ByVal IsDataLine As Boolean)
            If IsDataLine Then
                ' A line that cannot be parsed makes this constructor throw ArgumentException
                ' instead of returning a half-filled item.
                If Not FromDataString(Data) Then Throw New ArgumentException("Can't decode dataline")
            Else
                _start = Now
                _WrikrID = (String.Empty & WorkerID).Trim
            End If
        End Sub

        Public Sub StopMessure()
            ' _End starts as DateTime.MinValue, so only the first call stamps the end; later calls
            ' return early and keep the first lap.
            If _End > Start Then Return
            _End = Now
            _mSecs = CInt(_End.Subtract(_start).TotalMilliseconds)
        End Sub

        Public ReadOnly Property TimeLap() As Integer
            Get
                Return (_mSecs) '-1 => not messured
            End Get
        End Property

        Public ReadOnly Property WorkerID() As String
            Get
                Return (_WrikrID)
            End Get
        End Property

        Public ReadOnly Property Start() As DateTime
            Get
                Return (_start)
            End Get
        End Property

        Public ReadOnly Property [End]() As DateTime
            Get
                Return (_End)
            End Get
        End Property

        Public Function ToDataString() As String
            Try
                Dim SrvTck As Long = _start.ToBinary
                Dim CliTck As Long = _End.ToBinary
                ' An unmeasured item writes 0 as its end, because DateTime.MinValue.ToBinary is 0,
                ' giving a line such as "<start>|0|W1".
                Return (SrvTck.ToString & "|" & CliTck.ToString & "|" & _WrikrID)
            Catch ex As Exception
                Return (String.Empty)
            End Try
        End Function

        Public Function FromDataString(ByVal Data As String) As Boolean
            Dim Str() As String
            Try
                Str = Data.Split("|".ToCharArray)

                Dim Tmp As Integer
                ' Fields are taken by position. Fewer than three leave the rest unchanged, and any
                ' after the third are ignored, so a worker ID containing "|" comes back cut at its
                ' first bar.
                For Tmp = 0 To Str.GetUpperBound(0)
                    Select Case Tmp
                        Case 0 : _start = DateTime.FromBinary(Long.Parse(Str(Tmp)))
                        Case 1 : _End = DateTime.FromBinary(Long.Parse(Str(Tmp)))
                        Case 2 : _WrikrID = (String.Empty & Str(Tmp))
                    End Select
                Next
                ' An end before the start, such as the 0 written for an unmeasured lap, leaves the
                ' lap at -1. A parse error, or a lap too long for an Integer, returns False.
                If _End >= _start Then _mSecs = CInt(_End.Subtract(_start).TotalMilliseconds)
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function
    End Class ' End class KsDx2StatItem
End Namespace ' End namespace "ObleZa.Common.Server.DEX2"
