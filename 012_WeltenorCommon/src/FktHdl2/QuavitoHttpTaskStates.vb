#Region " --- Imports "


Imports System

#End Region

Namespace FktHdl2

#Region " --- QuavitoHttpTaskStates "

  ''' <summary>
  ''' Values leave gaps, and abort and dispose states lie above all working states.
  ''' </summary>
  Public Enum QuavitoHttpTaskStates

    Unknown = &H0

    '''' Object creation and init ...
    Starting = &H1
    Idle = &H2

    '''' Object is working ...
    Working = &H3

    WaitForResultRequest = &H4
    ReadyWaitForResultRequest = &H5

    IsToAbort = &H28

    '''' Object is in dispose state ...
    Disposing = &H32
    Disposed = &H3C

  End Enum

  ''' <summary>
  ''' Tracks result availability separately from the task's run state.
  ''' </summary>
  Public Enum QuavitoHttpTaskResStates As Integer

    NoResult = &H0
    ResultAvailable = &H1
    ResultRequested = &H2

  End Enum

#End Region

End Namespace
