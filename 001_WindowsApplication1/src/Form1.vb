Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Threading

Public Class Form1

    Private m_worker As BackgroundWorkerThreadSafe = Nothing

    Private Sub DoWorkBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DoWorkBtn.Click
        ' A click while a run is busy does nothing, so a running worker never gets a second set of
        ' handlers; each new run gets a fresh worker.
        If m_worker Is Nothing OrElse Not m_worker.IsBusy Then
            'This section shows how to explicitly set the UserInterface thread
            'for progress reporting events. By default the dispatch thread used 
            'is the thread that calls RunWorkerAsync(). This still works fine we use 
            'the override method described in this section when calling
            'RunWorkerAsync()
            If cbExplicit.Checked Then
                ' CurrentDispatcher belongs to the thread handling this click, which is the screen
                ' thread.
                m_worker = New BackgroundWorkerThreadSafe(Dispatcher.CurrentDispatcher())
                Me.Text = "Explicitly setting UIThread for progress events."

            Else
                m_worker = New BackgroundWorkerThreadSafe(Nothing)
                Me.Text = "Auto-Detecting the UIThread for progress events."
            End If

            m_worker.WorkerReportsProgress = True
            AddHandler m_worker.DoWork, AddressOf MyDoWork
            AddHandler m_worker.ProgressChanged, AddressOf MyProgressChanged
            AddHandler m_worker.RunWorkerCompleted, AddressOf MyRunWorkerCompleted

            m_worker.RunWorkerAsync()
        End If

    End Sub

    Public Sub MyDoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' There are 100 steps of 100 ms, so about 10 seconds of reports ending at 100%, then one
        ' more second before completion.
        For i As Integer = 1 To 100
            Thread.Sleep(100)
            m_worker.ReportProgress(i)
        Next
        Thread.Sleep(1000)
    End Sub

    Public Sub MyProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' This sets the text box directly, so it relies on the event arriving on the screen
        ' thread.
        Me.TextBox1.Text = "worker progress changed to " & e.ProgressPercentage.ToString() + "%"
    End Sub

    Public Sub MyRunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Me.TextBox1.Text = "worker progress changed to completed"
    End Sub

End Class
