Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Drives two live forms over loopback TCP, one listening and one connected to it, by setting text
''' boxes and clicking buttons. The tests then poll the client's TextBox1 until the expected reply
''' text appears. They cover a lookup that finds orders, a name that finds none, the server closing
''' with a shutdown notice, and a bare listener dropping the connection without a message.
''' </summary>
Public Class Form1Tests

    '空いているポート番号を返す
    Private Function FreePort() As Integer
        ' Binding port 0 lets the OS pick a free port. The port is read and released so that svr
        ' can bind it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    '待受中のコピー svr と、それに接続したコピー cli を開く
    Private Sub OpenPair(ByRef svr As Form1, ByRef cli As Form1)
        Control.CheckForIllegalCrossThreadCalls = True
        svr = New Form1
        cli = New Form1
        svr.Show()
        cli.Show()
        svr.txtUser.Text = "本店"
        svr.txtPort.Text = FreePort()
        svr.btnStart.PerformClick()
        cli.txtConPort.Text = svr.txtPort.Text
        cli.btnConnect.PerformClick()
    End Sub

    '得意先名を送信し、TextBox1 に s が表示されるまで待つ
    Private Function Ask(ByVal cli As Form1, ByVal sName As String, ByVal s As String) As String
        Dim limit As Date = Now.AddSeconds(10)
        If sName <> "" Then
            cli.txtName.Text = sName
            cli.btnSend.PerformClick()
        End If
        ' DoEvents lets the form process the data it receives while this waits. After 10 seconds
        ' it gives up and returns whatever text is shown, so the assertion reports the actual
        ' output.
        Do Until cli.TextBox1.Text.Contains(s) Or Now > limit
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
        Return cli.TextBox1.Text
    End Function

    <Fact()> Public Sub 得意先名を送ると購入履歴が返る()
        Dim svr As Form1 = Nothing, cli As Form1 = Nothing
        OpenPair(svr, cli)
        Try
            Dim expected As String = "---本店からの応答---------" & vbCrLf & "得意先「山田商店」の購入履歴" & vbCrLf & _
                "■受注コード：1001 2026/04/01" & vbCrLf & "緑茶,200円,3個" & vbCrLf & "煎餅,150円,5個" & vbCrLf & _
                "■受注コード：1003 2026/05/10" & vbCrLf & "コーヒー,450円,4個" & vbCrLf & vbCrLf
            Assert.Equal(expected, Ask(cli, "山田商店", expected))
        Finally
            svr.Close()
            cli.Close()
        End Try
    End Sub

    <Fact()> Public Sub アポストロフィを含む名前と該当なしの名前にも応答する()
        Dim svr As Form1 = Nothing, cli As Form1 = Nothing
        OpenPair(svr, cli)
        Try
            Assert.Contains("■受注コード：1004 2026/05/12" & vbCrLf & "緑茶,200円,1個", Ask(cli, "O'Brien商会", "1個"))
            Dim s As String = "得意先「該当なし」の購入履歴" & vbCrLf & vbCrLf
            Assert.EndsWith(s, Ask(cli, "該当なし", s))
        Finally
            svr.Close()
            cli.Close()
        End Try
    End Sub

    <Fact()> Public Sub サーバーを閉じると切断が表示される()
        Dim svr As Form1 = Nothing, cli As Form1 = Nothing
        OpenPair(svr, cli)
        Try
            ' Closing svr runs its FormClosing, which sends the shutdown message and closes the
            ' socket. No name is sent, so Ask only waits.
            svr.Close()
            Assert.EndsWith("サーバーから切断されました", Ask(cli, "", "サーバーから切断されました"))
        Finally
            cli.Close()
        End Try
    End Sub

    <Fact()> Public Sub サーバーが黙って切断すると受信を終える()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        Dim cli As New Form1
        Dim c As New ClientConnect(cli)
        Dim limit As Date = Now.AddSeconds(10)
        l.Start()
        cli.Show()
        Try
            c.Connect("127.0.0.1", CType(l.LocalEndpoint, IPEndPoint).Port)
            c.CAStart()
            ' Accepting and closing at once gives the client a plain end of stream with no
            ' shutdown message. Only the socket's Connected state is checked.
            l.AcceptTcpClient().Close()
            Do Until Not c.ConSock.Connected Or Now > limit
                Application.DoEvents()
                Thread.Sleep(50)
            Loop
            Assert.False(c.ConSock.Connected)
        Finally
            l.Stop()
            cli.Close()
        End Try
    End Sub
End Class
