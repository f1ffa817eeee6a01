''' <summary>
''' 			KassenSichV, Tag-Definition
''' </summary>
Public Enum TimTags As Byte ' Max 256 Tags, 8bit ergibt 1 Byte nach 256 entsteht eine Überleitzzahl
	'Nutzdatentags
	QUAVITO_TAG_FREE						= CByte(&H00)	' kann nicht eingesetzt werden, noch das Ende da alles ungleich 0 ist, so kann man to string überspringen
	''' <summary>
	''' Item data tags occupy 0xA0 to 0xB6. Every code must fit the Byte base type, so 0xFF is the
	''' highest possible tag.
	''' </summary>
	Item_Quantity						= CByte(&HA0)	' A0 = 160			' Item Menge/Mengenangabe
	Item_Unit							= CByte(&HA1)	' A1 = 161			' ME	Maßeinheiten	( IT1 zur Menge muss immer vorausgehen)
	Item_Name							= CByte(&HA2)	' A2 = 162			' Zeichenkette, Warenbezeichnung oder Bestellwert
	''' <summary>
	''' Codes 0xA3 to 0xA9 are unassigned, so a byte in that range converts to no named member.
	''' </summary>
	Item_Discount_Surcharge				= CByte(&HAA)	' AA = 170			' Item Rabatt /Zuschlag in Cent
	Item_Voucher						= CByte(&HAB)	' AB = 171			' IT4  Gutschein  einzulösender Wert
	''' <summary>
	''' The six price tags are consecutive, so price n is 0xB0 plus n. For example, price 3 is 0xB3.
	''' </summary>
	Item_Price_1						= CByte(&HB1)	' B1 = 177			' IP1	Preis 1 incl.Ust in Cent
	Item_Price_2						= CByte(&HB2)	' B2 = 178			' IP2	Preis 2 incl.Ust in Cent
	Item_Price_3						= CByte(&HB3)	' B3 = 179			' IP3	Preis 3 incl.Ust in Cent
	Item_Price_4						= CByte(&HB4)	' B4 = 180			' IP4	Preis 4 incl.Ust in Cent
	Item_Price_5						= CByte(&HB5)	' B5 = 181			' IP5	Preis 5 incl.Ust in Cent
	Item_Price_6						= CByte(&HB6)	' B6 = 182			' IP6	Preis 6 incl.Ust in Cent
	'Kontrolldatentags
	TIM_Lifecycle						= CByte(&HC0)	' C0 = 192			' CS0	Lebenszyklus-Status
	''' <summary>
	''' Control data runs without gaps from 0xC0 up to 0xD3.
	''' </summary>
	TIM_Serial_No						= CByte(&HC1)	' C1 = 193			' CS1	TIM-Seriennummer, Fabrikationsnummer
	TIM_Version							= CByte(&HC2)	' C2 = 194			' CS2	Version der Firmware (whs,bl,sig,cppver)
	TIM_Transport_Pin					= CByte(&HC3)	' C3 = 195			' CS3	PIN-Code, bei Inbetriebnamme"
	TIM_TP_ID							= CByte(&HC4)	' C4 = 196			' CS4	Technischer Partner und sein Id (Hersteller und Id bei Registrierung)
	TIM_TP_ID_No						= CByte(&HC5)	' C5 = 197			' CS5	Technischer Id, idR die Finanzamts-registrierungsnummer (AppVersNo bei Initialisierung)
	TIM_Operator						= CByte(&HC6)	' C6 = 198			' CS6	Bedienungssystem (Anwendungssoftware)
	TIM_Hash_Trans_Items				= CByte(&HC7)	' C7 = 199			'	Hash über Transaktionsdaten der ersten  200 Zeichen
	TIM_Currency						= CByte(&HC8)	' C8 = 200			'	CS9	Währungskurzzeichen ISO-Standard
	TIM_Vat_AddOn						= CByte(&HC9)	' C9 = 201
	TIM_Traning							= CByte(&HCA)	' CA = 202
	'Protokolldaten-Kontroll
	TIM_Seq_No_Trans					= CByte(&HCB)	' CB = 203			'	Transaktionsfortschaltnummer (im Hintergrund fortlaufend, bei RKSV&LType=1 @Receipt @CbcEx)
	TIM_Seq_No_Rep						= CByte(&HCC)	' CC = 204			'	Berichtsfortschaltnummer (Transaktionszählnummer für ich Wiederholen (Log))
	TIM_Date							= CByte(&HCD)	' CD = 205			'	Datum der Transaktion (in der Form: JJJJMMTT, ansonsten in den Optionen!)
	TIM_Time							= CByte(&HCE)	' CE = 206			'	Zeit der Transaktion (Oftmals ohne Sekunden HHMMSS)
	TIM_Month							= CByte(&HCF)	' CF = 207			'	Monat des Auswertestarts
	TIM_Month_Start						= CByte(&HD0)	' D0 = 208			'	Start - Monat 2bit Quartal selbst (z.B. 1 jan-mar, 4 okt-dez)
	TIM_Month_End						= CByte(&HD1)	' D1 = 209			'	End - Monat 2bit Quartal selbst (z.B. 3 jan-mar, 0 okt-dez)
	TIM_Seq_No_Trans_First				= CByte(&HD2)	' D2 = 210			'	Transaktions Fortschalt -Startnummer (pos 1)
	TIM_Seq_No_Trans_Last				= CByte(&HD3)	' D3 = 211			'	Transaktions Fortschalt -Endnummer (pos 2)
	'Abrechnungs-Kontroll
	TIM_Turnover						= CByte(&HD8)	' D8 = 216			' CA0	Umsatzzähler
	''' <summary>
	''' Turnover counters start at 0xD8, leaving 0xD4 to 0xD7 unassigned between the sequence and
	''' turnover groups.
	''' </summary>
	TIM_Turnover_Neg					= CByte(&HD9)	' D9 = 217			' CA1	Umsatzzähler Retouren-Summe
	TIM_Turnover_Vat					= CByte(&HDA)	' DA = 218			' CA2	Umsatzsteuer-Summe
	TIM_Turnover_Vat_Rate				= CByte(&HDB)	' DB = 219			' CA3	Umsatzsteuerrate
	TIM_Turnover_Counter				= CByte(&HDC)	' DC = 220			' CA4	Umsatzzähler - Extra
	TIM_Turnover_Overflow				= CByte(&HDD)	' DD = 221			' CA5	Umsatzzähler - Überlaufzähler
	TIM_Turnover_Vat_Changed			= CByte(&HDE)	' DE = 222			' CA6	Umsatzsteuer geändert
	'Abrechnungsdaten-Kontroll
	TIM_Cont_Vat_1						= CByte(&HE1)	' E1 = 225			' CAS1	Gesamter Buchungsbetrag mit Umsatzsteuer "Normalsteuersatz" (20%)
	''' <summary>
	''' Tax totals start at 0xE1, and 0xE0 is unassigned.
	''' </summary>
	TIM_Cont_Vat_2						= CByte(&HE2)	' E2 = 226			' CAS2	Gesamter Buchungsbetrag mit Umsatzsteuer "Ermäßigter Steuersatz 1" (10%)
	TIM_Cont_Vat_3						= CByte(&HE3)	' E3 = 227			' CAS3	Gesamter Buchungsbetrag mit Umsatzsteuer "Ermäßigter Steuersatz 2" (13%)
	TIM_Cont_Vat_4						= CByte(&HE4)	' E4 = 228			' CAS4	Gesamter Buchungsbetrag mit Umsatzsteuer Durchschnittssteuersatz für landwirtschaftliche Betriebe (10,7%) Dzt. Parkgebühr, Taxameter
	TIM_Cont_Vat_5						= CByte(&HE5)	' E5 = 229			' CAS5	Besonderer Steuersatz (0%)
	TIM_Cont_Vat_6						= CByte(&HE6)	' E6 = 230			' CAS6
	TIM_Cont_Third_Party				= CByte(&HE7)	' E7 = 231			' CAS7	Summe Rechnungsbeträge
	TIM_Cont_Deliverynote				= CByte(&HE8)	' E8 = 232			' CAS8	Summe Lieferscheinbeträge
	TIM_Cont_Training					= CByte(&HE9)	' E9 = 233			' CAS9	Summe Trainingsbeträge
	''' <summary>
	''' These two codes sit below 0xA0, so a range check over 0xA0 to 0xE9 does not include them.
	''' </summary>
	TIM_HASH_TRANS						= CByte(&H9A)	' 9A = 154			' CS6 Hash mit abgekürztem Betrag am Ende
	TIM_SIGNATURE						= CByte(&H9E)	' 9E = 158			' CS7 Signatur (macht nur mit OverApp Sinn)
End Enum
