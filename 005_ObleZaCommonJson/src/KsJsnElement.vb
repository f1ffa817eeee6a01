''' <summary>
''' A named member of a KsJsnObject: "Name": Value. Value holds a KsJsnValue, KsJsnObject or
''' KsJsnArray. Like the other nodes, no exception leaves a method; failures return False.
''' </summary>
Public Class KsJsnElement
    Implements IKsJsnConvert
    Private _Name As String = String.Empty
    Private _Value As IKsJsnConvert = Nothing
    Private _Intent As Integer = 4
    Private _Level As Integer = 0

    Public Sub New()
        ' *** Nothing to do now
    End Sub

    ''' <summary>
    ''' Builds the value from a plain .NET value: Nothing or DBNull give null, a Byte() gives
    ''' base64 text, a Date is written with Format (see KsJsnValue.FromDateTime), and a
    ''' KsJsnValue, KsJsnObject or KsJsnArray is taken as it is.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Value As Object, ByVal Format As String)
        _Name = Name
        If TypeOf Value Is IKsJsnConvert Then
            _Value = DirectCast(Value, IKsJsnConvert)
            Exit Sub
        End If
        Dim V As New KsJsnValue
        If Value Is Nothing OrElse TypeOf Value Is DBNull Then
            V.IsNull = True
        ElseIf TypeOf Value Is String Then
            V.ValStr = DirectCast(Value, String)
        ElseIf TypeOf Value Is Boolean Then
            V.ValBool = CBool(Value)
        ElseIf TypeOf Value Is Byte() Then
            V.ValStr = Convert.ToBase64String(DirectCast(Value, Byte()))
        ElseIf TypeOf Value Is Date Then
            V.FromDateTime(CDate(Value), Format)
        ElseIf TypeOf Value Is Byte Then
            V.ValByte = CByte(Value)
        ElseIf TypeOf Value Is SByte Then
            V.ValSByte = CSByte(Value)
        ElseIf TypeOf Value Is Int16 Then
            V.ValInt16 = CShort(Value)
        ElseIf TypeOf Value Is Int32 Then
            V.ValInt32 = CInt(Value)
        ElseIf TypeOf Value Is Int64 Then
            V.ValInt64 = CLng(Value)
        ElseIf TypeOf Value Is UInt16 Then
            V.ValUInt16 = CUShort(Value)
        ElseIf TypeOf Value Is UInt32 Then
            V.ValUInt32 = CUInt(Value)
        ElseIf TypeOf Value Is UInt64 Then
            V.ValUInt64 = CULng(Value)
        ElseIf TypeOf Value Is Single Then
            V.ValSingle = CSng(Value)
        ElseIf TypeOf Value Is Double Then
            V.ValDouble = CDbl(Value)
        ElseIf TypeOf Value Is Decimal Then
            V.ValDecimal = CDec(Value)
        Else
            V.ValStr = Value.ToString
        End If
        _Value = V
    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Value() As IKsJsnConvert
        Get
            Return _Value
        End Get
        Set(ByVal value As IKsJsnConvert)
            _Value = value
        End Set
    End Property

    ''' <summary>
    ''' Reads "Name": Value. The name must be a quoted string followed by a colon.
    ''' </summary>
    Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
        Try
            _Value = Nothing
            JsnTxt = (String.Empty & JsnTxt).Trim((" ," & vbCrLf & vbTab).ToCharArray())
            If Not JsnTxt.StartsWith("""") Then Return False
            ' *** Ende des Namens: erstes Anfuehrungszeichen ohne Backslash davor
            Dim EndPos As Integer = 1
            While EndPos < JsnTxt.Length AndAlso Not (JsnTxt(EndPos) = """"c AndAlso JsnTxt(EndPos - 1) <> "\"c)
                EndPos += 1
            End While
            If EndPos >= JsnTxt.Length Then Return False
            Dim Rest As String = JsnTxt.Substring(EndPos + 1).TrimStart((" " & vbCrLf & vbTab).ToCharArray())
            If Not Rest.StartsWith(":") Then Return False
            If Not KsJsnStrHlp.ParseCstring(JsnTxt.Substring(0, EndPos + 1), _Name) Then Return False
            Rest = Rest.Substring(1)
            Dim E As IKsJsnConvert = Nothing
            Dim NewPos As Integer = -1
            If Not New KsJsnStrHlp().GetNextElement(Rest, 0, E, NewPos) Then Return False
            If E Is Nothing OrElse TypeOf E Is KsJsnElement Then Return False
            ' *** Nach dem Wert darf nichts mehr folgen
            If NewPos < Rest.Length AndAlso Rest.Substring(NewPos).Trim((" ," & vbCrLf & vbTab).ToCharArray()).Length > 0 Then Return False
            _Value = E
            Return True
        Catch ex As System.Exception
            _Value = Nothing
            Return False
        End Try
    End Function

    Public Function FromJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
        Return False
    End Function

    Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
        Try
            JsnTxt = String.Empty
            If _Value Is Nothing Then Return False
            Dim N As String = String.Empty
            KsJsnStrHlp.ParseVBstring(_Name, N)
            If String.IsNullOrEmpty(N) Then N = """"""
            Dim V As String = String.Empty
            If WithFormat Then
                _Value.Intent = _Intent
                _Value.Level = _Level + 1
            End If
            If Not _Value.ToJson(V, WithFormat) Then Return False
            If WithFormat Then
                JsnTxt = N & ": " & V
            Else
                JsnTxt = N & ":" & V
            End If
            Return True
        Catch ex As System.Exception
            JsnTxt = String.Empty
            Return False
        End Try
    End Function

    Public Function ToJson(ByVal Stream As System.IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
        Try
            Dim JsnTxt As String = String.Empty
            If Not ToJson(JsnTxt, False) Then Return False
            Dim Raw As Byte() = System.Text.Encoding.UTF8.GetBytes(JsnTxt)
            Stream.Write(Raw, 0, Raw.Length)
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    Public Property Intent() As Integer Implements IKsJsnConvert.Intent
        Get
            Return _Intent
        End Get
        Set(ByVal value As Integer)
            If (value < 0) Then value = 0
            _Intent = value
        End Set
    End Property

    Public Property Level As Integer Implements IKsJsnConvert.Level
        Get
            Return _Level
        End Get
        Set(value As Integer)
            If (value < 0) Then value = 0
            _Level = value
        End Set
    End Property

End Class
