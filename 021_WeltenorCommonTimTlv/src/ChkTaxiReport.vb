''' <summary>
''' Declares the public class ChkTaxiReport here without adding any members, fields or behaviour.
''' </summary>
Public Class ChkTaxiReport

End Class
