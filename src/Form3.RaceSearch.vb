' Searches race records for Form3 and lists the matches in DataGridView1. Button1_Click first
' checks for a setup file and a previous PiData.db, then builds a 14-column grid. It sets sPi from
' the combo box or the text box and calls Comtori or Tbtori, and then the s- or To-prefixed
' variants, picked by which database files exist. These methods report back through shared fields:
' Emes carries an error text, rCoun the match count, srCoun whether the s-search found anything,
' and mNentuki/imNentuki the date of the last match. Every exit path of Button1_Click calls Buttyu
' to give the buttons back.
Imports System.Data.SQLite
Imports System.IO
Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Typed as Object, so each GetCodeName call in Comtori is late-bound and resolved only at run
    ''' time. A missing member or a Nothing value surfaces as an exception, which Comtori's Catch
    ''' turns into Emes.
    ''' </summary>
    Private objCodeConv As Object

    ''' <summary>
    ''' Runs the whole search. Every early Exit Sub resets the cursor, rCoun and Emes and calls
    ''' Buttyu before leaving, so a new exit path must do the same or the buttons stay disabled.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            'マウスポインタがビジー状態のカーソルに変わる
            Me.Cursor = Cursors.AppStarting
            ' Disables the buttons so no second search or grid edit can start while this one runs;
            ' Buttyu re-enables them.
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button7.Enabled = False
            Button8.Enabled = False
            Button6.Enabled = False

            Dim rakuFile As String
            ' The existence of lftime.xml next to the executable is treated as proof that setup
            ' has been done.
            rakuFile = Application.StartupPath + "\lftime.xml"
            If File.Exists(rakuFile) = False Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("セットアップをしてください", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Call Buttyu()
                GC.Collect()
                Exit Sub
            End If
            rCoun = 0
            Emes = ""
            'プレレース確認
            Dim ris As Boolean
            ' SQLite creates an empty file when the database is absent, so a missing PiData.db
            ' reaches the table check with no tables. ris then ends False, and the file is deleted
            ' below.
            Using ptdb As New SQLiteConnection("Data Source=PiData.db")
                ptdb.Open()
                'プレダウンのレース用テーブルが存在する場合は件数チェック
                'プレ出走表有り

                Using pcmd As SQLiteCommand = ptdb.CreateCommand
                    pcmd.CommandText =
                                "SELECT COUNT(*) FROM sqlite_master WHERE TYPE='table' AND name='pUMA_RACEur3'"
                    ' The row count is queried only after sqlite_master confirms the table exists,
                    ' because counting a missing table would throw.
                    If Convert.ToInt32(pcmd.ExecuteScalar()) > 0 Then
                        pcmd.CommandText = "SELECT COUNT(*) FROM pUMA_RACEur3"
                        If Convert.ToInt32(pcmd.ExecuteScalar()) <> 0 Then
                            ris = True
                        Else
                            ris = False
                        End If
                    Else
                        ris = False
                    End If
                End Using
                ptdb.Close()
            End Using
            '前回の不完全データを削除
            If ris = False Then
                ' A PiData.db without pUMA_RACEur3 rows counts as leftover incomplete data. It is
                ' removed without asking, unlike the confirmed deletion below.
                File.Delete(Application.StartupPath + "\PiData.db")
            End If
            ' Whitespace-only text trims to "", which VB treats as equal to Nothing. Such input
            ' counts as nothing entered, just like an unselected combo box.
            If (ComboBox3.SelectedItem = Nothing) And TextBox1.Text.Trim = Nothing Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("選択されていません", "Error",
                                                  MessageBoxButtons.OK, MessageBoxIcon.Error
                                                 )
                rCoun = 0
                Emes = Nothing
                Call Buttyu()
                GC.Collect()
                Exit Sub
            End If

            'データベースファイルの存在をチェック
            Dim DBFile As String
            DBFile = Application.StartupPath + "\PiData.db"

            ' Reached only when the file survived the check above, meaning it holds pUMA_RACEur3
            ' rows. The dialog defaults to No so that an Enter key keeps the data.
            If File.Exists(DBFile) = True Then
                'データベースファイルが存在する場合
                Dim btna As DialogResult
                btna = MessageBox.Show("前回のデータ破棄して新規作成しますか",
                     "前回のデータあり", MessageBoxButtons.YesNo,
                    MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                If btna = DialogResult.No Then
                    Me.Cursor = Cursors.Default
                    rCoun = 0
                    Emes = Nothing
                    Call Buttyu()
                    GC.Collect()
                    Exit Sub
                End If
                '■DBデータ削除
                DataGridView1.DataSource = Nothing
                '■列情報削除
                DataGridView1.Columns.Clear()
                '■行データ削除
                DataGridView1.Rows.Clear()
                DataGridView1.DataSource = Nothing
                File.Delete(Application.StartupPath + "\PiData.db")
            End If
            ' Setting ColumnCount creates the 14 unbound columns that the search methods fill by
            ' index; the header order below must match the Cells(n) indices in Comtori.
            DataGridView1.ColumnCount = 14

            '列ヘッダーのテキストを設定する
            DataGridView1.Columns(0).HeaderText = "レース数"
            DataGridView1.Columns(1).HeaderText = "年"
            DataGridView1.Columns(2).HeaderText = "月日"
            DataGridView1.Columns(3).HeaderText = "回"
            DataGridView1.Columns(4).HeaderText = "場"
            DataGridView1.Columns(5).HeaderText = "日目"
            DataGridView1.Columns(6).HeaderText = "レース名"
            DataGridView1.Columns(7).HeaderText = "グレード"
            DataGridView1.Columns(8).HeaderText = "競争種"
            DataGridView1.Columns(9).HeaderText = "重"
            DataGridView1.Columns(10).HeaderText = "性制"
            DataGridView1.Columns(11).HeaderText = "距離"
            DataGridView1.Columns(12).HeaderText = "トラック"
            DataGridView1.Columns(13).HeaderText = "key"
            '変数宣言
            fkey = ""
            fkeyra = ""
            Dim dtoJPath As String
            Dim ssJPath As String
            dtoJPath = Application.StartupPath + "\ToJVData.db"
            ssJPath = Application.StartupPath + "\sJVData.db"
            toOrs = ""
            srCoun = False
            ' The combo box wins when both inputs are filled. Comtori/Tbtori always run first; the
            ' s-variants are used when sJVData.db exists, and the To-variants are used when the
            ' s-search sets no srCoun or only ToJVData.db exists.
            If ComboBox3.SelectedItem <> Nothing Then
                sPi = ComboBox3.SelectedItem
                Call Comtori()
                If IO.File.Exists(ssJPath) Then
                    toOrs = "s"
                    Call sComtori()
                    If srCoun = False Then
                        toOrs = "to"
                        Call ToComtori()
                    End If
                    ' Clearing Emes here discards any message set by Comtori or the s/To calls in
                    ' this branch. The check below therefore only stops the run in the branch
                    ' where sJVData.db is absent.
                    Emes = ""
                ElseIf IO.File.Exists(dtoJPath) Then
                    toOrs = "to"
                    Call ToComtori()
                End If
            ElseIf TextBox1.Text <> Nothing Then
                sPi = TextBox1.Text
                Call Tbtori()
                If IO.File.Exists(ssJPath) Then
                    toOrs = "s"
                    Call sTbtori()
                    If srCoun = False Then
                        toOrs = "to"
                        Call ToTbtori()
                    End If
                    Emes = ""
                ElseIf IO.File.Exists(dtoJPath) Then
                    toOrs = "to"
                    Call ToTbtori()

                End If
            Else
                Me.Cursor = Cursors.Default
                MessageBox.Show("不明", "Error",
                                               MessageBoxButtons.OK, MessageBoxIcon.Error)

                rCoun = 0
                Emes = Nothing
                Call Buttyu()
                GC.Collect()
                Exit Sub
            End If
            ' On an error the grid keeps whatever rows were added before it, and the widths below
            ' are not applied.
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show(Emes, "Error",
                                               MessageBoxButtons.OK, MessageBoxIcon.Error)

                rCoun = 0
                Emes = Nothing
                Call Buttyu()
                GC.Collect()
                Exit Sub
            End If

            ' Widths are set after the fill. They index columns 0–13, which exist from the
            ' ColumnCount line above.
            DataGridView1.Columns(0).Width = 40
            DataGridView1.Columns(1).Width = 40
            DataGridView1.Columns(2).Width = 40
            DataGridView1.Columns(3).Width = 40
            DataGridView1.Columns(4).Width = 50
            DataGridView1.Columns(5).Width = 60
            DataGridView1.Columns(6).Width = 170
            DataGridView1.Columns(7).Width = 90
            DataGridView1.Columns(8).Width = 70
            DataGridView1.Columns(9).Width = 40
            DataGridView1.Columns(10).Width = 40
            DataGridView1.Columns(11).Width = 40
            DataGridView1.Columns(12).Width = 70
            DataGridView1.Columns(13).Width = 120
            DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Me.Cursor = Cursors.Default
            ' rCoun holds the number of rows written. In Comtori it is the last row index plus
            ' one, for example 3 after rows 0, 1 and 2.
            MessageBox.Show(rCoun.ToString + "R完了", "完了",
                       MessageBoxButtons.OK, MessageBoxIcon.Information)
            rCoun = 0
            Emes = Nothing
            GC.Collect()
            Call Buttyu()

        Catch ex As Exception
            ' Any exception in the steps above lands here and gets the same cleanup as the early
            ' exits, so the buttons are re-enabled.
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "Error",
                                                    MessageBoxButtons.OK, MessageBoxIcon.Error)

            rCoun = 0
            Emes = Nothing
            Call Buttyu()
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' ボタン有効化: gives back the buttons that Button1, Button7 and Button8 disable at their start.
    ''' </summary>
    Private Sub Buttyu()
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
        Button4.Enabled = True
        Button5.Enabled = True
        Button7.Enabled = True
        Button8.Enabled = True
        Button6.Enabled = True
    End Sub

    ''' <summary>
    ''' The form shown by ShowDialog is not disposed when it closes, so it is disposed explicitly
    ''' once the dialog returns.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim objSelect As New Form6

        'フォームを表示する
        objSelect.ShowDialog(Me)
        objSelect.Dispose()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Index -1 leaves SelectedItem as Nothing; together with the cleared text this is the
        ' "nothing selected" state that Button1_Click rejects.
        ComboBox3.SelectedIndex = -1
        TextBox1.Clear()
    End Sub

    ''' <summary>
    ''' Removes the columns as well as the rows, so a later Button5_Click or search has to rebuild
    ''' the 14 columns.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        '■DBデータ削除
        DataGridView1.DataSource = Nothing
        '■列情報削除
        DataGridView1.Columns.Clear()
        '■行データ削除
        DataGridView1.Rows.Clear()
        DataGridView1.DataSource = Nothing
        GC.Collect()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        For Each row As DataGridViewRow In DataGridView1.SelectedRows
            ' The placeholder row for new entries cannot be removed, so it is skipped.
            If row.IsNewRow = False Then
                DataGridView1.Rows.Remove(row)
            End If
        Next
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Try
            ' Rebuilds the 14 columns when Button3 has cleared them, so a manual row always has
            ' the same layout as searched rows.
            DataGridView1.ColumnCount = 14

            '列ヘッダーのテキストを設定する
            DataGridView1.Columns(0).HeaderText = "レース数"
            DataGridView1.Columns(1).HeaderText = "年"
            DataGridView1.Columns(2).HeaderText = "月日"
            DataGridView1.Columns(3).HeaderText = "回"
            DataGridView1.Columns(4).HeaderText = "場"
            DataGridView1.Columns(5).HeaderText = "日目"
            DataGridView1.Columns(6).HeaderText = "レース名"
            DataGridView1.Columns(7).HeaderText = "グレード"
            DataGridView1.Columns(8).HeaderText = "競争種"
            DataGridView1.Columns(9).HeaderText = "重"
            DataGridView1.Columns(10).HeaderText = "性制"
            DataGridView1.Columns(11).HeaderText = "距離"
            DataGridView1.Columns(12).HeaderText = "トラック"
            DataGridView1.Columns(13).HeaderText = "key"

            ' Rows.Add throws when the grid is data-bound or has no columns; the Catch only
            ' reports that the row could not be added.
            DataGridView1.Rows.Add()
        Catch ex As Exception
            MessageBox.Show("行追加できません。", "Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Scans every RACE row of JVData.db in date and venue order and adds a grid row for each
    ''' record whose name matches sPi. It sets rCoun, mNentuki/imNentuki and Emes for the caller
    ''' instead of throwing.
    ''' </summary>
    Public Sub Comtori()
        Try
            ' Stays "0" when no race matches, so the entry search then takes any date.
            mNentuki = "0"

            Using dtojv As New SQLiteConnection("Data Source=JVData.db")
                dtojv.Open()

                Using dtojvcmd As SQLiteCommand = dtojv.CreateCommand()

                    dtojvcmd.CommandText = "SELECT * FROM RACE ORDER BY rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum"

                    Using dtojvreader As SQLiteDataReader = dtojvcmd.ExecuteReader()
                        If dtojvreader.HasRows = True Then
                            While dtojvreader.Read()
                                ' The RACE column holds a comma-separated record. Fields are read
                                ' by position: 1 a filter flag, 3 the year, 11 the race name, 25
                                ' the sex-restriction code, 33 the distance, and so on.
                                Dim sraData As String = dtojvreader("RACE")
                                If sraData.IndexOf("'"c) > -1 Then
                                    ' Doubling single quotes happens before Split and Mid. Every
                                    ' field and the key in cell 13 carry the escaped form, and the
                                    ' key's character positions shift when a quote appears before
                                    ' them.
                                    sraData = sraData.Replace("'", "''")
                                End If
                                Dim strRaceArray() As String = sraData.Split(","c)
                                ' Records whose field 1 equals "9" are skipped entirely and never
                                ' reach the venue or name checks.
                                If strRaceArray(1) <> "9" Then
                                    Select Case dtojvreader("rJyoCD")
                                        ' Only rJyoCD values 01 to 10 pass; any other code falls
                                        ' through the Select with no row added.
                                        Case "05", "06", "08", "09", "03", "04", "07", "10", "01", "02"

                                            ' Like treats sPi as a pattern, so *, ? and # in the
                                            ' text box act as wildcards. The trimmed name must
                                            ' match the whole pattern, not contain it.
                                            If strRaceArray(11).Trim() Like sPi Then

                                                Dim Pc As String
                                                ' Uses the second character of the trimmed field 25;
                                                ' for example a field ending up as "04" yields "4"
                                                ' and the label 牡牝. Any unlisted character gives
                                                ' "er".
                                                Pc = Mid(strRaceArray(25).TrimEnd(), 2, 1)
                                                Dim pct As String
                                                Select Case Pc
                                                    Case "4"
                                                        pct = "牡牝"
                                                    Case "2"
                                                        pct = "牝"
                                                    Case "3"
                                                        pct = "牡セ"
                                                    Case "1"
                                                        pct = "牡"
                                                    Case "0"
                                                        pct = "なし"
                                                    Case Else
                                                        pct = "er"

                                                End Select

                                                ' Concatenates the year and month-day strings, so
                                                ' mNentuki keeps the leading zeros of the month-day
                                                ' part.
                                                mNentuki = dtojvreader("rYear") & dtojvreader("rMonthDay")

                                                DataGridView1.Rows.Add()

                                                ' r is the last row index, and cell 0 shows it
                                                ' one-based. For example, Count 5 after the add
                                                ' gives r = 4 and number 5.
                                                Dim r As Integer = DataGridView1.Rows.Count - 1
                                                'データベースに書き込むのは1始まり
                                                DataGridView1.Rows(r).Cells(0).Value = r + 1
                                                DataGridView1.Rows(r).Cells(1).Value = strRaceArray(3)
                                                DataGridView1.Rows(r).Cells(2).Value = strRaceArray(4)
                                                DataGridView1.Rows(r).Cells(3).Value = strRaceArray(6)
                                                DataGridView1.Rows(r).Cells(4).Value =
                                                    objCodeConv.GetCodeName("2001", strRaceArray(5), "3")
                                                DataGridView1.Rows(r).Cells(5).Value = strRaceArray(7)
                                                DataGridView1.Rows(r).Cells(6).Value = strRaceArray(11).TrimEnd()
                                                DataGridView1.Rows(r).Cells(7).Value =
                                                    objCodeConv.GetCodeName("2003", strRaceArray(22), "1")
                                                DataGridView1.Rows(r).Cells(8).Value =
                                                        objCodeConv.GetCodeName("2005", strRaceArray(24), "2")
                                                ' Only the first character of the converted name is
                                                ' shown, which fits the 40-pixel column.
                                                DataGridView1.Rows(r).Cells(9).Value = Strings.Left(objCodeConv.GetCodeName("2008", strRaceArray(26), "1"), 1)
                                                DataGridView1.Rows(r).Cells(10).Value = pct
                                                DataGridView1.Rows(r).Cells(11).Value = strRaceArray(33)
                                                DataGridView1.Rows(r).Cells(12).Value =
                                                     objCodeConv.GetCodeName("2009", strRaceArray(35), "2")
                                                ' Characters 15 to 35 of the record string become
                                                ' the key column.
                                                DataGridView1.Rows(r).Cells(13).Value = Mid(sraData, 15, 21)
                                                Pc = Nothing
                                                pct = Nothing
                                                ' rCoun tracks the latest number rather than
                                                ' counting up, so it equals the row count only while
                                                ' numbering starts from an empty grid.
                                                rCoun = r + 1
                                            End If
                                    End Select
                                End If

                                sraData = Nothing
                                strRaceArray = Nothing
                            End While
                            dtojvreader.Close()

                            ' Each matching row overwrites mNentuki, so it ends as the year and
                            ' month-day of the last match in the ORDER BY. Four plus four digits
                            ' give 8, which stays under Int32's 2147483647.
                            If Int32.TryParse(mNentuki, imNentuki) Then
                                imNentuki = Int32.Parse(mNentuki)
                            Else
                                ' Exiting inside the Using blocks still disposes the reader,
                                ' command and connection.
                                Emes = "2:mNentukiの数値変換エラー"
                                Exit Sub
                            End If
                        Else
                            'データがない場合の処理
                            Emes = "RACEデータがありません"
                            dtojv.Close()
                            Exit Sub
                        End If
                    End Using
                    ' Button1_Click resets rCoun to 0 before calling, so zero here means no record
                    ' passed all filters in this scan.
                    If rCoun = 0 Then
                        Emes = "選択レースはありませんでした。"
                    End If
                End Using
                dtojv.Close()
            End Using
        Catch ex As Exception
            ' Exceptions, including a short record whose Split lacks index 35, become an Emes
            ' message. The caller's Emes check decides whether that stops the run.
            Emes = ex.Message
            Exit Sub
        End Try
    End Sub

End Class
