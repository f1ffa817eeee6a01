' Defines the common form of a server log entry and its one-line text form. ProtLineOut writes six
' header fields, each followed by " | ": the DsType, Context and EntryType codes, a UTC or LOC
' marker, a millisecond timestamp and the payload format. It then appends the payload that a
' subclass supplies through GetDataString. ProtLineInp reverses this by splitting off the first
' six fields, passing them through the validating property setters, and handing the rest to
' SetDataString. Subclasses override only the payload hooks and the header defaults, and the
' timestamp is always held in UTC.
Imports System.Globalization

Namespace Logging.Server
    Public MustInherit Class KsSvrLogEntryBase
        Private Const cFldSep As String = "|"
        Private Const cCntSep As String = " | "
        ''' <summary>
        ''' Invariant culture is used for writing and parsing the timestamp, so a line parses back
        ''' the same whatever the machine's regional settings are.
        ''' </summary>
        Private CI As CultureInfo
        '
        Private _DsType As String
        Private _EntType As String
        Private _Context As String
        ''' <summary>
        ''' This is held in UTC. TimeStampLoc converts on both read and write, and the constructor
        ''' seeds it with the current UTC time.
        ''' </summary>
        Private _TmeStamp As DateTime
        Private _Format As String
        '
        Protected _Content As String
        '
        Public Sub New()
            MyBase.New()
            CI = CultureInfo.InvariantCulture

            _DsType = "PROT"
            _EntType = "PRT"
            _Context = "TRACE"
            _TmeStamp = DateTime.UtcNow
            _Format = "UTF"
            _Content = String.Empty
        End Sub
        '
        Public Property DsType() As String
            Get
                Return _DsType
            End Get
            Set(ByVal value As String)
                ' PROT, VERS, UKWN
                value = (String.Empty & value).Trim.ToUpper
                ' Concatenating with String.Empty above turns Nothing into an empty string, so
                ' null, blank or unlisted codes all fall back to UKWN instead of throwing.
                If value = "UKWN" Or value = "PROT" Or value = "VERS" Then
                    _DsType = value
                Else
                    _DsType = "UKWN"
                End If
            End Set
        End Property
        Public Property EntryType() As String
            Get
                Return _EntType
            End Get
            Protected Set(ByVal value As String)
                ' PRT, INF, ERR, WRN, CON, DAT, TRC, TFC, TME
                value = (String.Empty & value).Trim.ToUpper
                ' Only ProtLineInp and subclasses can set this. Anything outside the nine listed
                ' codes becomes INF: for example " err " becomes ERR, but "ERROR" becomes INF.
                If value = "PRT" Or value = "INF" Or value = "ERR" Or value = "WRN" Or value = "CON" _
                Or value = "DAT" Or value = "TRC" Or value = "TFC" Or value = "TME" Then
                    _EntType = value
                Else
                    _EntType = "INF"
                End If
            End Set
        End Property

        Public Property Context() As String
            Get
                Return _Context
            End Get
            Set(ByVal value As String)
                ' TRACE, TRAFC, DTALG, UKNWN
                value = (String.Empty & value).Trim.ToUpper
                ' Unlisted values become UKNWN, which is not the UKWN used by DsType, so a line
                ' must carry these exact spellings to keep its context when read back.
                If value = "TRACE" Or value = "TRAFC" Or value = "DTALG" Or value = "UKNWN" Then
                    _Context = value
                Else
                    _Context = "UKNWN"
                End If
            End Set
        End Property
        Public Property Format() As String
            Get
                Return _Format
            End Get
            Protected Set(ByVal value As String)
                ' UKN, ASC, UTF, JSN, KDS, B64, HEX
                value = (String.Empty & value).Trim.ToUpper
                ' Unlisted formats become UKN. The setter is protected, so each subclass fixes the
                ' format that matches its payload.
                If value = "UKN" Or value = "ASC" Or value = "UTF" Or value = "JSN" Or value = "KDS" _
                Or value = "B64" Or value = "HEX" Then
                    _Format = value
                Else
                    _Format = "UKN"
                End If
            End Set
        End Property
        Public Property TimeStampLoc() As DateTime
            Get
                Return _TmeStamp.ToLocalTime
            End Get
            Set(ByVal value As DateTime)
                ' The value is stored as UTC. ToUniversalTime treats a value of Unspecified kind
                ' as local, which is how the time parsed in ProtLineInp's LOC branch gets
                ' converted.
                _TmeStamp = value.ToUniversalTime
            End Set
        End Property
        Public Property TimeStampUTC() As DateTime
            Get
                Return _TmeStamp
            End Get
            Set(ByVal value As DateTime)
                ' The value is stored as given, with no kind conversion, so callers must pass a
                ' UTC value. ProtLineInp's UTC branch relies on this.
                _TmeStamp = value
            End Set
        End Property
        '
        Protected Overridable Function GetDataString(ByRef IsOk As Boolean) As String
            ' The base payload is the raw content with no encoding, and the plain-text entry types
            ' use it as is.
            IsOk = True
            Return _Content
        End Function
        Protected Overridable Function SetDataString(ByVal Data As String) As Boolean
            ' Prefixing String.Empty stores Nothing as an empty string. The base accepts any text
            ' and so always reports success.
            _Content = String.Empty & Data
            Return True
        End Function
        '
        Public Function ProtLineOut(ByRef IsOk As Boolean, ByVal TimeAsUTC As Boolean) As String
            Dim xOut As String

            Try
                IsOk = True
                xOut = String.Empty
                ' The header layout is, for example, "PROT | TRACE | PRT | UTC | dd/MM/yyyy
                ' HH:mm:ss.fff | UTF | text". ProtLineInp depends on there being exactly six '|'
                ' before the payload.
                xOut &= _DsType & cCntSep & _Context & cCntSep & _EntType & cCntSep
                If TimeAsUTC Then
                    xOut &= "UTC | " & _TmeStamp.ToString("dd/MM/yyyy HH:mm:ss.fff", CI) & cCntSep
                Else
                    ' Local mode converts only for output; the stored value stays UTC.
                    xOut &= "LOC | " & _TmeStamp.ToLocalTime.ToString("dd/MM/yyyy HH:mm:ss.fff", CI) & cCntSep
                End If
                '
                _Content = GetDataString(IsOk)
                ' The subclass payload overwrites _Content. If the hook reports failure, the line
                ' is still returned with an empty payload and IsOk stays False, so callers must
                ' check IsOk rather than the returned string.
                If Not IsOk Then
                    _Content = String.Empty
                End If
                xOut &= _Format & cCntSep & _Content
                '
                Return xOut
            Catch ex As Exception
                ' Any unexpected exception gives an empty string and sets IsOk to False.
                IsOk = False
                Return String.Empty
            End Try
        End Function

        Public Function ProtLineOut(ByRef IsOk As Boolean) As String
            ' This overload defaults to UTC output.
            Return ProtLineOut(IsOk, True)
        End Function

        Public Function ProtLineOut() As String
            ' The success flag is discarded, so a failed payload still gives a line, with empty
            ' content.
            Dim xIsOk As New Boolean
            Return ProtLineOut(xIsOk, True)
        End Function
        '
        Public Function ProtLineInp(ByVal ProtLine As String) As Boolean
            Dim xCntr As Int32
            Dim xCntnt As String
            Dim xLoc As Boolean
            Dim xSepPos As Int32
            Dim xStartPos As Int32

            Try
                xCntr = 0
                xSepPos = 0
                xStartPos = 0
                xCntnt = String.Empty
                xLoc = False

                ' Each pass takes the text up to the next '|' as one field. Field 4 is read before
                ' field 5, so the timestamp branch already knows whether it is LOC or UTC.
                Do
                    xSepPos = ProtLine.IndexOf(cFldSep, xStartPos)
                    If xSepPos > -1 Then
                        xCntr += 1
                        xCntnt = String.Empty
                        xCntnt = ProtLine.Substring(xStartPos, xSepPos - xStartPos).Trim
                        xStartPos = xSepPos + 1
                        Select Case xCntr
                            Case 1
                                ' Fields go through the property setters, so bad codes become
                                ' their fallbacks rather than failing the parse.
                                DsType = xCntnt
                            Case 2
                                Context = xCntnt
                            Case 3
                                EntryType = xCntnt
                            Case 4
                                xLoc = xCntnt.ToUpper = "LOC"
                            Case 5
                                If xLoc Then
                                    ' This parses with the same pattern ProtLineOut writes. A
                                    ' malformed time throws to the outer Catch, and the three
                                    ' codes already assigned stay changed.
                                    TimeStampLoc = DateTime.ParseExact(xCntnt, "dd/MM/yyyy HH:mm:ss.fff", CI)
                                Else
                                    TimeStampUTC = DateTime.ParseExact(xCntnt, "dd/MM/yyyy HH:mm:ss.fff", CI)
                                End If
                            Case 6
                                Format = xCntnt
                            Case Else
                        End Select
                    Else
                        ' With fewer than six separators the loop ends on -1 and the line is
                        ' rejected.
                        xCntr = -1
                    End If
                Loop Until xCntr = 6 Or xCntr = -1

                If xCntr = 6 Then
                    Try
                        ' This skips the sixth '|' and the single space written after it, while
                        ' any further '|' characters stay in the payload. A line ending in "| "
                        ' gives an empty payload, and one ending in "|" makes Substring throw and
                        ' returns False.
                        xCntnt = ProtLine.Substring(xSepPos + 2)
                    Catch ex As Exception
                        Return False
                    End Try
                    ' Success now depends only on the subclass accepting the payload.
                    Return SetDataString(xCntnt)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
