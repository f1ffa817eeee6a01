' Keeps the configured virtual hosts in a dictionary keyed by lowercased host name, together with
' a standard port. It loads and saves them as one KsHttpHost data line per entry, either as UTF-8
' text or, in the bin variant, as Windows-1252 bytes written in Base64. ReadData and WriteData
' serialize access through a shared lock object. The standard port also survives binary
' serialization through GetObjectData and the matching constructor, and MyClone produces a deep
' copy.
Imports System.IO
Imports System.Text

Namespace Http
    <Serializable()> _
    Public Class KsHttpHosts
        Inherits Dictionary(Of String, KsHttpHost)

#Region " Codestructure "
        'Methods
        '------------------------------------------------------------------------------------------
        'New()
        '
        'Add()
        '
        'ReadData()
        'WriteData()
        '------------------------------------------------------------------------------------------

#End Region

#Region " Members "

        Private Const cSTDPORTTOKKEN As String = "StdPort:"

        ''' <summary>
        ''' Only ReadData and WriteData lock on this; Add, MyClone and the inherited dictionary
        ''' members do not.
        ''' </summary>
        Private _ObjSyncLock As New Object
        Private _StdPort As Integer = 80

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            For Each entry As System.Runtime.Serialization.SerializationEntry In info
                If entry.Name = "StdPort" Then StdPort = CInt(entry.Value)
            Next
        End Sub

        <System.Security.SecurityCritical()> _
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("StdPort", _StdPort)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Keys are stored lowercased while the dictionary keeps its default case-sensitive
        ''' comparer, so lookups must pass a lowercased name. Calls through a Dictionary-typed
        ''' reference skip this overload and keep the key's case, and a Nothing key throws.
        ''' </summary>
        Public Overloads Sub Add(ByVal Key As String, ByVal Value As KsHttpHost)
            MyBase.Add(Key.ToLower(), Value)
        End Sub

        Public Property StdPort() As Integer
            Get
                Return _StdPort
            End Get
            Set(ByVal value As Integer)
                ' Values outside 1 to 65535 reset to 80 instead of being clamped as
                ' KsHttpHost.Port does, so 0 and 70000 both give 80.
                If (value > 0) And (value <= 65535) Then
                    _StdPort = value
                Else
                    _StdPort = 80
                End If
            End Set
        End Property

#End Region

#Region " Supportive File Methods "

        Public Function ReadData(ByVal DataFile As String, ByVal IsBinFile As Boolean) As Boolean
            SyncLock _ObjSyncLock
                Dim fInfo As FileInfo = Nothing
                Dim sRDR As StreamReader = Nothing
                Dim enc As Encoding = Encoding.GetEncoding(1252)

                Try
                    ReadData = True

                    fInfo = New FileInfo(DataFile)
                    ' A missing file is not an error: the method returns True and the current
                    ' entries stay untouched; only an existing file clears them first.
                    If fInfo.Exists Then
                        Me.Clear()
                        If IsBinFile Then
                            sRDR = New StreamReader(fInfo.OpenRead, enc)
                        Else
                            sRDR = New StreamReader(fInfo.OpenRead, New UTF8Encoding())
                        End If

                        Dim HostInfo As KsHttpHost = Nothing
                        Dim sLine As String = Nothing
                        Dim sTrimLine As String = String.Empty
                        Dim sBinLine As String = String.Empty

                        ' The final ReadLine returns Nothing, and that pass runs once more as an
                        ' empty line. In text mode the empty line fails KsHttpHost's parse; in bin
                        ' mode an empty Base64 string decodes to an empty line. Either way the
                        ' empty-name check drops it.
                        Do
                            HostInfo = Nothing
                            sLine = sRDR.ReadLine
                            sTrimLine = String.Empty & sLine

                            ' A line whose trimmed text starts with an apostrophe is a comment; in
                            ' bin mode this is tested on the encoded text, before decoding.
                            If Not sTrimLine.Trim().StartsWith("'") Then
                                If IsBinFile Then
                                    ' Text that is not valid Base64 throws here, ending the read
                                    ' with False.
                                    sBinLine = enc.GetString(Convert.FromBase64String(String.Empty & sLine))

                                    ' A line starting with "StdPort:", in any letter case, sets
                                    ' the standard port from the text after the token, so
                                    ' "StdPort: 8080" yields 8080.
                                    If Not sBinLine.ToLower.StartsWith(cSTDPORTTOKKEN.ToLower) Then
                                        HostInfo = New KsHttpHost(sBinLine)
                                    Else
                                        ' TryParse writes 0 to the field on failure, which the
                                        ' setter, like any port out of range, turns into 80.
                                        Integer.TryParse(sBinLine.Substring(cSTDPORTTOKKEN.Length, sBinLine.Length - cSTDPORTTOKKEN.Length).Trim, _StdPort)
                                        StdPort = _StdPort
                                    End If
                                Else
                                    If Not sTrimLine.ToLower.StartsWith(cSTDPORTTOKKEN.ToLower) Then
                                        HostInfo = New KsHttpHost(sTrimLine)
                                    Else
                                        Integer.TryParse(sTrimLine.Substring(cSTDPORTTOKKEN.Length, sTrimLine.Length - cSTDPORTTOKKEN.Length).Trim, _StdPort)
                                        StdPort = _StdPort
                                    End If
                                End If

                                ' Hosts with an empty name are dropped, including every line that
                                ' failed to parse. A repeated name, even one differing only in
                                ' case, makes Add throw. The read then ends with False and keeps
                                ' the entries read so far.
                                If (Not HostInfo Is Nothing) AndAlso (HostInfo.HostName.Length > 0) Then Me.Add(HostInfo.HostName, HostInfo)
                            End If
                        Loop Until sLine Is Nothing

                        sRDR.Close()
                        sRDR.Dispose()
                        sRDR = Nothing

                        For Each HostInfo In Values
                            If HostInfo.Port < 1 Then HostInfo.Port = _StdPort
                        Next
                    End If
                Catch ex As System.Exception
                    Return False
                Finally
                    ' The reader is still open here only when an exception skipped the normal
                    ' close, which sets sRDR to Nothing; errors while closing are swallowed.
                    Try
                        If Not sRDR Is Nothing Then
                            sRDR.Close()
                            sRDR.Dispose()
                        End If
                    Catch exNested As System.Exception
                    End Try
                End Try
            End SyncLock
        End Function

        Public Function WriteData(ByVal DataFile As String, ByVal IsBinFile As Boolean) As Boolean
            SyncLock _ObjSyncLock
                Dim fInfo As FileInfo = Nothing
                Dim sWTR As StreamWriter = Nothing
                Dim fStream As FileStream = Nothing
                Dim enc As Encoding = Encoding.GetEncoding(1252)

                Try
                    WriteData = True

                    fInfo = New FileInfo(DataFile)
                    ' An existing file is truncated; otherwise any missing directory is created
                    ' along with the file. FileShare.None keeps other handles out while writing.
                    If fInfo.Exists Then
                        fStream = New FileStream(DataFile, FileMode.Truncate, FileAccess.ReadWrite, FileShare.None)
                    Else
                        If Not fInfo.Directory.Exists Then fInfo.Directory.Create()
                        fStream = New FileStream(DataFile, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                    End If

                    If IsBinFile Then
                        sWTR = New StreamWriter(fStream, enc)
                    Else
                        sWTR = New StreamWriter(fStream, New UTF8Encoding())
                    End If

                    ' Each host becomes one ToDataLine line; in bin mode that line is encoded as
                    ' Windows-1252 bytes and written as Base64, the inverse of ReadData's
                    ' decoding.
                    For Each HostInfo As KsHttpHost In Values
                        If IsBinFile Then
                            sWTR.WriteLine(Convert.ToBase64String(enc.GetBytes(HostInfo.ToDataLine())))
                        Else
                            sWTR.WriteLine(HostInfo.ToDataLine())
                        End If
                    Next

                    sWTR.Close()
                    sWTR.Dispose()
                    sWTR = Nothing

                    fStream.Close()
                    fStream.Dispose()
                    fStream = Nothing
                Catch ex As System.Exception
                    Return False
                Finally
                    ' The nested Finally makes the stream close run even if closing the writer
                    ' throws; a normal run has already set both to Nothing.
                    Try
                        If Not sWTR Is Nothing Then
                            sWTR.Close()
                            sWTR.Dispose()
                            sWTR = Nothing
                        End If
                    Finally
                        Try
                            If Not fStream Is Nothing Then
                                fStream.Close()
                                fStream.Dispose()
                                fStream = Nothing
                            End If
                        Catch exNested As System.Exception
                        End Try
                    End Try
                End Try
            End SyncLock
        End Function

#End Region

#Region " Supportive Methods "

        Public Function MyClone() As KsHttpHosts
            Try
                Dim result As New KsHttpHosts
                ' The field is copied directly, bypassing the StdPort setter's range check.
                result._StdPort = _StdPort

                For Each pair As KeyValuePair(Of String, KsHttpHost) In Me
                    ' Each host is rebuilt through its setters, so the copy shares no KsHttpHost
                    ' instance with the source; Nothing values stay Nothing.
                    Dim hostCopy As New KsHttpHost
                    If Not pair.Value Is Nothing Then
                        hostCopy.HostName = pair.Value.HostName
                        hostCopy.Port = pair.Value.Port
                        hostCopy.HostDirectory = pair.Value.HostDirectory
                        hostCopy.IndexFile = pair.Value.IndexFile
                    Else
                        hostCopy = Nothing
                    End If
                    ' Adding through the base Dictionary keeps each key exactly as stored instead
                    ' of passing it through the lowercasing Add.
                    DirectCast(result, Dictionary(Of String, KsHttpHost)).Add(pair.Key, hostCopy)
                Next

                Return result
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Function

#End Region

    End Class
End Namespace
