' Takes snapshots of the machine's IP Helper connection tables, counts rows per TCP state, and
' keeps trigger levels that can be loaded from or saved to the local machine registry.
' ReadConnections and Readv6Connections fill TcpResult with KsTcpListEntry objects and fill
' _StateCount, which TcpCounter reports. CheckNetStatTrigger runs the private Count passes into
' the separate _CntrState array and flips two hysteresis flags against the Total and TimeWait
' level pairs. Each Read and Count helper asks the API for the needed size, allocates unmanaged
' memory, reads the table and frees the memory again. Each public Read, Write and Check method
' clears the stored exception at its start and records any exception that reaches its own Catch,
' so LastExecption describes only the latest such call.
Imports Microsoft.Win32

Public Class KsTcpNetStat
    Private Const ERROR_INSUFFICIENT_BUFFER As Integer = 112
    Private Const ERROR_BUFFER_OVERFLOW As Integer = 111
    Private Const ERROR_INVALID_PARAMETER As Integer = 87
    Private Const ERROR_NO_DATA As Integer = 232
    Private Const ERROR_NOT_SUPPORTED As Integer = 50
    ''' <summary>
    ''' This is the only status code the helpers compare against: any other result from the second
    ''' API call makes the helper return False.
    ''' </summary>
    Private Const ERROR_SUCCESS As Integer = 0
    ''' <summary>
    ''' These constants index _StateCount and _CntrState: slot 0 holds a total, slots 1 to 12 follow
    ''' the MIB TCP state numbering from closed through delete TCB, and slot 13 collects any other
    ''' state value.
    ''' </summary>
    Private Const TCP_STATE_TOTCOUNTER As Integer = 0
    Private Const TCP_STATE_CLOSED As Integer = 1
    Private Const TCP_STATE_LISTEN As Integer = 2
    Private Const TCP_STATE_SYN_SENT As Integer = 3
    Private Const TCP_STATE_SYN_RCVD As Integer = 4
    Private Const TCP_STATE_ESTAB As Integer = 5
    Private Const TCP_STATE_FIN_WAIT1 As Integer = 6
    Private Const TCP_STATE_FIN_WAIT2 As Integer = 7
    Private Const TCP_STATE_CLOSE_WAIT As Integer = 8
    Private Const TCP_STATE_CLOSING As Integer = 9
    Private Const TCP_STATE_LAST_ACK As Integer = 10
    Private Const TCP_STATE_TIME_WAIT As Integer = 11
    Private Const TCP_STATE_DELETE_TCB As Integer = 12
    ''' <summary>
    ''' This key sits under HKEY_LOCAL_MACHINE and holds the four trigger levels as DWORD values,
    ''' named by the next four constants.
    ''' </summary>
    Private Const KS_SVR_KEY As String = "SOFTWARE\OBLEZA\TCP\Connections"
    Private Const KS_SVR_TW_LOW As String = "TimeWait_Lower"
    Private Const KS_SVR_TW_UP As String = "TimeWait_Upper"
    Private Const KS_SVR_TOT_LOW As String = "Total_Lower"
    Private Const KS_SVR_TOT_UP As String = "Total_Upper"
    ''' <summary>
    ''' These 32768 extra bytes are added beyond the size reported by the first API call, leaving
    ''' room for rows that appear before the second call.
    ''' </summary>
    Private Const KS_DLL_MEMADD As Integer = 32768

    ''' <summary>
    ''' Holds KsTcpListEntry objects in table order. It is exposed as TcpResult and emptied by any
    ''' Read or Count helper called with Clear set.
    ''' </summary>
    Private _ResCol As New Collection
    ''' <summary>
    ''' Holds per-state counts from Read passes in 14 slots laid out as the TCP_STATE constants.
    ''' Slot 0 is set to _ResCol.Count after a read.
    ''' </summary>
    Private _StateCount(0 To 13) As Integer
    ''' <summary>
    ''' Uses the same 14-slot layout but is filled only by the Count passes, so trigger checks leave
    ''' the Read counts in _StateCount untouched.
    ''' </summary>
    Private _CntrState(0 To 13) As Integer
    Private _IsServerState As Boolean = True
    ''' <summary>
    ''' Once set through the properties, each level lies in 0..65535. A pair with either value 0
    ''' turns its trigger off in CheckNetStatTrigger.
    ''' </summary>
    Private _TotalConLowerLevel As Integer = 0
    Private _TotalConUpperLevel As Integer = 0
    ''' <summary>
    ''' The trigger flags persist between CheckNetStatTrigger calls, and each call decides from the
    ''' previous flag value which threshold to test.
    ''' </summary>
    Private _TotalTrigger As Boolean = False
    Private _WaitConLowerLevel As Integer = 0
    Private _WaitConUpperLevel As Integer = 0
    Private _WaitTrigger As Boolean = False
    Private _LastExcept As Exception = Nothing

    ''' <summary>
    ''' All levels stay 0, so CheckNetStatTrigger reports no trigger until levels are set or read
    ''' from the registry.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The levels go through the properties, so out-of-range input is clamped. The total levels
    ''' stay 0, which leaves the total trigger off.
    ''' </summary>
    Public Sub New(ByVal WaitConLowLevel As Integer, ByVal WaitConUprLevel As Integer)
        TimeWaitConnLowerTriggerLevel = WaitConLowLevel
        TimeWaitConnUpperTriggerLevel = WaitConUprLevel
    End Sub

    Public Sub New(ByVal WaitConLowLevel As Integer, ByVal WaitConUprLevel As Integer, ByVal TotConLowLevel As Integer, ByVal TotConUprLevel As Integer)
        TimeWaitConnLowerTriggerLevel = WaitConLowLevel
        TimeWaitConnUpperTriggerLevel = WaitConUprLevel
        TotalConnLowerTriggerLevel = TotConLowLevel
        TotalConnUpperTriggerLevel = TotConUprLevel
    End Sub

    ''' <summary>
    ''' Reads the IPv4 tables selected by the ReadMode flags into TcpResult and _StateCount. The
    ''' first table read clears old results and a later one appends: with Both, the TCP read clears
    ''' and the UDP read adds to it; with UDPonly, the UDP read clears. A failed TCP read skips the
    ''' UDP read. Returns False on failure, with the cause in LastExecption when an exception was
    ''' raised.
    ''' </summary>
    Public Function ReadConnections(ByVal ReadMode As KsTcpNetStat.KsTcpConReadModes) As Boolean
        Try
            ' Cleared first so that an exception from an earlier call is not reported after this
            ' one succeeds.
            _LastExcept = Nothing
            ' NoRead leaves the previous results in place and counts as success.
            If ReadMode = KsTcpConReadModes.NoRead Then
                Return True
            End If
            Dim BolRes As Boolean = True
            Dim FillRes As Boolean = True
            If BolRes And (ReadMode And KsTcpConReadModes.TCPonly) = KsTcpConReadModes.TCPonly Then
                BolRes = ReadTCPConns(FillRes)
                ' Once one table has been read, any later read must append rather than clear.
                FillRes = False
            End If
            If BolRes And (ReadMode And KsTcpConReadModes.UDPonly) = KsTcpConReadModes.UDPonly Then
                BolRes = ReadUDPConns(FillRes)
            End If
            ' Slot 0 becomes the number of collected rows. This also runs after a failed read,
            ' where it counts whatever was added before the failure.
            _StateCount(TCP_STATE_TOTCOUNTER) = _ResCol.Count
            ReadConnections = BolRes
        Catch ex As Exception
            _LastExcept = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as ReadConnections, but over the IPv6 helpers. Both of those read
    ''' through GetTcp6Table, tagging rows "tcp" and "udp" respectively.
    ''' </summary>
    Public Function Readv6Connections(ByVal ReadMode As KsTcpNetStat.KsTcpConReadModes) As Boolean
        Try
            _LastExcept = Nothing
            If ReadMode = KsTcpConReadModes.NoRead Then
                Return True
            End If
            Dim BolRes As Boolean = True
            Dim FillRes As Boolean = True
            If BolRes And (ReadMode And KsTcpConReadModes.TCPonly) = KsTcpConReadModes.TCPonly Then
                BolRes = ReadTCPv6Conns(FillRes)
                FillRes = False
            End If
            If BolRes And (ReadMode And KsTcpConReadModes.UDPonly) = KsTcpConReadModes.UDPonly Then
                BolRes = ReadUDPv6Conns(FillRes)
            End If
            _StateCount(TCP_STATE_TOTCOUNTER) = _ResCol.Count
            Readv6Connections = BolRes
        Catch ex As Exception
            _LastExcept = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Syncs the four levels with the registry key. A stored value overwrites the property, and a
    ''' missing value is written from the current property, so the first run on a machine seeds the
    ''' key with the in-memory levels. Returns True on success; if opening, creating or writing
    ''' fails, returns False with LastExecption set.
    ''' </summary>
    Public Function ReadLevelsOfRegistry() As Boolean
        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            _LastExcept = Nothing
            ReadLevelsOfRegistry = True
            ' The key is opened read-only first, so loading existing values does not need write
            ' access to HKEY_LOCAL_MACHINE.
            RegKey = Registry.LocalMachine.OpenSubKey(KS_SVR_KEY, False)
            If RegKey Is Nothing Then
                ' A new key has no values, so every level below is written from the current
                ' properties. CreateSubKey returns the key already open for writing.
                RegKey = Registry.LocalMachine.CreateSubKey(KS_SVR_KEY)
            ElseIf RegKey.GetValue(KS_SVR_TOT_LOW) Is Nothing Or RegKey.GetValue(KS_SVR_TOT_UP) Is Nothing _
                   Or RegKey.GetValue(KS_SVR_TW_LOW) Is Nothing Or RegKey.GetValue(KS_SVR_TW_UP) Is Nothing Then
                ' Only a missing value is written, so only then is the key opened for writing.
                RegKey.Close()
                RegKey = Registry.LocalMachine.OpenSubKey(KS_SVR_KEY, True)
            End If
            With RegKey
                If .GetValue(KS_SVR_TOT_LOW) Is Nothing Then
                    .SetValue(KS_SVR_TOT_LOW, TotalConnLowerTriggerLevel, RegistryValueKind.DWord)
                Else
                    ' Stored values pass through the property setter, so a value outside 0..65535
                    ' is clamped in memory while the key keeps the raw value. A value that cannot
                    ' convert to Integer throws, ending the call with False and leaving the
                    ' remaining levels unread.
                    TotalConnLowerTriggerLevel = CType(.GetValue(KS_SVR_TOT_LOW, 0), Integer)
                End If
                If .GetValue(KS_SVR_TOT_UP) Is Nothing Then
                    .SetValue(KS_SVR_TOT_UP, TotalConnUpperTriggerLevel, RegistryValueKind.DWord)
                Else
                    TotalConnUpperTriggerLevel = CType(.GetValue(KS_SVR_TOT_UP, 0), Integer)
                End If
                If .GetValue(KS_SVR_TW_LOW) Is Nothing Then
                    .SetValue(KS_SVR_TW_LOW, TimeWaitConnLowerTriggerLevel, RegistryValueKind.DWord)
                Else
                    TimeWaitConnLowerTriggerLevel = CType(.GetValue(KS_SVR_TW_LOW, 0), Integer)
                End If
                If .GetValue(KS_SVR_TW_UP) Is Nothing Then
                    .SetValue(KS_SVR_TW_UP, TimeWaitConnUpperTriggerLevel, RegistryValueKind.DWord)
                Else
                    TimeWaitConnUpperTriggerLevel = CType(.GetValue(KS_SVR_TW_UP, 0), Integer)
                End If
            End With
        Catch ex As Exception
            _LastExcept = ex
            Return False
        Finally
            ' The Finally block closes the key on every path, including after an exception, as
            ' long as opening or creating produced one.
            If Not RegKey Is Nothing Then
                RegKey.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes all four current levels to the key, creating the key when absent and overwriting
    ''' whatever values are stored.
    ''' </summary>
    Public Function WriteLevelsOfRegistry() As Boolean
        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            _LastExcept = Nothing
            WriteLevelsOfRegistry = True
            ' The key is opened for writing. If that or any SetValue throws, the Catch returns
            ' False with the exception kept.
            RegKey = Registry.LocalMachine.OpenSubKey(KS_SVR_KEY, True)
            If RegKey Is Nothing Then
                RegKey = Registry.LocalMachine.CreateSubKey(KS_SVR_KEY)
            End If
            With RegKey
                .SetValue(KS_SVR_TOT_LOW, TotalConnLowerTriggerLevel, RegistryValueKind.DWord)
                .SetValue(KS_SVR_TOT_UP, TotalConnUpperTriggerLevel, RegistryValueKind.DWord)
                .SetValue(KS_SVR_TW_LOW, TimeWaitConnLowerTriggerLevel, RegistryValueKind.DWord)
                .SetValue(KS_SVR_TW_UP, TimeWaitConnUpperTriggerLevel, RegistryValueKind.DWord)
            End With
        Catch ex As Exception
            _LastExcept = ex
            Return False
        Finally
            If Not RegKey Is Nothing Then
                RegKey.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Counts connections into _CntrState and updates the two hysteresis flags. A flag turns on
    ''' when its count reaches the upper level and turns off only when the count falls to the lower
    ''' level, so it holds steady while the count moves between the two. Returns False and leaves
    ''' both flags unchanged if a Count pass fails; the Count passes record no exception, so
    ''' LastExecption stays Nothing in that case.
    ''' </summary>
    Public Function CheckNetStatTrigger() As Boolean
        Try
            _LastExcept = Nothing
            CheckNetStatTrigger = True
            ' When neither pair is fully set, no counting is done: both flags drop and the call
            ' succeeds. Example: time-wait levels 10 and 50 with total levels 0 and 500 still
            ' count, because the time-wait pair is complete.
            If (TimeWaitConnLowerTriggerLevel = 0 Or TimeWaitConnUpperTriggerLevel = 0) And (TotalConnLowerTriggerLevel = 0 Or TotalConnUpperTriggerLevel = 0) Then
                _WaitTrigger = False
                _TotalTrigger = False
                Return True
            End If
            ' Clear=True resets _CntrState and also empties _ResCol, so TcpResult stays empty
            ' after this call until the next Read. The second pass adds to the counts without
            ' clearing.
            If CountTCPConns(True) Then
                If CountUDPConns(False) Then
                    ' Example with lower level 100 and upper level 200: a flag that is off at 150
                    ' stays off, 200 turns it on, a drop to 150 keeps it on, and 100 turns it off.
                    If TimeWaitConnLowerTriggerLevel > 0 And TimeWaitConnUpperTriggerLevel > 0 Then
                        If _WaitTrigger Then
                            If _CntrState(TCP_STATE_TIME_WAIT) <= TimeWaitConnLowerTriggerLevel Then
                                _WaitTrigger = False
                            End If
                        Else
                            If _CntrState(TCP_STATE_TIME_WAIT) >= TimeWaitConnUpperTriggerLevel Then
                                _WaitTrigger = True
                            End If
                        End If
                    Else
                        _WaitTrigger = False
                    End If
                    ' The total count is slot 0 of _CntrState, which holds the EntryCount sums
                    ' added by both passes.
                    If TotalConnLowerTriggerLevel > 0 And TotalConnUpperTriggerLevel > 0 Then
                        If _TotalTrigger Then
                            If _CntrState(TCP_STATE_TOTCOUNTER) <= TotalConnLowerTriggerLevel Then
                                _TotalTrigger = False
                            End If
                        Else
                            If _CntrState(TCP_STATE_TOTCOUNTER) >= TotalConnUpperTriggerLevel Then
                                _TotalTrigger = True
                            End If
                        End If
                    Else
                        _TotalTrigger = False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            _LastExcept = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the live field object rather than a copy, so the next Read or trigger check clears
    ''' and refills the collection the caller holds.
    ''' </summary>
    Public ReadOnly Property TcpResult() As Microsoft.VisualBasic.Collection
        Get
            Return _ResCol
        End Get
    End Property

    ''' <summary>
    ''' Reports counts from the last Read pass only. Values 0 to 12 index _StateCount directly,
    ''' where 0 is the total row count. A value equal to KsTcpConnStates.Unknown returns slot 13,
    ''' the rows whose state lay outside 1..12. Any other value returns -1.
    ''' </summary>
    Public ReadOnly Property TcpCounter(ByVal CounterType As KsTcpConnStates) As Integer
        Get
            Try
                ' The enum value is taken as a plain Integer so that it can be compared with the
                ' state constants.
                Dim CurState As Integer = CounterType
                Select Case CurState
                    Case TCP_STATE_TOTCOUNTER To TCP_STATE_DELETE_TCB
                        Return _StateCount(CurState)
                    Case KsTcpConnStates.Unknown
                        Return _StateCount(TCP_STATE_DELETE_TCB + 1)
                    Case Else
                        Return -1
                End Select
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property

    Public Property TotalConnLowerTriggerLevel() As Integer
        Get
            Return _TotalConLowerLevel
        End Get
        Set(ByVal Value As Integer)
            ' The setter clamps input into 0..65535, and the other three level setters do the
            ' same: -5 stores 0, and 70000 stores 65535.
            Select Case Value
                Case Is < 0
                    _TotalConLowerLevel = 0
                Case Is > UShort.MaxValue
                    _TotalConLowerLevel = UShort.MaxValue
                Case Else
                    _TotalConLowerLevel = Value
            End Select
        End Set
    End Property

    Public Property TotalConnUpperTriggerLevel() As Integer
        Get
            Return _TotalConUpperLevel
        End Get
        Set(ByVal Value As Integer)
            Select Case Value
                Case Is < 0
                    _TotalConUpperLevel = 0
                Case Is > UShort.MaxValue
                    _TotalConUpperLevel = UShort.MaxValue
                Case Else
                    _TotalConUpperLevel = Value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Value from the last Count pass, which CheckNetStatTrigger runs.
    ''' </summary>
    Public ReadOnly Property TotalConnTrigCounter() As Integer
        Get
            Return CInt(_CntrState(TCP_STATE_TOTCOUNTER))
        End Get
    End Property

    ''' <summary>
    ''' Returns the flag as left by the last CheckNetStatTrigger. It is not recomputed when the
    ''' levels change.
    ''' </summary>
    Public ReadOnly Property TotalConnectionTrigger() As Boolean
        Get
            Return _TotalTrigger
        End Get
    End Property

    Public Property TimeWaitConnLowerTriggerLevel() As Integer
        Get
            Return _WaitConLowerLevel
        End Get
        Set(ByVal Value As Integer)
            Select Case Value
                Case Is < 0
                    _WaitConLowerLevel = 0
                Case Is > UShort.MaxValue
                    _WaitConLowerLevel = UShort.MaxValue
                Case Else
                    _WaitConLowerLevel = Value
            End Select
        End Set
    End Property

    Public Property TimeWaitConnUpperTriggerLevel() As Integer
        Get
            Return _WaitConUpperLevel
        End Get
        Set(ByVal Value As Integer)
            Select Case Value
                Case Is < 0
                    _WaitConUpperLevel = 0
                Case Is > UShort.MaxValue
                    _WaitConUpperLevel = UShort.MaxValue
                Case Else
                    _WaitConUpperLevel = Value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns the time-wait count from the last Count pass, which is the figure compared against
    ''' the time-wait levels.
    ''' </summary>
    Public ReadOnly Property TimeWaitConnectionTriggerCounter() As Integer
        Get
            Return CInt(_CntrState(TCP_STATE_TIME_WAIT))
        End Get
    End Property

    Public ReadOnly Property TimeWaitConnectionTrigger() As Boolean
        Get
            Return _WaitTrigger
        End Get
    End Property

    ''' <summary>
    ''' True when the most recent public Read, Write or Check call caught an exception, in which
    ''' case that call returned False.
    ''' </summary>
    Public ReadOnly Property LastExecptionAvailable() As Boolean
        Get
            Return Not (_LastExcept Is Nothing)
        End Get
    End Property

    Public ReadOnly Property LastExecption() As Exception
        Get
            Return _LastExcept
        End Get
    End Property

    ''' <summary>
    ''' Fills _ResCol and _StateCount from the IPv4 TCP table. Calls GetTcpTable twice: first with a
    ''' zero pointer and a size of 0 so the API reports the needed size in BufferSize, then with a
    ''' buffer of that size plus KS_DLL_MEMADD. Returns False when the second call does not return
    ''' ERROR_SUCCESS or when marshalling throws.
    ''' </summary>
    Private Function ReadTCPConns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            _LastExcept = Nothing
            ReadTCPConns = True
            ' Clear resets both the row list and all 14 counters, so the caller decides whether
            ' this table starts a new snapshot or adds to the current one.
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _StateCount(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            ' The result of this first call is not checked, because the call only serves to set
            ' BufferSize.
            Dim Result As Integer = GetTcpTable(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            ' The third argument, False, asks the API for an unsorted table.
            Result = GetTcpTable(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                ReadTCPConns = False
            Else
                ' The table starts with a 4-byte row count, so rows begin at offset 4. EntryCount
                ' is derived from the buffer size rather than from that count, rounded up: if a
                ' row took 20 bytes and BufferSize were 204, (204 - 4) / 20 gives 10 rows.
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry))))
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry)))
                    Dim TcpEntry As New TCPTableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPTableEntry)), TCPTableEntry)
                    ' States 1 to 12 are counted in their own slot, and any other state value goes
                    ' to slot 13.
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _StateCount(TcpEntry.State) += 1
                    Else
                        _StateCount(13) += 1
                    End If
                    ' Each row becomes a KsTcpListEntry tagged "tcp".
                    _ResCol.Add(New KsTcpListEntry("tcp", TcpEntry))
                Next
            End If
        Catch ex As Exception
            _LastExcept = ex
            ReadTCPConns = False
        End Try
        ' Freeing sits in its own Try after the main one, so the buffer is released after success,
        ' after a failed API call and after an exception. A zero pointer means no allocation took
        ' place.
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as ReadTCPConns over GetTcp6Table, decoding rows as TCPv6TableEntry
    ''' into the same list and counters.
    ''' </summary>
    Private Function ReadTCPv6Conns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            _LastExcept = Nothing
            ReadTCPv6Conns = True
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _StateCount(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            Dim Result As Integer = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            Result = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                ReadTCPv6Conns = False
            Else
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry))))
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry)))
                    Dim TcpEntry As New TCPv6TableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPv6TableEntry)), TCPv6TableEntry)
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _StateCount(TcpEntry.State) += 1
                    Else
                        _StateCount(13) += 1
                    End If
                    _ResCol.Add(New KsTcpListEntry("tcp", TcpEntry))
                Next
            End If
        Catch ex As Exception
            _LastExcept = ex
            ReadTCPv6Conns = False
        End Try
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps and buffer handling as ReadTCPConns, also reading through GetTcpTable
    ''' and decoding TCPTableEntry rows. Its rows are tagged "udp".
    ''' </summary>
    Private Function ReadUDPConns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            _LastExcept = Nothing
            ReadUDPConns = True
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _StateCount(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            Dim Result As Integer = GetTcpTable(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            Result = GetTcpTable(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                ReadUDPConns = False
            Else
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry))))
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry)))
                    Dim TcpEntry As New TCPTableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPTableEntry)), TCPTableEntry)
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _StateCount(TcpEntry.State) += 1
                    Else
                        _StateCount(13) += 1
                    End If
                    _ResCol.Add(New KsTcpListEntry("udp", TcpEntry))
                Next
            End If
        Catch ex As Exception
            _LastExcept = ex
            ReadUDPConns = False
        End Try
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as ReadTCPv6Conns through GetTcp6Table, with its rows tagged "udp".
    ''' </summary>
    Private Function ReadUDPv6Conns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            _LastExcept = Nothing
            ReadUDPv6Conns = True
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _StateCount(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            Dim Result As Integer = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            Result = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                ReadUDPv6Conns = False
            Else
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry))))
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry)))
                    Dim TcpEntry As New TCPv6TableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPv6TableEntry)), TCPv6TableEntry)
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _StateCount(TcpEntry.State) += 1
                    Else
                        _StateCount(13) += 1
                    End If
                    _ResCol.Add(New KsTcpListEntry("udp", TcpEntry))
                Next
            End If
        Catch ex As Exception
            _LastExcept = ex
            ReadUDPv6Conns = False
        End Try
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' Count-only counterpart of ReadTCPConns: it builds no list entries, writes _CntrState instead
    ''' of _StateCount, and records no exception, only returning False. Unlike the Read helpers, it
    ''' adds EntryCount to slot 0 itself.
    ''' </summary>
    Private Function CountTCPConns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            CountTCPConns = True
            ' The loop takes its bounds from _StateCount but resets _CntrState; both arrays span
            ' 0..13. _ResCol is emptied as well.
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _CntrState(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            Dim Result As Integer = GetTcpTable(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            Result = GetTcpTable(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                CountTCPConns = False
            Else
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry))))
                ' Slot 0 accumulates across passes, so two passes without a clear in between add
                ' both row counts together.
                _CntrState(TCP_STATE_TOTCOUNTER) += EntryCount
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry)))
                    Dim TcpEntry As New TCPTableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPTableEntry)), TCPTableEntry)
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _CntrState(TcpEntry.State) += 1
                    Else
                        _CntrState(13) += 1
                    End If
                Next
            End If
        Catch ex As Exception
            CountTCPConns = False
        End Try
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' IPv6 count pass over GetTcp6Table. It adds only per-state counts and leaves slot 0
    ''' unchanged.
    ''' </summary>
    Private Function CountTCPv6Conns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            CountTCPv6Conns = True
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _CntrState(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            Dim Result As Integer = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            Result = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                CountTCPv6Conns = False
            Else
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry))))
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry)))
                    Dim TcpEntry As New TCPv6TableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPv6TableEntry)), TCPv6TableEntry)
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _CntrState(TcpEntry.State) += 1
                    Else
                        _CntrState(13) += 1
                    End If
                Next
            End If
        Catch ex As Exception
            CountTCPv6Conns = False
        End Try
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' Matches CountTCPConns step for step, including the GetTcpTable call. CheckNetStatTrigger
    ''' runs it second with Clear=False, so its counts add onto those of the first pass.
    ''' </summary>
    Private Function CountUDPConns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            CountUDPConns = True
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _CntrState(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            Dim Result As Integer = GetTcpTable(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            Result = GetTcpTable(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                CountUDPConns = False
            Else
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry))))
                _CntrState(TCP_STATE_TOTCOUNTER) += EntryCount
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPTableEntry)))
                    Dim TcpEntry As New TCPTableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPTableEntry)), TCPTableEntry)
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _CntrState(TcpEntry.State) += 1
                    Else
                        _CntrState(13) += 1
                    End If
                Next
            End If
        Catch ex As Exception
            CountUDPConns = False
        End Try
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' Works like CountTCPv6Conns: it adds per-state counts read through GetTcp6Table and leaves
    ''' slot 0 untouched.
    ''' </summary>
    Private Function CountUDPv6Conns(ByVal Clear As Boolean) As Boolean
        Dim ptrTcpTable As New System.IntPtr
        ptrTcpTable = System.IntPtr.Zero
        Try
            CountUDPv6Conns = True
            If Clear Then
                _ResCol.Clear()
                For RowIdx As Integer = _StateCount.GetLowerBound(0) To _StateCount.GetUpperBound(0)
                    _CntrState(RowIdx) = 0
                Next
            End If
            Dim BufferSize As Integer = 0
            Dim Result As Integer = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            ptrTcpTable = System.Runtime.InteropServices.Marshal.AllocHGlobal(BufferSize + KS_DLL_MEMADD)
            Result = GetTcpv6Table(ptrTcpTable, BufferSize, False)
            If Result <> ERROR_SUCCESS Then
                CountUDPv6Conns = False
            Else
                Dim EntryCount As Integer = CInt(Math.Ceiling((BufferSize - 4) / System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry))))
                For Entr As Integer = 0 To EntryCount - 1
                    Dim TcpData As System.IntPtr = New System.IntPtr(ptrTcpTable.ToInt64() + 4 + Entr * System.Runtime.InteropServices.Marshal.SizeOf(GetType(TCPv6TableEntry)))
                    Dim TcpEntry As New TCPv6TableEntry
                    TcpEntry = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(TcpData, GetType(TCPv6TableEntry)), TCPv6TableEntry)
                    If TcpEntry.State > 0 And TcpEntry.State < 13 Then
                        _CntrState(TcpEntry.State) += 1
                    Else
                        _CntrState(13) += 1
                    End If
                Next
            End If
        Catch ex As Exception
            CountUDPv6Conns = False
        End Try
        Try
            If Not (ptrTcpTable = System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrTcpTable)
            End If
        Catch ex2 As Exception
        End Try
    End Function

    ''' <summary>
    ''' ReadConnections tests each flag bit on its own, so Both (3) equals TCPonly Or UDPonly and
    ''' runs both reads, while NoRead returns at once.
    ''' </summary>
    <System.FlagsAttribute()> Public Enum KsTcpConReadModes
        NoRead = 0
        TCPonly = 1
        UDPonly = 2
        Both = 3
    End Enum

    ''' <summary>
    ''' This IP Helper call returns a Win32 status code, 0 on success. When the buffer is too small,
    ''' it reports the needed size through pdwSize, which the helpers rely on for their first call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Iphlpapi.dll", EntryPoint:="GetTcpTable")> _
    Private Shared Function GetTcpTable(ByVal pTcpTable As IntPtr, ByRef pdwSize As Integer, ByVal Border As Boolean) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Iphlpapi.dll", EntryPoint:="GetUdpTable")> _
    Private Shared Function GetUdpTable(ByVal pTcpTable As IntPtr, ByRef pdwSize As Integer, ByVal Border As Boolean) As Integer
    End Function

    ''' <summary>
    ''' Reads the IPv6 TCP table through the GetTcp6Table export. The helpers call it with the same
    ''' size-then-read pattern.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Iphlpapi.dll", EntryPoint:="GetTcp6Table")> _
    Private Shared Function GetTcpv6Table(ByVal pTcpTable As IntPtr, ByRef pdwSize As Integer, ByVal Border As Boolean) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Iphlpapi.dll", EntryPoint:="GetUdp6Table")> _
    Private Shared Function GetUdpv6Table(ByVal pTcpTable As IntPtr, ByRef pdwSize As Integer, ByVal Border As Boolean) As Integer
    End Function

End Class
