' Models a break command in which EventSpan is mandatory and seat contact, occupied and empty
' distances, top speed and a position group are optional. prctFromDataString fills the fields from
' a tmxTexDataAnalyst parse and runs ChkData, adding its messages to Infos. prctToDataString
' serializes only data that passes ChkData, in a fixed field order, as plain lines or inside an
' XML envelope with a Break element. prctChkData decides which optional fields are allowed
' depending on whether EventSpan is valid.
Option Strict On
#If (CONF_LANG_GER > 0) OrElse (CONF_LANG_ENG > 0) OrElse (CONF_LANG_ITA > 0) Then
Imports System
#End If

#If (CONF_LANG_GER > 0) OrElse (CONF_LANG_ENG > 0) OrElse (CONF_LANG_ITA > 0) Then
''' <summary>
''' Compiled only when one of the three language constants is above zero; with no constructor
''' declared, every field is Nothing until assigned through its property.
''' </summary>
<Serializable()> Public Class TmxCmdBreak
    Inherits TmxTexCmdBase


    '-----------------------------------------------------------------
    '   Parameters
    '-----------------------------------------------------------------
    Private _EventSpan As TmxTimeSpan
    Private _SeatContact As TmxBoolean
    Private _TripEmptyKm As TmxNumeric
    ''' <summary>
    ''' TripOccKm is serialized but not examined by prctChkData, so it is accepted whether or not
    ''' EventSpan is valid.
    ''' </summary>
    Private _TripOccKm As TmxNumeric
    Private _PosDataType As TmxText
    Private _PosData As TmxText
    Private _PosDataE As TmxText
    Private _MaxSpeed As TmxNumeric


    '-----------------------------------------------------------------
    Public Property EventSpan() As TmxTimeSpan
        Get
            Return Me._EventSpan
        End Get
        Set(ByVal value As TmxTimeSpan)
            Me._EventSpan = value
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
    Public Property TripOccupiedKM() As TmxNumeric
        Get
            Return Me._TripOccKm
        End Get
        Set(ByVal value As TmxNumeric)
            Me._TripOccKm = value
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
    Public Property MaxSpeed() As TmxNumeric
        Get
            Return Me._MaxSpeed
        End Get
        Set(ByVal value As TmxNumeric)
            Me._MaxSpeed = value
        End Set
    End Property


    '-----------------------------------------------------------------
    '   Function to check the current parameters
    '-----------------------------------------------------------------
    Protected Overrides Function prctChkData(ByRef Result As String) As Boolean

        ' Each failing rule appends its own line to Result and the checks carry on, so a False
        ' result comes with the full list of problems.
        Try
            ' Check the data and generates the warnings
            ' -------------------------------------------------------------------------------
            prctChkData = True

            ' Check parameters (EventSpan is a must)
            ' -------------------------------------------------------------------------------
            If Not (Me._EventSpan.IsValid) Then
                Result &= "Break - Checkdata: No valid ""EventSpan""" & vbNewLine
                prctChkData = False
            End If
            ' With a valid EventSpan only the position group is constrained: PosDataType and
            ' PosData must be valid together, and PosDataE needs both.
            If (Me._EventSpan.IsValid) Then
                If (Me._PosDataType.IsValid) And (Not Me._PosData.IsValid) Then
                    Result &= "Break - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbNewLine
                    prctChkData = False
                End If
                If (Me._PosData.IsValid) And (Not Me._PosDataType.IsValid) Then
                    Result &= "Break - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbNewLine
                    prctChkData = False
                End If
                If (Me._PosDataE.IsValid) And (Not ((Me._PosDataType.IsValid) And (Me._PosData.IsValid))) Then
                    Result &= "Break - Checkdata: A valid ""PosDataE"" requires a valid ""PosDataType"" AND a valid ""PosData"" too" & vbNewLine
                    prctChkData = False
                End If

            Else

                ' Without a valid EventSpan, every optional field except TripOccKm must be
                ' invalid, each one checked on its own. Example: EventSpan invalid with
                ' SeatContact and MaxSpeed valid gives three messages, one for the missing
                ' EventSpan and one per field, and returns False.
                If (Me._TripEmptyKm.IsValid) Then
                    Result &= "Break - Checkdata: ""TripEmptyKm"" is only allowed if ""EventSpan"" is valid" & vbNewLine
                    prctChkData = False
                End If
                If (Me._SeatContact.IsValid) Then
                    Result &= "Break - Checkdata: ""SeatContact"" is only allowed if ""EventSpan"" is valid" & vbNewLine
                    prctChkData = False
                End If
                If (Me._MaxSpeed.IsValid) Then
                    Result &= "Break - Checkdata: ""MaxSpeed"" is only allowed if ""EventSpan"" is valid" & vbNewLine
                    prctChkData = False
                End If
                If (Me._PosDataType.IsValid) Then
                    Result &= "Break - Checkdata: ""PosDataType"" is only allowed if ""EventSpan"" is valid" & vbNewLine
                    prctChkData = False
                End If
                If (Me._PosData.IsValid) Then
                    Result &= "Break - Checkdata: ""PosData"" is only allowed if ""EventSpan"" is valid" & vbNewLine
                    prctChkData = False
                End If
                If (Me._PosDataE.IsValid) Then
                    Result &= "Break - Checkdata: ""PosDataE"" is only allowed if ""EventSpan"" is valid" & vbNewLine
                    prctChkData = False
                End If

            End If


        Catch ex As Exception
            ' An exception while checking is reported in Result as a failure instead of
            ' propagating.
            Result &= "Break - Checkdata -> ERROR: " & ex.Message & vbNewLine
            Return (False)
        End Try
    End Function


    '-----------------------------------------------------------------
    '   Function to fill the data from a command sequence
    '-----------------------------------------------------------------
    Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
        Dim tmpAnalist As tmxTexDataAnalyst
        Dim tmpResult As String

        Try
            ' Convert the data using the data analist
            ' -------------------------------------------------------------------------------
            prctFromDataString = True
            Me._EventSpan = Nothing
            Me._TripEmptyKm = Nothing
            Me._TripOccKm = Nothing
            Me._SeatContact = Nothing
            Me._PosDataType = Nothing
            Me._PosData = Nothing
            Me._PosDataE = Nothing
            Me._MaxSpeed = Nothing

            ' Extract from the response the parameters
            ' -------------------------------------------------------------------------------
            tmpResult = String.Empty
            Infos = String.Empty
            tmpAnalist = New tmxTexDataAnalyst
            ' If the analyser fails, the method returns False with Infos holding only what
            ' AnalizeData wrote.
            If Not (tmpAnalist.AnalizeData(Data, Infos)) Then
                Return (False)
            End If

            With tmpAnalist
                Me._SequenceID.SetData(.itmSequenceID)
                Me._PosData.SetData(.itmPosData)
                Me._PosDataE.SetData(.itmPosDataE)
                Me._PosDataType.SetData(.itmPosDataType)
                Me._EventSpan.SetData(.itmEventSpan)
                Me._SeatContact.SetData(.itmSeatContact)
                Me._TripEmptyKm.SetData(.itmTripEmptyKM)
                Me._TripOccKm.SetData(.itmTripOccKm)
                Me._MaxSpeed.SetData(.itmMaxSpeed)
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

        Try
            ' The check messages are discarded; a failing rule gives an empty string with IsOk
            ' False, so no partial output is produced.
            IsOk = Me.ChkData("")
            If Not (IsOk) Then
                Return (String.Empty)
            End If
            sAux = String.Empty
            sData = String.Empty

            ' Fill in the output the parameters
            ' -------------------------------------------------------------------------------
            TmxTexDataFields.MakeLine(sData, Me._SequenceID, "SequenceID", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._EventSpan, "EventSpan", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._SeatContact, "SeatContact", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripOccKm, "TripOccKm", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._TripEmptyKm, "TripEmptyKm", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._MaxSpeed, "MaxSpeed", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._PosDataType, "PosDataType", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._PosData, "PosData", AsXml)
            TmxTexDataFields.MakeLine(sData, Me._PosDataE, "PosDataE", AsXml)
            ' Stripping CR and LF at both ends removes the trailing newline of the last field
            ' line, so the XML wrapper adds exactly one newline before its closing tag.
            sData = sData.Trim(ChrW(13), ChrW(10))

            ' Add the xml main headers and footers
            ' -------------------------------------------------------------------------------
            If (AsXml) Then
                ' The XML form declares ISO-8859-1, adds a TmxTEXxml root of version 1.0, and
                ' encloses the lines in a Break element; the plain form is the lines alone.
                sAux = "<?xml version=" & ChrW(34) & "1.0" & ChrW(34) & " encoding=" & ChrW(34) & "ISO-8859-1" & ChrW(34) & "?>" & vbNewLine
                sAux &= "<TmxTEXxml vers=" & ChrW(34) & "1.0" & ChrW(34) & ">" & vbNewLine

                sAux &= TmxTexDataFields.MakeXmlO("Break") & vbNewLine
                sAux &= sData
                sAux &= vbNewLine & TmxTexDataFields.MakeXmlC("Break")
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
