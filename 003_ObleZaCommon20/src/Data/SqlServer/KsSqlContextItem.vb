' Holds the settings for a database connection and turns them into a connection object through
' NewConnection. The settings are server, credentials, database, timeout, server type, context and
' program name. NewConnection chooses the class by ServerType: KsOleDbConn for OleDB, KsSqlConn
' for SqlServer, and Nothing for every other type. It then copies context, timeout, database and
' credentials onto the new object without opening it. Setters normalize input: strings are
' trimmed, Nothing becomes empty, the timeout is kept at -1 or above and the connection limit at 0
' or above.
Namespace Data.SqlServer

    Public Class KsSqlContextItem

        ' --- Members ------------------
#Region " --- Members --- "

        ''' <summary>
        ''' Default program identifier built from fixed text and the four-part version of the
        ''' running application; ProgramName returns it whenever no name is set.
        ''' </summary>
        Private cxPROGRAM As String = "Fabrikam Common Help " & My.Application.Info.Version.ToString(4)

        Private _ServerName As String = String.Empty
        Private _UserName As String = String.Empty
        Private _PassWord As String = String.Empty
        ''' <summary>
        ''' Defaults to integrated security, so a KsOleDbConn built from a fresh item connects with
        ''' SSPI and sends no user name or password unless this is set to False.
        ''' </summary>
        Private _IntSec As Boolean = True
        Private _DataBase As String = String.Empty
        ''' <summary>
        ''' -1 means no timeout was chosen; NewConnection then leaves the connection's own timeout
        ''' untouched.
        ''' </summary>
        Private _TimeOut As Integer = -1
        '
        Private _ServerType As KsSqlConnType = KsSqlConnType.Unknown

        ' Programname
        Private _ProgramName As String = String.Empty

        ' Context
        Private _Context As String = String.Empty

        ' Begrenzung der maximalen Anzahl an Connections
        Private _MaxConns As Integer = 0

#End Region

        ' --- Properties ---------------
#Region " --- Properties --- "


        '
        Public Property ServerName() As String
            Get
                Return Me._ServerName
            End Get
            Set(ByVal value As String)
                Me._ServerName = ("" & value).Trim
            End Set
        End Property

        '
        Public Property UserName() As String
            Get
                Return Me._UserName
            End Get
            Set(ByVal value As String)
                Me._UserName = ("" & value).Trim
            End Set
        End Property

        '
        Public Property PassWord() As String
            Get
                Return Me._PassWord
            End Get
            Set(ByVal value As String)
                ' Kept untrimmed so spaces that belong to the password survive.
                Me._PassWord = ("" & value)
            End Set
        End Property

        '
        Public Property IntegratedSecurity() As Boolean
            Get
                Return Me._IntSec
            End Get
            Set(ByVal value As Boolean)
                Me._IntSec = value
            End Set
        End Property

        '
        Public Property DataBase() As String
            Get
                Return Me._DataBase
            End Get
            Set(ByVal value As String)
                Me._DataBase = ("" & value).Trim
            End Set
        End Property

        '
        Public Property TimeOut() As Integer
            Get
                Return Me._TimeOut
            End Get
            Set(value As Integer)
                ' Example: -7 becomes -1, 0 stays 0 here but becomes 15 once KsOleDbConn's
                ' ConnectionTimeOut setter receives it, and 30 stays 30.
                If value < -1 Then value = -1

                Me._TimeOut = value
            End Set
        End Property

        ' The expected server type
        Public Property ServerType() As KsSqlConnType
            Get
                Return Me._ServerType
            End Get
            Set(ByVal value As KsSqlConnType)
                Me._ServerType = value
            End Set
        End Property

        ' The exepcted (optional) context
        Public Property Context() As String
            Get
                Return Me._Context
            End Get
            Set(ByVal value As String)
                Me._Context = ("" & value).Trim
            End Set
        End Property

        ' Flag, ob Programname initialisiert ist
        Public ReadOnly Property HasProgramName() As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me._ProgramName)
            End Get
        End Property

        ' Icaller CompanyName
        Public Property ProgramName As String
            Get
                ' The setter turns whitespace-only names into empty ones, which then fall back to
                ' cxPROGRAM.
                If Me.HasProgramName Then
                    ' Userdefinierter ProgrammIdentifier
                    Return Me._ProgramName
                Else
                    Return Me.cxPROGRAM
                End If
            End Get
            Set(value As String)
                Me._ProgramName = ("" & value).Trim
            End Set
        End Property

        ' Max. number of allowed connections at once
        ' If provided value is negativ, take 0
        Public Property MaxConnections As Integer
            Get
                Return Me._MaxConns
            End Get
            Set(value As Integer)
                ' Only stored here; NewConnection passes neither this value nor ProgramName to the
                ' connection it creates.
                If value < 0 Then value = 0


                Me._MaxConns = value
            End Set
        End Property

#End Region

        ' --- Methoden -----------------
#Region "--- Öffentliche  Funktionen ------"


        '
        Public Function NewConnection() As IKsSqlServerConnection

            ' --- Lokale Variablen ------
            Dim xRes As IKsSqlServerConnection
            ' --- Ende Lokale Variablen -

            '
            Try

                ' Vorgabe-Ergebnis
                xRes = Nothing

                ' Check Contet
                Select Case Me._ServerType

                    ' Every type without a branch that creates an object leaves xRes as Nothing,
                    ' so the method returns Nothing for it.
                    Case KsSqlConnType.NoConn
                        ' don't do anything

                    Case KsSqlConnType.MySql
                        ' don't do anything (for the moment)

                    Case KsSqlConnType.Odbc
                        ' don't do anything (for the moment)

                    Case KsSqlConnType.OleDB
                        ' Created without connecting; the caller still has to call Connect after
                        ' the settings below are applied.
                        xRes = New KsOleDbConn

                    Case KsSqlConnType.Oracle
                        ' don't do anything (for the moment)

                    Case KsSqlConnType.SqlServer
                        xRes = New KsSqlConn


                    Case KsSqlConnType.Unknown
                        ' don't do anything here
                End Select

                ' in case, we got a connection type
                If xRes IsNot Nothing Then

                    '
                    With xRes
                        ' Context (Preset, so that connect will run most informally)
                        .Context = Me._Context

                        '
                        ' Timeout over 0
                        If Me._TimeOut > -1 Then .ConnectionTimeOut = Me._TimeOut

                        ' Datenbank
                        .InitialDatabase = Me._DataBase

                        ' User credentials
                        .IntegratedSecurity = Me._IntSec
                        ' Copied even under integrated security; KsOleDbConn.Connect leaves user
                        ' name and password out when IntegratedSecurity is True.
                        .Server = Me._ServerName
                        .UserName = Me._UserName
                        .UserPassword = Me._PassWord

                    End With

                End If

                ' Provide result
                Return xRes

            Catch ex As Exception
                ' An exception while creating or configuring the object gives Nothing, the same
                ' result as an unsupported server type.
                Return Nothing
            End Try

        End Function

#End Region

        ' --- Mitglieder ---------------
#Region "--- Objekte ------"

#End Region

    End Class

End Namespace
