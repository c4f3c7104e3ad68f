' Form3 (レース選択): each job from its button on the sample data, and the rules the jobs rest on.
Public Class Form3Tests

    ''' <summary>Form3 as Form1's レース選択 opens it: created, shown, its Load run.</summary>
    Private Shared Function Open3() As this_move.Form3
        ' DoEvents after Show lets Form3's Load run before the test reads its controls.
        Dim f As New this_move.Form3
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Private Shared Function Grid(f As Form) As DataGridView
        ' DataGridView1 holds the chosen races, one per row, with the race key in column 13.
        Return DirectCast(Priv(f, "DataGridView1"), DataGridView)
    End Function

    Private Shared Sub Choose(f As Form, item As String)
        ' ComboBox3's items are name patterns such as *有馬記念*; choosing one here is what 決定
        ' (Button1) reads.
        DirectCast(Priv(f, "ComboBox3"), ComboBox).SelectedItem = item
    End Sub

    ''' <summary>出走馬名表 (Form1's Button7): sJVData.db from the sample data's newest week.</summary>
    Private Shared Sub ReadEntries()
        ' Button7 on Form1 writes sJVData.db, which the entry search and 出力 read.
        Dim m = StartMain()
        Run(Sub() Click(m, "Button7"))
        m.Close()
    End Sub

    <Fact>
    Public Sub DecideFillsGridFromListOrPatternAndRefusesNoChoice()
        SetUpData()
        Dim f = Open3()
        ' Clicking 決定 with neither a combo choice nor typed text gives one error and no rows.
        Assert.Equal({"Error: 選択されていません"}, Run(Sub() Click(f, "Button1")))
        Choose(f, "*有馬記念*")
        ' *有馬記念* matches three races; row 2's key, year,monthday,jyo,kaiji,nichiji,racenum, is the
        ' 2025 race, and 出力 (Button7) becomes enabled.
        Assert.Equal({"完了: 3R完了"}, Run(Sub() Click(f, "Button1")))
        Assert.Equal("2025,1228,06,05,09,11", Grid(f).Rows(2).Cells(13).Value)
        Assert.True(DirectCast(Priv(f, "Button7"), Button).Enabled)
        f.Close()
        f = Open3()
        ' On a fresh form with no combo choice, the pattern typed into TextBox1 is used instead.
        DirectCast(Priv(f, "TextBox1"), TextBox).Text = "*フューチュリティ*"
        Assert.Equal({"完了: 1R完了"}, Run(Sub() Click(f, "Button1")))
        Assert.Equal("朝日杯フューチュリティステークス", Grid(f).Rows(0).Cells(6).Value)
        f.Close()
        f = Open3()
        DirectCast(Priv(f, "TextBox1"), TextBox).Text = "*ないレース*"
        Assert.Equal({"Error: 選択レースはありませんでした。"}, Run(Sub() Click(f, "Button1")))
        f.Close()
    End Sub

    <Fact>
    Public Sub EntrySearchTakesFirstRaceAfterDateBound()
        SetUpData()
        ReadEntries()
        Dim f = Open3()
        ' Fourteen columns give the grid the key column 13 that sComtori and sTbtori write to.
        Grid(f).ColumnCount = 14
        SetPriv(f, "sPi", "*フューチュリティ*")
        ' The bound 20261220 equals the entered race's date, 1220, so nothing is found; with the
        ' bound 20261219 the 1220 race is the first after it, and it becomes both fkey and the
        ' row's key.
        SetPriv(f, "imNentuki", 20261220)
        CallPrivate(f, "sComtori")
        Assert.False(CBool(Priv(f, "srCoun")))
        Assert.Equal(0, Grid(f).Rows.Count)
        SetPriv(f, "imNentuki", 20261219)
        CallPrivate(f, "sTbtori")
        Assert.True(CBool(Priv(f, "srCoun")))
        Assert.Equal("2026,1220,09,05,06,11", Priv(f, "fkey"))
        Assert.Equal("2026,1220,09,05,06,11", Grid(f).Rows(0).Cells(13).Value)
        f.Close()
    End Sub

    <Fact>
    Public Sub ClearAndRowButtonsEditChoiceAndGrid()
        Clean()
        Dim f = Open3()
        Choose(f, "*有馬記念*")
        DirectCast(Priv(f, "TextBox1"), TextBox).Text = "x"
        Dim seen = Run(Sub()
                           ' Button2 clears both the combo choice and the text; each Button5 click
                           ' adds one empty row, and the grid's column 13 is headed "key".
                           Click(f, "Button2")
                           Click(f, "Button5")
                           Click(f, "Button5")
                       End Sub)
        Assert.Empty(seen)
        Assert.Null(DirectCast(Priv(f, "ComboBox3"), ComboBox).SelectedItem)
        Assert.Equal("", DirectCast(Priv(f, "TextBox1"), TextBox).Text)
        Assert.Equal(2, Grid(f).Rows.Count)
        Assert.Equal("key", Grid(f).Columns(13).HeaderText)
        Grid(f).ClearSelection()
        Grid(f).Rows(1).Selected = True
        ' Button4 removes only the selected row, leaving 1 of 2; Button3 then clears away the
        ' grid's columns.
        Click(f, "Button4")
        Assert.Equal(1, Grid(f).Rows.Count)
        Click(f, "Button3")
        Assert.Equal(0, Grid(f).Columns.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub OutputBuildsPiDataCsvGridAndSheetWithEntryRace()
        SetUpData()
        ReadEntries()
        Dim f = Open3()
        Choose(f, "*フューチュリティステークス*")
        ' The two races matching the pattern give 26 rows in pUMA_RACEur3, and 6 runners of the
        ' 2026 race are taken from sJVData.db into pUMA_RACE.
        Assert.Equal({"完了: 2R完了"}, Run(Sub() Click(f, "Button1")))
        Assert.Equal({"完了: 完了"}, Run(Sub() Click(f, "Button7")))
        Assert.Equal(26L, Scalar("PiData.db", "SELECT COUNT(*) FROM pUMA_RACEur3"))
        Assert.Equal(6L, Scalar("PiData.db", "SELECT COUNT(*) FROM pUMA_RACE WHERE pYear = '2026'"))
        ' Pick.csv holds a header plus one line per row (26 + 1 = 27), as does the Excel export's
        ' sheet, and the grid is refilled with the 26 rows.
        Dim csv = File.ReadAllLines("Pickcsv/Pick.csv")
        Assert.Equal(27, csv.Length)
        Assert.Contains("""上重賞"",""３重賞"",""２重賞"",""GN重賞""", csv(0))
        Assert.Equal(26, Grid(f).Rows.Count)
        Assert.Equal(27, File.ReadAllLines("Book1.sheet1.csv").Length)
        f.Close()
    End Sub

    ''' <summary>出力 with 特別登録 data (ToJVData.db) where one entered horse has never run.</summary>
    <Fact>
    Public Sub OutputTakesASpecialEntryHorseThatNeverRan()
        SetUpData()
        Dim m = StartMain()
        ' Button5 writes ToJVData.db; the horse's earlier runs are then deleted, so it has never
        ' run, yet 出力 still makes one pUMA_RACEu row for it.
        Run(Sub() Click(m, "Button5"))
        m.Close()
        Scalar("JVData.db", "DELETE FROM UMA_RACE WHERE KettoNum = '2019100036'")
        Dim f = Open3()
        Choose(f, "*有馬記念*")
        ' Four races now, one more than the three found without ToJVData.db.
        Assert.Equal({"完了: 4R完了"}, Run(Sub() Click(f, "Button1")))
        Assert.Equal({"完了: 完了"}, Run(Sub() Click(f, "Button7")))
        Assert.Equal(1L, Scalar("PiData.db", "SELECT COUNT(*) FROM pUMA_RACEu WHERE pKettoNum = '2019100036'"))
        f.Close()
    End Sub

    ''' <summary>出力 compares each horse's earlier runs with the surface of its own race.</summary>
    <Fact>
    Public Sub OutputTakesTheSurfaceOfEachRace()
        ' The 2025 有馬記念 alone, then after the 2020 dirt race: if a surface were taken from another
        ' row of the list, the 2025 horses' intervals would differ.
        Dim arima = "2025,1228,06,05,09,11"
        Dim alone = Histories({arima})
        Assert.Equal(alone, Histories({"2020,0223,05,01,08,11", arima}))
    End Sub

    ''' <summary>出力 for the race keys typed into the grid; the 2025 horses' histories it made.</summary>
    Private Shared Function Histories(keys As String()) As Object
        SetUpData()
        Dim f = Open3()
        ' Each Button5 click adds a row, and the keys are typed straight into column 13, just as a
        ' user edits the grid.
        Run(Sub() Array.ForEach(keys, Sub(k) Click(f, "Button5")))
        For i = 0 To keys.Length - 1
            Grid(f).Rows(i).Cells(13).Value = keys(i)
        Next
        Assert.Equal({"完了: 完了"}, Run(Sub() Click(f, "Button7")))
        f.Close()
        ' The sort by Year, MonthDay and KettoNum keeps the joined text independent of insert
        ' order, so two runs can be compared as strings.
        Return Scalar("PiData.db", "SELECT group_concat(interval, '|') FROM (SELECT interval FROM pUMA_RACEur2 WHERE pYear = '2025' ORDER BY Year, MonthDay, KettoNum)")
    End Function

    <Fact>
    Public Sub OutputStopsAtUnknownKeyAndOver200Rows()
        SetUpData()
        Dim f = Open3()
        Run(Sub()
                Click(f, "Button5")
                Click(f, "Button5")
            End Sub)
        ' The first key is known; the second, a race in 2030, is not, so 出力 names the 2nd row.
        Grid(f).Rows(0).Cells(13).Value = "2023,1224,06,05,08,11"
        Grid(f).Rows(1).Cells(13).Value = "2030,0101,06,01,01,11"
        Assert.Equal({"Error: 2番目のレースkeyエラー"}, Run(Sub() Click(f, "Button7")))
        ' 2 + 198 = 200 rows still reach the key check, while one more row, 201, is refused with
        ' the row-limit message before any key is checked.
        Grid(f).Rows.Add(198)
        Assert.Equal({"Error: 2番目のレースkeyエラー"}, Run(Sub() Click(f, "Button7")))
        Grid(f).Rows.Add()
        Assert.Equal({"完了: 200までにしてください。"}, Run(Sub() Click(f, "Button7")))
        f.Close()
    End Sub

    <Fact>
    Public Sub AllCsvWritesZPick()
        SetUpData()
        Dim f = Open3()
        Choose(f, "*有馬記念*")
        Run(Sub() Click(f, "Button1"))
        Run(Sub() Click(f, "Button7"))
        ' Button8 writes zPick.csv, 64 lines, whose header ends with the romanized names of the
        ' four 重賞 columns.
        Assert.Equal({"完了: 完了"}, Run(Sub() Click(f, "Button8")))
        Dim csv = File.ReadAllLines("Pickcsv/zPick.csv")
        Assert.Equal(64, csv.Length)
        Assert.EndsWith("""Uezyuu"",""Sazyu"",""Nizyu"",""GNzyu""", csv(0))
        f.Close()
    End Sub

    ''' <summary>
    ''' Testnow19's four columns: per entered race and horse, the 重賞 started before it, by age
    ''' (3歳以上/4歳以上, 3歳, 2歳) for G1-G3 and for 重賞 without a grade; scratched, same-day and
    ''' later races and other classes do not count.
    ''' </summary>
    <Fact>
    Public Sub JyusyoColumnsCountGradedRacesBeforeTheEntry()
        Clean()
        Dim f = Open3()
        ' Before the table exists, Testnow19 stores the SQLite error text in Emes, which is reset
        ' before the real run.
        CallPrivate(f, "Testnow19")
        Assert.EndsWith("no such table: pUMA_RACEur5", CStr(Priv(f, "Emes")))
        SetPriv(f, "Emes", "")
        Using con As New SQLiteConnection("Data Source=PiData.db")
            con.Open()
            Using cmd = con.CreateCommand()
                cmd.CommandText = "CREATE TABLE pUMA_RACEur5 (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, rrNo text, itu text, days text, interval text, Kurasu text, KurasuNo text, L3f text, L3fJyuni text, L3fJyuniS text, Time5s text, UMA_RACE text, RACE text, nenBamei text)"
                cmd.ExecuteNonQuery()
                ' horse, rrNo, KurasuNo, RACE field 24 (syubetu), UMA_RACE field 38 (ijyo)
                Dim rows = {"A,001,01,13,0", "A,002,02,14,0", "A,003,03,12,0", "A,004,01,11,0", "A,005,04,11,0",
                            "A,006,01,13,1", "A,000,01,13,0", "A,999,01,13,0", "A,007,05,13,0", "B,001,01,13,0"}
                For Each r In rows
                    Dim v = r.Split(","c)
                    cmd.CommandText = "INSERT INTO pUMA_RACEur5 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pKettoNum, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rrNo, KurasuNo, RACE, UMA_RACE) " &
                        "VALUES('2024', '1222', '06', '05', '08', '11', @h, '2024', @md, '05', '01', '01', '11', '01', @h, @rr, @kn, @race, @uma)"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@h", v(0))
                    cmd.Parameters.AddWithValue("@md", "0" & v(1))
                    cmd.Parameters.AddWithValue("@rr", v(1))
                    cmd.Parameters.AddWithValue("@kn", v(2))
                    ' 24 commas before the value put it at index 24 when the RACE text is split on
                    ' commas; the UMA_RACE text is built the same way with 38.
                    cmd.Parameters.AddWithValue("@race", New String(","c, 24) & v(3) & ",")
                    cmd.Parameters.AddWithValue("@uma", New String(","c, 38) & v(4) & ",")
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Using
        CallPrivate(f, "Testnow19")
        Assert.Equal("", Priv(f, "Emes"))
        ' A counts 001 (syubetu 13) and 002 (14) as Uezyuu = 2, 003 (12) as Sazyu, 004 (11) as
        ' Nizyu and 005 (KurasuNo 04) as GNzyu, while 006 (ijyo 1), 007 (KurasuNo 05), 000 and 999
        ' count nothing; all 9 of A's rows carry the same four counts.
        Assert.Equal("002,001,001,001 x9", Scalar("PiData.db", "SELECT group_concat(DISTINCT Uezyuu||','||Sazyu||','||Nizyu||','||GNzyu) || ' x' || COUNT(*) FROM pUMA_RACEur3 WHERE pKettoNum = 'A'"))
        ' B's one run, 001 with syubetu 13, counts just Uezyuu.
        Assert.Equal("001,000,000,000", Scalar("PiData.db", "SELECT Uezyuu||','||Sazyu||','||Nizyu||','||GNzyu FROM pUMA_RACEur3 WHERE pKettoNum = 'B'"))
        f.Close()
    End Sub

    <Fact>
    Public Sub SearchOpensBrowserThatListsPagesAndSavesATable()
        SetUpData()
        Dim f = Open3()
        Dim tables As New List(Of String)
        Dim page As String = ""
        WhenOpen(Of this_move.Form6)(
            Sub(f6)
                ' The dialog is answered with JVData.db before Button1 opens it; the list then
                ' holds every table, and choosing RACE shows all 24 rows on one page.
                AnswerFileDialog(Path.Combine(Folder, "JVData.db"))
                Click(f6, "Button1")
                tables.AddRange(DirectCast(Priv(f6, "ListBox1"), ListBox).Items.Cast(Of String))
                DirectCast(Priv(f6, "ListBox1"), ListBox).SelectedItem = "RACE"
                page = DirectCast(Priv(f6, "LabelPageInfo"), Label).Text
                Dim g = DirectCast(Priv(f6, "DataGridView1"), DataGridView)
                g.Rows(0).Cells("RACE").Value = "edited"
                ' EndEdit and then EndCurrentEdit push the edit into the bound table; without
                ' both, ButtonSave would find no change to write.
                g.EndEdit()
                f6.BindingContext(g.DataSource).EndCurrentEdit()
                Click(f6, "ButtonSave")
                ' an edit left unsaved is not written into the next file chosen
                g.Rows(0).Cells("RACE").Value = "unsaved"
                g.EndEdit()
                f6.BindingContext(g.DataSource).EndCurrentEdit()
                AnswerFileDialog(Path.Combine(Folder, "Other.db"))
                Click(f6, "Button1")
                Click(f6, "ButtonSave")
                ' CodeTable.csv is not a database, so opening it gives the second message, an
                ' error.
                AnswerFileDialog(Path.Combine(Folder, "CodeTable.csv"))
                Click(f6, "Button1")
                f6.Close()
            End Sub)
        ' Other.db is copied before Button6 is clicked, since the Form6 handler runs during that
        ' click.
        File.Copy("JVData.db", "Other.db")
        Dim seen = Run(Sub() Click(f, "Button6"))
        ' Two messages: the save into JVData.db, then the error for the CSV file.
        Assert.Equal(2, seen.Count)
        Assert.Equal("保存完了: 変更をデータベースに保存しました！", seen(0))
        Assert.StartsWith("エラー: ", seen(1))
        Assert.Equal(0L, Scalar("Other.db", "SELECT COUNT(*) FROM RACE WHERE RACE = 'unsaved'"))
        Assert.Equal({"RACE", "UMA_RACE"}, tables.Where(Function(t) t.Contains("RACE")).OrderBy(Function(t) t))
        Assert.Equal("1 ～ 24 件目 / 全 24 件 (1 / 1 ページ)", page)
        Assert.Equal(1L, Scalar("JVData.db", "SELECT COUNT(*) FROM RACE WHERE RACE = 'edited'"))
        f.Close()
    End Sub

    ''' <summary>Answers the next file dialog as a user does: types path as the file name, then Open.</summary>
    Private Shared Sub AnswerFileDialog(path As String)
        ' One timer per call answers one dialog; it stops at the first visible DialogForm, so an
        ' earlier timer cannot answer a later dialog.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                Dim dlg = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = "DialogForm" AndAlso x.Visible)
                If dlg Is Nothing Then Return
                t.Stop()
                t.Dispose()
                ' The file name box is the dialog's one ComboBox with DropDown style; a path typed
                ' there and then Open chooses that file.
                dlg.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
            End Sub
        t.Start()
    End Sub
End Class
