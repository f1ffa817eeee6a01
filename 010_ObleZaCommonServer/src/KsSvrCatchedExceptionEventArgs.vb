''' <summary>
''' Contains data needed for reporting catched exception by using the <see cref="System.EventArgs">EventArgs</see> provided 
''' with a server wrapper event handler.
''' </summary>
Public Class KsSvrCatchedExceptionEventArgs
    Inherits EventArgs

    Private _Source As String = String.Empty
    Private _Ex As Exception = Nothing
    ''' <summary>
    ''' Starts at 0. This class gives its values no meaning and only stores what is set, so the
    ''' meaning rests with the code that raises and handles the event.
    ''' </summary>
    Private _HandleCode As Integer

    ''' <summary>
    ''' Creates a new instance of the KsSvrCatchedExceptionEventArgs class.
    ''' </summary>
    ''' <param name="xSource">Function/method name of origin of exception.</param>
    ''' <param name="Excp">Catched exception.</param>
    Public Sub New(ByVal xSource As String, ByVal Excp As Exception)
        MyBase.New()

        ' Nothing is stored as an empty string, so Source never returns Nothing.
        _Source = String.Empty & xSource
        _Ex = Excp

    End Sub

    ''' <summary>
    ''' Gets the function/method name of origin of exception.
    ''' </summary>
    ''' <returns>Function/method name of origin of exception.</returns>
    Public ReadOnly Property Source() As String
        Get
            Return _Source
        End Get
    End Property

    ''' <summary>
    ''' Gets the catched exception.
    ''' </summary>
    ''' <returns>Catched exception.</returns>
    Public ReadOnly Property Exception() As Exception
        Get
            Return _Ex
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the handle code for exception.
    ''' </summary>
    ''' <value>Handle code for exeption.</value>
    ''' <returns>Handle code for exeption.</returns>
    Public Property HandleCode() As Integer
        Get
            Return _HandleCode
        End Get
        Set(ByVal Value As Integer)
            _HandleCode = Value
        End Set
    End Property
End Class
