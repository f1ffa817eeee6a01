' Holds a private copy of a TLV byte buffer, splits it into consecutive tag records, and builds
' typed tag objects from those records. SetDataBytes or the Byte() constructor must run before
' AnalyseData or the instance getters, which all read the stored buffer. AnalyseData walks the
' buffer with KsTlvBinInfoEx, advancing by each record's TotLength. The Start/TotLength pairs it
' returns are what GetNativeData and the instance GetRefTypeTag use to cut one record out before
' passing it to a tag type's constructor or FromTlvBytes. The Shared overloads skip the stored
' buffer and parse a record the caller supplies.
Imports System

Namespace TlvBinary
    ''' <summary>
    ''' Handles Binary data blocks for DotNet Native Datatypes
    ''' </summary>
    Public Class KsTlvBinNativeTypeFactory

        ''' <summary>
        ''' Private copy of the buffer being parsed; it stays Nothing until SetDataBytes succeeds.
        ''' </summary>
        Private mBytData() As Byte
        Private mIntDataPos As Int32 = -1
        Private mIntDataNext As Int32 = -1
        Private mIntInfoPos As Int32 = -1
        Private mIntInfoNext As Int32 = -1

        Private mColInfos As KsGenericCollection(Of KsTlvBinInfoEx)

        Public Sub New()

        End Sub

        Public Sub New(ByVal Data As Byte())
            SetDataBytes(Data)
        End Sub

        Public Function SetDataBytes(ByVal BytArr() As Byte) As Boolean
            Try
                ' The previous buffer is dropped first, so a Nothing BytArr throws on Length,
                ' returns False and leaves mBytData Nothing; copying means later changes to the
                ' caller's array do not affect parsing.
                mBytData = Nothing
                ReDim mBytData(BytArr.Length - 1)
                System.Array.Copy(BytArr, mBytData, BytArr.Length)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Analyse TLV data and returns info about the TLV structure.
        ''' </summary>
        ''' <param name="IsOk">Set to false if the data could not be analysed.</param>
        ''' <returns></returns>
        Public Function AnalyseData(ByRef IsOk As Boolean) As KsGenericCollection(Of KsTlvBinInfoEx)
            IsOk = True
            Try
                ' With a 10-byte buffer Total is 9, so records are read only while Actual is below
                ' 8; the walk stops once two or fewer bytes remain.
                Dim Total As Int32 = mBytData.Length - 1
                Dim Actual As Int32
                Dim NewTlv As KsTlvBinInfoEx
                Dim ColTlvs As New KsGenericCollection(Of KsTlvBinInfoEx)

                Actual = 0
                Do While Actual < Total - 1
                    NewTlv = New KsTlvBinInfoEx(mBytData, Actual)
                    ' A record reporting TotLength 0 or less would never advance Actual, so it
                    ' ends the walk with IsOk False, but the records gathered so far are still
                    ' returned.
                    If NewTlv.TotLength > 0 AndAlso ColTlvs.Add(NewTlv) Then
                        Actual += NewTlv.TotLength
                    Else
                        IsOk = False
                        Exit Do
                    End If
                Loop

                Return ColTlvs

            Catch ex As Exception
                ' Any exception, such as one from a Nothing buffer, discards the partial result
                ' and hands back an empty collection.
                IsOk = False
                Return New KsGenericCollection(Of KsTlvBinInfoEx)
            End Try

        End Function

        ''' <summary>
        ''' Returns a native type of a .NET-native base data 
        ''' </summary>
        ''' <param name="Info">The TLV Info Data.</param>
        ''' <returns></returns>
        Public Function GetNativeData(Of NativeType As Structure)(ByVal Info As KsTlvBinInfoEx) As KsTlvBinNative(Of NativeType)
            ' The whole record, header included, is copied from Start for TotLength bytes;
            ' ConstrainedCopy throws without copying anything if that range runs past the stored
            ' buffer.
            Dim BytData(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(mBytData, Info.Start, BytData, 0, Info.TotLength)

            Dim TagData As New KsTlvBinNative(Of NativeType)(BytData)
            Return TagData
        End Function

        ''' <summary>
        ''' Return a DotNet native base type TLV data as tag.
        ''' </summary>
        ''' <param name="Data"></param>
        Public Shared Function GetNativeTag(Of NativeType As Structure)(ByVal Data() As Byte) As KsTlvBinNative(Of NativeType)
            Dim TagData As New KsTlvBinNative(Of NativeType)(Data)
            Return TagData
        End Function


        ''' <summary>
        ''' Analyses the content of a TLV structure. (Tag Length Value) To make things faster _
        ''' just give the start position to beginn.
        ''' </summary>
        ''' <param name="Info"></param>
        Public Function GetRefTypeTag(Of RefType As New)(ByVal Info As KsTlvBinInfoEx) As RefType
            Dim BytData(Info.TotLength - 1) As Byte
            Array.ConstrainedCopy(mBytData, Info.Start, BytData, 0, Info.TotLength)
            ' RefType is built with its parameterless constructor and then filled through the
            ' matching FromTlvBytes; a type absent from the list below is returned as newly
            ' constructed and unfilled.
            Dim Tag As New RefType

            ' Matching is by exact assembly-qualified name, so a subclass of a listed tag type
            ' does not fall into its base type's case.
            Select Case Tag.GetType.AssemblyQualifiedName
                Case GetType(KsTlvBinSingle).AssemblyQualifiedName
                    Dim TagData As KsTlvBinSingle = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinString).AssemblyQualifiedName
                    Dim TagData As KsTlvBinString = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinUCStr).AssemblyQualifiedName
                    Dim TagData As KsTlvBinUCStr = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinUInt16).AssemblyQualifiedName
                    Dim TagData As KsTlvBinUInt16 = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinUInt32).AssemblyQualifiedName
                    Dim TagData As KsTlvBinUInt32 = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinUInt64).AssemblyQualifiedName
                    Dim TagData As KsTlvBinUInt64 = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinUTF7Str).AssemblyQualifiedName
                    Dim TagData As KsTlvBinUTF7Str = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinInt64).AssemblyQualifiedName
                    Dim TagData As KsTlvBinInt64 = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinInt32).AssemblyQualifiedName
                    Dim TagData As KsTlvBinInt32 = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinInt16).AssemblyQualifiedName
                    Dim TagData As KsTlvBinInt16 = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinINETadr).AssemblyQualifiedName
                    Dim TagData As KsTlvBinINETadr = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinGuid).AssemblyQualifiedName
                    Dim TagData As KsTlvBinGuid = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinDouble).AssemblyQualifiedName
                    Dim TagData As KsTlvBinDouble = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinDecimal).AssemblyQualifiedName
                    Dim TagData As KsTlvBinDecimal = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinDateTmx).AssemblyQualifiedName
                    Dim TagData As KsTlvBinDateTmx = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinDate).AssemblyQualifiedName
                    Dim TagData As KsTlvBinDate = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinBoolean).AssemblyQualifiedName
                    Dim TagData As KsTlvBinBoolean = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinArray).AssemblyQualifiedName
                    Dim TagData As KsTlvBinArray = CObj(Tag) : TagData.FromTlvBytes(BytData)
                Case GetType(KsTlvBinAsciiStr).AssemblyQualifiedName
                    Dim TagData As KsTlvBinAsciiStr = CObj(Tag) : TagData.FromTlvBytes(BytData)
            End Select

            Return Tag
        End Function

        ''' <summary>
        ''' Returns a DotNet Reference type TLV data as container.
        ''' </summary>
        ''' <param name="Data"></param>
        ''' <returns></returns>
        Public Shared Function GetRefTypeTag(Of RefType As Class)(ByVal Data() As Byte) As RefType
            ' The record is first parsed as KsTlvBinBase; if that instance can be cast to RefType,
            ' for example when RefType is KsTlvBinBase itself, it is returned without a second
            ' parse.
            Dim TLVDat As New KsTlvBinBase(Data)
            If TypeOf CObj(TLVDat) Is RefType Then Return CType(CObj(TLVDat), RefType)
            ' Otherwise a new RefType is created and FromTlvBytes is called through late binding,
            ' so the method is resolved on the runtime type and a type lacking it fails only at
            ' run time.
            Dim Tag As Object = Activator.CreateInstance(GetType(RefType))
            Tag.FromTlvBytes(Data)
            Return CType(Tag, RefType)
        End Function

    End Class
End Namespace
