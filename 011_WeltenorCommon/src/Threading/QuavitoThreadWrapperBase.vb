Option Strict On
Option Explicit On

Imports System.Threading
Imports System.Timers
Imports Weltenor.Common.Diagnostics

Namespace Threading
    ''' <summary>
    ''' Wrapper class in die der eigentliche Thread integriert werden kann. Es werden
    ''' die Threadobekt und Threadmethode gekapselt. Die Klasse ist als Basisklasse
    ''' gedacht, gegen die geerbt wird. Vor Allem wird die Methode DoWork() erstellt,
    ''' die die Funktionalität bereitstellt.
    ''' </summary>
    <QuavitoCodeInfo("Max Beispiel", "2009-11-17", "0.8.1", LastChangeDesc:="Ausführung als Background-Thread ermöglicht.")> _
    Public MustInherit Class QuavitoThreadWrapperBase

        Protected _MyThread As System.Threading.Thread
        Private _BooWorkIsDone As Boolean = False
        Private _BooAsExtraThread As Boolean = True


        ''' <summary>
        ''' Legt das Threadobjekt und die Abfolgemethode fest. Der Thread wird noch nicht
        ''' gestartet. Der Name des Threads wird zufallsmäßig definiert. Über Start() kann
        ''' der Background-Thread gesetzt werden.
        ''' </summary>
        Public Sub New()
            ' _BooAsExtraThread is still at its default True here, so this constructor always
            ' creates a thread.
            If _BooAsExtraThread = True Then
                ' The thread is created but not started. StartTask runs on it once Start is
                ' called.
                _MyThread = New System.Threading.Thread(AddressOf Me.StartTask)
                ' A GUID gives every unnamed task a distinct name. Thread.Name can be set only
                ' once, so the name is fixed from here on.
                _MyThread.Name = System.Guid.NewGuid.ToString
            End If
        End Sub

        ''' <summary>
        ''' Legt das Threadobjekt und die Abfolgemethode fest. Der Thread wird noch nicht
        ''' gestartet. Der Name des Threads wird zufallsmäßig definiert. Über Start() kann
        ''' der Background-Thread gesetzt werden.
        ''' </summary>
        Public Sub New(ByVal AsExtraThread As Boolean)
            _BooAsExtraThread = AsExtraThread
            If _BooAsExtraThread = True Then
                _MyThread = New System.Threading.Thread(AddressOf Me.StartTask)
                _MyThread.Name = System.Guid.NewGuid.ToString
            End If
        End Sub


        ''' <summary>
        ''' Legt das Threadobjekt und die Abfolgemethode fest. Der Thread wird noch nicht
        ''' gestartet. Wird kein Threadname festgelegt, wird der Name des Threads zufallsmäßig
        ''' definiert. Über Start() kann der Background-Thread gesetzt werden.
        ''' </summary>
        Public Sub New(ByVal ThreadName As String)
            If _BooAsExtraThread = True Then
                _MyThread = New System.Threading.Thread(AddressOf Me.StartTask)
                ' A name that is Nothing, empty or blank falls back to a GUID.
                If (String.Empty & ThreadName).Trim.Length > 0 Then
                    _MyThread.Name = (String.Empty & ThreadName).Trim
                Else
                    _MyThread.Name = System.Guid.NewGuid.ToString
                End If
            End If
        End Sub

        ''' <summary>
        ''' Legt das Threadobjekt und die Abfolgemethode fest. Der Thread wird noch nicht
        ''' gestartet. Wird kein Threadname festgelegt, wird der Name des Threads zufallsmäßig
        ''' definiert. Über Start() kann der Background-Thread gesetzt werden.
        ''' </summary>
        Public Sub New(ByVal AsExtraThread As Boolean, ByVal ThreadName As String)
            _BooAsExtraThread = AsExtraThread
            If _BooAsExtraThread = True Then
                _MyThread = New System.Threading.Thread(AddressOf Me.StartTask)
                If (String.Empty & ThreadName).Trim.Length > 0 Then
                    _MyThread.Name = (String.Empty & ThreadName).Trim
                Else
                    _MyThread.Name = System.Guid.NewGuid.ToString
                End If
            End If
        End Sub

        ''' <summary>
        ''' Zeigt an, ob es sich bei dem Thread um einen Background-Thread
        ''' handelt.
        ''' </summary>
        Protected ReadOnly Property IsBackgroundThread() As Boolean
            Get
                ' In inline mode no thread object exists, so this reports False.
                If _MyThread Is Nothing = False Then
                    Return _MyThread.IsBackground
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gibt den aktuellen Zustand des Threads an.
        ''' </summary>
        Protected ReadOnly Property ThreadState() As System.Threading.ThreadState
            Get
                If _MyThread Is Nothing = False Then
                    Return _MyThread.ThreadState
                Else
                    ' Inline mode has no thread, so Unstarted is reported even after the work has
                    ' run.
                    Return System.Threading.ThreadState.Unstarted
                End If
            End Get
        End Property


        Protected Sub ThreadSleep(ByVal Interval As Integer)
            ' Inline, DoWork runs on the caller's thread, and this call returns at once without
            ' sleeping.
            If _BooAsExtraThread = True Then
                System.Threading.Thread.Sleep(Interval)
            End If
        End Sub


        Protected Sub ThreadInterupt()
            If _BooAsExtraThread = True Then
                _MyThread.Interrupt()
            End If
        End Sub

        ''' <summary>
        ''' Liest den Namen des Threads
        ''' </summary>
        Protected ReadOnly Property ThreadName() As String
            Get
                ' _MyThread is Nothing in inline mode, so this can only be read when the task runs
                ' on its own thread.
                Return _MyThread.Name
            End Get
        End Property


        Public Overridable Sub Start()
            If _BooAsExtraThread = True Then
                ' A Thread can be started only once, and a second Start throws
                ' ThreadStateException. Inline, DoWork finishes before Start returns and can be
                ' run again.
                _MyThread.Start()
            Else
                ' IsCompleted is set only after DoWork returns. If DoWork throws, it stays False.
                _BooWorkIsDone = False
                Me.DoWork()
                _BooWorkIsDone = True
            End If
        End Sub

        Public Overridable Sub Start(ByVal AsBackgroundThread As Boolean)
            If _BooAsExtraThread = True Then
                ' IsBackground must be set before the thread starts. A background thread does not
                ' keep the process alive once all foreground threads have ended.
                _MyThread.IsBackground = AsBackgroundThread
                _MyThread.Start()
            Else
                _BooWorkIsDone = False
                Me.DoWork()
                _BooWorkIsDone = True
            End If
        End Sub

        Public Overridable Sub [Stop]()
            If _BooAsExtraThread Then
                ' Abort raises ThreadAbortException inside DoWork, so StartTask never sets the
                ' completion flag. In inline mode there is nothing to stop.
                _MyThread.Abort()
            End If
        End Sub

        Public ReadOnly Property IsCompleted() As Boolean
            Get
                Return _BooWorkIsDone
            End Get
        End Property

        Public ReadOnly Property IsExtraThread() As Boolean
            Get
                Return _BooAsExtraThread
            End Get
        End Property

        Private Sub StartTask()
            ' This runs on the new thread, not on the thread that called Start.
            _BooWorkIsDone = False
            Me.DoWork()
            _BooWorkIsDone = True
        End Sub

        Protected _NotifyClass As QuavitoThreadNotifyEventClass
        ''' <summary>
        ''' Über diese Eigenschaft wird die Kommunikationskasse eingestellt. Der
        ''' Thread verwendet das Objekt um mit dem Mainprozess zu kommunizieren.
        ''' </summary>
        Public Overridable WriteOnly Property NotifyClass() As QuavitoThreadNotifyEventClass
            Set(ByVal value As QuavitoThreadNotifyEventClass)
                _NotifyClass = value
            End Set
        End Property

        Protected _xChgeObj As Object

        ''' <summary>
        ''' Runs on the task's own thread or, in inline mode, on the caller's thread inside Start.
        ''' </summary>
        Protected MustOverride Sub DoWork()

        ''' <summary>
        ''' Auslösen des erforderlichen Events, um den Mainthread zu benachrichtigen.
        ''' Ist NotifyClass gesetzt, so wird der Mainthread über ThreadInterchangeEvent
        ''' durch dieses Objekt über die Tätigkeiten des Threads benachrichtigt. Das Objekt
        ''' _xChgeObj kann dabei auch wieder an den Thread zurückgegeben werden.
        ''' </summary>
        ''' <returns>True bei erfolgreichem Event. Ansonsten False.</returns>
        Protected Overridable Function FireNotifyEvent() As Boolean
            ' Without a notify object, or when the event fails, the function keeps its default
            ' result False and _xChgeObj stays unchanged.
            If _NotifyClass IsNot Nothing Then
                If _MyThread IsNot Nothing Then
                    _NotifyClass.ThreadName = _MyThread.Name
                End If
                _NotifyClass.ObjectOfThread = _xChgeObj
                If _NotifyClass.FireEvent = True Then
                    FireNotifyEvent = True
                    ' Handlers may have swapped the object. The returned one replaces _xChgeObj
                    ' only after a successful event.
                    _xChgeObj = _NotifyClass.ObjectOfThread
                End If
            End If
        End Function

    End Class
End Namespace
