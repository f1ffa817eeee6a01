' Carries the values of one server session: user and TimTp identity, server, database session and
' user ids, client id, and a validity span. Constructors store the duration before they set
' StartTime, because the first StartTime assignment fixes EndTime from that duration. SessionID is
' generated on first read from the identity fields, the current time and random bytes, and is then
' cached. GetNextCounter supplies a running number for each session object.
Option Explicit On
Option Strict On

Imports Weltenor.Common
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.TlvHandling

Imports ObleZa.Common.DAP.TlvBinary

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Namespace Server.DataClasses

    ''' <summary>
    ''' Kapselt alle Session-relevanten Werte
    ''' </summary>
    <Serializable()> _
    Public Class TmxSvrSessionItem

        Public Sub New()

        End Sub

        ''' <summary>
        ''' ValidSecs becomes the span added to StartTime. Constructors without it leave the
        ''' duration at zero, and StartTime then turns that into a 24-hour session.
        ''' </summary>
        Public Sub New(ByVal ValidSecs As Integer)
            _Duration = TimeSpan.FromSeconds(ValidSecs)
        End Sub

        Public Sub New(ByVal ValidSecs As Integer, ByVal xStartTime As DateTime)
            _Duration = TimeSpan.FromSeconds(ValidSecs)
            StartTime = xStartTime
        End Sub

        Public Sub New(ByVal xUserId As String, ByVal xTimTpID As String, ByVal xTimTpNr As Integer, ByVal xServerID As String)
            UserID = xUserId
            TimTpID = xTimTpID
            TimTpNr = xTimTpNr
            ServerID = xServerID
        End Sub

        Public Sub New(ByVal xUserId As String, ByVal xTimTpID As String, ByVal xTimTpNr As Integer, ByVal xServerID As String, ByVal ValidSecs As Integer)
            _Duration = TimeSpan.FromSeconds(ValidSecs)
            UserID = xUserId
            TimTpID = xTimTpID
            TimTpNr = xTimTpNr
            ServerID = xServerID
        End Sub

        Public Sub New(ByVal xUserId As String, ByVal xTimTpID As String, ByVal xTimTpNr As Integer, ByVal xServerID As String, ByVal ValidSecs As Integer, ByVal xStartTime As DateTime)
            _Duration = TimeSpan.FromSeconds(ValidSecs)
            StartTime = xStartTime
            UserID = xUserId
            TimTpID = xTimTpID
            TimTpNr = xTimTpNr
            ServerID = xServerID
        End Sub

        Public Sub New(ByVal xDbSessID As String, ByVal ValidSecs As Integer)
            _Duration = TimeSpan.FromSeconds(ValidSecs)
            DbSessId = xDbSessID
        End Sub

        Public Sub New(ByVal xDbSessID As String, ByVal ValidSecs As Integer, ByVal xStartTime As DateTime)
            _Duration = TimeSpan.FromSeconds(ValidSecs)
            StartTime = xStartTime
            DbSessId = xDbSessID
        End Sub

        Public Sub New(ByVal xDbSessID As String, ByVal xServerID As String, ByVal ValidSecs As Integer, ByVal xStartTime As DateTime)
            _Duration = TimeSpan.FromSeconds(ValidSecs)
            StartTime = xStartTime
            ServerID = xServerID
            DbSessId = xDbSessID
        End Sub

        ''' <summary>
        ''' Empty until SessionID is first read; after that the cached value is returned, so later
        ''' changes to UserID, ServerID or the other inputs do not alter it.
        ''' </summary>
        Private _SessionID As String = String.Empty
        Public ReadOnly Property SessionID() As String
            Get
                If _SessionID.Length = 0 Then
                    Dim z As New System.Security.Cryptography.SHA1Managed
                    Dim zsBase As String = String.Empty
                    ' The sum is zero when UserID and TimTpID are empty and TimTpNr is 0; DbSessId
                    ' and ServerID then seed the hash instead of the user identity. In both
                    ' branches the current time is appended in invariant format.
                    If (_UserID.Length + _TimTpID.Length + _TimTpNr) = 0 Then
                        zsBase = _DbSessData + _ServerID + Now.ToString(Globalization.CultureInfo.InvariantCulture)
                    Else
                        zsBase = _UserID + _TimTpID + CStr(_TimTpNr) + _ServerID + Now.ToString(Globalization.CultureInfo.InvariantCulture)
                    End If
                    ' Thirty-two bytes from the cryptographic random generator are appended as
                    ' Base64. Two sessions built from identical values at the same instant
                    ' therefore still get different IDs.
                    Dim rnd As Byte() = New Byte(31) {}
                    Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider
                        rng.GetBytes(rnd)
                    End Using
                    zsBase += Convert.ToBase64String(rnd)
                    ' The text is hashed as UTF-16 bytes with SHA-1. The 20-byte digest is written
                    ' as two uppercase hex digits per byte, giving a 40-character ID.
                    Dim b As Byte() = New Text.UnicodeEncoding().GetBytes(zsBase)
                    Dim c As Byte() = z.ComputeHash(b, 0, b.Length)
                    Dim zsSESID As String = String.Empty
                    For i As Integer = c.GetLowerBound(0) To c.GetUpperBound(0)
                        zsSESID += c(i).ToString("X2")
                    Next
                    _SessionID = zsSESID
                End If
                Return _SessionID
            End Get
        End Property

        Private _UserID As String = String.Empty
        Public Property UserID() As String
            Get
                Return _UserID
            End Get
            Set(ByVal value As String)
                _UserID = String.Concat("", value).Trim
            End Set
        End Property

        Private _TimTpID As String = String.Empty
        Public Property TimTpID() As String
            Get
                Return _TimTpID
            End Get
            Set(ByVal value As String)
                _TimTpID = String.Concat("", value).Trim
            End Set
        End Property

        Private _TimTpNr As Integer = 0
        Public Property TimTpNr() As Integer
            Get
                Return _TimTpNr
            End Get
            Set(ByVal value As Integer)
                _TimTpNr = value
            End Set
        End Property

        Private _ServerID As String = String.Empty
        Public Property ServerID() As String
            Get
                Return _ServerID
            End Get
            Set(ByVal value As String)
                _ServerID = String.Concat("", value).Trim
            End Set
        End Property

        Private _StartTime As DateTime
        Public Property StartTime() As DateTime
            Get
                Return _StartTime
            End Get
            Set(ByVal value As DateTime)
                ' Years before 2000 are replaced by the start of the year 2000.
                If value.Year < 2000 Then
                    value = New DateTime(2000, 1, 1)
                End If
                ' Only the first assignment takes effect: the field starts at DateTime.MinValue
                ' (year 1), and once set it holds year 2000 or later, so later assignments are
                ' ignored. EndTime is derived at that moment, from the duration, or 24 hours if
                ' the duration is zero. For example, ValidSecs 900 with a start at 10:00 gives an
                ' EndTime of 10:15.
                If _StartTime.Year < 2000 Then
                    _StartTime = value
                    If _EndTime.Year < 2000 Then
                        If _Duration.TotalSeconds = 0 Then
                            _EndTime = _StartTime.Add(TimeSpan.FromHours(24))
                        Else
                            _EndTime = _StartTime.Add(_Duration)
                        End If
                    End If
                End If
            End Set
        End Property

        Private _EndTime As DateTime
        ''' <summary>
        ''' Set only inside the StartTime setter; until StartTime is assigned it stays
        ''' DateTime.MinValue.
        ''' </summary>
        Public ReadOnly Property EndTime() As DateTime
            Get
                Return _EndTime
            End Get
        End Property

        Private _Duration As TimeSpan
        Private _ClientID As Integer
        Public Property ClientId() As Integer
            Get
                Return _ClientID
            End Get
            Set(ByVal value As Integer)
                _ClientID = value
            End Set
        End Property

        Private _DbUserID As Integer
        Public Property DbUserID() As Integer
            Get
                Return _DbUserID
            End Get
            Set(ByVal value As Integer)
                _DbUserID = value
            End Set
        End Property

        Private _DbSessData As String = String.Empty
        Public Property DbSessId() As String
            Get
                Return _DbSessData
            End Get
            Set(ByVal value As String)
                _DbSessData = String.Concat("", value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Wird hinzugefügt, damit der Connection-Pool, der auf den Hash-Value der ausgeliehenen
        ''' Connection zugreift, nicht immer die gleiche Connection zuweist.
        ''' </summary>
        Private _SesCount As Integer = 0
        ''' <summary>
        ''' Returns 1 on the first call and counts up from there. At Integer.MaxValue the counter is
        ''' set to Integer.MinValue before the increment, so the value after MaxValue is MinValue +
        ''' 1 and the addition never overflows.
        ''' </summary>
        Public Function GetNextCounter() As Integer
            If _SesCount = Integer.MaxValue Then
                _SesCount = Integer.MinValue
            End If
            _SesCount += 1
            Return _SesCount
        End Function

    End Class

End Namespace
