Imports System.IO
Imports System.Reflection
Imports System.Text
Imports ObleZa.Common.DAP.TlvBinary

Namespace TlvHandling

    ''' <summary>
    ''' Wandelt Datentransportobjekte in TLV-Strukturen (4 Bytes Tag-ID, 4 Bytes Länge, 1 Byte Typ,
    ''' danach die Daten) und wieder zurück.
    ''' </summary>
    ''' <remarks>
    ''' Die Reihenfolge der Behandlung: ein Objekt mit ITmxTlvHdl, dann eine mit TmxInternalToTlv bzw.
    ''' TmxInternalFromTlv gekennzeichnete eigene Methode, dann ein KsTlvBinBase und zuletzt eine Klasse
    ''' mit dem Attribut TmxHandleTlv. Bei Letzterer wird jedes Feld und jede Eigenschaft mit
    ''' TmxHandleTlv (und ohne QuavitoNonHandleTlv) als Teilstruktur mit ihrer Tag-ID und ihrem Typ
    ''' abgelegt. Der angegebene TLV-Typ muss zum Typ des Feldes passen, sonst wird das Feld mit einer
    ''' QuavitoTlvInvalidTypeException abgelehnt; ebenso beim Einlesen eine Teilstruktur, deren Typ
    ''' nicht der angegebene ist.
    ''' </remarks>
    Public NotInheritable Class TmxTlvHandler

        Private Const cHeaderLen As Integer = 9
        Private Const cMaskTagID As Integer = &HFFFFFF
        Private Const cFmtDateStr As String = "yyyyMMddHHmmssfffff"

        Private Sub New()
        End Sub

#Region "Members of a TLV class"

        ''' <summary>Ein Feld oder eine Eigenschaft, die als Teilstruktur abgelegt wird.</summary>
        Private Class TlvMember
            Public Attr As TmxHandleTlvAttribute
            Public Field As FieldInfo
            Public Prop As PropertyInfo

            Public ReadOnly Property Name() As String
                Get
                    If Field IsNot Nothing Then Return Field.Name
                    Return Prop.Name
                End Get
            End Property

            Public ReadOnly Property MemberType() As Type
                Get
                    If Field IsNot Nothing Then Return Field.FieldType
                    Return Prop.PropertyType
                End Get
            End Property

            Public Function GetValue(ByVal Obj As Object) As Object
                If Field IsNot Nothing Then Return Field.GetValue(Obj)
                Return Prop.GetValue(Obj, Nothing)
            End Function

            Public Sub SetValue(ByVal Obj As Object, ByVal Value As Object)
                If Field IsNot Nothing Then
                    Field.SetValue(Obj, Value)
                ElseIf Prop.CanWrite Then
                    Prop.SetValue(Obj, Value, Nothing)
                End If
            End Sub
        End Class

        Private Shared Function GetClassAttr(ByVal Typ As Type) As TmxHandleTlvAttribute
            Dim Found() As Object = Typ.GetCustomAttributes(GetType(TmxHandleTlvAttribute), True)
            If Found.Length = 0 Then Return Nothing
            Return DirectCast(Found(0), TmxHandleTlvAttribute)
        End Function

        ''' <summary>
        ''' Sammelt die Felder und Eigenschaften der Klasse und ihrer Basisklassen (auch die privaten),
        ''' sortiert nach Tag-ID. Eine Tag-ID zählt einmal; die abgeleitete Klasse geht vor.
        ''' </summary>
        Private Shared Function GetMembers(ByVal Typ As Type) As List(Of TlvMember)
            Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
            Dim Result As New List(Of TlvMember)
            Dim Tags As New HashSet(Of Integer)
            Dim Cur As Type = Typ
            Do While Cur IsNot Nothing AndAlso Cur IsNot GetType(Object)
                Dim Mbrs As New List(Of MemberInfo)
                For Each p As PropertyInfo In Cur.GetProperties(Flags)
                    If p.GetIndexParameters.Length = 0 Then Mbrs.Add(p)
                Next
                Mbrs.AddRange(Cur.GetFields(Flags))
                For Each Mbr As MemberInfo In Mbrs
                    If Attribute.IsDefined(Mbr, GetType(QuavitoNonHandleTlvAttribute)) Then Continue For
                    Dim Attr As TmxHandleTlvAttribute = DirectCast(Attribute.GetCustomAttribute(Mbr, GetType(TmxHandleTlvAttribute)), TmxHandleTlvAttribute)
                    If Attr Is Nothing Then Continue For
                    If Not Tags.Add(Attr.TlvTagID And cMaskTagID) Then Continue For
                    Dim Item As New TlvMember
                    Item.Attr = Attr
                    If TypeOf Mbr Is FieldInfo Then
                        Item.Field = DirectCast(Mbr, FieldInfo)
                    Else
                        Item.Prop = DirectCast(Mbr, PropertyInfo)
                    End If
                    Result.Add(Item)
                Next
                Cur = Cur.BaseType
            Loop
            Result.Sort(Function(a As TlvMember, b As TlvMember) (a.Attr.TlvTagID And cMaskTagID).CompareTo(b.Attr.TlvTagID And cMaskTagID))
            Return Result
        End Function

        ''' <summary>Die mit dem Attribut gekennzeichnete Methode der Klasse oder einer Basisklasse.</summary>
        Private Shared Function FindInternalMethod(ByVal Typ As Type, ByVal AttrType As Type) As MethodInfo
            Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
            Dim Cur As Type = Typ
            Do While Cur IsNot Nothing AndAlso Cur IsNot GetType(Object)
                For Each Mi As MethodInfo In Cur.GetMethods(Flags)
                    If Mi.IsDefined(AttrType, True) Then Return Mi
                Next
                Cur = Cur.BaseType
            Loop
            Return Nothing
        End Function

#End Region

#Region "Public methods"

        ''' <summary>Gibt an, ob das Objekt in eine TLV-Struktur gewandelt werden kann.</summary>
        Public Shared Function CanTLV(ByVal Obj As Object) As Boolean
            If Obj Is Nothing Then Return False
            If TypeOf Obj Is ITmxTlvHdl OrElse TypeOf Obj Is KsTlvBinBase Then Return True
            Dim Typ As Type = Obj.GetType
            Return FindInternalMethod(Typ, GetType(TmxInternalToTlvAttribute)) IsNot Nothing OrElse GetClassAttr(Typ) IsNot Nothing
        End Function

        ''' <summary>
        ''' Die Typ-Kennung einer Sammlung aus Teilstrukturen (Bit 7 gesetzt: TLV'struct',
        ''' &amp;H8F), wie sie in den Kopf einer Sammlung mit der angegebenen Tag-ID geschrieben wird.
        ''' </summary>
        Public Shared Function TypeToType7(ByVal TagID As Integer) As Byte
            Return CByte(KsTlvBinDataTypes.TLVstruct)
        End Function

        ''' <summary>
        ''' Wandelt das Objekt in eine TLV-Struktur.
        ''' </summary>
        ''' <param name="ResultOK">True, wenn die Wandlung gelang; sonst False und Nothing als Ergebnis.</param>
        Public Shared Function ToTlv(ByVal Obj As Object, Optional ByRef ResultOK As Boolean = False) As Byte()
            ResultOK = False
            Try
                Dim Result() As Byte = pvtToTlv(Obj)
                ResultOK = Result IsNot Nothing
                Return Result
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Füllt das Objekt aus der TLV-Struktur Data (mit Kopf). Eine fremde Tag-ID wirft eine
        ''' QuavitoTlvInvalidTagIDException, ein unpassender TLV-Typ eine QuavitoTlvInvalidTypeException.
        ''' </summary>
        Public Shared Function FromTlv(ByVal Data As Byte(), ByRef Obj As Object) As Boolean
            Try
                Return pvtFromTlv(Data, Obj)
            Catch ex As QuavitoTlvGeneralException
                Throw
            Catch ex As QuavitoTlvInvalidTypeException
                Throw
            Catch ex As QuavitoTlvInvalidTagIDException
                Throw
            Catch ex As Exception
                Throw New QuavitoTlvSerializeException("Fehler beim Einlesen der TLV-Struktur", "TmxTlvHandler.FromTlv", ex)
            End Try
        End Function

        ''' <summary>Füllt das Objekt aus der Teilstruktur Info innerhalb von Data.</summary>
        Public Shared Function FromTlv(ByVal Data As Byte(), ByVal Info As KsTlvBinInfoEx, ByRef Obj As Object) As Boolean
            Dim Part(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(Data, Info.Start, Part, 0, Info.TotLength)
            Return FromTlv(Part, Obj)
        End Function

        ''' <summary>Füllt das Objekt aus der Teilstruktur Info innerhalb des Datenstroms.</summary>
        Public Shared Function FromTlv(ByVal Data As MemoryStream, ByVal Info As KsTlvBinInfoEx, ByRef Obj As Object) As Boolean
            Dim Part(Info.TotLength - 1) As Byte
            Data.Position = Info.Start
            If Data.Read(Part, 0, Part.Length) < Part.Length Then Throw New QuavitoTlvSerializeException("Die TLV-Struktur ist unvollständig", "TmxTlvHandler.FromTlv")
            Return FromTlv(Part, Obj)
        End Function

#End Region

#Region "Conversion"

        Private Shared Function pvtToTlv(ByVal Obj As Object) As Byte()
            If Obj Is Nothing Then Throw New QuavitoTlvSerializeException("Kein Objekt zur Wandlung in eine TLV-Struktur", "TmxTlvHandler.ToTlv")

            If TypeOf Obj Is ITmxTlvHdl Then
                Dim Ok As Boolean
                Dim Result() As Byte = DirectCast(Obj, ITmxTlvHdl).ToTlv(Ok)
                If Not Ok Then Return Nothing
                Return Result
            End If

            Dim Typ As Type = Obj.GetType
            Dim Mi As MethodInfo = FindInternalMethod(Typ, GetType(TmxInternalToTlvAttribute))
            If Mi IsNot Nothing Then
                If Mi.GetParameters.Length = 0 Then Return DirectCast(Mi.Invoke(Obj, Nothing), Byte())
                ' Form ToTlv(ByRef IsOk As Boolean)
                Dim Args() As Object = {False}
                Dim Result() As Byte = DirectCast(Mi.Invoke(Obj, Args), Byte())
                If Not CBool(Args(0)) Then Return Nothing
                Return Result
            End If

            If TypeOf Obj Is KsTlvBinBase Then Return DirectCast(Obj, KsTlvBinBase).GetTlvBytes

            Dim ClassAttr As TmxHandleTlvAttribute = GetClassAttr(Typ)
            If ClassAttr Is Nothing Then
                Throw New QuavitoTlvSerializeException("Die Klasse " & Typ.FullName & " ist nicht für die TLV-Behandlung gekennzeichnet", "TmxTlvHandler.ToTlv")
            End If

            Using Content As New MemoryStream
                For Each Mbr As TlvMember In GetMembers(Typ)
                    Dim Value() As Byte = EncodeValue(Mbr, Mbr.GetValue(Obj))
                    Dim Part() As Byte = BuildTlv(Mbr.Attr.TlvTagID, Mbr.Attr.TlvTypeID, Value)
                    Content.Write(Part, 0, Part.Length)
                Next
                Return BuildTlv(ClassAttr.TlvTagID, ClassAttr.TlvTypeID, Content.ToArray)
            End Using
        End Function

        Private Shared Function pvtFromTlv(ByVal Data As Byte(), ByRef Obj As Object) As Boolean
            If Obj Is Nothing Then Throw New QuavitoTlvSerializeException("Kein Objekt zur Aufnahme der TLV-Struktur", "TmxTlvHandler.FromTlv")
            If Data Is Nothing OrElse Data.Length < cHeaderLen Then Throw New QuavitoTlvSerializeException("Die TLV-Struktur ist unvollständig", "TmxTlvHandler.FromTlv")

            If TypeOf Obj Is ITmxTlvHdl Then Return DirectCast(Obj, ITmxTlvHdl).FromTlv(Data)

            Dim Typ As Type = Obj.GetType
            Dim Mi As MethodInfo = FindInternalMethod(Typ, GetType(TmxInternalFromTlvAttribute))
            If Mi IsNot Nothing Then Return CBool(Mi.Invoke(Obj, New Object() {Data}))

            If TypeOf Obj Is KsTlvBinBase Then Return DirectCast(Obj, KsTlvBinBase).FromTlvBytes(Data)

            Dim ClassAttr As TmxHandleTlvAttribute = GetClassAttr(Typ)
            If ClassAttr Is Nothing Then
                Throw New QuavitoTlvSerializeException("Die Klasse " & Typ.FullName & " ist nicht für die TLV-Behandlung gekennzeichnet", "TmxTlvHandler.FromTlv")
            End If

            Dim TagID As Integer = BitConverter.ToInt32(Data, 0) And cMaskTagID
            If TagID <> (ClassAttr.TlvTagID And cMaskTagID) Then
                Throw New QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, ClassAttr.TlvTagID)
            End If
            Dim DataLen As Long = BitConverter.ToUInt32(Data, 4)
            If cHeaderLen + DataLen > Data.Length Then Throw New QuavitoTlvSerializeException("Die TLV-Struktur ist unvollständig", "TmxTlvHandler.FromTlv")
            If DataLen = 0 Then Return True

            Dim Content(CInt(DataLen) - 1) As Byte
            Array.ConstrainedCopy(Data, cHeaderLen, Content, 0, Content.Length)
            Dim Ok As Boolean
            Dim Parts As KsGenericCollection(Of KsTlvBinInfoEx) = New KsTlvBinNativeTypeFactory(Content).AnalyseData(Ok)
            If Not Ok Then Throw New QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxTlvHandler.FromTlv")

            Dim Members As New Dictionary(Of Integer, TlvMember)
            For Each Mbr As TlvMember In GetMembers(Typ)
                Members.Add(Mbr.Attr.TlvTagID And cMaskTagID, Mbr)
            Next

            For Each Part As KsTlvBinInfoEx In DirectCast(Parts, ICollection)
                Dim Mbr As TlvMember = Nothing
                If Not Members.TryGetValue(Part.TagID, Mbr) Then Continue For
                If Part.TypeID <> CByte(Mbr.Attr.TlvTypeID) Then
                    Throw New QuavitoTlvInvalidTypeException("Der TLV-Typ &H" & Hex(Part.TypeID) & " der Teilstruktur paßt nicht zum Feld " & Mbr.Name & " (&H" & Hex(CByte(Mbr.Attr.TlvTypeID)) & ")", Mbr.MemberType.FullName)
                End If
                Dim Value(CInt(Part.Length) - 1) As Byte
                Array.ConstrainedCopy(Content, Part.Start + cHeaderLen, Value, 0, Value.Length)
                Mbr.SetValue(Obj, DecodeValue(Mbr, Value))
            Next
            Return True
        End Function

        Private Shared Function BuildTlv(ByVal TagID As Integer, ByVal TypeID As KsTlvBinDataTypes, ByVal Value() As Byte) As Byte()
            Dim Result(cHeaderLen + Value.Length - 1) As Byte
            Array.Copy(BitConverter.GetBytes(TagID), 0, Result, 0, 4)
            Array.Copy(BitConverter.GetBytes(CUInt(Value.Length)), 0, Result, 4, 4)
            Result(8) = CByte(TypeID)
            Array.Copy(Value, 0, Result, cHeaderLen, Value.Length)
            Return Result
        End Function

        Private Shared Function IsNumber(ByVal Typ As Type) As Boolean
            Select Case Type.GetTypeCode(Typ)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, _
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>Die Kodierung der Zeichenketten-Typen, Nothing für die übrigen.</summary>
        Private Shared Function TextEncoding(ByVal TypeID As Byte) As Encoding
            Select Case TypeID
                Case &H20, &H24 : Return New UnicodeEncoding
                Case &H21, &H23 : Return New ASCIIEncoding
                Case &H22 : Return Encoding.GetEncoding(28591)
                Case &H25 : Return New UTF8Encoding(False)
                Case &H26 : Return New UTF7Encoding
                Case Else : Return Nothing
            End Select
        End Function

        Private Shared Function InvalidType(ByVal Mbr As TlvMember) As QuavitoTlvInvalidTypeException
            Return New QuavitoTlvInvalidTypeException("Der TLV-Typ &H" & Hex(CByte(Mbr.Attr.TlvTypeID)) & " paßt nicht zum Typ des Feldes " & Mbr.Name, Mbr.MemberType.FullName)
        End Function

        Private Shared Function EncodeValue(ByVal Mbr As TlvMember, ByVal Value As Object) As Byte()
            Dim TypeID As Byte = CByte(Mbr.Attr.TlvTypeID)
            Dim MbrType As Type = Mbr.MemberType
            Dim BaseType As Type = MbrType
            If MbrType.IsEnum Then BaseType = [Enum].GetUnderlyingType(MbrType)

            Dim Enc As Encoding = TextEncoding(TypeID)
            If Enc IsNot Nothing Then
                If MbrType IsNot GetType(String) Then Throw InvalidType(Mbr)
                Return Enc.GetBytes(String.Empty & CStr(Value))
            End If

            Select Case TypeID
                Case &H0
                    If MbrType IsNot GetType(Byte()) Then Throw InvalidType(Mbr)
                    If Value Is Nothing Then Return New Byte() {}
                    Return DirectCast(Value, Byte())

                Case &H1 To &HA, &HC
                    If Not IsNumber(BaseType) Then Throw InvalidType(Mbr)
                    Select Case TypeID
                        Case &H1 : Return New Byte() {Convert.ToByte(Value)}
                        Case &H2 : Return New Byte() {CByte(Convert.ToSByte(Value) And &HFF)}
                        Case &H3 : Return BitConverter.GetBytes(Convert.ToUInt16(Value))
                        Case &H4 : Return BitConverter.GetBytes(Convert.ToInt16(Value))
                        Case &H5 : Return BitConverter.GetBytes(Convert.ToUInt32(Value))
                        Case &H6 : Return BitConverter.GetBytes(Convert.ToInt32(Value))
                        Case &H7 : Return BitConverter.GetBytes(Convert.ToUInt64(Value))
                        Case &H8 : Return BitConverter.GetBytes(Convert.ToInt64(Value))
                        Case &H9 : Return BitConverter.GetBytes(Convert.ToSingle(Value))
                        Case &HA : Return BitConverter.GetBytes(Convert.ToDouble(Value))
                        Case Else
                            Dim Tlv As New KsTlvBinDecimal(0, Convert.ToDecimal(Value))
                            Return GetPayload(Tlv)
                    End Select

                Case &H31
                    If Not IsNumber(BaseType) Then Throw InvalidType(Mbr)
                    Return New ASCIIEncoding().GetBytes(Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture))

                Case &HB, &H16, &H30
                    If MbrType IsNot GetType(Date) Then Throw InvalidType(Mbr)
                    Dim Dte As Date = CDate(Value)
                    Select Case TypeID
                        Case &HB : Return BitConverter.GetBytes(Dte.ToBinary)
                        Case &H16 : Return GetPayload(New KsTlvBinDateTmx(0, Dte))
                        Case Else : Return New ASCIIEncoding().GetBytes(Dte.ToString(cFmtDateStr, Globalization.CultureInfo.InvariantCulture))
                    End Select

                Case &HD
                    If MbrType IsNot GetType(Boolean) Then Throw InvalidType(Mbr)
                    Return BitConverter.GetBytes(CBool(Value))

                Case &HE
                    If MbrType IsNot GetType(Guid) Then Throw InvalidType(Mbr)
                    Return DirectCast(Value, Guid).ToByteArray

                Case Is >= &H80
                    ' Eingebettetes Objekt: seine vollständige TLV-Struktur bildet die Daten.
                    If Value Is Nothing Then Return New Byte() {}
                    If Not CanTLV(Value) Then Throw InvalidType(Mbr)
                    Dim Nested() As Byte = pvtToTlv(Value)
                    If Nested Is Nothing Then Throw New QuavitoTlvSerializeException("Das Feld " & Mbr.Name & " konnte nicht gewandelt werden", "TmxTlvHandler.ToTlv")
                    Return Nested

                Case Else
                    Throw InvalidType(Mbr)
            End Select
        End Function

        Private Shared Function DecodeValue(ByVal Mbr As TlvMember, ByVal Value() As Byte) As Object
            Dim TypeID As Byte = CByte(Mbr.Attr.TlvTypeID)
            Dim MbrType As Type = Mbr.MemberType
            Dim BaseType As Type = MbrType
            If MbrType.IsEnum Then BaseType = [Enum].GetUnderlyingType(MbrType)

            Dim Enc As Encoding = TextEncoding(TypeID)
            If Enc IsNot Nothing Then
                If MbrType IsNot GetType(String) Then Throw InvalidType(Mbr)
                Return Enc.GetString(Value)
            End If

            Dim Number As Object = Nothing
            Select Case TypeID
                Case &H0
                    If MbrType IsNot GetType(Byte()) Then Throw InvalidType(Mbr)
                    Return Value

                Case &H1 : Number = Value(0)
                Case &H2 : Number = CSByte(If(Value(0) > 127, CInt(Value(0)) - 256, CInt(Value(0))))
                Case &H3 : Number = BitConverter.ToUInt16(Value, 0)
                Case &H4 : Number = BitConverter.ToInt16(Value, 0)
                Case &H5 : Number = BitConverter.ToUInt32(Value, 0)
                Case &H6 : Number = BitConverter.ToInt32(Value, 0)
                Case &H7 : Number = BitConverter.ToUInt64(Value, 0)
                Case &H8 : Number = BitConverter.ToInt64(Value, 0)
                Case &H9 : Number = BitConverter.ToSingle(Value, 0)
                Case &HA : Number = BitConverter.ToDouble(Value, 0)
                Case &HC : Number = New KsTlvBinDecimal(BuildTlv(0, KsTlvBinDataTypes.Decimal, Value)).value
                Case &H31 : Number = Decimal.Parse(New ASCIIEncoding().GetString(Value), Globalization.CultureInfo.InvariantCulture)

                Case &HB, &H16, &H30
                    If MbrType IsNot GetType(Date) Then Throw InvalidType(Mbr)
                    Select Case TypeID
                        Case &HB : Return Date.FromBinary(BitConverter.ToInt64(Value, 0))
                        Case &H16 : Return New KsTlvBinDateTmx(BuildTlv(0, KsTlvBinDataTypes.DateTimeTmx, Value)).Value
                        Case Else : Return Date.ParseExact(New ASCIIEncoding().GetString(Value), cFmtDateStr, Globalization.CultureInfo.InvariantCulture)
                    End Select

                Case &HD
                    If MbrType IsNot GetType(Boolean) Then Throw InvalidType(Mbr)
                    Return BitConverter.ToBoolean(Value, 0)

                Case &HE
                    If MbrType IsNot GetType(Guid) Then Throw InvalidType(Mbr)
                    Return New Guid(Value)

                Case Is >= &H80
                    If Value.Length = 0 Then Return Nothing
                    Dim Nested As Object = Activator.CreateInstance(MbrType, True)
                    pvtFromTlv(Value, Nested)
                    Return Nested

                Case Else
                    Throw InvalidType(Mbr)
            End Select

            ' Zahlenwerte
            If Not IsNumber(BaseType) Then Throw InvalidType(Mbr)
            Dim Converted As Object = Convert.ChangeType(Number, BaseType, Globalization.CultureInfo.InvariantCulture)
            If MbrType.IsEnum Then Return [Enum].ToObject(MbrType, Converted)
            Return Converted
        End Function

        ''' <summary>Die Daten (ohne Kopf) eines TLV-Objekts.</summary>
        Private Shared Function GetPayload(ByVal Tlv As KsTlvBinBase) As Byte()
            Dim All() As Byte = Tlv.GetTlvBytes
            Dim Result(All.Length - cHeaderLen - 1) As Byte
            Array.Copy(All, cHeaderLen, Result, 0, Result.Length)
            Return Result
        End Function

#End Region

    End Class

End Namespace
