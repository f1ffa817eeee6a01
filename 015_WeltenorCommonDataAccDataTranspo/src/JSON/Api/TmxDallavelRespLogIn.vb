' Holds the login response values (session ID, user ID, validity time and language) and converts
' them to and from a flat JSON object through the ObleZa converter interface. FromJson parses the
' text into a KsJsnObject, then copies the four named members into the backing fields through
' TmxJsonObjHandler. ToJson builds an object field by field and renders it only when the
' FlgBoolean fed by those steps ends up True. Intent and Level are the interface's formatting
' settings. The Stream overloads always return False, so only string conversion works.
Option Strict On
Option Explicit On
Option Infer Off

Imports Weltenor.Common.JSON


Namespace JSON.Api

  Public Class TmxDallavelRespLogIn
    Implements ObleZa.Common.Json.IKsJsnConvert


    Public Const MyType As String = "TmxLogIn"
    '
    Private Const cDteFmt As String = "ISO8601"         ' KsJsnConst.DF_DTE_ISO8601
    '
    Private Const cNmeSID As String = "SID"
    Private Const cNmeUID As String = "UID"
    Private Const cNmeUpTo As String = "UpTo"
    Private Const cNmeLang As String = "Lang"


    ''' <summary>
    ''' Indent width per level. Multiplied by Level it gives _TotIntent; for example, Level 2 and
    ''' Intent 4 give 8.
    ''' </summary>
    Private _Intent As Integer = 4                      ' JSON - Intent
    Private _Level As Integer = 0                       ' JSON - Level
    Private _TotIntent As Integer = 0                   ' JSON - Total Intent


    Private _SID As String = String.Empty
    Private _UID As Integer = 0
    ''' <summary>
    ''' Kept until a value is set or read from JSON.
    ''' </summary>
    Private _upTo As Date = New Date(1900, 1, 1)
    Private _Language As String = "de-DE"


#Region "Getter / Setter"

    Public Property SID() As String
      Get
        Return _SID
      End Get

      Set(ByVal Value As String)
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

    Public Property UpTo() As DateTime
      Get
        Return _upTo
      End Get

      Set(ByVal Value As DateTime)
        _upTo = Value
      End Set
    End Property
    Public Property Language() As String
      Get
        Return _Language
      End Get

      Set(ByVal Value As String)
        _Language = (String.Empty & Value).Trim()

        ' Empty or blank input, including Nothing, falls back to "de-DE", so Language is never
        ' empty after a set.
        If String.IsNullOrEmpty(_Language) Then
          _Language = "de-DE"
        End If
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
        _flag.BoolVal = _h.GetValOfObjDate(jsnRoot, cNmeUpTo, cDteFmt, _upTo)
        _flag.BoolVal = _h.GetValOfObjString(jsnRoot, cNmeLang, _Language)

        FromJson = _flag.BoolVal
        '
      Catch xcp As Exception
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
        ' Negative values are clamped to 0 and _TotIntent is recomputed. The Level setter does the
        ' same, so setting them in either order yields Level times Intent.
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
        _flag.BoolVal = _h.SetValOfObjDate(_jsnObj, cNmeUpTo, cDteFmt, _upTo)
        _flag.BoolVal = _h.SetValOfObjString(_jsnObj, cNmeLang, _Language)

        ' The object is rendered into JsnTxt only when the flag is True. Otherwise JsnTxt keeps
        ' whatever the caller passed in.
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
