Imports System.IO
Imports System.Threading
Imports ObleZa.Common20.Logging.Server

Namespace BinData
''' <summary>
''' Implementation of a generic key-collection for distributing dynamic binary data.
''' 
''' Note that a file in BIN format can not be converted from two different
''' implementations without an error or loss of data.
''' The file format (BIN) may be extendet in future, but the current must be
''' compatible.
''' </summary>
''' <remarks></remarks>
Public Class KsBinDistribDataCollection
  Inherits CollectionBase
  Implements IDisposable
  ' Constant for header and data 
  ' ... byte start of header data values
  Private Const cHdrOffsetPos As Long = 12
  ' ... byte start file data
  Private Const cHdrDataStart As Long = 20
  ' ... type constants of file
  Private Const cFleTypeBin As String = "KSDTABIN01"
  ''' <summary>
  ''' ReadHeader reports this type for files without the tag. Such files are read from position 0.
  ''' </summary>
  Private Const cFleTypeNo As String = "NOHEADER"
  ''' <summary>
  ''' Lock object for the list during Add, WriteToPublicFile and ReadNewData.
  ''' </summary>
  Private _MyObj As Object = New Object
  Private _Instance As String = Guid.NewGuid.ToString
  Private _Logger As New KsSvrLogWrapper
  Private _MyThread As Thread
  ''' <summary>
  ''' Set by StopWork and Dispose. Polled by DoWork, the read loop in ReadNewData and the open loops
  ''' in OpenFile.
  ''' </summary>
  Private _StopWork As Boolean = False
  ''' <summary>
  ''' True while a stop is running. StartWork refuses to start meanwhile.
  ''' </summary>
  Private _StopHndl As Boolean = False
  Private _txtEnc As New System.Text.UTF8Encoding
  Private _txtAsc As New System.Text.ASCIIEncoding
  Private _FileInfo As FileInfo
  ''' <summary>
  ''' Stream position where the last read stopped.
  ''' </summary>
  Private _LastEdtPos As Long = -1
  Private _LastReadDte As DateTime = New DateTime(599266080000000000)
  Private _IsFileOwner As Boolean = False
  Private _CheckInterv As Integer = 2000
  Private _ProtoType As Type = Nothing

  Public Sub New()
    ' Do nothing
  End Sub

  Public Sub New(ByVal LogEng As KsSvrLoggerBase)
    _Logger.Logger = LogEng
  End Sub

  Public Sub New(ByVal Logger As KsSvrLogWrapper)
    ' Nothing keeps the default wrapper created with the field.
    If Logger IsNot Nothing Then _Logger = Logger
  End Sub
  ''' <summary>
  ''' Gets or sets the data file which holds the collection
  ''' </summary>
  ''' <value>
  ''' FileInfo - object
  ''' </value>
  ''' <returns>
  ''' Returns the current data file
  ''' </returns>
  ''' <remarks></remarks>
  Public Property DataFile() As FileInfo
    Get
      Return _FileInfo
    End Get
    Set(ByVal value As FileInfo)
      ' Only setting not working while collection is working
      If _MyThread Is Nothing Then _FileInfo = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the flag "File owner". A collection which is the owner of
  ''' the file will be allowed to write data.
  ''' </summary>
  ''' <value>
  ''' Boolean
  ''' </value>
  ''' <returns>
  ''' Returns the current setting
  ''' </returns>
  ''' <remarks></remarks>
  Public Property IsFileOwner() As Boolean
    Get
      Return _IsFileOwner
    End Get
    Set(ByVal value As Boolean)
      _IsFileOwner = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the prototype type.
  ''' </summary>
  ''' <value>
  ''' Type - object
  ''' </value>
  ''' <returns>
  ''' Returns the current prototype type.
  ''' </returns>
  ''' <remarks>
  ''' The prototype type must be implement the inteface IKsDistDataItem.
  ''' <seealso cref="IKsDistDataItem"/>
  ''' </remarks>
  Public Property ProtoType() As Type
    Get
      Return _ProtoType
    End Get
    Set(ByVal value As Type)
      ' Only setting not working while collection is working
      If Me.IsWorking = False Then _ProtoType = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or Sets the file checking interval in milliseconds.
  ''' Values less than 100 will be set automaticly to 100 and values greater 
  ''' than 3600000 (60 minutes) or 3.6e+6 will be set to 3600000.
  ''' </summary>
  ''' <value>
  ''' Time in ms.
  ''' </value>
  ''' <returns>
  ''' Returns the current setting in ms.
  ''' </returns>
  ''' <remarks></remarks>
  Public Property FileCheckIntervall() As Integer
    Get
      Return _CheckInterv
    End Get
    Set(ByVal value As Integer)
      ' Clamped to 100 to 3600000 ms. For example 50 becomes 100 and 5000000 becomes 3600000.
      If value < 100 Then
        value = 100
      ElseIf value > 3600000 Then
        value = 3600000
      End If
      _CheckInterv = value
    End Set
  End Property
  ''' <summary>
  ''' Gets a boolean value whether the handler is working (T) or not (F)
  ''' </summary>
  ''' <value>
  ''' readonly
  ''' </value>
  ''' <returns>
  ''' Boolean
  ''' </returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsWorking() As Boolean
    Get
      ' Reports False once disposal begins, even while the thread is still running.
      Return (_MyThread IsNot Nothing) And Not (Me.IsDisposed Or Me.IsDisposing)
    End Get
  End Property
  ''' <summary>
  ''' Set the logwriter.
  ''' </summary>
  Public WriteOnly Property LogEngine() As KsSvrLoggerBase
    Set(ByVal value As KsSvrLoggerBase)
      _Logger.Logger = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the instance identifier (Guid / string).
  ''' </summary>
  ''' <value>
  ''' Guid / string which identifies this instance.
  ''' </value>
  ''' <returns>
  ''' Returns the current instance identifier when sucessful or a empty string.
  ''' </returns>
  ''' <remarks>
  ''' While a collection is working, changing the instance identifier will be refused!
  ''' </remarks>
  Public Property Instance() As String
    Get
      Return _Instance
    End Get
    Set(ByVal value As String)
      If Not Me.IsWorking Then
        ' Concatenating with String.Empty turns Nothing into "". A blank or whitespace-only value
        ' gets a new Guid, for example "  " becomes a fresh Guid string.
        _Instance = (String.Empty + value).Trim
        If String.IsNullOrEmpty(_Instance) Then _Instance = Guid.NewGuid.ToString
      End If
    End Set
  End Property
  ''' <summary>
  ''' Add a item to the collection.
  ''' If a item with the same key is already in the collection, the add will
  ''' be declined! Using the variant with ignore case setting you can force 
  ''' the collection to overwrite the data!
  ''' </summary>
  ''' <param name="Data">
  ''' The item to add. This item must impelement the IKsDistDataItem - interface.  
  ''' <seealso cref="IKsDistDataItem"/>
  ''' </param>
  ''' <returns>
  ''' Returns T when the item is successful added or F when an error occured.
  ''' </returns>
  ''' <remarks></remarks>
  Public Overloads Function Add(ByVal Data As IKsDistDataItem) As Boolean
    ' This overload matches keys case-sensitively.
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      Return Add(Data, False)
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Add a item to the collection.
  ''' If a item with the same key is already in the collection, the add will
  ''' be declined! Using the variant with ignore parameter you can force 
  ''' the collection to overwrite the data!
  ''' </summary>
  ''' <param name="Data">
  ''' The item to add. This item must impelement the IKsDistDataItem - interface.  
  ''' <seealso cref="IKsDistDataItem"/>
  ''' </param>
  ''' <param name="IgnoreCase">
  ''' Flag for the key search compare.
  ''' </param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overloads Function Add(ByVal Data As IKsDistDataItem, ByVal IgnoreCase As Boolean) As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      Add = True
      If Data Is Nothing Then
        Add = False
        Exit Function
      End If
      ' Is File Owner
      If _IsFileOwner Then
        ' The owner writes the item to the file before it changes the list. If the append fails,
        ' the list is left unchanged and False is returned.
        If Not AppendItem(Data) Then
          Add = False
          Exit Function
        End If
      End If
      ' List changes and full writes are serialized on _MyObj. The file append above runs outside
      ' this lock.
      SyncLock _MyObj
        ' Check if key allready exists
        If Me.ContainsKey(Data.ItemKey, IgnoreCase) Then
          ' Allow overwrite
          Me.Item(Data.ItemKey, IgnoreCase) = Data
          ' The setter allready add this item
          Exit Function
        End If
        ' Do add, this key is new
        List.Add(Data)
      End SyncLock
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      Add = False
    End Try
  End Function
  ''' <summary>
  ''' Clear the collection
  ''' </summary>
  ''' <remarks></remarks>
  Public Overloads Sub Clear()
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      ' With _LastEdtPos at 0 the skip test in ReadNewData cannot pass, so the next read starts
      ' again at the header position.
      _LastEdtPos = 0
      _LastReadDte = New DateTime(599266080000000000)
      List.Clear()
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
    End Try
  End Sub
  ''' <summary>
  ''' Get or set the item of the collection at the requested Index
  ''' </summary>
  ''' <param name="Index">
  ''' The numeric index in the collection
  ''' </param>
  ''' <value>
  ''' Sets a item of the classimlementation of the IKsDistDataItem  
  ''' <seealso cref="IKsDistDataItem"/>
  ''' </value>
  ''' <returns>
  ''' Returns the item at the requested Index, otherwise nothing
  ''' </returns>
  ''' <remarks></remarks>
  Default Public Property Item(ByVal Index As Integer) As IKsDistDataItem
    Get
      Try
        ' An out-of-range index returns Nothing instead of throwing.
        Return CType(List.Item(Index), IKsDistDataItem)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
    Set(ByVal value As IKsDistDataItem)
      Try
        ' An out-of-range index is ignored without notice.
        List.Item(Index) = value
      Catch ex As Exception
        ' Not possible
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Get or set the item of the collection at the requested Index
  ''' </summary>
  ''' <param name="Key">
  ''' The key of the item in the collection
  ''' </param>
  ''' <value>
  ''' Sets a item of the classimlementation of the IKsDistDataItem  
  ''' <seealso cref="IKsDistDataItem"/>
  ''' </value>
  ''' <returns>
  ''' Returns the item at the requested Index, otherwise nothing
  ''' </returns>
  ''' <remarks>
  ''' Calls the Property with Key and IgnoreCase - Parameter whith
  ''' disabled IgnoreCase.
  ''' </remarks>
  Default Public Property Item(ByVal Key As String) As IKsDistDataItem
    Get
      Return Item(Key, False)
    End Get
    Set(ByVal value As IKsDistDataItem)
      Item(Key, False) = value
    End Set
  End Property
  ''' <summary>
  ''' Get or set the item of the collection at the requested Index
  ''' </summary>
  ''' <param name="Key">
  ''' The key of the item in the collection
  ''' </param>
  ''' <param name="IgnoreCase">
  ''' Flag for the key search compare.
  ''' </param>
  ''' <value>
  ''' Sets a item of the classimlementation of the IKsDistDataItem  
  ''' <seealso cref="IKsDistDataItem"/>
  ''' </value>
  ''' <returns>
  ''' Returns the item at the requested Index, otherwise nothing
  ''' </returns>
  ''' <remarks></remarks>
  Default Public Property Item(ByVal Key As String, ByVal IgnoreCase As Boolean) As IKsDistDataItem
    Get
      Try
        Dim ItmIdx As Integer = GetIndexOfKey(Key, IgnoreCase)
        If ItmIdx > -1 Then
          Return CType(List.Item(ItmIdx), IKsDistDataItem)
        Else
          Return Nothing
        End If
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
    Set(ByVal value As IKsDistDataItem)
      Try
        Dim ItmIdx As Integer = GetIndexOfKey(Key, IgnoreCase)
        ' An unknown key changes nothing. It does not add the item.
        If ItmIdx > -1 Then List.Item(ItmIdx) = value
      Catch ex As Exception
        ' Not possible
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Remove a item from the collection.
  ''' </summary>
  ''' <param name="Item">
  ''' Item to remove.
  ''' </param>
  ''' <returns>
  ''' Returns T when the item is removed successful or F when an error occured.
  ''' </returns>
  ''' <remarks></remarks>
  Public Overloads Function Remove(ByVal Item As IKsDistDataItem) As Boolean
    Try
      Remove = True
      List.Remove(Item)
    Catch ex As Exception
      Remove = False
    End Try
  End Function
  ''' <summary>
  ''' Remove a item from the collection.
  ''' </summary>
  ''' <param name="Key">
  ''' The key to remove.
  ''' </param>
  ''' <returns>
  ''' Returns T when the item is removed successful or F when an error occured.
  ''' </returns>
  ''' <remarks></remarks>
  Public Overloads Function Remove(ByVal Key As String) As Boolean
    Try
      Remove = Remove(Key, False)
    Catch ex As Exception
      Remove = False
    End Try
  End Function
  ''' <summary>
  ''' Remove a item from the collection.
  ''' </summary>
  ''' <param name="Key">
  ''' The key to remove.
  ''' </param>
  ''' <param name="IgnoreCase">
  ''' Flag for the key search compare.
  ''' </param>
  ''' <returns>
  ''' Returns T when the item is removed successful or F when an error occured.
  ''' </returns>
  ''' <remarks></remarks>
  Public Overloads Function Remove(ByVal Key As String, ByVal IgnoreCase As Boolean) As Boolean
    Try
      Remove = True
      Dim Idx As Integer = GetIndexOfKey(Key, IgnoreCase)
      ' An unknown key still returns True.
      If Idx > -1 Then Me.RemoveAt(Idx)
    Catch ex As Exception
      Remove = False
    End Try
  End Function
  ''' <summary>
  ''' Remove a item from the collection.
  ''' </summary>
  ''' <param name="Index">
  ''' The Index to remove.
  ''' </param>
  ''' <returns>
  ''' Returns T when the item is removed successful or F when an error occured.
  ''' </returns>
  ''' <remarks></remarks>
  Public Overloads Function Remove(ByVal Index As Integer) As Boolean
    Try
      Remove = True
      ' An out-of-range index makes RemoveAt throw, and the result is False.
      Me.RemoveAt(Index)
    Catch ex As Exception
      Remove = False
    End Try
  End Function
  ''' <summary>
  ''' Start a workingthread to check the datafile for new data.
  ''' </summary>
  ''' <returns>
  ''' Returns T when the handler is successful started or F when an error occured.
  ''' </returns>
  ''' <remarks></remarks>
  <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
  Public Function StartWork() As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      If Me.IsDisposed Or Me.IsDisposing Then Return False
      ' Allready started?
      If (_MyThread IsNot Nothing) Or _StopHndl Then Return False
      ' Reset before the thread starts. A flag left from the last stop would make DoWork leave
      ' after one pass.
      _StopWork = False
      _MyThread = New Thread(AddressOf DoWork)
      ' A background thread does not keep the process alive.
      _MyThread.IsBackground = True
      _MyThread.Start()
      Return True
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Stops the working thread and wait for stopping (max. 500 ms). 
  ''' </summary>
  ''' <returns>
  ''' Returns T when the workingthread was stopped and F when an error
  ''' occured or the thread was not able to stops until the timeout.
  ''' </returns>
  ''' <remarks></remarks>
  Public Function StopWork() As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      ' Blocks StartWork until the Finally below resets it.
      _StopHndl = True
      StopWork = True
      ' Nothing to stop counts as success.
      If _MyThread Is Nothing Then
        StopWork = True
        Exit Function
      End If
      _StopWork = True
      Dim ToutSg As Boolean = False
      Dim Start As DateTime = DateTime.UtcNow
      ' Wait for stop
      _Logger.AddEntryTrace("Stop working thread", MyMthdNme)
      Do
        ' Polls every 2 ms for up to 500 ms for DoWork to clear _MyThread on exit.
        System.Threading.Thread.Sleep(2)
        ToutSg = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 500
      Loop Until ToutSg Or _MyThread Is Nothing
      If _MyThread IsNot Nothing Then
        If ToutSg Then _Logger.AddEntryTrace("Could not stop thread (timeout 500 ms), try to abort ...", MyMthdNme)
        Try
          _MyThread.Abort()
        Catch aex As Exception
          StopWork = False
          _Logger.AddEntryErr(aex, MyMthdNme)
        End Try
        If _MyThread IsNot Nothing Then
          _Logger.AddEntryTrace("Aborting the workerthread failed!", MyMthdNme)
          StopWork = False
        End If
      End If
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      StopWork = False
    Finally
      _StopHndl = False
    End Try
  End Function
  ''' <summary>
  ''' Write all data to the public datafile.
  ''' </summary>
  ''' <returns>
  ''' Returns T when sucessful or F when an error occured
  ''' </returns>
  ''' <remarks></remarks>
  Public Function WriteToPublicFile() As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Dim MyFStrm As FileStream = Nothing
    Try
      WriteToPublicFile = True
      If Not _IsFileOwner Then
        WriteToPublicFile = False
        Exit Function
      End If
      ' True opens an existing file with Truncate for the owner, so all items are written fresh.
      MyFStrm = OpenFile(True)
      If MyFStrm Is Nothing Then
        WriteToPublicFile = False
        Exit Function
      End If
      SyncLock _MyObj
        ' Check/Set header
        If Not WriteHeader(MyFStrm, cFleTypeBin) Then
          WriteToPublicFile = False
          Exit Function
        End If
        Dim MyStrm As System.IO.Stream = MyFStrm
        For Each C As IKsDistDataItem In List
          ' If one item fails, the file keeps the header and the items written before it.
          If Not C.GetBytes(MyStrm) Then
            WriteToPublicFile = False
            Exit Function
          End If
        Next
      End SyncLock
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      WriteToPublicFile = False
    Finally
      _KFHlp.CloseFile(MyFStrm)
    End Try
  End Function
  ''' <summary>
  ''' Reload the datafile and add/update the data in the collection.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function LoadFromFile() As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      LoadFromFile = True
      If Me.IsWorking Then
        LoadFromFile = False
        Exit Function
      End If
      ' Same reset as in Clear, so the whole file from the header position is loaded. This is
      ' refused while the thread runs, so two reads never share this state.
      _LastEdtPos = 0
      LoadFromFile = ReadNewData()
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      LoadFromFile = False
    End Try
  End Function
  ''' <summary>
  ''' Checks if a key is already in the collection.
  ''' </summary>
  ''' <param name="Key">
  ''' The key to check.
  ''' </param>
  ''' <returns>
  ''' Returns T when the key exists or F when not / when an error occured.
  ''' </returns>
  ''' <remarks>
  ''' A calls the function with disables IgnoreCase - Parameter
  ''' </remarks>
  Public Function ContainsKey(ByVal Key As String) As Boolean
    Return ContainsKey(Key, False)
  End Function
  ''' <summary>
  ''' Checks if a key is already in the collection.
  ''' </summary>
  ''' <param name="Key">
  ''' The key to check.
  ''' </param>
  ''' <param name="IgnoreCase">
  ''' Flag for the key search compare.
  ''' </param>
  ''' <returns>
  ''' Returns T when the key exists or F when not / when an error occured.
  ''' </returns>
  ''' <remarks></remarks>
  Public Function ContainsKey(ByVal Key As String, ByVal IgnoreCase As Boolean) As Boolean
    Try
      ContainsKey = False
      ' ToUpper is culture-sensitive. A Nothing key with IgnoreCase throws here, and the result is
      ' False.
      If IgnoreCase Then Key = Key.ToUpper
      ' Is key existing in the collection
      SyncLock _MyObj
      If IgnoreCase Then
        For Each C As IKsDistDataItem In List
          If Key.Equals(C.ItemKey.ToUpper) Then
            ContainsKey = True
            Exit Function
          End If
        Next
      Else
        For Each C As IKsDistDataItem In List
          If Key.Equals(C.ItemKey) Then
            ContainsKey = True
            Exit Function
          End If
        Next
      End If
      End SyncLock
    Catch ex As Exception
    End Try
  End Function
  ''' <summary>
  ''' Tries to find the index of a item with the given key.
  ''' </summary>
  ''' <param name="Key">
  ''' The key to search for.
  ''' </param>
  ''' <returns>
  ''' Returns the index when found the item in the collection and sets -1
  ''' when not found the key or -2 when an error occures.
  ''' </returns>
  ''' <remarks>
  ''' Calls the GetIndexOfKey - method with the disabled IgnoreCase - Parameter.
  ''' </remarks>
  Public Function GetIndexOfKey(ByVal Key As String) As Integer
    Return GetIndexOfKey(Key, False)
  End Function
  ''' <summary>
  ''' Tries to find the index of a item with the given key.
  ''' </summary>
  ''' <param name="Key">
  ''' The key to search for.
  ''' </param>
  ''' <param name="IgnoreCase">
  ''' Flag for the key search compare.
  ''' </param>
  ''' <returns>
  ''' Returns the index when found the item in the collection and sets -1
  ''' when not found the key or -2 when an error occures.
  ''' </returns>
  ''' <remarks></remarks>
  Public Function GetIndexOfKey(ByVal Key As String, ByVal IgnoreCase As Boolean) As Integer
    Try
      GetIndexOfKey = -1
      If IgnoreCase Then Key = Key.ToUpper
      ' An empty key is never found. With IgnoreCase a Nothing key throws above and returns -2.
      If String.IsNullOrEmpty(Key) Then
        GetIndexOfKey = -1
        Exit Function
      End If
      If IgnoreCase Then
        For Each C As IKsDistDataItem In List
          If Key.Equals(C.ItemKey.ToUpper) Then
            ' IndexOf returns the first entry equal to C.
            GetIndexOfKey = List.IndexOf(C)
            Exit Function
          End If
        Next
      Else
        For Each C As IKsDistDataItem In List
          If Key.Equals(C.ItemKey) Then
            GetIndexOfKey = List.IndexOf(C)
            Exit Function
          End If
        Next
      End If
    Catch ex As Exception
      GetIndexOfKey = -2
    End Try
  End Function

#Region " Methoden für Thread "

  ''' <summary>
  ''' Clears _MyThread on exit. StopWork and Dispose poll for exactly that to detect a finished
  ''' thread.
  ''' </summary>
  Private Sub DoWork()
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Dim MyLastChk As DateTime = New DateTime(599266080000000000)
    Try
      Do
        ' Check for new data
        If _FileInfo IsNot Nothing Then
          ' The file is checked only once the interval has passed. The 10 ms sleep below keeps the
          ' reaction to _StopWork short.
          If DateTime.UtcNow.Subtract(MyLastChk).TotalMilliseconds > _CheckInterv Then
            _FileInfo.Refresh()
            If _FileInfo.Exists Then ReadNewData()
            ' Set after the read, so the interval counts from the end of the last check.
            MyLastChk = DateTime.UtcNow
          End If
        End If
        ' Next check
        System.Threading.Thread.Sleep(10)
      Loop Until _StopWork
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
    Finally
      ' Finish
      _MyThread = Nothing
    End Try
  End Sub

#End Region

#Region " Datenaustausch Datei "

  Private Function OpenFile(ByVal WithOverride As Boolean) As FileStream
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      OpenFile = Nothing
      If _FileInfo Is Nothing Then
        OpenFile = Nothing
        Exit Function
      End If
      _FileInfo.Refresh()
      Dim TimeOut As Boolean = False
      If Not _FileInfo.Exists Then
        ' Anlegen
        If _IsFileOwner Then
          If Not _FileInfo.Directory.Exists Then _FileInfo.Directory.Create()
          Dim Start As DateTime = DateTime.UtcNow
          Do
            OpenFile = _FileInfo.Open(FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
            TimeOut = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 500
            If OpenFile Is Nothing Then Threading.Thread.Sleep(2)
          Loop Until (OpenFile IsNot Nothing) Or TimeOut Or _StopWork
        Else
          OpenFile = Nothing
          Exit Function
        End If
      Else
        Dim Start As DateTime = DateTime.UtcNow
        Dim MyAccess As FileAccess = FileAccess.Read
        Dim MyMode As FileMode = FileMode.Open
        ' Readers allow other readers only. While a reader has the file open, the owner's
        ' ReadWrite open cannot succeed.
        Dim MyShare As FileShare = FileShare.Read
        If _IsFileOwner Then
          MyAccess = FileAccess.ReadWrite
          ' The owner opens exclusively. Any reader holding the file blocks the owner, and the
          ' owner blocks all readers until the stream is closed.
          MyShare = FileShare.None
          ' Truncate empties an existing file, so WriteToPublicFile rewrites it from scratch.
          If WithOverride Then MyMode = FileMode.Truncate
        End If
        Do
          Try
            OpenFile = _FileInfo.Open(MyMode, MyAccess, MyShare)
          Catch ioex As IOException
            OpenFile = Nothing
          End Try
          TimeOut = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 500
          If OpenFile Is Nothing Then Threading.Thread.Sleep(2)
        Loop Until (OpenFile IsNot Nothing) Or TimeOut Or _StopWork
      End If
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      OpenFile = Nothing
    End Try
  End Function

  ' FileStream from Position 0
  Private Function ReadHeader(ByRef FileStream As FileStream, ByRef Type As String, ByRef LastEditPos As Long) As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      ReadHeader = True
      Dim xBinRead As New BinaryReader(FileStream)
      xBinRead.BaseStream.Position = 0
      ' A file shorter than 10 bytes or without the tag is treated as headerless and read from 0.
      ' A file with the tag but shorter than 20 bytes makes ReadInt64 fail, and this returns
      ' False.
      Type = _txtAsc.GetString(xBinRead.ReadBytes(10))
      If Type.Equals(cFleTypeBin) Then
        ' Skips the CrLf that WriteHeader puts after the tag.
        xBinRead.BaseStream.Position += 2
        LastEditPos = xBinRead.ReadInt64()
      Else
        Type = cFleTypeNo
        FileStream.Position = 0
        LastEditPos = 0
      End If
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      ReadHeader = False
    End Try
  End Function

  ''' <summary>
  ''' The header is 20 bytes: the ASCII tag and CrLf (10 + 2 bytes), then an Int64 at offset 12.
  ''' cHdrDataStart is a Long, so Write puts out 8 bytes; as an Integer it would write only 4 and
  ''' shift every item.
  ''' </summary>
  Private Function WriteHeader(ByRef FileStream As FileStream, ByVal Type As String) As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      WriteHeader = True
      Dim xBinWrt As New BinaryWriter(FileStream)
      xBinWrt.BaseStream.Position = 0
      If Type.Equals(cFleTypeBin) Then
        xBinWrt.Write(_txtAsc.GetBytes(Type & vbCrLf))
        xBinWrt.Write(cHdrDataStart)
      End If
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      WriteHeader = False
    End Try
  End Function

  Private Function SetEditPos(ByRef FS As FileStream, ByVal EditPos As Long) As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      SetEditPos = True
      Dim MyPos As Long = FS.Position
      Try
        Dim xBinWrt As New BinaryWriter(FS)
        ' Offset 12 is the Int64 right after the tag and CrLf.
        xBinWrt.BaseStream.Position = cHdrOffsetPos
        xBinWrt.Write(EditPos)
      Catch ex As Exception
        SetEditPos = False
      Finally
        ' Restores the caller's position, so appending or reading continues where it was.
        FS.Position = MyPos
      End Try
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      SetEditPos = False
    End Try
  End Function

  Private Function AppendBinData(ByRef FS As FileStream, ByRef Data() As Byte, ByVal SetHeader As Boolean) As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      AppendBinData = True
      Dim MyPos As Long = FS.Length
      FS.Position = MyPos
      FS.Write(Data, 0, Data.Length)
      If SetHeader Then
        ' The header records where the newly appended item starts, not the new file end. For
        ' example, a header-only file of 20 bytes gets a 30 byte item at 20; the header then holds
        ' 20 and the length is 50.
        AppendBinData = SetEditPos(FS, MyPos)
      End If
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      AppendBinData = False
    End Try
  End Function

  Private Function AppendItem(ByVal NewItem As Object) As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Dim MyFS As FileStream = Nothing
    Try
      AppendItem = True
      If _IsFileOwner = False Then
        AppendItem = False
        Exit Function
      End If
      If _FileInfo Is Nothing Then
        AppendItem = False
        Exit Function
      End If
      ' Öffnen / Anlegen
      If Not _FileInfo.Exists Then
        MyFS = OpenFile(False)
        ' A file created here gets the header before its first item. CreateNew fails if another
        ' process created the file in the meantime.
        If Not WriteHeader(MyFS, cFleTypeBin) Then
          AppendItem = False
          Exit Function
        End If
      Else
        MyFS = OpenFile(False)
        Dim Typ As String = String.Empty
        Dim LstPos As Long = 0
        If Not ReadHeader(MyFS, Typ, LstPos) Then
          AppendItem = False
          Exit Function
        End If
        ' An existing file without the tag is never appended to, because items would follow data
        ' of an unknown layout.
        If Not Typ.Equals(cFleTypeBin) Then
          _Logger.AddEntryWarn("No valid header. Found header: """ + Typ + """")
          AppendItem = False
          Exit Function
        End If
      End If
      If NewItem IsNot Nothing And MyFS IsNot Nothing Then
        ' Serialization runs under a lock on the item itself.
        SyncLock NewItem
          ' The item is serialized into memory first, so if GetBytes fails the file receives no
          ' bytes at all.
          Dim MyMStream As Stream = New MemoryStream()
          Dim MyBytes() As Byte = Nothing
          If Not CType(NewItem, IKsDistDataItem).GetBytes(MyMStream) Then
            AppendItem = False
            Exit Function
          End If
          MyBytes = CType(MyMStream, MemoryStream).ToArray()
          AppendItem = AppendBinData(MyFS, MyBytes, True)
        End SyncLock
        Exit Function
      Else
        AppendItem = False
        Exit Function
      End If
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      AppendItem = False
    Finally
      If MyFS IsNot Nothing Then _KFHlp.CloseFile(MyFS)
    End Try
  End Function

  Private Function ReadNewData() As Boolean
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Dim MyFS As FileStream = Nothing
    Try
      ReadNewData = True
      ' File öffnen
      MyFS = OpenFile(False)
      ' Header lesen
      Dim Typ As String = String.Empty
      Dim LstPos As Long = 0
      ' Without a prototype no item can be created, so nothing is read.
      If _ProtoType Is Nothing Then
        _Logger.AddEntryWarn("Can not read data! No prototype given!", MyMthdNme)
        ReadNewData = False
        Exit Function
      End If
      If Not ReadHeader(MyFS, Typ, LstPos) Then
        ReadNewData = False
        Exit Function
      End If
      ' Prüfung der Daten
      If Typ = cFleTypeNo Then
        ' Without a header there is no position to compare, so the whole file is read again
        ' whenever its write time is later than the last read.
        If _FileInfo.LastWriteTimeUtc <= _LastReadDte Then
          ReadNewData = True
          Exit Function
        Else
          ' Read All
        End If
      Else
        ' Reading is skipped only when the header position is past the data start and not beyond
        ' where the last read stopped. A position of 20 or less always reads, so a file rewritten
        ' by WriteToPublicFile is read again from the start of its data.
        If (LstPos <= _LastEdtPos) And (LstPos > cHdrDataStart) Then
          ReadNewData = True
          Exit Function
        Else
          ' Read All
        End If
      End If
      ' Lesen der Daten
      If Typ = cFleTypeBin Then
        If (_LastEdtPos > cHdrDataStart) And (_LastEdtPos <= LstPos) Then LstPos = _LastEdtPos Else LstPos = cHdrDataStart
      End If
      MyFS.Position = LstPos
      ' Über Stream lesen
      ' BIN
      Dim MyStrm As Stream = MyFS
      Dim MyCache As IKsDistDataItem = Nothing
      Do
        ' The loop ends when ReadItemBin returns Nothing, either at the end of the stream or when
        ' FromBytes fails. _LastEdtPos then holds wherever the stream was left.
        MyCache = ReadItemBin(MyStrm, ProtoType)
        If MyCache IsNot Nothing Then
          ' Add or update
          SyncLock _MyObj
            If ContainsKey(MyCache.ItemKey) Then
              Me.Item(MyCache.ItemKey) = MyCache
            Else
              List.Add(MyCache)
            End If
          End SyncLock
        End If
      Loop Until (MyCache Is Nothing) Or (_StopWork)
      ' The next call compares the header position against the position where this read stopped.
      _LastEdtPos = MyStrm.Position
      _LastReadDte = DateTime.UtcNow
      ' Fehler ?
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      ReadNewData = False
    Finally
      _KFHlp.CloseFile(MyFS)
    End Try
  End Function

  ' Read data as binary
  Private Function ReadItemBin(ByRef FS As Stream, ByVal ProtoType As Type) As IKsDistDataItem
    Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
    Try
      If FS Is Nothing Or ProtoType Is Nothing Then
        ReadItemBin = Nothing
        Exit Function
      End If
      ' At the end of the stream this returns Nothing, which is the normal end of the read loop.
      If FS.Position >= FS.Length Then
        ReadItemBin = Nothing
        Exit Function
      End If
      ' CreateInstance by name needs a public parameterless constructor. A type it cannot create
      ' or that does not implement IKsDistDataItem yields Nothing, which ends the read loop.
      Dim MyNewInst As Object = ProtoType.Assembly.CreateInstance(ProtoType.FullName)
      If Not TypeOf MyNewInst Is IKsDistDataItem Then
        ReadItemBin = Nothing
        Exit Function
      End If
      With CType(MyNewInst, IKsDistDataItem)
        ' FromBytes must consume exactly one item from the stream, because the next item is read
        ' from wherever it stops.
        If .FromBytes(FS) Then
          ReadItemBin = CType(MyNewInst, IKsDistDataItem)
        Else
          ReadItemBin = Nothing
        End If
      End With
    Catch ex As Exception
      _Logger.AddEntryErr(ex, MyMthdNme)
      ReadItemBin = Nothing
    End Try
  End Function

#End Region

#Region " IDisposable Support "
  Private _KFHlp As New ObleZa.Common20.FileHandling.FileHelp
  ' To detect redundant calls
  Private disposedValue As Boolean = False
  Private _IsDisposing As Boolean = False
  ''' <summary>
  ''' Gets a boolean value whether the instance is disposed (T) or not (F)
  ''' </summary>
  ''' <value>
  ''' readonly
  ''' </value>
  ''' <returns>
  ''' Boolean
  ''' </returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsDisposed() As Boolean
    Get
      Return disposedValue
    End Get
  End Property
  ''' <summary>
  ''' Gets a boolean value whether the instance dispose is running (T) or 
  ''' not (F)
  ''' </summary>
  ''' <value>
  ''' readonly
  ''' </value>
  ''' <returns>
  ''' Boolean
  ''' </returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsDisposing() As Boolean
    Get
      Return _IsDisposing
    End Get
  End Property

  ' IDisposable
  ''' <summary>
  ''' Releases the resources and stops the working thread.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      _IsDisposing = True
      ' Stop the working thread
      Dim MyMthdNme As String = KsStdHelper.GetSourceName(_Instance)
      If _MyThread IsNot Nothing Then
        ' _StopHndl is never reset here, so StartWork stays refused after disposal.
        _StopHndl = True
        _StopWork = True
        ' Wait for stop
        Try
          Dim ToutSg As Boolean = False
          Dim Start As DateTime = DateTime.UtcNow
          _Logger.AddEntryTrace("Stop working thread", MyMthdNme)
          Do
            System.Threading.Thread.Sleep(2)
            ToutSg = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 500
          Loop Until (ToutSg) Or (_MyThread Is Nothing)
          If _MyThread IsNot Nothing Then
            If ToutSg Then _Logger.AddEntryTrace("Could not stop thread (timeout 500 ms), try to abort ...", MyMthdNme)
            Try
              _MyThread.Abort()
            Catch aex As Exception
              _Logger.AddEntryErr(aex, MyMthdNme)
            End Try
            If _MyThread IsNot Nothing Then _Logger.AddEntryTrace("Aborting the workerthread failed!", MyMthdNme)
          End If
        Catch ex As Exception
          _Logger.AddEntryErr(ex, MyMthdNme)
        End Try
      End If
    End If
    ' Marked disposed even when the thread could not be stopped.
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  ''' <summary>
  ''' Dispose the object and supress finalize.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

End Class
End Namespace
