' A BackgroundWorker subclass that re-raises its progress and completion notifications through its
' own events, so that each handler runs on a chosen thread. Both overridden hooks pass the event's
' delegate, a sender/args pair and the dispatcher captured at construction to one shared routine.
' On each raise, that routine routes every handler through the dispatcher, through a handler
' target implementing ISynchronizeInvoke, or calls it directly. A handler that throws is logged to
' debug output, and the remaining handlers still run.
Option Explicit On
Imports System.ComponentModel
Imports System.Threading.Thread
Imports System.Threading

Public Class BackgroundWorkerThreadSafe
    Inherits BackgroundWorker

    Public Event ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
    Public Event RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

    ''' <summary>
    ''' Nothing means no explicit dispatcher, so the ISynchronizeInvoke search or a direct call is
    ''' used instead.
    ''' </summary>
    Dim m_ExplicitDispatcher As System.Windows.Threading.Dispatcher = Nothing


    ''' <summary>
    ''' MyBase.OnProgressChanged is not called, so handlers attached to the base class's event are
    ''' not raised here.
    ''' </summary>
    Protected Overrides Sub OnProgressChanged(ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ' ProgressChangedEvent is the delegate field VB generates for the event, and it is Nothing
        ' while no handler is attached.
        RaiseEventAndExecuteItInAnExplicitOrUIThread(ProgressChangedEvent, New Object() {Me, e}, m_ExplicitDispatcher)
    End Sub


    Protected Overrides Sub OnRunWorkerCompleted(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        RaiseEventAndExecuteItInAnExplicitOrUIThread(RunWorkerCompletedEvent, New Object() {Me, e}, m_ExplicitDispatcher)
    End Sub


    ''' <summary>
    ''' This is the only constructor, so callers must pass a dispatcher, which may be Nothing.
    ''' </summary>
    Sub New(ByVal ExplicitDispatcher As System.Windows.Threading.Dispatcher)
        m_ExplicitDispatcher = ExplicitDispatcher
    End Sub


    ''' <summary>
    ''' Calls each subscriber of _event with args: through the explicit dispatcher if one is given, else
    ''' through the first subscriber that implements ISynchronizeInvoke, else on the raising thread.
    ''' </summary>
    Private Shared Sub RaiseEventAndExecuteItInAnExplicitOrUIThread(ByVal _event As System.MulticastDelegate, ByVal args() As Object, ByVal ExplicitThreadSynchronizationDispatcher As Windows.Threading.Dispatcher)
        If _event IsNot Nothing Then
            If _event.GetInvocationList().Length > 0 Then
                Dim synchronizedControl As ISynchronizeInvoke = Nothing


                Dim subscriber As System.MulticastDelegate
                For Each subscriber In _event.GetInvocationList
                    ' The search stops at the first match, which then serves that handler and
                    ' every later one in this raise. With handlers A (plain object), B
                    ' (ISynchronizeInvoke) and C, A runs directly, while B and C are marshalled
                    ' through B.
                    If ExplicitThreadSynchronizationDispatcher Is Nothing AndAlso synchronizedControl Is Nothing AndAlso GetType(ISynchronizeInvoke).IsAssignableFrom(subscriber.Target.GetType) AndAlso subscriber.Target.GetType.IsAbstract = False Then
                        '. Find one for implicit thread synchronization
                        Try
                            synchronizedControl = CType(subscriber.Target, ISynchronizeInvoke)
                        Catch ex As Exception
                            Debug.WriteLine(ex.ToString)
                            synchronizedControl = Nothing
                        End Try
                    End If

                    If ExplicitThreadSynchronizationDispatcher IsNot Nothing Then
                        Try
                            ' Dispatcher.Invoke is synchronous, so the raising thread waits until
                            ' the handler finishes on the dispatcher's thread.
                            ExplicitThreadSynchronizationDispatcher.Invoke(subscriber, args)
                        Catch ex As Exception
                            Debug.WriteLine(ex.ToString)
                            '. Thread already finished....
                        End Try
                    Else
                        If synchronizedControl Is Nothing Then
                            Try
                                ' No marshalling target was found, so the handler runs on the
                                ' thread that raised the event.
                                subscriber.DynamicInvoke(args)
                            Catch ex As Exception
                                Debug.WriteLine(ex.ToString)
                                '. Thread already finished....
                            End Try
                        Else
                            Try
                                ' ISynchronizeInvoke.Invoke also blocks the raising thread until
                                ' the handler returns.
                                synchronizedControl.Invoke(subscriber, args) '. This is going to be called on the thread which created the Control (normally should be: UI thread)
                            Catch ex As Exception
                                Debug.WriteLine(ex.ToString)
                                '. Thread already finished....
                            End Try
                        End If
                    End If
                Next
            End If
        End If

    End Sub 'RaiseEventAndExecuteItInAnExplicitOrUIThread



End Class
