' Holds the live state of a task and the extra result details for a finished task, and moves both
' between processes. The live state is the id, the error number and text, the current action, up
' to two progress ranges, and the ready and abort flags. The result details are the data length
' and type, the crypt/compression flag and type, two hashes and a native data type. Each data
' class writes a line-based data string (ToDataString, read back by FromDataString or
' FormDataString) and JSON (ToJsonText builds a fresh object through SetJsnObjFromItemData;
' FromJsonText parses and hands the object to SetItemDataFromJsnObj). Setters trim strings and
' keep progress ranges consistent, but most loading paths write the backing fields directly and
' skip those checks. The converters report failure as False or an empty string instead of
' throwing; TmxTaskAbortException is the type meant to be thrown.
Namespace FktHdl
    ''' <summary>Represents a task progress information set for the ResultInfoSet
    ''' This set is includet into the task progress information, if the task has finished successfull.
    ''' This set delivers information about the original type of the binary data to be transferred, a hash value
    ''' to ensure the integrity of the data.
    ''' </summary>
    ''' <remarks>MUST always be used in conjunction with the task progress info set!!!</remarks>
    Public Class TmxProgressResultInfoSet
        Implements ObleZa.Common.Json.IKsJsnItem

        ''' <summary>Exact length of the data, if various pages are transferred. A 0 shows, that more than one page transfer and no check can be made</summary>
        Private Const cNmeDataLen As String = "DataLen"

        ''' <summary>String that delivers the originator type of the data</summary>
        Private Const cNmeDataType As String = "DataType"

        ''' <summary>Uses 1 or 0. Compression also counts here. See TmxCrptCmpr.vb source</summary>
        Private Const cNmeIsCrypt As String = "IsCrypt"

        ''' <summary>string that describes the crption/compression type applied. See TmxCrptCmpr</summary>
        Private Const cNmeCrptTyp As String = "CrypTyp"

        ''' <summary>String holding the original hash value of the data</summary>
        Private Const cNmeDataHsh As String = "DataHash"

        ''' <summary>Hash value of the crypted/compressed data. Should be 0 for dopy only processes!</summary>
        Private Const cNmeCrptHsh As String = "CrypHash"

        ''' <summary>String holding a belated information that the task is not ready yet. Is separatly set, if this is the case.</summary>
        Private Const cNmeNotReady As String = "TaskNotReady"

        ''' <summary>
        ''' JSON key for the native data type, which is stored there as the enum's integer value.
        ''' </summary>
        Private Const cNmeNativDT As String = "NativeDataType"

        Private _DataLen As Long
        Private _DataType As String
        ''' <summary>
        ''' Kept as the text "1" or "0" so ToDataString can emit it unchanged. IsCrypted reads True
        ''' only for exactly "1", so any other text taken in by FormDataString counts as False.
        ''' </summary>
        Private _IsCrypted As String
        Private _CryptionType As String
        Private _DataHash As String
        Private _CrptHash As String
        ''' <summary>
        ''' Appears in the data string only as an extra 103 line when True. FormDataString clears it
        ''' first and sets it again only if that line is present.
        ''' </summary>
        Private _TaskNotReady As Boolean

        ''' <summary>The nativ type, if data needs to be converted. see QuavitoProgressHdlr.QuavitoPrgHdrNativeType</summary>
        Private _NativeDataType As QuavitoProgressHdlr.QuavitoPrgHdrNativeType

        ''' <summary>
        ''' Defaults describe unencrypted binary data with no hashes. _DataLen starts at 0 and
        ''' _TaskNotReady at False through the language defaults.
        ''' </summary>
        Sub New()
            _DataType = String.Empty
            _IsCrypted = "0"
            _CryptionType = String.Empty
            _DataHash = String.Empty
            _CrptHash = String.Empty
            _NativeDataType = QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary
        End Sub

        Public Property DataLength As Long
            Get
                Return _DataLen
            End Get
            Set(ByVal value As Long)
                _DataLen = value
            End Set
        End Property

        Public Property DataType As String
            Get
                Return _DataType
            End Get
            Set(ByVal value As String)
                ' Prepending String.Empty turns Nothing into an empty string before Trim, so the
                ' field does not take Nothing from this setter. The other string setters in this
                ' file follow the same pattern.
                _DataType = (String.Empty & value).Trim
            End Set
        End Property

        Public Property IsCrypted As Boolean
            Get
                Return _IsCrypted.Equals("1")
            End Get
            Set(ByVal value As Boolean)
                ' Writes the canonical "1"/"0" form, so a value set through this property
                ' round-trips through the data string unchanged.
                If value Then _IsCrypted = "1" Else _IsCrypted = "0"
            End Set
        End Property

        Public Property CryptionType As String
            Get
                Return _CryptionType
            End Get
            Set(ByVal value As String)
                _CryptionType = (String.Empty & value).Trim
            End Set
        End Property

        Public Property DataHash As String
            Get
                Return _DataHash
            End Get
            Set(ByVal value As String)
                _DataHash = (String.Empty & value).Trim
            End Set
        End Property

        Public Property CryptHash As String
            Get
                Return _CrptHash
            End Get
            Set(ByVal value As String)
                _CrptHash = (String.Empty & value).Trim
            End Set
        End Property

        Public Property TaskNotReady As Boolean
            Get
                Return _TaskNotReady
            End Get
            Set(ByVal value As Boolean)
                _TaskNotReady = value
            End Set
        End Property

        Public Property NativeDataType As QuavitoProgressHdlr.QuavitoPrgHdrNativeType
            Get
                Return _NativeDataType
            End Get
            Set(ByVal value As QuavitoProgressHdlr.QuavitoPrgHdrNativeType)
                _NativeDataType = value
            End Set
        End Property

        ''' <summary>
        ''' The literal False passed to the ByRef flag is only a temporary, so the success flag is
        ''' lost and a failure shows only as an empty string.
        ''' </summary>
        Public Overloads Function ToDataString() As String
            Return Me.ToDataString(False)
        End Function

        Public Overloads Function ToDataString(ByRef IsOk As Boolean) As String
            Try
                Dim sBufr As String = String.Empty

                ' Each line is a three-digit function number, a '#' and the value; for example, a
                ' length of 1024 gives "002#1024". The enum in the 009 line is concatenated as its
                ' numeric value, which FormDataString parses back with Integer.Parse. Values must
                ' not contain line breaks, because the reader splits on them.
                sBufr = "002#" & _DataLen.ToString & vbCrLf _
                     & "004#" & DataType & vbCrLf _
                     & "005#" & _IsCrypted & vbCrLf _
                     & "006#" & CryptionType & vbCrLf _
                     & "007#" & DataHash & vbCrLf _
                     & "008#" & CryptHash & vbCrLf _
                     & "009#" & NativeDataType

                ' Appended last and only when set, so a finished task yields seven lines and a
                ' not-ready one eight.
                If (_TaskNotReady) Then
                    sBufr &= vbCrLf & "103#" & "Task not ready"
                End If

                ' IsOk is assigned on both paths: True here and False in the Catch.
                IsOk = True
                Return sBufr
            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

        ''' <summary>Beside misplaces or unrecognized requests, child projects are free to define their own requests
        ''' and retrieve the result within the Result Info Set.</summary>
        Public Function FormDataString(ByVal Data As String) As Boolean
            ' Reads lines in the ToDataString layout. Unknown numbers and malformed lines are
            ' skipped one at a time, so the result is True even when nothing matched; a null Data
            ' (the StringReader constructor throws) gives False. Fields whose lines are absent
            ' keep their earlier values, except TaskNotReady.
            Try
                Dim TxtRdr As System.IO.StringReader = New System.IO.StringReader(Data)
                Dim sLn As String = Nothing
                Dim iFkt As Integer = 0                                  ' Die Funktion
                Dim sArg As String = String.Empty                        ' Die dazugeh. Parameter

                ' Reset because the 103 line is written only when the flag is set; without this, a
                ' reused object would stay not-ready after reading a finished task.
                TaskNotReady = False

                Do                                                       ' Jetzt bis zum Schluß alle Zeilen überprüfen
                    sLn = TxtRdr.ReadLine
                    ' Empty lines are skipped. The Nothing returned at the end of the text also
                    ' ends the loop through the Until check.
                    If (Not String.IsNullOrEmpty(sLn)) Then              ' Wir analysieren nur Definitionen
                        iFkt = 0                                         ' Vorbelegung für nun eine ungültige Funktionsnummer
                        sArg = String.Empty                              ' Initial löschen, sonst bleibt er bei UnterstrichArg stehen
                        Try
                            ' Characters 0 to 2 give the number and everything from index 4 gives
                            ' the argument; the separator at index 3 is not checked. For example,
                            ' "103#Task not ready" gives 103 and "Task not ready". A line shorter
                            ' than four characters or with a non-numeric prefix throws here and
                            ' becomes number 0, which no Case matches.
                            iFkt = Integer.Parse(sLn.Substring(0, 3))    ' Die 3 Stellen als Funktion auslesen
                            sArg = sLn.Substring(4)                      ' Der Rest ist für das Argument
                        Catch ex As Exception
                            iFkt = 0
                            sArg = String.Empty
                        End Try
                        Try
                            Select Case iFkt
                                ' The length goes straight into the field. A non-numeric argument
                                ' throws into the surrounding Catch, which skips only this line.
                                Case 2 : _DataLen = Long.Parse(sArg)
                                Case 4 : DataType = sArg
                                ' Stored as given, without trimming or checking; only the exact
                                ' text "1" later reads as crypted.
                                Case 5 : _IsCrypted = sArg
                                Case 6 : CryptionType = sArg
                                Case 7 : DataHash = sArg
                                Case 8 : CryptHash = sArg
                                Case 9
                                    Try
                                        ' Has its own Try so a bad value leaves the previous
                                        ' native type in place. An integer outside the enum's
                                        ' named values is still accepted by CType.
                                        NativeDataType = CType(Integer.Parse(sArg), QuavitoProgressHdlr.QuavitoPrgHdrNativeType)
                                    Catch ex As Exception
                                    End Try
                                ' The argument text is not used; the presence of a 103 line alone
                                ' marks the task as not ready.
                                Case 103 : TaskNotReady = True
                            End Select
                        Catch ex As Exception
                        End Try

                    End If

                Loop Until sLn Is Nothing

                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Parses into a fresh KsJsnObject and copies values in only if parsing succeeded. A parse
        ''' failure or an exception returns False without touching the fields.
        ''' </summary>
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
            Try
                Dim JsnObj As ObleZa.Common.Json.KsJsnObject = New ObleZa.Common.Json.KsJsnObject

                If (JsnObj.FromJson(JsnText)) Then
                    Return Me.SetItemDataFromJsnObj(JsnObj)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Loads every key into this object, reading the native type through the local iVal. The
        ''' result is AndBuff.BoolVal after all lookups; how the flag combines the individual
        ''' results is decided inside FlgBoolean.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
            Try
                Dim IsOk As Boolean = True
                ' Narrowing from the interface to KsJsnObject happens at run time; any other
                ' implementation throws here and the Catch returns False.
                Dim TheJsn As ObleZa.Common.Json.KsJsnObject = JsnObj
                Dim JsnValHdl As Weltenor.Common.JSON.TmxJsonObjHandler = New Weltenor.Common.JSON.TmxJsonObjHandler
                Dim AndBuff As Weltenor.Common.JSON.FlgBoolean = New Weltenor.Common.JSON.FlgBoolean(True)
                Dim iVal As Int32
                AndBuff.TriggerTrue = False

                With JsnValHdl
                    ' Properties are passed as arguments. If the handler takes them ByRef, Visual
                    ' Basic writes the result back through each setter, so the trimming in those
                    ' setters also applies to loaded strings.
                    AndBuff.BoolVal = .GetValOfObjInt64(TheJsn, cNmeDataLen, Me.DataLength)
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeDataType, Me.DataType)
                    AndBuff.BoolVal = .GetValOfObjBool(TheJsn, cNmeIsCrypt, Me.IsCrypted)
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeCrptTyp, Me.CryptionType)
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeDataHsh, Me.DataHash)
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeCrptHsh, Me.CryptHash)
                    AndBuff.BoolVal = .GetValOfObjBool(TheJsn, cNmeNotReady, Me.TaskNotReady)
                    ' iVal starts at 0. If the handler leaves it untouched, the next line sets the
                    ' native type to the enum value 0 instead of keeping the current one.
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmeNativDT, iVal)
                    NativeDataType = CType(iVal, QuavitoProgressHdlr.QuavitoPrgHdrNativeType)
                End With

                Return AndBuff.BoolVal

            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Writes all eight values under their keys into a new KsJsnObject, with the native type as
        ''' its integer value. JsnObj receives the object only when AndBuff ends True and is
        ''' otherwise set to Nothing, which ToJsonText relies on.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData
            Try
                Dim IsOk As Boolean = True
                Dim TheJsn As ObleZa.Common.Json.KsJsnObject = New ObleZa.Common.Json.KsJsnObject
                Dim JsnValHdl As Weltenor.Common.JSON.TmxJsonObjHandler = New Weltenor.Common.JSON.TmxJsonObjHandler
                Dim AndBuff As Weltenor.Common.JSON.FlgBoolean = New Weltenor.Common.JSON.FlgBoolean(True)
                AndBuff.TriggerTrue = False

                With JsnValHdl
                    AndBuff.BoolVal = .SetValOfObjInt64(TheJsn, cNmeDataLen, Me.DataLength)
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeDataType, Me.DataType)
                    AndBuff.BoolVal = .SetValOfObjBool(TheJsn, cNmeIsCrypt, Me.IsCrypted)
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeCrptTyp, Me.CryptionType)
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeDataHsh, Me.DataHash)
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeCrptHsh, Me.CryptHash)
                    AndBuff.BoolVal = .SetValOfObjBool(TheJsn, cNmeNotReady, Me.TaskNotReady)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmeNativDT, CInt(Me.NativeDataType))

                End With

                If (AndBuff.BoolVal) Then JsnObj = TheJsn Else JsnObj = Nothing

                Return AndBuff.BoolVal

            Catch ex As Exception
                JsnObj = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds the object with SetJsnObjFromItemData and lets it produce the text. When building
        ''' fails, JsnText keeps its previous content; it is cleared only when an exception is
        ''' caught.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
            Try
                Dim JsnObj As ObleZa.Common.Json.IKsJsnConvert = Nothing

                If (Me.SetJsnObjFromItemData(JsnObj)) Then
                    Return JsnObj.ToJson(JsnText, WithFormat)
                Else
                    Return False
                End If
            Catch ex As Exception
                JsnText = String.Empty
                Return False
            End Try

        End Function


    End Class


    ''' <summary>Represents a task progress information.
    ''' Access to this structure is to be provided synchronized by the using class.
    ''' <para>Transfer is possible as datastring and by Json format. API Version 1</para> 
    ''' </summary>
    Public Class TmxProgressInfo
        Implements ObleZa.Common.Json.IKsJsnItem


        ''' <summary>Constant holding the name of the task id value</summary>
        Private Const cNmeTaskID As String = "TaskID"

        ''' <summary>Constant holding the name of the task error number value</summary>
        Private Const cNmeErrNr As String = "TaskErrNr"

        ''' <summary>Constant holding the name of the task error message</summary>
        Private Const cNmeErrMsg As String = "TaskErrMsg"

        ''' <summary>Constant holding the name of the progess 1 valid or in use value</summary>
        Private Const cNmePrg1Use As String = "Prg1Use"

        ''' <summary>Constant holding the name of the progress 1 minimum value</summary>
        Private Const cNmePrg1Min As String = "Prg1Min"

        ''' <summary>Constant holding the name of the progress 1 maximum value</summary>
        Private Const cNmePrg1Max As String = "Prg1Max"

        ''' <summary>Constant holding the name of the progress 1 crnt position</summary>
        Private Const cNmePrg1Crt As String = "Prg1Crt"

        ''' <summary>Constant holding the name of the progess 2 bar valid or in use value</summary>
        Private Const cNmePrg2Use As String = "Prg2Use"

        ''' <summary>Constant holding the name of the progress 2 minimum value</summary>
        Private Const cNmePrg2Min As String = "Prg2Min"

        ''' <summary>Constant holding the name of the progress 2 maximum value</summary>
        Private Const cNmePrg2Max As String = "Prg2Max"

        ''' <summary>Constant holding the name of the progress 2 crnt position</summary>
        Private Const cNmePrg2Crt As String = "Prg2Crt"

        ''' <summary>Constant holding the name of the is ready value</summary>
        Private Const cNmeIsReady As String = "IsReady"

        ''' <summary>Constant holding the name of the current action value</summary>
        Private Const cNmeCrtActn As String = "CrntActn"

        ''' <summary>Constant holding the name of the data identification value</summary>
        Private Const cNmeDataID As String = "DataId"

        ''' <summary>Constant holding the name of the is to abort value</summary>
        Private Const cNmeToAbort As String = "IsToAbort"

        ''' <summary>MANDATORY: tmxDataType string required for the TmxProcessHandler. Because no Reflection is available</summary>
        Public Const MyApiType As String = "TmxTskPrgrInfo"


        ' ########################################################################################################
        ' / Interne Dokumentation
        ' / Es werden nun 2 ProgressBars unterstützt, nicht jedoch mehr.
        ' ########################################################################################################

        ''' <summary>Access object to synchronize task execution information data </summary>
        Private _ThrdObj As Object = New Object
        ''' <summary>
        ''' Each new instance gets its own GUID as task id. The TaskID setter also falls back to a
        ''' fresh GUID for empty input.
        ''' </summary>
        Private _TaskID As String = System.Guid.NewGuid.ToString
        Private _TaskErrNr As Integer = 0    ' eigener ID-Raum!
        Private _TaskErr As String = String.Empty
        ''' <summary>
        ''' Bar 1 is in use by default and bar 2 is not; both ranges default to 0..100 with the
        ''' position at 0.
        ''' </summary>
        Private _Prg1Use As Boolean = True
        Private _Prg1Min As Integer = 0
        Private _Prg1Max As Integer = 100
        Private _Prg1Crt As Integer = 0
        Private _Prg2Use As Boolean = False
        Private _Prg2Min As Integer = 0
        Private _Prg2Max As Integer = 100
        Private _Prg2Crt As Integer = 0
        Private _IsReady As Boolean = False
        Private _CrntAction As String = String.Empty
        Private _DataID As String = String.Empty
        Private _IsToAbort As Boolean = False

        Public Sub New()
          ' NOP
        End Sub

      ''' <summary>Initialised new object and loads data from given data string</summary>
      ''' <param name="Data">Data storage of this item</param>
      Public Sub New(ByVal Data As String)
        ' The success flag of FromDataString is dropped. On a bad string the object keeps the
        ' fields read before the failure and defaults for the rest.
        Me.FromDataString(Data)
      End Sub

        ''' <summary>
        ''' Max is set before Crnt so the position is clamped against the new range. New(150, 200)
        ''' keeps 150, whereas setting Crnt first would clamp it to the default maximum of 100. The
        ''' minimum stays 0.
        ''' </summary>
        Public Sub New(ByVal Crnt As Integer, ByVal Max As Integer)
            Me.Prg1Max = Max
            Me.Prg1Crt = Crnt
        End Sub

        ''' <summary>
        ''' Uses the same order as the two-argument form for each bar. _Prg2Use is set explicitly,
        ''' although Prg2Crt would also switch it on.
        ''' </summary>
        Public Sub New(ByVal Crnt As Integer, ByVal Max As Integer, ByVal Crnt2 As Integer, ByVal Max2 As Integer)
            Me.Prg1Max = Max
            Me.Prg1Crt = Crnt
            _Prg2Use = True
            Me.Prg2Max = Max2
            Me.Prg2Crt = Crnt2
        End Sub

        ''' <summary>
        ''' The minimum is assigned while the maximum is still the default 100, so ChckMinMax may
        ''' swap them. Min=150 with Max=300 gives 100..150 after the first line, then 100..300 after
        ''' the maximum is set. With Min at most 100, no swap happens on the first line.
        ''' </summary>
        Public Sub New(ByVal Min As Integer, ByVal Crnt As Integer, ByVal Max As Integer, _
                       ByVal Min2 As Integer, ByVal Crnt2 As Integer, ByVal Max2 As Integer)
            Me.Prg1Min = Min
            Me.Prg1Max = Max
            Me.Prg1Crt = Crnt
            _Prg2Use = True
            Me.Prg2Min = Min2
            Me.Prg2Max = Max2
            Me.Prg2Crt = Crnt2
        End Sub

        Public Property TaskID As String
            Get
                Return _TaskID
            End Get
            Set(ByVal value As String)
                ' Trimmed; an empty or Nothing value is replaced by a new GUID.
                _TaskID = (String.Empty & value).Trim
                If (String.IsNullOrEmpty(_TaskID)) Then
                    _TaskID = System.Guid.NewGuid.ToString
                End If
            End Set
        End Property

        Public Property TaskErrNr() As Integer
            Get
                Return _TaskErrNr
            End Get
            Set(ByVal value As Integer)
                _TaskErrNr = value
            End Set
        End Property

        Public Property TaskErr() As String
            Get
                Return _TaskErr
            End Get
            Set(ByVal value As String)
                _TaskErr = (String.Empty & value).Trim
            End Set
        End Property

        Public ReadOnly Property TaskHasError() As Boolean
            Get
                ' Only the number decides: an error text with number 0 does not count as an error.
                Return (_TaskErrNr <> 0)
            End Get
        End Property

        Public Property CrntAction() As String
            Get
                Return _CrntAction
            End Get
            Set(ByVal value As String)
                _CrntAction = (String.Empty & value).Trim
            End Set
        End Property

        Public Property Prg1Use As Boolean
            Get
                Return _Prg1Use
            End Get
            Set(ByVal value As Boolean)
                _Prg1Use = value
            End Set
        End Property

        Public Property Prg1Min() As Integer
            Get
                Return _Prg1Min
            End Get
            Set(ByVal value As Integer)
                _Prg1Min = value
                ' Keeps Min not above Max by swapping when the new value crosses the other bound.
                ' The current position is not re-clamped here, so it may lie outside the range
                ' until Prg1Crt is set again.
                ChckMinMax(_Prg1Min, _Prg1Max)
            End Set
        End Property

        Public Property Prg1Max() As Integer
            Get
                Return _Prg1Max
            End Get
            Set(ByVal value As Integer)
                _Prg1Max = value
                ChckMinMax(_Prg1Min, _Prg1Max)
            End Set
        End Property

        Public Property Prg1Crt() As Integer
            Get
                Return _Prg1Crt
            End Get
            Set(ByVal value As Integer)
                ' Clamped into the current range at assignment: with 0..100, -5 becomes 0 and 250
                ' becomes 100.
                Select Case value
                    Case Is < _Prg1Min : value = _Prg1Min
                    Case Is > _Prg1Max : value = _Prg1Max
                End Select
                _Prg1Crt = value
            End Set
        End Property

        Public Property Prg2Use As Boolean
            Get
                Return _Prg2Use
            End Get
            Set(ByVal value As Boolean)
                _Prg2Use = value
            End Set
        End Property

        Public Property Prg2Min() As Integer
            Get
                Return _Prg2Min
            End Get
            Set(ByVal value As Integer)
                _Prg2Min = value
                ' Same swap rule as bar 1; the bar 2 position is likewise not re-clamped.
                ChckMinMax(_Prg2Min, _Prg2Max)
            End Set
        End Property

        Public Property Prg2Max() As Integer
            Get
                Return _Prg2Max
            End Get
            Set(ByVal value As Integer)
                _Prg2Max = value
                ChckMinMax(_Prg2Min, _Prg2Max)
            End Set
        End Property

        Public Property Prg2Crt() As Integer
            Get
                Return _Prg2Crt
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < _Prg2Min : value = _Prg2Min
                    Case Is > _Prg2Max : value = _Prg2Max
                End Select
                _Prg2Crt = value
                ' Setting a bar 2 position therefore marks bar 2 as in use, even if Prg2Use was
                ' set to False before.
                _Prg2Use = True                                  ' Avoid lameness and mistakes
            End Set
        End Property

        Public Property IsReady() As Boolean
            Get
                Return _IsReady
            End Get
            Set(ByVal Value As Boolean)
                _IsReady = Value
            End Set
        End Property

        Public Property IsToAbort() As Boolean
            Get
                Return _IsToAbort
            End Get
            Set(ByVal Value As Boolean)
                _IsToAbort = Value
            End Set
        End Property

        Public Property DataID As String
            Get
                Return _DataID
            End Get
            Set(ByVal Value As String)
                _DataID = (String.Empty & Value).Trim
            End Set
        End Property

        Public Overloads Function ToDataString() As String
            ' The literal False is only a temporary for the ByRef flag, so a failure shows only as
            ' an empty string.
            Return ToDataString(False)
        End Function

        Public Overloads Function ToDataString(ByRef IsOk As Boolean) As String
            Try
                Dim sBufr As String = String.Empty

                ' Positional format without keys, fifteen lines in this order: id, action, bar 1
                ' use/min/max/current, bar 2 use/min/max/current, ready, abort, data id, error
                ' number, error text. Flags are written as 1 or 0 and the last line has no
                ' trailing line break. FromDataString reads exactly this order, so both must
                ' change together, and no value may contain a line break.
                sBufr = _TaskID & vbCrLf
                sBufr &= CrntAction & vbCrLf
                If (_Prg1Use) Then sBufr &= "1" & vbCrLf Else sBufr &= "0" & vbCrLf
                sBufr &= _Prg1Min.ToString & vbCrLf _
                      & _Prg1Max.ToString & vbCrLf _
                      & _Prg1Crt.ToString & vbCrLf
                If (_Prg2Use) Then sBufr &= "1" & vbCrLf Else sBufr &= "0" & vbCrLf
                sBufr &= _Prg2Min.ToString & vbCrLf _
                      & _Prg2Max.ToString & vbCrLf _
                      & _Prg2Crt.ToString & vbCrLf

                If (_IsReady) Then sBufr &= "1" & vbCrLf Else sBufr &= "0" & vbCrLf
                If (_IsToAbort) Then sBufr &= "1" & vbCrLf Else sBufr &= "0" & vbCrLf

                sBufr &= _DataID & vbCrLf
                sBufr &= _TaskErrNr.ToString & vbCrLf
                sBufr &= _TaskErr

                IsOk = True
                Return sBufr
            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

        Public Function FromDataString(ByVal Data As String) As Boolean
            ' Reads the fifteen lines in ToDataString order. A missing line comes back as Nothing,
            ' which makes Equals or Integer.Parse throw and returns False; fields read before that
            ' point have already been replaced.
            Try
                Dim TmpReader As System.IO.StringReader = New System.IO.StringReader(Data)

                ' Id and action go through their setters (trim, GUID fallback). All later values
                ' are written to the fields directly, so the min/max swap and position clamping do
                ' not apply to loaded data.
                TaskID = TmpReader.ReadLine
                CrntAction = TmpReader.ReadLine
                Me._Prg1Use = TmpReader.ReadLine.Equals("1")
                Me._Prg1Min = Integer.Parse(TmpReader.ReadLine)
                Me._Prg1Max = Integer.Parse(TmpReader.ReadLine)
                Me._Prg1Crt = Integer.Parse(TmpReader.ReadLine)
                Me._Prg2Use = TmpReader.ReadLine.Equals("1")
                Me._Prg2Min = Integer.Parse(TmpReader.ReadLine)
                Me._Prg2Max = Integer.Parse(TmpReader.ReadLine)
                Me._Prg2Crt = Integer.Parse(TmpReader.ReadLine)
                Me._IsReady = TmpReader.ReadLine.Equals("1")
                Me._IsToAbort = TmpReader.ReadLine.Equals("1")
                Me._DataID = TmpReader.ReadLine()
                Me._TaskErrNr = Integer.Parse(TmpReader.ReadLine)
                ' If the text ends after the error number, this reads Nothing and the method still
                ' returns True.
                Me._TaskErr = TmpReader.ReadLine

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    ''' <summary>CNFM: Lokaler Datentyp für den Prozeß-Handler</summary>
    Public ReadOnly Property TmxDataType() As String
      Get
        ' The instance and shared variants return the same literal, so callers can get the type
        ' name with or without an object.
        Return "TmxProgressInfo"
      End Get
    End Property

    ''' <summary>CNFM: Lokaler Datentyp für den Prozeß-Handler</summary>
    Public Shared ReadOnly Property sTmxDataType() As String
      Get
        Return "TmxProgressInfo"
      End Get
    End Property


#Region "helper functions"

      ''' <summary>
      ''' Swaps the two ByRef fields when Min exceeds Max: Min 80 with Max 20 becomes Min 20 with
      ''' Max 80. Equal values are left unchanged.
      ''' </summary>
      Private Sub ChckMinMax(ByRef Min As Integer, ByRef Max As Integer)
          Try
              If (Min > Max) Then
                  Dim lTmp As Integer = Max
                  Max = Min
                  Min = lTmp
              End If
          Catch ex As Exception
          End Try
      End Sub

#End Region

        ''' <summary>
        ''' Parses into a fresh KsJsnObject and loads values only if parsing succeeded; otherwise
        ''' the fields stay untouched.
        ''' </summary>
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
            Try
                Dim JsnObj As ObleZa.Common.Json.KsJsnObject = New ObleZa.Common.Json.KsJsnObject

                If (JsnObj.FromJson(JsnText)) Then
                    Return Me.SetItemDataFromJsnObj(JsnObj)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Unlike the data-string path, every value, the task id included, is passed as its backing
        ''' field, so no trimming, GUID fallback, swap or clamping is applied. As in the result set,
        ''' the result is AndBuff's final state.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
            Try
                Dim IsOk As Boolean = True
                ' Run-time narrowing; an implementation other than KsJsnObject throws and the
                ' Catch returns False.
                Dim TheJsn As ObleZa.Common.Json.KsJsnObject = JsnObj
                Dim JsnValHdl As Weltenor.Common.JSON.TmxJsonObjHandler = New Weltenor.Common.JSON.TmxJsonObjHandler
                Dim AndBuff As Weltenor.Common.JSON.FlgBoolean = New Weltenor.Common.JSON.FlgBoolean(True)
                AndBuff.TriggerTrue = False

                With JsnValHdl
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeTaskID, _TaskID)
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmeErrNr, _TaskErrNr)
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeErrMsg, _TaskErr)
                    AndBuff.BoolVal = .GetValOfObjBool(TheJsn, cNmePrg1Use, _Prg1Use)
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmePrg1Min, _Prg1Min)
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmePrg1Max, _Prg1Max)
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmePrg1Crt, _Prg1Crt)
                    AndBuff.BoolVal = .GetValOfObjBool(TheJsn, cNmePrg2Use, _Prg2Use)
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmePrg2Min, _Prg2Min)
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmePrg2Max, _Prg2Max)
                    AndBuff.BoolVal = .GetValOfObjInt32(TheJsn, cNmePrg2Crt, _Prg2Crt)
                    AndBuff.BoolVal = .GetValOfObjBool(TheJsn, cNmeIsReady, _IsReady)
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeCrtActn, _CrntAction)
                    AndBuff.BoolVal = .GetValOfObjString(TheJsn, cNmeDataID, _DataID)
                    AndBuff.BoolVal = .GetValOfObjBool(TheJsn, cNmeToAbort, _IsToAbort)
                End With

                Return AndBuff.BoolVal

            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Writes all fifteen values under their keys into a new object. JsnObj receives it only
        ''' when AndBuff ends True and is otherwise Nothing.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData
            Try
                Dim IsOk As Boolean = True
                Dim TheJsn As ObleZa.Common.Json.KsJsnObject = New ObleZa.Common.Json.KsJsnObject
                Dim JsnValHdl As Weltenor.Common.JSON.TmxJsonObjHandler = New Weltenor.Common.JSON.TmxJsonObjHandler
                Dim AndBuff As Weltenor.Common.JSON.FlgBoolean = New Weltenor.Common.JSON.FlgBoolean(True)
                AndBuff.TriggerTrue = False

                With JsnValHdl
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeTaskID, _TaskID)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmeErrNr, _TaskErrNr)
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeErrMsg, _TaskErr)
                    AndBuff.BoolVal = .SetValOfObjBool(TheJsn, cNmePrg1Use, _Prg1Use)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmePrg1Min, _Prg1Min)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmePrg1Max, _Prg1Max)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmePrg1Crt, _Prg1Crt)
                    AndBuff.BoolVal = .SetValOfObjBool(TheJsn, cNmePrg2Use, _Prg2Use)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmePrg2Min, _Prg2Min)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmePrg2Max, _Prg2Max)
                    AndBuff.BoolVal = .SetValOfObjInt32(TheJsn, cNmePrg2Crt, _Prg2Crt)
                    AndBuff.BoolVal = .SetValOfObjBool(TheJsn, cNmeIsReady, _IsReady)
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeCrtActn, _CrntAction)
                    AndBuff.BoolVal = .SetValOfObjString(TheJsn, cNmeDataID, _DataID)
                    AndBuff.BoolVal = .SetValOfObjBool(TheJsn, cNmeToAbort, _IsToAbort)
                End With

                If (AndBuff.BoolVal) Then JsnObj = TheJsn Else JsnObj = Nothing

                Return AndBuff.BoolVal

            Catch ex As Exception
                JsnObj = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' When building the JSON object fails, JsnText keeps its previous content; only an
        ''' exception clears it.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
            Try
                Dim JsnObj As ObleZa.Common.Json.IKsJsnConvert = Nothing

                If (Me.SetJsnObjFromItemData(JsnObj)) Then
                    Return JsnObj.ToJson(JsnText, WithFormat)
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
    ''' Base class of a Task Control exception. Use this to throw a task/process control information for the transactions. If the task 
    ''' should be canceled, the TaskCanceledException should be used (ST_COMP). For every other error the ApplicationException 
    ''' should be used, according to own defined error numbers.
    ''' </summary>
    Public Class TmxTaskAbortException
        Inherits ApplicationException

        ''' <summary>
        ''' Uses a fixed message and carries no task id or error number.
        ''' </summary>
        Public Sub New()
            MyBase.New("Task aborted by user")
        End Sub

    End Class
End Namespace
