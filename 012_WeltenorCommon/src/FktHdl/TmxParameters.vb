' Holds named parameter items keyed by their parameter name and converts the whole set to and from
' a line-based text form, optionally wrapped in UTF-8 Base64. ToString writes the data-type item
' first and then one line per parameter. FromString clears the entries and rebuilds them from such
' lines, sending the tag line back into the data-type item rather than the dictionary. Binary
' serialization stores the dictionary data plus one "TmxDataType" entry, which the serialization
' constructor reads back.
Imports System.IO
Imports System.Text
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.Service.Performance

Namespace FktHdl
<Serializable()> _
Public Class TmxParameters
    Inherits Dictionary(Of String, TmxParamItem)

#Region " Declarations "
    ''' <summary>
    ''' Reserved parameter name for the line that carries the collection's data type in the text
    ''' form.
    ''' </summary>
    Private Const cDATATYPETAG As String = "$$DataType$$"

    'Type (for own definitions)
    Private _DataType As String = String.Empty
    Private _UnEnc As New UnicodeEncoding
    ''' <summary>
    ''' Keeps the data type outside the dictionary entries, yet ToString still writes it.
    ''' </summary>
    Private _DtItem As New TmxParamItem(cDATATYPETAG, "", TmxParamDataTypes.Ksh_Text)
#End Region

#Region " Construction "
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The base constructor restores the entries; the loop then picks out the value GetObjectData
    ''' adds under "TmxDataType".
    ''' </summary>
    Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(Info, Context)
        For Each E As System.Runtime.Serialization.SerializationEntry In Info
            If E.Name = "TmxDataType" Then
                Me.DataType = CStr(E.Value)
            End If
        Next
    End Sub

    Public Overrides Sub GetObjectData(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(Info, Context)
        Info.AddValue("TmxDataType", Me.DataType)
    End Sub

    Public Sub New(ByVal Utf8DataString As String)
        MyBase.New()
        Me.FromString(Utf8DataString)
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Keys the item by its ParameterName; a name already present makes the base Add throw instead
    ''' of replacing.
    ''' </summary>
    Public Overloads Sub Add(ByVal Param As TmxParamItem)
        MyBase.Add(Param.ParameterName, Param)
    End Sub

    ''' <summary>
    ''' A missing name is caught and answered with a new default item, so callers never receive
    ''' Nothing.
    ''' </summary>
    Function ParamByName(ByVal ParamName As String) As TmxParamItem
        Try
            Return (MyBase.Item(ParamName))
        Catch Ex As Exception
            Return New TmxParamItem
        End Try
    End Function
#End Region

    'Defined data types
    Public ReadOnly Property TmxDexDataType() As String
        Get
            Return "TmxParamCollDex" 'DEX - Data Exchange
        End Get
    End Property
    Public ReadOnly Property TmxHttpDataType() As String
        Get
            Return "xTmxParamCollDex" 'DEX - Data Exchange
        End Get
    End Property
    Public ReadOnly Property TmxDexBinDataType() As String
        Get
            Return "TmxParamCollDex_BIN" 'DEX - Data Exchange
        End Get
    End Property
    Public ReadOnly Property TmxHttpBinDataType() As String
        Get
            Return "xTmxParamCollDex_BIN" 'DEX - Data Exchange
        End Get
    End Property

#Region " Overrides "
    ''' <summary>
    ''' The data-type line comes first, ahead of all parameter lines.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Dim SB As New System.Text.StringBuilder
        SB.AppendLine(_DtItem.MakeParamLine)
        For Each I As TmxParamItem In MyBase.Values
            SB.AppendLine(I.MakeParamLine)
        Next
        Return SB.ToString
    End Function

    Public Overloads Function ToString(ByVal AsBase64 As Boolean) As String
        If AsBase64 Then
            Try
                ' UTF-8 before Base64 matches the decoding in FromString(DataStr, True); any
                ' failure yields an empty string.
                Return Convert.ToBase64String((New System.Text.UTF8Encoding).GetBytes(Me.ToString))
            Catch Ex As Exception
                Return String.Empty
            End Try
        End If
        Return Me.ToString
    End Function

    Public Function FromString(ByVal DataUtf8 As String) As Boolean
        'Vorsicheitsmaßnahme - erst die Collection löschen damit keine alten Parameter herumhängen
        Try
            FromString = True ' Alles Ok
            ' Only the dictionary is cleared; input without a tag line keeps the previous
            ' DataType.
            MyBase.Clear() 'And Collection.Add for new values

            Dim DataReader As New StringReader(DataUtf8)
            Dim line As String = Nothing
            Do
                line = DataReader.ReadLine()
                ' Prefixing String.Empty turns the final Nothing from ReadLine into an empty
                ' string, so blank lines and end of input are both skipped.
                If (String.Empty & line).Trim.Length > 0 Then
                    Dim I As New TmxParamItem(line)
                    ' A later line with a name already present replaces the earlier item.
                    If Me.ContainsKey(I.ParameterName) Then
                        'To prevent doubles
                        Me.Item(I.ParameterName) = I
                    Else
                        'Gedacht für den Datentyp der Collection
                        If I.ParameterName = cDATATYPETAG Then
                            _DtItem.String = I.String
                        Else
                            'Neue ist Regelfall
                            MyBase.Add(I.ParameterName, I)
                        End If
                    End If
                End If
            Loop Until line Is Nothing
        Catch Ex As Exception
            ' Items parsed before the failure stay in the collection.
            FromString = False
        End Try
    End Function

    Public Function FromString(ByVal DataStr As String, ByVal AsBase64 As Boolean) As Boolean
        If AsBase64 Then
            ' Decoding runs outside any Try, so malformed Base64 raises an exception instead of
            ' returning False.
            Return Me.FromString((New System.Text.UTF8Encoding).GetString(Convert.FromBase64String(DataStr)))
        End If
        Return Me.FromString(DataStr)
    End Function
#End Region

    'Type (for own definitions)
    Property DataType() As String
        Get
            Return _DtItem.String
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string; surrounding blanks are removed.
            _DtItem.String = (String.Empty & value).Trim
        End Set
    End Property

    Public Shared ReadOnly Property TmxDexDataTypeS() As String
        Get
            Return "TmxParamCollDex" 'DEX - Data Exchange
        End Get
    End Property

End Class
End Namespace
