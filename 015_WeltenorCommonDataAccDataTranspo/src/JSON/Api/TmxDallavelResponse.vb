' Wraps JSON payloads in an envelope of command, type and response, and defines two payloads that
' travel inside it: a database call result and an error description. TmxDallavelResponse holds
' Command, Type and a parsed JSON tree. SetValue turns a payload into that tree,
' SetJsnObjFromItemData and ToJsonText write the envelope as an object with keys Cmd, Type and
' Resp, and FromJsonText with GetValue reverse that path. TmxDbAccResult and TmxDallavelErrorObj
' map their properties one to one onto named JSON keys through TmxJsonObjHandler.
' TmxDallavelErrorObj.GetErrRespObj builds a ready envelope whose Type names the error payload.
Imports System.Runtime.CompilerServices
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON

Namespace JSON.Api

    ''' <summary>
    ''' Envelope for one reply: a trimmed command, a trimmed type tag and a response value kept as a
    ''' parsed JSON tree rather than as text, so callers choose how to read it back through one of
    ''' the GetValue overloads.
    ''' </summary>
    Public Class TmxDallavelResponse
        Implements IKsJsnItem, IKsJsnConvert

        ''' <summary>
        ''' Indent width per level; together with _Level it gives _TotIntent, which both setters
        ''' recompute.
        ''' </summary>
        Private _Intent As Integer = 4
        Private _Level As Integer = 0
        ''' <summary>
        ''' Product of _Level and _Intent, kept in step by the Intent and Level setters.
        ''' </summary>
        Private _TotIntent As Integer = 0

        Private _Cmd As String = String.Empty
        Private _Type As String = String.Empty

        ''' <summary>
        ''' Response payload. The RespValue setter accepts only the four JSON tree types, but
        ''' SetItemDataFromJsnObj writes this field directly.
        ''' </summary>
        Private _Value As IKsJsnConvert

        Public Property Command() As String
            Get
                Command = _Cmd
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so assigning Nothing stores "" instead of throwing.
                _Cmd = (String.Empty & value).Trim
            End Set
        End Property

        Public Property Type() As String
            Get
                Type = _Type
            End Get
            Set(ByVal value As String)
                ' Same null-to-empty rule as Command; " Error " is stored as "Error".
                _Type = (String.Empty & value).Trim
            End Set
        End Property

        Public Property RespValue() As IKsJsnConvert
            Get
                RespValue = _Value
            End Get
            Set(ByVal value As IKsJsnConvert)
                ' Any other IKsJsnConvert, including the envelope and payload classes in this
                ' file, and also Nothing, clears the value instead of being stored. Or evaluates
                ' all four tests with no short-circuit.
                If TypeOf (value) Is KsJsnValue Or
                               TypeOf (value) Is KsJsnObject Or
                               TypeOf (value) Is KsJsnArray Or
                               TypeOf (value) Is KsJsnElement Then
                    _Value = value
                Else
                    _Value = Nothing
                End If
            End Set
        End Property


        ''' <summary>
        ''' Hands the stored tree to any converter as text: the tree is written compactly, then Data
        ''' parses that text with its own FromJson. Returns False when nothing is stored, when
        ''' writing fails, when Data rejects the text, or on any exception; Data is read but not
        ''' replaced despite ByRef.
        ''' </summary>
        Public Function GetValue(ByRef Data As IKsJsnConvert) As Boolean
            Try
                GetValue = True
                Dim JsnTxt As String = String.Empty
                Dim CnvtRc As Boolean = False

                ' When RespValue is Nothing no branch runs, CnvtRc stays False and the method
                ' returns False without calling Data.
                If TypeOf (RespValue) Is KsJsnObject Then
                    Dim AsJsnObj As KsJsnObject = CType(RespValue, KsJsnObject)
                    CnvtRc = AsJsnObj.ToJson(JsnTxt, False)
                    AsJsnObj = Nothing
                ElseIf TypeOf (RespValue) Is KsJsnArray Then
                    Dim AsJsnAry As KsJsnArray = CType(RespValue, KsJsnArray)
                    CnvtRc = AsJsnAry.ToJson(JsnTxt, False)
                    AsJsnAry = Nothing
                ElseIf TypeOf (RespValue) Is KsJsnElement Then
                    Dim AsJsnElem As KsJsnElement = CType(RespValue, KsJsnElement)
                    CnvtRc = AsJsnElem.ToJson(JsnTxt, False)
                    AsJsnElem = Nothing
                ElseIf TypeOf (RespValue) Is KsJsnValue Then
                    Dim AsJsnVal As KsJsnValue = CType(RespValue, KsJsnValue)
                    CnvtRc = AsJsnVal.ToJson(JsnTxt, False)
                    AsJsnVal = Nothing
                End If

                If CnvtRc Then
                    ' Data's own parse result becomes the answer, so text that was written
                    ' successfully but rejected by Data still gives False.
                    GetValue = Data.FromJson(JsnTxt)
                Else
                    GetValue = False
                End If
            Catch ex As Exception
                GetValue = False
            End Try
        End Function

        ''' <summary>
        ''' For items that fill themselves from a JSON object, the stored tree is passed as an
        ''' object. If the stored value is an array, element or plain value, the cast throws and the
        ''' catch returns False.
        ''' </summary>
        Public Function GetValue(ByRef Data As IKsJsnItem) As Boolean
            Try
                GetValue = Data.SetItemDataFromJsnObj(CType(RespValue, KsJsnObject))
            Catch ex As Exception
                GetValue = False
            End Try
        End Function


        ''' <summary>
        ''' Stores a copy of any converter's content as a KsJsnObject by writing Data to compact
        ''' text and parsing it into a new object. RespValue is replaced only when both steps
        ''' succeed, so a failure leaves the previous value in place.
        ''' </summary>
        Public Function SetValue(ByVal Data As IKsJsnConvert) As Boolean
            Try
                SetValue = True
                Dim aKsJsnObject As New KsJsnObject

                Dim aJsnTxt As String = String.Empty
                If Data.ToJson(aJsnTxt, False) Then
                    If aKsJsnObject.FromJson(aJsnTxt) Then
                        RespValue = aKsJsnObject
                    Else
                        SetValue = False
                    End If
                Else
                    SetValue = False
                End If
            Catch ex As Exception
                SetValue = False
            End Try
        End Function
        ''' <summary>
        ''' Lets an item build its own JSON object. The new KsJsnObject is passed ByRef, so the item
        ''' may fill it or hand back another reference. The result must still cast to KsJsnObject;
        ''' otherwise the catch returns False and RespValue stays unchanged.
        ''' </summary>
        Public Function SetValue(ByVal Data As IKsJsnItem) As Boolean
            Try
                SetValue = True
                Dim aKsJsnObj As IKsJsnConvert = New KsJsnObject
                If Data.SetJsnObjFromItemData(aKsJsnObj) Then
                    RespValue = CType(aKsJsnObj, KsJsnObject)
                Else
                    SetValue = False
                End If
            Catch ex As Exception
                SetValue = False
            End Try
        End Function


        ' IKsJsnItem:
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
            ' Parses the whole envelope text into a fresh object and only then reads its keys, so
            ' malformed text returns False before any property is touched.
            Try
                Dim aJsnObj As New KsJsnObject
                If aJsnObj.FromJson(JsnText) Then
                    FromJsonText = SetItemDataFromJsnObj(aJsnObj)
                Else
                    FromJsonText = False
                End If
            Catch ex As Exception
                FromJsonText = False
            End Try
        End Function

        ''' <summary>
        ''' Reads Cmd and Type through the handler, then requires a Resp member. Both text reads
        ''' happen before the Resp check, so an object with no Resp returns False but may already
        ''' have changed Command and Type.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
            Try
                SetItemDataFromJsnObj = True
                ' Only a KsJsnObject is accepted; any other tree type makes the cast throw and the
                ' method return False.
                Dim aKsJsnObj As KsJsnObject = CType(JsnObj, KsJsnObject)

                Dim aTmxJsnObjHndlr As New TmxJsonObjHandler
                ' The result of each read is assigned to this flag in turn, and the flag's final
                ' BoolVal is returned as the overall result.
                Dim aFlgBool As New FlgBoolean(True)
                aFlgBool.TriggerTrue = False
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjString(aKsJsnObj, "Cmd", Command)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjString(aKsJsnObj, "Type", Type)

                If aKsJsnObj.Item("Resp") Is Nothing Then
                    SetItemDataFromJsnObj = False
                    Exit Function
                End If

                ' The member's Value goes straight into the field, bypassing the type check in the
                ' RespValue setter.
                _Value = aKsJsnObj.Item("Resp").Value

                ' Reached only when Resp exists; the answer comes from the flag, not from the Resp
                ' read.
                SetItemDataFromJsnObj = aFlgBool.BoolVal

            Catch ex As Exception
                SetItemDataFromJsnObj = False
            End Try
        End Function

        ''' <summary>
        ''' Builds an object with keys Cmd, Type and Resp. With no stored value it returns False and
        ''' leaves JsnObj untouched; when the flag reports failure, or an exception occurs, JsnObj
        ''' is set to Nothing.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                SetJsnObjFromItemData = True
                Dim aKsJsnObj As New KsJsnObject

                Dim aTmxJsnObjHndlr As New TmxJsonObjHandler

                If _Value Is Nothing Then
                    SetJsnObjFromItemData = False
                    Exit Function
                End If

                Dim aFlgBool As New FlgBoolean(True)
                aFlgBool.TriggerTrue = False

                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjString(aKsJsnObj, "Cmd", Command)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjString(aKsJsnObj, "Type", Type)

                ' The stored tree is wrapped as the Resp member and added after the two string
                ' keys.
                Dim aJsnElem As New KsJsnElement("Resp", _Value, "")
                aFlgBool.BoolVal = aKsJsnObj.Add(aJsnElem)

                ' JsnObj is replaced only here, so a ByRef caller gets either the built object or
                ' Nothing.
                If aFlgBool.BoolVal Then
                    JsnObj = aKsJsnObj
                Else
                    JsnObj = Nothing
                End If

                SetJsnObjFromItemData = aFlgBool.BoolVal

            Catch ex As Exception
                JsnObj = Nothing
                SetJsnObjFromItemData = False
            End Try
        End Function

        ' IKsJsnConv:
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
            ' Serializes by first building the envelope object, then letting that object write
            ' text, passing WithFormat through. JsnText is cleared only in the catch; a False from
            ' building leaves it as it was.
            Try
                Dim aDtaTrnspObj As IKsJsnConvert = Nothing
                If SetJsnObjFromItemData(aDtaTrnspObj) Then
                    ToJsonText = aDtaTrnspObj.ToJson(JsnText, WithFormat)
                Else
                    ToJsonText = False
                End If
            Catch ex As Exception
                JsnText = String.Empty
                ToJsonText = False
            End Try
        End Function

        Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
            ' Text parsing delegates to FromJsonText, so both entry points accept the same
            ' envelope shape.
            Return FromJsonText(JsnTxt)
        End Function

        Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
            ' Reading from a stream is not handled here; it returns False without touching the
            ' stream.
            Return False
        End Function

        Public Property Intent As Integer Implements IKsJsnConvert.Intent
            Get
                Intent = _Intent
            End Get
            Set(ByVal value As Integer)
                ' Negative widths are clamped to 0 rather than rejected. For example, Intent -3 at
                ' Level 2 stores 0 and a total of 0, while Intent 4 at Level 2 gives a total of 8.
                If value < 0 Then
                    value = 0
                End If

                _Intent = value

                _TotIntent = _Level * _Intent

            End Set
        End Property

        Public Property Level As Integer Implements IKsJsnConvert.Level
            Get
                Level = _Level
            End Get
            Set(ByVal value As Integer)
                ' Level is clamped the same way; Level 3 at the default Intent 4 gives a total of
                ' 12.
                If value < 0 Then
                    value = 0
                End If

                _Level = value

                _TotIntent = _Level * _Intent

            End Set
        End Property

        Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
            ' Text output goes through ToJsonText, so the Resp key and the failure when no value
            ' is stored apply here too.
            Return ToJsonText(JsnTxt, WithFormat)
        End Function

        Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
            ' Like stream reading, writing to a stream returns False.
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Database call result sent as a flat JSON object with six keys. It implements only the
    ''' converter interface, but it has the same FromJsonText, SetItemDataFromJsnObj,
    ''' SetJsnObjFromItemData and ToJsonText methods as the envelope, as ordinary public members.
    ''' </summary>
    Public Class TmxDbAccResult
        Implements IKsJsnConvert
        'Not Supported: Implements IKsJsnItem

        Private Const cMyTmxType As String = "TmxDallavelDbResult"

        ''' <summary>
        ''' JSON key names. Reading and writing use the same constants, so renaming one changes the
        ''' wire format in both directions.
        ''' </summary>
        Private Const cNmeNewRowI32 As String = "NewRowI32"
        Private Const cNmeNewRowI64 As String = "NewRowI64"
        Private Const cNmeDbRetVal As String = "RetVal"
        Private Const cNmeDbMessage As String = "DbMessage"
        Private Const cNmeIsError As String = "IsError"
        Private Const cNmeErrorTitl As String = "ErrorTitle"

        Private _Intent As Integer = 4
        Private _Level As Integer = 0
        Private _TotIntent As Integer = 0

        Private _NewRowID As Integer          'The ID generated (if so) at last Insert.
        Private _NewRowIDbi As Int64            'The ID generated (if so) at last Insert in the case of a big integer.
        Private _DbRetVal As Integer        'DB (Stored Procedure)'s return value.
        Private _DbMsg As String = String.Empty  'DB (Stored Procedure)'s message at end execution.
        Private _IsError As Boolean         'Flag indicating that there is a DB (Stored Procedure)'s error.
        Private _ErrTitle As String = String.Empty  'DB (Stored Procedure)'s error title.


#Region "   New(<signature>)    "

        ''' <summary>
        ''' Leaves every number 0, IsError False and both strings empty, which are the field
        ''' defaults.
        ''' </summary>
        Public Sub New()
            'NOP
        End Sub

        ''' <summary>
        ''' Each overload sets all six properties and zeroes whichever row ID it does not take, so a
        ''' constructor leaves at most one of NewRowIDi32 and NewRowIDi64 non-zero.
        ''' </summary>
        Public Sub New(ByVal xDbRetVal As Integer)
            DbRetVal = xDbRetVal
            DbMessage = String.Empty
            IsError = False
            ErrTitle = String.Empty
            NewRowIDi32 = 0
            NewRowIDi64 = 0
        End Sub

        ''' <summary>
        ''' With an Integer argument, for example New(0, 15), overload resolution picks this version
        ''' and NewRowIDi64 stays 0; passing an Int64 such as 15L fills NewRowIDi64 instead.
        ''' </summary>
        Public Sub New(ByVal xDbRetVal As Integer, ByVal xNewRowID As Integer)
            DbRetVal = xDbRetVal
            DbMessage = String.Empty
            IsError = False
            ErrTitle = String.Empty
            NewRowIDi32 = xNewRowID
            NewRowIDi64 = 0
        End Sub

        Public Sub New(ByVal xDbRetVal As Integer, ByVal xNewRowID As Int64)
            DbRetVal = xDbRetVal
            DbMessage = String.Empty
            IsError = False
            ErrTitle = String.Empty
            NewRowIDi32 = 0
            NewRowIDi64 = xNewRowID
        End Sub

        Public Sub New(ByVal xDbRetVal As Integer, ByVal xDbMsg As String, ByVal xNewRowID As Integer)
            DbRetVal = xDbRetVal
            DbMessage = xDbMsg
            IsError = False
            ErrTitle = String.Empty
            NewRowIDi32 = xNewRowID
            NewRowIDi64 = 0
        End Sub

        Public Sub New(ByVal xDbRetVal As Integer, ByVal xDbMsg As String, ByVal xNewRowID As Int64)
            DbRetVal = xDbRetVal
            DbMessage = xDbMsg
            IsError = False
            ErrTitle = String.Empty
            NewRowIDi32 = 0
            NewRowIDi64 = xNewRowID
        End Sub

        ''' <summary>
        ''' Error form: both row IDs are zeroed, and the setters trim the message and title text.
        ''' </summary>
        Public Sub New(ByVal xDbRetVal As Integer, ByVal xDbMsg As String, ByVal xIsError As Boolean, ByVal xErrTitle As String)
            DbRetVal = xDbRetVal
            DbMessage = xDbMsg
            IsError = xIsError
            ErrTitle = xErrTitle
            NewRowIDi32 = 0
            NewRowIDi64 = 0
        End Sub

#End Region    ' -- - --  New(<signature>)    -- - --

        ''' <summary>
        ''' The type tag is a constant and is not among the keys SetJsnObjFromItemData writes, so it
        ''' cannot be read back from JSON.
        ''' </summary>
        Public ReadOnly Property DallavelType() As String
            Get
                DallavelType = cMyTmxType
            End Get
        End Property


        Public Property NewRowIDi32() As Integer
            Get
                NewRowIDi32 = _NewRowID
            End Get
            Set(ByVal Value As Integer)
                _NewRowID = Value
            End Set
        End Property

        Public Property NewRowIDi64() As Int64
            Get
                NewRowIDi64 = _NewRowIDbi
            End Get
            Set(ByVal Value As Int64)
                _NewRowIDbi = Value
            End Set
        End Property

        Public Property DbRetVal() As Integer
            Get
                DbRetVal = _DbRetVal
            End Get
            Set(ByVal Value As Integer)
                _DbRetVal = Value
            End Set
        End Property

        Public Property DbMessage() As String
            Get
                DbMessage = _DbMsg
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes "" and surrounding blanks are dropped, the same rule ErrTitle
                ' uses.
                _DbMsg = (String.Empty & Value).Trim
            End Set
        End Property

        Public Property IsError() As Boolean
            Get
                IsError = _IsError
            End Get
            Set(ByVal Value As Boolean)
                _IsError = Value
            End Set
        End Property

        Public Property ErrTitle() As String
            Get
                ErrTitle = _ErrTitle
            End Get
            Set(ByVal Value As String)
                _ErrTitle = (String.Empty & Value).Trim
            End Set
        End Property

        ' IKsJsnItem:  -   --   --   --   --   --   --   --   --   --   --   --   --   --   --   --

        Public Function FromJsonText(ByVal JsnText As String) As Boolean
            ' Parses into a fresh object before mapping keys; unparsable text returns False and
            ' leaves every property as it was.
            Try
                Dim aJsnObj As New KsJsnObject
                If aJsnObj.FromJson(JsnText) Then
                    FromJsonText = SetItemDataFromJsnObj(aJsnObj)
                Else
                    FromJsonText = False
                End If
            Catch ex As Exception
                FromJsonText = False
            End Try
        End Function

        ''' <summary>
        ''' Reads the six keys in a fixed order through the handler, passing each property as the
        ''' target. Only a KsJsnObject is accepted, since any other type fails the cast and returns
        ''' False. The flag's state after the six reads becomes the result.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean
            Try
                SetItemDataFromJsnObj = True
                Dim aKsJsnObj As KsJsnObject = CType(JsnObj, KsJsnObject)

                Dim aTmxJsnObjHndlr As New TmxJsonObjHandler
                Dim aFlgBool As New FlgBoolean(True)
                aFlgBool.TriggerTrue = False

                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjInt32(aKsJsnObj, cNmeNewRowI32, NewRowIDi32)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjInt64(aKsJsnObj, cNmeNewRowI64, NewRowIDi64)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjInt32(aKsJsnObj, cNmeDbRetVal, DbRetVal)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjString(aKsJsnObj, cNmeDbMessage, DbMessage)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjBool(aKsJsnObj, cNmeIsError, IsError)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjString(aKsJsnObj, cNmeErrorTitl, ErrTitle)

                SetItemDataFromJsnObj = aFlgBool.BoolVal
            Catch ex As Exception
                SetItemDataFromJsnObj = False
            End Try
        End Function

        ''' <summary>
        ''' Writes the six properties under their key names into a new object. JsnObj receives that
        ''' object only when the flag reports success; otherwise, and on any exception, it is set to
        ''' Nothing.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean
            Try
                SetJsnObjFromItemData = True
                Dim aKsJsnObj As New KsJsnObject

                Dim aTmxJsnObjHndlr As New TmxJsonObjHandler
                Dim aFlgBool As New FlgBoolean(True)
                aFlgBool.TriggerTrue = False

                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjInt32(aKsJsnObj, cNmeNewRowI32, NewRowIDi32)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjInt64(aKsJsnObj, cNmeNewRowI64, NewRowIDi64)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjInt32(aKsJsnObj, cNmeDbRetVal, DbRetVal)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjString(aKsJsnObj, cNmeDbMessage, DbMessage)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjBool(aKsJsnObj, cNmeIsError, IsError)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjString(aKsJsnObj, cNmeErrorTitl, ErrTitle)

                If aFlgBool.BoolVal Then
                    JsnObj = aKsJsnObj
                Else
                    JsnObj = Nothing
                End If

                SetJsnObjFromItemData = aFlgBool.BoolVal

            Catch ex As Exception
                JsnObj = Nothing
                SetJsnObjFromItemData = False
            End Try
        End Function

        ''' <summary>
        ''' Text is produced by building the object first and letting it write itself, and
        ''' WithFormat affects only that last step. A failed build leaves JsnText unchanged, while
        ''' an exception clears it.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean
            Try
                Dim aDtaTrnspObj As IKsJsnConvert = Nothing
                If SetJsnObjFromItemData(aDtaTrnspObj) Then
                    ToJsonText = aDtaTrnspObj.ToJson(JsnText, WithFormat)
                Else
                    ToJsonText = False
                End If
            Catch ex As Exception
                JsnText = String.Empty
                ToJsonText = False
            End Try
        End Function

        ' IKsJsnConv:  -   --   --   --   --   --   --   --   --   --   --   --   --   --   --   --
        Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
            ' Parsing from a string routes through FromJsonText, which holds the key layout.
            Return FromJsonText(JsnTxt)
        End Function

        Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
            ' Stream input is not handled and returns False.
            Return False
        End Function

        Public Property Intent As Integer Implements IKsJsnConvert.Intent
            Get
                Intent = _Intent
            End Get
            Set(ByVal value As Integer)
                ' Clamps negative values to 0 and keeps the total in step; Intent 2 at Level 5
                ' gives a total of 10.
                If value < 0 Then
                    value = 0
                End If

                _Intent = value

                _TotIntent = _Level * _Intent

            End Set
        End Property

        Public Property Level As Integer Implements IKsJsnConvert.Level
            Get
                Level = _Level
            End Get
            Set(ByVal value As Integer)
                ' Same clamping as Intent; a negative Level stores 0 and makes the total 0
                ' whatever the width.
                If value < 0 Then
                    value = 0
                End If

                _Level = value

                _TotIntent = _Level * _Intent

            End Set
        End Property

        Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
            ' Writing text goes through ToJsonText and therefore through SetJsnObjFromItemData.
            Return ToJsonText(JsnTxt, WithFormat)
        End Function

        Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Error description written as a flat JSON object with keys Code, Title, Msg, Show, Buttons
    ''' and Source. Unlike the result class, it parses and writes directly in FromJson and ToJson.
    ''' MyType is the Type tag that GetErrRespObj puts on the envelope.
    ''' </summary>
    Public Class TmxDallavelErrorObj
        Implements IKsJsnConvert
        'Not Supported: Implements IKsJsnItem

        Public Const MyType As String = "TmxDallavelErrorObj"

        ''' <summary>
        ''' Key names shared by FromJson and ToJson, so both directions use the same wire layout.
        ''' </summary>
        Private Const cNmeCode As String = "Code"
        Private Const cNmeTitle As String = "Title"
        Private Const cNmeMsg As String = "Msg"
        Private Const cNmeShow As String = "Show"
        Private Const cNmeButtons As String = "Buttons"
        Private Const cNmeSource As String = "Source"

        Private _Intent As Integer = 4
        Private _Level As Integer = 0
        Private _TotIntent As Integer = 0

        Private _Code As Integer
        Private _Title As String = String.Empty
        Private _Msg As String = String.Empty
        Private _Show As Boolean
        Private _Buttons As Integer = 0
        Private _Source As String = String.Empty

        Public Sub New()
            'NOP!
        End Sub

        ''' <summary>
        ''' Constructors assign through the properties, so message and title are trimmed. None of
        ''' the constructors sets ErrSource, which stays empty until assigned.
        ''' </summary>
        Public Sub New(ByVal xErrCode As Integer, ByVal xErrMsg As String)
            ErrCode = xErrCode
            ErrMessage = xErrMsg
        End Sub

        Public Sub New(ByVal xErrCode As Integer, _
                       ByVal xErrMsg As String, _
                       ByVal xErrTitle As String)
            ErrCode = xErrCode
            ErrMessage = xErrMsg
            ErrTitle = xErrTitle
        End Sub

        Public Sub New(ByVal xErrCode As Integer, _
                       ByVal xErrMsg As String, _
                       ByVal xErrTitle As String, _
                       ByVal xShowErr As Boolean)
            ErrCode = xErrCode
            ErrMessage = xErrMsg
            ErrTitle = xErrTitle
            ShowErr = xShowErr
        End Sub

        Public Sub New(ByVal xErrCode As Integer, _
                       ByVal xErrMsg As String, _
                       ByVal xErrTitle As String, _
                       ByVal xShowErr As Boolean, _
                       ByVal xErrMsgBtns As Integer)
            ErrCode = xErrCode
            ErrMessage = xErrMsg
            ErrTitle = xErrTitle
            ShowErr = xShowErr
            ErrMsgButtons = xErrMsgBtns
        End Sub

        Public Property ErrCode() As Integer
            Get
                ErrCode = _Code
            End Get
            Set(ByVal Value As Integer)
                _Code = Value
            End Set
        End Property

        Public Property ErrTitle() As String
            Get
                ErrTitle = _Title
            End Get
            Set(ByVal Value As String)
                _Title = (String.Empty & Value).Trim
            End Set
        End Property

        Public Property ErrMessage() As String
            Get
                ErrMessage = _Msg
            End Get
            Set(ByVal Value As String)
                _Msg = (String.Empty & Value).Trim
            End Set
        End Property

        Public Property ShowErr() As Boolean
            Get
                ShowErr = _Show
            End Get
            Set(ByVal Value As Boolean)
                _Show = Value
            End Set
        End Property

        Public Property ErrMsgButtons() As Integer
            Get
                ErrMsgButtons = _Buttons
            End Get
            Set(ByVal Value As Integer)
                _Buttons = Value
            End Set
        End Property

        Public Property ErrSource() As String
            Get
                ErrSource = _Source
            End Get
            Set(ByVal Value As String)
                _Source = (String.Empty & Value).Trim
            End Set
        End Property

        ' IKsJsnConv:  -   --   --   --   --   --   --   --   --   --   --   --   --   --   --   --
        Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
            ' Parses into a local object first, so bad text returns False before any property
            ' changes. After that the six keys are read in order, each result going into the same
            ' flag, whose final value is returned.
            Try
                FromJson = True
                Dim aKsJsnObj As New KsJsnObject
                If Not aKsJsnObj.FromJson(JsnTxt) Then
                    FromJson = False
                    Exit Function
                End If

                Dim aTmxJsnObjHndlr As New TmxJsonObjHandler
                Dim aFlgBool As New FlgBoolean(True)
                aFlgBool.TriggerTrue = False

                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjInt32(aKsJsnObj, cNmeCode, ErrCode)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjString(aKsJsnObj, cNmeTitle, ErrTitle)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjString(aKsJsnObj, cNmeMsg, ErrMessage)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjBool(aKsJsnObj, cNmeShow, ShowErr)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjInt32(aKsJsnObj, cNmeButtons, ErrMsgButtons)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.GetValOfObjString(aKsJsnObj, cNmeSource, ErrSource)

                FromJson = aFlgBool.BoolVal

            Catch ex As Exception
                FromJson = False
            End Try
        End Function

        Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
            ' Stream input is not handled and returns False.
            Return False
        End Function

        Public Property Intent As Integer Implements IKsJsnConvert.Intent
            Get
                Intent = _Intent
            End Get
            Set(ByVal value As Integer)
                ' Negative widths are clamped to 0, and the total becomes _Level times the new
                ' width.
                If value < 0 Then
                    value = 0
                End If

                _Intent = value

                _TotIntent = _Level * _Intent

            End Set
        End Property

        Public Property Level As Integer Implements IKsJsnConvert.Level
            Get
                Level = _Level
            End Get
            Set(ByVal value As Integer)
                ' Negative levels are clamped to 0; Level 2 at the default Intent 4 gives a total
                ' of 8.
                If value < 0 Then
                    value = 0
                End If

                _Level = value

                _TotIntent = _Level * _Intent

            End Set
        End Property

        Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
            ' Builds the object from the six properties and writes text only when the flag reports
            ' success. On failure or exception JsnTxt is left as it was.
            Try
                ToJson = True
                Dim aKsJsnObj As New KsJsnObject

                Dim aTmxJsnObjHndlr As New TmxJsonObjHandler
                Dim aFlgBool As New FlgBoolean(True)
                aFlgBool.TriggerTrue = False

                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjInt32(aKsJsnObj, cNmeCode, ErrCode)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjString(aKsJsnObj, cNmeTitle, ErrTitle)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjString(aKsJsnObj, cNmeMsg, ErrMessage)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjBool(aKsJsnObj, cNmeShow, ShowErr)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjInt32(aKsJsnObj, cNmeButtons, ErrMsgButtons)
                aFlgBool.BoolVal = aTmxJsnObjHndlr.SetValOfObjString(aKsJsnObj, cNmeSource, ErrSource)

                If aFlgBool.BoolVal Then
                    ToJson = aKsJsnObj.ToJson(JsnTxt, WithFormat)
                Else
                    ToJson = False
                End If

            Catch ex As Exception
                ToJson = False
            End Try
        End Function

        Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
            ' Stream output is not handled and returns False.
            Return False
        End Function

        ''' <summary>
        ''' The shorter overloads fill the missing arguments with an empty title, ShowErr False and
        ''' button value 0, then call the five-argument form. Synchronized on a Shared method locks
        ''' on the type, and the nested call from the same thread re-enters that lock.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Shared Function GetErrRespObj(ByVal xErrNr As Integer, _
                                                ByVal xErrMsg As String) As TmxDallavelResponse
            Return GetErrRespObj(xErrNr, xErrMsg, String.Empty, False, 0)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Shared Function GetErrRespObj(ByVal xErrNr As Integer, _
                                                ByVal xErrMsg As String, _
                                                ByVal xErrTitle As String) As TmxDallavelResponse
            Return GetErrRespObj(xErrNr, xErrMsg, xErrTitle, False, 0)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Shared Function GetErrRespObj(ByVal xErrNr As Integer, _
                                                ByVal xErrMsg As String, _
                                                ByVal xErrTitle As String, _
                                                ByVal xShowErr As Boolean) As TmxDallavelResponse
            Return GetErrRespObj(xErrNr, xErrMsg, xErrTitle, xShowErr, 0)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Shared Function GetErrRespObj(ByVal xErrNr As Integer, _
                                                ByVal xErrMsg As String, _
                                                ByVal xErrTitle As String, _
                                                ByVal xShowErr As Boolean, _
                                                ByVal xMsgBtns As Integer) As TmxDallavelResponse

            ' Builds the error object, tags a new envelope with MyType and stores the error
            ' through SetValue; because the error class implements only IKsJsnConvert, that
            ' overload runs and copies the error as a parsed KsJsnObject. Command stays empty. The
            ' Boolean returned by SetValue is not checked, so a failed copy still returns the
            ' tagged envelope with no RespValue.
            Try
                Dim aErrVal As New TmxDallavelErrorObj(xErrNr, xErrMsg, xErrTitle, xShowErr, xMsgBtns)
                Dim arcErrResp As New TmxDallavelResponse
                arcErrResp.Type = TmxDallavelErrorObj.MyType
                arcErrResp.SetValue(aErrVal)

                Return arcErrResp
            Catch ex As Exception
                ' Any exception yields a bare envelope with empty Command and Type and no value,
                ' which SetJsnObjFromItemData then refuses to serialize.
                Return New TmxDallavelResponse
            End Try
        End Function

    End Class

End Namespace
