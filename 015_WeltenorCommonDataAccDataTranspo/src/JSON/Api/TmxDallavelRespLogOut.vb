' Holds the logout response values (session ID and user ID) and converts them to and from a flat
' JSON object through the ObleZa converter interface. FromJson parses the text, then copies the
' two named members into the backing fields through TmxJsonObjHandler. ToJson builds an object
' field by field and renders it only when the accumulated FlgBoolean is True. Intent and Level
' keep the formatting settings, and the Stream overloads always return False.
Option Strict On
Option Explicit On
Option Infer Off

Imports Weltenor.Common.JSON


Namespace JSON.Api

  Public Class TmxDallavelRespLogOut
    Implements ObleZa.Common.Json.IKsJsnConvert


    Public Const MyType As String = "TmxLogOut"
    '
    Private Const cDteFmt As String = "ISO8601"         ' KsJsnConst.DF_DTE_ISO8601
    '
    Private Const cNmeSID As String = "SID"
    ''' <summary>
    ''' Both directions use these exact member names, so a reader and a writer of this type agree on
    ''' the keys.
    ''' </summary>
    Private Const cNmeUID As String = "UID"
    '

    Private _Intent As Integer = 4                      ' JSON - Intent
    Private _Level As Integer = 0                       ' JSON - Level
    Private _TotIntent As Integer = 0                   ' JSON - Total Intent


    Private _SID As String = String.Empty
    Private _UID As Integer = 0


#Region "Getter / Setter"

    Public Property SID() As String
      Get
        Return _SID
      End Get

      Set(ByVal Value As String)
        ' Concatenating with String.Empty makes Nothing safe to trim; "  abc " is stored as "abc".
        _SID = (String.Empty & Value).Trim()
      End Set
    End Property

    Public Property UID() As Integer
      Get
        Return _UID
      End Get

      Set(ByVal Value As Integer)
        _UID = Value
      End Set
    End Property

#End Region

#Region "Implementation JSON.do interface for ObleZa.Common.Json.IKsJsnConvert"

    Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements ObleZa.Common.Json.IKsJsnConvert.FromJson
      Try
        FromJson = True
        '
        Dim jsnRoot As ObleZa.Common.Json.KsJsnObject = New ObleZa.Common.Json.KsJsnObject()
        '
        If jsnRoot.FromJson(JsnTxt) = False Then
          FromJson = False
          Exit Function
        End If
        '
        Dim _h As TmxJsonObjHandler = New TmxJsonObjHandler()
        Dim _flag As FlgBoolean = New FlgBoolean(True)
        '
        _flag.TriggerTrue = False
        '
        _flag.BoolVal = _h.GetValOfObjString(jsnRoot, cNmeSID, _SID)
        _flag.BoolVal = _h.GetValOfObjInt32(jsnRoot, cNmeUID, _UID)

        ' The flag's final BoolVal, shaped by its TriggerTrue setting, decides the result.
        FromJson = _flag.BoolVal
        '
      Catch xcp As Exception
        ' Any exception becomes False instead of propagating.
        FromJson = False
      End Try
    End Function
    '
    Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean Implements ObleZa.Common.Json.IKsJsnConvert.FromJson
      ' Stream input is not handled; callers always get False.
      Return False
    End Function
    '

    Public Property Intent() As Integer Implements ObleZa.Common.Json.IKsJsnConvert.Intent
      Get
        Return _Intent
      End Get
      '
      Set(ByVal value As Integer)
        ' Negative values become 0, and _TotIntent is recomputed. For example, Level 3 with Intent
        ' 2 gives 6.
        If (value < 0) Then value = 0
        _Intent = value
        _TotIntent = _Level * _Intent
      End Set
    End Property

    Public Property Level() As Integer Implements ObleZa.Common.Json.IKsJsnConvert.Level
      Get
        Return _Level
      End Get
      '
      Set(ByVal value As Integer)
        If (value < 0) Then value = 0
        _Level = value
        _TotIntent = _Level * _Intent
      End Set
    End Property

    Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnConvert.ToJson
      Try
        ToJson = True
        '
        Dim _jsnObj As ObleZa.Common.Json.KsJsnObject = New ObleZa.Common.Json.KsJsnObject()
        Dim _h As TmxJsonObjHandler = New TmxJsonObjHandler()
        Dim _flag As FlgBoolean = New FlgBoolean(True)
        '
        _flag.TriggerTrue = False
        '

        _flag.BoolVal = _h.SetValOfObjString(_jsnObj, cNmeSID, _SID)
        _flag.BoolVal = _h.SetValOfObjInt32(_jsnObj, cNmeUID, _UID)


        ' Text is produced only when the flag is True. Otherwise the method returns False and
        ' JsnTxt stays as the caller passed it.
        If (_flag.BoolVal = True) Then
          ToJson = _jsnObj.ToJson(JsnTxt, WithFormat)
        Else
          ToJson = False
        End If
        '
      Catch xcp As Exception
        ToJson = False
      End Try
    End Function

    Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean Implements ObleZa.Common.Json.IKsJsnConvert.ToJson
      Return False
    End Function

#End Region

  End Class

End Namespace
