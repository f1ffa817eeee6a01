''' <summary>
''' Declares the public class ucChldDrvLic with an empty body.
''' </summary>
Public Class ucChldDrvLic

End Class
