' Holds the state of one task and converts it to and from JSON text. That state is an identifier,
' state and result codes, error number and text, description, current action, start time and two
' optional progress counters. FromJsonText parses text into a KsJsnObject and hands it to
' SetItemDataFromJsnObj, which copies each named member into the fields. ToJsonText goes the other
' way: it builds an object through SetJsnObjFromItemData and then serializes it. The progress
' setters adjust the current value whenever a bound or the value itself is assigned, but loading
' from JSON writes the fields directly and skips that adjustment. The conversion methods report
' failure by returning False rather than throwing.
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON

Namespace FktHdl2
Public Class TmxHttpTaskStateInfo
    Implements IKsJsnItem

    ''' <summary>
    ''' The date read and the date write both pass this format name, so StartTime is written and
    ''' parsed the same way.
    ''' </summary>
    Private Const cDteFmt = "ISO8601"

    ''' <summary>
    ''' These are the JSON member names. Renaming one changes the text produced, and text written
    ''' with the old name will no longer supply that field.
    ''' </summary>
    Private cNmeTaskID As String = "TaskID"
    Private cNmeTaskState As String = "TaskState"
    Private cNmeTaskErrNr As String = "TaskErrNr"
    Private cNmeTaskErrMsg As String = "TaskErrMsg"
    Private cNmeTaskDesc As String = "TaskDesc"
    Private cNmeVal1u As String = "Prg1Use"
    Private cNmeVal1m As String = "Prg1Min"
    Private cNmeVal1mx As String = "Prg1Max"
    Private cNmeVal1 As String = "Prg1Crt"
    Private cNmeVal2u As String = "Prg2Use"
    Private cNmeVal2m As String = "Prg2Min"
    Private cNmeVal2mx As String = "Prg2Max"
    Private cNmeVal2 As String = "Prg2Crt"
    Private cNmeCrntActn As String = "CrntActn"
    Private cNmeStartTime As String = "StartTime"
    Private cNmeResState As String = "ResultState"

    Private _TaskID As String = String.Empty
    Private _TaskErrNr As Int32 = 0
    Private _TaskErrMsg As String = String.Empty
    ''' <summary>
    ''' Both description constructors fall back to this same text when the trimmed description is
    ''' empty.
    ''' </summary>
    Private _TaskDesc As String = "No description available"
    Private _PrgrVal1u As Boolean = False
    Private _PrgrVal1m As Int32 = 0
    Private _PrgrVal1mx As Int32 = 0
    Private _PrgrVal1 As Int32 = 0
    Private _PrgrVal2u As Boolean = False
    Private _PrgrVal2m As Int32 = 0
    Private _PrgrVal2mx As Int32 = 0
    Private _PrgrVal2 As Int32 = 0
    Private _CrntAction As String = String.Empty
    ''' <summary>
    ''' Taken when the instance is created, so StartTime is the creation time unless it is set or
    ''' loaded from JSON.
    ''' </summary>
    Private _StartTime As Date = Now
    Private _TaskState As TmxHttpTaskStates = TmxHttpTaskStates.Unknown
    Private _ResultState As TmxHttpTaskResStates = TmxHttpTaskResStates.NoResult

    Public Sub New()

    End Sub

    ''' <summary>
    ''' String.Empty + ID maps Nothing to "" before trimming, so TaskID is never Nothing after this
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal ID As String)
        _TaskID = (String.Empty + ID).Trim
    End Sub

    Public Sub New(ByVal ID As String, ByVal Desc As String)
        _TaskID = (String.Empty + ID).Trim
        _TaskDesc = (String.Empty + Desc).Trim
        If String.IsNullOrEmpty(_TaskDesc) Then
            _TaskDesc = "No description available"
        End If
    End Sub

    ''' <summary>
    ''' The maxima go through the properties, and the current values are still 0 at this point. A
    ''' negative maximum therefore pulls the current value down with it; for example, Val1Max -5
    ''' leaves PrgrValue1Crnt at -5.
    ''' </summary>
    Public Sub New(ByVal ID As String, ByVal Val1Max As Int32, ByVal Val2Max As Int32)
        _TaskID = (String.Empty + ID).Trim
        PrgrValue1Max = Val1Max
        PrgrValue2Max = Val2Max
    End Sub

    ''' <summary>
    ''' Description comes first here, unlike the two-string constructor where the ID comes first.
    ''' Swapping the arguments stores the ID as the description.
    ''' </summary>
    Public Sub New(ByVal Desc As String, ByVal ID As String, ByVal Val1Max As Int32, ByVal Val2Max As Int32)
        _TaskID = (String.Empty + ID).Trim
        _TaskDesc = (String.Empty + Desc).Trim
        If String.IsNullOrEmpty(_TaskDesc) Then
            _TaskDesc = "No description available"
        End If
        PrgrValue1Max = Val1Max
        PrgrValue2Max = Val2Max
    End Sub

    ''' <summary>
    ''' There is no setter; only the constructors and SetItemDataFromJsnObj change the ID.
    ''' </summary>
    Public ReadOnly Property TaskID As String
        Get
            Return _TaskID
        End Get
    End Property

    Public Property TaskState As TmxHttpTaskStates
        Get
            Return _TaskState
        End Get
        Set(value As TmxHttpTaskStates)
            _TaskState = value
        End Set
    End Property

    Public Property TaskErrNr As Int32
        Get
            Return _TaskErrNr
        End Get
        Set(value As Int32)
            _TaskErrNr = value
        End Set
    End Property

    Public Property TaskErrMsg As String
        Get
            Return _TaskErrMsg
        End Get
        Set(value As String)
            ' A Nothing value becomes an empty message, and surrounding spaces are removed.
            _TaskErrMsg = (String.Empty + value).Trim
        End Set
    End Property

    Public ReadOnly Property TaskDescription As String
        Get
            Return _TaskDesc
        End Get
    End Property

    ''' <summary>
    ''' This has no setter, so in this class the action changes only through SetItemDataFromJsnObj.
    ''' </summary>
    Public ReadOnly Property CurrentAction As String
        Get
            Return _CrntAction
        End Get
    End Property

    Public Property PrgrValue1Use As Boolean
        Get
            Return _PrgrVal1u
        End Get
        Set(value As Boolean)
            _PrgrVal1u = value
        End Set
    End Property

    Public Property PrgrValue1Min As Int32
        Get
            Return _PrgrVal1m
        End Get
        Set(value As Int32)
            ' Raising the minimum above the current value pulls the current value up: with min 0
            ' and current 3, setting min 10 gives current 10. Lowering the minimum leaves the
            ' current value alone.
            _PrgrVal1m = value
            If _PrgrVal1m > _PrgrVal1 Then
                _PrgrVal1 = _PrgrVal1m
            End If
        End Set
    End Property

    Public Property PrgrValue1Max As Int32
        Get
            Return _PrgrVal1mx
        End Get
        Set(value As Int32)
            ' Lowering the maximum below the current value pulls it down: with max 100 and current
            ' 80, setting max 50 gives current 50.
            _PrgrVal1mx = value
            If _PrgrVal1mx < _PrgrVal1 Then
                _PrgrVal1 = _PrgrVal1mx
            End If
        End Set
    End Property

    Public Property PrgrValue1Crnt As Int32
        Get
            Return _PrgrVal1
        End Get
        Set(value As Int32)
            ' Only the upper bound is enforced here. With max 100, setting 150 stores 100, while
            ' setting -20 with min 0 stays -20. Because the maximum defaults to 0, setting 5
            ' before any maximum is set stores 0.
            _PrgrVal1 = value
            If _PrgrVal1 > _PrgrVal1mx Then
                _PrgrVal1 = _PrgrVal1mx
            End If
        End Set
    End Property

    ''' <summary>
    ''' The second counter follows exactly the same min, max and current rules as the first.
    ''' </summary>
    Public Property PrgrValue2Use As Boolean
        Get
            Return _PrgrVal2u
        End Get
        Set(value As Boolean)
            _PrgrVal2u = value
        End Set
    End Property

    Public Property PrgrValue2Min As Int32
        Get
            Return _PrgrVal2m
        End Get
        Set(value As Int32)
            _PrgrVal2m = value
            If _PrgrVal2m > _PrgrVal2 Then
                _PrgrVal2 = _PrgrVal2m
            End If
        End Set
    End Property

    Public Property PrgrValue2Max As Int32
        Get
            Return _PrgrVal2mx
        End Get
        Set(value As Int32)
            _PrgrVal2mx = value
            If _PrgrVal2mx < _PrgrVal2 Then
                _PrgrVal2 = _PrgrVal2mx
            End If
        End Set
    End Property

    Public Property PrgrValue2Crnt As Int32
        Get
            Return _PrgrVal2
        End Get
        Set(value As Int32)
            _PrgrVal2 = value
            If _PrgrVal2 > _PrgrVal2mx Then
                _PrgrVal2 = _PrgrVal2mx
            End If
        End Set
    End Property

    Public Property StartTime As Date
        Get
            Return _StartTime
        End Get
        Set(value As Date)
            _StartTime = value
        End Set
    End Property

    Public Property ResultState As TmxHttpTaskResStates
        Get
            Return _ResultState
        End Get
        Set(value As TmxHttpTaskResStates)
            _ResultState = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when the text does not parse or an exception occurs; otherwise it returns the
    ''' result of copying the parsed members.
    ''' </summary>
    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
        Try
            Dim informationObject As New KsJsnObject

            If informationObject.FromJson(JsnText) Then
                Return SetItemDataFromJsnObj(informationObject)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
        Try
            Dim retVal As Boolean = True
            ' A JsnObj that is not a KsJsnObject throws here, before any field is touched, and the
            ' method returns False.
            Dim jsObj As KsJsnObject = CType(JsnObj, KsJsnObject)
            Dim itemObj As TmxJsonObjHandler = New TmxJsonObjHandler
            ' Each reader result is assigned to flgBool in turn, and its final BoolVal is
            ' returned. How earlier results carry into that final value depends on FlgBoolean with
            ' TriggerTrue False.
            Dim flgBool As FlgBoolean = New FlgBoolean(True) With {.TriggerTrue = False}
            Dim intVal As Int32

            ' Values go straight into the fields and bypass the property setters. Descriptions are
            ' not trimmed or defaulted, and progress values are not clamped, so a loaded current
            ' above its maximum stays as loaded.
            flgBool.BoolVal = itemObj.GetValOfObjString(jsObj, cNmeTaskID, _TaskID)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeTaskState, intVal)
            ' States travel as Int32 values, and the same intVal is used for both state reads.
            ' CType accepts any integer, even one with no named enum member.
            _TaskState = CType(intVal, TmxHttpTaskStates)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeTaskErrNr, _TaskErrNr)
            flgBool.BoolVal = itemObj.GetValOfObjString(jsObj, cNmeTaskErrMsg, _TaskErrMsg)
            flgBool.BoolVal = itemObj.GetValOfObjString(jsObj, cNmeTaskDesc, _TaskDesc)
            flgBool.BoolVal = itemObj.GetValOfObjString(jsObj, cNmeCrntActn, _CrntAction)
            flgBool.BoolVal = itemObj.GetValOfObjDate(jsObj, cNmeStartTime, cDteFmt, _StartTime)

            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeResState, intVal)
            _ResultState = CType(intVal, TmxHttpTaskResStates)

            flgBool.BoolVal = itemObj.GetValOfObjBool(jsObj, cNmeVal1u, _PrgrVal1u)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeVal1m, _PrgrVal1m)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeVal1mx, _PrgrVal1mx)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeVal1, _PrgrVal1)
            flgBool.BoolVal = itemObj.GetValOfObjBool(jsObj, cNmeVal2u, _PrgrVal2u)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeVal2m, _PrgrVal2m)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeVal2, _PrgrVal2)
            flgBool.BoolVal = itemObj.GetValOfObjInt32(jsObj, cNmeVal2mx, _PrgrVal2mx)
            Return flgBool.BoolVal
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
        Try
            Dim retVal As Boolean = True
            ' A fresh object is built, and the caller's JsnObj is replaced only after all members
            ' are written.
            Dim jsObj As KsJsnObject = New KsJsnObject
            Dim itemObj As TmxJsonObjHandler = New TmxJsonObjHandler
            Dim flgBool As FlgBoolean = New FlgBoolean(True) With {.TriggerTrue = False}

            flgBool.BoolVal = itemObj.SetValOfObjString(jsObj, cNmeTaskID, _TaskID)
            ' The enums are written as Int32 so that SetItemDataFromJsnObj can cast them back.
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeTaskState, CType(_TaskState, Int32))
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeTaskErrNr, _TaskErrNr)
            flgBool.BoolVal = itemObj.SetValOfObjString(jsObj, cNmeTaskErrMsg, _TaskErrMsg)
            flgBool.BoolVal = itemObj.SetValOfObjString(jsObj, cNmeTaskDesc, _TaskDesc)
            flgBool.BoolVal = itemObj.SetValOfObjString(jsObj, cNmeCrntActn, _CrntAction)
            flgBool.BoolVal = itemObj.SetValOfObjDate(jsObj, cNmeStartTime, cDteFmt, _StartTime)

            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeResState, CType(_ResultState, Int32))
            flgBool.BoolVal = itemObj.SetValOfObjBool(jsObj, cNmeVal1u, _PrgrVal1u)
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeVal1m, _PrgrVal1m)
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeVal1mx, _PrgrVal1mx)
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeVal1, _PrgrVal1)
            flgBool.BoolVal = itemObj.SetValOfObjBool(jsObj, cNmeVal2u, _PrgrVal2u)
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeVal2m, _PrgrVal2m)
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeVal2, _PrgrVal2)
            flgBool.BoolVal = itemObj.SetValOfObjInt32(jsObj, cNmeVal2mx, _PrgrVal2mx)

            ' The caller gets the built object only when the combined flag is true. Otherwise, and
            ' on any exception, it gets Nothing, so check the return value before using JsnObj.
            If flgBool.BoolVal Then
                JsnObj = jsObj
            Else
                JsnObj = Nothing
            End If

            Return flgBool.BoolVal
        Catch ex As Exception
            JsnObj = Nothing
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Builds the object through SetJsnObjFromItemData, then calls its ToJson and passes WithFormat
    ''' through unchanged. On an exception JsnText is cleared, but when building merely returns
    ''' False, JsnText is left as passed in.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
        Try
            Dim jsnCnvObj As IKsJsnConvert = Nothing

            If SetJsnObjFromItemData(jsnCnvObj) Then
                Return jsnCnvObj.ToJson(JsnText, WithFormat)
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
