Imports System.Collections.Generic
Namespace TlvBinary
    
    ''' <summary>
    ''' Collects Tags grouped in Structures.
    ''' </summary>
    ''' <remarks>This is a list of tags collected for one base type: _
    ''' <list><item>Name: The C# name of the type, must exists in the default constructor_
    ''' of the tlv structure/object</item>. 
    ''' <item>This list must be reverse compatible to older (smaler than actual) object_
    ''' versions and older objects must be compatible to future bigger types. That means: _
    ''' Add new tags from the end of  the list and change existing tag data only at _
    ''' the end of the list when the tag serves special not general purposes</item></list></remarks>
    <Serializable()> _
    Public Class KsTagCollector
        Inherits Dictionary(Of String, KsTlvBinBase)

        Public Overloads Sub Add(ByVal Key As String, ByVal Data As KsTlvBinBase)
            If ContainsKey(Key.ToLower) Then
                Remove(Key.ToLower)
            End If
            MyBase.Add(Key.ToLower, Data)
        End Sub

        Public Function GetTag(Of TTag)(ByVal Key As String) As TTag
            If ContainsKey(Key.ToLower) Then
                Return CType(CObj(MyBase.Item(Key.ToLower)), TTag)
            Else
                Dim T As TTag
                Return T
            End If
        End Function

        Default Public Overloads Property Item(ByVal Key As String) As KsTlvBinBase
            Get
                Return MyBase.Item(Key.ToLower)
            End Get
            Set(ByVal value As KsTlvBinBase)
                MyBase.Item(Key.ToLower) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the maximum used length of all byte arrays including _
        ''' their headers.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Make sure your data buffer in calling byte array has _
        ''' enough place!</remarks>
        Public Overloads Function GetTotalLength() As UInt32
            Dim MaxLen As UInt32 = 0

            For Each Item As KsTlvBinBase In Values
                MaxLen += Item.TotalLength
            Next

            Return MaxLen
        End Function

        ''' <summary>
        ''' Gets the binary data of all tags as one byte array.
        ''' </summary>
        Public Function GetDataOfTags() As Byte()
            Dim TotLen As Int32 = GetTotalLength()
            If TotLen = 0 Then Return Nothing
            Dim BytData(TotLen - 1) As Byte
            Dim Index As Integer = 0

            For Each Item As KsTlvBinBase In Me.Values
                Array.ConstrainedCopy(Item.GetTlvBytes, 0, BytData, Index, CInt(Item.TotalLength))
                Index += CInt(Item.TotalLength)
            Next

            Return BytData
        End Function

    End Class
End Namespace
