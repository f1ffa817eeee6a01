' Carries the figures of one shift: start, end and sort dates, an incomplete flag, turnover with
' its tax part and total, total and occupied kilometres, a vehicle plate and a licence identifier
' and number. It can be filled from JSON text or a parsed KsJsnObject, written out as a
' KsJsnObject or JSON text, and filled from the current row of a database reader. JSON keys come
' from the constants below and every date goes through the same format name, while the reader
' matches its own column names, of which only two equal JSON keys.
Imports ObleZa.Common.Json

Namespace BLA

    Public Class TmxBlaShiftItem
        Implements IKsJsnItem

        ''' <summary>
        ''' Passed as the format argument to every date read and write, so JSON input and output
        ''' share one date format.
        ''' </summary>
        Private Const cDteFmt As String = "ISO8601"

#Region "JsonNames"
        ''' <summary>
        ''' Reading and writing both use these key names, so renaming one changes the JSON format in
        ''' both directions.
        ''' </summary>
        Private Const cNmeID As String = "ID"
        Private Const cNmeStart As String = "Start"
        Private Const cNmeEnd As String = "End"
        Private Const cNmeSortDate As String = "SortDate"
        ''' <summary>
        ''' The key "Complete" carries the InComplete flag as it is: true under this key means the
        ''' shift is incomplete, with no inversion on read or write.
        ''' </summary>
        Private Const cNmeComplete As String = "Complete"
        Private Const cNmeTurnOverTaxam As String = "TurnOverTaxam"
        Private Const cNmeTurnOverTotal As String = "TurnOverTotal"
        Private Const cNmeKmTot As String = "KmTot"
        Private Const cNmeKmOcc As String = "KmOcc"
        Private Const cNmeTrfcLicence As String = "TrfcLicence"
        Private Const cNmeLicence As String = "Licence"
        Private Const cNmeLicenceNbr As String = "LicenceNbr"
#End Region

        Private _ID As Integer
        Private _Start As Date
        Private _End As Date
        Private _SortDate As Date
        Private _InComplete As Boolean
        Private _TurnOverTaxam As Decimal
        Private _TurnOverTotal As Decimal
        Private _KmTot As Decimal
        Private _KmOcc As Decimal
        ''' <summary>
        ''' Unlike the flag, the two string fields are not set by the constructor, so Kennzeichen
        ''' and KonzID return Nothing until assigned; their setters turn Nothing into an empty
        ''' string.
        ''' </summary>
        Private _TrfcLicence As String
        Private _Licence As String
        Private _LicenceNbr As Integer

        Public Sub New()
            _InComplete = False
        End Sub

        Public Property ID As Integer
            Get
                Return _ID
            End Get
            Set(value As Integer)
                _ID = value
            End Set
        End Property

        Public Property Start As Date
            Get
                Return _Start
            End Get
            Set(value As Date)
                _Start = value
            End Set
        End Property

        Public Property Ende As Date
            Get
                Return _End
            End Get
            Set(value As Date)
                _End = value
            End Set
        End Property

        Public Property SortDate As Date
            Get
                Return _SortDate
            End Get
            Set(value As Date)
                _SortDate = value
            End Set
        End Property

        Public Property Unvollstdg As Boolean
            Get
                Return _InComplete
            End Get
            Set(value As Boolean)
                _InComplete = value
            End Set
        End Property

        Public Property UmsatzTax As Decimal
            Get
                Return _TurnOverTaxam
            End Get
            Set(value As Decimal)
                _TurnOverTaxam = value
            End Set
        End Property

        Public Property UmsatzTotal As Decimal
            Get
                Return _TurnOverTotal
            End Get
            Set(value As Decimal)
                _TurnOverTotal = value
            End Set
        End Property

        Public Property KmTotal As Decimal
            Get
                Return _KmTot
            End Get
            Set(value As Decimal)
                _KmTot = value
            End Set
        End Property

        Public Property KmBesetzt As Decimal
            Get
                Return _KmOcc
            End Get
            Set(value As Decimal)
                _KmOcc = value
            End Set
        End Property

        Public Property Kennzeichen As String
            Get
                Return _TrfcLicence
            End Get
            Set(value As String)
                _TrfcLicence = (String.Empty & value).Trim
            End Set
        End Property

        Public Property KonzID As String
            Get
                Return _Licence
            End Get
            Set(value As String)
                _Licence = (String.Empty & value).Trim
            End Set
        End Property

        Public Property KonzNr As Integer
            Get
                Return _LicenceNbr
            End Get
            Set(value As Integer)
                _LicenceNbr = value
            End Set
        End Property

        ''' <summary>
        ''' Parses into a new KsJsnObject and passes it to SetItemDataFromJsnObj; text that fails to
        ''' parse returns False and leaves every property unchanged.
        ''' </summary>
        Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
            Try
                Dim JsnObj As New KsJsnObject

                If JsnObj.FromJson(JsnText) Then
                    Return SetItemDataFromJsnObj(JsnObj)
                End If
                Return False

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The argument must be a KsJsnObject; any other IKsJsnConvert fails the cast before any
        ''' field is touched, the exception is caught and False is returned.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
            Try
                Dim JsnHand As KsJsnObjHandler
                Dim BoolRet As KsBoolFlag
                Dim JsnObjectOwn As KsJsnObject
                Dim KeyTxt As String
                Dim KeyInt As Integer

                SetItemDataFromJsnObj = True
                JsnObjectOwn = CType(JsnObj, KsJsnObject)

                JsnHand = New KsJsnObjHandler
                BoolRet = New KsBoolFlag(True)
                BoolRet.TriggerTrue = False
                KeyTxt = String.Empty
                KeyInt = 0
                ' Every key is read even after an earlier one fails, so keys that are found still
                ' update their properties; how single failures combine into the result is decided
                ' by KsBoolFlag, configured here with TriggerTrue set to False.
                With JsnHand
                    BoolRet.BoolVal = .GetValOfObjInt32(JsnObjectOwn, cNmeID, _ID)
                    BoolRet.BoolVal = .GetValOfObjDate(JsnObjectOwn, cNmeStart, cDteFmt, Start)
                    BoolRet.BoolVal = .GetValOfObjDate(JsnObjectOwn, cNmeEnd, cDteFmt, Ende)
                    BoolRet.BoolVal = .GetValOfObjDate(JsnObjectOwn, cNmeSortDate, cDteFmt, SortDate)
                    BoolRet.BoolVal = .GetValOfObjBool(JsnObjectOwn, cNmeComplete, Unvollstdg)
                    BoolRet.BoolVal = .GetValOfObjDecimal(JsnObjectOwn, cNmeTurnOverTotal, UmsatzTotal)
                    BoolRet.BoolVal = .GetValOfObjDecimal(JsnObjectOwn, cNmeTurnOverTaxam, UmsatzTax)
                    BoolRet.BoolVal = .GetValOfObjDecimal(JsnObjectOwn, cNmeKmTot, KmTotal)
                    BoolRet.BoolVal = .GetValOfObjDecimal(JsnObjectOwn, cNmeKmOcc, KmBesetzt)
                    BoolRet.BoolVal = .GetValOfObjString(JsnObjectOwn, cNmeTrfcLicence, Kennzeichen)
                    BoolRet.BoolVal = .GetValOfObjString(JsnObjectOwn, cNmeLicence, KonzID)
                    BoolRet.BoolVal = .GetValOfObjInt32(JsnObjectOwn, cNmeLicenceNbr, KonzNr)
                End With
                JsnHand = Nothing

                ' The combined flag becomes the result, so a False return can come with some
                ' properties already overwritten.
                SetItemDataFromJsnObj = BoolRet.BoolVal

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds a fresh KsJsnObject instead of filling the one passed in, and hands it to the
        ''' caller only when the combined flag is True; otherwise, and on an exception, the caller's
        ''' reference becomes Nothing.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                Dim JsnHand As KsJsnObjHandler
                Dim BoolRet As KsBoolFlag
                Dim JsnObjectOwn As KsJsnObject
                Dim KeyTxt As String
                Dim KeyInt As Integer

                SetJsnObjFromItemData = True
                JsnObjectOwn = New KsJsnObject

                JsnHand = New KsJsnObjHandler
                BoolRet = New KsBoolFlag(True)
                BoolRet.TriggerTrue = False
                KeyTxt = String.Empty
                KeyInt = 0
                With JsnHand
                    ' Keys are written in the same order they are read in SetItemDataFromJsnObj,
                    ' total turnover before its tax part.
                    BoolRet.BoolVal = .SetValOfObjInt32(JsnObjectOwn, cNmeID, _ID)
                    BoolRet.BoolVal = .SetValOfObjDate(JsnObjectOwn, cNmeStart, cDteFmt, Start)
                    BoolRet.BoolVal = .SetValOfObjDate(JsnObjectOwn, cNmeEnd, cDteFmt, Ende)
                    BoolRet.BoolVal = .SetValOfObjDate(JsnObjectOwn, cNmeSortDate, cDteFmt, SortDate)
                    BoolRet.BoolVal = .SetValOfObjBool(JsnObjectOwn, cNmeComplete, Unvollstdg)
                    BoolRet.BoolVal = .SetValOfObjDecimal(JsnObjectOwn, cNmeTurnOverTotal, UmsatzTotal)
                    BoolRet.BoolVal = .SetValOfObjDecimal(JsnObjectOwn, cNmeTurnOverTaxam, UmsatzTax)
                    BoolRet.BoolVal = .SetValOfObjDecimal(JsnObjectOwn, cNmeKmTot, KmTotal)
                    BoolRet.BoolVal = .SetValOfObjDecimal(JsnObjectOwn, cNmeKmOcc, KmBesetzt)
                    BoolRet.BoolVal = .SetValOfObjString(JsnObjectOwn, cNmeTrfcLicence, Kennzeichen)
                    BoolRet.BoolVal = .SetValOfObjString(JsnObjectOwn, cNmeLicence, KonzID)
                    BoolRet.BoolVal = .SetValOfObjInt32(JsnObjectOwn, cNmeLicenceNbr, KonzNr)
                End With
                JsnHand = Nothing

                If BoolRet.BoolVal Then
                    JsnObj = JsnObjectOwn
                Else
                    JsnObj = Nothing
                End If

                SetJsnObjFromItemData = BoolRet.BoolVal

            Catch ex As Exception
                JsnObj = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' If building the object fails, False is returned and JsnText keeps whatever the caller
        ''' passed in; only an exception clears it to an empty string.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
            Try
                Dim JsnObj As IKsJsnConvert = Nothing

                If SetJsnObjFromItemData(JsnObj) Then
                    Return JsnObj.ToJson(JsnText, WithFormat)
                End If
                Return False

            Catch ex As Exception
                JsnText = String.Empty
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads only the reader's current row, so the caller must already have advanced it with
        ''' Read; the method does not move the reader itself.
        ''' </summary>
        Public Function FromReader(ByRef Reader As System.Data.Common.DbDataReader) As Boolean
            Try
                Dim ReadCnt As Integer

                FromReader = True
                With Reader
                    ' Column names are lowercased on both sides, so matching ignores case; columns
                    ' with other names are skipped, and properties without a matching column keep
                    ' their values.
                    For ReadCnt = 0 To .FieldCount - 1
                        Select Case .GetName(ReadCnt).ToLower
                            ' Only SortDate and KmTot reuse the JSON key constants; every other
                            ' column has a name of its own, such as ShiftID for ID or Kennz for
                            ' the plate.
                            Case "ShiftID".ToLower : ID = .GetInt32(ReadCnt)
                            Case "Unfertig".ToLower : Unvollstdg = .GetBoolean(ReadCnt)
                            Case cNmeSortDate.ToLower : SortDate = .GetDateTime(ReadCnt)
                            Case "ShiftStart".ToLower : Start = .GetDateTime(ReadCnt)
                            Case "ShiftEnd".ToLower : Ende = .GetDateTime(ReadCnt)
                            Case "UmsTaxam".ToLower : UmsatzTax = .GetDecimal(ReadCnt)
                            Case "UmsGesamt".ToLower : UmsatzTotal = .GetDecimal(ReadCnt)
                            Case cNmeKmTot.ToLower : KmTotal = .GetDecimal(ReadCnt)
                            Case "KmBes".ToLower : KmBesetzt = .GetDecimal(ReadCnt)
                            ' Text columns go through the trimming setters, so padding stored in
                            ' the database does not reach the item.
                            Case "Kennz".ToLower : Kennzeichen = .GetString(ReadCnt)
                            Case "KonzNr".ToLower : KonzNr = .GetInt32(ReadCnt)
                            Case "KonzID".ToLower : KonzID = .GetString(ReadCnt)
                        End Select
                    Next
                End With

            Catch ex As Exception
                ' A typed getter throws on a DBNull value or an incompatible column type; the loop
                ' stops there, columns already read stay assigned, and False is returned.
                Return False
            End Try
        End Function

    End Class

End Namespace
