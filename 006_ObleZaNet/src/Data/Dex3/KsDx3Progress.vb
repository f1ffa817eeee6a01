' Holds a progress report (range, current value and action text) exchanged during DEX3
' communication, with Int32 views for callers that need them. The Int64 setters store values as
' given. Only CheckData, run in both FromStream and ToStream, orders the range and clamps the
' value, so a record is normalized on each side of the transfer. The binary form is an Int32 body
' length, three Int64 values and the action string.
Namespace Data.Dex3
  ' DEX3: Progress: 1s = 8+8+8+(4+[2..255])
  '''<summary>Fortschrittsinfos; behandelt die Progressinfos die während der Kommunikation ausgetauscht werden.</summary>
  Public Class KsDx3Progress
    Private _Minimum As Long
    Private _Maximum As Long
    Private _Value As Long
    Private _Action As String = ""
    Private _TxtHlp As New ObleZa.Common20.BinData.KsBinConvertHelper
    ''' <summary>Minimum; normal=0</summary>
    Public Property Minimum() As Long
      Get
        Return _Minimum
      End Get
      Set(ByVal value As Long)
        _Minimum = value
      End Set
    End Property
    ''' <summary>Maximum >=Minimum</summary>
    Public Property Maximum() As Long
      Get
        Return _Maximum
      End Get
      Set(ByVal value As Long)
        _Maximum = value
      End Set
    End Property
    ''' <summary>Value; >=Minimum and <= Maximum</summary>
    Public Property Value() As Long
      Get
        Return _Value
      End Get
      Set(ByVal value As Long)
        _Value = value
      End Set
    End Property
    ''' <summary>Minimum als Int32; begrenzt Minimum auf int.min/int.max</summary>
    Public Property MinimumI32() As Integer
      Get
        ' The getter saturates instead of overflowing; a Minimum of -5,000,000,000 returns
        ' Integer.MinValue instead of letting CInt throw, and the two other Int32 getters behave
        ' the same way.
        If _Minimum < Integer.MinValue Then Return Integer.MinValue
        If _Minimum > Integer.MaxValue Then Return Integer.MaxValue
        Return CInt(_Minimum)
      End Get
      Set(ByVal value As Integer)
        _Minimum = value
      End Set
    End Property
    ''' <summary>Maximum als Int32; begrenzt Maximum auf int.min/int.max</summary>
    Public Property MaximumI32() As Integer
      Get
        If _Maximum < Integer.MinValue Then Return Integer.MinValue
        If _Maximum > Integer.MaxValue Then Return Integer.MaxValue
        Return CInt(_Maximum)
      End Get
      Set(ByVal value As Integer)
        _Maximum = value
      End Set
    End Property
    ''' <summary>Value als Int32; begrenzt Value auf int.min/int.max</summary>
    Public Property ValueI32() As Integer
      Get
        If _Value < Integer.MinValue Then Return Integer.MinValue
        If _Value > Integer.MaxValue Then Return Integer.MaxValue
        Return CInt(_Value)
      End Get
      Set(ByVal value As Integer)
        _Value = value
      End Set
    End Property
    ''' <summary>Progress-Action-String</summary>
    Public Property Action() As String
      Get
        Return _Action
      End Get
      Set(ByVal value As String)
        ' Null becomes empty and surrounding whitespace is removed; FromStream assigns through
        ' this setter.
        _Action = ("" & value).Trim()
      End Set
    End Property
    ''' <summary>Dieses Objekt aus einem DEX3-Protokollstream erzeugen.</summary>
    Public Function FromStream(ByVal Stream As IO.Stream, ByVal Len As Integer) As Boolean
      Dim xRd As IO.BinaryReader
      Dim xPSt As Long '' Streamposition zu Beginn
      Try
        FromStream = True
        xRd = New IO.BinaryReader(Stream)
        ' A negative Len means the Int32 prefix written by ToStream is still unread, so it is read
        ' here.
        If Len < 0 Then Len = xRd.ReadInt32
        xPSt = Stream.Position
        _Minimum = xRd.ReadInt64()
        _Maximum = xRd.ReadInt64()
        _Value = xRd.ReadInt64()
        Action = _TxtHlp.ReadStringUTF8(xRd.BaseStream)
        ' Normalization runs after reading, so an unordered range from the sender still ends up
        ' ordered; it does not affect the byte count checked next.
        CheckData()
        FromStream = (xPSt + Len = Stream.Position)
      Catch ex As Exception
        FromStream = False
      End Try
      '
    End Function
    ''' <summary>Dieses Objekt an Protokollstream übergeben.</summary>
    Public Function ToStream(ByVal Stream As IO.Stream) As Boolean
      Dim xWr As IO.BinaryWriter
      Dim xLen As Integer
      Try
        ToStream = True
        ' CheckData modifies this instance before sending, so the caller sees the swapped or
        ' clamped values afterwards.
        CheckData()
        ' 24 is the three Int64 fields at 8 bytes each; the prefix excludes its own 4 bytes.
        xLen = 24 + _TxtHlp.GetSizeUTF8(_Action)
        xWr = New IO.BinaryWriter(Stream)
        xWr.Write(xLen)
        xWr.Write(_Minimum)
        xWr.Write(_Maximum)
        xWr.Write(_Value)
        _TxtHlp.WriteStringUTF8(xWr.BaseStream, _Action)
      Catch ex As Exception
        ToStream = False
      End Try
      '
    End Function
    ''' <summary>
    ''' Example: Minimum 10, Maximum 0, Value 20 becomes Minimum 0, Maximum 10, Value 10, and a
    ''' Value below Minimum is raised to Minimum. The swap comes first so the clamps work on an
    ''' ordered range.
    ''' </summary>
    Private Sub CheckData()
      Dim xHelp As Long
      ' Minimum, Maximum
      If _Minimum > _Maximum Then
        xHelp = _Maximum
        _Maximum = _Minimum
        _Minimum = xHelp
      End If
      ' Value
      If _Value < Minimum Then _Value = _Minimum
      If _Value > _Maximum Then _Value = _Maximum
    End Sub
  End Class
End Namespace
