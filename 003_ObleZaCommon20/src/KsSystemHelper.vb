' Reports CPU and memory figures for the whole machine and for the process that creates the
' helper. The constructor captures the current process and opens a per-process processor-time
' counter. The machine-wide CPU counter is instead configured on each GetCpuLoad call. Memory
' figures come from ComputerInfo and from the process working set. Each query catches its own
' exceptions and returns -1 or 0 instead of throwing. Dispose releases both counters once and sets
' the disposing and disposed flags that the read-only properties report.
Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.ComponentModel


Public Class KsSystemHelper
    Implements IDisposable

#Region "KsSystemHelper: Variable Declaration"

    ''' <summary>
    ''' Created unconfigured; GetCpuLoad sets its category, counter and instance before every read.
    ''' </summary>
    Private _CpuCntr As New PerformanceCounter
    Private _PrcCntr As New PerformanceCounter
    Private _CpuLoad As Integer
    Private _MyProcess As Process
    Private _CompInfo As New Microsoft.VisualBasic.Devices.ComputerInfo


    Private disposedValue As Boolean = False
    Private _Disposing As Boolean = False


#End Region


#Region "KsSystemHelper: Public Methods"

    Public Sub New()
        _MyProcess = System.Diagnostics.Process.GetCurrentProcess
        ' Read-only counter for this process, looked up by process name. It replaces the
        ' unconfigured instance created by the field initializer.
        _PrcCntr = New PerformanceCounter("Process", "% Processor Time", _MyProcess.ProcessName, True)

    End Sub

    'determines computer's actual cpu load
    Public Function GetCpuLoad() As Integer

        Try

            _CpuCntr.CategoryName = "Processor"
            _CpuCntr.CounterName = "% Processor Time"
            _CpuCntr.InstanceName = "_Total"
            ' NextValue on a rate counter compares against the previous sample, so the first call
            ' usually returns 0. CType rounds the Single to the nearest integer.
            Return CType(_CpuCntr.NextValue, Integer)

        Catch ex As Exception

            Return -1
        End Try

    End Function

    'gets computer's available RAM (physical + virtual)
    Public Function GetRamAvailable() As ULong

        Try

            ' Both ComputerInfo values are ULong, so the sum stays unsigned; 0 is the failure
            ' value.
            Return (_CompInfo.AvailablePhysicalMemory + _CompInfo.AvailableVirtualMemory)

        Catch ex As Exception

            Return 0

        End Try

    End Function

    'gets computer's total RAM (physical + virtual)
    Public Function GetRamTotal() As ULong

        Try

            Return _CompInfo.TotalPhysicalMemory + _CompInfo.TotalVirtualMemory

        Catch ex As Exception

            Return 0

        End Try

    End Function

    'gets computer's total physical RAM in MB
    Public Function GetRamTotalMB() As Long

        Try

            Dim Tot As Decimal = New Decimal(_CompInfo.TotalPhysicalMemory)
            Dim Fact As Decimal = New Decimal(1048576) '1024^2

            ' Integer division truncates; 8589934592 bytes gives 8192 MB.
            Return Convert.ToInt64(Tot) \ Convert.ToInt64(Fact)

        Catch ex As Exception

            Return 0
        End Try

    End Function


    'gets the percentage of physical RAM in use
    Public Function GetRamPhyAvailPerc() As Integer
        Try
            Dim Avail As Decimal = New Decimal(_CompInfo.AvailablePhysicalMemory)
            Dim BuffNbr As Decimal = Avail * 100
            ' The \ operator truncates. For example, 2147483648 bytes free out of 8589934592 gives
            ' 25, so 75 is returned as the share in use. A zero total throws, and the method
            ' returns -1.
            Dim BuffPerc As Decimal = BuffNbr \ _CompInfo.TotalPhysicalMemory

            Return 100 - Decimal.ToInt32(BuffPerc)

        Catch ex As Exception
            Return -1
        End Try

    End Function

    'gets the percentage of virtual memory in use
    Public Function GetRamVirtAvailPerc() As Integer
        Try
            Dim Vers As Decimal = New Decimal(_CompInfo.AvailableVirtualMemory)
            Dim BuffNbr As Decimal = Vers * 100
            ' Same truncating share as the physical version, computed from the virtual-memory
            ' figures.
            Dim BuffPerc As Decimal = BuffNbr \ _CompInfo.TotalVirtualMemory

            Return 100 - Decimal.ToInt32(BuffPerc)

        Catch ex As Exception
            Return -1
        End Try


    End Function

    Public Function GetRamTotalAvailPerc() As Integer

        Try
            Dim Sum As New Decimal(_CompInfo.TotalPhysicalMemory + _CompInfo.TotalPhysicalMemory)
            ' Sum is zero only when total physical memory reads as zero, and in that case 0 is
            ' returned instead of dividing.
            If Sum = 0 Then
                Return 0
            End If
            Dim BuffNbr As Decimal = New Decimal(_CompInfo.AvailableVirtualMemory() + _CompInfo.AvailablePhysicalMemory()) * 100
            ' Computes the combined free share of virtual plus physical memory, truncated; 100
            ' minus that share is the combined share in use.
            Dim BuffPerc As New Decimal(BuffNbr \ (_CompInfo.TotalVirtualMemory + _CompInfo.TotalPhysicalMemory))

            Return 100 - Decimal.ToInt32(BuffPerc)

        Catch ex As Exception
            Return -1
        End Try

    End Function

    'determines physical RAM used by current process
    Public Function GetPrcRamUsed() As Long

        Try

            ' Refresh discards the values the Process object cached, so WorkingSet64 is current.
            ' The result is in bytes.
            _MyProcess.Refresh()
            Return (_MyProcess.WorkingSet64)

        Catch ex As Exception

            Return -1

        End Try

    End Function

    Public Function GetPrcRamUsedMB() As Decimal

        Try

            _MyProcess.Refresh()
            ' Dividing with / keeps the fraction, so 55050240 bytes gives 52.5.
            Return New Decimal(_MyProcess.WorkingSet64 / 1048576) '1024^2

        Catch ex As Exception

            Return -1

        End Try

    End Function

    Public ReadOnly Property HasProcess As Boolean
        Get
            ' Parsed as (_MyProcess Is Nothing) = False, so it is True while a process is held.
            Return Me._MyProcess Is Nothing = False
        End Get
    End Property

    Public ReadOnly Property MyProcess As Process
        Get
            Return Me._MyProcess
        End Get
    End Property

    Public Function GetPrcCpuLoad() As Integer

        Try

            ' Processor time for one process is summed over all cores, so it can exceed 100 on
            ' multi-core machines.
            Return CType(_PrcCntr.NextValue, Integer)

        Catch ex As Exception

            Return -1

        End Try

    End Function

    'determines the percentage of total physical RAM used by current process
    Public Function GetPrcRamUsedPerc() As Integer

        Try
            ' WorkingSet64 is read without a Refresh, so it holds the value from the last Refresh
            ' made by GetPrcRamUsed or GetPrcRamUsedMB. For example, 104857600 bytes of 8589934592
            ' gives 1.22, which truncates to 1.
            Dim Nbr As Double = CType(_MyProcess.WorkingSet64 * 100, Double)
            Dim Tot As Double = CType(_CompInfo.TotalPhysicalMemory, Long)
            Dim BuffNbr As Decimal = Nbr / Tot
            Return Decimal.ToInt32(BuffNbr)

        Catch ex As Exception

            Return -1

        End Try

    End Function

#End Region


#Region "KsSystemHelper: Disposing"

    Public ReadOnly Property DoDisposing() As Boolean
        Get
            ' True from the moment Dispose starts and at all times afterwards.
            Return _Disposing Or disposedValue

        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' _Disposing is set before the check and never reset, so IsDisposing stays True after
        ' disposal.
        Me._Disposing = True

        If Not Me.disposedValue Then
            Me._Disposing = True

            ' Each counter is disposed and set to Nothing, so later CPU queries throw inside their
            ' Try and return -1.
            If Not _CpuCntr Is Nothing Then _CpuCntr.Dispose() : _CpuCntr = Nothing
            If Not _PrcCntr Is Nothing Then _PrcCntr.Dispose() : _PrcCntr = Nothing

        End If

        ' Set unconditionally, so a repeated Dispose skips the release step.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose

        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Public Overloads ReadOnly Property IsDisposed() As Boolean
        Get
            IsDisposed = Me.disposedValue
        End Get
    End Property

    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return Me._Disposing
        End Get
    End Property

#End Region

End Class
