' Keeps a registry of named connection templates and of every database connection it has handed
' out, and reports statistics about them. Callers register templates with AddContextItem.
' GetConnection then builds a connection from the template for a context name and honours that
' template's connection limit, while GetFreeConnection builds one from a connection type alone;
' each new connection is recorded in _ConnDict under its InstanceID. A background thread started
' by the constructor repeatedly removes connections that report themselves disposed, and Start,
' Stop and Dispose control that thread through the shared _StopWork flag and the _MyThread
' reference, which the thread clears when it ends. The operation methods start by resetting
' _LastMessage and report problems there instead of throwing.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.CompilerServices
Imports ObleZa.Common20.Text.XML

Namespace Data.SqlServer
    ''' <summary>
    ''' Disposing stops the cleanup thread and disposes the recorded connections; afterwards the
    ''' guarded public methods refuse work and return their failure value.
    ''' </summary>
    Public Class KsSqlConnPool
        Implements IDisposable
        ''' <summary>
        ''' Carries the outcome of the most recent pool call: a text, the name of the reporting
        ''' method and an optional exception. Because it is a structure, the pool changes its own
        ''' _LastMessage field in place through SetData, while readers of LastMessage receive a copy
        ''' that later calls do not change.
        ''' </summary>
        Public Structure KsSqlConnPoolMessage
            Private _Message As String
            Private _Source As String
            Private _Excpt As System.Exception
            Private _NewData As Boolean
            Public Property Message As String
                Get
                    ' Concatenating with String.Empty turns a Nothing field into an empty string
                    ' before Trim, so the getter never returns Nothing; a default structure yields
                    ' an empty Message.
                    Return (String.Empty & _Message).Trim
                End Get
                Friend Set(value As String)
                    ' The text is stored trimmed, and any assignment, even of Nothing or an empty
                    ' text, marks the structure as carrying new data.
                    _Message = (String.Empty & value).Trim
                    _NewData = True
                End Set
            End Property
            Public Property Source As String
                Get
                    Return (String.Empty & _Source).Trim
                End Get
                Friend Set(value As String)
                    _Source = (String.Empty & value).Trim
                    _NewData = True
                End Set
            End Property
            ''' <summary>
            ''' True only when an exception was recorded; Message may still be empty in that case
            ''' because the source-and-exception overload of SetData leaves it unset.
            ''' </summary>
            Public ReadOnly Property HasException As Boolean
                Get
                    Return (Not (_Excpt Is Nothing))
                End Get
            End Property
            Public Property [Exception] As System.Exception
                Get
                    Return _Excpt
                End Get
                Friend Set(value As System.Exception)
                    _Excpt = value
                    _NewData = True
                End Set
            End Property
            ''' <summary>
            ''' False only for a freshly created structure; the pool resets _LastMessage at the
            ''' start of each operation, so after a call this tells whether that call reported
            ''' anything.
            ''' </summary>
            Public ReadOnly Property NewData As Boolean
                Get
                    Return _NewData
                End Get
            End Property
            Friend Sub SetData(ByVal Msg As String)
                Message = Msg
            End Sub
            Friend Sub SetData(ByVal Msg As String, ByVal Source As String)
                Message = Msg
                Me.Source = Source
            End Sub
            ''' <summary>
            ''' The overloads are told apart by parameter types: (String, String) means message and
            ''' source, while (String, Exception) means source and exception, so callers passing an
            ''' exception give the method name first.
            ''' </summary>
            Friend Sub SetData(ByVal Source As String, ByVal Excpt As System.Exception)
                Me.Source = Source
                [Exception] = Excpt
            End Sub
            Friend Sub SetData(ByVal Msg As String, ByVal Source As String, ByVal Excpt As System.Exception)
                Message = Msg
                Me.Source = Source
                [Exception] = Excpt
            End Sub
        End Structure
        ''' <summary>
        ''' Holds the cleanup thread and also serves as the running flag: DoWork sets it to Nothing
        ''' in its Finally block, which is what IsWorking, Stop and Dispose poll for.
        ''' </summary>
        Private _MyThread As System.Threading.Thread = Nothing
        ''' <summary>
        ''' Cooperative stop request that DoWork reads between individual steps; Start refuses to
        ''' launch a new thread while it is still set.
        ''' </summary>
        Private _StopWork As Boolean = False
        ''' <summary>
        ''' Connection templates keyed by context name; GetConnection builds new connections from
        ''' these, and pvtCountConns treats a context as known only if it is present here.
        ''' </summary>
        Private _TmplDict As New Dictionary(Of String, KsSqlContextItem)
        ''' <summary>
        ''' Every connection handed out by GetConnection or GetFreeConnection, keyed by its
        ''' InstanceID. All enumerations and removals happen inside SyncLock on this dictionary,
        ''' which is shared with the cleanup thread.
        ''' </summary>
        Private _ConnDict As New Dictionary(Of String, IKsSqlServerConnection)
        ''' <summary>
        ''' Outcome of the latest operation; because it is a structure field, the SetData calls
        ''' below change it in place.
        ''' </summary>
        Private _LastMessage As KsSqlConnPoolMessage
        Public Sub New()
            ' Seeds the templates with a default item under whatever context name a new
            ' KsSqlContextItem carries, so that context resolves in GetConnection until it is
            ' removed.
            Dim itm As New KsSqlContextItem
            _TmplDict.Add(itm.Context, itm)

            ' The cleanup thread runs from construction onward, so IsWorking is True at once; as a
            ' background thread it does not keep the process alive on its own.
            _MyThread = New System.Threading.Thread(AddressOf Me.DoWork)
            _StopWork = False
            _MyThread.IsBackground = True
            _MyThread.Start()
        End Sub
        ''' <summary>
        ''' True while _MyThread is set; DoWork clears it when the loop ends.
        ''' </summary>
        Public ReadOnly Property IsWorking As Boolean
            Get
                Return (Not (_MyThread Is Nothing))
            End Get
        End Property
        ''' <summary>
        ''' Returns a copy of the structure, so a caller's copy keeps that call's outcome even after
        ''' later calls replace the field.
        ''' </summary>
        Public ReadOnly Property LastMessage As KsSqlConnPoolMessage
            Get
                Return _LastMessage
            End Get
        End Property
        ''' <summary>
        ''' Synchronized takes the instance lock for the whole call, so this method and the other
        ''' Synchronized methods never run at the same time on one pool.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function AddContextItem(ByVal Item As KsSqlContextItem) As Boolean
            Try
                ' Preset to success; each failure path below returns False and leaves a message,
                ' and the Catch turns any exception into False as well.
                AddContextItem = True
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.AddContextItem")
                    Return False
                End If
                ' A Nothing item or an empty context name is rejected before the dictionary is
                ' touched, so this method never stores a template under an empty key.
                If (Item Is Nothing) Then
                    _LastMessage.SetData("KsSqlConnPool.AddContextItem", New ApplicationException("No valid context-item"))
                    Return False
                End If
                If (String.IsNullOrEmpty(Item.Context)) Then
                    _LastMessage.SetData("KsSqlConnPool.AddContextItem", New ApplicationException("Empty contextname-property is not allowed!"))
                    Return False
                End If
                SyncLock (_TmplDict)
                    ' An existing context is updated field by field instead of being replaced, so
                    ' the object already stored stays the same instance; ProgramName is
                    ' overwritten only when the new item carries one, otherwise the previous name
                    ' is kept.
                    If (_TmplDict.ContainsKey(Item.Context)) Then
                        With _TmplDict(Item.Context)
                            .DataBase = Item.DataBase
                            .IntegratedSecurity = Item.IntegratedSecurity
                            .PassWord = Item.PassWord
                            .ServerName = Item.ServerName
                            .ServerType = Item.ServerType
                            .TimeOut = Item.TimeOut
                            .UserName = Item.UserName
                            If (Item.HasProgramName) Then
                                .ProgramName = Item.ProgramName
                            End If
                        End With
                    Else
                        ' A new context stores the caller's object itself, so later changes the
                        ' caller makes to that item act on the stored template.
                        _TmplDict.Add(Item.Context, Item)
                    End If
                End SyncLock
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.AddContextItem", ex)
                Return False
            End Try
        End Function
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function AddContextItem(ByVal Context As String, ByVal ServerType As KsSqlConnType, ByVal ServerName As String, ByVal DataBase As String) As Boolean
            Try
                AddContextItem = True
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.AddContextItem")
                    Return False
                End If
                ' Builds a template with only context, type, server and database set and leaves
                ' the rest at the defaults of KsSqlContextItem. It goes through the item overload
                ' so validation and in-place update behave the same; the instance lock is
                ' re-entrant, so the nested Synchronized call does not block.
                Dim itm As New KsSqlContextItem
                With itm
                    .Context = Context
                    .DataBase = DataBase
                    .ServerType = ServerType
                    .ServerName = ServerName
                End With
                Return Me.AddContextItem(itm)
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.AddContextItem", ex)
                Return False
            End Try
        End Function
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function RemoveContextItem(ByVal Item As KsSqlContextItem) As Boolean
            Try
                RemoveContextItem = True
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.RemoveContextItem")
                    Return False
                End If
                SyncLock (_TmplDict)
                    ' Removing a template leaves connections already created from it in _ConnDict,
                    ' and afterwards GetConnection for that name reports an unknown context. A
                    ' missing name is not an error and still returns True; a Nothing item fails at
                    ' Item.Context and ends in the Catch with False.
                    If (_TmplDict.ContainsKey(Item.Context)) Then
                        _TmplDict.Remove(Item.Context)
                    End If
                End SyncLock
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.RemoveContextItem", ex)
                Return False
            End Try
        End Function
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function RemoveContextItem(ByVal Context As String) As Boolean
            Try
                RemoveContextItem = True
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.RemoveContextItem")
                    Return False
                End If
                SyncLock (_TmplDict)
                    ' Same as the item overload but by name; a Nothing name makes ContainsKey
                    ' throw, which the Catch reports with False.
                    If (_TmplDict.ContainsKey(Context)) Then
                        _TmplDict.Remove(Context)
                    End If
                End SyncLock
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.RemoveContextItem", ex)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Looks up the template, counts its live connections and asks the template for a new
        ''' connection only while the limit allows; the result is recorded in _ConnDict so the
        ''' cleanup thread and the statistics see it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetConnection(ByVal Context As String) As IKsSqlServerConnection
            Try
                _LastMessage = New KsSqlConnPoolMessage
                ' Nothing is the result for every refusal; callers check for Nothing and read
                ' LastMessage for the reason.
                GetConnection = Nothing
                Dim i As Integer
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetConnection")
                    Return Nothing
                End If
                If (_TmplDict.ContainsKey(Context)) Then
                    i = Me.pvtCountConns(Context)
                    ' pvtCountConns returns -1 for a missing context, mirroring the outer
                    ' ContainsKey check.
                    If (i < 0) Then
                        _LastMessage.SetData("Unknown context (""" & Context & """)", "KsSqlConnPool.GetConnection")
                    ElseIf (_TmplDict(Context).MaxConnections <= i) And (_TmplDict(Context).MaxConnections > 0) Then
                        _LastMessage.SetData("Max. number of connections of context """ & Context & """ reached (" & i.ToString & ")", "KsSqlConnPool.GetConnection")
                    Else
                        ' The template provides NewConnection; if it returns Nothing, nothing is
                        ' recorded and no message is set.
                        GetConnection = _TmplDict(Context).NewConnection
                    End If
                Else
                    _LastMessage.SetData("Unknown context (""" & Context & """)", "KsSqlConnPool.GetConnection")
                End If
                If (Not (GetConnection Is Nothing)) Then
                    SyncLock (_ConnDict)
                        ' The InstanceID check keeps an object that is already registered from
                        ' being added twice, which Dictionary.Add would otherwise reject with an
                        ' exception.
                        If (Not (_ConnDict.ContainsKey(GetConnection.InstanceID))) Then
                            _ConnDict.Add(GetConnection.InstanceID, GetConnection)
                        End If
                    End SyncLock
                End If
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetConnection", ex)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Creates an unconfigured connection of the requested kind without consulting any template
        ''' or connection limit. Only OleDB and SqlServer produce an object; other types return
        ''' Nothing, and the listed ones also leave an explanatory message.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetFreeConnection(ByVal Type As KsSqlConnType) As IKsSqlServerConnection
            Try
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetFreeConnection")
                    Return Nothing
                End If
                GetFreeConnection = Nothing
                Select Case Type
                    Case KsSqlConnType.MySql
                        _LastMessage.SetData("Connection for ""MySql""-databases are not supported at the moment!", "KsSqlConnPool.GetFreeConnection")
                    Case KsSqlConnType.NoConn
                        _LastMessage.SetData("""No Connection"" selected!", "KsSqlConnPool.GetFreeConnection")
                    Case KsSqlConnType.Odbc
                        _LastMessage.SetData("Connection for ""ODBC""-databases are not supported at the moment!", "KsSqlConnPool.GetFreeConnection")
                    Case KsSqlConnType.OleDB
                        GetFreeConnection = New KsOleDbConn
                    Case KsSqlConnType.Oracle
                        _LastMessage.SetData("Connection for ""Oracle""-databases are not supported at the moment!", "KsSqlConnPool.GetFreeConnection")
                    Case KsSqlConnType.SqlServer
                        GetFreeConnection = New KsSqlConn
                    Case KsSqlConnType.Unknown
                        _LastMessage.SetData("Connectiontype is set to ""unknown""!", "KsSqlConnPool.GetFreeConnection")
                End Select
                ' Registered like template connections, so the cleanup thread can drop it once it
                ' is disposed and the statistics include it.
                If (Not (GetFreeConnection Is Nothing)) Then
                    SyncLock (_ConnDict)
                        If (Not (_ConnDict.ContainsKey(GetFreeConnection.InstanceID))) Then
                            _ConnDict.Add(GetFreeConnection.InstanceID, GetFreeConnection)
                        End If
                    End SyncLock
                End If
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetFreeConnection", ex)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Counts all registered connections into one counter named System.Total. Connected,
        ''' Disposing and InUse are independent tests, so one connection can raise several of them
        ''' and their sum need not equal Total.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetTotalValues() As KsSqlConnPoolCounter
            Try
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetTotalValues")
                    ' Returns Nothing after disposal, whereas an exception yields an empty counter
                    ' below.
                    Return Nothing
                End If
                ' Example: one connection that is connected and in use plus one disposed
                ' connection give Total 2, Connected 1, InUse 1 and Disposing 1.
                GetTotalValues = New KsSqlConnPoolCounter("System.Total")
                With GetTotalValues
                    SyncLock (_ConnDict)
                        For Each conn As IKsSqlServerConnection In _ConnDict.Values
                            .Total += 1
                            If (conn.IsConnected()) Then
                                .Connected += 1
                            End If
                            If (conn.IsDisposed Or conn.IsDisposing) Then
                                .Disposing += 1
                            End If
                            If (conn.IsInUse) Then
                                .InUse += 1
                            End If
                        Next
                    End SyncLock
                End With
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetTotalValues", ex)
                ' Any partial counts are discarded; the caller gets a zeroed System.Total counter
                ' rather than Nothing.
                GetTotalValues = New KsSqlConnPoolCounter("System.Total")
                GetTotalValues.Total = 0
            End Try
        End Function
        ''' <summary>
        ''' Builds the same totals as GetTotalValues under the System.Total key, plus one counter
        ''' per conn.Server. It is not Synchronized and only locks _ConnDict, so it can run while a
        ''' Synchronized method is outside its own _ConnDict section.
        ''' </summary>
        Public Function GetValuesByDbServer() As Dictionary(Of String, KsSqlConnPoolCounter)
            Try
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetValuesByDbServer")
                    Return Nothing
                End If
                GetValuesByDbServer = New Dictionary(Of String, KsSqlConnPoolCounter)
                Dim cSUM As New KsSqlConnPoolCounter("System.Total")
                GetValuesByDbServer.Add(cSUM.Name, cSUM)
                Dim cTMP As KsSqlConnPoolCounter
                SyncLock (_ConnDict)
                    For Each conn As IKsSqlServerConnection In _ConnDict.Values
                        With cSUM
                            .Total += 1
                            If (conn.IsConnected()) Then
                                .Connected += 1
                            End If
                            If (conn.IsDisposed Or conn.IsDisposing) Then
                                .Disposing += 1
                            End If
                            If (conn.IsInUse) Then
                                .InUse += 1
                            End If
                        End With
                        ' The first connection seen for a server creates that server's counter
                        ' with the connection's counts already in it; later ones increment the
                        ' stored counter. Example: connections on servers A, A and B produce
                        ' System.Total with Total 3, A with 2 and B with 1.
                        If (Not (GetValuesByDbServer.ContainsKey(conn.Server))) Then
                            cTMP = New KsSqlConnPoolCounter(conn.Server)
                            With cTMP
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                            GetValuesByDbServer.Add(cTMP.Name, cTMP)
                        Else
                            With GetValuesByDbServer.Item(conn.Server)
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                        End If
                    Next
                End SyncLock
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetValuesByDbServer", ex)
                ' On failure the caller gets an empty dictionary, without even the System.Total
                ' entry.
                GetValuesByDbServer = New Dictionary(Of String, KsSqlConnPoolCounter)
            End Try
        End Function
        ''' <summary>
        ''' Computes the per-server counters like GetValuesByDbServer and serialises each one into
        ''' the caller's stream with GetBytes. The return value only reports success, and the ByRef
        ''' stream is written to but never replaced.
        ''' </summary>
        Public Function GetValuesByDbServerBIN(ByRef Stream As System.IO.Stream) As Boolean
            Try
                _LastMessage = New KsSqlConnPoolMessage
                GetValuesByDbServerBIN = True
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetValuesByDbServerBIN")
                    Return False
                End If
                If Stream Is Nothing Then
                    _LastMessage.SetData("KsSqlConnPool.GetValuesByDbServerBIN", New ApplicationException("No valid streamobject to write"))
                    Return False
                End If
                Dim lst As New Dictionary(Of String, KsSqlConnPoolCounter)
                Dim cSUM As New KsSqlConnPoolCounter("System.Total")
                lst.Add(cSUM.Name, cSUM)
                Dim cTMP As KsSqlConnPoolCounter
                SyncLock (_ConnDict)
                    For Each conn As IKsSqlServerConnection In _ConnDict.Values
                        With cSUM
                            .Total += 1
                            If (conn.IsConnected()) Then
                                .Connected += 1
                            End If
                            If (conn.IsDisposed Or conn.IsDisposing) Then
                                .Disposing += 1
                            End If
                            If (conn.IsInUse) Then
                                .InUse += 1
                            End If
                        End With
                        If (Not (lst.ContainsKey(conn.Server))) Then
                            cTMP = New KsSqlConnPoolCounter(conn.Server)
                            With cTMP
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                            lst.Add(cTMP.Name, cTMP)
                        Else
                            With lst(conn.Server)
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                        End If
                    Next
                End SyncLock
                ' The counters are written one after another, after the _ConnDict lock is
                ' released, with no count or separator added here, so a reader relies on the
                ' format produced by KsSqlConnPoolCounter.GetBytes to split them.
                For Each c As KsSqlConnPoolCounter In lst.Values
                    c.GetBytes(Stream)
                Next
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetValuesByDbServerBIN", ex)
                ' An exception part way through the loop leaves the counters written so far in the
                ' stream.
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Same aggregation as GetValuesByDbServer, but grouped by each connection's Context, which
        ''' includes connections from GetFreeConnection under whatever context they report.
        ''' </summary>
        Public Function GetValuesByContext() As Dictionary(Of String, KsSqlConnPoolCounter)
            Try
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetValuesByContext")
                    Return Nothing
                End If
                GetValuesByContext = New Dictionary(Of String, KsSqlConnPoolCounter)
                Dim cSUM As New KsSqlConnPoolCounter("System.Total")
                GetValuesByContext.Add(cSUM.Name, cSUM)
                Dim cTMP As KsSqlConnPoolCounter
                SyncLock (_ConnDict)
                    For Each conn As IKsSqlServerConnection In _ConnDict.Values
                        With cSUM
                            .Total += 1
                            If (conn.IsConnected()) Then
                                .Connected += 1
                            End If
                            If (conn.IsDisposed Or conn.IsDisposing) Then
                                .Disposing += 1
                            End If
                            If (conn.IsInUse) Then
                                .InUse += 1
                            End If
                        End With
                        If (Not (GetValuesByContext.ContainsKey(conn.Context))) Then
                            cTMP = New KsSqlConnPoolCounter(conn.Context)
                            With cTMP
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                            GetValuesByContext.Add(cTMP.Name, cTMP)
                        Else
                            With GetValuesByContext.Item(conn.Context)
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                        End If
                    Next
                End SyncLock
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetValuesByContext", ex)
                GetValuesByContext = New Dictionary(Of String, KsSqlConnPoolCounter)
            End Try
        End Function
        ''' <summary>
        ''' Context-grouped counterpart of GetValuesByDbServerBIN; it writes the System.Total
        ''' counter and one counter per context into the stream.
        ''' </summary>
        Public Function GetValuesByContextBIN(ByRef Stream As System.IO.Stream) As Boolean
            Try
                _LastMessage = New KsSqlConnPoolMessage
                GetValuesByContextBIN = True
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetValuesByContextBIN")
                    Return False
                End If
                If Stream Is Nothing Then
                    _LastMessage.SetData("KsSqlConnPool.GetValuesByContextBIN", New ApplicationException("No valid streamobject to write"))
                    Return False
                End If
                Dim lst As New Dictionary(Of String, KsSqlConnPoolCounter)
                Dim cSUM As New KsSqlConnPoolCounter("System.Total")
                lst.Add(cSUM.Name, cSUM)
                Dim cTMP As KsSqlConnPoolCounter
                SyncLock (_ConnDict)
                    For Each conn As IKsSqlServerConnection In _ConnDict.Values
                        With cSUM
                            .Total += 1
                            If (conn.IsConnected()) Then
                                .Connected += 1
                            End If
                            If (conn.IsDisposed Or conn.IsDisposing) Then
                                .Disposing += 1
                            End If
                            If (conn.IsInUse) Then
                                .InUse += 1
                            End If
                        End With
                        If (Not (lst.ContainsKey(conn.Context))) Then
                            cTMP = New KsSqlConnPoolCounter(conn.Context)
                            With cTMP
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                            lst.Add(cTMP.Name, cTMP)
                        Else
                            With lst(conn.Context)
                                .Total += 1
                                If (conn.IsConnected()) Then
                                    .Connected += 1
                                End If
                                If (conn.IsDisposed Or conn.IsDisposing) Then
                                    .Disposing += 1
                                End If
                                If (conn.IsInUse) Then
                                    .InUse += 1
                                End If
                            End With
                        End If
                    Next
                End SyncLock
                For Each c As KsSqlConnPoolCounter In lst.Values
                    c.GetBytes(Stream)
                Next
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetValuesByContextBIN", ex)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Collects one info item per connection, keyed by the item's InstanceID. Connections that
        ''' return no info item are skipped, and for a repeated InstanceID the first item wins.
        ''' </summary>
        Public Function GetConnInfos() As Dictionary(Of String, KsSqlConnInfoItem)
            Try
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetConnInfos")
                    Return Nothing
                End If
                SyncLock (_ConnDict)
                    GetConnInfos = New Dictionary(Of String, KsSqlConnInfoItem)
                    Dim itm As KsSqlConnInfoItem = Nothing
                    For Each conn As IKsSqlServerConnection In _ConnDict.Values
                        itm = conn.GetInfoItem
                        If Not (itm Is Nothing) Then
                            If Not (GetConnInfos.ContainsKey(itm.InstanceID)) Then
                                GetConnInfos.Add(itm.InstanceID, itm)
                            End If
                        End If
                    Next
                End SyncLock
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetConnInfos", ex)
                ' Failure yields an empty dictionary and drops the items gathered before the
                ' exception.
                GetConnInfos = New Dictionary(Of String, KsSqlConnInfoItem)
            End Try
        End Function
        ''' <summary>
        ''' Writes each connection's info item straight into the stream while holding the _ConnDict
        ''' lock, so the cleanup thread waits until all items are written; unlike GetConnInfos,
        ''' repeated InstanceIDs are not filtered out.
        ''' </summary>
        Public Function GetConnInfosBIN(ByRef Stream As System.IO.Stream) As Boolean
            Try
                _LastMessage = New KsSqlConnPoolMessage
                GetConnInfosBIN = True
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.GetConnInfosBIN")
                    Return False
                End If
                If Stream Is Nothing Then
                    _LastMessage.SetData("KsSqlConnPool.GetConnInfosBIN", New ApplicationException("No valid streamobject to write"))
                    Return False
                End If
                Dim lst As New Dictionary(Of String, KsSqlConnInfoItem)

                SyncLock (_ConnDict)
                    Dim itm As KsSqlConnInfoItem = Nothing
                    For Each conn As IKsSqlServerConnection In _ConnDict.Values
                        itm = conn.GetInfoItem
                        If Not (itm Is Nothing) Then
                            itm.GetBytes(Stream)
                        End If
                    Next
                End SyncLock
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.GetConnInfosBIN", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Restarts the cleanup thread after Stop; a thread is created only when none is running
        ''' and no stop is pending.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function Start() As Boolean
            Try
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.Start")
                    Return False
                End If
                ' A stop is still pending here; Stop clears the flag once the old thread has
                ' ended.
                If (_StopWork) Then
                    _LastMessage.SetData("Thread handles stoprequest!", "KsSqlConnPool.Start")
                    Return False
                End If
                ' An already running thread counts as success, and no second thread is started.
                If (Me.IsWorking) Then
                    Return True
                End If
                _MyThread = New System.Threading.Thread(AddressOf Me.DoWork)
                _MyThread.IsBackground = True
                _MyThread.Start()
                Start = True
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.Start", ex)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Asks the cleanup thread to end and polls every 10 ms for up to 1.5 s until DoWork's
        ''' Finally clears _MyThread. If the thread is still there, it is aborted and given another
        ''' 0.5 s; the result is True only when the thread is gone.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function [Stop]() As Boolean
            Try
                _LastMessage = New KsSqlConnPoolMessage
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    _LastMessage.SetData("Instance is disposing", "KsSqlConnPool.Stop")
                    Return False
                End If
                [Stop] = True
                Dim t1 As Date = Date.UtcNow, abrt As Boolean = False
                _StopWork = True
                Do
                    Threading.Thread.Sleep(10)
                    abrt = (Date.UtcNow.Subtract(t1).TotalMilliseconds > 1500)
                Loop Until ((_MyThread Is Nothing) Or abrt)
                If ((Not (_MyThread Is Nothing)) And abrt) Then
                    _MyThread.Abort()
                    t1 = Date.UtcNow
                    Do
                        Threading.Thread.Sleep(10)
                        abrt = (Date.UtcNow.Subtract(t1).TotalMilliseconds > 500)
                    Loop Until ((_MyThread Is Nothing) Or abrt)
                    ' After an abort the flag stays set only while the thread still exists, which
                    ' keeps Start from launching a second thread next to it.
                    _StopWork = (Not (_MyThread Is Nothing))
                    Return (_MyThread Is Nothing)
                Else
                    ' Reached when the thread ended in time or was not running at all, so the flag
                    ' is cleared and Start can create a new thread.
                    _StopWork = False
                    Return (_MyThread Is Nothing)
                End If
            Catch ex As Exception
                _LastMessage.SetData("KsSqlConnPool.Stop", ex)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns -1 for a context without a template, otherwise the number of registered
        ''' connections with that context that are neither disposed nor disposing. An exception
        ''' yields 0, which GetConnection treats as room for a new connection.
        ''' </summary>
        Private Function pvtCountConns(ByVal Context As String) As Integer
            Try
                pvtCountConns = -1
                If (_TmplDict.ContainsKey(Context)) Then
                    pvtCountConns = 0
                Else
                    Return -1
                End If
                SyncLock (_ConnDict)
                    For Each c As IKsSqlServerConnection In _ConnDict.Values
                        ' String.Equals compares ordinally and case-sensitively, like the default
                        ' dictionary keys. Disposing connections are excluded even though they
                        ' stay in _ConnDict until the cleanup thread removes them.
                        If (c.Context.Equals(Context) And (Not (c.IsDisposed Or c.IsDisposing))) Then
                            pvtCountConns += 1
                        End If
                    Next
                End SyncLock
            Catch ex As Exception
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Cleanup loop: under the _ConnDict lock it collects the IDs of disposed connections, then
        ''' removes them in a second pass because the dictionary cannot change while its Values are
        ''' being enumerated. It sleeps 50 ms only after a pass that removed nothing, so after
        ''' removals it checks again at once.
        ''' </summary>
        Private Sub DoWork()
            Try
                Dim dispsd As Boolean = False
                ' VB Collection of instance IDs, emptied at the end of each round so IDs never
                ' carry over.
                Dim dctKeys As New Microsoft.VisualBasic.Collection
                Do
                    dispsd = False
                    SyncLock (_ConnDict)
                        If _ConnDict.Count > 0 Then
                            For Each conn As IKsSqlServerConnection In _ConnDict.Values
                                ' Only fully disposed connections are removed; one that is merely
                                ' disposing stays registered until a later pass sees it finished.
                                If (conn.IsDisposed) Then
                                    dctKeys.Add(conn.InstanceID)
                                    dispsd = True
                                End If
                                ' Exit Try leaves the loops and the SyncLock at once, so a stop
                                ' request is noticed between single connections instead of after a
                                ' full pass, and the Finally still runs.
                                If (_StopWork) Then
                                    Exit Try
                                End If
                            Next
                            ' When a stop arrives between the two passes, the collected IDs are
                            ' not removed and those connections stay registered.
                            If Not (_StopWork) Then
                                For Each key As String In dctKeys
                                    _ConnDict.Remove(key)
                                    If (_StopWork) Then
                                        Exit Try
                                    End If
                                Next
                            End If
                        End If
                    End SyncLock
                    If Not (dispsd) And Not (_StopWork) Then
                        Threading.Thread.Sleep(50)
                    End If
                    dctKeys.Clear()
                Loop Until (_StopWork)
            Catch ex As Exception
            Finally
                ' Clearing _MyThread is the only completion signal, so Stop and Dispose, which
                ' poll for Nothing, depend on this running even after an exception or an abort.
                _MyThread = Nothing
            End Try
        End Sub

        Private _disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe
        ''' <summary>
        ''' Set at the start of Dispose, so public methods reject work while connections are being
        ''' torn down; _disposedValue is only set at the end.
        ''' </summary>
        Private _IsDisposing As Boolean = False
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposedValue
            End Get
        End Property
        Public ReadOnly Property IsDisposing As Boolean
            Get
                Return _IsDisposing
            End Get
        End Property
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' First stops the cleanup thread with the same 1.5 s wait and 0.5 s abort wait as
            ' Stop, ignoring any exception, then disposes the registered connections itself. A
            ' second call skips all of this.
            If Not Me._disposedValue Then
                _IsDisposing = True
                Dim t1 As Date = Date.UtcNow, abrt As Boolean = False
                _StopWork = True
                Try
                    Do
                        Threading.Thread.Sleep(10)
                        abrt = (Date.UtcNow.Subtract(t1).TotalMilliseconds > 1500)
                    Loop Until ((_MyThread Is Nothing) Or abrt)
                    If ((Not (_MyThread Is Nothing)) And abrt) Then
                        _MyThread.Abort()
                        t1 = Date.UtcNow
                        Do
                            Threading.Thread.Sleep(10)
                            abrt = (Date.UtcNow.Subtract(t1).TotalMilliseconds > 500)
                        Loop Until ((_MyThread Is Nothing) Or abrt)
                    End If
                Catch ex As Exception
                End Try
                Dim dctKeys As New Microsoft.VisualBasic.Collection
                t1 = Date.UtcNow
                ' Holding the _ConnDict lock for the whole teardown keeps the statistic and info
                ' methods waiting while connections are being disposed.
                SyncLock (_ConnDict)
                    Do
                        ' DisposeMe is called only on connections not already disposing, so
                        ' repeated rounds do not start a second disposal; connections that report
                        ' IsDisposed are collected and removed after the enumeration.
                        For Each conn As IKsSqlServerConnection In _ConnDict.Values
                            If Not (conn.IsDisposing) Then
                                conn.DisposeMe()
                            End If
                            If (conn.IsDisposed) Then
                                dctKeys.Add(conn.InstanceID)
                            End If
                        Next
                        For Each key As String In dctKeys
                            _ConnDict.Remove(key)
                        Next
                        ' Rounds repeat about every 2 ms until the dictionary is empty or 3 s have
                        ' passed; connections still not disposed by then remain in _ConnDict.
                        Threading.Thread.Sleep(2)
                        abrt = (Date.UtcNow.Subtract(t1).TotalMilliseconds > 3000)
                        dctKeys.Clear()
                    Loop Until ((_ConnDict.Count = 0) Or (abrt))
                End SyncLock
            End If
            ' Set even if the teardown timed out, after which every guarded public method refuses
            ' work.
            Me._disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Passes True and tells the runtime not to run a finalizer for this instance.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class
End Namespace
