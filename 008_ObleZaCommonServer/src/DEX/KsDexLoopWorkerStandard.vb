' A server loop worker that takes its settings, connection dictionaries and loggers from the host
' through write-only properties, and serves a cached user dictionary. SetConfigData must run after
' ConfigObject has been assigned. It copies the four loggers from the loaded settings into log
' wrappers and gets the user reader. GetUsers reads user data on its first call, then rereads only
' after the configured number of seconds has passed, and it never returns Nothing. Errors are
' stored in LastException rather than thrown.
Namespace DEX
    Friend Class KsDexLoopWorkerStandard
        Implements IKsDexServerLoopWorker

        Private _LastExcept As Exception
        Private _ExitLoop As Boolean = False

        Private _ConfigFileName As String = String.Empty
        Private _Settings As KsSvrDexSvrConfig

        Private _MainLogWrp As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper
        Private _MainBrdCstLogWrp As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper
        Private _SvrLogWrp As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper
        Private _SvrBrdCstLogWrp As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper

        Private _UserReader As IKsDexUserReaderObject = Nothing
        Private _UserData As Dictionary(Of String, IKsDexUser)
        ''' <summary>
        ''' Sentinel date meaning no successful read yet. GetUsers treats any year up to 2000 as
        ''' "never loaded".
        ''' </summary>
        Private _LastUserRead As DateTime = #1/1/2000#

        Private _WorkConnections As Dictionary(Of String, KsDexControlChannel)
        Private _ControlConnections As Dictionary(Of String, KsDexControlChannel)

        Public WriteOnly Property ConfigObject() As Object Implements IKsDexServerLoopWorker.ConfigObject
            Set(value As Object)
                ' A value of any other type is ignored silently, and the previously assigned
                ' settings stay in place.
                If TypeOf value Is KsSvrDexSvrConfig Then
                    _Settings = CType(value, KsSvrDexSvrConfig)
                End If
            End Set
        End Property

        Public WriteOnly Property ControlConnections() As Object Implements IKsDexServerLoopWorker.ControlConnections
            Set(value As Object)
                If TypeOf value Is Dictionary(Of String, KsDexControlChannel) Then
                    ' The host's dictionary instance is stored here; it is not built by this
                    ' worker.
                    _ControlConnections = CType(value, Dictionary(Of String, KsDexControlChannel))
                End If
            End Set
        End Property

        Public ReadOnly Property ExitLoop() As Boolean Implements IKsDexServerLoopWorker.ExitLoop
            Get
                Return _ExitLoop
            End Get
        End Property

        Public ReadOnly Property LastException() As System.Exception Implements IKsDexServerLoopWorker.LastException
            Get
                Return _LastExcept
            End Get
        End Property

        Public WriteOnly Property MainBrdCstLogger() As IKsDexLogger Implements IKsDexServerLoopWorker.MainBrdCstLogger
            Set(value As IKsDexLogger)
                ' The wrapper exists from construction, so setting a logger only changes which
                ' logger the wrapper writes to.
                _MainBrdCstLogWrp.LoggerDex = value
            End Set
        End Property

        Public WriteOnly Property MainLogger() As IKsDexLogger Implements IKsDexServerLoopWorker.MainLogger
            Set(value As IKsDexLogger)
                _MainLogWrp.LoggerDex = value
            End Set
        End Property

        Public WriteOnly Property ServerBrdCstLogger() As IKsDexLogger Implements IKsDexServerLoopWorker.ServerBrdCstLogger
            Set(value As IKsDexLogger)
                _SvrBrdCstLogWrp.LoggerDex = value
            End Set
        End Property


        Public WriteOnly Property ServerLogger() As IKsDexLogger Implements IKsDexServerLoopWorker.ServerLogger
            Set(value As IKsDexLogger)
                _SvrLogWrp.LoggerDex = value

            End Set
        End Property

        Public Event ServerNotify As KsSvrWorkerEventHandler Implements IKsDexServerLoopWorker.ServerNotify

        Public Function SetConfigData() As Boolean Implements IKsDexServerLoopWorker.SetConfigData
            Try
                ' The result stays False unless settings were assigned and report DataLoaded.
                SetConfigData = False

                If Not _Settings Is Nothing Then
                    If _Settings.DataLoaded Then
                        ' Assignment goes through this class's own logger properties, so each
                        ' logger ends up inside its wrapper.
                        MainLogger = _Settings.MainLogger
                        MainBrdCstLogger = _Settings.BrdCstLogger
                        ServerLogger = _Settings.SvrControlLogger
                        ServerBrdCstLogger = _Settings.SvrBrdCstLogger

                        _UserReader = _Settings.GetUserDataAdminObj

                        SetConfigData = True
                    End If
                End If
            Catch ex As Exception
                _LastExcept = ex
                SetConfigData = False
            End Try

            Return SetConfigData

        End Function

        Public WriteOnly Property WorkConnections() As Object Implements IKsDexServerLoopWorker.WorkConnections
            Set(value As Object)
                If TypeOf value Is Dictionary(Of String, KsDexControlChannel) Then
                    _WorkConnections = CType(value, Dictionary(Of String, KsDexControlChannel))
                End If
            End Set
        End Property

        Public WriteOnly Property WorkerConfigFile() As String Implements IKsDexServerLoopWorker.WorkerConfigFile
            Set(value As String)
                ' Concatenating with String.Empty turns a Nothing value into an empty string, so
                ' Trim cannot fail on null.
                _ConfigFileName = (String.Empty + value).Trim
            End Set
        End Property

        Public Function GetUsers() As Dictionary(Of String, IKsDexUser) Implements IKsDexServerLoopWorker.GetUsers
            Try
                If Not _UserReader Is Nothing Then

                    ' If ReadUserData fails, the sentinel stays in place, so the next call tries a
                    ' full read again right away.
                    If _LastUserRead.Year <= 2000 Then

                        If _UserReader.ReadUserData Then
                            _UserData = _UserReader.UserData
                            _LastUserRead = Now
                        End If

                    Else

                        ' An interval of zero or less turns off refreshing after the first load.
                        ' For example, with an interval of 60, a call 61 seconds after the last
                        ' read rereads the data, while a call at 59 seconds returns the cached
                        ' dictionary.
                        If _Settings.UserDataUpdateInterval > 0 Then
                            Dim span As TimeSpan = Now.Subtract(_LastUserRead)

                            If span.TotalSeconds > _Settings.UserDataUpdateInterval Then
                                ' If a reread fails, the old data and the old timestamp are kept,
                                ' so the next call tries again.
                                If _UserReader.ReadUserData Then
                                    _UserData = _UserReader.UserData
                                    _LastUserRead = Now
                                End If
                            End If
                        End If

                    End If
                End If

                ' Callers get an empty dictionary instead of Nothing when no data has ever been
                ' read.
                If _UserData Is Nothing Then
                    _UserData = New Dictionary(Of String, IKsDexUser)
                End If

                GetUsers = _UserData
            Catch ex As Exception
                ' The exception is recorded, and whatever data was cached before the failure,
                ' possibly stale, is still returned.
                _LastExcept = ex
                If _UserData Is Nothing Then
                    _UserData = New Dictionary(Of String, IKsDexUser)
                End If
                GetUsers = _UserData
            End Try

            Return GetUsers
        End Function

        Public Function LoopFunction() As Boolean Implements IKsDexServerLoopWorker.LoopFunction

            ' Does no work on each pass and always reports True.
            Return True

        End Function
    End Class

End Namespace
