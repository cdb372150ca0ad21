''' <summary>
''' Tests the client form end to end against a real server form, with every form running on the
''' helpers' single UI thread. Each test gets its own server instance, and StartClient opens a
''' client, fills in its listening port and user name, clicks connect and polls the server's
''' cli_param until the registration arrives. SendKeyword builds on this with two clients: the first
''' sends a keyword to the second's listening port and waits for the answer in its own ListBox2.
''' Every form opened is kept in Forms so that Dispose can close it and the server, which frees the
''' fixed ports 9100, 9101 and 9053 for the next test.
''' </summary>
Public Class ClientTests
    Implements IDisposable

    ReadOnly Svr As Server.Form1 = StartServer()
    ReadOnly Forms As New List(Of Form)

    Public Sub Dispose() Implements IDisposable.Dispose
        Forms.ForEach(AddressOf CloseForm)
        CloseForm(Svr)
    End Sub

    ' Fills in the port and user, clicks connect and waits until the server has the client.
    Function StartClient(ByVal port As String, ByVal user As String) As Client.Form1
        Dim c As Client.Form1 = Start(Function() New Client.Form1)
        Forms.Add(c)
        c.Invoke(Sub()
                     c.TextBox2.Text = port
                     c.TextBox3.Text = user
                     c.Button1.PerformClick()
                 End Sub)
        ' The server appends each registration to cli_param, so its last element holds the
        ' registration just sent.
        Assert.True(WaitFor(Function() Svr.cli_param(UBound(Svr.cli_param)).cli_user = user))
        Return c
    End Function

    ' user1 sends "hello" to user2 and sees the answer.
    Function SendKeyword() As Client.Form1()
        Dim c1 As Client.Form1 = StartClient("9100", "user1"), c2 As Client.Form1 = StartClient("9101", "user2")
        c1.Invoke(Sub()
                      c1.TextBox4.Text = "127.0.0.1"
                      c1.TextBox5.Text = "9101"
                      c1.TextBox6.Text = "hello"
                      c1.Button3.PerformClick()
                  End Sub)
        Assert.True(Shows(c1.ListBox2, "user2 : キーワード ""hello""を受信しました。"))
        Return {c1, c2}
    End Function

    <Fact>
    Sub RegisteringListsTheClient()
        Dim c1 As Client.Form1 = StartClient("9100", "user1")
        StartClient("9101", "user2")
        ' c1 registered first, so the server relays user2's registration to it with the "sysmess :
        ' user" prefix. The list that c1 requests next holds both users in registration order.
        Assert.True(Shows(c1.ListBox2, "sysmess : user127.0.0.1,9101,user2,"))
        c1.Invoke(New MethodInvoker(AddressOf c1.Button2.PerformClick))
        Assert.True(Shows(c1.ListBox2, "sysmess : user127.0.0.1,9100,user1,127.0.0.1,9101,user2,"))
    End Sub

    <Fact>
    Sub KeywordIsAnsweredByTheOtherClient()
        SendKeyword()
    End Sub

    <Fact>
    Sub ClosingTheServerShowsTheDisconnect()
        Dim c1 As Client.Form1 = StartClient("9100", "user1")
        CloseForm(Svr)
        Assert.True(Shows(c1.ListBox2, "サーバーから切断されました"))
    End Sub

    <Fact>
    Sub ClosingAClientFreesItsPortAndEndsConnectionsToIt()
        Dim c As Client.Form1() = SendKeyword()
        Dim n As Integer = c(0).ListBox2.Items.Count
        CloseForm(c(1))
        AssertFree(9101)
        ' Gives c1's connection to the closed client time to notice the close before the list box
        ' is counted again.
        Thread.Sleep(500)
        Assert.Equal(n, c(0).ListBox2.Items.Count) ' no blank lines from the closed connection
    End Sub
End Class
