' Fills this control's labels from one vehicle info item, passing vehicle, licence and Tim dates
' through DateToControl and copying other fields as text.
Imports Weltenor.Common.DataAcc.DataTransportClasses.Licences
Imports Weltenor.Common.QuavitoGlobalConsts

Public Class ucChldFzgStdInfo

    Friend Sub SetData(ByVal Fzg As QuavitoVehicleInfoItem)
        With Fzg
            ' DateToControl gets True for each start date (Von, From) and False for each end date
            ' (Bis, UpTo).
            DateToControl(lblFzgBis, .Bis, False)
            DateToControl(lblFzgVon, .Von, True)
            lblFzgHerst.Text = .Herst & " / " & .FzgTyp
            lblFzgKennz.Text = .Kennz.ToUpper

            lblKnzBeh.Text = .LicenceAuthority
            DateToControl(lblKnzVon, .LicenceFrom, True)
            ' For example, number 42 with label A shows as "42 / A".
            lblKnzNr.Text = .LicenceNr.ToString & " / " & .LicenceLable
            DateToControl(lblKnzBis, .LicenceUpTo, False)
            lblKnzTGeb.Text = .TarifDistrict

            DateToControl(lblTimZertBis, .TimCertUpTo, False)
            DateToControl(lblTimVon, .TimFrom, True)
            DateToControl(lblTimBis, .TimUpTo, False)
            lblTimSnr.Text = .TimSerNr
            lblTimID.Text = .TimTpID
            lblTimNr.Text = .TimTpIDNr.ToString
        End With

    End Sub
End Class
