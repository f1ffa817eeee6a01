' Defines two records for driver data that map to and from JSON: one holds a driver's identity and
' contact details, the other holds per-driver distance, fare and duration figures. Each record
' pairs its properties with fixed JSON key names through TmxJsonObjHandler, in both directions,
' and reports the outcome as a Boolean instead of letting exceptions escape. Incoming text goes
' through FromJsonText, which parses it into a KsJsnObject and hands that to
' SetItemDataFromJsnObj. Outgoing text comes from ToJsonText, which builds a fresh object with
' SetJsnObjFromItemData and serializes it. The driver record can also be filled from the current
' row of a SqlDataReader.
Imports System.Text
Imports System.Data.SqlClient
Imports ObleZa.Common.Json
Imports Weltenor.Common.DataAcc.Interfaces
Imports Weltenor.Common.JSON


Namespace JSON.Milavio

  ''' <summary>
  ''' Driver identity and contact record, filled from JSON or from a database row and written back
  ''' out as JSON under the key names below.
  ''' </summary>
  Public Class TmxJsStDriverItem
    Implements IKsJsnItem, ITmxDbReader

#Region "Member"

    ''' <summary>
    ''' Dates are written and read as 14 digits with no separators, so the default 1900-01-01
    ''' 00:00:00 of _dteUsed becomes "19000101000000".
    ''' </summary>
    Const cDTEFORMAT As String = "yyyyMMddHHmmss"

    ''' <summary>
    ''' Reading and writing share these key names, so renaming one changes the JSON produced and
    ''' stops earlier JSON from loading into that property.
    ''' </summary>
    Const cNmeID As String = "id"

    Const cNmeOwnerID As String = "ownerID"
    Const cNmeDriverID As String = "driverID"
    Const cNmeFirstNme As String = "firstname"
    Const cNmeLastname As String = "lastname"
    Const cNmeUserName As String = "username"
    Const cNmeMail As String = "email"
    Const cNmeMobile As String = "mobile"
    Const cNmeAdress As String = "address"
    Const cNmeLastCar As String = "lastCarUsed"
    Const cNmeState As String = "state"
    Const cNmeDteUsed As String = "dateUsed"

    Dim _ID As Int32

    Dim _ownerID As Integer
    Dim _driverID As String = String.Empty
    Dim _firstnme As String = String.Empty
    Dim _Lastname As String = String.Empty
    Dim _Username As String = String.Empty
    Dim _eMail As String = String.Empty
    Dim _Mobile As String = String.Empty
    Dim _Address As String = String.Empty
    Dim _LastCar As String = String.Empty
    Dim _State As String = String.Empty
    ''' <summary>
    ''' Until data is loaded, 1900-01-01 is the value that gets serialized.
    ''' </summary>
    Dim _dteUsed As Date = New DateTime(1900, 1, 1)


#End Region

#Region "ctor"

    Sub New()

    End Sub

#End Region

#Region "public Properties"

    Public Property ID As Int32
      Get
        Return _ID
      End Get
      Set(value As Int32)
        _ID = value
      End Set
    End Property

    Public Property OwnerId As Integer
      Get
        Return _ownerID
      End Get
      Set(value As Integer)
        _ownerID = value
      End Set
    End Property

    Public Property DriverId As String
      Get
        Return _driverID
      End Get
      Set(value As String)
        ' Concatenating with String.Empty turns Nothing into "" before Trim, so the field is never
        ' Nothing after a set. For example, "  D-7 " is stored as "D-7". The other trimming
        ' setters follow the same pattern.
        _driverID = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Firstname As String
      Get
        Return _firstnme
      End Get
      Set(value As String)
        _firstnme = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Lastname As String
      Get
        Return _Lastname
      End Get
      Set(value As String)
        _Lastname = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Username As String
      Get
        Return _Username
      End Get
      Set(value As String)
        _Username = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property eMail As String
      Get
        Return _eMail
      End Get
      Set(value As String)
        _eMail = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Mobile As String
      Get
        Return _Mobile
      End Get
      Set(value As String)
        _Mobile = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property Address As String
      Get
        Return _Address
      End Get
      Set(value As String)
        _Address = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property LastCarUsed As String
      Get
        Return _LastCar
      End Get
      Set(value As String)
        ' Unlike the other string setters, this one stores the value as given, without trimming or
        ' turning Nothing into "".
        _LastCar = value
      End Set
    End Property

    Public Property State As String
      Get
        Return _State
      End Get
      Set(value As String)
        _State = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property dteUsed As Date
      Get
        Return _dteUsed
      End Get
      Set(value As Date)
        _dteUsed = value
      End Set
    End Property

#End Region

#Region "public Methods"

    ''' <summary>
    ''' The result is False when parsing fails, when mapping fails, or when anything throws.
    ''' </summary>
    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText

      Try
        Dim lJsnObj As New KsJsnObject()
        If (lJsnObj.FromJson(JsnText)) Then
          Return (SetItemDataFromJsnObj(lJsnObj))
        Else
          Return (False)
        End If
      Catch ex As Exception
        Return (False)
      End Try

      Return (False)
    End Function

    ''' <summary>
    ''' CType throws if the object is not a KsJsnObject, and the catch then returns False.
    ''' Properties read before an exception keep their new values, so a failed call can leave the
    ''' item partly updated.
    ''' </summary>
    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
      Try
        SetItemDataFromJsnObj = True

        Dim lObj As KsJsnObject
        lObj = CType(JsnObj, KsJsnObject)

        Dim lHandler As New TmxJsonObjHandler()
        Dim lSuccess As New FlgBoolean(True)
        lSuccess.TriggerTrue = False

        ' Every key is attempted in a fixed order with no early exit, and each handler result is
        ' assigned to lSuccess.BoolVal.
        lSuccess.BoolVal = lHandler.GetValOfObjInt32(lObj, cNmeID, ID)
        lSuccess.BoolVal = lHandler.GetValOfObjInt32(lObj, cNmeOwnerID, OwnerId)
        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeDriverID, DriverId)
        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeFirstNme, Firstname)
        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeLastname, Lastname)

        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeUserName, Username)

        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeMail, eMail)
        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeMobile, Mobile)
        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeAdress, Address)

        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeLastCar, LastCarUsed)
        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeState, State)

        lSuccess.BoolVal = lHandler.GetValOfObjDate(lObj, cNmeDteUsed, cDTEFORMAT, dteUsed)

        ' The method's result is whatever lSuccess reports after all twelve calls.
        SetItemDataFromJsnObj = lSuccess.BoolVal
      Catch ex As Exception
        Return (False)
      End Try

    End Function

    ''' <summary>
    ''' Always builds a new KsJsnObject from the current property values. JsnObj is written only
    ''' through this ByRef parameter: it receives the object when the handler calls report success,
    ''' and Nothing when they fail or when something throws.
    ''' </summary>
    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
      Try
        SetJsnObjFromItemData = True

        Dim lObj As New KsJsnObject()
        Dim lHandler As New TmxJsonObjHandler()
        Dim lSuccess As New FlgBoolean(True)
        lSuccess.TriggerTrue = False

        lSuccess.BoolVal = lHandler.SetValOfObjInt32(lObj, cNmeID, ID)
        lSuccess.BoolVal = lHandler.SetValOfObjInt32(lObj, cNmeOwnerID, OwnerId)
        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeDriverID, DriverId)
        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeFirstNme, Firstname)
        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeLastname, Lastname)

        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeUserName, Username)

        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeMail, eMail)
        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeMobile, Mobile)
        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeAdress, Address)

        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeLastCar, LastCarUsed)
        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeState, State)

        lSuccess.BoolVal = lHandler.SetValOfObjDate(lObj, cNmeDteUsed, cDTEFORMAT, dteUsed)


        ' Callers can test the returned object for Nothing as well as checking the Boolean result.
        If (lSuccess.BoolVal) Then
          JsnObj = lObj
        Else
          JsnObj = Nothing
        End If

        SetJsnObjFromItemData = lSuccess.BoolVal
      Catch ex As Exception
        JsnObj = Nothing
        SetJsnObjFromItemData = False
      End Try
    End Function

    ''' <summary>
    ''' Serializes in two steps: SetJsnObjFromItemData builds the object, then its ToJson writes the
    ''' text with or without formatting, as WithFormat requests. If building fails, JsnText is left
    ''' unchanged. It is set to String.Empty only when an exception is caught.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
      Try
        Dim lJsnObj As IKsJsnConvert = Nothing
        If (SetJsnObjFromItemData(lJsnObj)) Then
          Return (lJsnObj.ToJson(JsnText, WithFormat))
        Else
          Return (False)
        End If
      Catch ex As Exception
        JsnText = String.Empty
        Return (False)
      End Try

      Return (False)
    End Function

    ''' <summary>
    ''' Reads only the row the reader is currently on. The caller must already have called Read, and
    ''' this method never advances the reader. A NULL or wrongly typed value in a mapped column
    ''' makes the Get call throw, which returns False with earlier columns already applied.
    ''' </summary>
    Public Function FromDataReader(Reader As SqlDataReader) As Boolean _
                                                            Implements ITmxDbReader.FromDataReader
      Try
        FromDataReader = True

        Dim lSalut As String
        Dim lPersID As String
        Dim lPersNr As Integer
        Dim lVorName As String
        lPersNr = 0
        lPersID = String.Empty
        lSalut = String.Empty
        lVorName = String.Empty

        With Reader
          For lColIdx As Integer = 0 To .FieldCount - 1
            ' Column names are lowered, and each name they are compared with is lowered too, so
            ' matching ignores case.
            Dim lColName As String = .GetName(lColIdx).ToLower

            ' Columns with empty branches are recognized but deliberately not used.
            If (lColName = "DataType".ToLower) Then

            ElseIf (lColName = "IDint32".ToLower) Then
              ' If a column name appears twice, the later column overwrites the earlier value.
              ID = .GetInt32(lColIdx)
            ElseIf (lColName = "PersNr".ToLower) Then
              lPersNr = .GetInt32(lColIdx)
            ElseIf (lColName = "PersID".ToLower) Then
              lPersID = .GetString(lColIdx)
            ElseIf (lColName = "fkNat".ToLower) Then

            ElseIf (lColName = "Sex".ToLower) Then

            ElseIf (lColName = "Rufname".ToLower) Then
              lSalut = .GetString(lColIdx)
            ElseIf (lColName = "Nachname".ToLower) Then
              Lastname = .GetString(lColIdx)
            ElseIf (lColName = "Vornamen".ToLower) Then
              lVorName = .GetString(lColIdx)
            ElseIf (lColName = "Titel".ToLower) Then

            ElseIf (lColName = "GebDat".ToLower) Then

            ElseIf (lColName = "GebOrt".ToLower) Then

            ElseIf (lColName = "GebLand".ToLower) Then

            ElseIf (lColName = "GebName".ToLower) Then

            ElseIf (lColName = "Eintritt".ToLower) Then

            ElseIf (lColName = "Austritt".ToLower) Then

            ElseIf (lColName = "StPflId".ToLower) Then

            ElseIf (lColName = "SvNr".ToLower) Then

            ElseIf (lColName = "userName".ToLower) Then
              Username = .GetString(lColIdx)
            ElseIf (lColName = "Bem".ToLower) Then

            ElseIf (lColName = "Locked".ToLower) Then

            ElseIf (lColName = "Deleted".ToLower) Then

            ElseIf (lColName = "RowHash".ToLower) Then

            ElseIf (lColName = "RowState".ToLower) Then

            ElseIf (lColName = "RowUser".ToLower) Then

            ElseIf (lColName = "RowComp".ToLower) Then

            ElseIf (lColName = "RowProg".ToLower) Then

            ElseIf (lColName = "RowTime".ToLower) Then

            ElseIf (lColName = "DataUser".ToLower) Then

            ElseIf (lColName = "DataComp".ToLower) Then

            ElseIf (lColName = "DataProg".ToLower) Then

            ElseIf (lColName = "DataTime".ToLower) Then

            End If

          Next

          ' The driver ID comes from PersNr when it is positive, for example 42 becomes "42";
          ' otherwise from PersID when that is not empty. If neither applies, DriverId keeps its
          ' previous value.
          If (lPersNr > 0) Then
            DriverId = lPersNr.ToString
          ElseIf (Not String.IsNullOrEmpty(lPersID)) Then
            DriverId = lPersID
          End If

          ' The first name comes from Rufname when that is present; otherwise from the first
          ' space-separated word of Vornamen. For example, "Anna Maria" gives "Anna".
          If (String.IsNullOrEmpty(lSalut)) Then
            Try
              ' Split always returns at least one element, so an empty Vornamen gives "", and a
              ' leading space such as " Anna" also gives "".
              Dim lNmes() As String = lVorName.Split(" ".ToCharArray())
              Firstname = lNmes(0)
            Catch ex As Exception
              ' "./." marks a first name that could not be derived.
              Firstname = "./."
            End Try
          Else
            Firstname = lSalut
          End If

        End With

      Catch ex As Exception
        ' Reaching the end of the method leaves the True assigned at its start as the result, even
        ' when the reader has no columns.
        Return (False)
      End Try

    End Function
#End Region

  End Class

  ''' <summary>
  ''' Per-driver figures keyed by driver ID: total, occupied and free kilometres, fare and duration,
  ''' all held as whole numbers and mapped to JSON the same way as the driver record.
  ''' </summary>
  Public Class TmxJsStDriverStatItem
    Implements IKsJsnItem

    Const cDTEFORMAT As String = "yyyyMMddHHmmss"

    Const cNmeDriverID As String = "driverID"
    Const cNmeKmTotal As String = "totalKm"
    Const cNmeKmOccpd As String = "occKm"
    Const cNmeKmFree As String = "freeKm"
    Const cNmeFare As String = "fare"
    Const cNmeDuration As String = "duration"

    Dim _DriverID As String = String.Empty
    Dim _KmTotal As Integer
    Dim _KmOccpd As Integer
    Dim _KmFree As Integer
    Dim _Fare As Integer
    Dim _Duration As Integer

    Sub New()

    End Sub

    Public Property DriverID As String
      Get
        Return _DriverID
      End Get
      Set(value As String)
        ' Nothing becomes "" and surrounding spaces are removed, matching the driver record's ID
        ' setter.
        _DriverID = (String.Empty & value).Trim()
      End Set
    End Property

    Public Property KmTotal As Integer
      Get
        Return _KmTotal
      End Get
      Set(value As Integer)
        _KmTotal = value
      End Set
    End Property

    Public Property KmOccupied As Integer
      Get
        Return _KmOccpd
      End Get
      Set(value As Integer)
        _KmOccpd = value
      End Set
    End Property

    Public Property KmFree As Integer
      Get
        Return _KmFree
      End Get
      Set(value As Integer)
        _KmFree = value
      End Set
    End Property

    Public Property Fare As Integer
      Get
        Return _Fare
      End Get
      Set(value As Integer)
        _Fare = value
      End Set
    End Property

    Public Property Duration As Integer
      Get
        Return _Duration
      End Get
      Set(value As Integer)
        _Duration = value
      End Set
    End Property

    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText

      Try
        Dim lJsnObj As New KsJsnObject()
        If (lJsnObj.FromJson(JsnText)) Then
          Return (SetItemDataFromJsnObj(lJsnObj))
        Else
          Return (False)
        End If
      Catch ex As Exception
        Return (False)
      End Try

      Return (False)
    End Function

    ''' <summary>
    ''' Reads the six keys in order, continuing even after a failed key. An object that is not a
    ''' KsJsnObject makes CType throw, which returns False.
    ''' </summary>
    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
      Try
        SetItemDataFromJsnObj = True

        Dim lObj As KsJsnObject
        lObj = CType(JsnObj, KsJsnObject)

        Dim lHandler As New TmxJsonObjHandler()
        Dim lSuccess As New FlgBoolean(True)
        lSuccess.TriggerTrue = False

        lSuccess.BoolVal = lHandler.GetValOfObjString(lObj, cNmeDriverID, DriverID)
        lSuccess.BoolVal = lHandler.GetValOfObjInt32(lObj, cNmeKmTotal, KmTotal)
        lSuccess.BoolVal = lHandler.GetValOfObjInt32(lObj, cNmeKmOccpd, KmOccupied)
        lSuccess.BoolVal = lHandler.GetValOfObjInt32(lObj, cNmeKmFree, KmFree)
        lSuccess.BoolVal = lHandler.GetValOfObjInt32(lObj, cNmeFare, Fare)
        lSuccess.BoolVal = lHandler.GetValOfObjInt32(lObj, cNmeDuration, Duration)

        SetItemDataFromJsnObj = lSuccess.BoolVal
      Catch ex As Exception
        Return (False)
      End Try

    End Function

    ''' <summary>
    ''' JsnObj receives the newly built object only when lSuccess reports success, and Nothing
    ''' otherwise or when an exception is caught.
    ''' </summary>
    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
      Try
        SetJsnObjFromItemData = True

        Dim lObj As New KsJsnObject()
        Dim lHandler As New TmxJsonObjHandler()
        Dim lSuccess As New FlgBoolean(True)
        lSuccess.TriggerTrue = False

        lSuccess.BoolVal = lHandler.SetValOfObjString(lObj, cNmeDriverID, DriverID)
        lSuccess.BoolVal = lHandler.SetValOfObjInt32(lObj, cNmeKmTotal, KmTotal)
        lSuccess.BoolVal = lHandler.SetValOfObjInt32(lObj, cNmeKmOccpd, KmOccupied)
        lSuccess.BoolVal = lHandler.SetValOfObjInt32(lObj, cNmeKmFree, KmFree)
        lSuccess.BoolVal = lHandler.SetValOfObjInt32(lObj, cNmeFare, Fare)
        lSuccess.BoolVal = lHandler.SetValOfObjInt32(lObj, cNmeDuration, Duration)

        If (lSuccess.BoolVal) Then
          JsnObj = lObj
        Else
          JsnObj = Nothing
        End If

        SetJsnObjFromItemData = lSuccess.BoolVal
      Catch ex As Exception
        JsnObj = Nothing
        SetJsnObjFromItemData = False
      End Try
    End Function

    ''' <summary>
    ''' Serializing goes through SetJsnObjFromItemData first, so text is written only when every
    ''' property maps successfully. JsnText is cleared only when an exception is caught.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
      Try
        Dim lJsnObj As IKsJsnConvert = Nothing
        If (SetJsnObjFromItemData(lJsnObj)) Then
          Return (lJsnObj.ToJson(JsnText, WithFormat))
        Else
          Return (False)
        End If
      Catch ex As Exception
        JsnText = String.Empty
        Return (False)
      End Try

      Return (False)
    End Function

  End Class

End Namespace
