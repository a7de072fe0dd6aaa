''' <summary>
''' Checks JoinTableProc against two small in-memory tables. JoinTable builds a joined table from a
''' field list of (table, column) pairs, a join type, a key column, and filters and sorts. A
''' RowDeleting handler logs deletions into a "_Delete" table in the result's DataSet.
''' JoinTableWrite then pushes edits, additions and logged deletions back to the source table, and
''' DropDeleteLogTable discards the log.
''' </summary>
Public Class JoinTableProcTests

    '社員と部署の小さなテーブルを作る
    Private Function MakeData() As DataSet
        Dim ds As New DataSet
        Dim emp As DataTable = ds.Tables.Add("社員")
        emp.Columns.Add("社員コード", GetType(Integer))
        emp.Columns.Add("社員名", GetType(String))
        emp.Columns.Add("部署コード", GetType(String))
        emp.Rows.Add(1, "田中", "A")
        emp.Rows.Add(2, "高橋", "B")
        ' Department code Z has no row in 部署, which is what makes INNER and OUTER results differ
        ' below.
        emp.Rows.Add(3, "伊藤", "Z")
        emp.Rows.Add(4, "渡辺", "A")
        Dim dept As DataTable = ds.Tables.Add("部署")
        dept.Columns.Add("部署コード", GetType(String))
        dept.Columns.Add("部署名", GetType(String))
        dept.Rows.Add("A", "営業部")
        dept.Rows.Add("B", "総務部")
        Return ds
    End Function

    <Fact()> Public Sub JoinTable_一意のキーでINNERとOUTER()
        Dim ds As DataSet = MakeData()
        Dim work As New DataSet
        Dim f(,) As String = {{"社員", "社員名"}, {"部署", "部署名"}}
        ' The seventh argument filters the left table and the eighth sorts it, so codes 2, 3 and 4
        ' remain. INNER drops 3 because Z has no department, which leaves two rows.
        Dim dt As DataTable = JoinTableProc.JoinTable(f, ds.Tables("社員"), "INNER", ds.Tables("部署"), "部署コード", "", "社員コード >= 2", "社員コード", "", "", work, "結合")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("高橋総務部渡辺営業部", dt.Rows(0)("社員名") & dt.Rows(0)("部署名") & dt.Rows(1)("社員名") & dt.Rows(1)("部署名"))

        dt = JoinTableProc.JoinTable(f, ds.Tables("社員"), "OUTER", ds.Tables("部署"), "部署コード", "", "社員コード >= 2", "社員コード", "", "", work, "結合")
        Assert.Equal(3, dt.Rows.Count)
        Assert.Equal("伊藤", dt.Rows(1)("社員名"))
        Assert.True(IsDBNull(dt.Rows(1)("部署名")))
    End Sub

    <Fact()> Public Sub JoinTable_重複するキーは一致ごとに一行()
        Dim ds As DataSet = MakeData()
        Dim f(,) As String = {{"部署", "部署名"}, {"社員", "社員名"}}
        ' Department A matches employees 1 and 4, and the DESC sort on the right table returns 4
        ' first. B's only match, employee 2, is filtered out, so INNER yields no B row.
        Dim dt As DataTable = JoinTableProc.JoinTable(f, ds.Tables("部署"), "INNER", ds.Tables("社員"), "部署コード", "", "", "", "社員コード <> 2", "社員コード DESC", New DataSet, "結合")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("営業部渡辺営業部田中", dt.Rows(0)("部署名") & dt.Rows(0)("社員名") & dt.Rows(1)("部署名") & dt.Rows(1)("社員名"))
    End Sub

    '社員と部署を結合し、削除を記録するようにする
    Private Function MakeJoined(ByVal ds As DataSet) As DataTable
        Dim f(,) As String = {{"社員", "社員コード"}, {"社員", "社員名"}, {"部署", "部署名"}}
        Dim dt As DataTable = JoinTableProc.JoinTable(f, ds.Tables("社員"), "OUTER", ds.Tables("部署"), "部署コード", "", "", "", "", "", New DataSet, "結合")
        ' The handler is what records deletions into 結合_Delete in dt's DataSet. Without it, Delete
        ' would not reach the source table.
        AddHandler dt.RowDeleting, Sub(s, e) JoinTableProc.JoinTableRowDeleting(s, e, dt)
        Return dt
    End Function

    <Fact()> Public Sub JoinTableWrite_編集追加削除を元テーブルに戻す()
        Dim ds As DataSet = MakeData()
        Dim emp As DataTable = ds.Tables("社員")
        Dim dt As DataTable = MakeJoined(ds)
        dt.Rows(0)("社員名") = "田中一郎"
        ' Values fill columns by position, so 5 and the name go to 社員コード and 社員名 and 部署名 stays
        ' empty.
        dt.Rows.Add(5, "小林")
        dt.Rows(1).Delete()

        JoinTableProc.JoinTableWrite(dt, emp, New String() {"社員コード"})
        ' Four rows result: the original four, minus the deleted one, plus the added one. The log
        ' is emptied by the write.
        Assert.Equal(4, emp.Rows.Count)
        Assert.Equal("田中一郎", emp.Rows.Find(1)("社員名"))
        Assert.Null(emp.Rows.Find(2))
        Assert.Equal("小林", emp.Rows.Find(5)("社員名"))
        Assert.Equal(0, dt.DataSet.Tables("結合_Delete").Rows.Count)
    End Sub

    <Fact()> Public Sub DropDeleteLogTable_記録を消すと削除しない()
        Dim ds As DataSet = MakeData()
        Dim emp As DataTable = ds.Tables("社員")
        Dim dt As DataTable = MakeJoined(ds)
        dt.Rows(1).Delete()

        JoinTableProc.DropDeleteLogTable(dt)
        ' With the log dropped, the deletion of employee 2 no longer reaches emp.
        JoinTableProc.JoinTableWrite(dt, emp, New String() {"社員コード"})
        Assert.Equal(4, emp.Rows.Count)
        Assert.NotNull(emp.Rows.Find(2))
    End Sub
End Class
