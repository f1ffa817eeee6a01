' Holds a status result: a numeric code, short and long message texts, and optional message-box
' settings. Instances come from explicit values or from a tagged <MSG> text block parsed by
' DecodeDataString, and ToString(3) writes the same block back through ToTransfStr, so a result
' can travel as plain text and be rebuilt. SetParams fills "<%name>" placeholders in the long
' message, and ShowMsgBox shows the labelled text only when the box flag is set.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Runtime.CompilerServices

<Serializable()> _
Public Class TmxCommonRetCode

''' <summary>
''' Never negative when set through SetRC, but decoding stores -1 for an unparsable code.
''' </summary>
Private _RetCode As Integer
Private _ShtMsg As String = "Empty message"
Private _LngMsg As String = "Empty message"
Private _Titel As String = String.Empty
Private _HasBox As Boolean = False
Private _MsgStyle As MsgBoxStyle

 ' ======================================================================================================
 ' Instantiation
 Public Sub New()
  MyBase.New()
End Sub

Public Sub New(ByVal RC As Integer, ByVal ShtMsg As String)
  MyClass.New()
  Me.SetRC = RC
  Me.SetShtMsg = ShtMsg
End Sub

Public Sub New(ByVal RC As Integer, ByVal ShtMsg As String, ByVal LngMsg As String)
  MyClass.New()
  Me.SetRC = RC
  Me.SetShtMsg = ShtMsg
  Me.SetLngMsg = LngMsg
End Sub

Public Sub New(ByVal RC As Integer, _
               ByVal ShtMsg As String, _
               ByVal LngMsg As String, _
               ByVal HasBox As Boolean, _
               ByVal Titel As String, _
               ByVal BoxStyle As MsgBoxStyle)
  MyClass.New()
  Me.SetRC = RC
  Me.SetShtMsg = ShtMsg
  Me.SetLngMsg = LngMsg
  Me._HasBox = HasBox
  ' Joining with String.Empty turns a Nothing title into an empty string before Trim.
  Me._Titel = (String.Empty & Titel).Trim
  Me._MsgStyle = BoxStyle
End Sub

''' <summary>
''' The decoder's success flag is dropped: malformed text keeps what was read before the failure,
''' and Nothing yields code 0 with empty strings.
''' </summary>
Public Sub New(ByVal TransfDataString As String)
  MyClass.New()
  Me.DecodeDataString(TransfDataString)
End Sub

' ======================================================================================================
' Public properties
Public ReadOnly Property StatusCode() As Integer
  Get
    Return Me._RetCode
  End Get
End Property

Public ReadOnly Property ShortMesseage() As String
  Get
    Return Me._ShtMsg
  End Get
End Property

Public ReadOnly Property LongMessage() As String
  Get
    Return Me._LngMsg
  End Get
End Property

Public ReadOnly Property Title() As String
  Get
    Return Me._Titel
  End Get
End Property

Public ReadOnly Property Style() As MsgBoxStyle
  Get
    Return Me._MsgStyle
  End Get
End Property

' ======================================================================================================
' Public mothod Overload
Public Overrides Function ToString() As String
  Return MyBase.ToString
End Function

''' <summary>
''' Type 0 gives the base type name, 1 gives code, short message, a blank line and the long message,
''' 2 adds German labels, 3 gives the transfer block, and 4 is 2 with the long message on one line.
''' Any other number gives an empty string.
''' </summary>
Public Overloads Function ToString(ByVal Type As Integer) As String
  ToString = String.Empty

  Select Case Type
    Case 0 : ToString = MyBase.ToString
    Case 1 : ToString = Me._RetCode.ToString + vbCrLf + Me._ShtMsg + vbCrLf + vbCrLf + Me._LngMsg
    Case 2 : ToString = "Status-Kode: " + Me._RetCode.ToString + vbCrLf + _
                        "Status-Typ: " + Me._ShtMsg + vbCrLf + _
                        "Beschreibung: " + vbCrLf + vbCrLf + Me._LngMsg
    Case 3 : ToString = Me.ToTransfStr
    ' CRLF pairs are replaced before lone CR or LF, so a Windows line break becomes one space, not
    ' two.
    Case 4 :  Dim s As String = Me._LngMsg.Replace(Chr(13) & Chr(10), " ")
              s = s.Replace(Chr(13), " ")
              s = s.Replace(Chr(10), " ")
              ToString = "Status-Kode: " + Me._RetCode.ToString + vbCrLf + _
                         "Status-Typ: " + Me._ShtMsg + vbCrLf + _
                         "Beschreibung: " + vbCrLf + vbCrLf + s
  End Select

End Function

' ======================================================================================================
' Public mothod
Public Function MyClone() As TmxCommonRetCode

  Try

    ' A shallow copy suffices: every field is a value type or an immutable String.
    MyClone = CType(Me.MemberwiseClone(), _
                    TmxCommonRetCode)

  Catch ex As Exception
    MyClone = Nothing
  End Try

End Function

''' <summary>
''' Splits each entry at its first "=", so "file=a=b" turns "&lt;%file&gt;" into "a=b". With long
''' message "Cannot open &lt;%file&gt;." and {"file=x.txt"} the result is "Cannot open x.txt.". An
''' entry without "=" makes prm(1) throw, returning False while keeping earlier replacements.
''' </summary>
<MethodImpl(MethodImplOptions.Synchronized)> _
Public Function SetParams(ByVal Params() As String) As Boolean
  Dim prm() As String
  Try
    SetParams = True

    For n As Integer = Params.GetLowerBound(0) To Params.GetUpperBound(0)
      prm = Params(n).Split("=".ToCharArray, 2)
      SetLngMsg = LongMessage.Replace("<%" + prm(0) + ">", prm(1))
    Next

  Catch ex As Exception
    SetParams = False
  End Try

End Function

''' <summary>
''' With the box flag off nothing is shown and the default value 0 is returned, which matches no
''' button. The caption gets the code appended, e.g. "Import  [12]".
''' </summary>
Public Function ShowMsgBox() As MsgBoxResult
  If Me._HasBox = True Then
    ShowMsgBox = MsgBox(Me.ToString(2), _MsgStyle, _Titel + "  [" + _RetCode.ToString + "]")
  End If
End Function

' =====================================================================================================================
' Properties 
Public ReadOnly Property DexDataType() As String
  Get
    Return "GwERROR"
  End Get
End Property

' =====================================================================================================================
' Properties setter 
Private WriteOnly Property SetRC() As Integer
  Set(ByVal Value As Integer)
    ' Negative codes are stored as 0, so -5 becomes 0.
    If Value < 0 Then
      _RetCode = 0
    Else
      _RetCode = Value
    End If
  End Set
End Property

Private WriteOnly Property SetShtMsg() As String
  Set(ByVal Value As String)
    _ShtMsg = "" & Value
    _ShtMsg = _ShtMsg.Trim
  End Set
End Property

Private WriteOnly Property SetLngMsg() As String
  Set(ByVal Value As String)
    _LngMsg = "" & Value
    _LngMsg = _LngMsg.Trim
  End Set
End Property

' ======================================================================================================
'  read from file string array 
'  <MSG>
'  Integer RetCode
'  String  ShortMessage
'  Boolean Box = 1 or 0
'  Integer BoxStyle
'  String  BoxTitel
'  ...... LongMessage
'  </MSG>
Private Function DecodeDataString(ByVal Data As String) As Boolean
  ' Fields are reset first, so text without a <MSG> line leaves code 0 and empty strings
  ' instead of the "Empty message" defaults. Lines before <MSG> are ignored. A line starting
  ' with ' is skipped anywhere, even inside the long message. A blank line at the box or
  ' style step jumps straight to the long message. The title line is read even when empty; the
  ' title step then stays open until a blank line, so a later non-empty line replaces the title.
  DecodeDataString = True
  Dim r As StringReader = Nothing
  Dim l As Integer = 0

  ' ReadLine
  ' 0        <MSG> ?
  ' 1        RetCode ?
  ' 2        ShortMessage ?
  ' 3        hasBox ?
  ' 4        BoxStyle ?
  ' 5        BoxTitel
  ' 6...n-1  LongMessage
  ' n        </MSG> ?

  Try
    l = 0
    _RetCode = 0
    _ShtMsg = String.Empty
    _LngMsg = String.Empty
    _HasBox = False
    _MsgStyle = MsgBoxStyle.OkOnly
    _Titel = String.Empty
    r = New StringReader(Data)
    Dim s As String = Nothing

    Do
      s = r.ReadLine
      If Not s Is Nothing Then
        ' A <MSG> line restarts at the code step wherever it appears, without clearing text
        ' already read.
        If s.Trim.ToLower.Equals("<msg>") Then
          l = 1
        ElseIf s.Trim.StartsWith("'") Then
          ' is comment line
        ElseIf s.Trim.ToLower.Equals("</msg>") Then
        Else
          Select Case l
            Case 1
              If s.Trim.Length > 0 Then
                ' TryParse leaves 0 on failure, so -1 is written instead; this path skips SetRC,
                ' so the decoded code can be negative.
                If Integer.TryParse(s, _RetCode) = False Then
                  _RetCode = -1
                End If
              End If
              l = 3
            Case 3
              _ShtMsg = s.Trim
              l = 4
            Case 4
              If s.Trim.Length > 0 Then
                _HasBox = s.Trim.Equals("1")
                l = 5
              Else
                l = 7
              End If
            Case 5
              If s.Trim.Length > 0 Then
                Try
                  ' Converting a String to an enum goes through a number, so "48" is accepted;
                  ' text that can't be converted throws and OkOnly is used.
                  _MsgStyle = CType(s.Trim, MsgBoxStyle)
                Catch ex As Exception
                  _MsgStyle = MsgBoxStyle.OkOnly
                End Try
                l = 6
              Else
                l = 7
              End If
            Case 6
              _Titel = s.Trim
              l = 8
            Case 8
              If s.Trim.Length > 0 Then
                _Titel = s.Trim
              Else
                l = 7
              End If
            Case 7
              ' Every long-message line is stored with a trailing CRLF; the last one is removed
              ' after the loop, so "A" encodes and decodes back to "A".
              _LngMsg = _LngMsg & s & vbCrLf
          End Select
        End If
      End If
    Loop While Not (s Is Nothing OrElse s.Trim.ToLower.Equals("</msg>"))
    ' An empty long message is stored as one CRLF and so comes back empty.
    If _LngMsg.EndsWith(vbCrLf) Then
      _LngMsg = _LngMsg.Substring(0, _LngMsg.Length - 2)
    End If

  Catch ex As Exception
    DecodeDataString = False
  End Try

End Function

''' <summary>
''' Writes the layout DecodeDataString reads, one CRLF-ended line each: &lt;MSG&gt;, code, short
''' message, 1 or 0, numeric style, title, a blank line that ends the title step, long message,
''' &lt;/MSG&gt;. Long-message lines starting with ' or trimming to &lt;/MSG&gt; would be read as a
''' comment or as the end marker.
''' </summary>
Private Function ToTransfStr() As String
  Dim Data As String
  Try
    ToTransfStr = String.Empty
    Data = String.Empty

    Data = "<MSG>" + vbCr + vbLf + _
            _RetCode.ToString + vbCr + vbLf + _
            _ShtMsg + vbCr + vbLf
    If _HasBox = True Then
      Data = Data + "1" + vbCr & vbLf
    Else
      Data = Data + "0" + vbCr & vbLf
    End If

    Data = Data + _
           CInt(_MsgStyle).ToString + vbCr + vbLf + _
            _Titel + vbCr + vbLf + vbCr + vbLf + _
            _LngMsg + vbCr + vbLf
    Data = Data + "</MSG>"

    ToTransfStr = Data

  Catch
    ToTransfStr = String.Empty
  End Try

End Function

End Class
