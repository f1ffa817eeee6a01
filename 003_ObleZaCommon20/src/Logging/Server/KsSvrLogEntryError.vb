' Carries a server error as a JSON payload inside the base log line: error number, source,
' message, exception type name, the exception itself as Base64 BinaryFormatter bytes, and
' connection details. GetDataString builds this JSON when the base writes a line. SetDataString
' reads it back when the base parses one, and when a type name is present it rebuilds the
' exception through ExceptFromB64, with ExceptTypeBinder limiting which types may be created. The
' message can live in two places, the held exception and _ErrMsg, and the ErrMsg and ExtraMsg
' properties choose between them differently.
Imports ObleZa.Common.Json
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Namespace Logging.Server
    Public Class KsSvrLogEntryError
        Inherits KsSvrLogEntryBase
        ''' <summary>
        ''' These are the JSON key names. GetDataString and SetDataString must use the same keys for
        ''' a written line to read back, and the connection keys match those of the warning entry.
        ''' </summary>
        Private Const cNmeConRem As String = "RemAddr"
        Private Const cNmeConLoc As String = "LocAddr"
        Private Const cNmeConPrt As String = "Protocoll"
        Private Const cNmeErrMsg As String = "ErrMessage"
        Private Const cNmeErrNbr As String = "ErrNumber"
        Private Const cNmeErrSrc As String = "ErrSource"
        Private Const cNmeErrTyp As String = "ErrType"
        Private Const cNmeErrBin As String = "ErrBinary"
        Private Const cNmeConLnk As String = "ErrLink"
        '
        Private _ConRem As String
        Private _ConLoc As String
        Private _ConPrt As String
        '
        Private _Except As Exception
        Private _Source As String
        Private _ErrNr As Int32
        ''' <summary>
        ''' This holds the message when no exception is held, or an extra message that replaces the
        ''' exception's own message in the JSON.
        ''' </summary>
        Private _ErrMsg As String
        Private _CnnLnk As String
        '
        Public Sub New()
            ' Each constructor resets every field and then overrides the base defaults. The
            ' parameterless base constructor runs implicitly first, so the timestamp is the
            ' creation time.
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _ErrNr = 0
            _ErrMsg = String.Empty
            _CnnLnk = String.Empty
            '
            DsType = "PROT"
            EntryType = "ERR"
            Format = "JSN"
        End Sub
        Public Sub New(ByVal Except As Exception)
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _ErrNr = 0
            _ErrMsg = String.Empty
            _CnnLnk = String.Empty
            '
            DsType = "PROT"
            EntryType = "ERR"
            Format = "JSN"
            _Except = Except
        End Sub
        Public Sub New(ByVal xSource As String, ByVal Except As Exception)
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _ErrNr = 0
            _ErrMsg = String.Empty
            _CnnLnk = String.Empty
            '
            DsType = "PROT"
            EntryType = "ERR"
            Format = "JSN"
            _Except = Except
            Source = xSource
        End Sub
        Public Sub New(ByVal ErrMsg As String)
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _ErrNr = 0
            _ErrMsg = String.Empty
            _CnnLnk = String.Empty
            '
            DsType = "PROT"
            EntryType = "ERR"
            Format = "JSN"
            ' A plain message is wrapped in an ApplicationException, so HasException is True and
            ' the JSON gets a type name and a binary form.
            _Except = New ApplicationException(ErrMsg)
        End Sub
        Public Sub New(ByVal xSource As String, ByVal ErrMsg As String)
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _ErrNr = 0
            _ErrMsg = String.Empty
            _CnnLnk = String.Empty
            '
            DsType = "PROT"
            EntryType = "ERR"
            Format = "JSN"
            _Except = New ApplicationException(ErrMsg)
            Source = xSource
        End Sub

        Public Property ConnAddrRem() As String
            Get
                Return _ConRem
            End Get
            Set(ByVal value As String)
                _ConRem = (String.Empty & value).Trim
            End Set
        End Property
        Public Property ConnAddrLoc() As String
            Get
                Return _ConLoc
            End Get
            Set(ByVal value As String)
                _ConLoc = (String.Empty & value).Trim
            End Set
        End Property
        Public Property ConnProt() As String
            Get
                Return _ConPrt
            End Get
            Set(ByVal value As String)
                _ConPrt = (String.Empty & value).Trim
            End Set
        End Property
        Public Property ConnLink() As String
            Get
                Return _CnnLnk
            End Get
            Set(ByVal value As String)
                _CnnLnk = (String.Empty & value).Trim
            End Set
        End Property
        Public ReadOnly Property HasException() As Boolean
            Get
                Return Not _Except Is Nothing
            End Get
        End Property
        Public Property Exception() As Exception
            Get
                Return _Except
            End Get
            Set(ByVal value As Exception)
                _Except = value
            End Set
        End Property
        Public Property ErrMsg() As String
            Get
                ' When an exception is held, the message always comes from it and the setter below
                ' does nothing. Use ExtraMsg to set _ErrMsg in that case.
                If _Except Is Nothing Then
                    Return _ErrMsg
                Else
                    Return _Except.Message
                End If
            End Get
            Set(ByVal value As String)
                If _Except Is Nothing Then
                    _ErrMsg = (String.Empty & value).Trim
                End If
            End Set
        End Property
        Public Property ExtraMsg() As String
            Get
                ' Unlike ErrMsg, this reads and writes _ErrMsg whatever exception is held. A
                ' non-empty value replaces the exception's message in the JSON.
                Return _ErrMsg
            End Get
            Set(ByVal value As String)
                _ErrMsg = (String.Empty & value).Trim
            End Set
        End Property
        Public Property Source() As String
            Get
                Return _Source
            End Get
            Set(ByVal value As String)
                ' This value is not trimmed, unlike the connection and message properties; only
                ' Nothing is turned into an empty string.
                _Source = String.Empty & value
            End Set
        End Property
        Public Property ErrNbr() As Int32
            Get
                Return _ErrNr
            End Get
            Set(ByVal value As Int32)
                _ErrNr = value
            End Set
        End Property


        Protected Overrides Function GetDataString(ByRef IsOk As Boolean) As String
            Dim xJObj As KsJsnObject
            Dim xJObjHndl As KsJsnObjHandler
            Dim xBoolFlag As KsBoolFlag
            Dim xJsn As String

            Try
                IsOk = True

                xJObj = New KsJsnObject
                xJObjHndl = New KsJsnObjHandler
                ' Every handler result is assigned to the flag, and only its BoolVal after the
                ' last call decides whether JSON is produced.
                xBoolFlag = New KsBoolFlag(True)
                xBoolFlag.TriggerTrue = False
                With xJObjHndl
                    xBoolFlag.BoolVal = .SetValOfObjInt32(xJObj, cNmeErrNbr, _ErrNr)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrSrc, _Source)
                    If Not _Except Is Nothing Then
                        ' An extra message, if set, takes priority over the exception's own
                        ' message, and both pass through KsStdHelper.GetErrMsgToLine.
                        If String.IsNullOrEmpty(_ErrMsg) Then
                            xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrMsg, _
                                KsStdHelper.GetErrMsgToLine(_Except.Message))
                        Else
                            xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrMsg, _
                                KsStdHelper.GetErrMsgToLine(_ErrMsg))
                        End If
                        xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrTyp, _Except.GetType.Name)
                        ' If serialisation fails, GetErrB64 gives an empty string, so the entry is
                        ' still written but the exception cannot be restored from it.
                        xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrBin, GetErrB64(_Except))
                    Else
                        ' Without an exception, the type and binary keys are written empty.
                        ' SetDataString takes the empty type as the signal not to restore an
                        ' exception.
                        xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrMsg, _ErrMsg)
                        xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrTyp, "")
                        xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeErrBin, "")
                    End If
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeConLoc, _ConLoc)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeConRem, _ConRem)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeConPrt, _ConPrt)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeConLnk, _CnnLnk)
                End With

                If xBoolFlag.BoolVal Then
                    IsOk = True
                    '
                    xJsn = String.Empty
                    ' Any failure here leaves IsOk False, which makes ProtLineOut write the line
                    ' with an empty payload.
                    If xJObj.ToJson(xJsn, False) Then
                        IsOk = True
                        Return (xJsn)
                    Else
                        IsOk = False
                        Return (String.Empty)
                    End If
                Else
                    IsOk = False
                    Return (String.Empty)
                End If
            Catch ex As Exception
                IsOk = False
                Return (String.Empty)
            End Try
        End Function
        Protected Overrides Function SetDataString(ByVal Data As String) As Boolean
            Dim xJObj As KsJsnObject
            Dim xJObjHndl As KsJsnObjHandler
            Dim xBoolFlag As KsBoolFlag

            Dim xCNam As String
            Dim xErrB64 As String

            Try
                xJObj = New KsJsnObject
                ' Invalid JSON rejects the whole payload before any field is touched.
                If Not xJObj.FromJson(Data) Then
                    Return (False)
                End If
                xJObjHndl = New KsJsnObjHandler
                xBoolFlag = New KsBoolFlag(True)
                xBoolFlag.TriggerTrue = False
                With xJObjHndl
                    ' The getters are given the fields themselves as targets, in the same order
                    ' the writer uses.
                    xBoolFlag.BoolVal = .GetValOfObjInt32(xJObj, cNmeErrNbr, _ErrNr)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeErrSrc, _Source)
                    xCNam = String.Empty
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeErrTyp, xCNam)
                    ' A non-empty ErrType selects the exception branch. The name itself is not
                    ' used further; only the binary data decides what is created.
                    If Not String.IsNullOrEmpty(xCNam) Then
                        xErrB64 = String.Empty
                        xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeErrMsg, _ErrMsg)
                        xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeErrBin, xErrB64)
                        ' A missing, malformed or refused binary leaves _Except Nothing, so ErrMsg
                        ' falls back to the text read into _ErrMsg. When restoring works, ErrMsg
                        ' returns the rebuilt exception's message and _ErrMsg keeps the stored
                        ' text as ExtraMsg.
                        _Except = ExceptFromB64(xErrB64)
                    Else
                        ' Without a type name, _Except keeps whatever it held before; it is not
                        ' cleared.
                        xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeErrMsg, _ErrMsg)
                    End If

                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeConLoc, _ConLoc)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeConRem, _ConRem)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeConPrt, _ConPrt)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeConLnk, _CnnLnk)
                End With
                '
                Return (xBoolFlag.BoolVal)
                '
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        Private Function GetErrB64(ByVal Except As Exception) As String
            Dim xBin As BinaryFormatter
            Dim xMss As MemoryStream

            Try
                ' Nothing gives an empty string, the same value GetDataString writes when no
                ' exception is held.
                If Except Is Nothing Then
                    Return String.Empty
                End If
                '
                xBin = New BinaryFormatter()
                xMss = New MemoryStream()
                ' BinaryFormatter throws if the exception or anything it carries is not
                ' serialisable, and the Catch turns that into an empty string.
                xBin.Serialize(xMss, Except)
                Return System.Convert.ToBase64String(xMss.ToArray)

            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Private Function ExceptFromB64(ByVal Data As String) As Exception
            Dim xBin As BinaryFormatter
            Dim xMss As MemoryStream

            Try
                ' Calling Trim on Nothing throws and is caught, so both Nothing and blank input
                ' give Nothing.
                If String.IsNullOrEmpty(Data.Trim) Then
                    Return Nothing
                End If
                '
                xBin = New BinaryFormatter()
                ' The binder is asked for each type named in the stream. A refused type throws out
                ' of Deserialize and ends in the Catch below.
                xBin.Binder = New ExceptTypeBinder()
                xMss = New MemoryStream(System.Convert.FromBase64String(Data))
                xMss.Position = 0
                ' DirectCast throws if the root object is not an Exception, which also gives
                ' Nothing.
                Return DirectCast(xBin.Deserialize(xMss), Exception)
                '
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ' Only exception types and the simple types they carry may be restored
        Public Class ExceptTypeBinder
            Inherits SerializationBinder

            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                ' Passing False makes an unresolvable name return Nothing instead of throwing, and
                ' that case then falls through to the refusal below.
                Dim xType As Type = Type.GetType(typeName & ", " & assemblyName, False)
                If xType IsNot Nothing Then
                    ' Accepted types are Exception subclasses, primitives, String, Hashtable,
                    ' types whose full name starts with System.Collections.ListDictionaryInternal,
                    ' and arrays whose element type is primitive. Anything else, including arrays
                    ' of strings, is refused.
                    If GetType(Exception).IsAssignableFrom(xType) OrElse xType.IsPrimitive _
                    OrElse xType Is GetType(String) OrElse xType Is GetType(Hashtable) _
                    OrElse xType.FullName.StartsWith("System.Collections.ListDictionaryInternal") _
                    OrElse (xType.IsArray AndAlso xType.GetElementType.IsPrimitive) Then
                        Return xType
                    End If
                End If
                Throw New SerializationException("Type not allowed: " & typeName)
            End Function
        End Class
    End Class
End Namespace
