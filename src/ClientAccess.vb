Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Public Class ClientAccess

    Public CliSock As TcpClient
    Public ClientThread As Thread
    ''' <summary>
    ''' Holds the reply text that DataReadXml builds and DataReadWrite then sends. Each instance has
    ''' its own copy, and both methods run one after the other on the client's thread.
    ''' </summary>
    Dim strDataList As String
    Public nStream As NetworkStream
    Dim objForm As Form1

    Sub New(ByVal ClientSocket As TcpClient, ByRef f As Form1)
        CliSock = ClientSocket
        objForm = f

    End Sub

    ''' <summary>
    ''' Runs DataReadWrite on its own thread, so the caller is not held up by the blocking reads.
    ''' </summary>
    Sub CAStart()
        ClientThread = New Thread(New ThreadStart(AddressOf DataReadWrite))
        ClientThread.Start()
    End Sub

    Private Sub DataReadWrite()

        nStream = CliSock.GetStream

        Do
            Try
                ' VB array bounds are upper indexes, so this buffer holds ReceiveBufferSize + 1
                ' zeroed bytes. At most ReceiveBufferSize bytes are read, so the unread tail
                ' always stays zero.
                Dim rbuf(CliSock.ReceiveBufferSize) As Byte
                If nStream.Read(rbuf, 0, CliSock.ReceiveBufferSize) = 0 Then
                    Exit Do
                End If

                ' This is checked only after a read returns. Clearing the form's flag therefore
                ' stops this client only when its next request arrives or it disconnects.
                If objForm.Continue = False Then
                    Exit Do
                End If

                Dim sMsg As String
                Dim i As Integer

                ' Decodes the whole buffer as UTF-16, so the unread zero bytes become trailing NUL
                ' characters.
                sMsg = Encoding.Unicode.GetString(rbuf)

                ' Mid and Asc count from 1, and the text is cut just before the first NUL. For
                ' example, a 5-letter name arrives as 10 bytes, character 6 is NUL, and Mid(sMsg,
                ' 1, 5) keeps only the name.
                For i = 1 To Len(sMsg)
                    If Asc(Mid(sMsg, i, 1)) = 0 Then
                        sMsg = Mid(sMsg, 1, i - 1)
                        Exit For
                    End If
                Next

                DataReadXml(sMsg)

                Dim sbuf() As Byte = Encoding.Unicode.GetBytes(strDataList)
                nStream.Write(sbuf, 0, sbuf.Length)
            Catch
                Exit Do
            End Try
            Thread.Sleep(200)
        Loop
    End Sub

    Private Sub DataReadXml(ByVal UserName As String)

        Dim Ds1 As New DataSet
        Dim ds2 As New DataSet
        ' Holds every intermediate join table, and each later join finds the previous result by
        ' name through this set.
        Dim WorkDataSet As New DataSet


        ' Relative paths resolve against the working directory, and the files are reread on every
        ' request. ReadSchema keeps the typed columns, which JoinTable copies into its result.
        Ds1.ReadXml("northwind1.xml", XmlReadMode.ReadSchema)
        ds2.ReadXml("northwind2.xml", XmlReadMode.ReadSchema)

        Dim JoinDt1 As DataTable
        Dim JoinDt2 As DataTable
        Dim JoinDt3 As DataTable
        ' Column 0 of each row names a source table and column 1 names a column in it. The row
        ' order here becomes the column order of the joined table.
        Dim JoinField1(3, 1) As String
        Dim i As Integer
        Dim OldKey As Integer

        JoinField1(0, 0) = "受注"
        JoinField1(0, 1) = "受注コード"
        JoinField1(1, 0) = "受注"
        JoinField1(1, 1) = "得意先コード"
        JoinField1(2, 0) = "得意先"
        JoinField1(2, 1) = "得意先名"
        JoinField1(3, 0) = "受注"
        JoinField1(3, 1) = "受注日"

        ' Customers are filtered to the requested name and then matched with their orders on
        ' 得意先コード. Doubling single quotes stops a name that contains an apostrophe from ending the
        ' quoted filter literal early.
        JoinDt1 = JoinTableProc.JoinTable(JoinField1, _
                        ds2.Tables("得意先"), _
                        "INNER", _
                        Ds1.Tables("受注"), _
                        "得意先コード", _
                        "", _
                       "得意先名='" & Replace(Trim(UserName), "'", "''") & "'", _
                        "", _
                        "", _
                        "", _
                        WorkDataSet, _
                        "DataTableDetail")


        Dim JoinField2(5, 1) As String

        JoinField2(0, 0) = "DataTableDetail"
        JoinField2(0, 1) = "受注コード"
        JoinField2(1, 0) = "DataTableDetail"
        JoinField2(1, 1) = "得意先名"
        JoinField2(2, 0) = "DataTableDetail"
        JoinField2(2, 1) = "受注日"
        JoinField2(3, 0) = "受注明細"
        JoinField2(3, 1) = "商品コード"
        JoinField2(4, 0) = "受注明細"
        JoinField2(4, 1) = "単価"
        JoinField2(5, 0) = "受注明細"
        JoinField2(5, 1) = "数量"

        JoinDt2 = JoinTableProc.JoinTable(JoinField2, _
                        JoinDt1, _
                        "INNER", _
                        Ds1.Tables("受注明細"), _
                        "受注コード", _
                        "", _
                        "", _
                        "", _
                        "", _
                        "", _
                        WorkDataSet, _
                        "DataTableDetail2")

        Dim JoinField3(6, 1) As String

        JoinField3(0, 0) = "DataTableDetail2"
        JoinField3(0, 1) = "受注コード"
        JoinField3(1, 0) = "DataTableDetail2"
        JoinField3(1, 1) = "商品コード"
        JoinField3(2, 0) = "DataTableDetail2"
        JoinField3(2, 1) = "得意先名"
        JoinField3(3, 0) = "DataTableDetail2"
        JoinField3(3, 1) = "受注日"
        JoinField3(4, 0) = "DataTableDetail2"
        JoinField3(4, 1) = "単価"
        JoinField3(5, 0) = "DataTableDetail2"
        JoinField3(5, 1) = "数量"
        JoinField3(6, 0) = "商品"
        JoinField3(6, 1) = "商品名"
        JoinDt3 = JoinTableProc.JoinTable(JoinField3, _
                        JoinDt2, _
                        "INNER", _
                        ds2.Tables("商品"), _
                        "商品コード", _
                        "", _
                        "", _
                        "", _
                        "", _
                        "", _
                        WorkDataSet, _
                        "DataTableDetail3")

        ' Remembers the previous row's order code, so each order's header is written once. Rows of
        ' one order are adjacent because each join emits a source row's matches together.
        OldKey = 0

        ' The text box belongs to the UI thread, so Invoke runs GetUser there and waits for its
        ' result.
        strDataList = "---" & objForm.Invoke(New Func(Of String)(AddressOf GetUser)) & "からの応答---------" & vbCrLf
        strDataList = strDataList & "得意先「" & UserName & "」の購入履歴" & vbCrLf
        For i = 0 To JoinDt3.Rows.Count - 1
            If OldKey <> JoinDt3.Rows(i).Item("受注コード") Then
                OldKey = JoinDt3.Rows(i).Item("受注コード")
                strDataList = strDataList & "■受注コード：" & JoinDt3.Rows(i).Item("受注コード") & " "
                strDataList = strDataList & Format(JoinDt3.Rows(i).Item("受注日"), "yyyy/MM/dd") & vbCrLf
            End If
            strDataList = strDataList & JoinDt3.Rows(i).Item("商品名") & ","
            strDataList = strDataList & JoinDt3.Rows(i).Item("単価") & "円,"
            strDataList = strDataList & JoinDt3.Rows(i).Item("数量") & "個"
            strDataList = strDataList & vbCrLf
        Next
        strDataList = strDataList & vbCrLf
    End Sub

    'txtUser の内容を返す(フォームのスレッドで呼ばれる)
    Private Function GetUser() As String
        Return objForm.txtUser.Text
    End Function
End Class
