''' <summary>
''' Progress of a download: BytesRead of ContentLength (-1 when the server sends no length). A
''' handler sets Abort to stop the download.
''' </summary>
Public Class TmxDallavelProgressEventArgs
  Inherits EventArgs

  Private _BytesRead As Long
  Private _ContentLength As Long
  Private _Abort As Boolean = False

  Public Sub New(xBytesRead As Long, xContentLength As Long)
    _BytesRead = xBytesRead
    _ContentLength = xContentLength
  End Sub

  Public ReadOnly Property BytesRead() As Long
    Get
      Return _BytesRead
    End Get
  End Property

  Public ReadOnly Property ContentLength() As Long
    Get
      Return _ContentLength
    End Get
  End Property

  Public Property Abort() As Boolean
    Get
      Return _Abort
    End Get
    Set(value As Boolean)
      _Abort = value
    End Set
  End Property

End Class
