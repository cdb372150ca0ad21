Imports system.Threading
Imports System.Net.Sockets
Imports System.text


Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' One registered peer as announced by a client: address, port and user name, parsed from a
    ''' comma-separated registration message.
    ''' </summary>
    Public Structure Client_Array
        Public cli_ip As String
        Public cli_port As Integer
        Public cli_user As String
    End Structure


    Dim ListenThread As Thread
    Dim TcpCli As TcpClient
    ''' <summary>
    ''' Cleared by end_func; the accept loop and every client read loop check it after their
    ''' blocking call returns, so a cleared flag takes effect only on the next wake-up.
    ''' </summary>
    Public [Continue] As Boolean = True
    Public ClientAccesses As ArrayList
    Dim Tlistener As New TcpListener(9053)
    ''' <summary>
    ''' Slot 0 is never filled; registrations are appended from index 1, which is why the listing
    ''' loop starts at 1.
    ''' </summary>
    Public cli_param(0) As Client_Array

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Accepting runs on its own thread because AcceptTcpClient blocks and would otherwise
        ' freeze the form.
        ListenThread = New Thread(AddressOf ListenerStart)
        ListenThread.Start()
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        end_func()
    End Sub

    Private Sub ListenerStart()
        Dim Id As Integer
        ClientAccesses = New ArrayList
        Tlistener.Start()

        Do
            TcpCli = Tlistener.AcceptTcpClient

            If [Continue] = False Then
                Exit Do
            End If

            ' ArrayList.Add returns the new index, used at once to start that client's own read
            ' thread.
            Id = ClientAccesses.Add(New ClientAccess(TcpCli, Me))
            ClientAccesses(Id).CAStart() '//計画通りだと唐突にフォームを超えてClass内のFunctionを
            ' The listener thread may not touch ListBox1 directly, so the add is marshalled to the
            ' UI thread.
            Invoke(New Action(Sub() ListBox1.Items.Add("クライアントが接続しました")))
        Loop
    End Sub

    Private Sub end_func()
        Dim ifor As Integer
        Dim tmbyt As Byte()

        Dim TermCli As New TcpClient

        [Continue] = False '//ListenThreadのスレッドを停止
        ' A throwaway local connection wakes the blocked AcceptTcpClient, so the loop sees the
        ' cleared flag and exits.
        TermCli.Connect("localhost", 9053) 'Server待ち解除のためにターミナル宣言と接続を行う
        TermCli.Close()
        Tlistener.Stop()

        tmbyt = Encoding.Unicode.GetBytes("sysmess : svr shutdown")
        For ifor = 0 To ClientAccesses.Count - 1
            Try '与えられた時点でstreamのexceptionが出る？　接続が以上に重い
                ClientAccesses(ifor).nStream.Write(tmbyt, 0, tmbyt.Length)
                ClientAccesses(ifor).nStream.Close()
                ClientAccesses(ifor).CliSock.Close()
            Catch
            End Try

        Next
        ' TcpCli is the last accepted connection, normally the wake-up connection from end_func.
        TcpCli.Close()
    End Sub
End Class

Public Class ClientAccess
    Dim objForm As Form1
    Public CliSock As TcpClient
    Public nStream As NetworkStream
    Public ClientThread As Thread

    Sub New(ByVal ClientSocket As TcpClient, _
            ByRef f As Form1)
        CliSock = ClientSocket
        objForm = f
    End Sub

    Public Sub CAStart()
        ClientThread = New Thread(AddressOf DataReadWrite)
        ClientThread.Start()
    End Sub

    Private Sub DataReadWrite()
        Dim ifor As Integer
        Dim stbuf As String
        Dim tmbyt As Byte()


        nStream = CliSock.GetStream()

        Do
            Try
                ' VB sizes arrays by upper bound, so the buffer is one byte longer than the amount
                ' read into it.
                Dim ibyt(CliSock.ReceiveBufferSize) As Byte
                ' Zero bytes read means the peer closed the connection.
                If nStream.Read(ibyt, 0, CliSock.ReceiveBufferSize) = 0 Then Exit Do
                If objForm.Continue = False Then
                    Exit Do
                End If
                ' The whole buffer is decoded as UTF-16, including unused zero bytes past the
                ' data.
                ifor = InStr(1, Encoding.Unicode.GetString(ibyt), "sysmess : ")
                If ifor > 0 Then
                    ' Skips the 10 characters of "sysmess : " to reach the command body.
                    stbuf = Trim(Mid(Encoding.Unicode.GetString(ibyt), ifor + 10))
                    If (Left(stbuf, 4) = "user") Then
                        Dim tmstr As String
                        tmstr = "sysmess : user"
                        For ifor = 1 To UBound(objForm.cli_param)
                            tmstr = tmstr & objForm.cli_param(ifor).cli_ip & "," & objForm.cli_param(ifor).cli_port & "," & objForm.cli_param(ifor).cli_user & ","
                        Next
                        tmbyt = Encoding.Unicode.GetBytes(tmstr)
                        nStream.Write(tmbyt, 0, tmbyt.Length)
                    Else
                        ' The form object is the shared lock, so concurrent registrations do not
                        ' resize cli_param at the same time.
                        SyncLock objForm
                            ReDim Preserve objForm.cli_param(UBound(objForm.cli_param) + 1)
                            objForm.cli_param(UBound(objForm.cli_param)).cli_ip = _
                                Mid(stbuf, 1, InStr(stbuf, ",") - 1)
                            stbuf = Trim(Mid(stbuf, InStr(stbuf, ",") + 1))
                            objForm.cli_param(UBound(objForm.cli_param)).cli_port = _
                                Mid(stbuf, 1, InStr(stbuf, ",") - 1)
                            stbuf = Trim(Mid(stbuf, InStr(stbuf, ",") + 1))
                            objForm.cli_param(UBound(objForm.cli_param)).cli_user = _
                                Mid(stbuf, 1, InStr(stbuf, ",") - 1)
                            For ifor = 0 To objForm.ClientAccesses.Count - 1
                                ' The sender is skipped; every other client gets the new entry,
                                ' and a failed write is ignored so one dead client does not stop
                                ' the rest.
                                If objForm.ClientAccesses(ifor) Is Me Then Continue For
                                Try
                                    stbuf = "sysmess : user"
                                    stbuf = stbuf & objForm.cli_param(UBound(objForm.cli_param)).cli_ip & "," & objForm.cli_param(UBound(objForm.cli_param)).cli_port & "," & objForm.cli_param(UBound(objForm.cli_param)).cli_user & ","
                                    tmbyt = Encoding.Unicode.GetBytes(stbuf)
                                    objForm.ClientAccesses(ifor).CliSock.GetStream().Write(tmbyt, 0, tmbyt.Length)
                                Catch
                                End Try
                            Next
                        End SyncLock
                    End If
                End If
            Catch
                ' Any error ends this client's loop, after which only its stream is closed.
                Exit Do
            End Try
            System.Threading.Thread.Sleep(200) '以降のスレットをsleepさせる
        Loop
        nStream.Close()
    End Sub

End Class
