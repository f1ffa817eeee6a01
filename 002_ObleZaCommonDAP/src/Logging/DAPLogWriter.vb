' Buffers log items that pass a level filter and an entry-type filter, and writes them to a file
' as concatenated TLV strings. Add queues each accepted item, and once the queue holds at least
' HoldedItems entries it calls WriteData, which drains the whole queue into the file. Dispose
' writes whatever is still queued. AppendToFile is consulted only until a write succeeds: it
' decides whether an existing file is appended to or truncated, and after that every write
' appends. The constructors chain to the parameterless one so the five known types start accepted
' before the setters clamp and trim the given values.
Imports ObleZa.Common.DAP.Interfaces
Imports ObleZa.Common.DAP.Logging
Imports System.IO

Namespace Logging

    Public Class DAPLogWriter
        Implements IDisposable

#Region " Membervariables "
        'Used for the real construct and application of the Logfile.
        Private mStrLogFileName As String = ""
        Private mIntLogLevel As Integer = 50
        ''' <summary>
        ''' Indexed by the numeric entry type (slots 0 to 99); only the five types set in the
        ''' parameterless constructor start as True.
        ''' </summary>
        Private mBooAcceptLogTypes(99) As Boolean
        ''' <summary>
        ''' Flush threshold for Add, clamped to 0 to 1000; with 0 or 1, every accepted item triggers
        ''' a write.
        ''' </summary>
        Private mIntHoldedItems As Integer = 100
        ''' <summary>
        ''' Read by WriteData only while mBooFirstCall is True.
        ''' </summary>
        Private mBooAppend As Boolean = True
        ''' <summary>
        ''' Cleared only after a write completes without exception; from then on every write
        ''' appends.
        ''' </summary>
        Private mBooFirstCall As Boolean = True
        ''' <summary>
        ''' Pending items; WriteData dequeues them, so after a completed write the queue is empty.
        ''' </summary>
        Private mQueData As New DAPTlvLogItemQueue
#End Region
#Region " Constructors "
        Public Sub New()
            mBooAcceptLogTypes(CInt(KsDAPLogEntryType.LogEntry)) = True
            mBooAcceptLogTypes(CInt(KsDAPLogEntryType.ErrorEntry)) = True
            mBooAcceptLogTypes(CInt(KsDAPLogEntryType.MsgEntry)) = True
            mBooAcceptLogTypes(CInt(KsDAPLogEntryType.TraceEntry)) = True
            mBooAcceptLogTypes(CInt(KsDAPLogEntryType.UserDefEntry)) = True
        End Sub

        Public Sub New(ByVal LogFile As String)
            ' Chaining to the parameterless constructor sets the accepted types before the setters
            ' run.
            Me.New()
            Me.LogFile = LogFile
        End Sub

        Public Sub New(ByVal LogFile As String, ByVal LogLevel As Integer)
            Me.New()
            Me.LogFile = LogFile
            Me.LogLevel = LogLevel
        End Sub

        Public Sub New(ByVal LogFile As String, ByVal LogLevel As Integer, ByVal HoldedItems As Integer)
            Me.New()
            Me.LogFile = LogFile
            Me.LogLevel = LogLevel
            Me.HoldedItems = HoldedItems
        End Sub
#End Region

#Region " Public Properies "

        Public Property LogFile() As String
            Get
                Return mStrLogFileName & ""
            End Get
            Set(ByVal value As String)
                ' Concatenation turns Nothing into an empty string so Trim cannot fail; "  app.log
                ' " is stored as "app.log".
                mStrLogFileName = value & ""
                mStrLogFileName = mStrLogFileName.Trim
            End Set
        End Property

        Public Property LogLevel() As Integer
            Get
                Return mIntLogLevel
            End Get
            Set(ByVal value As Integer)
                ' Clamped, not rejected: -5 becomes 0 and 150 becomes 99.
                Select Case value
                    Case Is < 0
                        mIntLogLevel = 0
                    Case Is > 99
                        mIntLogLevel = 99
                    Case Else
                        mIntLogLevel = value
                End Select
            End Set
        End Property

        Public Property HoldedItems() As Integer
            Get
                Return mIntHoldedItems
            End Get
            Set(ByVal value As Integer)
                ' Clamped to 0 to 1000, so 2500 is stored as 1000.
                Select Case value
                    Case Is < 0
                        mIntHoldedItems = 0
                    Case Is > 1000
                        mIntHoldedItems = 1000
                    Case Else
                        mIntHoldedItems = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Default property indexed by entry type; the enum value must lie within 0 to 99 because
        ''' it indexes the array directly.
        ''' </summary>
        Default Public Property AcceptedTypes(ByVal EntryType As KsDAPLogEntryType) As Boolean
            Get
                Return mBooAcceptLogTypes(CInt(EntryType))
            End Get
            Set(ByVal value As Boolean)
                ' Only the five known types can be switched on; any other type in range is forced
                ' to False.
                Select Case EntryType
                    Case KsDAPLogEntryType.LogEntry, _
                         KsDAPLogEntryType.ErrorEntry, _
                         KsDAPLogEntryType.MsgEntry, _
                         KsDAPLogEntryType.TraceEntry
                        mBooAcceptLogTypes(CInt(EntryType)) = value
                    Case KsDAPLogEntryType.UserDefEntry
                        mBooAcceptLogTypes(CInt(EntryType)) = value
                    Case Else
                        'At the moment not supported --> always false.
                        mBooAcceptLogTypes(CInt(EntryType)) = False
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Changing this after a write has succeeded has no effect, because WriteData then always
        ''' appends.
        ''' </summary>
        Public Property AppendToFile() As Boolean
            Get
                Return mBooAppend
            End Get
            Set(ByVal value As Boolean)
                mBooAppend = value
            End Set
        End Property

#End Region

#Region " Public Functions "
        ''' <summary>
        ''' Status codes: 0 stored (and written, if the threshold was reached), 1 level below
        ''' LogLevel, 2 type not accepted, 3 queue refused the item, 4 the write failed. With
        ''' HoldedItems 100, the 99th accepted item just returns 0, while the 100th triggers
        ''' WriteData and empties the queue.
        ''' </summary>
        Public Function Add(ByVal LogItem As IDapLogItem) As Integer
            If (LogItem.LogLevel >= mIntLogLevel) Then
                If (mBooAcceptLogTypes(CInt(LogItem.EntryType))) Then
                    If (mQueData.Add(LogItem)) Then
                        ' Using >= rather than = means that, when opening the file failed and left
                        ' the queue full, each later Add tries the write again.
                        If (mQueData.Count >= mIntHoldedItems) Then
                            ' The live queue is passed in, so WriteData empties mQueData itself.
                            If (Me.WriteData(mQueData, mStrLogFileName)) Then
                                Return 0
                            Else
                                Return 4
                            End If
                        End If
                        Return 0
                    Else
                        Return 3
                    End If
                Else
                    Return 2
                End If
            Else
                Return 1
            End If
        End Function

#End Region

#Region " Private Functions "
        Private Function WriteData(ByVal xData As DAPTlvLogItemQueue, ByVal xLogFile As String) As Boolean
            ' Holds the success result returned to the caller: True unless the Catch block runs.
            Dim hasErr As Boolean = True
            Dim fs As FileStream
            Dim OperationMode As FileMode
            ' The mode used for every call after the first successful write; Append creates the
            ' file if it is missing.
            OperationMode = FileMode.Append

            If mBooFirstCall Then
                If mBooAppend Then
                    OperationMode = FileMode.Append
                Else
                    ' Without append, an existing file is emptied with Truncate and a missing one
                    ' is made with CreateNew. Truncate throws on a missing file and CreateNew
                    ' throws on an existing one, hence the existence check.
                    Dim fi As New FileInfo(xLogFile)
                    If fi.Exists Then
                        OperationMode = FileMode.Truncate
                    Else
                        OperationMode = FileMode.CreateNew
                    End If
                End If
            End If
            fs = Nothing
            Try
                fs = New FileStream(xLogFile, OperationMode)
                Dim objWrt As New StreamWriter(fs)
                Dim itm As IDapTlvBase
                ' Items leave the queue as they are written, so an exception part way through
                ' leaves only the items not yet dequeued.
                Do While xData.Count > 0
                    ' Each queued item must also implement IDapTlvBase; otherwise DirectCast
                    ' throws and the write is reported as failed.
                    itm = DirectCast(xData.Dequeue(), IDapTlvBase)
                    objWrt.Write(itm.ToTLV)
                Loop
                ' Flushing pushes the buffered text into the stream before Close, which also
                ' closes fs.
                objWrt.Flush()
                objWrt.Close()
                ' Reached only when every step above succeeded, so a failed first write keeps the
                ' Append or Truncate choice for the next attempt.
                mBooFirstCall = False

            Catch ex As Exception
                hasErr = False
            Finally
                If (Not fs Is Nothing) Then
                    ' After the writer has closed the stream, CanWrite is False, so this Flush
                    ' runs only when an exception left fs open.
                    If fs.CanWrite Then fs.Flush()
                    fs.Close()
                End If
            End Try

            Return hasErr
        End Function

#End Region

#Region " Some Thoughts "

#End Region


#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Writes any items still queued, once and only on an explicit Dispose, and its
                    ' result is ignored. Even with an empty queue the file is opened, so it may be
                    ' created, or truncated on a first call without append.
                    WriteData(mQueData, mStrLogFileName)
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#End Region


    End Class

End Namespace
