' Carries two kinds of payload through string-based inter-process transport. TmxDbAccResult holds
' a return code, a message and a data string with a data-type label. MakeTransportData turns these
' into a named-parameter string through TmxParameters, and LoadFromTranspData reads them back. The
' class can also be copied, or shipped as BinaryFormatter bytes, and reading those bytes back goes
' through a binder that admits only this class and Object. TmxMsgBoxData holds the contents of a
' message box call and writes them as line-oriented text (symbol, return flag, Base64 flag, title,
' message), which FromDataString parses in the same order.
#Region " Option Statements "

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region " Imports "


Imports Weltenor.Common.Interfaces
Imports System.Runtime.Serialization.Formatters.Binary


#End Region


Namespace Misc

#Region " Top level class "


#Region " TmxDbAccResult "

    ''' <summary>
    ''' Implements ITmxTTLVHandler by converting its four values to and from a TmxParameters string;
    ''' DexDataType and TagNumeric only report the class constants.
    ''' </summary>
    <Serializable()> Public Class TmxDbAccResult
        Implements ITmxTTLVHandler

#Region " Konstanten "

        Private Const cDEXTYPE As String = "TmxDbAccResultTmxTLV"
        Private Const cNUMTAG As Integer = &H32C00

#End Region

        Public Sub New()
        End Sub

        Public Sub New(ByVal TmxTTLVData As String)
            LoadFromTranspData(TmxTTLVData)
        End Sub


#Region " Members "

        ''' <summary>
        ''' Lock object taken by MyClone and MyCloneStrB64, so two clones of the same instance never
        ''' serialize it at the same time; being an instance field, it is itself serialized as a
        ''' plain Object.
        ''' </summary>
        Private _thrdObj As New Object

        Private _RetCode As Integer = 0
        Private _RetMsg As String = String.Empty
        Private _DataStr As String = String.Empty
        Private _DataType As String = String.Empty
#End Region

#Region " Public Properties "

        Public Property RetCode() As Integer
            Get
                Return _RetCode
            End Get
            Set(ByVal nValue As Integer)
                _RetCode = nValue
            End Set
        End Property

        Public Property RetMsg() As String
            Get
                Return _RetMsg
            End Get
            Set(ByVal sValue As String)
                ' Concatenating with an empty string turns Nothing into String.Empty, so after
                ' such an assignment the getter returns an empty string rather than Nothing;
                ' DataStr and DataType do the same.
                _RetMsg = "" & sValue
            End Set
        End Property

        Public Property DataStr() As String
            Get
                Return _DataStr
            End Get
            Set(ByVal sValue As String)
                _DataStr = "" & sValue
            End Set
        End Property

        Public Property DataType() As String
            Get
                Return _DataType
            End Get
            Set(ByVal sValue As String)
                _DataType = "" & sValue
            End Set
        End Property

#End Region

#Region " Interface: ITmxTTLVHandler "

        ReadOnly Property DexDataType() As String Implements ITmxTTLVHandler.DexDataType
            Get
                Return cDEXTYPE
            End Get
        End Property

        ''' <summary>
        ''' Reads the four values by name and writes the fields directly, so the setters' Nothing
        ''' handling is bypassed. The result stays True unless something in the block throws; then
        ''' it returns False, and fields read before the failure keep their new values.
        ''' </summary>
        Function LoadFromTranspData(ByVal Data As String) As Boolean Implements ITmxTTLVHandler.LoadFromTranspData
            Try
                LoadFromTranspData = True

                Dim tParams As New Common.FktHdl.TmxParameters(Data)


                _RetCode = tParams.ParamByName("RetCode").Int32
                _RetMsg = tParams.ParamByName("RetMsg").String
                ' Each name is read with the accessor that pairs with the type used for it in
                ' MakeTransportData: StringASC for DataStr, String for RetMsg and DataType.
                _DataStr = tParams.ParamByName("DataStr").StringASC
                _DataType = tParams.ParamByName("DataType").String
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Counterpart of LoadFromTranspData with the same four names: RetCode is added without an
        ''' explicit data type, and the strings use the types listed. Returns String.Empty if any
        ''' step throws.
        ''' </summary>
        Function MakeTransportData() As String Implements ITmxTTLVHandler.MakeTransportData
            Try
                Dim tParams As New Common.FktHdl.TmxParameters()

                tParams.Add(New Common.FktHdl.QuavitoParamItem("RetCode", _RetCode))
                tParams.Add(New Common.FktHdl.QuavitoParamItem("RetMsg", _RetMsg, Common.FktHdl.QuavitoParamDataTypes.tString))
                tParams.Add(New Common.FktHdl.QuavitoParamItem("DataStr", _DataStr, Common.FktHdl.QuavitoParamDataTypes.tStringASC))
                tParams.Add(New Common.FktHdl.QuavitoParamItem("DataType", _DataType, Common.FktHdl.QuavitoParamDataTypes.tString))

                Return tParams.ToString()
            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        ReadOnly Property TagNumeric() As Integer Implements ITmxTTLVHandler.TagNumeric
            Get
                Return cNUMTAG
            End Get
        End Property

#End Region

#Region "   Klasse serialisierbar "

        ''' <summary>
        ''' Makes an independent copy by serializing this instance into a memory stream and
        ''' deserializing it straight back, without the restricting binder that Deserial uses.
        ''' Returns Nothing on any serialization error.
        ''' </summary>
        Public Function MyClone() As TmxDbAccResult
            SyncLock _thrdObj
                Try
                    Dim bFormatter As New BinaryFormatter()
                    Dim MS As New System.IO.MemoryStream

                    bFormatter.Serialize(MS, Me)
                    ' Rewinds the stream, because after writing, its position sits at the end and
                    ' Deserialize would find nothing to read.
                    MS.Position = 0
                    Return DirectCast(bFormatter.Deserialize(MS), TmxDbAccResult)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock


        End Function

        ''' <summary>
        ''' Uses the same serialization as MyClone but returns the bytes as Base64 text, which
        ''' Deserial(String) turns back into an instance; returns String.Empty on failure.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bFormatter As New BinaryFormatter()
                    Dim MS As New System.IO.MemoryStream

                    bFormatter.Serialize(MS, Me)
                    MS.Position = 0
                    Return System.Convert.ToBase64String(MS.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock


        End Function
        ''' <summary>
        ''' The three Deserial overloads funnel into the MemoryStream one: Base64 text is decoded to
        ''' bytes, and bytes are wrapped in a stream. Invalid Base64 or a null argument ends in
        ''' Nothing rather than an exception.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxDbAccResult
            Try
                Dim MS As New System.IO.MemoryStream(System.Convert.FromBase64String(DataB64))
                Return Deserial(MS)
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        Public Shared Function Deserial(ByVal Data As Byte()) As TmxDbAccResult
            Try
                Dim MS As New System.IO.MemoryStream(Data)
                Return Deserial(MS)
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Deserializes with TmxDbAccResultBinder installed, so the payload may name only this
        ''' class or Object. Any other type name makes the binder throw and the method return
        ''' Nothing, as does a root object that fails the DirectCast.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxDbAccResult
            Try
                Dim bFormatter As New BinaryFormatter()
                bFormatter.Binder = New TmxDbAccResultBinder()
                ' Resetting the position here means a stream handed in at any position is read
                ' from its start.
                MS.Position = 0
                Return DirectCast(bFormatter.Deserialize(MS), TmxDbAccResult)
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Matches on the full type name only and ignores the assembly name. Object has to be
        ''' admitted because the lock field _thrdObj is serialized as a plain Object instance.
        ''' </summary>
        Private NotInheritable Class TmxDbAccResultBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                If typeName = GetType(TmxDbAccResult).FullName Then Return GetType(TmxDbAccResult)
                If typeName = GetType(Object).FullName Then Return GetType(Object)
                Throw New System.Runtime.Serialization.SerializationException("Typ nicht zulässig: " & typeName)
            End Function
        End Class

#End Region

    End Class

#End Region

#End Region


#Region " TmxMsgBoxData "

    ''' <summary>
    ''' Nimmt die Daten eines Aufrufs von TmxMsgBox entgegen
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TmxMsgBoxData

#Region "   Contructors "

        Sub New()

        End Sub

        ''' <summary>
        ''' Constructors without a symbol set it to -1, the same as the field initializer. Values
        ''' are assigned through the property setters, so they are trimmed and normalized.
        ''' </summary>
        Sub New(ByVal Msg As String)
            _TmxSymbol = -1
            Me.Message = Msg
        End Sub


        Sub New(ByVal Msg As String, ByVal Title As String)
            _TmxSymbol = -1
            Me.Message = Msg
            Me.Title = Title
        End Sub

        Sub New(ByVal Msg As String, ByVal Title As String, ByVal Symbol As Integer)
            _TmxSymbol = Symbol
            Me.Message = Msg
            Me.Title = Title
        End Sub

        ''' <summary>
        ''' FctnRet becomes FunctionReturn, which ToDataString writes as the second line.
        ''' </summary>
        Sub New(ByVal Msg As String, ByVal Title As String, ByVal Symbol As Integer, ByVal FctnRet As Boolean)
            _TmxSymbol = Symbol
            Me.Message = Msg
            Me.Title = Title
            Me.FunctionReturn = FctnRet
        End Sub

#End Region

#Region "   Properties "

        ''' <summary>
        ''' Titel-Zeile in der TmxMsg-Dialogbox
        ''' </summary>
        ''' <remarks></remarks>
        Private _Title As String = "Meldung"
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal sValue As String)
                ' Nothing or whitespace-only input falls back to the default "Meldung". Otherwise
                ' every CR and LF is removed from the trimmed text, so " A" & vbCrLf & "B "
                ' becomes "AB"; a one-line title is what lets FromDataString read it with a single
                ' ReadLine.
                _Title = ("" & sValue).Trim()
                If String.IsNullOrEmpty(_Title) Then
                    _Title = "Meldung"
                    Exit Property
                End If
                _Title = _Title.Replace(Chr(13), "")
                _Title = _Title.Replace(Chr(10), "")
            End Set
        End Property


        ''' <summary>
        ''' Meldung, die in der TmxMsg-Dialogbox angezeigt werden soll
        ''' </summary>
        ''' <remarks></remarks>
        Private _Msg As String = String.Empty
        Public Property Message() As String
            Get
                Return _Msg
            End Get
            Set(ByVal sValue As String)
                ' Only leading and trailing whitespace is removed; inner line breaks stay and are
                ' handled by the Base64 switch in ToDataString.
                _Msg = ("" & sValue).Trim()
            End Set
        End Property


        ''' <summary>
        ''' Symbol zur Auswahl
        ''' </summary>
        ''' <remarks></remarks>
        Private _TmxSymbol As Integer = -1

        Public Property Symbol() As Integer
            Get
                Return _TmxSymbol
            End Get
            Set(ByVal Value As Integer)
                _TmxSymbol = Value
            End Set
        End Property


        ''' <summary>
        ''' Über IPC zurückzugebender Wert
        ''' </summary>
        ''' <remarks></remarks>
        Private _FunctionReturn As Boolean = False

        Public Property FunctionReturn() As Boolean
            Get
                Return _FunctionReturn
            End Get
            Set(ByVal bValue As Boolean)
                _FunctionReturn = bValue
            End Set
        End Property


#End Region

#Region "   Funktionalität serialisieren / deserialisieren "

        ''' <summary>
        ''' Set by ToDataString from the current message and by FromDataString from the third line;
        ''' it describes only the latest serialization or parse.
        ''' </summary>
        Private _MsgAsBase64 As Boolean = False

        ''' <summary>
        ''' Liefert die Einträge serialisiert
        ''' </summary>
        ''' <returns>
        ''' Liefert die Daten als String zur Inter-Prozess-Communication.
        ''' Bei einem Serialisierungsfehler liefert die Funktion einen Leerstring.
        ''' </returns>
        ''' <remarks></remarks>
        Public Function ToDataString() As String
            ' Passing Nothing for the ByRef flag discards the success value, so a failure shows
            ' only as an empty string.
            Return ToDataString(Nothing)
        End Function

        Public Function ToDataString(ByRef IsOk As Boolean) As String
            Try
                ' Output layout, with each part ending in CRLF except the last: symbol,
                ' FunctionReturn as 1/0, Base64 flag as 1/0, title, then the message. For example,
                ' Symbol 2, FunctionReturn True, title "X" and message "Hi" give "2", "1", "0",
                ' "X", "Hi".
                Dim ret As String = Me.Symbol.ToString() & vbCrLf

                If _FunctionReturn Then
                    ret &= "1" & vbCrLf
                Else
                    ret &= "0" & vbCrLf
                End If
                ' A message containing any CR or LF is sent as Base64 of its UTF-8 bytes; one
                ' without line breaks is written as is.
                If Me.Message.IndexOf(vbLf) > -1 _
                       Or Me.Message.IndexOf(Chr(13)) > -1 Then
                    _MsgAsBase64 = True
                Else
                    _MsgAsBase64 = False
                End If
                If _MsgAsBase64 Then
                    ret &= "1" & vbCrLf
                Else
                    ret &= "0" & vbCrLf
                End If
                ' The title setter has removed every CR and LF, so the title takes up exactly this
                ' one line.
                ret &= Me.Title & vbCrLf
                If _MsgAsBase64 Then
                    ret &= System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(Me.Message))
                Else

                    ret &= Me.Message
                End If

                IsOk = True
                Return ret
            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Deserialisiert die Daten
        ''' </summary>
        ''' <param name="Data"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FromDataString(ByVal Data As String) As Boolean
            ' Parses the layout from ToDataString in the same order, assigning through the
            ' properties so the title and message are normalized again. A missing symbol or flag
            ' line makes ReadLine return Nothing, and the resulting exception yields False, with
            ' earlier assignments kept. If the data ends right after the flag lines, the title
            ' falls back to "Meldung" and the message is empty.
            Try
                Dim SR As New System.IO.StringReader(Data)


                Me.Symbol = Integer.Parse(SR.ReadLine())
                Me.FunctionReturn = SR.ReadLine.Equals("1")
                _MsgAsBase64 = SR.ReadLine.Equals("1")
                Me.Title = SR.ReadLine()

                If _MsgAsBase64 Then
                    ' The flag from the third line, not the message content, decides whether the
                    ' remainder is Base64-decoded; invalid Base64 makes the method return False.
                    Me.Message = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(SR.ReadToEnd))
                Else
                    Me.Message = SR.ReadToEnd()
                End If


                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Datentyp der Klasse
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property TmxDataType() As String
            Get
                Return "TmxMsg"
            End Get
        End Property

        ''' <summary>
        ''' Shared twin of TmxDataType, usable without an instance; both return the same text.
        ''' </summary>
        Shared ReadOnly Property sTmxDataType() As String
            Get
                Return "TmxMsg"
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
