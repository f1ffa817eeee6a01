' Reports machine memory figures, plus CPU and memory use for another process chosen by name or by
' ID. Both constructors locate the process and open a processor-time counter under the instance
' name that GetInstanceName resolves for it. This matters because processes sharing a name appear
' as name, name#1 and so on. If construction by name finds no process, the helper holds none, and
' the process queries fall into their catch and return -1. Memory and disposal logic matches
' KsSystemHelper, except that only the process counter exists and the RAM share refreshes the
' process first.
Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.ComponentModel


Public Class KsSystemRemoteHelper
    Implements IDisposable

#Region "KsSystemHelper: Variable Declaration"


    ''' <summary>
    ''' Stays an unconfigured counter when construction by name finds no process.
    ''' </summary>
    Private _PrcCntr As New PerformanceCounter
    Private _CpuLoad As Integer
    Private _MyProcess As Process
    Private _CompInfo As New Microsoft.VisualBasic.Devices.ComputerInfo


    Private disposedValue As Boolean = False
    Private _Disposing As Boolean = False


#End Region


#Region "KsSystemHelper: Public Methods"

    Public Sub New(ByVal ProcessName As String)

        ' Takes the first process whose name matches exactly. If none matches, _MyProcess stays
        ' Nothing and no counter is opened.
        For Each Prc As Process In Process.GetProcessesByName(ProcessName)
            If Prc.ProcessName = ProcessName Then
                _MyProcess = Prc
                Exit For
            End If
        Next
        If Not _MyProcess Is Nothing Then
            _PrcCntr = New PerformanceCounter("Process", "% Processor Time", GetInstanceName(_MyProcess), True)
        End If

    End Sub

    Public Sub New(ByVal ProcessID As Integer)

        ' GetProcessById throws when no process has that ID, and nothing here catches the
        ' exception, so construction fails.
        _MyProcess = Process.GetProcessById(ProcessID)
        _PrcCntr = New PerformanceCounter("Process", "% Processor Time", GetInstanceName(_MyProcess), True)

    End Sub

    'finds the counter instance name ("name" or "name#n") that belongs to the given process
    Private Shared Function GetInstanceName(ByVal Prc As Process) As String
        ' Same-named processes appear as name, name#1, name#2 and so on. Each candidate's ID
        ' Process counter is therefore read until its raw value equals the process Id.
        For Each Inst As String In New PerformanceCounterCategory("Process").GetInstanceNames()
            If Inst = Prc.ProcessName OrElse Inst.StartsWith(Prc.ProcessName & "#") Then
                ' An instance can vanish between listing and opening. InvalidOperationException
                ' skips that candidate and the search continues; other exceptions reach the
                ' constructor.
                Try
                    Using IdCntr As New PerformanceCounter("Process", "ID Process", Inst, True)
                        If CInt(IdCntr.RawValue) = Prc.Id Then Return Inst
                    End Using
                Catch ex As InvalidOperationException
                End Try
            End If
        Next
        ' Falls back to the bare name when no instance matched.
        Return Prc.ProcessName
    End Function

    'gets computer's available RAM (physical + virtual)
    Public Function GetRamAvailable() As ULong

        Try

            ' Returns the unsigned sum in bytes, or 0 if either figure cannot be read.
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

            ' Truncates to whole megabytes; 17179869184 bytes gives 16384.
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
            ' Truncating share. For example, 1073741824 free out of 4294967296 gives 25, and 75 is
            ' returned; a zero total yields -1.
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
            Dim BuffPerc As Decimal = BuffNbr \ _CompInfo.TotalVirtualMemory

            Return 100 - Decimal.ToInt32(BuffPerc)

        Catch ex As Exception
            Return -1
        End Try


    End Function

    Public Function GetRamTotalAvailPerc() As Integer

        Try
            Dim Sum As New Decimal(_CompInfo.TotalPhysicalMemory + _CompInfo.TotalPhysicalMemory)
            ' Guards against a zero physical total by returning 0 before any division.
            If Sum = 0 Then
                Return 0
            End If
            Dim BuffNbr As Decimal = New Decimal(_CompInfo.AvailableVirtualMemory() + _CompInfo.AvailablePhysicalMemory()) * 100
            Dim BuffPerc As New Decimal(BuffNbr \ (_CompInfo.TotalVirtualMemory + _CompInfo.TotalPhysicalMemory))

            Return 100 - Decimal.ToInt32(BuffPerc)

        Catch ex As Exception
            Return -1
        End Try

    End Function

    'determines physical RAM used by the monitored process
    Public Function GetPrcRamUsed() As Long

        Try

            ' Refresh reloads the cached values. With no process held, this call throws and -1 is
            ' returned.
            _MyProcess.Refresh()
            Return (_MyProcess.WorkingSet64)

        Catch ex As Exception

            Return -1

        End Try

    End Function

    Public Function GetPrcRamUsedMB() As Decimal

        Try

            _MyProcess.Refresh()
            ' Fractional megabytes of the monitored process's working set.
            Return New Decimal(_MyProcess.WorkingSet64 / 1048576) '1024^2

        Catch ex As Exception

            Return -1

        End Try

    End Function

    Public ReadOnly Property HasProcess As Boolean
        Get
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

            ' Reads the counter opened under the resolved instance name, so with several
            ' same-named processes it tracks the one with this helper's process ID.
            Return CType(_PrcCntr.NextValue, Integer)

        Catch ex As Exception

            Return -1

        End Try

    End Function

    'determines the percentage of total physical RAM used by the monitored process
    Public Function GetPrcRamUsedPerc() As Integer

        Try
            ' Refreshes before reading, so the share reflects the current working set. For
            ' example, 300000000 bytes of 4294967296 gives 6.98, which truncates to 6.
            _MyProcess.Refresh()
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
            Return _Disposing Or disposedValue

        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' _Disposing is set first and never reset, so IsDisposing stays True once Dispose has run.
        Me._Disposing = True

        If Not Me.disposedValue Then
            Me._Disposing = True

            ' Only the process counter is owned here. After it is released, GetPrcCpuLoad returns
            ' -1.
            If Not _PrcCntr Is Nothing Then _PrcCntr.Dispose() : _PrcCntr = Nothing

        End If

        ' Set unconditionally, so repeated Dispose calls skip the release.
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
