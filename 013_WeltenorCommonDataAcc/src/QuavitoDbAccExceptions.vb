' Declares four serialisable exception types, each carrying a RemoteFunction name along with the
' message, function name and inner exception handed to its base. Each type has four constructors
' that mirror its base class. Every constructor except the parameterless one normalises
' RemoteFunction. The first two types derive from QuavitoBaseFctnException and the last two from
' Exceptions.TmxBaseFctnException, so code catching one base type does not catch the other pair.
Imports Weltenor.Common.Exceptions

#Region " Serializeable und Exceptions "

''' <summary>
''' Die allgemeine General-Exception.
''' </summary>
<Serializable(), QuavitoCodeInfoAttribute("Jan Beispiel", "2009-11-26", "0.9.0")> _
Public Class QuavitoFctnHdlGeneralExeption
    Inherits QuavitoBaseFctnException

    ''' <summary>
    ''' Starts as String.Empty, so the parameterless constructor leaves RemoteFunction empty rather
    ''' than Nothing.
    ''' </summary>
    Private _RemoteFunction As String = String.Empty
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Concatenating with String.Empty turns a Nothing argument into "" before Trim. For example,
    ''' Nothing gives "" and " LoadData " gives "LoadData", so RemoteFunction is never Nothing.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String)
        MyBase.New(Message)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Message and [Function] go to the base, while RemoteFunction is kept only in this class.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Passes the inner exception to the base so the original cause stays attached to this
    ''' exception.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String, ByVal Inner As Exception)
        MyBase.New(Message, [Function], Inner)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Returns the trimmed name stored by a constructor, or "" when none was given.
    ''' </summary>
    Public ReadOnly Property RemoteFunction() As String
        Get
            Return _RemoteFunction
        End Get
    End Property
End Class

''' <summary>
''' Die allgemeine Working-Exception.
''' </summary>
<Serializable(), QuavitoCodeInfoAttribute("Jan Beispiel", "2009-11-26", "0.9.0")> _
Public Class QuavitoFctnHdlWorkingException
    Inherits QuavitoBaseFctnException

    ''' <summary>
    ''' Same constructors and RemoteFunction normalisation as QuavitoFctnHdlGeneralExeption.
    ''' Keep all four classes in step when changing one.
    ''' </summary>
    Private _RemoteFunction As String = String.Empty
    ''' <summary>
    ''' Produces an exception whose RemoteFunction is "".
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Applies the same Nothing-safe trim as the general exception, so " X " is stored as "X".
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String)
        MyBase.New(Message)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String, ByVal Inner As Exception)
        MyBase.New(Message, [Function], Inner)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Read-only, so the value fixed at construction cannot change afterwards.
    ''' </summary>
    Public ReadOnly Property RemoteFunction() As String
        Get
            Return _RemoteFunction
        End Get
    End Property
End Class

''' <summary>
''' Die allgemeine DataAccException bei nicht gefundener Verarbeitungsmethode mit oder ohne Aufrufebene.
''' </summary>
<Serializable(), QuavitoCodeInfoAttribute("Jan Beispiel", "2009-11-26", "0.9.0")> _
Public Class QuavitoFctnHdlWorkMethodNotFoundExeption
    Inherits Exceptions.TmxBaseFctnException
    ''' <summary>
    ''' Same layout as the other exceptions here. It inherits through
    ''' Exceptions.TmxBaseFctnException, the same base named without the namespace prefix
    ''' in the classes above.
    ''' </summary>
    Private _RemoteFunction As String = String.Empty
    ''' <summary>
    ''' This class, and the next one, call constructors of Exceptions.TmxBaseFctnException, which
    ''' must offer the same four signatures used here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The remote name is normalised to trimmed text, with Nothing becoming "".
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String)
        MyBase.New(Message)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' The inner exception is forwarded to the base together with the message and function name.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String, ByVal Inner As Exception)
        MyBase.New(Message, [Function], Inner)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Empty when the parameterless constructor was used.
    ''' </summary>
    Public ReadOnly Property RemoteFunction() As String
        Get
            Return _RemoteFunction
        End Get
    End Property
End Class

''' <summary>
''' Die allgemeine DataAccException bei nicht gefundener Verarbeitungsobjekt mit oder ohne Aufrufebene.
''' </summary>
<Serializable(), QuavitoCodeInfoAttribute("Jan Beispiel", "2009-11-26", "0.9.0")> _
Public Class QuavitoFctnHdlWorkObjectNotFoundExeption
    Inherits Exceptions.TmxBaseFctnException
    ''' <summary>
    ''' Initialised to String.Empty for the same reason as in the classes above.
    ''' </summary>
    Private _RemoteFunction As String = String.Empty
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Normalises the name as the other exception types do: Nothing becomes "", and surrounding
    ''' spaces are removed.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String)
        MyBase.New(Message)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' The message, function name and inner cause go to the base, and the trimmed remote name stays
    ''' here.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String, ByVal Inner As Exception)
        MyBase.New(Message, [Function], Inner)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Never Nothing, because every constructor either keeps the initial "" or stores a trimmed
    ''' string.
    ''' </summary>
    Public ReadOnly Property RemoteFunction() As String
        Get
            Return _RemoteFunction
        End Get
    End Property
End Class

''' <summary>
''' Die allgemeine DataAccException für nicht behandeltes Verarbeitungsfunktions-Argument mit oder ohne Aufrufebene
''' </summary>
<Serializable(), QuavitoCodeInfoAttribute("Jan Beispiel", "2009-11-26", "0.9.0")> _
Public Class QuavitoFctnHdlUnknownFunctionExeption
    Inherits Exceptions.TmxBaseFctnException
    ''' <summary>
    ''' Starts empty, matching the other exception types.
    ''' </summary>
    Private _RemoteFunction As String = String.Empty
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The remote name is trimmed the same way as in the other types, so callers can compare it
    ''' without further cleanup.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String)
        MyBase.New(Message)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Keeps the inner exception through the base while storing the trimmed remote name locally.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal RemoteFunction As String, ByVal [Function] As String, ByVal Inner As Exception)
        MyBase.New(Message, [Function], Inner)
        _RemoteFunction = (String.Empty & RemoteFunction).Trim
    End Sub
    ''' <summary>
    ''' Returns "" unless a constructor received a non-blank name.
    ''' </summary>
    Public ReadOnly Property RemoteFunction() As String
        Get
            Return _RemoteFunction
        End Get
    End Property
End Class

#End Region ' " Serializeable und Exceptions "
