' Holds one certificate record: the text and number that form its key, three validity windows
' (TimFrom/TimUpTo, CertFrom/CertUpTo, ClientFrom/ClientUpTo), four lock flags, and the key and
' certificate data as Base64 text. Setters trim strings and clamp every date into the DATEMIN to
' DATEMAX range, and each stored property carries its own TmxHandleTlv tag and data type.
' GetAccessGranted reorders each window's bounds and then combines the windows and flags into one
' yes/no answer.
Option Explicit On
Option Strict On

Imports System.Security.Cryptography
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Server.DataClasses

    <Serializable()> _
    <TmxCodeInfo("Hans Beispiel", "10.03.2010", "0.1.0", LastChangeDesc:="")> _
    <TmxHandleTlv(&H10106, KsTlvBinDataTypes.TlvDtTimeDate)> _
    Public Class TmxSvrCert
        ''' <summary>
        ''' Clamp range for all six date setters. Start dates default to DATEMIN and end dates to
        ''' DATEMAX, so every window of a new record is fully open.
        ''' </summary>
        Private Const DATEMAX As Date = #1/1/2100#
        Private Const DATEMIN As Date = #1/1/1900#

        Public Sub New()

        End Sub

        Private _TimTP As String = String.Empty
        <TmxHandleTlv(&H10001, KsTlvBinDataTypes.TlvDtString)> _
        Public Property TimTP() As String
            Get
                Return _TimTP
            End Get
            Set(ByVal value As String)
                ' Concatenating with an empty string turns Nothing into an empty string, so Trim
                ' never runs on Nothing; the Base64 setters use the same pattern.
                _TimTP = String.Concat("", value).Trim
            End Set
        End Property


        Private _TimTPNr As Integer = 0
        <TmxHandleTlv(&H10002, KsTlvBinDataTypes.TlvDtUint32)> _
        Public Property TimTpNr() As Integer
            Get
                Return _TimTPNr
            End Get
            Set(ByVal value As Integer)
                _TimTPNr = value
            End Set
        End Property

        Private _TimFrom As Date = DATEMIN
        <TmxHandleTlv(&H10003, KsTlvBinDataTypes.TlvDtDate)> _
        Public Property TimFrom() As Date
            Get
                Return _TimFrom
            End Get
            Set(ByVal value As Date)
                ' Out-of-range values are clamped rather than rejected: a value before DATEMIN is
                ' stored as DATEMIN and one after DATEMAX as DATEMAX. The other five date setters
                ' follow the same rule.
                Select Case value
                    Case Is < DATEMIN
                        value = DATEMIN
                    Case Is > DATEMAX
                        value = DATEMAX
                End Select
                _TimFrom = value
            End Set
        End Property

        Private _TimUpTo As Date = DATEMAX
        <TmxHandleTlv(&H10004, KsTlvBinDataTypes.TlvDtDate)> _
        Public Property TimUpTo() As Date
            Get
                Return _TimUpTo
            End Get
            Set(ByVal value As Date)
                Select Case value
                    Case Is < DATEMIN
                        value = DATEMIN
                    Case Is > DATEMAX
                        value = DATEMAX
                End Select
                _TimUpTo = value
            End Set
        End Property

        Private _CertFrom As Date = DATEMIN
        <TmxHandleTlv(&H10005, KsTlvBinDataTypes.TlvDtDate)> _
        Public Property CertFrom() As Date
            Get
                Return _CertFrom
            End Get
            Set(ByVal value As Date)
                Select Case value
                    Case Is < DATEMIN
                        value = DATEMIN
                    Case Is > DATEMAX
                        value = DATEMAX
                End Select
                _CertFrom = value
            End Set
        End Property

        Private _CertUpTo As Date = DATEMAX
        <TmxHandleTlv(&H10006, KsTlvBinDataTypes.TlvDtDate)> _
        Public Property CertUpTo() As Date
            Get
                Return _CertUpTo
            End Get
            Set(ByVal value As Date)
                Select Case value
                    Case Is < DATEMIN
                        value = DATEMIN
                    Case Is > DATEMAX
                        value = DATEMAX
                End Select
                _CertUpTo = value
            End Set
        End Property

        Private _ClientFrom As Date = DATEMIN
        <TmxHandleTlv(&H10007, KsTlvBinDataTypes.TlvDtDate)> _
        Public Property ClientFrom() As Date
            Get
                Return _ClientFrom
            End Get
            Set(ByVal value As Date)
                Select Case value
                    Case Is < DATEMIN
                        value = DATEMIN
                    Case Is > DATEMAX
                        value = DATEMAX
                End Select
                _ClientFrom = value
            End Set
        End Property

        Private _ClientUpTo As Date = DATEMAX
        <TmxHandleTlv(&H10008, KsTlvBinDataTypes.TlvDtDate)> _
        Public Property ClientUpTo() As Date
            Get
                Return _ClientUpTo
            End Get
            Set(ByVal value As Date)
                Select Case value
                    Case Is < DATEMIN
                        value = DATEMIN
                    Case Is > DATEMAX
                        value = DATEMAX
                End Select
                _ClientUpTo = value
            End Set
        End Property

        Private _CertLocked As Boolean = False
        <TmxHandleTlv(&H10009, KsTlvBinDataTypes.TlvDtBool)> _
        Public Property CertLocked() As Boolean
            Get
                Return _CertLocked
            End Get
            Set(ByVal value As Boolean)
                _CertLocked = value
            End Set
        End Property

        Private _TimLocked As Boolean = False
        <TmxHandleTlv(&H1000A, KsTlvBinDataTypes.TlvDtBool)> _
        Public Property TimLocked() As Boolean
            Get
                Return _TimLocked
            End Get
            Set(ByVal value As Boolean)
                _TimLocked = value
            End Set
        End Property

        Private _TmxLocked As Boolean = False
        <TmxHandleTlv(&H1000B, KsTlvBinDataTypes.TlvDtBool)> _
        Public Property TmxLocked() As Boolean
            Get
                Return _TmxLocked
            End Get
            Set(ByVal value As Boolean)
                _TmxLocked = value
            End Set
        End Property

        Private _TmxPaymLocked As Boolean = False
        <TmxHandleTlv(&H1000C, KsTlvBinDataTypes.TlvDtBool)> _
        Public Property TmxPaymLocked() As Boolean
            Get
                Return _TmxPaymLocked
            End Get
            Set(ByVal value As Boolean)
                _TmxPaymLocked = value
            End Set
        End Property

        Private _CertKeyB64 As String = String.Empty
        <TmxHandleTlv(&H1000D, KsTlvBinDataTypes.TlvDtBinary)> _
        Public Property CertKeyB64() As String
            Get
                Return _CertKeyB64
            End Get
            Set(ByVal value As String)
                _CertKeyB64 = String.Concat("", value).Trim
            End Set
        End Property

        Private _CertDataB64 As String = String.Empty
        <TmxHandleTlv(&H1000E, KsTlvBinDataTypes.TlvDtBinary)> _
        Public Property CertDataB64() As String
            Get
                Return _CertDataB64
            End Get
            Set(ByVal value As String)
                _CertDataB64 = String.Concat("", value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Returns a zero-length array both when no key is stored and when the text is not valid
        ''' Base64, because the FormatException from Convert.FromBase64String is caught. Callers
        ''' therefore cannot tell the two cases apart from the result.
        ''' </summary>
        Public Function GetBinaryKeyData() As Byte()
            Try
                If _CertKeyB64.Length = 0 Then
                    Return New Byte(-1) {}
                Else
                    Return Convert.FromBase64String(_CertKeyB64)
                End If
            Catch ex As Exception
                Return New Byte(-1) {}
            End Try
        End Function

        ''' <summary>
        ''' Same handling as GetBinaryKeyData, applied to the certificate text.
        ''' </summary>
        Public Function GetBinaryCertData() As Byte()
            Try
                If _CertDataB64.Length = 0 Then
                    Return New Byte(-1) {}
                Else
                    Return Convert.FromBase64String(_CertDataB64)
                End If
            Catch ex As Exception
                Return New Byte(-1) {}
            End Try
        End Function

        ''' <summary>
        ''' Access is granted only when the current time lies inside all three windows and none of
        ''' the four lock flags is set; any exception yields False.
        ''' </summary>
        Public Function GetAccessGranted() As Boolean
            Try
                ' Each pair is put into ascending order before the check, so a window entered with
                ' reversed bounds is still evaluated as the span between them. OrderDates works
                ' ByRef on the fields, so the swap stays in the object afterwards.
                OrderDates(_CertFrom, _CertUpTo)
                OrderDates(_TimFrom, _TimUpTo)
                OrderDates(_ClientFrom, _ClientUpTo)
                ' Or evaluates every operand, and Now is read separately for each comparison. A
                ' bound equal to the moment of the check still passes, because access is denied
                ' only by a start strictly later than now or an end strictly earlier.
                Return Not ((_CertFrom > Now) Or (_CertUpTo < Now) Or _
                            (_ClientFrom > Now) Or (_ClientUpTo < Now) Or _
                            (_TimFrom > Now) Or (_TimUpTo < Now) Or _
                            (_CertLocked) Or (_TimLocked) Or _
                            (_TmxLocked) Or (TmxPaymLocked))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetKey() As String
            ' Pads the number to ten digits, which fits every non-negative Integer: TimTP "AB"
            ' with TimTpNr 42 gives "AB0000000042".
            Return TimTP + TimTpNr.ToString("0000000000")
        End Function

        ''' <summary>
        ''' Swaps the two arguments in place when Start is later than End; dates that are equal or
        ''' already in order are left untouched.
        ''' </summary>
        Private Sub OrderDates(ByRef Start As Date, ByRef [End] As Date)
            Try
                If Start > [End] Then
                    Dim tmp As Date = Start
                    Start = [End]
                    [End] = tmp
                End If
            Catch ex As Exception

            End Try
        End Sub
    End Class

End Namespace
