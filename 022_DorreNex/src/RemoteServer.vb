' Stores one server endpoint as an address and a port, and converts it to and from the "xS =
' address:port" line used in the settings file. NwSettings writes these lines with ToFileString
' and reads them back with FromFileString. It also uses the line-based constructor, which throws
' so that bad lines can be skipped.
Imports System.Net.IPAddress

Friend Class RemoteServer
    Private _Address As String = String.Empty
    Private _Port As Integer = 0

#Region "Konstruktor"
    Friend Sub New()
    End Sub
    Friend Sub New(ByVal xAdr As String, ByVal xPort As Integer)
        Me.Address = xAdr
        Me.Port = xPort
    End Sub

    ''' <summary>
    ''' A line that FromFileString rejects causes an ApplicationException, so callers must catch it.
    ''' NwSettings.ReadData does this to skip bad lines.
    ''' </summary>
    Friend Sub New(ByVal DataLine As String)
        If Not FromFileString(DataLine) Then Throw New ApplicationException("Decoder-Error")
    End Sub
#End Region ' Konstruktor

#Region "Properties"
    Friend Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal xValue As String)
            _Address = (String.Empty + xValue).Trim
        End Set
    End Property
    Friend Property Port() As Integer
        Set(ByVal xValue As Integer)
            Select Case xValue
                ' Negative ports become 0 and ports above 65535 become 65535.
                Case Is < 0 : _Port = 0
                Case Is > 65535 : _Port = 65535
                Case Else : _Port = xValue
            End Select
        End Set
        Get
            Return _Port
        End Get
    End Property
#End Region ' Properties

#Region "Methoden"
    Friend Function ToFileString() As String
        Return "xS = " + _Address + ":" + _Port.ToString
    End Function

    Friend Function FromFileString(ByVal Line As String) As Boolean
        Dim mSuccess As Boolean
        Dim s As String
        Dim i1, i2 As Integer
        Try
            mSuccess = True
            Line = (String.Empty + Line).Trim
            If (Line.Length > 0) Then
                If Line.StartsWith("xS") Then
                    i2 = Line.IndexOf("=")
                    s = Line.Substring(i2 + 1, Line.Length - (i2 + 1)).Trim
                    i1 = s.IndexOf(":")
                    _Address = s.Substring(0, i1).Trim
                    ' If the port text is not a number, TryParse leaves 0 in _Port, and the
                    ' assignment below sets 0 again explicitly.
                    If Not (Integer.TryParse(s.Substring(i1 + 1, s.Length - (i1 + 1)).Trim, _Port)) Then
                        _Port = 0
                    End If
                Else
                    mSuccess = False
                End If
            Else
                mSuccess = False
            End If
        Catch ex As Exception
            mSuccess = False
        End Try

        Return mSuccess
    End Function

#End Region ' Methoden

End Class
