' Defines the command names that the JSON API accepts as string constants, and keeps a private
' list of them so that received text can be checked against the known set. Callers can test
' incoming command text with CommandIsKnown before dispatching it, or use the constants directly
' when building requests. A new command needs both a constant and an entry in Cmds, or
' CommandIsKnown rejects it.
Imports System.Runtime.CompilerServices
Namespace JSON.Api
Public Class TmxApiCmds
 Public Const cCmdLogIn As String = "LogIn"
 Public Const cCmdLogOut As String = "LogOut"
 Public Const cCmdGetPersList As String = "GetEmplList"
 Public Const cCmdGetPersAbrDta As String = "GetEmplAccData"
 Public Const cCmdGetPersBLVdata As String = "GetEmplGPTData"
 Public Const cCmdGetPersRfidDta As String = "GetEmplRfidData"
 Public Const cCmdGetPersWebAcc As String = "GetEmplWebAccData"

 Public Const cCmdGetVhclList As String = "GetVhclList"

 Public Const cCmdGetShftList As String = "GetShiftList"
 Public Const cCmdGetShftData As String = "GetShiftData"
 Public Const cCmdGetBaseData As String = "GetBaseData"
 Public Const cCmdGetInskaData As String = "GetInsikaData"

 Public Const cCmdGetPersBLAausw As String = "GetEmplGPSel"
 Public Const cCmdGetPersBLAShtAusw As String = "GetEmplGPShftSel"
 Public Const cCmdGetPersBLA As String = "GetPersBLA"
 Public Const cCmdReadBLA As String = "ReadBLA"
 Public Const cCmdGetPersBlaSelList As String = "GetEmplGPList"
 Public Const cCmdDelBLA As String = "DelGrossPaym"

 Public Const cCmdSetPersonData As String = "SetEmpl"
 Public Const cCmdSetPersAbrDta As String = "SetEmplAccData"
 Public Const cCmdSetPersBLVdata As String = "SetEmplGPTData"
 Public Const cCmdSetPersRfidDta As String = "SetEmplRfidData"

 Public Const cCmdLTTstart As String = "LTT_Start"
 Public Const cCmdLTTinfo As String = "LTT_GetInfo"

 ''' <summary>
 ''' Lookup table for CommandIsKnown; it holds each of the 24 constants above exactly once, and its
 ''' order does not change the result.
 ''' </summary>
 Private Shared Cmds As String() = {cCmdLogIn, _
                                    cCmdLogOut, _
                                    cCmdGetPersList, _
                                    cCmdGetVhclList, _
                                    cCmdLTTstart, _
                                    cCmdLTTinfo, _
                                    cCmdGetShftList, _
                                    cCmdGetShftData, _
                                    cCmdGetBaseData, _
                                    cCmdGetInskaData, _
                                    cCmdGetPersAbrDta, _
                                    cCmdGetPersBLVdata, _
                                    cCmdGetPersRfidDta, _
                                    cCmdGetPersWebAcc, _
                                    cCmdSetPersonData, _
                                    cCmdSetPersAbrDta, _
                                    cCmdSetPersBLVdata, _
                                    cCmdSetPersRfidDta, _
                                    cCmdGetPersBLAausw, _
                                    cCmdGetPersBLAShtAusw, _
                                    cCmdGetPersBLA, _
                                    cCmdReadBLA, _
                                    cCmdGetPersBlaSelList, _
                                    cCmdDelBLA}

 ''' <summary>
 ''' Synchronized on a Shared method locks on the type itself, so concurrent calls run one at a
 ''' time.
 ''' </summary>
 <MethodImpl(MethodImplOptions.Synchronized)> _
 Public Shared Function CommandIsKnown(ByVal Cmd As String) As Boolean
  Dim _RetVal As Boolean

  Try
   _RetVal = False
   For Each _Entry As String In Cmds
    ' String.Equals compares ordinally and is case-sensitive, so "login" does not match "LogIn"; a
    ' Nothing Cmd never equals an entry, and the result is False.
    If _Entry.Equals(Cmd) Then
     _RetVal = True
     Exit For
    End If
   Next
  Catch ex As Exception
   _RetVal = False
  End Try

  Return _RetVal
 End Function

 End Class
End Namespace
