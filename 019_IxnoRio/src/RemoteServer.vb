''' <summary>
''' Holds a remote address and port and converts them to and from a single "xS = address:port" text
''' line. The third constructor parses such a line through FromFileString and throws when parsing
''' fails. ToFileString writes the same format that FromFileString reads back.
''' </summary>
Friend Class RemoteServer

#Region "Variable-Declarations"
    Private _Address As String = String.Empty
    Private _Port As Integer = 0
#End Region

#Region "Factory-Functions"
    Friend Sub New()
        ' ---------------------------------------------------
        ' Sub.....: New()
        ' Datum...: März 2011
        ' Funktion: 1ter. Standard-Konstruktor
        ' ---------------------------------------------------
        ' N/A


    End Sub

    Friend Sub New(ByVal xAdr As String, ByVal xPort As Integer)
        ' ---------------------------------------------------
        ' Sub.....: New()
        ' Datum...: März 2011
        ' Funktion: 2ter. Standard-Konstruktor
        ' ---------------------------------------------------
        Address = xAdr
        Port = xPort


    End Sub

    Friend Sub New(ByVal DataLine As String)
        ' ---------------------------------------------------
        ' Sub.....: New()
        ' Datum...: März 2011
        ' Funktion: 3ter. Standard-Konstruktor
        ' ---------------------------------------------------
        If Not FromFileString(DataLine) Then
            ' Any line FromFileString rejects, such as an empty one or one not starting with "xS",
            ' stops construction with this exception.
            Throw New ApplicationException("Decoder-Error")
        End If

    End Sub


#End Region


#Region "Properties"
    Friend Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal value As String)
            _Address = (String.Empty & value).Trim
        End Set
    End Property

    Friend Property Port() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal value As Integer)
            ' Negative values become 0 and values above 65535 become 65535; unlike the port in
            ' QuavitoSvrInfo, 0 passes through unchanged.
            Select Case value
                Case Is < 0
                    _Port = 0
                Case Is > 65535
                    _Port = 65535
                Case Else
                    _Port = value
            End Select
        End Set
    End Property
#End Region

#Region "Read/Write-File-Lines"
    Friend Function ToFileString() As String
        Return "xS = " & _Address & ":" & _Port.ToString
    End Function

    Friend Function FromFileString(ByVal Line As String) As Boolean
        ' -------------------------------------------------------------
        ' Datum...: Nov. 2012
        ' -------------------------------------------------------------
        ' Var.Decl.
        Dim xRV As Boolean
        Dim xDaten As String
        Dim pLen, pVal As Integer

        Try
            ' Init.Work
            xRV = True
            Line = (String.Empty & Line).Trim

            If Line.Length > 0 Then

                ' The "xS" prefix check is case-sensitive; everything after the first "=" is taken
                ' as the payload.
                If Line.StartsWith("xS") Then
                    pVal = Line.IndexOf("=")
                    xDaten = Line.Substring(pVal + 1, Line.Length - (pVal + 1)).Trim
                    ' The split uses the first colon, e.g. "xS = srv1 : 8080" gives address "srv1"
                    ' and port 8080; a payload without a colon makes Substring throw, which the
                    ' Catch turns into False.
                    pLen = xDaten.IndexOf(":")
                    _Address = xDaten.Substring(0, pLen).Trim
                    ' The backing fields are written directly, so the Port setter's clamp is not
                    ' applied here; a port text that does not parse as an integer gives 0.
                    If Not Integer.TryParse(xDaten.Substring(pLen + 1, xDaten.Length - (pLen + 1)).Trim, _Port) Then
                        _Port = 0
                    End If
                Else
                    xRV = False
                End If
            Else
                xRV = False
            End If

        Catch ex As Exception
            xRV = False
        End Try

        ' Return
        Return xRV
    End Function
#End Region

End Class
