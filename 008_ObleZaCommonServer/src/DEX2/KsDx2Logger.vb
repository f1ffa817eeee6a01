' Formats DEX2 requests, responses and user log-in and log-out events as single lines of text.
' These are written through the data, trace, error, traffic and user channels inherited from
' KsSvrLoggerBase. Data entries include the full content string, while traffic entries stop at the
' content length and type. Each formatting method catches its own exceptions and returns False
' instead of throwing. The user methods are synchronized on the instance, so concurrent callers
' write one user line at a time.
Imports System.Runtime.CompilerServices
Imports ObleZa.Common.Server.DEX2

#Region " Logger-Class ---------------------------------------------------------------------------------------------- "
Namespace DEX2
    Public Class KsDx2Logger
        Inherits KsSvrLoggerBase
        Implements IKsDx2Logger


#Region " DATA-Interface "
        ''' <summary>
        ''' Responses are tested first. Any object that is neither a response nor a request is not
        ''' logged and returns False, and this includes Nothing, because a TypeOf test on Nothing is
        ''' False.
        ''' </summary>
        Public Function AddDataEntry(ByVal DataObj As KsDx2DataTransmissionBase) As Boolean Implements IKsDx2Logger.AddDataEntry
            Try
                AddDataEntry = True
                Dim LogCnt As String = String.Empty
                If TypeOf DataObj Is KsDx2Response Then
                    ' --- Server-Response --------------------
                    LogCnt = "==> Server: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware &
                        ", DataType: ""[" & DataObj.Dx2Datatype & "]"""
                    With CType(DataObj, KsDx2Response)
                        ' If ContentData is Nothing, reading its Length throws, and the catch
                        ' returns False without writing anything. The whole content string is
                        ' added at the end of the line.
                        LogCnt &= ", TaskID: """ & .TaskID &
                                    """, Status: ""[" & .Status.ToString & " - " & .StatusMsg & "]""" &
                                    ", IsCrpyt: """ & .IsCrypted & """" &
                                    ", DataComplete: """ & .DataComplete & """" &
                                    ", DataLen: """ & .ContentData.Length.ToString & """" &
                                    ", DataType: """ & .ContentDataType & """" &
                                    ", DataStart: """ & .DataPosStart.ToString & """" &
                                    ", DataEnd: """ & .DataPosEnd.ToString & """" &
                                    ", DataB64: """ & .ContentData
                    End With
                ElseIf TypeOf DataObj Is KsDx2Request Then
                    ' --- Client-Request ---------------------
                    LogCnt = "<== Client: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware &
                        ", DataType: ""[" & DataObj.Dx2Datatype & "]"""
                    With CType(DataObj, KsDx2Request)
                        LogCnt &= ", TaskID: """ & .TaskID &
                                    """, IsCrpyt: """ & .IsCrypted & """" &
                                    ", DataComplete: """ & .DataComplete & """" &
                                    ", DataLen: """ & .ContentData.Length.ToString & """" &
                                    ", DataType: """ & .ContentDataType & """" &
                                    ", DataStart: """ & .DataPosStart.ToString & """" &
                                    ", DataEnd: """ & .DataPosEnd.ToString & """" &
                                    ", DataB64: """ & .ContentData
                    End With
                Else
                    Return False
                End If
                ' The result comes from the base class data log. The True assigned at the start is
                ' replaced by this value or by one of the Return False branches.
                Return AddDataLog(LogCnt)
            Catch ExA As Exception
                Return False
            End Try
        End Function
#End Region

#Region " TRACING-Interface "
        Public Function AddTraceEntry(ByVal Data As String) As Boolean Implements IKsDx2Logger.AddTraceEntry
            Return AddTrace(Data)
        End Function
#End Region

#Region " ERROR-Interface "
        Public Function AddErrorEntry(ByVal Data As String) As Boolean Implements IKsDx2Logger.AddErrorEntry
            Return AddError(Data)
        End Function
#End Region

#Region " STANDARD-Interface "
        ''' <summary>
        ''' Anything that is not a response is formatted as a client entry. A Nothing DataObj throws
        ''' when RemoteEndpoint is read and returns False.
        ''' </summary>
        Public Function AddTraficEntry(ByVal DataObj As KsDx2DataTransmissionBase) As Boolean Implements IKsDx2Logger.AddTraficEntry
            Try
                AddTraficEntry = True
                Dim LogCnt As String = String.Empty
                If TypeOf DataObj Is KsDx2Response Then
                    ' --- Server-Response --------------------
                    LogCnt = "==> Server: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware &
                        ", DataType: ""[" & DataObj.Dx2Datatype & "]"""
                    With CType(DataObj, KsDx2Response)
                        LogCnt &= ", TaskID: """ & .TaskID &
                                    """, Status: ""[" & .Status.ToString & " - " & .StatusMsg & "]""" &
                                    ", IsCrpyt: """ & .IsCrypted & """" &
                                    ", DataComplete: """ & .DataComplete & """" &
                                    ", DataLen: """ & .ContentData.Length.ToString & """" &
                                    ", DataType: """ & .ContentDataType & """"
                    End With
                Else
                    ' --- Client-Request ---------------------
                    LogCnt = "<== Client: " & DataObj.RemoteEndpoint & " // ClientSW: """ & DataObj.SenderSoftware &
                        ", DataType: ""[" & DataObj.Dx2Datatype & "]"""
                    ' The first matching case wins, so a type listed earlier is handled by its own
                    ' case even if it would also pass a later TypeOf test, such as the general
                    ' KsDx2Request case at the end.
                    Select Case True
                        ' Empty cases log only the header. No later case is tried for these types.
                        Case TypeOf DataObj Is KsDx2ConnClose
                        Case TypeOf DataObj Is KsDx2ConnOpen
                        Case TypeOf DataObj Is KsDx2DataPoll
                            With CType(DataObj, KsDx2DataPoll)
                                LogCnt &= ", TaskID: """ & .TaskID & """"
                            End With
                        Case TypeOf DataObj Is KsDx2IsAlive
                        Case TypeOf DataObj Is KsDx2TaskStates
                            With CType(DataObj, KsDx2TaskStates)
                                LogCnt &= ", TaskID: """ & .TaskID & """"
                            End With
                        Case TypeOf DataObj Is KsDx2TaskAbort
                        Case TypeOf DataObj Is KsDx2Request
                            With CType(DataObj, KsDx2Request)
                                LogCnt &= ", TaskID: """ & .TaskID &
                                            """, IsCrpyt: """ & .IsCrypted & """" &
                                            ", DataComplete: """ & .DataComplete & """" &
                                            ", DataLen: """ & .ContentData.Length.ToString & """" &
                                            ", DataType: """ & .ContentDataType & """"
                            End With
                    End Select
                End If
                ' Objects that match no case are still logged, with the header alone.
                Return AddTrafic(LogCnt)
            Catch ExA As Exception
                Return False
            End Try
        End Function
        '--- Zum Loggen von zwei Datenobjekten-Requesting-Response
        Public Function AddTraficEntry(ByVal DataObjIn As KsDx2DataTransmissionBase, _
                                       ByVal DataObjOut As KsDx2DataTransmissionBase) As Boolean Implements IKsDx2Logger.AddTraficEntry
            ' The out object is logged only after the in object was written successfully. A
            ' failure on either one returns False, and a failure on the first skips the second.
            If AddTraficEntry(DataObjIn) Then
                Return AddTraficEntry(DataObjOut)
            Else
                Return False
            End If
        End Function
        Public Function AddTraficEntry(ByVal Data As String) As Boolean Implements IKsDx2Logger.AddTraficEntry
            Return AddTrafic(Data)
        End Function
#End Region

#Region " USER-Interface "
        ''' <summary>
        ''' Synchronized locks the logger instance for each call, so the two AddUserEntry overloads
        ''' exclude each other.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function AddUserEntry(ByVal Data As String) As Boolean Implements IKsDx2Logger.AddUserEntry
            Return AddUserLog(Data)
        End Function
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function AddUserEntry(ByVal UserID As String, ByVal LogIn As Boolean, ByVal LogErrStr As String, ByVal RemEP As String) As Boolean Implements IKsDx2Logger.AddUserEntry
            Try
                ' Concatenating with String.Empty turns Nothing into an empty string, so Trim does
                ' not throw on a missing argument.
                UserID = (String.Empty & UserID).Trim
                RemEP = (String.Empty & RemEP).Trim
                LogErrStr = (String.Empty & LogErrStr).Trim

                '-- wenn kein User => dann gleich raus
                If String.IsNullOrEmpty(UserID) Then Return True

                '-- Log-String
                Dim LogStr As String = " User """ & UserID & """ "
                ' An empty UserID has already returned True without writing. For example, UserID
                ' "u1" with LogIn True, LogErrStr "timeout" and no RemEP gives: User "u1" NOT
                ' logged in successfully [timeout].
                If LogIn Then
                    If String.IsNullOrEmpty(LogErrStr) Then
                        LogStr &= "logged in successfully"
                    Else
                        LogStr &= "NOT logged in successfully [" & LogErrStr & "]"
                    End If
                Else
                    If String.IsNullOrEmpty(LogErrStr) Then
                        LogStr &= "logged out successfully"
                    Else
                        LogStr &= "NOT logged out in successfully [" & LogErrStr & "]"
                    End If
                End If
                If Not String.IsNullOrEmpty(RemEP) Then LogStr &= " from " & RemEP

                ' Calls the synchronized overload on the same thread. The monitor behind
                ' Synchronized is reentrant, so the nested lock does not block.
                Return AddUserEntry(LogStr)
            Catch ExU As Exception
                ' After writing this fixed message, the function returns its default value, False.
                AddUserLog("DEX-2-User WRITE-LOG-ERROR")
            End Try
        End Function
#End Region

        Public Sub New(ByVal ThreadLogFile As String)
            MyBase.New(ThreadLogFile)
        End Sub

        Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFile As String)
            ' Passes an empty string as the first base argument, ahead of the thread name and log
            ' file.
            MyBase.New(String.Empty, ThreadName, ThreadLogFile)
        End Sub
    End Class
End Namespace
#End Region
