' Keeps a list of taxi brief entries as a JSON array and converts the whole list to and from an
' envelope {"cmd": cCommand, "items": [...]}. Entries live only as KsJsnObject values in _Value.
' Typed TmxJsStTaxiBriefItem objects become entries, and entries become items again, by writing
' compact JSON text and parsing it on the other side. AddItem, RemoveItem, Item and Clear edit the
' array directly. FromJsonText and ToJsonText load or emit the whole array through
' SetItemDataFromJsnObj and SetJsnObjFromItemData. Failures come back as False or Nothing, or are
' swallowed in Item's setter and in Clear.
#Region "Imports"


Imports ObleZa.Common.Json

#End Region

Namespace JSON.Milavio
    Public Class TmxJsStTaxiBrief
        Implements IKsJsnItem

        Public Const cCommand As String = "TaxiStatusBrief"

        Private _Value As New KsJsnArray

#Region "Private properties for JSON-conversation"

        ''' <summary>
        ''' Used only by the two conversion methods. Because the setter replaces Nothing with an
        ''' empty array, _Value is never Nothing for ItemCount and the editing members.
        ''' </summary>
        Private Property Items() As KsJsnArray
            Get
                Return _Value
            End Get
            Set(ByVal value As KsJsnArray)
                _Value = value
                If _Value Is Nothing Then _Value = New KsJsnArray
            End Set
        End Property

#End Region

#Region "Methodes"

        ''' <summary>
        ''' Reflects AddItem, RemoveItem and Clear, and any array loaded by FromJsonText.
        ''' </summary>
        Public ReadOnly Property ItemCount As Integer
            Get
                Return _Value.ItemCount
            End Get
        End Property

        ''' <summary>
        ''' Appends a copy of Item: it is written to text and parsed into a new KsJsnObject, so
        ''' later changes to Item don't reach the list. A Nothing Item throws and is caught as
        ''' False.
        ''' </summary>
        Public Function AddItem(Item As TmxJsStTaxiBriefItem) As Boolean
            Dim ItemJsnStr As String
            Dim ItemJsnObj As KsJsnObject
            Try
                ItemJsnStr = String.Empty

                If Item.ToJsonText(ItemJsnStr, False) Then
                    ItemJsnObj = New KsJsnObject()
                    If ItemJsnObj.FromJson(ItemJsnStr) Then
                        _Value.Add(ItemJsnObj)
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
        ''' Removes by JSON text rather than by reference. The item's text is parsed and written
        ''' again with KsJsnObject.ToJson. That way the text handed to RemoveJsonText comes from the
        ''' same serializer as the stored entries, not from the item's own ToJsonText.
        ''' </summary>
        Public Function RemoveItem(Item As TmxJsStTaxiBriefItem) As Boolean
            Dim ItemJsnStr As String = String.Empty
            Dim ItemJsnObj As New KsJsnObject()
            Try
                RemoveItem = True
                If Not Item.ToJsonText(ItemJsnStr, False) OrElse Not ItemJsnObj.FromJson(ItemJsnStr) Then Return False
                ItemJsnStr = String.Empty
                If Not ItemJsnObj.ToJson(ItemJsnStr, False) Then Return False
                Return _Value.RemoveJsonText(ItemJsnStr)
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns what KsJsnArray.Remove reports for Index; any exception it throws yields False.
        ''' </summary>
        Public Function RemoveItem(Index As Integer) As Boolean
            Try
                RemoveItem = True
                RemoveItem = _Value.Remove(Index)
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' The getter returns a new item parsed from the stored entry's text, so changing it leaves
        ''' the list alone until it is written back through the setter. It returns Nothing if the
        ''' conversion fails or the lookup throws.
        ''' </summary>
        Public Property Item(Index As Integer) As TmxJsStTaxiBriefItem
            Get
                Try

                    Dim retVal As TmxJsStTaxiBriefItem = New TmxJsStTaxiBriefItem
                    Dim ItemJsnStr As String = String.Empty

                    If _Value.Item(Index).ToJson(ItemJsnStr, False) Then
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
            End Get
            Set(ByVal value As TmxJsStTaxiBriefItem)
                ' A Nothing value is ignored. Otherwise the existing entry at Index is refilled
                ' from the value's text. The setter never calls Add, so it cannot append, and a
                ' failed parse or an exception gives the caller no sign.
                Try

                    If value Is Nothing Then Exit Property

                    Dim ItemJsnStr As String

                    ItemJsnStr = String.Empty

                    If value.ToJsonText(ItemJsnStr, False) Then
                        _Value.Item(Index).FromJson(ItemJsnStr)
                    End If

                Catch ex As Exception

                End Try
            End Set
        End Property
        ''' <summary>
        ''' Empties the array; any exception is swallowed.
        ''' </summary>
        Public Sub Clear()
            Try
                _Value.Clear()
            Catch ex As Exception

            End Try
        End Sub

#End Region

#Region "Methods for JSON-conversation"

#Region "Methods with json string"
        ''' <summary>
        ''' If the text parses but has the wrong or missing "cmd", the list is left as it was.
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
        ''' Loads "items" only when "cmd" equals cCommand; an envelope with
        ''' "cmd":"TaxiStatusDetailed" returns False and Items is untouched. JsnObj must be a
        ''' KsJsnObject, because another IKsJsnConvert fails the narrowing assignment and is caught
        ''' as False.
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
                        Return JsonHlpr.GetValOfObjJsArray(TheObj, "items", Items)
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
        ''' Writes a fresh envelope with cCommand and the current array. JsnObj gets it only if the
        ''' flag is True after both writes, and is Nothing otherwise.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean _
            Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                SetJsnObjFromItemData = True

                Dim TheObj As KsJsnObject = New KsJsnObject
                Dim JsonHlpr As Weltenor.Common.JSON.TmxJsonObjHandler = New Weltenor.Common.JSON.TmxJsonObjHandler

                ' Both helper results go into this flag, and the method returns its final BoolVal.
                ' Whether a False from the first write survives the second depends on FlgBoolean
                ' with TriggerTrue off.
                Dim CmdSucceeded As New FlgBoolean(True)
                CmdSucceeded.TriggerTrue = False

                CmdSucceeded.BoolVal = JsonHlpr.SetValOfObjString(TheObj, "cmd", cCommand)
                CmdSucceeded.BoolVal = JsonHlpr.SetValOfObjJsArray(TheObj, "items", Items)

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
        ''' WithFormat is passed through to the serializer. JsnText is cleared only on a caught
        ''' exception, not when building the envelope returns False.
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
