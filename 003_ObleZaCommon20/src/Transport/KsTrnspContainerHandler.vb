' Watches a base directory for transport container files and hands each one, once it is old
' enough, to pluggable handler callbacks on a single background thread. StartHandler launches
' DoWork, which creates the side directories, pulls files back from the timeout directory, and
' then loops: FillQueue lists files into the in-memory queue, and each dequeued container goes
' through HandleContainer. HandleContainer is a small state machine in which every handler returns
' the next action until NoAction or InternalError ends the chain. The worker thread and callers
' share _StopWork, the Dispose flags and _MyThread, which DoWork clears as it exits so that
' StopHandler and Dispose can see the thread has ended. Counters and cached item counts are
' refreshed on a timer inside the loop and published through GetInfoItem.
Imports System.IO
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports ObleZa.Common20.TimeInfo
Imports ObleZa.Common20.IO
Imports ObleZa.Common20.FileHandling
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.Logging.Server

Namespace Transport
''' <summary>
''' There are three ways to customise handling, and the last one set wins: override the Overridable
''' Handle* templates, pass an IKsTrnspContainerWorker, which rebinds four delegates at once, or set
''' single delegates through the Handler* properties. The unknown delegate can only be changed by
''' overriding HandleUnknown, because no property or worker binding replaces it.
''' </summary>
Public Class KsTrnspContainerHandler
  Implements IDisposable

#Region " shared constants and vars "

  ''' <summary>
  ''' Backslash-escaped underscores are literal in a .NET date format, so this gives a timestamp of
  ''' the form year-month-day_hour-minute-second_millisecond.
  ''' </summary>
  Public Const cFmtFileName As String = "yyyyMMdd\_HHmmss\_fff"
  Public Const cFileExt As String = ".KDTC"

  Private Const cDirError As String = "Errors"
  Private Const cDirTimeOut As String = "TimeOut"
  Private Const cDirMisc As String = "Misc"
  Private Const cDirUnknwn As String = "Unknown"

  ''' <summary>
  ''' If any of these state bits is set, the thread counts as not working. Running is zero in
  ''' ThreadState, and the Background and WaitSleepJoin bits are left out of the mask, so a
  ''' background worker that is sleeping still counts as working.
  ''' </summary>
  Private Const cThrdStopMask As Integer = ThreadState.Unstarted Or ThreadState.Stopped Or _
                                 ThreadState.Suspended Or ThreadState.Aborted

#End Region

#Region " class vars "

  ''' <summary>
  ''' StartHandler sets this and DoWork sets it back to Nothing as its very last step. StopHandler
  ''' (through ThreadIsWorking) and Dispose poll it for Nothing to find out that the loop has
  ''' finished.
  ''' </summary>
  Private _MyThread As Thread = Nothing
  ''' <summary>
  ''' Cooperative stop request that the DoWork loops and the container action chain check.
  ''' StopHandler always clears it again in its Finally block, and Dispose sets it without clearing
  ''' it.
  ''' </summary>
  Protected _StopWork As Boolean = False

  ''' <summary>
  ''' Used to build every sub-directory and move-target path in this class. It holds the alternate
  ''' separator character rather than Path.Combine's separator, and ReloadTimeoutItems is the only
  ''' place that uses Path.Combine.
  ''' </summary>
  Protected cSepChar As String = System.IO.Path.AltDirectorySeparatorChar
  Protected _DirBase As DirectoryInfo
  Protected _DirError As DirectoryInfo
  Protected _DirTimeOut As DirectoryInfo
  Protected _DirMisc As DirectoryInfo
  Protected _DirUnknown As DirectoryInfo

  Protected _Logger As New KsCombinedLogWrapper
  Protected _HdlrName As String = String.Empty
  ''' <summary>
  ''' Serves as the page size when FillQueue lists files, as the cap on queue length, and as the
  ''' divisor for the fill percentage. A value of 0 turns off the cap check in FillQueue and makes
  ''' the percentage 0.
  ''' </summary>
  Protected _MaxQueueItems As Integer = 1000
  ''' <summary>
  ''' These two values, in the same unit, are only clamped to at least zero, stored, and copied into
  ''' the info item. No shown code enforces them.
  ''' </summary>
  Protected _MaxActnTmeOut As Integer = 120
  Protected _MaxActnOkTme As Integer = 120

  ''' <summary>
  ''' Cached file counts per directory. The GetItemCount* methods refresh them, and GetInfoItem
  ''' returns them as they are on a fast request.
  ''' </summary>
  Protected _CurrentItemCount As Integer = 0
  Protected _TimeoutItemCount As Integer = 0
  Protected _ErrorItemCount As Integer = 0
  Protected _MiscItemCount As Integer = 0
  Protected _UnknItemCount As Integer = 0
  ''' <summary>
  ''' Queue fill in hundredths of a percent: 10000 means the base directory holds exactly
  ''' _MaxQueueItems files, and values above 10000 are possible.
  ''' </summary>
  Protected _Crnt100thPerc As Integer = 0


  ''' <summary>
  ''' Both values are in milliseconds. The shorter interval is used after a scan that found files,
  ''' the longer one after a scan that found none or failed. The property setters keep the long
  ''' interval at or above the short one.
  ''' </summary>
  Protected _DirCheckInterv As Integer = 1000
  Protected _DirCheckLongInterv As Integer = 2000
  ' - - - For directionalmodes - - - 
  Protected _MpxNotificationFlag As Boolean = False
  ''' <summary>
  ''' Chooses what triggers a directory scan in DoWork. RunFree scans on the timer only,
  ''' UseMpxNotifyOnly scans only while _MpxNotificationFlag is set, and UseTimeAndMpxNotify scans
  ''' on either trigger.
  ''' </summary>
  Protected _NotifyMode As KsTrnspHandlerNotifyMode = KsTrnspHandlerNotifyMode.RunFree
  ' - - - - - - - - - - - - - - - - -

  Protected _CntrCheckInterv As Integer = 2500
  ''' <summary>
  ''' Minimum age in milliseconds since a file's last write before it is handed to a handler.
  ''' Younger files are requeued so that a file still being written is not picked up.
  ''' </summary>
  Protected _ContAgeBeforeHandle As Integer = 250
  ''' <summary>
  ''' HandleBase compares this to the file's creation time, not its last write time. A container
  ''' that has sat in the base directory this long is routed to the timeout handler.
  ''' </summary>
  Protected _ContTimeoutAge As Integer = 20 'minutes
  ''' <summary>
  ''' Interval in minutes for calling ReloadTimeoutItems from the worker loop. At 0 the periodic
  ''' reload is off, and only the startup reload in DoWork runs.
  ''' </summary>
  Protected _TimeoutReloadInterv As Integer = 0
  ''' <summary>
  ''' Holds pending file paths and gives them back as containers. FillQueue adds to it, the worker
  ''' loop drains it, and a RequeueContainer action puts entries back.
  ''' </summary>
  Protected _MyQueue As New KsDataTrnspFileInfoQueue

  ''' <summary>
  ''' When a worker is set, four of the delegates below point at its methods instead of this class's
  ''' templates.
  ''' </summary>
  Protected _Worker As IKsTrnspContainerWorker
  ''' <summary>
  ''' Each delegate starts bound to the matching Overridable template, so a derived class that
  ''' overrides HandleBase and the others is called through these delegates without further setup.
  ''' </summary>
  Protected _dlgtHdlCont As New HandleContainerDelegate(AddressOf HandleBase)
  Protected _dlgtHdlContErr As New HandleContainerDelegate(AddressOf HandleError)
  Protected _dlgtHdlContTme As New HandleContainerDelegate(AddressOf HandleTimeout)
  Protected _dlgtHdlContMsc As New HandleContainerDelegate(AddressOf HandleMisc)
  Protected _dlgtHdlContUnk As New HandleContainerDelegate(AddressOf HandleUnknown)


  ''' <summary>
  ''' Forwarding counters, each exposed read-only and copied into GetInfoItem. The default templates
  ''' increment the error, timeout, misc and unknown counters.
  ''' </summary>
  Protected _CntrFwdOK As Long = 0
  Protected _CntrFwdOkBytes As Long = 0
  Protected _CntrFwdRetry As Long = 0
  Protected _CntrFwdError As Long = 0
  Protected _CntrFwdTmeTO As Long = 0
  Protected _CntrFwdMisc As Long = 0
  Protected _CntrFwdUnkn As Long = 0
  Protected _CntrLstOkFwd As Date

  ''' <summary>
  ''' Only stored and reported through GetInfoItem. Nothing in this class reads it to change its
  ''' behaviour.
  ''' </summary>
  Protected _HasTargetConn As Boolean = False

  ''' <summary>
  ''' All three start at construction time in UTC. _LastAction then moves forward each time
  ''' HandleContainer runs.
  ''' </summary>
  Protected _StartDate As Date = Date.UtcNow
  Protected _LastOkDate As Date = Date.UtcNow
  Protected _LastAction As Date = Date.UtcNow

#End Region

#Region " construktor/destruktor "

  ''' <summary>
  ''' Sets up logging and the base, error, timeout and misc directories without a worker, so the
  ''' Overridable templates handle containers. The unknown directory stays Nothing until DoWork
  ''' derives it from the base directory.
  ''' </summary>
  Public Sub New(ByVal LogEng As Object, _
                 ByVal xBaseDir As DirectoryInfo, _
                 ByVal xErrDir As DirectoryInfo, _
                 ByVal xTimeOutDir As DirectoryInfo, _
                 ByVal xMiscDir As DirectoryInfo)
    ' Select Case True takes the first branch whose TypeOf test matches, so an object of a derived
    ' logger type goes to whichever listed base type comes first. Any other object leaves the
    ' wrapper without an engine.
    If Not LogEng Is Nothing Then
      Select Case True
        Case TypeOf LogEng Is KsSimpleAppLogger
          _Logger.LogEngine = CType(LogEng, KsSimpleAppLogger)
        Case TypeOf LogEng Is KsStandardLogger
          _Logger.LogStandard = CType(LogEng, KsStandardLogger)
        Case TypeOf LogEng Is KsSvrLoggerBase
          _Logger.LogServer = CType(LogEng, KsSvrLoggerBase)
      End Select
    End If
    ' Directories are only stored here. Whether they exist is checked, and missing ones created,
    ' in StartHandler and DoWork.
    BaseDirectory = xBaseDir
    ErrorDirectory = xErrDir
    TimeOutDirectory = xTimeOutDir
    MiscDirectory = xMiscDir
  End Sub

  ''' <summary>
  ''' Same as the first constructor, but it also binds a worker. Passing Nothing for the worker
  ''' keeps the default template delegates.
  ''' </summary>
  Public Sub New(ByVal LogEng As Object, _
                 ByVal xBaseDir As DirectoryInfo, _
                 ByVal xErrDir As DirectoryInfo, _
                 ByVal xTimeOutDir As DirectoryInfo, _
                 ByVal xMiscDir As DirectoryInfo, _
                 ByVal xWorker As IKsTrnspContainerWorker)
    If Not LogEng Is Nothing Then
      Select Case True
        Case TypeOf LogEng Is KsSimpleAppLogger
          _Logger.LogEngine = CType(LogEng, KsSimpleAppLogger)
        Case TypeOf LogEng Is KsStandardLogger
          _Logger.LogStandard = CType(LogEng, KsStandardLogger)
        Case TypeOf LogEng Is KsSvrLoggerBase
          _Logger.LogServer = CType(LogEng, KsSvrLoggerBase)
      End Select
    End If
    BaseDirectory = xBaseDir
    ErrorDirectory = xErrDir
    TimeOutDirectory = xTimeOutDir
    MiscDirectory = xMiscDir
    ' Goes through the setter so that the four delegates are rebound to the worker's methods.
    HandlerWorker = xWorker
  End Sub

#End Region

#Region " class properties "

  Public Property HasTargetConnection() As Boolean
    Get
      Return _HasTargetConn
    End Get
    Set(ByVal value As Boolean)
      _HasTargetConn = value
    End Set
  End Property

  ''' <summary>
  ''' True only while a thread object exists and none of the masked stop states is set. DoWork
  ''' clears _MyThread when it ends, so a finished loop reads as not working even before the thread
  ''' object reports Stopped.
  ''' </summary>
  Public ReadOnly Property ThreadIsWorking() As Boolean
    Get
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If _MyThread Is Nothing _
         OrElse (_MyThread.ThreadState And cThrdStopMask) <> 0 Then
        Return False
      End If
      Return True
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Get
  End Property


  ''' <summary>
  ''' Negative values are clamped to 0, which turns off the queue cap and the percentage.
  ''' </summary>
  Public Property MaxQueueItems() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 0 Then value = 0
      _MaxQueueItems = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _MaxQueueItems
    End Get
  End Property

  ''' <summary>
  ''' The value is clamped to at least 100 ms. When the short interval passes the long one, the long
  ''' one is doubled from the new short value. Example: with a long interval of 2000, setting 1500
  ''' leaves 2000, while setting 3000 makes the long interval 6000.
  ''' </summary>
  Public Property CheckIntervallDirectory() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 100 Then value = 100
      _DirCheckInterv = value
      If _DirCheckInterv > _DirCheckLongInterv Then
        _DirCheckLongInterv = _DirCheckInterv * 2
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _DirCheckInterv
    End Get
  End Property

  ''' <summary>
  ''' A value below the current short interval is replaced by twice the short interval. Example:
  ''' with a short interval of 1000, setting 500 stores 2000.
  ''' </summary>
  Public Property CheckLongIntervalDirectory() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < _DirCheckInterv Then
        value = _DirCheckInterv * 2
      End If
      _DirCheckLongInterv = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _DirCheckLongInterv
    End Get
  End Property


  ''' <summary>
  ''' Read by DoWork on each loop pass, so a change takes effect on the next iteration without
  ''' restarting the thread.
  ''' </summary>
  Public Property MpxNotifyMode() As KsTrnspHandlerNotifyMode
    Get
      Return _NotifyMode
    End Get
    Set(ByVal value As KsTrnspHandlerNotifyMode)
      _NotifyMode = value
    End Set
  End Property

  ''' <summary>
  ''' External code sets this to ask for a scan in the two notify modes. DoWork clears it once a
  ''' scan reports that the directory has been drained, as the FillQueue result codes describe.
  ''' </summary>
  Public Property MpxNotificationFlag() As Boolean
    Get
      Return _MpxNotificationFlag
    End Get
    Set(ByVal value As Boolean)
      _MpxNotificationFlag = value
    End Set
  End Property

  ''' <summary>
  ''' Period in milliseconds between refreshes of the cached counts and percentage in DoWork,
  ''' clamped to at least 100.
  ''' </summary>
  Public Property CheckIntervallCounter() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 100 Then value = 100
      _CntrCheckInterv = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _CntrCheckInterv
    End Get
  End Property

  ''' <summary>
  ''' Clamped to at least 50 ms, so a file is never handled in the same instant it was written.
  ''' </summary>
  Public Property ContainerAgeBeforeHandle() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 50 Then value = 50
      _ContAgeBeforeHandle = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _ContAgeBeforeHandle
    End Get
  End Property

  ''' <summary>
  ''' Clamped to at least 1 minute. Example: with the value 20, a container created 25 minutes ago
  ''' is sent to the timeout handler the next time it is dequeued.
  ''' </summary>
  Public Property ContainerTimeoutAge() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 1 Then value = 1
      _ContTimeoutAge = value
      ' call changed from milli seconds to minutes!
      ' so range, min and max are changed also!
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _ContTimeoutAge
    End Get
  End Property

  ''' <summary>
  ''' Negative values become 0, which turns off the periodic reload from the timeout directory.
  ''' </summary>
  Public Property TimeoutReloadInterv() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 0 Then value = 0
      _TimeoutReloadInterv = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _TimeoutReloadInterv
    End Get
  End Property


  ''' <summary>
  ''' Only clamped to zero or more and stored, then reported through GetInfoItem.
  ''' </summary>
  Public Property ActionTimeout() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 0 Then value = 0
      _MaxActnTmeOut = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _MaxActnTmeOut
    End Get
  End Property

  Public Property ActionTimeoutOK() As Integer
    Set(ByVal value As Integer)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value < 0 Then value = 0
      _MaxActnOkTme = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _MaxActnOkTme
    End Get
  End Property

  ''' <summary>
  ''' Normalises any input to UTC. A Local value is converted, while an Unspecified value keeps its
  ''' ticks and is only relabelled as UTC, so no hour offset is applied to it.
  ''' </summary>
  Public Property LastAction() As Date
    Set(ByVal value As Date)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Select Case value.Kind
        Case DateTimeKind.Local
          value = value.ToUniversalTime
        Case DateTimeKind.Unspecified
          value = New Date(value.Ticks, DateTimeKind.Utc)
      End Select
      _LastAction = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _LastAction
    End Get
  End Property

  ''' <summary>
  ''' Same normalisation as LastAction. Only this setter updates _LastOkDate, since the shown
  ''' handlers never set it.
  ''' </summary>
  Public Property LastOkAction() As Date
    Set(ByVal value As Date)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Select Case value.Kind
        Case DateTimeKind.Local
          value = value.ToUniversalTime
        Case DateTimeKind.Unspecified
          value = New Date(value.Ticks, DateTimeKind.Utc)
      End Select
      _LastOkDate = value
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
    Get
      Return _LastOkDate
    End Get
  End Property

  ''' <summary>
  ''' These getters return the cached values only and do no directory scan. Call the matching
  ''' GetItemCount* method for fresh numbers.
  ''' </summary>
  Public ReadOnly Property ItemCountCurrent() As Integer
    Get
      Return _CurrentItemCount
    End Get
  End Property

  Public ReadOnly Property ItemCountError() As Integer
    Get
      Return _ErrorItemCount
    End Get
  End Property

  Public ReadOnly Property ItemCountMisc() As Integer
    Get
      Return _MiscItemCount
    End Get
  End Property

  Public ReadOnly Property ItemCountTimeout() As Integer
    Get
      Return _TimeoutItemCount
    End Get
  End Property

  ''' <summary>
  ''' Cached value from the last GetActual100Percent call. DoWork refreshes it every
  ''' _CntrCheckInterv milliseconds.
  ''' </summary>
  Public ReadOnly Property Current100thPercent() As Integer
    Get
      Return _Crnt100thPerc
    End Get
  End Property

  ''' <summary>
  ''' The counter getters read the Long fields without locking, while the worker thread may be
  ''' incrementing them.
  ''' </summary>
  Public ReadOnly Property CounterOK() As Long
    Get
      Return _CntrFwdOK
    End Get
  End Property

  Public ReadOnly Property CounterError() As Long
    Get
      Return _CntrFwdError
    End Get
  End Property

  Public ReadOnly Property CounterRetry() As Long
    Get
      Return _CntrFwdRetry
    End Get
  End Property

  Public ReadOnly Property CounterTimeout() As Long
    Get
      Return _CntrFwdTmeTO
    End Get
  End Property

  Public ReadOnly Property CounterMisc() As Long
    Get
      Return _CntrFwdMisc
    End Get
  End Property

  Public ReadOnly Property CounterUnknown() As Long
    Get
      Return _CntrFwdUnkn
    End Get
  End Property

  ''' <summary>
  ''' Setting Nothing restores the four default template delegates. Any failure while binding to the
  ''' worker also falls back to them, so the delegates are never left half-bound.
  ''' </summary>
  Public WriteOnly Property HandlerWorker() As IKsTrnspContainerWorker
    Set(ByVal value As IKsTrnspContainerWorker)
      Try
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        _Worker = value
        If _Worker Is Nothing Then
          _dlgtHdlCont = New HandleContainerDelegate(AddressOf HandleBase)
          _dlgtHdlContErr = New HandleContainerDelegate(AddressOf HandleError)
          _dlgtHdlContTme = New HandleContainerDelegate(AddressOf HandleTimeout)
          _dlgtHdlContMsc = New HandleContainerDelegate(AddressOf HandleMisc)
        Else
          ' AddressOf on the worker's members binds to that worker instance, so later reassigning
          ' _Worker does not change delegates that were already built.
          With _Worker
            _dlgtHdlCont = New HandleContainerDelegate(AddressOf .HandleContainer)
            _dlgtHdlContErr = New HandleContainerDelegate(AddressOf .HandleContainerError)
            _dlgtHdlContTme = New HandleContainerDelegate(AddressOf .HandleContainerTimeout)
            _dlgtHdlContMsc = New HandleContainerDelegate(AddressOf .HandleContainerMisc)
          End With
        End If
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Catch ex As Exception
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        _dlgtHdlCont = New HandleContainerDelegate(AddressOf HandleBase)
        _dlgtHdlContErr = New HandleContainerDelegate(AddressOf HandleError)
        _dlgtHdlContTme = New HandleContainerDelegate(AddressOf HandleTimeout)
        _dlgtHdlContMsc = New HandleContainerDelegate(AddressOf HandleMisc)
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      End Try
    End Set
  End Property


#Region " properties for delegates to container handling "

  ''' <summary>
  ''' These properties replace one delegate each. Passing Nothing restores that delegate's default
  ''' template, so the dispatch in HandleContainer never sees a null delegate.
  ''' </summary>
  Public WriteOnly Property HandlerContainer() As HandleContainerDelegate
    Set(ByVal value As HandleContainerDelegate)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value Is Nothing Then
        _dlgtHdlCont = New HandleContainerDelegate(AddressOf HandleBase)
      Else
        _dlgtHdlCont = value
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
  End Property

  Public WriteOnly Property HandlerContainerError() As HandleContainerDelegate
    Set(ByVal value As HandleContainerDelegate)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value Is Nothing Then
        _dlgtHdlContErr = New HandleContainerDelegate(AddressOf HandleError)
      Else
        _dlgtHdlContErr = value
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
  End Property

  Public WriteOnly Property HandlerContainerTimeout() As HandleContainerDelegate
    Set(ByVal value As HandleContainerDelegate)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value Is Nothing Then
        _dlgtHdlContTme = New HandleContainerDelegate(AddressOf HandleTimeout)
      Else
        _dlgtHdlContTme = value
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
  End Property

  Public WriteOnly Property HandlerContainerMisc() As HandleContainerDelegate
    Set(ByVal value As HandleContainerDelegate)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If value Is Nothing Then
        _dlgtHdlContMsc = New HandleContainerDelegate(AddressOf HandleMisc)
      Else
        _dlgtHdlContMsc = value
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Concatenating with String.Empty turns Nothing into an empty string before Trim, so the getter
  ''' never returns Nothing. The name feeds the log source names used throughout the class.
  ''' </summary>
  Public Property HandlerName() As String
    Get
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Return _HdlrName
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Get
    Set(ByVal value As String)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _HdlrName = (String.Empty & value).Trim
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Set
  End Property

  ''' <summary>
  ''' Changing the base directory while the thread runs affects the next scan and every later move,
  ''' because DoWork reads _DirBase on each pass.
  ''' </summary>
  Public Property BaseDirectory() As DirectoryInfo
    Get
      Return _DirBase
    End Get
    Set(ByVal value As DirectoryInfo)
      _DirBase = value
    End Set
  End Property

  Public Property ErrorDirectory() As DirectoryInfo
    Get
      Return _DirError
    End Get
    Set(ByVal value As DirectoryInfo)
      _DirError = value
    End Set
  End Property

  Public Property TimeOutDirectory() As DirectoryInfo
    Get
      Return _DirTimeOut
    End Get
    Set(ByVal value As DirectoryInfo)
      _DirTimeOut = value
    End Set
  End Property

  Public Property MiscDirectory() As DirectoryInfo
    Get
      Return _DirMisc
    End Get
    Set(ByVal value As DirectoryInfo)
      _DirMisc = value
    End Set
  End Property

  ''' <summary>
  ''' No constructor sets this. If it is still Nothing when DoWork starts, it becomes an "Unknown"
  ''' folder under the base directory.
  ''' </summary>
  Public Property UnknownDirectory() As DirectoryInfo
    Get
      Return _DirUnknown
    End Get
    Set(ByVal value As DirectoryInfo)
      _DirUnknown = value
    End Set
  End Property

  ''' <summary>
  ''' Returns False for Nothing and on any exception. It never throws.
  ''' </summary>
  Public Function BaseDirExists() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If Not _DirBase Is Nothing Then
        With _DirBase
          ' A DirectoryInfo caches Exists, so Refresh is needed to see a directory that was
          ' created or removed after the object was made.
          .Refresh()
          Return .Exists
        End With
      End If
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  Public Function ErrorDirExists() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If Not _DirError Is Nothing Then
        With _DirError
          .Refresh()
          Return .Exists
        End With
      End If
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  Public Function TimeoutDirExists() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If Not _DirTimeOut Is Nothing Then
        With _DirTimeOut
          .Refresh()
          Return .Exists
        End With
      End If
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  Public Function MiscDirExists() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If Not _DirMisc Is Nothing Then
        With _DirMisc
          .Refresh()
          Return .Exists
        End With
      End If
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  Public Function UnknownDirExists() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If Not _DirUnknown Is Nothing Then
        With _DirUnknown
          .Refresh()
          Return .Exists
        End With
      End If
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' Computes the fill level in hundredths of a percent, stores it in _Crnt100thPerc, and returns
  ''' it. It also refreshes _CurrentItemCount by calling GetItemCountActual. Any exception resets
  ''' the value to 0.
  ''' </summary>
  Public Function GetActual100Percent() As Integer
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If _MaxQueueItems = 0 Then
        _Crnt100thPerc = 0
      Else
        With Me
          ' Holding the count in a Long keeps the multiplication by 10000 from overflowing Integer
          ' for large directories.
          Dim itmCount As Long = .GetItemCountActual
          ' Integer division truncates. Example: 250 files with a maximum of 1000 gives 2500000 \
          ' 1000 = 2500, which is 25.00 %, and 1234 files with a maximum of 1000 gives 12340.
          _Crnt100thPerc = CInt((itmCount * 10000) \ _MaxQueueItems)
        End With
      End If
      Return _Crnt100thPerc
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Crnt100thPerc = 0
      Return 0
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' Counts the files in the base directory with the search helper. A Nothing or missing directory,
  ''' or any error, yields 0. Exists here is the value cached since that DirectoryInfo was last
  ''' refreshed.
  ''' </summary>
  Public Function GetItemCountActual() As Integer
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If _DirBase Is Nothing Then
        _CurrentItemCount = 0
      Else
        If Not _DirBase.Exists Then
          _CurrentItemCount = 0
        Else
          Dim myDSch As New KsDateiSuche
          _CurrentItemCount = myDSch.DateienZaehlen(_DirBase.FullName)
        End If
      End If
      Return _CurrentItemCount
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _CurrentItemCount = 0
      Return 0
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' Error, timeout, misc and unknown counts follow the same pattern as GetItemCountActual, each
  ''' updating its own cached field.
  ''' </summary>
  Public Function GetItemCountErrors() As Integer
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If _DirError Is Nothing Then
        _ErrorItemCount = 0
      Else
        If Not _DirError.Exists Then
          _ErrorItemCount = 0
        Else
          Dim myDSch As New KsDateiSuche
          _ErrorItemCount = myDSch.DateienZaehlen(_DirError.FullName)
        End If
      End If
      Return _ErrorItemCount
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _ErrorItemCount = 0
      Return 0
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  Public Function GetItemCountTimeout() As Integer
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If _DirTimeOut Is Nothing Then
        _TimeoutItemCount = 0
      Else
        If Not _DirTimeOut.Exists Then
          _TimeoutItemCount = 0
        Else
          Dim myDSch As New KsDateiSuche
          _TimeoutItemCount = myDSch.DateienZaehlen(_DirTimeOut.FullName)
        End If
      End If
      Return _TimeoutItemCount
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _TimeoutItemCount = 0
      Return 0
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  Public Function GetItemCountMisc() As Integer
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If _DirMisc Is Nothing Then
        _MiscItemCount = 0
      Else
        If Not _DirMisc.Exists Then
          _MiscItemCount = 0
        Else
          Dim myDSch As New KsDateiSuche
          _MiscItemCount = myDSch.DateienZaehlen(_DirMisc.FullName)
        End If
      End If
      Return _MiscItemCount
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _MiscItemCount = 0
      Return 0
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' The worker loop's periodic refresh does not call this one, so the unknown count is only
  ''' updated when this method or a full GetInfoItem request runs.
  ''' </summary>
  Public Function GetItemCountUnknown() As Integer
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      If _DirUnknown Is Nothing Then
        _UnknItemCount = 0
      Else
        If Not _DirUnknown.Exists Then
          _UnknItemCount = 0
        Else
          Dim myDSch As New KsDateiSuche
          _UnknItemCount = myDSch.DateienZaehlen(_DirUnknown.FullName)
        End If
      End If
      Return _UnknItemCount
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _UnknItemCount = 0
      Return 0
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' Builds a snapshot of settings, counts and counters for monitoring. Any exception returns an
  ''' empty item instead of throwing.
  ''' </summary>
  Public Function GetInfoItem(ByVal FastRequest As Boolean) As KsTrnspContainerHandlerInfoItem
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      Dim myItm As New KsTrnspContainerHandlerInfoItem
      With myItm
        .HandlerName = Me.HandlerName
        .MaxActionOkTimeout = Me.ActionTimeoutOK
        .MaxActionTimeout = Me.ActionTimeout
        ' A fast request copies the cached counts, which may be up to _CntrCheckInterv old, and
        ' does no directory I/O.
        If FastRequest Then
          .ItemsHandler = _CurrentItemCount
          .ItemsError = _ErrorItemCount
          .ItemsTimeOut = _TimeoutItemCount
          .ItemsMisc = _MiscItemCount
          .ItemsUnknown = _UnknItemCount
          .Current100thPrc = _Crnt100thPerc
        Else
          ' A full request rescans all five directories. As a side effect it also updates the
          ' cached fields that fast requests read.
          .ItemsHandler = Me.GetItemCountActual
          .ItemsError = Me.GetItemCountErrors
          .ItemsTimeOut = Me.GetItemCountTimeout
          .ItemsMisc = Me.GetItemCountMisc
          .ItemsUnknown = Me.GetItemCountUnknown
          .Current100thPrc = Me.GetActual100Percent
        End If
        ' These values are copied directly from the fields, so the snapshot's counters and dates
        ' reflect the moment of the call, stamped with DataDate.
        .HasTargetConnection = Me._HasTargetConn
        .MaxQueueItems = Me.MaxQueueItems
        .CounterError = _CntrFwdError
        .CounterMisc = _CntrFwdMisc
        .CounterOK = _CntrFwdOK
        .CounterOkBytes = _CntrFwdOkBytes
        .CounterRetry = _CntrFwdRetry
        .CounterTimeout = _CntrFwdTmeTO
        .CounterUnknown = _CntrFwdUnkn
        .LastActnDate = Me.LastAction
        .LastOkDate = Me.LastOkAction
        .DataDate = Date.UtcNow
      End With
      Return myItm
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Return New KsTrnspContainerHandlerInfoItem
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

#End Region

#Region " class methods "

  ''' <summary>
  ''' Returns False while the object is disposing or a stop is pending, and True right away if the
  ''' thread already runs. Otherwise it makes sure the base directory exists and starts DoWork. A
  ''' Nothing base directory throws, which the Catch logs before returning False.
  ''' </summary>
  Public Function StartHandler() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      StartHandler = True
      ' Or evaluates both operands. That is harmless here because both are plain flag reads.
      If DoDisposing _
         Or _StopWork Then
        Return False
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If ThreadIsWorking Then
        ' A repeated call does not start a second thread, so only one DoWork loop runs per
        ' instance.
        Return True
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not BaseDirExists() Then
        ' A missing but non-Nothing base directory is created. Only a Nothing reference counts as
        ' a configuration error.
        If _DirBase Is Nothing Then
          Throw New ArgumentException( _
              "No valid base-directory set (nothing)!", "_DirBase")
        Else
          With _DirBase
            .Refresh()
            If Not .Exists Then .Create()
          End With
        End If
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _MyThread = New Thread(AddressOf DoWork)
      ' As a background thread, the loop does not keep the process alive when the application
      ' exits without calling StopHandler or Dispose.
      _MyThread.IsBackground = True
      _MyThread.Start()
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      StartHandler = False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function


  ''' <summary>
  ''' Asks the loop to end and waits up to 1.5 s for ThreadIsWorking to turn false. It returns
  ''' whether the thread actually stopped and logs when it did not. The Finally always resets
  ''' _StopWork, including after the early Return, so a later StartHandler can start the thread
  ''' again.
  ''' </summary>
  Public Function StopHandler() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Try
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        StopHandler = True
        ' When the thread is already stopped, the method reports success without waiting.
        If DoDisposing _
            Or _StopWork _
            Or Not ThreadIsWorking Then
          Return True
        End If
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        _StopWork = True
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Dim myStart As Date = Date.UtcNow
        ' The wait polls ThreadIsWorking continuously without sleeping. It ends on thread exit,
        ' after 1500 ms, or when disposal begins.
        Dim myDiff As Boolean = False
        Do
          myDiff = Date.UtcNow.Subtract(myStart).TotalMilliseconds > 1500
        Loop Until Not ThreadIsWorking _
            Or myDiff _
            Or DoDisposing
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        If ThreadIsWorking Then
          _Logger.AddSysMsg("Stop containerhandler FAILED", srcMthd)
        End If
        ' Re-reads the thread state after the wait, so a thread that exits just after the timeout
        ' still counts as stopped.
        StopHandler = Not ThreadIsWorking
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Catch ex As Exception
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        _Logger.AddError(ex, srcMthd)
        StopHandler = False
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      End Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Finally
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _StopWork = False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' Synchronized locks on the instance for the whole call, so a timer-driven call from DoWork and
  ''' an external call cannot move the same files at once.
  ''' </summary>
  <MethodImpl(MethodImplOptions.Synchronized)> _
  Public Function ReloadTimeoutItems() As Boolean
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' HandleSourceName test before use of SyncLock/Monitor ect.
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      ReloadTimeoutItems = True
      ' A missing or Nothing timeout directory is not an error. The method simply has nothing to
      ' move and returns True.
      If _DirTimeOut Is Nothing Then
        _Logger.AddTrace("No directoyobject for timeout-directory!", srcMthd)
        Return True
      End If
      With _DirTimeOut
        .Refresh()
        If Not .Exists Then
          _Logger.AddTrace("Timeout - directory not existing!", srcMthd)
          Return True
        End If
      End With
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Dim myDSch As New KsDateiSuche
      Dim myLst As List(Of FileInfo) = New List(Of FileInfo)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Do
        ' Moves files in pages of 100 until a page comes back short. Example: 250 files are moved
        ' as 100, 100 and 50, and the last page ends the loop. Unlike the startup reload in
        ' DoWork, files are not checked for container format here.
        myLst = myDSch.FindeDateienObj(_DirTimeOut.FullName, "*.*", 100)
        For Each fil As FileInfo In myLst
          ' MoveTo throws if a file of the same name already exists in the base directory. The
          ' Catch then logs it and returns False, and the remaining files stay where they are.
          fil.MoveTo(System.IO.Path.Combine(_DirBase.FullName, fil.Name))
        Next
      Loop Until myLst.Count < 100
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      Return False
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function


  ''' <summary>
  ''' Thread body. It does setup once, then loops through scan, count refresh and queue draining
  ''' until disposal or a stop request. Every exception ends the loop, is logged, and falls through
  ''' to clearing _MyThread, so callers waiting on ThreadIsWorking are released even after a
  ''' failure.
  ''' </summary>
  Private Sub DoWork()
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Dim pageSize As Integer = 200
    ' The source name is computed once per run, so a HandlerName change takes effect in the log
    ' only after a restart.
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Dim pntMeasure As Date = Date.UtcNow
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Me.FillQueue()
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      pntMeasure = Date.UtcNow
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Me.GetActual100Percent()
      ' This timestamp and pntTimeOutReload start at thread start, so the first count refresh and
      ' the first periodic reload happen one interval later.
      Dim pntCounter As Date = Date.UtcNow
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Dim pntTimeOutReload As Date = Date.UtcNow
      ' Holds the action chain's current step. It is reset for every dequeued container.
      Dim actnClib As KsTrnspContainerActions = KsTrnspContainerActions.NoAction
      Dim CntrDta As KsDataTrnspContainer = Nothing
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not ErrorDirExists() Then
        ' A Nothing directory is derived as a fixed-name sub-folder of the base directory, and a
        ' missing one is created. The same pattern follows for the timeout, misc and unknown
        ' directories. These steps need _DirBase to be non-Nothing, which StartHandler enforces.
        If _DirError Is Nothing Then
          _DirError = New DirectoryInfo(_DirBase.FullName + cSepChar + cDirError)
        End If
        If Not _DirError.Exists Then
          _DirError.Create()
        End If
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not TimeoutDirExists() Then
        If _DirTimeOut Is Nothing Then
          _DirTimeOut = New DirectoryInfo(_DirBase.FullName + cSepChar + cDirTimeOut)
        End If
        If Not _DirTimeOut.Exists Then
          _DirTimeOut.Create()
        End If
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not MiscDirExists() Then
        If _DirMisc Is Nothing Then
          _DirMisc = New DirectoryInfo(_DirBase.FullName + cSepChar + cDirMisc)
        End If
        If Not _DirMisc.Exists Then
          _DirMisc.Create()
        End If
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not UnknownDirExists() Then
        If _DirUnknown Is Nothing Then
          _DirUnknown = New DirectoryInfo(_DirBase.FullName + cSepChar + cDirUnknwn)
        End If
        If Not _DirUnknown.Exists Then
          _DirUnknown.Create()
        End If
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      ' reload old items from timeout-directory (e.g. netto-move of a handler)
      Dim fiSch As New KsDateiSuche
      ' The startup reload sorts files in pages of 200: anything recognised as a transport
      ' container goes back to the base directory, and anything else goes to the unknown
      ' directory. A page shorter than 200 ends the loop.
      Dim fiLst As New List(Of FileInfo)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Do
        fiLst = fiSch.FindeDateienObj(_DirTimeOut.FullName, "*.*", pageSize)
        For Each fil As FileInfo In fiLst
          ' Checking the format here keeps foreign files out of the base directory, where
          ' FillQueue would otherwise keep listing them.
          If KsDataTrnspContainer.IsTransportContainer(fil) Then
            fil.MoveTo(_DirBase.FullName + cSepChar + fil.Name)
          Else
            fil.MoveTo(_DirUnknown.FullName + cSepChar + fil.Name)
          End If
        Next
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Loop Until fiLst.Count < pageSize
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Dim pntDirTest As Date = Date.UtcNow.AddMilliseconds(-1000)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Dim pntTimeOutTest As Date = Date.UtcNow.AddSeconds(10)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Do
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        If Not _DirBase Is Nothing Then
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          If _TimeoutReloadInterv > 0 Then
            ' The elapsed time is compared in minutes. Example: with an interval of 5, a reload
            ' runs on the first pass at least 5 minutes after the previous one, and the timer is
            ' then reset.
            If Date.UtcNow.Subtract(pntTimeOutReload).TotalMinutes >= _TimeoutReloadInterv Then
              Me.ReloadTimeoutItems()
              pntTimeOutReload = Date.UtcNow
            End If
          End If
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          Select Case _NotifyMode
                ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            Case KsTrnspHandlerNotifyMode.RunFree
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
              If Date.UtcNow > pntDirTest Then
                ' pntDirTest starts 1 s in the past, so the first pass scans at once. A result of
                ' 0 or -1 delays the next scan by the long interval, and 1 or 2 by the short one.
                ' Example with defaults: an empty directory is rescanned after 2000 ms, and a busy
                ' one after 1000 ms.
                If FillQueue() < 1 Then
                  pntDirTest = Date.UtcNow.AddMilliseconds(_DirCheckLongInterv)
                Else
                  pntDirTest = Date.UtcNow.AddMilliseconds(_DirCheckInterv)
                End If
                pntMeasure = Date.UtcNow
              End If
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            Case KsTrnspHandlerNotifyMode.UseMpxNotifyOnly
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
              If _MpxNotificationFlag Then
                ' No scan runs until external code sets the flag. The flag is cleared only when
                ' the scan reports the directory drained, so results -1 and 2 leave it set and the
                ' next pass scans again.
                Dim FQrslt As Integer = FillQueue()
                Select Case FQrslt
                      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                  Case -1
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                    ' Buffer can't be filled, so wait a moment, because of possibible 
                    ' bottleneck (network- or targetcomputerperformance!
                    Dim myDiff As Date = Date.UtcNow
                    ' Waits about one second in 20 ms steps before the flag triggers the next
                    ' attempt. The wait is cut short if disposal starts.
                    Do
                      Thread.Sleep(20)
                    Loop Until Date.UtcNow.Subtract(myDiff).TotalSeconds > 1 _
                        Or DoDisposing
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                  Case 0, 1
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                    ' no items to queue, reset flag
                    '
                    ' or filrequest task returns less items than pagesize,
                    ' reset flag, staying ready for action
                    _MpxNotificationFlag = False
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                  Case 2
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                    ' new items queued, and buffer ist already filled
                    ' flag stays active for new request trip (fast as possible!
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                End Select
                ' pntMeasure is updated after every scan, in all three modes.
                pntMeasure = Date.UtcNow
              End If
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            Case KsTrnspHandlerNotifyMode.UseTimeAndMpxNotify
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
              If _MpxNotificationFlag _
                  Or Date.UtcNow > pntDirTest Then
                ' A scan starts either on request or when the timer is due. Unlike the notify-only
                ' mode, every successful outcome clears the flag and schedules the next timed
                ' scan.
                Dim FQrslt As Integer = FillQueue()
                Select Case FQrslt
                      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                  Case -1
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                    ' Buffer can't be filled, so wait a moment, because of possibible 
                    ' bottleneck (network- or targetcomputerperformance!
                    Dim myDiff As Date = Date.UtcNow
                    Do
                      Thread.Sleep(20)
                    Loop Until Date.UtcNow.Subtract(myDiff).TotalSeconds > 1 _
                        Or DoDisposing
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                  Case 0, 1
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                    ' no items to queue, reset flag
                    '
                    ' or filrequest task returns less items than pagesize,
                    ' reset flag, staying ready for action
                    _MpxNotificationFlag = False
                    ' On 0 or 1 the directory is drained, so the next timed scan waits the long
                    ' interval.
                    pntDirTest = Date.UtcNow.AddMilliseconds(_DirCheckLongInterv)
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                  Case 2
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                    ' new items queued, and buffer ist already filled
                    _MpxNotificationFlag = False
                    ' On 2 more files remain, so the next timed scan comes after the shorter
                    ' interval. After a -1 result, neither the flag nor pntDirTest changes, and
                    ' the scan repeats after the one-second pause.
                    pntDirTest = Date.UtcNow.AddMilliseconds(_DirCheckInterv)
                    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                End Select
                pntMeasure = Date.UtcNow
              End If
          End Select
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          If Date.UtcNow.Subtract(pntCounter).TotalMilliseconds >= _CntrCheckInterv Then
            ' GetActual100Percent also refreshes the base directory count. Together with these
            ' three calls it keeps the fast-request cache of GetInfoItem current, but the unknown
            ' count is not part of this refresh.
            Me.GetActual100Percent()
            Me.GetItemCountErrors()
            Me.GetItemCountMisc()
            Me.GetItemCountTimeout()
            pntCounter = Date.UtcNow
          End If
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          Do
            ' The drain loop runs until the queue is empty or a stop or disposal is requested.
            ' When dequeueing yields Nothing it sleeps 5 ms before trying again.
            CntrDta = _MyQueue.DequeueAsContainer
            If Not CntrDta Is Nothing Then
              If Not CntrDta.LastHandledFile Is Nothing Then
                ' Example: with the default of 250 ms, a file last written 100 ms ago is requeued,
                ' and one written 300 ms ago is passed to the handler.
                If Date.UtcNow.Subtract(CntrDta.LastHandledFile.LastWriteTimeUtc).TotalMilliseconds >= _ContAgeBeforeHandle Then
                  actnClib = KsTrnspContainerActions.CallHandler
                Else
                  actnClib = KsTrnspContainerActions.RequeueContainer
                End If
              Else
                ' A container without a file reference is requeued rather than handled.
                ' HandleContainer then enqueues its Nothing reference.
                actnClib = KsTrnspContainerActions.RequeueContainer
              End If
              Do
                ' Each handler returns the next step, so a single container can run through
                ' several handlers. Example: CallHandler leads HandleBase to return
                ' CallTimeOutHandler, and HandleTimeout then moves the file and returns NoAction,
                ' which ends the chain.
                actnClib = Me.HandleContainer(CntrDta, _MyQueue, _
                                              _DirBase, _DirError, _DirTimeOut, _
                                              _DirMisc, _DirUnknown, actnClib)
              Loop Until actnClib = KsTrnspContainerActions.NoAction _
                  Or actnClib = KsTrnspContainerActions.InternalError _
                  Or DoDisposing _
                  Or _StopWork
            Else
              ' Avoids a tight spin when the queue reports entries but none can be returned as a
              ' container.
              Thread.Sleep(5)
            End If
          Loop Until DoDisposing Or _StopWork Or _MyQueue.Count = 0
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        End If
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        If _MyQueue.Count = 0 _
           Or _DirBase Is Nothing _
           Or Not (_DirBase Is Nothing OrElse _DirBase.Exists) Then
          ' Idles for 50 ms when there is nothing to do or no usable base directory. The
          ' parenthesised OrElse is true only for a non-Nothing directory that no longer exists.
          Thread.Sleep(50)
        End If
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Loop Until DoDisposing Or _StopWork
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    _MyThread = Nothing
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
  End Sub


  ''' <summary>
  ''' Lists up to _MaxQueueItems files from the base directory and enqueues them. Paths the queue
  ''' rejects are moved to the unknown directory unless they are transport containers, in which case
  ''' they stay in place. The return value drives the scan scheduling in DoWork.
  ''' </summary>
  Private Function FillQueue() As Integer
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' Return Values - the method returns information about the usage and
    ' finishing status. So the parent can choose a strategy to handle
    ' - -1 ... irregular abort, maybe a connection/communication problem
    ' -  0 ... Everything did well but no files were in the stack
    ' -  1 ... Everything did well and MAXIMUM REQUEST SIZE was reached and
    '               all items were taken form the directory, there seems to be
    '               no more queueitems yet.
    ' -  2 ... Everything did well and the full request delivered items to the
    '               queue. The queue is not empty, no need to Add/Insert new items.
    '
    ' HandleSourceName test before use of SyncLock/Monitor ect.
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      FillQueue = 0
      ' A Nothing or missing base directory returns 0 through the function's implicit return
      ' value, which the caller treats like an empty directory.
      If _DirBase Is Nothing Then Exit Function
      With _DirBase
        .Refresh()
        If Not .Exists Then Exit Function
      End With
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Dim I32AddCounter As Integer
      Dim myDSch As New KsDateiSuche
      ' _MaxQueueItems is passed as the listing limit, so _CurrentItemCount here is the listed
      ' count, not necessarily the full directory count.
      Dim myFilLst As List(Of String) = myDSch.FindeDateienStr(_DirBase.FullName, "*.*", True, _MaxQueueItems)
      _CurrentItemCount = myFilLst.Count
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If _CurrentItemCount = 0 Then
        Return 0
      End If
      I32AddCounter = 0
      For Each myFil As String In myFilLst
        ' And evaluates both sides, which is harmless here. Once the queue holds _MaxQueueItems
        ' entries, the remaining listed files wait for a later scan and 2 is returned.
        If _MaxQueueItems > 0 And _MyQueue.Count >= _MaxQueueItems Then
          Return 2
        End If
        ' A rejected path counts as not added, so the method ends with 2 instead of 1 and the
        ' caller treats the directory as not yet drained.
        If _MyQueue.Enqueue(myFil) Then
          I32AddCounter += 1
        Else
          Try
            Dim myItem As New FileInfo(myFil)
            ' Only files that fail the container check are moved out. A rejected file that is a
            ' valid container stays in the base directory for a later scan. A move failure is
            ' logged with the file path and the loop goes on.
            If Not KsDataTrnspContainer.IsTransportContainer(myItem) Then
              myItem.MoveTo(_DirUnknown.FullName + cSepChar + myItem.Name)
            End If
          Catch ex As Exception
            _Logger.AddError("Can not handle file """ + myFil + """", srcMthd)
          End Try
        End If
      Next
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If I32AddCounter = myFilLst.Count Then Return 1
      ' Example: 5 listed and 5 enqueued returns 1; 5 listed with 1 rejected returns 2.
      Return 2
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      Return -1
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

#End Region

#Region " Handling-Templates "

  ''' <summary>
  ''' Dispatches one step of a container's action chain to the matching delegate, or handles
  ''' requeue, remove and no-op itself. Any exception escalates once to CallErrorHandler. If the
  ''' error handler itself throws, InternalError is returned, which ends the chain in DoWork instead
  ''' of looping.
  ''' </summary>
  Protected Overridable Function HandleContainer( _
        ByRef Container As KsDataTrnspContainer, ByRef TheQueue As KsDataTrnspFileInfoQueue, _
        ByVal BaseDir As DirectoryInfo, ByVal ErrDir As DirectoryInfo, _
        ByVal TimeOutDir As DirectoryInfo, ByVal MiscDir As DirectoryInfo, _
        ByVal UnknownDir As DirectoryInfo, _
        ByVal NextAction As KsTrnspContainerActions) As KsTrnspContainerActions
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' Assigned straight to the field, bypassing the LastAction setter. That is equivalent here
      ' because UtcNow is already UTC.
      _LastAction = Date.UtcNow
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Select Case NextAction
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.CallHandler
          ' The delegates get the directories that DoWork passes in, so a handler moves files
          ' using the directories resolved at that moment.
          Return _dlgtHdlCont.Invoke(Container, _
                                     BaseDir, ErrDir, TimeOutDir, MiscDir, UnknownDir)
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.CallErrorHandler
          Return _dlgtHdlContErr.Invoke(Container, _
                                        BaseDir, ErrDir, TimeOutDir, MiscDir, UnknownDir)
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.CallMiscHandler
          Return _dlgtHdlContMsc.Invoke(Container, _
                                        BaseDir, ErrDir, TimeOutDir, MiscDir, UnknownDir)
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.CallTimeOutHandler
          Return _dlgtHdlContTme.Invoke(Container, _
                                        BaseDir, ErrDir, TimeOutDir, MiscDir, UnknownDir)
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.CallUnknownHandler
          Return _dlgtHdlContUnk.Invoke(Container, _
                                        BaseDir, ErrDir, TimeOutDir, MiscDir, UnknownDir)
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.RequeueContainer
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          TheQueue.Enqueue(Container.LastHandledFile)
          ' The file goes back to the end of the queue, and the current chain stops. DoWork checks
          ' its age again when it is dequeued next.
          Return KsTrnspContainerActions.NoAction
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.InternalError
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          Return KsTrnspContainerActions.NoAction
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.NoAction
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          Return KsTrnspContainerActions.NoAction
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Case KsTrnspContainerActions.RemoveContainer
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          If Not Container.LastHandledFile Is Nothing Then
            ' Deletes the container file when it exists, and only logs when it is already gone.
            ' Either way the chain ends.
            With Container.LastHandledFile
              If Not .Exists Then
                _Logger.AddSysMsg("File """ + .FullName + _
                                  """ does not exist. Remove/delete is not possible/necessary!", srcMthd)
              Else
                .Delete()
              End If
            End With
          End If
          Return KsTrnspContainerActions.NoAction
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      End Select
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not NextAction = KsTrnspContainerActions.CallErrorHandler Then
        ' The first failure of any step becomes an error-handler call, so the container is moved
        ' to the error directory instead of being retried endlessly.
        Return KsTrnspContainerActions.CallErrorHandler
      Else
        Return KsTrnspContainerActions.InternalError
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
  End Function

  ''' <summary>
  ''' Default handling only checks for a timeout against the file's creation time. A younger
  ''' container returns NoAction and is left in the base directory, so later scans list it again
  ''' until it times out or a derived handler deals with it.
  ''' </summary>
  Protected Overridable Function HandleBase(ByRef Container As KsDataTrnspContainer, _
    ByVal BaseDir As DirectoryInfo, ByVal ErrDir As DirectoryInfo, _
    ByVal TimeOutDir As DirectoryInfo, ByVal MiscDir As DirectoryInfo, _
    ByVal UnknownDir As DirectoryInfo) As KsTrnspContainerActions
    '-----------------------------------------------------------------------
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    '-----------------------------------------------------------------------
    Try
      '----------------------------------------------------------------------------------
      If Not Container.LastHandledFile Is Nothing Then
        ' TotalMinutes is fractional. Example: with a timeout age of 20, a file created 19.5
        ' minutes ago stays, and one created 20.0 minutes ago is routed to the timeout handler.
        If Date.UtcNow.Subtract(Container.LastHandledFile.CreationTimeUtc).TotalMinutes >= _
            _ContTimeoutAge Then
          Return KsTrnspContainerActions.CallTimeOutHandler
        End If
      End If
      '----------------------------------------------------------------------------------
      Return KsTrnspContainerActions.NoAction
      '----------------------------------------------------------------------------------
    Catch ex As Exception
      '----------------------------------------------------------------------------------
      _Logger.AddError(ex, srcMthd)
      Return KsTrnspContainerActions.InternalError
      '----------------------------------------------------------------------------------
    End Try
  End Function

  ''' <summary>
  ''' Increments the error counter before any check, so a missing file still counts. The file is
  ''' then moved into the error directory. All outcomes except an exception end the chain with
  ''' NoAction.
  ''' </summary>
  Protected Overridable Function HandleError(ByRef Container As KsDataTrnspContainer, _
    ByVal BaseDir As DirectoryInfo, ByVal ErrDir As DirectoryInfo, _
    ByVal TimeOutDir As DirectoryInfo, ByVal MiscDir As DirectoryInfo, _
    ByVal UnknownDir As DirectoryInfo) As KsTrnspContainerActions
    '-----------------------------------------------------------------------
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    '-----------------------------------------------------------------------
    Try
      '-----------------------------------------------------------------------
      _CntrFwdError += 1
      '-----------------------------------------------------------------------
      If Not Container.LastHandledFile Is Nothing Then
        Dim myCntrFil As FileInfo = Container.LastHandledFile
        '-----------------------------------------------------------------------
        If Not myCntrFil.Exists Then
          ' A file already gone is only logged, since there is nothing left to move.
          _Logger.AddSysMsg("Containerfile """ + myCntrFil.FullName() + """ does not exists!", srcMthd)
          Return KsTrnspContainerActions.NoAction
        End If
        '-----------------------------------------------------------------------
        If ErrDir Is Nothing Then
          _Logger.AddError("Can not move Container to error-directory." + vbCrLf _
              + "Directoryobject is not available or directory is not existing!", srcMthd)
          Return KsTrnspContainerActions.NoAction
        End If
        '-----------------------------------------------------------------------
        ErrDir.Refresh()
        If ErrDir.Exists Then
          ' MoveTo throws if the target name already exists. The Catch then returns InternalError,
          ' and the file stays in the base directory.
          myCntrFil.MoveTo(ErrDir.FullName + cSepChar + myCntrFil.Name())
          Return KsTrnspContainerActions.NoAction
        Else
          _Logger.AddError("Can not move Container to error-directory." + vbCrLf _
              + "Error - directory is not existing!", srcMthd)
          Return KsTrnspContainerActions.NoAction
        End If
        '-----------------------------------------------------------------------------
      End If
      Return KsTrnspContainerActions.NoAction
      '-----------------------------------------------------------------------
    Catch ex As Exception
      '----------------------------------------------------------------------------------
      _Logger.AddError(ex, srcMthd)
      Return KsTrnspContainerActions.InternalError
      '----------------------------------------------------------------------------------
    End Try
    '-----------------------------------------------------------------------
  End Function

  ''' <summary>
  ''' Same flow as HandleError, but it increments the timeout counter and moves the file into the
  ''' timeout directory. From there, ReloadTimeoutItems or the next thread start can bring it back
  ''' into the base directory.
  ''' </summary>
  Protected Overridable Function HandleTimeout(ByRef Container As KsDataTrnspContainer, _
    ByVal BaseDir As DirectoryInfo, ByVal ErrDir As DirectoryInfo, _
    ByVal TimeOutDir As DirectoryInfo, ByVal MiscDir As DirectoryInfo, _
    ByVal UnknownDir As DirectoryInfo) As KsTrnspContainerActions
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _CntrFwdTmeTO += 1
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not Container.LastHandledFile Is Nothing Then
        Dim myCntrFil As FileInfo = Container.LastHandledFile
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        If Not myCntrFil.Exists Then
          _Logger.AddSysMsg("Containerfile """ + myCntrFil.FullName() + _
              """ does not exists!", srcMthd)
          Return KsTrnspContainerActions.NoAction
        End If
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        If TimeOutDir Is Nothing Then
          _Logger.AddError("Can not move Container to timeout-directory." + vbCrLf _
                  + "Directoryobject is not available!", srcMthd)
          Return KsTrnspContainerActions.NoAction
        End If
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        TimeOutDir.Refresh()
        If TimeOutDir.Exists Then
          ' A file moved here leaves the base directory, so it is no longer listed by FillQueue
          ' until a reload moves it back.
          myCntrFil.MoveTo(TimeOutDir.FullName + cSepChar + myCntrFil.Name())
          Return KsTrnspContainerActions.NoAction
        Else
          _Logger.AddError("Can not move Container to timeout-directory." + vbCrLf _
                  + "Timeout - directory is not existing!", srcMthd)
          Return KsTrnspContainerActions.NoAction
        End If
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      End If
      Return KsTrnspContainerActions.NoAction
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      Return KsTrnspContainerActions.InternalError
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' Default misc handling only counts. The file stays where it is.
  ''' </summary>
  Protected Overridable Function HandleMisc(ByRef Container As KsDataTrnspContainer, _
    ByVal BaseDir As DirectoryInfo, ByVal ErrDir As DirectoryInfo, _
    ByVal TimeOutDir As DirectoryInfo, ByVal MiscDir As DirectoryInfo, _
    ByVal UnknownDir As DirectoryInfo) As KsTrnspContainerActions
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _CntrFwdMisc += 1
      Return KsTrnspContainerActions.NoAction
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      Return KsTrnspContainerActions.InternalError
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

  ''' <summary>
  ''' Default unknown handling only counts and moves nothing. It is bound once at construction and
  ''' cannot be replaced through a property or worker.
  ''' </summary>
  Protected Overridable Function HandleUnknown(ByRef Container As KsDataTrnspContainer, _
    ByVal BaseDir As DirectoryInfo, ByVal ErrDir As DirectoryInfo, _
    ByVal TimeOutDir As DirectoryInfo, ByVal MiscDir As DirectoryInfo, _
    ByVal UnknownDir As DirectoryInfo) As KsTrnspContainerActions
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Dim srcMthd As String = KsStdHelper.GetSourceName(_HdlrName)
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Try
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _CntrFwdUnkn += 1
      Return KsTrnspContainerActions.NoAction
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Catch ex As Exception
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddError(ex, srcMthd)
      Return KsTrnspContainerActions.InternalError
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End Try
  End Function

#End Region

#Region "IDisposable Support"

  ''' <summary>
  ''' Set at the end of the first Dispose call. Together with _Disposing it makes DoDisposing true,
  ''' which every wait loop in this class checks.
  ''' </summary>
  Private disposedValue As Boolean = False        ' Ermittelt, ob Dispose bereits aufgerufen wurde
  Private _Disposing As Boolean = False
  ' IDisposable
  Public ReadOnly Property DoDisposing As Boolean
    Get
      ' True from the first moment Dispose runs, before the thread has stopped, so the worker
      ' loops exit as early as possible.
      Return _Disposing Or disposedValue
    End Get
  End Property

  ' Dieser Code wird von Visual Basic hinzugefügt, um das Objekt richtig zu implementieren. Das Bereinigungsprogramm kann durch Aufrufen von Dispose geändert werden.
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Set before the disposedValue check, so even a repeated Dispose call keeps the disposing flag
    ' raised.
    _Disposing = True
    If Not Me.disposedValue Then
      Dim srcMthd As String = KsStdHelper.GetSourceName()
      Dim srtTime As Date = Date.UtcNow
      Dim myThrdName As String = String.Empty
      Dim myAbortFlag As Boolean = False
      _Disposing = True
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      If Not _MyThread Is Nothing Then
        ' First waits up to one second, in 10 ms steps, for DoWork to clear _MyThread. If the
        ' thread is still there, it tries Thread.Abort and waits another second. Each outcome is
        ' logged, and a failing Abort is caught and logged.
        Try
          myThrdName = _MyThread.Name
          _StopWork = True
          Dim myStart As Date = Date.UtcNow
          Dim myStop As Date
          Dim myTiming As TimeSpan
          Dim myEndFlag As Boolean
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          Do
            Thread.Sleep(10)
            ' The test reads _MyThread on each pass, so it sees the moment DoWork sets it to
            ' Nothing on its own thread.
            myEndFlag = _MyThread Is Nothing
            myStop = Date.UtcNow
            myTiming = myStop.Subtract(myStart)
          Loop Until myEndFlag _
              Or myTiming.TotalMilliseconds > 1000
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          If Not _MyThread Is Nothing Then
            _Logger.AddSysMsg("Can't stop thread after 1 second! Try to abort!", srcMthd)
            ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            Try
              ' Thread.Abort throws PlatformNotSupportedException on .NET Core and later. The
              ' surrounding Catch logs that case.
              _MyThread.Abort()
              myStart = Date.UtcNow
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
              Do
                Thread.Sleep(10)
                myEndFlag = _MyThread Is Nothing
                myStop = Date.UtcNow
                myTiming = myStop.Subtract(myStart)
              Loop Until myEndFlag _
                  Or myTiming.TotalMilliseconds > 1000
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
              If _MyThread Is Nothing Then
                _Logger.AddTrace("Container-Handler stopped at second try!", srcMthd)
              Else
                _Logger.AddSysMsg("Not able to stop Container-Handler at second try (abort!)!", srcMthd)
              End If
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            Catch ex As Exception
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
              _Logger.AddError(ex, srcMthd + ".StopThread2")
              ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            End Try
          Else
            _Logger.AddTrace("Container-Handler stopped!", srcMthd)
          End If
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Catch ex As Exception
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
          _Logger.AddError(ex, srcMthd + ".StopThread")
          ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        End Try
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      Else
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        myThrdName = "Container-Handler (no thread)"
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      End If
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _StopWork = True
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
      _Logger.AddTimeMeasure(srtTime, Date.UtcNow, myThrdName, srcMthd)
      ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    End If
    ' Set outside the If, so later calls skip the thread shutdown. IsDisposed then reports True.
    Me.disposedValue = True
  End Sub

  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Objekt richtig zu implementieren.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie weiter oben in "Dispose (Disposing As Boolean)" Bereinigungscode ein.
    Me.Dispose(True)
    ' No finalizer is declared in this class, so this only matters for derived classes that add
    ' one.
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' IsDisposed turns true only after shutdown has finished, while IsDisposing turns true as soon
  ''' as Dispose starts.
  ''' </summary>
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
