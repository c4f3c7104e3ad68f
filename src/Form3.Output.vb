' Handles the Button7 click that builds the output. It checks setup, decides whether an existing
' PiData.db can be reused, and otherwise copies the race records named in the grid into table
' pRACE of PiData.db. It then runs a fixed chain of processing steps. Each key in grid column 13
' is looked up in JVData.db; when that finds nothing and the key equals fkey, the text comes from
' fkeyra or from sJVData.db, depending on toOrs. The steps share the form field Emes: a step that
' leaves it non-empty stops the chain. Every exit path calls Buttyu.
Imports System.Data.SQLite
Imports System.IO
Imports System.Xml
Imports AxJVDTLabLib
Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the UI thread from start to end, so the database work blocks the form except where
    ''' Application.DoEvents lets Label1 repaint.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Try
            'クリック後にボタン無効化
            Me.Cursor = Cursors.AppStarting
            ' The buttons stay disabled so that clicks during the Application.DoEvents calls below
            ' cannot start another run while this one is working.
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button7.Enabled = False
            Button8.Enabled = False
            Button6.Enabled = False

            'setupチェック
            If (File.Exists(Application.StartupPath & "\lftime.xml") = False) Then
                ' The setup file lftime.xml must exist in the startup folder. Without it nothing
                ' is read or written and the handler ends here.
                Me.Cursor = Cursors.Default
                MessageBox.Show("セットアップをしてください。", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Information)

                'ボタン有効化
                Buttyu()
                GC.Collect()
                Exit Sub
            End If

            ' Becomes True only when PiData.db has table pUMA_RACEur3 with at least one row. It
            ' decides below whether the old database file is kept or deleted.
            Dim data_kakujituP As Boolean
            Emes = ""

            Label1.Text = "経過時間00:00"
            ' With default settings, SQLite creates a missing database file on Open, so an absent
            ' file gives the "no table" result rather than an error.
            Using scn5 = New SQLiteConnection("Data Source=PiData.db")
                scn5.Open()
                Using com5 = scn5.CreateCommand()
                    ' Checks sqlite_master first because counting the rows of a table that does
                    ' not exist would raise an error instead of returning zero.
                    com5.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE TYPE='table' AND name='pUMA_RACEur3'"
                    Dim count5 As Integer = Convert.ToInt32(com5.ExecuteScalar())

                    If (count5 > 0) Then
                        'マスタ
                        com5.CommandText = "SELECT COUNT(*) FROM pUMA_RACEur3"
                        Dim count7 As Integer = Convert.ToInt32(com5.ExecuteScalar())
                        If (count7 <> 0) Then
                            'データあり
                            data_kakujituP = True
                        Else
                            'データなし
                            data_kakujituP = False
                        End If
                    Else
                        'テーブルなし
                        data_kakujituP = False
                    End If
                End Using
                scn5.Close()
            End Using

            ' A database whose pUMA_RACEur3 is missing or empty is treated as never output and
            ' removed. File.Delete raises no error when the file is already absent, so this also
            ' works on a first run.
            If (data_kakujituP = False) Then
                '空であれば初期化
                File.Delete(Application.StartupPath & "\PiData.db")
            End If

            ' From here on, the existence of this file is what counts as earlier output that can
            ' be reused.
            Dim dbPathP As String = Application.StartupPath & "\PiData.db"

            '出力されているデータかを調べる
            ' The branch order decides which checks apply: an empty grid goes to reuse or stops, a
            ' filled grid with an existing database offers reuse, and the 200-row limit is checked
            ' only when no database file exists.
            If DataGridView1.Rows.Count = 0 Then

                ' With an empty grid, the user can rebuild from earlier output if it exists. With
                ' no file either, there is nothing to process and the handler stops.
                If (File.Exists(dbPathP) = True) Then
                    ' The default button is No (Button2), so pressing Enter declines reuse. A
                    ' Yes/No dialog returns only these two results, so one of the two branches
                    ' always ends the handler.
                    Dim youkestsu4 As DialogResult = MessageBox.Show("前回のデータで作成しますか?", "グリッドビューにデータがありません", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                    If youkestsu4 = DialogResult.Yes Then
                        '処理中
                        Label1.Text = "処理中00:00経過"
                        Application.DoEvents()

                        'stopwatch
                        swt = New Stopwatch
                        swt.Start()
                        ' Reuse runs only Testnow7, the last step of the full chain, and skips the
                        ' copy into pRACE and all steps before it. Emes was set to an empty string
                        ' above, so an empty value afterwards means the step succeeded.
                        Testnow7()

                        Me.Cursor = Cursors.Default
                        If Emes = "" Then
                            MessageBox.Show("完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show(Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        ' In Visual Basic, Nothing compares equal to an empty string, so setting
                        ' Emes to Nothing still counts as "no error" in later checks.
                        Emes = Nothing

                        'ボタン有効化
                        Buttyu()

                        'stopwatch停止
                        swt.Stop()
                        swt = Nothing
                        GC.Collect()
                        Exit Sub
                    ElseIf youkestsu4 = DialogResult.No Then
                        Me.Cursor = Cursors.Default
                        'ボタン有効化
                        Buttyu()
                        GC.Collect()
                        Exit Sub
                    End If
                Else
                    Me.Cursor = Cursors.Default
                    MessageBox.Show("グリッドビューにデータがありません。", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    'ボタン有効化
                    Buttyu()
                    GC.Collect()
                    Exit Sub
                End If
            ElseIf (File.Exists(dbPathP) = True) Then
                ' With rows in the grid but output already on disk, Yes ignores the grid and
                ' rebuilds only from the stored data through Testnow7. No ends the handler without
                ' any work.
                Dim youkestsu4 As DialogResult = MessageBox.Show("出力済みデータで出力しますか?" & vbCrLf & "当該レースまでのチェックは反映されません。", "出力済み", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                If youkestsu4 = DialogResult.Yes Then
                    '処理中
                    DataGridView1.DataSource = Nothing
                    DataGridView1.Columns.Clear()
                    DataGridView1.Rows.Clear()
                    DataGridView1.DataSource = Nothing
                    Label1.Text = "処理中00:00経過"
                    Application.DoEvents()

                    'stopwatch
                    swt = New Stopwatch
                    swt.Start()

                    Testnow7()
                    Me.Cursor = Cursors.Default
                    If Emes = "" Then
                        MessageBox.Show("完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    Emes = ""

                    'ボタン有効化
                    Buttyu()

                    'stopwatch停止
                    swt.Stop()
                    swt = Nothing
                    GC.Collect()
                    Exit Sub
                ElseIf youkestsu4 = DialogResult.No Then
                    Me.Cursor = Cursors.Default
                    'ボタン有効化
                    Buttyu()
                    GC.Collect()
                    Exit Sub
                End If
            ElseIf DataGridView1.Rows.Count > 200 Then
                ' The 200-row limit applies only to a fresh build with no database file. More rows
                ' end the handler before the database is touched.
                Me.Cursor = Cursors.Default
                MessageBox.Show("200までにしてください。", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                'ボタン有効化
                Buttyu()
                GC.Collect()
                Exit Sub
            End If

            'グリッドビューにデータがある
            '処理中
            Label1.Text = "処理中00:00経過"
            ' DoEvents lets the label repaint before the long synchronous copy starts.
            Application.DoEvents()

            'stopwatch
            swt = New Stopwatch
            swt.Start()

            ' Collects the race keys before any database work, so the loop below reads a fixed
            ' list rather than the live grid.
            Dim aryList = New List(Of String)

            For i As Integer = 0 To DataGridView1.Rows.Count - 1
                ' Column 13 holds the race key as six comma-separated parts: year, month-day,
                ' JyoCD, Kaiji, Nichiji and race number. For example "a,b,c,d,e,f" splits into
                ' item2(0) = a through item2(5) = f. Blank cells stay in the list.
                aryList.Add(DataGridView1.Rows(i).Cells(13).Value)
            Next

            ' cntSelf is the 1-based position of the key being processed, blank keys included. If
            ' the third key fails, the message reports 3, which matches the third grid row.
            Dim cntSelf As Integer = 0
            ' Errors during the copy into pRACE are caught here and shown with the "sq:" prefix.
            ' The outer handler does not see them.
            Try
                Using scn5 = New SQLiteConnection("Data Source=PiData.db")

                    scn5.Open()

                    Using com5 = scn5.CreateCommand()
                        'テーブルなければ
                        com5.CommandText = "CREATE TABLE IF NOT EXISTS pRACE (prYear text, prMonthDay text, prJyoCD text, prKaiji text, prNichiji text, prRaceNum text, pRACE text,
                                PRIMARY KEY(prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum))"
                        ' The composite primary key on the six parts lets each race be stored at
                        ' most once. The ON CONFLICT clauses below rely on it.
                        com5.ExecuteNonQuery()
                        'maximum
                        com5.CommandText = "pragma synchronous=Normal"
                        ' Setting synchronous to NORMAL with WAL journaling cuts the disk syncs
                        ' per write. The WAL journal mode is stored in the database file and stays
                        ' in effect for later connections.
                        com5.ExecuteNonQuery()
                        com5.CommandText = "PRAGMA journal_mode=WAL"
                        com5.ExecuteNonQuery()

                        ' JVData.db is the main source of race records and is only read here.
                        Using scn6 = New SQLiteConnection("Data Source=JVData.db")
                            scn6.Open()
                            Dim ctx As SQLiteTransaction
                            Using com6 = scn6.CreateCommand()
                                ' The transaction belongs to the PiData.db connection, so all
                                ' pRACE inserts for the whole key list are committed together
                                ' after the loop.
                                ctx = scn5.BeginTransaction()
                                'トランザクション開始

                                For Each item As String In aryList

                                    cntSelf = cntSelf + 1

                                    Dim PraBuf As String
                                    Dim item2() As String

                                    ' Blank keys are skipped. A Nothing cell value also compares
                                    ' equal to an empty string in Visual Basic and is skipped as
                                    ' well.
                                    If item <> "" Then

                                        ' A key with fewer than six parts makes the item2 indexing
                                        ' below throw an index error, which the inner Catch
                                        ' reports with the "sq:" prefix.
                                        item2 = item.Split(","c)

                                        ' Looks up the race in table RACE of JVData.db by all six
                                        ' key parts, passed as parameters rather than concatenated
                                        ' into the SQL.
                                        com6.CommandText = "SELECT * FROM RACE where rYear = @rYear and rMonthDay = @rMonthDay and rJyoCD = @rJyoCD and rKaiji = @rKaiji and rNichiji = @rNichiji and rRaceNum = @rRaceNum"
                                        com6.Parameters.Clear()
                                        com6.Parameters.AddWithValue("@rYear", item2(0))
                                        com6.Parameters.AddWithValue("@rMonthDay", item2(1))
                                        com6.Parameters.AddWithValue("@rJyoCD", item2(2))
                                        com6.Parameters.AddWithValue("@rKaiji", item2(3))
                                        com6.Parameters.AddWithValue("@rNichiji", item2(4))
                                        com6.Parameters.AddWithValue("@rRaceNum", item2(5))

                                        Using reader = com6.ExecuteReader()
                                            ' When JVData.db has the race, every matching row is
                                            ' copied. Otherwise the key is accepted only if it
                                            ' equals fkey, and toOrs then chooses where the race
                                            ' text comes from.
                                            If reader.HasRows Then
                                                While (reader.Read())
                                                    PraBuf = reader("RACE")

                                                    com5.CommandText = "INSERT INTO pRACE (prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum, pRACE) 
                                                                               VALUES(@prYear, @prMonthDay, @prJyoCD, @prKaiji, @prNichiji, @prRaceNum, @pRACE)
                                                                               On conflict(prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum)
                                                                               do nothing"
                                                    ' ON CONFLICT DO NOTHING keeps the first stored RACE
                                                    ' text when the same key appears twice in the grid.
                                                    ' A duplicate row therefore neither fails nor
                                                    ' overwrites.
                                                    com5.Parameters.Clear()
                                                    ' The key values are taken from the source row and
                                                    ' converted to text to match the text columns of
                                                    ' pRACE.
                                                    com5.Parameters.AddWithValue("@prYear", reader("rYear").ToString())
                                                    com5.Parameters.AddWithValue("@prMonthDay", reader("rMonthDay").ToString())
                                                    com5.Parameters.AddWithValue("@prJyoCD", reader("rJyoCD").ToString())
                                                    com5.Parameters.AddWithValue("@prKaiji", reader("rKaiji").ToString())
                                                    com5.Parameters.AddWithValue("@prNichiji", reader("rNichiji").ToString())
                                                    com5.Parameters.AddWithValue("@prRaceNum", reader("rRaceNum").ToString())
                                                    com5.Parameters.AddWithValue("@pRACE", PraBuf)
                                                    com5.ExecuteNonQuery()

                                                    PraBuf = ""
                                                    PraBuf = Nothing

                                                End While
                                            Else
                                                ' fkey is compared with the whole comma-joined key
                                                ' string, so every part and separator must match
                                                ' exactly.
                                                If fkey = item Then
                                                    Dim mirkey() As String = fkey.Split(","c)
                                                    ' With "to", the key parts come from fkey and the
                                                    ' race text is fkeyra itself. With "s", the text is
                                                    ' read from sJVData.db. Any other toOrs value
                                                    ' inserts nothing for this key and the loop
                                                    ' continues.
                                                    If toOrs = "to" Then
                                                        com5.CommandText = "INSERT INTO pRACE (prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum, pRACE) 
                                                                               VALUES(@prYear, @prMonthDay, @prJyoCD, @prKaiji, @prNichiji, @prRaceNum, @pRACE)
                                                                               On conflict(prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum)
                                                                               do nothing"
                                                        com5.Parameters.Clear()
                                                        com5.Parameters.AddWithValue("@prYear", mirkey(0))
                                                        com5.Parameters.AddWithValue("@prMonthDay", mirkey(1))
                                                        com5.Parameters.AddWithValue("@prJyoCD", mirkey(2))
                                                        com5.Parameters.AddWithValue("@prKaiji", mirkey(3))
                                                        com5.Parameters.AddWithValue("@prNichiji", mirkey(4))
                                                        com5.Parameters.AddWithValue("@prRaceNum", mirkey(5))
                                                        com5.Parameters.AddWithValue("@pRACE", fkeyra)
                                                        com5.ExecuteNonQuery()
                                                    ElseIf toOrs = "s" Then
                                                        Dim danni As New DataTable

                                                        ' Table RACEs of sJVData.db is read into a DataTable
                                                        ' and the connection is closed before the inserts,
                                                        ' so that file is not held open while pRACE is
                                                        ' written.
                                                        Using scns5 = New SQLiteConnection("Data Source=sJVData.db")
                                                            scns5.Open()
                                                            Dim smirkey() As String = item.Split(","c)
                                                            Dim ds21 As DataSet
                                                            ds21 = New DataSet
                                                            Dim da21 As SQLiteDataAdapter = New SQLiteDataAdapter("SELECT * FROM RACEs where rYear = @rYear and rMonthDay = @rMonthDay and rJyoCD = @rJyoCD and rKaiji = @rKaiji and rNichiji = @rNichiji and rRaceNum = @rRaceNum", scns5)
                                                            da21.SelectCommand.Parameters.AddWithValue("@rYear", smirkey(0))
                                                            da21.SelectCommand.Parameters.AddWithValue("@rMonthDay", smirkey(1))
                                                            da21.SelectCommand.Parameters.AddWithValue("@rJyoCD", smirkey(2))
                                                            da21.SelectCommand.Parameters.AddWithValue("@rKaiji", smirkey(3))
                                                            da21.SelectCommand.Parameters.AddWithValue("@rNichiji", smirkey(4))
                                                            da21.SelectCommand.Parameters.AddWithValue("@rRaceNum", smirkey(5))
                                                            da21.Fill(ds21, "PO2")
                                                            danni = ds21.Tables("PO2")
                                                            da21.Dispose()
                                                        End Using

                                                        ' When RACEs has no matching row, this loop does
                                                        ' nothing, so the key adds no record and no error is
                                                        ' shown.
                                                        For Each row2 As DataRow In danni.Rows
                                                            PraBuf = row2("RACE")

                                                            com5.CommandText = "INSERT INTO pRACE (prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum, pRACE) 
                                                                               VALUES(@prYear, @prMonthDay, @prJyoCD, @prKaiji, @prNichiji, @prRaceNum, @pRACE)
                                                                               On conflict(prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum)
                                                                               do nothing"
                                                            com5.Parameters.Clear()
                                                            com5.Parameters.AddWithValue("@prYear", row2("rYear").ToString())
                                                            com5.Parameters.AddWithValue("@prMonthDay", row2("rMonthDay").ToString())
                                                            com5.Parameters.AddWithValue("@prJyoCD", row2("rJyoCD").ToString())
                                                            com5.Parameters.AddWithValue("@prKaiji", row2("rKaiji").ToString())
                                                            com5.Parameters.AddWithValue("@prNichiji", row2("rNichiji").ToString())
                                                            com5.Parameters.AddWithValue("@prRaceNum", row2("rRaceNum").ToString())
                                                            com5.Parameters.AddWithValue("@pRACE", PraBuf)
                                                            com5.ExecuteNonQuery()

                                                            PraBuf = ""
                                                            PraBuf = Nothing
                                                        Next

                                                        danni.Clear()
                                                        danni.Rows.Clear()
                                                        danni.Columns.Clear()
                                                        danni.Dispose()
                                                        danni = Nothing

                                                    End If
                                                Else
                                                    ' A key that is neither in JVData.db nor equal to
                                                    ' fkey stops the whole build, and cntSelf tells the
                                                    ' user its position. The handler exits before
                                                    ' ctx.Commit is reached.
                                                    Me.Cursor = Cursors.Default
                                                    MessageBox.Show(cntSelf.ToString & "番目のレースkeyエラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                    Buttyu()
                                                    swt.Stop()
                                                    swt = Nothing
                                                    reader.Close()
                                                    reader.Dispose()
                                                    GC.Collect()
                                                    Exit Sub
                                                End If
                                            End If
                                            reader.Close()
                                            reader.Dispose()
                                        End Using

                                    End If
                                Next
                                ' Runs only after every key has been processed, just before the
                                ' commit.
                                cntSelf = 0
                                aryList.Clear()
                                aryList = Nothing
                            End Using
                            'トランザクションの終了(コミット)
                            ctx.Commit()
                            ' scn5 is closed right after the commit. The enclosing Using blocks
                            ' then dispose the commands and both connections.
                            scn5.Close()
                            ctx.Dispose()
                            ctx = Nothing

                        End Using

                    End Using
                End Using
                ' The label is reset here. From the next step on, it shows the minutes and seconds
                ' taken from swt.
                Label1.Text = "処理中00:00経過"
                Application.DoEvents()
            Catch
                Me.Cursor = Cursors.Default
                ' Err.Description holds the message of the exception that was just caught.
                MessageBox.Show("sq:" + Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End Try

            ' The steps run in this fixed order and each may set Emes. The number in each error
            ' prefix names the failing step: "3:" means Testnow3 failed, and no later step runs.
            Testnow2()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("2:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If
            ' swt.Elapsed.ToString has the form hh:mm:ss.fffffff, and Mid from position 4 for 5
            ' characters keeps mm:ss. For example 00:01:23.4567890 shows as 01:23. Hours are
            ' dropped, so 1:02:03 also shows 02:03.
            Label1.Text = "処理中" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5) & "経過"
            Application.DoEvents()

            Testnow3()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("3:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If
            Label1.Text = "処理中" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5) & "経過"
            Application.DoEvents()

            Testnow4()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("4:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If
            Label1.Text = "処理中" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5) & "経過"
            Application.DoEvents()

            Testnow5()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("5:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If
            Label1.Text = "処理中" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5) & "経過"
            Application.DoEvents()

            ' Label1 is not updated between steps 10, 11, 15 and 19, so the time shown stays at
            ' the value after Testnow5 until the run completes.
            Testnow10()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("10:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If

            Testnow11()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("11:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If

            Testnow15()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("15:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If

            Testnow19()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("19:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If

            ' Testnow7 runs last. It is the same step the reuse branches run on its own.
            Testnow7()
            If Emes <> "" Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("7:" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Emes = Nothing

                'ボタン有効化
                Buttyu()

                'stopwatch停止
                swt.Stop()
                swt = Nothing
                GC.Collect()
                Exit Sub
            End If
            ' swt is stopped before the final label, so the shown time is the completion time.
            ' Calling Stop again below has no further effect.
            swt.Stop()
            '完了メッセージ
            Label1.Text = "完了" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5)
            Me.Cursor = Cursors.Default
            MessageBox.Show("完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Emes = Nothing

            'ボタン有効化
            Buttyu()

            'stopwatch停止
            swt.Stop()
            swt = Nothing
            GC.Collect()

        Catch ex As Exception

            ' Any exception not handled inside, such as one raised by a Testnow step or the setup
            ' checks, ends up here. swt may still be Nothing at this point, which is why it is
            ' checked before Stop.
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Emes = Nothing

            'ボタン有効化
            Buttyu()

            'stopwatch停止
            If swt IsNot Nothing Then
                swt.Stop()
            End If
            swt = Nothing
            GC.Collect()
            Exit Sub

        End Try
    End Sub

End Class
