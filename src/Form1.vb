Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text

''' <summary>
''' Runs both ends of a small TCP exchange from one form. Starting opens a listener on every local
''' address, and a background thread hands each accepted socket to a ClientAccess kept in
''' AccessList; connecting opens one outbound ClientConnect that sending writes UTF-16 text to. The
''' accept thread and the UI thread share AccessList, so both use it only under SyncLock. Closing
''' stops the listener, which ends the accept loop, then notifies and closes every accepted socket
''' and the outbound one.
''' </summary>
Public Class Form1

    Public [Continue] As Boolean
    Dim Listener As TcpListener
    Dim ListenThread As Thread
    Dim AccessList As New List(Of ClientAccess)
    Dim objConnect As ClientConnect

    '待受を開始する
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' CInt throws on a non-numeric port before anything starts, so btnStart stays enabled.
        Listener = New TcpListener(IPAddress.Any, CInt(txtPort.Text))
        Listener.Start()
        [Continue] = True
        ListenThread = New Thread(New ThreadStart(AddressOf ListenProc))
        ListenThread.Start()
        btnStart.Enabled = False
    End Sub

    '接続を受け付けて ClientAccess に渡すスレッド
    Private Sub ListenProc()
        Do
            Try
                Dim objAccess As New ClientAccess(Listener.AcceptTcpClient, Me)
                SyncLock AccessList
                    AccessList.Add(objAccess)
                End SyncLock
                objAccess.CAStart()
            Catch
                Exit Do
            End Try
        Loop
    End Sub

    '相手のサーバーに接続する
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        objConnect = New ClientConnect(Me)
        objConnect.Connect(txtIP.Text, CInt(txtConPort.Text))
        objConnect.CAStart()
    End Sub

    '得意先名を送信する
    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        Dim sbuf() As Byte = Encoding.Unicode.GetBytes(txtName.Text)
        ' objConnect is set only in btnConnect_Click, so a send needs a connect first.
        objConnect.ConSock.GetStream.Write(sbuf, 0, sbuf.Length)
    End Sub

    '終了時に待受と接続をすべて閉じる
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim sbuf() As Byte = Encoding.Unicode.GetBytes("sysmess : svr shutdown")

        [Continue] = False
        If Not Listener Is Nothing Then Listener.Stop()

        SyncLock AccessList
            For Each objAccess As ClientAccess In AccessList
                Try
                    ' A failed write to a client that is already gone is ignored, so the remaining
                    ' clients are still notified and closed.
                    objAccess.nStream.Write(sbuf, 0, sbuf.Length)
                Catch
                End Try
                objAccess.CliSock.Close()
            Next
        End SyncLock

        If Not objConnect Is Nothing Then objConnect.ConSock.Close()
    End Sub
End Class
