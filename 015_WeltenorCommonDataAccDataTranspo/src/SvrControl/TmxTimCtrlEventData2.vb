Imports System.Reflection
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Security.Cryptography

Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary


Imports ObleZa.Common.Server.Data
Imports ObleZa.Server.TCP.General

Imports Weltenor.Common.DataAcc.General


Namespace SvrControl


    ''' <summary>
    ''' This class holds data passed from the Gateway to the Control Service
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class TmxTimCtrlEventData2
        Implements ObleZa.Common.Server.Data.IKsDataAccess

        ''' <summary>
        ''' Written into the "$TDID" field by ToKsData and checked by FromKsData to recognise rows
        ''' of this record type.
        ''' </summary>
        Public Const KSROWTYPEID As String = "TmxTimEvtCtrlData"


        <TmxGenHashHandleAttribute(1)> Private _TpID As String = String.Empty
        ''' <summary>
        ''' -1 stays in place until a number is assigned. The 1900-01-01 dates below serve in the
        ''' same way as "not set" values.
        ''' </summary>
        <TmxGenHashHandleAttribute(2)> Private _TpIdNr As Int32 = -1
        ''' <summary>
        ''' These two IDs have no hash attribute, yet GetRowHashCode still includes them.
        ''' </summary>
        Private _fkClientID As Int32
        Private _fkTimID As Int32
        <TmxGenHashHandleAttribute(3)> Private _RecDate As DateTime = New DateTime(1900, 1, 1)
        <TmxGenHashHandleAttribute(4)> Private _RemEP As String = String.Empty
        <TmxGenHashHandleAttribute(5)> Private _LocEP As String = String.Empty
        <TmxGenHashHandleAttribute(6)> Private _LocEpName As String = String.Empty
        <TmxGenHashHandleAttribute(7)> Private _Protocoll As String = String.Empty
        <TmxGenHashHandleAttribute(8)> Private _UserAgent As String = String.Empty
        <TmxGenHashHandleAttribute(9)> Private _RetCode As Int32 = 0
        <TmxGenHashHandleAttribute(10)> Private _RetMsg As String = String.Empty
        <TmxGenHashHandleAttribute(11)> Private _LenPayLoad As Int64
        <TmxGenHashHandleAttribute(12)> Private _LenTotal As Int64
        <TmxGenHashHandleAttribute(13)> Private _EvtDate As DateTime = New DateTime(1900, 1, 1)
        <TmxGenHashHandleAttribute(14)> Private _EvtEndDate As DateTime = New DateTime(1900, 1, 1)
        <TmxGenHashHandleAttribute(15)> Private _EvtID As Int32
        <TmxGenHashHandleAttribute(16)> Private _EvtType As String = String.Empty
        <TmxGenHashHandleAttribute(17)> Private _EvtSeqNr As Int64
        <TmxGenHashHandleAttribute(18)> Private _Price As Decimal
        <TmxGenHashHandleAttribute(19)> Private _TpIdKnwGtw As Boolean
        ''' <summary>
        ''' Not included in GetRowHashCode.
        ''' </summary>
        Private _TpIdKnwDB As Boolean
        <TmxGenHashHandleAttribute(20)> Private _TimTmxLock As Boolean
        <TmxGenHashHandleAttribute(21)> Private _CertLock As Boolean
        <TmxGenHashHandleAttribute(22)> Private _CertNotValid As Boolean
        <TmxGenHashHandleAttribute(23)> Private _CltLockGtw As Boolean
        ''' <summary>
        ''' Not included in GetRowHashCode.
        ''' </summary>
        Private _CltLockDb As Boolean
        ''' <summary>
        ''' Not included in GetRowHashCode, so refreshing the timestamp alone does not mark the
        ''' record as changed.
        ''' </summary>
        Private _DataTime As DateTime = New DateTime(1900, 1, 1)
        ''' <summary>
        ''' No initializer, so this is Nothing until RowHash is assigned or read from a row.
        ''' </summary>
        Private _RowHash As String
        Private _DataOnError As String = String.Empty


        ''' <summary>
        ''' The TELEMATICS TERMINAL ID (TMX TP-ID) is the 64 Bit unique identifier of an device (MAC if is a network card with a unique MAC)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TpID As String
            Get
                Return _TpID
            End Get
            Set(value As String)
                ' (value + String.Empty) turns Nothing into "". The value is cut to 16 characters
                ' before trimming, so leading blanks count toward the limit. For example, "  ABC"
                ' becomes "ABC", and a 20-character ID keeps its first 16.
                _TpID = (value + String.Empty).PadRight(16).Substring(0, 16).Trim
            End Set
        End Property

        ''' <summary>
        ''' 64 Bit Unique identifier CONVERTED to 32 Bit based on Octected 7&amp;8 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TpIdNr As Int32
            Get
                Return _TpIdNr
            End Get
            Set(value As Int32)
                _TpIdNr = value
            End Set
        End Property

        ''' <summary>
        ''' The CLIENTID is the unique identifier of each CLIENT (ORGADMIN in most Cases) in DataBase of the Shard
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>This Number is the Master Shard Index</remarks>
        Public Property fkClientID As Int32
            Get
                Return _fkClientID
            End Get
            Set(value As Int32)
                _fkClientID = value
            End Set
        End Property

        ''' <summary>
        ''' The TimID is the resulting PKID (Primary Key ID (Auto increment)) in the Master Shard Index
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>This Value is transported to the Caller back for further informations</remarks>
        Public Property fkTimID As Int32
            Get
                Return _fkTimID
            End Get
            Set(value As Int32)
                _fkTimID = value
            End Set
        End Property

        ''' <summary>
        ''' The Date of TCP-Connection for this request
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ReceiveDate As DateTime
            Get
                Return _RecDate
            End Get
            Set(value As DateTime)
                _RecDate = value
            End Set
        End Property

        ''' <summary>
        ''' The Remote TCP Endpoint of the caller like IPADDR:PORT/HOSTNAME:PORT
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RemoteEndPoint As String
            Get
                Return _RemEP
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 50 characters.
                _RemEP = (value + String.Empty).PadRight(50).Substring(0, 50).Trim
            End Set
        End Property

        ''' <summary>
        ''' The local Endpoint by which the client has contacted the server
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LocalEndPoint As String
            Get
                Return _LocEP
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 50 characters.
                _LocEP = (value + String.Empty).PadRight(50).Substring(0, 50).Trim
            End Set
        End Property
        ''' <summary>
        ''' The local Endpoint name from the configuration
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LocalEndPointName As String
            Get
                Return _LocEpName
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 50 characters.
                _LocEpName = (value + String.Empty).PadRight(50).Substring(0, 50).Trim
            End Set
        End Property


        ''' <summary>
        ''' The Protocol WS/TCP
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ProtocolName As String
            Get
                Return _Protocoll
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 16 characters.
                _Protocoll = (value + String.Empty).PadRight(16).Substring(0, 16).Trim
            End Set
        End Property

        ''' <summary>
        ''' The Application identification will be SVC-GW/PN-CFG
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property UserAgent As String
            Get
                Return _UserAgent
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 265 characters.
                _UserAgent = (value + String.Empty).PadRight(265).Substring(0, 265).Trim
            End Set
        End Property

        ''' <summary>
        ''' The Return Code sent back to the Client. If resetted, no information is transported back at all
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property StatusCode As Int32
            Get
                Return _RetCode
            End Get
            Set(value As Int32)
                _RetCode = value
            End Set
        End Property

        ''' <summary>
        ''' The message to the Returncode for help
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property StatusMessage As String
            Get
                Return _RetMsg
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 256 characters.
                _RetMsg = (value + String.Empty).PadRight(256).Substring(0, 256).Trim
            End Set
        End Property

        ''' <summary>
        ''' The Length of the raw PayLoad    
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LengthPayLoad As Int64
            Get
                Return _LenPayLoad
            End Get
            Set(value As Int64)
                _LenPayLoad = value
            End Set
        End Property

        ''' <summary>
        ''' The Raw total length of the package with HEX-TAGS and Prosatag
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LengthTotal As Int64
            Get
                Return _LenTotal
            End Get
            Set(value As Int64)
                _LenTotal = value
            End Set
        End Property

        ''' <summary>
        ''' The Date of the Event, if given
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventDate As DateTime
            Get
                Return _EvtDate
            End Get
            Set(value As DateTime)
                _EvtDate = value
            End Set
        End Property

        ''' <summary>
        ''' The end time if sent
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventEndDate As DateTime
            Get
                Return _EvtEndDate
            End Get
            Set(value As DateTime)
                _EvtEndDate = value
            End Set
        End Property

        ''' <summary>
        ''' The Master Shard Sequence Next ID. Like an random number for primarykeys if DB
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventID As Int32
            Get
                Return _EvtID
            End Get
            Set(value As Int32)
                _EvtID = value
            End Set
        End Property

        ''' <summary>
        ''' The event Type from the packet custom Protocoll
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventType As String
            Get
                Return _EvtType
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 64 characters.
                _EvtType = (value + String.Empty).PadRight(64).Substring(0, 64).Trim
            End Set
        End Property

        ''' <summary>
        ''' Evtent sequence number
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventSeqNr As Int64
            Get
                Return _EvtSeqNr
            End Get
            Set(value As Int64)
                _EvtSeqNr = value
            End Set
        End Property


        ''' <summary>
        ''' The PriceService asd this characteristic
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Price As Decimal
            Get
                Return _Price
            End Get
            Set(value As Decimal)
                _Price = value
            End Set
        End Property

        ''' <summary>
        ''' This property checks if the TIM is already known by the Gateway during SVC-GW connection transaction
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TimKnwnByGtw As Boolean
            Get
                Return _TpIdKnwGtw
            End Get
            Set(value As Boolean)
                _TpIdKnwGtw = value
            End Set
        End Property

        ''' <summary>
        ''' This property checks if the TIM is already known by the Mastershrd DB during SVC-GW connection transaction
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TimKnwnByDB As Boolean
            Get
                Return _TpIdKnwDB
            End Get
            Set(value As Boolean)
                _TpIdKnwDB = value
            End Set
        End Property

        ''' <summary>
        ''' If a TIM will lock by private Weltenor Policy
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TimTmxLock As Boolean
            Get
                Return _TimTmxLock
            End Get
            Set(value As Boolean)
                _TimTmxLock = value
            End Set
        End Property


        ''' <summary>
        ''' If a TIM sents a Lock Certificate for processing
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CertLock As Boolean
            Get
                Return _CertLock
            End Get
            Set(value As Boolean)
                _CertLock = value
            End Set
        End Property

        ''' <summary>
        ''' If a TIM sents a Certifficate for processing this proeprty will reflect the 
        ''' presence of such a message and overrides the TimLath orr CertLock Property GTW decision
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CertNotValid As Boolean
            Get
                Return _CertNotValid
            End Get
            Set(value As Boolean)
                _CertNotValid = value
            End Set
        End Property

        ''' <summary>
        ''' If a Gateway has decided to lock the TimID during the processing of TimID request
        ''' The decision in made by the GTW App Controller
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>If this parameter is set, the normal data transaction from TIM to Client will be suspended</remarks>
        Public Property ClientLockGtw As Boolean
            Get
                Return _CltLockGtw
            End Get
            Set(value As Boolean)
                _CltLockGtw = value
            End Set
        End Property

        ''' <summary>
        ''' If during DB Connection the Client (ORGADMIN) has initiated a CLIENTID LOCK
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ClientLockDb As Boolean
            Get
                Return _CltLockDb
            End Get
            Set(value As Boolean)
                _CltLockDb = value
            End Set
        End Property

        ''' <summary>
        ''' The HashCode to detect changes of relevant data vs the record data in table
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RowHash As String
            Get
                Return _RowHash
            End Get
            Set(value As String)
                ' Same rule as TpID, with a limit of 256 characters, well above the 28-character
                ' hash.
                _RowHash = (value + String.Empty).PadRight(256).Substring(0, 256).Trim
            End Set
        End Property

        ''' <summary>
        ''' If a GTW detects Data not valid (like TP-ID HEX CORRUPT) the Gateway stores the
        ''' Raw Paketed Data in this string for Evedence
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DataOnError As String
            Get
                Return _DataOnError
            End Get
            Set(value As String)
                ' Stored as given, with no length limit and no change of Nothing into an empty
                ' string.
                _DataOnError = value
            End Set
        End Property

        ''' <summary>
        ''' The TimeStamp of this record to detect always the last version of the record if joined
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DataTime As DateTime
            Get
                Return _DataTime
            End Get
            Set(value As DateTime)
                _DataTime = value
            End Set
        End Property

        ''' <summary>
        ''' This Function Generates an ROW-HASH for the  
        ''' Underlaying record to detect changes
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetRowHashCode() As String

            Dim RetVal As String
            Dim Buffer As Byte()
            Dim StringBuilder As String
            Dim TmxHash As SHA1Managed
            ' The format is fixed so the hash does not depend on the machine's culture. The
            ' default date 1900-01-01 becomes "01/01/1900 00:00:00.000".
            Dim DtStringFormat = "dd/MM/yyyy HH:mm:ss.fff"
            Dim myCulture As Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

            Try


                ' Fields are joined in a fixed order with invariant culture. A new field must be
                ' appended here in the same way, or existing stored hashes stop matching.
                ' TimKnwnByDB, ClientLockDb, DataTime and RowHash are not part of the string, so
                ' changing them never marks the record as changed. Decimal keeps its scale, so a
                ' Price of 12.5 gives "12.5" and 12.50 gives "12.50", and the two hash
                ' differently.
                StringBuilder = _TpID _
                  & _TpIdNr.ToString(myCulture) _
                   & _fkClientID.ToString(myCulture) _
                    & _fkTimID.ToString(myCulture) _
                     & _RecDate.ToString(DtStringFormat, myCulture) _
                      & _RemEP.ToString() _
                       & _LocEP _
                        & _LocEpName _
                         & _Protocoll _
                          & _UserAgent _
                         & _RetCode.ToString(myCulture) _
                          & _RetMsg.ToString _
                         & _LenPayLoad.ToString(myCulture) _
                          & _LenTotal.ToString(myCulture) _
                         & _EvtDate.ToString(DtStringFormat, myCulture) _
                          & _EvtEndDate.ToString(DtStringFormat, myCulture) _
                           & _EvtID.ToString(myCulture) _
                            & _EvtType _
                             & _EvtSeqNr.ToString(myCulture) _
                              & _Price.ToString(myCulture) _
                         & _TpIdKnwGtw.ToString(myCulture) _
                        & _TimTmxLock.ToString(myCulture) _
                       & _CertLock.ToString(myCulture) _
                      & _CertNotValid.ToString(myCulture) _
                     & _CltLockGtw.ToString(myCulture) _
                     & _DataOnError

                Buffer = Encoding.UTF8.GetBytes(StringBuilder)
                TmxHash = New SHA1Managed()
                ' SHA-1 yields 20 bytes, which is 28 Base64 characters, so the result fits the
                ' 256-character limit of RowHash.
                RetVal = Convert.ToBase64String(TmxHash.ComputeHash(Buffer))

            Catch ex As Exception
                ' Any failure gives an empty string instead of a hash. A DataOnError of Nothing is
                ' hashed as an empty string.
                RetVal = String.Empty

            End Try

            Return RetVal

        End Function

        ''' <summary>
        ''' Feststellen, ob sich Werte geändert haben im Vergleich zum Satz
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function HasDataChanged() As Boolean

            ' RowHash must hold a value before this is called, because the comparison is made on
            ' it. The hash leaves out RowHash itself, so assigning RowHash = GetRowHashCode()
            ' makes this return False until a hashed field changes. If hashing failed and RowHash
            ' is also empty, the two empty strings match and no change is reported.
            HasDataChanged = Not Me.RowHash.Equals(Me.GetRowHashCode)

        End Function


        ''' <summary>
        ''' This Method takes the Data from a KSDataRow object
        ''' </summary>
        ''' <param name="Row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FromKsData(Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData

            Try

                FromKsData = True

                With Row

                    ' The type tag is compared case-insensitively. A row written for another
                    ' record type is rejected before any property is touched.
                    If .Field("$TDID").GetString.ToLower <> KSROWTYPEID.ToLower Then

                        FromKsData = False
                        Exit Function

                    End If

                    ' Fields are read by index from 1 to FieldCount. Names not listed below are
                    ' ignored, and properties with no matching field keep their current values.
                    For iFlds As Integer = 1 To .FieldCount

                        With .Field(iFlds)

                            ' Names are matched in lower case. They are the column names written
                            ' by ToKsData, not the property names, so "UsrAgnt", "TotalLen",
                            ' "DataError" and "LocalEP" must be kept in step with that method.
                            Select Case .Name.ToLower

                                ' Values go through the property setters, so the same length
                                ' limits and trimming apply as for direct assignment.
                                Case "TpID".ToLower : Me.TpID = .GetString
                                Case "TpIdNr".ToLower : Me.TpIdNr = .GetInt32
                                Case "fkClientID".ToLower : Me.fkClientID = .GetInt32
                                Case "fkTimID".ToLower : Me.fkTimID = .GetInt32
                                Case "RecDate".ToLower : Me.ReceiveDate = .GetDateTime
                                Case "RemEP".ToLower : Me.RemoteEndPoint = .GetString
                                Case "LocalEP".ToLower : Me.LocalEndPoint = .GetString
                                Case "LocalEPName".ToLower : Me.LocalEndPointName = .GetString
                                Case "Protocoll".ToLower : Me.ProtocolName = .GetString
                                Case "UsrAgnt".ToLower : Me.UserAgent = .GetString()
                                Case "RetCode".ToLower : Me.StatusCode = .GetInt32
                                Case "RetMsg".ToLower : Me.StatusMessage = .GetString()
                                Case "LenPayLoad".ToLower : Me.LengthPayLoad = .GetInt64()
                                Case "TotalLen".ToLower : Me.LengthTotal = .GetInt64
                                Case "EvtDate".ToLower : Me.EventDate = .GetDateTime
                                Case "EvtEndDate".ToLower : Me.EventEndDate = .GetDateTime()
                                Case "EvtID".ToLower : Me.EventID = .GetInt32
                                Case "EvtType".ToLower : Me.EventType = .GetString
                                Case "EvtSeqNr".ToLower : Me.EventSeqNr = .GetInt64()
                                Case "Price".ToLower : Me.Price = .GetDecimal()
                                Case "IsTpIdKnwGtw".ToLower : Me.TimKnwnByGtw = .GetBoolean
                                Case "IsTpIdKnwDb".ToLower : Me.TimKnwnByDB = .GetBoolean
                                Case "IsTimTmxLock".ToLower : Me.TimTmxLock = .GetBoolean
                                Case "IsCertLock".ToLower : Me.CertLock = .GetBoolean
                                Case "IsCertNotValid".ToLower : Me.CertNotValid = .GetBoolean
                                Case "IsClientLockGtw".ToLower : Me.ClientLockGtw = .GetBoolean
                                Case "IsClientLockDb".ToLower : Me.ClientLockDb = .GetBoolean()
                                Case "RowHash".ToLower : Me.RowHash = .GetString
                                Case "DataError".ToLower : Me.DataOnError = .GetString()
                                Case "DataTime".ToLower : Me.DataTime = .GetDateTime

                            End Select

                        End With

                    Next

                End With

            Catch ex As Exception
                ' Fields assigned before the exception keep their new values, so after a False
                ' result the object may be partly filled.
                FromKsData = False

            End Try

        End Function

        ''' <summary>
        ''' This method takes the date in from a KSRowset object if suppported by the object
        ''' </summary>
        ''' <param name="RowSet"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FromKsData(RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData

            ' Row sets are not supported by this class. This overload always returns False and
            ' leaves the object unchanged.
            Return False

        End Function

        ''' <summary>
        ''' This method fills KsDataRow with content of the dataset
        ''' </summary>
        ''' <param name="Row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToKsData(ByRef Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData

            Try

                ' Row is ByRef, so a row created here is handed back to the caller.
                If Row Is Nothing Then

                    Row = New KsDataRow

                End If

                With Row

                    ' The type tag is written first so that FromKsData accepts this row. When
                    ' AddField returns False, the existing field is overwritten, so calling this
                    ' again on the same row updates it in place.
                    If Not .AddField("$TDID", KSROWTYPEID) Then .Field("$TDID").Value = KSROWTYPEID


                    If Not .AddField("TpID", Me.TpID) Then .Field("TpID").Value = Me.TpID
                    If Not .AddField("TpIdNr", Me.TpIdNr) Then .Field("TpIdNr").Value = Me.TpIdNr
                    If Not .AddField("fkClientID", Me.fkClientID) Then .Field("fkClientID").Value = Me.fkClientID
                    If Not .AddField("fkTimID", Me.fkTimID) Then .Field("fkTimID").Value = Me.fkTimID
                    If Not .AddField("RecDate", Me.ReceiveDate) Then .Field("RecDate").Value = Me.ReceiveDate
                    If Not .AddField("RemEP", Me.RemoteEndPoint) Then .Field("RemEP").Value = Me.RemoteEndPoint
                    If Not .AddField("LocalEP", Me.LocalEndPoint) Then .Field("LocalEP").Value = Me.LocalEndPoint
                    If Not .AddField("LocalEPName", Me.LocalEndPointName) Then .Field("LocalEPName").Value = Me.LocalEndPointName
                    If Not .AddField("Protocoll", Me.ProtocolName) Then .Field("Protocoll").Value = Me.ProtocolName
                    If Not .AddField("UsrAgnt", Me.UserAgent) Then .Field("UsrAgnt").Value = Me.UserAgent
                    If Not .AddField("RetCode", Me.StatusCode) Then .Field("RetCode").Value = Me.StatusCode
                    If Not .AddField("RetMsg", Me.StatusMessage) Then .Field("RetMsg").Value = Me.StatusMessage
                    If Not .AddField("LenPayLoad", Me.LengthPayLoad) Then .Field("LenPayLoad").Value = Me.LengthPayLoad
                    If Not .AddField("TotalLen", Me.LengthTotal) Then .Field("TotalLen").Value = Me.LengthTotal
                    If Not .AddField("EvtDate", Me.EventDate) Then .Field("EvtDate").Value = Me.EventDate
                    If Not .AddField("EvtEndDate", Me.EventEndDate) Then .Field("EvtEndDate").Value = Me.EventEndDate
                    If Not .AddField("EvtID", Me.EventID) Then .Field("EvtID").Value = Me.EventID
                    If Not .AddField("EvtType", Me.EventType) Then .Field("EvtType").Value = Me.EventType
                    If Not .AddField("EvtSeqNr", Me.EventSeqNr) Then .Field("EvtSeqNr").Value = Me.EventSeqNr
                    If Not .AddField("Price", Me.Price) Then .Field("Price").Value = Me.Price
                    If Not .AddField("IsTpIdKnwGtw", Me.TimKnwnByGtw) Then .Field("IsTpIdKnwGtw").Value = Me.TimKnwnByGtw
                    If Not .AddField("IsTpIdKnwDb", Me.TimKnwnByDB) Then .Field("IsTpIdKnwDb").Value = Me.TimKnwnByDB
                    If Not .AddField("IsTimTmxLock", Me.TimTmxLock) Then .Field("IsTimTmxLock").Value = Me.TimTmxLock
                    If Not .AddField("IsCertLock", Me.CertLock) Then .Field("IsCertLock").Value = Me.CertLock
                    If Not .AddField("IsCertNotValid", Me.CertNotValid) Then .Field("IsCertNotValid").Value = Me.CertNotValid
                    If Not .AddField("IsClientLockGtw", Me.ClientLockGtw) Then .Field("IsClientLockGtw").Value = Me.ClientLockGtw
                    If Not .AddField("IsClientLockDb", Me.ClientLockDb) Then .Field("IsClientLockDb").Value = Me.ClientLockDb
                    ' The stored RowHash is copied as it is and is not recomputed here. Call
                    ' GetRowHashCode first if the row should carry the current hash.
                    If Not .AddField("RowHash", Me.RowHash) Then .Field("RowHash").Value = Me.RowHash
                    If Not .AddField("DataError", Me.DataOnError) Then .Field("DataError").Value = Me.DataOnError
                    If Not .AddField("DataTime", Me.DataTime) Then .Field("DataTime").Value = Me.DataTime

                End With

                ToKsData = True

            Catch ex As Exception
                ToKsData = False

            End Try
        End Function

        ''' <summary>
        ''' Transfer zu KSData RowSet
        ''' </summary>
        ''' <param name="RowSet"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToKsData(ByRef RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData

            ' Row sets are not supported. This overload always returns False and does not touch
            ' RowSet.
            ToKsData = False

        End Function

        ''' <summary>
        ''' This Furction creates a clone object from an TmxTimCtrlEventData2 object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>This means no reference or byval paramers will be carried throug</remarks>
        Public Function MyClone() As TmxTimCtrlEventData2

            Try

                Dim bFormatter As BinaryFormatter = New BinaryFormatter()
                Dim ms As MemoryStream = New MemoryStream

                bFormatter.Serialize(ms, Me)
                ' The stream is rewound so that Deserialize reads from the first byte.
                ms.Position = 0

                ' The binary round trip produces a new instance with the same field values as this
                ' one. Nothing is returned if serialization fails.
                MyClone = CType(bFormatter.Deserialize(ms), TmxTimCtrlEventData2)

                ms.Dispose()

            Catch ex As Exception
                MyClone = Nothing

            End Try

            Return MyClone

        End Function


        ''' <summary>
        ''' This fucntion serial the object to a byte array 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Serial() As Byte()

            Try

                Dim bFormatter As BinaryFormatter = New BinaryFormatter()
                Dim ms As MemoryStream = New MemoryStream

                bFormatter.Serialize(ms, Me)
                ms.Position = 0

                Serial = ms.ToArray
                ms.Dispose()

            Catch ex As Exception
                ' On failure the result is an empty array, never Nothing, so Deserial on it
                ' returns Nothing.
                Serial = New Byte() {} ' Empty byte array

            End Try

        End Function


        ''' <summary>
        ''' This Function Serials the object to either a base64 string oder ascii-string
        ''' </summary>
        ''' <param name="AsBase64"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Serial(ByVal AsBase64 As Boolean) As String

            Try

                Dim bFormatter As BinaryFormatter = New BinaryFormatter()
                Dim ms As MemoryStream = New MemoryStream

                bFormatter.Serialize(ms, Me)
                ms.Position = 0

                If AsBase64 Then

                    Serial = Convert.ToBase64String(ms.ToArray)

                Else

                    ' Each byte is mapped to one Latin-1 character. Data written this way can only be read by
                    ' Deserial with IsBase64 = False.
                    Serial = Encoding.GetEncoding("iso-8859-1").GetString(ms.ToArray)

                End If

                ms.Dispose()

            Catch ex As Exception
                ' On failure the result is an empty string.
                Serial = String.Empty

            End Try


        End Function

        ''' <summary>
        ''' This function deserials an byte array to a TmxTimCtrlEventData2 object
        ''' </summary>
        ''' <param name="Data"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal Data As Byte()) As TmxTimCtrlEventData2

            Try

                Dim bFormatter As BinaryFormatter = New BinaryFormatter()
                ' Limits deserialization to this class; every other type name is refused by the
                ' binder.
                bFormatter.Binder = New RestrictedTypeBinder()
                Dim ms As MemoryStream = New MemoryStream(Data)
                ms.Position = 0

                ' Nothing, invalid bytes or any other type at the root all end in the Catch, so
                ' callers must check for Nothing.
                Deserial = CType(bFormatter.Deserialize(ms), TmxTimCtrlEventData2)
                ms.Dispose()

            Catch ex As Exception
                Deserial = Nothing

            End Try

        End Function

        ''' <summary>
        ''' This function deserials a string into the object
        ''' </summary>
        ''' <param name="Data"></param>
        ''' <param name="IsBase64"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal Data As String, ByVal IsBase64 As Boolean) As TmxTimCtrlEventData2

            Try

                Dim ms As MemoryStream = Nothing
                Dim bFormatter As BinaryFormatter = New BinaryFormatter()
                ' Limits deserialization to this class, as in the byte-array overload.
                bFormatter.Binder = New RestrictedTypeBinder()

                If IsBase64 Then

                    ' The flag must match the one given to Serial(AsBase64). Base64 text fed to
                    ' the Latin-1 path, or the other way round, does not deserialize.
                    ms = New MemoryStream(Convert.FromBase64String(Data))

                Else

                    ms = New MemoryStream(Encoding.GetEncoding("iso-8859-1").GetBytes(Data))

                End If

                ms.Position = 0

                Deserial = CType(bFormatter.Deserialize(ms), TmxTimCtrlEventData2)
                ms.Dispose()

            Catch ex As Exception
                Deserial = Nothing

            End Try

        End Function

        ''' <summary>
        ''' Allows only this class to be created when reading serialized data
        ''' </summary>
        Private NotInheritable Class RestrictedTypeBinder
            Inherits SerializationBinder

            ''' <summary>
            ''' Only the full type name is checked and assemblyName is ignored, so data written by
            ''' another build of this assembly still binds to the current class.
            ''' </summary>
            Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
                If typeName = GetType(TmxTimCtrlEventData2).FullName Then Return GetType(TmxTimCtrlEventData2)
                ' The Catch in Deserial turns this exception into a Nothing result.
                Throw New SerializationException("Type not allowed: " & typeName)
            End Function

        End Class

    End Class


End Namespace
