Imports System.Runtime.Remoting.Messaging

''' <summary>
''' Inherits Control only to own a window handle that BeginInvoke can post to.
''' </summary>
Public Class ThreadSafeBackgroundWorker : Inherits Control

    ''' <summary>
    ''' This event behaves in the same way as the default BackgroundWorker.DoWork event:
    ''' Any non-UI operations should be executed from within this event's handler.
    ''' PLEASE NOTE:
    ''' When the UI thread calls RunWorkerAsync, the system will call this event's 
    ''' handlers on a non-UI thread. This thread is NOT the 'UI thread'.
    ''' Any attempts to access UI controls, unless the control's Invoke()
    ''' method is used, will result in cross-thread exceptions.
    ''' </summary>
    ''' <param name="sender">Caller of the ThreadSafeBackgroundWorker</param>
    ''' <param name="e">triggered work event args</param>
    Public Event DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

    ''' <summary>
    ''' Delegate allows for an asynchronous invoke of operation for the given thread.
    ''' </summary>
    ''' <param name="sender">Caller of the ThreadSafeBackgroundWorker</param>
    ''' <param name="e">triggered work event args</param>
    Private Delegate Sub DoWorkDelegate( _
        sender As Object, _
        e As System.ComponentModel.DoWorkEventArgs)

    Private m_delegate As DoWorkDelegate = AddressOf OnDoWorkBeginAsync
    Private m_Thread As System.Threading.Thread = Nothing
    Private m_IAsyncResult As IAsyncResult = Nothing

    ''' <summary>
    ''' Handle asynchronous invocation of DoWork Event.
    ''' </summary>
    ''' <param name="e">DoWork event args, sent to DoWorkDelegate.BeginInvoke within the RunWorkerAsync method.</param>
    ''' <remarks>
    '''     This method exists due to an existing limitation of System.ComponentModel.BackgroundWorker.
    '''     The problem with the backgroundWorker is that it attempts to call the BeginInvoke method 
    '''     provided by the delegate. This allows for asynchronous calls to the background thread. 
    '''     However, the call does not allow for background worker to wait for the results.
    '''     
    '''     To solve this, we call OnDoWorkEndAsync, and discard any exceptions.
    '''     This should behave in exactly the same manner as the backgroundWorker (minus the result wait).
    '''     However, we do have the EndInvoke call that allows the user to wait until the invocation results are
    '''     ready, if they are interested.
    ''' </remarks>
    Private Sub OnDoWorkBeginAsync(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' DoWorkEvent is Nothing when no handler is subscribed, and the run then does nothing.
        If DoWorkEvent IsNot Nothing Then
            If DoWorkEvent.GetInvocationList().Length > 0 Then
                ' The invocation list is a snapshot, so handlers added after this point are not
                ' called for this run.
                For Each method As DoWorkEventHandler In DoWorkEvent.GetInvocationList()
                      ' Delegate BeginInvoke accepts only a single-target delegate, so each
                      ' handler is started separately on its own thread-pool thread. All handlers
                      ' share the same DoWorkEventArgs and may run at the same time in any order.
                      method.BeginInvoke(sender, e, AddressOf OnDoWorkEndAsync, Nothing)
                Next method
            End If
        End If
    End Sub

    ''' <summary>
    ''' OnDoWorkEndAsync cleans up aynchronous resources used during invoke.
    ''' This method should be similar to the DoWorkDelegate.EndInvoke()
    ''' </summary>
    ''' <param name="iar">IAsyncResult object passed to the gracefull shutdown method (OnDoWorkEndAsync)</param>
    ''' <remarks> The exceptions are ignored here due to the fact that the incorrectly propogated
    '''     exceptions can overflow the thread deminishing resouces. Keep in mind that 
    '''     we're running on a thread that does not respond in any way to any errors
    '''     that might occur. Had we allowed the OnDoWorkEndAsync to allow for exceptions
    '''     to propogate, they would have eventually traveled back to the original source thread.
    '''     Please note that exceptions can be handled via the DoWorkDelegate.
    ''' </remarks>
    Private Sub OnDoWorkEndAsync(ByVal iar As IAsyncResult)
        ' This callback runs on the handler's thread-pool thread. AsyncDelegate is the single
        ' handler whose BeginInvoke produced iar, so the cast holds.
        Dim result As AsyncResult = DirectCast(iar, AsyncResult)
        Dim d As DoWorkEventHandler = DirectCast(result.AsyncDelegate, DoWorkEventHandler)
        Try
            ' EndInvoke must follow every BeginInvoke to release its resources, and it rethrows
            ' the handler's exception. A failure is only written to the debug output, never
            ' reaches the UI thread, and does not stop the other handlers.
            d.EndInvoke(iar)
        Catch ex As Exception
            Debug.WriteLine(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Starts execution of a background operation. It does so by calling the delegates asynchronous 
    ''' BeginInvoke method which will in turn raise the DoWork event.
    ''' 
    ''' PLEASE NOTE:
    ''' When the UI thread calls RunWorkerAsync, the system will call the control's event handlers on a non-UI thread.
    ''' This thread is NOT the 'UI thread'. Any attempts to access UI controls, unless the control's Invoke()
    ''' method is used, will result in cross-thread exceptions.
    ''' </summary>
    Public Sub RunWorkerAsync()
        RunWorkerAsync(Nothing)
    End Sub

    ''' <summary>
    ''' Starts execution of a background operation. This overload allows for an argument to be passed to 
    ''' The DoWork event handler. 
    ''' It does so by calling the delegates asynchronous
    ''' BeginInvoke method which will in turn raise the DoWork event.
    ''' 
    ''' PLEASE NOTE:
    ''' When the UI thread calls RunWorkerAsync, the system will call the control's event handlers on a non-UI thread. 
    ''' This thread is NOT the 'UI thread'. Any attempts to access UI controls, unless the control's Invoke() method
    ''' is used, will result in cross-thread exceptions.
    ''' </summary>
    ''' <param name="argument">Some information that will be passed on to the DoWorkEvent handler</param>
    Public Sub RunWorkerAsync(ByVal argument As Object)
        ' Control.BeginInvoke posts m_delegate to the handle's thread and returns at once, so
        ' OnDoWorkBeginAsync runs on the UI thread and only the handlers run in the background.
        BeginInvoke(m_delegate, _
            Me, _
            New System.ComponentModel.DoWorkEventArgs(argument))
    End Sub


    ''' <summary>
    ''' Creates a new instance of a ThreadsafeBackgroundWorker
    ''' when this control is placed in a form or on a toolbar,
    ''' the handle for the control is automatically created.
    ''' This guarantees us of a seamless BeginInvoke.
    ''' </summary>
    Public Sub New()
        'We are not interested in this constructors operations
        'The only reason we need this is that the Controls
        'automatically create their handles on the main
        'application thread. We need the handle so that
        'BeginInvoke can be used.
        MyBase.New()
        ' Reading Handle creates the window handle on the constructing thread, which must be the
        ' UI thread; without a handle Control.BeginInvoke throws InvalidOperationException.
        Debug.WriteLine(Me.Handle.ToString("X16"))
    End Sub


End Class
