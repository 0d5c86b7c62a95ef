Imports System.ComponentModel

Public Class Form1Tests

    ''' <summary>
    ''' Final text that SeenUntil waits for in TextBox1. The distinct texts seen on the way are then
    ''' checked for the 100% step.
    ''' </summary>
    Private Const Completed As String = "worker progress changed to completed"

    ''' <summary>
    ''' The button is looked up by control name, so renaming it makes Controls return Nothing and
    ''' PerformClick throw. Act runs this on the form's own thread through Invoke.
    ''' </summary>
    Private Shared Sub ClickDoWork(ByVal f As Form1)
        CType(f.Controls("DoWorkBtn"), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Unticking cbExplicit before the click selects the auto-detecting run, as the title asserted
    ''' after it shows.
    ''' </summary>
    Private Shared Sub UntickAndClickDoWork(ByVal f As Form1)
        CType(f.Controls("cbExplicit"), CheckBox).Checked = False
        ClickDoWork(f)
    End Sub

    <Fact>
    Public Sub ExplicitRun_ShowsProgressToCompletion_IgnoresClicksWhileBusy_ThenRunsAgain()
        Using running As New RunningForm1()
            running.Act(AddressOf ClickDoWork)
            Assert.Equal("Explicitly setting UIThread for progress events.", running.Read(Function(f) f.Text))

            ' A click while the run is busy changes nothing, not even the title.
            Threading.Thread.Sleep(1000)
            ' The one-second pause gives the first run time to be busy, so this click lands
            ' mid-run. The unchanged title then proves the click was ignored.
            running.Act(AddressOf UntickAndClickDoWork)
            Assert.Equal("Explicitly setting UIThread for progress events.", running.Read(Function(f) f.Text))

            ' SeenUntil polls every 20 ms for up to 30 s and throws TimeoutException if the
            ' completed text never appears.
            Dim seen = running.SeenUntil("TextBox1", Completed)
            Assert.Contains("worker progress changed to 100%", seen)

            ' A click after completion starts a new run (AutoDetectRun follows such a run to its end).
            running.Act(AddressOf ClickDoWork)
            ' The new title proves the unticked box took effect on a fresh run.
            Assert.Equal("Auto-Detecting the UIThread for progress events.", running.Read(Function(f) f.Text))
        End Using
    End Sub

    <Fact>
    Public Sub AutoDetectRun_ShowsProgressToCompletion()
        Using running As New RunningForm1()
            running.Act(AddressOf UntickAndClickDoWork)
            Assert.Equal("Auto-Detecting the UIThread for progress events.", running.Read(Function(f) f.Text))

            Dim seen = running.SeenUntil("TextBox1", Completed)
            Assert.Contains("worker progress changed to 100%", seen)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutDispatcher_AThrowingSubscriberDoesNotStopTheNext()
        Dim worker As New BackgroundWorkerThreadSafe(Nothing) With {.WorkerReportsProgress = True}
        Dim reached As Integer = 0
        ' This subscriber always throws. If ReportProgress let the exception escape, the test
        ' would fail before the assertion.
        AddHandler worker.ProgressChanged, Sub(sender As Object, e As ProgressChangedEventArgs)
                                               Throw New InvalidOperationException("first subscriber fails")
                                           End Sub
        AddHandler worker.ProgressChanged, Sub(sender As Object, e As ProgressChangedEventArgs) reached = e.ProgressPercentage

        worker.ReportProgress(42)

        ' A value of 42 shows the second subscriber still ran after the first threw.
        Assert.Equal(42, reached)
    End Sub

End Class
