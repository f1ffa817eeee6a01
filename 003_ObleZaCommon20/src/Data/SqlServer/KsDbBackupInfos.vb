' Holds the progress state of one backup step: its action type, trimmed action text, current and
' maximum counters, and an abort flag. Every setter stays writable, so one instance can be
' refilled as work moves on, and SetInfos updates both counters in a single call. The constructors
' with counters, both counter setters and SetInfos keep current no greater than maximum by
' swapping the two when they are out of order. The action-only constructor sets both counters to
' -1 to mark a step that has no numeric progress.
Namespace Data.SqlServer
    Public Class KsDbBackupInfos

        Private _Action As String = String.Empty
        Private _Crnt As Long
        Private _Max As Long
        Private _ActionType As KsDbBackupActionTypes
        Private _Abort As Boolean
        ''' <summary>
        ''' Leaves every field at its default: empty action, zero current and maximum, no abort, and
        ''' the enum's zero value as action type.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>Initialize with action</summary>
        ''' <param name="xActionType">Description param.</param>
        ''' <param name="xAction">Action text</param>
        Public Sub New(ByVal xActionType As KsDbBackupActionTypes, ByVal xAction As String)
            _ActionType = xActionType
            ' Concatenating with String.Empty turns Nothing into "" before Trim, so a null action
            ' is stored as an empty string instead of throwing.
            _Action = (String.Empty & xAction).Trim
            ' -1 in both counters marks that this step reports no numeric progress.
            _Crnt = -1L
            _Max = -1L
        End Sub

        ''' <summary>Initialize with current progress value</summary>
        Public Sub New(ByVal xActionType As KsDbBackupActionTypes, ByVal xCrnt As Long, ByVal xMax As Long)
            _ActionType = xActionType
            _Crnt = xCrnt
            _Max = xMax
            ' Out-of-order values are swapped, not rejected: xCrnt = 80 and xMax = 50 end up as
            ' current 50 and maximum 80.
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

        Public Property Abort() As Boolean
            Get
                Return _Abort
            End Get
            Set(value As Boolean)
                _Abort = value
            End Set
        End Property

        Public Property ValueCurrent() As Long
            Get
                Return _Crnt
            End Get
            Set(value As Long)
                _Crnt = value
                ' Setting current above maximum swaps the pair: with maximum 100, setting current
                ' to 150 leaves current 100 and maximum 150.
                If (_Max < _Crnt) Then
                    Dim v As Long = _Max
                    _Max = _Crnt
                    _Crnt = v
                End If
            End Set
        End Property

        Public Property ValueMaximum() As Long
            Get
                Return _Max
            End Get
            Set(value As Long)
                _Max = value
                ' Setting maximum below current swaps in the same way, so the smaller value always
                ' ends up in _Crnt.
                If (_Max < _Crnt) Then
                    Dim v As Long = _Max
                    _Max = _Crnt
                    _Crnt = v
                End If
            End Set
        End Property

        Public Property ActionType() As KsDbBackupActionTypes
            Get
                Return _ActionType
            End Get
            Set(value As KsDbBackupActionTypes)
                _ActionType = value
            End Set
        End Property

        Public Property [Action]() As String
            Get
                Return _Action
            End Get
            Set(value As String)
                _Action = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>
        ''' The current value is stored directly and the maximum goes through its property setter,
        ''' so the ordering swap is applied once, after both values are in place.
        ''' </summary>
        Public Sub SetInfos(Crnt As Long, Max As Long, xAction As String)
            _Crnt = Crnt
            ValueMaximum = Max
            [Action] = xAction
        End Sub
        ''' <summary>
        ''' Same as the overload above, but leaves the stored action text unchanged.
        ''' </summary>
        Public Sub SetInfos(Crnt As Long, Max As Long)
            _Crnt = Crnt
            ValueMaximum = Max
        End Sub

    End Class 'KsDbBackupInfos
End Namespace
