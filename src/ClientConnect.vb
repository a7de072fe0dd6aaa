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
                ns.Read(rbuf, 0, ConSock.ReceiveBufferSize)
                If InStr(1, Encoding.Unicode.GetString(rbuf), "sysmess : svr shutdown") <> 0 Then
                    objForm.TextBox1.Text = objForm.TextBox1.Text & "サーバーから切断されました"
                    Exit Do
                Else
                    objForm.TextBox1.Text = objForm.TextBox1.Text & Encoding.Unicode.GetString(rbuf)
                End If
            Catch
                Exit Do
            End Try
        Loop

        ns.Close()
        ConSock.Close()
    End Sub
End Class
