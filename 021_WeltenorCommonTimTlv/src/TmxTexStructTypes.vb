''' <summary>
''' Holds twelve string constants naming TEX structure types. The value of each equals its name,
''' except TEXStateChangedPos, whose value ends in "POS". The shown code only declares them.
''' </summary>
Public Class TmxTexStructTypes
  Public Const TEXAddData As String = "TEXAddData"
  Public Const TEXLifeSign As String = "TEXLifeSign"
  Public Const TEXStateChanged As String = "TEXStateChanged"
  Public Const TEXStateChangedPos As String = "TEXStateChangedPOS"
  Public Const TEXStateChangedPF As String = "TEXStateChangedPF"
  Public Const TEXSpecialTrip As String = "TEXSpecialTrip"
  Public Const TEXEmptyTrip As String = "TEXEmptyTrip"
  Public Const TEXEmptyTripBS As String = "TEXEmptyTripBS"
  Public Const TEXBreak As String = "TEXBreak"
  Public Const TEXTrips As String = "TEXTrips"
  Public Const TEXSifts As String = "TEXSifts"
  Public Const TEXDrvAbsent As String = "TEXDrvAbsent"

End Class
