Imports System.Text

Namespace TLV
    ''' <summary>
    ''' Struktur zur Aufnahme der TLV-Infos
    ''' </summary>
    Public Structure DAPTlvInfo
        ''' <summary>
        ''' Tag direkt als Zahl
        ''' </summary>
        Private mIntTag As Integer
        ''' <summary>
        ''' Tag als HEX-Wert
        ''' </summary>
        Private mStrTag As String
        ''' <summary>
        ''' Länge des Datensatzes
        ''' </summary>
        Private mIntLen As Integer
        ''' <summary>
        ''' enthält den Datentyp
        ''' </summary>
        Private mBytType As Byte
        ''' <summary>
        ''' Tag direkt als Zahl
        ''' </summary>
        Public Property TAGdec() As Integer
            Get
                Return mIntTag
            End Get
            Set(ByVal Value As Integer)
                mIntTag = Value
            End Set
        End Property
        ''' <summary>
        ''' Tag als HEX-Wert
        ''' </summary>
        Public ReadOnly Property TAGhex() As String
            Get
                Return mStrTag
            End Get
        End Property

        ''' <summary>
        ''' Länge des Datensatzes
        ''' </summary>
        Public Property LENdec() As Integer
            Get
                Return mIntLen
            End Get
            Set(ByVal Value As Integer)
                mIntLen = Value
            End Set
        End Property
        ''' <summary>
        ''' enthält den Datentyp
        ''' </summary>
        Public Property BtType() As Byte
            Get
                Return mBytType
            End Get
            Set(ByVal Value As Byte)
                mBytType = Value
            End Set
        End Property

        Public Function GetInfos(ByVal Data As String) As Boolean
            Try
                mStrTag = Data.Substring(0, 8)
                mIntTag = Convert.ToInt32(mStrTag, 16)
                mBytType = Convert.ToByte(Data.Substring(8, 2), 16)
                mIntLen = Convert.ToInt32(Data.Substring(10, 8), 16)
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' erstellt den Infosafe-TLV-Header
        ''' </summary>
        Public Function MakeTlvString() As String
            Return Hex(mIntTag).PadLeft(8, "0") & Hex(mBytType).PadLeft(2, "0") & Hex(mIntLen).PadLeft(8, "0")
        End Function
    End Structure
    ''' <summary>
    ''' Definiert die Basisklasse für die DAP-TLV-Handler
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class DAP_BASE_TVL
        ''' <summary>
        ''' Datenfeld für den Wert
        ''' </summary>
        Private mValue As Byte()
        ''' <summary>
        ''' Tag für die TLV-Sequenz
        ''' </summary>
        Private mIntTAG As Integer
        ''' <summary>
        ''' Datentyp der TLV-Sequenz
        ''' </summary>
        Private mBytDataType As Byte = 255
        ''' <summary>
        ''' benötigte Länge für die Datenübertragung als Ascii
        ''' </summary>
        Private mIntLength As Integer
        ''' <summary>
        ''' Kontruktor ohne Übergabe des Datentyps
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Kontruktor mit Übergabe des Datentyps
        ''' </summary>
        Public Sub New(ByVal DataType As DapTlvDataTypes)
            Me.DataType = DataType
        End Sub

        ''' <summary>
        ''' Gibt zurück, ob ein Datensatz eingelesen wurde
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Try
                    If mValue Is Nothing = True Then
                        mIntLength = 0
                        Return True
                    Else
                        Return (mValue.Length = 0)
                    End If
                Catch ex As Exception
                    Return True
                End Try

            End Get
        End Property

        ''' <summary>enthält den Datentype</summary>
        Protected Property DataType() As DapTlvDataTypes
            Get
                Return CType(mBytDataType, DapTlvDataTypes)
            End Get
            Set(ByVal Value As DapTlvDataTypes)
                mBytDataType = Value
            End Set
        End Property
        ''' <summary>
        ''' enthält den Tag für die TLV-Sequenz
        ''' </summary>
        Public Overridable Property TAGdec() As Integer
            Get
                Return mIntTAG
            End Get
            Set(ByVal Value As Integer)
                mIntTAG = Value
            End Set
        End Property
        ''' <summary>
        ''' enthält den Tag für die TLV-Sequenz
        ''' </summary>
        Public Overridable Property TAGhex() As String
            Get
                Return Hex(mIntTAG).PadLeft(8, "0")
            End Get
            Set(ByVal Value As String)
                Try
                    mIntTAG = Convert.ToInt32(Value, 16)
                Catch ex As Exception
                    mIntTAG = 0
                End Try

            End Set
        End Property

        ''' <summary>
        ''' enthält der benötigten Länge vor der Datenübertragung 
        ''' </summary>
        Public ReadOnly Property LengthDec() As Integer
            Get
                Return mIntLength
            End Get
        End Property

        ''' <summary>
        ''' enthält der benötigten Länge vor der Datenübertragung 
        ''' </summary>
        Public ReadOnly Property LengthHex() As String
            Get
                Return Hex(mIntLength).PadLeft(8, "0")
            End Get
        End Property

        ''' <summary>
        ''' Überschreibbares Datenfeld
        ''' </summary>
        Protected Property Value() As Byte()
            Get
                Return mValue
            End Get
            Set(ByVal Value As Byte())
                mValue = Value
                CalcLength()
            End Set
        End Property
        ''' <summary>
        ''' Erstellt den TLV-Daraustausch
        ''' </summary>
        Public Overridable Function ToTLV() As String
            CalcLength()
            Dim mStrHead As String = TAGhex & Hex(mBytDataType).PadLeft(2, "0") & LengthHex
            Dim mStrValue As String = ""
            If IsEmpty = False Then
                Select Case mBytDataType - &HA0 ' the Ascii types start at &HA0, the Base64 types at &HB0
                    Case 4, 5, 9
                        Dim byt As Byte
                        For Each byt In mValue
                            mStrValue &= Hex(byt).PadLeft(2, "0")
                        Next
                    Case 0, 1, 2, 3, 6, 7, 8
                        mStrValue = New ASCIIEncoding().GetString(mValue, 0, mValue.Length)
                    Case 16 To 31
                        mStrValue = Convert.ToBase64String(mValue)
                    Case 32 To 47
                        mStrValue = New ASCIIEncoding().GetString(mValue, 0, mValue.Length)
                End Select
            End If
            Return mStrHead & mStrValue

        End Function


        ''' <summary>
        ''' Wandelt den übergebenen Wert in den Datensatz um
        ''' </summary>
        ''' <param name="Data">Tag, Datentyp und Länge in HEX als string und gleich die Daten als Ascii, Base64 oder HEX</param>
        Public Overridable Function FromTLV(ByVal Data As String) As Boolean

            Try
                'tag auslesen
                mIntTAG = Convert.ToInt32(Data.Substring(0, 8), 16)
                Try
                    Dim intlen As Integer = Convert.ToInt32(Data.Substring(10, 8), 16)
                    Try
                        Dim DataType As Byte = Convert.ToByte(Data.Substring(8, 2), 16)
                        If Me.DataType <> DapTlvDataTypes.Unknown Then
                            If mBytDataType <> DataType Then Throw New ApplicationException("Übergebener Datentyp paßt nicht zur Klasse!")
                        Else
                            Me.DataType = Convert.ToByte(Data.Substring(8, 2), 16)
                        End If

                    Catch ex As Exception
                        Return False
                    End Try
                    If intlen > 0 Then
                        Dim i As Integer
                        Dim I2 As Integer
                        Select Case mBytDataType - &HA0
                            Case 4, 5, 9
                                Dim strValue As String = Data.Substring(18, intlen)
                                ReDim mValue((intlen \ 2) - 1)
                                i = 0
                                For I2 = 0 To strValue.Length - 2 Step 2
                                    mValue(i) = Convert.ToByte(strValue.Substring(I2, 2), 16)
                                    i += 1
                                Next
                            Case 0, 1, 2, 3, 6, 7, 8
                                mValue = New ASCIIEncoding().GetBytes(Data.Substring(18, intlen))
                            Case 16 To 31
                                mValue = Convert.FromBase64String(Data.Substring(18, intlen))
                            Case 32 To 47
                                mValue = New ASCIIEncoding().GetBytes(Data.Substring(18, intlen))
                            Case 10 To 15
                        End Select
                    Else
                        mValue = Nothing
                    End If
                    CalcLength()
                    Return True
                Catch ex As Exception
                    Return False
                End Try

            Catch ex As Exception
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Löscht den Inhalt (Testweise Wert auf nothing setzen)
        ''' </summary>
        Public Overridable Sub Clear()
            Value = Nothing
        End Sub
        ''' <summary>
        ''' ermittelt die darzustellende Länge der enthaltenen Daten
        ''' </summary>
        Private Sub CalcLength()
            If IsEmpty = False Then
                If mBytDataType > 175 And mBytDataType < 192 Then
                    mIntLength = Convert.ToBase64String(mValue).Length
                ElseIf mBytDataType < 176 Then
                    mIntLength = mValue.Length
                    If mBytDataType = &HA4 Or mBytDataType = &HA5 Or mBytDataType = &HA9 Then mIntLength = mIntLength * 2
                End If
            End If
        End Sub

    End Class
#Region " Universalklasse für alle Typen "
    ''' <summary>
    ''' Universalklasse für alle Typen
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVUniversal
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.Unknown)
        End Sub

        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.Unknown)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal value As Byte())
            MyBase.New(DapTlvDataTypes.Unknown)
            Me.Value = value
        End Sub
        ''' <summary>
        ''' Konstruktor, der den Datentyp direkt festlegt
        ''' </summary>
        Public Sub New(ByVal DataType As DapTlvDataTypes, ByVal TAG As Integer)
            MyBase.New(DataType)
            TAGdec = TAG
        End Sub

        ''' <summary>
        ''' Konstruktor, der den Datentyp direkt festlegt
        ''' </summary>
        Public Sub New(ByVal DataType As DapTlvDataTypes, ByVal value As Byte(), ByVal TAG As Integer)
            MyBase.New(DataType)
            Me.Value = value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' enthält den Datentype
        ''' </summary>
        Public Shadows Property Datatype() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
            Set(ByVal Value As DapTlvDataTypes)
                MyBase.DataType = Value
            End Set
        End Property

        ''' <summary>
        ''' enthält die übertragenen Daten als Bytestream
        ''' </summary>
        Public Overridable Overloads Property Value() As Byte()
            Get
                Return MyBase.Value
            End Get
            Set(ByVal Value As Byte())
                MyBase.Value = Value
            End Set
        End Property
    End Class
#End Region

#Region " Eigenschaft für die einzelnen Typen "
    ''' <summary>
    ''' Eigenschaft für den Typ 00 - Ascii Text 
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiText
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiString)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As String)
            MyBase.New(DapTlvDataTypes.AsciiString)
            Me.Value = Value
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiString)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As String, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiString)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable Property Value() As String
            Get
                Try
                    Return New ASCIIEncoding().GetString(MyBase.Value)
                Catch ex As Exception
                    Return ""
                End Try

            End Get
            Set(ByVal Value As String)
                If Value Is Nothing = True Then
                    MyBase.Value = Nothing
                Else
                    MyBase.Value = New ASCIIEncoding().GetBytes(Value)
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 01 - Ascii Integer
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiInteger
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiInteger)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As Long)
            MyBase.New(DapTlvDataTypes.AsciiInteger)
            Me.Value = Value
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiInteger)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As Long, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiInteger)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable Property Value() As Long
            Get
                Try
                    Return Long.Parse(New ASCIIEncoding().GetString(MyBase.Value))
                Catch ex As Exception
                    Return 0
                End Try

            End Get
            Set(ByVal Value As Long)
                MyBase.Value = New ASCIIEncoding().GetBytes(Value.ToString)
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Eigenschaft für den Typ 02 - Ascii Float
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiFloat
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiFloat)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As Double)
            MyBase.New(DapTlvDataTypes.AsciiFloat)
            Me.Value = Value
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiFloat)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As Double, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiFloat)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable Property Value() As Double
            Get
                Try
                    Return Double.Parse(New ASCIIEncoding().GetString(MyBase.Value).Replace(".", ","))
                Catch ex As Exception
                    Return 0
                End Try

            End Get
            Set(ByVal Value As Double)
                MyBase.Value = New ASCIIEncoding().GetBytes(Value.ToString.Replace(",", "."))

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 03 - Ascii Datum
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiDate
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiDate)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As Date)
            MyBase.New(DapTlvDataTypes.AsciiDate)
            Me.Value = Value
        End Sub


        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiDate)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As Date, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiDate)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable Property Value() As Date
            Get
                Try
                    Dim mStr As String = New ASCIIEncoding().GetString(MyBase.Value)

                    Dim mDate As Date
                    Select Case mStr.Length
                        Case 8
                            mDate = New Date(Integer.Parse(mStr.Substring(0, 4)), Integer.Parse(mStr.Substring(4, 2)), Integer.Parse(mStr.Substring(6, 2)))
                        Case 6
                        Case 14
                            mDate = New Date(Integer.Parse(mStr.Substring(0, 4)), Integer.Parse(mStr.Substring(4, 2)), Integer.Parse(mStr.Substring(6, 2)), Integer.Parse(mStr.Substring(8, 2)), Integer.Parse(mStr.Substring(10, 2)), Integer.Parse(mStr.Substring(12, 2)))
                    End Select

                    Return mDate
                Catch ex As Exception
                    Return New Date
                End Try

            End Get
            Set(ByVal Value As Date)
                Dim mstr As String = Format(Value, "yyyyMMddHHmmss")
                MyBase.Value = New ASCIIEncoding().GetBytes(mstr)

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 04 - Ascii Binär
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiBinary
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiBinary)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As Byte())
            MyBase.New(DapTlvDataTypes.AsciiBinary)
            Me.Value = Value
        End Sub


        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiBinary)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As Byte(), ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiBinary)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property Datatype() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' enthält die übertragenen Daten als Bytestream
        ''' </summary>
        Public Overridable Overloads Property Value() As Byte()
            Get
                Return MyBase.Value
            End Get
            Set(ByVal Value As Byte())
                MyBase.Value = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 05 - Ascii Unicode - UTF16Unicode
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiUnicode
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiUnicode)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As String)
            MyBase.New(DapTlvDataTypes.AsciiUnicode)
            Me.Value = Value
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiUnicode)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As String, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiUnicode)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable Property Value() As String
            Get
                Try
                    Return New UnicodeEncoding().GetString(MyBase.Value)
                Catch ex As Exception
                    Return ""
                End Try

            End Get
            Set(ByVal Value As String)
                If Value Is Nothing = True Then
                    MyBase.Value = Nothing
                Else
                    MyBase.Value = New UnicodeEncoding().GetBytes(Value)
                End If

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 06 - Version (Major.Minor)
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiVersionShort
        Inherits DAP_BASE_TVL
        Private mIntMajor As Int16
        Private mIntMinor As Int16

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiVersionShort)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Major As Int16, ByVal Minor As Int16)
            MyBase.New(DapTlvDataTypes.AsciiVersionShort)
            Me.Major = Major
            Me.Minor = Minor
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiVersionShort)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Major As Int16, ByVal Minor As Int16, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiVersionShort)
            Me.Major = Major
            Me.Minor = Minor
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable ReadOnly Property Value() As String
            Get
                Return New ASCIIEncoding().GetString(MyBase.Value)
            End Get
        End Property

        ''' <summary>
        ''' enthält die Darstellung der Daten Major Versions-Anteil
        ''' </summary>
        Public Property Major() As Int16
            Get
                GetValue()
                Return mIntMajor
            End Get
            Set(ByVal Value As Int16)
                mIntMajor = Value
                If mIntMajor < 0 Then mIntMajor = 0
                SetValue()
            End Set
        End Property
        ''' <summary>
        ''' enthält die Darstellung der Daten Minor Versions-Anteil
        ''' </summary>
        Public Property Minor() As Int16
            Get
                GetValue()
                Return mIntMinor
            End Get
            Set(ByVal Value As Int16)
                mIntMinor = Value
                If mIntMinor < 0 Then mIntMinor = 0
                SetValue()
            End Set
        End Property
        ''' <summary>
        ''' enthält die Darstellung der Daten  als String Major.Minor
        ''' </summary>
        Public Property VersionString() As String
            Get
                Return mIntMajor.ToString & "." & mIntMinor.ToString
            End Get
            Set(ByVal Value As String)
                Try
                    mIntMajor = 0
                    mIntMinor = 0
                    Dim strS As String()
                    strS = Value.Split(".".ToCharArray()(0))
                    mIntMajor = Int16.Parse(strS(0))
                    mIntMinor = Int16.Parse(strS(1))

                Catch ex As Exception
                    'mitgelieferten Wert ignorieren, wenn Konvertierung nicht erfolgreich
                Finally
                    SetValue()
                End Try
            End Set
        End Property


        ''' <summary>
        ''' Setzt alle Properties auf den Inhalt des Datenfeldes
        ''' </summary>
        Private Sub SetValue()
            MyBase.Value = New ASCIIEncoding().GetBytes(mIntMajor.ToString & "." & mIntMinor.ToString)
        End Sub
        ''' <summary>
        ''' Liest die Proeprties aus dem Datenfeld
        ''' </summary>
        Private Sub GetValue()
            Dim ms As String = New ASCIIEncoding().GetString(MyBase.Value)
            Dim strS As String()
            strS = ms.Split(".".ToCharArray()(0))
            mIntMajor = Int16.Parse(strS(0))
            mIntMinor = Int16.Parse(strS(1))

        End Sub
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 07 - Version (Major.Minor.Revision)
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiVersion
        Inherits DAP_BASE_TVL
        Private mIntMajor As Int16
        Private mIntMinor As Int16
        Private mIntRev As Int16

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiVersion)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Major As Int16, ByVal Minor As Int16, ByVal Revision As Int16)
            MyBase.New(DapTlvDataTypes.AsciiVersion)
            Me.Major = Major
            Me.Minor = Minor
            Me.Revision = Revision
        End Sub


        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiVersion)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Major As Int16, ByVal Minor As Int16, ByVal Revision As Int16, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiVersion)
            Me.Major = Major
            Me.Minor = Minor
            Me.Revision = Revision
            TAGdec = TAG
        End Sub

        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable ReadOnly Property Value() As String
            Get
                Return New ASCIIEncoding().GetString(MyBase.Value)
            End Get
        End Property

        ''' <summary>
        ''' enthält die Darstellung der Daten Major Versions-Anteil
        ''' </summary>
        Public Property Major() As Int16
            Get
                GetValue()
                Return mIntMajor
            End Get
            Set(ByVal Value As Int16)
                mIntMajor = Value
                If mIntMajor < 0 Then mIntMajor = 0
                SetValue()
            End Set
        End Property
        ''' <summary>
        ''' enthält die Darstellung der Daten Minor Versions-Anteil
        ''' </summary>
        Public Property Minor() As Int16
            Get
                GetValue()
                Return mIntMinor
            End Get
            Set(ByVal Value As Int16)
                mIntMinor = Value
                If mIntMinor < 0 Then mIntMinor = 0
                SetValue()
            End Set
        End Property

        ''' <summary>
        ''' enthält die Darstellung der Daten Revision-Anteil 
        ''' </summary>
        Public Property Revision() As Int16
            Get
                GetValue()
                Return mIntRev
            End Get
            Set(ByVal Value As Int16)
                mIntRev = Value
                If mIntRev < 0 Then mIntRev = 0
                SetValue()
            End Set
        End Property

        ''' <summary>
        ''' enthält die Darstellung der Daten  als String Major.Minor.Rev
        ''' </summary>
        Public Property VersionString() As String
            Get
                Return mIntMajor.ToString & "." & mIntMinor.ToString & "." & mIntRev.ToString
            End Get
            Set(ByVal Value As String)
                Try
                    mIntMajor = 0
                    mIntMinor = 0
                    mIntRev = 0
                    Dim s As String()
                    s = Value.Split(".".ToCharArray()(0))
                    mIntMajor = Int16.Parse(s(0))
                    mIntMinor = Int16.Parse(s(1))
                    mIntRev = Int16.Parse(s(2))
                Catch ex As Exception
                    'mitgelieferten Wert ignorieren, wenn Konvertierung nicht erfolgreich
                Finally
                    SetValue()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Setzt die Versionsanteile als Text in das Datenfeld
        ''' </summary>
        Private Sub SetValue()
            Dim enc As ASCIIEncoding = New ASCIIEncoding
            MyBase.Value = enc.GetBytes(mIntMajor.ToString & "." & mIntMinor.ToString & "." & mIntRev.ToString)
        End Sub

        ''' <summary>
        ''' Liest die Versionsanteile aus der String der Daten
        ''' </summary>
        Private Sub GetValue()
            Dim ms As String = New ASCIIEncoding().GetString(MyBase.Value)
            Dim strS As String()
            strS = ms.Split(".".ToCharArray()(0))
            mIntMajor = Int16.Parse(strS(0))
            mIntMinor = Int16.Parse(strS(1))
            mIntRev = Int16.Parse(strS(2))

        End Sub
    End Class
    ''' <summary>
    ''' Eigenschaft für den Typ 08 - Version (Major.Minor.Revision.Build)
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiVersionLong
        Inherits DAP_BASE_TVL
        Private mIntMajor As Int16
        Private mIntMinor As Int16
        Private mIntRev As Int16
        Private mIntBuild As Int16
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiVersionLong)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Major As Int16, ByVal Minor As Int16, ByVal Revision As Int16, ByVal Build As Int16)
            MyBase.New(DapTlvDataTypes.AsciiVersionLong)
            Me.Major = Major
            Me.Minor = Minor
            Me.Revision = Revision
            Me.Build = Build
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiVersionLong)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Major As Int16, ByVal Minor As Int16, ByVal Revision As Int16, ByVal Build As Int16, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiVersionLong)
            Me.Major = Major
            Me.Minor = Minor
            Me.Revision = Revision
            Me.Build = Build
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable ReadOnly Property Value() As String
            Get
                Return New ASCIIEncoding().GetString(MyBase.Value)
            End Get
        End Property

        ''' <summary>
        ''' enthält die Darstellung der Daten Major Versions-Anteil
        ''' </summary>
        Public Property Major() As Int16
            Get
                GetValue()
                Return mIntMajor
            End Get
            Set(ByVal Value As Int16)
                mIntMajor = Value
                If mIntMajor < 0 Then mIntMajor = 0
                SetValue()
            End Set
        End Property
        ''' <summary>
        ''' enthält die Darstellung der Daten Minor Versions-Anteil
        ''' </summary>
        Public Property Minor() As Int16
            Get
                GetValue()
                Return mIntMinor
            End Get
            Set(ByVal Value As Int16)
                mIntMinor = Value
                If mIntMinor < 0 Then mIntMinor = 0
                SetValue()
            End Set
        End Property

        ''' <summary>
        ''' enthält die Darstellung der Daten Revision-Anteil 
        ''' </summary>
        Public Property Revision() As Int16
            Get
                GetValue()
                Return mIntRev
            End Get
            Set(ByVal Value As Int16)
                mIntRev = Value
                If mIntRev < 0 Then mIntRev = 0
                SetValue()
            End Set
        End Property
        ''' <summary>
        ''' enthält die Darstellung der Daten Build-Anteil 
        ''' </summary>
        Public Property Build() As Int16
            Get
                GetValue()
                Return mIntBuild
            End Get
            Set(ByVal Value As Int16)
                mIntBuild = Value
                If mIntBuild < 0 Then mIntBuild = 0
                SetValue()
            End Set
        End Property
        ''' <summary>
        ''' enthält die Darstellung der Daten  als String Major.Minor.Rev.Build
        ''' </summary>
        Public Property VersionString() As String
            Get
                Return mIntMajor.ToString & "." & mIntMinor.ToString & "." & mIntRev.ToString & "." & mIntBuild.ToString
            End Get
            Set(ByVal Value As String)
                Try
                    mIntBuild = 0
                    mIntMajor = 0
                    mIntMinor = 0
                    mIntRev = 0
                    Dim s As String()
                    s = Value.Split(".".ToCharArray()(0))
                    mIntMajor = Int16.Parse(s(0))
                    mIntMinor = Int16.Parse(s(1))
                    mIntRev = Int16.Parse(s(2))
                    mIntBuild = Int16.Parse(s(3))
                Catch ex As Exception
                    'mitgelieferten Wert ignorieren, wenn Konvertierung nicht erfolgreich
                Finally
                    SetValue()
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Setzt die Versionsanteile als Text in das Datenfeld
        ''' </summary>
        Private Sub SetValue()
            Dim enc As ASCIIEncoding = New ASCIIEncoding
            MyBase.Value = enc.GetBytes(mIntMajor.ToString & "." & mIntMinor.ToString & "." & mIntRev.ToString & "." & mIntBuild.ToString)
        End Sub

        ''' <summary>
        ''' Liest die Versionsanteile aus der String der Daten
        ''' </summary>
        Private Sub GetValue()
            Dim ms As String = New ASCIIEncoding().GetString(MyBase.Value)
            Dim strS As String()
            strS = ms.Split(".".ToCharArray()(0))
            mIntMajor = Int16.Parse(strS(0))
            mIntMinor = Int16.Parse(strS(1))
            mIntRev = Int16.Parse(strS(2))
            mIntBuild = Int16.Parse(strS(3))
        End Sub
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 09 - MD5Hash
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiMD5Hash
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiMD5)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As String)
            MyBase.New(DapTlvDataTypes.AsciiMD5)
            Me.Value = Value
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiMD5)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As String, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiMD5)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable Property Value() As String
            Get
                Try
                    Return New ASCIIEncoding().GetString(MyBase.Value)
                Catch ex As Exception
                    Return ""
                End Try

            End Get
            Set(ByVal Value As String)
                If Value Is Nothing = True Then
                    MyBase.Value = Nothing
                Else
                    MyBase.Value = New ASCIIEncoding().GetBytes(Value)
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eigenschaft für den Typ 10 - IpUc
    ''' </summary>
    <Serializable()> _
    Public Class DAPTLVAsciiIPuc
        Inherits DAP_BASE_TVL
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New()
            MyBase.New(DapTlvDataTypes.AsciiIP)
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten
        ''' </summary>
        Public Sub New(ByVal Value As String)
            MyBase.New(DapTlvDataTypes.AsciiIP)
            Me.Value = Value
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe des Tags 
        ''' </summary>
        Public Sub New(ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiIP)
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Konstruktor mit Übergabe der Daten und des TAGS
        ''' </summary>
        Public Sub New(ByVal Value As String, ByVal TAG As Integer)
            MyBase.New(DapTlvDataTypes.AsciiIP)
            Me.Value = Value
            TAGdec = TAG
        End Sub
        ''' <summary>
        ''' Eigenschaft für den Zugriff auf den Datentyp
        ''' </summary>
        Public Overloads ReadOnly Property DataType() As DapTlvDataTypes
            Get
                Return MyBase.DataType
            End Get
        End Property

        ''' <summary>
        ''' Eigenschaft zum Zugriff auf die Daten
        ''' </summary>
        Public Overloads Overridable Property Value() As String
            Get
                Try
                    Return New UnicodeEncoding().GetString(MyBase.Value)
                Catch ex As Exception
                    Return ""
                End Try

            End Get
            Set(ByVal Value As String)
                If Value Is Nothing = True Then
                    MyBase.Value = Nothing
                Else
                    MyBase.Value = New UnicodeEncoding().GetBytes(Value)
                End If
            End Set
        End Property
    End Class
#End Region

End Namespace
