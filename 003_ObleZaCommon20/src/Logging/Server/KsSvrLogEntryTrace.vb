' Trace entry whose payload is a small JSON object holding a source and a message. The base line
' writer calls GetDataString to build that JSON, and the line reader calls SetDataString to fill
' both fields from it, so the two must agree on key names. Entries are marked PROT and TRC with
' format JSN, replacing the base PRT and UTF defaults.
Imports ObleZa.Common.Json

Namespace Logging.Server
    Public Class KsSvrLogEntryTrace
        Inherits KsSvrLogEntryBase
        ''' <summary>
        ''' The writer and reader share these key names, so renaming one key breaks reading lines
        ''' written with the other.
        ''' </summary>
        Private Const cNmeTrcMsg As String = "TrcMessage"
        Private Const cNmeTrcSrc As String = "TrcSource"
        '
        Private _Source As String
        ''' <summary>
        ''' This holds the trace message exposed as TraceMsg.
        ''' </summary>
        Private _WrnMsg As String
        '
        Public Sub New()
            MyBase.New()

            _Source = String.Empty
            _WrnMsg = String.Empty

            DsType = "PROT"
            EntryType = "TRC"
            Format = "JSN"
        End Sub
        Public Sub New(ByVal TrcMsg As String)
            MyBase.New()

            _Source = String.Empty
            _WrnMsg = String.Empty

            DsType = "PROT"
            EntryType = "TRC"
            Format = "JSN"
            TraceMsg = TrcMsg
        End Sub
        Public Sub New(ByVal xSource As String, ByVal TrcMsg As String)
            MyBase.New()

            _Source = String.Empty
            _WrnMsg = String.Empty

            DsType = "PROT"
            EntryType = "TRC"
            Format = "JSN"
            TraceMsg = TrcMsg
            Source = xSource
        End Sub
        '
        Public Property TraceMsg() As String
            Get
                Return _WrnMsg
            End Get
            Set(ByVal value As String)
                ' The message is trimmed, while Source below keeps surrounding spaces; both turn
                ' Nothing into an empty string.
                _WrnMsg = (String.Empty & value).Trim
            End Set
        End Property
        Public Property Source() As String
            Get
                Return _Source
            End Get
            Set(ByVal value As String)
                _Source = String.Empty & value
            End Set
        End Property
        '
        Protected Overrides Function GetDataString(ByRef IsOk As Boolean) As String
            Dim xJObj As KsJsnObject
            Dim xJObjHndl As KsJsnObjHandler
            Dim xBoolFlag As KsBoolFlag
            Dim xJsn As String

            Try
                IsOk = True

                xJObj = New KsJsnObject
                xJObjHndl = New KsJsnObjHandler
                xBoolFlag = New KsBoolFlag(True)
                ' Both handler results are assigned to the flag, and its BoolVal after the second
                ' call decides whether JSON is produced.
                xBoolFlag.TriggerTrue = False
                With xJObjHndl
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeTrcSrc, _Source)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeTrcMsg, _WrnMsg)
                End With

                If xBoolFlag.BoolVal Then
                    IsOk = True
                    '
                    xJsn = String.Empty
                    ' If ToJson fails, IsOk becomes False and the base writes the line with an
                    ' empty payload.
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

            Try
                xJObj = New KsJsnObject
                ' Invalid JSON stops here, before either field is read.
                If Not xJObj.FromJson(Data) Then
                    Return (False)
                End If
                xJObjHndl = New KsJsnObjHandler
                xBoolFlag = New KsBoolFlag(True)
                xBoolFlag.TriggerTrue = False
                With xJObjHndl
                    ' The getters receive the fields themselves as targets, and the result is
                    ' whatever the flag holds after both calls.
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeTrcSrc, _Source)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeTrcMsg, _WrnMsg)
                End With
                '
                Return (xBoolFlag.BoolVal)
                '
            Catch ex As Exception
                ' Any exception rejects the payload, and the source may already have been
                ' replaced.
                Return (False)
            End Try
        End Function
    End Class
End Namespace
