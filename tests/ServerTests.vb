''' <summary>
''' Tests the server form through raw TcpClient connections that send the client's protocol strings
''' by hand. Join connects and then waits for ListBox1 to gain a line, so a later Send reaches a
''' running handler. The tests check that registrations are stored in cli_param and relayed to
''' earlier clients, that the user list follows registration order, that shutdown sends a notice and
''' frees port 9053, and that bad input drops only its own connection. Receive does a single read,
''' so each expected string must come from one server write arriving in one read.
''' </summary>
Public Class ServerTests
    Implements IDisposable

    ReadOnly Svr As Server.Form1 = StartServer()

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseForm(Svr)
    End Sub

    ' Connects and waits until the server has taken the connection.
    Function Join() As TcpClient
        Dim n As Integer = Svr.ListBox1.Items.Count
        Dim c As New TcpClient("127.0.0.1", 9053)
        Assert.True(WaitFor(Function() Svr.ListBox1.Items.Count > n))
        Return c
    End Function

    <Fact>
    Sub ConnectionIsShown()
        Join()
        Assert.Equal("クライアントが接続しました", Svr.ListBox1.Items(0))
    End Sub

    <Fact>
    Sub RegistrationIsStoredAndToldToEarlierClients()
        Dim a As TcpClient = Join(), b As TcpClient = Join()
        Send(b, "sysmess : 127.0.0.1,9101,user2,")
        Assert.Equal("sysmess : user127.0.0.1,9101,user2,", Receive(a))
        ' The first registration lands at index 1, so UBound(cli_param) equals the number of
        ' registrations, and the waits below rely on this.
        With Svr.cli_param(1)
            Assert.Equal("127.0.0.1 9101 user2", .cli_ip & " " & .cli_port & " " & .cli_user)
        End With
    End Sub

    <Fact>
    Sub ALeavingClientEndsItsThreadAndCutsNoOtherOff()
        Dim a As TcpClient = Join(), b As TcpClient = Join()
        Send(b, "sysmess : 127.0.0.1,9101,user2,")
        Receive(a)
        b.Close()
        Assert.True(WaitFor(Function() Not Svr.ClientAccesses(1).ClientThread.IsAlive))
        Send(a, "sysmess : 127.0.0.1,9100,user1,")
        Assert.True(WaitFor(Function() UBound(Svr.cli_param) = 2))
        Send(a, "sysmess : user")
        ' user2's entry outlives its connection, so the list still names user2, ahead of user1 in
        ' registration order.
        Assert.Equal("sysmess : user127.0.0.1,9101,user2,127.0.0.1,9100,user1,", Receive(a))
    End Sub

    <Fact>
    Sub UserListNamesEveryRegisteredClientInOrder()
        Dim a As TcpClient = Join()
        Send(a, "sysmess : 127.0.0.1,9100,user1,")
        Assert.True(WaitFor(Function() UBound(Svr.cli_param) = 1))
        Dim b As TcpClient = Join()
        Send(b, "sysmess : 127.0.0.1,9101,user2,")
        Assert.True(WaitFor(Function() UBound(Svr.cli_param) = 2))
        Send(b, "sysmess : user")
        Assert.Equal("sysmess : user127.0.0.1,9100,user1,127.0.0.1,9101,user2,", Receive(b))
    End Sub

    <Fact>
    Sub ClosingTellsEachClientAndFreesThePort()
        Dim clients As TcpClient() = {Join(), Join()}
        CloseForm(Svr)
        For Each c As TcpClient In clients
            Assert.Equal("sysmess : svr shutdown", Receive(c))
            ' A read of no bytes means the server closed the connection after sending the notice.
            Assert.Equal("", Receive(c))
        Next
        AssertFree(9053)
    End Sub

    <Fact>
    Sub OtherTextIsIgnoredAndABadRegistrationDropsOnlyItsConnection()
        Dim a As TcpClient = Join(), b As TcpClient = Join()
        Send(b, "sysmess : 127.0.0.1")
        ' A registration without a port and user makes the server close b, while a keeps working
        ' below.
        Assert.Equal("", Receive(b))
        Send(a, "hello")
        Thread.Sleep(500) ' two reads of the server's
        Send(a, "sysmess : user")
        Assert.StartsWith("sysmess : user", Receive(a))
    End Sub
End Class
