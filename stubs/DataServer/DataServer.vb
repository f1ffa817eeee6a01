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
'   TmxFClt/1.0/Common/Misc/InitLists   a progress task (Weltenor.Common's QuavitoProgressHdlr) whose result is
'                                 the row-set file "InitData" with the row set "Rights": the user's rights from
'                                 rights.txt (TmxRightCmpUsrItem rows), fetched by the client with Progr/1.0/Info,
'                                 Progr/1.0/GetTaskResultInfo, Progr/1.0/GetDataPart (and Progr/1.0/Delete when it
'                                 gives up). The customer's rights - the functions of the tariff the customer has
'                                 bought (frmHpt: "Ihr Tarif beinhaltet diese Funktion nicht") - are a purchase
'                                 check: the stand-in grants none, so the client finds no tariff and its rights
'                                 checks (HandleRight) refuse every function (unlicensed).
' Every other command gets a gateway error. Each answer is encrypted with the user's key, as the client expects.
' Each request is printed as one line (time, user, command, return code, answer type).
'
' Data folder (lines starting with ' or # are comments; fields are separated by |):
'   users.txt    customer|user|password hash|user number   (the hash as the client sends it: SHA-1 of the password
'                                                           in UTF-16, Base64 - TmxHashCodes.DataToHashUCString)
'   rights.txt   customer|user|right                        (a right of the user, "path\name" as the client
'                                                           asks it, or @All / @IsAdmin)
'   servers.txt  the server list handed out by GetServers
'
' Start: mono DataServer.exe <data folder> [--port N] [--settings NwSetts.txt]
'   Without --port the port is taken from the first line of the client's settings (xS = 127.0.0.1:<port>),
'   GblAppSetting.NwSettingsFile; --settings names another copy of that file.

Imports System.Threading
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.DEX
Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.Server.Security
Imports Weltenor.Common
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataExchange

Public Module DataServerStub

    Public Function Main(ByVal args() As String) As Integer
        Dim port As Integer = 0
        Dim settingsFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10", "NwSetts.txt")
        Dim plain As New List(Of String)
        Try
            Dim i As Integer = 0
            Do While i < args.Length
                Select Case args(i).ToLowerInvariant
                    Case "--port" : i += 1 : port = Integer.Parse(args(i))
                    Case "--settings" : i += 1 : settingsFile = args(i)
                    Case Else : plain.Add(args(i))
                End Select
                i += 1
            Loop
            If plain.Count <> 1 Then Throw New ArgumentException("data folder expected")
            DataStore.Load(plain(0))
            If port = 0 Then port = PortFromSettings(settingsFile)
        Catch ex As Exception
            Console.Error.WriteLine("DataServer: " & ex.Message)
            Console.Error.WriteLine("usage: DataServer.exe <data folder> [--port N] [--settings NwSetts.txt]")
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

        Dim server As New KsDexServer()
        server.MainConnWorkerFactory = New DataWorkerFactory
        If Not server.StartServer(cnfFile) Then
            Console.Error.WriteLine("DataServer: the DEX server did not start on 127.0.0.1:" & port.ToString)
            Return 1
        End If
        Console.WriteLine("DataServer: 127.0.0.1:" & port.ToString & "  data " & DataStore.Folder)
        Console.Out.Flush()
        Do
            Thread.Sleep(1000)
        Loop
    End Function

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

    Public ReadOnly Property Key As Byte()
        Get
            Return KsSvrCrypt.KsSvrMakeKeyOfData(Convert.FromBase64String(PwdHash), 32)
        End Get
    End Property
End Class

''' <summary>The files of the data folder, read once at start.</summary>
Public Class DataStore

    Public Shared Folder As String
    Public Shared ReadOnly Users As New List(Of DataUser)
    Public Shared ReadOnly Rights As New List(Of String())
    Public Shared ServerList As String = String.Empty
    Public Shared ReadOnly Tasks As New QuavitoProgressControler

    Public Shared Sub Load(ByVal DataFolder As String)
        If Not Directory.Exists(DataFolder) Then Throw New ArgumentException("no such folder: " & DataFolder)
        Folder = Path.GetFullPath(DataFolder)
        For Each f As String() In Lines("users.txt", 4)
            Users.Add(New DataUser With {.Customer = f(0), .Name = f(1), .PwdHash = f(2), .Number = Integer.Parse(f(3))})
        Next
        Rights.AddRange(Lines("rights.txt", 3))
        If File.Exists(Path.Combine(Folder, "servers.txt")) Then ServerList = File.ReadAllText(Path.Combine(Folder, "servers.txt"))
    End Sub

    Private Shared Function Lines(ByVal Name As String, ByVal Fields As Integer) As List(Of String())
        Dim res As New List(Of String())
        For Each l As String In File.ReadAllLines(Path.Combine(Folder, Name))
            l = l.Trim
            If l.Length = 0 OrElse l.StartsWith("'") OrElse l.StartsWith("#") Then Continue For
            Dim f() As String = l.Split("|"c)
            If f.Length <> Fields Then Throw New FormatException(Name & ": " & Fields.ToString & " fields expected: " & l)
            For i As Integer = 0 To f.Length - 1
                f(i) = f(i).Trim
            Next
            res.Add(f)
        Next
        Return res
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

    ''' <summary>
    ''' The row set "Rights": one TmxRightCmpUsrItem row per right of the user (UserID set). No row carries a
    ''' customer number (ClientDbID): those are the tariff's rights, which the stand-in does not grant.
    ''' </summary>
    Public Shared Function RightsRowSet(ByVal Usr As DataUser) As KsDataRowSet
        Dim rs As New KsDataRowSet With {.RowSetName = "Rights"}
        Dim nr As Integer = 0
        For Each f As String() In Rights
            If Not f(0).Equals(Usr.Customer, StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not f(1).Equals(Usr.Name, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim itm As New TmxRightCmpUsrItem
            Dim sep As Integer = f(2).LastIndexOf("\"c)
            itm.RightPath = If(sep < 0, String.Empty, f(2).Substring(0, sep))
            itm.RightName = f(2).Substring(sep + 1)
            itm.From = New DateTime(1900, 1, 1)
            itm.UpTo = New DateTime(2100, 1, 1)
            itm.IsGranted = True
            itm.UserID = Usr.Number
            itm.UserName = Usr.Name
            nr += 1
            Dim row As New KsDataRow(nr)
            itm.ToKsData(row)
            rs.AddRow(row)
        Next
        Return rs
    End Function

End Class

''' <summary>The worker of each connection: the login and the requests that follow it.</summary>
Public Class DataWorker
    Inherits KsDexSvrClntStandardWorker

    Protected Overrides Function ExtendedRequestHandle(ByVal Request As KsDexRequest) As KsDexResponse
        Dim Cmd As String = Request.Command
        Dim Resp As KsDexResponse = Handle(Request)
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

        Dim Data As String = Request.DataUTF8
        Select Case Request.Command
            Case "TmxFClt/1.0/User/?/LogIn" : Answer(Resp, "LogIn", Usr.Name)
            Case "TmxFClt/1.0/User/?/LogOut" : Answer(Resp, "LogOut", Usr.Name)
            Case "GetOK" : Answer(Resp, "GetOK", "GetOK")
            Case "ServerDateTime" : Answer(Resp, "ServerDateTime", Now.ToBinary.ToString)
            Case "TmxFClt/1.0/DEX/?/GetServers" : Answer(Resp, "SvrList", DataStore.ServerList)
            Case "TmxFClt/1.0/Common/Misc/InitLists" : StartInitLists(Resp, Usr)
            Case "Progr/1.0/Info", "Progr/1.0/GetTaskResultInfo", "Progr/1.0/GetDataPart", "Progr/1.0/Delete"
                Progress(Resp, Request.Command, Data)
            Case Else
                GwError(Resp, 404, New TmxCommonRetCode(1404, "Unbekannter Befehl", "Diesen Befehl kennt der Server nicht: " & Request.Command))
        End Select
        KsDexHelpers.EncryptData(Key, Resp)
        Return Resp
    End Function

    Private Shared Sub Answer(ByVal Resp As KsDexResponse, ByVal DataType As String, ByVal Text As String)
        Resp.ReturnCode = 1
        Resp.DataType = DataType
        Resp.DataUTF8 = Text
    End Sub

    Private Shared Function GwError(ByVal Resp As KsDexResponse, ByVal ReturnCode As Integer, ByVal Err As TmxCommonRetCode) As KsDexResponse
        Resp.ReturnCode = ReturnCode
        Resp.DataType = Err.DexDataType
        Resp.DataUTF8 = Err.ToString(3)
        Return Resp
    End Function

    ''' <summary>InitLists: the result is made at once; the task answers the client's polling.</summary>
    Private Shared Sub StartInitLists(ByVal Resp As KsDexResponse, ByVal Usr As DataUser)
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(DataStore.RightsRowSet(Usr))
        Dim Task As New QuavitoProgressHdlr(0, 1)
        Task.TaskID = Guid.NewGuid.ToString("N")
        Using Ms As New MemoryStream
            Lists.ToDataStream(Ms)
            ' The row-set writer ends its lines with Environment.NewLine, the reader (KsDataRowSet.ReadStreamLine)
            ' wants CR LF as the server sends them on Windows; under Mono the lines are made CR LF here.
            Dim Txt As String = Encoding.UTF8.GetString(Ms.ToArray)
            If Environment.NewLine <> vbCrLf Then Txt = Txt.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            Task.Data = Encoding.UTF8.GetBytes(Txt)
        End Using
        Task.DataType = "InitData"
        Task.TaskInfo.Prg1Crt = 1
        Task.TaskInfo.IsReady = True
        Task.RefreshResultInfo()
        ' The client writes a row-set stream part by part into its blob file (DBSTRMUNPACKED).
        Task.ResultInfo.NativeDataType = QuavitoProgressHdlr.QuavitoPrgHdrNativeType.DBSTRMUNPACKED
        DataStore.Tasks.AddTask(Task)
        Answer(Resp, "PrgssMsg", "001 " & Task.TaskID)
    End Sub

    Private Shared Sub Progress(ByVal Resp As KsDexResponse, ByVal Command As String, ByVal Data As String)
        Dim Parts() As String = Data.Split("|"c)
        Dim Task As QuavitoProgressHdlr = DataStore.Tasks(Parts(0))
        If Task Is Nothing Then
            Answer(Resp, "PrgssMsg", "404 unknown task")
            Return
        End If
        Task.LastAction = Now
        Select Case Command
            Case "Progr/1.0/Info"
                Answer(Resp, TmxProgressInfo.sTmxDataType, Task.TaskInfo.ToDataString)
            Case "Progr/1.0/GetTaskResultInfo"
                Answer(Resp, "PrgssMsgMulti", Task.ResultInfo.ToDataString)
            Case "Progr/1.0/GetDataPart"
                Dim Start As Integer = Integer.Parse(Parts(1))
                Dim Read As Integer = 0
                Dim Bytes As Byte() = Task.GetDataBinary(Start, Integer.Parse(Parts(2)), Read)
                Resp.ReturnCode = 1
                Resp.DataType = "PrgssDataPart"
                Resp.DataBinary = Bytes
                Resp.RangeFrom = Start
                Resp.RangeTo = Start + Read
                Resp.RangeTotal = Task.RawDataSize
            Case "Progr/1.0/Delete"
                DataStore.Tasks.DeleteTask(Task.TaskID)
                Answer(Resp, "PrgssMsg", "999 deleted")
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
