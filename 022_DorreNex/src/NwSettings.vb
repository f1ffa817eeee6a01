''' <summary>
''' Holds the client's network settings and loads and saves them from two text files. The settings
''' file stores the initial server, the client id and a list of RemoteServer entries. ReadData loads
''' the settings file and then the server-list file, which fills a separate collection of
''' QuavitoSvrInfo entries. ReadServerList reloads only that second file, and WriteServerList
''' replaces it with raw text that a later ReadServerList or ReadData parses. WriteData saves only
''' the settings file, in the line order that ReadData expects. Every method catches its own
''' exceptions and reports failure as False instead of throwing.
''' </summary>
Friend Class NwSettings
    Private _SvrColl As Collection = New Collection
    Private _CltID As String = String.Empty
    Private _InitSvr As RemoteServer = New RemoteServer
    ''' <summary>
    ''' QuavitoSvrInfo entries parsed from the server-list file; it is cleared and refilled by
    ''' ReadServerList and by ReadData.
    ''' </summary>
    Private _SvrExtColl As Collection = New Collection


#Region "Konstruktor"
    Friend Sub New()
        ' The default port stays in effect until ReadData reads a valid first line from the
        ' settings file.
        _InitSvr.Port = 25700
    End Sub
#End Region ' Konstruktor


#Region "Online-Methoden"
    ''' <summary>Liest Namensserverliste, CSV-Format</summary>
    Friend Function ReadServerList() As Boolean
        Dim mSuccess As Boolean
        Try
            mSuccess = True
            Dim mFInfo As IO.FileInfo = New IO.FileInfo(GblAppSetting.NwServersFile)
            Dim mReader As IO.StreamReader
            Dim sLine As String
            ' If the server-list file does not exist, the existing entries are kept and the method
            ' still returns True.
            If mFInfo.Exists() Then
                _SvrExtColl.Clear()
                mReader = mFInfo.OpenText()
                sLine = Nothing
                Dim mSvrInf As QuavitoSvrInfo = Nothing
                ' After the last line, ReadLine returns Nothing and the loop body runs once more;
                ' FromDataLine rejects that empty input, so no extra entry is added. Blank lines
                ' and comment lines are skipped the same way.
                Do
                    sLine = mReader.ReadLine
                    mSvrInf = New QuavitoSvrInfo
                    If mSvrInf.FromDataLine(sLine) Then
                        _SvrExtColl.Add(mSvrInf)
                    End If
                Loop Until sLine Is Nothing
                mReader.Close()
            End If
        Catch ex As Exception
            mSuccess = False
        End Try

        Return mSuccess
    End Function


#End Region ' Online-Methoden


#Region "Properties"
    Friend ReadOnly Property Servers() As Collection
        Get
            Return _SvrColl
        End Get
    End Property

    Friend ReadOnly Property ServersExt() As Collection
        Get
            Return _SvrExtColl
        End Get
    End Property

    Friend ReadOnly Property InitialSvr() As RemoteServer
        Get
            Return _InitSvr
        End Get
    End Property

    Friend Property CltId() As String
        Get
            Return _CltID
        End Get
        Set(ByVal value As String)
            ' Adding the value to String.Empty turns Nothing into an empty string before Trim, so
            ' CltId is never Nothing.
            _CltID = (String.Empty + value).Trim
        End Set
    End Property
#End Region ' Properties


#Region "Methoden"
    Friend Function WriteData() As Boolean
        Dim fStream As IO.FileStream = Nothing
        Dim mSuccess As Boolean

        Try
            mSuccess = True
            Dim mFInfo As IO.FileInfo = New IO.FileInfo(GblAppSetting.NwSettingsFile)
            Dim mWriter As IO.StreamWriter
            ' The folder is created on the first save. FileMode.Create below empties any existing
            ' file, so the file is rewritten completely each time.
            If Not mFInfo.Exists() Then
                If Not (mFInfo.Directory.Exists()) Then
                    mFInfo.Directory.Create()
                End If
            End If
            fStream = New IO.FileStream(GblAppSetting.NwSettingsFile, IO.FileMode.Create)
            ' The parameterless UTF8Encoding writes no byte-order mark, so the first line starts
            ' directly with the "xS" prefix that RemoteServer.FromFileString checks for.
            mWriter = New IO.StreamWriter(fStream, New System.Text.UTF8Encoding)
            mWriter.WriteLine(_InitSvr.ToFileString)
            mWriter.WriteLine(CltId)

            Dim mSvr As RemoteServer
            For Each mSvr In _SvrColl
                mWriter.WriteLine(mSvr.ToFileString)
            Next
            mWriter.Flush()
            fStream.Flush()

        Catch ex As Exception
            mSuccess = False
        Finally
            ' The writer is only flushed. Closing the underlying stream here releases the file
            ' even when an exception stopped the writes partway.
            If Not (fStream Is Nothing) Then
                Try
                    fStream.Close()
                    fStream.Dispose()
                Catch ex As Exception
                End Try
            End If
        End Try

        Return mSuccess
    End Function

    ''' <summary>
    ''' Data is written exactly as given, with no parsing. Only a later ReadServerList or ReadData
    ''' checks its lines.
    ''' </summary>
    Friend Function WriteServerList(ByVal Data As String) As Boolean
        Dim fStream As IO.FileStream = Nothing
        Dim mSuccess As Boolean

        Try
            mSuccess = True
            Dim mFInfo As IO.FileInfo = New IO.FileInfo(GblAppSetting.NwServersFile)
            Dim mWriter As IO.StreamWriter
            If Not mFInfo.Exists() Then
                If Not (mFInfo.Directory.Exists()) Then
                    mFInfo.Directory.Create()
                End If
            End If
            fStream = New IO.FileStream(GblAppSetting.NwServersFile, IO.FileMode.Create)
            mWriter = New IO.StreamWriter(fStream, New System.Text.UTF8Encoding)
            mWriter.Write(Data)
            mWriter.Flush()
            fStream.Flush()

        Catch ex As Exception
            mSuccess = False
        Finally
            If Not (fStream Is Nothing) Then
                Try
                    fStream.Close()
                    fStream.Dispose()
                Catch ex As Exception
                End Try
            End If
        End Try

        Return mSuccess
    End Function


    Friend Function ReadData() As Boolean
        Dim mSuccess As Boolean
        Try
            mSuccess = True
            Dim mFInfo As IO.FileInfo = New IO.FileInfo(GblAppSetting.NwSettingsFile)
            Dim mReader As IO.StreamReader
            Dim sLine As String
            Dim lNr As Integer
            ' If the settings file is missing, InitialSvr, CltId and Servers keep their current
            ' values.
            If mFInfo.Exists() Then
                _SvrColl.Clear()
                mReader = mFInfo.OpenText()
                sLine = Nothing
                Dim mRemSvr As RemoteServer = Nothing
                Do
                    sLine = mReader.ReadLine
                    ' Lines starting with an apostrophe are skipped and do not advance lNr. Blank
                    ' lines, and the final Nothing, do advance it. For example, a file with only
                    ' one line puts Nothing at position 2, and CltId becomes an empty string.
                    If Not (String.Empty + sLine).Trim.StartsWith("'") Then
                        lNr += 1
                        Select Case lNr
                            Case 1
                                _InitSvr.FromFileString(sLine)
                            Case 2
                                CltId = sLine
                            Case Else
                                Try
                                    ' This constructor throws when the line cannot be decoded. The
                                    ' Catch turns that into Nothing, so blank lines, malformed
                                    ' lines and the final Nothing read are left out of the list.
                                    mRemSvr = New RemoteServer(sLine)
                                Catch ex As Exception
                                    mRemSvr = Nothing
                                End Try
                                If Not (mRemSvr Is Nothing) Then
                                    _SvrColl.Add(mRemSvr)
                                End If
                        End Select
                    End If
                Loop Until sLine Is Nothing
                mReader.Close()
            End If

            ' The server-list file is read the same way as in ReadServerList. An exception while
            ' reading the settings file jumps past this part, so ServersExt is then not reloaded.
            mFInfo = New IO.FileInfo(GblAppSetting.NwServersFile)
            If mFInfo.Exists() Then
                _SvrExtColl.Clear()
                mReader = mFInfo.OpenText()
                sLine = Nothing
                Dim mSvrInf As QuavitoSvrInfo = Nothing
                lNr = 0
                Do
                    sLine = mReader.ReadLine
                    mSvrInf = New QuavitoSvrInfo
                    If mSvrInf.FromDataLine(sLine) Then
                        _SvrExtColl.Add(mSvrInf)
                    End If
                Loop Until sLine Is Nothing
                mReader.Close()
            End If
        Catch ex As Exception
            mSuccess = False
        End Try

        Return mSuccess
    End Function
#End Region ' Methoden
End Class
