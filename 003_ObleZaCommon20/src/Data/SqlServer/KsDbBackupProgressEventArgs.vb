' Event argument that carries one fixed snapshot of backup progress: action type, trimmed action
' text, current and maximum counters. Its constructors follow the same rules as KsDbBackupInfos:
' -1 counters when only an action is given, and a swap so that current never exceeds maximum. Only
' Abort can be written after construction, so it is the one value a receiver of the event can
' change on the shared instance.
Imports System.ComponentModel

Namespace Data.SqlServer

    ''' <summary>Argument for progress events</summary>
    Public Class KsDbBackupProgressEventArgs
        Inherits EventArgs

        Private _Action As String = String.Empty
        Private _Crnt As Long
        Private _Max As Long
        Private _ActionType As KsDbBackupActionTypes
        Private _Abort As Boolean

        ''' <summary>Initialize with action</summary>
        ''' <param name="xActionType">Description param.</param>
        ''' <param name="xAction">Action text</param>
        Public Sub New(ByVal xActionType As KsDbBackupActionTypes, ByVal xAction As String)
            _ActionType = xActionType
            ' String.Empty & xAction turns a Nothing action into "" before Trim.
            _Action = (String.Empty & xAction).Trim
            ' -1 in both counters marks an event that carries no numeric progress.
            _Crnt = -1L
            _Max = -1L
        End Sub

        ''' <summary>Initialize with current progress value</summary>
        Public Sub New(ByVal xActionType As KsDbBackupActionTypes, ByVal xCrnt As Long, ByVal xMax As Long)
            _ActionType = xActionType
            _Crnt = xCrnt
            _Max = xMax
            ' Swaps reversed values: xCrnt = 10 and xMax = 3 give ValueCurrent 3 and ValueMaximum
            ' 10.
            If (_Max < _Crnt) Then
                Dim v As Long = _Max
                _Max = _Crnt
                _Crnt = v
            End If
        End Sub

        ''' <summary>Initialize with current progress value and action</summary>
        Public Sub New(ByVal xActionType As KsDbBackupActionTypes, ByVal xAction As String, ByVal xCrnt As Long, ByVal xMax As Long)
            _ActionType = xActionType
            _Action = (String.Empty & xAction).Trim
            _Crnt = xCrnt
            _Max = xMax
            If (_Max < _Crnt) Then
                Dim v As Long = _Max
                _Max = _Crnt
                _Crnt = v
            End If
        End Sub

        ''' <summary>
        ''' Starts as False and is never set by the constructors.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Return _Abort
            End Get
            Set(value As Boolean)
                _Abort = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only, so the counters cannot change after construction and the
        ''' current-not-above-maximum rule cannot be broken later.
        ''' </summary>
        Public ReadOnly Property ValueCurrent() As Long
            Get
                Return _Crnt
            End Get
        End Property

        Public ReadOnly Property ValueMaximum() As Long
            Get
                Return _Max
            End Get
        End Property

        Public ReadOnly Property ActionType() As KsDbBackupActionTypes
            Get
                Return _ActionType
            End Get
        End Property

        Public ReadOnly Property [Action]() As String
            Get
                Return _Action
            End Get
        End Property

    End Class 'KsDbBackupProgressEventArgs

End Namespace
