' Holds one API command (name, session ID, user ID, client software and version) plus a list of
' parameters, and converts it to and from a flat JSON object with short keys. Parameters are not
' kept as TmxDallavelParameter instances. Each one is serialized and reparsed into a KsJsnObject
' inside a KsJsnArray, so every read through the indexers or lookup methods rebuilds a new
' parameter object from the stored JSON. Changes to a returned parameter reach the list only when
' it is assigned back through an indexer setter. Most methods report problems as False or Nothing
' instead of throwing.
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON

Namespace JSON.Api
Public Class TmxDallavelCommand
    Implements ObleZa.Common.Json.IKsJsnItem, ObleZa.Common.Json.IKsJsnConvert

    ''' <summary>
    ''' Key names of the command object; reading and writing share these constants, so text produced
    ''' by ToJsonText can be read back by FromJsonText.
    ''' </summary>
    Private Const cNmeCmmnd As String = "Cmd"
    Private Const cNmeSesID As String = "SID"
    Private Const cNmeUsrID As String = "UID"
    Private Const cNmeCltSw As String = "CltSw"
    Private Const cNmeCltVs As String = "CltVers"
    Private Const cNmeParms As String = "Params"

#Region "Properties"
#Region "Public Properties"

#Region "IKsJsnItem"
    Private _Intent As Integer = 4
    ''' <summary>
    ''' Negative values clamp to 0, and _TotIntent is recomputed as Level times Intent; for example,
    ''' Level 3 and Intent 4 give 12.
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
    Public Property Level As Integer Implements IKsJsnConvert.Level
        Get
            Return _Level
        End Get
        Set(value As Integer)
            ' Same clamping as Intent; either setter keeps _TotIntent in step with the other
            ' value.
            If value < 0 Then value = 0
            _Level = value
            _TotIntent = _Level * _Intent
        End Set
    End Property
#End Region

    Private _TotIntent As Integer = 0


    Private _Cmd As String = String.Empty
    Public Property Command() As String
        Get
            Return _Cmd
        End Get
        Set(xVal As String)
            ' Nothing becomes an empty string before Trim; for example, " LOGIN " is stored as
            ' "LOGIN".
            _Cmd = (String.Empty & xVal).Trim
        End Set
    End Property

    Private _SID As String = String.Empty
    Public Property SessionID() As String
        Get
            Return _SID
        End Get
        Set(xVal As String)
            _SID = (String.Empty & xVal).Trim
        End Set
    End Property

    Private _UID As Int32 = 0
    Public Property UserId() As Int32
        Get
            Return _UID
        End Get
        Set(xVal As Int32)
            _UID = xVal
        End Set
    End Property

    Private _CltSw As String = String.Empty
    Public Property ClientSoftware() As String
        Get
            ' An empty value reads as the literal "not set". SetJsnObjFromItemData reads through
            ' this getter, so an unset client software is written to JSON as "not set", and
            ' reading that back stores it as a real value.
            If String.IsNullOrEmpty(_CltSw) Then Return "not set" Else Return _CltSw
        End Get
        Set(xVal As String)
            _CltSw = (String.Empty & xVal).Trim
        End Set
    End Property

    Private _CltVers As String = String.Empty
    Public Property ClientSwVersion() As String
        Get
            ' Same substitution as ClientSoftware, with the same round-trip effect on the
            ' "CltVers" key.
            If String.IsNullOrEmpty(_CltVers) Then Return "not set" Else Return _CltVers
        End Get
        Set(xVal As String)
            _CltVers = (String.Empty & xVal).Trim
        End Set
    End Property

    Private _Params As KsJsnArray = New KsJsnArray
    ''' <summary>
    ''' The setter replaces Nothing with an empty array, so _Params is never Nothing; ParameterCount
    ''' and the list methods rely on this.
    ''' </summary>
    Private Property Params() As KsJsnArray
        Get
            Return _Params
        End Get
        Set(xVal As KsJsnArray)
            _Params = xVal
            If _Params Is Nothing Then
                _Params = New KsJsnArray
            End If
        End Set
    End Property

    Public ReadOnly Property ParameterCount As Int32
        Get
            Return _Params.ItemCount
        End Get
    End Property

#End Region
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The parameter is serialized compactly and reparsed, so the list stores its own JSON copy and
    ''' later changes to Item are not seen. No name check is made here before adding, and name
    ''' lookups return the first match.
    ''' </summary>
    Public Function AddParameter(Item As TmxDallavelParameter) As Boolean

        Try
            Dim xTxt As String = String.Empty
            Dim xOK As Boolean = Item.ToJsonText(xTxt, False)
            If xOK Then
                Dim xIt As KsJsnObject = New KsJsnObject
                xOK = xIt.FromJson(xTxt)
                If xOK Then
                    _Params.Add(xIt)
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Matching uses the compact JSON text of Item; the result is False if Item cannot be
    ''' serialized, and otherwise whatever RemoveJsonText reports.
    ''' </summary>
    Public Function RemoveParameter(Item As TmxDallavelParameter) As Boolean

        Try
            RemoveParameter = False
            Dim xTxt As String = String.Empty
            If Item.ToJsonText(xTxt, False) Then RemoveParameter = _Params.RemoveJsonText(xTxt)
        Catch ex As Exception
            RemoveParameter = False
        End Try

    End Function

    ''' <summary>
    ''' Returns the array's own result for the index; any exception becomes False.
    ''' </summary>
    Public Function RemoveParameter(Index As Int32) As Boolean

        Try
            RemoveParameter = True
            RemoveParameter = _Params.Remove(Index)
        Catch ex As Exception
            RemoveParameter = False
        End Try

    End Function

    ''' <summary>
    ''' Each call builds a new parameter from the JSON stored at Index, so editing the result does
    ''' not change the list. Any conversion failure or exception, for example from a bad index,
    ''' gives Nothing.
    ''' </summary>
    Default Public Property Parameter(Index As Int32) As TmxDallavelParameter
        Get

            Try

                Dim xItem As New TmxDallavelParameter
                Dim xTxt As String = String.Empty

                If _Params.Item(Index).ToJson(xTxt, False) Then
                    If xItem.FromJsonText(xTxt) Then
                        Return xItem
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If


            Catch ex As Exception
                Return Nothing
            End Try

        End Get
        Set(value As TmxDallavelParameter)

            Try
                ' Nothing is ignored. Otherwise the stored object at Index is overwritten from the
                ' value's JSON, and exceptions are swallowed, so a bad index silently changes
                ' nothing.
                If value Is Nothing Then Exit Property
                Dim xTxt As String = String.Empty
                If value.ToJsonText(xTxt, False) Then
                    _Params.Item(Index).FromJson(xTxt)
                End If
            Catch ex As Exception
            End Try

        End Set
    End Property

    ''' <summary>
    ''' The match is exact and case-sensitive on Name, and the first match wins. The name is
    ''' compared even when decoding that entry returned False, and Nothing is returned when no entry
    ''' matches.
    ''' </summary>
    Default Public Property Parameter(ParamName As String) As TmxDallavelParameter
        Get

            Try

                Dim xFoundParam As TmxDallavelParameter = Nothing
                Dim xItem As TmxDallavelParameter = Nothing
                Dim xTxt As String = String.Empty

                For iz As Int32 = 0 To _Params.ItemCount - 1
                    Dim xPItem As New TmxDallavelParameter
                    xPItem.SetItemDataFromJsnObj(_Params.Item(iz))
                    If xPItem.Name = ParamName Then
                        xItem = xPItem
                        Exit For
                    End If
                Next

                Return xItem
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
        Set(value As TmxDallavelParameter)

            Try
                ' The target is found by value.Name, not by ParamName. Only an entry that decodes
                ' successfully is overwritten, and if no entry has that name nothing is added.
                If value Is Nothing Then Exit Property

                Dim xTxt As String = String.Empty

                If value.ToJsonText(xTxt, False) Then

                    Dim xItem As TmxDallavelParameter = Nothing

                    For iz As Int32 = 0 To _Params.ItemCount - 1
                        Dim xOK As Boolean

                        Dim xPItem As New TmxDallavelParameter
                        xOK = xPItem.SetItemDataFromJsnObj(_Params.Item(iz))
                        If xOK Then
                            If xPItem.Name = value.Name Then
                                _Params.Item(iz).FromJson(xTxt)
                                Exit For
                            End If
                        End If


                    Next


                End If
            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Empties the list; exceptions are swallowed.
    ''' </summary>
    Public Sub ClearParameter()

        Try
            _Params.Clear()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Goes through the Int32 indexer, so each entry is fully decoded before its name is compared,
    ''' and entries that fail to decode are skipped. The case-insensitive mode lowercases both
    ''' sides, so "UserName" matches "username". In that mode a Nothing ParamName throws in ToLower,
    ''' and the Catch returns Nothing.
    ''' </summary>
    Public Function GetParameterByName(ParamName As String, CaseSensitive As Boolean) As TmxDallavelParameter

        Try
            Dim xFoundParam As TmxDallavelParameter = Nothing
            Dim xItem As TmxDallavelParameter = Nothing

            For iz As Int32 = 0 To _Params.ItemCount - 1

                xItem = Me.Parameter(iz)
                If xItem IsNot Nothing Then
                    If CaseSensitive = True Then
                        If xItem.Name = ParamName Then
                            xFoundParam = xItem
                            Exit For
                        End If
                    Else
                        If xItem.Name.ToLower = ParamName.ToLower Then
                            xFoundParam = xItem
                            Exit For
                        End If
                    End If
                End If

            Next

            Return xFoundParam

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses the same matching as GetParameterByName but returns True at the first hit; it returns
    ''' False when nothing matches or on an exception.
    ''' </summary>
    Public Function HasParameter(ParamName As String, CaseSensitive As Boolean) As Boolean

        Try

            Dim xFoundParam As Boolean = False
            Dim xItem As TmxDallavelParameter = Nothing

            For iz As Int32 = 0 To _Params.ItemCount - 1

                xItem = Me.Parameter(iz)
                If xItem IsNot Nothing Then
                    If CaseSensitive = True Then
                        If xItem.Name = ParamName Then
                            Return True
                        End If
                    Else
                        If xItem.Name.ToLower = ParamName.ToLower Then
                            Return True
                        End If
                    End If
                End If

            Next

            Return xFoundParam

        Catch ex As Exception
            Return False
        End Try

    End Function

#Region "IKsJsnConvert"
    ''' <summary>
    ''' Malformed text fails in the parse step and returns False before any property is set.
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

            ' Implicit narrowing conversion; an argument that is not a KsJsnObject raises an
            ' exception, which the Catch turns into False.
            Dim xItem As KsJsnObject = JsnObj
            Dim xObjConv As New TmxJsonObjHandler
            Dim xOK As New FlgBoolean(True)

            xOK.TriggerTrue = False

            ' Properties are passed as targets, so values land through the setters only if the
            ' handler parameters are ByRef; in that case strings are trimmed and a Nothing array
            ' becomes an empty one. Each result is assigned into xOK, and its final BoolVal is
            ' returned.
            xOK.BoolVal = xObjConv.GetValOfObjString(xItem, cNmeCmmnd, Command)
            xOK.BoolVal = xObjConv.GetValOfObjString(xItem, cNmeSesID, SessionID)
            xOK.BoolVal = xObjConv.GetValOfObjInt32(xItem, cNmeUsrID, UserId)
            xOK.BoolVal = xObjConv.GetValOfObjString(xItem, cNmeCltSw, ClientSoftware)
            xOK.BoolVal = xObjConv.GetValOfObjString(xItem, cNmeCltVs, ClientSwVersion)
            xOK.BoolVal = xObjConv.GetValOfObjJsArray(xItem, cNmeParms, Params)

            Return xOK.BoolVal

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData

        Try

            SetJsnObjFromItemData = True

            Dim xItem As New KsJsnObject
            Dim xObjConv As New TmxJsonObjHandler
            Dim xOK As New FlgBoolean(True)

            xOK.TriggerTrue = False

            ' Values come through the getters, so ClientSoftware and ClientSwVersion write "not
            ' set" when empty, and the parameter array is written exactly as stored.
            xOK.BoolVal = xObjConv.SetValOfObjString(xItem, cNmeCmmnd, Command)
            xOK.BoolVal = xObjConv.SetValOfObjString(xItem, cNmeSesID, SessionID)
            xOK.BoolVal = xObjConv.SetValOfObjInt32(xItem, cNmeUsrID, UserId)
            xOK.BoolVal = xObjConv.SetValOfObjString(xItem, cNmeCltSw, ClientSoftware)
            xOK.BoolVal = xObjConv.SetValOfObjString(xItem, cNmeCltVs, ClientSwVersion)
            xOK.BoolVal = xObjConv.SetValOfObjJsArray(xItem, cNmeParms, Params)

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
    ''' WithFormat is True; on an exception JsnText is reset to empty.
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
