' Stand-in for the part of WindowsBase that part 001 calls. Mono's Dispatcher.Invoke(Delegate, Object())
' throws NotImplementedException, and nothing pumps Mono's dispatcher queue from the Windows Forms
' message loop, so this Dispatcher hands each call to the SynchronizationContext of the thread it
' belongs to (in a Windows Forms program, that thread's message loop) and waits for it.
Namespace Global.System.Windows.Threading

    Public NotInheritable Class Dispatcher

        <ThreadStatic()> Private Shared s_CurrentDispatcher As Dispatcher
        Private ReadOnly m_Context As SynchronizationContext

        Private Sub New()
            m_Context = If(SynchronizationContext.Current, New SynchronizationContext())
        End Sub

        ''' <summary>
        ''' The dispatcher of the calling thread, created on first use.
        ''' </summary>
        Public Shared ReadOnly Property CurrentDispatcher() As Dispatcher
            Get
                If s_CurrentDispatcher Is Nothing Then s_CurrentDispatcher = New Dispatcher()
                Return s_CurrentDispatcher
            End Get
        End Property

        ''' <summary>
        ''' Runs method with args on this dispatcher's thread, waits for it and returns its result.
        ''' </summary>
        Public Function Invoke(ByVal method As [Delegate], ByVal ParamArray args() As Object) As Object
            Dim result As Object = Nothing
            m_Context.Send(Sub(state) result = method.DynamicInvoke(args), Nothing)
            Return result
        End Function

    End Class

End Namespace
