Option Explicit On
Imports System

''' <summary>
''' Marks a piece of code with its author, the date and the version of its last change.
''' Stands as TmxCodeInfo and as QuavitoCodeInfo in the files (the second is a project alias).
''' </summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=False)> _
Public Class TmxCodeInfoAttribute
    Inherits Attribute

    Private _Author As String
    Private _Date As String
    Private _Version As String
    Private _LastChangeDesc As String = String.Empty

    Public Sub New(ByVal Author As String, ByVal [Date] As String, ByVal Version As String)
        _Author = (String.Empty & Author).Trim()
        _Date = (String.Empty & [Date]).Trim()
        _Version = (String.Empty & Version).Trim()
    End Sub

    ''' <summary>Description of the last change.</summary>
    Public Property LastChangeDesc() As String
        Get
            Return _LastChangeDesc
        End Get
        Set(ByVal value As String)
            _LastChangeDesc = (String.Empty & value).Trim()
        End Set
    End Property
End Class

''' <summary>
''' Marks an assembly as member of the function framework; QuavitoFctnInfoCenter only takes
''' functions and data transfer objects from assemblies carrying it.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=False)> _
Public Class QuavitoIsFctAssemblyAttribute
    Inherits Attribute
End Class

''' <summary>
''' Marks a public class as data transfer object of the given version. QuavitoFctnInfoCenter lists
''' the marked types; of two with the same name the higher version is kept.
''' </summary>
<Serializable()> _
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)> _
Public Class QuavitoDataTransferObjectAttribute
    Inherits Attribute

    Private _Version As Version

    Public Sub New(ByVal Version As String)
        _Version = New Version(Version)
    End Sub

    Public ReadOnly Property Version() As Version
        Get
            Return _Version
        End Get
    End Property
End Class

''' <summary>
''' Marks a public method as function of the framework. The function key (ToString) names it in
''' QuavitoFctnInfoDict; a function is to use only when launched and today lies between
''' FreeSince and FreeUntil (given as date strings; empty means no bound).
''' </summary>
<Serializable()> _
<AttributeUsage(AttributeTargets.Method, AllowMultiple:=False, Inherited:=True)> _
Public Class QuavitoExtFunctionAttribute
    Inherits Attribute

    Private _FctKey As String
    Private _Version As Version
    Private _Since As New DateTime(2000, 1, 1)
    Private _Until As New DateTime(2100, 12, 31)
    Private _IsLaunched As Boolean

    Public Sub New(ByVal FunctionKey As String, ByVal Version As String, _
                   Optional ByVal Since As String = "", Optional ByVal [Until] As String = "", _
                   Optional ByVal Launched As Boolean = True)
        _FctKey = (String.Empty & FunctionKey).Trim()
        _Version = New Version(Version)
        If (String.Empty & Since).Trim().Length > 0 Then _Since = DateTime.Parse(Since, Globalization.CultureInfo.InvariantCulture)
        If (String.Empty & [Until]).Trim().Length > 0 Then _Until = DateTime.Parse([Until], Globalization.CultureInfo.InvariantCulture)
        _IsLaunched = Launched
    End Sub

    Public ReadOnly Property FullVersion() As Version
        Get
            Return _Version
        End Get
    End Property
    Public ReadOnly Property FreeSince() As DateTime
        Get
            Return _Since
        End Get
    End Property
    Public ReadOnly Property FreeUntil() As DateTime
        Get
            Return _Until
        End Get
    End Property
    Public ReadOnly Property IsLaunched() As Boolean
        Get
            Return _IsLaunched
        End Get
    End Property
    Public ReadOnly Property IsToUse() As Boolean
        Get
            Return _IsLaunched AndAlso Now >= _Since AndAlso Now <= _Until
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _FctKey
    End Function
End Class
