Option Explicit On
Option Infer Off
Imports System.IO
Namespace Data.SqlServer
''' <summary>
''' Constructors and the reading counterpart of WriteToFile.
''' </summary>
Partial Public Class KsDbDataBaseFileInfo

    Public Sub New()
        _TblInfos = New List(Of KsDbTableShortInfo)
        _CI = Globalization.CultureInfo.InvariantCulture
        _DbOrdinal = -1
    End Sub

    Public Sub New(ByVal Dlgt1 As KsDbAddToLogDelegate1, ByVal Dlgt2 As KsDbAddToLogDelegate2)
        Me.New()
        _DlgtLog1 = Dlgt1
        _DlgtLog2 = Dlgt2
    End Sub
    '
    '# Liest eine mit WriteToFile geschriebene Datei ein. Das Verzeichnis der Datei wird zum Backup-Verzeichnis
    '--------------------------------------------------------------------------------------------------
    Public Function ReadFromFile(ByVal File As FileInfo) As Boolean
        Dim srRead As StreamReader = Nothing
        Try
            ClearTblInf()
            srRead = File.OpenText()
            Dim Line As String = srRead.ReadLine()
            Do Until Line Is Nothing OrElse Line.Equals(cTknDBaseStart)
                Line = srRead.ReadLine()
            Loop
            If Line Is Nothing Then
                AddToLog(New ApplicationException("DB-Info-Datei """ & File.FullName & """: Kein Bezeichner " & cTknDBaseStart))
                Return False
            End If
            Line = srRead.ReadLine()
            Do Until Line Is Nothing OrElse Line.Equals(cTknDBaseEnde)
                Select Case True
                    Case Line.StartsWith(cBckTknProg) : BackupProgram = Line.Substring(cBckTknProg.Length)
                    Case Line.StartsWith(cBckTknStart) : BackupStart = DateTime.ParseExact(Line.Substring(cBckTknStart.Length), cDateTimeFormat, _CI)
                    Case Line.StartsWith(cBckTknEnde) : BackupEnd = DateTime.ParseExact(Line.Substring(cBckTknEnde.Length), cDateTimeFormat, _CI)
                    Case Line.StartsWith(cBckTknSource) : DataSource = Line.Substring(cBckTknSource.Length)
                    Case Line.StartsWith(cBckTknDbName) : DbName = Line.Substring(cBckTknDbName.Length)
                    Case Line.StartsWith(cBckTknDbOrdn) : DbOrdinal = Integer.Parse(Line.Substring(cBckTknDbOrdn.Length), _CI)
                    Case Else
                        AddToLog(New ApplicationException("DB-Info: Unbekannter Bezeichner (""" & Line & """)"))
                        Return False
                End Select
                Line = srRead.ReadLine()
            Loop
            ' The table files lie in the folder of the info file.
            DbDirectory = File.Directory
            Do Until Line Is Nothing OrElse Line.Equals(cTknInfoStart)
                Line = srRead.ReadLine()
            Loop
            If Line Is Nothing Then
                AddToLog(New ApplicationException("DB-Info-Datei """ & File.FullName & """: Kein Bezeichner " & cTknInfoStart))
                Return False
            End If
            ' Each record is read until FromDataStream meets the end of the table list.
            Do
                Dim tmpInfo As New KsDbTableShortInfo(_DlgtLog1, _DlgtLog2)
                tmpInfo.Culture = _CI
                If Not tmpInfo.FromDataStream(srRead, Line) Then Exit Do
                If Not AddTblInfo(tmpInfo) Then Return False
            Loop
            Return Line IsNot Nothing AndAlso Line.Equals(cTknInfoEnde)
        Catch ex As Exception
            AddToLog(ex)
            Return False
        Finally
            If srRead IsNot Nothing Then
                Try
                    srRead.Dispose()
                Catch ex As Exception
                End Try
            End If
        End Try
    End Function

End Class
End Namespace
