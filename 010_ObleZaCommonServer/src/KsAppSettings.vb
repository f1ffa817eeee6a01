Imports System.Collections.Generic
Imports System.Text
Imports System
Imports System.Security
Imports System.Security.Cryptography
Imports ObleZa.Common.Server.Security

 ' <summary>
 '  Klasse, die Standard Einstellungen zur Arbeitsweise des Programms speichert
 ' </summary>
 ' <remarks></remarks>
Public Class KsAppSettings


    ' <summary>
    ' Konstante zur Erkennung der Dateiversion
    ' </summary>
    Protected Const cVERSION As String = "<1.1.0>"

    ' <summary>
    ' Konstante zur Kennzeichnung ob die Einstellungen verschlüsselt sind
    ' </summary>
    Protected Const cCRYPT As String = "<Crypt>"

    ' <summary>
    ' Konstante zur Kennzeichnung ob die Einstellungen unverschlüsselt sind
    ' </summary>
    Protected Const cCRYPTNO As String = "<UnCrypt>"


    ' <summary>
    ' Typen, die von den Einstellungen unterstützt werden
    ' </summary>
    ' <remarks></remarks>
    Public Enum KsSettDataTypes
        Text
        Int32
        [Single]
        [Double]
        [Decimal]
        DateTime
        [Boolean]
        Binary


    End Enum

    ' <summary>
    '   Einzelne Einstellung mit ihren Eigenschaften (Name,Wert) 
    '   serialisiert die Werte, die nicht String,Int,Bool oder Double sind
    '   automatisches Bestimmen des Typs beim Setzen des Wertes
    ' </summary>
    ' <remarks></remarks>
    Public Class KsSettDataItem

        Private Const cCLEARSEP As String = "="
        Private Const cB64SEP As String = "|"


        Private _CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo("de-DE")
        Private _EncU As New System.Text.UnicodeEncoding
        Private _EncA As New System.Text.ASCIIEncoding()


        ' <declarations>
        ' <summary>
        '   Typ der Daten - muss automatisch beim Setzen des Wertes bestimmt werden
        ' </summary>
        ' <remarks></remarks>
        Private _Type As KsSettDataTypes = KsSettDataTypes.Text

        ' <summary>
        '   Daten sind als KLartext oder B64 in einer StreamDatei zu speichern - muss automatisch bei der Namensübergabe bestimmt werden
        ' </summary>
        ' <remarks></remarks>
        Private _ClearData As Boolean = True

        ' <summary>
        '   Name der Daten - sollte nur aus Ziffern, Zahlen oder _ bestehen.
        ' </summary>
        ' <remarks></remarks>
        Private _Name As String = String.Empty

        ' <summary>
        '   object, dessen Typ automatisch bestimmt wird und in einer Variante gespeichert wird.
        ' </summary>
        ' <remarks></remarks>
        Private _Value As Object = Nothing


        ' </declarations>

        ' <constructors>
        Public Sub New()
        End Sub

        Public Sub New(ByVal Name As String, ByVal Val As Object)
            Me.Name = Name
            Me.Value = Val
        End Sub
        ' </constructors>


        ' <properties>


        ' <summary>
        '   Type des gespeicherten Eigenschaftswertes (wird automatisch bestimmt)
        ' </summary>
        ' <value></value>
        ' <returns></returns>
        ' <remarks></remarks>
        Public ReadOnly Property DataType() As KsSettDataTypes
            Get
                Return _Type
            End Get
        End Property


        ' <summary>
        '   interner DataType der DataLine
        ' </summary>
        ' <value></value>
        ' <returns></returns>
        ' <remarks></remarks>
        Friend Property Type() As KsSettDataTypes
            Get
                Return _Type
            End Get
            Set(ByVal value As KsSettDataTypes)
                _Type = value
            End Set
        End Property

        ' <summary>
        '   Kennzeichnung ob die Daten in Klartext in die Date gespeichert werden
        ' </summary>
        ' <value></value>
        ' <returns></returns>
        ' <remarks>Wird automatisch bestimmt</remarks>
        Public Property ClearData() As Boolean
            Get
                Return _ClearData
            End Get
            Set(ByVal value As Boolean)
                _ClearData = value
            End Set
        End Property


        ' <summary>
        '   Name des Eigenschaftswertes (darf nur aus Ziffern, Zahlen oder _ bestehen)
        ' </summary>
        ' <value></value>
        ' <returns></returns>
        ' <remarks>Leerzeichen am Anfang und Ende werden entfernt.</remarks>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)

                _Name = (String.Empty & value).Trim
            End Set
        End Property


        ' Eigentlich werden hier Daten im Klartext und auch als B64 gespeichert.
        ' Dies ist ungünstig für Drittapplikationen, die mit den Einträgen nichts 
        ' anfangen können. Hier wäre es günstiger die Daten beim Speichern (Senden)
        ' an eine Datei B64 zu kodieren.
        ' Leider wird die Datei mit der Praxis immer 1 Zeile und je nach Menge der Daten
        ' nicht mehr handhabbar sein. 
        ' Ist es eine lokale Datei, so kann man diese Art aber nie verstecken.
        ' Deshalb ist B64 hier auch unsinnig. Falls die Datei im Internet liegt, macht die Sendeverschlüsselung mehr
        ' Sinn, als die Art der Speicherung - zeilenorientiert versehen mit alternierenden Klartext- und B64 Datensätzen.


        ' <summary>
        '   enthält  Eigenschaftswert 
        ' </summary>
        ' <value></value>
        ' <returns>Object, der den Wert enthält</returns>
        ' <exception cref="Exception">Datenkonvertierung schlug fehl</exception>
        ' <remarks>Der Typ des Objektes wird automatisch bestimmt.</remarks>
        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal value As Object)

                _Value = value

                Select Case True
                    Case _Value Is Nothing
                        ' Object Serialisierung
                        Type = KsSettDataTypes.Binary

                    Case TypeOf _Value Is Boolean
                        Type = KsSettDataTypes.Boolean

                    Case TypeOf _Value Is DateTime
                        Type = KsSettDataTypes.DateTime

                    Case TypeOf _Value Is Decimal
                        Type = KsSettDataTypes.Decimal

                    Case TypeOf _Value Is Double
                        Type = KsSettDataTypes.Double

                    Case TypeOf _Value Is Int32
                        Type = KsSettDataTypes.Int32

                    Case TypeOf _Value Is [Single]
                        Type = KsSettDataTypes.Single

                    Case TypeOf _Value Is String
                        Type = KsSettDataTypes.Text

                    Case Else
                        ' Object Serialisierung
                        Type = KsSettDataTypes.Binary
                End Select

            End Set
        End Property

        ' </properties>

        ' <Methods>


        ' <summary>
        '  Generiere Zeile mit Daten 
        ' </summary>
        ' <param name="IsOk"> Return ob erfolgreich</param>
        ' <returns>Daten als Zeile oder String.Empty</returns>
        ' <remarks></remarks>
        Friend Function ToDataLine(ByRef IsOk As Boolean) As String

            ToDataLine = String.Empty

            IsOk = False
            Dim sLine As String = String.Empty
            Dim sData As String
            Dim sVal As String
            Try

                sLine = String.Empty


                ' prüfen ob Name ein Trennzeichen oder einen Zeilenumbruch enthält
                If Name.IndexOf(cCLEARSEP) > -1 _
                    Or Name.IndexOf(vbCr) > -1 _
                    Or Name.IndexOf(vbLf) > -1 Then

                    ClearData = False
                End If

                If Type = KsSettDataTypes.Text Then
                    sVal = DirectCast(Value, String)
                    If sVal.IndexOf(cCLEARSEP) > -1 _
                        Or sVal.IndexOf(vbCr) > -1 _
                        Or sVal.IndexOf(vbLf) > -1 Then

                        ClearData = False
                    End If
                End If


                If ClearData Then
                    sData = "C" & Type.ToString("d") & cCLEARSEP & Name & "= "
                    Select Case Type

                        Case KsSettDataTypes.Binary
                            ' Object Serialisierung
                            sData &= SerializeData(Value, IsOk)

                        Case KsSettDataTypes.Boolean
                            If DirectCast(Value, Boolean) Then
                                sData &= "1"
                            Else
                                sData &= "0"
                            End If


                        Case KsSettDataTypes.DateTime
                            sData &= DirectCast(Value, DateTime).ToString(_CI)

                        Case KsSettDataTypes.Decimal
                            sData &= DirectCast(Value, Decimal).ToString(_CI)

                        Case KsSettDataTypes.Double
                            sData &= DirectCast(Value, Double).ToString(_CI)

                        Case KsSettDataTypes.Int32
                            sData &= DirectCast(Value, Int32).ToString(_CI)

                        Case KsSettDataTypes.Single
                            sData &= DirectCast(Value, [Single]).ToString(_CI)

                        Case KsSettDataTypes.Text
                            ' Klartext speichern
                            sData &= DirectCast(Value, String)


                    End Select

                Else
                    ' Namenskonvertierung in B64
                    sData = "B" & Type.ToString("d") & cB64SEP _
                            & Convert.ToBase64String(_EncU.GetBytes(Name)) & cB64SEP

                    Select Case Type

                        Case KsSettDataTypes.Binary
                            ' Object Serialisierung
                            sData &= SerializeData(Value, IsOk)

                        Case KsSettDataTypes.Boolean
                            sData &= Convert.ToBase64String(BitConverter.GetBytes(CBool(Value)))


                        Case KsSettDataTypes.DateTime
                            sData &= Convert.ToBase64String(BitConverter.GetBytes(DirectCast(Value, DateTime).ToBinary()))

                        Case KsSettDataTypes.Decimal
                            sData &= Convert.ToBase64String(New ASCIIEncoding().GetBytes(DirectCast(Value, Decimal).ToString(_CI)))

                        Case KsSettDataTypes.Double
                            ' Double binär speichern
                            sData &= Convert.ToBase64String(BitConverter.GetBytes(DirectCast(Value, Double)))

                        Case KsSettDataTypes.Int32
                            ' Int32 binär speichern
                            sData &= Convert.ToBase64String(BitConverter.GetBytes(DirectCast(Value, Int32)))

                        Case KsSettDataTypes.Single
                            ' Single binär speichern
                            sData &= Convert.ToBase64String(BitConverter.GetBytes(DirectCast(Value, [Single])))

                        Case KsSettDataTypes.Text
                            sData &= Convert.ToBase64String(_EncU.GetBytes(DirectCast(Value, String)))

                    End Select


                End If

                If Type = KsSettDataTypes.Binary AndAlso Not IsOk Then
                    Return String.Empty
                End If
                sLine = sData

                IsOk = True


            Catch ex As Exception

                IsOk = False
                Return String.Empty


            End Try
            Return sLine

        End Function


        ' <summary>
        ' aus Dataline Eigenschfat extrahieren
        ' </summary> 
        ' <param name="Data">Eigenschaft im KlarText oder als B64</param>
        ' <returns>True bei Erfolg sonst False</returns>
        ' <remarks></remarks>
        Friend Function FromDataLine(ByVal Data As String) As Boolean

            Dim IsOK As Boolean = True

            Dim sData() As String
            Dim sSep As String


            Try

                ' Stimmt der Header ?
                ClearData = (Data.Trim.ToUpper.StartsWith("C"))


                sSep = String.Empty
                If ClearData Then
                    sSep = cCLEARSEP
                Else
                    sSep = cB64SEP
                End If

                sData = Data.Trim.Split(sSep.ToCharArray)

                ' Typ ermitteln
                Type = CInt(sData(0).Trim.Substring(1, sData(0).Trim.Length - 1))


                If ClearData Then

                    ' Name übertragen
                    Name = sData(1)


                    Select Case Type

                        Case KsSettDataTypes.Binary
                            ' Objekt Deserialisierung
                            Value = DeSerializeData(sData(2), IsOK)
                        Case KsSettDataTypes.Boolean
                            Value = sData(2).Trim.Equals("1")

                        Case KsSettDataTypes.DateTime
                            Value = DateTime.Parse(sData(2).Trim, _CI)

                        Case KsSettDataTypes.Decimal
                            Value = Decimal.Parse(sData(2).Trim, _CI)

                        Case KsSettDataTypes.Double
                            Value = Double.Parse(sData(2).Trim, _CI)

                        Case KsSettDataTypes.Int32
                            Value = Integer.Parse(sData(2).Trim, _CI)

                        Case KsSettDataTypes.Single
                            Value = [Single].Parse(sData(2).Trim, _CI)

                        Case KsSettDataTypes.Text
                            ' Text im Klartext übertragen
                            Value = sData(2).TrimStart


                    End Select

                Else
                    ' Name übertragen
                    Name = _EncU.GetString(Convert.FromBase64String(sData(1)))


                    Select Case Type

                        Case KsSettDataTypes.Binary
                            ' Objekt Deserialisierung
                            Value = DeSerializeData(sData(2), IsOK)

                        Case KsSettDataTypes.Boolean
                            Value = BitConverter.ToBoolean(Convert.FromBase64String(sData(2).Trim), 0)

                        Case KsSettDataTypes.DateTime
                            ' Zeit original binär übertragen
                            Value = DateTime.FromBinary(BitConverter.ToInt64(Convert.FromBase64String(sData(2).Trim), 0))

                        Case KsSettDataTypes.Decimal
                            Value = [Decimal].Parse(_EncA.GetString(Convert.FromBase64String(sData(2))), _CI)

                        Case KsSettDataTypes.Double
                            ' Double original binär übertragen
                            Value = BitConverter.ToDouble(Convert.FromBase64String(sData(2).Trim), 0)

                        Case KsSettDataTypes.Int32
                            ' Int32 original binär übertragen
                            Value = BitConverter.ToInt32(Convert.FromBase64String(sData(2).Trim), 0)

                        Case KsSettDataTypes.Single
                            ' Single original binär übertragen
                            Value = BitConverter.ToSingle(Convert.FromBase64String(sData(2).Trim), 0)

                        Case KsSettDataTypes.Text
                            ' Text  b64 übertragen
                            Value = _EncU.GetString(Convert.FromBase64String(sData(2).Trim)).TrimStart

                    End Select


                End If


            Catch ex As Exception

                IsOK = False

            Finally
                FromDataLine = IsOK
            End Try

        End Function

        ' <summary>
        '  Objekt serialisieren
        ' </summary> 
        ' <param name="Value">Objekt, das serialisiert wird</param>
        ' <param name="IsOk">Return ob erfolgreich</param>
        ' <returns>b64-kodierte Daten oder String.Empty</returns>
        ' <remarks></remarks>
        Private Function SerializeData(ByVal Value As Object, ByRef IsOk As Boolean) As String

            Dim sData As String
            Try
                Dim f As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                Dim ms As New System.IO.MemoryStream()
                f.Serialize(ms, Value)

                ' Kodieren
                sData = Convert.ToBase64String(ms.ToArray()).Replace("=", "_")
                IsOk = True
            Catch ex As Exception
                IsOk = False
                Return String.Empty

            End Try
            Return sData

        End Function

        ' <summary>
        '  object deserialisieren
        ' </summary> 
        ' <param name="Data">String B64-kodierte serialisierte Daten</param>
        ' <param name="IsOk">Return ob erfolgreich</param>
        ' <returns>Object mit den Daten</returns>
        ' <remarks></remarks>
        Private Function DeSerializeData(ByVal Data As String, ByRef IsOk As Boolean) As Object
            Dim ObjReturn As Object
            Try

                Dim f As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim ms As New System.IO.MemoryStream(Convert.FromBase64String(Data.Replace("_", "=")))

                ' den Zeiger wieder auf den Anfang des MemoryStreams stellen
                ms.Position = 0

                ObjReturn = f.Deserialize(ms)
                IsOk = True

            Catch ex As Exception
                IsOk = False
                Return Nothing

            End Try
            Return ObjReturn
        End Function


    End Class


    ' <declarations>
    ' <summary>
    '   Dictionary_, in dem die Einstellungen gespeichert werden
    ' </summary>
    ' <remarks></remarks>
    Private _Dict As New Dictionary(Of String, KsSettDataItem)

    ' <summary>
    '   Zeiger auf den aktuellen Wert - kann von Appliakion genutzt werden
    ' </summary>
    ' <remarks></remarks>
    Private _DictPointer As Integer = -1


    ' <summary>
    '   Kennzeichnung ob die Daten in Klartext in die Date gespeichert werden
    ' </summary> 
    ' <remarks>Wird automatisch bestimmt</remarks>
    Private _ClearData As Boolean = True


    ' <summary>
    '   Speicherpfad und Dateiname
    ' </summary>
    ' <remarks></remarks>
    Private _fileName As String = String.Empty

    ' <summary>
    '   Paßwort zum Speichern
    ' </summary>
    ' <remarks></remarks>
    Private _PassWord As String = String.Empty


    Private _Version As String = cVERSION

    ' <summary>
    '   UnicodeEncoder gültig für die Formatierung der String
    ' </summary>
    ' <remarks></remarks>
    Private _EncU As New System.Text.UnicodeEncoding

    ' <summary>
    '   AsciiEncoder gültig für die Formatierung der String
    ' </summary>
    ' <remarks></remarks>
    Private _EncA As New System.Text.ASCIIEncoding

    ' </declarations>


    ' <Constructors>
    Public Sub New()

    End Sub


    Public Sub New(ByVal FileName As String)
        Me.FileName = FileName

    End Sub

    Public Sub New(ByVal FileName As String, ByVal PassWrd As String)
        Me.FileName = FileName
        Me.PassWord = PassWrd

    End Sub

    ' </Constructors>

    ' <Properties>
    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = (String.Empty & value).Trim()
        End Set
    End Property
    Public Property PassWord() As String
        Get
            Return _PassWord
        End Get
        Set(ByVal value As String)
            _PassWord = (String.Empty & value).Trim()
        End Set
    End Property
    ' <methods>

    ' <summary>
    '   Einstellungsdatei testen
    ' </summary>
    ' <returns></returns>
    ' <remarks></remarks>
    Public Function FileExits() As Boolean
        Try

            FileExits = New System.IO.FileInfo(FileName).Exists

        Catch ex As Exception
            Return False
        End Try

    End Function


    ' <summary>
    '   Daten nach _filename schreiben
    ' </summary> 
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Public Function WriteData() As Boolean

        WriteData = False
        Dim DataStream As System.IO.FileStream = Nothing

        Dim bReturn As Boolean = WriteData

        Try

            ' Daten loschreiben

            If SetAppData() Then

                ' Key bestimmen
                Dim bPW As Byte() = New SHA1Managed().ComputeHash(New UnicodeEncoding().GetBytes(PassWord))
                Dim bKey(31) As Byte
                bPW.CopyTo(bKey, 0)
                Array.Copy(bPW, 0, bKey, 20, 12)


                Dim fInfo As New System.IO.FileInfo(FileName)

                If Not fInfo.Exists Then
                    If Not fInfo.Directory.Exists Then
                        fInfo.Directory.Create()

                    End If

                End If

                DataStream = New System.IO.FileStream(FileName, IO.FileMode.Create)

                Dim sw As New System.IO.StreamWriter(DataStream, New Text.UTF8Encoding)

                Dim bCript As Boolean = PassWord.Length > 0

                sw.WriteLine(cVERSION)

                If bCript Then
                    sw.WriteLine(cCRYPT)
                Else
                    sw.WriteLine(cCRYPTNO)
                End If


                Dim sLine As String = String.Empty

                ' Daten loschreiben
                For Each kvp As KeyValuePair(Of String, KsSettDataItem) In _Dict
                    Dim bOk As Boolean

                    sLine = kvp.Value.ToDataLine(bOk)

                    If bOk Then
                        If bCript Then
                            ' Verschlüsseln schreiben
                            sw.WriteLine(Convert.ToBase64String(KsSvrCrypt.EncryptData(_EncU.GetBytes(sLine), bKey)))
                        Else
                            ' Klartext fet nicht verschlüsseln
                            sw.WriteLine(sLine)
                        End If
                    End If

                Next


                sw.Flush()
                sw.Close()
                sw.Dispose()

                bReturn = True

            End If
        Catch ex As Exception
            bReturn = False

        Finally
            Dim bOk As Boolean = bReturn
            If Not DataStream Is Nothing Then

                Try
                    If DataStream.CanWrite Then
                        DataStream.Flush()
                    End If
                    DataStream.Close()

                Catch ex As Exception

                End Try

                Try
                    DataStream.Dispose()

                Catch ex As Exception

                End Try

                DataStream = Nothing
            End If
            WriteData = bOk

        End Try


    End Function


    ' <summary>
    '   Daten aus _filename lesen
    ' </summary> 
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Public Function ReadData() As Boolean

        ReadData = False
        Dim DataStream As System.IO.FileStream = Nothing

        Dim bReturn As Boolean = True

        Try

            If Not FileExits() Then

                bReturn = False
                Return False
            End If


            DataStream = New System.IO.FileStream(FileName, IO.FileMode.Open)

            Dim sr As New System.IO.StreamReader(DataStream, New Text.UTF8Encoding)

            Dim sLine As String = String.Empty
            Dim iLines As Integer = 0

            Dim sLineRaw As String = Nothing
            ReadData = False

            Dim bCript As Boolean = False

            ' Key bestimmen
            Dim bPW As Byte() = New SHA1Managed().ComputeHash(New UnicodeEncoding().GetBytes(PassWord))
            Dim bKey(31) As Byte
            bPW.CopyTo(bKey, 0)
            Array.Copy(bPW, 0, bKey, 20, 12)


            ' Header übertragen
            Do
                sLineRaw = sr.ReadLine
                If Not String.IsNullOrEmpty(sLineRaw) Then
                    ' Hier kann ein Kommentar stehen, der mit "rem " oder ' beginnt
                    Dim Raw As String = sLineRaw.Trim.ToLower

                    If Not (Raw.StartsWith("'") Or Raw.StartsWith("rem ")) Then
                        iLines += 1

                        Select Case iLines
                            Case 1
                                _Version = sLineRaw.Trim(New Char() {"<"c, ">"c})

                            ' Verschlüsselung ermitteln
                            Case 2
                                bCript = sLineRaw.Trim.Equals(cCRYPT)

                        End Select
                    End If


                End If

            Loop Until sLineRaw Is Nothing Or iLines >= 2

            If iLines >= 2 Then
                ' Dictionary löschen
                _Dict.Clear()

                ' Daten übertragen
                Do
                    sLineRaw = sr.ReadLine
                    If Not String.IsNullOrEmpty(sLineRaw) Then

                        ' Hier kann ein Kommentar stehen, der mit "rem " oder ' beginnt
                        Dim Raw As String = sLineRaw.Trim.ToLower

                        If Not (Raw.StartsWith("'") Or Raw.StartsWith("rem ")) Then

                            sLineRaw = sLineRaw.Trim
                            If bCript Then
                                ' verschlüsselte Daten auslesen
                                sLineRaw = _EncU.GetString(KsSvrCrypt.DecryptData(Convert.FromBase64String(sLineRaw), bKey))
                            End If


                            Dim DataItm As New KsSettDataItem
                            If DataItm.FromDataLine(sLineRaw) Then
                                ' prüfen, ob name registriert ist
                                If _Dict.ContainsKey(DataItm.Name) Then
                                    ' Wert ersetzen
                                    _Dict(DataItm.Name) = DataItm

                                Else
                                    ' Wert hinzufügen
                                    _Dict.Add(DataItm.Name, DataItm)
                                End If
                            End If
                        End If
                    End If
                Loop Until sLineRaw Is Nothing

            End If
            sr.Close()
            sr.Dispose()

            ' Lokale Werte übernehmen
            bReturn = GetAppData()

        Catch ex As Exception
            bReturn = False

        Finally
            Dim bOk As Boolean = bReturn
            If Not DataStream Is Nothing Then

                Try
                    If DataStream.CanWrite Then
                        DataStream.Flush()

                    End If
                    DataStream.Close()

                Catch ex As Exception

                End Try

                Try
                    DataStream.Dispose()

                Catch ex As Exception

                End Try

                DataStream = Nothing
            End If
            ReadData = bOk

        End Try

    End Function


    ' <summary>
    '   Einstellungsdatenwert holen 
    '   wird keiner gefunden, erhält man Nothing
    '   Daher Textwert als Object ans Senderohr übergeben.
    '   Boolescher Wert kann Nothing sein
    ' </summary>
    ' <param name="Name">Name der Eigenschaft</param> 
    ' <remarks></remarks>
    Default Public Property Value(ByVal Name As String) As Object
        Get


            Try
                Value = _Dict(Name).Value
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
        Set(ByVal value As Object)

            Try

                If _Dict.ContainsKey(Name) Then
                    _Dict(Name).Value = value
                End If
            Catch ex As Exception
            End Try

        End Set
    End Property


    ' <summary>
    '   Einstellungsdatenwert per Index abfragen
    '   wird keiner gefunden, erhält man Nothing
    ' </summary>
    ' <param name="Index">Index des zu holenden oder zu lesenden Wertes</param> 
    ' <remarks></remarks>
    Default Public Property Value(ByVal Index As Int32) As Object
        Get

            Try
                Dim Name As String = _Dict.Keys.ElementAt(Index)

                Value = _Dict(Name).Value
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Object)

            Try
                Dim Name As String = _Dict.Keys.ElementAt(Index)

                If _Dict.ContainsKey(Name) Then
                    _Dict(Name).Value = value
                End If
            Catch ex As Exception
            End Try
        End Set

    End Property

    ' <summary>
    '   Versionsnumemr der Settings
    ' </summary>
    ' <value></value>
    ' <returns>Versionsnnummer oder Sringa.empty</returns>
    ' <remarks></remarks>
    Public ReadOnly Property Version() As String
        Get
            Return _Version
        End Get
    End Property
    ' <summary>
    '   Sammlung löschen
    ' </summary>
    ' <remarks></remarks>
    Public Sub Clear()
        _Dict.Clear()
        _DictPointer = -1
    End Sub

    ' <summary>
    '   Einstellungsdatenwert speichern 
    '   existiert der Name noch nicht, wird er hinzugefügt
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Wert der Eigenschaft</param>
    ' <returns>Bei Erfolg true</returns>
    ' <remarks></remarks>
    Protected Function SetValue(ByVal ValueName As String, ByVal Value As Object) As Boolean


        Dim bSet As Boolean = True

        Try

            If _Dict.ContainsKey(ValueName) Then
                _Dict(ValueName).Value = Value
            Else
                Dim DataItm As New KsSettDataItem(ValueName, Value)
                _Dict.Add(DataItm.Name, DataItm)
            End If
        Catch ex As Exception
            bSet = False
        Finally
            SetValue = bSet
        End Try
    End Function


    ' <summary>
    '   Einstellungsdatenwerte holen - Spezielle Ausführungen 
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft</param>
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Int32) As Boolean

        Dim oVal As Object = Value
        GetValue = GetValue(ValueName, oVal)
        Value = CInt(oVal)
    End Function

    ' <summary>
    '   Einstellungsdatenwerte holen - Spezielle Ausführungen 
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft</param>
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As [Single]) As Boolean
        Dim oVal As Object = Value

        GetValue = GetValue(ValueName, oVal)

        Value = CSng(oVal)
    End Function


    ' <summary>
    '   Einstellungsdatenwerte holen - Spezielle Ausführungen 
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft</param>
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As [Double]) As Boolean
        Dim oVal As Object = Value
        GetValue = GetValue(ValueName, oVal)
        Value = CType(oVal, Double)

    End Function

    ' <summary>
    '   Einstellungsdatenwerte holen - Spezielle Ausführungen 
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft</param>
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As [Decimal]) As Boolean
        Dim oVal As Object = Value
        GetValue = GetValue(ValueName, oVal)
        Value = CType(oVal, Decimal)
    End Function

    ' <summary>
    '   Einstellungsdatenwerte holen - Spezielle Ausführungen 
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft</param>
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As DateTime) As Boolean
        Dim oVal As Object = Value
        GetValue = GetValue(ValueName, oVal)
        Value = CType(oVal, DateTime)
    End Function


    ' <summary>
    '   Einstellungsdatenwerte holen - Spezielle Ausführungen 
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft</param>
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As String) As Boolean
        Dim oVal As Object = Value
        GetValue = GetValue(ValueName, oVal)
        Value = CType(oVal, String)
    End Function

    ' <summary>
    '   Einstellungsdatenwerte holen - Spezielle Ausführungen 
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft</param>
    ' <returns>True bei Erfolg</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As [Boolean]) As Boolean
        Dim oVal As Object = Value
        GetValue = GetValue(ValueName, oVal)
        Value = CType(oVal, Boolean)
    End Function

    ' <summary>
    '   Einstellungsdatenwert abfragen
    '   wird keiner gefunden, erhält man False, ansonsten True
    ' </summary>
    ' <param name="ValueName">Name der Eigenschaft</param>
    ' <param name="Value">Referenz Wert der Eigenschaft, der geholt werden soll</param>
    ' <returns>false, wenn Eigenschaftsname  nicht existiert</returns>
    ' <remarks></remarks>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Object) As Boolean
        Dim bRet As Boolean = True
        Try
            Dim sName As String = String.Empty
            bRet = _Dict.ContainsKey(ValueName)
            If bRet Then
                Value = _Dict(ValueName).Value
            End If

        Catch ex As Exception
            bRet = False
        Finally
            GetValue = bRet
        End Try

    End Function

    ' <summary>
    '   Zeiger auf ersten Wert geben
    '   Damit ist ein Kopieren an andere Ort möglich.
    ' </summary>
    ' <returns>KsSettDataItem oder null/Nothing</returns>
    ' <remarks></remarks>
    Protected Function FirstValue() As KsSettDataItem
        Try
            Dim Name As String = _Dict.Keys.ElementAt(0)
            Return _Dict(Name)

        Catch ex As Exception
            _DictPointer = -1
            Return Nothing
        End Try


    End Function

    ' <summary>
    '   Zeiger auf letzten Wert geben
    '   Damit ist ein Kopieren an andere Ort möglich.
    ' </summary>
    ' <returns>KsSettDataItem oder null/Nothing</returns>
    ' <remarks></remarks>
    Protected Function LastValue() As KsSettDataItem
        Try

            Dim Name As String = _Dict.Keys.ElementAt(_Dict.Count - 1)
            Return _Dict(Name)

        Catch ex As Exception
            _DictPointer = -1
            Return Nothing

        End Try

    End Function


    ' <summary>
    '   Zeiger auf nächsten Wert geben
    '   Damit ist ein Kopieren an andere Ort möglich.
    ' </summary>
    ' <returns>KsSettDataItem oder null/Nothing</returns>
    ' <remarks></remarks>
    Protected Function NextValue() As KsSettDataItem
        Try
            If _DictPointer >= _Dict.Count - 1 Then
                Return Nothing
            End If

            _DictPointer += 1
            Dim Name As String = _Dict.Keys.ElementAt(_DictPointer)
            Return _Dict(Name)


        Catch ex As Exception
            _DictPointer = -1
            Return Nothing
        End Try


    End Function


    ' <summary>
    '   Einstellungsdatenwerte holen oder setzen
    '   existiert der Name beim Setzen noch nicht, wird er hinzugefügt
    ' </summary>
    ' <param name="Name">Name der Eigenschaft</param>
    ' <param name="value">Wert der Eigenschaft</param>
    ' <remarks></remarks>
    Protected Property InternalValue(ByVal Name As String) As Object
        Get

            Try

                InternalValue = _Dict(Name).Value

            Catch ex As Exception
                Return Nothing
            End Try

        End Get
        Set(ByVal value As Object)

            Try

                If _Dict.ContainsKey(Name) Then
                    _Dict(Name).Value = value
                Else
                    Dim DataItm As New KsSettDataItem(Name, value)
                    _Dict.Add(DataItm.Name, DataItm)

                End If

            Catch ex As Exception

            End Try


        End Set
    End Property


    ' <summary>
    '   Einstellungsdatenwerte abfragen
    '   wird keiner gefunden, erhält man Nothing
    '   Das Abfrageobjekt ist vom Typ Object und entspricht dem Typ der Daten, die angefordert werden
    ' </summary>
    ' <param name="Index">Index der Eigenschaft</param>
    ' <remarks></remarks>
    Protected Property InternalValue(ByVal Index As Int32) As Object
        Get


            Try
                Dim Name As String = _Dict.Keys.ElementAt(Index)
                InternalValue = _Dict(Name).Value

            Catch ex As Exception
                Return Nothing
            End Try

        End Get
        Set(ByVal value As Object)

            Try

                Dim Name As String = _Dict.Keys.ElementAt(Index)
                If _Dict.ContainsKey(Name) Then
                    _Dict(Name).Value = value
                End If
            Catch ex As Exception
            End Try


        End Set

    End Property

    ' <summary>
    '   Eigenschaftswerte aus der Liste entfernen
    '   wird keiner gefunden, erhält man False
    '   Wird einer gefunden, erhält man True
    ' </summary>
    ' <param name="Name">Name der Eigenschaft</param>
    ' <returns>false, wenn Eigenschaftsname nicht vorhanden</returns>
    ' <remarks></remarks>
    Protected Function RemoveValue(ByVal Name As String) As Boolean
        Try
            If _Dict.ContainsKey(Name) Then
                _Dict.Remove(Name)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ' <summary>
    '   Eigenschaftswerte aus der Liste entfernen
    '   wird keiner gefunden, erhält man False
    '   Wird einer gefunden, erhält man True
    ' </summary>
    ' <param name="Index">Index  der Eigenschaft zwischen 0 und Anzahl der Listeneinträge -1</param>
    ' <returns>false, wenn Eigenschaftsname nicht vorhanden</returns>
    ' <remarks></remarks>
    Protected Function RemoveValue(ByVal Index As Int32) As Boolean
        Try
            Dim Name As String = _Dict.Keys.ElementAt(Index)

            If _Dict.ContainsKey(Name) Then
                _Dict.Remove(Name)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ' <summary>
    '   Eigenschaftswerte hinzufügen oder ersetzen
    ' </summary>
    ' <param name="ValueItem">KsSettDataItem - zu speichernde Eigenschaft</param>
    ' <returns>False bei Problem</returns>
    ' <remarks></remarks>
    Protected Function AddValue(ByVal ValueItem As KsSettDataItem) As Boolean
        Try
            If _Dict.ContainsKey(ValueItem.Name) Then
                _Dict(ValueItem.Name) = ValueItem
            Else
                _Dict.Add(ValueItem.Name, ValueItem)

            End If
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ' <summary>
    '   Zeiger auf aktuellen Wert 
    '   Wird von Applikation übergeteben oder gesetzt.
    ' </summary>
    ' <value>Zeiger</value>
    ' <returns>Position des Zeigers oder -1</returns>
    ' <remarks></remarks>
    Protected Property ValuePointer() As Integer
        Get
            Return _DictPointer
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                _DictPointer = -1
            ElseIf value >= _Dict.Count - 1 Then
                _DictPointer = _Dict.Count - 1
            Else
                _DictPointer = value
            End If

        End Set
    End Property

    ' <summary>
    '   virtuelle Methode zum applikationsinternen lesen der Einstellungsdaten
    '   Den Datenzeiger hat die Applikation selbst einzustellen.
    ' </summary>
    ' <returns>False bei Problem</returns>
    ' <remarks></remarks>
    Public Overridable Function GetAppData() As Boolean
        ' Realisierung in der Ableitung

        Return True
    End Function

    ' <summary>
    '   virtuelle Methode zum applikationsinternen schreiben der Einstellungsdaten
    '   Schreibzugriff nur über AddValue(ValueItm As KsSettDataItem) As Boolean
    '   Jedes Eigenschaftselement wird hinzugefügt oder überschrieben.
    '   Davon abhängig erfolgt ausdrücklich durch die Applikation die Speicherung mittels
    '   WriteData() As Boolean
    ' </summary>
    ' <returns>False bei Problem</returns>
    ' <remarks></remarks>
    Public Overridable Function SetAppData() As Boolean
        ' Realisierung in der Ableitung

        Return True
    End Function
    ' </methods>
End Class
