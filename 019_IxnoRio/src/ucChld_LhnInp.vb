''' <summary>
''' Keeps the percent and Euro values apart so each returns when the mode switches.
''' </summary>
Public Class ucChld_LhnInp
	'Ein Event, das dem Benutzer bei Verlassen der Eingabefelder zur Verfügung steht
	Public Shadows Event QuavitoInpBoxLeaved(ByVal Sender As Object, ByVal e As EventArgs)

	'Dieses private Feld legt den Darstellunsmodus (Prozentual/Betrag) der Eingabebox auf der Form fest
	Private _PercentMode As Boolean = True

	'War der Betragsmodus zuletzt gewählt, untsprechen die Felder für Betrag und Prozent nicht
	Private _BetrLohn As Decimal = Decimal.Zero
	Private _BetrPrz As Decimal = Decimal.Zero

	'Darstellung des Korrespondierenden RadioButtons für Ansicht Brutto / Netto
	Private _IsBrutto As Boolean = False

	'Gibt die Darstellung im Dialogfeld an.
	Public Property QuavitoPercentMode() As Boolean
		Get
			Return _PercentMode
		End Get
		Set(ByVal value As Boolean)
			' Setting the current mode again does nothing; stored values are swapped only on a
			' real change.
			If value <> _PercentMode Then
				_PercentMode = value
				' Runs before the swap so the maximum already fits the new mode when the stored
				' value is written back, e.g. 100 for percent.
				SetModeSettings()
				If _PercentMode Then
					_BetrLohn = txtVal.Value
					txtVal.Value = _BetrPrz
				Else
					_BetrPrz = txtVal.Value
					txtVal.Value = _BetrLohn
				End If
			End If
		End Set
	End Property

	Public Property QuavitoValue() As Decimal
		Get
			Return txtVal.Value
		End Get
		Set(ByVal value As Decimal)
			'Wert der versteckten Felder auf Sync halten
			If _PercentMode Then _BetrPrz = value Else _BetrLohn = value

			txtVal.Value = value
		End Set
	End Property

	Public Property QuavitoFromBrutto() As Boolean
		Get
			Return _IsBrutto
		End Get
		Set(ByVal value As Boolean)
			_IsBrutto = value
			If value Then
				rbtnBrutto.Checked = value
			Else
				rbtnNetto.Checked = (Not value)
			End If
		End Set
	End Property

	Private Sub Me_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		' Applies texts, maximum and radio state for properties set before loading.
		SetModeSettings()
	End Sub

	Private Sub SetModeSettings()
		If _PercentMode Then
			lblUnit.Text = "%"
			rbtnNetto.Text = "vom Netto"
			rbtnBrutto.Text = "vom Brutto"
			txtVal.MaximumValue = 100
		Else
			lblUnit.Text = "Euro"
			rbtnNetto.Text = "pro Schicht"
			rbtnBrutto.Text = "Gesamt"
			txtVal.MaximumValue = Decimal.MaxValue
		End If
		If _IsBrutto Then
			rbtnBrutto.Checked = True
		Else
			rbtnNetto.Checked = True
		End If
	End Sub

	Private Sub txtVal_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtVal.Leave
		RaiseEvent QuavitoInpBoxLeaved(Me, New EventArgs())
	End Sub

	Private Sub rbtnBrutto_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnBrutto.CheckedChanged, rbtnNetto.CheckedChanged
		' Handles both buttons, so _IsBrutto follows whichever one changes.
		_IsBrutto = rbtnBrutto.Checked
	End Sub


End Class
