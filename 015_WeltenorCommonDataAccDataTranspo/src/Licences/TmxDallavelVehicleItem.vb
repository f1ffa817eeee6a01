' Holds one vehicle record, with its linked Tim and licence data, as read-only values. These
' values can be filled from a SQL row or from JSON, and written back out as JSON. FromDataReader
' maps database column names onto the private fields. SetItemDataFromJsnObj and
' SetJsnObjFromItemData map the same fields to a separate set of JSON key names held in the
' constants. FromJsonText parses text and hands the object to SetItemDataFromJsnObj, and
' ToJsonText builds the object with SetJsnObjFromItemData before rendering it. All five load and
' save methods catch exceptions and report failure only through their Boolean result.
Imports TmxBase01.Tools.Misc20xx.TmxStrings
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.DataAcc.Interfaces

Namespace Licences
<TmxCodeInfo("Alex Sample", "2014-12-05", "1.0.0", LastChangeDesc:="")> _
Public Class TmxDallavelVehicleItem
  Implements ITmxDbReader
  Implements IKsJsnItem
#Region "Kostanten"
  Public Const MyApiType As String = "TmxVhclItm"
  Const cDteFmt As String = "ISO8601"
  ''' <summary>
  ''' These are the key names used in the JSON form. Only cNmeVhclIdx and cNmeTimTpId also serve as
  ''' column names in FromDataReader; every other column there is matched by its own literal, so
  ''' renaming a key here leaves the database mapping unchanged.
  ''' </summary>
  Const cNmeVhclIdx As String = "ID"
  Const cNmeVhclFrom As String = "VhclFrom"
  Const cNmeVhclUpTo As String = "VhclUpTo"
  Const cNmeVhclLcnc As String = "VhclLicence"
  Const cNmeVhclDelt As String = "VhclDeleted"
  Const cNmeTimID As String = "TimID"
  Const cNmeTimFrom As String = "TimFrom"
  Const cNmeTimUpTo As String = "TimUpTo"
  Const cNmeTimTpId As String = "TpID"
  Const cNmeTimTpNr As String = "TpIdNr"
  Const cNmeCrtUpTo As String = "CertUpTo"
  Const cNmeLceID As String = "LicenceID"
  Const cNmeLceText As String = "LicenceStr"
  Const cNmeLceNmbr As String = "LicenceNbr"
  Const cNmeLceFrom As String = "LicenceFrom"
  Const cNmeLceUpTo As String = "LicenceUpTo"
#End Region
#Region "Felder"

  Dim _FID As Integer
  ''' <summary>
  ''' Filled only by FromDataReader. Neither JSON method reads or writes it, so loading from JSON
  ''' leaves it as it was, and the JSON output omits it.
  ''' </summary>
  Dim _CltID As Integer
  ''' <summary>
  ''' These 1900 and 2100 defaults are what a date keeps when FromDataReader finds no column for it.
  ''' </summary>
  Dim _Fvon As Date = #1/1/1900#
  Dim _Fbis As Date = #1/1/2100#
  Dim _Kennz As String = String.Empty
  Dim _Deleted As Boolean = False
  Dim _TID As Integer
  Dim _TpID As String = String.Empty
  Dim _TpIdNr As Integer = 0
  Dim _Tvon As Date = #1/1/1900#
  Dim _Tbis As Date = #1/1/2100#
  Dim _CertBis As Date = #1/1/2100#
  Dim _KID As Integer
  Dim _KonzID As String = String.Empty
  Dim _KonzNr As Integer = 0
  Dim _Kvon As Date = #1/1/1900#
  Dim _Kbis As Date = #1/1/2100#
#End Region
#Region "Eigenschaften und Methoden"


  ''' <summary>
  ''' Every property is read-only, so an instance changes only through FromDataReader or
  ''' SetItemDataFromJsnObj.
  ''' </summary>
  Public ReadOnly Property VehicleID() As Integer
    Get
      Return _FID
    End Get
  End Property
  Public ReadOnly Property ClientID() As Integer
    Get
      Return _CltID
    End Get
  End Property
  Public ReadOnly Property VehicleFrom() As Date
    Get
      Return _Fvon
    End Get
  End Property
  Public ReadOnly Property VehicleUpTo() As Date
    Get
      Return _Fbis
    End Get
  End Property
  Public ReadOnly Property VehicleLicence() As String
    Get
      Return _Kennz
    End Get
  End Property
  Public ReadOnly Property VehicleDeleted() As Boolean
    Get
      Return _Deleted
    End Get
  End Property
  Public ReadOnly Property TimID() As Integer
    Get
      Return _TID
    End Get
  End Property
  Public ReadOnly Property TpID() As String
    Get
      Return _TpID
    End Get
  End Property
  Public ReadOnly Property TpIdNr() As Integer
    Get
      Return _TpIdNr
    End Get
  End Property
  Public ReadOnly Property TimFrom() As Date
    Get
      Return _Tvon
    End Get
  End Property
  Public ReadOnly Property TimUpTo() As Date
    Get
      Return _Tbis
    End Get
  End Property
  Public ReadOnly Property LicenceID() As Integer
    Get
      Return _KID
    End Get
  End Property
  Public ReadOnly Property LicenceStr() As String
    Get
      Return _KonzID
    End Get
  End Property
  Public ReadOnly Property LicenceNbr() As Integer
    Get
      Return _KonzNr
    End Get
  End Property
  Public ReadOnly Property LicenceFrom() As Date
    Get
      Return _Kvon
    End Get
  End Property
  Public ReadOnly Property LicenceUpTo() As Date
    Get
      Return _Kbis
    End Get
  End Property

  ''' <summary>
  ''' Reads only the reader's current row, so the caller must already have called Read; without a
  ''' current row the first getter throws and the result is False. Column names are compared after
  ''' lowering both sides, so a column named "FZGVON" still lands in _Fvon. Columns with no matching
  ''' case are skipped, and their fields keep earlier values.
  ''' </summary>
  Public Function FromDataReader(ByVal Reader As System.Data.SqlClient.SqlDataReader) As Boolean Implements ITmxDbReader.FromDataReader
    Dim myRet As Boolean
    Try
      myRet = True
      With Reader
        ' Fields are assigned in column order. If a later column fails, for example a DBNull in
        ' KID makes GetInt32 throw, the method returns False while fields from earlier columns are
        ' already overwritten. If two columns share a name, the later one wins.
        For i As Integer = 0 To .FieldCount - 1
          Select Case .GetName(i).ToLower
            Case cNmeVhclIdx.ToLower
              _FID = .GetInt32(i)
            Case "CltID".ToLower
              _CltID = .GetInt32(i)
            Case "FzgVon".ToLower
              _Fvon = .GetDateTime(i)
            Case "FzgBis".ToLower
              _Fbis = .GetDateTime(i)
            Case "Kennz".ToLower
              _Kennz = .GetString(i)
            Case "FzgDel".ToLower
              _Deleted = .GetBoolean(i)
            Case "TID".ToLower
              _TID = .GetInt32(i)
            Case cNmeTimTpId.ToLower
              _TpID = .GetString(i)
            Case "TpIDNr".ToLower
              _TpIdNr = .GetInt32(i)
            Case "TimVon".ToLower
              _Tvon = .GetDateTime(i)
            Case "TimBis".ToLower
              _Tbis = .GetDateTime(i)
            Case "CrtBis".ToLower
              _CertBis = .GetDateTime(i)
            Case "KID".ToLower
              _KID = .GetInt32(i)
            Case "KonzID".ToLower
              _KonzID = .GetString(i)
            Case "KonzNR".ToLower
              _KonzNr = .GetInt32(i)
            Case "KnzVon".ToLower
              _Kvon = .GetDateTime(i)
            Case "KnzBis".ToLower
              _Kbis = .GetDateTime(i)
          End Select
        Next
      End With
    Catch ex As Exception
      myRet = False
    End Try
    Return myRet
  End Function

  ''' <summary>
  ''' A parse failure returns False before any field is touched; only a successful parse reaches
  ''' SetItemDataFromJsnObj.
  ''' </summary>
  Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
    Try
      Dim myObj As New KsJsnObject
      If myObj.FromJson(JsnText) Then
        Return Me.SetItemDataFromJsnObj(myObj)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' JsnObj must really be a KsJsnObject; any other IKsJsnConvert fails the cast and yields False
  ''' through the Catch.
  ''' </summary>
  Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
    Dim myRet As Boolean
    Try
      myRet = True
      Dim myJsnObj As KsJsnObject = CType(JsnObj, KsJsnObject)
      Dim myTmxJsnObj = New TmxJsonObjHandler
      ' All fifteen getters run in turn with no early exit. The result is whatever BoolVal holds
      ' after the last assignment, so how single failures combine is settled by FlgBoolean's
      ' setter with TriggerTrue turned off.
      With New FlgBoolean(True)
        .TriggerTrue = False
          .BoolVal = myTmxJsnObj.GetValOfObjInt32(myJsnObj, cNmeVhclIdx, _FID)
          ' Dates use the cDteFmt format name in both directions, which keeps dates written by
          ' SetJsnObjFromItemData readable here.
          .BoolVal = myTmxJsnObj.GetValOfObjDate(myJsnObj, cNmeVhclFrom, cDteFmt, _Fvon)
          .BoolVal = myTmxJsnObj.GetValOfObjDate(myJsnObj, cNmeVhclUpTo, cDteFmt, _Fbis)
          .BoolVal = myTmxJsnObj.GetValOfObjString(myJsnObj, cNmeVhclLcnc, _Kennz)
          .BoolVal = myTmxJsnObj.GetValOfObjBool(myJsnObj, cNmeVhclDelt, _Deleted)
          .BoolVal = myTmxJsnObj.GetValOfObjInt32(myJsnObj, cNmeTimID, _TID)
          .BoolVal = myTmxJsnObj.GetValOfObjString(myJsnObj, cNmeTimTpId, _TpID)
          .BoolVal = myTmxJsnObj.GetValOfObjInt32(myJsnObj, cNmeTimTpNr, _TpIdNr)
          .BoolVal = myTmxJsnObj.GetValOfObjDate(myJsnObj, cNmeTimFrom, cDteFmt, _Tvon)
          .BoolVal = myTmxJsnObj.GetValOfObjDate(myJsnObj, cNmeTimUpTo, cDteFmt, _Tbis)
          .BoolVal = myTmxJsnObj.GetValOfObjInt32(myJsnObj, cNmeLceID, _KID)
          .BoolVal = myTmxJsnObj.GetValOfObjString(myJsnObj, cNmeLceText, _KonzID)
          .BoolVal = myTmxJsnObj.GetValOfObjInt32(myJsnObj, cNmeLceNmbr, _KonzNr)
          .BoolVal = myTmxJsnObj.GetValOfObjDate(myJsnObj, cNmeLceFrom, cDteFmt, _Kvon)
          .BoolVal = myTmxJsnObj.GetValOfObjDate(myJsnObj, cNmeLceUpTo, cDteFmt, _Kbis)
        myRet = .BoolVal
      End With
    Catch ex As Exception
      myRet = False
    End Try
    Return myRet
  End Function

  ''' <summary>
  ''' A fresh KsJsnObject is built and given to the caller only when the final flag is True. On a
  ''' False flag or an exception, JsnObj is set to Nothing, so callers can test for Nothing as well
  ''' as the result.
  ''' </summary>
  Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
    Dim myRet As Boolean
    Try
      myRet = True
      Dim TmxKsObj = New KsJsnObject
      Dim TmxObjHnl As New TmxJsonObjHandler
      With New FlgBoolean(True)
        .TriggerTrue = False
          .BoolVal = TmxObjHnl.SetValOfObjInt32(TmxKsObj, cNmeVhclIdx, _FID)
          .BoolVal = TmxObjHnl.SetValOfObjDate(TmxKsObj, cNmeVhclFrom, cDteFmt, _Fvon)
          .BoolVal = TmxObjHnl.SetValOfObjDate(TmxKsObj, cNmeVhclUpTo, cDteFmt, _Fbis)
          .BoolVal = TmxObjHnl.SetValOfObjString(TmxKsObj, cNmeVhclLcnc, _Kennz)
          .BoolVal = TmxObjHnl.SetValOfObjBool(TmxKsObj, cNmeVhclDelt, _Deleted)
          .BoolVal = TmxObjHnl.SetValOfObjInt32(TmxKsObj, cNmeTimID, _TID)
          .BoolVal = TmxObjHnl.SetValOfObjString(TmxKsObj, cNmeTimTpId, _TpID)
          .BoolVal = TmxObjHnl.SetValOfObjInt32(TmxKsObj, cNmeTimTpNr, _TpIdNr)
          .BoolVal = TmxObjHnl.SetValOfObjDate(TmxKsObj, cNmeTimFrom, cDteFmt, _Tvon)
          .BoolVal = TmxObjHnl.SetValOfObjDate(TmxKsObj, cNmeTimUpTo, cDteFmt, _Tbis)
          .BoolVal = TmxObjHnl.SetValOfObjInt32(TmxKsObj, cNmeLceID, _KID)
          .BoolVal = TmxObjHnl.SetValOfObjString(TmxKsObj, cNmeLceText, _KonzID)
          .BoolVal = TmxObjHnl.SetValOfObjInt32(TmxKsObj, cNmeLceNmbr, _KonzNr)
          .BoolVal = TmxObjHnl.SetValOfObjDate(TmxKsObj, cNmeLceFrom, cDteFmt, _Kvon)
          .BoolVal = TmxObjHnl.SetValOfObjDate(TmxKsObj, cNmeLceUpTo, cDteFmt, _Kbis)

        If .BoolVal Then
          JsnObj = TmxKsObj
        Else
          JsnObj = Nothing
        End If
        myRet = .BoolVal
      End With
    Catch ex As Exception
      JsnObj = Nothing
      myRet = False
    End Try
    Return myRet
  End Function

  ''' <summary>
  ''' A False from SetJsnObjFromItemData returns without touching JsnText, so the caller's previous
  ''' string survives; only the exception path clears it to empty.
  ''' </summary>
  Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
    Try
      Dim myObj As IKsJsnConvert = Nothing
      If Me.SetJsnObjFromItemData(myObj) Then
        Return myObj.ToJson(JsnText, WithFormat)
      Else
        Return False
      End If
    Catch ex As Exception
      JsnText = String.Empty
      Return False
    End Try
  End Function
#End Region
End Class
End Namespace
