Namespace TCP.HTTP

  ''' <summary>
  ''' Definiert ein einzelnes Http-Übergabeparameter.
  ''' </summary>
  Public Class KsHttpParameter

    Private _Name As String = String.Empty
    Private _Value As String = String.Empty


    ''' <summary>
    ''' Initialisiert das Objekt ohne Parameterdaten. 
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Initialisiert das Objekt mit einem Parameterdaten. 
    ''' </summary>
    ''' <param name="xNme">Der (Roh-) Parametername</param>
    ''' <param name="xVal">Der (Roh-) Parameterwert</param>
    Public Sub New(xNme As String, xVal As String)
      Me.Name = xNme : Me.Value = xVal
    End Sub


    ''' <summary>
    ''' Der Bezeichner (Kopfzeilenname) des Parameters
    ''' </summary>
    Public Property Name() As String
      Set(ByVal value As String)
        ' The setters trim and turn Nothing into an empty string, so Name and Value never return
        ' Nothing.
        _Name = (String.Empty & value).Trim()
      End Set
      Get
        Return _Name
      End Get
    End Property 'Name
    ''' <summary>
    ''' Der (Roh-) Wert des Parameters
    ''' </summary>
    Public Property Value() As String
      Set(ByVal value As String)
        _Value = (String.Empty & value).Trim()
      End Set
      Get
        Return _Value
      End Get
    End Property 'Value


    ''' <summary>
    ''' Übernimmt die Parameterdaten aus einem Übergabestring.
    ''' </summary>
    ''' <param name="Data">Der Übergabestring.</param>
    ''' <param name="IsBase64">True==Data ist mit Base64 codiert.</param>
    ''' <returns>True==Ok, False==Fail</returns>
    ''' <remarks>Der String wird gemäß HTTP-Standard de-escaped.</remarks>
    Public Function FromParamString(Data As String, IsBase64 As Boolean) As Boolean

      Dim P1 As Integer, _Ok As Boolean, L$, V$

      Try
        _Ok = True

        If String.IsNullOrEmpty(Data) Then _Ok = False : Exit Try
        ' Base64 input is decoded as UTF-8 before the split, and invalid Base64 throws, which
        ' returns False.
        If IsBase64 Then Data = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
        L = String.Empty : V = String.Empty

        ' Without '=', IndexOf yields -1 and Substring throws, so such input returns False. The
        ' split is at the first '=', so the value may contain further '=' characters.
        P1 = Data.IndexOf("=")
        ' UrlDecode turns '+' into a space and resolves %XX sequences, so "a+b=c%26d" yields Name
        ' "a b" and Value "c&d".
        L = Web.HttpUtility.UrlDecode(Data.Substring(0, P1).Trim())
        V = Web.HttpUtility.UrlDecode(Data.Substring(P1 + 1).TrimStart())


        ' Both properties trim again on assignment, so trailing spaces of the decoded value are
        ' dropped too.
        Value = V : Name = L

      Catch ExGlob As Exception
        _Ok = False
      End Try


      Return _Ok
    End Function
    ''' <summary>
    ''' Übernimmt die Parameterdaten aus einem HTTP-Kopfzeilenstring.
    ''' </summary>
    ''' <param name="Data">Der Kopfzeilenstring.</param>
    ''' <returns>True==Ok, False==Fail</returns>
    Public Function FromHaederString(Data As String) As Boolean

      Dim P1 As Integer, _Ok As Boolean, L$, V$

      Try
        _Ok = True

        If String.IsNullOrEmpty(Data) Then _Ok = False : Exit Try
        L = String.Empty : V = String.Empty

        ' P1 < 1 rejects lines without ':' and lines with an empty name. The split is at the first
        ' ':', so "Host: srv:8080" yields Name "Host" and Value "srv:8080". No decoding is
        ' applied.
        P1 = Data.IndexOf(":") : If (P1 < 1) Then _Ok = False : Exit Try
        L = Data.Substring(0, P1)
        V = Data.Substring(P1 + 1).TrimStart(" "c)

        Value = V : Name = L

      Catch ExGlob As Exception
        _Ok = False
      End Try


      Return _Ok
    End Function


    ''' <summary>
    ''' Gibt die Objektdaten als korrekten HTTP-Übergabeparameterstring zurück. <br/>
    ''' Dabei wird der Basisstring escaped zurückgegeben und kann als Übergabewert für POST-Parameter eingesetzt werden. <br/>
    ''' </summary>
    Public Function ToParamString() As String
      ' The literal passed ByRef lands in a temporary, so the status is lost and an empty string
      ' is the only sign of failure.
      Return ToParamString(False)
    End Function
    ''' <summary>
    ''' Gibt die Objektdaten als korrekten HTTP-Übergabeparameterstring zurück. <br/>
    ''' Dabei wird der Basisstring escaped zurückgegeben und kann als Übergabewert für POST-Parameter eingesetzt werden. <br/>
    ''' </summary>
    Public Function ToParamString(ByRef IsOk As Boolean) As String
      Try
        Dim Result$ = String.Empty

        IsOk = True
        ' A parameter with an empty name or value is never serialized, and IsOk False signals
        ' this.
        If (String.IsNullOrEmpty(Name) Or String.IsNullOrEmpty(Value)) Then IsOk = False : Return String.Empty

        ' UrlEncode writes spaces as '+', so Name "a b" and Value "c&d" give "a+b=c%26d", which
        ' FromParamString reads back.
        Result = Web.HttpUtility.UrlEncode(Name) & "=" & Web.HttpUtility.UrlEncode(Value)
        Return Result

      Catch ExGlob As Exception
        IsOk = False : Return String.Empty
      End Try
    End Function
    ''' <summary>
    ''' Gibt die Objektdaten als korrekten HTTP-Headerstring zurück. <br/>
    ''' Dabei wird der Basisstring ohne Escaping zurückgegeben und kann mit als HTTP-Kopfzeile verwendet werden.
    ''' </summary>
    Public Function ToHeaderString() As String
      Return ToHeaderString(False)
    End Function
    ''' <summary>
    ''' Gibt die Objektdaten als korrekten HTTP-Headerstring zurück. <br/>
    ''' Dabei wird der Basisstring ohne Escaping zurückgegeben und kann mit als HTTP-Kopfzeile verwendet werden.
    ''' </summary>
    Public Function ToHeaderString(ByRef IsOk As Boolean) As String
      Try
        Dim Result$ = String.Empty

        IsOk = True
        If (String.IsNullOrEmpty(Name) Or String.IsNullOrEmpty(Value)) Then IsOk = False : Return String.Empty

        ' No space follows the colon and nothing is escaped. FromHaederString trims leading spaces
        ' of the value, so both "Name:Value" and "Name: Value" read back the same.
        Result = Name & ":" & Value
        Return Result

      Catch ExGlob As Exception
        IsOk = False : Return String.Empty
      End Try
    End Function

  End Class 'KsHttpParameter

End Namespace
