' Lets the user pick a SQLite file, list its user tables, browse a chosen table 1000 rows at a
' time in a grid, and write grid edits back. Choosing a file builds CurrentConnectionString and
' fills ListBox1. Picking a table resets the page, counts the rows and calls DisplayTableData,
' which stores the adapter and DataTable of the shown page in fields. The paging buttons change
' CurrentPage and reload. Save reuses that same adapter and DataTable to write the changes back,
' then recounts the rows.
Option Strict On
Imports System.Data.SQLite
Imports System.IO
Imports System.Data

Public Class Form6

#Region "接続情報"
    ' 現在の接続文字列を保持（選択時に更新）
    Private CurrentConnectionString As String = ""

    ' ページ関連変数
    Private ReadOnly PageSize As Integer = 1000  ' 1ページあたりの行数
    ''' <summary>
    ''' Zero-based page index; DisplayTableData turns it into an OFFSET of CurrentPage * PageSize.
    ''' </summary>
    Private CurrentPage As Integer = 0
    ''' <summary>
    ''' Refreshed only when a table is selected and after a save. UpdatePageLabel and the Next/Last
    ''' buttons compute the last page from this cached value.
    ''' </summary>
    Private TotalRows As Integer = 0
    Private CurrentTableName As String = ""      ' 現在閲覧中のテーブル名

    ' コマンドビルダー用
    Private currentAdapter As SQLiteDataAdapter = Nothing
    ''' <summary>
    ''' Save writes the changes in currentDt through currentAdapter, so both must come from the same
    ''' DisplayTableData call.
    ''' </summary>
    Private currentDt As DataTable = Nothing
#End Region

    ''' <summary>
    ''' ファイル選択とテーブル一覧読み込み
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Using openFileDialog As New OpenFileDialog()
            openFileDialog.Filter =
                "SQLite Database (*.db;*.sqlite;*.sqlite3)|*.db;*.sqlite;*.sqlite3|All Files (*.*)|*.*"
            openFileDialog.Title = "データベースファイルを選択してください"
            ' Keeps the working folder, where the other forms open their databases by name.
            openFileDialog.RestoreDirectory = True

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Dim dbFilePath As String = openFileDialog.FileName
                CurrentConnectionString = $"Data Source={dbFilePath};Version=3;"
                Dim fileName As String = IO.Path.GetFileName(dbFilePath)
                LabelDbPath.Text = fileName
                LabelDbPath.ForeColor = Color.Black
                ' The page shown from the previous file is not saved into this one.
                CurrentTableName = ""
                Try
                    LoadTableList(CurrentConnectionString)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    Public Sub LoadTableList(connectionString As String)
        ' The ESCAPE clause makes "_" literal, so only names starting with "sqlite_" are hidden.
        ' Without it, "_" matches any character, and a table such as "sqlite1data" would also be
        ' dropped.
        Dim sqlQuery As String = "SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite\_%' ESCAPE '\';"
        ListBox1.Items.Clear()
        Using connection As New SQLiteConnection(connectionString)
            Using command As New SQLiteCommand(sqlQuery, connection)
                connection.Open()
                Using reader As SQLiteDataReader = command.ExecuteReader()
                    While reader.Read()
                        ListBox1.Items.Add(reader("name").ToString())
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' テーブル選択時：総件数を取得してから1ページ目を表示
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(CurrentConnectionString) Then
            CurrentTableName = ListBox1.SelectedItem.ToString()
            CurrentPage = 0
            ' Counted before DisplayTableData because its UpdatePageLabel call reads TotalRows.
            TotalRows = GetTotalRowCount(CurrentConnectionString, CurrentTableName)
            DisplayTableData()
        End If
    End Sub

    ''' <summary>
    ''' ページデータの取得と表示 & Adapter/DataTableの構築
    ''' </summary>
    Private Sub DisplayTableData()
        If String.IsNullOrEmpty(CurrentTableName) Then Exit Sub
        ' Rejects names with a quote or semicolon; closing brackets are handled later by doubling.
        If CurrentTableName.Contains("'") OrElse CurrentTableName.Contains(";") Then
            MessageBox.Show("不正なテーブル名です。")
            Exit Sub
        End If

        ' Page 2 gives an offset of 2 * 1000 = 2000, so rows 2001 to 3000 are fetched.
        Dim offset As Integer = CurrentPage * PageSize

        ' 保存用にSELECTクエリを構築
        Dim selectQuery As String = $"SELECT * FROM [{CurrentTableName.Replace("]", "]]")}] LIMIT {PageSize} OFFSET {offset}"

        ' Fill opens and closes this connection itself. The adapter keeps a reference to it after
        ' End Using disposes it, which is why Save attaches a fresh connection.
        Using connection As New SQLiteConnection(CurrentConnectionString)
            currentAdapter = New SQLiteDataAdapter(selectQuery, connection)
            currentDt = New DataTable()

            Try
                currentAdapter.Fill(currentDt)
                ' Clearing the binding first drops the previous table's columns before the new
                ' DataTable is bound.
                DataGridView1.DataSource = Nothing
                DataGridView1.DataSource = currentDt
                UpdatePageLabel()
            Catch ex As Exception
                MessageBox.Show($"データの読み込みに失敗しました: {ex.Message}")
            End Try
        End Using
    End Sub

    Private Function GetTotalRowCount(connectionString As String, tableName As String) As Integer
        Dim countQuery As String = $"SELECT COUNT(*) FROM [{tableName.Replace("]", "]]")}]"
        Using connection As New SQLiteConnection(connectionString)
            Using command As New SQLiteCommand(countQuery, connection)
                connection.Open()
                ' COUNT(*) comes back as a 64-bit value; Convert.ToInt32 throws OverflowException
                ' above Int32.MaxValue.
                Return Convert.ToInt32(command.ExecuteScalar())
            End Using
        End Using
    End Function

    Private Sub UpdatePageLabel()
        ' With no rows there is no page to move to, so all four paging buttons are disabled.
        If TotalRows = 0 Then
            LabelPageInfo.Text = "0 / 0 件 (0 ページ)"
            ButtonFirst.Enabled = False : ButtonPrev.Enabled = False : ButtonNext.Enabled = False : ButtonLast.Enabled =
                False
            Return
        End If

        ' With 2500 rows: Ceiling(2.5) = 3, so maxPage = 2 and the valid pages are 0 to 2.
        Dim maxPage As Integer = CInt(Math.Ceiling(CDbl(TotalRows) / PageSize)) - 1
        If maxPage < 0 Then maxPage = 0

        ' On page 2 of 2500 rows this gives 2001 to Min(3000, 2500) = 2500.
        Dim startRow As Integer = (CurrentPage * PageSize) + 1
        Dim endRow As Integer = Math.Min(((CurrentPage + 1) * PageSize), TotalRows)

        LabelPageInfo.Text =
            $"{startRow} ～ {endRow} 件目 / 全 {TotalRows} 件 ({CurrentPage + 1} / {maxPage + 1} ページ)"

        ButtonFirst.Enabled = (CurrentPage > 0)
        ButtonPrev.Enabled = (CurrentPage > 0)
        ButtonNext.Enabled = (CurrentPage < maxPage)
        ButtonLast.Enabled = (CurrentPage < maxPage)
    End Sub

    ' --- ボタンのクリックイベント群 ---

    Private Sub ButtonFirst_Click(sender As Object, e As EventArgs) Handles ButtonFirst.Click
        CurrentPage = 0 : DisplayTableData()
    End Sub

    Private Sub ButtonPrev_Click(sender As Object, e As EventArgs) Handles ButtonPrev.Click
        ' In a single-line If, both statements after Then are conditional, so nothing reloads on
        ' page 0.
        If CurrentPage > 0 Then CurrentPage -= 1 : DisplayTableData()
    End Sub

    Private Sub ButtonNext_Click(sender As Object, e As EventArgs) Handles ButtonNext.Click
        ' Same formula as UpdatePageLabel, so this stays in step with the enabled state of the
        ' button.
        Dim maxPage As Integer = CInt(Math.Ceiling(CDbl(TotalRows) / PageSize)) - 1
        If CurrentPage < maxPage Then CurrentPage += 1 : DisplayTableData()
    End Sub

    Private Sub ButtonLast_Click(sender As Object, e As EventArgs) Handles ButtonLast.Click
        Dim maxPage As Integer = CInt(Math.Ceiling(CDbl(TotalRows) / PageSize)) - 1
        ' With zero rows the formula yields -1, and this clamps it to page 0.
        If maxPage < 0 Then maxPage = 0
        CurrentPage = maxPage
        DisplayTableData()
        ' Selects the last row on the final page and scrolls to it; any exception from this is
        ' ignored, so the page still shows.
        If DataGridView1.RowCount > 0 Then
            Try
                Dim lastRowIndex As Integer = DataGridView1.RowCount - 1
                DataGridView1.CurrentCell = DataGridView1.Rows(lastRowIndex).Cells(0)
                DataGridView1.FirstDisplayedScrollingRowIndex = lastRowIndex
            Catch
            End Try
        End If
    End Sub

    ' --- データベースへの保存ロジック ---
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        If currentAdapter Is Nothing OrElse currentDt Is Nothing OrElse String.IsNullOrEmpty(CurrentTableName) Then
            Return
        End If

        Using connection As New SQLiteConnection(CurrentConnectionString)
            Try
                ' Points the stored select command at a new open connection, which the command
                ' builder uses to read the table schema.
                currentAdapter.SelectCommand.Connection = connection
                connection.Open()

                ' The builder derives INSERT, UPDATE and DELETE commands from the SELECT. Update
                ' then applies each added, changed or deleted row in currentDt.
                Using cb As New SQLiteCommandBuilder(currentAdapter)
                    currentAdapter.Update(currentDt)
                    MessageBox.Show("変更をデータベースに保存しました！", "保存完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Using

                ' Inserts and deletes change the total, so the count and label are refreshed;
                ' CurrentPage and the grid are left as they are.
                TotalRows = GetTotalRowCount(CurrentConnectionString, CurrentTableName)
                UpdatePageLabel()

            Catch ex As Exception
                MessageBox.Show(
                    $"保存に失敗しました。テーブルに主キー（Primary Key）が設定されているか確認してください。{Environment.NewLine}エラー詳細: {ex.Message}", "エラー",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

End Class
