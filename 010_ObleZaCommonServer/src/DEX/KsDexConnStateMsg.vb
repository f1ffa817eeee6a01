Imports System.IO
Imports System.Text

Namespace DEX

    ''' <summary>
    ''' State of a DEX connection as the server reports it with the answer to "dex_connect" and to
    ''' an acknowledged heartbeat (DataType "ddt_connstate"). Transfer form as the other DEX data
    ''' objects: Base64 of UTF-16 "Key: Value" lines.
    ''' </summary>
    Public Class KsDexConnStateMsg
        Implements IKsDexCommDataInterf

        Private Shared ReadOnly _UniEnc As Encoding = New UnicodeEncoding()

        ''' <summary>Seconds the connection may still last; negative for no limit.</summary>
        Public Property ConnTimeLasts As Integer = -1
        Public Property HeartBeatInterval As Integer = -1
        Public Property HeartBeatAckInterv As Integer = -1
        Public Property WorkTimeOut As Integer = -1
        Public Property LogedUser As String = String.Empty
        Public Property NeedRetChnl As Boolean = False
        ''' <summary>True when the server may send data on its own (asynchronous channel).</summary>
        Public Property IsAsyncChannel As Boolean = False
        Public Property RetChnlStat As Integer = 0
        Public Property RemoteEP As String = String.Empty

        Public ReadOnly Property DexDataType() As String Implements IKsDexCommDataInterf.DexDataType
            Get
                Return DexDataTypes.DDT_ConnState
            End Get
        End Property

        Public Function ToTransferString() As String Implements IKsDexCommDataInterf.ToTransferString
            Dim Sb As New StringBuilder
            Sb.AppendLine("ConnTimeLasts: " & ConnTimeLasts.ToString)
            Sb.AppendLine("HeartBeatInterval: " & HeartBeatInterval.ToString)
            Sb.AppendLine("HeartBeatAckInterv: " & HeartBeatAckInterv.ToString)
            Sb.AppendLine("WorkTimeOut: " & WorkTimeOut.ToString)
            Sb.AppendLine("LogedUser: " & LogedUser)
            Sb.AppendLine("NeedRetChnl: " & If(NeedRetChnl, "1", "0"))
            Sb.AppendLine("IsAsyncChannel: " & If(IsAsyncChannel, "1", "0"))
            Sb.AppendLine("RetChnlStat: " & RetChnlStat.ToString)
            Sb.AppendLine("RemoteEP: " & RemoteEP)
            Return Convert.ToBase64String(_UniEnc.GetBytes(Sb.ToString))
        End Function

        Public Function FromTransferString(ByVal Data As String) As Boolean Implements IKsDexCommDataInterf.FromTransferString
            Try
                Dim Sr As New StringReader(_UniEnc.GetString(Convert.FromBase64String(Data)))
                Dim Line As String = Sr.ReadLine
                Do While Not Line Is Nothing
                    Dim Pos As Integer = Line.IndexOf(":"c)
                    If Pos > 0 Then
                        Dim Val As String = Line.Substring(Pos + 1).Trim
                        Select Case Line.Substring(0, Pos).Trim.ToLower
                            Case "conntimelasts" : ConnTimeLasts = Integer.Parse(Val)
                            Case "heartbeatinterval" : HeartBeatInterval = Integer.Parse(Val)
                            Case "heartbeatackinterv" : HeartBeatAckInterv = Integer.Parse(Val)
                            Case "worktimeout" : WorkTimeOut = Integer.Parse(Val)
                            Case "logeduser" : LogedUser = Val
                            Case "needretchnl" : NeedRetChnl = Val.Equals("1")
                            Case "isasyncchannel" : IsAsyncChannel = Val.Equals("1")
                            Case "retchnlstat" : RetChnlStat = Integer.Parse(Val)
                            Case "remoteep" : RemoteEP = Val
                        End Select
                    End If
                    Line = Sr.ReadLine
                Loop
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
