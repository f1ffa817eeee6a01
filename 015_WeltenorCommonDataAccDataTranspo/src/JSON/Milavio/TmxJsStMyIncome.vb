' Keeps an ordered list of fare and distance pairs and converts it to and from a JSON object whose
' "cmd" is "MyIncome" and whose "fare" and "totalKm" arrays hold the pairs' values index by index.
' FromJsonText parses the text and passes the object to SetItemDataFromJsnObj, which rebuilds
' every pair through Add, so each pair takes the container's current Modus. ToJsonText builds the
' object with SetJsnObjFromItemData and serializes it. Each pair also has a mode and a packed time
' code; neither is written to or read from the JSON.
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON


Namespace JSON.Milavio
	Public Class TmxJsStMyIncome
		Implements IKsJsnItem

		''' <summary>
		''' Mode selects how TimeCode is packed: 0 is year*100000 + day-of-year*100 + hour, 1 is
		''' year*1000 + day-of-year, and 2 is year*1000 + month. Both start at 0 unless Add stamps a
		''' mode.
		''' </summary>
		Public Class TmxJsFareKmPair
			Private _Fare, _Km, _Modus, _TimeCode As Integer

			Public Sub New()
				_Fare = 0
				_Km = 0
			End Sub
			''' <summary>
			''' Assigns through the properties so the negative-to-zero clamp applies; for example
			''' New TmxJsFareKmPair(-5, 12) holds Fare 0 and totalKm 12.
			''' </summary>
			Public Sub New(ByVal xFare As Integer, ByVal xKm As Integer)
				_Fare = 0
				_Km = 0
				Fare = xFare
				totalKm = xKm
			End Sub

			Public Property Fare As Integer
				Get
					Return _Fare
				End Get
				Set(value As Integer)
					If value < 0 Then
						value = 0
					End If
					_Fare = value
				End Set
			End Property
			Public Property totalKm As Integer
				Get
					Return _Km
				End Get
				Set(value As Integer)
					If value < 0 Then
						value = 0
					End If
					_Km = value
				End Set
			End Property
			Public Property Mode As Integer
				Get
					Return _Modus
				End Get
				Set(value As Integer)
					_Modus = value
				End Set
			End Property
			Public Property TimeCode As Integer
				Get
					Return _TimeCode
				End Get
				Set(value As Integer)
					_TimeCode = value
				End Set
			End Property

			''' <summary>
			''' Returns the code one step later in the pair's own layout. It returns -1 for an
			''' unknown Mode or for a code DateTime rejects, such as a TimeCode left at 0, whose
			''' year 0 makes New DateTime throw.
			''' </summary>
			Public Function GetNextTimeCode() As Integer
				Try
					Dim tmpDte As Date
					Dim tmpYear, tmpMonth, tmpDay, tmpHour, uNum As Integer

					uNum = _TimeCode
					tmpYear = 0
					tmpDay = 0
					tmpMonth = 0
					tmpHour = 0

					Select Case _Modus
						Case 0
							tmpYear = uNum \ 100000
							tmpDay = (uNum - tmpYear * 100000) \ 100
							tmpHour = uNum - tmpYear * 100000 - tmpDay * 100

							tmpDte = New DateTime(tmpYear, 1, 1)
							' Day-of-year is 1-based, so one day fewer is added. For Y*100000 +
							' 36523 in a 365-day year Y, the extra hour lands on day 1 hour 0 of
							' Y+1, which gives (Y+1)*100000 + 100.
							tmpDte = tmpDte.AddDays(tmpDay - 1)
							tmpDte = tmpDte.AddHours(tmpHour)
							tmpDte = tmpDte.AddHours(1)

							Return tmpDte.Year * 100000 + DatePart(DateInterval.DayOfYear, tmpDte) * 100 + tmpDte.Hour

						Case 1
							tmpYear = uNum \ 1000
							tmpDay = uNum - tmpYear * 1000

							tmpDte = New DateTime(tmpYear, 1, 1)
							' Adding the 1-based day number to day 1 already moves one day past
							' the coded day; Y*1000 + 365 in a 365-day year gives (Y+1)*1000 + 1.
							tmpDte = tmpDte.AddDays(tmpDay)

							Return tmpDte.Year * 1000 + DatePart(DateInterval.DayOfYear, tmpDte)

						Case 2
							tmpYear = uNum \ 1000
							tmpMonth = uNum - tmpYear * 1000

							tmpDte = New DateTime(tmpYear, 1, 1)
							' Adding the month number to January likewise yields the following
							' month, so Y*1000 + 12 gives (Y+1)*1000 + 1.
							tmpDte = tmpDte.AddMonths(tmpMonth)

							Return tmpDte.Year * 1000 + tmpDte.Month

						Case Else
							Return -1
					End Select



				Catch ex As Exception
					Return -1
				End Try
			End Function
			Public Function GetTimeCodeOfDate(ByVal xDte As DateTime) As Integer
				Return GetTimeCodeOfDate(xDte, _Modus)
			End Function
			''' <summary>
			''' Packs a date with the arithmetic GetNextTimeCode unpacks and drops minutes and
			''' seconds; 15:40 on day 40 of year Y gives Y*100000 + 4015 in mode 0.
			''' </summary>
			Public Shared Function GetTimeCodeOfDate(ByVal xDte As DateTime, ByVal Mode As Integer) As Integer
				Try
					Select Case Mode
						Case 0
							Return xDte.Year * 100000 + DatePart(DateInterval.DayOfYear, xDte) * 100 + xDte.Hour

						Case 1
							Return xDte.Year * 1000 + DatePart(DateInterval.DayOfYear, xDte)

						Case 2
							Return xDte.Year * 1000 + xDte.Month

						Case Else
							Return -1
					End Select

				Catch ex As Exception
					Return -1
				End Try
			End Function

		End Class

		Public Const cCommand As String = "MyIncome"

		Private _Values As New List(Of TmxJsFareKmPair)
		''' <summary>
		''' Copied onto each pair only by Add, so changing it later leaves pairs already in the list
		''' unchanged.
		''' </summary>
		Private _Mode As Integer

		''' <summary>
		''' An out-of-range read gives Nothing and an out-of-range write is ignored. Unlike Add, the
		''' setter keeps the assigned pair's own Mode.
		''' </summary>
		Default Public Property Item(ByVal Index As Integer) As TmxJsFareKmPair
			Get
				Try
					Return _Values.Item(Index)
				Catch ex As Exception
					Return Nothing
				End Try
			End Get
			Set(value As TmxJsFareKmPair)
				Try
					_Values.Item(Index) = value
				Catch ex As Exception
				End Try
			End Set
		End Property
		Public Property Modus As Integer
			Get
				Return _Mode
			End Get
			Set(value As Integer)
				_Mode = value
			End Set
		End Property
		Public ReadOnly Property ItemCount As Integer
			Get
				Return _Values.Count
			End Get
		End Property

		Public Sub Clear()
			_Values.Clear()
		End Sub
		''' <summary>
		''' Changes the passed pair's Mode before storing that same object. A Nothing item throws on
		''' that access, and the method returns False.
		''' </summary>
		Public Function Add(ByVal Item As TmxJsFareKmPair) As Boolean
			Try
				Item.Mode = _Mode
				_Values.Add(Item)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function
		Public Function Remove(ByVal Index As Integer) As Boolean
			Try
				_Values.RemoveAt(Index)

				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' The nested class doesn't override Equals, so only the same pair instance matches.
		''' </summary>
		Public Function Remove(ByVal Item As TmxJsFareKmPair) As Boolean
			Try
				_Values.Remove(Item)

				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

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
				Dim CmTmxJsonCnvVal As New TmxJsonCnvValues

				Dim tmpCmd As String = String.Empty
				If tmInbObjHandler.GetValOfObjString(tmpJsnObj, "cmd", tmpCmd) Then
					If Not tmpCmd = cCommand Then Return False

					Dim tmpFareArr As KsJsnArray = Nothing : Dim tmpKmArr As KsJsnArray = Nothing : Dim tmpModeValue As IKsJsnConvert = Nothing
					If tmInbObjHandler.GetValOfObjJsArray(tmpJsnObj, "fare", tmpFareArr) Then
						If Not tmInbObjHandler.GetValOfObjJsArray(tmpJsnObj, "totalKm", tmpKmArr) Then
							Return False
						End If
					Else
						Return False
					End If

					' Both arrays are checked before the list is cleared, so rejected input keeps
					' the previous pairs. An exception inside the loop leaves only the pairs added
					' so far.
					If Not tmpFareArr.ItemCount = tmpKmArr.ItemCount Then Return False

					_Values.Clear()
					For i As Integer = 0 To tmpKmArr.ItemCount - 1
						' The constructor turns negative values into 0, and Add gives each pair
						' the current Modus.
						Me.Add(New TmxJsFareKmPair(CmTmxJsonCnvVal.GetInt32OfItem(tmpFareArr.Item(i)), CmTmxJsonCnvVal.GetInt32OfItem(tmpKmArr.Item(i))))
					Next

				Else
					Return False
				End If

				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
			Try
				Dim tmpJsnObj As New KsJsnObject
				Dim tmInbObjHandler As New TmxJsonObjHandler
				Dim DtaFlg As New FlgBoolean(True) : DtaFlg.TriggerTrue = False

				Dim tmJsnPriceArray As New KsJsnArray : Dim tmpJsnKmArray As New KsJsnArray
				Dim tmpJsnValueKm As KsJsnValue = Nothing : Dim tmpJsnValueFare As KsJsnValue = Nothing
				' Appended in list order, so index i of both arrays belongs to pair i.
				For Each element In _Values
					tmpJsnValueFare = New KsJsnValue : tmpJsnValueFare.ValInt32 = element.Fare
					tmpJsnValueKm = New KsJsnValue : tmpJsnValueKm.ValInt32 = element.totalKm

					tmJsnPriceArray.Add(tmpJsnValueFare)
					tmpJsnKmArray.Add(tmpJsnValueKm)
				Next

				DtaFlg.BoolVal = tmInbObjHandler.SetValOfObjString(tmpJsnObj, "cmd", cCommand)
				DtaFlg.BoolVal = tmInbObjHandler.SetValOfObjJsArray(tmpJsnObj, "fare", tmJsnPriceArray)
				DtaFlg.BoolVal = tmInbObjHandler.SetValOfObjJsArray(tmpJsnObj, "totalKm", tmpJsnKmArray)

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
		''' JsnText is cleared only when an exception is caught; if building the object fails, it
		''' keeps the caller's value.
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
