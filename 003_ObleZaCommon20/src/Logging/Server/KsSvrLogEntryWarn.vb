' Warning entry whose payload is a JSON object holding a warning number, source, message, and a
' connection's local address, remote address and protocol. The base line writer calls
' GetDataString to build it, and the line reader calls SetDataString to fill the fields back. Both
' walk the same six keys in the same order. Unlike the error entry it holds no exception, so the
' message is a plain field. Entries are marked PROT and WRN with format JSN.
Imports ObleZa.Common.Json

Namespace Logging.Server
    Public Class KsSvrLogEntryWarn
        Inherits KsSvrLogEntryBase
        ''' <summary>
        ''' The connection key names match those of the error entry. The writer and reader here must
        ''' stay in step with each other.
        ''' </summary>
        Private Const cNmeConRem As String = "RemAddr"
        Private Const cNmeConLoc As String = "LocAddr"
        Private Const cNmeConPrt As String = "Protocoll"
        Private Const cNmeWrnMsg As String = "WrnMessage"
        Private Const cNmeWrnNbr As String = "WrnNumber"
        Private Const cNmeWrnSrc As String = "WrnSource"
        '
        Private _ConRem As String
        Private _ConLoc As String
        Private _ConPrt As String
        '
        Private _Source As String
        ''' <summary>
        ''' This defaults to 0, which is written like any other number.
        ''' </summary>
        Private _WrnNr As Int32
        Private _WrnMsg As String
        '
        Public Sub New()
            ' The base constructor runs implicitly before these lines, so EntryType and Format
            ' below replace its PRT and UTF defaults.
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _WrnNr = 0
            _WrnMsg = String.Empty
            '
            DsType = "PROT"
            EntryType = "WRN"
            Format = "JSN"
        End Sub
        Public Sub New(ByVal WrnMsg As String)
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _WrnNr = 0
            _WrnMsg = String.Empty
            '
            DsType = "PROT"
            EntryType = "WRN"
            Format = "JSN"
            ' The message is set through the property so that it is trimmed.
            WarnMsg = WrnMsg
        End Sub
        Public Sub New(ByVal xSource As String, ByVal WrnMsg As String)
            _ConRem = String.Empty
            _ConLoc = String.Empty
            _ConPrt = String.Empty
            _Source = String.Empty
            _WrnNr = 0
            _WrnMsg = String.Empty
            '
            DsType = "PROT"
            EntryType = "WRN"
            Format = "JSN"
            WarnMsg = WrnMsg
            ' Source is kept exactly as passed, except that Nothing becomes an empty string.
            Source = xSource
        End Sub

        Public Property ConnAddrRem() As String
            Get
                Return _ConRem
            End Get
            Set(ByVal value As String)
                ' Connection fields are trimmed, and Nothing becomes an empty string, so none of
                ' these fields ever holds Nothing.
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
        '
        Public Property WarnMsg() As String
            Get
                Return _WrnMsg
            End Get
            Set(ByVal value As String)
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
        Public Property WarnNbr() As Int32
            Get
                Return _WrnNr
            End Get
            Set(ByVal value As Int32)
                _WrnNr = value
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
                ' Every handler result is assigned to the flag, and its BoolVal after all six
                ' calls decides whether JSON is produced.
                xBoolFlag.TriggerTrue = False
                With xJObjHndl
                    xBoolFlag.BoolVal = .SetValOfObjInt32(xJObj, cNmeWrnNbr, _WrnNr)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeWrnSrc, _Source)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeWrnMsg, _WrnMsg)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeConLoc, _ConLoc)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeConRem, _ConRem)
                    xBoolFlag.BoolVal = .SetValOfObjString(xJObj, cNmeConPrt, _ConPrt)
                End With

                If xBoolFlag.BoolVal Then
                    IsOk = True
                    '
                    xJsn = String.Empty
                    ' A failed ToJson leaves IsOk False, and the base then writes the line with an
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
                ' Invalid JSON is rejected before any field changes.
                If Not xJObj.FromJson(Data) Then
                    Return (False)
                End If
                xJObjHndl = New KsJsnObjHandler
                xBoolFlag = New KsBoolFlag(True)
                xBoolFlag.TriggerTrue = False
                With xJObjHndl
                    ' The fields are passed as targets in the same order they are written, and the
                    ' outcome is the flag's value after the last call.
                    xBoolFlag.BoolVal = .GetValOfObjInt32(xJObj, cNmeWrnNbr, _WrnNr)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeWrnSrc, _Source)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeWrnMsg, _WrnMsg)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeConLoc, _ConLoc)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeConRem, _ConRem)
                    xBoolFlag.BoolVal = .GetValOfObjString(xJObj, cNmeConPrt, _ConPrt)
                End With
                '
                Return (xBoolFlag.BoolVal)
                '
            Catch ex As Exception
                ' Any exception rejects the payload, and fields read before it may already have
                ' changed.
                Return (False)
            End Try
        End Function
    End Class
End Namespace
