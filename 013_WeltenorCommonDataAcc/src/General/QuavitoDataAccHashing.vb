' Builds hash input bytes from any object and digests them with the chosen algorithm.
' GetQuavitoHashA returns raw bytes and its wrappers return Base64 text. Simple values are
' serialised directly. Other objects are reduced by reflection to the bytes of their marked
' members, each encoded by HashObjToBytes, or else to the bytes of the whole object. Every
' exception inside is rethrown wrapped in QuavitoBaseFctnException, and QuavitoDbAccBase marks its
' protected parent-ID field for the second tier.
Imports Weltenor.Common.Exceptions
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace General


    ''' <summary>
    ''' Turns any object into hash input bytes and hashes them. The input is chosen in tiers: one
    ''' member marked QuavitoGenHashObjMainHandle, otherwise all members marked
    ''' QuavitoGenHashHandle, otherwise the whole object.
    ''' </summary>
    Public Class QuavitoDataAccHashing

        ''' <summary>
        ''' Returns the Base64 form of GetQuavitoHashA, so NoHash gives "". Every failure,
        ''' including a Nothing DataObj, surfaces as QuavitoBaseFctnException.
        ''' </summary>
        <QuavitoCodeInfo("Jan Beispiel", "2009-12-21", "0.1.0", LastChangeDesc:="")> _
        Public Shared Function GetQuavitoHashB64(ByVal DataObj As Object, ByVal HashType As QuavitoHashTypes) As String
            Try
                Return Convert.ToBase64String(GetQuavitoHashA(DataObj, HashType))
            Catch ex As Exception
                Throw New QuavitoBaseFctnException("Unerwarteter Fehler beim Erstellen eines Objekt-Hashcodes", "Weltenor.Common.Tools.Misc.QuavitoTools.GetQuavitoHashB64", ex)
            End Try

        End Function


        ''' <summary>GetQuavitoHashB64 unter dem Namen, mit dem die Tmx-Klassen sie aufrufen.</summary>
        Public Shared Function GetTmxHashB64(ByVal DataObj As Object, ByVal HashType As QuavitoHashTypes) As String
            Return GetQuavitoHashB64(DataObj, HashType)
        End Function

        ''' <summary>
        ''' Returns the digest bytes of the object's hash input, as left in QuavitoHashCodes after
        ''' one of the compute calls below.
        ''' </summary>
        <QuavitoCodeInfo("Jan Beispiel", "2009-12-22", "0.1.6", LastChangeDesc:="Kode gestrafft")> _
        Public Shared Function GetQuavitoHashA(ByVal DataObj As Object, ByVal HashType As QuavitoHashTypes) As Byte()

            Try
                ' NoHash returns before DataObj is touched, so NoHash with Nothing gives an empty
                ' array instead of an error.
                If HashType = QuavitoHashTypes.NoHash Then Return New Byte() {}

                Dim HashCodes As New Common.Tools.Security.QuavitoHashCodes

                ' A Nothing DataObj fails here with a NullReferenceException, which the Catch
                ' wraps.
                Dim objType As Type = DataObj.GetType()

                ' Primitive and string values go straight to the serialiser, and so do enums,
                ' since GetTypeCode reports their underlying type. Everything else, including
                ' DBNull, takes the reflection path.
                Select Case Type.GetTypeCode(objType)
                    Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Char, TypeCode.DateTime, TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.SByte, TypeCode.String, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                        HashCodes.DataToHashByteA = Common.Tools.Misc.TmxSerialiser.ObjectToBytesEx(DataObj)
                    Case Else
                        Dim HashObjectFound As Boolean = False
                        Dim rReturn As Byte() = Nothing

                        If Not HashObjectFound Then
                            Dim ms As IO.MemoryStream = Nothing
                            Try
                                ms = New IO.MemoryStream
                                Dim FoundAttr As Object() = Nothing

                                ' First tier: GetMembers returns only public members, in no
                                ' guaranteed order, so with several marked members which one is
                                ' used is not fixed. A marked property or method must return a
                                ' Byte array or Nothing, because its value is assigned to a Byte
                                ' array. A marked field is never read and leaves the input empty.
                                For Each mbr0 As System.Reflection.MemberInfo In objType.GetMembers
                                    rReturn = Nothing
                                    FoundAttr = mbr0.GetCustomAttributes(GetType(QuavitoGenHashObjMainHandleAttribute), True)
                                    If FoundAttr.Length > 0 Then
                                        HashObjectFound = True
                                        If (mbr0.MemberType And System.Reflection.MemberTypes.Property) = System.Reflection.MemberTypes.Property Then
                                            rReturn = objType.InvokeMember(mbr0.Name, Reflection.BindingFlags.GetProperty, Nothing, DataObj, Nothing)
                                        End If
                                        If (mbr0.MemberType And System.Reflection.MemberTypes.Method) = System.Reflection.MemberTypes.Method Then
                                            rReturn = objType.InvokeMember(mbr0.Name, Reflection.BindingFlags.InvokeMethod, Nothing, DataObj, Nothing)
                                        End If
                                        ' A Nothing result writes nothing but still counts as
                                        ' found, so the hash covers an empty input.
                                        If rReturn IsNot Nothing Then ms.Write(rReturn, 0, rReturn.Length)
                                        Exit For
                                    End If
                                Next

                                If Not HashObjectFound Then
                                    ' Second tier: each attribute's sequence number is the key, so
                                    ' member order in the input follows the numbers, not
                                    ' declaration order. A number used twice makes Add throw an
                                    ' ArgumentException, which surfaces as
                                    ' QuavitoBaseFctnException.
                                    Dim AttrDic As New SortedDictionary(Of Integer, Object)
                                    For Each mbr0 As System.Reflection.MemberInfo In objType.GetMembers
                                        FoundAttr = mbr0.GetCustomAttributes(GetType(QuavitoGenHashHandleAttribute), True)
                                        If FoundAttr.Length > 0 Then AttrDic.Add(CType(FoundAttr(0), QuavitoGenHashHandleAttribute).lfdNr, mbr0)
                                    Next
                                    ' GetMembers above sees only public members, so non-public
                                    ' instance fields are gathered here. Inherited protected
                                    ' fields such as QuavitoDbAccBase._ChildOf are included;
                                    ' inherited private ones are not.
                                    For Each fi As System.Reflection.FieldInfo In objType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                                        FoundAttr = fi.GetCustomAttributes(GetType(QuavitoGenHashHandleAttribute), True)
                                        If FoundAttr.Length > 0 Then
                                            AttrDic.Add(CType(FoundAttr(0), QuavitoGenHashHandleAttribute).lfdNr, fi)
                                        End If
                                    Next

                                    If AttrDic.Count > 0 Then
                                        HashObjectFound = True
                                        Dim LastNr As Integer = -1
                                        Dim mbrData As Object = Nothing
                                        ' Values come in ascending sequence-number order. Member
                                        ' bytes are concatenated without
                                        ' separators, so members {1,2} and {3} give the same input
                                        ' as {1} and {2,3}.
                                        For Each mbrObj As Object In AttrDic.Values
                                            mbrData = Nothing
                                            rReturn = Nothing

                                            ' FieldInfo is itself a MemberInfo, so fields must be
                                            ' tested first. The second case reads properties and
                                            ' public fields; a marked method yields no value.
                                            Select Case True
                                                Case TypeOf mbrObj Is System.Reflection.FieldInfo
                                                    Dim fi As System.Reflection.FieldInfo = CType(mbrObj, System.Reflection.FieldInfo)
                                                    mbrData = fi.GetValue(DataObj)
                                                Case TypeOf mbrObj Is System.Reflection.MemberInfo
                                                    Dim mbr As Reflection.MemberInfo = CType(mbrObj, Reflection.MemberInfo)
                                                    If (mbr.MemberType And System.Reflection.MemberTypes.Property) = System.Reflection.MemberTypes.Property Then
                                                        mbrData = objType.InvokeMember(mbr.Name, Reflection.BindingFlags.GetProperty, Nothing, DataObj, Nothing)
                                                    End If
                                                    If (mbr.MemberType And System.Reflection.MemberTypes.Field) = System.Reflection.MemberTypes.Field Then
                                                        mbrData = objType.InvokeMember(mbr.Name, Reflection.BindingFlags.GetField, Nothing, DataObj, Nothing)
                                                    End If
                                            End Select

                                            ' Byte arrays are used unchanged, while other arrays
                                            ' and values are encoded by HashObjToBytes. A Nothing
                                            ' value adds no bytes, so Nothing and an empty byte
                                            ' array give the same input.
                                            If mbrData IsNot Nothing Then
                                                If mbrData.GetType.IsArray Then
                                                    If Type.GetTypeCode(mbrData.GetType.GetElementType()) = TypeCode.Byte Then
                                                        rReturn = CType(mbrData, Byte())
                                                    Else
                                                        rReturn = HashObjToBytes(mbrData)
                                                    End If
                                                Else
                                                    rReturn = HashObjToBytes(mbrData)
                                                End If
                                            Else
                                                rReturn = Nothing
                                            End If

                                            If rReturn IsNot Nothing Then ms.Write(rReturn, 0, rReturn.Length)
                                        Next
                                    End If
                                End If

                                ' Third tier: with no marked members, the whole object is encoded.
                                If Not HashObjectFound Then
                                    rReturn = HashObjToBytes(DataObj)
                                    If rReturn IsNot Nothing Then ms.Write(rReturn, 0, rReturn.Length)
                                End If

                                ' An empty stream still becomes an empty input, which is then
                                ' hashed.
                                If ms.Length > 0 Then
                                    HashCodes.DataToHashByteA = ms.ToArray
                                Else
                                    HashCodes.DataToHashByteA = New Byte() {}
                                End If

                            Finally
                                ' The stream is closed even when a member read throws, before the
                                ' exception reaches the outer Catch.
                                If ms IsNot Nothing Then
                                    ms.Close()
                                    ms.Dispose()
                                End If
                            End Try
                        End If
                End Select

                ' Only these five algorithms call a compute method; any other HashType value
                ' computes nothing here.
                Select Case HashType
                    Case QuavitoHashTypes.MD5
                        HashCodes.ComputeMD5()
                    Case QuavitoHashTypes.SHA1
                        HashCodes.ComputeSHA1()
                    Case QuavitoHashTypes.SHA256
                        HashCodes.ComputeSHA256()
                    Case QuavitoHashTypes.SHA384
                        HashCodes.ComputeSHA384()
                    Case QuavitoHashTypes.SHA512
                        HashCodes.ComputeSHA512()
                End Select

                Return HashCodes.HashAsByteA
            Catch ex As Exception
                ' Any failure, including the duplicate-number and cast cases above, is wrapped
                ' with the original as inner exception.
                Throw New QuavitoBaseFctnException("Unerwarteter Fehler beim Erstellen eines Objekt-Hashcodes", "Weltenor.Common.Tools.Misc.QuavitoTools.GetQuavitoHashA", ex)
            End Try
        End Function

        ''' <summary>
        ''' Encoding priority is IQuavitoTlvHdl, then KsTlvBinBase, then a QuavitoHandleTlv class
        ''' attribute, then the serialiser. The first match wins, so a type that qualifies twice is
        ''' encoded by the earlier rule.
        ''' </summary>
        Private Shared Function HashObjToBytes(ByVal Data As Object) As Byte()

            ' Nothing also goes to the serialiser, so its handling of Nothing decides the result.
            If Data IsNot Nothing Then
                Dim mTyp As Type = Data.GetType
                ' The interface is looked up by its simple name, not by type identity.
                If mTyp.GetInterface(GetType(IQuavitoTlvHdl).Name) IsNot Nothing Then
                    Dim TlvHdl As IQuavitoTlvHdl = Data
                    ' New Boolean passes False.
                    Return TlvHdl.ToTlv(New Boolean)
                ElseIf TypeOf Data Is ObleZa.Common.DAP.TlvBinary.KsTlvBinBase Then
                    Dim TlvBo As ObleZa.Common.DAP.TlvBinary.KsTlvBinBase = Data
                    Return TlvBo.GetTlvBytes
                ElseIf mTyp.GetCustomAttributes(GetType(QuavitoHandleTlvAttribute), True).Length > 0 Then
                    ' Types carrying the class-level TLV attribute are encoded by the generic TLV
                    ' handler, with False as second argument.
                    Return QuavitoTlvHandler.ToTlv(Data, New Boolean)
                Else
                    Return Common.Tools.Misc.TmxSerialiser.ObjectToBytesEx(Data)
                End If
            Else
                Return Common.Tools.Misc.TmxSerialiser.ObjectToBytesEx(Data)
            End If

        End Function


    End Class


End Namespace
