' Wraps a KsDataRow as a typed message record. The constructor tags the row with a §KsObjType
' field holding cOBJID, and each property reads or writes one named field of that row. FromKsData
' and ToKsData move whole rows in and out by serialising to a data line and parsing it back, so
' the internal row and the caller's row stay separate objects.
Option Explicit On
Option Strict On
Imports ObleZa.Common20.Data

Namespace Data
Public Class KsMessage
    Implements IKsDataSerialRow

#Region "Declarations"

    ''' <summary>
    ''' Marker value stored in §KsObjType; FromKsData rejects any row whose marker differs from it.
    ''' </summary>
    Private Const cOBJID As String = "KsHlpMSG"

    ''' <summary>
    ''' Backing store for every property; being Protected, subclasses can reach it to keep extra
    ''' fields in the same row.
    ''' </summary>
    Protected _DataRow As KsDataRow

#End Region '"Declarations"

    Public Sub New()
        _DataRow = New KsDataRow
        _DataRow.AddField("§KsObjType", cOBJID)
    End Sub

#Region "Properties"

    Public Property MsgNbr() As Integer
        Get
            Return _DataRow.FieldValueInt32("MsgNbr")
        End Get
        Set(ByVal Value As Integer)
            _DataRow.FieldValueInt32("MsgNbr") = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return _DataRow.FieldValueString("Msg")
        End Get
        Set(ByVal Value As String)
            ' Prepending String.Empty turns Nothing into an empty string before Trim, so assigning
            ' Nothing stores "" and "  x " stores "x"; Source, Process and ErrorType follow the
            ' same rule.
            _DataRow.FieldValueString("Msg") = (String.Empty & Value).Trim
        End Set
    End Property

    Public Property Source() As String
        Get
            Return _DataRow.FieldValueString("Src")
        End Get
        Set(ByVal Value As String)
            _DataRow.FieldValueString("Src") = (String.Empty & Value).Trim
        End Set
    End Property

    Public Property Process() As String
        Get
            Return _DataRow.FieldValueString("Prc")
        End Get
        Set(ByVal Value As String)
            _DataRow.FieldValueString("Prc") = (String.Empty & Value).Trim
        End Set
    End Property

    Public Property ErrorType() As String
        Get
            Return _DataRow.FieldValueString("Errtyp")
        End Get
        Set(ByVal Value As String)
            _DataRow.FieldValueString("Errtyp") = (String.Empty & Value).Trim
        End Set
    End Property

#End Region '"Properties"

#Region "Methods"

    Public Function FromKsData(ByVal Row As KsDataRow) As Boolean _
        Implements IKsDataSerialRow.FromKsData

        Try
            ' A Nothing Row throws here and lands in the Catch, giving False just like a marker
            ' mismatch.
            If Row.FieldValueString("§KsObjType").Equals(cOBJID) Then
                ' Copies by serialising the source row to a data line and parsing it into the
                ' internal row; the result is FromDataLine's success flag.
                Return _DataRow.FromDataLine(Row.ToDataLine)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function ToKsData(ByRef Row As KsDataRow) As Boolean _
        Implements IKsDataSerialRow.ToKsData

        Try
            ' Row is ByRef: on success the caller receives a new row filled from the internal
            ' row's data line, and on any exception it receives Nothing.
            Row = New KsDataRow
            Return Row.FromDataLine(_DataRow.ToDataLine)
        Catch ex As Exception
            Row = Nothing
            Return False
        End Try

    End Function

#End Region 'Methods

End Class
End Namespace
