Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text


Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Dim ListenThread As Thread
    Dim Tlistener As TcpListener
    Dim SvrConnect As ClientConnect
    Public UserName As String
    ''' <summary>
    ''' ListenerStart reads this only after AcceptTcpClient returns, so setting it False does not
    ''' stop the loop by itself. Form1_Closing follows it with a connection to the listening port to
    ''' wake the accept.
    ''' </summary>
    Public [Continue] As Boolean = True
    ''' <summary>
    ''' Holds the connections that ListenerStart accepts, while ClientConnects holds the outgoing
    ''' ones, with the server link first when Button1 runs before any Button3. Form1_Closing closes
    ''' the socket of every entry in both lists.
    ''' </summary>
    Public ClientAccesses As New ArrayList
    Public ClientConnects As New ArrayList

    '自ポートで待ち受け、サーバーに ip,port,user を登録する
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        UserName = TextBox3.Text
        Tlistener = New TcpListener(IPAddress.Any, CInt(TextBox2.Text))
        Tlistener.Start()
        ListenThread = New Thread(AddressOf ListenerStart)
        ListenThread.Start()

        SvrConnect = New ClientConnect(Me)
        ClientConnects.Add(SvrConnect)
        SvrConnect.Connect(TextBox1.Text, 9053)
        SvrConnect.CAStart()
        ' Registers as "sysmess : ip,port,user," with a trailing comma. The IP is this end's
        ' address on the server link, but the port is the listening port from TextBox2, so that
        ' other clients can connect back to it.
        SendMess(SvrConnect, "sysmess : " & CType(SvrConnect.ConSock.Client.LocalEndPoint, IPEndPoint).Address.ToString _
            & "," & TextBox2.Text & "," & UserName & ",")
    End Sub

    '答えは ClientConnect が ListBox2 に出す
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        SendMess(SvrConnect, "sysmess : user")
    End Sub

    '相手のクライアントにキーワードを送る
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Id As Integer
        ' ArrayList.Add returns the new index. Each click opens a fresh connection, which stays in
        ' ClientConnects until the form closes.
        Id = ClientConnects.Add(New ClientConnect(Me))
        ClientConnects(Id).Connect(TextBox4.Text, CInt(TextBox5.Text))
        ClientConnects(Id).CAStart()
        SendMess(ClientConnects(Id), TextBox6.Text)
    End Sub

    Private Sub SendMess(ByVal Con As ClientConnect, ByVal Mess As String)
        ' The text goes out as UTF-16 bytes with no length prefix or delimiter, so where one
        ' message ends depends on the reads at the other end.
        Dim tmbyt As Byte() = Encoding.Unicode.GetBytes(Mess)
        Con.ConSock.GetStream().Write(tmbyt, 0, tmbyt.Length)
    End Sub

    Private Sub ListenerStart()
        Dim Id As Integer
        Dim TcpCli As TcpClient

        Do
            TcpCli = Tlistener.AcceptTcpClient

            If [Continue] = False Then
                Exit Do
            End If

            Id = ClientAccesses.Add(New ClientAccess(TcpCli, Me))
            ClientAccesses(Id).CAStart()
        Loop
        ' Only the client accepted last is closed here, which after Form1_Closing is its wake-up
        ' connection, not handed to a ClientAccess.
        TcpCli.Close()
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim ifor As Integer
        Dim TermCli As New TcpClient

        [Continue] = False '//ListenThreadのスレッドを停止
        If Tlistener Is Nothing Then Exit Sub '未接続
        TermCli.Connect("localhost", CType(Tlistener.LocalEndpoint, IPEndPoint).Port) '待ち解除のための接続
        TermCli.Close()
        Tlistener.Stop()

        For ifor = 0 To ClientConnects.Count - 1
            ClientConnects(ifor).ConSock.Close()
        Next
        For ifor = 0 To ClientAccesses.Count - 1
            ClientAccesses(ifor).CliSock.Close()
        Next
    End Sub
End Class
