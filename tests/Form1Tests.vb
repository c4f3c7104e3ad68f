' Form1 (the main window) and FormSU (setup): each data job from its button or menu item, on the
' sample data, as a user runs it.
Public Class Form1Tests
    ''' <summary>
    ''' Form1 and FormSU both print their progress into a RichTextBox named RichTextBox1, so one
    ''' reader serves both; a fresh Form1 starts with it empty.
    ''' </summary>
    Private Shared Function Text(f As Form) As String
        Return DirectCast(Priv(f, "RichTextBox1"), RichTextBox).Text
    End Function

    ''' <summary>Runs FormSU's セットアップ from the menu; what FormSU printed.</summary>
    Private Shared Function Setup(main As this_move.Form1, Optional cancel As Boolean = False) As String
        Dim printed = ""
        ' The handler is registered before the menu click because that click is what opens FormSU;
        ' printed stays "" until the handler has run inside the Run below.
        WhenOpen(Of this_move.FormSU)(Sub(su)
                                          ' With cancel set, a second FormSU handler, which clicks
                                          ' cmdCancel, is registered before セットアップ is clicked;
                                          ' CancelStopsSetup expects the JVCancel message and none
                                          ' of the data files after it.
                                          If cancel Then WhenOpen(Of this_move.FormSU)(Sub(x) Click(x, "cmdCancel"))
                                          Click(su, "setup")
                                          printed = Text(su)
                                          su.Close()
                                      End Sub)
        Run(Sub() Click(main, "mnuConfSU"))
        Return printed
    End Function

    <Fact>
    Public Sub StartsWithNoError()
        Clean()
        Dim f As this_move.Form1 = Nothing
        Assert.Empty(Run(Sub() f = StartMain()))
        Assert.Equal("", Text(f))
        ' Form1 holds nine buttons, Button1 to Button9, and the tests below click each of them.
        Assert.Equal(9, f.Controls.OfType(Of Button)().Count())
        f.Close()
    End Sub

    <Fact>
    Public Sub SetupBuildsJVDataAndRefusesWhenRecent()
        Clean()
        ' started from another folder, it still keeps its files beside the exe
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Dim main = StartMain()
        Assert.Contains("セットアップ完了", Setup(main))
        Assert.Equal(24L, Scalar("JVData.db", "SELECT COUNT(*) FROM RACE"))
        ' the DIFN file's DataKubun 0 record removed one runner of the race it sent again
        Assert.Equal(0L, Scalar("JVData.db", "SELECT COUNT(*) FROM UMA_RACE WHERE UMA_RACE LIKE '%ルナノシズク%'"))
        ' Setup stores the DIFN file's stamp, 20261214180000, as lftime.xml's only element.
        Assert.Contains("<lftime>20261214180000</lftime>", File.ReadAllText("lftime.xml"))
        Assert.False(File.Exists("JVDatak.db"))
        ' A second setup with the stamp already stored refuses; then lftime.xml is truncated to
        ' "<lftime>", which cannot be parsed, and setup reports the read failure instead.
        Assert.Contains("セットアップデータあり", Setup(main))
        File.WriteAllText("lftime.xml", "<lftime>")
        Assert.Contains("xmlファイルの読み込み失敗", Setup(main))
        main.Close()
    End Sub

    <Fact>
    Public Sub CancelStopsSetup()
        Clean()
        Dim main = StartMain()
        Setup(main, cancel:=True)
        Assert.Contains("キャンセル: JVCancel:キャンセルされました", Dialogs)
        ' After a cancel, none of the three files setup makes is left behind.
        Assert.False(File.Exists("JVData.db") OrElse File.Exists("JVDatak.db") OrElse File.Exists("lftime.xml"))
        main.Close()
    End Sub

    <Fact>
    Public Sub DataImportReadsWhatIsNewer()
        Clean()
        Dim main = StartMain()
        ' Before any setup, the import asks for one; right after setup, JVOpen finds nothing newer
        ' than the stored stamp.
        Assert.Contains("セットアップをしてください: セットアップをしてください", Run(Sub() Click(main, "Button1")))
        SetUpData()
        Assert.Contains("JVOpen: データは最新です。", Run(Sub() Click(main, "Button1")))
        ' a stored time stamp older than the DIFN file: the import reads it into JVData.db
        File.WriteAllText("lftime.xml", "<?xml version=""1.0"" encoding=""utf-8"" ?><lftime>20261214000000</lftime>")
        Using con As New SQLiteConnection("Data Source=JVData.db")
            con.Open()
            Using cmd = con.CreateCommand()
                ' The 1213 race is removed so that the import has to restore it (count 1 below);
                ' the DIFN removal of ルナノシズク must also hold again after the reread.
                cmd.CommandText = "DELETE FROM RACE WHERE rYear = '2026' AND rMonthDay = '1213'"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO UMA_RACE (Year, UMA_RACE) SELECT Year, 'x' FROM UMA_RACE LIMIT 1"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Assert.Contains("完了: データ取込完了", Run(Sub() Click(main, "Button1")))
        Assert.Equal(1L, Scalar("JVData.db", "SELECT COUNT(*) FROM RACE WHERE rYear = '2026' AND rMonthDay = '1213'"))
        Assert.Equal(0L, Scalar("JVData.db", "SELECT COUNT(*) FROM UMA_RACE WHERE UMA_RACE LIKE '%ルナノシズク%'"))
        Assert.Contains("<lftime>20261214180000</lftime>", File.ReadAllText("lftime.xml"))
        ' The import leaves no ktJVData.db behind.
        Assert.False(File.Exists("ktJVData.db"))
        main.Close()
    End Sub

    <Fact>
    Public Sub MaintenanceAndCounts()
        SetUpData()
        Dim main = StartMain()
        ' Button2 compacts the database; Button4 prints one count per table into RichTextBox1,
        ' with RACE's count padded to a fixed width.
        Assert.Contains("VACUUM: 完了", Run(Sub() Click(main, "Button2")))
        Run(Sub() Click(main, "Button4"))
        Assert.Contains("RACE:          24", Text(main))
        Assert.Contains("UMA_RACE: 151", Text(main))
        main.Close()
    End Sub

    <Fact>
    Public Sub SpecialEntriesAndRunnerListAreMadeAndRemoved()
        SetUpData()
        Dim main = StartMain()
        ' Button5 builds ToJVData.db (8 Toku rows) with its own stamp file tlftime.xml, and
        ' Button6 removes both.
        Assert.Contains("特別登録データ: 完了", Run(Sub() Click(main, "Button5")))
        Assert.Equal(8L, Scalar("ToJVData.db", "SELECT COUNT(*) FROM Toku"))
        Assert.True(File.Exists("tlftime.xml"))
        Run(Sub() Click(main, "Button6"))
        Assert.False(File.Exists("ToJVData.db") OrElse File.Exists("tlftime.xml"))
        ' Button7 builds sJVData.db, in WAL journal mode, holding one race and its 6 runners;
        ' Button8 deletes the file.
        Assert.Contains("完了: データ取込完了", Run(Sub() Click(main, "Button7")))
        Assert.Equal(1L, Scalar("sJVData.db", "SELECT COUNT(*) FROM RACEs"))
        Assert.Equal(6L, Scalar("sJVData.db", "SELECT COUNT(*) FROM UMA_RACEs"))
        Assert.Equal("wal", Scalar("sJVData.db", "PRAGMA journal_mode"))
        Run(Sub() Click(main, "Button8"))
        Assert.False(File.Exists("sJVData.db"))
        main.Close()
    End Sub

    <Fact>
    Public Sub OpensRaceChoiceAndPastRaces()
        Clean()
        Dim main = StartMain()
        Dim opened As New List(Of String)
        ' Each handler is registered before its button is clicked, so the form is caught and
        ' closed as it opens, and opened records the order Form3, then Form5.
        WhenOpen(Of this_move.Form3)(Sub(f)
                                         opened.Add(f.Name)
                                         f.Close()
                                     End Sub)
        Run(Sub() Click(main, "Button3"))
        WhenOpen(Of this_move.Form5)(Sub(f)
                                         opened.Add(f.Name)
                                         f.Close()
                                     End Sub)
        Run(Sub() Click(main, "Button9"))
        Assert.Equal({"Form3", "Form5"}, opened)
        main.Close()
    End Sub

    <Fact>
    Public Sub JVLinkSettingsChooseTheDataFolder()
        Clean()
        Dim empty = Path.Combine(Folder, "emptydata")
        Directory.CreateDirectory(empty)
        Dim main = StartMain()
        ' A timer polls for the folder dialog's window, a form whose type is named DialogForm; it
        ' is disposed first so it answers just once.
        Dim poll As New Timer With {.Interval = 100}
        AddHandler poll.Tick,
            Sub()
                Dim dlg = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "DialogForm")
                If dlg Is Nothing Then Return
                poll.Dispose()
                ' The FolderBrowserDialog that owns the window is taken by reflection from its
                ' first non-public field typed as a CommonDialog, and is given the empty folder
                ' before the window closes with OK.
                Dim owner = dlg.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(fi) GetType(CommonDialog).IsAssignableFrom(fi.FieldType)).GetValue(dlg)
                DirectCast(owner, FolderBrowserDialog).SelectedPath = empty
                dlg.DialogResult = DialogResult.OK
            End Sub
        poll.Start()
        Try
            ' With the data folder set to an empty one, Button7 finds nothing newer and reports
            ' that the data is up to date.
            Assert.Empty(Run(Sub() Click(main, "mnuConfJV")))
            Assert.Contains("JVOpen: データは最新です。", Run(Sub() Click(main, "Button7")))
        Finally
            ' JVDataPath.txt is deleted even when an assert fails, so later tests do not start
            ' with it.
            File.Delete("JVDataPath.txt")
        End Try
        main.Close()
    End Sub
End Class
