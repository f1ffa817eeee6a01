' Maps one shift between three forms: a SQL Server data-reader row, a JSON object under fixed
' schema keys, and the private fields of this class. FromDataReader matches result columns to
' fields by name. SetItemDataFromJsnObj and SetJsnObjFromItemData read and write the same fields
' through TmxJsonObjHandler, using the cNme* keys and the cDteFmt date format. FromJsonText and
' ToJsonText wrap those two with parsing and rendering of JSON text. Any field a source does not
' supply keeps its constructor default, and the Pers* properties expose the employee fields.
Imports Weltenor.Common.DataAcc.Interfaces
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON
Imports System.Data.SqlClient

Namespace ShiftTripMovement.DALLAVEL
  Public Class TmxShiftListItem
    Implements ITmxDbReader, IKsJsnItem

    ' kna API type
    Public Const MyApiType As String = "TmxLstItmShift"

    ' output time format 
    Private Const cDteFmt As String = "ISO8601"

    '
    ' API schema names
    '
    ' base data 
    Private Const cNmeID As String = "ID"
    ''' <summary>
    ''' Each key is used both by the JSON reader and by the JSON writer, so renaming one changes the
    ''' input and the output contract together.
    ''' </summary>
    Private Const cNmefkRdStart As String = "fkRdStart"
    Private Const cNmefkRdEnd As String = "fkRdEnd"
    Private Const cNmefkVhcID As String = "fkVhcID"
    Private Const cNmeVhcTrfcLicne As String = "VhcTrfcLicne"
    Private Const cNmeVhcLicenceNbr As String = "VhcLicenceNbr"
    Private Const cNmeVhcLicenceID As String = "VhcLicenceID"
    Private Const cNmefkEmplID As String = "fkEmplID"
    Private Const cNmeEmplNbr As String = "EmplNbr"
    Private Const cNmeEmplFNme As String = "EmplFNme"
    Private Const cNmeEmplCNme As String = "EmplCNme"
    Private Const cNmefkAccnt As String = "fkAccnt"


    ' extended data 
    Private Const cNmeShtStart As String = "ShtStart"
    Private Const cNmeShtEnd As String = "ShtEnd"
    Private Const cNmeShtTurnOverTxm As String = "ShtTurnOverTxm"
    ''' <summary>
    ''' The key is "TurnOverTot" without the Sht prefix the other extended keys carry, and clients
    ''' must use this exact spelling.
    ''' </summary>
    Private Const cNmeShtTurnOverTot As String = "TurnOverTot"
    Private Const cNmeShtKmTot As String = "ShtKmTot"
    Private Const cNmeShtKmOcc As String = "ShtKmOcc"
    ''' <summary>
    ''' Turnover per kilometre, recomputed by SetJsnObjFromItemData before output.
    ''' </summary>
    Private Const cNmeShtTOvKm As String = "ShtTOvKm"
    Private Const cNmeShtCompl As String = "ShtCompl"
    Private Const cNmeShtDelte As String = "ShtDelte"
    Private Const cNmeShtLockd As String = "ShtLockd"
    Private Const cNmeShtClosd As String = "ShtClosd"
    Private Const cNmeShtToEdt As String = "ShtToEdt"
    Private Const cNmeTxmError As String = "TxmError"
    Private Const cNmeVhcSvrce As String = "VhcSvrce"


    '
    ' OWN INSTANCE VARS
    '
    ' base data 
    Private _ID As Int32
    Private _fkRdStart As Int32
    Private _fkRdEnd As Int32
    Private _fkVhcID As Int32
    Private _VhcTrfcLicne As String
    Private _VhcLicenceNbr As Int32
    Private _VhcLicenceID As String
    Private _fkEmplID As Int32
    Private _EmplNbr As Int32
    Private _EmplFNme As String
    Private _EmplCNme As String
    Private _fkAccnt As Int32

    ' extended data
    Private _ShtStart As Date
    Private _ShtEnd As Date
    Private _ShtTurnOverTxm As Decimal
    Private _ShtTurnOverTot As Decimal
    Private _ShtKmTot As Decimal
    Private _ShtKmOcc As Decimal
    ''' <summary>
    ''' FromDataReader never fills this field; it comes only from JSON input or from the division
    ''' done on output.
    ''' </summary>
    Private _ShtTOvKm As Decimal
    Private _ShtCompl As Boolean
    Private _ShtDelte As Boolean
    Private _ShtLockd As Boolean
    Private _ShtClosd As Boolean
    Private _ShtToEdt As Boolean
    Private _TxmError As Boolean
    Private _VhcSvrce As Boolean

    ' constructor
    Public Sub New()
      ' Strings start empty rather than Nothing, so getters and the JSON writer have a value
      ' before any load.
      _VhcTrfcLicne = String.Empty
      _VhcLicenceID = String.Empty
      _EmplFNme = String.Empty
      _EmplCNme = String.Empty
      _fkAccnt = 0
      ' A far-past start and a far-future end stand in until a reader or JSON source supplies the
      ' real shift times.
      _ShtStart = New Date(1900, 1, 1)
      _ShtEnd = New Date(2100, 1, 1)

      ' state bits
      _ShtCompl = False
      _ShtDelte = False
      _ShtLockd = False
      _ShtClosd = False
      _ShtToEdt = False
      _TxmError = False
      _VhcSvrce = False
    End Sub

#Region " IHR (ITmxPersListItem)"
    ''' <summary>
    ''' Read-only here; the employee key changes only through FromDataReader or JSON input.
    ''' </summary>
    Public ReadOnly Property PersID As Integer
      Get
        Return _fkEmplID
      End Get
    End Property

    ''' <summary>
    ''' The first-name property maps to _EmplCNme and the last-name property maps to _EmplFNme.
    ''' Concatenating with String.Empty turns Nothing into "", so setting Nothing stores an empty
    ''' string.
    ''' </summary>
    Public Property PersVorName As String
      Get
        Return _EmplCNme
      End Get
      Set(value As String)
        _EmplCNme = String.Empty & value
      End Set
    End Property

    Public Property PersNachName As String
      Get
        Return _EmplFNme
      End Get
      Set(value As String)
        _EmplFNme = String.Empty & value
      End Set
    End Property

    Public Property PersNr As Integer
      Get
        Return _EmplNbr
      End Get
      Set(value As Integer)
        _EmplNbr = value
      End Set
    End Property
#End Region

#Region " IKsJsnItem "
    ''' <summary>
    ''' Returns False when the text does not parse or when anything throws. Fields are filled only
    ''' after a successful parse.
    ''' </summary>
    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
      Try
        Dim JObj As New KsJsnObject
        If JObj.FromJson(JsnText) Then
          Return SetItemDataFromJsnObj(JObj)
        Else
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
      Try
        Dim RetVal As Boolean = True
        ' Implicit narrowing: a JsnObj that is not a KsJsnObject throws here, and the Catch turns
        ' that into False.
        Dim O As KsJsnObject = JsnObj
        Dim H As New TmxJsonObjHandler
        ' Each lookup's result is assigned to F.BoolVal, and the final F.BoolVal becomes the
        ' return value.
        Dim F As New FlgBoolean(True)

        ' disable trigger
        F.TriggerTrue = False

        With H
          ' base data 
          F.BoolVal = .GetValOfObjInt32(O, cNmeID, _ID)

          F.BoolVal = .GetValOfObjInt32(O, cNmefkRdStart, _fkRdStart)
          F.BoolVal = .GetValOfObjInt32(O, cNmefkRdEnd, _fkRdEnd)

          F.BoolVal = .GetValOfObjInt32(O, cNmefkVhcID, _fkVhcID)
          F.BoolVal = .GetValOfObjString(O, cNmeVhcLicenceID, _VhcLicenceID)
          F.BoolVal = .GetValOfObjInt32(O, cNmeVhcLicenceNbr, _VhcLicenceNbr)
          F.BoolVal = .GetValOfObjString(O, cNmeVhcTrfcLicne, _VhcTrfcLicne)
          F.BoolVal = .GetValOfObjInt32(O, cNmefkEmplID, _fkEmplID)
          F.BoolVal = .GetValOfObjInt32(O, cNmeEmplNbr, _EmplNbr)
          F.BoolVal = .GetValOfObjString(O, cNmeEmplCNme, _EmplCNme)
          F.BoolVal = .GetValOfObjString(O, cNmeEmplFNme, _EmplFNme)
          F.BoolVal = .GetValOfObjInt32(O, cNmefkAccnt, _fkAccnt)


          ' extended data 
          F.BoolVal = .GetValOfObjDate(O, cNmeShtStart, cDteFmt, _ShtStart)
          F.BoolVal = .GetValOfObjDate(O, cNmeShtEnd, cDteFmt, _ShtEnd)

          F.BoolVal = .GetValOfObjDecimal(O, cNmeShtTurnOverTxm, _ShtTurnOverTxm)
          F.BoolVal = .GetValOfObjDecimal(O, cNmeShtTurnOverTot, _ShtTurnOverTot)
          F.BoolVal = .GetValOfObjDecimal(O, cNmeShtKmTot, _ShtKmTot)
          F.BoolVal = .GetValOfObjDecimal(O, cNmeShtKmOcc, _ShtKmOcc)
          F.BoolVal = .GetValOfObjDecimal(O, cNmeShtTOvKm, _ShtTOvKm)

          F.BoolVal = .GetValOfObjBool(O, cNmeShtCompl, _ShtCompl)
          F.BoolVal = .GetValOfObjBool(O, cNmeShtDelte, _ShtDelte)
          F.BoolVal = .GetValOfObjBool(O, cNmeShtClosd, _ShtClosd)
          F.BoolVal = .GetValOfObjBool(O, cNmeShtToEdt, _ShtToEdt)

          F.BoolVal = .GetValOfObjBool(O, cNmeTxmError, _TxmError)
          F.BoolVal = .GetValOfObjBool(O, cNmeVhcSvrce, _VhcSvrce)

        End With

        Return F.BoolVal
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
      Try
        Dim RetVal As Boolean = True
        Dim O As New KsJsnObject
        Dim H As New TmxJsonObjHandler
        Dim F As New FlgBoolean(True)

        ' disable trigger
        F.TriggerTrue = False

        ' Guards the division. For example, turnover 150 over 60 km gives 2.5. With 0 km the field
        ' keeps its previous value, either from JSON input or the default zero. This also changes
        ' the item's own field, not just the output.
        If _ShtKmTot <> 0 Then
          _ShtTOvKm = _ShtTurnOverTot / _ShtKmTot
        End If

        With H
          ' base data 
          F.BoolVal = .SetValOfObjInt32(O, cNmeID, _ID)

          F.BoolVal = .SetValOfObjInt32(O, cNmefkRdStart, _fkRdStart)
          F.BoolVal = .SetValOfObjInt32(O, cNmefkRdEnd, _fkRdEnd)
          F.BoolVal = .SetValOfObjInt32(O, cNmefkVhcID, _fkVhcID)
          F.BoolVal = .SetValOfObjString(O, cNmeVhcLicenceID, _VhcLicenceID)
          F.BoolVal = .SetValOfObjInt32(O, cNmeVhcLicenceNbr, _VhcLicenceNbr)
          F.BoolVal = .SetValOfObjString(O, cNmeVhcTrfcLicne, _VhcTrfcLicne)
          F.BoolVal = .SetValOfObjInt32(O, cNmefkEmplID, _fkEmplID)
          F.BoolVal = .SetValOfObjInt32(O, cNmeEmplNbr, _EmplNbr)
          F.BoolVal = .SetValOfObjString(O, cNmeEmplCNme, _EmplCNme)
          F.BoolVal = .SetValOfObjString(O, cNmeEmplFNme, _EmplFNme)
          F.BoolVal = .SetValOfObjInt32(O, cNmefkAccnt, _fkAccnt)

          ' extended data 
          F.BoolVal = .SetValOfObjDate(O, cNmeShtStart, cDteFmt, _ShtStart)
          F.BoolVal = .SetValOfObjDate(O, cNmeShtEnd, cDteFmt, _ShtEnd)

          F.BoolVal = .SetValOfObjDecimal(O, cNmeShtTurnOverTxm, _ShtTurnOverTxm)
          F.BoolVal = .SetValOfObjDecimal(O, cNmeShtTurnOverTot, _ShtTurnOverTot)
          F.BoolVal = .SetValOfObjDecimal(O, cNmeShtKmTot, _ShtKmTot)
          F.BoolVal = .SetValOfObjDecimal(O, cNmeShtKmOcc, _ShtKmOcc)
          F.BoolVal = .SetValOfObjDecimal(O, cNmeShtTOvKm, _ShtTOvKm)

          F.BoolVal = .SetValOfObjBool(O, cNmeShtCompl, _ShtCompl)
          F.BoolVal = .SetValOfObjBool(O, cNmeShtDelte, _ShtDelte)
          F.BoolVal = .SetValOfObjBool(O, cNmeShtClosd, _ShtClosd)
          F.BoolVal = .SetValOfObjBool(O, cNmeShtToEdt, _ShtToEdt)

          F.BoolVal = .SetValOfObjBool(O, cNmeTxmError, _TxmError)
          F.BoolVal = .SetValOfObjBool(O, cNmeVhcSvrce, _VhcSvrce)
        End With

        ' JsnObj is handed back only on success and is Nothing otherwise, so callers must check
        ' the return value before using it.
        If F.BoolVal Then
          JsnObj = O
        Else
          JsnObj = Nothing
        End If

        Return F.BoolVal
      Catch ex As Exception
        JsnObj = Nothing
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Returns the result of ToJson when the object builds. If the build fails, it returns False
    ''' and leaves JsnText untouched. Only the exception path clears JsnText.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
      Try
        Dim JObj As IKsJsnConvert = Nothing
        If Me.SetJsnObjFromItemData(JObj) Then
          Return JObj.ToJson(JsnText, WithFormat)
        End If
      Catch ex As Exception
        JsnText = String.Empty
      End Try
      Return False
    End Function
#End Region

#Region "ITmxDbReader"

    ''' <summary>
    ''' Loads the entity data from the data reader.
    ''' </summary>
    ''' <param name="Reader">SqlClient.SqlDataReader</param>
    ''' <returns>False if error, otherwise true. Typically the whole table row return 
    ''' exactly one instance of the respective object type. </returns>
    Public Function FromDataReader(Reader As SqlClient.SqlDataReader) As Boolean Implements ITmxDbReader.FromDataReader
      Try
        Dim RetVal As Boolean = True

        With Reader
          ' Compares lowercased column names with lowercased literals, so column case does not
          ' matter. Unknown columns are skipped, and missing columns leave the defaults in place.
          ' Column order is irrelevant.
          For I As Integer = 0 To .FieldCount - 1
            Dim N As String = .GetName(I).ToLower

            ' These literals are the column names the shift query must return, for example
            ' "ChildOfInt32" feeds the vehicle key.
            If N = "ShiftID".ToLower Then
              _ID = .GetInt32(I)
            ElseIf N = "RdStart".ToLower Then
              _fkRdStart = .GetInt32(I)
            ElseIf N = "RdEnde".ToLower Then
              _fkRdEnd = .GetInt32(I)
            ElseIf N = "PersID".ToLower Then
              _fkEmplID = .GetInt32(I)
            ElseIf N = "ChildOfInt32".ToLower Then
              _fkVhcID = .GetInt32(I)
            ElseIf N = "Kennz".ToLower Then
              _VhcTrfcLicne = .GetString(I)
            ElseIf N = "KonzNr".ToLower Then
              _VhcLicenceNbr = .GetInt32(I)
            ElseIf N = "KonzID".ToLower Then
              _VhcLicenceID = .GetString(I)
            ElseIf N = "AbrID".ToLower Then
              _fkAccnt = .GetInt32(I)
            ElseIf N = "ShiftStart".ToLower Then
              _ShtStart = .GetDateTime(I)
            ElseIf N = "ShiftEnd".ToLower Then
              _ShtEnd = .GetDateTime(I)
            ElseIf N = "UmsTaxam".ToLower Then
              _ShtTurnOverTxm = .GetDecimal(I)
            ElseIf N = "UmsGesamt".ToLower Then
              _ShtTurnOverTot = .GetDecimal(I)
            ElseIf N = "KmTot".ToLower Then
              _ShtKmTot = .GetDecimal(I)
            ElseIf N = "KmBes".ToLower Then
              _ShtKmOcc = .GetDecimal(I)
            ElseIf N = "Unfertig".ToLower Then
              _ShtCompl = .GetBoolean(I)
            ElseIf N = "IsDeleted".ToLower Then
              _ShtDelte = .GetBoolean(I)
            ElseIf N = "Closed".ToLower Then
              _ShtClosd = .GetBoolean(I)
            ElseIf N = "ToEdit".ToLower Then
              _ShtToEdt = .GetBoolean(I)
            ElseIf N = "TaxamProb".ToLower Then
              _TxmError = .GetBoolean(I)
            ElseIf N = "WerkSt".ToLower Then
              _VhcSvrce = .GetBoolean(I)
            End If
          Next

        End With

        ' True even if no column matched. A typed Get on a NULL or mismatched column throws, which
        ' yields False, and the columns read before it stay assigned.
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function
#End Region
  End Class
End Namespace
