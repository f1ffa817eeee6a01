' Wraps three command-tagged JSON payloads and defines the command and element-name constants they
' use. Each payload is an object holding a "cmd" string and an "items" array. Each wrapper class
' keeps its entries in one KsJsnArray of KsJsnObject values. It converts typed items to and from
' that array by round-tripping them through compact JSON text, so callers always work on copies.
' Reading goes FromJsonText, then SetItemDataFromJsnObj, which rejects any payload whose "cmd"
' differs from the class's cCommand; writing goes ToJsonText, then SetJsnObjFromItemData, which
' emits cCommand and the array. Most methods catch exceptions and report failure by returning
' False or Nothing.
Imports Microsoft.VisualBasic.ControlChars
Imports System.Int16
Imports System.Int32
Imports Weltenor.Generic
Imports Weltenor.Global.TmxConvert
Imports Weltenor.Global.TmxFileIo
Imports Weltenor.Custom.Mellenia
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON


Namespace JSON.Milavio
    ''' <summary>
    ''' Holds the entries of a TripMap payload as TmxJsStGpsItem values; its JSON form is
    ''' {"cmd":"TripMap","items":[...]}.
    ''' </summary>
    Public Class TmxJsStTripMap
        Implements IKsJsnItem

        ''' <summary>
        ''' Written as the "cmd" value on output and required to match exactly on input, which keeps
        ''' a payload of another command from loading into this class.
        ''' </summary>
        Public Const cCommand As String = TmxJsStCmds.cCmdTripMap

        ''' <summary>
        ''' Backing store for all entries. It starts as an empty array and cannot become Nothing
        ''' through Items, so ItemCount and the index members use it without a null check.
        ''' </summary>
        Private _Value As KsJsnArray = New KsJsnArray
        ''' <summary>
        ''' Private, so only the JSON conversion methods can swap the whole array; it is the
        ''' argument handed to the JSON handler in both directions.
        ''' </summary>
        Private Property Items() As KsJsnArray
            Get
                Return _Value
            End Get
            Set(aValue As KsJsnArray)
                ' Any Nothing assignment is replaced with an empty array to keep the non-Nothing
                ' invariant.
                _Value = aValue

                If _Value Is Nothing Then
                    _Value = New KsJsnArray
                End If

            End Set
        End Property

        ''' <summary>
        ''' Counts stored JSON objects, not validated items, so entries for which Item(Index)
        ''' returns Nothing are still counted.
        ''' </summary>
        Public ReadOnly Property ItemCount() As Integer
            Get

                ItemCount = _Value.ItemCount

            End Get
        End Property

        ''' <summary>
        ''' Stores a copy: the item is serialized to compact text and reparsed into a fresh
        ''' KsJsnObject, so later changes to the caller's item do not reach the array. Returns False
        ''' without adding anything if either step fails or Item is Nothing, since the call on
        ''' Nothing throws and is caught.
        ''' </summary>
        Public Function AddItem(ByVal Item As TmxJsStGpsItem) As Boolean

            Try

                AddItem = True

                Dim NewItmStr As String = String.Empty,
                NewJsnObj As KsJsnObject

                If Item.ToJsonText(NewItmStr, False) Then

                    NewJsnObj = New KsJsnObject

                    ' Only a successfully parsed object is appended, so a failed parse leaves the
                    ' array as it was.
                    If NewJsnObj.FromJson(NewItmStr) Then
                        _Value.Add(NewJsnObj)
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
        ''' Removal by value: the item is rendered in the same compact form AddItem stores. The
        ''' array's RemoveJsonText decides which entry, if any, matches that text, and its answer is
        ''' returned.
        ''' </summary>
        Public Function RemoveItem(ByVal Item As TmxJsStGpsItem) As Boolean

            Try

                RemoveItem = True

                Dim ItmJsonStr As String = String.Empty

                If Not Item.ToJsonText(ItmJsonStr, False) Then Return False

                Return _Value.RemoveJsonText(ItmJsonStr)

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Removal by position; the result comes from the array's Remove, and any exception it
        ''' raises becomes False.
        ''' </summary>
        Public Function RemoveItem(ByVal Index As Integer) As Boolean

            Try

                RemoveItem = True

                RemoveItem = _Value.Remove(Index)

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Each Get builds a new item from the stored object's JSON text, so editing the returned
        ''' item does not change the array; assign it back through Set to store changes. Returns
        ''' Nothing when the stored object cannot be written as text, the item rejects that text, or
        ''' any step throws.
        ''' </summary>
        Default Public Property Item(ByVal Index As Integer) As TmxJsStGpsItem
            Get
                Try

                    Dim NewItem As New TmxJsStGpsItem, ItmJsonStr As String = String.Empty

                    If _Value(Index).ToJson(ItmJsonStr, False) Then

                        If NewItem.FromJsonText(ItmJsonStr) Then
                            Return NewItem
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
            Set(aNewItem As TmxJsStGpsItem)
                Try

                    ' A Nothing value is ignored, leaving the entry at Index unchanged.
                    If aNewItem Is Nothing Then Exit Property

                    Dim ItmJsonStr As String = String.Empty

                    ' Set never appends: it overwrites the existing entry at Index in place
                    ' through FromJson, so the index must already exist. A failed serialization, a
                    ' failed FromJson or an exception all pass silently.
                    If aNewItem.ToJsonText(ItmJsonStr, False) Then _Value(Index).FromJson(ItmJsonStr)
                Catch ex As Exception

                End Try
            End Set
        End Property

        ''' <summary>
        ''' Empties the existing array object in place rather than replacing it; any exception is
        ''' swallowed.
        ''' </summary>
        Public Sub Clear()
            Try
                _Value.Clear()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Parses the whole payload text into a temporary object, then hands it to
        ''' SetItemDataFromJsnObj; malformed text returns False before stored entries are touched.
        ''' </summary>
        Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText

            Try

                Dim lJsnObj As New KsJsnObject

                If lJsnObj.FromJson(JsnText) Then

                    FromJsonText = SetItemDataFromJsnObj(lJsnObj)

                Else
                    Return False
                End If

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Loads entries only from an object whose "cmd" string equals cCommand. For instance,
        ''' {"cmd":"MyDrivers","items":[]} given to this class fails the check and returns False,
        ''' leaving the current entries unchanged.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj

            Try

                SetItemDataFromJsnObj = True

                ' The interface parameter is converted to KsJsnObject here; an argument of another
                ' type makes the conversion throw, which the Catch turns into False.
                Dim JsnSmplObj As KsJsnObject = JsnObj,
                JsnTmxObjHdlr As New TmxJsonObjHandler,
                lStrBuff As String = String.Empty

                If JsnTmxObjHdlr.GetValOfObjString(JsnSmplObj, "cmd", lStrBuff) Then

                    If lStrBuff <> cCommand Then
                        Return False
                    End If

                    ' Items is the argument for the array, and the handler decides how entries are
                    ' filled and whether a missing "items" key fails. If the handler takes it
                    ' ByRef, Visual Basic writes the result back through the Items setter, so a
                    ' Nothing result still ends up as an empty array.
                    Return JsnTmxObjHdlr.GetValOfObjJsArray(JsnSmplObj, "items", Items)

                Else
                    Return False
                End If

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Builds a fresh payload object instead of editing JsnObj, so the caller never receives a
        ''' half-built object; on success JsnObj points to the new object, and on failure it is
        ''' Nothing.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData

            Try

                SetJsnObjFromItemData = True

                Dim NewJsnThng As New KsJsnObject,
                JsnTmxObjHdlr As New TmxJsonObjHandler, FlgBool As New FlgBoolean(True)

                ' Both setter results are written to FlgBool.BoolVal in turn, and only the value
                ' read back afterwards decides success; how the two writes combine is governed by
                ' FlgBoolean, starting True with TriggerTrue off.
                FlgBool.TriggerTrue = False

                FlgBool.BoolVal = JsnTmxObjHdlr.SetValOfObjString(NewJsnThng, "cmd", cCommand)
                FlgBool.BoolVal = JsnTmxObjHdlr.SetValOfObjJsArray(NewJsnThng, "items", Items)

                JsnObj = If(FlgBool.BoolVal, NewJsnThng, Nothing)

                SetJsnObjFromItemData = FlgBool.BoolVal

            Catch ex As Exception

                ' Cleared here as well, so JsnObj is Nothing after every failed call, matching the
                ' False result.
                JsnObj = Nothing

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Serializes by building the payload object first and then asking it for text, passing
        ''' WithFormat through. If building fails, JsnText keeps whatever it held on entry; only an
        ''' exception clears it.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText

            Try

                Dim JsnThng As IKsJsnConvert = Nothing

                If SetJsnObjFromItemData(JsnThng) Then

                    Return JsnThng.ToJson(JsnText, WithFormat)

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
    ''' Same structure and behavior as TmxJsStTripMap, but entries are TmxJsStDriverItem values and
    ''' the JSON form is {"cmd":"MyDrivers","items":[...]}.
    ''' </summary>
    Public Class TmxJsStDrivers
        Implements IKsJsnItem

        ''' <summary>
        ''' Both emitted and checked, so a TripMap or DriverStats payload is rejected by
        ''' SetItemDataFromJsnObj.
        ''' </summary>
        Public Const cCommand As String = TmxJsStCmds.cCmdMyDrivers

        ''' <summary>
        ''' Same non-Nothing invariant as the other classes; only Items replaces the array.
        ''' </summary>
        Private _Value As KsJsnArray = New KsJsnArray
        Private Property Items() As KsJsnArray
            Get
                Return _Value
            End Get
            Set(aValue As KsJsnArray)
                _Value = aValue

                If _Value Is Nothing Then
                    _Value = New KsJsnArray
                End If

            End Set
        End Property

        Public ReadOnly Property ItemCount() As Integer
            Get

                ItemCount = _Value.ItemCount

            End Get
        End Property

        ''' <summary>
        ''' Appends a reparsed copy of the driver item, so the array never shares state with the
        ''' caller's object.
        ''' </summary>
        Public Function AddItem(ByVal Item As TmxJsStDriverItem) As Boolean

            Try

                AddItem = True

                Dim NewItmStr As String = String.Empty,
                NewJsnObj As KsJsnObject

                If Item.ToJsonText(NewItmStr, False) Then

                    NewJsnObj = New KsJsnObject

                    If NewJsnObj.FromJson(NewItmStr) Then
                        _Value.Add(NewJsnObj)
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
        ''' Renders the item to compact text and lets RemoveJsonText match it. An item edited after
        ''' AddItem renders new text, and that new text is what RemoveJsonText receives.
        ''' </summary>
        Public Function RemoveItem(ByVal Item As TmxJsStDriverItem) As Boolean

            Try

                RemoveItem = True

                Dim ItmJsonStr As String = String.Empty

                If Not Item.ToJsonText(ItmJsonStr, False) Then Return False

                Return _Value.RemoveJsonText(ItmJsonStr)

            Catch ex As Exception

                Return False
            End Try

        End Function

        Public Function RemoveItem(ByVal Index As Integer) As Boolean

            Try

                RemoveItem = True

                RemoveItem = _Value.Remove(Index)

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Returns a new driver item per read, rebuilt from the stored JSON, or Nothing on any
        ''' failure.
        ''' </summary>
        Default Public Property Item(ByVal Index As Integer) As TmxJsStDriverItem
            Get
                Try

                    Dim NewItem As New TmxJsStDriverItem, ItmJsonStr As String = String.Empty

                    If _Value(Index).ToJson(ItmJsonStr, False) Then

                        If NewItem.FromJsonText(ItmJsonStr) Then
                            Return NewItem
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
            Set(aNewItem As TmxJsStDriverItem)
                Try

                    If aNewItem Is Nothing Then Exit Property

                    Dim ItmJsonStr As String = String.Empty

                    ' Overwrites the existing entry in place; the index must already exist, and
                    ' failures are silent.
                    If aNewItem.ToJsonText(ItmJsonStr, False) Then _Value(Index).FromJson(ItmJsonStr)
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

        ''' <summary>
        ''' A parse failure returns False before the command check runs.
        ''' </summary>
        Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText

            Try

                Dim lJsnObj As New KsJsnObject

                If lJsnObj.FromJson(JsnText) Then

                    FromJsonText = SetItemDataFromJsnObj(lJsnObj)

                Else
                    Return False
                End If

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Rejects any payload whose "cmd" is missing or is not MyDrivers.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj

            Try

                SetItemDataFromJsnObj = True

                Dim JsnSmplObj As KsJsnObject = JsnObj,
                JsnTmxObjHdlr As New TmxJsonObjHandler,
                lStrBuff As String = String.Empty

                If JsnTmxObjHdlr.GetValOfObjString(JsnSmplObj, "cmd", lStrBuff) Then

                    If lStrBuff <> cCommand Then
                        Return False
                    End If

                    Return JsnTmxObjHdlr.GetValOfObjJsArray(JsnSmplObj, "items", Items)

                Else
                    Return False
                End If

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' On failure JsnObj ends as Nothing, so callers get either a complete payload object or
        ''' none.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData

            Try

                SetJsnObjFromItemData = True

                Dim NewJsnThng As New KsJsnObject,
                JsnTmxObjHdlr As New TmxJsonObjHandler, FlgBool As New FlgBoolean(True)

                FlgBool.TriggerTrue = False

                FlgBool.BoolVal = JsnTmxObjHdlr.SetValOfObjString(NewJsnThng, "cmd", cCommand)
                FlgBool.BoolVal = JsnTmxObjHdlr.SetValOfObjJsArray(NewJsnThng, "items", Items)

                JsnObj = If(FlgBool.BoolVal, NewJsnThng, Nothing)

                SetJsnObjFromItemData = FlgBool.BoolVal

            Catch ex As Exception

                JsnObj = Nothing

                Return False
            End Try

        End Function

        ''' <summary>
        ''' JsnText is left as passed in when the payload object cannot be built, and cleared when
        ''' an exception occurs.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText

            Try

                Dim JsnThng As IKsJsnConvert = Nothing

                If SetJsnObjFromItemData(JsnThng) Then

                    Return JsnThng.ToJson(JsnText, WithFormat)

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
    ''' Same structure again, with TmxJsStDriverStatItem entries under the DriverStats command. The
    ''' three classes differ only in element type and cCommand, so a behavior change made to one is
    ''' not picked up by the others.
    ''' </summary>
    Public Class TmxJsStDriverStats
        Implements IKsJsnItem

        ''' <summary>
        ''' Holds "DriverStats"; a payload tagged with any other command fails to load here.
        ''' </summary>
        Public Const cCommand As String = TmxJsStCmds.cCmdDriverStat

        Private _Value As KsJsnArray = New KsJsnArray
        Private Property Items() As KsJsnArray
            Get
                Return _Value
            End Get
            Set(aValue As KsJsnArray)
                _Value = aValue

                If _Value Is Nothing Then
                    _Value = New KsJsnArray
                End If

            End Set
        End Property

        Public ReadOnly Property ItemCount() As Integer
            Get

                ItemCount = _Value.ItemCount

            End Get
        End Property

        ''' <summary>
        ''' Returns True only when the item serializes and reparses; otherwise nothing is added.
        ''' </summary>
        Public Function AddItem(ByVal Item As TmxJsStDriverStatItem) As Boolean

            Try

                AddItem = True

                Dim NewItmStr As String = String.Empty,
                NewJsnObj As KsJsnObject

                If Item.ToJsonText(NewItmStr, False) Then

                    NewJsnObj = New KsJsnObject

                    If NewJsnObj.FromJson(NewItmStr) Then
                        _Value.Add(NewJsnObj)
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

        Public Function RemoveItem(ByVal Item As TmxJsStDriverStatItem) As Boolean

            Try

                RemoveItem = True

                Dim ItmJsonStr As String = String.Empty

                If Not Item.ToJsonText(ItmJsonStr, False) Then Return False

                Return _Value.RemoveJsonText(ItmJsonStr)

            Catch ex As Exception

                Return False
            End Try

        End Function

        Public Function RemoveItem(ByVal Index As Integer) As Boolean

            Try

                RemoveItem = True

                RemoveItem = _Value.Remove(Index)

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Each read yields an independent copy; write changes back through Set at the same index.
        ''' </summary>
        Default Public Property Item(ByVal Index As Integer) As TmxJsStDriverStatItem
            Get
                Try

                    Dim NewItem As New TmxJsStDriverStatItem, ItmJsonStr As String = String.Empty

                    If _Value(Index).ToJson(ItmJsonStr, False) Then

                        If NewItem.FromJsonText(ItmJsonStr) Then
                            Return NewItem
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
            Set(aNewItem As TmxJsStDriverStatItem)
                Try

                    If aNewItem Is Nothing Then Exit Property

                    Dim ItmJsonStr As String = String.Empty

                    ' If the item cannot serialize, the stored entry is left untouched and no
                    ' failure is reported.
                    If aNewItem.ToJsonText(ItmJsonStr, False) Then _Value(Index).FromJson(ItmJsonStr)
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

        Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText

            Try

                Dim lJsnObj As New KsJsnObject

                If lJsnObj.FromJson(JsnText) Then

                    FromJsonText = SetItemDataFromJsnObj(lJsnObj)

                Else
                    Return False
                End If

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Stops at the first failed step: a missing "cmd", a different command or a failed array
        ''' read each returns False.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj

            Try

                SetItemDataFromJsnObj = True

                Dim JsnSmplObj As KsJsnObject = JsnObj,
                JsnTmxObjHdlr As New TmxJsonObjHandler,
                lStrBuff As String = String.Empty

                If JsnTmxObjHdlr.GetValOfObjString(JsnSmplObj, "cmd", lStrBuff) Then

                    If lStrBuff <> cCommand Then
                        Return False
                    End If

                    Return JsnTmxObjHdlr.GetValOfObjJsArray(JsnSmplObj, "items", Items)

                Else
                    Return False
                End If

            Catch ex As Exception

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Emits "cmd" first, then "items" from the backing array, into a new object.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData

            Try

                SetJsnObjFromItemData = True

                Dim NewJsnThng As New KsJsnObject,
                JsnTmxObjHdlr As New TmxJsonObjHandler, FlgBool As New FlgBoolean(True)

                FlgBool.TriggerTrue = False

                FlgBool.BoolVal = JsnTmxObjHdlr.SetValOfObjString(NewJsnThng, "cmd", cCommand)
                FlgBool.BoolVal = JsnTmxObjHdlr.SetValOfObjJsArray(NewJsnThng, "items", Items)

                JsnObj = If(FlgBool.BoolVal, NewJsnThng, Nothing)

                SetJsnObjFromItemData = FlgBool.BoolVal

            Catch ex As Exception

                JsnObj = Nothing

                Return False
            End Try

        End Function

        ''' <summary>
        ''' Produces the complete DriverStats payload text, or returns False when the payload object
        ''' cannot be built.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText

            Try

                Dim JsnThng As IKsJsnConvert = Nothing

                If SetJsnObjFromItemData(JsnThng) Then

                    Return JsnThng.ToJson(JsnText, WithFormat)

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
    ''' String values used as the "cmd" element of payloads. In this file only cCmdTripMap,
    ''' cCmdMyDrivers and cCmdDriverStat feed a cCommand, and each is compared against the received
    ''' "cmd" with no trimming.
    ''' </summary>
    Public Class TmxJsStCmds
        Public Const cCmdLogIn As String = "Login"
        Public Const cCmdInfoUpd As String = "MyInfoUpdate"
        Public Const cCmdTaxiStatBrf As String = "TaxiStatusBrief"
        Public Const cCmdTaxiStatDet As String = "TaxiStatusDetailed"
        Public Const cCmdIncome As String = "MyIncome"
        Public Const cCmdTaxiShifts As String = "TaximeterShifts"
        Public Const cCmdTmDrvShifts As String = "TaximeterDriverShifts"
        Public Const cCmdTaxiTrips As String = "TaximeterTrips"
        Public Const cCmdTripMap As String = "TripMap"

        '		MyDrivers:

        Public Const cCmdMyDrivers As String = "MyDrivers"

        '		DriverStats:

        Public Const cCmdDriverStat As String = "DriverStats"

        ''' <summary>
        ''' Command name for the Error payload; no class in this file references it.
        ''' </summary>
        Public Const cCmdError As String = "Error"

    End Class

    ''' <summary>
    ''' Element names shared by payloads. cNmeCommand holds the same "cmd" text that the three
    ''' classes above pass as a literal, so renaming the key means changing both.
    ''' </summary>
    Public Class TmxJsStCmmElmntNms

        Public Const cNmeCommand As String = "cmd"
        Public Const cNmeVersion As String = "version"

        Public Const cNmeMyId As String = "myId"
        Public Const cNmeSession As String = "Session"

    End Class

End Namespace
