Imports System.Threading
Imports System.IO
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.Logging.Server
Imports ObleZa.Common20.FileHandling

Namespace Transport

   Public Class KsTrnspContainerMultiplexer
      Implements IDisposable
      '-> Contains code being executed in a thread
      '  Implements a number of methods to provide thread-safe access to the hosted code
      '------------------------------------------------------------------------------

      ''' <summary>
      ''' Standard formating string for timestamp in file names to create new container-files<br />
      ''' Must be in a form to build valid file names, format output in UTC
      ''' </summary>
      Public Const cFmtFileName As String = "yyyyMMdd\_HHmmss\_fff"
      ''' <summary>
      '''  Standard file-extension for transport-container-files
      ''' </summary>
      Public Const cFileExt As String = ".KDTC"

      Private Const cDirError As String = "Errors"
      Private Const cDirTimeOut As String = "TimeOut"
      Private Const cDirMisc As String = "Misc"
      Private Const cDirHandler As String = "Handler"
      Private Const cDirUnknwn As String = "Unknown"

      ''' <summary>
      ''' These flags mark a thread that is not running; see ThreadIsWorking.
      ''' </summary>
      Private Const cThrdStopMask As Integer = ThreadState.Unstarted Or
                                               ThreadState.Stopped Or
                                               ThreadState.Aborted Or
                                               ThreadState.Suspended
      ''' <summary>
      '''  My actual thread-object
      ''' </summary>
      Private _MyThread As Thread = Nothing
      ''' <summary>
      ''' Stop current thread?
      ''' </summary>
      Protected _StopWork As Boolean = False

      ''' <summary>
      ''' Name of the multiplexer
      ''' </summary>
      ''' <remarks>Default: Empty string -&gt; Use type</remarks>
      Protected _MyName As String = String.Empty

      ''' <summary>
      ''' Char to use as separator for directory strings
      ''' </summary>
      Protected cSepStr As String = Path.AltDirectorySeparatorChar
      ''' <summary>
      ''' Base-directory (base folder) for the whole Multiplexer
      ''' </summary>
      Protected _DirBase As DirectoryInfo
      ''' <summary>
      ''' Timeout-directory for the whole Multiplexer
      ''' </summary>
      Protected _DirTimeOut As DirectoryInfo
      ''' <summary>
      ''' Handler-directory for the whole multiplexer - will contain one subdir for every handler
      ''' </summary>
      Protected _DirHndlr As DirectoryInfo
      ''' <summary>
      ''' Common-Error-directory for the whole multiplexer - e.g. Application-Error-Directory
      ''' </summary>
      Protected _DirErrCmn As DirectoryInfo
      ''' <summary>
      ''' Common-Misc-directory for the whole multiplexer
      ''' </summary>
      Protected _DirMiscCmn As DirectoryInfo
      ''' <summary>
      ''' Act. Unknows-directory for the whole multiplexer
      ''' </summary>
      Protected _DirUnknown As DirectoryInfo

      ''' <summary>
      ''' Object containing the combined logging-composite: Servercom, Trace, Error &amp; Standard combined
      ''' </summary>
      Protected _Logger As New KsCombinedLogWrapper
      ''' <summary>
      ''' Count of next Container-File to move
      ''' </summary>
      Protected _NextItemCounter As Integer = 0

      ''' <summary>
      ''' The List of all handlers that should be used
      ''' </summary>
      Protected _HdlrList As New List(Of KsTrnspContainerHandler)
      ''' <summary>
      ''' Age in msec a container-file has before it should be handled - to avoid blocking and skipping when writing files from other proccessing
      ''' </summary>
      Protected _ContAgeBeforeHandle As Integer = 250

      ''' <summary>
      ''' Interval to check for new datafiles in directory in msec
      ''' </summary>
      Protected _DirCheckInterv As Integer = 1500
      ''' <summary>
      ''' Long interval in msec to check for new files in the DirectoryToWatch
      ''' if no files comes in for a longer time
      ''' </summary>
      Protected _DirCheckLongInterv As Integer = 3000

      ''' <summary>
      ''' Max. time span in sec for an transport-action to timeout (eg. fail transmitting a container to an external system)
      ''' </summary>
      Protected _MaxActnTmeOut As Integer = 120
      ''' <summary>
      ''' Max. time span in sec for an successful transport-action to time out.Use to determine 'connection' on an more async. na
      ''' </summary>
      Protected _MaxActnOkTme As Integer = 120
      ''' <summary>
      ''' Max. items/files to queue on fast processing to avoid blocking issues with slow devices in one transport-line
      ''' </summary>
      Protected _MaxQueueItems As Integer = 1000


      ''' <summary>
      ''' The constructor
      ''' </summary>
      ''' <param name="LogEng">A log-engine used for central logging at the multiplexer -level. MUST BE AN KsSimpleAppLogger, KsStandardLog or KsSvrLoggerBase.</param>
      ''' <param name="xBaseDir">The Base-directory</param>
      Public Sub New(ByVal LogEng As Object, ByVal xBaseDir As DirectoryInfo)

         If LogEng IsNot Nothing Then
            ' Only the first matching type is used. Any other object leaves _Logger without a log
            ' engine set from here.
            Select Case True
               Case TypeOf LogEng Is KsSimpleAppLogger
                  _Logger.LogEngine = CType(LogEng, KsSimpleAppLogger)
               Case TypeOf LogEng Is KsStandardLogger
                  _Logger.LogStandard = CType(LogEng, KsStandardLogger)
               Case TypeOf LogEng Is KsSvrLoggerBase
                  _Logger.LogServer = CType(LogEng, KsSvrLoggerBase)
            End Select
         End If
         ' The directory is only stored here. The working folders are created by Init when the
         ' handler is started.
         BaseDirectory = xBaseDir 'setter --> also creates working directories
         ' The counter is shared by all instances and starts again at 1 instead of overflowing.
         If shdMyInstanceCounter < Long.MaxValue Then
            shdMyInstanceCounter += 1
         Else
            shdMyInstanceCounter = 1
         End If
         _MyInstanceNo = shdMyInstanceCounter
      End Sub

      ''' <summary>
      ''' Number of this instance, taken from the shared counter at construction
      ''' </summary>
      Private _MyInstanceNo As Long = 0

      Public Property MpxName As String
         Get
            Return _MyName
         End Get
         Set(value As String)
            ' Prefixing String.Empty turns Nothing into an empty string before Trim.
            _MyName = (String.Empty & value).Trim
         End Set
      End Property

      Public Property ActionTimeout As Integer
         Get
            Return _MaxActnTmeOut
         End Get
         Set(value As Integer)
            If value < 0 Then value = 0
            _MaxActnTmeOut = value
         End Set
      End Property

      Public Property ActionTimeoutOK As Integer
         Get
            Return _MaxActnOkTme
         End Get
         Set(value As Integer)
            If value < 0 Then value = 0
            _MaxActnOkTme = value
         End Set
      End Property

      Public Property MaxQueueItems As Integer
         Get
            Return _MaxQueueItems
         End Get
         Set(value As Integer)
            If value < 0 Then value = 0
            _MaxQueueItems = value
         End Set
      End Property


      Public ReadOnly Property ThreadIsWorking As Boolean
         Get
            Dim CurThrd As Thread = _MyThread
            If CurThrd Is Nothing Then Return False
            ' Any of the stop-type flags makes the thread count as not working. Unstarted covers a
            ' created thread whose Start has not run yet. WaitSleepJoin is not in the mask, so a
            ' worker inside Thread.Sleep still counts as working.
            If CurThrd.ThreadState And cThrdStopMask Then Return False
            Return True
         End Get
      End Property

      Public Property ContainerAgeBeforeHandle As Integer
         Get
            Return _ContAgeBeforeHandle
         End Get
         Set(value As Integer)
            ' Values below 50 ms are raised to 50.
            If value < 50 Then value = 50
            _ContAgeBeforeHandle = value
         End Set
      End Property

      Public Property CheckIntervallDirectory As Integer
         Get
            Return _DirCheckInterv
         End Get
         Set(value As Integer)
            If value < 100 Then value = 100
            _DirCheckInterv = value
            ' Keeps the long interval above the short one. Example: setting 5000 while the long
            ' interval is 3000 makes the long interval 10000.
            If _DirCheckInterv > _DirCheckLongInterv Then
               _DirCheckLongInterv = _DirCheckInterv * 2
            End If
         End Set
      End Property

      Public Property CheckLongIntervalDirectory As Integer
         Get
            Return _DirCheckLongInterv
         End Get
         Set(value As Integer)
            ' Example: with a short interval of 1500, a value of 1000 becomes 3000.
            If value < _DirCheckInterv Then value = _DirCheckInterv * 2
            _DirCheckLongInterv = value
         End Set
      End Property

      Public Property BaseDirectory As DirectoryInfo
         Get
            Return _DirBase
         End Get
         Set(value As DirectoryInfo)
            ' The base folder cannot be changed while the worker runs. The value is ignored then.
            If Not ThreadIsWorking Then
               _DirBase = value
            End If
         End Set
      End Property

      ''' <summary>
      ''' Add one handler for container-demultiplexing
      ''' </summary>
      ''' <param name="Handler">The handler-object</param>
      ''' <param name="SetPresetsValues">Set the preset values (From mulitplexer to handler)?</param>
      Public Function [AddHandler](ByVal Handler As KsTrnspContainerHandler, ByVal SetPresetsValues As Boolean) As Boolean
         Dim MyTrace As String = KsStdHelper.GetSourceName

         Try
            [AddHandler] = True
            ' The handler list may only change while the thread is stopped, because the worker and
            ' Init iterate over it.
            If ThreadIsWorking Or DoDisposing Or Handler Is Nothing Then
               Return False
            End If
            If _DirBase Is Nothing Then
               Return False
            End If
            '-> Name ok and free?
            For Each CurHndlr As KsTrnspContainerHandler In _HdlrList
               ' Names are compared without regard to case, because each name becomes a folder
               ' name under the Handler folder.
               If CurHndlr.HandlerName.ToUpper.Equals(Handler.HandlerName.ToUpper) Then
                  Return False
               End If
            Next
            '-> Set preset values?
            If SetPresetsValues Then
               Handler.MaxQueueItems = MaxQueueItems
               Handler.ActionTimeout = ActionTimeout
               Handler.ActionTimeoutOK = ActionTimeoutOK
               ' The short interval is copied before the long one. In this class's own setters the
               ' long value is checked against the short one.
               Handler.CheckIntervallDirectory = CheckIntervallDirectory
               Handler.CheckLongIntervalDirectory = CheckLongIntervalDirectory
            End If
            _HdlrList.Add(Handler)
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
            Return False
         End Try
      End Function
      ''' <summary>
      ''' Add one handler for container-demultiplexing
      ''' </summary>
      ''' <param name="Handler">The handler-object</param>
      Public Function [AddHandler](ByVal Handler As KsTrnspContainerHandler) As Boolean
         Return [AddHandler](Handler, True)
      End Function

      Public Sub ClearHandler()
         Dim MyTrace As String = KsStdHelper.GetSourceName

         Try
            If ThreadIsWorking Or DoDisposing Then Exit Sub
            _HdlrList.Clear()
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
         End Try
      End Sub

      Public Function GetInfoItems(ByVal FastRequest As Boolean) As KsTrnspContainerHandlerInfoItems
         'Generate information-items for this multiplexer und its handlers
         Dim InfoMpx As KsTrnspContainerHandlerInfoItem
         Dim Result As KsTrnspContainerHandlerInfoItems
         Dim CurInfoHndlr As KsTrnspContainerHandlerInfoItem
         Dim ListDirsBase As Microsoft.VisualBasic.Collection
         Dim ListDirsErrCmn As Microsoft.VisualBasic.Collection
         Dim ListDirsMiscCmn As Microsoft.VisualBasic.Collection
         Dim ListDirsUnknown As Microsoft.VisualBasic.Collection
         Dim ListDirsTimeOut As Microsoft.VisualBasic.Collection

         Try
            '-> Common settings for multiplexer
            InfoMpx = New KsTrnspContainerHandlerInfoItem
            InfoMpx.IsMultiplexer = True
            If String.IsNullOrEmpty(MpxName) Then
               ' Uses the shared counter's value taken when this instance was created.
               InfoMpx.HandlerName = "Multiplexer" & _MyInstanceNo.ToString
            Else
               InfoMpx.HandlerName = MpxName
            End If
            '-> Gather any pathes/foldername only once!
            ListDirsBase = New Microsoft.VisualBasic.Collection
            ' Keys are upper-case paths. A folder shared by several handlers, such as the common
            ' Error folder, is counted only once.
            If _DirBase IsNot Nothing Then ListDirsBase.Add(_DirBase.FullName, _DirBase.FullName.ToUpper)
            ListDirsErrCmn = New Microsoft.VisualBasic.Collection
            If _DirErrCmn IsNot Nothing Then ListDirsErrCmn.Add(_DirErrCmn.FullName, _DirErrCmn.FullName.ToUpper)
            ListDirsMiscCmn = New Microsoft.VisualBasic.Collection
            If _DirMiscCmn IsNot Nothing Then ListDirsMiscCmn.Add(_DirMiscCmn.FullName, _DirMiscCmn.FullName.ToUpper)
            ListDirsUnknown = New Microsoft.VisualBasic.Collection
            If _DirUnknown IsNot Nothing Then ListDirsUnknown.Add(_DirUnknown.FullName, _DirUnknown.FullName.ToUpper)
            ListDirsTimeOut = New Microsoft.VisualBasic.Collection
            If _DirTimeOut IsNot Nothing Then ListDirsTimeOut.Add(_DirTimeOut.FullName, _DirTimeOut.FullName.ToUpper)
            '-> Add multiplexer-item
            Result = New KsTrnspContainerHandlerInfoItems
            Result.Add(InfoMpx)
            '-> Lets go for infos of the handlers
            For Each MyHndlr As KsTrnspContainerHandler In _HdlrList
               '-> Add info to result
               Result.Add(MyHndlr.GetInfoItem(FastRequest))
               '-> Compare and add folder values to list
               If MyHndlr.BaseDirectory IsNot Nothing AndAlso MyHndlr.BaseDirectory.Exists Then
                  ' Collection.Add throws on a duplicate key, so presence is checked first.
                  If Not ListDirsBase.Contains(MyHndlr.BaseDirectory.FullName.ToUpper) Then ListDirsBase.Add(MyHndlr.BaseDirectory.FullName, MyHndlr.BaseDirectory.FullName.ToUpper)
               End If
               If Not MyHndlr.ErrorDirectory Is Nothing And MyHndlr.ErrorDirExists() Then
                  If Not ListDirsErrCmn.Contains(MyHndlr.ErrorDirectory.FullName.ToUpper) Then ListDirsErrCmn.Add(MyHndlr.ErrorDirectory.FullName, MyHndlr.ErrorDirectory.FullName.ToUpper)
               End If
               If Not MyHndlr.MiscDirectory Is Nothing And MyHndlr.MiscDirExists() Then
                  If Not ListDirsMiscCmn.Contains(MyHndlr.MiscDirectory.FullName.ToUpper) Then ListDirsMiscCmn.Add(MyHndlr.MiscDirectory.FullName, MyHndlr.MiscDirectory.FullName.ToUpper)
               End If
               If Not MyHndlr.TimeOutDirectory Is Nothing And MyHndlr.TimeoutDirExists() Then
                  If Not ListDirsTimeOut.Contains(MyHndlr.TimeOutDirectory.FullName.ToUpper) Then ListDirsTimeOut.Add(MyHndlr.TimeOutDirectory.FullName, MyHndlr.TimeOutDirectory.FullName.ToUpper)
               End If
               If Not MyHndlr.UnknownDirectory Is Nothing And MyHndlr.UnknownDirExists() Then
                  If Not ListDirsUnknown.Contains(MyHndlr.UnknownDirectory.FullName.ToUpper) Then ListDirsUnknown.Add(MyHndlr.UnknownDirectory.FullName, MyHndlr.UnknownDirectory.FullName.ToUpper)
               End If
            Next
            '-> Ok: Evaluated all Handler-infos. now go for multiplexer-info
            For i As Integer = 1 To Result.Count - 1
               CurInfoHndlr = Result.Item(i)
               With InfoMpx
                  .CounterError += CurInfoHndlr.CounterError
                  .CounterMisc += CurInfoHndlr.CounterMisc
                  .CounterOK += CurInfoHndlr.CounterOK
                  .CounterOkBytes += CurInfoHndlr.CounterOkBytes
                  .CounterRetry += CurInfoHndlr.CounterRetry
                  .CounterTimeout += CurInfoHndlr.CounterTimeout
                  .CounterUnknown += CurInfoHndlr.CounterUnknown
                  If CurInfoHndlr.LastOkDate > InfoMpx.LastOkDate Then .LastOkDate = CurInfoHndlr.LastOkDate
                  If CurInfoHndlr.LastActnDate > InfoMpx.LastActnDate Then .LastActnDate = CurInfoHndlr.LastActnDate
               End With
               CurInfoHndlr = Nothing
            Next
            '-> Get items for global folder
            InfoMpx.DataDate = DateTime.UtcNow
            For Each DirStr As String In ListDirsBase
               Try
                  ' Only files directly in each folder are counted. A folder that cannot be read
                  ' is skipped so the other counts still get reported.
                  InfoMpx.ItemsHandler += My.Computer.FileSystem.GetFiles(DirStr).Count
               Catch ex As Exception
                  '-> DO NOTHING!
               End Try
            Next
            For Each DirStr As String In ListDirsErrCmn
               Try
                  InfoMpx.ItemsError += My.Computer.FileSystem.GetFiles(DirStr).Count
               Catch ex As Exception
                  '-> DO NOTHING!
               End Try
            Next
            For Each DirStr As String In ListDirsTimeOut
               Try
                  InfoMpx.ItemsTimeOut += My.Computer.FileSystem.GetFiles(DirStr).Count
               Catch ex As Exception
                  '-> DO NOTHING!
               End Try
            Next
            For Each DirStr As String In ListDirsMiscCmn
               Try
                  InfoMpx.ItemsMisc += My.Computer.FileSystem.GetFiles(DirStr).Count
               Catch ex As Exception
                  '-> DO NOTHING!
               End Try
            Next
            For Each DirStr As String In ListDirsUnknown
               Try
                  InfoMpx.ItemsUnknown += My.Computer.FileSystem.GetFiles(DirStr).Count
               Catch ex As Exception
                  '-> DO NOTHING!
               End Try
            Next
            Return Result
         Catch ex As Exception
            ' On any error the caller gets an empty set rather than a partial one.
            Return New KsTrnspContainerHandlerInfoItems
         End Try
      End Function

      Public Function AddContainer(ByVal Container As KsDataTrnspContainer, ByVal Format As KsDtaTrnspContFormat) As Boolean
         Dim MyTrace As String = KsStdHelper.GetSourceName
         Dim NewFileInfo As FileInfo
         Dim MaxCount As Integer

         Dim TmpStr As String


         Try
            AddContainer = True
            ' The container is written into the base folder. The worker picks it up once it is at
            ' least ContainerAgeBeforeHandle ms old.
            If DoDisposing Or (_DirBase Is Nothing) Then Return False
            If (_DirBase Is Nothing) OrElse (Not _DirBase.Exists) Then Return False
            '-> Generate new filename (target filename following the formating according -> Pattern: "yyyyMMdd\_HHmmss\_fff"
            NewFileInfo = Nothing
            MaxCount = 50
            ' The name carries UTC time to the millisecond, pattern yyyyMMdd_HHmmss_fff.KDTC. On a
            ' clash the loop retries up to 50 times until the clock moves on to a free name. It
            ' returns False if none is found.
            Do
               TmpStr = _DirBase.FullName & cSepStr & _
                        System.DateTime.UtcNow.ToString(cFmtFileName) & cFileExt
               NewFileInfo = New FileInfo(TmpStr)
               MaxCount -= 1
               If NewFileInfo.Exists Then Thread.Sleep(1)
            Loop Until Not NewFileInfo.Exists Or MaxCount < 1
            '-> If file doesn't exists: Write file
            If Not NewFileInfo.Exists Then
               AddContainer = Container.WriteToFile(NewFileInfo, False, Format)
            Else
               '-> Unable to find unique filename!
               Return False
            End If
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Starts the handler
      ''' </summary>
      Public Function StartHandler() As Boolean
         Dim MyTrace As String = KsStdHelper.GetSourceName

         Try
            StartHandler = True
            If DoDisposing Or _StopWork Then Return False
            If ThreadIsWorking Then Return True
            If _DirBase Is Nothing Then
               _Logger.AddError("CAN NOT START: No valid basedirectory-object!", MyTrace)
               Return False
            End If
            If _HdlrList.Count = 0 Then
               _Logger.AddError("CAN NOT START: No handler set!", MyTrace)
               Return False
            End If
            ' Init runs on the caller's thread before the worker starts. Folder set-up, recovery
            ' of leftover files, handler start and the first distribution pass are all finished
            ' when StartHandler returns.
            Init()
            _MyThread = New Thread(AddressOf DoWork)
            ' A background thread does not keep the process alive on exit.
            _MyThread.IsBackground = True
            _MyThread.Start()
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
            Return False
         End Try
      End Function
      ''' <summary>
      ''' Stops the handler if running
      ''' </summary>
      Public Function StopHandler() As Boolean
         Dim MyTrace As String = KsStdHelper.GetSourceName
         Dim StrtTme As DateTime
         Dim TmeOutOc As Boolean

         Try
            StopHandler = True
            If DoDisposing Or _StopWork Or Not ThreadIsWorking Then Exit Function
            _StopWork = True
            StrtTme = DateTime.UtcNow
            TmeOutOc = False
            Do
               ' Busy-waits for up to 1500 ms without sleeping, for the worker to see _StopWork at
               ' its next check.
               TmeOutOc = (DateTime.UtcNow.Subtract(StrtTme).TotalMilliseconds > 1500)
            Loop Until Not ThreadIsWorking Or TmeOutOc Or DoDisposing
            ' Handlers are stopped only when the multiplexer thread has ended. Otherwise it could
            ' go on moving files into folders of stopped handlers.
            If ThreadIsWorking Then
               _Logger.AddSysMsg("Stop multiplexer (container) FAILED", MyTrace)
            Else
               For Each CurHndlr As KsTrnspContainerHandler In _HdlrList
                  CurHndlr.StopHandler()
               Next
            End If
            Return (Not ThreadIsWorking)
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
            Return False
         Finally
            ' Resetting the flag here is required: StartHandler refuses to run while _StopWork is
            ' set, so without this a stopped multiplexer could never be started again.
            _StopWork = False
         End Try
      End Function


      Private Sub DoWork()
         Dim MyTrace As String = KsStdHelper.GetSourceName
         Dim LastDirCheck As Date
         Dim NextDirCheck As Date
         Dim LastCheckedItems As Integer
         Dim LastMovedItems As Integer

         Try
            LastDirCheck = DateTime.UtcNow
            ' Init has already run one distribution pass, so the first check in this loop waits
            ' one short interval.
            NextDirCheck = DateTime.UtcNow.AddMilliseconds(_DirCheckInterv) 'On first run, we will generate a dir-check
            LastCheckedItems = 0
            LastMovedItems = 0
            Do
               '-> Read files in base directory
               If DateTime.UtcNow >= NextDirCheck Then
                  '-> CheckFiles
                  LastMovedItems = MultiplexFiles()
                  ' An empty pass switches to the long interval. Example with defaults: no files
                  ' gives the next check 3000 ms later, any file found gives 1500 ms.
                  If LastMovedItems < 1 Then
                     NextDirCheck = DateTime.UtcNow.AddMilliseconds(_DirCheckLongInterv)
                  Else
                     NextDirCheck = DateTime.UtcNow.AddMilliseconds(_DirCheckInterv)
                  End If
                  LastDirCheck = DateTime.UtcNow
               End If
               '-> Wait before next dir-check - long break if nothing gives any hint for new files!
               If LastMovedItems < 1 Then Thread.Sleep(75) Else Thread.Sleep(10)
               If DoDisposing Or _StopWork Then Exit Do
            Loop
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
         End Try
         ' Clearing the field is how the thread signals its end. ThreadIsWorking then returns
         ' False, and Dispose's wait loops test for exactly this Nothing.
         _MyThread = Nothing
      End Sub

      Private Function Init() As Boolean
         Dim MyTrace As String = KsStdHelper.GetSourceName
         Dim StpWatch As DateTime = DateTime.UtcNow

         Try
            '-> Prepare local directories
            If _DirBase Is Nothing Then Return False
            _DirBase.Refresh()
            If Not _DirBase.Exists Then
               _Logger.AddTrace("Base-directory """ & _DirBase.FullName & """ does not exist. Try to create!", MyTrace)
               _DirBase.Create()
               _Logger.AddTrace("CREATED: Base-directory """ & _DirBase.FullName & """", MyTrace)
            End If
            _DirHndlr = New DirectoryInfo(_DirBase.FullName & cSepStr & cDirHandler)
            With _DirHndlr
               If Not .Exists Then
                  _Logger.AddTrace("Handler-directory """ & .FullName & """ does not exist. Try to create!", MyTrace)
                  .Create()
                  _Logger.AddTrace("CREATED: Handler-directory """ & .FullName & """", MyTrace)
               End If
            End With
            _DirErrCmn = New DirectoryInfo(_DirBase.FullName & cSepStr & cDirError)
            With _DirErrCmn
               If Not .Exists Then
                  _Logger.AddTrace("Common-error-directory """ & .FullName & """ does not exist. Try to create!", MyTrace)
                  .Create()
                  _Logger.AddTrace("CREATED: Common-error-directory """ & .FullName & """", MyTrace)
               End If
            End With
            _DirTimeOut = New DirectoryInfo(_DirBase.FullName & cSepStr & cDirTimeOut)
            With _DirTimeOut
               If Not .Exists Then
                  _Logger.AddTrace("Timeout-directory """ & .FullName & """ does not exist. Try to create!", MyTrace)
                  .Create()
                  _Logger.AddTrace("CREATED: Timeout-directory """ & .FullName & """", MyTrace)
               End If
            End With
            _DirMiscCmn = New DirectoryInfo(_DirBase.FullName & cSepStr & cDirMisc)
            With _DirMiscCmn
               If Not .Exists Then
                  _Logger.AddTrace("Misc-directory """ & .FullName & """ does not exist. Try to create!", MyTrace)
                  .Create()
                  _Logger.AddTrace("CREATED: Misc-directory """ & .FullName & """", MyTrace)
               End If
            End With
            _DirUnknown = New DirectoryInfo(_DirBase.FullName & cSepStr & cDirUnknwn)
            With _DirUnknown
               If Not .Exists Then
                  _Logger.AddTrace("Unknown-directory """ & .FullName & """ does not exist. Try to create!", MyTrace)
                  .Create()
                  _Logger.AddTrace("CREATED: Unknown-directory """ & .FullName & """", MyTrace)
               End If
            End With
            '-> Lets move all files in handler-directory (incl. subfolders) to base-directory to re-ferteilize them.
            Dim DtSch As New KsDateiSuche
            Dim DirArr() As DirectoryInfo
            Dim DiLst As List(Of FileInfo)
            '-> First: Move all files in TimeOut-folder to general base folder
            If _DirTimeOut.Exists Then
               Dim FleLst As New List(Of FileInfo)
               Do
                  FleLst = DtSch.FindeDateienObj(_DirTimeOut.FullName, "*.*", 500)
                  For Each CuFi As FileInfo In FleLst
                     Try
                        If KsDataTrnspContainer.IsTransportContainer(CuFi) Then
                           CuFi.MoveTo(_DirBase.FullName & cSepStr & CuFi.Name)
                        Else
                           CuFi.MoveTo(_DirUnknown.FullName & cSepStr & CuFi.Name)
                        End If
                     Catch ex As Exception
                        _Logger.AddError(ex, "File: """ & CuFi.FullName & """", MyTrace)
                     End Try
                  Next
               Loop Until FleLst.Count < 500
            End If
            '-> Lets now move the stuff from the handler-folders
            DirArr = _DirHndlr.GetDirectories("*.*", SearchOption.TopDirectoryOnly)
            For Each CuDir As DirectoryInfo In DirArr
               DiLst = New List(Of FileInfo)
               '-> General handler-folder
               Do
                  DiLst = DtSch.FindeDateienObj(CuDir.FullName, "*.*", 500)
                  For Each CuFi As FileInfo In DiLst
                     Try
                        If KsDataTrnspContainer.IsTransportContainer(CuFi) Then
                           CuFi.MoveTo(_DirBase.FullName & cSepStr & CuFi.Name)
                        Else
                           CuFi.MoveTo(_DirUnknown.FullName & cSepStr & CuFi.Name)
                        End If
                     Catch ex As Exception
                        _Logger.AddError(ex, "File: """ & CuFi.FullName & """", MyTrace)
                     End Try
                  Next
               Loop Until DiLst.Count < 500
               '-> TimeOut-folder within the handlers general directory
               Dim DirTmp As New DirectoryInfo(CuDir.FullName & cSepStr & cDirTimeOut)
               If DirTmp.Exists Then
                  Do
                     DiLst = DtSch.FindeDateienObj(DirTmp.FullName, "*.*", 500)
                     For Each CuFi As FileInfo In DiLst
                        Try
                           If KsDataTrnspContainer.IsTransportContainer(CuFi) Then
                              CuFi.MoveTo(_DirBase.FullName & cSepStr & CuFi.Name)
                           Else
                              CuFi.MoveTo(_DirUnknown.FullName & cSepStr & CuFi.Name)
                           End If
                        Catch ex As Exception
                           _Logger.AddError(ex, "File: """ & CuFi.FullName & """", MyTrace)
                        End Try
                     Next
                  Loop Until DiLst.Count < 500
                  Try
                     DirTmp.Delete()
                  Catch ex As Exception
                     _Logger.AddError(ex, "Directory: """ & DirTmp.FullName & """", MyTrace)
                  End Try
               End If
               '-> Delete handler folder
               Try
                  ' Delete without recursion fails while the folder still holds files or
                  ' subfolders. The error is logged and the loop goes on with the next folder.
                  CuDir.Delete()
               Catch ex As Exception
                  _Logger.AddError(ex, "Directory: """ & CuDir.FullName & """", MyTrace)
               End Try
            Next
            '-> Generate/create handler directories
            Dim DirDkHd As DirectoryInfo = Nothing
            Dim DirDkTm As DirectoryInfo = Nothing
            For Each CuHndlr As KsTrnspContainerHandler In _HdlrList
               ' Each handler's folder is named after HandlerName. AddHandler rejects names that
               ' differ only in case, so these folders do not collide.
               DirDkHd = _DirHndlr.CreateSubdirectory(CuHndlr.HandlerName)
               DirDkTm = DirDkHd.CreateSubdirectory(cDirTimeOut)
               ' Folders must be assigned before StartHandler below. Error, Misc and Unknown are
               ' shared by all handlers, while base and Timeout are per handler.
               CuHndlr.BaseDirectory = DirDkHd
               CuHndlr.TimeOutDirectory = DirDkTm
               CuHndlr.ErrorDirectory = _DirErrCmn
               CuHndlr.MiscDirectory = _DirMiscCmn
               CuHndlr.UnknownDirectory = _DirUnknown
               '-> Start the handler
               If Not CuHndlr.StartHandler Then
                  _Logger.AddSysMsg("Can not start handler """ & CuHndlr.HandlerName & """", MyTrace)
               End If
            Next

            '-> Move mulitplexer-files to sorted locations
            _NextItemCounter = 0
            ' Distributes files that were already in the base folder, or were moved back above,
            ' before the worker thread exists.
            MultiplexFiles() 'Move all base-container-files
            Return True
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
            Return False
         Finally
            _Logger.AddTimeMeasure(StpWatch, DateTime.UtcNow, "Init Multiplexer", MyTrace)
         End Try
      End Function

      Private Function MultiplexFiles() As Integer
         ' Processes all files in the watched directory
         ' Returns the number of files found, -1 if any error occured.
         '-------------------------------------------------------
         Dim MyTrace As String = KsStdHelper.GetSourceName
         Dim MyDtSchr As KsDateiSuche
         Dim CurFileInfo As FileInfo
         Dim FleLst As List(Of String)

         Try
            '-> Initial values
            MultiplexFiles = 0
            If _HdlrList.Count = 0 Then
               _Logger.AddError("No handlers available!", MyTrace)
               Exit Function
            End If
            MyDtSchr = New KsDateiSuche()
            FleLst = MyDtSchr.FindeDateienStr(_DirBase.FullName, "*.*", True, 1000)
            ' Returns the number of files found, not the number moved. Files still too young count
            ' too, so DoWork keeps the short interval while such files wait.
            MultiplexFiles = FleLst.Count
            CurFileInfo = Nothing
            For Each CntrFleStr As String In FleLst
               CurFileInfo = Nothing
               ' The counter is kept across passes, so round-robin continues where the previous
               ' pass stopped. Wrapping here keeps the index inside _HdlrList.
               If _NextItemCounter > _HdlrList.Count - 1 Then _NextItemCounter = 0
               Try
                  CurFileInfo = New FileInfo(CntrFleStr)
               Catch ex As Exception
                  CurFileInfo = Nothing
               End Try
               If CurFileInfo IsNot Nothing Then
                  Try
                     '-> Check if file is at least xy ms (max ContainerAgeBeforeHandle) old
                     If DateTime.UtcNow.Subtract(CurFileInfo.LastWriteTimeUtc).TotalMilliseconds >= _ContAgeBeforeHandle Then
                        '-> Ok: Move file to next handler
                        If DoDisposing Or _StopWork Then Exit Function
                        With _HdlrList(_NextItemCounter)
                           '-> Check if handler is running, if NOT: Try to init and start handler
                           If Not .ThreadIsWorking And Not .DoDisposing Then
                              _Logger.AddSysMsg("Handler """ & .HandlerName & """ is not working. Try to restart!", MyTrace)
                              If Not .StartHandler Then
                                 '-> Unable to start handler!
                                 _Logger.AddError("Handler """ & .HandlerName & """: Restart FAILED!", MyTrace)
                              Else
                                 '-> Ok - looks good, but not sure: If Thread not ruuning cancel restart!
                                 If Not .ThreadIsWorking Then
                                    _Logger.AddError("Handler """ & .HandlerName & """: Thread not running after restart!", MyTrace)
                                 End If
                              End If
                           End If
                           '-> Move file
                           If .ThreadIsWorking Then
                              If KsDataTrnspContainer.IsTransportContainer(CurFileInfo) Then
                                 CurFileInfo.MoveTo(_HdlrList(_NextItemCounter).BaseDirectory.FullName &
                                                    cSepStr & CurFileInfo.Name)
                              Else
                                 CurFileInfo.MoveTo(_DirUnknown.FullName &
                                                    cSepStr & CurFileInfo.Name)
                              End If
                              'To be sure: Handler should check for new items even if no notifications get lost!
                              .MpxNotificationFlag = True
                           End If
                        End With
                     End If
                  Catch ex As Exception
                     _Logger.AddError(ex, "File: " & CurFileInfo.FullName, MyTrace)
                  End Try
               End If
               ' The counter advances for every listed file, including files skipped as too young
               ' or left in place because the handler was not running. Distribution is therefore
               ' round-robin over listed files, not over moved files.
               _NextItemCounter += 1
               If DoDisposing Or _StopWork Then Exit Function
            Next
         Catch ex As Exception
            _Logger.AddError(ex, MyTrace)
            Return -1
         End Try
      End Function

#Region " IDisposable Support "

      ''' <summary>
      ''' Am I disposing?<br />
      ''' Do not call "dispose" again or try any action-methods<br />
      ''' (Flags disposing reliably directly follower disposing-call / Avoid problems with "IsDIsposed")
      ''' </summary>
      Private _Disposing As Boolean = False

      Public ReadOnly Property DoDisposing() As Boolean
         Get
            Return _Disposing Or disposedValue
         End Get
      End Property

      Private Shared shdMyInstanceCounter As Long = 0

      ' To detect redundant calls
      Private disposedValue As Boolean = False
      ' IDisposable
      Protected Overridable Sub Dispose(ByVal disposing As Boolean)

         ' Set before anything else so DoDisposing is True at once. DoWork and MultiplexFiles test
         ' it and leave their loops while this method waits below.
         _Disposing = True

         If Not Me.disposedValue Then

            Dim MyTrace As String = KsStdHelper.GetSourceName
            Dim StrtTme As DateTime = DateTime.UtcNow
            Dim ObjNam As String = String.Empty
            Dim ThdStppd As Boolean = False

            _Disposing = True

            If _MyThread IsNot Nothing Then
               Try
                  ObjNam = _MyThread.Name
                  _StopWork = True
                  StrtTme = DateTime.UtcNow
                  Do
                     Thread.Sleep(10)
                     ThdStppd = (_MyThread Is Nothing)
                  Loop Until ThdStppd Or DateTime.UtcNow.Subtract(StrtTme).TotalMilliseconds > 1000
                  If _MyThread Is Nothing Then
                     _Logger.AddTrace("Container-Multiplexer stopped!", MyTrace)
                  Else
                     ' The worker gets 1 second to leave its loop on its own. Only then is Abort
                     ' used, followed by a second 1-second wait.
                     _Logger.AddSysMsg("Can't stop thread after 1 second! Try to abort!", MyTrace)
                     Try
                        '-> Try to abort the thread wit vbTimout-Excpetion!
                        _MyThread.Abort()
                        StrtTme = DateTime.UtcNow
                        Do
                           Thread.Sleep(10)
                           ThdStppd = (_MyThread Is Nothing)
                        Loop Until ThdStppd Or DateTime.UtcNow.Subtract(StrtTme).TotalMilliseconds > 1000
                        If _MyThread Is Nothing Then
                           _Logger.AddTrace("Container-Multiplexer stopped at second try!", MyTrace)
                        Else
                           _Logger.AddSysMsg("Not able to stop Container-Multiplexer at second try (abort!)!", MyTrace)
                        End If
                     Catch ex As Exception
                        _Logger.AddError(ex, MyTrace & ".StopThread2")
                     End Try
                  End If
               Catch ex As Exception
                  _Logger.AddError(ex, MyTrace & ".StopThread")
               End Try
            Else
               ObjNam = "Container-Multiplexer (no thread)"
            End If
            ' Handlers are disposed whether or not the multiplexer thread could be stopped.
            For Each CurHndlr As KsTrnspContainerHandler In _HdlrList
               CurHndlr.Dispose()
            Next
            _StopWork = True
            _Logger.AddTimeMeasure(StrtTme, DateTime.UtcNow, ObjNam, MyTrace)

         End If

         ' Set outside the If, so a repeated call goes straight here and does no further work.
         Me.disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
         Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub

      Public ReadOnly Property IsDisposed() As Boolean
         Get
            Return Me.disposedValue
         End Get
      End Property

      Public ReadOnly Property IsDisposing() As Boolean
         Get
            Return Me._Disposing
         End Get
      End Property

#End Region

   End Class

End Namespace
