Imports System.Threading
Imports System.ComponentModel

Public Class Form1

    ' This delegate enables asynchronous calls for setting
    ' the text property on a TextBox control.
    Delegate Sub SetTextCallback(ByVal control As Control, _
                           ByVal text As String)

    ' This thread is used to demonstrate both thread-safe and
    ' unsafe ways to call a Windows Forms control.
    Private demoThread As System.Threading.Thread
    Private m_worker As ThreadSafeBackgroundWorker

    ''' <summary>
    ''' Each click starts a new thread, and earlier threads are not waited for, so several may
    ''' overwrite the fields in turn.
    ''' </summary>
    Private Sub setTextSafeBtn_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) _
            Handles setTextSafeBtn.Click

        ' The demoThread variable is global so that it can be 
        ' seen by both this procedure and ThreadProcSafe. 
        ' Remaking it (if this procedure is called repeatedly) 
        ' makes sure that there is a thread. 
        demoThread = New System.Threading.Thread(AddressOf ThreadProcSafe)

        ' Start ThreadProcSafe on a separate thread.
        demoThread.Start()

        ' The click handler runs on the window's thread, so calling SetText directly is allowed
        ' here.
        SetText(TextBox1, "Written by the main thread.")
        SetText(Label1, "Written by the main thread.")

    End Sub

    Private Sub SetText(ByVal control As Control, ByVal text As String)
        control.Text = text
    End Sub

    Private Sub ThreadProcSafe()
        ' The four-second pause leaves the main-thread text from the click visible before the
        ' background text replaces it.
        Thread.Sleep(4000)

        ' TextBox1 and Label1 are owned by the main thread, so they
        ' must be called here through a delegate.

        Dim myText As String = "Written by the background thread."
        Dim d As New SetTextCallback(AddressOf SetText)

        If TextBox1.InvokeRequired Then
            ' Invoke blocks this thread until SetText has run on the thread that owns TextBox1.
            [Invoke](d, New Object() {TextBox1, myText & " (Invoke)"})
        Else
            TextBox1.Text = myText & " (No Invoke)"
        End If

        If Label1.InvokeRequired Then
            [Invoke](d, New Object() {Label1, myText & " (Invoke)"})
        Else
            Label1.Text = myText & " (No Invoke)"
        End If

    End Sub

    Sub MyWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' DoWork runs on a thread-pool thread, so the text box is set through Invoke on its own thread.
        Me.Invoke(New SetTextCallback(AddressOf SetText), New Object() {Me.TextBox1, "hello from background worker"})
    End Sub

    ''' <summary>
    ''' This runs again whenever the window handle is recreated, starting another worker.
    ''' </summary>
    Private Sub Form1_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated

        Me.m_worker = New ThreadSafeBackgroundWorker
        AddHandler Me.m_worker.DoWork, AddressOf MyWork
        Me.m_worker.RunWorkerAsync()

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub
End Class
