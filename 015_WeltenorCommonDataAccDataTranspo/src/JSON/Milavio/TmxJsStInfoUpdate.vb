' Wraps a stats payload in a JSON envelope of the form {"cmd": cCommand, "stat": {...}} and
' converts it to and from text. The payload is held only as a raw KsJsnObject in _Value.
' GetStatInstance and SetStatInstance move it to and from a typed TmxJsStStats by writing one side
' to compact JSON text and parsing that into the other. FromJsonText goes through
' SetItemDataFromJsnObj, and ToJsonText goes through SetJsnObjFromItemData. Each method catches
' exceptions and reports failure as False or Nothing.
#Region "Imports"


Imports ObleZa.Common.Json

#End Region

Namespace JSON.Milavio
    Public Class TmxJsStInfoUpdate
        Implements IKsJsnItem

        Public Const cCommand As String = "TaxiStatusBrief"

        Private _Stats As New TmxJsStStats
        Private _Value As New KsJsnObject

#Region "Private properties for JSON-conversation"

        ''' <summary>
        ''' Returns the stored payload object itself rather than a copy. The setter swaps Nothing
        ''' for an empty object, so _Value stays usable by the other members.
        ''' </summary>
        Public Property Stats() As KsJsnObject
            Get
                Return _Value
            End Get
            Set(ByVal value As KsJsnObject)
                _Value = value
                If _Value Is Nothing Then _Value = New KsJsnObject
            End Set
        End Property

#End Region

#Region "Methodes"

        ''' <summary>
        ''' Builds a fresh TmxJsStStats by serializing _Value to unformatted text and parsing it
        ''' into the new instance, so edits to the result don't reach _Value. Returns Nothing if
        ''' either step fails or throws.
        ''' </summary>
        Public Function GetStatInstance() As TmxJsStStats
            Try

                Dim retVal As TmxJsStStats = New TmxJsStStats
                Dim ItemJsnStr As String = String.Empty

                If _Value.ToJson(ItemJsnStr, False) Then
                    If retVal.FromJsonText(ItemJsnStr) Then
                        Return retVal
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Refills the payload by parsing Stat's text into _Value. A Nothing Stat throws inside the
        ''' Try and yields False.
        ''' </summary>
        Public Function SetStatInstance(Stat As TmxJsStStats) As Boolean
            Try
                SetStatInstance = True

                Dim ItemJsnStr = String.Empty

                If Stat.ToJsonText(ItemJsnStr, False) Then
                    Return _Value.FromJson(ItemJsnStr)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region "Methods for JSON-conversation"

#Region "Methods with json string"
        ''' <summary>
        ''' Parsing into a scratch object first rejects malformed text before the command check
        ''' runs.
        ''' </summary>
        Public Function FromJsonText(JsnText As String) As Boolean _
            Implements IKsJsnItem.FromJsonText
            Try
                Dim JsnObj As KsJsnObject = New KsJsnObject

                If JsnObj.FromJson(JsnText) Then
                    Return SetItemDataFromJsnObj(JsnObj)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region "Methods with json object"
        ''' <summary>
        ''' Loads "stat" only from an envelope whose "cmd" equals cCommand; an object with
        ''' "cmd":"TaxiStatusDetailed" returns False before "stat" is read. JsnObj must be a
        ''' KsJsnObject, because any other IKsJsnConvert fails the narrowing assignment and is
        ''' caught as False.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean _
            Implements IKsJsnItem.SetItemDataFromJsnObj
            Dim JsonHlpr As Weltenor.Common.JSON.TmxJsonObjHandler
            Dim TheObj As KsJsnObject
            Dim CmdStr As String
            Try
                TheObj = JsnObj
                JsonHlpr = New Weltenor.Common.JSON.TmxJsonObjHandler
                CmdStr = String.Empty

                'First determinate if this JSON-object holds the right item
                If JsonHlpr.GetValOfObjString(TheObj, "cmd", CmdStr) Then
                    If CmdStr = cCommand Then

                        Return JsonHlpr.GetValOfObjJsObject(TheObj, "stat", Stats)
                    Else
                        Return False ' JsonObj hold not the right content
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds a new envelope holding cCommand and the payload. JsnObj receives it only if the
        ''' flag's final BoolVal is True; otherwise JsnObj is Nothing. How the second write to the
        ''' flag combines with the first is up to FlgBoolean with TriggerTrue off.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean _
            Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                SetJsnObjFromItemData = True

                Dim TheObj As KsJsnObject = New KsJsnObject
                Dim JsonHlpr As Weltenor.Common.JSON.TmxJsonObjHandler = New Weltenor.Common.JSON.TmxJsonObjHandler

                Dim CmdSucceeded As New FlgBoolean(True)
                CmdSucceeded.TriggerTrue = False

                CmdSucceeded.BoolVal = JsonHlpr.SetValOfObjString(TheObj, "cmd", cCommand)
                CmdSucceeded.BoolVal = JsonHlpr.SetValOfObjJsObject(TheObj, "stat", Stats)


                If CmdSucceeded.BoolVal Then
                    JsnObj = TheObj
                Else
                    JsnObj = Nothing
                End If

                Return CmdSucceeded.BoolVal
            Catch ex As Exception
                JsnObj = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Any text produced carries the cmd/stat envelope, and WithFormat is passed straight
        ''' through. JsnText is cleared only when an exception is caught.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean _
            Implements IKsJsnItem.ToJsonText
            Try

                Dim JsnObj As IKsJsnConvert = Nothing

                If SetJsnObjFromItemData(JsnObj) Then
                    Return JsnObj.ToJson(JsnText, WithFormat)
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

    End Class
End Namespace
