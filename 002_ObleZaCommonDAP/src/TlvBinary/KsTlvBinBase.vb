Namespace TlvBinary
<System.Serializable()> Public Class KsTlvBinBase
#Region " Maske zum Auslesen der Datenbits "
	''' <summary>
	''' Bit 31 set means the record carries no own vendor tag; IsKsTmx reads True only while it is
	''' clear.
	''' </summary>
	Private Const MaskNoKsTmx As Int32 = CType(&H80000000, Int32)
	Private Const MaskClient As Int32 = CType(&H40000000, Int32)
	''' <summary>
	''' This mask spans two bits, 28 and 29.
	''' </summary>
	Private Const MaskAscii As Int32 = CType(&H30000000, Int32)
	Private Const MaskCrypt As Int32 = CType(&H8000000, Int32)
	Private Const MaskCode2 As Int32 = CType(&H4000000, Int32)
	Private Const MaskCode1 As Int32 = CType(&H2000000, Int32)
	Private Const MaskType As Int32 = CType(&H1000000, Int32)
	''' <summary>
	''' MaskHigh keeps the flag byte (bits 24..31), MaskTagID the 24-bit tag ID (bits 0..23);
	''' together they cover the whole tag.
	''' </summary>
	Private Const MaskHigh As Int32 = CType(&HFF000000, Int32)
	Private Const MaskTagID As Int32 = CType(&HFFFFFF, Int32)
#End Region
	''' <summary>
	''' Gibt die Gesamtlänge der TAG-Header(9) informationen zurück
	''' </summary>
	''' <remarks></remarks>
	Private Const HeaderLength As UInt32 = 9
	Private mBytData As Byte() = Nothing
	Private mIntDtaTag As Integer = 0
	Protected mBytTypId As Byte = 0
	Private mDicTAGs As KsTagCollector
#Region " Deklarationen der Handler für Ereignisse "
	<Serializable()> Protected Class GetSetTlvHandlerEventArgs
		Inherits EventArgs
		Private myData As Byte()
		Private mBooIsHandled As Boolean = False
		Private mBooResOK As Boolean = False
		Private mExcept As Exception
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal Handled As Boolean)
			MyBase.New()
			mBooIsHandled = Handled
		End Sub
		Public Property IsHandled() As Boolean
			Get
				Return mBooIsHandled
			End Get
			Set(ByVal Value As Boolean)
				mBooIsHandled = Value
			End Set
		End Property
		Public Property ResultOk() As Boolean
			Get
				Return mBooResOK
			End Get
			Set(ByVal Value As Boolean)
				mBooResOK = Value
			End Set
		End Property
		Public Property OccurredException() As Exception
			Get
				Return mExcept
			End Get
			Set(ByVal Value As Exception)
				mExcept = Value
			End Set
		End Property
	End Class
	Protected Delegate Sub GetBytesNotifyHandler(ByVal sender As System.Object, ByRef e As GetSetTlvHandlerEventArgs)
	Protected Delegate Sub SetBytesNotifyHandler(ByVal sender As System.Object, ByRef e As GetSetTlvHandlerEventArgs)
#End Region
	''' <summary>Fordert den Benötigten Anteil mit seinen Daten an<br/>(hier nur ReturnValue, in den davon abgeleiteten Klassen einget es die Daten)</summary>
	Protected Event GetBytesNotify As GetBytesNotifyHandler
	''' <summary>Bietet zusätzliche Daten an<br/>
	''' Frühestens nach der Deserialisierung!<br/>
	''' oder: Es werden (in abgeleiteten Klassen) Werte komprimiert / verschlüsselt</summary>
	Protected Event SetBytesNotify As SetBytesNotifyHandler
	Public Sub New()
		MyBase.New()
	End Sub
	''' <summary>
	''' Konstruktor zum Initialisieren des Objektes mittels eines TLV-Bytearrays
	''' </summary>
	''' <param name="Data">TLV-Bytearray (alle erforderlichen Informationen werden generiert)</param>
	''' <remarks></remarks>
	Public Sub New(ByVal Data As Byte())
		MyBase.New()
		FromTlvBytes(Data)
	End Sub
	''' <summary>
	''' Die Gültige und eindeutige ID dieser Klasseninstanz
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public Property Tag() As Integer
		Get
			Return mIntDtaTag
		End Get
		Set(ByVal Value As Integer)
			mIntDtaTag = Value
		End Set
	End Property
	''' <summary>
	''' Dieses Objekt enthält einen eigenen Hersteller-TAG
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property IsKsTmx() As Boolean
		Get
			Return Not (mIntDtaTag And MaskNoKsTmx) = MaskNoKsTmx
		End Get
		Set(ByVal Value As Boolean)
			If Value Then
				' And with Integer.MaxValue (&H7FFFFFFF) clears only bit 31 and leaves all other
				' flags and the ID.
				mIntDtaTag = (mIntDtaTag And Integer.MaxValue)
			Else
				mIntDtaTag = (mIntDtaTag Or MaskNoKsTmx)
			End If
		End Set
	End Property
	''' <summary>
	''' Die Initialisierungsdaten wurden durch einen DAP-Client gesendet
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property IsClient() As Boolean
		Get
			Return ((mIntDtaTag And MaskClient) = MaskClient)
		End Get
		Set(ByVal Value As Boolean)
			If Value Then
				mIntDtaTag = (mIntDtaTag Or MaskClient)
			Else
				mIntDtaTag = (mIntDtaTag And (Not MaskClient))
			End If
		End Set
	End Property
	''' <summary>
	''' Der Dateninhalt ist geschützt 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property IsCrypted() As Boolean
		Get
			Return ((mIntDtaTag And MaskCrypt) = MaskCrypt)
		End Get
		Set(ByVal Value As Boolean)
			If Value Then
				mIntDtaTag = (mIntDtaTag Or MaskCrypt)
			Else
				mIntDtaTag = (mIntDtaTag And (Not MaskCrypt))
			End If
		End Set
	End Property
	''' <summary>Die eineindeutige ID dieses TAGs</summary>
	''' <value></value>
	''' <remarks></remarks>
	Public Property TagID() As Integer
		Get
			Return mIntDtaTag And MaskTagID
		End Get
		Set(ByVal Value As Integer)
			' IDs above &HFFFFFF lose their upper bits, e.g. &H1234567 is stored as &H234567. The
			' flag byte is kept.
			Value = Value And MaskTagID
			mIntDtaTag = mIntDtaTag And MaskHigh
			mIntDtaTag = mIntDtaTag Or Value
		End Set
	End Property
	ReadOnly Property TypeID() As Byte
		Get
			Return mBytTypId
		End Get
	End Property
	ReadOnly Property TypeIDenm() As KsTlvBinDataTypes
		Get
			Return mBytTypId
		End Get
	End Property
	''' <summary>
	''' Die Gesamtlänge des TLV-Bytearrays einschließlich des TLV-Headers
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	ReadOnly Property TotalLength() As UInt32
		Get
			' Example: a 4-byte payload gives 4 + 9 = 13.
			Return Length + HeaderLength
		End Get
	End Property
	''' <summary>
	''' Eigenschaft ohne explizite Funktionalität, stellt lediglich die Dateninhaltsgröße dar
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	ReadOnly Property Length() As UInt32
		Get
			' Own data has priority; the sub-tag collection counts only while no own data is
			' stored.
			If mBytData Is Nothing Then
				If mDicTAGs Is Nothing Then
					Return 0
				Else
					Return mDicTAGs.GetTotalLength
				End If
			Else
				Return mBytData.Length
			End If
		End Get
	End Property
	Protected Property TagDict() As KsTagCollector
		Get
			Return mDicTAGs
		End Get
		Set(ByVal Value As KsTagCollector)
			mDicTAGs = Value
		End Set
	End Property
	''' <summary>
	''' Ereignisbehafteteter Member zur Einlesung des Eigenschaftswertes von echten Kind-Klasseninstanzen
	''' </summary>
	''' <remarks></remarks>
	Protected Sub SynchronizeChilds()
		Dim e As New GetSetTlvHandlerEventArgs
		RaiseEvent GetBytesNotify(Me, e)
		If e.IsHandled Then
			If e.ResultOk Then
			End If
		End If
	End Sub
	''' <summary>
	''' Eigenschaft zum Zugriff auf den Datenbereich<br/>
	''' </summary>
	''' <remarks>Verhindert den Zugriff auf nicht vorhandene Unterlementinformationen (DICT)</remarks>
	Protected Function GetDataBytes() As Byte()
		' Always returns a copy, so changes by the caller never reach the stored data. Nothing
		' when neither own data nor sub-tags exist.
		Try
			'Dictionary auflösen:
			If mBytData Is Nothing Then
				If mDicTAGs Is Nothing Then
					Return Nothing
				Else
					Dim tmpBytArr(mDicTAGs.GetTotalLength - 1) As Byte
					Array.Copy(mDicTAGs.GetDataOfTags, tmpBytArr, tmpBytArr.Length)
					Return tmpBytArr
				End If
			Else
				Dim BytArr(mBytData.Length - 1) As Byte
				Array.Copy(mBytData, BytArr, mBytData.Length)
				Return BytArr
			End If
		Catch ex As Exception
			Return Nothing
		End Try
	End Function
	''' <summary>
	''' Eigenschaft zum Setzen des Datenbereichs<br/>
	''' Hier wird die Konsistenz und Funktionalität der Daten geprüft<br/>
	''' und niemals direkt aufgerufen,
	''' sondern stets von einer abgeleiteten Klasse mit einem konkreten Datentyp!!!
	''' </summary>
	''' <param name="BytArr">Ein ByteArray mit den Dateninhalten</param>
	''' <remarks></remarks>
	Protected Function SetDataBytes(ByVal BytArr As Byte()) As Boolean
		' The input is copied, so the caller may reuse its array. Passing Nothing clears the
		' stored data and returns False.
		Try
			Dim rtnEvent As GetSetTlvHandlerEventArgs
			'Dem Programmierer Bereinigungen ermöglichen
			mBytData = Nothing
			'Einen Verweis auf das Array beibehalten, ohne dass das übergebene beeinflusst wird
			ReDim mBytData(BytArr.Length - 1)
			'Die Werte des Übergebenen Arrays in das Interne übertragen
			Array.Copy(BytArr, mBytData, BytArr.Length)
			'Als nächstes Überprüfen der Daten:
			If Not mDicTAGs Is Nothing Then
				' With sub-tags present a SetBytesNotify handler must take the data over. Only
				' then is the own copy dropped so Length falls back to the sub-tags; otherwise
				' False is returned and the data stays.
				rtnEvent = New GetSetTlvHandlerEventArgs
				RaiseEvent SetBytesNotify(Me, rtnEvent)
				'Sonderlösung für Klassen ohne eigenem Datenbereich
				If rtnEvent.IsHandled And rtnEvent.ResultOk Then
					mBytData = Nothing
					Return True
				Else
					Return False
				End If
			Else
				Return True
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function
	''' <summary>
	''' Wandelt dieses Objekt in ein TLV-Bytearray
	''' </summary>
	''' <returns>TLV-Bytearray</returns>
	''' <remarks>Im Gegensatz zum FromTlvBytes() - Methode wird hier keine Typvalidierung ausgeführt = abgekürztes Format!</remarks>
	Public Function GetTlvBytes() As Byte()
		Dim bOk As Boolean = False
		' The result flag is dropped here; use the ByRef overload to tell a failed conversion from
		' a result.
		Return GetTlvBytes(bOk)
	End Function
	''' <summary>
	''' Wandelt dieses Objekt in ein TLV-Bytearray
	''' </summary>
	''' <param name="IsResOk">Resultflag - realisiert als ByRef</param>
	''' <returns>TLV-Bytearray</returns>
	''' <remarks>Im Gegensatz zum FromTlvBytes() - Methode wird hier keine Typvalidierung ausgeführt = abgekürztes Format!</remarks>
	Public Function GetTlvBytes(ByRef IsResOk As Boolean) As Byte()
		IsResOk = True
		Dim rtnEvent As GetSetTlvHandlerEventArgs
		Dim intLength As Integer
		Dim intOffset As Integer
		Dim bytArrRes As Byte()
		Try
			bytArrRes = Nothing
			rtnEvent = New GetSetTlvHandlerEventArgs
			' A handler may refresh the payload first; if it reports handled but not OK, Nothing
			' is returned.
			RaiseEvent GetBytesNotify(Me, rtnEvent)
			If rtnEvent.IsHandled Then
				If rtnEvent.ResultOk Then
				Else
					IsResOk = False
					Return Nothing
				End If
			End If
			'Die reine Nutzdatenlänge berechnen
			intLength = CInt(Length)
			'Den verwendeten Gesamtoffset jederzeit kennen...
			intOffset = 0
			'Hier den Headerrahmen aufspannen
			ReDim bytArrRes(8 + intLength)
			'     --- Erstellung des TAG-Headers ---
			'Als erstes in den 4 Byte breiten Bereich den TAG übertragen(0..3)
			'- schreiben passiert ähnlich zur Handhabung in Delphi -> <= 32 Bit
			Array.Copy(BitConverter.GetBytes(mIntDtaTag), bytArrRes, 4)
			'Als nächstes in den 4 Byte breiten Bereich(4..7) die Länge über tragen
			'- schreiben passiert ähnlich zur Handhabung in Delphi -> <= 32 Bit
			BitConverter.GetBytes(intLength).CopyTo(bytArrRes, 4)
			'Als Letztes in den Headerblock(TAG) den Byte einfügen, der den Typ beschreibt
			bytArrRes(8) = mBytTypId
			'Spezielle Behandlung bei der Verwendung von Sub-TAGs:
			If mBytData Is Nothing AndAlso Not mDicTAGs Is Nothing Then
				'Bis hierhin entsprechen die Längeninformationen des Container TAGs:
				intOffset = CInt(mDicTAGs.GetTotalLength)
				'Container TAG kann Nutzddaten haben oder auch nicht! Meist bei Arrays der Fall!
				If intLength > 0 Then
					' Sub-tag bytes fill the payload from index 9, right after the 9-byte header.
					' Example: 4 payload bytes give a 13-byte array.
					Array.ConstrainedCopy(mDicTAGs.GetDataOfTags, 0, bytArrRes, 9, intOffset)
				End If
			Else
				'Alles für den Kopiervorgang vorbereitet -> nun kopieren
				If intLength > 0 Then mBytData.CopyTo(bytArrRes, 9)
			End If
			Return bytArrRes
		Catch ex As Exception
			IsResOk = False
			Return Nothing
		End Try
	End Function
	''' <summary>
	''' Aufgabe dieser Methode ist es ein komplettes TLV-Bytearray in die entsprechenden Felder für die Verwaltung, Validierung und Identifizierung zu verteilen<br/>
	''' Speziell die DataBytes werden direkt weitergeleitet an die SetDataBytes() Methode
	''' </summary>
	''' <param name="TlvData">TlvByteArray</param>
	''' <returns>Ein Boolescher Wert, welcher die Validität der Daten repräsentiert</returns>
	''' <remarks></remarks>
	Public Function FromTlvBytes(ByVal TlvData As Byte()) As Boolean
		Try
			' Layout: bytes 0..3 tag with flags, 4..7 payload length, 8 type, payload from 9. An
			' array shorter than the stated length ends in False.
			mIntDtaTag = BitConverter.ToInt32(TlvData, 0)
			Dim intLength As UInt32 = BitConverter.ToUInt32(TlvData, 4)
			mBytData = Nothing
			ReDim mBytData(intLength - 1)
			' Overwrites any type byte set by a subclass constructor.
			mBytTypId = TlvData(8)
			Array.ConstrainedCopy(TlvData, 9, mBytData, 0, intLength)
			'Als Nächstes werden die eingelesenen Daten abstrakt verteilt:
			Dim rtnEvent As New GetSetTlvHandlerEventArgs
			' Raised even without sub-tags, unlike SetDataBytes; with no handler the parse counts
			' as successful.
			RaiseEvent SetBytesNotify(Me, rtnEvent)
			If rtnEvent.IsHandled Then
				Return rtnEvent.ResultOk
			Else
				Return True
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function
End Class
End Namespace
