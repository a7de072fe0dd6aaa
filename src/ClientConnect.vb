Imports System.Net.Sockets
Imports System.Threading
Imports System.Text

Public Class ClientConnect

    Public ConSock As New TcpClient
    Dim ConnectThread As Thread
    Dim objForm As Form1

    Sub New(ByRef f As Form1)
        objForm = f
    End Sub

    '接続するメソッド
    Sub Connect(ByVal sIP As String, ByVal sPort As Integer)
        ' This must succeed before CAStart, because DataRead takes its stream from this connected
        ' client.
        ConSock.Connect(sIP, sPort)
    End Sub

    Sub CAStart()
        ConnectThread = New Thread(New ThreadStart(AddressOf DataRead))
        ConnectThread.Start()
    End Sub

    Private Sub DataRead()

        Dim ns As NetworkStream = ConSock.GetStream

        Do
            Try
                Dim rbuf(ConSock.ReceiveBufferSize) As Byte
                ' Only the iLen bytes actually read are decoded. If the shutdown marker appears, a
                ' disconnect notice is shown instead and reading stops.
                Dim iLen As Integer = ns.Read(rbuf, 0, ConSock.ReceiveBufferSize)
                If iLen = 0 Then
                    Exit Do
                ElseIf InStr(1, Encoding.Unicode.GetString(rbuf, 0, iLen), "sysmess : svr shutdown") <> 0 Then
                    ' BeginInvoke queues AddText on the UI thread without waiting, so the reader
                    ' returns straight to Read.
                    objForm.BeginInvoke(New Action(Of String)(AddressOf AddText), "サーバーから切断されました")
                    Exit Do
                Else
                    objForm.BeginInvoke(New Action(Of String)(AddressOf AddText), Encoding.Unicode.GetString(rbuf, 0, iLen))
                End If
            Catch
                Exit Do
            End Try
        Loop

        ' Reached on peer close, on the shutdown marker or on any error. After this, ConSock
        ' cannot be connected again.
        ns.Close()
        ConSock.Close()
    End Sub

    'TextBox1 に文字列を追加する(フォームのスレッドで呼ばれる)
    Private Sub AddText(ByVal s As String)
        objForm.TextBox1.Text = objForm.TextBox1.Text & s
    End Sub
End Class
