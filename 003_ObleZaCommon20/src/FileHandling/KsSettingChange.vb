Namespace FileHandling

  Public Class KsSettingChange
    Private cHdrChge As String = "<C>"
    Private _CI As New Globalization.CultureInfo("de-DE")
    Private _ChgeDte As DateTime = Now
    Private _Vers As New Version
    Private _User As String = String.Empty
    Private _Comment As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal Usr As String)
      User = Usr
    End Sub
    Public Sub New(ByVal Usr As String, ByVal Vers As Version)
      User = Usr : Me.Vers = Vers
    End Sub

    Public Sub New(ByVal Usr As String, ByVal Cmmnt As String)
      User = Usr : Comment = Cmmnt
    End Sub

    Public Sub New(ByVal Usr As String, ByVal Vers As String, ByVal Cmmnt As String)
      User = Usr : Comment = Cmmnt : Me.Vers = New Version(Vers)
    End Sub

#Region "----- Properties -----"

    ''' <summary>
    ''' Gets or sets the date and time of the change
    ''' </summary>
    Public Property ChangeDate() As DateTime
      Get
        Return Me._ChgeDte
      End Get
      Set(ByVal value As DateTime)
        Me._ChgeDte = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the file version of the change
    ''' </summary>
    Public Property Vers() As Version
      Get
        Return Me._Vers
      End Get
      Set(ByVal value As Version)
        Me._Vers = value
        If Me._Vers Is Nothing Then Me._Vers = New Version
      End Set
    End Property
    ''' <summary>
    ''' Gets or sets the User who makes the change
    ''' </summary>
    Public Property User() As String
      Get
        Return Me._User
      End Get
      Set(ByVal value As String)
        value = (String.Empty & value).Trim
        If value.Length > 30 Then
          Me._User = value.Substring(0, 24) & " <...>"
        Else
          Me._User = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the change Comment
    ''' </summary>
    Public Property Comment() As String
      Get
        Return Me._Comment
      End Get
      Set(ByVal value As String)
        value = (String.Empty & value).Trim
        If value.Length > 50 Then
          Me._Comment = value.Substring(0, 44) & " <...>"
        Else
          Me._Comment = value
        End If
      End Set
    End Property

#End Region

#Region "----- Functions -----"

    ''' <summary>
    ''' Returns this instance properties as "Change-String"
    ''' </summary>
    ''' <param name="Pwd">Holds the password</param>
    Public Function ToDataString(ByVal Pwd As String) As String
      Try
        Dim tmlnData As String = Me.ChangeDate.ToString("dd/MM/yyyy HH:mm:ss\ ", Me._CI) & Me._Vers.ToString.PadRight(10) & Me._User.PadRight(30) & " - " & Me.Comment
        If Not String.IsNullOrEmpty(Pwd) Then
          Return Me.cHdrChge & "    " & Security.KsCryption.CryptData(tmlnData, Pwd, True, True)
        Else
          Return Me.cHdrChge & "    " & tmlnData
        End If
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    ''' <summary>
    ''' Fills this instance with the data hold in the "Change-String"
    ''' </summary>
    ''' <param name="DataLine">Holds the data line to parse</param>
    ''' <param name="Pwd">Holds the password (or empty if the data is not encrypted)</param>
    Public Function FromDataString(ByVal DataLine As String, ByVal Pwd As String) As Boolean
      Try
        Dim tmlnData As String = String.Empty

        If Not DataLine.StartsWith(Me.cHdrChge) Then Return False

        tmlnData = DataLine.Substring(Me.cHdrChge.Length).Trim
        If Not String.IsNullOrEmpty(Pwd) Then tmlnData = Security.KsCryption.CryptData(tmlnData, True, Pwd, False)
        Me._ChgeDte = DateTime.ParseExact(tmlnData.Substring(0, 19), "dd/MM/yyyy HH:mm:ss", Me._CI)
        Me._Vers = Me.ParseVers(tmlnData.Substring(20, 10))
        Me.User = tmlnData.Substring(30, 30)
        Me.Comment = If(tmlnData.Length > 63, tmlnData.Substring(63), String.Empty)

        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Returns the version data hold by the string data
    ''' </summary>
    ''' <param name="Data">Holds the version data as string</param>
    ''' <returns>The version data ord default version on error</returns>
    Private Function ParseVers(ByVal Data As String) As Version
      Try
        Dim DatTmp = Data.Trim.Split(".".ToCharArray)
        Dim VersParts(3) As Integer
        For z As Integer = 1 To DatTmp.GetUpperBound(0) + 1
          If z < 5 Then VersParts(z - 1) = Integer.Parse(DatTmp(z - 1))
        Next
        Return New Version(VersParts(0), VersParts(1), VersParts(2), VersParts(3))
      Catch ex As Exception
        Return New Version
      End Try
    End Function

#End Region

  End Class

End Namespace
