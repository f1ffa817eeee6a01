' Holds one record keyed to a country (ID, country key and name, seven rates indexed 0 to 6, a
' From/UpTo range, and deleted and visible flags) and moves it over three paths. The TLV handler
' members write and read a QuavitoParameters string tagged with cDEXTYPE, naming the rates
' VatRate0 to VatRate6. The IKsDataAccess members use a KsDataRow with other names (Von, Bis,
' MwSt1 to MwSt6, Deleted, Visible) and carry rates 1 to 6 only. MyClone, MyCloneStrB64 and
' Deserial copy the whole object through BinaryFormatter.
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.FktHdl
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.Data
Imports System.Runtime.Serialization

Namespace Misc

  <Serializable()> _
  Public Class QuavitoVatDataItem
    Implements IQuavitoTTLVHandler
    Implements ObleZa.Common.Server.Data.IKsDataAccess

#Region "Tag ID"
    Private Const cDEXTYPE As String = "QuavitoVatDataItemQuavitoTlv"
    Private Const cNUMTAG As Integer = &H32D00
    Public ReadOnly Property DexDataType As String Implements IQuavitoTTLVHandler.DexDataType
      Get
        Return cDEXTYPE
      End Get
    End Property
    ''' <summary>
    ''' Reads parameters by name and assigns the backing fields directly, so the setters' trimming,
    ''' DateConditioning and negative-rate rule do not apply. _ID and _fkCountry are the backing
    ''' fields of the auto-properties. An exception returns False and leaves already assigned values
    ''' in place.
    ''' </summary>
    Public Function LoadFromTranspData(Data As String) As Boolean Implements IQuavitoTTLVHandler.LoadFromTranspData
      Try
        LoadFromTranspData = True
        With New QuavitoParameters(Data)
          _ID = .ParamByName("ID").Int32
          _fkCountry = .ParamByName("fkCountry").Int32
          _CountryName = .ParamByName("CountryName").String
          _From = .ParamByName("From").Date
          _UpTo = .ParamByName("UpTo").Date
          _Deleted = .ParamByName("IsDeleted").Boolean
          _Visible = .ParamByName("IsVisible").Boolean
          ' The bounds of _VatRates(6) give indexes 0 to 6, so seven parameters, VatRate0 to
          ' VatRate6, are read, matching the names MakeTransportData writes.
          For i As Integer = _VatRates.GetLowerBound(0) To _VatRates.GetUpperBound(0)
            _VatRates(i) = .ParamByName("VatRate" & i.ToString).Decimal
          Next i
        End With
      Catch ex As Exception
        Return False
      End Try
    End Function
    ''' <summary>
    ''' Writes every field in a fixed order under the names LoadFromTranspData reads. ID, fkCountry
    ''' and the rates are added without an explicit data type, the rest with one. Any exception
    ''' gives an empty string.
    ''' </summary>
    Public Function MakeTransportData() As String Implements IQuavitoTTLVHandler.MakeTransportData
      Try
        With New QuavitoParameters
          .DataType = cDEXTYPE
          .Add(New QuavitoParamItem("ID", _ID))
          .Add(New QuavitoParamItem("fkCountry", _fkCountry))
          .Add(New QuavitoParamItem("CountryName", _CountryName, QuavitoParamDataTypes.strgQuavitoParamDataType))
          For i As Integer = _VatRates.GetLowerBound(0) To _VatRates.GetUpperBound(0)
            .Add(New QuavitoParamItem("VatRate" & i.ToString, _VatRates(i)))
          Next i
          .Add(New QuavitoParamItem("From", _From, QuavitoParamDataTypes.datetimeQuavitoParamDataType))
          .Add(New QuavitoParamItem("UpTo", _UpTo, QuavitoParamDataTypes.datetimeQuavitoParamDataType))
          .Add(New QuavitoParamItem("IsDeleted", _Deleted, QuavitoParamDataTypes.boolQuavitoParamDataType))
          .Add(New QuavitoParamItem("IsVisible", _Visible, QuavitoParamDataTypes.boolQuavitoParamDataType))
          Return .ToString
        End With
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function
    Public ReadOnly Property TagNumeric As Integer Implements IQuavitoTTLVHandler.TagNumeric
      Get
        Return cNUMTAG
      End Get
    End Property
#End Region

#Region " Object Declarations"
    Private _thrdObj As New Object
#End Region

#Region " Properties And Stuff "
    Public Property ID As Integer
    Public Property fkCountry As Integer

    Private _CountryName As String = String.Empty
    Public Property CountryName As String
      Get
        Return _CountryName
      End Get
      Set(value As String)
        _CountryName = (String.Empty & value).Trim
      End Set
    End Property

    ''' <summary>
    ''' Upper bound 6 means seven rates, index 0 included.
    ''' </summary>
    Private _VatRates(6) As Decimal
    ''' <summary>
    ''' Default property, so Me(1) reaches it. Reads outside 0 to 6 return zero, and writes outside
    ''' that range or below zero are dropped: item(7) = 5 does nothing, item(2) = -1 leaves rate 2
    ''' unchanged, and item(9) reads 0.
    ''' </summary>
    Default Public Property VatRates(Index As Integer) As Decimal
      Get
        Select Case Index
          Case 0 To 6
            Return _VatRates(Index)
          Case Else
            Return Decimal.Zero
        End Select
      End Get
      Set(value As Decimal)
        Select Case Index
          Case 0 To 6
            If value >= Decimal.Zero Then
              _VatRates(Index) = value
            End If
        End Select
      End Set
    End Property

    Private _From As Date = #1/1/1900#
    Public Property From As Date
      Get
        Return _From
      End Get
      Set(value As Date)
        ' FromKsData and direct assignment go through DateConditioning; the transport load writes
        ' _From without it.
        _From = QuavitoGlobalConsts.DateConditioning(value)
      End Set
    End Property

    Private _UpTo As Date = #1/1/2100#
    Public Property UpTo As Date
      Get
        Return _UpTo
      End Get
      Set(value As Date)
        _UpTo = QuavitoGlobalConsts.DateConditioning(value)
      End Set
    End Property

    Private _Deleted As Boolean = False
    Public Property IsDeleted As Boolean
      Get
        Return _Deleted
      End Get
      Set(value As Boolean)
        _Deleted = value
      End Set
    End Property

    ''' <summary>
    ''' New items start visible and not deleted.
    ''' </summary>
    Private _Visible As Boolean = True
    Public Property IsVisible As Boolean
      Get
        Return _Visible
      End Get
      Set(value As Boolean)
        _Visible = value
      End Set
    End Property
#End Region

#Region " Common Methods "
    ''' <summary>
    ''' Deep copy by a BinaryFormatter round trip in memory, taken under the instance lock. Any
    ''' failure returns Nothing.
    ''' </summary>
    Public Function MyClone() As QuavitoVatDataItem
      SyncLock _thrdObj
        Try
          Dim bformat As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
          Dim stream = New IO.MemoryStream
          bformat.Serialize(stream, Me)
          stream.Position = 0
          Return bformat.Deserialize(stream)
        Catch ex As Exception
          Return Nothing
        End Try
      End SyncLock
    End Function
    ''' <summary>
    ''' Base64 form of the same serialization, as read back by Deserial(String).
    ''' </summary>
    Public Function MyCloneStrB64() As String
      SyncLock _thrdObj
        Try
          Dim bformat As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
          Dim stream = New IO.MemoryStream
          bformat.Serialize(stream, Me)
          stream.Position = 0
          Return Convert.ToBase64String(stream.ToArray)
        Catch ex As Exception
          Return String.Empty
        End Try
      End SyncLock
    End Function
    Public Shared Function Deserial(DataB64 As String) As QuavitoVatDataItem
      Try
        Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function
    Public Shared Function Deserial(Data As Byte()) As QuavitoVatDataItem
      Try
        Return Deserial(New IO.MemoryStream(Data))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function
    Public Shared Function Deserial(MS As IO.MemoryStream) As QuavitoVatDataItem
      Try
        Dim bf1 As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf1.Binder = New OwnTypeBinder
        ' Rewinds before reading. A root object of another allowed type fails the DirectCast and
        ' yields Nothing.
        MS.Position = 0
        Return DirectCast(bf1.Deserialize(MS), QuavitoVatDataItem)
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ' Only the types this class is made of may be read back from a stream.
    Private NotInheritable Class OwnTypeBinder
      Inherits SerializationBinder
      Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        ' Compared by full type name only. The list follows the field types: Object for the lock,
        ' Decimal() for the rates, and Boolean for the flags. Other names throw, and Deserial
        ' returns Nothing.
        For Each AllowedType As Type In {GetType(QuavitoVatDataItem), GetType(Object), GetType(String), GetType(Integer), GetType(Decimal), GetType(Decimal()), GetType(Date), GetType(Boolean)}
          If AllowedType.FullName = typeName Then Return AllowedType
        Next
        Throw New SerializationException("Type not allowed: " & typeName)
      End Function
    End Class
#End Region

#Region " Constructor "
    Public Sub New()
      ' leer
    End Sub
    ''' <summary>
    ''' The load result is discarded, so a bad string leaves an item with defaults or with the
    ''' values read before the failure.
    ''' </summary>
    Public Sub New(QuavitoTlvDataString As String)

      LoadFromTranspData(QuavitoTlvDataString)

    End Sub
#End Region

#Region " My Way To Exchange Data "
    ''' <summary>
    ''' Maps fields by case-insensitive name through the setters, so Von and Bis pass
    ''' DateConditioning, MwSt1 to MwSt6 fill rates 1 to 6, negative rates are ignored and unknown
    ''' names are skipped. Rate 0 is never set here. The first field that throws ends the loop with
    ''' False, keeping earlier fields; a Nothing row also gives False.
    ''' </summary>
    Public Function FromKsData(Row As KsDataRow) As Boolean Implements IKsDataAccess.FromKsData
      Try
        With Row
          For i As Integer = 1 To .FieldCount
            Select Case .GetNameOfField(i).ToLower
              Case "ID".ToLower : ID = .Field(i).GetInt32
              Case "fkCountry".ToLower : fkCountry = .Field(i).GetInt32
              Case "CountryName".ToLower : CountryName = .Field(i).GetString
              Case "Von".ToLower : From = .Field(i).GetDateTime
              Case "Bis".ToLower : UpTo = .Field(i).GetDateTime
              Case "MwSt1".ToLower : Me(1) = .Field(i).GetDecimal
              Case "MwSt2".ToLower : Me(2) = .Field(i).GetDecimal
              Case "MwSt3".ToLower : Me(3) = .Field(i).GetDecimal
              Case "MwSt4".ToLower : Me(4) = .Field(i).GetDecimal
              Case "MwSt5".ToLower : Me(5) = .Field(i).GetDecimal
              Case "MwSt6".ToLower : Me(6) = .Field(i).GetDecimal
              Case "Deleted".ToLower : IsDeleted = .Field(i).GetBoolean
              Case "Visible".ToLower : IsVisible = .Field(i).GetBoolean
            End Select
          Next i
        End With
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function
    Public Function FromKsData(RowSet As KsDataRowSet) As Boolean Implements IKsDataAccess.FromKsData
      Return False
    End Function
    ''' <summary>
    ''' Appends the fields to the caller's row, or to a new row when it is Nothing; the caller
    ''' receives that row through ByRef. Names match FromKsData, rate 0 is not written, and any
    ''' exception returns False.
    ''' </summary>
    Public Function ToKsData(ByRef Row As KsDataRow) As Boolean Implements IKsDataAccess.ToKsData
      Try
        If Row Is Nothing Then
          Row = New KsDataRow
        End If
        With Row
          .AddField("ID", ID)
          .AddField("fkCountry", fkCountry)
          .AddField("CountryName", CountryName)
          .AddField("Von", From)
          .AddField("Bis", UpTo)
          .AddField("MwSt1", Me(1))
          .AddField("MwSt2", Me(2))
          .AddField("MwSt3", Me(3))
          .AddField("MwSt4", Me(4))
          .AddField("MwSt5", Me(5))
          .AddField("MwSt6", Me(6))
          .AddField("Deleted", IsDeleted)
          .AddField("Visible", IsVisible)
        End With
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function
    Public Function ToKsData(ByRef RowSet As KsDataRowSet) As Boolean Implements IKsDataAccess.ToKsData
      Return False
    End Function
#End Region

  End Class

End Namespace
