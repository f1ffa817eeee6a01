Imports System.Net

''' <summary>
''' The state object of an asynchronous request: RespCallback reads Request from it and stores the
''' response there, which the polling loops of SendRequestOld and IsAvailOld wait for.
''' </summary>
Friend Class TmxHttpState

  Public Request As HttpWebRequest = Nothing
  Public Response As HttpWebResponse = Nothing

End Class
