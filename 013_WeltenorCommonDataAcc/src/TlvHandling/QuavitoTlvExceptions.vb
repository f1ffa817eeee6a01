Namespace TlvHandling


    ''' <summary>Allgemeine Ausnahme im Bereich der TLV-Behandlung</summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-12", "1.0.0")> _
    <Serializable()> _
    Public Class QuavitoTlvGeneralException
        Inherits Exceptions.TmxBaseFctnException


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvGeneralException abgeleiteten Klasse </summary>
        Public Sub New()
            ' Base type for TLV errors. QuavitoTlvSerializeException derives from it, while
            ' QuavitoTlvInvalidTypeException and QuavitoTlvInvalidTagIDException derive from
            ' QuavitoBaseFctnException directly, so catching this type does not catch those two.
            MyBase.New("Allgemeine Ausnahme bei der TLV-Behandlung")
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvGeneralException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvGeneralException abgeleiteten Klasse.</summary>
        '''<param name="Message">Auszugebene Meldung</param>
        ''' <param name="Function">Funktion oder Bereich in der/dem die Ausnahme eingetreten ist</param>
        Public Sub New(ByVal [Message] As String, ByVal [Function] As String)
            MyBase.New(Message, [Function])
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvGeneralException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal [Message] As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvGeneralException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="Function">Funktion oder Bereich in der/dem die Ausnahme eingetreten ist</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal [Message] As String, ByVal [Function] As String, ByVal InnerException As Exception)
            MyBase.New([Message], [Function], InnerException)
        End Sub

    End Class


    ''' <summary>Allgemeine Ausnahme bei der Serializierung oder Deserialisierung von Daten (TLV-Strukturen)</summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-12", "1.0.0")> _
    <Serializable()> _
    Public Class QuavitoTlvSerializeException
        Inherits QuavitoTlvGeneralException


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvSerializeException abgeleiteten Klasse </summary>
        Public Sub New()
            ' Default message used when no text is given. A Catch for QuavitoTlvGeneralException
            ' also receives this type.
            MyBase.New("Allgemeine Ausnahme bei der Serializierung oder Deserialisierung von Daten (TLV-Strukturen)")
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvSerializeException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvSerializeException abgeleiteten Klasse.</summary>
        '''<param name="Message">Auszugebene Meldung</param>
        ''' <param name="Function">Funktion oder Bereich in der/dem die Ausnahme eingetreten ist</param>
        Public Sub New(ByVal [Message] As String, ByVal [Function] As String)
            MyBase.New([Message], [Function])
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvSerializeException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal [Message] As String, ByVal InnerException As Exception)
            MyBase.New([Message], InnerException)
        End Sub


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvSerializeException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="Function">Funktion oder Bereich in der/dem die Ausnahme eingetreten ist</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal [Message] As String, ByVal [Function] As String, ByVal InnerException As Exception)
            MyBase.New([Message], [Function], InnerException)
        End Sub

    End Class


    ''' <summary>Nicht unterstützte/zulässige Datentyp</summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-12", "1.0.0")> _
    <Serializable()> _
    Public Class QuavitoTlvInvalidTypeException
        Inherits Exceptions.TmxBaseFctnException

        ''' <summary>
        ''' Holds the trimmed type name; stays empty when a constructor without TypeDesc is used.
        ''' </summary>
        Private mStrTypeDesc As String = String.Empty


        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTypeException abgeleiteten Klasse </summary>
        Public Sub New()
            MyBase.New("Nicht unterstützter TLV-Datentyp")
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTypeException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTypeException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TypeDesc">Bezeichnung des nicht unterstützten/zulässigen Datentyps</param>
        Public Sub New(ByVal Message As String, ByVal TypeDesc As String)
            MyBase.New(Message)
            ' Concatenating with an empty string turns Nothing into an empty string before Trim.
            Me.mStrTypeDesc = ("" & TypeDesc).Trim
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTypeException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TypeDesc">Bezeichnung des nicht unterstützten/zulässigen Datentyps</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal Message As String, ByVal TypeDesc As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
            Me.mStrTypeDesc = ("" & TypeDesc).Trim
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTypeException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TypeDesc">Bezeichnung des nicht unterstützten/zulässigen Datentyps</param>
        ''' <param name="Function">Funktion oder Bereich in der/dem die Ausnahme eingetreten ist</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal [Message] As String, ByVal TypeDesc As String, ByVal [Function] As String, ByVal InnerException As Exception)
            MyBase.New([Message], [Function], InnerException)
            Me.mStrTypeDesc = ("" & TypeDesc).Trim
        End Sub


        ''' <summary>Ruft die Bezeichnung des nicht- unterstützten/erwarteten Datentyps ab/ein</summary>
        Public ReadOnly Property TypeDescription() As String
            Get
                Return mStrTypeDesc
            End Get
        End Property
    End Class


    ''' <summary>Nicht zulässige TAG-ID</summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-16", "1.0.0")> _
    <Serializable()> _
    Public Class QuavitoTlvInvalidTagIDException
        Inherits Exceptions.TmxBaseFctnException

        ''' <summary>
        ''' Two slots: index 0 holds the single or input tag ID, index 1 the expected one. A value
        ''' of 0 means no tag was given.
        ''' </summary>
        Private mIntTagID(1) As Integer

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        Public Sub New()
            MyBase.New("Die TLV-TAG-ID ist nicht zulässig/übereinstimmend/korrekt")
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TagID">Nicht zulässige, zu erwartende TAG-ID</param>
        Public Sub New(ByVal Message As String, ByVal TagID As Integer)
            MyBase.New(Message)
            ' Only the first slot is set; index 1 keeps 0, which TagIDToString shows as an empty
            ' string.
            mIntTagID(0) = TagID
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TagID">Nicht zulässige, zu erwartende TAG-ID</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal Message As String, ByVal TagID As Integer, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
            mIntTagID(0) = TagID
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TagID">Nicht zulässige, zu erwartende TAG-ID</param>
        ''' <param name="Function">Funktion oder Bereich in der/dem die Ausnahme eingetreten ist</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal [Message] As String, ByVal TagID As Integer, ByVal [Function] As String, ByVal InnerException As Exception)
            MyBase.New([Message], [Function], InnerException)
            mIntTagID(0) = TagID
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TagID1">Nicht zulässige, Eingabedaten-TAG-ID</param>
        ''' <param name="TagID2">Nicht zulässige, zu erwartende TAG-ID</param>
        Public Sub New(ByVal Message As String, ByVal TagID1 As Integer, ByVal TagID2 As Integer)
            MyBase.New(Message)
            mIntTagID(0) = TagID1
            mIntTagID(1) = TagID2
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TagID1">Nicht zulässige, Eingabedaten-TAG-ID</param>
        ''' <param name="TagID2">Nicht zulässige, zu erwartende TAG-ID</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal Message As String, ByVal TagID1 As Integer, ByVal TagID2 As Integer, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
            mIntTagID(0) = TagID1
            mIntTagID(1) = TagID2
        End Sub

        ''' <summary>Initialisiert eine neue Instanz der von QuavitoTlvInvalidTagIDException abgeleiteten Klasse </summary>
        ''' <param name="Message">Auszugebene Meldung</param>
        ''' <param name="TagID1">Nicht zulässige, Eingabedaten-TAG-ID</param>
        ''' <param name="TagID2">Nicht zulässige, zu erwartende TAG-ID</param>
        ''' <param name="Function">Funktion oder Bereich in der/dem die Ausnahme eingetreten ist</param>
        ''' <param name="InnerException">Der Ausnahme, die diese Ausnahme ausgelöst hat, bzw. ein Nullverweis (Nothing in Visual Basic), wenn keine Ausnahme angegeben ist</param>
        Public Sub New(ByVal [Message] As String, ByVal TagID1 As Integer, ByVal TagID2 As Integer, ByVal [Function] As String, ByVal InnerException As Exception)
            MyBase.New([Message], [Function], InnerException)
            mIntTagID(0) = TagID1
            mIntTagID(1) = TagID2
        End Sub

#Region "QuavitoTlvInvalidTagIDException: public properties"
        ''' <summary>Ruft die Fehlerhafte eingelesene/oder erwartete TAG-ID ab/ein</summary>
        Default Public ReadOnly Property InvalidTagId(ByVal Index As Integer) As Integer
            Get
                ' Any index is accepted: zero or negative reads slot 0, and one or higher reads
                ' slot 1, so no IndexOutOfRangeException can occur.
                Select Case Index
                    Case Is <= 0
                        Return mIntTagID(0)
                    Case Is >= 1
                        Return mIntTagID(1)
                End Select
            End Get
        End Property
#End Region

#Region "QuavitoTlvInvalidTagIDException: public methods"
        ''' <summary>
        ''' Uses the same index rule as the default property. A tag of 0 counts as unset and gives
        ''' an empty string.
        ''' </summary>
        Public Function TagIDToString(ByVal TagIndex As Integer, ByVal AsHex As Boolean) As String
            Dim intTagID As Integer
            Select Case TagIndex
                Case Is <= 0
                    intTagID = mIntTagID(0)
                Case Is >= 1
                    intTagID = mIntTagID(1)
            End Select
            If intTagID <> 0 Then
                If AsHex Then
                    ' "X6" gives at least six uppercase hex digits, so 31 becomes "00001F". Larger
                    ' values get more digits, and a negative value shows eight, so -1 becomes
                    ' "FFFFFFFF".
                    Return intTagID.ToString("X6")
                Else
                    Return intTagID.ToString
                End If
            Else
                Return String.Empty
            End If
        End Function
#End Region
    End Class


End Namespace
