''' <summary>
''' Declares the public class ucChldPersBetr; this body adds no members.
''' </summary>
Public Class ucChldPersBetr

End Class
