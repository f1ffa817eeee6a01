' Holds one record with an ID, the fkStornoVon and fkStornoAn references, type and person keys, an
' edit timestamp, a Von/Bis period and a total amount. FromJsonText parses text into a KsJsnObject
' and passes it to SetItemDataFromJsnObj, which reads each named member through KsJsnObjHandler
' into the backing fields. All exposed properties are read-only, so loading from JSON is the only
' way the values change.
Option Explicit On
Option Strict On
Imports ObleZa.Common
Imports ObleZa.Common.Json

Friend Class QuavitoBlaSelItem
    Implements ObleZa.Common.Json.IKsJsnItem

#Region "Declarations Const"
    ''' <summary>
    ''' These strings are the JSON member names looked up while loading, so renaming one stops that
    ''' field from being read.
    ''' </summary>
    Private Const cNmeID As String = "ID"
    Private Const cNmefkStornoVon As String = "fkStornoVon"
    Private Const cNmefkStornoAn As String = "fkStornoAn"
    Private Const cNmefkTypID As String = "fkTypID"
    Private Const cNmefkPersID As String = "fkPersID"
    Private Const cNmeEditDate As String = "EditDate"
    Private Const cNmeVon As String = "Von"
    Private Const cNmeBis As String = "Bis"
    Private Const cNmeBetrGes As String = "BetrGes"
#End Region

#Region "Declaration Var"
    Private _ID As Integer
    Private _fkStornoVon As Integer
    Private _fkStornoAn As Integer
    Private _fkTypID As Integer
    Private _fkPersID As Integer
    Private _EditDate As Date
    Private _Von As Date
    Private _Bis As Date
    Private _BetrGes As Decimal
#End Region

#Region "Properties Readonly"
    Friend ReadOnly Property ID() As Integer
        Get
            Return _ID
        End Get
    End Property
    Friend ReadOnly Property fkStornoVon() As Integer
        Get
            Return _fkStornoVon
        End Get
    End Property
    Friend ReadOnly Property fkStornoAn() As Integer
        Get
            Return _fkStornoAn
        End Get
    End Property
    Friend ReadOnly Property fkTypID() As Integer
        Get
            Return _fkTypID
        End Get
    End Property
    Friend ReadOnly Property fkPersID() As Integer
        Get
            Return _fkPersID
        End Get
    End Property
    ''' <summary>
    ''' A value whose Kind is Utc is converted to local time on every read, while Local or
    ''' Unspecified values are returned as stored.
    ''' </summary>
    Friend ReadOnly Property EditDate() As Date
        Get
            If _EditDate.Kind = DateTimeKind.Utc Then
                Return _EditDate.ToLocalTime
            Else
                Return _EditDate
            End If
        End Get
    End Property
    Friend ReadOnly Property Von() As Date
        Get
            Return _Von
        End Get
    End Property
    Friend ReadOnly Property Bis() As Date
        Get
            Return _Bis
        End Get
    End Property
    Friend ReadOnly Property Betrag() As Decimal
        Get
            Return _BetrGes
        End Get
    End Property
    ''' <summary>
    ''' True for any positive fkStornoVon, and false for 0 or a negative value.
    ''' </summary>
    Friend ReadOnly Property IsStorno() As Boolean
        Get
            Return _fkStornoVon > 0
        End Get
    End Property
    ''' <summary>
    ''' True only when ID, fkStornoAn and fkStornoVon are all equal, for example ID 5 with both
    ''' references set to 5.
    ''' </summary>
    Friend ReadOnly Property IsDelete() As Boolean
        Get
            Return (_fkStornoAn = _fkStornoVon) And (_ID = _fkStornoAn)
        End Get
    End Property
#End Region

#Region "IKsJsnItem Implements"
    ''' <summary>
    ''' A parse failure or any exception yields False instead of throwing. On success, the result is
    ''' whatever SetItemDataFromJsnObj returns.
    ''' </summary>
    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
        Try
            Dim JsnObj As New KsJsnObject
            If JsnObj.FromJson(JsnText) Then
                Return SetItemDataFromJsnObj(JsnObj)
            Else
                Return False
            End If
        Catch excpt As Exception
            Return False
        End Try
    End Function

    Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
        Try
            SetItemDataFromJsnObj = True
            ' DirectCast throws for any other IKsJsnConvert implementation, and the Catch turns
            ' that into False.
            Dim JsnItemObj As KsJsnObject = DirectCast(JsnObj, KsJsnObject)
            Dim hlp As New KsJsnObjHandler
            Dim myBoolFlag As New KsBoolFlag(True)
            'Der TrueFlag wird hier zunächst auf Fals gesetzt:
            myBoolFlag.TriggerTrue = False
            Dim xDateTxt As String = String.Empty
            Dim xVal As Integer = 0
            With hlp
                ' Every member is read even after an earlier read fails. Each helper result is
                ' assigned to myBoolFlag, and its BoolVal after the last read becomes the return
                ' value.
                myBoolFlag.BoolVal = .GetValOfObjInt32(JsnItemObj, cNmeID, _ID)
                myBoolFlag.BoolVal = .GetValOfObjInt32(JsnItemObj, cNmefkStornoVon, _fkStornoVon)
                myBoolFlag.BoolVal = .GetValOfObjInt32(JsnItemObj, cNmefkStornoAn, _fkStornoAn)
                myBoolFlag.BoolVal = .GetValOfObjInt32(JsnItemObj, cNmefkTypID, _fkTypID)
                myBoolFlag.BoolVal = .GetValOfObjInt32(JsnItemObj, cNmefkPersID, _fkPersID)
                ' The three dates are read with the round-trip format string "o".
                myBoolFlag.BoolVal = .GetValOfObjDate(JsnItemObj, cNmeEditDate, "o", _EditDate)
                myBoolFlag.BoolVal = .GetValOfObjDate(JsnItemObj, cNmeVon, "o", _Von)
                myBoolFlag.BoolVal = .GetValOfObjDate(JsnItemObj, cNmeBis, "o", _Bis)
                myBoolFlag.BoolVal = .GetValOfObjDecimal(JsnItemObj, cNmeBetrGes, _BetrGes)
            End With
            Return myBoolFlag.BoolVal
        Catch excpt As Exception
            Return False
        End Try
    End Function
    Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData
        Return False
    End Function
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
        Return False
    End Function
#End Region



End Class
