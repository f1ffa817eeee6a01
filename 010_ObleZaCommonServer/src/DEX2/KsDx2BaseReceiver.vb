Namespace DEX2
''' <summary>
'''  Empfänger eines DEX/2-Telegramms
''' </summary>
Public Class KsDx2BaseReceiver
    ''' <summary>
    ''' Ascii-Encoder
    ''' </summary>
    Private _EncAscii As New System.Text.ASCIIEncoding
    ''' <summary>
    ''' Unicode-Encoder
    ''' </summary>
    Private _EncUniC As New System.Text.UnicodeEncoding
    ''' <summary>
    ''' Empfangene Daten
    ''' </summary>
    Private _RecData As String = String.Empty
    ''' <summary>
    ''' Übertragungstyp
    ''' </summary>
    Private _Dx2Type As String = String.Empty
    ''' <summary>
    ''' Übertragung beendet
    ''' </summary>
    Private _IsComplete As Boolean = False
    ''' <summary>
    ''' Anmeldename
    ''' </summary>
    Private _UserName As String = String.Empty
    ''' <summary>
    ''' Übertragung läuft
    ''' </summary>
    Private _Receiving As Boolean = False
    ''' <summary>
    ''' Startdatenprüfung OK
    ''' </summary>
    Private _StartChkOk As Boolean = False
    ''' <summary>
    ''' Endedatenprüfung OK
    ''' </summary>
    Private _EndChkOk As Boolean = False
    ''' <summary>
    ''' Formatfehler
    ''' </summary>
    Private _FormatErr As Boolean = False
    ''' <summary>
    ''' Fehler im Strom
    ''' </summary>
    Private _ErrFlag As Boolean = False
    ''' <summary>
    ''' Zeigt an, ob das Telegramm komplett erhalten und geprüft ist
    ''' </summary>
    Public Property [IsComplete]() As Boolean
        Get
            Return Me._IsComplete
        End Get
        Set(ByVal value As Boolean)
            Me._IsComplete = value

        End Set
    End Property
    ''' <summary>
    ''' Anmeldename
    ''' </summary>
    Public ReadOnly Property [UserID]() As String
        Get
            Return Me._UserName
        End Get

    End Property
    ''' <summary>
    ''' Zeigt an, ob eine Übertragung abläuft
    ''' </summary>
    Public ReadOnly Property [Receiving]() As Boolean
        Get
            Return Me._Receiving
        End Get

    End Property
    ''' <summary>
    ''' Liest den Telegrammtyp des empfangenen Telegramms
    ''' </summary>
    Public ReadOnly Property [ReceivedDx2Type]() As String
        Get
            Return Me._Dx2Type
        End Get

    End Property
    ''' <summary>
    ''' Zeigt an, ob die Startdatenprüfung OK ist
    ''' </summary>
    Private Property [ChkOkStart]() As Boolean
        Get
            Return Me._StartChkOk
        End Get

        Set(ByVal value As Boolean)
            Me._StartChkOk = value

        End Set
    End Property
    ''' <summary>
    ''' Zeigt an, ob die Endedatenprüfung OK ist
    ''' </summary>
    Private Property [ChkOkEnd]() As Boolean
        Get
            Return Me._EndChkOk
        End Get

        Set(ByVal value As Boolean)
            Me._EndChkOk = value

        End Set
    End Property
    ''' <summary>
    ''' Zeigt an, ob das Telegramm ein falsches Format hat
    ''' </summary>
    Public Property [FormatErr]() As Boolean
        Get
            Return Me._FormatErr
        End Get
        Set(ByVal value As Boolean)
            Me._FormatErr = value
        End Set
    End Property
    ''' <summary>
    ''' Fehlerflag
    ''' </summary>
    Public Property [ErrorFlag]() As Boolean
        Get
            Return Me._ErrFlag
        End Get
        Set(ByVal value As Boolean)
            Me._ErrFlag = value
        End Set
    End Property
    ''' <summary>
    ''' Ruft empfangene Daten als string ab
    ''' </summary>
    Public ReadOnly Property ReceivedData() As String
        Get
            Return Me._RecData
        End Get
    End Property
    ''' <summary>
    ''' Gekapselte Hinzufügemethode, zeigt, ob der Text vollständig ist
    ''' </summary>
    Public Function AddReceivedData(ByVal Data As String) As Boolean
        Try
            AddReceivedData = True
            If Me._FormatErr Or Me._IsComplete Then Return False
            If Not Me.Receiving And Not Me.IsComplete Then
                Me._Receiving = True
                Me.ChkOkStart = False
                Me._RecData = String.Empty
                Me._IsComplete = False
            End If
            Me._RecData = Me._RecData & String.Empty & Data
            If Me._RecData.Length >= "$$Dx2Start$$".Length And Not Me.ChkOkStart Then

                If Not Me.ChkOkStart Then
                    Me.ChkOkStart = True
                    If Not Me._RecData.StartsWith("$$Dx2Start$$") Then
                        Me.FormatErr = True
                        Return False
                    End If
                End If
            End If
            Me.ChkOkEnd = Me._RecData.LastIndexOf("§§Dx2End§§") > -1
            If Me.ChkOkEnd Then
                Try
                    Dim Sr As New System.IO.StringReader(Me._RecData)
                    Dim line As String = Nothing
                    Dim r As Boolean = False
                    Do
                        line = Sr.ReadLine
                        If Not String.IsNullOrEmpty(line) Then
                            If line.StartsWith("Dx2Type:") Then
                                line = line.Substring("Dx2Type:".Length)
                                Me._Dx2Type = line
                            ElseIf line.StartsWith("UserID:") Then
                                Me._UserName = New System.Text.UnicodeEncoding().GetString(Convert.FromBase64String(line.Substring("UserID:".Length)))
                            End If
                            If line.Contains("§§Dx2End§§") Then r = True
                        End If

                    Loop While Not (line Is Nothing Or r)

                    If r Then
                        Me._Receiving = False
                        Me._IsComplete = True
                    End If

                Catch ex As Exception
                    Me.FormatErr = True
                    Return False
                End Try
            End If
        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Gekapselte Hinzufügemethode, zeigt, ob der Text vollständig ist
    ''' </summary>
    ''' <param name="Data">Text von dem Stream</param>
    ''' <returns>True, wenn keine Fehler aufgetreten sind</returns>
    Public Function AddReceivedData(ByVal Data As IO.MemoryStream) As Boolean
        Try
            Return AddReceivedData(New System.Text.UTF8Encoding().GetString(Data.ToArray))

        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Gekapselte Hinzufügemethode, zeigt, ob der Text vollständig ist
    ''' </summary>
    ''' <param name="Data">Text von dem Stream</param>
    ''' <returns>True, wenn keine Fehler aufgetreten sind</returns>
    Public Function AddReceivedData(ByVal Data As Byte()) As Boolean
        Try
            Return AddReceivedData(New System.Text.UTF8Encoding().GetString(Data))

        Catch ex As Exception
            Return False

        End Try
    End Function

End Class
End Namespace
