''' <summary>
''' Shift data as the vehicle activity screen (ucFzgAktiv) reads it.
''' </summary>
Friend Class QuavitoShift

    ''' <summary>
    ''' Type of the last raw data record of a vehicle (QuavitoVehicleActivityData.DataTypeID), with
    ''' the record types the shift view (ucShiftInfo) names: 100 initialisation, 101 shift start,
    ''' 102 shift end, 120 trip, 201 break, 202 special trip, 203 empty trip, 204 trip between
    ''' shifts, 212 power failure, 213 driver absent. The end of a trip is the TIM transaction (1),
    ''' emptying the cash register the TIM report (2), a taximeter state change record 210.
    ''' </summary>
    Friend Enum QuavitoActivityType As Integer
        Fahrtende = 1
        leereKasse = 2
        Initialisierung = 100
        Schichtbeginn = 101
        Schichtende = 102
        Fahrt = 120
        pause = 201
        sonderfahrt = 202
        Leerfahrt = 203
        zwischenschichtfahrt = 204
        Taxameter = 210
        Strom_aus = 212
        Fahrer_abwesend = 213
    End Enum

End Class
