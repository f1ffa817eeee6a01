' DataServer: a small stand-in for the Weltenor data server, which cannot be had here. It is NOT the product's
' server. It runs the project's own DEX server (ObleZa.Common.Server's KsDexServer with its standard workers) on
' 127.0.0.1 and answers the requests that IxnoRio's DEX connection (TmxDbSvrConn, 014) sends at login and right
' after it (frmLogIn.BtnLogIn, frmHpt.LogInUser -> StartUp -> HandleLogState):
'   TmxFClt/1.0/User/?/LogIn      the user ("name@customer") must be in users.txt and the request must decrypt
'                                 with the key made from that user's password hash. Unknown user: gateway error
'                                 1013; wrong password: gateway error 1009 (frmLogIn puts the focus back there).
'   TmxFClt/1.0/User/?/LogOut     confirms.
'   GetOK                         the connection test of the gateway (answer type "GetOK").
'   ServerDateTime                the server's clock, DateTime.ToBinary as text.
'   TmxFClt/1.0/DEX/?/GetServers  servers.txt of the data folder as it is (the client writes it as its Servers.txt).
' Everything else goes to the area files, one for each area of the client:
'   Common.vb      InitLists (a progress task), the general lists, password, communication data, appointments
'   Personal.vb    drivers          Vehicle.vb   vehicles, messages, breaks, activity
'   Shifts.vb      shift sheets (module Shifts) and driver accounts (module ShiftAccounts)
'   Reports.vb     the PDF reports and the shared PDF writer        Export.vb   data and cash export
'   Quavaria.vb    the cash book    Dallavel.vb  the DALLAVEL API over HTTP (its own port, --api-port, 25580)
' A command that no area knows gets the gateway error 1404. Each answer is encrypted with the user's key, as the
' client expects. Each request is printed as one line (time, user, command, return code, answer type).
' The customer's rights - the functions of the tariff the customer has bought (frmHpt: "Ihr Tarif beinhaltet diese
' Funktion nicht") - are a purchase check: the stand-in grants none (DataStore.TariffGrantedForTests is set only
' by a test's own in-process call), so the client's rights checks (HandleRight) refuse those functions.
'
' Data folder: one file per kind of record; the first line names the columns ("#customer|id|..."), the first
' column of every record is the customer number, fields are separated by |, lines starting with ' are comments.
' Dates are yyyy-MM-dd[ HH:mm[:ss]], numbers are written with a point. What the client saves is written back.
'   users.txt    customer|user|pwdhash|number   (the hash as the client sends it: SHA-1 of the password in UTF-16,
'                                               Base64 - TmxHashCodes.DataToHashUCString)
'   rights.txt   customer|user|right            (a right of the user, "path\name" as the client asks it)
'   servers.txt  the server list handed out by GetServers (as it is, no columns)
'   the other files: see the README (stubs/DataServer) and the area that reads them.
'
' Start: mono DataServer.exe <data folder> [--port N] [--api-port N] [--settings NwSetts.txt]
'   Without --port the port is taken from the first line of the client's settings (xS = 127.0.0.1:<port>),
'   GblAppSetting.NwSettingsFile; --settings names another copy of that file. --api-port: the DALLAVEL API's port.

Imports System.Threading
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.DEX
Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.Server.Security
Imports Weltenor.Common
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataExchange

Public Module DataServerStub

    Private _Server As KsDexServer

    Public Function Main(ByVal args() As String) As Integer
        Dim Rc As Integer = Start(args)
        If Rc <> 0 Then Return Rc
        Do
            Thread.Sleep(1000)
        Loop
    End Function

    ''' <summary>Reads the data folder and starts the servers as the command line says; 0 when they run.</summary>
    Public Function Start(ByVal args() As String) As Integer
        Dim port As Integer = 0
        Dim settingsFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10", "NwSetts.txt")
        Dim apiPort As Integer = 25580
        Dim plain As New List(Of String)
        Try
            Dim i As Integer = 0
            Do While i < args.Length
                Select Case args(i).ToLowerInvariant
                    Case "--port" : i += 1 : port = Integer.Parse(args(i))
                    Case "--settings" : i += 1 : settingsFile = args(i)
                    Case "--api-port" : i += 1 : apiPort = Integer.Parse(args(i))
                    Case Else : plain.Add(args(i))
                End Select
                i += 1
            Loop
            If plain.Count <> 1 Then Throw New ArgumentException("data folder expected")
            DataStore.Load(plain(0))
            If port = 0 Then port = PortFromSettings(settingsFile)
        Catch ex As Exception
            Console.Error.WriteLine("DataServer: " & ex.Message)
            Console.Error.WriteLine("usage: DataServer.exe <data folder> [--port N] [--api-port N] [--settings NwSetts.txt]")
            Return 2
        End Try

        Dim work As String = Path.Combine(Path.GetTempPath(), "DataServer_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(work)
        Dim userFile As String = Path.Combine(work, "users.dat")
        Dim admin As New KsDexStandardUserAdmin()
        admin.UserDataSource = userFile
        admin.WriteUserData(New Dictionary(Of String, IKsDexUserAdmin))
        Dim cnfFile As String = Path.Combine(work, "dexserver.cnf")
        File.WriteAllLines(cnfFile, New String() {
            "B=ServerIsBackgroundWork=1",
            "I=ServerLoopInterval=50",
            "S=Main_LocalIP=127.0.0.1",
            "I=Main_LocalPort=" & port.ToString,
            "S=WorkerObject=standard",
            "S=UserDataBaseFile=" & userFile,
            "I=MainChnl_SleepTime=5",
            "I=MainChnl_ActionTimeOut=60",
            "I=MainChnl_MaxConnDruation=3600",
            "I=MainChnl_ExternWorkerTimeOut=30",
            "I=MainChnl_AsyncMode=2",
            "B=MainChnl_RequiresLoggedInUser=0"})

        _Server = New KsDexServer()
        _Server.MainConnWorkerFactory = New DataWorkerFactory
        If Not _Server.StartServer(cnfFile) Then
            Console.Error.WriteLine("DataServer: the DEX server did not start on 127.0.0.1:" & port.ToString)
            Return 1
        End If
        Dallavel.Start(apiPort)
        Console.WriteLine("DataServer: 127.0.0.1:" & port.ToString & "  data " & DataStore.Folder)
        Console.Out.Flush()
        Return 0
    End Function

    ''' <summary>Stops the servers (a test that runs the stand-in in its own process).</summary>
    Public Sub [Stop]()
        Dallavel.Stop()
        If _Server IsNot Nothing Then _Server.StopServer(5)
        _Server = Nothing
    End Sub

    ''' <summary>The port of the first line of the client's settings, "xS = address:port".</summary>
    Private Function PortFromSettings(ByVal settingsFile As String) As Integer
        Dim first As String = File.ReadAllLines(settingsFile)(0)
        Dim addr As String = first.Substring(first.IndexOf("="c) + 1).Trim
        Return Integer.Parse(addr.Substring(addr.LastIndexOf(":"c) + 1))
    End Function

End Module

''' <summary>A user of users.txt with the key the client encrypts its requests with.</summary>
Public Class DataUser
    Public Customer As String
    Public Name As String
    Public PwdHash As String
    Public Number As Integer
    ''' <summary>The user's record in users.txt (written back when the password changes).</summary>
    Public Record As DataRecord

    Public ReadOnly Property Key As Byte()
        Get
            Return KsSvrCrypt.KsSvrMakeKeyOfData(Convert.FromBase64String(PwdHash), 32)
        End Get
    End Property
End Class

''' <summary>
''' One record of a data file: its fields by column name. Values are text as the file holds them; the typed
''' getters read dates as yyyy-MM-dd[ HH:mm[:ss]] and numbers with a point (invariant culture).
''' </summary>
Public Class DataRecord
    Public ReadOnly File As DataFile
    Public ReadOnly Values As String()

    Public Sub New(ByVal Owner As DataFile, ByVal Fields As String())
        File = Owner
        Values = New String(Owner.Columns.Length - 1) {}
        For i As Integer = 0 To Values.Length - 1
            Values(i) = If(i < Fields.Length, Fields(i).Trim, String.Empty)
        Next
    End Sub

    Default Public Property Item(ByVal Column As String) As String
        Get
            Return Values(File.Col(Column))
        End Get
        Set(ByVal value As String)
            Values(File.Col(Column)) = If(value, String.Empty).Replace("|", "/").Replace(vbCr, " ").Replace(vbLf, " ")
        End Set
    End Property

    Public ReadOnly Property Customer As String
        Get
            Return Values(0)
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return Int("id")
        End Get
    End Property

    Public Function Int(ByVal Column As String) As Integer
        Dim v As Integer = 0
        Integer.TryParse(Item(Column), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, v)
        Return v
    End Function

    Public Function Dec(ByVal Column As String) As Decimal
        Dim v As Decimal = 0D
        Decimal.TryParse(Item(Column), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, v)
        Return v
    End Function

    Public Function Dat(ByVal Column As String) As Date
        Dim v As Date = Date.MinValue
        Date.TryParseExact(Item(Column), {"yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, v)
        Return v
    End Function

    Public Function Bool(ByVal Column As String) As Boolean
        Return Item(Column) = "1"
    End Function

    ''' <summary>Sets a field from a value as DataStore.Fmt writes it.</summary>
    Public Sub SetValue(ByVal Column As String, ByVal Value As Object)
        Item(Column) = DataStore.Fmt(Value)
    End Sub
End Class

''' <summary>
''' A data file of the data folder: its first line names the columns ("#customer|id|..."), each further line is a
''' record; lines starting with ' are comments. The first column is the customer number. Save writes it back.
''' </summary>
Public Class DataFile
    Public ReadOnly Name As String
    Public ReadOnly Columns As String()
    Public ReadOnly Rows As New List(Of DataRecord)
    Private ReadOnly _Comments As New List(Of String)

    Public Sub New(ByVal FileName As String, ByVal DefaultColumns As String)
        Name = FileName
        Dim Lines As String() = If(IO.File.Exists(FullPath), IO.File.ReadAllLines(FullPath, Encoding.UTF8), New String() {})
        Dim Header As String = Lines.Select(Function(l) l.Trim).FirstOrDefault(Function(l) l.StartsWith("#") AndAlso l.Contains("|"))
        Header = If(Header Is Nothing, DefaultColumns, Header.Substring(1))
        If Header Is Nothing Then Throw New FormatException(Name & ": the first line must name the columns (#customer|id|...)")
        Columns = Header.Split("|"c).Select(Function(c) c.Trim.ToLowerInvariant).ToArray
        For Each l As String In Lines
            Dim t As String = l.Trim
            If t.Length = 0 OrElse t.StartsWith("#") Then Continue For
            If t.StartsWith("'") Then _Comments.Add(l) : Continue For
            Rows.Add(New DataRecord(Me, t.Split("|"c)))
        Next
    End Sub

    Public ReadOnly Property FullPath As String
        Get
            Return Path.Combine(DataStore.Folder, Name)
        End Get
    End Property

    Public Function Col(ByVal Column As String) As Integer
        Dim i As Integer = Array.IndexOf(Columns, Column.ToLowerInvariant)
        If i < 0 Then Throw New ArgumentException(Name & " has no column " & Column)
        Return i
    End Function

    ''' <summary>The records of one customer.</summary>
    Public Function OfCustomer(ByVal Customer As String) As List(Of DataRecord)
        Return Rows.Where(Function(r) r.Customer.Equals(Customer, StringComparison.OrdinalIgnoreCase)).ToList
    End Function

    ''' <summary>The customer's record with this id, or Nothing.</summary>
    Public Function Find(ByVal Customer As String, ByVal ID As Integer) As DataRecord
        Return OfCustomer(Customer).FirstOrDefault(Function(r) r.ID = ID)
    End Function

    ''' <summary>A new record of the customer, added to the file, with the next free id where the file has an id column.</summary>
    Public Function AddNew(ByVal Customer As String) As DataRecord
        Dim r As New DataRecord(Me, {Customer})
        If Columns.Contains("id") Then r("id") = (If(Rows.Count = 0, 0, Rows.Max(Function(x) x.ID)) + 1).ToString
        Rows.Add(r)
        Return r
    End Function

    Public Sub Save()
        Dim Out As New List(Of String)(_Comments)
        Out.Add("#" & String.Join("|", Columns))
        For Each r As DataRecord In Rows
            Out.Add(String.Join("|", r.Values))
        Next
        IO.File.WriteAllLines(FullPath, Out, New UTF8Encoding(False))
    End Sub
End Class

''' <summary>The files of the data folder, read at start: each *.txt but servers.txt is a DataFile (users.txt and
''' rights.txt may leave out their column line).</summary>
Public Class DataStore

    Public Shared Folder As String
    ''' <summary>Every request is handled under this lock, so the areas need none of their own.</summary>
    Public Shared ReadOnly Lock As New Object
    Public Shared ReadOnly Users As New List(Of DataUser)
    Public Shared ServerList As String = String.Empty
    Public Shared ReadOnly Tasks As New QuavitoProgressControler
    Private Shared ReadOnly _Files As New Dictionary(Of String, DataFile)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly _DefaultColumns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"users.txt", "customer|user|pwdhash|number"}, {"rights.txt", "customer|user|right"}}

    ''' <summary>
    ''' The tariff (the customer's company rights: the functions the customer has bought) is a purchase check: no
    ''' start, data file, option or setting grants it. Only a test's own in-process call sets this.
    ''' </summary>
    Public Shared TariffGrantedForTests As Boolean = False

    Public Shared Sub Load(ByVal DataFolder As String)
        If Not Directory.Exists(DataFolder) Then Throw New ArgumentException("no such folder: " & DataFolder)
        Folder = Path.GetFullPath(DataFolder)
        _Files.Clear()
        Users.Clear()
        For Each f As String In Directory.GetFiles(Folder, "*.txt")
            Dim n As String = Path.GetFileName(f)
            If n.Equals("servers.txt", StringComparison.OrdinalIgnoreCase) Then Continue For
            Table(n)
        Next
        For Each r As DataRecord In Table("users.txt").Rows
            Users.Add(New DataUser With {.Customer = r.Customer, .Name = r("user"), .PwdHash = r("pwdhash"), .Number = r.Int("number"), .Record = r})
        Next
        If File.Exists(Path.Combine(Folder, "servers.txt")) Then ServerList = File.ReadAllText(Path.Combine(Folder, "servers.txt"))
    End Sub

    ''' <summary>A data file by name ("drivers.txt"); one that the folder lacks starts empty with the given columns.</summary>
    Public Shared Function Table(ByVal Name As String, Optional ByVal Columns As String = Nothing) As DataFile
        If Not _Files.ContainsKey(Name) Then
            Dim Dflt As String = Nothing
            _DefaultColumns.TryGetValue(Name, Dflt)
            _Files(Name) = New DataFile(Name, If(Columns, Dflt))
        End If
        Return _Files(Name)
    End Function

    ''' <summary>A value as a data file holds it: dates yyyy-MM-dd[ HH:mm:ss], numbers invariant, booleans 1/0.</summary>
    Public Shared Function Fmt(ByVal Value As Object) As String
        If Value Is Nothing Then Return String.Empty
        If TypeOf Value Is Date Then
            Dim d As Date = CDate(Value)
            Return d.ToString(If(d.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), Globalization.CultureInfo.InvariantCulture)
        End If
        If TypeOf Value Is Boolean Then Return If(CBool(Value), "1", "0")
        Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The user of a request's UserID "name@customer", or Nothing.</summary>
    Public Shared Function FindUser(ByVal UserID As String) As DataUser
        Dim id As String = String.Empty & UserID
        Dim at As Integer = id.LastIndexOf("@"c)
        If at < 0 Then Return Nothing
        Dim name As String = id.Substring(0, at).Trim
        Dim customer As String = id.Substring(at + 1).Trim
        For Each u As DataUser In Users
            If u.Name.Equals(name, StringComparison.OrdinalIgnoreCase) AndAlso u.Customer.Equals(customer, StringComparison.OrdinalIgnoreCase) Then Return u
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' One request as the areas see it: the user, the command, its parameters (TmxParameters as the client sends
''' them) and the answer to fill. The area files (Common.vb, Personal.vb, ...) each answer their own commands.
''' </summary>
Public Class DataRequest
    Public Usr As DataUser
    Public Request As KsDexRequest
    Public Resp As KsDexResponse
    Public Command As String
    ''' <summary>The request's data as text (the TmxParameters' string, or the data the command sends).</summary>
    Public Data As String
    Private _Params As TmxParameters

    ''' <summary>The request's parameters; a request that sent none has none.</summary>
    Public ReadOnly Property Params As TmxParameters
        Get
            If _Params Is Nothing Then
                _Params = New TmxParameters
                If Not String.IsNullOrEmpty(Data) Then _Params.FromString(Data)
            End If
            Return _Params
        End Get
    End Property

    Public ReadOnly Property Customer As String
        Get
            Return Usr.Customer
        End Get
    End Property

    ''' <summary>The answer: return code 1, the data type that the client's gateway method accepts, and its text.</summary>
    Public Sub Answer(ByVal DataType As String, ByVal Text As String)
        Resp.ReturnCode = 1
        Resp.DataType = DataType
        Resp.DataUTF8 = Text
    End Sub

    ''' <summary>A binary answer (a file, a TLV block).</summary>
    Public Sub AnswerBinary(ByVal DataType As String, ByVal Bytes As Byte())
        Resp.ReturnCode = 1
        Resp.DataType = DataType
        Resp.DataBinary = Bytes
    End Sub

    ''' <summary>The error answer that the gateway shows as a TmxMsg (TmxCommonRetCode).</summary>
    Public Sub Fail(ByVal Code As Integer, ByVal Title As String, ByVal Text As String)
        DataWorker.GwError(Resp, 400, New TmxCommonRetCode(Code, Title, Text))
    End Sub

    ''' <summary>
    ''' Answers as a progress task (the client's SendProgressRequest): the result is made at once and handed out
    ''' by the Progr/1.0/* requests that follow. DataType is the result's type without "BLOB!" (e.g. "InitData").
    ''' </summary>
    Public Sub AnswerAsTask(ByVal DataType As String, ByVal Bytes As Byte(), Optional ByVal Native As QuavitoProgressHdlr.QuavitoPrgHdrNativeType = QuavitoProgressHdlr.QuavitoPrgHdrNativeType.DBSTRMUNPACKED)
        Dim Task As New QuavitoProgressHdlr(0, 1)
        Task.TaskID = Guid.NewGuid.ToString("N")
        Task.Data = Bytes
        Task.DataType = DataType
        Task.TaskInfo.Prg1Crt = 1
        Task.TaskInfo.IsReady = True
        Task.RefreshResultInfo()
        ' DBSTRMUNPACKED: the client writes a row-set stream part by part into its blob file.
        Task.ResultInfo.NativeDataType = Native
        DataStore.Tasks.AddTask(Task)
        Answer("PrgssMsg", "001 " & Task.TaskID)
    End Sub

    ''' <summary>Row sets as the client's KsMultiRowSetHandler.FromDataFile reads them.</summary>
    Public Shared Function RowSetBytes(ByVal Lists As KsMultiRowSetHandler) As Byte()
        Using Ms As New MemoryStream
            Lists.ToDataStream(Ms)
            ' The row-set writer ends its lines with Environment.NewLine, the reader (KsDataRowSet.ReadStreamLine)
            ' wants CR LF as the server sends them on Windows; under Mono the lines are made CR LF here.
            Dim Txt As String = Encoding.UTF8.GetString(Ms.ToArray)
            If Environment.NewLine <> vbCrLf Then Txt = Txt.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            Return Encoding.UTF8.GetBytes(Txt)
        End Using
    End Function
End Class

''' <summary>The worker of each connection: the login and the requests that follow it; the rest goes to the areas.</summary>
Public Class DataWorker
    Inherits KsDexSvrClntStandardWorker

    Protected Overrides Function ExtendedRequestHandle(ByVal Request As KsDexRequest) As KsDexResponse
        Dim Cmd As String = Request.Command
        Dim Resp As KsDexResponse
        SyncLock DataStore.Lock
            Resp = Handle(Request)
        End SyncLock
        Console.WriteLine(Now.ToString("HH:mm:ss") & "  " & Request.UserID & "  " & Cmd & "  -> " & Resp.ReturnCode.ToString & " " & Resp.DataType)
        Console.Out.Flush()
        Return Resp
    End Function

    Private Function Handle(ByVal Request As KsDexRequest) As KsDexResponse
        Dim Resp As New KsDexResponse With {.RequestID = Request.RequestID}
        Dim Usr As DataUser = DataStore.FindUser(Request.UserID)
        If Usr Is Nothing Then
            Return GwError(Resp, 403, New TmxCommonRetCode(1013, "Anmeldung abgelehnt", "Der Benutzer ist für diese Kundennummer nicht bekannt."))
        End If
        Dim Key As Byte() = Usr.Key
        If Not KsDexHelpers.DecryptData(Key, Request) Then
            Return GwError(Resp, 403, New TmxCommonRetCode(1009, "Anmeldung abgelehnt", "Das Passwort ist falsch."))
        End If

        Dim Rq As New DataRequest With {.Usr = Usr, .Request = Request, .Resp = Resp, .Command = Request.Command, .Data = Request.DataUTF8}
        Select Case Request.Command
            Case "TmxFClt/1.0/User/?/LogIn" : Rq.Answer("LogIn", Usr.Name)
            Case "TmxFClt/1.0/User/?/LogOut" : Rq.Answer("LogOut", Usr.Name)
            Case "GetOK" : Rq.Answer("GetOK", "GetOK")
            Case "ServerDateTime" : Rq.Answer("ServerDateTime", Now.ToBinary.ToString)
            Case "TmxFClt/1.0/DEX/?/GetServers" : Rq.Answer("SvrList", DataStore.ServerList)
            Case "Progr/1.0/Info", "Progr/1.0/GetTaskResultInfo", "Progr/1.0/GetDataPart", "Progr/1.0/Delete"
                Progress(Resp, Request.Command, Rq.Data)
            Case Else
                ' Each area answers its own commands (stubs/DataServer/<Area>.vb).
                Dim Handled As Boolean = Common.Handle(Rq) OrElse Personal.Handle(Rq) OrElse Vehicle.Handle(Rq) OrElse
                    Shifts.Handle(Rq) OrElse ShiftAccounts.Handle(Rq) OrElse Reports.Handle(Rq) OrElse Export.Handle(Rq) OrElse
                    Quavaria.Handle(Rq)
                If Not Handled Then
                    GwError(Resp, 404, New TmxCommonRetCode(1404, "Unbekannter Befehl", "Diesen Befehl kennt der Server nicht: " & Request.Command))
                End If
        End Select
        KsDexHelpers.EncryptData(Key, Resp)
        Return Resp
    End Function

    Friend Shared Function GwError(ByVal Resp As KsDexResponse, ByVal ReturnCode As Integer, ByVal Err As TmxCommonRetCode) As KsDexResponse
        Resp.ReturnCode = ReturnCode
        Resp.DataType = Err.DexDataType
        Resp.DataUTF8 = Err.ToString(3)
        Return Resp
    End Function

    Private Shared Sub Progress(ByVal Resp As KsDexResponse, ByVal Command As String, ByVal Data As String)
        Dim Parts() As String = Data.Split("|"c)
        Dim Task As QuavitoProgressHdlr = DataStore.Tasks(Parts(0))
        Resp.ReturnCode = 1
        Resp.DataType = "PrgssMsg"
        If Task Is Nothing Then
            Resp.DataUTF8 = "404 unknown task"
            Return
        End If
        Task.LastAction = Now
        Select Case Command
            Case "Progr/1.0/Info"
                Resp.DataType = TmxProgressInfo.sTmxDataType
                Resp.DataUTF8 = Task.TaskInfo.ToDataString
            Case "Progr/1.0/GetTaskResultInfo"
                Resp.DataType = "PrgssMsgMulti"
                Resp.DataUTF8 = Task.ResultInfo.ToDataString
            Case "Progr/1.0/GetDataPart"
                Dim Start As Integer = Integer.Parse(Parts(1))
                Dim Read As Integer = 0
                Dim Bytes As Byte() = Task.GetDataBinary(Start, Integer.Parse(Parts(2)), Read)
                Resp.DataType = "PrgssDataPart"
                Resp.DataBinary = Bytes
                Resp.RangeFrom = Start
                Resp.RangeTo = Start + Read
                Resp.RangeTotal = Task.RawDataSize
            Case "Progr/1.0/Delete"
                DataStore.Tasks.DeleteTask(Task.TaskID)
                Resp.DataUTF8 = "999 deleted"
        End Select
    End Sub

End Class

Public Class DataWorkerFactory
    Implements IKsDexWorkerFactory

    Public Function CreateWorker() As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
        Return New DataWorker
    End Function
    Public Function CreateWorker(ByRef IsOK As Boolean) As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
        IsOK = True
        Return New DataWorker
    End Function
    Public Function CreateWorker(ByVal WorkerTypeID As String) As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
        Return New DataWorker
    End Function
    Public Function CreateWorker(ByVal WorkerTypeID As String, ByRef IsOK As Boolean) As IKsDexWorker Implements IKsDexWorkerFactory.CreateWorker
        IsOK = True
        Return New DataWorker
    End Function
End Class
