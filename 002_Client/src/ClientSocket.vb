' Two TCP helpers for Form1: ClientConnect connects out and shows each received UTF-16 text in
' ListBox2, while ClientAccess serves one accepted socket and answers each received keyword with
' an acknowledgement prefixed by UserName. Each loop runs on a thread started by CAStart and
' reaches the form only through Form1.Invoke.
Imports System
Imports System.Text
Imports System.Net.Sockets
Imports System.Threading

Public Class ClientConnect
    Dim ConnectThread As Thread

    Dim objForm As Form1
    Public ConSock As New TcpClient

    Public Sub New(ByRef f As Form1)
        objForm = f
    End Sub

    Public Sub Connect(ByVal sIP As String, ByVal sPort As Integer)
        ConSock.Connect(sIP, sPort)
    End Sub

    ''' <summary>
    ''' Call only after Connect, because DataRead asks the connected socket for its stream.
    ''' </summary>
    Public Sub CAStart()
        ConnectThread = New Thread(AddressOf DataRead)
        ConnectThread.Start()
    End Sub

    Private Sub DataRead()
        Dim n As NetworkStream = ConSock.GetStream()
        While (True)
            Try
                ' A fresh zeroed buffer each pass, one byte longer than the read limit, so unused
                ' bytes decode as NUL characters.
                Dim b(ConSock.ReceiveBufferSize) As Byte
                If n.Read(b, 0, ConSock.ReceiveBufferSize) = 0 Then Exit While ' the other end closed
                ' The whole buffer is decoded, so the marker matches anywhere in the received
                ' text.
                If InStr(1, Encoding.Unicode.GetString(b), "sysmess : svr shutdown") Then
                    objForm.Invoke(New Action(Sub() objForm.ListBox2.Items.Add("サーバーから切断されました")))
                    Exit While
                Else
                    objForm.Invoke(New Action(Sub() objForm.ListBox2.Items.Add(Encoding.Unicode.GetString(b))))
                End If
            Catch
                Exit While
            End Try
        End While
        ' Reached after the shutdown marker, a zero-byte read or any exception.
        n.Close()
        ConSock.Close()
    End Sub
End Class

Public Class ClientAccess
    Public ClientThread As Thread

    Dim objForm As Form1
    Public CliSock As TcpClient
    Public nStream As NetworkStream

    Public Sub New(ByVal ClientSocket As TcpClient, ByRef f As Form1)
        CliSock = ClientSocket
        objForm = f
    End Sub

    Public Sub CAStart()
        ClientThread = New Thread(AddressOf DataReadWrite)
        ClientThread.Start()
    End Sub

    Private Sub DataReadWrite()
        nStream = CliSock.GetStream
        While (True)
            Try
                Dim b(CliSock.ReceiveBufferSize) As Byte
                Dim WString As String
                Dim i As Integer

                If nStream.Read(b, 0, CliSock.ReceiveBufferSize) = 0 Then Exit While

                ' Checked after the read, so clearing Continue stops the loop only once more data
                ' arrives.
                If objForm.Continue = False Then Exit While
                WString = Encoding.Unicode.GetString(b)

                ' Cut at the first NUL: "abc" fills 6 bytes, so i=4 finds NUL and WString becomes
                ' "abc".
                For i = 1 To Len(WString)
                    If Asc(Mid(WString, i, 1)) = 0 Then
                        WString = Mid(WString, 1, i - 1)
                        Exit For
                    End If
                Next i

                WString = objForm.UserName & " : キーワード """ & WString & """を受信しました。"

                Dim sbuf() As Byte = Encoding.Unicode.GetBytes(WString)
                nStream.Write(sbuf, 0, sbuf.Length)
            Catch

                Exit While
            End Try
            Thread.Sleep(200)
        End While
    End Sub
End Class
