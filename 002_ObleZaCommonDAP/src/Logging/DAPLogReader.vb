' Holds the filter settings for reading a log file (file name, minimum level, accepted entry types
' and a held-item count) together with a collection for accepted items. Every constructor first
' runs the parameterless one, which marks the five known entry types as accepted. The given values
' then pass through the property setters, so trimming and clamping apply. ReadData empties the
' collection and tries to open the named file, reporting through ResOk whether opening worked. The
' private Add applies the level filter first, then the type filter, before storing an item.
Imports ObleZa.Common.DAP.Interfaces
Imports ObleZa.Common.DAP.Logging
Imports System.IO

Namespace Logging

    Public Class DAPLogReader
        Implements IDisposable

#Region " Enums and Structures "

#End Region

#Region " Membervariables "
        'Used for the real construct and application of the Logfile.
        Private mStrLogFileName As String = ""
        ''' <summary>
        ''' Minimum level an item must reach to pass Add; the setter keeps it within 0 to 99 and the
        ''' default is 50.
        ''' </summary>
        Private mIntLogLevel As Integer = 50
        ''' <summary>
        ''' Indexed directly by the numeric value of the entry type, so it has slots 0 to 99; only
        ''' the five types set in the parameterless constructor start as True and every other slot
        ''' starts False.
        ''' </summary>
        Private mBooAcceptLogTypes(99) As Boolean
        ''' <summary>
        ''' Clamped to 0 to 1000 by its setter; in this class it is only stored and returned.
        ''' </summary>
        Private mIntHoldedItems As Integer = 100
        ''' <summary>
        ''' Receives accepted items; ReadData replaces it with a new, empty collection on each call.
        ''' </summary>
        Private mColData As New DAPTlvLogItemCollection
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
            ' below run.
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
                ' Concatenating with the empty string hands callers an empty string instead of
                ' Nothing.
                Return mStrLogFileName & ""
            End Get
            Set(ByVal value As String)
                ' Concatenation turns Nothing into an empty string, so the Trim on the next line
                ' cannot fail; for example "  app.log " is stored as "app.log".
                mStrLogFileName = value & ""
                mStrLogFileName = mStrLogFileName.Trim
            End Set
        End Property

        Public Property LogLevel() As Integer
            Get
                Return mIntLogLevel
            End Get
            Set(ByVal value As Integer)
                ' Out-of-range values are clamped, not rejected: -5 becomes 0 and 150 becomes 99.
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
                ' Same clamping with an upper bound of 1000, so 2500 is stored as 1000 and -1 as
                ' 0.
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
        ''' Default property, so reader(KsDAPLogEntryType.ErrorEntry) reads or sets the flag; the
        ''' enum value must lie within 0 to 99 because it indexes the array directly.
        ''' </summary>
        Default Public Property AcceptedTypes(ByVal EntryType As KsDAPLogEntryType) As Boolean
            Get
                Return mBooAcceptLogTypes(CInt(EntryType))
            End Get
            Set(ByVal value As Boolean)
                ' Only the five known types can be switched on; any other type in range is forced
                ' to False whatever value is assigned.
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

#End Region

#Region " Public Functions "

#End Region

#Region " Private Functions "
        ''' <summary>
        ''' Status codes: 0 stored, 1 level below LogLevel, 2 type not accepted, 3 the collection
        ''' refused the item. The level test runs first, so an item failing both tests yields 1;
        ''' with LogLevel 50, an item at level 49 gives 1 and one at 50 goes on to the type test.
        ''' </summary>
        Private Function Add(ByVal LogItem As IDapLogItem) As Integer
            If (LogItem.LogLevel >= mIntLogLevel) Then
                If (mBooAcceptLogTypes(CInt(LogItem.EntryType))) Then
                    If (mColData.Add(LogItem)) Then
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

#Region " Some Thoughts "

#End Region


        ''' <summary>
        ''' ResOk starts True and turns False only when an exception occurs, for example a missing
        ''' file, because FileMode.Open never creates one.
        ''' </summary>
        Public Function ReadData(ByRef ResOk As Boolean) As DAPTlvLogItemCollection
            ResOk = True

            Dim fs As FileStream
            Dim OperationMode As FileMode
            Dim resC As DAPTlvLogItemCollection

            OperationMode = FileMode.Open
            resC = Nothing
            fs = Nothing


            Try
                ' The collection is reset before the file is touched, so items from an earlier
                ' call are dropped even when opening fails.
                mColData = New DAPTlvLogItemCollection
                fs = New FileStream(LogFile, OperationMode)

                Dim objWrt As New StreamReader(fs)
                ' Closing the StreamReader also closes the FileStream beneath it; closing that
                ' stream again in Finally is allowed by FileStream.
                objWrt.Close()

            Catch ex As Exception
                ResOk = False
                resC = Nothing
            Finally
                ' fs stays Nothing when the FileStream constructor threw, and this check keeps
                ' Finally from raising a second exception.
                If Not fs Is Nothing Then
                    fs.Close()
                End If
            End Try

            Return resC
        End Function


#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
            End If
            ' Nothing is released here; the flag only records that Dispose ran.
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
