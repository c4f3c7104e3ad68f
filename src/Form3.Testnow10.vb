' Exports race rows to a CSV file and builds the UMA_RACE_3F table from two SQLite databases.
' Button8_Click checks for lftime.xml and for a non-empty pUMA_RACEur3 table in PiData.db, then
' writes that table, sorted, to Pickcsv\zPick.csv with every value quoted. Testnow10 walks
' pUMA_RACEur2 race by race, loads the matching UMA_RACE rows from JVData.db, and inserts each
' into UMA_RACE_3F inside one transaction, copying three fields out of its comma-separated
' UMA_RACE text. Testnow10 reports failure only through Emes, while the button handler shows
' message boxes and calls Buttyu on each of its exit paths.
Imports System.Data.SQLite
Imports System.IO

Partial Public Class Form3
    Inherits System.Windows.Forms.Form

#Region "DBへの書き込み・ボタン関連メソッド"

    ''' <summary>
    ''' Runs the CSV export in three stages: the setup-file check, the row check on pUMA_RACEur3,
    ''' then the load and write; any exception resets the cursor, shows the error and calls Buttyu.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Try
            ' Without lftime.xml in the startup folder the export stops before any database is
            ' opened.
            If Not System.IO.File.Exists(Application.StartupPath & "\lftime.xml") Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("セットアップをしてください。", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Buttyu()
                GC.Collect()
                Exit Sub
            End If

            Dim hasData As Boolean
            ' The relative Data Source is resolved against the process's current directory, while
            ' the deletion further down builds its path from Application.StartupPath.
            Using Connection As New SQLiteConnection("Data Source=PiData.db")  'DB名を指定


                Connection.Open()

                Using Command As SQLiteCommand = Connection.CreateCommand

                    ' Checking sqlite_master first keeps COUNT(*) from running against a missing
                    ' table, which would raise an error and land in the Catch.
                    Command.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE TYPE='table' AND name='pUMA_RACEur3'"
                    ' hasData ends up True only when pUMA_RACEur3 exists and has at least one row.
                    If Convert.ToInt32(Command.ExecuteScalar) > 0 Then
                        Command.CommandText = "SELECT COUNT(*) FROM pUMA_RACEur3"
                        If Convert.ToInt32(Command.ExecuteScalar) <> 0 Then
                            hasData = True
                        Else
                            hasData = False
                        End If
                    Else
                        hasData = False
                    End If

                End Using
                Connection.Close()

            End Using


            ' A missing or empty table causes the database file itself to be deleted before "no
            ' data" is reported.
            If Not hasData Then
                System.IO.File.Delete(Application.StartupPath & "\PiData.db")
                MessageBox.Show("データがありません。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Buttyu()
                GC.Collect()
                Exit Sub
            End If

            Me.Cursor = Cursors.AppStarting

            ' Controls stay disabled for the rest of the export; this method never re-enables them
            ' itself.
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button7.Enabled = False
            Button8.Enabled = False
            Button6.Enabled = False


            Dim dh As New DataTable
            Using Connection As New SQLiteConnection("Data Source=PiData.db")

                Connection.Open()
                Dim ad1 As SQLiteDataAdapter
                Dim ds2 As New DataSet
                ' The ORDER BY fixes the CSV row order, while SELECT * makes the CSV columns
                ' follow the table's own column order.
                ad1 = New SQLiteDataAdapter("SELECT * FROM pUMA_RACEur3 ORDER BY pYear, pMonthDay, pUmaban, pKettoNum", Connection)
                ad1.Fill(ds2, "PO2")
                dh = ds2.Tables("PO2")
                ad1.Dispose()
                Connection.Close()

            End Using

            ' File.Delete is silent when zPick.csv is absent but throws if the Pickcsv folder is
            ' missing, and the StreamWriter would fail the same way; either case ends in the
            ' Catch.
            File.Delete(Application.StartupPath & "\Pickcsv\zPick.csv")
            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim csv As String = Application.StartupPath & "\Pickcsv\zPick.csv"
            Dim sw As StreamWriter = New StreamWriter(csv, False, enc)

            ' With 3 columns LastColIndex is 2, so a comma follows fields 0 and 1 only, giving
            ' "a","b","c" and no trailing comma.
            Dim colCount As Integer = dh.Columns.Count
            Dim LastColIndex As Integer = colCount - 1
            Dim i As Integer

            For i = 0 To colCount - 1
                Dim str As String = dh.Columns(i).ColumnName
                str = """" & str & """"
                sw.Write(str)
                If (LastColIndex > i) Then
                    sw.Write(","c)
                End If
            Next
            sw.Write(vbCrLf)
            For Each dr As DataRow In dh.Rows
                For i = 0 To colCount - 1
                    ' DBNull.ToString gives an empty string, so a row holding 5, DBNull and abc is
                    ' written as "5","","abc".
                    Dim str As String = dr(i).ToString
                    str = """" & str & """"
                    sw.Write(str)
                    If (LastColIndex > i) Then
                        sw.Write(","c)
                    End If
                Next
                sw.Write(vbCrLf)
            Next
            ' Closing flushes the buffered text; the file is complete only after this call.
            sw.Close()
            sw.Dispose()

            dh.Clear()
            dh.Dispose()

            Me.Cursor = Cursors.Default
            MessageBox.Show("完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Buttyu()
            GC.Collect()

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Err.Description carries the message of the exception caught here.
            MessageBox.Show(Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Buttyu()
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Fills UMA_RACE_3F from JVData.db's UMA_RACE rows, one race at a time in pUMA_RACEur2 order,
    ''' committing everything at the end; errors are caught and stored in Emes instead of being
    ''' shown.
    ''' </summary>
    Private Sub Testnow10()

        Try
            Dim dh As DataTable

            Using Connection As New SQLiteConnection("Data Source=PiData.db")  'DB名を指定　追加　20250126

                Connection.Open()

                Dim tx As SQLiteTransaction


                Using Command As SQLiteCommand = Connection.CreateCommand

                    ' The key spans the six race fields plus Umaban and KettoNum, so each horse in
                    ' a race holds at most one row, and IF NOT EXISTS lets repeated runs add to
                    ' the existing table.
                    Command.CommandText = "CREATE TABLE IF NOT EXISTS UMA_RACE_3F (Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, L3f text, Time text, Kakutei text, UMA_RACE text,
                                PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum))"
                    Command.ExecuteNonQuery()

                    ' journal_mode=WAL persists in the database file and lets the reader on
                    ' Connection2 run while Connection holds uncommitted writes.
                    Command.CommandText = "pragma synchronous=Normal"
                    Command.ExecuteNonQuery()
                    Command.CommandText = "PRAGMA journal_mode=WAL"
                    Command.ExecuteNonQuery()

                    ' Every INSERT below goes through Command on this connection, so it joins this
                    ' transaction and lasts only if Commit is reached.
                    tx = Connection.BeginTransaction

                    ' A separate connection supplies the pUMA_RACEur2 rows, keeping the open
                    ' reader apart from the connection doing the writes.
                    Using Connection2 As New SQLiteConnection("Data Source=PiData.db")  'DB名を指定　追加　20250126

                        Connection2.Open()

                        Using Command2 As SQLiteCommand = Connection2.CreateCommand

                            Command2.CommandText = "SELECT * FROM pUMA_RACEur2 ORDER BY Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum"

                            Using reader As SQLiteDataReader = Command2.ExecuteReader

                                ' With no source rows, only Emes is set, and the transaction is
                                ' still committed with nothing inserted.
                                If reader.HasRows Then
                                    Do While reader.Read

                                        ' Each source row triggers a fresh query, so a race listed
                                        ' three times in pUMA_RACEur2 is loaded and inserted three
                                        ' times; the conflict clause turns the repeats into
                                        ' no-ops.
                                        dh = New DataTable
                                        Dim ds As New DataSet
                                        Using Connection3 As New SQLiteConnection("Data Source=JVData.db")  'JVD

                                            Connection3.Open()

                                            Using Command3 As SQLiteCommand = Connection3.CreateCommand
                                                Dim ad As SQLiteDataAdapter
                                                ' The six parameters select one race, and ORDER BY
                                                ' Umaban inserts its horses in number order.
                                                ad = New SQLiteDataAdapter("SELECT * FROM UMA_RACE WHERE Year = @Year And MonthDay = @MonthDay And JyoCD = @JyoCD And Kaiji = @Kaiji And  Nichiji = @Nichiji And RaceNum = @RaceNum ORDER BY Umaban", Connection3)
                                                ad.SelectCommand.Parameters.AddWithValue("@Year", reader("Year").ToString)
                                                ad.SelectCommand.Parameters.AddWithValue("@MonthDay", reader("MonthDay").ToString)
                                                ad.SelectCommand.Parameters.AddWithValue("@JyoCD", reader("JyoCD").ToString)
                                                ad.SelectCommand.Parameters.AddWithValue("@Kaiji", reader("Kaiji").ToString)
                                                ad.SelectCommand.Parameters.AddWithValue("@Nichiji", reader("Nichiji").ToString)
                                                ad.SelectCommand.Parameters.AddWithValue("@RaceNum", reader("RaceNum").ToString)
                                                ad.Fill(ds, "ORG1")
                                                dh = ds.Tables("ORG1")
                                                ad.Dispose()
                                            End Using

                                            Connection3.Close()

                                        End Using

                                        ' Joins the six race fields with commas, so values 1, 2,
                                        ' 3, 4, 5 and 6 give "1,2,3,4,5,6" for comparison with
                                        ' fkey.
                                        Dim myKey As String = reader("Year") & "," & reader("MonthDay") & "," & reader("JyoCD") & "," & reader("Kaiji") & "," & reader("Nichiji") & "," & reader("RaceNum")

                                        ' On a match, the current source row is appended to dh, so
                                        ' its own UMA_RACE text is inserted along with the
                                        ' JVData.db rows; dh must therefore have the columns
                                        ' assigned here.
                                        If fkey = myKey Then
                                            Dim nR As DataRow = dh.NewRow '（この１行を追加）
                                            nR("Year") = reader("Year")
                                            nR("MonthDay") = reader("MonthDay")
                                            nR("JyoCD") = reader("JyoCD")
                                            nR("Kaiji") = reader("Kaiji")
                                            nR("Nichiji") = reader("Nichiji")
                                            nR("RaceNum") = reader("RaceNum")
                                            nR("Umaban") = reader("Umaban")
                                            nR("KettoNum") = reader("KettoNum")
                                            nR("UMA_RACE") = reader("UMA_RACE")
                                            dh.Rows.Add(nR) 'rows.add()で挿入。

                                            myKey = Nothing
                                        End If
                                        For Each dr As DataRow In dh.Rows
                                            Dim sUMA_RACE As String = dr("UMA_RACE")
                                            Dim Uma_Race() As String = sUMA_RACE.Split(","c)

                                            ' UMA_RACE is one comma-separated record, and
                                            ' zero-based fields 58, 43 and 40 feed L3f, Time
                                            ' and Kakutei. A record with fewer than 59 fields, or a
                                            ' null UMA_RACE, throws and ends the whole run in the
                                            ' Catch before Commit.
                                            Dim sl3fle As String = Uma_Race(58)
                                            Dim skaku As String = Uma_Race(40)
                                            Dim stime As String = Uma_Race(43)

                                            ' On a key clash the INSERT does nothing, so an
                                            ' existing row, including its L3f, Time and Kakutei,
                                            ' is never overwritten.
                                            Command.CommandText = "INSERT INTO UMA_RACE_3F (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, L3f, Time, Kakutei, UMA_RACE) 
                                                                                     VALUES(@Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @L3f, @Time, @Kakutei, @UMA_RACE)
                                                                                     On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum)
                                                                                     do nothing"
                                            ' Command is reused for every row, so clearing stops
                                            ' AddWithValue from piling up duplicate parameters
                                            ' from earlier rows.
                                            Command.Parameters.Clear()
                                            Command.Parameters.AddWithValue("@Year", dr("Year").ToString)
                                            Command.Parameters.AddWithValue("@MonthDay", dr("MonthDay").ToString)
                                            Command.Parameters.AddWithValue("@JyoCD", dr("JyoCD").ToString)
                                            Command.Parameters.AddWithValue("@Kaiji", dr("Kaiji").ToString)
                                            Command.Parameters.AddWithValue("@Nichiji", dr("Nichiji").ToString)
                                            Command.Parameters.AddWithValue("@RaceNum", dr("RaceNum").ToString)
                                            Command.Parameters.AddWithValue("@Umaban", dr("Umaban").ToString)
                                            Command.Parameters.AddWithValue("@KettoNum", dr("KettoNum").ToString)
                                            Command.Parameters.AddWithValue("@L3f", sl3fle)
                                            Command.Parameters.AddWithValue("@Time", stime)
                                            Command.Parameters.AddWithValue("@Kakutei", skaku)
                                            Command.Parameters.AddWithValue("@UMA_RACE", sUMA_RACE)
                                            Command.ExecuteNonQuery()

                                            sUMA_RACE = Nothing
                                            sl3fle = Nothing
                                        Next
                                        ' The per-race table and DataSet are released before the
                                        ' next source row is read.
                                        dh.Clear()
                                        dh.Dispose()
                                        dh = Nothing
                                        ds.Clear()
                                        ds.Dispose()
                                        ds = Nothing

                                        ' TimeSpan.ToString gives hh:mm:ss.fffffff, so Mid from
                                        ' character 4 for 5 characters takes mm:ss, turning
                                        ' 00:12:34.5678901 into 12:34.
                                        Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                                        ' DoEvents repaints the label and processes pending UI
                                        ' messages during this long loop on the UI thread.
                                        Application.DoEvents()

                                    Loop
                                    reader.Close()
                                Else
                                    Emes = "pUMA_RACEur2のレコードがありません"
                                End If


                            End Using

                        End Using

                        Connection2.Close()

                    End Using
                    ' Commit is reached only if every row succeeded; an exception skips it, and
                    ' the Using blocks then close the connection without committing.
                    tx.Commit()

                    Connection.Close()

                    tx.Dispose()
                    tx = Nothing

                End Using

            End Using

            GC.Collect()

        Catch ex As Exception
            ' Only the message is kept; the caller must read Emes to learn that the run failed.
            Emes = ex.Message
        End Try

    End Sub

#End Region

End Class
