Imports System
Imports System.Data
Imports System.Xml.XPath
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

''' <summary>
''' Joins DataTables in memory and tracks deleted rows in a companion table named after the source
''' table with _Delete appended.
''' </summary>
Module JoinTableProc
   ' *******************************************************************
   ' 機能		    : 選択した２つのテーブルの結合を行うメソッド
   ' 引数		    : ByRef _fieldList()　は結合したいフィールド
   ' 　_fieldList(X,0)は結合したいテーブル名をセットする
   ' 　_fieldList(X,1)は結合したいフィールドをセットする
   ' 　ByRef _orgtable As DataTable　は結合元のテーブル
   ' 　_joinStyle As String　は結合の仕方を指定する「INNER」か「OUTER」
   ' 　ByRef _joinTable As DataTable　は結合する対象のテーブル
   ' 　_keyField As String　は結合に使うフィールド名
   ' 　_cond As String　は結合元のフィルタ条件
   ' 　_sort As String      結合元のソート順
   ' 　_rcond As String　は結合する対象のフィルタ条件
   ' 　_rsort As String    結合する対象のソート順
   ' 　_WorkDataSet As DataSet　は実行時に作成されたテーブルのデータセット
   ' 　_new_table As String　は結合後のテーブルにつける名前
   ' 戻り値		    : 結合後のテーブル
   '*******************************************************************
   Public Function JoinTable( _
     ByRef _fieldList As String(,), _
     ByRef _orgtable As DataTable, _
     ByVal _joinStyle As String, _
     ByRef _joinTable As DataTable, _
     ByVal _keyField As String, _
     ByVal _rkeyField As String, _
     ByVal _cond As String, _
     ByVal _sort As String, _
     ByVal _rcond As String, _
     ByVal _rsort As String, _
     ByVal _WorkDataSet As DataSet, _
     ByVal _new_table As String _
     ) As DataTable

      ' An empty right key means both tables use the same key column name.
      If _rkeyField = "" Then _rkeyField = _keyField

      Dim _dv As New DataView
      Dim _primary(0) As DataColumn
      Dim _dr As DataRow
      Dim i As Integer
      Dim _cnt As Integer
      Dim _ErrStatus As Integer
      Dim _lastTable As DataTable
      Dim _lastRow As DataRow
      Dim _ret As DataTable
      Dim _ucol As Integer
      Dim _idx As Integer
      Dim _rcnt As Integer
      Dim _rdv As DataView
      Dim k As Integer

      ' A new DataView applies the left-side filter and sort. Otherwise the default view is used
      ' with whatever filter and sort it already holds.
      If Trim(_cond) <> "" Or Trim(_sort) <> "" Then
          _dv = New DataView(_orgtable, _cond, _sort, DataViewRowState.CurrentRows)
      Else
          _dv = _orgtable.DefaultView()
      End If

      _cnt = _dv.Count

      ' An earlier table with the target name is dropped, so reusing a name replaces the previous
      ' result instead of failing on Add.
      For Each _lastTable In _WorkDataSet.Tables
          If _lastTable.TableName = _new_table Then
              _WorkDataSet.Tables.Remove(_new_table)
              Exit For
          End If
      Next
      _ret = _WorkDataSet.Tables.Add(_new_table)

      ' Each column's type is looked up by table name, in the right table's DataSet or the left
      ' view's DataSet. Both tables must therefore belong to a DataSet that holds tables with the
      ' listed names.
      For i = 0 To UBound(_fieldList, 1)
          If _joinTable.TableName = _fieldList(i, 0) Then
              _ret.Columns.Add(_fieldList(i, 1), _joinTable.DataSet.Tables(_fieldList(i, 0)).Columns(_fieldList(i, 1)).DataType)
          Else
              _ret.Columns.Add(_fieldList(i, 1), _dv.Table.DataSet.Tables(_fieldList(i, 0)).Columns(_fieldList(i, 1)).DataType)
          End If

      Next

      ' The right key becomes the right table's primary key so each match is a single Rows.Find.
      ' The key stays set on the caller's table after this function returns.
      _primary(0) = _joinTable.Columns(_rkeyField)

      _ErrStatus = 0
      Try
          _joinTable.PrimaryKey = _primary
      Catch
          _ErrStatus = 1
      End Try

      For _idx = 0 To (_cnt - 1)
          _ucol = 0
          _rcnt = 0
          If _ErrStatus = 0 Then
              _dr = _joinTable.Rows.Find(_dv.Item(_idx)(_keyField))
          Else
              ' The extra right-side filter is joined with AND. The prefix check stops later
              ' iterations from adding AND a second time.
              If Trim(_rcond) <> "" And Left(_rcond, 5) <> " AND " Then _rcond = " AND " & _rcond
              _rdv = New DataView(_joinTable, _rkeyField & " = '" & _dv.Item(_idx)(_keyField) & "'" & _rcond, _rsort, DataViewRowState.CurrentRows)
              _rcnt = _rdv.Count
          End If

          k = 0
          ' And binds tighter than Or. With a primary key the loop runs once (k = 0); otherwise it
          ' runs once per match. For three matches k takes 0, 1 and 2, and with no matches no row
          ' is added.
          Do While k = 0 And _ErrStatus = 0 Or k < _rcnt And _ErrStatus = 1
              _lastRow = _ret.NewRow

              For i = 0 To UBound(_fieldList, 1)
                  ' Each listed column is copied from the left row or the matched right row,
                  ' chosen by table name. Entries that name neither table stay DBNull.
                  If _fieldList(i, 0) = _dv.Table.TableName Then
                      _lastRow(_fieldList(i, 1)) = _dv.Item(_idx)(_fieldList(i, 1))
                  ElseIf _fieldList(i, 0) = _joinTable.TableName Then
                      If _ErrStatus = 0 Then
                          If _dr Is Nothing Then
                              ' With no key match, INNER marks the row to be skipped, while OUTER
                              ' keeps it with the right-side columns empty.
                              If UCase(_joinStyle) <> "OUTER" Then
                                  _ucol = 1
                              End If
                          Else
                              _lastRow(_fieldList(i, 1)) = _dr(_fieldList(i, 1))
                          End If
                      Else
                          _lastRow(_fieldList(i, 1)) = _rdv.Item(k)(_fieldList(i, 1))
                      End If
                  End If
              Next

              ' The skip mark is set only when some listed column belongs to the right table.
              ' Without such an entry, an unmatched left row is still added.
              If _ucol = 0 Then
                  _WorkDataSet.Tables(_new_table).Rows.Add(_lastRow)
              End If
              k = k + 1
          Loop
      Next

      Return _WorkDataSet.Tables(_new_table)
   End Function

   ' *******************************************************************
   ' 機能          :DGView上の項目を削除した場合の処理
   ' 　DataTable_Delete テーブルに項目を追記する。
   '戻り値        : なし
   '*******************************************************************
   Public Sub JoinTableRowDeleting(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs, ByRef _DataTable As DataTable)
      Dim _dst As DataTable
      Dim _dsw As DataTable
      Dim _name As Object
      Dim _dataset As DataSet
      Dim _dr As DataRow
      Dim i As Integer
      Dim _table_ck As Boolean

      ' Deleted rows are logged in a sibling table in the same DataSet. It is created on first use
      ' with the same column names and types.
      _name = _DataTable.TableName & "_Delete"
      _dataset = _DataTable.DataSet

      _table_ck = False
      For Each _dst In _dataset.Tables
          If _dst.TableName = _name Then
              _table_ck = True
              Exit For
          End If
      Next

      If _table_ck = False Then
          _dsw = _dataset.Tables.Add(_name)

          For i = 0 To _DataTable.Columns.Count - 1
              _dsw.Columns.Add(_DataTable.Columns(i).ColumnName, _DataTable.Columns(i).DataType)
          Next
      End If
      _dr = _dataset.Tables(_name).NewRow

      For i = 0 To _dataset.Tables(_name).Columns.Count - 1
          ' Values are read from e.Row, so this must run while the row is still readable, as in a
          ' RowDeleting handler, not after the deletion.
          _dr(_dataset.Tables(_name).Columns(i).ColumnName) = e.Row(_dataset.Tables(_name).Columns(i).ColumnName)
      Next

      _dataset.Tables(_name).Rows.Add(_dr)
  End Sub


   ' *******************************************************************
   ' 機能          : 使用後元テーブルに返す
   ' 　DataTable_Delete テーブルの項目を元テーブルから削除する。
   ' 引数          : DataTable 元テーブル
   '戻り値        : なし
   '*******************************************************************
   Public Sub JoinTableWrite(ByRef _table As DataTable, ByRef _orgtable As DataTable, ByVal _keyField() As String)
       ' One key column is taken per name in _keyField, so composite keys work. The _key array is
       ' reused for every lookup.
       Dim _primary(UBound(_keyField, 1)) As DataColumn
       Dim _key(UBound(_keyField, 1)) As Object
       Dim _lastRow As DataRow
       Dim _dr As DataRow
       Dim g As Integer
       Dim i As Integer
       Dim j As Integer
       Dim _dst As DataTable
       Dim s As String
       Dim _delete_ck As Boolean

       For i = 0 To UBound(_keyField, 1)
           _primary(i) = _orgtable.Columns(_keyField(i))
       Next
       _orgtable.PrimaryKey = _primary

       For g = 0 To _table.Rows.Count - 1
           For i = 0 To UBound(_keyField, 1)
               _key(i) = _table.Rows(g)(_keyField(i))
           Next

           ' Each working-table row is upserted: a missing key adds a new row, and an existing key
           ' updates that row in place.
           _lastRow = _orgtable.Rows.Find(_key)

           If _lastRow Is Nothing Then
               _dr = _orgtable.NewRow

               ' Only columns present under the same name in both tables are copied. Other columns
               ' keep the new row's defaults.
               For i = 0 To _table.Columns.Count - 1
                   For j = 0 To _orgtable.Columns.Count - 1
                       If _orgtable.Columns(j).ColumnName = _table.Columns(i).ColumnName Then
                           _dr(j) = _table.Rows(g)(i)
                       End If
                   Next
               Next
               _orgtable.Rows.Add(_dr)
           Else
               For i = 0 To _table.Columns.Count - 1
                   For j = 0 To _orgtable.Columns.Count - 1
                       If _orgtable.Columns(j).ColumnName = _table.Columns(i).ColumnName Then
                           _lastRow(j) = _table.Rows(g)(i)
                           Exit For
                       End If
                   Next
               Next
           End If
       Next

       _delete_ck = False
       s = _table.TableName & "_Delete"

       ' The delete log is found by name in the working table's DataSet, so that DataSet must not
       ' be Nothing.
       For Each _dst In _table.DataSet.Tables
           If _dst.TableName = s Then
               _delete_ck = True
               Exit For
           End If
       Next

       If _delete_ck = True Then
           If _table.DataSet.Tables(s).Rows.Count > 0 Then
               For g = 0 To _table.DataSet.Tables(s).Rows.Count - 1
                   For i = 0 To UBound(_keyField, 1)
                       _key(i) = _table.DataSet.Tables(s).Rows(g)(_keyField(i))
                   Next
                   _lastRow = _orgtable.Rows.Find(_key)
                   If _lastRow Is Nothing Then
                       ' A logged key that is already absent from the original table is skipped.
                       Continue For
                   End If
                   _orgtable.Rows.Remove(_lastRow)
               Next
               ' Clearing the log after applying it keeps the next call from replaying the same
               ' deletes.
               _table.DataSet.Tables(s).Clear()
           End If
       End If
   End Sub


   '*******************************************************************
   ' 機能          : 使用後削除テーブルを消す
   ' 　DataTable_Delete テーブルの項目をクリアする。
   ' 引数          : DataTable 元テーブルを渡す
   '戻り値        : なし
   '*******************************************************************
   Public Sub DropDeleteLogTable(ByRef _table As DataTable)
       Dim _dst As DataTable
       Dim _name As String

       _name = _table.TableName & "_Delete"

       For Each _dst In _table.DataSet.Tables
           If _dst.TableName = _name Then
               ' Only the log rows are discarded. The table itself stays, so later deletes are
               ' logged into it again.
               _table.DataSet.Tables(_name).Clear()
               Exit For
           End If
       Next
   End Sub

End Module
