' Collects KsDx2DataPart chunks keyed by their DataStart and reassembles them in ascending start
' order, whatever order they arrived in. Add stores or replaces a chunk and records its range.
' CheckData verifies that the sorted chunks form one run without gaps. GetTotalData joins them
' either into a byte stream, decoding each chunk from Base64 or ASCII, or into a raw string. The
' Base64 choice made in the constructor stays in force until the two-argument GetTotalData
' overwrites it.
Option Strict On
Option Explicit On
Option Infer Off

Namespace DEX2
Public Class KsDx2DataPartDict
  Inherits Generic.Dictionary(Of ULong, KsDx2DataPart)

  Private _DataIsBase64 As Boolean = True
  Private _DataIsComplete As Boolean = False
  Private _LastAddedStart As ULong = 0
  Private _LastAddedEnd As ULong = 0

  Sub New()
    'Nothing
  End Sub

  Sub New(ByVal DataIsBase64 As Boolean)
    _DataIsBase64 = DataIsBase64
  End Sub

  ''' <summary>
  ''' Returns False for Nothing. A chunk whose DataStart is already present replaces the stored one.
  ''' LastStart and LastEnd reflect the most recent call, not the highest range.
  ''' </summary>
  Public Shadows Function Add(ByVal DataPart As KsDx2DataPart) As Boolean
    Try
      If DataPart Is Nothing Then
        Return False
      End If
      If Me.ContainsKey(DataPart.DataStart) Then
        Item(DataPart.DataStart) = DataPart
      Else
        MyBase.Add(DataPart.DataStart, DataPart)
      End If
      _LastAddedEnd = DataPart.DataEnd
      _LastAddedStart = DataPart.DataStart
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
  Public ReadOnly Property LastStart() As ULong
    Get
      Return _LastAddedStart
    End Get
  End Property

  Public ReadOnly Property LastEnd() As ULong
    Get
      Return _LastAddedEnd
    End Get
  End Property

  Public Property IsComplete() As Boolean
    Get
      Return _DataIsComplete
    End Get
    Set(ByVal value As Boolean)
      _DataIsComplete = value
    End Set
  End Property

  Public Function CheckData() As Boolean
    Try
      If Count = 1 Then
        Return True
      End If
      Dim pEndBefore As ULong = Nothing
      Dim pStartBefore As ULong = Nothing
      Dim MyDataPart As KsDx2DataPart
      ' Values are walked sorted by DataStart, so the order in which chunks were added does not
      ' matter.
      For Each MyDataPart In SortedValues()
        ' Both trackers still being zero marks the first part, which only seeds them. Example:
        ' parts 1..100 then 101..250 pass, while 1..100 then 102..250 return False.
        If (pStartBefore = 0) And (pEndBefore = 0) Then
          pStartBefore = MyDataPart.DataStart
          pEndBefore = MyDataPart.DataEnd
        Else
          If MyDataPart.DataStart <> pEndBefore + 1 Then
            Return False
          Else
            pEndBefore = MyDataPart.DataEnd
            pStartBefore = MyDataPart.DataStart
          End If
        End If
      Next
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Private Function SortedValues() As Generic.List(Of KsDx2DataPart)
    Dim MyKeys As New Generic.List(Of ULong)(Keys)
    MyKeys.Sort()
    Dim MyList As New Generic.List(Of KsDx2DataPart)
    For Each MyKey As ULong In MyKeys
      MyList.Add(Item(MyKey))
    Next MyKey
    Return MyList
  End Function

  Public Function GetTotalData(ByRef MS As IO.MemoryStream) As Boolean
    Try
      If MS Is Nothing Then
        MS = New IO.MemoryStream
      End If
      Dim AsciiEncoding As New Text.ASCIIEncoding
      Dim byResult As Byte()
      For Each MyDataPart As KsDx2DataPart In SortedValues()
        If _DataIsBase64 Then
          ' Each part is decoded on its own, so every part's Data must be complete Base64 with its
          ' own padding.
          byResult = Convert.FromBase64String(MyDataPart.Data)
        Else
          byResult = AsciiEncoding.GetBytes(MyDataPart.Data)
        End If
        ' Bytes are written at the stream's current position. If a later part fails to decode, the
        ' earlier bytes stay in MS and the method returns False.
        MS.Write(byResult, 0, byResult.Length)
      Next MyDataPart
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
  Public Function GetTotalData(ByRef MS As IO.MemoryStream, ByVal DataIsBase64 As Boolean) As Boolean
    _DataIsBase64 = DataIsBase64
    Return Me.GetTotalData(MS)
  End Function
  Public Function GetTotalData(ByRef Result As String) As Boolean
    Try
      Dim sBuffr As New Text.StringBuilder
      For Each MyDataPart As KsDx2DataPart In SortedValues()
        ' Data is appended undecoded, whatever the Base64 flag says.
        sBuffr.Append(MyDataPart.Data)
      Next MyDataPart
      Result = sBuffr.ToString
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
End Class
End Namespace
