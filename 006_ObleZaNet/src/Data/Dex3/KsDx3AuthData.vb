' Carries a user name, organisation and password and serializes them as one record: an Int32 body
' length followed by the three UTF-8 strings in that order. FromStream must read them in the same
' order ToStream writes them, and it checks the consumed byte count against the length.
Namespace Data.Dex3
  '''<summary>Normaweise mit dieser Klasse die, dem WebServer übergebenen, AnmeldeDaten aufnehmen</summary>
  Public Class KsDx3AuthData
    Private _UserName As String = ""
    Private _UserOrg As String = ""
    Private _UserPwd As String = ""
    Private _TxtHlp As New ObleZa.Common20.BinData.KsBinConvertHelper
    ''' <summary>Name des Anwenders</summary>
    Public Property UserName() As String
      Get
        Return _UserName
      End Get
      Set(ByVal value As String)
        ' Null becomes empty and surrounding whitespace is removed; the other two setters do the
        ' same, and so do values read by FromStream, which assigns through these properties.
        _UserName = ("" & value).Trim
      End Set
    End Property
    ''' <summary>Name der organisation</summary>
    Public Property UserOrganisation() As String
      Get
        Return _UserOrg
      End Get
      Set(ByVal value As String)
        _UserOrg = ("" & value).Trim
      End Set
    End Property
    ''' <summary>Kennwort des Anwenders</summary>
    Public Property UserPwd() As String
      Get
        Return _UserPwd
      End Get
      Set(ByVal value As String)
        _UserPwd = ("" & value).Trim
      End Set
    End Property
    ''' <summary>Aus dem übergebenen Stream, den internen Status der Klasseninstanz befüllen</summary>
    Public Function FromStream(ByVal Stream As IO.Stream, ByVal Len As Integer) As Boolean
      Dim xRd As IO.BinaryReader
      Dim xPSt As Long '' Streamposition zu Beginn
      Dim xSLen As Integer '' Länge kommender Datenblöcke

      Try
        FromStream = True
        xRd = New IO.BinaryReader(Stream)
        ' A negative Len means the Int32 prefix is still in the stream, so it is read here first.
        If Len < 0 Then Len = xRd.ReadInt32
        xPSt = Stream.Position
        xSLen = 0
        '
        UserName = _TxtHlp.ReadStringUTF8(xRd.BaseStream)
        UserOrganisation = _TxtHlp.ReadStringUTF8(xRd.BaseStream)
        UserPwd = _TxtHlp.ReadStringUTF8(xRd.BaseStream)
        ' True only if the three strings together took exactly Len bytes.
        FromStream = (xPSt + Len = Stream.Position)
      Catch ex As Exception
        FromStream = False
      End Try
      '
    End Function
    ''' <summary>Den internen Status der Klasseninstanz in den Stream serialisieren</summary>
    Public Function ToStream(ByVal Stream As IO.Stream) As Boolean
      Dim xWr As IO.BinaryWriter
      Dim xLen As Integer = 0

      Try
        ToStream = True
        ' The prefix is the sum of the three encoded string sizes and excludes its own 4 bytes.
        xLen = 0
        xLen += _TxtHlp.GetSizeUTF8(_UserName)
        xLen += _TxtHlp.GetSizeUTF8(_UserOrg)
        xLen += _TxtHlp.GetSizeUTF8(_UserPwd)
        '
        xWr = New IO.BinaryWriter(Stream)
        xWr.Write(xLen)
        _TxtHlp.WriteStringUTF8(xWr.BaseStream, _UserName)
        _TxtHlp.WriteStringUTF8(xWr.BaseStream, _UserOrg)
        _TxtHlp.WriteStringUTF8(xWr.BaseStream, _UserPwd)
      Catch ex As Exception
        ToStream = False
      End Try
      '
    End Function
  End Class
End Namespace
