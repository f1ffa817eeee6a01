' Parses "Key: Value" configuration lines into a read-only description of a callable function:
' command, assembly, class, function member, parameters, rights and a flag. Callers pass lines one
' at a time to AddLine, which fills the private fields that the read-only properties expose, and a
' later line overwrites an earlier value for the same key. Rights are stored as a
' semicolon-delimited string with a leading and trailing ';', and ContainsRight relies on that
' form to match whole entries. MyClone and Deserialize rebuild instances through BinaryFormatter
' with a binder that resolves only this class.
Imports System.IO

Namespace FktHdl

    <Serializable()> _
    Public Class QuavitoFctHdlInfo

        Private _Command As String = String.Empty

        Private _AssemblyName As String = String.Empty
        Private _ClassName As String = String.Empty
        Private _FctnName As String = String.Empty

        Private _FctnMbr As String = String.Empty
        Private _AssemblyFile As String = String.Empty

        Private _Params As String = String.Empty
        Private _AddParams As String = String.Empty

        ''' <summary>
        ''' Holds the rights in the form ";A;B;" as normalized by AddLine, so each entry has a
        ''' semicolon on both sides.
        ''' </summary>
        Private _Rights As String = String.Empty

        Private _IsDX2Fctn As Boolean = False

        Public ReadOnly Property Command() As String
            Get
                Return _Command
            End Get
        End Property

        Public ReadOnly Property AssemblyName() As String
            Get
                Return _AssemblyName
            End Get
        End Property

        Public ReadOnly Property ClassName() As String
            Get
                Return _ClassName
            End Get
        End Property

        Public ReadOnly Property FctnName() As String
            Get
                Return _FctnName
            End Get
        End Property

        Public ReadOnly Property FctnMemberName() As String
            Get
                Return _FctnMbr
            End Get
        End Property

        Public ReadOnly Property AssemblyFile() As String
            Get
                Return _AssemblyFile
            End Get
        End Property

        Public ReadOnly Property ParamString() As String
            Get
                Return _Params
            End Get
        End Property

        Public ReadOnly Property AddParams() As String
            Get
                Return _AddParams
            End Get
        End Property

        ''' <summary>
        ''' An empty Rights value is stored as ";" (length 1), so the result is True only when at
        ''' least one character besides that separator is present.
        ''' </summary>
        Public ReadOnly Property HasRights() As Boolean
            Get
                Return _Rights.Length > 1
            End Get
        End Property

        Public ReadOnly Property IsDx2Function() As Boolean
            Get
                Return _IsDX2Fctn
            End Get
        End Property

        ''' <summary>
        ''' Returns True for any "Key: Value" line, even when the key is unknown and nothing is
        ''' stored. Returns False for blank or null input, for lines starting with ' or rem in any
        ''' case (so "Remark: x" is skipped too), for lines without a colon, and on any exception.
        ''' </summary>
        Public Function AddLine(ByVal Line As String) As Boolean
            Try
                Dim x As Integer
                Dim Key As String, Value As String

                AddLine = True

                Line = (String.Empty + Line).Trim
                If Line.StartsWith("'") Or Line.ToLower.StartsWith("rem") Then
                    Return False
                End If

                ' Only the first colon splits the line, so "AssemblyFile: C:\x.dll" gives the key
                ' "AssemblyFile" and the value "C:\x.dll".
                x = Line.IndexOf(":")
                If x > -1 Then
                    Key = Line.Substring(0, x).Trim
                    Value = Line.Substring(x + 1, Line.Length - (x + 1)).Trim


                    ' Keys match case-insensitively; the key ObjectName fills ClassName and the
                    ' key FctnMbr fills FctnMemberName.
                    Select Case Key.ToUpper
                        Case "Command".ToUpper
                            _Command = Value

                        Case "AssemblyName".ToUpper
                            _AssemblyName = Value

                        Case "ObjectName".ToUpper
                            _ClassName = Value

                        Case "FctnName".ToUpper
                            _FctnName = Value

                        Case "FctnMbr".ToUpper
                            _FctnMbr = Value

                        Case "AssemblyFile".ToUpper
                            _AssemblyFile = Value

                        Case "Params".ToUpper
                            _Params = Value

                        Case "AddParams".ToUpper
                            _AddParams = Value

                        Case "Rights".ToUpper
                            _Rights = Value
                            ' Example: "Read;Write" becomes ";Read;Write;", and an empty value
                            ' becomes ";".
                            If Not _Rights.EndsWith(";") Then _Rights += ";"
                            If Not _Rights.StartsWith(";") Then _Rights = ";" + _Rights

                        Case "IsDex2".ToUpper
                            _IsDX2Fctn = False
                            ' Only the first character decides: values such as "1", "Ja", "true"
                            ' or "T" set the flag, and anything else clears it.
                            _IsDX2Fctn = Value.StartsWith("1") Or Value.StartsWith("J") Or Value.StartsWith("j") Or Value.StartsWith("t") Or Value.StartsWith("T")
                    End Select
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Wraps the requested right in semicolons the same way, so "Write" searches for ";Write;"
        ''' and does not match ";ReadWrite;". A null right throws inside the Try and yields False.
        ''' </summary>
        Public Function ContainsRight(ByVal Right As String, ByVal CaseSensitive As Boolean) As Boolean
            Try

                If Not Right.EndsWith(";") Then Right += ";"
                If Not Right.StartsWith(";") Then Right = ";" + Right

                If CaseSensitive Then
                    Return _Rights.IndexOf(Right) > -1
                Else
                    Return _Rights.ToUpper.IndexOf(Right.ToUpper) > -1
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Makes a deep copy by serializing into memory and reading the stream back through the
        ''' restricting binder; any failure returns Nothing instead of throwing.
        ''' </summary>
        Public Function MyClone() As QuavitoFctHdlInfo
            Try
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Binder = New FctHdlInfoBinder()
                Dim ms As New System.IO.MemoryStream
                bf.Serialize(ms, Me)
                ms.Position = 0
                MyClone = CType(bf.Deserialize(ms), QuavitoFctHdlInfo)

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Data must hold a stream written by BinaryFormatter for this class; null data, a
        ''' different root type or any other failure returns Nothing.
        ''' </summary>
        Public Shared Function Deserialize(ByVal Data As Byte()) As QuavitoFctHdlInfo
            Try
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Binder = New FctHdlInfoBinder()
                Dim ms As New System.IO.MemoryStream(Data)
                ms.Position = 0
                Deserialize = CType(bf.Deserialize(ms), QuavitoFctHdlInfo)

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        'only the info class itself may be created from a serialized stream
        Private NotInheritable Class FctHdlInfoBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            ''' <summary>
            ''' Compares only the full type name and ignores asmName; the exception it throws
            ''' reaches MyClone or Deserialize and becomes a Nothing result there.
            ''' </summary>
            Public Overrides Function BindToType(ByVal asmName As String, ByVal tpName As String) As Type
                If tpName = GetType(QuavitoFctHdlInfo).FullName Then Return GetType(QuavitoFctHdlInfo)
                Throw New System.Runtime.Serialization.SerializationException("Unexpected type: " & tpName)
            End Function
        End Class

    End Class
End Namespace
