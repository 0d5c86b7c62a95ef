Imports System.Threading

''' <summary>
''' Shows the part's real Form1 on a running message loop and reaches it through Invoke. All forms
''' share one loop thread, as the program has one: Mono's WindowsFormsSynchronizationContext posts
''' to the first thread that ran a loop. Both parts' test projects compile this file against their
''' own Form1.
''' </summary>
Public NotInheritable Class RunningForm1
    Implements IDisposable

    Private Shared ReadOnly s_Loop As Control = StartLoop()
    Public ReadOnly Form As Form1

    Private Shared Function StartLoop() As Control
        Dim host As Control = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim loopThread As New Thread(Sub()
                                         host = New Control()
                                         host.CreateControl()
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
        loopThread.IsBackground = True
        loopThread.SetApartmentState(ApartmentState.STA)
        loopThread.Start()
        ready.WaitOne()
        Return host
    End Function

    Public Sub New()
        Form = DirectCast(s_Loop.Invoke(New Func(Of Form1)(Function()
                                                               Dim f As New Form1()
                                                               f.Show()
                                                               Return f
                                                           End Function)), Form1)
    End Sub

    Public Function Read(Of T)(ByVal getter As Func(Of Form1, T)) As T
        Return DirectCast(Form.Invoke(getter, Form), T)
    End Function

    Public Sub Act(ByVal action As Action(Of Form1))
        Form.Invoke(action, Form)
    End Sub

    ''' <summary>
    ''' Polls the text of the named control until it reads last, and returns every text seen on the way.
    ''' </summary>
    Public Function SeenUntil(ByVal name As String, ByVal last As String) As List(Of String)
        Dim seen As New List(Of String)
        Dim clock = Stopwatch.StartNew()
        Do
            Dim text = Read(Function(f) f.Controls(name).Text)
            If seen.Count = 0 OrElse seen(seen.Count - 1) <> text Then seen.Add(text)
            If text = last Then Return seen
            Thread.Sleep(20)
        Loop While clock.Elapsed.TotalSeconds < 30
        Throw New TimeoutException(name & " never read """ & last & """; seen: " & String.Join(" | ", seen))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Act(Sub(f) f.Close())
    End Sub

End Class
