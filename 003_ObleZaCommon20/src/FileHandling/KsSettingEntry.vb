Imports ObleZa.Common20.Security

Namespace FileHandling

  Public Class KsSettingEntry
    Private _CI As New Globalization.CultureInfo("de-DE", True)
    Private _DataType As String = String.Empty
    Private _DataValue As String = String.Empty
    Private _DataName As String = String.Empty
    Private _PreCmnds As String = String.Empty
    Private _pstCmnds As String = String.Empty
    Private _NameLength As Integer = 25
    Private _EntryCrypt As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal Name As String, ByVal Value As Object)
      DataName = Name

      Select Case True
        Case TypeOf Value Is Integer : ValInt = CInt(Value)
        Case TypeOf Value Is String : ValStr = CStr(Value)
        Case TypeOf Value Is Boolean : ValBool = CBool(Value)
        Case TypeOf Value Is TimeSpan : ValTime = CType(Value, TimeSpan)
        Case TypeOf Value Is DateTime : ValDateTime = CDate(Value)
        Case TypeOf Value Is Object : ValObj = Value
      End Select
    End Sub

    Public Sub New(ByVal Name As String, ByVal Value As Object, ByVal xCryptEntry As String)
      DataName = Name
      CryptEntry = xCryptEntry

      Select Case True
        Case TypeOf Value Is Integer : ValInt = CInt(Value)
        Case TypeOf Value Is String : ValStr = CStr(Value)
        Case TypeOf Value Is Boolean : ValBool = CBool(Value)
        Case TypeOf Value Is TimeSpan : ValTime = CType(Value, TimeSpan)
        Case TypeOf Value Is DateTime : ValDateTime = CDate(Value)
        Case TypeOf Value Is Object : ValObj = Value
      End Select
    End Sub

#Region "----- Properties -----"

    ''' <summary>Datentyp</summary>
    ''' <remarks>
    ''' I=Integer, 
    ''' S=String, 
    ''' B=Boolean, 
    ''' T=Uhrzeit, 
    ''' D=Datum, 
    ''' Z=Datum/Zeit,
    ''' O=Binary < gespeichertes .NET-Objekt>
    ''' </remarks>
    Public ReadOnly Property DataType() As String
      Get
        Return Me._DataType
      End Get
    End Property

    ''' <summary>Datenname</summary>
    Public Property DataName() As String
      Get
        Return Me._DataName
      End Get
      Set(ByVal value As String)
        Me._DataName = (String.Empty & value).Trim
        If Me._DataName.Length > Me._NameLength Then
          Me._DataName = Me._DataName.Substring(0, Me._NameLength)
        End If
      End Set
    End Property

    ''' <summary>Kommentar nach Wert</summary>
    Public Property CommentPost() As String
      Get
        Return Me._pstCmnds
      End Get
      Set(ByVal value As String)
        Me._pstCmnds = (String.Empty & value).Trim
        Me._pstCmnds = Me._pstCmnds.Replace(vbCrLf, "")
      End Set
    End Property

    ''' <summary>Kommentar vor Wert</summary>
    Public Property CommentPre() As String
      Get
        Return Me._PreCmnds
      End Get
      Set(ByVal value As String)
        Me._PreCmnds = (String.Empty & value).Trim
      End Set
    End Property

    ''' <summary>Checks data type for Ganzzahl, else 0 returned</summary>
    Public Property ValInt() As Integer
      Get
        If Me._DataType.Equals("I") Then
          Return Integer.Parse(Me._DataValue)
        Else
          Return 0
        End If
      End Get
      Set(ByVal value As Integer)
        Me._DataValue = value.ToString
        Me._DataType = "I"
      End Set
    End Property

    ''' <summary>Checks data type for String, else String.Empty returned</summary>
    Public Property ValStr() As String
      Get
        If Me._DataType.Equals("S") Then
          Return Me._DataValue
        Else
          Return String.Empty
        End If
      End Get
      Set(ByVal value As String)
        Me._DataValue = String.Empty & value
        Me._DataType = "S"
      End Set
    End Property

    ''' <summary>Checks data type for Boolean, else False returned</summary>
    Public Property ValBool() As Boolean
      Get
        Return (Me._DataType.Equals("B") AndAlso Me._DataValue.Equals("1"))
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Me._DataValue = "1"
        Else
          Me._DataValue = "0"
        End If
        Me._DataType = "B"
      End Set
    End Property

    ''' <summary>Checks data type for TimeSpan, else "#12:00:00 AM" returned</summary>
    Public Property ValTime() As TimeSpan
      Get
        If Me._DataType.Equals("T") Then
          Return TimeSpan.Parse(Me._DataValue)
        Else
          Return New DateTime().TimeOfDay
        End If
      End Get
      Set(ByVal value As TimeSpan)
        Me._DataValue = value.ToString
        Me._DataType = "T"
      End Set
    End Property

    ''' <summary>Checks data type for Date, else "#01/01/0001" returned</summary>
    Public Property ValDate() As DateTime
      Get
        If Me._DataType.Equals("D") Then
          Return DateTime.ParseExact(Me._DataValue, "dd/MM/yyyy", Me._CI).Date
        Else
          Return New DateTime().Date
        End If
      End Get
      Set(ByVal value As DateTime)
        Me._DataValue = value.ToString("dd/MM/yyyy", Me._CI)
        Me._DataType = "D"
      End Set
    End Property

    ''' <summary>Checks data type for DateTime, else "#01/01/0001 00:00:00#" returned</summary>
    Public Property ValDateTime() As DateTime
      Get
        If Me._DataType.Equals("Z") Then
          Return DateTime.ParseExact(Me._DataValue, "dd/MM/yyyy HH:mm:ss", Me._CI)
        Else
          Return New DateTime()
        End If
      End Get
      Set(ByVal value As DateTime)
        Me._DataValue = value.ToString("dd/MM/yyyy HH:mm:ss", Me._CI)
        Me._DataType = "Z"
      End Set
    End Property

    ''' <summary>Checks data type for binary serialized .NET object, else Nothing returned</summary>
    Public Property ValObj() As Object
      Get
        If Me._DataType.Equals("O") Then
          Return Me.DeSerObj(Me._DataValue)
        Else
          Return Nothing
        End If
      End Get
      Set(ByVal value As Object)
        Me._DataValue = Me.SerObj(value)
        Me._DataType = "O"
      End Set
    End Property

    ''' <summary>Check entry or line is encrypted.</summary>
    Public Property CryptEntry() As String
      Get
        Return Me._EntryCrypt
      End Get
      Set(ByVal value As String)
        Me._EntryCrypt = String.Empty & value
      End Set
    End Property

#End Region

#Region "----- Functions -----"

    ''' <summary>
    ''' Returns property values as string line
    ''' </summary>
    ''' <param name="Crpt">Holds the password, used for encrypting</param>
    ''' <returns></returns>
    Public Function ToFileLine(ByVal Crpt As String) As String
      Try
        If Not String.IsNullOrEmpty(Crpt) Then CryptEntry = Crpt

        Dim cmnts As String = String.Empty
        If Not String.IsNullOrEmpty(CommentPre) Then
          Dim StrReader As New System.IO.StringReader(CommentPre)
          Dim line As String = Nothing
          Do
            line = StrReader.ReadLine()
            If Not String.IsNullOrEmpty(line) Then
              cmnts &= "'" & line.Trim & vbCrLf
            End If
          Loop While line IsNot Nothing
        End If
        Dim retLine As String = Me._DataType & " = " & Me._DataName.PadRight(Me._NameLength) & " = " & Me._DataValue
        If Not String.IsNullOrEmpty(Me._pstCmnds) Then
          retLine &= "    '" & Me._pstCmnds
        End If

        retLine = Me.Encrpt(retLine, CryptEntry)
        cmnts &= retLine

        Return cmnts
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    ''' <summary>
    ''' Adds a data line to the ksSettingsFile instance
    ''' </summary>
    ''' <param name="LineData">Holds the setting line in the correct format as read from a file</param>
    ''' <param name="HasError">Shows if an error occurred</param>
    ''' <returns>True, if a setting line was detected; False, if not</returns>
    Public Function AddLine(ByVal LineData As String, ByRef HasError As Boolean) As Boolean
      Return AddLine(LineData, String.Empty, HasError)
    End Function

    ''' <summary>
    ''' Adds a data line to the ksSettingsFile instance
    ''' </summary>
    ''' <param name="LineData">Holds the setting line in the correct format as read from a file</param>
    ''' <param name="CryptEntry">Holds the password for decryption</param>
    ''' <param name="HasError">Shows if an error occurred</param>
    ''' <returns>Returns True, if a setting line was detected; False, if not</returns>
    Public Function AddLine(ByVal LineData As String, ByVal CryptEntry As String, ByRef HasError As Boolean) As Boolean
      Dim result As Boolean
      Try
        HasError = False
        Dim out As String
        Dim StrReader As New System.IO.StringReader(LineData)
        Dim line As String = Nothing
        Do
          line = StrReader.ReadLine()
          If Not String.IsNullOrEmpty(line) Then
            line = line.Trim()

            Select Case True
              Case line.StartsWith("'") : Me._PreCmnds = Me.CommentPre & line.Substring(1) & vbCrLf : result = False
              Case line.StartsWith("C")
                Dim decLine As String = Me.Decrypt(line, CryptEntry)
                If decLine = line Then HasError = True : Return False
                Return Me.AddLine(decLine, CryptEntry, HasError)
              Case "ISBTDZO".Contains(line.Substring(0, 1))
                Dim tmp As String = line.Substring(3)
                Dim iEqu As Integer = tmp.IndexOf("=")
                Dim ipsCm As Integer = tmp.IndexOf("    '", iEqu + 1)
                Me.DataName = tmp.Substring(0, iEqu)

                out = String.Empty
                If ipsCm > 3 Then
                  Try
                    Me.CommentPost = tmp.Substring(ipsCm + 5)
                  Catch ex As Exception
                    Me.CommentPost = String.Empty
                  End Try
                  out = tmp.Substring(iEqu + 1, ipsCm - (iEqu + 1)).Trim
                Else
                  out = tmp.Substring(iEqu + 1).Trim
                End If

                Me._DataType = line.Substring(0, 1)
                Select Case Me._DataType
                  Case "I" : Me.ValInt = Integer.Parse(out)
                  Case "S" : Me.ValStr = out
                  Case "B" : Me.ValBool = out.Equals("1")
                  Case "T" : Me.ValTime = TimeSpan.Parse(out)
                  Case "D" : Me.ValDate = Date.ParseExact(out, "dd/MM/yyyy", Me._CI)
                  Case "Z" : Me.ValDateTime = DateTime.ParseExact(out, "dd/MM/yyyy HH:mm:ss", Me._CI)
                  Case "O" : Me.ValObj = Me.DeSerObj(out)
                End Select
                result = True
            End Select
          End If
        Loop While line IsNot Nothing
      Catch ex As Exception
        HasError = True
        Me._DataType = String.Empty

        result = False
      End Try
      Return result
    End Function

    ''' <summary>
    ''' Serializes an Object
    ''' </summary>
    ''' <param name="Obj">The Object to serialize</param>
    ''' <returns>The serialized Object as Base64 string</returns>
    Private Function SerObj(ByVal Obj As Object) As String
      Try
        Dim bin = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim MemS = New System.IO.MemoryStream
        bin.Serialize(MemS, Obj)

        Return Convert.ToBase64String(MemS.ToArray())
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    ''' <summary>
    ''' De-serializes an Object
    ''' </summary>
    ''' <param name="Data">The serialized Object to deserialize as Base64 string</param>
    ''' <returns>The Object or Nothing if an error occurred</returns>
    Private Function DeSerObj(ByVal Data As String) As Object
      Try
        If String.IsNullOrEmpty(Data) Then Return Nothing
        Dim bin = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim MemS = New System.IO.MemoryStream(Convert.FromBase64String(Data))
        MemS.Position = 0
        Return bin.Deserialize(MemS)
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>Encrypts a setting line</summary>
    ''' <param name="Line">Holds the setting line to encrypt</param>
    ''' <param name="Pwd">Holds the password for encryption</param>
    ''' <returns>Holds the encrypted line as string, contaiend in Ks... className</returns>
    ''' <remarks>If Pwd is empty, Line will be returned unencrypted!</remarks>
    Private Function Encrpt(ByVal Line As String, ByVal Pwd As String) As String
      Try
        If String.IsNullOrEmpty(Pwd) Then Return Line
        Dim EncLine As String = KsCryption.CryptData(Line, Pwd, True, True)
        CryptEntry = Pwd

        Return "C = " & EncLine
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

    ''' <summary>Decrypts a setting line</summary>
    ''' <param name="Line">Holds the encrypted line to decrypt</param>
    ''' <param name="Pwd">Holds the password for decryption</param>
    ''' <returns>Holds the decrypted line as string, contaiend in Ks... className</returns>
    ''' <remarks>If Pwd is empty, Line will be returned encrypted!</remarks>
    Private Function Decrypt(ByVal Line As String, ByVal Pwd As String) As String
      Try
        If Not Line.StartsWith("C =") Then Return Line
        If String.IsNullOrEmpty(Pwd) Then Return Line
        Dim KeyBa = KsCryption.KsMakeKeyS(Pwd)
        Dim LineBa = System.Convert.FromBase64String(Line.Substring(4))

        Dim DecLine As String = KsCryption.CryptData(Line.Substring(4), True, Pwd, False, False)
        CryptEntry = Pwd

        Return DecLine
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function

#End Region

  End Class

End Namespace
