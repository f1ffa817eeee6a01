' Wraps one serializable .NET object of type T as a TLV container with type id 129 that holds two
' child tags: tag 1 keeps T's assembly-qualified name and tag 2 keeps the BinaryFormatter bytes of
' the value. Setting Value serializes into the Data tag, and reading Value deserializes those
' bytes through KsTlvObjContBinder, which only resolves types compatible with T. When bytes are
' loaded into the base, the SetBytesNotify handler splits the payload with
' KsTlvBinNativeTypeFactory and rebuilds the Type and Data tags from tag ids 1 and 2. Every
' constructor calls Initialize first, because the tag dictionary must exist before TagID, Value or
' FromTlvBytes touch it.
Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary


Namespace TlvBinary
    ''' <summary>
    ''' Stores .NET Objects with TLV support. The Object(s) must be serializable.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class KsTlvNamedBinObjCont(Of T)
        Inherits KsTlvBinBase

        Private MS As MemoryStream
        Private FMT As New BinaryFormatter

        Private ClassType As New KsTlvBinString(1, GetType(T).AssemblyQualifiedName)
        Private ClassData As New KsTlvBinArray(2)

#Region "Internals to Inherit"

        ''' <summary>
        ''' Registers the two child tags under the keys that BaseType, Value and the SetBytesNotify
        ''' handler look up; the Type tag holds T's name even before any data is loaded.
        ''' </summary>
        Private Sub Initialize()
            mBytTypId = 129
            TagDict = New KsTagCollector()
            TagDict.Add("Type", New KsTlvBinString(1, GetType(T).AssemblyQualifiedName))
            TagDict.Add("Data", New KsTlvBinArray(2))
        End Sub

#End Region

#Region "Constructors"

        ''' <summary>
        ''' new empty Object 
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Initialize()
        End Sub

        Public Sub New(ByVal TagID As Int32)
            MyBase.New()
            Initialize()
            Me.TagID = TagID
        End Sub

        Public Sub New(ByVal TagID As Int32, ByVal Value As T)
            MyBase.New()
            Initialize()
            Me.TagID = TagID
            Me.Value = Value
        End Sub

        ''' <summary>
        ''' Initialize from data
        ''' </summary>
        ''' <param name="Data"></param>
        ''' <remarks></remarks>
        Public Sub New(ByRef Data() As Byte)
            MyBase.New()
            Initialize()
            FromTlvBytes(Data)
        End Sub

        ''' <summary>
        ''' Initialize from data
        ''' </summary>
        ''' <param name="Data"></param>
        ''' <remarks></remarks>
        Public Sub New(ByRef Data() As Byte, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Initialize()
            Dim BytData(Info.TotLength - 1) As Byte
            ' Only the record described by Info is copied out of Data before parsing, and a range
            ' that runs beyond Data throws from ConstrainedCopy.
            Array.ConstrainedCopy(Data, Info.Start, BytData, 0, Info.TotLength)
            FromTlvBytes(BytData)
        End Sub

        ''' <summary>
        ''' Initialize from filestream
        ''' </summary>
        ''' <param name="DataStream">The data stream.</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef DataStream As FileStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Initialize()
            Dim BytData(Info.TotLength - 1) As Byte
            ' The stream is moved to the record's start, so the caller's Position changes; a read
            ' shorter than TotLength throws EndOfStreamException instead of parsing a truncated
            ' record.
            DataStream.Position = Info.Start
            If DataStream.Read(BytData, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(BytData)
        End Sub

        ''' <summary>
        ''' Initialize from memory-stream
        ''' </summary>
        ''' <param name="DataStream">The data stream.</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef DataStream As MemoryStream, ByVal Info As KsTlvBinInfoEx)
            MyBase.New()
            Initialize()
            Dim BytData(Info.TotLength - 1) As Byte
            DataStream.Position = Info.Start
            If DataStream.Read(BytData, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()

            FromTlvBytes(BytData)
        End Sub

        Public Function Synchronize() As Boolean
            Try
                SynchronizeChilds()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

        Public ReadOnly Property BaseType() As String
            Get
                ' After bytes are loaded, the Type tag holds the name read from those bytes, which
                ' need not be T's name.
                Return TagDict.GetTag(Of KsTlvBinString)("Type").value
            End Get
        End Property

        Public Property Value() As T
            Get
                Try
                    MS = New MemoryStream(TagDict.GetTag(Of KsTlvBinArray)("Data").Value)
                    MS.Position = 0
                    ' Installing the binder limits deserialization to what KsTlvObjContBinder
                    ' admits for T; a rejected type raises SerializationException, which the catch
                    ' below turns into the default of T.
                    FMT.Binder = New KsTlvObjContBinder(GetType(T))
                    Return CType(FMT.Deserialize(MS), T)

                Catch ex As Exception
                    ' Missing, empty or unreadable data all yield Nothing or the zero value of T
                    ' rather than an error.
                    Dim Output As T
                    Return Output
                Finally
                    If Not MS Is Nothing Then MS.Close()
                End Try

            End Get
            Set(ByVal Value As T)
                Try
                    MS = New MemoryStream
                    FMT.Serialize(MS, Value)
                    MS.Position = 0
                    TagDict.GetTag(Of KsTlvBinArray)("Data").Value = MS.ToArray

                Catch ex As Exception
                    ' When serialization fails, for example for a non-serializable value, the Data
                    ' tag is cleared rather than keeping the previous bytes.
                    TagDict.GetTag(Of KsTlvBinArray)("Data").Value = Nothing
                Finally
                    MS.Close()
                End Try
            End Set
        End Property

#Region "Public overrides"

        Private Sub KsTlvNamedBinObjCont_SetBytesNotify(ByVal sender As Object, ByRef e As GetSetTlvHandlerEventArgs) Handles MyBase.SetBytesNotify
            Dim BytData() As Byte = Me.GetDataBytes
            Dim Factory As New KsTlvBinNativeTypeFactory(BytData)
            Dim Info As KsTlvBinInfoEx
            Dim Infos As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim IsOk As Boolean

            ' Marked handled whether or not parsing succeeds; a failure is reported only through
            ' ResultOk.
            e.IsHandled = True
            Infos = Factory.AnalyseData(IsOk)

            If IsOk Then
                For Each Info In Infos
                    ' Tag ids other than 1 and 2 are skipped, and a tag missing from the data
                    ' leaves the default set by Initialize in place.
                    Select Case Info.TagID
                        Case 1
                            Me.TagDict("Type") = New KsTlvBinString(BytData, Info)
                        Case 2
                            Me.TagDict("Data") = New KsTlvBinArray(BytData, Info)
                    End Select
                Next
            Else
                e.ResultOk = False

            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Admits only T (and types derived from it) for a container of T; for an Exception container also
    ''' the Data dictionary types of the exception graph. Any other type throws SerializationException.
    ''' </summary>
    Friend NotInheritable Class KsTlvObjContBinder
        Inherits Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Type that the container's T stands for; every candidate type from the stream is checked
        ''' against it.
        ''' </summary>
        Private ReadOnly RootType As Type

        Public Sub New(ByVal RootType As Type)
            Me.RootType = RootType
        End Sub

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' With throwOnError False, Type.GetType gives Nothing for an unresolvable name, which
            ' falls through to the SerializationException below.
            Dim xType As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If xType IsNot Nothing Then
                ' The two dictionary types are matched by full name only and are admitted only
                ' when RootType is Exception or derives from it; anything else must be assignable
                ' to RootType.
                If RootType.IsAssignableFrom(xType) OrElse (GetType(Exception).IsAssignableFrom(RootType) _
                AndAlso (xType.FullName = "System.Collections.ListDictionaryInternal" _
                OrElse xType.FullName = "System.Collections.ListDictionaryInternal+DictionaryNode")) Then
                    Return xType
                End If
            End If
            Throw New Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
        End Function
    End Class
End Namespace
