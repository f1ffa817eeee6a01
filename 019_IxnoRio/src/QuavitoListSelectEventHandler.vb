''' <summary>
''' Declares the list-selection handler signature and main-selection args holding an ID never below
''' -1 and an optional function string, trimmed when supplied.
''' </summary>
Friend Delegate Sub QuavitoListSelectEventHandler(ByVal Sender As Object, ByVal e As QuavitoListSelectionEventArgs)

Friend Class QuavitoMainSelectEventArgs
    Inherits EventArgs
    Private _SelID As Integer = -1
    Private _SelFctn As String = String.Empty
    Friend Sub New(ByVal xSelID As Integer)
        _SelID = xSelID
        ' Any ID below -1 becomes -1, so -5 gives -1; -1 is also the field default.
        If _SelID < -1 Then _SelID = -1
    End Sub
    Friend Sub New(ByVal xSelID As Integer, ByVal xSelFct As String)
        _SelID = xSelID
        If _SelID < -1 Then _SelID = -1
        ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
        ' SelFctn never returns Nothing.
        _SelFctn = (String.Empty & xSelFct).Trim
    End Sub
    Friend ReadOnly Property SelID() As Integer
        Get
            Return _SelID
        End Get
    End Property
    Friend ReadOnly Property SelFctn() As String
        Get
            Return _SelFctn
        End Get
    End Property
End Class
