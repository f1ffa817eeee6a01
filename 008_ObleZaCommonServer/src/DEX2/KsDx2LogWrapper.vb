' Wraps an optional DEX2 logger so that callers can write data, trace and traffic entries without
' checking for a logger or handling logging exceptions. Each Add method forwards to the inner
' logger when one is set and turns any exception into False. Dispose passes disposal on to the
' inner logger when that logger implements IDisposable, so the wrapper ends the life of whatever
' logger it holds.
Imports ObleZa.Common.Server.DEX2


Namespace DEX2
    Public Class KsDx2LogWrapper
        Implements IDisposable

#Region " LOGGER ---------------------------------------------------------------------------------------------------- "
        ''' <summary>
        ''' Either constructor or the Logger setter can assign this, and it can stay Nothing, which
        ''' turns every Add call into a no-op.
        ''' </summary>
        Private _Logger As IKsDx2Logger
        Private _DisposedValue As Boolean = False

        ''' <summary>
        ''' When no logger is set, no Return runs and the function yields its default value, False.
        ''' The same holds for every Add method in this region.
        ''' </summary>
        Public Function AddDataEntry(ByVal DataObj As KsDx2DataTransmissionBase) As Boolean
            Try
                If Not _Logger Is Nothing Then Return _Logger.AddDataEntry(DataObj)
            Catch Ex As Exception
                Return False
            End Try
        End Function
        Public Function AddTraceEntry(ByVal Data As String) As Boolean
            Try
                If Not _Logger Is Nothing Then Return _Logger.AddTraceEntry(Data)
            Catch Ex As Exception
                Return False
            End Try
        End Function
        Public Function AddTraficEntry(ByVal DataObj As KsDx2DataTransmissionBase) As Boolean
            Try
                If Not _Logger Is Nothing Then Return _Logger.AddTraficEntry(DataObj)
            Catch Ex As Exception
                Return False
            End Try
        End Function
        Public Function AddTraficEntry(ByVal DataObjIn As KsDx2DataTransmissionBase, _
                                       ByVal DataObjOut As KsDx2DataTransmissionBase) As Boolean
            Try
                If Not _Logger Is Nothing Then Return _Logger.AddTraficEntry(DataObjIn, DataObjOut)
            Catch Ex As Exception
                Return False
            End Try
        End Function
        Public Function AddTraficEntry(ByVal Data As String) As Boolean
            Try
                If Not _Logger Is Nothing Then Return _Logger.AddTraficEntry(Data)
            Catch Ex As Exception
                Return False
            End Try
        End Function
#End Region

#Region " DISPOSE --------------------------------------------------------------------------------------------------- "
        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Guards against disposing the inner logger twice when Dispose is called more than
            ' once.
            If Not Me._DisposedValue Then
                If disposing Then
                    If Not _Logger Is Nothing Then
                        Try
                            ' Loggers that do not implement IDisposable are left alone. Exceptions
                            ' from their Dispose are swallowed so that disposing the wrapper never
                            ' throws.
                            If TypeOf _Logger Is IDisposable Then
                                Dim Disp As IDisposable = CType(_Logger, IDisposable)
                                Disp.Dispose()
                                Disp = Nothing
                            End If
                        Catch Ex As Exception
                            ' do nothing
                        End Try
                    End If
                End If
            End If
            ' Set even when disposing is False, so later calls do nothing.
            Me._DisposedValue = True
        End Sub
        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Replacing the logger does not dispose the previous one.
        ''' </summary>
        Public WriteOnly Property Logger() As IKsDx2Logger
            Set(ByVal value As IKsDx2Logger)
                _Logger = value
            End Set
        End Property


        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Logger As IKsDx2Logger)
            MyBase.New()
            _Logger = Logger
        End Sub
    End Class
End Namespace
