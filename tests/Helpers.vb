Imports System.Net.NetworkInformation
Imports System.Text

' One server on the fixed port at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    ' Mono's Windows Forms wants a single UI thread: all the forms run on this one.
    ReadOnly Host As Form = StartHost()

    Function StartHost() As Form
        Dim h As Form = Nothing
        Control.CheckForIllegalCrossThreadCalls = True
        Dim th As New Thread(Sub()
                                 Dim f As New Form
                                 If f.Handle <> IntPtr.Zero Then h = f ' Invoke needs the handle
                                 Application.Run()
                             End Sub)
        th.IsBackground = True
        th.Start()
        Assert.True(WaitFor(Function() h IsNot Nothing))
        Return h
    End Function

    Function Start(Of T As Form)(ByVal make As Func(Of T)) As T
        Dim f As T = Nothing
        Host.Invoke(Sub()
                        f = make()
                        f.Show()
                    End Sub)
        Return f
    End Function

    Function StartServer() As Server.Form1
        Dim s As Server.Form1 = Start(Function() New Server.Form1)
        Assert.True(WaitFor(Function() IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Any(Function(p) p.Port = 9053)))
        Return s
    End Function

    Sub CloseForm(ByVal f As Form)
        If Not f.IsDisposed Then f.Invoke(New MethodInvoker(AddressOf f.Close))
    End Sub

    Sub AssertFree(ByVal port As Integer)
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        l.Stop()
    End Sub

    Function WaitFor(ByVal cond As Func(Of Boolean)) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until cond()
            If sw.ElapsedMilliseconds > 5000 Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    ' Waits until an item of the list box, cut at its first NUL, is the text.
    Function Shows(ByVal lb As ListBox, ByVal text As String) As Boolean
        Return WaitFor(Function()
                           For i As Integer = 0 To lb.Items.Count - 1
                               If CStr(lb.Items(i)).Split(ChrW(0))(0) = text Then Return True
                           Next
                           Return False
                       End Function)
    End Function

    Sub Send(ByVal c As TcpClient, ByVal text As String)
        Dim b As Byte() = Encoding.Unicode.GetBytes(text)
        c.GetStream().Write(b, 0, b.Length)
    End Sub

    ' One read, in a bounded wait; "" when the other end has closed.
    Function Receive(ByVal c As TcpClient) As String
        Dim b(8191) As Byte
        c.ReceiveTimeout = 5000
        Return Encoding.Unicode.GetString(b, 0, c.GetStream().Read(b, 0, b.Length))
    End Function
End Module
