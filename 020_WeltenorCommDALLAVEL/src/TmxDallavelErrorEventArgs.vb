''' <summary>
''' Carries the error object of a failed DALLAVEL call (the one LastDallavelError holds) to the
''' handlers of TmxApiError.
''' </summary>
Public Class TmxDallavelErrorEventArgs
  Inherits EventArgs

  Private _Error As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj

  Public Sub New(xError As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj)
    _Error = xError
  End Sub

  Public ReadOnly Property DallavelError() As Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
    Get
      Return _Error
    End Get
  End Property

End Class
