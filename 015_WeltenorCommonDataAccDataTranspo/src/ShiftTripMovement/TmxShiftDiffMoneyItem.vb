' Records one money counter reading, with a start value, an end value, a stored difference, a
' correction and the value at which the counter wraps to zero. CalcedDiff derives the difference
' from start, end and wrap value, and CalcTotal adds the correction to it. ValueInRange tests
' whether a value lies between start and end in either order. Cloning and Base64 transport use
' binary serialization, and every Deserial overload ends in the stream overload, whose binder
' admits only this type and System.Object.
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace ShiftTripMovement

#Region " class definitions "

    ''' <summary>
    ''' Notes a money value change in a trip and/or register accounting
    ''' Difference = End-Value - Start-Value; if end-value is less than start-value
    '''   Difference = OverFlow - (Start-Value - End-Value)
    ''' </summary>
    <Serializable(), TmxHandleTlv(204032, KsTlvBinDataTypes.CstlvTC_ObjClass)> _
    <TmxCodeInfo("John Sample", "2010-09-13", "0.2.0", LastChangeDesc:="")> Public Class TmxShiftDiffMoneyItem
        ''' <summary>
        ''' Private lock object used only by the cloning methods.
        ''' </summary>
        Private _thrdObj As New Object   '--- threaading 

        Private _StartValue As Decimal
        Private _EndValue As Decimal
        Private _DiffValue As Decimal

        Private _CorrValue As Decimal
        ''' <summary>
        ''' With no wrap value given, a drop from start to end yields a difference close to
        ''' Decimal.MaxValue.
        ''' </summary>
        Private _OverFlow As Decimal = Decimal.MaxValue

#Region " constructor "
        Public Sub New()
        End Sub

        Public Sub New(ByVal xOverfl As Decimal)
            ' Goes through the OverFlowAt setter, so a negative argument is stored as 0.
            OverFlowAt = xOverfl
        End Sub
#End Region

        Public Property Start() As Decimal
            Set(ByVal value As Decimal)
                ' Negative readings are stored as 0; the same clamp applies to End, Difference and
                ' OverFlowAt.
                If value < 0 Then value = 0
                _StartValue = value
            End Set
            Get
                Return _StartValue
            End Get
        End Property

        Public Property [End]() As Decimal
            Set(ByVal value As Decimal)
                If value < 0 Then value = 0
                _EndValue = value
            End Set
            Get
                Return _EndValue
            End Get
        End Property

        Public Property Difference() As Decimal
            Set(ByVal value As Decimal)
                If value < 0 Then value = 0
                ' The stored value is independent of Start and End, and CalcedDiff never reads it.
                _DiffValue = value
            End Set
            Get
                Return _DiffValue
            End Get
        End Property

        Public Property CorrValue() As Decimal
            Set(ByVal value As Decimal)
                ' No clamp is applied, so a negative correction can lower the total.
                _CorrValue = value
            End Set
            Get
                Return _CorrValue
            End Get
        End Property

        Public Property OverFlowAt() As Decimal
            Set(ByVal value As Decimal)
                If value < 0 Then value = 0
                _OverFlow = value
            End Set
            Get
                Return _OverFlow
            End Get
        End Property

        ''' <summary>
        ''' Calculates the difference based on the values of Start, End and OverFlow
        ''' If the calculation fails, then -1 will be given back.
        ''' </summary>
        Public Function CalcedDiff() As Decimal
            Try
                ' A lower end means the counter wrapped, e.g. start 990, end 10 and wrap 1000 give
                ' 1000 - 980 = 20; start 10 and end 990 give 980.
                If _EndValue < _StartValue Then
                    Return _OverFlow - (_StartValue - _EndValue)

                Else
                    Return _EndValue - _StartValue
                End If

            Catch ex As Exception
                ' -1 is also returned on failure, so it cannot be told apart from a computed -1.
                Return -1
            End Try
        End Function

        Public Function CalcTotal() As Decimal
            ' A failed CalcedDiff passes -1 into this sum unchanged.
            Return CalcedDiff() + CorrValue
        End Function

        ''' <summary>
        ''' Check, whether the given value is within the Box.
        ''' </summary>
        Public Function ValueInRange(ByVal Value As Decimal) As Boolean
            Try
                ' With Select Case True, the first Case whose expression evaluates to True is
                ' taken.
                Const WeAreClose As Boolean = True

                Select Case WeAreClose
                    ' And binds tighter than Or, so this reads (start <= value <= end) Or value =
                    ' start Or value = end; e.g. start 10, end 20 and value 15 give True.
                    Case Value >= _StartValue And Value <= _EndValue Or _
                                           Value = _StartValue Or Value = _EndValue
                        Return True

                    ' Covers a start above the end, e.g. start 20, end 10 and value 15 give True;
                    ' OverFlowAt plays no part in this test.
                    Case Value < _StartValue And Value >= _EndValue
                        Return True

                    Case Else
                        Return False

                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function

#Region " cloning "

        Public Function MyClone() As TmxShiftDiffMoneyItem
            ' The lock keeps concurrent clones of the same instance apart, but setters are not
            ' held off.
            SyncLock _thrdObj
                Try
                    Dim bf As New Binary.BinaryFormatter  '--- Serialization/deserialization
                    Dim ms As New IO.MemoryStream

                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Return CType(bf.Deserialize(ms), TmxShiftDiffMoneyItem)

                Catch ex As Exception
                    ' Any failure returns Nothing, so callers must check the result.
                    Return Nothing

                End Try
            End SyncLock
        End Function

        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bf As New Binary.BinaryFormatter  '--- Serialization/deserialization
                    Dim ms As New IO.MemoryStream

                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    ' The Base64 of the whole buffer is the input that Deserial(String) accepts.
                    Return Convert.ToBase64String(ms.ToArray)

                Catch ex As Exception
                    Return String.Empty

                End Try
            End SyncLock
        End Function

        Public Shared Function Deserial(ByVal DataB64 As String) As TmxShiftDiffMoneyItem
            Try
                ' Bad Base64 or a Nothing string throws inside the Try and yields Nothing.
                Return TmxShiftDiffMoneyItem.Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))

            Catch ex As Exception
                Return Nothing

            End Try
        End Function

        Public Shared Function Deserial(ByVal Data As Byte()) As TmxShiftDiffMoneyItem
            Try
                Return TmxShiftDiffMoneyItem.Deserial(New System.IO.MemoryStream(Data))

            Catch ex As Exception
                Return Nothing

            End Try
        End Function

        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxShiftDiffMoneyItem
            Try
                Dim bf As New Binary.BinaryFormatter  '--- Serialization/deserialization
                ' Type names the binder rejects make Deserialize throw, which returns Nothing
                ' here.
                bf.Binder = New ShiftDiffMoneyItemBinder   '--- only the expected types may be read

                ' Reading always starts at the first byte, whatever the caller's position.
                MS.Position = 0
                Return CType(bf.Deserialize(MS), TmxShiftDiffMoneyItem)

            Catch ex As Exception
                Return Nothing

            End Try
        End Function

        Private NotInheritable Class ShiftDiffMoneyItemBinder
            Inherits SerializationBinder

            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                ' Only the full type name is compared and assemblyName is ignored; Object is
                ' needed for the _thrdObj field.
                If typeName = GetType(TmxShiftDiffMoneyItem).FullName Then Return GetType(TmxShiftDiffMoneyItem)
                If typeName = GetType(Object).FullName Then Return GetType(Object)
                Throw New SerializationException("Unexpected type: " & typeName)
            End Function
        End Class
#End Region

    End Class

#End Region

End Namespace
