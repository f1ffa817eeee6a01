' Defines the two contracts of the work handler: a worker that runs a work function, and a creator
' that hands out workers. WorkFunction comes in three forms. One takes a raw request object, one
' takes a task handler by reference, and one takes a task handler plus an extra result by
' reference. A database connection, a logger, exception state and a stop flag go with each worker.
#Region " --- Imports "


Imports System

#End Region

Namespace WorkHandler

#Region " --- Interface & Delegates "


  Public Interface IQuavitoWHWorkFctnInterface

    Property DbConn() As Object
    ReadOnly Property DbConnReconnected() As Boolean


    ReadOnly Property HasException() As Boolean
    ReadOnly Property LastException() As Exception

    WriteOnly Property Logger() As Object
    ReadOnly Property IsStopped() As Boolean

    Property StopWork() As Boolean

    ' Version1: simple -> OutputObj->WorkFunction(InputObj)
    Function WorkFunction(ByVal Request As Object) As Object
    ' Version2: Simplified Task-Handler -> OutputObj->WorkFunction(ReqTask,ref AddResult)
    Function WorkFunction(ByRef RqstTsk As QuavitoWHReqTaskHandler) As Boolean
    ' Version3: Task-Handler -> OutputObj->WorkFunction(ReqTask,ref AddResult)
    Function WorkFunction(ByRef RqstTsk As QuavitoWHReqTaskHandler, ByRef AddResult As Object) As Boolean


  End Interface

  ''' <summary>
  ''' Each GetWorker overload returns a worker, built from either a raw request or a task handler;
  ''' the overloads with IsOk also report a flag by reference.
  ''' </summary>
  Public Interface IQuavitoWHWorkerCreatorInterface

    Function GetWorker(ByVal Request As Object) As IQuavitoWHWorkFctnInterface
    Function GetWorker(ByVal Request As Object, ByRef IsOk As Boolean) As IQuavitoWHWorkFctnInterface
    Function GetWorker(ByVal RqstTsk As QuavitoWHReqTaskHandler) As IQuavitoWHWorkFctnInterface
    Function GetWorker(ByVal RqstTsk As QuavitoWHReqTaskHandler, ByRef IsOk As Boolean) As IQuavitoWHWorkFctnInterface

    Property Logger() As Object


  End Interface

#End Region


End Namespace
