Option Strict On
Option Explicit On

Imports System.IO

Namespace Logging.Server
''' <summary>
''' Klasse repräsentiert einen Eintrag in der Protokoll-Index-Datei in Memory.
''' </summary>
Public Class KsSvrLogIndexItem

#Region "Felder"
    Private _ProtAddress As Long                       ' Position des Eintrags in der Protokocll-Datei
    Private _Date As DateTime                          ' Datestempel des Eintrags
    Private _Typ As String                             ' Typ des Eintrags 'TRC' 'ERR' 'WRN' 'DTA" 'CNN'
    Private _MyIdx As Long = -1                        ' Index des Eintrags in der Index-Datei
    Private _FileName As String = String.Empty         ' Name der Datei
#End Region '/FIELDS

#Region ".NET PROPERTIES"
    ''' <summary>
    ''' Gibt den Platz des Eintrags in der Protokoll-Datei zurück.
    ''' </summary>
    Public Property ProtocollAddress() As Long
        Get
            Return Me._ProtAddress
        End Get
        Set(ByVal value As Long)
            Me._ProtAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Liefert den Datestempel des Eintrags, UTC
    ''' </summary>
    Public Property DateUTC() As DateTime
        Get
            Return Me._Date
        End Get
        Set(ByVal value As DateTime)
            Me._Date = value
        End Set
    End Property

    ''' <summary>
    ''' Liefet den Index des Eintrags in der Index-Datei.
    ''' </summary>
    Public ReadOnly Property MyIndex() As Long
        Get
            Return Me._MyIdx
        End Get
    End Property

    ''' <summary>
    ''' Liefert den Datestempel des Eintrags, LOCAL
    ''' </summary>
    Public Property DateLOCAL() As DateTime
        Get
            Return Me._Date.ToLocalTime
        End Get
        Set(ByVal value As DateTime)
            ' ToUniversalTime treats a value of kind Unspecified as local time.
            Me._Date = value.ToUniversalTime
        End Set
    End Property

    ''' <summary>
    ''' Liefert den Typ des Eintrags.
    ''' </summary>
    Public Property Type() As String
        Get
            Return Me._Typ
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string, so Trim cannot
            ' throw.
            Me._Typ = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Liefert die Protokoll-Datei zu diesem Eintrag
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Return Me._FileName
        End Get
    End Property
#End Region '/NET PROPERTIES

#Region ".NET METHODS"
    ''' <summary>
    ''' Baut den Index-Eintrag aus den Binärdaten auf, die aus der Index-Datei gelesen wurden
    ''' </summary>
    Public Function FromStream(ByRef FS As FileStream, ByVal IdxNr As Long, ByVal xFileName As String) As Boolean
        Try
            FromStream = True
            Me._FileName = (String.Empty & xFileName).Trim
            ' Each index record is 30 bytes, so record n starts at n * 30 and must end inside the
            ' file. For example, a 90-byte file holds records 0 to 2; IdxNr 3 gives 90 > 60 and is
            ' refused.
            If IdxNr * 30 > FS.Length - 30 Then
                FromStream = False
                Exit Function
            End If
            FS.Position = (IdxNr * 30)
            ' Record layout: bytes 0-7 are the protocol address, bytes 8-15 are DateTime.ToBinary,
            ' and bytes 16-29 are the type as zero-padded UTF-8.
            Dim Buffer(29) As Byte
            FS.Read(Buffer, 0, Buffer.Length)
            Me._ProtAddress = BitConverter.ToInt64(Buffer, 0)
            ' FromBinary restores the DateTimeKind saved by ToBinary as well as the ticks.
            Me._Date = DateTime.FromBinary(BitConverter.ToInt64(Buffer, 8))
            Dim MaxPos As Int32
            Dim TmpBuffer(13) As Byte
            Array.Copy(Buffer, 16, TmpBuffer, 0, 14)
            ' The type ends at the first zero byte. No zero among the 14 bytes gives -1, and a
            ' zero in the first byte gives 0; both yield an empty type.
            MaxPos = Array.IndexOf(TmpBuffer, CType(0, Byte))
            If MaxPos < 1 Then
                Me._Typ = String.Empty
            Else
                Me._Typ = New System.Text.UTF8Encoding().GetString(TmpBuffer, 0, MaxPos)
            End If
            Me._MyIdx = IdxNr
        Catch ex As Exception
            Me._MyIdx = -1
            FromStream = False
        End Try
    End Function

    ''' <summary>
    ''' Schreibt den Index-Eintrag als Binärdaten in den Stream zur Indexdatei.
    ''' </summary>
    Public Function ToStream(ByRef FS As FileStream) As Boolean
        Try
            ' _Typ has no initial value, so if Type was never set, GetBytes below throws and the
            ' method returns False.
            ToStream = True
            ' Versuchsweise den Typ von 3 bis maximal 14 Zeichen Länge akzeptieren
            Dim TxTyp() As Byte = New System.Text.UTF8Encoding().GetBytes(Me._Typ)
            ' An empty type gives an upper bound of -1, so no type bytes are copied. Longer types
            ' are cut to 14 bytes, which can split a multi-byte UTF-8 character.
            Dim TypIdx As Int32 = TxTyp.GetUpperBound(0)
            If TypIdx > 13 Then
                TypIdx = 13
            End If
            Dim BuffTotal(29) As Byte
            Array.Copy(BitConverter.GetBytes(_ProtAddress), 0, BuffTotal, 0, 8)
            Array.Copy(BitConverter.GetBytes(_Date.ToBinary), 0, BuffTotal, 8, 8)
            Array.Copy(TxTyp, 0, BuffTotal, 16, TypIdx + 1)
            ' The record is always 30 bytes, and unused type bytes stay zero as the terminator. It
            ' is written at the current position, so the caller must place FS at index * 30 first.
            FS.Write(BuffTotal, 0, BuffTotal.Length)
        Catch ex As Exception
            ToStream = False
        End Try
    End Function

    ''' <summary>
    ''' Baut den Index-Eintrag auf aus der Textzeile, die aus der Protokoll-Datei gelesen wurde.
    ''' </summary>
    Public Function FromLine(ByVal Line As String) As Boolean
        Return Me.FromLine(Line, String.Empty)
    End Function

    Public Function FromLine(ByVal Line As String, ByVal xFileName As String) As Boolean
        Try
            FromLine = True
            Me._FileName = (String.Empty & xFileName).Trim
            ' Fixed columns: the type is at 15, the UTC/LOC flag at 21 and the 23-character date
            ' at 27. A shorter line throws in Substring and returns False.
            Me._Typ = Line.Substring(15, 3)
            Dim Flag As String = Line.Substring(21, 3)
            Dim StrDate As String = Line.Substring(27, 23)
            ' The invariant culture fixes "/" and ":" as the separators whatever the thread
            ' culture is.
            Dim InvCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
            ' ParseExact yields kind Unspecified. In the UTC branch it stays so, and DateLOCAL's
            ' ToLocalTime then treats it as UTC; the other branch treats the text as local time.
            If Flag = "UTC" Then
                ' Datum von String nach DateTime wandeln
                Me._Date = DateTime.ParseExact(StrDate, "dd/MM/yyyy HH:mm:ss.fff", InvCulture)
            Else
                ' Lokales Datum in UTC wandeln
                Me._Date = DateTime.ParseExact(StrDate, "dd/MM/yyyy HH:mm:ss.fff", InvCulture).ToUniversalTime
            End If
            ' -1 means the item has no known position in the protocol file.
            Me._ProtAddress = -1
        Catch ex As Exception
            FromLine = False
        End Try
    End Function
#End Region '/.NET METHODS

End Class '/CLASS KsSvrLogIndexItem
End Namespace
