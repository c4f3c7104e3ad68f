' Form5 (過去レース, opened by Form1's Button9): データ作成 and 出力 from their buttons on the sample
' data, and the choice of races that 出力 writes.
Public Class Form5Tests
    ''' <summary>
    ''' Shared by every test of the class, so データ作成 runs once and later tests copy its results back
    ''' in.
    ''' </summary>
    Private Shared KakoSaved As Boolean

    Private Shared Function Open5() As this_move.Form5
        Dim f As New this_move.Form5
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>The sample setup plus KakoJyuK.db and klftime.xml as データ作成 makes them; made once.</summary>
    Private Shared Sub Kako()
        ' The first call runs データ作成 and keeps its two files in setup-saved; each call, the first
        ' included, then restores the sample data and copies those files back, so a test starts
        ' from the same state even if an earlier one changed KakoJyuK.db.
        Dim saved = Path.Combine(Folder, "setup-saved")
        If Not KakoSaved Then
            SetUpData()
            Using f = Open5()
                Assert.Equal({"完了: 完了"}, Run(Sub() Click(f, "Button1")))
            End Using
            File.Copy("KakoJyuK.db", Path.Combine(saved, "KakoJyuK.db"), True)
            File.Copy("klftime.xml", Path.Combine(saved, "klftime.xml"), True)
            KakoSaved = True
        End If
        SetUpData()
        File.Copy(Path.Combine(saved, "KakoJyuK.db"), "KakoJyuK.db", True)
        File.Copy(Path.Combine(saved, "klftime.xml"), "klftime.xml", True)
    End Sub

    ''' <summary>The first column of every row of a query.</summary>
    Private Shared Function Texts(db As String, sql As String) As List(Of String)
        Dim list As New List(Of String)
        Using con As New SQLiteConnection("Data Source=" & db)
            con.Open()
            Using cmd = con.CreateCommand()
                cmd.CommandText = sql
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        ' GetString expects the first column to be text; each query here returns a
                        ' text column.
                        list.Add(r.GetString(0))
                    End While
                End Using
            End Using
        End Using
        Return list
    End Function

    <Fact>
    Public Sub WithoutSetupBothButtonsAskForIt()
        Clean()
        Using f = Open5()
            ' Without setup there is no stamp, so Label3 keeps its zero placeholder.
            Assert.Equal("0000/0000/0000/00", DirectCast(Priv(f, "Label3"), Label).Text)
            For Each b In {"Button1", "Button2"}
                ' Each button refuses with the same message, and both stay enabled after the
                ' refusal.
                Assert.Equal({"セットアップをしてください: セットアップをしてください。"}, Run(Sub() Click(f, b)))
                Assert.True(DirectCast(Priv(f, "Button1"), Button).Enabled AndAlso DirectCast(Priv(f, "Button2"), Button).Enabled)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DataCreationBuildsKakoJyuKAndShowsItsStamp()
        SetUpData()
        Dim main = StartMain()
        Dim shown As String = Nothing
        WhenOpen(Of this_move.Form5)(Sub(f)
                                         Click(f, "Button1")
                                         shown = DirectCast(Priv(f, "Label3"), Label).Text
                                         f.Close()
                                     End Sub)
        Assert.Equal({"完了: 完了"}, Run(Sub() Click(main, "Button9")))
        main.Close()

        ' pUMA_RACE holds the runners of the graded races of 2019 to 2024, and only those.
        Dim want = Texts("JVData.db", "SELECT RACE FROM RACE ORDER BY RACE").Where(
            Function(x) x.Split(","c)(3) >= "2019" AndAlso x.Split(","c)(3) <= "2024" AndAlso {"A", "B", "C", "D"}.Contains(x.Split(","c)(22))).ToList()
        Assert.NotEmpty(want)
        Assert.Equal(want, Texts("KakoJyuK.db", "SELECT DISTINCT pRACE FROM pUMA_RACE ORDER BY pRACE"))
        Assert.True(CLng(Scalar("KakoJyuK.db", "SELECT COUNT(*) FROM pUMA_RACEur5 WHERE rrNo = '001'")) > 0)

        ' Label3 shows lftime.xml's stamp of that time, and so does Form5 opened again.
        Dim xml As New System.Xml.XmlDocument
        xml.Load("lftime.xml")
        Dim lf = xml.DocumentElement.InnerText
        ' The 14-digit stamp is shown in groups of 4, 4, 4 and 2, so 20261214180000 reads
        ' 2026/1214/1800/00.
        Dim stamp = lf.Substring(0, 4) & "/" & lf.Substring(4, 4) & "/" & lf.Substring(8, 4) & "/" & lf.Substring(12, 2)
        Assert.Equal(stamp, shown)
        Using again = Open5()
            Assert.Equal(stamp, DirectCast(Priv(again, "Label3"), Label).Text)
        End Using
    End Sub

    ''' <summary>データ作成 compares each runner's earlier runs with the surface of its own race.</summary>
    <Fact>
    Public Sub DataCreationTakesTheSurfaceOfEachRace()
        Kako()
        ' フェブラリーステークス 2020, a dirt race after the turf races of 2019
        Const Feb = "pYear = '2020' AND pMonthDay = '0223'"
        Const Histories = "SELECT group_concat(interval, '|') FROM (SELECT interval FROM pUMA_RACEur2 WHERE " & Feb & " ORDER BY Year, MonthDay, KettoNum)"
        ' The intervals with all races present are kept; after every race but フェブラリーステークス 2020 is
        ' removed and pUMA_RACEur2 is dropped, Testnow5 must rebuild the same intervals from that
        ' race's surface alone.
        Dim amongAll = Scalar("KakoJyuK.db", Histories)
        Scalar("KakoJyuK.db", "DELETE FROM pUMA_RACE WHERE NOT (" & Feb & ")")
        Scalar("KakoJyuK.db", "DROP TABLE pUMA_RACEur2")
        Using f = Open5()
            ' the stopwatch that データ作成 starts before its steps
            SetPriv(f, "swt", Stopwatch.StartNew())
            CallPrivate(f, "Testnow5")
        End Using
        Assert.Equal(Scalar("KakoJyuK.db", Histories), amongAll)
    End Sub

    <Theory>
    <InlineData("RadioButton2", False)>
    <InlineData("RadioButton8", True)>
    Public Sub OutputShowsTheChosenRaces(choice As String, withPiKind As Boolean)
        Kako()
        Using f = Open5()
            ' The Pi競争種 column shows up only for RadioButton8, and 出力 leaves no sKakoJyu.db
            ' behind.
            DirectCast(Priv(f, choice), RadioButton).Checked = True
            Assert.Equal({"完了: 完了"}, Run(Sub() Click(f, "Button2")))
            Dim grid = DirectCast(DirectCast(Priv(f, "DataGridView1"), DataGridView).DataSource, System.Data.DataTable)
            Assert.True(grid.Rows.Count > 0)
            Assert.Equal(withPiKind, grid.Columns.Contains("Pi競争種"))
            ' the Excel export's sheet holds the grid's header and rows
            Dim sheet = File.ReadAllLines("Book1.sheet1.csv")
            ' The sheet holds a header line plus one line per grid row, and the first header cell
            ' is the grid's first column name in quotes.
            Assert.Equal(grid.Rows.Count + 1, sheet.Length)
            Assert.StartsWith("""" & grid.Columns(0).ColumnName & """", sheet(0))
            Assert.False(File.Exists("sKakoJyu.db"))
        End Using
    End Sub

    ''' <summary>Whether a row (pJyoCD;rrNo;pRACE) fits RadioButton rb, as its text says.</summary>
    Private Shared Function Fits(rb As Integer, row As String) As Boolean
        ' A row is pJyoCD;rrNo;pRACE, and pRACE's comma fields give the class (24), the sex rule
        ' (25, with '2' as its second character for mares) and the track code (35).
        Dim jyo = row.Split(";"c)(0), rrNo = row.Split(";"c)(1), pr = row.Split(";"c)(2).Split(","c)
        Dim track = CInt(pr(35))
        ' Codes 10 to 22 are turf, and 23 to 26 are the track range that choice 6 takes.
        Dim turf = track >= 10 AndAlso track <= 22
        Dim mares = pr(25).Trim().Substring(1, 1) = "2"
        Dim older = pr(24) = "13" OrElse pr(24) = "14"
        Select Case rb
            Case 1 : Return pr(24) = "11"
            Case 2 : Return pr(24) = "12"
            Case 3 : Return pr(24) = "13" AndAlso turf AndAlso Not mares
            Case 4 : Return pr(24) = "14" AndAlso turf AndAlso Not mares
            Case 5 : Return older AndAlso turf AndAlso mares
            Case 6 : Return older AndAlso track >= 23 AndAlso track <= 26
            Case 17 : Return rrNo = "001"
            ' Choices 7 to 16 pick one course each, in the order of this list: 7 is "06" and 16 is
            ' "02".
            Case Else : Return jyo = {"06", "05", "08", "09", "03", "04", "07", "10", "01", "02"}(rb - 7)
        End Select
    End Function

    <Fact>
    Public Sub EachChoiceKeepsJustItsRows()
        Kako()
        Dim all = Texts("KakoJyuK.db", "SELECT pJyoCD || ';' || rrNo || ';' || pRACE FROM pUMA_RACEur5")
        Using f = Open5()
            For i = 1 To 17
                Dim rb = i
                DirectCast(Priv(f, "RadioButton" & rb), RadioButton).Checked = True
                ' Deleting sKakoJyu.db before each choice means pUMA_RACEm holds that choice's
                ' rows and no others.
                File.Delete("sKakoJyu.db")
                CallPrivate(f, "Testnow19")
                ' Concatenating with "" treats an Emes of Nothing the same as an empty one.
                Assert.Equal("", Priv(f, "Emes") & "")
                Dim got = Texts("sKakoJyu.db", "SELECT pJyoCD || ';' || rrNo || ';' || pRACE FROM pUMA_RACEm")
                ' Each choice must match at least one sample row, must match the same count of
                ' rows, and must keep only rows that fit it.
                Dim n = all.Where(Function(x) Fits(rb, x)).Count()
                Assert.True(n > 0, "sample data has nothing for RadioButton" & rb)
                Assert.Equal(n, got.Count)
                Assert.All(got, Sub(x) Assert.True(Fits(rb, x), "RadioButton" & rb & ": " & x))
            Next
        End Using
    End Sub
End Class
