' Event data for reporting the progress of a byte transfer, with an optional flag for whether the
' progress is for sending. Each constructor clamps both counts to zero or more and caps the
' handled count at the total. It also derives Int32 copies scaled into Integer range for consumers
' that need 32-bit progress values. An optional byte delta is normalized so that -1 means none was
' given. Abort is the only member a handler can set.
Namespace Http
Public Class KsHttpTcpTransmEventArgs
Inherits System.EventArgs
Public Sub New(Handled As Long, Total As Long)
MyBase.New()
_BytesHandled = Handled
If _BytesHandled < 0 Then _BytesHandled = 0
_BytesTotal = Total
If _BytesTotal < 0 Then _BytesTotal = 0
' Handled is capped at the total, so (150, 100) is stored as 100 of 100 and the Int32 copies keep
' the same ordering.
If _BytesHandled > _BytesTotal Then _BytesHandled = _BytesTotal
If _BytesTotal <= Int32.MaxValue Then
_Factor = 1
_Int32Hdl = CInt(_BytesHandled)
_Int32Tot = CInt(_BytesTotal)
Else : _Factor = CDec(Int32.MaxValue / _BytesTotal)
_Int32Hdl = Convert.ToInt32(_BytesHandled * _Factor)
_Int32Tot = Convert.ToInt32(_BytesTotal * _Factor)
End If
' Ensures the scaled handled count never exceeds the scaled total after rounding.
If _Int32Hdl > _Int32Tot Then _Int32Hdl = _Int32Tot
End Sub
''' <summary>
''' Applies the same normalization and scaling as the first constructor, then records the transfer
''' direction.
''' </summary>
Public Sub New(Handled As Long, Total As Long, Sending As Boolean)
MyBase.New()
_BytesHandled = Handled
If _BytesHandled < 0 Then _BytesHandled = 0
_BytesTotal = Total
If _BytesTotal < 0 Then _BytesTotal = 0
If _BytesHandled > _BytesTotal Then _BytesHandled = _BytesTotal
If _BytesTotal <= Int32.MaxValue Then
_Factor = 1
_Int32Hdl = CInt(_BytesHandled)
_Int32Tot = CInt(_BytesTotal)
Else : _Factor = CDec(Int32.MaxValue / _BytesTotal)
_Int32Hdl = Convert.ToInt32(_BytesHandled * _Factor)
_Int32Tot = Convert.ToInt32(_BytesTotal * _Factor)
End If
If _Int32Hdl > _Int32Tot Then _Int32Hdl = _Int32Tot
_Sending = Sending
End Sub
''' <summary>
''' Applies the same normalization and scaling, then records the byte delta through the setter that
''' normalizes it.
''' </summary>
Public Sub New(Handled As Long, Total As Long, Diff As Integer)
MyBase.New()
_BytesHandled = Handled
If _BytesHandled < 0 Then _BytesHandled = 0
_BytesTotal = Total
If _BytesTotal < 0 Then _BytesTotal = 0
If _BytesHandled > _BytesTotal Then _BytesHandled = _BytesTotal
If _BytesTotal <= Int32.MaxValue Then
_Factor = 1
_Int32Hdl = CInt(_BytesHandled)
_Int32Tot = CInt(_BytesTotal)
Else : _Factor = CDec(Int32.MaxValue / _BytesTotal)
_Int32Hdl = Convert.ToInt32(_BytesHandled * _Factor)
_Int32Tot = Convert.ToInt32(_BytesTotal * _Factor)
End If
If _Int32Hdl > _Int32Tot Then _Int32Hdl = _Int32Tot
BytesDiff = Diff
End Sub
Public Sub New(Handled As Long, Total As Long, Diff As Integer, Sending As Boolean)
MyBase.New()
_BytesHandled = Handled
If _BytesHandled < 0 Then _BytesHandled = 0
_BytesTotal = Total
If _BytesTotal < 0 Then _BytesTotal = 0
If _BytesHandled > _BytesTotal Then _BytesHandled = _BytesTotal
If _BytesTotal <= Int32.MaxValue Then
_Factor = 1
_Int32Hdl = CInt(_BytesHandled)
_Int32Tot = CInt(_BytesTotal)
Else : _Factor = CDec(Int32.MaxValue / _BytesTotal)
_Int32Hdl = Convert.ToInt32(_BytesHandled * _Factor)
_Int32Tot = Convert.ToInt32(_BytesTotal * _Factor)
End If
If _Int32Hdl > _Int32Tot Then _Int32Hdl = _Int32Tot
BytesDiff = Diff
_Sending = Sending
End Sub
Public ReadOnly Property BytesTotal As Long
Get
Return _BytesTotal
End Get
End Property
Public ReadOnly Property BytesHandled As Long
Get
Return _BytesHandled
End Get
End Property
Public ReadOnly Property BytesTotalInt32 As Integer
Get
Return _Int32Tot
End Get
End Property
Public ReadOnly Property BytesHandledInt32 As Integer
Get
Return _Int32Hdl
End Get
End Property
Public ReadOnly Property IsSendingProgress As Boolean
Get
Return _Sending
End Get
End Property
Public Property BytesDiff As Integer
Get
Return _DiffBytes
End Get
Private Set
_DiffBytes = Value
' Any negative delta collapses to -1, the same value the field holds when no delta is passed.
If _DiffBytes < 0 Then _DiffBytes = -1
End Set
End Property
Public Property Abort As Boolean
Get
Return _Abort
End Get
Set
_Abort = Value
End Set
End Property
Private _BytesHandled As Long
Private _BytesTotal As Long
Private _DiffBytes As Integer = -1
Private _Sending As Boolean = False
Private _Int32Hdl As Integer
Private _Int32Tot As Integer
Private _Factor As Decimal
Private _Abort As Boolean
End Class
End Namespace
