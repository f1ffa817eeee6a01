Imports System.Text
Imports System.Runtime.CompilerServices

Namespace SvrControl

  ''' <summary>
  ''' sortierte Liste von TmxTimCtrlEventList - Instanzen, erweitert um Verarbeitungsroutinen
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable()> _
  Public Class TmxTimCtrlList
    Inherits List(Of TmxTimCtrlEventList)
    ' das sortiertes Array enthält normalerweise weniger Elemente 
    ' als Loc vom Terminal, Sent vom Terminal und Summe der Tasks und Trans vom Server

    Private Const cMAXITEMSPRESET As Int32 = 10 ' Presetwert für max. Anzahl von Events
    Private _ThrdObj As New Object          ' Hilfsobjekt für Synchronisation

    '========================================================================
    '  Property List(index: Int32) As TmxTimCtrlEventList
    '========================================================================
    Default Public Overloads ReadOnly Property Item(ByVal Index As Int32) As TmxTimCtrlEventList
      Get
        Dim Retval As TmxTimCtrlEventList
        Try
          SyncLock _ThrdObj
            Retval = MyBase.Item(Index)
          End SyncLock
        Catch ex As Exception
          Retval = Nothing
        End Try
        Return Retval
      End Get
    End Property

    '========================================================================
    '  Property List(key: String) As TmxTimCtrlEventList
    '========================================================================
    Default Public Overloads ReadOnly Property Item(ByVal Key As String) As TmxTimCtrlEventList
      Get
        Dim Retval As TmxTimCtrlEventList
        Dim RetIndex As Int32

        Dim MyKeyList1 As TmxTimCtrlEventList
        Dim MyStr() As String

        Try
          SyncLock _ThrdObj
            ' die Items sind sortiert, daher binäre Suche
            MyKeyList1 = New TmxTimCtrlEventList
            Try
              MyStr = Key.Split("|".ToCharArray)
              MyKeyList1.TpID = MyStr(0)
              MyKeyList1.TpIdNr = Int32.Parse(MyStr(1))
            Catch ex As Exception
              ' Key ungültig, Defaultwert für Not found verwenden
              MyKeyList1 = New TmxTimCtrlEventList
            End Try
            RetIndex = MyBase.BinarySearch(MyKeyList1, New SortListsTimAsc())

            If RetIndex > -1 Then
              Retval = MyBase.Item(RetIndex)
            Else
              Retval = Nothing
            End If
          End SyncLock
        Catch ex As Exception
          Retval = Nothing
        End Try
        Return Retval
      End Get
    End Property

    '=====================================================================
    '   Konstruktor
    '=====================================================================
    Public Sub New()

    End Sub

    Public Sub New(ByVal MaxItems As Int32)
      MaxListItems = MaxItems
    End Sub

    ' max. Anzahl Items in der Liste
    Dim _maxItems As Int32 = cMAXITEMSPRESET

    '========================================================================
    '  Property MaxListItems As Int32
    '========================================================================
    Public Property MaxListItems() As Int32
      Get
        Return _maxItems
      End Get
      Set(ByVal value As Int32)
        If value < 1 Then
          value = cMAXITEMSPRESET
        End If
        If value <> _maxItems Then
          ' Wert setzen
          _maxItems = value
          ' an die Eventlists weitergeben
          For Each MyListOfList As TmxTimCtrlEventList In Me
            MyListOfList.MaxListItems = _maxItems
          Next
        End If
      End Set
    End Property

    '========================================================================
    '  Add (item As TmxTimCtrlEventList)
    '========================================================================
    Public Overloads Sub Add(ByVal Item As TmxTimCtrlEventList)
      Dim TempIdx As Int32

      ' Liste der Events einer Train Position
      Try
        ' Check, ob der Key so passt
        If Item.GetKey.Length() = 0 Then
          ' key falsch, nicht anhängen
          Exit Sub
        End If

        ' Check, ob die Liste schon vorhanden ist
        TempIdx = MyBase.BinarySearch(Item, New SortListsTimAsc())

        ' max. Anzahl Items angleichen
        If Item.MaxListItems <> _maxItems Then
          Item.MaxListItems = _maxItems
        End If

        If TempIdx > -1 Then
          ' Item vorhanden, nicht anhängen
          Exit Sub
        End If

        MyBase.Add(Item)

        ' nach key sortieren
        Me.Sort(New SortListsTimAsc)

      Catch ex As Exception

      End Try

    End Sub

    '========================================================================
    '  Add (item As TmxTimCtrlEventData)
    '========================================================================
    Public Overloads Sub Add(ByVal Item As TmxTimCtrlEventData)
      Dim TempList As TmxTimCtrlEventList


      Try
        ' nur Events mit gültigem Key aufnehmen
        If Item.GetKey.Length() > 0 Then
          SyncLock _ThrdObj
          TempList = Me(Item.GetKey)
          If TempList Is Nothing Then
            ' Liste noch nicht vorhanden, neu anlegen
            TempList = New TmxTimCtrlEventList(MaxListItems)
            SyncLock TempList
              TempList.Add(Item)
            End SyncLock

            ' Liste neu, anhängen
            Me.Add(TempList)
          Else
            SyncLock TempList
              ' das Item anhängen
              TempList.Add(Item)
            End SyncLock
          End If
          End SyncLock
        End If

      Catch ex As Exception

      End Try

    End Sub

    '========================================================================
    '  ToDataFile (byVal FilePathName As String) As Boolean 
    '========================================================================
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function ToDataFile(ByVal FilePathName As String) As Boolean
      ' serialisiert alle TmxTimCtrlEventList auf separate Zeilen einer Datei
      Dim Retval As Boolean
      Dim fs As System.IO.FileStream = Nothing
      Dim sw As System.IO.StreamWriter = Nothing

      Try
        Retval = True
        fs = New System.IO.FileStream(FilePathName, System.IO.FileMode.Create)
        ' an UTF8Encoding denken, Wandlung nach und von BA64 angepasst
        sw = New System.IO.StreamWriter(fs, New System.Text.UTF8Encoding)
        ' die Liste der Ereignislisten duchgehen
        For Each MyList As TmxTimCtrlEventList In Me
          ' und als String in die Filezeile rausschieben
          ' die Einträge werden Base64-serialisiert
          ' die Eintragslisten werden in separate Zeilen geschrieben
          sw.WriteLine( _
            MyList.Serial(True))
        Next
      Catch ex As Exception
        ' Fehler bei Dateioperationen
        Retval = False

      Finally
        Try
          sw.Flush()
          sw.Close()
          sw.Dispose()
          sw = Nothing
        Catch ex As Exception
          ' do not handle
        Finally
          Try
            fs.Flush()
            fs.Close()
            fs.Dispose()
            fs = Nothing
          Catch ex As Exception
            ' do not handle
          End Try
        End Try
      End Try

      Return Retval
    End Function

    '========================================================================
    '  FromDataFile (byVal FilePathName As String) As Boolean 
    '========================================================================
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function FromDataFile(ByVal FilePathName As String) As Boolean
      ' liest alle TmxTimCtrlEventList aus separaten Zeilen einer Datei auf
      Dim Retval As Boolean
      Dim fs As System.IO.FileStream = Nothing
      Dim sr As System.IO.StreamReader = Nothing
      Dim Dataline As String
      Dim MyEventList As TmxTimCtrlEventList

      Try
        Retval = True

        ' Datei existent ?
        If (New System.IO.FileInfo(FilePathName)).Exists = False Then
          Retval = False
          Exit Function
        End If

        fs = New System.IO.FileStream(FilePathName, System.IO.FileMode.Open)
        ' an UTF8Encoding denken, Wandlung nach und von BA64 angepasst
        sr = New System.IO.StreamReader(fs, New System.Text.UTF8Encoding)

        ' die Liste der Ereignislisten duchgehen
        Dataline = Nothing
        Me.Clear()
        Do
          Dataline = sr.ReadLine()
          If String.IsNullOrEmpty(Dataline) = False Then
            ' die Events werden in Base64-serialisiert gelesen
            Try
              MyEventList = TmxTimCtrlEventList.Deserial(Dataline, True)
              ' und in die Liste aufnehmen
              Me.Add(MyEventList)
            Catch ex As Exception
              ' fehlerhafte Zeile, danach weiter machen
            End Try
          End If
        Loop While Not (Dataline Is Nothing)

      Catch ex As Exception
        ' Fehler bei Dateioperationen
        Retval = False

      Finally
        Try
          If (sr Is Nothing) = False Then
            sr.Close()
            sr.Dispose()
          End If
          sr = Nothing
        Catch ex As Exception
          ' do not handle
        Finally
          Try
            If (fs Is Nothing) = False Then
              fs.Close()
              fs.Dispose()
            End If
            fs = Nothing
          Catch ex As Exception
            ' do not handle
          End Try
        End Try
      End Try

      Return Retval
    End Function

    '========================================================================
    '  Sub: MyClone() as TmxTimCtrlList
    '========================================================================
    Function MyClone() As TmxTimCtrlList
      Dim Retval As TmxTimCtrlList

      Try
        ' Creates the new formatter object
        Dim BinFmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' Serializes the object out to the memory stream
        Dim MemStream As New System.IO.MemoryStream
        BinFmt.Serialize(MemStream, Me)
        ' Sets the stream reader to the beginning of the stream
        MemStream.Position = 0
        ' Deserializes the stream into the clone
        Retval = CType(BinFmt.Deserialize(MemStream), TmxTimCtrlList)
        MemStream.Dispose()

      Catch ex As Exception
        Retval = Nothing
      End Try

      Return Retval
    End Function

#Region "Serialisierung als Funktion und als automatische Eigenschaft einer Klasse"
    '========================================================================
    '  Serialisierung der Telegrammdaten
    '       als Funktion und als automatische Eigenschaft einer Klasse
    '       Deserialisierung als Shared-Funktion einer Klasse oder
    '                   als static Funktion einer Basisklasse
    '========================================================================
    Public Function Serial() As Byte()
      Dim Retval As Byte()

      Try
        ' Creates the new formatter object
        Dim BinFmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' Serializes the object out to the memory stream
        Dim MemStream As New System.IO.MemoryStream
        BinFmt.Serialize(MemStream, Me)
        ' Sets the stream reader to the beginning of the stream
        MemStream.Position = 0
        ' Return the byte array
        Retval = MemStream.ToArray()
        MemStream.Dispose()
      Catch ex As Exception
        Retval = New Byte() {}
      End Try

      Return Retval
    End Function

    Public Function Serial(ByVal AsBase64 As Boolean) As String
      Dim Retval As String

      Try
        ' Creates the new formatter object
        Dim BinFmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' Serializes the object out to the memory stream
        Dim MemStream As New System.IO.MemoryStream
        BinFmt.Serialize(MemStream, Me)
        ' Sets the stream reader to the beginning of the stream
        MemStream.Position = 0
        If AsBase64 Then
          ' As String

          ' Return the Base64 string
          Retval = Convert.ToBase64String(MemStream.ToArray())

        Else
          'As ByteArray

          ' Return the byte array as string
          Retval = System.Text.Encoding.GetEncoding("iso-8859-1").GetString(MemStream.ToArray())

        End If
        MemStream.Dispose()
      Catch ex As Exception
        Retval = String.Empty
      End Try

      Return Retval
    End Function

    Public Shared Function Deserial(ByVal Data As Byte()) As TmxTimCtrlList
      Dim Retval As TmxTimCtrlList

      Try
        ' Creates the new formatter object
        Dim BinFmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' Creates the memory stream from the data
        Dim MemStream As New System.IO.MemoryStream(Data)
        ' Sets the stream reader to the beginning of the stream
        MemStream.Position = 0
        ' Deserializes the stream
        Retval = CType(BinFmt.Deserialize(MemStream), TmxTimCtrlList)

        MemStream.Dispose()
      Catch ex As Exception
        Retval = Nothing
      End Try

      Return Retval
    End Function

    Public Shared Function Deserial(ByVal Data As String, ByVal IsBase64 As Boolean) As TmxTimCtrlList
      Dim Retval As TmxTimCtrlList

      Try
        Dim MemStream As System.IO.MemoryStream = Nothing
        ' Creates the new formatter object
        Dim BinFmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' Creates the memory stream from the data
        If IsBase64 Then
          MemStream = New System.IO.MemoryStream(System.Convert.FromBase64String(Data))
        Else
          MemStream = New System.IO.MemoryStream(System.Text.Encoding.GetEncoding("iso-8859-1").GetBytes(Data))
        End If
        ' Sets the stream reader to the beginning of the stream
        MemStream.Position = 0
        Retval = CType(BinFmt.Deserialize(MemStream), TmxTimCtrlList)

        MemStream.Dispose()
      Catch ex As Exception
        Retval = Nothing
      End Try

      Return Retval
    End Function
#End Region

    Public Class SortListsTimAsc
      Implements IComparer(Of TmxTimCtrlEventList)

      ' Compare method gibt int:
      '    >0: x größer als y (x first)
      '     0: gleich
      '    <0: x kleiner als y (y first)
      Public Function Compare(ByVal x As TmxTimCtrlEventList, _
                              ByVal y As TmxTimCtrlEventList) _
          As Int32 Implements IComparer(Of TmxTimCtrlEventList).Compare
        Dim Retval As Int32 = 0
        Dim ytime As String

        If x Is Nothing Then
          If y Is Nothing Then
            Retval = 0
          Else
            Retval = -1
          End If
        Else
          If y Is Nothing Then
            Retval = 1
          Else
            ' check the keys
            ytime = y.GetKey()

            If ytime > x.GetKey() Then
              Retval = -1
            ElseIf ytime = x.GetKey() Then
              Retval = 0
            ElseIf ytime < x.GetKey() Then
              Retval = 1
            End If
          End If
        End If

        Return Retval
      End Function
    End Class
  End Class 'TmxTimCtrlList

End Namespace
