Imports System.Collections.Concurrent
Imports System.Threading

''' <summary>
''' The one STA thread on which the tests show windows: Mono's Windows Forms keeps one X connection for
''' the process and is not safe with windows made on several threads, so the GUI tests hand their work
''' to this thread, one after another.
''' </summary>
Friend NotInheritable Class UiThread

    Private Shared ReadOnly Work As New BlockingCollection(Of Action)
    Private Shared ReadOnly Worker As Thread = StartWorker()

    Private Shared Function StartWorker() As Thread
        Dim t As New Thread(Sub()
                                For Each act As Action In Work.GetConsumingEnumerable()
                                    act()
                                Next
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Return t
    End Function

    ''' <summary>Runs act on the UI thread and waits for it; what act throws is thrown here.</summary>
    Friend Shared Sub Run(ByVal act As Action, Optional ByVal timeoutMs As Integer = 120000)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim(False)
        Work.Add(Sub()
                     Try
                         act()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         ' What the test's windows left (graphics of X windows among them) is finalized now,
                         ' while this thread waits, and not later beside another test's X calls.
                         GC.Collect()
                         GC.WaitForPendingFinalizers()
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(timeoutMs) Then Throw New TimeoutException("UI thread did not finish")
        If failure IsNot Nothing Then Throw New Exception("UI run failed: " & failure.ToString, failure)
    End Sub

End Class
