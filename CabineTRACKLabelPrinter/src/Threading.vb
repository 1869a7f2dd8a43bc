Imports System.Threading

Namespace Global.RenleTro.Threading

    ''' <summary>
    ''' A device or server connection that works on a thread of its own: Run loops until Stop is
    ''' called.
    ''' </summary>
    Public MustInherit Class ThreadedControl

        Protected ReadOnly StopRequested As New ManualResetEvent(False)

        Public MustOverride Sub Run()

        Public Sub [Stop]()
            StopRequested.Set()
        End Sub

    End Class

    Public NotInheritable Class ThreadManager

        Private Shared ReadOnly _threads As New Dictionary(Of ThreadedControl, Thread)

        Public Shared Sub StartNewThread(ByVal Control As ThreadedControl)
            Dim worker As New Thread(AddressOf Control.Run) With {.IsBackground = True, .Name = Control.GetType().Name}
            SyncLock _threads
                _threads(Control) = worker
            End SyncLock
            worker.Start()
        End Sub

        ''' <summary>
        ''' Asks each control to stop and waits for its thread; one that does not end within two
        ''' seconds is aborted.
        ''' </summary>
        Public Shared Sub KillAllRunningThreads(ByVal Controls() As ThreadedControl)
            For Each control As ThreadedControl In Controls
                If control Is Nothing Then Continue For
                control.Stop()
                Dim worker As Thread = Nothing
                SyncLock _threads
                    If _threads.TryGetValue(control, worker) Then _threads.Remove(control)
                End SyncLock
                If worker IsNot Nothing AndAlso Not worker.Join(2000) Then worker.Abort()
            Next
        End Sub

    End Class

End Namespace
