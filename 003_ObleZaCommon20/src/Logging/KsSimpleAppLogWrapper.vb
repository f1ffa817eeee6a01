' Forwards app-log calls to a KsSimpleAppLogger while tolerating a missing logger: each method
' checks for an engine, does nothing without one, and swallows any exception the engine throws.
' Methods are Synchronized, so calls on one instance run one at a time. The wrapper also stores
' trimmed local and remote endpoints and adds them to the transport-message overloads that accept
' them. Trace, system and error messages pass through unchanged, with no endpoint data.
Imports System.Runtime.CompilerServices

Namespace Logging
    Public Class KsSimpleAppLogWrapper
        ' Konstruktoren
        Public Sub New(ByVal LogEngine As KsSimpleAppLogger)
            ' Nothing is accepted here; the wrapper then stays silent until LogEngine is assigned.
            _Logger = LogEngine
        End Sub
        ' Properties
        Public Property LogEngine() As KsSimpleAppLogger
            Get
                Return _Logger
            End Get
            Set(ByVal value As KsSimpleAppLogger)
                _Logger = value
            End Set
        End Property
        Public Property EndpointLocal() As String
            Get
                Return _LocEP
            End Get
            Set(ByVal value As String)
                ' Nothing becomes "" through the concatenation before Trim, so the endpoints
                ' passed on are never Nothing.
                _LocEP = (String.Empty & value).Trim
            End Set
        End Property
        Public Property EndpointRemote() As String
            Get
                Return _RemEP
            End Get
            Set(ByVal value As String)
                _RemEP = (String.Empty & value).Trim
            End Set
        End Property
        ' Methoden
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String)
            Try
                ' This two-argument form passes an empty source and no endpoints. The overloads
                ' below add _LocEP and _RemEP, which start as "" until the endpoint properties are
                ' set.
                If _Logger IsNot Nothing Then _Logger.AddTrnspMsg(Message, Link, String.Empty)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String, ByVal Source As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddTrnspMsg(Message, Link, Source, _LocEP, _RemEP)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String, ByVal Excpt As Exception)
            Try
                If _Logger IsNot Nothing Then _Logger.AddTrnspMsg(Message, Link, Excpt, _LocEP, _RemEP)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrnspMsg(ByVal Message As String, ByVal Link As String, ByVal Excpt As Exception, ByVal Source As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddTrnspMsg(Message, Link, Excpt, Source, _LocEP, _RemEP)
            Catch ex As Exception
            End Try

        End Sub

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrace(ByVal Message As String, ByVal Source As String)
            Try
                ' The engine check is repeated in every method because LogEngine can be swapped or
                ' cleared at any time through the property.
                If _Logger IsNot Nothing Then _Logger.AddTrace(Message, Source)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddTrace(ByVal Message As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddTrace(Message)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddSysMsg(ByVal Message As String, ByVal Source As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddSysMsg(Message, Source)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddSysMsg(ByVal Message As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddSysMsg(Message)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Message As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddError(Message)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Message As String, ByVal Source As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddError(Message, Source)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Excpt As Exception)
            Try
                If _Logger IsNot Nothing Then _Logger.AddError(Excpt)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Excpt As Exception, ByVal Source As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddError(Excpt, Source)
            Catch ex As Exception
            End Try

        End Sub
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub AddError(ByVal Excpt As Exception, ByVal Message As String, ByVal Source As String)
            Try
                If _Logger IsNot Nothing Then _Logger.AddError(Excpt, Message, Source)
            Catch ex As Exception
            End Try

        End Sub
        ' Variable
        Private _Logger As KsSimpleAppLogger
        Private _LocEP As String = String.Empty, _RemEP As String = String.Empty
    End Class
End Namespace
