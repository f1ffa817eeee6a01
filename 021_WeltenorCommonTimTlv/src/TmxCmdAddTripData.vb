' Builds, validates and serializes a trip-data command whose fields are all Tmx value objects,
' each reached through a plain get/set property. prctFromDataString replaces every field with a
' fresh instance and fills them from a tmxTexDataAnalyst parse of the incoming text. It then runs
' ChkData and appends the check messages to Infos. prctToDataString also runs ChkData first and
' writes output only when the check passes: SequenceID and the trip fields in a fixed order, with
' the tariff stages' own serialized lines nested in. The output is either plain lines or an XML
' envelope holding a Trip element. prctChkData requires the position fields to come as a complete
' group.
Option Strict On
#If (CONF_LANG_GER > 0) OrElse (CONF_LANG_ENG > 0) OrElse (CONF_LANG_ITA > 0) Then
Imports System
#End If

#If ((CONF_LANG_GER > 0) OrElse (CONF_LANG_ENG > 0) OrElse (CONF_LANG_ITA > 0)) Then
''' <summary>
''' Compiled only when at least one of CONF_LANG_GER, CONF_LANG_ENG or CONF_LANG_ITA is above zero.
''' </summary>
<Serializable()> Public Class TmxCmdAddTripData
    Inherits TmxTexCmdBase


    '-----------------------------------------------------------------
    '   Parameters
    '-----------------------------------------------------------------
    Private _PosDataType As TmxText
    ''' <summary>
    ''' Together with _PosDataType above, _PosData and _PosDataE form the position group that
    ''' prctChkData checks as a unit: type and data both valid or both invalid, and PosDataE valid
    ''' only when both of them are.
    ''' </summary>
    Private _PosData As TmxText
    Private _PosDataE As TmxText
    Private _PowerFail As TmxTimeSpan
    Private _SeatContact As TmxBoolean
    Private _TaxiOcc As TmxBoolean
    Private _TripEmptyKm As TmxNumeric
    Private _TripPaymCard As TmxBoolean
    Private _TripPaymCardDta As TmxBinary
    Private _TripTip As TmxNumeric
    ''' <summary>
    ''' Unlike the other fields, which stay Nothing until assigned through a property or
    ''' prctFromDataString, the tariff stages object is created in the constructor, and the property
    ''' setter never stores Nothing.
    ''' </summary>
    Private _TripTariffStage As TmxTariffStages
    Private _TripRcptIssd As TmxBoolean
    Private _TripRcptDta As TmxBinary
    Private _MaxSpeed As TmxNumeric
    Private _TripCustmID As TmxText
    Private _TripCustmDta As TmxBinary
    Private _TripFlat As TmxBoolean
    Private _tripWaitTme As TmxNumeric
    Private _tripWaitTmeCst As TmxNumeric
    Private _tripWaitTmeKm As TmxNumeric
    Private _TripDistModeKm As TmxNumeric
    Private _TripSupplements As TmxNumeric


    '-----------------------------------------------------------------
    '   Constructors
    '-----------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        Me._TripTariffStage = New TmxTariffStages
    End Sub


    '-----------------------------------------------------------------
    Public Property SeatContact() As TmxBoolean
        Get
            Return Me._SeatContact
        End Get
        Set(ByVal value As TmxBoolean)
            Me._SeatContact = value
        End Set
    End Property
    Public Property TaxiOccupied() As TmxBoolean
        Get
            Return Me._TaxiOcc
        End Get
        Set(ByVal value As TmxBoolean)
            Me._TaxiOcc = value
        End Set
    End Property
    Public Property TripEmptyKM() As TmxNumeric
        Get
            Return Me._TripEmptyKm
        End Get
        Set(ByVal value As TmxNumeric)
            Me._TripEmptyKm = value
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
    Public Property PowerFail() As TmxTimeSpan
        Get
            Return Me._PowerFail
        End Get
        Set(ByVal value As TmxTimeSpan)
            Me._PowerFail = value
        End Set
    End Property
    Public Property TripPaymCard() As TmxBoolean
        Get
            Return Me._TripPaymCard
        End Get
        Set(ByVal value As TmxBoolean)
            Me._TripPaymCard = value
        End Set
    End Property
    Public Property TripPaymCardDta() As TmxBinary
        Get
            Return Me._TripPaymCardDta
        End Get
        Set(ByVal value As TmxBinary)
            Me._TripPaymCardDta = value
        End Set
    End Property
    Public Property TripTip() As TmxNumeric
        Get
            Return Me._TripTip
        End Get
        Set(ByVal value As TmxNumeric)
            Me._TripTip = value
        End Set
    End Property
    Public Property TripTariffStages() As TmxTariffStages
        Get
            Return (Me._TripTariffStage)
        End Get
        Set(ByVal value As TmxTariffStages)
            ' Nothing is swapped for an empty TmxTariffStages, so code that reads IsValid on this
            ' field, as prctToDataString does, always finds an object after a set through this
            ' property.
            If value Is Nothing Then
                Me._TripTariffStage = New TmxTariffStages
            Else
                Me._TripTariffStage = value
            End If
        End Set
    End Property
    Public Property TripRcptIssd() As TmxBoolean
        Get
            Return Me._TripRcptIssd
        End Get
        Set(ByVal value As TmxBoolean)
            Me._TripRcptIssd = value
        End Set
    End Property
    Public Property TripRctpDta() As TmxBinary
        Get
            Return Me._TripRcptDta
        End Get
        Set(ByVal value As TmxBinary)
            Me._TripRcptDta = value
        End Set
    End Property
    Public Property MaxSpeed() As TmxNumeric
        Get
            Return Me._MaxSpeed
        End Get
        Set(ByVal value As TmxNumeric)
            Me._MaxSpeed = value
        End Set
    End Property
    Public Property TripCustmID() As TmxText
        Get
            Return Me._TripCustmID
        End Get
        Set(ByVal value As TmxText)
            Me._TripCustmID = value
        End Set
    End Property
    Public Property TripCustmDta() As TmxBinary
        Get
            Return Me._TripCustmDta
        End Get
        Set(ByVal value As TmxBinary)
            Me._TripCustmDta = value
        End Set
    End Property
    Public Property TripFlat() As TmxBoolean
        Get
            Return Me._TripFlat
        End Get
        Set(ByVal value As TmxBoolean)
            Me._TripFlat = value
        End Set
    End Property
    Public Property TripSupplements() As TmxNumeric
        Get
            Return Me._TripSupplements
        End Get
        Set(ByVal value As TmxNumeric)
            Me._TripSupplements = value
        End Set
    End Property
    Public Property TripDistModeKm() As TmxNumeric
        Get
            Return Me._TripDistModeKm
        End Get
        Set(ByVal value As TmxNumeric)
            Me._TripDistModeKm = value
        End Set
    End Property
    Public Property TripWaitTime() As TmxNumeric
        Get
            Return Me._tripWaitTme
        End Get
        Set(ByVal value As TmxNumeric)
            Me._tripWaitTme = value
        End Set
    End Property
    Public Property TripWaitTimeCst() As TmxNumeric
        Get
            Return Me._tripWaitTmeCst
        End Get
        Set(ByVal value As TmxNumeric)
            Me._tripWaitTmeCst = value
        End Set
    End Property
    Public Property TripWaitTimeKm() As TmxNumeric
        Get
            Return Me._tripWaitTmeKm
        End Get
        Set(ByVal value As TmxNumeric)
            Me._tripWaitTmeKm = value
        End Set
    End Property


    '-----------------------------------------------------------------
    '   Function to check the current parameters
    '-----------------------------------------------------------------
    Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
        ' Every rule is evaluated instead of stopping at the first failure, so Result gains one
        ' line per broken rule and the return value is False if any rule failed. Result is only
        ' appended to, so text the caller already put there is kept. Example: PosDataType valid
        ' with PosData invalid adds only the first message, and PosDataE valid with both others
        ' invalid adds only the third.
        Try
            ' Check the data and generates the warnings
            ' -------------------------------------------------------------------------------
            prctChkData = True

            ' Check parameters (PosDataType & PosData)
            ' -------------------------------------------------------------------------------
            If (Me._PosDataType.IsValid) And (Not Me._PosData.IsValid) Then
                Result &= "AddTripData - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbNewLine
                prctChkData = False
            End If
            If (Me._PosData.IsValid) And (Not Me._PosDataType.IsValid) Then
                Result &= "AddTripData - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbNewLine
                prctChkData = False
            End If
            If (Me._PosDataE.IsValid) And (Not ((Me._PosDataType.IsValid) And (Me._PosData.IsValid))) Then
                Result &= "AddTripData - Checkdata: A valid ""PosDataE"" requires a valid ""PosDataType"" AND a valid ""PosData"" too" & vbNewLine
                prctChkData = False
            End If

        Catch ex As Exception
            ' An exception while checking adds its message to Result and reports failure instead
            ' of propagating.
            Result &= "InsikaAddTripData - Checkdata -> ERROR: " & ex.Message & vbNewLine
            Return (False)
        End Try
    End Function


    '-----------------------------------------------------------------
    '   Function to fill the data from a command sequence
    '-----------------------------------------------------------------
    Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
        Dim tmpAnalist As tmxTexDataAnalyst
        Dim tmpResult As String

        ' Returns False at once if the analyser fails, returns False after a full parse if the
        ' check fails, and returns False with no extra message on any exception.
        Try
            ' Convert the data using the data analist
            ' -------------------------------------------------------------------------------
            prctFromDataString = True
            ' Every field gets a new instance before parsing, so values from an earlier parse or
            ' from the setters cannot carry over into this one.
            Me._PosDataType = New TmxText
            Me._PosData = New TmxText
            Me._PosDataE = New TmxText
            Me._PowerFail = New TmxTimeSpan
            Me._SeatContact = New TmxBoolean
            Me._TaxiOcc = New TmxBoolean
            Me._TripEmptyKm = New TmxNumeric
            Me._TripPaymCard = New TmxBoolean
            Me._TripPaymCardDta = New TmxBinary
            Me._TripTip = New TmxNumeric
            Me._TripTariffStage = New TmxTariffStages
            Me._TripRcptIssd = New TmxBoolean
            Me._TripRcptDta = New TmxBinary
            Me._MaxSpeed = New TmxNumeric
            Me._TripCustmID = New TmxText
            Me._TripCustmDta = New TmxBinary
            Me._TripFlat = New TmxBoolean
            Me._tripWaitTme = New TmxNumeric
            Me._tripWaitTmeCst = New TmxNumeric
            Me._tripWaitTmeKm = New TmxNumeric
            Me._TripDistModeKm = New TmxNumeric
            Me._TripSupplements = New TmxNumeric


            ' Extract from the response the parameters
            ' -------------------------------------------------------------------------------
            tmpResult = String.Empty
            ' Infos is cleared so it holds only this parse's analyser output followed by the check
            ' messages.
            Infos = String.Empty
            tmpAnalist = New tmxTexDataAnalyst
            If Not (tmpAnalist.AnalizeData(Data, Infos)) Then
                Return (False)
            End If

            ' Each SetData call is given the analyser's item for the matching field.
            With tmpAnalist
                Me._SequenceID.SetData(.itmSequenceID)
                Me._PosData.SetData(.itmPosData)
                Me._PosDataE.SetData(.itmPosDataE)
                Me._PosDataType.SetData(.itmPosDataType)
                Me._PowerFail.SetData(.itmPowerFail)
                Me._SeatContact.SetData(.itmSeatContact)
                Me._TaxiOcc.SetData(.itmTaxiOccupied)
                Me._TripEmptyKm.SetData(.itmTripEmptyKM)
                Me._TripPaymCard.SetData(.itmTripPaymCard)
                Me._TripPaymCardDta.SetData(.itmTripPaymCardData)
                Me._TripTip.SetData(.itmTripTip)
                ' The tariff stages are taken from the analyser, as the result of MyClone, only
                ' when its item is valid; otherwise the empty instance created above stays in
                ' place.
                If (.itmTripTarifStages.IsValid) Then
                    Me._TripTariffStage = .itmTripTarifStages.MyClone
                End If
                Me._TripRcptIssd.SetData(.itmTripRcptIssd)
                Me._TripRcptDta.SetData(.itmTripRcptData)
                Me._MaxSpeed.SetData(.itmMaxSpeed)

                Me._TripCustmID.SetData(.itmTripCustmID)
                Me._TripCustmDta.SetData(.itmTripCustmData)
                Me._TripFlat.SetData(.itmTripFlat)

                Me._TripDistModeKm.SetData(.itmTripDistModeKm)
                Me._TripSupplements.SetData(.itmTripSupplements)
                Me._tripWaitTme.SetData(.itmTripWaitTme)
                Me._tripWaitTmeCst.SetData(.itmTripWaitTmeCst)
                Me._tripWaitTmeKm.SetData(.itmTripWaitTmeKm)
            End With

            ' Check the data and generates the warnings
            ' -------------------------------------------------------------------------------
            If Not (Me.ChkData(tmpResult)) Then
                prctFromDataString = False
            End If
            If Not (String.IsNullOrEmpty(tmpResult)) Then
                Infos &= tmpResult
            End If

        Catch ex As Exception
            Return (False)
        End Try
    End Function


    '-----------------------------------------------------------------
    '   Function to generate the data string
    '-----------------------------------------------------------------
    Protected Overrides Function prctToDataString(ByVal AsXml As Boolean, ByRef IsOk As Boolean) As String
        Dim sData As String
        Dim sAux As String
        Dim sWork As String
        Dim tmpReader As System.IO.StringReader
        Dim tmpLine As String

        Try
            ' The check messages are thrown away here; a failing rule makes the method return an
            ' empty string with IsOk False, so no partial output is ever produced.
            IsOk = Me.ChkData("")
            If Not (IsOk) Then
                Return (String.Empty)
            End If
            sAux = String.Empty
            sData = String.Empty
            sWork = String.Empty

            ' Fill in the output the parameters
            ' -------------------------------------------------------------------------------
            TmxTexDataFields.MakeLine(sData, Me._SequenceID, "SequenceID", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._PosDataType, "PosDataType", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._PosData, "PosData", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._PosDataE, "PosDataE", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._SeatContact, "SeatContact", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._PowerFail, "PowerFail", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TaxiOcc, "TaxiOccupied", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripEmptyKm, "TripEmptyKm", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripPaymCard, "TripPaymCard", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripPaymCardDta, "TripPaymCardDta", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripTip, "TripTip", AsXml)
            ' The tariff stages serialize themselves with the same AsXml choice, and IsOk then
            ' takes the flag their ToDataString returns.
            If (Me._TripTariffStage.IsValid) Then
                Me._TripTariffStage.ExportAsXml = AsXml
                sWork = Me._TripTariffStage.ToDataString(IsOk)
                tmpReader = New System.IO.StringReader(sWork)
                tmpLine = Nothing
                ' ReadLine returns Nothing after the last line, which ends the loop; IsNullOrEmpty
                ' skips both that Nothing and any blank line. In XML mode each kept line is
                ' indented by four spaces. Example: a sWork of A, blank, B gives lines A, empty,
                ' B, Nothing, and only the two indented lines for A and B are appended.
                Do
                    tmpLine = tmpReader.ReadLine
                    If Not (String.IsNullOrEmpty(tmpLine)) Then
                        If (AsXml) Then
                            sData &= "    " & tmpLine & vbNewLine
                        Else
                            sData &= tmpLine & vbNewLine
                        End If
                    End If
                Loop Until tmpLine Is Nothing
            End If
            TmxTexDataFields.MakeLine(sData, Me._TripRcptIssd, "TripRcptIssd", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripRcptDta, "TripRcptDta", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._MaxSpeed, "MaxSpeed", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripCustmID, "TripCustmID", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripCustmDta, "TripCustmDta", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripFlat, "TripFlat", AsXml)
            ' The last five fields are read through their properties, which return the same
            ' backing fields.
            TmxTexDataFields.MakeLine(sData, Me.TripDistModeKm, "TripDistModeKm", AsXml)
            TmxTexDataFields.MakeLine(sData, Me.TripSupplements, "TripSupplements", AsXml)
            TmxTexDataFields.MakeLine(sData, Me.TripWaitTime, "TripWaitTme", AsXml)
            TmxTexDataFields.MakeLine(sData, Me.TripWaitTimeCst, "TripWaitTmeCst", AsXml)
            TmxTexDataFields.MakeLine(sData, Me.TripWaitTimeKm, "TripWaitTmeKm", AsXml)
            ' Trimming CR and LF from both ends removes the newline left after the last field
            ' line, so the wrapper below puts exactly one newline before the closing tag.
            sData = sData.Trim(ChrW(13), ChrW(10))

            ' Add the xml main headers and footers
            ' -------------------------------------------------------------------------------
            If (AsXml) Then
                ' The XML form declares ISO-8859-1 and wraps the lines in a TmxTEXxml root of
                ' version 1.0, with a Trip element opened by MakeXmlO and closed by MakeXmlC; the
                ' plain form is just the field lines.
                sAux = "<?xml version=" & ChrW(34) & "1.0" & ChrW(34) & " encoding=" & ChrW(34) & "ISO-8859-1" & ChrW(34) & "?>" & vbNewLine
                sAux &= "<TmxTEXxml vers=" & ChrW(34) & "1.0" & ChrW(34) & ">" & vbNewLine

                sAux &= TmxTexDataFields.MakeXmlO("Trip") & vbNewLine
                sAux &= sData
                sAux &= vbNewLine & TmxTexDataFields.MakeXmlC("Trip")
                sAux &= vbNewLine & "</TmxTEXxml>"
            Else
                sAux = sData
            End If
            Return (sAux.Trim(ChrW(13), ChrW(10)))
        Catch ex As Exception
            ' Any exception gives an empty string with IsOk False, the same result as a failed
            ' check.
            IsOk = False
            Return (String.Empty)
        End Try
    End Function

End Class
#End If
