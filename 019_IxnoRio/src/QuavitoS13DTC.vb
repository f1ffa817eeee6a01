''' <summary>
''' Export kinds that the CSV export screen (ucChld_ExpCsvOther) sends to the server as ExpMode
''' (QuavitoGateWayAccess.GetShiftExportData3): 4 is the universal export (Export2Csv3) and 10
''' TaxiCom V2 (ExportTCv2); the other kinds go through Export2Csv2.
''' </summary>
Public Class QuavitoS13DTC

  Public Enum QuavitoExptDataCsv
    QuavitoExptRAW = 0
    QuavitoExptCsvTCom = 1
    QuavitoExptQuavito = 4
    QuavitoExptQuavitoExcel = 5
    QuavitoExptCsvTCom2 = 10
  End Enum

End Class
