Imports System.Data

Namespace Global.Weltenor.Common

    ''' <summary>
    ''' Ordnet eine Eigenschaft eines Datenobjekts einer Spalte der Datenbank zu (Spaltenname und
    ''' SQL-Datentyp).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False, Inherited:=True)> _
    Public Class QuavitoDbDataAttribute
        Inherits Attribute

        Private _PropertyName As String = String.Empty
        Private _ColumnName As String
        Private _DbType As SqlDbType
        Private _IsNullable As Boolean

        Public Sub New(ByVal ColumnName As String, ByVal DbType As SqlDbType)
            _ColumnName = ColumnName
            _DbType = DbType
        End Sub

        Public Sub New(ByVal ColumnName As String, ByVal DbType As SqlDbType, ByVal IsNullable As Boolean)
            _ColumnName = ColumnName
            _DbType = DbType
            _IsNullable = IsNullable
        End Sub

        ''' <summary>Für eine Eigenschaft, deren Spalte anders heißt (z.B. IDint32 für die Spalte RowID).</summary>
        Public Sub New(ByVal PropertyName As String, ByVal ColumnName As String, ByVal DbType As SqlDbType)
            _PropertyName = PropertyName
            _ColumnName = ColumnName
            _DbType = DbType
        End Sub

        Public ReadOnly Property PropertyName() As String
            Get
                Return _PropertyName
            End Get
        End Property

        Public ReadOnly Property ColumnName() As String
            Get
                Return _ColumnName
            End Get
        End Property

        Public ReadOnly Property DbType() As SqlDbType
            Get
                Return _DbType
            End Get
        End Property

        Public ReadOnly Property IsNullable() As Boolean
            Get
                Return _IsNullable
            End Get
        End Property
    End Class

End Namespace
