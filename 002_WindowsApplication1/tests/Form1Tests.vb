Imports System.Collections.Concurrent
Imports System.Threading

Public Class Form1Tests

    <Fact>
    Public Sub ShownForm_TextBoxIsWrittenByTheBackgroundWorker_ThroughTheWindowsThread()
        ' As under a debugger: a control touched from another thread throws.
        Control.CheckForIllegalCrossThreadCalls = True
        ' CheckForIllegalCrossThreadCalls is process-wide, so the Finally resets it even when the
        ' wait times out, keeping later tests unaffected.
        Try
            Using running As New RunningForm1()
                running.SeenUntil("TextBox1", "hello from background worker")
            End Using
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
    End Sub

    <Fact>
    Public Sub Click_WritesFromTheMainThread_ThenFromTheBackgroundThreadThroughInvoke()
        Using running As New RunningForm1()
            running.SeenUntil("TextBox1", "hello from background worker")
            ' The clock starts just before the click, so the elapsed time measures
            ' click-to-background-write.
            Dim clock = Stopwatch.StartNew()
            running.Act(Sub(f) CType(f.Controls("setTextSafeBtn"), Button).PerformClick())
            ' Act's Invoke returns only after the click handler finishes, so the main thread's
            ' write is already visible here without polling.
            Assert.Equal("Written by the main thread.", running.Read(Function(f) f.Controls("TextBox1").Text))
            Assert.Equal("Written by the main thread.", running.Read(Function(f) f.Controls("Label1").Text))

            running.SeenUntil("TextBox1", "Written by the background thread. (Invoke)")
            ' The background write must arrive between 3.9 and 10 seconds after the click.
            Assert.InRange(clock.Elapsed.TotalSeconds, 3.9, 10)
            running.SeenUntil("Label1", "Written by the background thread. (Invoke)")
        End Using
    End Sub

    <Fact>
    Public Sub RunWorkerAsync_HandsTheArgumentToEachHandler_OffTheUIThread()
        Using running As New RunningForm1()
            ' A concurrent queue is used because the handlers enqueue from worker threads while
            ' this thread reads Count.
            Dim calls As New ConcurrentQueue(Of Tuple(Of Object, Integer))
            ' Read runs the lambda on the form's thread, so this is the loop thread's id.
            Dim uiThread = running.Read(Function(f) Thread.CurrentThread.ManagedThreadId)
            ' The worker is created and started inside Act, on the loop thread.
            running.Act(Sub(f)
                            Dim worker As New ThreadSafeBackgroundWorker()
                            ' Two handlers are subscribed, so the run must hand the argument to
                            ' both.
                            For i = 1 To 2
                                AddHandler worker.DoWork, Sub(sender, e) calls.Enqueue(Tuple.Create(e.Argument, Thread.CurrentThread.ManagedThreadId))
                            Next
                            worker.RunWorkerAsync("the argument")
                        End Sub)

            Dim clock = Stopwatch.StartNew()
            ' The handlers run asynchronously, so this polls for up to 10 s and stops as soon as
            ' both calls are recorded.
            While calls.Count < 2 AndAlso clock.Elapsed.TotalSeconds < 10
                Thread.Sleep(20)
            End While
            Assert.Equal(2, calls.Count)
            For Each c In calls
                Assert.Equal("the argument", c.Item1)
                ' Each handler must have run on a thread other than the loop thread.
                Assert.NotEqual(uiThread, c.Item2)
            Next
        End Using
    End Sub

End Class
