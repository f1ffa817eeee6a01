' Records server traffic and connection events as log entries whose payload is a JSON object built
' with KsJsnObjHandler and KsJsnObject. KsSvrLogEntryTrafic describes either a request or its
' response. A request entry captures command, link, program, size, an ID and the start time, and a
' response entry is usually built from that request so it takes over the ID and start time. Its
' three timestamps use 1900-01-01 as unset (any year before 2000 counts as unset), and SortData
' reorders the set ones before durations are computed or the entry is written. KsSvrLogEntryConn
' is a simpler text message entry with addresses, protocol, link and source. Both classes
' serialize through GetDataString and restore through SetDataString, whose key names must match.
Imports ObleZa.Common.Json

Namespace Logging.Server
  ''' <summary>
  ''' Traffic entry for one request or one response. IsRequest decides which of the two the duration
  ''' getters and GetMessage treat it as, and request entries report zero for every duration.
  ''' </summary>
  Public Class KsSvrLogEntryTrafic
    Inherits KsSvrLogEntryBase

    ''' <summary>
    ''' Context tag, assigned again in GetDataString and SetDataString so an entry that is written
    ''' or loaded carries it.
    ''' </summary>
    Private cContext As String = "TRAFC"

#Region "Namen der Connection Daten"
    Private Const cNmeConRem As String = "RemAddr"
    Private Const cNmeConLoc As String = "LocAddr"
    Private Const cNmeCnnPrt As String = "Protocoll"
    Private Const cNmeCnnCmd As String = "CnnCommand"
    Private Const cNmeCnnPrg As String = "CnnProgram"
    Private Const cNmeCnnRID As String = "CnnRqstID"
    Private Const cNmeCnnDLn As String = "CnnDataLength"
    Private Const cNmeCnnRCd As String = "CnnRespCode"
    Private Const cNmeCnnRmg As String = "CnnRespMsg"
    Private Const cNmeCnnIsR As String = "CnnIsRqst"
    Private Const cNmeHdStrt As String = "CnnHdlngStart"
    Private Const cNmeHdEnde As String = "CnnHdlngEnde"
    Private Const cNmePrcEnd As String = "CnnHdlPrcEnd"
    Private Const cNmeLink As String = "CnnLink"
    Private Const cNmeCnnSrc As String = "CnnSource"
#End Region

#Region "Objektvariablen"
    Private _ConRem As String = String.Empty
    Private _ConLoc As String = String.Empty
    Private _ConPrt As String = String.Empty
    Private _Source As String = String.Empty
    Private _prtocll As String = String.Empty
    Private _Command As String = String.Empty
    Private _Link As String = String.Empty
    Private _Program As String = String.Empty
    Private _ReqstID As String = String.Empty
    Private _DataLen As Long = 0
    Private _RspCode As Integer = 0
    Private _RespMsg As String = String.Empty
    Private _IsReqst As Boolean = False
    ''' <summary>
    ''' All three timestamps start at 1900-01-01, and every year check in this class treats that as
    ''' unset because its year is below 2000.
    ''' </summary>
    Private _StrtHdl As New Date(1900, 1, 1, 0, 0, 0, 0)
    Private _EndePrc As New Date(1900, 1, 1, 0, 0, 0, 0)
    Private _EndeHdl As New Date(1900, 1, 1, 0, 0, 0, 0)
    Private _CnnMsg As String = String.Empty
#End Region

#Region "Konstruktoren"
    ''' <summary>
    '''   Erzeugt einen "leeren" Logeintrag
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' Parameterless form for entries filled in later, for example by SetDataString; IsRequest
      ' stays False and every timestamp stays unset.
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "TFC"
      Me.Format = "JSN"
      Me.Context = cContext
    End Sub ' New

    ''' <summary>
    '''   Erzeugt einen Logeintrag eines Requests
    ''' </summary>
    ''' <param name="xCommand"></param>
    ''' <param name="xLink"></param>
    ''' <param name="xProgramm"></param>
    ''' <param name="xDataLen"></param>
    ''' <param name="xRequestID"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xCommand As String, ByVal xLink As String, ByVal xProgramm As String, _
                   ByVal xDataLen As Long, ByVal xRequestID As String)
      ' Request form. It is the only constructor that sets Programm or generates a request ID.
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "TFC"
      Me.Format = "JSN"
      Me.Context = cContext

      ' Marks the entry as a request, so the duration getters return zero and GetMessage prints
      ' the request line.
      Me.IsRequest = True
      Me.Command = xCommand
      Me.Link = xLink
      Me.Programm = xProgramm
      Me.DataLen = xDataLen
      Me.RequestID = xRequestID
      ' The setter trims, so an ID that is Nothing, empty or only blanks is empty at this point
      ' and is replaced by a new GUID string; this gives every request entry made here an ID for
      ' its response to copy.
      If String.IsNullOrEmpty(Me.RequestID) Then Me.RequestID = Guid.NewGuid().ToString()
      ' Start of handling, which a response built from this entry copies in order to measure the
      ' handling time.
      Me.HandlingStartUTC = DateTime.UtcNow
    End Sub ' New

    ''' <summary>
    '''   Erzeugt einen Logeintrag einer Response bei einem Request,
    '''   von der Start-Time nichts bekannt ist
    ''' </summary>
    ''' <param name="xRespCode"></param>
    ''' <param name="xRespMsg"></param>
    ''' <param name="xDataLen"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xRespCode As Integer, ByVal xRespMsg As String, _
                   ByVal xDataLen As Long)
      ' Response without any request data: command, link, ID and protocol stay empty.
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "TFC"
      Me.Format = "JSN"
      Me.Context = cContext

      Me.IsRequest = False
      ' The end is the current time and is later copied into the start, so GetHandlingTime returns
      ' zero; ProcessEndUTC stays unset, so GetTotProcTime and GetDataTime return zero as well.
      Me.HandlingEndUTC = DateTime.UtcNow
      Me.ResponseCode = xRespCode
      Me.ResponseMsg = xRespMsg
      Me.DataLen = xDataLen
      Me.HandlingStartUTC = Me.HandlingEndUTC
    End Sub ' New

    ''' <summary>
    '''   Erzeugt einen Logeintrag einer Response bei einem Request,
    '''   von dem die Start-Time als Parameter übergeben wird
    ''' </summary>
    ''' <param name="xRespCode"></param>
    ''' <param name="xRespMsg"></param>
    ''' <param name="xDataLen"></param>
    ''' <param name="xRqstCmd"></param>
    ''' <param name="xRqstLnk"></param>
    ''' <param name="xRqstStt"></param>
    ''' <param name="xRqstID"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xRespCode As Integer, ByVal xRespMsg As String, _
                   ByVal xDataLen As Long, ByVal xRqstCmd As String, _
                   ByVal xRqstLnk As String, ByVal xRqstStt As Date, _
                   ByVal xRqstID As String)
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "TFC"
      Me.Format = "JSN"
      Me.Context = cContext

      Me.IsRequest = False
      Me.HandlingEndUTC = DateTime.UtcNow
      Me.ResponseCode = xRespCode
      Me.ResponseMsg = xRespMsg
      Me.DataLen = xDataLen
      Me.Command = xRqstCmd
      Me.Link = xRqstLnk
      ' Unlike the request constructor, an empty ID is kept empty here and no GUID is generated.
      Me.RequestID = xRqstID
      ' A start before 2000, such as the 1900 value or a default Date with year 1, is treated as
      ' unknown and replaced by the end, which gives zero handling time; a start two seconds
      ' before the end gives two seconds.
      If xRqstStt.Year < 2000 Then
        Me.HandlingStartUTC = Me.HandlingEndUTC
      Else
        Me.HandlingStartUTC = xRqstStt
      End If
    End Sub ' New

    ''' <summary>
    '''   Erzeugt einen Logeintrag einer Response bei einem Request,
    '''   von dem die Request-Info vorliegt
    ''' </summary>
    ''' <param name="xRespCode"></param>
    ''' <param name="xRespMsg"></param>
    ''' <param name="xDataLen"></param>
    ''' <param name="xRequest"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xRespCode As Integer, ByVal xRespMsg As String, _
                   ByVal xDataLen As Long, ByVal xRequest As KsSvrLogEntryTrafic)
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "TFC"
      Me.Format = "JSN"
      Me.Context = cContext

      Me.IsRequest = False
      Me.HandlingEndUTC = DateTime.UtcNow
      Me.ResponseCode = xRespCode
      Me.ResponseMsg = xRespMsg
      Me.DataLen = xDataLen
      ' Data is copied only from a genuine request entry. Otherwise command, link, ID and protocol
      ' stay empty and the start equals the end, so the handling time is zero.
      If xRequest IsNot Nothing AndAlso xRequest.IsRequest Then
        ' Of the connection data only the protocol is copied, so the address properties of the
        ' response entry stay empty.
        Me.ConnProt = xRequest.ConnProt
        Me.Command = xRequest.Command
        Me.Link = xRequest.Link
        Me.RequestID = xRequest.RequestID
        Me.HandlingStartUTC = xRequest.HandlingStartUTC
        ' The copied start is checked the same way as in the constructor above: if the request
        ' never got a start, the end is used instead and the handling time is zero.
        If xRequest.HandlingStartUTC.Year < 2000 Then
          Me.HandlingStartUTC = Me.HandlingEndUTC
        Else
          Me.HandlingStartUTC = xRequest.HandlingStartUTC
        End If
      Else
        Me.HandlingStartUTC = Me.HandlingEndUTC
      End If
    End Sub ' New
#End Region

#Region "Eigenschaften"
    Public Property ConnAddrRem() As String
      Get
        Return Me._ConRem
      End Get
      Set(ByVal value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string before trimming, so
        ' this setter never stores Nothing; the other trimming string setters below follow the
        ' same pattern.
        Me._ConRem = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ConnAddrLoc() As String
      Get
        Return Me._ConLoc
      End Get
      Set(ByVal value As String)
        Me._ConLoc = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ConnProt() As String
      Get
        Return Me._ConPrt
      End Get
      Set(ByVal value As String)
        Me._ConPrt = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Command() As String
      Get
        Return Me._Command
      End Get
      Set(ByVal value As String)
        Me._Command = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Link() As String
      Get
        Return Me._Link
      End Get
      Set(ByVal value As String)
        Me._Link = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Programm() As String
      Get
        Return Me._Program
      End Get
      Set(ByVal value As String)
        Me._Program = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property RequestID() As String
      Get
        Return Me._ReqstID
      End Get
      Set(ByVal value As String)
        Me._ReqstID = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ResponseMsg() As String
      Get
        Return Me._RespMsg
      End Get
      Set(ByVal value As String)
        Me._RespMsg = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ResponseCode() As Integer
      Get
        Return Me._RspCode
      End Get
      Set(ByVal value As Integer)
        Me._RspCode = value
      End Set
    End Property

    Public Property DataLen() As Long
      Get
        Return Me._DataLen
      End Get
      Set(ByVal value As Long)
        Me._DataLen = value
      End Set
    End Property

    Public Property IsRequest() As Boolean
      Get
        Return Me._IsReqst
      End Get
      Set(ByVal value As Boolean)
        Me._IsReqst = value
      End Set
    End Property

    Public Property Source() As String
      Get
        Return Me._Source
      End Get
      Set(ByVal value As String)
        ' Source is the one string setter here that does not trim; Nothing still becomes an empty
        ' string, but surrounding blanks are kept.
        Me._Source = String.Empty & value
      End Set
    End Property

    ''' <summary>
    ''' Timestamps are stored exactly as given, with no conversion to UTC, so callers pass UTC
    ''' values as the constructors do with DateTime.UtcNow.
    ''' </summary>
    Public Property HandlingStartUTC() As Date
      Get
        Return Me._StrtHdl
      End Get
      Set(ByVal value As Date)
        Me._StrtHdl = value
      End Set
    End Property

    Public Property HandlingEndUTC() As Date
      Get
        Return Me._EndeHdl
      End Get
      Set(ByVal value As Date)
        Me._EndeHdl = value
      End Set
    End Property

    ''' <summary>
    ''' Point at which processing ended inside the handling span. No constructor sets it, so it
    ''' stays unset unless a caller assigns it or SetDataString loads it.
    ''' </summary>
    Public Property ProcessEndUTC() As Date
      Get
        Return Me._EndePrc
      End Get
      Set(ByVal value As Date)
        Me._EndePrc = value
      End Set
    End Property
#End Region

#Region "Datenzugriff"
    ''' <summary>
    ''' Time from handling start to process end. SortData runs first and rewrites the stored fields,
    ''' so calling this getter can reorder the entry's timestamps. For example, start 10:00:00,
    ''' process end 10:00:02 and handling end 10:00:05 give 2 seconds, and any exception yields
    ''' zero.
    ''' </summary>
    Public Function GetTotProcTime() As TimeSpan
      Try
        If Me._IsReqst = True Then Return New TimeSpan(0)
        SortData()
        ' Runs after SortData, which leaves an unset 1900 value in its own field, so this check
        ' yields zero rather than a span of a century.
        If Me._StrtHdl.Year < 2000 Or Me._EndePrc.Year < 2000 Then
          Return New TimeSpan(0)
        End If
        Return Me._EndePrc.Subtract(Me._StrtHdl)
      Catch ex As Exception
        Return New TimeSpan(0)
      End Try
    End Function ' GetTotProcTime

    ''' <summary>
    ''' Time from handling start to handling end after sorting, 5 seconds in the example above. If
    ''' both stamps are set, sorting makes the result non-negative even when they were stored in
    ''' reverse order.
    ''' </summary>
    Public Function GetHandlingTime() As TimeSpan
      Try
        If Me._IsReqst = True Then Return New TimeSpan(0)
        SortData()
        If Me._StrtHdl.Year < 2000 Or Me._EndeHdl.Year < 2000 Then
          Return New TimeSpan(0)
        End If
        Return Me._EndeHdl.Subtract(Me._StrtHdl)
      Catch ex As Exception
        Return New TimeSpan(0)
      End Try
    End Function ' GetHandlingTime

    ''' <summary>
    ''' Time from process end to handling end, 3 seconds in the example above. When all three stamps
    ''' are set it equals GetHandlingTime minus GetTotProcTime.
    ''' </summary>
    Public Function GetDataTime() As TimeSpan
      Try
        If Me._IsReqst = True Then Return New TimeSpan(0)
        SortData()
        If Me._EndePrc.Year < 2000 Or Me._EndeHdl.Year < 2000 Then
          Return New TimeSpan(0)
        End If
        Return Me._EndeHdl.Subtract(Me._EndePrc)
      Catch ex As Exception
        Return New TimeSpan(0)
      End Try
    End Function ' GetDataTime

    ''' <summary>
    ''' Builds a one-line readable summary. Unlike the duration getters it does not call SortData,
    ''' and it ignores ProcessEndUTC.
    ''' </summary>
    Public Function GetMessage() As String
      Dim hDate As Date

      ' Request form: command GET, link /a, 1234 bytes and program P give GET | /a | Bytes: 1,234
      ' | Programm: P, with the group separator taken from the current culture.
      If Me._IsReqst = True Then
        Return Me._Command _
           & " | " & Me._Link _
           & " | Bytes: " & Me._DataLen.ToString("#,##0") _
           & " | Programm: " & Me._Program
      End If

      ' Only the two handling stamps are swapped when reversed, and the swap changes the stored
      ' fields, so the printed duration is not negative.
      If Me._EndeHdl < Me._StrtHdl Then
        hDate = Me._EndeHdl
        Me._EndeHdl = Me._StrtHdl
        Me._StrtHdl = hDate
      End If
      ' Response form: code 200, message OK, a 1.25 second span and 2048 bytes give 200 - OK |
      ' Duration (s): 1.250 | Bytes: 2,048, with separators from the current culture.
      Return Me._RspCode.ToString & " - " & Me._RespMsg _
         & " | Duration (s): " & Me._EndeHdl.Subtract(Me._StrtHdl).TotalSeconds.ToString("#,##0.000") _
         & " | Bytes: " & Me._DataLen.ToString("#,##0")
    End Function ' GetMessage
#End Region

#Region "Überschrieben Methoden zum Dateizugriff"
    ''' <summary>
    ''' Serializes the entry as one JSON object. Success returns the JSON with IsOk True; a failed
    ''' step or an exception gives IsOk False and an empty string.
    ''' </summary>
    Protected Overrides Function GetDataString(ByRef IsOk As Boolean) As String
      Dim oHdl As KsJsnObjHandler
      Dim bTrg As KsBoolFlag
      Dim rObj As KsJsnObject
      Dim rJsn As String

      Try
        IsOk = True
        rObj = New KsJsnObject()
        oHdl = New KsJsnObjHandler()
        bTrg = New KsBoolFlag(True)
        ' bTrg receives the result of each Set call through BoolVal, and its value after the last
        ' call decides whether ToJson is attempted at all.
        bTrg.TriggerTrue = False

        Me.Context = cContext

        With oHdl
          ' Orders the set timestamps before writing, so in a stored entry the set values keep
          ' start <= process end <= handling end.
          Call Me.SortData()
          ' These keys must match the fourteen keys SetDataString reads, in name and in type, or a
          ' round trip loses fields. RequestID is read through its property while the others come
          ' straight from the fields.
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnSrc, Me._Source)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnCmd, Me._Command)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeLink, Me._Link)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnRID, Me.RequestID)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnRmg, Me._RespMsg)
          bTrg.BoolVal = .SetValOfObjInt32(rObj, cNmeCnnRCd, Me._RspCode)
          bTrg.BoolVal = .SetValOfObjInt64(rObj, cNmeCnnDLn, Me._DataLen)
          bTrg.BoolVal = .SetValOfObjBool(rObj, cNmeCnnIsR, Me._IsReqst)
          bTrg.BoolVal = .SetValOfObjDate(rObj, cNmeHdStrt, "", Me._StrtHdl)
          bTrg.BoolVal = .SetValOfObjDate(rObj, cNmeHdEnde, "", Me._EndeHdl)
          bTrg.BoolVal = .SetValOfObjDate(rObj, cNmePrcEnd, "", Me._EndePrc)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeConLoc, Me._ConLoc)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeConRem, Me._ConRem)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnPrt, Me._ConPrt)
        End With
        If bTrg.BoolVal = True Then
          IsOk = True
          rJsn = String.Empty
          If rObj.ToJson(rJsn, False) = True Then
            IsOk = True
            Return rJsn
          Else
            IsOk = False
            Return String.Empty
          End If
        Else
          IsOk = False
          Return String.Empty
        End If
      Catch ex As Exception
        IsOk = False
        Return String.Empty
      End Try
    End Function ' GetDataString

    ''' <summary>
    ''' Restores the entry from JSON written by GetDataString. The result is what bTrg holds after
    ''' all reads, and any exception returns False.
    ''' </summary>
    Protected Overrides Function SetDataString(ByVal Data As String) As Boolean
      Dim oHdl As KsJsnObjHandler
      Dim bTrg As KsBoolFlag
      Dim rObj As KsJsnObject

      Try
        SetDataString = True
        rObj = New KsJsnObject()
        ' Parsing happens before any field is touched, so JSON that cannot be parsed returns False
        ' and leaves the entry unchanged.
        If rObj.FromJson(Data) = False Then Return False
        oHdl = New KsJsnObjHandler()
        bTrg = New KsBoolFlag(True)
        bTrg.TriggerTrue = False

        Me.Context = cContext

        With oHdl
          ' Fields are passed directly rather than through the properties, so the trimming in the
          ' setters does not apply to them. SortData is not run here because GetDataString stored
          ' the stamps already ordered.
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnSrc, Me._Source)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnCmd, Me._Command)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeLink, Me._Link)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnRID, Me.RequestID)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnRmg, Me._RespMsg)
          bTrg.BoolVal = .GetValOfObjInt32(rObj, cNmeCnnRCd, Me._RspCode)
          bTrg.BoolVal = .GetValOfObjInt64(rObj, cNmeCnnDLn, Me._DataLen)
          bTrg.BoolVal = .GetValOfObjBool(rObj, cNmeCnnIsR, Me._IsReqst)
          bTrg.BoolVal = .GetValOfObjDate(rObj, cNmeHdStrt, "", Me._StrtHdl)
          bTrg.BoolVal = .GetValOfObjDate(rObj, cNmeHdEnde, "", Me._EndeHdl)
          bTrg.BoolVal = .GetValOfObjDate(rObj, cNmePrcEnd, "", Me._EndePrc)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeConLoc, Me._ConLoc)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeConRem, Me._ConRem)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnPrt, Me._ConPrt)
        End With
        SetDataString = bTrg.BoolVal
      Catch ex As Exception
        Return False
      End Try
    End Function ' SetDataString
#End Region

#Region "Private Methoden"
    ''' <summary>
    ''' Sorts the set timestamps ascending and writes them back, so afterwards the set values keep
    ''' HandlingStartUTC &lt;= ProcessEndUTC &lt;= HandlingEndUTC. This changes the stored fields, not just a copy.
    ''' An unset 1900 default stays in its own field: with only start 10:00 and end 10:05 set,
    ''' start stays 10:00, process end stays unset and handling end stays 10:05.
    ''' </summary>
    Private Sub SortData()
      Dim iIdx As Integer
      Dim lList As List(Of Date)

      ' Only stamps with a year of 2000 or later take part, so unset ones are neither moved nor
      ' overwritten.
      lList = New List(Of Date)()
      If Me._StrtHdl.Year >= 2000 Then lList.Add(Me._StrtHdl)
      If Me._EndePrc.Year >= 2000 Then lList.Add(Me._EndePrc)
      If Me._EndeHdl.Year >= 2000 Then lList.Add(Me._EndeHdl)
      ' List.Sort orders Date values chronologically, earliest first.
      lList.Sort()
      iIdx = 0
      For Each myDate As Date In lList
        ' Skips the slot of an unset start so the sorted values fill only set fields, in order.
        ' For example, with the start unset, process end 10:02 and handling end 10:01, the values
        ' sort to 10:01 and 10:02; the index jumps to 1, process end becomes 10:01 and handling
        ' end becomes 10:02.
        If iIdx = 0 AndAlso Me._StrtHdl.Year < 2000 Then iIdx = 1
        ' With start and process end both unset, the index moves from 0 through 1 to 2 in the same
        ' pass, so the single remaining value goes back into the handling end.
        If iIdx = 1 AndAlso Me._EndePrc.Year < 2000 Then iIdx = 2
        Select Case iIdx
          Case 0 : Me._StrtHdl = myDate
          Case 1 : Me._EndePrc = myDate
          Case 2 : Me._EndeHdl = myDate
        End Select
        iIdx += 1
      Next
    End Sub ' SortData
#End Region

  End Class

  ''' <summary>
  ''' Connection entry carrying a free-text message with optional source, addresses, protocol and
  ''' link. It declares no timestamps or durations of its own.
  ''' </summary>
  Public Class KsSvrLogEntryConn
    Inherits KsSvrLogEntryBase

#Region "Namen der Connection Daten"
    Private Const cNmeConRem As String = "RemAddr"
    Private Const cNmeConLoc As String = "LocAddr"
    Private Const cNmeConPrt As String = "Protocoll"
    Private Const cNmeCnnMsg As String = "CnnMessage"
    Private Const cNmeCnnSrc As String = "CnnSource"
    Private Const cNmeCnnLnk As String = "CnnLink"
#End Region

#Region "Objektvariablen"
    Private _ConRem As String = String.Empty
    Private _ConLoc As String = String.Empty
    Private _ConPrt As String = String.Empty
    Private _ConLnk As String = String.Empty
    Private _Source As String = String.Empty
    Private _CnnMsg As String = String.Empty
#End Region

#Region "Konstruktoren"
    ''' <summary>
    '''   Erzeugt einen "leeren" Logeintrag
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' Unlike the traffic entry, these constructors assign no Context, and EntryType is CON here
      ' against TFC for traffic entries.
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "CON"
      Me.Format = "JSN"
    End Sub ' New

    ''' <summary>
    '''   Erzeugt einen Warning-Logeintrag ohne Quelle
    ''' </summary>
    ''' <param name="WrnMsg">Die Meldung der Warnung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal WrnMsg As String)
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "CON"
      Me.Format = "JSN"
      ' Only the message is set, so Source stays empty.
      Me.ConnMsg = WrnMsg
    End Sub ' New

    ''' <summary>
    '''   Erzeugt einen Warning-Logeintrag mit Quelle
    ''' </summary>
    ''' <param name="xSource">Quelle der Warnung</param>
    ''' <param name="CnnMsg">Die Meldung der Warnung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xSource As String, ByVal CnnMsg As String)
      MyBase.New()
      Me.DsType = "PROT"
      Me.EntryType = "CON"
      Me.Format = "JSN"
      Me.ConnMsg = CnnMsg
      Me.Source = xSource
    End Sub ' New
#End Region

#Region "Eigenschaften"
    Public Property ConnAddrRem() As String
      Get
        Return Me._ConRem
      End Get
      Set(ByVal value As String)
        Me._ConRem = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ConnAddrLoc() As String
      Get
        Return Me._ConLoc
      End Get
      Set(ByVal value As String)
        Me._ConLoc = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ConnProt() As String
      Get
        Return Me._ConPrt
      End Get
      Set(ByVal value As String)
        Me._ConPrt = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ConnLink() As String
      Get
        Return Me._ConLnk
      End Get
      Set(ByVal value As String)
        Me._ConLnk = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property ConnMsg() As String
      Get
        Return Me._CnnMsg
      End Get
      Set(ByVal value As String)
        Me._CnnMsg = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Source() As String
      Get
        Return Me._Source
      End Get
      Set(ByVal value As String)
        ' As in the traffic entry, Source is not trimmed while every other string setter of this
        ' class trims.
        Me._Source = String.Empty & value
      End Set
    End Property
#End Region

#Region "Überschrieben Methoden zum Dateizugriff"
    ''' <summary>
    ''' Writes the six string fields under their keys, and success or failure follows the same rules
    ''' as the traffic entry's GetDataString.
    ''' </summary>
    Protected Overrides Function GetDataString(ByRef IsOk As Boolean) As String
      Dim oHdl As KsJsnObjHandler
      Dim bTrg As KsBoolFlag
      Dim rObj As KsJsnObject
      Dim rJsn As String

      Try
        IsOk = True
        rObj = New KsJsnObject()
        oHdl = New KsJsnObjHandler()
        bTrg = New KsBoolFlag(True)
        bTrg.TriggerTrue = False

        With oHdl
          ' These keys must match the ones SetDataString reads. CnnSource, CnnLink, RemAddr,
          ' LocAddr and Protocoll have the same names as in the traffic entry.
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnSrc, Me._Source)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnMsg, Me._CnnMsg)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeConLoc, Me._ConLoc)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeConRem, Me._ConRem)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeConPrt, Me._ConPrt)
          bTrg.BoolVal = .SetValOfObjString(rObj, cNmeCnnLnk, Me._ConLnk)
        End With
        If bTrg.BoolVal = True Then
          IsOk = True
          rJsn = String.Empty
          If rObj.ToJson(rJsn, False) = True Then
            IsOk = True
            Return rJsn
          Else
            IsOk = False
            Return String.Empty
          End If
        Else
          IsOk = False
          Return String.Empty
        End If
      Catch ex As Exception
        IsOk = False
        Return String.Empty
      End Try
    End Function ' GetDataString

    ''' <summary>
    ''' Parses Data and reads the six fields back directly, without the trimming in the setters.
    ''' JSON that cannot be parsed or an exception returns False; otherwise the result is what bTrg
    ''' holds after the last read.
    ''' </summary>
    Protected Overrides Function SetDataString(ByVal Data As String) As Boolean
      Dim oHdl As KsJsnObjHandler
      Dim bTrg As KsBoolFlag
      Dim rObj As KsJsnObject

      Try
        SetDataString = True
        rObj = New KsJsnObject()
        If rObj.FromJson(Data) = False Then Return False
        oHdl = New KsJsnObjHandler()
        bTrg = New KsBoolFlag(True)
        bTrg.TriggerTrue = False

        With oHdl
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnSrc, Me._Source)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnMsg, Me._CnnMsg)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeConLoc, Me._ConLoc)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeConRem, Me._ConRem)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeConPrt, Me._ConPrt)
          bTrg.BoolVal = .GetValOfObjString(rObj, cNmeCnnLnk, Me._ConLnk)
        End With
        SetDataString = bTrg.BoolVal
      Catch ex As Exception
        Return False
      End Try
    End Function ' SetDataString
#End Region

  End Class

End Namespace
