' TmxJsStTaxiShifts and TmxJsStDriverShifts store shift items as JSON objects in a KsJsnArray and
' differ only in the "cmd" value they write and require. Items go in and come out as
' TmxJsStTaxiShiftItem instances, converted through their JSON text. Adding serializes the item
' and parses it into a new KsJsnObject, and reading parses a stored object's text into a new item.
' Serialization puts the array under "items" beside "cmd", and parsing replaces the whole array
' from that field. Apart from ItemCount, members catch their own exceptions and report failure as
' False or Nothing.
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON

Namespace JSON.Milavio
	Public Class TmxJsStTaxiShifts
		Implements IKsJsnItem

		Public Const cCommand As String = "TaximeterShifts"

		''' <summary>
		''' Never Nothing: it starts as an empty array and the Items setter replaces Nothing with a
		''' new one, so the other members use it without a check.
		''' </summary>
		Private _Value As New KsJsnArray
		''' <summary>
		''' SetItemDataFromJsnObj passes this property as the handler's output argument, and VB
		''' writes the result back through this setter, so the Nothing guard applies there.
		''' </summary>
		Private Property Items As KsJsnArray
			Get
				Return _Value
			End Get
			Set(value As KsJsnArray)
				_Value = value
				If _Value Is Nothing Then _Value = New KsJsnArray
			End Set
		End Property
		Public ReadOnly Property ItemCount As Integer
			Get
				Return _Value.ItemCount
			End Get
		End Property

		''' <summary>
		''' Stores a separately parsed object, so later changes to the passed item don't reach the
		''' collection. A Nothing item throws on ToJsonText, and the method returns False.
		''' </summary>
		Public Function AddItem(ByVal Item As TmxJsStTaxiShiftItem) As Boolean
			Try
				Dim CmItemJsnTxt As String = String.Empty
				If Item.ToJsonText(CmItemJsnTxt, False) Then
					Dim CmItemJsnObj As New KsJsnObject
					If CmItemJsnObj.FromJson(CmItemJsnTxt) Then
						_Value.Add(CmItemJsnObj)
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
		Public Function RemoveItem(ByVal Item As TmxJsStTaxiShiftItem) As Boolean
			Try
				Dim CmItemJsnTxt As String = String.Empty
				If Not Item.ToJsonText(CmItemJsnTxt, False) Then Return False
				Dim CmItemJsnObj As New KsJsnObject
				If Not CmItemJsnObj.FromJson(CmItemJsnTxt) Then Return False
				' The item's text passes through a KsJsnObject, like the stored entries, before
				' its compact form goes to RemoveJsonText for matching.
				If Not CmItemJsnObj.ToJson(CmItemJsnTxt, False) Then Return False
				Return _Value.RemoveJsonText(CmItemJsnTxt)
			Catch ex As Exception
				Return False
			End Try
		End Function
		Public Function RemoveItem(ByVal Index As Integer) As Boolean
			Try
				Return _Value.Remove(Index)
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Each read builds a new item from the stored object's text, so edits to it take effect
		''' only when assigned back through the setter. An index out of range gives Nothing.
		''' </summary>
		Default Public Property Item(ByVal Index As Integer) As TmxJsStTaxiShiftItem
			Get
				Try
					Dim tmpItem As New TmxJsStTaxiShiftItem
					Dim tmpItmJsnTxt As String = String.Empty
					If _Value.Item(Index).ToJson(tmpItmJsnTxt, False) Then
						If tmpItem.FromJsonText(tmpItmJsnTxt) Then
							Return tmpItem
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
			Set(value As TmxJsStTaxiShiftItem)
				Try
					If value Is Nothing Then
						Return
					End If
					Dim tmpItmJsnTxt As String = String.Empty
					If value.ToJsonText(tmpItmJsnTxt, False) Then
						' Reloads the existing array entry from the value's text instead of
						' replacing it. A Nothing value or failed serialization leaves the entry
						' unchanged.
						_Value.Item(Index).FromJson(tmpItmJsnTxt)
					End If
				Catch ex As Exception
				End Try
			End Set
		End Property
		Public Sub Clear()
			Try
				_Value.Clear()
			Catch ex As Exception
			End Try
		End Sub

		Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
			Try
				Dim tmpJsnObj As New KsJsnObject
				If tmpJsnObj.FromJson(JsnText) Then
					Return SetItemDataFromJsnObj(tmpJsnObj)
				Else
					Return False
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function
		Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
			Try
				Dim tmpJsnObj As KsJsnObject = DirectCast(JsnObj, KsJsnObject)
				Dim tmInbObjHandler As New TmxJsonObjHandler
				Dim tmpCmd As String = String.Empty
				' A missing "cmd" and a different command both return False before the items are
				' touched.
				If tmInbObjHandler.GetValOfObjString(tmpJsnObj, "cmd", tmpCmd) Then
					If Not tmpCmd = cCommand Then Return False
					' The array is taken as given; its elements are first converted to
					' TmxJsStTaxiShiftItem when read through Item.
					Return tmInbObjHandler.GetValOfObjJsArray(tmpJsnObj, "items", Items)
				Else
					Return False
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
			Try
				Dim tmpJsnObj As New KsJsnObject
				Dim tmInbObjHandler As New TmxJsonObjHandler
				Dim DtaFlg As New FlgBoolean(True) : DtaFlg.TriggerTrue = False

				DtaFlg.BoolVal = tmInbObjHandler.SetValOfObjString(tmpJsnObj, "cmd", cCommand)
				' Writes the same "cmd" and "items" fields that SetItemDataFromJsnObj reads, so
				' ToJsonText output has the shape FromJsonText expects.
				DtaFlg.BoolVal = tmInbObjHandler.SetValOfObjJsArray(tmpJsnObj, "items", Items)

				If DtaFlg.BoolVal Then
					JsnObj = tmpJsnObj
				Else
					JsnObj = Nothing
				End If

				' On failure JsnObj is Nothing, so callers such as ToJsonText check the result
				' before using it.
				Return DtaFlg.BoolVal
			Catch ex As Exception
				JsnObj = Nothing
				Return False
			End Try
		End Function
		Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
			Try
				Dim tmpJsnConv As IKsJsnConvert = Nothing
				If SetJsnObjFromItemData(tmpJsnConv) Then
					Return tmpJsnConv.ToJson(JsnText, WithFormat)
				Else
					Return False
				End If
			Catch ex As Exception
				JsnText = String.Empty
				Return False
			End Try
		End Function

	End Class

	''' <summary>
	''' Same storage and conversion as TmxJsStTaxiShifts, also with TmxJsStTaxiShiftItem entries;
	''' only the command differs, so each class's reader rejects the other's output.
	''' </summary>
	Public Class TmxJsStDriverShifts
		Implements IKsJsnItem

		Public Const cCommand As String = "TaximeterDriverShifts"

		Private _Value As New KsJsnArray
		Private Property Items As KsJsnArray
			Get
				Return _Value
			End Get
			Set(value As KsJsnArray)
				_Value = value
				If _Value Is Nothing Then _Value = New KsJsnArray
			End Set
		End Property
		Public ReadOnly Property ItemCount As Integer
			Get
				Return _Value.ItemCount
			End Get
		End Property

		''' <summary>
		''' As in TmxJsStTaxiShifts, the stored object is a separate parse of the item's text, not
		''' the item itself.
		''' </summary>
		Public Function AddItem(ByVal Item As TmxJsStTaxiShiftItem) As Boolean
			Try
				Dim CmItemJsnTxt As String = String.Empty
				If Item.ToJsonText(CmItemJsnTxt, False) Then
					Dim CmItemJsnObj As New KsJsnObject
					If CmItemJsnObj.FromJson(CmItemJsnTxt) Then
						_Value.Add(CmItemJsnObj)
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
		Public Function RemoveItem(ByVal Item As TmxJsStTaxiShiftItem) As Boolean
			Try
				Dim CmItemJsnTxt As String = String.Empty
				If Not Item.ToJsonText(CmItemJsnTxt, False) Then Return False
				Dim CmItemJsnObj As New KsJsnObject
				If Not CmItemJsnObj.FromJson(CmItemJsnTxt) Then Return False
				If Not CmItemJsnObj.ToJson(CmItemJsnTxt, False) Then Return False
				Return _Value.RemoveJsonText(CmItemJsnTxt)
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Passes on KsJsnArray.Remove's result for the index, and an exception becomes False.
		''' </summary>
		Public Function RemoveItem(ByVal Index As Integer) As Boolean
			Try
				Return _Value.Remove(Index)
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Every read returns a new item, so changes must be assigned back to be stored.
		''' </summary>
		Default Public Property Item(ByVal Index As Integer) As TmxJsStTaxiShiftItem
			Get
				Try
					Dim tmpItem As New TmxJsStTaxiShiftItem
					Dim tmpItmJsnTxt As String = String.Empty
					If _Value.Item(Index).ToJson(tmpItmJsnTxt, False) Then
						If tmpItem.FromJsonText(tmpItmJsnTxt) Then
							Return tmpItem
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
			Set(value As TmxJsStTaxiShiftItem)
				Try
					If value Is Nothing Then
						Return
					End If
					Dim tmpItmJsnTxt As String = String.Empty
					If value.ToJsonText(tmpItmJsnTxt, False) Then
						_Value.Item(Index).FromJson(tmpItmJsnTxt)
					End If
				Catch ex As Exception
				End Try
			End Set
		End Property
		''' <summary>
		''' Empties only the stored array; a following ToJsonText writes "items" from the empty
		''' array.
		''' </summary>
		Public Sub Clear()
			Try
				_Value.Clear()
			Catch ex As Exception
			End Try
		End Sub

		Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
			Try
				Dim tmpJsnObj As New KsJsnObject
				If tmpJsnObj.FromJson(JsnText) Then
					Return SetItemDataFromJsnObj(tmpJsnObj)
				Else
					Return False
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function
		Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
			Try
				Dim tmpJsnObj As KsJsnObject = DirectCast(JsnObj, KsJsnObject)
				Dim tmInbObjHandler As New TmxJsonObjHandler
				Dim tmpCmd As String = String.Empty
				If tmInbObjHandler.GetValOfObjString(tmpJsnObj, "cmd", tmpCmd) Then
					' A "TaximeterShifts" document fails this check, so taxi-shift data is not
					' loaded here.
					If Not tmpCmd = cCommand Then Return False
					Return tmInbObjHandler.GetValOfObjJsArray(tmpJsnObj, "items", Items)
				Else
					Return False
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
			Try
				Dim tmpJsnObj As New KsJsnObject
				Dim tmInbObjHandler As New TmxJsonObjHandler
				Dim DtaFlg As New FlgBoolean(True) : DtaFlg.TriggerTrue = False

				DtaFlg.BoolVal = tmInbObjHandler.SetValOfObjString(tmpJsnObj, "cmd", cCommand)
				DtaFlg.BoolVal = tmInbObjHandler.SetValOfObjJsArray(tmpJsnObj, "items", Items)

				If DtaFlg.BoolVal Then
					JsnObj = tmpJsnObj
				Else
					JsnObj = Nothing
				End If

				Return DtaFlg.BoolVal
			Catch ex As Exception
				JsnObj = Nothing
				Return False
			End Try
		End Function
		''' <summary>
		''' Serializes the object from SetJsnObjFromItemData; on an exception JsnText is cleared,
		''' and on a plain failure it keeps its prior value.
		''' </summary>
		Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
			Try
				Dim tmpJsnConv As IKsJsnConvert = Nothing
				If SetJsnObjFromItemData(tmpJsnConv) Then
					Return tmpJsnConv.ToJson(JsnText, WithFormat)
				Else
					Return False
				End If
			Catch ex As Exception
				JsnText = String.Empty
				Return False
			End Try
		End Function

	End Class

End Namespace
