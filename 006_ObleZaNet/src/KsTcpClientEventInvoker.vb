Imports System.Threading

Imports ObleZa.Net.Tcp

''' <summary>
''' Pushes connection state from a KsTcpConnectEventArgs to controls or to another args
''' instance. All public setters lock _SyncObj, because SetData and SetButton read the shared
''' fields, not parameters.
''' </summary>
Public Class KsTcpClientEventInvoker

	Private _TargetObj			As Object
	Private _TargetChk			As Control
	Private _TargetStart		As Control
	Private _TargetEnde			As Control

	Private _Start				As DateTime = New DateTime(599266080000000000L)
	Private _Ende				As DateTime = New DateTime(662380416000000000L)
	Private _IsConn				As Boolean
	Private _Invert				As Boolean
	Private _FmtDate			As String = "dd/MM/yyyy HH:mm:ss.fff"
	''' <summary>
	''' 0 writes the connected flag, 1 the start time, 2 the end time.
	''' </summary>
	Private _IntMode			As Int32 = 0
	Private _DateAsLocal		As Boolean = False

	Private _SyncObj			As New Object

	Public Sub New()
		' do nothing
	End Sub

	Public Sub New(xTargetEventArgs As KsTcpConnectEventArgs)
		' let store target as pointer
		_TargetObj = xTargetEventArgs
	End Sub

	Public Sub New(xIsConn As Control)
		' let store target control instance
		_TargetChk = xIsConn
	End Sub

	Public Sub New(xIsConn As Control, xStart As Control)
		' let store target control instances
		_TargetChk = xIsConn
		_TargetStart = xStart
	End Sub

	''' <summary>
	''' A null or empty format keeps the default.
	''' </summary>
	Public Sub New(xIsConn As Control, xStart As Control, DteFmt As String)
		' let store target control instances and format string
		_TargetChk = xIsConn
		_TargetStart = xStart
		If (Not String.IsNullOrEmpty(DteFmt)) Then _FmtDate = DteFmt
	End Sub

	Public Sub New(xIsConn As Control, xStart As Control, xEnde As Control)
		' let store target control instances
		_TargetChk = xIsConn
		_TargetStart = xStart
		_TargetEnde = xEnde
	End Sub

	Public Sub New(xIsConn As Control, xStart As Control, xEnde As Control, DteFmt As String)
		' let store target control instances and format string
		_TargetChk = xIsConn
		_TargetStart = xStart
		_TargetEnde = xEnde
		If (Not String.IsNullOrEmpty(DteFmt)) Then _FmtDate = DteFmt
	End Sub

	Public Property DateAsLocal() As Boolean
		Get
			Return _DateAsLocal
		End Get
		Set(value As Boolean)
			_DateAsLocal = value
		End Set
	End Property

	''' <summary>
	''' Call this only from a thread other than the targets' UI thread. Each update is posted
	''' with BeginInvoke and then waited for, and it only completes while that thread pumps
	''' messages. The controls also need a created handle for BeginInvoke.
	''' </summary>
	Public Sub SetValues(Source As KsTcpConnectEventArgs)
		' do nothing with empty source 
		If (Source Is Nothing) Then Return
		' set target data from source
		SyncLock _SyncObj
			' get source data
			With Source
				_Start = .ConnectionStartUTC
				_Ende = .ConnectionEndUTC
				_IsConn = .Isconnected
			End With
			If (_TargetObj Is Nothing) Then
				Dim xIAsyncResult As IAsyncResult = Nothing
				' set target data into controls
				If (Not _TargetChk Is Nothing) Then
					_IntMode = 0					' => set check or text control
					' Waiting before changing _IntMode keeps the next step from changing what
					' this posted call reads.
					xIAsyncResult = _TargetChk.BeginInvoke(New MethodInvoker(AddressOf Me.SetData))
				  While Not xIAsyncResult.IsCompleted
					Thread.Sleep(10)
				  End While
				End If
				If (Not _TargetStart Is Nothing) Then
					_IntMode = 1					' => set start value
					xIAsyncResult = _TargetStart.BeginInvoke(New MethodInvoker(AddressOf Me.SetData))
				  While Not xIAsyncResult.IsCompleted
					Thread.Sleep(10)
				  End While
				End If
				If (Not _TargetEnde Is Nothing) Then
					_IntMode = 2					' => set end value
					xIAsyncResult = _TargetEnde.BeginInvoke(New MethodInvoker(AddressOf Me.SetData))
				  While Not xIAsyncResult.IsCompleted
					Thread.Sleep(10)
				  End While
				End If
			ElseIf (TypeOf _TargetObj Is KsTcpConnectEventArgs) Then
				' set target data into instance
				With DirectCast(_TargetObj, KsTcpConnectEventArgs)
					.CloneFromInstance(Source)
				End With
			End If
		End SyncLock
	End Sub

	''' <summary>
	''' Btn stays stored as _TargetChk, so later SetValues calls also write the flag to this
	''' button.
	''' </summary>
	Public Sub SetButtonEnabl(Btn As Button, Source As KsTcpConnectEventArgs, Invert As Boolean)

		' do nothing with empty source 
		If (Source Is Nothing) Then Return
		' set target data from source
		SyncLock _SyncObj
			' get source data
			With Source
				_Start = .ConnectionStartUTC
				_Ende = .ConnectionEndUTC
				_IsConn = .Isconnected
			End With
			_Invert = Invert
			_TargetChk = Btn
			Dim xIAsyncResult As IAsyncResult = Nothing
			' set data into control
			If (Not _TargetChk Is Nothing) Then
				_IntMode = 0					' => set button enabled data
				xIAsyncResult = _TargetChk.BeginInvoke(New MethodInvoker(AddressOf Me.SetButton))
			  While Not xIAsyncResult.IsCompleted
				Thread.Sleep(10)
			  End While
			End If
		End SyncLock
	End Sub

	Public Sub SetButtonEnabl(Source As KsTcpConnectEventArgs, Invert As Boolean)

		' do nothing with empty source 
		If (Source Is Nothing) Then Return
		' set target data from source
		SyncLock _SyncObj
			' get source data
			With Source
				_Start = .ConnectionStartUTC
				_Ende = .ConnectionEndUTC
				_IsConn = .Isconnected
			End With
			_Invert = Invert
			If (_TargetObj Is Nothing) Then
				Dim xIAsyncResult As IAsyncResult = Nothing
				' set target data into controls
				If (Not _TargetChk Is Nothing) Then
					_IntMode = 0					' => set check, text or button control
					If (TypeOf _TargetChk Is Button) Then
						xIAsyncResult = _TargetChk.BeginInvoke(New MethodInvoker(AddressOf Me.SetButton))
					Else
						xIAsyncResult = _TargetChk.BeginInvoke(New MethodInvoker(AddressOf Me.SetData))
					End If
				  While Not xIAsyncResult.IsCompleted
					Thread.Sleep(10)
				  End While
				End If
			ElseIf (TypeOf _TargetObj Is KsTcpConnectEventArgs) Then
				' set target data into instance
				With DirectCast(_TargetObj, KsTcpConnectEventArgs)
					.CloneFromInstance(Source)
				End With
			End If
		End SyncLock
	End Sub

	Private Sub SetData()
		If (_IntMode = 0) Then					' => set check or text control
			If (TypeOf _TargetChk Is CheckBox) Then
				With DirectCast(_TargetChk, CheckBox)
					.Checked = _IsConn
				End With
			ElseIf (TypeOf _TargetChk Is RadioButton) Then
				With DirectCast(_TargetChk, RadioButton)
					.Checked = _IsConn
				End With
			ElseIf (TypeOf _TargetChk Is Control) Then
				With _TargetChk
					' Boolean text is "True" or "False" in every culture.
					.Text = _IsConn.ToString(System.Globalization.CultureInfo.CurrentCulture)
				End With
			End If
		ElseIf ((_IntMode = 1) Or (_IntMode = 2)) Then			' => set start or end value
			Dim xCtrl		As Control = Nothing
			Dim xDte		As DateTime
			If (_IntMode = 1) Then
				xCtrl = _TargetStart
				xDte = _Start
			Else
				xCtrl = _TargetEnde
				xDte = _Ende
			End If
			' Source times are UTC; without DateAsLocal they are shown unconverted.
			If (_DateAsLocal = True) Then xDte = xDte.ToLocalTime
			If (TypeOf xCtrl Is DateTimePicker) Then
				With DirectCast(xCtrl, DateTimePicker)
					' A value outside MinDate to MaxDate raises ArgumentOutOfRangeException.
					.Value = xDte
				End With
			ElseIf (TypeOf xCtrl Is MonthCalendar) Then
				With DirectCast(xCtrl, MonthCalendar)
					' Only the date part is shown; the time is dropped.
					.SelectionStart = xDte.Date
					.SelectionEnd = xDte.Date
				End With
			Else
				' "/" and ":" in the format become the current culture's separators, so a
				' culture using "." shows "dd.MM.yyyy".
				xCtrl.Text = xDte.ToString(_FmtDate)
			End If
		End If
	End Sub

	Private Sub SetButton()
		If (TypeOf _TargetChk Is Button) Then
			With DirectCast(_TargetChk, Button)
				' With Invert the button is enabled while disconnected.
				If (_Invert = True) Then
					.Enabled = Not _IsConn
				Else
					.Enabled = _IsConn
				End If
			End With
		End If
	End Sub

End Class
