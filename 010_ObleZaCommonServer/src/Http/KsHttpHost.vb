' Holds one virtual host's settings (name, port, directory, index file) and converts them to and
' from a single line of the form name;port;directory;index. Every value goes through the property
' setters, whatever its source. They trim text, add a trailing backslash to a non-empty directory,
' fall back to a default index file and clamp the port. A parsed line is therefore normalized
' exactly like direct assignment, and KsHttpHosts reads and writes its collections with these
' lines.
Namespace Http
    <Serializable()> _
    Public Class KsHttpHost
        Inherits Object

#Region " Members "

        Private Const cUSESVRBASEDIR As String = "[SvrBaseDir]\"

        Private _HostName As String = String.Empty
        Private _HostDir As String = String.Empty
        Private _IndexFile As String = "Index.htm"
        Private _Port As Integer = 80

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal DataLine As String)
            MyBase.New()
            ' The parse result is discarded; a bad line leaves the instance with an empty
            ' HostName, which KsHttpHosts.ReadData relies on to skip it.
            FromDataLine(DataLine)
        End Sub

#End Region

#Region " Properties "

        Public Property HostName() As String
            Get
                Return _HostName
            End Get
            Set(ByVal value As String)
                _HostName = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property HostDirectory() As String
            Get
                Return _HostDir
            End Get
            Set(ByVal value As String)
                _HostDir = (String.Empty & value).Trim()
                If (_HostDir.Length > 0) AndAlso (Not _HostDir.EndsWith("\")) Then _HostDir &= "\"
            End Set
        End Property

        Public ReadOnly Property HostDirectoryFormated() As String
            Get
                If UseServerBaseDirectory Then
                    ' Strips the "[SvrBaseDir]\" prefix, matched in any letter case, so
                    ' "[SvrBaseDir]\web\" becomes "web\"; any other directory is returned
                    ' unchanged.
                    Return _HostDir.Substring(cUSESVRBASEDIR.Length, _HostDir.Length - cUSESVRBASEDIR.Length)
                Else
                    Return _HostDir
                End If
            End Get
        End Property

        Public Property IndexFile() As String
            Get
                Return _IndexFile
            End Get
            Set(ByVal value As String)
                _IndexFile = (String.Empty & value).Trim()
                If (_IndexFile.Length = 0) Then _IndexFile = "Index.Htm"
            End Set
        End Property

        Public Property Port() As Integer
            Get
                Return _Port
            End Get
            Set(ByVal value As Integer)
                ' Out-of-range ports are clamped rather than rejected: 0 or a negative value
                ' becomes 1, and 70000 becomes 65535.
                Select Case value
                    Case Is < 1
                        value = 1
                    Case Is > 65535
                        value = 65535
                End Select
                _Port = value
            End Set
        End Property

        Public ReadOnly Property UseServerBaseDirectory() As Boolean
            Get
                Return HostDirectory.ToLower.StartsWith(cUSESVRBASEDIR.ToLower)
            End Get
        End Property

#End Region

#Region " Supportive Methods "

        Public Function ToDataLine() As String
            Try
                Return HostName & ";" & Port.ToString & ";" & HostDirectory & ";" & IndexFile
            Catch ex As System.Exception
                Return String.Empty
            End Try
        End Function

        Public Function FromDataLine(ByVal Data As String) As Boolean
            Try
                FromDataLine = True

                ' Fields beyond the fourth are ignored; fewer than four fields, a non-numeric port
                ' or a Nothing argument throws. Values assigned before the failure stay set, and
                ' only HostName is cleared.
                Dim arrHostProps() As String = Data.Split(";".ToCharArray)
                HostName = arrHostProps(0)
                Port = Integer.Parse(arrHostProps(1))
                HostDirectory = arrHostProps(2)
                IndexFile = arrHostProps(3)
            Catch ex As System.Exception
                HostName = String.Empty
                Return False
            End Try
        End Function

#End Region

    End Class
End Namespace
