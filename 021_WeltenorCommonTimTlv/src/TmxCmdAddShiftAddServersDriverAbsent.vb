' Three command classes each hold the typed fields of one kind of event and convert them to and
' from a plain or XML data string. Parsing goes through tmxTexDataAnalyst: a class clears its
' fields, has the analyst split the input, copies the analyst's items into its fields, then
' validates and appends validation messages to Infos. Export validates first and writes one line
' per field through TmxTexDataFields.MakeLine in a fixed order. In XML mode the lines are wrapped
' in a declaration, a TmxTEXxml root and one named element. The inherited _SequenceID is read and
' written first by every class, and all three require PosData and PosDataType to be valid
' together.
Imports System.Xml

''' <summary>
''' Shift data, including a collection of tariff stages that is exported as a nested block inside
''' the Trip element.
''' </summary>
<Serializable()> Public Class TmxCmdAddShift
    Inherits TmxTexCmdBase


    Private _KmBetwShifts As TmxNumeric
    Private _PosDataType As TmxText
    Private _PosData As TmxText
    Private _PowerFail As TmxTimeSpan
    Private _SeatContact As TmxBoolean
    ''' <summary>
    ''' Starts as an empty collection and is never left as Nothing by the setter or the parse reset,
    ''' so export can call IsValid on it without a Nothing check.
    ''' </summary>
    Private _TripTariffStage As TmxTariffStages = New TmxTariffStages()
    Private _CarID As TmxNumeric

    Private _ShtNbrEmptTrps As TmxNumeric
    Private _ShtWaitTmeCst As TmxNumeric
    Private _ShtDistTrvCst As TmxNumeric
    Private _ShtPaymCardTO As TmxNumeric
    Private _ShtTotPaymCardTO As TmxNumeric
    Private _ShtSpecTripKm As TmxNumeric

    Public Property KmBetwShifts() As TmxNumeric
        Get
            Return Me._KmBetwShifts
        End Get
        Set(ByVal value As TmxNumeric)
            Me._KmBetwShifts = value
        End Set
    End Property
    Public Property PosData() As TmxText
        Get
            Return Me._PosData
        End Get
        Set(ByVal value As TmxText)
            Me._PosData = value
        End Set
    End Property
    Public Property PosDataType() As TmxText
        Get
            Return Me._PosDataType
        End Get
        Set(ByVal value As TmxText)
            Me._PosDataType = value
        End Set
    End Property
    Public Property PowerFail() As TmxTimeSpan
        Get
            Return Me._PowerFail
        End Get
        Set(ByVal value As TmxTimeSpan)
            Me._PowerFail = value
        End Set
    End Property
    Public Property SeatContact() As TmxBoolean
        Get
            Return Me._SeatContact
        End Get
        Set(ByVal value As TmxBoolean)
            Me._SeatContact = value
        End Set
    End Property
    Public Property TripTariffStages() As TmxTariffStages
        Get
            Return Me._TripTariffStage
        End Get
        Set(ByVal value As TmxTariffStages)
            ' Assigning Nothing gives a new empty collection instead, which keeps the rule stated
            ' on the field.
            If value Is Nothing Then
                Me._TripTariffStage = New TmxTariffStages()
            Else
                Me._TripTariffStage = value
            End If
        End Set
    End Property
    Public Property CarID() As TmxNumeric
        Get
            Return Me._CarID
        End Get
        Set(ByVal value As TmxNumeric)
            Me._CarID = value
        End Set
    End Property
    Public Property ShiftNbrEmptyTrips() As TmxNumeric
        Get
            Return Me._ShtNbrEmptTrps
        End Get
        Set(ByVal value As TmxNumeric)
            Me._ShtNbrEmptTrps = value
        End Set
    End Property
    Public Property ShiftWaitTimeCosts() As TmxNumeric
        Get
            Return Me._ShtWaitTmeCst
        End Get
        Set(ByVal value As TmxNumeric)
            Me._ShtWaitTmeCst = value
        End Set
    End Property
    Public Property ShiftDistanceTravelCosts() As TmxNumeric
        Get
            Return Me._ShtDistTrvCst
        End Get
        Set(ByVal value As TmxNumeric)
            Me._ShtDistTrvCst = value
        End Set
    End Property
    Public Property ShiftPaymCardTurnover() As TmxNumeric
        Get
            Return Me._ShtPaymCardTO
        End Get
        Set(ByVal value As TmxNumeric)
            Me._ShtPaymCardTO = value
        End Set
    End Property

    Public Property ShiftTotalPaymCardTurnover() As TmxNumeric
        Get
            Return Me._ShtTotPaymCardTO
        End Get
        Set(ByVal value As TmxNumeric)
            Me._ShtTotPaymCardTO = value
        End Set
    End Property

    Public Property ShiftSpecialTripKm() As TmxNumeric
        Get
            Return Me._ShtSpecTripKm
        End Get
        Set(ByVal value As TmxNumeric)
            Me._ShtSpecTripKm = value
        End Set
    End Property

    ''' <summary>
    ''' Only the PosData/PosDataType pairing is checked: both valid or both invalid. At most one of
    ''' the two messages can fire. No other field is required, so a shift with no valid fields
    ''' passes. Any exception becomes an error line in Result and a False result.
    ''' </summary>
    Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = True
            If (Me._PosDataType.IsValid) And (Not Me._PosData.IsValid) Then
                Result &= "AddShiftData - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbNewLine
                RetVal = False
            End If
            If (Me._PosData.IsValid) And (Not Me._PosDataType.IsValid) Then
                Result &= "AddShiftData - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbNewLine
                RetVal = False
            End If

        Catch ex As Exception
            Result &= "InsikaAddShiftData - Checkdata -> ERROR: " & ex.Message & vbNewLine
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns True only if the analyst accepts Data and the filled fields then pass validation.
    ''' Infos receives the analyst's messages first, then any validation messages.
    ''' </summary>
    Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = True
            ' Every field is reset before parsing so that nothing from an earlier call survives.
            ' The tariff stages get a fresh empty collection rather than Nothing.
            Me._KmBetwShifts = Nothing
            Me._PosDataType = Nothing
            Me._PosData = Nothing
            Me._PowerFail = Nothing
            Me._SeatContact = Nothing
            Me._TripTariffStage = New TmxTariffStages()
            Me._CarID = Nothing
            Me._ShtNbrEmptTrps = Nothing
            Me._ShtWaitTmeCst = Nothing
            Me._ShtDistTrvCst = Nothing
            Me._ShtPaymCardTO = Nothing
            Me._ShtTotPaymCardTO = Nothing
            Me._ShtSpecTripKm = Nothing

            Dim ChkInfos As String = String.Empty
            Infos = String.Empty

            Dim Analyst As New tmxTexDataAnalyst
            ' When the analyst rejects the input, the fields stay reset and validation is skipped,
            ' so Infos holds only what the analyst wrote.
            If Not Analyst.AnalizeData(Data, Infos) Then
                RetVal = False
            Else
                With Analyst
                    ' _SequenceID is inherited, and each command class copies it before its own
                    ' fields.
                    Me._SequenceID.SetData(.itmSequenceID)
                    Me._KmBetwShifts.SetData(.itmKmBetwShifts)
                    Me._PosData.SetData(.itmPosData)
                    Me._PosDataType.SetData(.itmPosDataType)
                    Me._PowerFail.SetData(.itmPowerFail)
                    Me._SeatContact.SetData(.itmSeatContact)

                    ' Stages are taken only when the analyst found valid ones; otherwise the empty
                    ' collection created by the reset remains.
                    If .itmTripTarifStages.IsValid Then Me._TripTariffStage = .itmTripTarifStages.MyClone()

                    Me._CarID.SetData(.itmCarID)
                    Me._ShtNbrEmptTrps.SetData(.itmShtNbrEmptTrips)
                    Me._ShtWaitTmeCst.SetData(.itmShtWaitTimeCosts)
                    Me._ShtDistTrvCst.SetData(.itmShtDistTravCosts)
                    Me._ShtPaymCardTO.SetData(.itmShtPaymCardTO)
                    Me._ShtTotPaymCardTO.SetData(.itmShtTotPaymCardTO)
                    Me._ShtSpecTripKm.SetData(.itmShtSpecTripKm)
                End With
                ' The return value becomes the validation result, so input that parses but has
                ' PosData without PosDataType still returns False, with the reason appended to
                ' Infos.
                RetVal = Me.ChkData(ChkInfos)
                If Not String.IsNullOrEmpty(ChkInfos) Then
                    Infos &= ChkInfos
                End If
            End If
        Catch ex As Exception
            ' An exception while copying or checking gives False without adding anything to Infos.
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' AsXml selects XML or plain line output. IsOk reports whether a usable string was produced.
    ''' </summary>
    Protected Overrides Function prctToDataString(ByVal AsXml As Boolean, ByRef IsOk As Boolean) As String
        Dim RetVal As String
        Try
            ' Validation comes before any output, so an invalid command returns an empty string
            ' with IsOk False.
            IsOk = Me.ChkData()
            If Not IsOk Then
                RetVal = String.Empty
                Return RetVal
            End If

            Dim DataText As String = String.Empty
            Dim Line As String = String.Empty
            Dim Daten As String = String.Empty

            ' The order of these calls is the order of the output lines. The tariff stage block
            ' sits between PowerFail and CarID.
            TmxTexDataFields.MakeLine(Line, Me._SequenceID, "SequenceID", AsXml)

            TmxTexDataFields.MakeLine(Line, Me._KmBetwShifts, "KmBetwShifts", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PosDataType, "PosDataType", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PosData, "PosData", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._SeatContact, "SeatContact", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PowerFail, "PowerFail", AsXml)

            ' A stage collection that is not valid, such as the empty one left by a reset, is
            ' omitted entirely.
            If Me._TripTariffStage.IsValid Then
                ' The stage block is exported in the same mode as the surrounding command. From
                ' here on, IsOk holds the result of the stage export rather than of validation.
                Me._TripTariffStage.ExportAsXml = AsXml
                Daten = Me._TripTariffStage.ToDataString(IsOk)

                ' Reading the stage text line by line drops empty lines, and in XML mode indents
                ' each remaining line by four spaces to nest it under Trip. For example, stage
                ' text "A", "", "B" adds "    A" and "    B", each ending in a newline. The loop
                ' ends when ReadLine returns Nothing at the end of the text.
                Dim s As New System.IO.StringReader(Daten)
                Dim newLine As String = Nothing

                Do
                    newLine = s.ReadLine
                    If Not String.IsNullOrEmpty(newLine) Then
                        If AsXml Then
                            Line &= "    " & newLine & ControlChars.NewLine
                        Else
                            Line &= newLine & ControlChars.NewLine
                        End If
                    End If
                Loop Until newLine Is Nothing
            End If

            TmxTexDataFields.MakeLine(Line, Me._CarID, "CarID", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._ShtNbrEmptTrps, "ShtNbrEmptTrps", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._ShtWaitTmeCst, "ShtWaitTmeCst", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._ShtDistTrvCst, "ShtDistTrvCst", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._ShtPaymCardTO, "ShtPaymCardTO", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._ShtTotPaymCardTO, "ShtTotPaymCardTO", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._ShtSpecTripKm, "ShtSpecTripKm", AsXml)

            ' Trim removes every CR or LF at both ends, so the closing element follows the last
            ' field directly and plain output has no trailing line break.
            Line = Line.Trim(ControlChars.NewLine.ToCharArray)
            If AsXml Then
                ' The XML frame is a declaration with ISO-8859-1 encoding, a TmxTEXxml root with
                ' vers 1.0, and a Trip element around the field lines.
                DataText = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>" & ControlChars.NewLine
                DataText &= "<TmxTEXxml vers=" & Chr(34) & "1.0" & Chr(34) & ">" & ControlChars.NewLine
                DataText &= TmxTexDataFields.MakeXmlO("Trip") & ControlChars.NewLine

                DataText &= Line

                DataText &= ControlChars.NewLine & TmxTexDataFields.MakeXmlC("Trip")
                DataText &= ControlChars.NewLine & "</TmxTEXxml>"
            Else
                DataText = Line
            End If

            RetVal = DataText.Trim(ControlChars.NewLine.ToCharArray)
        Catch ex As Exception
            ' Any exception yields an empty string and IsOk False, the same outcome as failed
            ' validation.
            RetVal = String.Empty
            IsOk = False
        End Try
        Return RetVal
    End Function
End Class

''' <summary>
''' Event data with a time, position, power-fail span, seat contact and occupied flag, exported
''' under a StateChanged element. _PowerFail and _TaxiOcc have no property here, so only parsing
''' fills them.
''' </summary>
<Serializable()> Public Class TmxCmdAddServers
    Inherits TmxTexCmdBase

    Private _EventTime As TmxDate
    Private _PosDataType As TmxText
    Private _PosData As TmxText
    Private _PowerFail As TmxTimeSpan
    Private _SeatContact As TmxBoolean
    Private _TaxiOcc As TmxBoolean

    Public Property EventTime() As TmxDate
        Get
            Return Me._EventTime
        End Get
        Set(ByVal value As TmxDate)
            Me._EventTime = value
        End Set
    End Property
    Public Property SeatContact() As TmxBoolean
        Get
            Return Me._SeatContact
        End Get
        Set(ByVal value As TmxBoolean)
            Me._SeatContact = value
        End Set
    End Property
    Public Property PosData() As TmxText
        Get
            Return Me._PosData
        End Get
        Set(ByVal value As TmxText)
            Me._PosData = value
        End Set
    End Property
    Public Property PosDataType() As TmxText
        Get
            Return Me._PosDataType
        End Get
        Set(ByVal value As TmxText)
            Me._PosDataType = value
        End Set
    End Property

    ''' <summary>
    ''' Four rules apply. At least one of the six fields must be valid. PosData and PosDataType must
    ''' be valid together. A valid EventTime needs SeatContact or TaxiOcc. Either of those needs
    ''' EventTime. No rule exits early, so Result can collect several lines. Example: only
    ''' SeatContact valid passes the first three rules, skips the EventTime branch, and fails the
    ''' last rule, giving False. EventTime plus TaxiOcc gives True.
    ''' </summary>
    Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = True
            If Not Me._EventTime.IsValid _
                     And Not Me._PosData.IsValid _
                     And Not Me._PosDataType.IsValid _
                     And Not Me._PowerFail.IsValid _
                     And Not Me._SeatContact.IsValid _
                     And Not Me._TaxiOcc.IsValid Then
                Result &= "ServerAdded - Checkdata: Not any valid data available" & vbNewLine
                RetVal = False
            End If
            If Me._PosDataType.IsValid And Not Me._PosData.IsValid Then
                Result &= "ServerAdded - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbNewLine
                RetVal = False
            End If
            If Me._PosData.IsValid And Not Me._PosDataType.IsValid Then
                Result &= "ServerAdded - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbNewLine
                RetVal = False
            End If
            If Me._EventTime.IsValid Then
                If Not Me._SeatContact.IsValid And Not Me._TaxiOcc.IsValid Then
                    Result &= "ServerAdded - Checkdata: A valid ""EventTime"" and needs valid ""SeatContact"" or ""TaxiOccupied"" too!" & vbNewLine
                    If Me._SeatContact.IsValid Then
                        Result &= "ServerAdded - Checkdata: ""TaxiOccupied"" not valid!" & vbNewLine
                    Else
                        Result &= "ServerAdded - Checkdata: ""SeatContact"" not valid!" & vbNewLine
                    End If
                    RetVal = False
                End If
            End If
            ' VB Or and And evaluate both operands here; the rule fires whenever either flag is
            ' valid while EventTime is not.
            If (Me._SeatContact.IsValid Or Me._TaxiOcc.IsValid) And Not Me._EventTime.IsValid Then
                Result &= "ServerAdded - Checkdata: A valid ""SeatContact"" or valid ""TaxiOccupied"" requires a valid ""EventTime"" too!" & vbNewLine
                RetVal = False
            End If

        Catch ex As Exception
            Result &= "ServerAdded - Checkdata -> ERROR: " & ex.Message & vbNewLine
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Follows the same reset, analyse, copy and validate flow as the shift parser, over six
    ''' fields.
    ''' </summary>
    Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = True
            Me._PosData = Nothing
            Me._PosDataType = Nothing
            Me._SeatContact = Nothing
            Me._TaxiOcc = Nothing
            Me._PowerFail = Nothing
            Me._EventTime = Nothing

            Dim ChkInfos As String = String.Empty
            Infos = String.Empty

            Dim Analyst As New tmxTexDataAnalyst
            If Not Analyst.AnalizeData(Data, Infos) Then
                RetVal = False
            Else
                With Analyst
                    Me._SequenceID.SetData(.itmSequenceID)
                    Me._PosData.SetData(.itmPosData)
                    Me._PosDataType.SetData(.itmPosDataType)
                    Me._EventTime.SetData(.itmEventTime)
                    Me._SeatContact.SetData(.itmSeatContact)
                    Me._TaxiOcc.SetData(.itmTaxiOccupied)
                    Me._PowerFail.SetData(.itmPowerFail)
                End With
                ' Validation decides the result, so a parsed SeatContact without an EventTime is
                ' reported in Infos and returns False.
                RetVal = Me.ChkData(ChkInfos)
                If Not String.IsNullOrEmpty(ChkInfos) Then
                    Infos &= ChkInfos
                End If
            End If
        Catch ex As Exception
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' There is no nested block here, so IsOk reflects only validation. Lines are written in the
    ''' order SequenceID, PosDataType, PosData, EventTime, SeatContact, TaxiOccupied, PowerFail.
    ''' </summary>
    Protected Overrides Function prctToDataString(ByVal AsXml As Boolean, ByRef IsOk As Boolean) As String
        Dim RetVal As String
        Try
            IsOk = Me.ChkData()
            If Not IsOk Then
                RetVal = String.Empty
                Return RetVal
            End If

            Dim DataText As String = String.Empty
            Dim Line As String = String.Empty

            ' The XML tag for _TaxiOcc is written as TaxiOccupied, matching the name used in the
            ' validation messages.
            TmxTexDataFields.MakeLine(Line, Me._SequenceID, "SequenceID", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PosDataType, "PosDataType", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PosData, "PosData", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._EventTime, "EventTime", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._SeatContact, "SeatContact", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._TaxiOcc, "TaxiOccupied", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PowerFail, "PowerFail", AsXml)

            Line = Line.Trim(ControlChars.NewLine.ToCharArray)
            If AsXml Then
                DataText = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>" & ControlChars.NewLine
                DataText &= "<TmxTEXxml vers=" & Chr(34) & "1.0" & Chr(34) & ">" & ControlChars.NewLine
                DataText &= TmxTexDataFields.MakeXmlO("StateChanged") & ControlChars.NewLine

                DataText &= Line

                DataText &= ControlChars.NewLine & TmxTexDataFields.MakeXmlC("StateChanged")
                DataText &= ControlChars.NewLine & "</TmxTEXxml>"
            Else
                DataText = Line
            End If

            RetVal = DataText.Trim(ControlChars.NewLine.ToCharArray)
        Catch ex As Exception
            RetVal = String.Empty
            IsOk = False
        End Try
        Return RetVal
    End Function
End Class

''' <summary>
''' Driver absence: a duration, a distance, and up to two position strings with one shared type.
''' Export uses the tags DrAbsent and DrAbsentKm for the first two.
''' </summary>
Public Class TmxCmdDriverAbsent
    Inherits TmxTexCmdBase

    Private _AbsntTime As TmxTimeSpan
    Private _AbsntKm As TmxNumeric
    Private _PosData As TmxText
    Private _PosDataE As TmxText
    Private _PosDataType As TmxText

    Public Property PosData() As TmxText
        Get
            Return Me._PosData
        End Get
        Set(ByVal value As TmxText)
            Me._PosData = value
        End Set
    End Property
    Public Property PosDataE() As TmxText
        Get
            Return Me._PosDataE
        End Get
        Set(ByVal value As TmxText)
            Me._PosDataE = value
        End Set
    End Property
    Public Property PosDataType() As TmxText
        Get
            Return Me._PosDataType
        End Get
        Set(ByVal value As TmxText)
            Me._PosDataType = value
        End Set
    End Property
    Public Property DriverAbsentTime() As TmxTimeSpan
        Get
            Return Me._AbsntTime
        End Get
        Set(ByVal value As TmxTimeSpan)
            Me._AbsntTime = value
        End Set
    End Property
    Public Property DriverAbsentKm() As TmxNumeric
        Get
            Return Me._AbsntKm
        End Get
        Set(ByVal value As TmxNumeric)
            Me._AbsntKm = value
        End Set
    End Property

    ''' <summary>
    ''' Each rule leaves with Exit Try at its first failure, so Result gets at most one message,
    ''' unlike the other two classes. The order is time, then kilometres, then the PosData pairing,
    ''' then PosDataE. Example: with both time and kilometres invalid, only the timespan message
    ''' appears.
    ''' </summary>
    Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = True
            If Me._AbsntTime.IsValid = False Then
                Result &= "DriverAbsent - Checkdata: No valid timespan" & vbNewLine
                RetVal = False
                Exit Try
            End If
            If Me._AbsntKm.IsValid = False Then
                Result &= "DriverAbsent - Checkdata: No valid kilometer" & vbNewLine
                RetVal = False
                Exit Try
            End If
            If (Me._PosDataType.IsValid) And Not Me._PosData.IsValid Then
                Result &= "DriverAbsent - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbNewLine
                RetVal = False
                Exit Try
            End If
            If Me._PosData.IsValid And Not Me._PosDataType.IsValid Then
                Result &= "DriverAbsent - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbNewLine
                RetVal = False
                Exit Try
            End If
            ' PosDataE is accepted only alongside a complete PosData/PosDataType pair.
            If (Me._PosDataE.IsValid) And Not (Me._PosDataType.IsValid And Me._PosData.IsValid) Then
                Result &= "DriverAbsent - Checkdata: A valid ""PosDataE"" requires a valid ""PosDataType"" AND a valid ""PosData"" too" & vbNewLine
                RetVal = False
                Exit Try
            End If

        Catch ex As Exception
            Result &= "DriverAbsent - Checkdata -> ERROR: " & ex.Message & vbNewLine
            RetVal = False
        End Try
        Return RetVal
    End Function
    Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = True
            Me._AbsntKm = Nothing
            Me._AbsntTime = Nothing
            Me._PosData = Nothing
            Me._PosDataE = Nothing
            Me._PosDataType = Nothing

            Dim ChkInfos As String = String.Empty
            Infos = String.Empty

            ' Receives the date decoded from a position string when the input carries no usable
            ' time item.
            Dim convertDate As DateTime

            Dim Analyst As New tmxTexDataAnalyst
            If Not Analyst.AnalizeData(Data, Infos) Then
                RetVal = False
            Else
                With Analyst
                    Me._SequenceID.SetData(.itmSequenceID)
                    Me._PosData.SetData(.itmPosData)
                    Me._PosDataE.SetData(.itmPosDataE)
                    Me._PosDataType.SetData(.itmPosDataType)

                    ' Kilometres come from itmTripEmptyKM when it is valid, else from
                    ' itmDriverAbsentKm. If neither is valid the field stays reset and validation
                    ' fails with the kilometre message.
                    If .itmTripEmptyKM.IsValid Then
                        Me._AbsntKm.SetData(.itmTripEmptyKM)
                    ElseIf .itmDriverAbsentKm.IsValid Then
                        Me._AbsntKm.SetData(.itmDriverAbsentKm)
                    End If
                    ' Time follows the same preference: itmEventSpan first, then
                    ' itmDriverAbsentTime.
                    If .itmEventSpan.IsValid Then
                        Me._AbsntTime.SetData(.itmEventSpan)
                    ElseIf .itmDriverAbsentTime.IsValid Then
                        Me._AbsntTime.SetData(.itmDriverAbsentTime)
                    End If

                    ' If no time item was valid, the time is taken from the date inside a position
                    ' string. PosData is used first, and PosDataE only when PosData is invalid.
                    ' The analyst decodes the date using the position data type.
                    If Not Me._AbsntTime.IsValid Then
                        If Me._PosData.IsValid Then
                            If .GetDateOfPosStr(.itmPosDataType.Value, .itmPosData.Value, convertDate) Then
                                ' The decoded date is converted to local time and passed as
                                ' fourteen digits: a four-digit year, then two digits each for
                                ' month, day, 24-hour hour, minute and second. If decoding fails,
                                ' the time stays invalid and validation rejects the command.
                                Me._AbsntTime.FromDataString(convertDate.ToLocalTime.ToString("yyyyMMddHHmmss"))
                            End If
                        ElseIf Me._PosDataE.IsValid Then
                            If .GetDateOfPosStr(.itmPosDataType.Value, .itmPosDataE.Value, convertDate) Then
                                Me._AbsntTime.FromDataString(convertDate.ToLocalTime.ToString("yyyyMMddHHmmss"))
                            End If
                        End If
                    End If

                End With

                ' Validation runs after the fallback, so a time recovered from a position string
                ' satisfies the first rule.
                RetVal = Me.ChkData(ChkInfos)
                If Not String.IsNullOrEmpty(ChkInfos) Then
                    Infos &= ChkInfos
                End If
            End If
        Catch ex As Exception
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Lines are written in the order SequenceID, DrAbsent, DrAbsentKm, PosDataType, PosData,
    ''' PosDataE. In XML mode they are wrapped in a StateChanged element, the same element the
    ''' server-added command uses.
    ''' </summary>
    Protected Overrides Function prctToDataString(ByVal AsXml As Boolean, ByRef IsOk As Boolean) As String
        Dim RetVal As String
        Try
            IsOk = Me.ChkData()
            If Not IsOk Then
                RetVal = String.Empty
                Return RetVal
            End If

            Dim DataText As String = String.Empty
            Dim Line As String = String.Empty

            TmxTexDataFields.MakeLine(Line, Me._SequenceID, "SequenceID", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._AbsntTime, "DrAbsent", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._AbsntKm, "DrAbsentKm", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PosDataType, "PosDataType", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PosData, "PosData", AsXml)
            TmxTexDataFields.MakeLine(Line, Me._PosDataE, "PosDataE", AsXml)

            ' Trimming CR and LF at both ends keeps the XML closing element directly after the
            ' last field, and leaves plain output without a trailing break.
            Line = Line.Trim(ControlChars.NewLine.ToCharArray)
            If AsXml Then
                DataText = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>" & ControlChars.NewLine
                DataText &= "<TmxTEXxml vers=" & Chr(34) & "1.0" & Chr(34) & ">" & ControlChars.NewLine
                DataText &= TmxTexDataFields.MakeXmlO("StateChanged") & ControlChars.NewLine

                DataText &= Line

                DataText &= ControlChars.NewLine & TmxTexDataFields.MakeXmlC("StateChanged")
                DataText &= ControlChars.NewLine & "</TmxTEXxml>"
            Else
                DataText = Line
            End If

            RetVal = DataText.Trim(ControlChars.NewLine.ToCharArray)
        Catch ex As Exception
            RetVal = String.Empty
            IsOk = False
        End Try
        Return RetVal
    End Function
End Class
