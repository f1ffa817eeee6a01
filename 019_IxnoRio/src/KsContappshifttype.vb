''' <summary>
''' Shift types as the database stores them (TmxShiftRepairItem.ShiftTypeDB, 0 while no shift is
''' open): RpSchicht marks a shift that the shift repair (ucShiftRepS) writes.
''' </summary>
Public Enum KsContappshifttype
  RpSchicht = 1
End Enum
