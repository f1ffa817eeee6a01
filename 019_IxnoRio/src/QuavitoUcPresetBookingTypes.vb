''' <summary>
''' Grouped in tens: 0-3 correction and receipts, 10-13 transports, 20-22 payments, 30-34 other
''' payments.
''' </summary>
Friend Enum QuavitoUcPresetBookingTypes    As Integer
    Cancel = 0  'Storno-Korrektur; Standard für Forward-Erhalten-buchen
    AddWithReducedVat = 1   'Erhalten 10%
    AddWithFullVat = 2      'Erhalten 20%
    AddWithoutVat = 3       'Erhalten 0%
    SickPersonTrans = 10    'KfKat 1
    SickPersonTransFull = 11    'KfKat 2; Vollbeförderung
    DeliveryTrans = 12          'KfKat 3
    StudentTrans = 13           'KfKat 7
    SubtractWithReducedVat = 20 'Zahlung 10%
    SubtractWithFullVat = 21    'Zahlung 20%
    SubtractWithoutVat = 22     'Zahlung 0%
    VoucherPayment = 30         'Gutscheinzahlung
    Salary = 31                 'Lohnzahlung
    SalaryPerc = 32             'Lohnzahlung am %-Konto
    Fuel = 33                   'KfToken-Zahlung
    ''' <summary>
    ''' Same note as Fuel; only the value tells them apart.
    ''' </summary>
    FuelAddData = 34            'KfToken-Zahlung
End Enum
