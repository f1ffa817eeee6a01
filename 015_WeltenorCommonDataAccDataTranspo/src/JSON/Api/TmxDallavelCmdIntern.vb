' Wraps a TmxDallavelCommand with a remote server name and a remote program name, so that the
' three travel as one JSON object. Writing builds a KsJsnObject with the two strings under
' "RemSvr" and "RemPrg". The command is serialized to text, reparsed and nested as an object under
' "Cmd". Reading reverses this: it pulls out the "Cmd" object, turns it back into text and hands
' it to the command's own FromJsonText. All conversion methods report failure as False instead of
' throwing.
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON

Namespace JSON.Api

Public Class TmxDallavelCmdIntern
    Implements ObleZa.Common.Json.IKsJsnItem, ObleZa.Common.Json.IKsJsnConvert

    ''' <summary>
    ''' Key names of the wrapper object; reading and writing use the same constants, so the output
    ''' of SetJsnObjFromItemData can be read back by SetItemDataFromJsnObj.
    ''' </summary>
    Private Const cNmeCmmnd As String = "Cmd"
    Private Const cNmeServer As String = "RemSvr"
    Private Const cNmeSvrPrg As String = "RemPrg"

    Public Sub New()
    End Sub

    Public Sub New(xCommand As TmxDallavelCommand)
        _Cmd = xCommand
    End Sub

    Public Sub New(xCommand As TmxDallavelCommand, xServer As String, xSvrPrg As String)
        _Cmd = xCommand
        Me.RemoteServer = xServer
        Me.RemoteServerProg = xSvrPrg
    End Sub

#Region "Properties"
    Private _Intent As Integer = 4
    ''' <summary>
    ''' Negative values clamp to 0, and the product with Level is recomputed into _TotIntent; for
    ''' example, Level 2 and Intent 4 give 8.
    ''' </summary>
    Public Property Intent As Integer Implements IKsJsnConvert.Intent
        Get
            Return _Intent
        End Get
        Set(value As Integer)
            If value < 0 Then value = 0
            _Intent = value
            _TotIntent = _Level * _Intent
        End Set
    End Property

    Private _Level As Integer = 0
    ''' <summary>
    ''' Same clamping and recomputation as Intent, so _TotIntent always holds Level times Intent.
    ''' </summary>
    Public Property Level As Integer Implements IKsJsnConvert.Level
        Get
            Return _Level
        End Get
        Set(value As Integer)
            If value < 0 Then value = 0
            _Level = value
            _TotIntent = _Level * _Intent
        End Set
    End Property

    Private _TotIntent As Integer = 0


    Private _Cmd As TmxDallavelCommand = Nothing
    Public Property CommandItem() As TmxDallavelCommand
        Get
            Return _Cmd
        End Get
        Set(xVal As TmxDallavelCommand)
            _Cmd = xVal
        End Set
    End Property

    ''' <summary>
    ''' These read-only properties forward to the wrapped command and give an empty string, or 0 for
    ''' UserId, when no command is set. ClientSoftware and ClientSwVersion pass on the command's
    ''' getters, which substitute their own text when empty.
    ''' </summary>
    Public ReadOnly Property Command() As String
        Get

            If _Cmd Is Nothing Then
                Return String.Empty
            Else
                Return _Cmd.Command
            End If

        End Get
    End Property

    Public ReadOnly Property SessionID() As String
        Get

            If _Cmd Is Nothing Then
                Return String.Empty
            Else
                Return _Cmd.SessionID
            End If

        End Get
    End Property

    Public ReadOnly Property UserId() As Int32
        Get

            If _Cmd Is Nothing Then
                Return 0
            Else
                Return _Cmd.UserId
            End If

        End Get
    End Property

    Public ReadOnly Property ClientSoftware() As String
        Get

            If _Cmd Is Nothing Then
                Return String.Empty
            Else
                Return _Cmd.ClientSoftware
            End If

        End Get
    End Property

    Public ReadOnly Property ClientSwVersion() As String
        Get

            If _Cmd Is Nothing Then
                Return String.Empty
            Else
                Return _Cmd.ClientSwVersion
            End If

        End Get
    End Property

    Private _remSvr As String = String.Empty

    Public Property RemoteServer() As String
        Get
            Return _remSvr
        End Get
        Set(xVal As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the field is never Nothing; for example, " host1 " is stored as "host1".
            _remSvr = (String.Empty & xVal).Trim
        End Set
    End Property

    Private _remSvrPrg As String = String.Empty

    Public Property RemoteServerProg() As String
        Get
            Return _remSvrPrg
        End Get
        Set(xVal As String)
            _remSvrPrg = (String.Empty & xVal).Trim
        End Set
    End Property

#End Region

#Region "Public Methods"

#Region "IKsJsnConvert"
    ''' <summary>
    ''' Malformed text fails in the parse step and returns False before any field is touched.
    ''' </summary>
    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText

        Try

            Dim xItem As New KsJsnObject
            Dim xOK As Boolean = xItem.FromJson(JsnText)
            If xOK = True Then
                Return SetItemDataFromJsnObj(xItem)
            Else
                Return False
            End If


        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj

        Try

            SetItemDataFromJsnObj = True

            ' The command is replaced before anything is read, so after a failed read the wrapper
            ' holds a fresh default command instead of the previous one.
            _Cmd = New TmxDallavelCommand

            ' Implicit narrowing conversion; an argument that is not a KsJsnObject raises an
            ' exception, which the Catch turns into False.
            Dim xItem As KsJsnObject = JsnObj
            Dim xObjConv As New TmxJsonObjHandler
            Dim xOK As New FlgBoolean(True)
            Dim xVal As KsJsnObject
            Dim xCmdTxt As String

            xOK.TriggerTrue = False

            ' The property is passed as the target, and VB copies the result back through the
            ' setter only if the handler's parameter is ByRef, which also trims it. Each result is
            ' assigned into xOK, and its final BoolVal is returned.
            xOK.BoolVal = xObjConv.GetValOfObjString(xItem, cNmeServer, RemoteServer)
            xOK.BoolVal = xObjConv.GetValOfObjString(xItem, cNmeSvrPrg, RemoteServerProg)

            xCmdTxt = String.Empty
            xVal = New KsJsnObject

            ' A missing "Cmd" object returns False, although the remote server strings may already
            ' have been updated.
            If Not (xObjConv.GetValOfObjJsObject(xItem, cNmeCmmnd, xVal)) Then
                Return False
            End If

            ' The nested object goes back to compact text so the command can parse it with its own
            ' keys.
            If Not (xVal.ToJson(xCmdTxt, False)) Then
                Return False
            End If

            If Not (_Cmd.FromJsonText(xCmdTxt)) Then
                Return False
            End If

            Return xOK.BoolVal

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData

        Try

            SetJsnObjFromItemData = True

            ' Without a command there is nothing to nest, so False is returned and JsnObj is left
            ' as passed.
            If _Cmd Is Nothing Then
                Return (False)
            End If

            Dim xItem As New KsJsnObject
            Dim xObjConv As New TmxJsonObjHandler
            Dim xOK As New FlgBoolean(True)
            Dim xTxt As String

            xOK.TriggerTrue = False

            xOK.BoolVal = xObjConv.SetValOfObjString(xItem, cNmeServer, RemoteServer)
            xOK.BoolVal = xObjConv.SetValOfObjString(xItem, cNmeSvrPrg, RemoteServerProg)
            xTxt = String.Empty

            ' The command is serialized and reparsed so that it sits under "Cmd" as a nested JSON
            ' object, not as an escaped string.
            If Not (_Cmd.ToJsonText(xTxt, False)) Then
                Return (False)
            End If

            Dim xValObj As New KsJsnObject

            If Not (xValObj.FromJson(xTxt)) Then
                Return (False)
            End If

            xOK.BoolVal = xObjConv.SetValOfObjJsObject(xItem, cNmeCmmnd, xValObj)

            ' JsnObj receives the built object only when xOK ends True; otherwise it becomes
            ' Nothing.
            If xOK.BoolVal = True Then
                JsnObj = xItem
            Else
                JsnObj = Nothing
            End If

            Return xOK.BoolVal

        Catch ex As Exception
            JsnObj = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the object through SetJsnObjFromItemData and lets it render the text, formatted when
    ''' WithFormat is True.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText

        Try

            Dim xListObj As IKsJsnConvert = Nothing

            If SetJsnObjFromItemData(xListObj) Then
                Return xListObj.ToJson(JsnText, WithFormat)
            Else
                Return False
            End If

        Catch ex As Exception
            JsnText = String.Empty
            Return False
        End Try

    End Function


#End Region


#End Region

    Public Function FromJson(JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
        Return Me.FromJsonText(JsnTxt)
    End Function

    ''' <summary>
    ''' Both stream overloads return False without reading or writing the stream.
    ''' </summary>
    Public Function FromJson(Stream As IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
        Return False
    End Function

    Public Function ToJson(ByRef JsnTxt As String, WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
        Return Me.ToJsonText(JsnTxt, WithFormat)
    End Function

    Public Function ToJson(Stream As IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
        Return False
    End Function

End Class
End Namespace
