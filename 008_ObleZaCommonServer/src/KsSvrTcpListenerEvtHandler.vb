Imports System.Net.Sockets
''' <summary>designs the sub which handles events from <see cref="KsSvrTcpListener_R02">KsSvrTcpListener_R02-Objects</see> with <b>ByRef Ksargs</b> as a <see cref="KsSvrListenerEventArgs">KsSvrListenerEventArgs</see></summary>
''' <param name="Ksargs"><see cref="KsSvrListenerEventArgs">KsSvrListenerEventArgs</see> event data</param>
Public Delegate Sub KsSvrTcpListenerEvtHandler(ByVal Sender As KsSvrTcpListener_R02, ByRef Ksargs As KsSvrListenerEventArgs)
