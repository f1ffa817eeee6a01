' Holds one user record (ID, name, call name, password, operator and lock flags, and rights) and
' moves it between processes as a Base64 string of UTF-16 "Key: value" lines. ToTransferString
' writes the record and FromTransferString reads it back, matching keys without regard to case, so
' fields missing from the input keep their current values. The password is written only when
' NextTransfStringWithPwd was set just before, and that flag clears itself after one call.
' Operator rights live in one semicolon-separated string that HasRight, AddRight and RemoveRight
' search and edit, and subclasses can encode extra data through the two overridable
' additional-data hooks.
Imports System
Imports System.IO
Imports System.Text
Imports ObleZa.Common.Server.DEX


Namespace DEX
<Serializable()> _
Public Class KsDexUser
    Implements IKsDexUser
    Implements IKsDexUserAdmin
    Implements IKsDexCommDataInterf

    ''' <summary>
    ''' Both transfer methods use this UTF-16 encoding, so writer and reader must agree on it.
    ''' </summary>
    Private _UniEnc As System.Text.Encoding = New System.Text.UnicodeEncoding
    Private _UserID As String = String.Empty
    Private _UserName As String = String.Empty
    Private _UserCall As String = String.Empty
    Private _Pwd As String = String.Empty
    ''' <summary>
    ''' Flags are stored as the strings "1" and "0" and go into the transfer text unchanged; any
    ''' other value read back counts as False.
    ''' </summary>
    Private _IsOp As String = "0"
    Private _IsLocked As String = "0"

    ''' <summary>
    ''' One-shot switch: NextTransfStringWithPwd sets it, and the next ToTransferString uses it and
    ''' resets it.
    ''' </summary>
    Private _InternalFlagWithPWD As Boolean = False

    ''' <summary>
    ''' Rights have the form ";a;b", with each entry preceded by a semicolon as AddRight builds
    ''' them; in this class _UsrRights is only read and written by the transfer methods.
    ''' </summary>
    Protected _OpRights As String = String.Empty
    Protected _UsrRights As String = String.Empty
    Protected _AddUserData As String
    Protected _DexDataType As String = "ddt_user"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property UserCallName() As String
        Get
            Return _UserCall
        End Get
        Set(ByVal value As String)
            ' Concatenating with an empty string turns Nothing into an empty string; unlike UserID
            ' and UserName, the value is not trimmed.
            _UserCall = String.Empty & value
        End Set
    End Property

    Public Function MyClone() As KsDexUser
        Try
            ' MemberwiseClone makes a shallow copy: field values, including the pending password
            ' flag, are copied, and the encoding object is shared.
            Return DirectCast(Me.MemberwiseClone(), KsDexUser)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public ReadOnly Property DexDataType() As String Implements IKsDexCommDataInterf.DexDataType
        Get
            Return _DexDataType
        End Get
    End Property

    Public Function FromTransferString(ByVal Data As String) As Boolean Implements IKsDexCommDataInterf.FromTransferString
        Try
            FromTransferString = True
            ' Reverses ToTransferString by turning Base64 into bytes and reading UTF-16 text line
            ' by line; invalid Base64 or a Nothing argument throws, and the function returns
            ' False.
            Dim sr As New IO.StreamReader(New MemoryStream(Convert.FromBase64String(Data)), _UniEnc)
            Dim temp As String = Nothing
            Dim pos As Integer = -1
            Dim key As String = String.Empty
            Dim val As String = String.Empty
            Do
                pos = -1
                temp = sr.ReadLine
                ' Empty lines and lines without a colon are skipped; the loop ends when ReadLine
                ' returns Nothing at the end of the stream.
                If (String.Empty & temp).Length > 0 Then
                    pos = temp.IndexOf(":")
                    If pos > -1 Then
                        key = temp.Substring(0, pos).Trim
                        ' Splits at the first colon only, so "AddUserData: a:b" gives key
                        ' "AddUserData" and value "a:b"; trimming drops the space that
                        ' ToTransferString puts after the colon.
                        val = temp.Substring(pos + 1, temp.Length - (pos + 1)).Trim
                        ' Keys are compared without regard to case, unknown keys are ignored, and
                        ' a key that appears twice keeps its last value.
                        Select Case key.ToLower
                            Case "UserID".ToLower
                                _UserID = val
                            Case "UserName".ToLower
                                _UserName = val
                            Case "UserCall".ToLower
                                _UserCall = val
                            Case "Pwd".ToLower
                                _Pwd = val
                            Case "IsOp".ToLower
                                _IsOp = val
                            Case "IsLocked".ToLower
                                _IsLocked = val
                            Case "OpRights".ToLower
                                _OpRights = val
                            Case "UserRights".ToLower
                                _UsrRights = val
                            Case "AddUserData".ToLower
                                _AddUserData = val
                                ' Lets a subclass decode its own fields from the raw additional
                                ' data once that data is stored.
                                Me.FromAdditionalDataString(_AddUserData)
                        End Select
                    End If
                End If
            Loop While Not temp Is Nothing
            FromTransferString = True
        Catch ex As Exception
            FromTransferString = False
        End Try
    End Function

    Public Function ToTransferString() As String Implements IKsDexCommDataInterf.ToTransferString
        Try
            Dim lRet As New StringBuilder()
            ' Each field becomes one line; UserID "u1" yields "UserID: u1", which
            ' FromTransferString reads back as key UserID and value u1.
            lRet.AppendLine("UserID: " & _UserID)
            lRet.AppendLine("UserName: " & _UserName)
            lRet.AppendLine("UserCall: " & _UserCall)
            If _InternalFlagWithPWD Then
                lRet.AppendLine("Pwd: " & _Pwd)
                ' Resetting here limits the password to this one output, and later calls leave out
                ' the Pwd line until the flag is set again.
                _InternalFlagWithPWD = False
            End If
            lRet.AppendLine("IsOp: " & _IsOp)
            lRet.AppendLine("IsLocked: " & _IsLocked)
            lRet.AppendLine("OpRights: " & _OpRights)
            lRet.AppendLine("UserRights: " & _UsrRights)
            lRet.AppendLine("AddUserData: " & Me.ToAdditionalDataString)
            ' On any exception the caller gets an empty string instead of a Base64 value.
            Return Convert.ToBase64String(_UniEnc.GetBytes(lRet.ToString))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function HasRight(ByVal Right As String) As Boolean Implements IKsDexUser.HasRight
        Try
            ' The appended semicolon lets the last entry match: with ";a;b", HasRight("b") finds
            ' ";b;" in ";a;b;", while HasRight("a") against ";ab" finds no ";a;" and returns
            ' False.
            Return (_OpRights & ";").IndexOf(";" & Right & ";") > -1
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public ReadOnly Property IsOp() As Boolean Implements IKsDexUser.IsOp
        Get
            Return _IsOp.Equals("1")
        End Get
    End Property

    Private ReadOnly Property IKsDexUser_UserID() As String Implements IKsDexUser.UserID
        Get
            Return _UserID
        End Get
    End Property

    Private ReadOnly Property IKsDexUser_UserName() As String Implements IKsDexUser.UserName
        Get
            Return _UserName
        End Get
    End Property

    Public ReadOnly Property UserPwd() As String Implements IKsDexUser.UserPwd
        Get
            Return _Pwd
        End Get
    End Property

    Public ReadOnly Property IsLocked() As Boolean Implements IKsDexUser.IsLocked
        Get
            Return _IsLocked.Equals("1")
        End Get
    End Property

    Public Function MyClone2() As IKsDexUser Implements IKsDexUser.MyClone
        Return MyClone()
    End Function

    ''' <summary>
    ''' Must be set right before the ToTransferString call that should include the password.
    ''' </summary>
    Public WriteOnly Property NextTransfStringWithPwd() As Boolean Implements IKsDexUser.NextTransfStrWithPwd
        Set(ByVal value As Boolean)
            _InternalFlagWithPWD = value
        End Set
    End Property

    Public Function AddRight(ByVal Right As String) As Boolean Implements IKsDexUserAdmin.AddRight
        Try
            ' A right with a semicolon after its first character is rejected, because it would
            ' split into several entries.
            If Right.IndexOf(";") > 0 Then Return False
            ' Adding a right that already exists changes nothing and still returns True; on an
            ' empty list, AddRight("x") leaves ";x".
            If Not HasRight(Right) Then _OpRights &= (";" & Right)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property IsOperator() As Boolean Implements IKsDexUserAdmin.IsOperator
        Get
            Return _IsOp.Equals("1")
        End Get
        Set(ByVal value As Boolean)
            If value Then _IsOp = "1" Else _IsOp = "0"
        End Set
    End Property

    Private Property IKsDexUserAdmin_IsLocked() As Boolean Implements IKsDexUserAdmin.IsLocked
        Get
            Return _IsLocked.Equals("1")
        End Get
        Set(ByVal value As Boolean)
            If value Then _IsLocked = "1" Else _IsLocked = "0"
        End Set
    End Property

    Public Function MyClone1() As IKsDexUserAdmin Implements IKsDexUserAdmin.MyClone
        Return Me.MyClone
    End Function

    Public Property UserID() As String Implements IKsDexUserAdmin.UserID
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = (String.Empty & value).Trim
        End Set
    End Property

    Public Property UserName() As String Implements IKsDexUserAdmin.UserName
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = (String.Empty & value).Trim
        End Set
    End Property
    Private Property IKsDexUserAdmin_UserPwd() As String Implements IKsDexUserAdmin.UserPwd
        Get
            Return _Pwd
        End Get
        Set(ByVal value As String)
            _Pwd = String.Empty & value
        End Set
    End Property

    Public Function RemoveRight(ByVal Right As String) As Boolean Implements IKsDexUserAdmin.RemoveRight
        Try
            If Right.IndexOf(";") > 0 Then Return False
            ' Finds the entry together with its leading semicolon; a right that is not there
            ' counts as removed and returns True.
            Dim from As Integer = (_OpRights & ";").IndexOf(";" & Right & ";")
            If from < 0 Then Return True

            ' The entry ends at the next semicolon, or at the end of the string for the last
            ' entry.
            Dim till As Integer = _OpRights.IndexOf(";", from + 1)
            If till < 0 Then till = _OpRights.Length

            Dim pre As String = _OpRights.Substring(0, from)
            Dim pst As String = _OpRights.Substring(till, _OpRights.Length - till)
            ' Example: in ";a;b", removing "a" gives from 0 and till 2, leaving ";b"; removing "b"
            ' gives from 2 and till 4, leaving ";a".
            _OpRights = pre & pst
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property RightList() As String Implements IKsDexUserAdmin.RightList
        Get
            Return _OpRights
        End Get
        Set(ByVal value As String)
            ' Replaces the whole list, so callers must supply the ";a;b" form for HasRight and
            ' RemoveRight to find entries.
            _OpRights = (String.Empty & value).Trim
        End Set
    End Property

    Public Property AdditionalData() As String Implements IKsDexUserAdmin.AdditionalData
        Get
            Return _AddUserData
        End Get
        Set(ByVal value As String)
            _AddUserData = String.Empty & value
        End Set
    End Property

    ''' <summary>
    ''' The default hooks pass the stored additional data through unchanged and accept any input;
    ''' subclasses override them to encode and decode their own fields.
    ''' </summary>
    Protected Overridable Function ToAdditionalDataString() As String
        Return _AddUserData
    End Function

    Protected Overridable Function FromAdditionalDataString(ByVal AddData As String) As Boolean
        Return True
    End Function

End Class
End Namespace
