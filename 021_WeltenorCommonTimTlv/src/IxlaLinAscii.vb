Option Explicit On
Option Strict On

Imports System.Math
Imports System.Array
Imports System.Convert
''' <summary>
''' Represents the Ascii tags type (tags marged as ascii in TIM Spec)
''' </summary>
''' <remarks></remarks>
''' <history>
''' 03.08.2008 Created. For generic usage or derived class
'''                        of QuavitoTimBaseObject which represents
'''                        a certain tag value (e.g. tag CD = A1A21 ->
'''                        CrewDriverNumber
''' </history>
<Serializable()> _
Public Class IxlaLinAscii
    Inherits QuavitoTimBaseObject

    ''' <summary>
    ''' Allowed Character list (lowercase only), 1st char is substituted by "#" if char is not allowed
    ''' </summary>
    ''' <remarks></remarks>
    Private Const CAllowedChar As String = "#0123456789abcdefghijklmnopqrstuvwxyz"

    ''' <summary>
    ''' Creates an empty instance
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">TIM-Tag</param>
    ''' <param name="Value">TIM Tag Value</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Integer, ByVal Value As String)
        MyBase.New()
        ' CByte throws OverflowException for a Tag outside 0..255. Nothing catches it here, so the
        ' constructor fails.
        Me.TimTag = CByte(Tag)
        ' Goes through the AsciiVal setter, so Nothing becomes empty and text is cut to 127
        ' characters.
        Me.AsciiVal = Value
    End Sub
    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">TIM-Tag</param>
    ''' <param name="Value">TIM Tag Value</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As TimTags, ByVal Value As String)
        MyBase.New()
        Me.TimTag = CByte(Tag)
        Me.AsciiVal = Value
    End Sub
    ''' <summary>
    ''' Creates an instance filled with values
    ''' </summary>
    ''' <param name="Tag">TIM-Tag</param>
    ''' <param name="Value">TIM Tag Value</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tag As Byte, ByVal Value As String)
        MyBase.New()
        Me.TimTag = Tag
        Me.AsciiVal = Value
    End Sub

    ''' <summary>
    ''' Gets or sets the ASCII string of the represented tag value
    ''' </summary>
    ''' <value>String between spaces and 127 ASCII chars, others are removed</value>
    ''' <returns>Content of the TIM tag value as ASCII string</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Property AsciiVal() As String
        Get
            _LastExcept = Nothing
            Try
                ' Decodes only the first TimLen bytes. ASCIIEncoding turns any byte above 127 into
                ' "?".
                Return New System.Text.ASCIIEncoding().GetString(MyBase.TimValue, 0, CInt(MyBase.TimLen))
            Catch ex As Exception
                MyBase._LastExcept = ex
                Return String.Empty
            End Try
        End Get
        Set(ByVal Value As String)
            Me._LastExcept = Nothing
            Try
                ' Concatenating with "" turns Nothing into an empty string, so Length cannot fail.
                Value = "" & Value
                ' ASCII gives one byte per character, so 127 characters stay well inside the
                ' 256-byte value buffer and the one-byte length.
                If Value.Length > 127 Then
                    Value = Value.Substring(0, 127)
                End If
                ' ASCIIEncoding writes "?" for each character outside ASCII, so the byte count
                ' always equals the character count.
                Me.TimValue = New System.Text.ASCIIEncoding().GetBytes(Value)
            Catch ex As Exception
                MyBase._LastExcept = ex
                ' On any failure the stored value is emptied, and TimLen becomes 0.
                Me.TimValue = New Byte() {}
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the Ascii-Value which is substituted (e.g. representation in XSL-Reports)
    ''' </summary>
    ''' <value>incl. is allowed (characters in CAllowedChar will be taken over, 
    ''' others will be replaced by "#"</value>
    ''' <param name="Length">Length of the substituted string</param>
    ''' <returns>new substituted string</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 03.08.2008 Created
    ''' </history>
    Public Function SubstitutedString(ByVal Length As Integer) As String
        _LastExcept = Nothing
        SubstitutedString = String.Empty
        Try

            ' Length is clamped to 1..127. The cut below can never run past the 127 characters
            ' produced by PadRight.
            If Length < 1 Then
                Length = 1
            ElseIf Length > 127 Then
                Length = 127
            End If

            ' PadRight(127) makes Substring safe for short values. The padding spaces are dropped
            ' by the loop, so the result can be shorter than Length.
            Dim s As String = Me.AsciiVal.PadRight(127).Substring(0, Length)
            Dim sRet As String = String.Empty
            Dim i As Integer
            For i = 0 To s.Length - 1
                ' Only digits, lowercase letters and "#" are kept as they are. The comparison is
                ' exact, so uppercase letters are not matched.
                If CAllowedChar.IndexOf(s.Substring(i, 1)) > -1 Then
                    sRet += s.Substring(i, 1)
                ElseIf Asc(s.Substring(i, 1)) > 32 And Asc(s.Substring(i, 1)) < 128 Then
                    sRet += "#"
                End If
            Next 'i
            ' The result never exceeds 16 characters, whatever Length asks for.
            If sRet.Length > 16 Then
                sRet = sRet.Substring(0, 16)
            End If
            SubstitutedString = sRet
        Catch ex As Exception
            _LastExcept = ex
        End Try
    End Function

End Class
