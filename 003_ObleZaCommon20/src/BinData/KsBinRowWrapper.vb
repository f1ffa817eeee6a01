' Wraps a KsBinDataRow so callers can read and write named fields as typed values without handling
' a missing row or field themselves. Reads go through the typed GetValue functions into the
' private GetValue. GetValue may create the row on demand and, if enabled, add a missing field;
' the typed caller then stores that type's default through SetValueToRow. Writes go through
' SetValueToRow, which compares the new value with the stored one to decide whether data changed.
' Both paths share the _DataChanged flag and call the change delegate when a call flips that flag.
Imports ObleZa.Common20.Data

Namespace BinData

Public Class KsBinRowWrapper
  Private _MyRow As KsBinDataRow = Nothing
  ''' <summary>
  ''' When True, SetValueToRow adds a missing field to the row before writing to it.
  ''' </summary>
  Private _OnWriteAddFieldIfMiss As Boolean
  ''' <summary>
  ''' When True, reading a missing field adds it to the row, marks the data changed and then stores
  ''' the getter's default value.
  ''' </summary>
  Private _OnReadAddFieldIfMiss As Boolean
  ''' <summary>
  ''' Lets GetValue and SetValueToRow create an empty KsBinDataRow when none is held; it stays True
  ''' unless the four-argument constructor or CreateRowIfNothing sets it False.
  ''' </summary>
  Private _AllowCreateRow As Boolean = True
  ''' <summary>
  ''' Set False only by the constructors and afterwards only ever set True, so once a change is
  ''' recorded it stays recorded.
  ''' </summary>
  Private _DataChanged As Boolean = False
  ''' <summary>
  ''' Invoked without arguments when a GetValue or SetValueToRow call flips _DataChanged; because
  ''' the flag never returns to False, it fires at most once per wrapper.
  ''' </summary>
  Private _DlgtChanged As KsBinRowWrappDataChangeNotificationDelegate


  ''' <summary>
  ''' Starts with no row, row creation on and both add-if-missing flags off.
  ''' </summary>
  Public Sub New()

  End Sub

  ''' <summary>
  ''' The row may be Nothing; both add-if-missing flags stay False.
  ''' </summary>
  Public Sub New(ByVal Row As KsBinDataRow)
    _MyRow = Row
    _DataChanged = False
  End Sub

  Public Sub New(ByVal AllowAddOnWrite As Boolean, ByVal AllowAddOnRead As Boolean)
    _AllowCreateRow = True
    _OnWriteAddFieldIfMiss = AllowAddOnWrite
    _OnReadAddFieldIfMiss = AllowAddOnRead
    _DataChanged = False
  End Sub

  Public Sub New(ByVal Row As KsBinDataRow, ByVal AllowAddOnWrite As Boolean)
    _MyRow = Row
    _AllowCreateRow = True
    _OnWriteAddFieldIfMiss = AllowAddOnWrite
    _OnReadAddFieldIfMiss = False
    _DataChanged = False
  End Sub

  Public Sub New(ByVal Row As KsBinDataRow, ByVal AllowAddOnWrite As Boolean, ByVal AllowAddOnRead As Boolean)
    _MyRow = Row
    _AllowCreateRow = True
    _OnWriteAddFieldIfMiss = AllowAddOnWrite
    _OnReadAddFieldIfMiss = AllowAddOnRead
    _DataChanged = False
  End Sub


  Public Sub New(ByVal Row As KsBinDataRow, ByVal AllowCreate As Boolean, ByVal AllowAddOnWrite As Boolean, ByVal AllowAddOnRead As Boolean)
    _MyRow = Row
    _AllowCreateRow = AllowCreate
    _OnWriteAddFieldIfMiss = AllowAddOnWrite
    _OnReadAddFieldIfMiss = AllowAddOnRead
    _DataChanged = False
  End Sub


  Public Property OnWriteAddfileIfMiss As Boolean
    Get
      Return _OnWriteAddFieldIfMiss
    End Get
    Set(ByVal Value As Boolean)
      _OnWriteAddFieldIfMiss = Value
    End Set
  End Property

  Public Property OnReadAddfileIfMiss As Boolean
    Get
      Return _OnReadAddFieldIfMiss
    End Get
    Set(ByVal Value As Boolean)
      _OnReadAddFieldIfMiss = Value
    End Set
  End Property

  Public Property CreateRowIfNothing As Boolean
    Get
      Return _AllowCreateRow
    End Get
    Set(ByVal Value As Boolean)
      _AllowCreateRow = Value
    End Set
  End Property

  Public Property dlgtDataChangeNotification As KsBinRowWrappDataChangeNotificationDelegate
    Get
      Return Me._DlgtChanged
    End Get
    Set(ByVal value As KsBinRowWrappDataChangeNotificationDelegate)
      Me._DlgtChanged = value
    End Set
  End Property

  ''' <summary>
  ''' There is no reset, so this reports any change since construction.
  ''' </summary>
  Public Readonly Property DataChanged As Boolean
    Get
      Return Me._DataChanged
    End Get
  End Property

  ''' <summary>
  ''' Stays Nothing until a row is passed in or GetValue or SetValueToRow creates one.
  ''' </summary>
  Public ReadOnly Property MyRow As KsBinDataRow
    Get
      Return _MyRow
    End Get
  End Property

  Public ReadOnly Property HasRow As Boolean
    Get
      Return Not _MyRow Is Nothing
    End Get
  End Property

  ''' <summary>
  ''' Never creates a row; it gives False when no row is held or when the row's own lookup throws.
  ''' </summary>
  Public Function ContainsField(ByVal Name As String) As Boolean

    Try
      Return Me._MyRow IsNot Nothing AndAlso Me._MyRow.ContainsField(Name)
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns True when the value was stored. It returns False for a blank name, a Nothing value, an
  ''' unlisted type or any exception. Each supported type compares the old typed value with the new
  ''' one and ORs the result into _DataChanged, so writing an equal value leaves the flag and the
  ''' notification untouched.
  ''' </summary>
  Public Function SetValueToRow(ByVal Name As String, ByVal Value As Object) As Boolean
    Dim tmpEntry As Common20.BinData.KsBinNamedValue
    ' Snapshot that the Finally block compares with the flag to see whether this call flipped it.
    Dim HadChanged As Boolean = Me._DataChanged
    Try
      SetValueToRow = True

      ' Concatenating with String.Empty turns a Nothing name into an empty string before trimming.
      ' For example, Nothing becomes "" and is rejected, while " Foo " becomes "Foo".
      Name = (String.Empty & Name).Trim
      If String.IsNullOrEmpty(Name) Then
        SetValueToRow = False
        Exit Function
      End If

      If Value Is Nothing Then
        SetValueToRow = False
        Exit Function
      End If


      ' Falls kein DataRow-Objekt da ist beim Schreiben
      If (_MyRow Is Nothing) And _AllowCreateRow Then
        ' Reached only when no row is held and creation is allowed; with no row and creation off,
        ' the field lookup below ends in the Catch, which returns False.
        If _AllowCreateRow Then
          _MyRow = New KsBinDataRow
        Else
          Return False
        End If
      End If

      ' A missing field is added as an empty KsBinNamedValue only when _OnWriteAddFieldIfMiss is
      ' set, and adding it counts as a change before any value is compared.
      If (Not _MyRow.ContainsField(Name)) And _OnWriteAddFieldIfMiss Then
        If _OnWriteAddFieldIfMiss Then
          Dim value1 As New KsBinNamedValue
          value1.Name = Name
          _MyRow.Add(value1)
          Me._DataChanged = True
        Else
          SetValueToRow = False
          Exit Function
        End If
      End If

      tmpEntry = Me._MyRow.Field(Name)


      ' Dispatch uses the exact runtime type of Value; an unlisted type returns False without
      ' storing, yet a field added above still counts as a change.
      Select Case Value.GetType
        Case GetType(Boolean)
          _DataChanged = _DataChanged Or (tmpEntry.ValueBool <> CBool(Value))

        Case GetType(Byte)
          _DataChanged = _DataChanged Or (tmpEntry.ValueByte <> CByte(Value))

        Case GetType(Byte())
          Dim bb() As Byte
          Dim i, iFrom, iValFrom As Integer


          ' Arrays are compared by content. A missing stored array or a different length counts as
          ' a change; otherwise bytes are compared pairwise from each array's lower bound. For
          ' example, {1,2,3} against {1,2,4} differs at the third byte.
          If tmpEntry.ValueBytes Is Nothing Then
            _DataChanged = True
            bb = CType(Value, Byte())

          Else
            bb = CType(Value, Byte())
            If tmpEntry.ValueBytes.Length <> bb.Length Then
              _DataChanged = True
            Else
              iFrom = tmpEntry.ValueBytes.GetLowerBound(0)
              iValFrom = bb.GetLowerBound(0)
              For i = 0 To tmpEntry.ValueBytes.Length - 1
                _DataChanged = _DataChanged Or (tmpEntry.ValueBytes(iFrom + i) <> bb(iValFrom + i))
              Next i
            End If
          End If

          tmpEntry.ValueBytes = bb

        Case GetType(SByte)
          _DataChanged = _DataChanged Or (tmpEntry.ValueSByte <> CSByte(Value))

        Case GetType(DateTime)
          Dim dtVal As DateTime = CDate(Value)
          _DataChanged = _DataChanged Or (tmpEntry.ValueDate <> dtVal)

        Case GetType(Decimal)
          _DataChanged = _DataChanged Or (tmpEntry.ValueDecimal <> CDec(Value))

        Case GetType(Double)
          _DataChanged = _DataChanged Or (tmpEntry.ValueDouble <> CDbl(Value))

        Case GetType(Short)
          _DataChanged = _DataChanged Or (tmpEntry.ValueInt16 <> CShort(Value))

        Case GetType(Integer)
          _DataChanged = _DataChanged Or (tmpEntry.ValueInt32 <> CInt(Value))

        Case GetType(Long)
          _DataChanged = _DataChanged Or (tmpEntry.ValueInt64 <> CLng(Value))

        Case GetType(Single)
          _DataChanged = _DataChanged Or (tmpEntry.ValueSingle <> CSng(Value))

        Case GetType(String)
          Try
            _DataChanged = _DataChanged Or (tmpEntry.ValueString <> CStr(Value))
          Catch ex As Exception
            _DataChanged = True
          End Try



        Case GetType(TimeSpan)
          Me._DataChanged = Me._DataChanged Or (tmpEntry.ValueTimeSpan <> CType(Value, TimeSpan))

        Case GetType(UShort)
          _DataChanged = _DataChanged Or (tmpEntry.ValueUInt16 <> CUShort(Value))

        Case GetType(UInteger)
          _DataChanged = _DataChanged Or (tmpEntry.ValueUInt32 <> CUInt(Value))

        Case GetType(ULong)
          _DataChanged = _DataChanged Or (tmpEntry.ValueUInt64 <> CULng(Value))


        Case Else
          Return False
      End Select


      ' Each supported type ends here and stores the original object through the untyped Value
      ' property.
      tmpEntry.Value = Value

    Catch ex As Exception
      SetValueToRow = False
    Finally
      ' Runs on every exit, including Exit Function, Return and the Catch, so a field added before
      ' a failure is still reported.
      If Not (HadChanged = _DataChanged) Then
        If Not Me._DlgtChanged Is Nothing Then
          _DlgtChanged.Invoke()
        End If
      End If

    End Try
  End Function

  ''' <summary>
  ''' Like each typed getter below, this returns the type's default when the value is missing or
  ''' Nothing and writes that default back when _OnReadAddFieldIfMiss is set. A stored value of
  ''' another type is converted, and a failed conversion returns the default.
  ''' </summary>
  Public Function GetValueBool(ByVal Name As String) As Boolean
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = False
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CBool(tmp)

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function GetValueByte(ByVal Name As String) As Byte
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CByte(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CByte(tmp)

    Catch ex As Exception
      Return CByte(0)
    End Try
  End Function

  Public Function GetValueBytes(ByVal Name As String) As Byte()
    Try
      Dim tmp = Me.GetValue(Name)

      If tmp Is Nothing Then

        ' A missing value yields an empty array rather than Nothing.
        tmp = New Byte() {}
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If

      Return CType(tmp, Byte())

    Catch ex As Exception
    Return New Byte() {}
  End Try
  End Function

  Public Function GetValueSByte(ByVal Name As String) As SByte
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CSByte(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CSByte(tmp)

    Catch ex As Exception
      Return CSByte(0)
    End Try
  End Function

  Public Function GetValueDate(ByVal Name As String) As Date
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = New Date
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CDate(tmp)

    Catch ex As Exception
      Return New Date
    End Try
  End Function

  Public Function GetValueDec(ByVal Name As String) As Decimal
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CDec(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CDec(tmp)

    Catch ex As Exception
      Return 0.0
    End Try
  End Function

  Public Function GetValueDouble(ByVal Name As String) As Double
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = 0.0
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CDbl(tmp)

    Catch ex As Exception
      Return 0.0
    End Try
  End Function

  Public Function GetValueInt16(ByVal Name As String) As Int16
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CShort(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CShort(tmp)

    Catch ex As Exception
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' For example, a stored Long 5 returns 5, while a stored Long above Int32.MaxValue overflows in
  ''' CInt and the Catch returns 0.
  ''' </summary>
  Public Function GetValueInt32(ByVal Name As String) As Int32
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CInt(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CInt(tmp)

    Catch ex As Exception
      Return CInt(0)
    End Try
  End Function

  Public Function GetValueInt64(ByVal Name As String) As Int64
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CLng(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CLng(tmp)

    Catch ex As Exception
      Return CLng(0)
    End Try
  End Function

  Public Function GetValueSingle(ByVal Name As String) As Single
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = 0.0F
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CSng(tmp)

    Catch ex As Exception
      Return 0.0F
    End Try
  End Function

  ''' <summary>
  ''' A missing value yields String.Empty; a stored Integer 7 comes back as "7" through the runtime
  ''' conversion.
  ''' </summary>
  Public Function GetValueStr(ByVal Name As String) As String
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = String.Empty
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CType(tmp, String)

    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

  Public Function GetValueTimeSpan(ByVal Name As String) As TimeSpan
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = New TimeSpan
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CType(tmp, TimeSpan)

    Catch ex As Exception
      Return New TimeSpan
    End Try
  End Function

  Public Function GetValueUInt16(ByVal Name As String) As UInt16
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CUShort(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CUShort(tmp)

    Catch ex As Exception
      Return CUShort(0)
    End Try
  End Function

  Public Function GetValueUInt32(ByVal Name As String) As UInt32
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = 0UI
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CUInt(tmp)

    Catch ex As Exception
      Return 0I
    End Try
  End Function

  Public Function GetValueUInt64(ByVal Name As String) As UInt64
    Try
      Dim tmp = Me.GetValue(Name)
      If tmp Is Nothing Then
        tmp = CULng(0)
        If Me._OnReadAddFieldIfMiss Then SetValueToRow(Name, tmp)
      End If
      Return CULng(tmp)

    Catch ex As Exception
      Return CULng(0)
    End Try
  End Function

  ''' <summary>
  ''' Returns the stored object, or Nothing for a blank name, for a missing row when creation is
  ''' off, or for any exception. Even a plain read creates an empty row when none is held and
  ''' creation is allowed, and that alone does not mark the data changed.
  ''' </summary>
  Private Function GetValue(ByVal Name As String) As Object
    Dim tmpEntry As Common20.BinData.KsBinNamedValue
    Dim HadChanged As Boolean = Me._DataChanged
    Try

      Name = (String.Empty & Name).Trim
      If String.IsNullOrEmpty(Name) Then Return Nothing


      ' Falls kein DataRow-Objekt da ist
      If _MyRow Is Nothing Then
        If _AllowCreateRow Then
          _MyRow = New KsBinDataRow
        Else
          Return Nothing
        End If
      End If

      If _MyRow.ContainsField(Name) Then
        Return _MyRow.Field(Name).Value
      End If


      ' With the flag off, the missing field is not added, and any exception from the Field lookup
      ' below yields Nothing.
      If _OnReadAddFieldIfMiss Then
        tmpEntry = New KsBinNamedValue
        tmpEntry.Name = Name
        Me._DataChanged = True
        _MyRow.Add(tmpEntry)
      End If
      Return _MyRow.Field(Name).Value

    Catch ex As Exception
      Return Nothing
    Finally
      ' When a read adds a field, this notifies first; the typed getter's following SetValueToRow
      ' then finds the flag already True and does not notify again.
      If Not (HadChanged = _DataChanged) Then
        If Not Me._DlgtChanged Is Nothing Then
          _DlgtChanged.Invoke()
        End If
      End If

    End Try
  End Function
End Class
End Namespace
