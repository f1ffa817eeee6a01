' Holds one user account and converts it to and from a single Base64 text record. ToDataString
' writes ten "prefix:value" lines, encodes them as UTF-8 and then as Base64. FromDataString
' reverses this and assigns fields by prefix. GetMyClone builds a copy by sending the record
' through both methods. SetOldDexVals fills the same fields from separate values instead, and
' UserHasRight and UserValidNow answer access questions from the stored rights string and validity
' dates.
Imports System.IO

Public Class KsNetBasicUser
    Implements IKsNetUser


    ''' <summary>
    ''' Each record line starts with one of these five-character tags, so FromDataString can pick
    ''' the field by prefix; a tag change must be made on both the write side and the read side, or
    ''' saved records stop loading.
    ''' </summary>
    Private Const cUserIdx As String = "uIDX:"
    Private Const cCompNme As String = "NmeC:"
    Private Const cUserNme As String = "NmeU:"
    Private Const cRealNme As String = "NmeR:"
    Private Const cUserPwd As String = "PwdU:"
    Private Const cUserAdm As String = "UsrA:"
    Private Const cUserLck As String = "UsrL:"
    Private Const cUserRgh As String = "UsrR:"
    Private Const cVldFrom As String = "VldF:"
    Private Const cVldUpTo As String = "VldT:"


    Private _UserIDx As Integer
    Private _CompName As String
    Private _UserName As String
    Private _RealName As String
    Private _UserPwd As String
    ''' <summary>
    ''' The admin and locked flags are kept as strings; only the exact value "1" counts as true in
    ''' UserIsAdm and UserLocked.
    ''' </summary>
    Private _UserIsAdmin As String
    Private _UserLocked As String
    Private _ValidFrom As DateTime
    Private _ValidUpto As DateTime
    Private _Rights As String

    ''' <summary>
    ''' Defaults for a blank user: index -1 and a validity window from 1900-01-01 to 2100-12-31, so
    ''' UserValidNow is true unless a record narrows the dates.
    ''' </summary>
    Public Sub New()
        Me._UserIDx = -1
        Me._CompName = String.Empty
        Me._UserName = String.Empty
        Me._RealName = String.Empty
        Me._UserPwd = String.Empty
        Me._UserIsAdmin = "0"
        Me._UserLocked = "0"
        Me._ValidFrom = New DateTime(1900, 1, 1)
        Me._ValidUpto = New DateTime(2100, 12, 31)
        Me._Rights = String.Empty
    End Sub

    Public ReadOnly Property CompName As String Implements IKsNetUser.CompName
        Get
            Return Me._CompName
        End Get
    End Property

    ''' <summary>
    ''' Loads fields from a record made by ToDataString and returns False on any exception. It does
    ''' not reset first, so tags missing from the record keep their current values. If a number
    ''' fails to parse partway through, the fields assigned before it stay changed.
    ''' </summary>
    Public Function FromDataString(ByVal DataLine As String) As Boolean Implements IKsNetUser.FromDataString
        Try
            ' Reverses ToDataString: Base64 to bytes, UTF-8 bytes to text, then the text is read
            ' one line at a time.
            Dim SR As StringReader = New StringReader(New Text.UTF8Encoding().GetString(Convert.FromBase64String(DataLine)))
            Dim Line As String = Nothing

            Do
                Line = SR.ReadLine()
                ' Empty lines and lines with an unknown tag are skipped, so extra tags in a record
                ' cause no error.
                If Not String.IsNullOrEmpty(Line) Then
                    Select Case True
                        Case Line.StartsWith(cUserIdx)
                            Me._UserIDx = Integer.Parse(Line.Substring(cUserIdx.Length))
                        Case Line.StartsWith(cCompNme)
                            Me._CompName = Line.Substring(cCompNme.Length)
                        Case Line.StartsWith(cUserNme)
                            Me._UserName = Line.Substring(cUserNme.Length)
                        Case Line.StartsWith(cRealNme)
                            Me._RealName = Line.Substring(cRealNme.Length)
                        Case Line.StartsWith(cUserPwd)
                            Me._UserPwd = Line.Substring(cUserPwd.Length)
                        Case Line.StartsWith(cUserAdm)
                            Me._UserIsAdmin = Line.Substring(cUserAdm.Length)
                        Case Line.StartsWith(cUserLck)
                            Me._UserLocked = Line.Substring(cUserLck.Length)
                        Case Line.StartsWith(cVldFrom)
                            ' The dates are stored as DateTime.ToBinary values, which keep both
                            ' the ticks and the Kind.
                            Me._ValidFrom = DateTime.FromBinary(Long.Parse(Line.Substring(cVldFrom.Length)))
                        Case Line.StartsWith(cVldUpTo)
                            Me._ValidUpto = DateTime.FromBinary(Long.Parse(Line.Substring(cVldUpTo.Length)))
                        Case Line.StartsWith(cUserRgh)
                            Me._Rights = Line.Substring(cUserRgh.Length)
                    End Select
                End If
            Loop Until (Line Is Nothing)

            FromDataString = True
        Catch ex As Exception
            FromDataString = False
        End Try
    End Function

    ''' <summary>
    ''' Copies the user by writing it to a record and loading that record into a fresh instance. The
    ''' copy shares no state with the original, and the method returns Nothing if either step fails.
    ''' </summary>
    Public Function GetMyClone() As IKsNetUser Implements IKsNetUser.GetMyClone
        Try
            Dim Clone As KsNetBasicUser = New KsNetBasicUser
            Dim DataLine As String = String.Empty

            If Me.ToDataString(DataLine) Then
                If Clone.FromDataString(DataLine) Then
                    Return Clone
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This is the lookup key used by KsNetUserDict. For example, user "bob" in company "acme"
    ''' gives "bob@acme", and an empty company gives "bob@".
    ''' </summary>
    Public Function GetUserKey() As String Implements IKsNetUser.GetUserKey
        Return Me._UserName & "@" & Me._CompName
    End Function

    Public ReadOnly Property RealName As String Implements IKsNetUser.RealName
        Get
            Return Me._RealName
        End Get
    End Property

    ''' <summary>
    ''' Fills the fields from separate values. A numeric UserId becomes the index; otherwise
    ''' TryParse leaves the index at 0 and UserId is put in front of the name. For example, ("7",
    ''' "bob@acme") gives index 7, name "bob" and company "acme", while ("x1", "bob") gives index 0,
    ''' name "x1bob" and no company. The real name and the dates are left unchanged.
    ''' </summary>
    Public Function SetOldDexVals(ByVal UserId As String, ByVal UserName As String, ByVal UserPwd As String, ByVal Rights As String, ByVal IsOp As Boolean, ByVal IsLock As Boolean) As Boolean Implements IKsNetUser.SetOldDexVals
        Try
            Me._UserName = String.Empty
            Me._CompName = String.Empty

            ' Name and company are cleared first so that the concatenation below starts from
            ' either UserId or nothing.
            If Not Integer.TryParse(UserId, Me._UserIDx) Then
                Me._UserName = UserId
            End If

            ' Only the first "@" splits the value; everything after it, including any further "@",
            ' becomes the company.
            If UserName.IndexOf("@") > -1 Then
                Me._UserName = Me._UserName & UserName.Substring(0, UserName.IndexOf("@"))
                Me._CompName = UserName.Substring(UserName.IndexOf("@") + 1)
            Else
                Me._UserName = Me._UserName & UserName
            End If

            ' Concatenating with String.Empty turns Nothing into "", so a missing password or
            ' rights value gives an empty string instead of an exception.
            Me._UserPwd = (String.Empty & UserPwd).Trim()
            Me._Rights = (String.Empty & Rights).Trim()
            ' Rights are wrapped in semicolons so that every right can be found as ";Name;". For
            ' example, "Read;Write" becomes ";Read;Write;", and an empty value becomes ";".
            If Not Me._Rights.StartsWith(";") Then Me._Rights = ";" & Me._Rights
            If Not Me._Rights.EndsWith(";") Then Me._Rights = Me._Rights & ";"

            If IsOp Then
                Me._UserIsAdmin = "1"
            Else
                Me._UserIsAdmin = "0"
            End If

            If IsLock Then
                Me._UserLocked = "1"
            Else
                Me._UserLocked = "0"
            End If

            SetOldDexVals = True
        Catch ex As Exception
            SetOldDexVals = False
        End Try
    End Function

    ''' <summary>
    ''' Serializes all ten fields in a fixed order and returns the Base64 text through DataLine. The
    ''' output holds no line breaks, so KsNetUserDict can store one user per line.
    ''' </summary>
    Public Function ToDataString(ByRef DataLine As String) As Boolean Implements IKsNetUser.ToDataString
        Try
            Dim sb As Text.StringBuilder = New Text.StringBuilder

            sb.AppendLine(cUserIdx & Me._UserIDx.ToString())
            sb.AppendLine(cCompNme & Me._CompName)
            sb.AppendLine(cUserNme & Me._UserName)
            sb.AppendLine(cRealNme & Me._RealName)
            sb.AppendLine(cUserPwd & Me._UserPwd)
            sb.AppendLine(cUserAdm & Me._UserIsAdmin)
            sb.AppendLine(cUserLck & Me._UserLocked)
            sb.AppendLine(cVldFrom & Me._ValidFrom.ToBinary().ToString())
            sb.AppendLine(cVldUpTo & Me._ValidUpto.ToBinary().ToString())
            sb.AppendLine(cUserRgh & Me._Rights)

            DataLine = Convert.ToBase64String(New Text.UTF8Encoding().GetBytes(sb.ToString()))

            ToDataString = True
        Catch ex As Exception
            ToDataString = False
        End Try
    End Function

    ''' <summary>
    ''' Looks for the right as a whole semicolon-delimited token. "Read" is wrapped to ";Read;", so
    ''' it matches ";Read;Write;" but not ";ReadAll;". RightName must not be Nothing, because no
    ''' exception is caught here.
    ''' </summary>
    Public Function UserHasRight(ByVal RightName As String) As Boolean Implements IKsNetUser.UserHasRight
        If Not RightName.StartsWith(";") Then RightName = ";" & RightName
        If Not RightName.EndsWith(";") Then RightName = RightName & ";"

        If Me._Rights.IndexOf(RightName) > -1 Then Return True
        ' A ";All;" entry grants every right.
        Return (Me._Rights.IndexOf(";All;") > -1)
    End Function

    Public ReadOnly Property UserIDX As Integer Implements IKsNetUser.UserIDX
        Get
            Return Me._UserIDx
        End Get
    End Property

    Public ReadOnly Property UserIsAdm As Boolean Implements IKsNetUser.UserIsAdm
        Get
            Return Me._UserIsAdmin.Equals("1")
        End Get
    End Property

    Public ReadOnly Property UserLocked As Boolean Implements IKsNetUser.UserLocked
        Get
            Return Me._UserLocked.Equals("1")
        End Get
    End Property

    Public ReadOnly Property UserName As String Implements IKsNetUser.UserName
        Get
            Return Me._UserName
        End Get
    End Property

    Public ReadOnly Property UserPwd As String Implements IKsNetUser.UserPwd
        Get
            Return Me._UserPwd
        End Get
    End Property

    ''' <summary>
    ''' Both bounds are inclusive and are compared against the local Now.
    ''' </summary>
    Public Function UserValidNow() As Boolean Implements IKsNetUser.UserValidNow
        Return (DateTime.Compare(Now, Me._ValidFrom) >= 0) And (DateTime.Compare(Now, Me._ValidUpto) <= 0)
    End Function

End Class
