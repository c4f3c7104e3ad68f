' Runs a one-shot bulk setup that downloads RA (race) and SE (per-horse) records through the owner
' form's AxJVLink1 control and stores them in SQLite. setup_Click drives every step. It refuses to
' run when the stamp in lftime.xml is within 10000 of today's yyyyMMdd number; otherwise it
' deletes both database files. It then calls JVOpen, JVReading and JVClosing for each year from
' 1986 to now, and JVReading2 for the DIFN data. JVReading appends records to unkeyed staging
' tables in JVDatak.db, and Dbr and Dbur then copy one row per key into primary-keyed tables in
' JVData.db. Stages report failures through the Ejvread string, which setup_Click checks after
' each step; on success the latest JVOpen timestamp is written back to lftime.xml.
Imports System.Xml
Imports System.Drawing.Color
Imports System.Data.SQLite
Imports System.IO
Imports this_move.JVLink_Stluct

''' <summary>
''' Progress and errors go to RichTextBox1 and the form caption; the data link itself belongs to the
''' owner form, so this form must be shown with a Form1 owner that hosts AxJVLink1.
''' </summary>
Public Class FormSU
    'メインフォーム
    Private frmOwner As Form1

    'キャンセルフラグ
    Private CancelFlag As Boolean

    'JVオープンの場合の引数
    Private ReadCount As Integer    '読込みファイル数
    ''' <summary>
    ''' ReadCount, DownloadCount and LastFileTimeStamp are handed to every JVOpen call and read
    ''' afterwards as its results, so each year's call replaces the previous values; the Timer1 tick
    ''' and JVReading use the counts for their captions.
    ''' </summary>
    Private DownloadCount As Integer    '読込み待ちファイル

    'ファイルの最終更新時刻
    Private LastFileTimeStamp As String
    ''' <summary>
    ''' Shared error slot: every stage catches its own exceptions and writes a prefixed message here
    ''' instead of throwing, and an empty string means no error. setup_Click tests it after each
    ''' step and clears it once the message is shown.
    ''' </summary>
    Private Ejvread As String

    'レース数
    Private raceCount As Integer
    ''' <summary>
    ''' These counters are form fields, set to 0 where Dbr and Dbur start counting.
    ''' </summary>
    Private umaCount As Integer

    ''' <summary>
    ''' Each exit path restores the UI the same way: default cursor, setup enabled, cancel disabled,
    ''' and, for most failures, JVDatak.db deleted so a partial staging file is not left behind.
    ''' </summary>
    Private Sub setup_Click(sender As Object, e As EventArgs) Handles setup.Click
        ' Clears any error left from an earlier run, so stale text does not abort the new run at
        ' the first check.
        Ejvread = ""
        RichTextBox1.Clear()

        '二重押し禁止
        setup.Enabled = False
        ' Stays 0 when lftime.xml does not exist, so the recency check below compares today
        ' against 0 and the setup always proceeds.
        Dim lftime As Integer
        Dim lfpath As String = Application.StartupPath + "\lftime.xml"
        If File.Exists(lfpath) Then
            Dim xml As New System.Xml.XmlDocument
            Try
                xml.Load(lfpath)

            Catch ex As Exception
                PrintOut("xmlファイルの読み込み失敗")
                MessageBox.Show("xmlファイルの読み込み失敗", "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                setup.Enabled = True
                Exit Sub
            End Try
            Dim nodesA As System.Xml.XmlNode
            nodesA = xml.SelectSingleNode("//lftime")
            ' Fallback used when the lftime node is missing; it cannot parse as an integer, so a
            ' file without the node stops the setup with the conversion error.
            Dim days As String = "er"
            If nodesA Is Nothing = False Then
                days = nodesA.InnerText
            End If
            ' Only the first eight characters of the stored stamp are compared, so the check works
            ' on a yyyyMMdd prefix whatever follows it.
            days = Microsoft.VisualBasic.Left(days, 8)
            ' daysを数値にする
            If Integer.TryParse(days, lftime) Then
                lftime = Integer.Parse(days)
            Else
                PrintOut("lftimeの数値変換失敗")
                MessageBox.Show("lftimeの数値変換失敗", "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                setup.Enabled = True
                Exit Sub
            End If

        End If
        ' Today's date becomes an eight-digit yyyyMMdd integer so it can be subtracted from the
        ' stored stamp.
        Dim dt As DateTime = DateTime.Now

        '現在の日付を数値にする
        Dim today As String = dt.ToString("yyyyMMdd")
        Dim nowday As Integer
        If Integer.TryParse(today, nowday) Then
            nowday = Integer.Parse(today)
        Else
            PrintOut("DateTimeの数値変換失敗")
            MessageBox.Show("DateTimeの数値変換失敗", "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            setup.Enabled = True
            Exit Sub
        End If

        'lftime存在する場合
        If nowday - lftime <= 10000 Then    'SU優先
            PrintOut("セットアップデータあり")
            MessageBox.Show("セットアップデータあり", "あり",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            setup.Enabled = True
            Exit Sub
        End If


        ' Starts from empty databases: JVData.db gets fresh keyed tables in Dbr and Dbur, and the
        ' staging file is rebuilt by JVReading.
        File.Delete(Application.StartupPath + "\JVData.db")
        File.Delete(Application.StartupPath + "\JVDatak.db")

        '現在の年を数値にする
        Dim nowyy As String = dt.ToString("yyyy")
        Dim yy As Integer
        If Integer.TryParse(nowyy, yy) Then
            yy = Integer.Parse(nowyy)
        Else
            PrintOut("現在年の数値変換失敗")
            MessageBox.Show("現在年の数値変換失敗", "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            setup.Enabled = True
        End If


        Try
            ' Cleared at the start so a cancel from an earlier run does not stop this one;
            ' cmdCancel_Click sets it again.
            CancelFlag = False
            ' Requires the owner to be a Form1; every later AxJVLink1 call goes through this
            ' field.
            frmOwner = Me.Owner
            cmdCancel.Enabled = True
            ' Fetches one year per JVOpen call, so a cancel or error stops between years and the
            ' work already staged is not reused on the next run.
            For i As Integer = 1986 To yy
                '処理中断
                If CancelFlag Then
                    Me.Cursor = Cursors.Default
                    File.Delete(Application.StartupPath + "\JVDatak.db")

                    MessageBox.Show("JVCancel:キャンセルされました", "キャンセル",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    setup.Enabled = True
                    cmdCancel.Enabled = False
                    Exit Sub
                End If

                '指定された年の文字列
                Dim yyyy As String = i.ToString
                Dim yyyy1231 As String
                ' For 1986 the lower bound becomes all zeros, which gives
                ' "00000101000000-19861299000000" and also covers anything before that year; for
                ' 1987 the string is "19870101000000-19871299000000".
                If yyyy = "1986" Then
                    Dim yy0000 As String = "0000"
                    yyyy1231 = yy0000 + "0101000000" + "-" + yyyy + "1299000000"
                    PrintOut("1986年処理中・・・" + vbCrLf)
                Else
                    Dim yyyyt As String = i.ToString
                    yyyy1231 = yyyyt + "0101000000" + "-" + yyyy + "1299000000"
                    PrintOut(yyyyt + "年処理中・・・" + vbCrLf)
                End If


                ' Keeps the status timer from ticking while the new JVOpen is in progress.
                Timer1.Enabled = False

                Dim DataID As String = "RACE"

                '全件取得用パラメータ設定(オプション4)
                Dim [Option] As Integer = 4

                Me.Cursor = Cursors.AppStarting

                'JVOpen実行
                Dim ret = frmOwner.AxJVLink1.JVOpen(DataID,
                                                yyyy1231,
                                                [Option],
                                                ReadCount,
                                                DownloadCount,
                                                LastFileTimeStamp)

                ' A JVOpen result of -2 is reported as a cancel; any other nonzero result is an
                ' error. Both close the link before returning so the next run can open it again.
                If ret <> 0 Then
                    If ret = -2 Then
                        PrintOut("キャンセルされました")
                        JVClosing()
                        Me.Cursor = Cursors.Default
                        MessageBox.Show("JVCancel:キャンセルされました", "キャンセル",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                        setup.Enabled = True
                        cmdCancel.Enabled = False
                        Exit Sub
                    Else
                        PrintOut("JVOpenエラー:" + ret.ToString)
                        JVClosing()
                        Me.Cursor = Cursors.Default
                        File.Delete(Application.StartupPath + "\JVDatak.db")
                        MessageBox.Show("JVOpenエラー:" + ret.ToString, "Error",
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                        setup.Enabled = True
                        cmdCancel.Enabled = False
                        Exit Sub

                    End If

                End If

                ' A download count of 0 needs no progress polling; otherwise Timer1 shows JVStatus
                ' progress in the caption.
                If DownloadCount = 0 Then
                    Me.Text = "ダウンロード完了"
                Else
                    ' ダウンロード中はタイマースタート
                    Me.Text = "ダウンロード中・・・"

                    Timer1.Enabled = True
                End If

                ' Ejvread may already hold a message from a handler that ran since the last check,
                ' such as the timer tick or the cancel button, and it aborts the run before
                ' reading.
                If Ejvread <> "" Then
                    PrintOut(Ejvread + vbCrLf)
                    Me.Cursor = Cursors.Default
                    File.Delete(Application.StartupPath + "\JVDatak.db")
                    MessageBox.Show(Ejvread, "Error",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    setup.Enabled = True
                    cmdCancel.Enabled = False
                    Exit Sub
                End If

                Timer1.Enabled = False      'ここでタイマーストップ

                ' Appends this year's RA and SE records to the staging tables; the data
                ' accumulates across all years and is not deduplicated until Dbr and Dbur.
                JVReading()

                If Ejvread <> "" Then
                    PrintOut(Ejvread + vbCrLf)
                    Me.Cursor = Cursors.Default
                    File.Delete(Application.StartupPath + "\JVDatak.db")
                    MessageBox.Show(Ejvread, "Error",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    JVClosing()
                    Ejvread = ""
                    setup.Enabled = True
                    cmdCancel.Enabled = False
                    Exit Sub
                End If

                ' Each year's JVOpen must be closed before the next iteration opens the link
                ' again; a close failure that throws also ends the run through the check below.
                JVClosing()

                If Ejvread <> "" Then

                    PrintOut(Ejvread + vbCrLf)
                    Me.Cursor = Cursors.Default
                    File.Delete(Application.StartupPath + "\JVDatak.db")
                    MessageBox.Show(Ejvread, "Error",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    setup.Enabled = True
                    cmdCancel.Enabled = False
                    Exit Sub
                End If

            Next
            ' A cancel during the final year's JVReading is noticed only here, because the loop's
            ' own check runs at the start of each iteration.
            If CancelFlag Then
                Me.Cursor = Cursors.Default
                File.Delete(Application.StartupPath + "\JVDatak.db")
                MessageBox.Show("JVCancel:キャンセルされました", "キャンセル",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                setup.Enabled = True
                cmdCancel.Enabled = False
                Exit Sub
            End If

            ' Adds the DIFN data to the same staging tables, so Dbr and Dbur merge it with the
            ' yearly data.
            JVReading2()

            If Ejvread <> "" Then
                PrintOut(Ejvread + vbCrLf)
                Me.Cursor = Cursors.Default
                File.Delete(Application.StartupPath + "\JVDatak.db")
                MessageBox.Show(Ejvread, "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Ejvread = ""
                setup.Enabled = True
                cmdCancel.Enabled = False
                Exit Sub
            End If

            ' JVReading2 resets CancelFlag when it starts, so this check only sees a cancel
            ' pressed while it was running.
            If CancelFlag Then
                Me.Cursor = Cursors.Default
                File.Delete(Application.StartupPath + "\JVDatak.db")
                MessageBox.Show("JVCancel:キャンセルされました", "キャンセル",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                setup.Enabled = True
                cmdCancel.Enabled = False
                Exit Sub
            End If

            ' Dbr and Dbur do not poll CancelFlag, so the button is disabled before they start.
            cmdCancel.Enabled = False

            Me.Cursor = Cursors.AppStarting
            ' Dbr and Dbur must run after all reading has finished, because they read the complete
            ' staging tables in one pass each.
            Dbr()

            If Ejvread <> "" Then
                PrintOut(Ejvread)
                Me.Cursor = Cursors.Default
                File.Delete(Application.StartupPath + "\JVDatak.db")
                MessageBox.Show(Ejvread, "Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                Ejvread = ""
                setup.Enabled = True
                cmdCancel.Enabled = False
                Exit Sub
            End If

            Dbur()

            If Ejvread <> "" Then
                PrintOut(Ejvread)
                Me.Cursor = Cursors.Default
                File.Delete(Application.StartupPath + "\JVDatak.db")
                MessageBox.Show(Ejvread, "Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                Ejvread = ""
                setup.Enabled = True
                cmdCancel.Enabled = False
                Exit Sub
            End If

            ' データがある場合はLastFileTimeStampを新しいファイル名で書き込む
            Dim sw As StreamWriter = New StreamWriter(Application.StartupPath + "\lftime.xml", False, System.Text.Encoding.GetEncoding("utf-8"))

            Try
                ' XML宣言の出力
                sw.WriteLine("<?xml version=""1.0"" encoding=""utf-8"" ?>")
                sw.WriteLine("<lftime>" + LastFileTimeStamp + "</lftime>")
            Catch
                PrintOut("タイムスタンプ:" + Err.Description)
                Me.Cursor = Cursors.Default
                File.Delete(Application.StartupPath + "\JVDatak.db")
                MessageBox.Show("タイムスタンプ:" + Err.Description, "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                setup.Enabled = True
                cmdCancel.Enabled = False
                Exit Sub
            Finally
                sw.Close()
            End Try

            ' The staging file is only an intermediate store and is removed once its rows are in
            ' JVData.db.
            File.Delete(Application.StartupPath + "\JVDatak.db")

            PrintOut("セットアップ完了")
            Me.Text = "セットアップ完了"
            Me.Cursor = Cursors.Default
            MessageBox.Show("セットアップ完了", "完了",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            setup.Enabled = True
            cmdCancel.Enabled = False

            GC.Collect()

        Catch
            PrintOut("setup_C:" + Err.Description)
            Me.Cursor = Cursors.Default
            File.Delete(Application.StartupPath + "\JVDatak.db")
            MessageBox.Show("setup_C:" + Err.Description, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            setup.Enabled = True
            cmdCancel.Enabled = False
            GC.Collect()
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Drains the currently open JVLink stream: it pulls records one at a time with JVGets and
    ''' writes RA and SE records into RACEk and UMA_RACEk inside one transaction. Callers must have
    ''' a successful JVOpen and must call JVClosing afterwards; results and errors reach them only
    ''' through Ejvread and the caption.
    ''' </summary>
    Sub JVReading()
        Dim raceInfo As New JVLink_Stluct.JV_RA_RACE
        Dim umaInfo As New JVLink_Stluct.JV_SE_RACE_UMA
        Try
            Dim readbuffer(0) As Byte         '読込みバッファ
            Dim ret As Integer              'フェンクション戻り値
            Dim recordCount As Integer         '読込みレコード数
            Dim filename As String

            ' Passed to JVGets as the maximum size of one record.
            Dim dataSizeMax As Integer = 110000  'データのバイトサイズ

            recordCount = 0
            Me.Text = "データ読込み中．．．(0/" & ReadCount & ")"

            Dim buff As String = New String(vbNullChar, dataSizeMax)
            filename = String.Empty
            Dim sqlTrans As SQLiteTransaction
            'Open connection

            Using connection As New SQLiteConnection("Data Source=JVDatak.db")
                connection.Open()

                'Create Command Object
                Using command As SQLiteCommand = connection.CreateCommand

                    ' Relaxed sync and write-ahead logging cut disk cost during the large insert
                    ' batch.
                    command.CommandText = "pragma synchronous=Normal"
                    command.ExecuteNonQuery()
                    command.CommandText = "PRAGMA journal_mode=WAL"
                    command.ExecuteNonQuery()

                    ' The staging tables have no primary key on purpose, so several versions of
                    ' the same race or runner can be stored and sorted out later by Dbr and Dbur.
                    command.CommandText = "CREATE TABLE IF NOT EXISTS RACEk (rPkey text, rMdd text, rYear text, rMonthDay text, rJyoCD text, rKaiji text, rNichiji text, rRaceNum text, RACE text)"
                    command.ExecuteNonQuery()
                    command.CommandText = "CREATE TABLE IF NOT EXISTS UMA_RACEk (Pkey text, Mdd text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, UMA_RACE text)"
                    command.ExecuteNonQuery()

                    'Start Transactioin
                    sqlTrans = connection.BeginTransaction()

                    Do
                        ' Lets the form process clicks, including Cancel, during a long read; a
                        ' cancel returns before the Commit below.
                        Application.DoEvents()
                        If CancelFlag Then Exit Sub

                        ret = frmOwner.AxJVLink1.JVGets(readbuffer, dataSizeMax, filename)

                        ' Case order matters: -1 and -3 are matched before the "Is < -1" branch,
                        ' so only other negative codes end the read as errors.
                        Select Case ret

                            Case Is > 0  'JVGetsが正常にデータを読み込み

                                ' Records are decoded with code page 932 (Shift_JIS) before the
                                ' two-character record-type prefix is tested.
                                buff = System.Text.Encoding.GetEncoding(932).GetString(readbuffer)

                                If Mid(buff, 1, 2) = "RA" Then
                                    raceInfo.SetData(buff)

                                    'New 以外レコードに限りAddNew
                                    If raceInfo.head.DataKubun <> "1" Then

                                        command.CommandText = "INSERT INTO RACEk (rPkey, rMdd, rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) VALUES(@rPkey, @rMdd, @rYear, @rMonthDay, @rJyoCD, @rKaiji, @rNichiji, @rRaceNum, @RACE)"
                                        command.Parameters.Clear()
                                        ' The key joins the six race identity fields in order
                                        ' without separators; Dbr groups rows by this value.
                                        command.Parameters.AddWithValue("@rPkey", raceInfo.id.Year & raceInfo.id.MonthDay & raceInfo.id.JyoCD & raceInfo.id.Kaiji & raceInfo.id.Nichiji & raceInfo.id.RaceNum)
                                        ' The make date is joined into one string, and Dbr sorts
                                        ' it in descending order to put the newest version of a
                                        ' key first.
                                        command.Parameters.AddWithValue("@rMdd", raceInfo.head.MakeDate.Year & raceInfo.head.MakeDate.Month & raceInfo.head.MakeDate.Day)
                                        command.Parameters.AddWithValue("@rYear", raceInfo.id.Year)
                                        command.Parameters.AddWithValue("@rMonthDay", raceInfo.id.MonthDay)
                                        command.Parameters.AddWithValue("@rJyoCD", raceInfo.id.JyoCD)
                                        command.Parameters.AddWithValue("@rKaiji", raceInfo.id.Kaiji)
                                        command.Parameters.AddWithValue("@rNichiji", raceInfo.id.Nichiji)
                                        command.Parameters.AddWithValue("@rRaceNum", raceInfo.id.RaceNum)
                                        ' A comma-joined copy of the parsed record. Field 0 is
                                        ' RecordSpec and field 1 is DataKubun, which Dbr reads
                                        ' back with Split(",")(1), so the first two fields must
                                        ' keep this order.
                                        command.Parameters.AddWithValue("@RACE", raceInfo.head.RecordSpec & "," & raceInfo.head.DataKubun & "," & raceInfo.head.MakeDate.Year & raceInfo.head.MakeDate.Month & raceInfo.head.MakeDate.Day & "," & raceInfo.id.Year & "," & raceInfo.id.MonthDay & "," & raceInfo.id.JyoCD & "," & raceInfo.id.Kaiji & "," & raceInfo.id.Nichiji & "," & raceInfo.id.RaceNum & "," & raceInfo.RaceInfo.YoubiCD & "," & raceInfo.RaceInfo.TokuNum & "," & raceInfo.RaceInfo.Hondai & "," & raceInfo.RaceInfo.Fukudai & "," & raceInfo.RaceInfo.Kakko & "," & raceInfo.RaceInfo.HondaiEng & "," & raceInfo.RaceInfo.FukudaiEng & "," & raceInfo.RaceInfo.KakkoEng & "," & raceInfo.RaceInfo.Ryakusyo10 & "," & raceInfo.RaceInfo.Ryakusyo6 & "," & raceInfo.RaceInfo.Ryakusyo3 & "," & raceInfo.RaceInfo.Kubun & "," & raceInfo.RaceInfo.Nkai & "," & raceInfo.GradeCD & "," & raceInfo.GradeCDBefore & "," & raceInfo.JyokenInfo.SyubetuCD & "," & raceInfo.JyokenInfo.KigoCD & "," & raceInfo.JyokenInfo.JyuryoCD & "," & raceInfo.JyokenInfo.JyokenCD(0) & "," & raceInfo.JyokenInfo.JyokenCD(1) & "," & raceInfo.JyokenInfo.JyokenCD(2) & "," & raceInfo.JyokenInfo.JyokenCD(3) & "," & raceInfo.JyokenInfo.JyokenCD(4) & "," & raceInfo.JyokenName & "," & raceInfo.Kyori & "," & raceInfo.KyoriBefore & "," & raceInfo.TrackCD & "," & raceInfo.TrackCDBefore & "," & raceInfo.CourseKubunCD & "," & raceInfo.CourseKubunCDBefore & "," & raceInfo.Honsyokin(0) & "," & raceInfo.Honsyokin(1) & "," & raceInfo.Honsyokin(2) & "," & raceInfo.Honsyokin(3) & "," & raceInfo.Honsyokin(4) & "," & raceInfo.Honsyokin(5) & "," & raceInfo.Honsyokin(6) & "," & raceInfo.HonsyokinBefore(0) & "," & raceInfo.HonsyokinBefore(1) & "," & raceInfo.HonsyokinBefore(2) & "," & raceInfo.HonsyokinBefore(3) & "," & raceInfo.HonsyokinBefore(4) & "," & raceInfo.Fukasyokin(0) & "," & raceInfo.Fukasyokin(1) & "," & raceInfo.Fukasyokin(2) & "," & raceInfo.Fukasyokin(3) & "," & raceInfo.Fukasyokin(4) & "," & raceInfo.FukasyokinBefore(0) & "," & raceInfo.FukasyokinBefore(1) & "," & raceInfo.FukasyokinBefore(2) & "," & raceInfo.HassoTime & "," & raceInfo.HassoTimeBefore & "," & raceInfo.TorokuTosu & "," & raceInfo.SyussoTosu & "," & raceInfo.NyusenTosu & "," & raceInfo.TenkoBaba.TenkoCD & "," & raceInfo.TenkoBaba.SibaBabaCD & "," & raceInfo.TenkoBaba.DirtBabaCD & "," & raceInfo.LapTime(0) & "," & raceInfo.LapTime(1) & "," & raceInfo.LapTime(2) & "," & raceInfo.LapTime(3) & "," & raceInfo.LapTime(4) & "," & raceInfo.LapTime(5) & "," & raceInfo.LapTime(6) & "," & raceInfo.LapTime(7) & "," & raceInfo.LapTime(8) & "," & raceInfo.LapTime(9) & "," & raceInfo.LapTime(10) & "," & raceInfo.LapTime(11) & "," & raceInfo.LapTime(12) & "," & raceInfo.LapTime(13) & "," & raceInfo.LapTime(14) & "," & raceInfo.LapTime(15) & "," & raceInfo.LapTime(16) & "," & raceInfo.LapTime(17) & "," & raceInfo.LapTime(18) & "," & raceInfo.LapTime(19) & "," & raceInfo.LapTime(20) & "," & raceInfo.LapTime(21) & "," & raceInfo.LapTime(22) & "," & raceInfo.LapTime(23) & "," & raceInfo.LapTime(24) & "," & raceInfo.SyogaiMileTime & "," & raceInfo.HaronTimeS3 & "," & raceInfo.HaronTimeS4 & "," & raceInfo.HaronTimeL3 & "," & raceInfo.HaronTimeL4 & "," & raceInfo.CornerInfo(0).Corner & "," & raceInfo.CornerInfo(0).Syukaisu & "," & raceInfo.CornerInfo(0).Jyuni & "," & raceInfo.CornerInfo(1).Corner & "," & raceInfo.CornerInfo(1).Syukaisu & "," & raceInfo.CornerInfo(1).Jyuni & "," & raceInfo.CornerInfo(2).Corner & "," & raceInfo.CornerInfo(2).Syukaisu & "," & raceInfo.CornerInfo(2).Jyuni & "," & raceInfo.CornerInfo(3).Corner & "," & raceInfo.CornerInfo(3).Syukaisu & "," & raceInfo.CornerInfo(3).Jyuni & "," & raceInfo.RecordUpKubun)
                                        command.ExecuteNonQuery()
                                    End If

                                ElseIf Mid(buff, 1, 2) = "SE" Then
                                    umaInfo.SetData(buff)

                                    If umaInfo.head.DataKubun <> "1" Then

                                        command.CommandText = "INSERT INTO UMA_RACEk (Pkey, Mdd, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) VALUES(@Pkey, @Mdd, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @UMA_RACE)"
                                        command.Parameters.Clear()
                                        ' A runner's key extends the race key with Umaban and
                                        ' KettoNum, so each horse in each race gets its own group
                                        ' in Dbur.
                                        command.Parameters.AddWithValue("@Pkey", umaInfo.id.Year & umaInfo.id.MonthDay & umaInfo.id.JyoCD & umaInfo.id.Kaiji & umaInfo.id.Nichiji & umaInfo.id.RaceNum & umaInfo.Umaban & umaInfo.KettoNum)
                                        command.Parameters.AddWithValue("@Mdd", umaInfo.head.MakeDate.Year & umaInfo.head.MakeDate.Month & umaInfo.head.MakeDate.Day)
                                        command.Parameters.AddWithValue("@Year", umaInfo.id.Year)
                                        command.Parameters.AddWithValue("@MonthDay", umaInfo.id.MonthDay)
                                        command.Parameters.AddWithValue("@JyoCD", umaInfo.id.JyoCD)
                                        command.Parameters.AddWithValue("@Kaiji", umaInfo.id.Kaiji)
                                        command.Parameters.AddWithValue("@Nichiji", umaInfo.id.Nichiji)
                                        command.Parameters.AddWithValue("@RaceNum", umaInfo.id.RaceNum)
                                        command.Parameters.AddWithValue("@Umaban", umaInfo.Umaban)
                                        command.Parameters.AddWithValue("@KettoNum", umaInfo.KettoNum)
                                        ' Uses the same layout rule as the RACE string: DataKubun
                                        ' must stay the second comma field for Dbur's check.
                                        command.Parameters.AddWithValue("@UMA_RACE", umaInfo.head.RecordSpec & "," & umaInfo.head.DataKubun & "," & umaInfo.head.MakeDate.Year & umaInfo.head.MakeDate.Month & umaInfo.head.MakeDate.Day & "," & umaInfo.id.Year & "," & umaInfo.id.MonthDay & "," & umaInfo.id.JyoCD & "," & umaInfo.id.Kaiji & "," & umaInfo.id.Nichiji & "," & umaInfo.id.RaceNum & "," & umaInfo.Wakuban & "," & umaInfo.Umaban & "," & umaInfo.KettoNum & "," & umaInfo.Bamei & "," & umaInfo.UmaKigoCD & "," & umaInfo.SexCD & "," & umaInfo.HinsyuCD & "," & umaInfo.KeiroCD & "," & umaInfo.Barei & "," & umaInfo.TozaiCD & "," & umaInfo.ChokyosiCode & "," & umaInfo.ChokyosiRyakusyo & "," & umaInfo.BanusiCode & "," & umaInfo.BanusiName & "," & umaInfo.Fukusyoku & "," & umaInfo.reserved1 & "," & umaInfo.Futan & "," & umaInfo.FutanBefore & "," & umaInfo.Blinker & "," & umaInfo.reserved2 & "," & umaInfo.KisyuCode & "," & umaInfo.KisyuCodeBefore & "," & umaInfo.KisyuRyakusyo & "," & umaInfo.KisyuRyakusyoBefore & "," & umaInfo.MinaraiCD & "," & umaInfo.MinaraiCDBefore & "," & umaInfo.BaTaijyu & "," & umaInfo.ZogenFugo & "," & umaInfo.ZogenSa & "," & umaInfo.IJyoCD & "," & umaInfo.NyusenJyuni & "," & umaInfo.KakuteiJyuni & "," & umaInfo.DochakuKubun & "," & umaInfo.DochakuTosu & "," & umaInfo.Time & "," & umaInfo.ChakusaCD & "," & umaInfo.ChakusaCDP & "," & umaInfo.ChakusaCDPP & "," & umaInfo.Jyuni1c & "," & umaInfo.Jyuni2c & "," & umaInfo.Jyuni3c & "," & umaInfo.Jyuni4c & "," & umaInfo.Odds & "," & umaInfo.Ninki & "," & umaInfo.Honsyokin & "," & umaInfo.Fukasyokin & "," & umaInfo.reserved3 & "," & umaInfo.reserved4 & "," & umaInfo.HaronTimeL4 & "," & umaInfo.HaronTimeL3 & "," & umaInfo.ChakuUmaInfo(0).KettoNum & "," & umaInfo.ChakuUmaInfo(0).Bamei & "," & umaInfo.ChakuUmaInfo(1).KettoNum & "," & umaInfo.ChakuUmaInfo(1).Bamei & "," & umaInfo.ChakuUmaInfo(2).KettoNum & "," & umaInfo.ChakuUmaInfo(2).Bamei & "," & umaInfo.TimeDiff & "," & umaInfo.RecordUpKubun & "," & umaInfo.DMKubun & "," & umaInfo.DMTime & "," & umaInfo.DMGosaP & "," & umaInfo.DMGosaM & "," & umaInfo.DMJyuni & "," & umaInfo.KyakusituKubun)
                                        command.ExecuteNonQuery()
                                    End If

                                Else

                                    ' Record types other than RA and SE are counted and skipped
                                    ' without being stored.
                                    readbuffer = New Byte(0) {}
                                    recordCount = recordCount + 1

                                    frmOwner.AxJVLink1.JVSkip()
                                End If


                                ' Resets the buffer after each record so no bytes from one record
                                ' are carried into the next JVGets call.
                                readbuffer = New Byte(0) {}


                            ' A -1 result is counted as read and the loop goes on.
                            Case -1
                                recordCount = recordCount + 1


                            ' 0 means the stream is exhausted and is the only normal way out of
                            ' the loop.
                            Case 0 'すべて読み込んだ時
                                Me.Text = "データ読込み完了(" & recordCount.ToString & "/" & ReadCount.ToString & ")"
                                Exit Do      '読込みループ終了

                            ' -3 takes no action and the loop calls JVGets again.
                            Case -3
                                '継続
                            Case Is < -1  'JVGetsが異常終了したとき
                                ' Any other negative result stops reading, and the message reaches
                                ' setup_Click or JVReading2 through Ejvread.
                                Ejvread = "JVReadエラー:" & ret.ToString
                                Exit Sub

                        End Select


                    Loop

                End Using     'コマンドオブジェクト開放
                ' Commits only on the normal exit from the loop.
                sqlTrans.Commit()
                connection.Close()
                sqlTrans.Dispose()
                sqlTrans = Nothing
            End Using     'コネクション開放
            GC.Collect()

        Catch
            Ejvread = "JVReading:" & Err.Description
        End Try
    End Sub

    'JVStatus用のタイマー
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Polls JVStatus while JVOpen downloads; the return value is the number of files finished
        ' so far and is compared with DownloadCount from JVOpen.
        Try
            Dim ret As Integer

            'AxJVLinkを経由してJVStatusの状態を取得。
            ret = frmOwner.AxJVLink1.JVStatus()

            ' 異常終了
            If ret < 0 Then
                ' A negative status stops polling and closes the link; the caller sees the error
                ' in Ejvread at its next check.
                Ejvread = "JVStatusエラー:" & ret.ToString
                ' タイマーを終了する
                Timer1.Enabled = False
                JVClosing()
                Exit Sub
            End If

            ' JVStatus>=0:読込み済みのファイル数（DLファイル数に達していない）

            If ret < DownloadCount Then
                Me.Text = "ダウンロード中．．．(" & ret.ToString & "/" & DownloadCount.ToString & ")"
            ElseIf ret = DownloadCount Then
                ' Polling stops once the finished count reaches DownloadCount.
                Timer1.Enabled = False
                Me.Text = "ダウンロード完了(" & ret.ToString & "/" & DownloadCount.ToString & ")"
            End If

            ' JVStatus>=0:読込み済みのファイル数（DLファイル数に達している）
        Catch
            PrintOut("Timer1:" + Err.Description)
            Ejvread = "Timer1:" & Err.Description
        End Try

    End Sub

    ''' <summary>
    ''' Stops the timer, asks the link to cancel and raises CancelFlag; the flag is acted on by
    ''' JVReading's loop and by setup_Click's checks between stages.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            Timer1.Enabled = False
            'AxJVLinkを経由してJVCancelを実行。
            frmOwner.AxJVLink1.JVCancel()
            CancelFlag = True
            PrintOut("JVCancel:キャンセルされました" + vbCrLf)
            Me.Text = "JVCancel:キャンセルされました"
        Catch
            PrintOut("キャンセルボタン:" + Err.Description + vbCrLf)
            Ejvread = "キャンセルボタン:" & Err.Description
        End Try
    End Sub

    ''' <summary>
    ''' Closes the current JVOpen session and restores the cursor. A nonzero close result is only
    ''' logged and leaves Ejvread unset; only an exception sets Ejvread.
    ''' </summary>
    Private Sub JVClosing()
        Try

            'AxJVLinkを経由してJVCloseを実行。
            Dim ret = frmOwner.AxJVLink1.JVClose()
            Me.Cursor = Cursors.Default

            ' 異常終了
            If ret <> 0 Then
                PrintOut("JVCloseエラー:" + ret.ToString + vbCrLf)
            End If
        Catch
            Ejvread = "JVClosing:" + Err.Description
        End Try
    End Sub


    ''' <summary>
    ''' Builds the keyed RACE table in JVData.db from staging table RACEk and keeps at most one row
    ''' per rPkey. A duplicate primary key or any other exception ends with a "重複処理R:" message in
    ''' Ejvread.
    ''' </summary>
    Private Sub Dbr()
        Try
            PrintOut("レースデータ登録中．．．" + vbCrLf)
            raceCount = 0
            Me.Text = "レースデータ登録中．．．" + raceCount.ToString
            Application.DoEvents()
            Dim sqltrans As SQLiteTransaction

            Using IjyuConnection As New SQLiteConnection("Data Source=JVData.db")   '接続オブジェクト生成
                IjyuConnection.Open()   ' 接続オブジェクト：オープン
                Using IjyuCommand As SQLiteCommand = IjyuConnection.CreateCommand  ' コマンドオブジェクト生成
                    ' The primary key covers the six identity columns, the same fields that make
                    ' up rPkey, so one row per race can exist.
                    IjyuCommand.CommandText = ("CREATE TABLE IF NOT EXISTS RACE (rYear text, rMonthDay text, rJyoCD text, rKaiji text, rNichiji text, rRaceNum text, RACE text,
                                PRIMARY KEY(rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum))")
                    IjyuCommand.ExecuteNonQuery()

                    IjyuCommand.CommandText = "pragma synchronous=Normal"
                    IjyuCommand.ExecuteNonQuery()

                    IjyuCommand.CommandText = "PRAGMA journal_mode=WAL"
                    IjyuCommand.ExecuteNonQuery()

                    Using k_connection As New SQLiteConnection("Data Source=JVDatak.db")   '接続オブジェクト生成
                        k_connection.Open()   ' 接続オブジェクト：オープン
                        Using k_command As SQLiteCommand = k_connection.CreateCommand

                            ' Sorting by key and then by make date descending puts each key's
                            ' newest version first, and the loop relies on this order.
                            k_command.CommandText = "SELECT * FROM RACEk ORDER BY rPkey, rMdd DESC "

                            'キーの変更に時点で処理
                            'Start Transaction
                            sqltrans = IjyuConnection.BeginTransaction()

                            Using k_reader As SQLiteDataReader = k_command.ExecuteReader

                                ' An empty staging table counts as an error, so setup_Click stops
                                ' and no stamp is written.
                                If k_reader.HasRows Then

                                    ' Starting value for the previous key, so the first row is
                                    ' treated as a new key unless its rPkey equals this string.
                                    Dim maekey As String = "abc"


                                    While k_reader.Read  'データ読み込みループ

                                        Dim Rdata As String = CStr(k_reader("RACE"))
                                        Dim sakujyoKB As String = Rdata.Split(","c)(1)

                                        Dim Rkey As String = CStr(k_reader("rPkey"))
                                        ' Only the first row of each key is considered, and it is
                                        ' inserted only if its second CSV field isn't "0". If the
                                        ' newest row for key K has "0" and an older one has "2",
                                        ' the newest row is skipped and sets maekey to K, so the
                                        ' older row is skipped too and K does not appear in RACE.
                                        If maekey <> Rkey AndAlso sakujyoKB <> "0" Then

                                            IjyuCommand.CommandText = "INSERT INTO RACE (rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) VALUES(@rYear, @rMonthDay, @rJyoCD, @rKaiji, @rNichiji, @rRaceNum, @RACE)"
                                            IjyuCommand.Parameters.Clear()
                                            IjyuCommand.Parameters.AddWithValue("@rYear", k_reader("rYear"))
                                            IjyuCommand.Parameters.AddWithValue("@rMonthDay", k_reader("rMonthDay"))
                                            IjyuCommand.Parameters.AddWithValue("@rJyoCD", k_reader("rJyoCD"))
                                            IjyuCommand.Parameters.AddWithValue("@rKaiji", k_reader("rKaiji"))
                                            IjyuCommand.Parameters.AddWithValue("@rNichiji", k_reader("rNichiji"))
                                            IjyuCommand.Parameters.AddWithValue("@rRaceNum", k_reader("rRaceNum"))
                                            IjyuCommand.Parameters.AddWithValue("@RACE", Rdata)
                                            IjyuCommand.ExecuteNonQuery()
                                            ' The caption updates and DoEvents run every 100000
                                            ' inserts, which keeps the window responsive without
                                            ' slowing each row.
                                            raceCount += 1   'データ更新数カウント
                                            If raceCount Mod 100000 = 0 Then
                                                Me.Text = "レースデータ登録中．．．" + raceCount.ToString
                                                Application.DoEvents()
                                            End If

                                        End If
                                        ' Updated on every row, including skipped ones; this is
                                        ' what drops the older versions of a key.
                                        maekey = CStr(k_reader("rPkey"))
                                        Rdata = Nothing
                                        sakujyoKB = Nothing
                                        Rkey = Nothing

                                    End While

                                    k_reader.Close()
                                    Me.Text = "レースデータ登録完了"
                                Else
                                    PrintOut("レースデータがありません")
                                    Ejvread = "レースデータがありません"
                                    Exit Sub

                                End If
                            End Using
                        End Using     'コマンドオブジェクト開放
                        ' Commits once after all rows have been read.
                        sqltrans.Commit()
                        IjyuConnection.Close()
                        sqltrans.Dispose()
                        sqltrans = Nothing

                        PrintOut(raceCount.ToString + " レースデータ登録完了" + vbCrLf)
                    End Using     'コネクション開放
                End Using     'コマンドオブジェクト開放
            End Using     'コネクション開放
            GC.Collect()

        Catch

            Ejvread = "重複処理R:" + Err.Description
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Does for per-horse data what Dbr does for races: it reads UMA_RACEk newest-first per Pkey
    ''' and inserts at most one row per key into UMA_RACE, skipping keys whose newest row has "0" as
    ''' the second field. Errors end with a "重複処理U:" message in Ejvread.
    ''' </summary>
    Private Sub Dbur()
        Try
            PrintOut("馬データ登録中．．．" + vbCrLf)
            umaCount = 0
            Me.Text = "馬データ登録中．．．" + umaCount.ToString
            Application.DoEvents()
            Dim sqltrans As SQLiteTransaction

            Using IjyuConnection As New SQLiteConnection("Data Source=JVData.db")   '接続オブジェクト
                IjyuConnection.Open()   '接続オブジェクトをオープン
                Using IjyuCommand As SQLiteCommand = IjyuConnection.CreateCommand  ' コマンドオブジェクト生成
                    ' The primary key adds Umaban and KettoNum to the race fields, matching how
                    ' Pkey is built in JVReading.
                    IjyuCommand.CommandText = ("CREATE TABLE IF NOT EXISTS UMA_RACE (Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, UMA_RACE text,
                                PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum))")
                    IjyuCommand.ExecuteNonQuery()

                    IjyuCommand.CommandText = "pragma synchronous=Normal"
                    IjyuCommand.ExecuteNonQuery()

                    IjyuCommand.CommandText = "PRAGMA journal_mode=WAL"
                    IjyuCommand.ExecuteNonQuery()

                    Using k_connection As New SQLiteConnection("Data Source=JVDatak.db")   '接続オブジェクト
                        k_connection.Open()   '接続オブジェクトをオープン
                        Using k_command As SQLiteCommand = k_connection.CreateCommand  ' コマンドオブジェクト生成

                            k_command.CommandText = "SELECT * FROM UMA_RACEk ORDER BY Pkey, Mdd DESC "

                            'キーの変更に時点で処理
                            'Start Transaction
                            sqltrans = IjyuConnection.BeginTransaction()

                            Using k_reader As SQLiteDataReader = k_command.ExecuteReader

                                If k_reader.HasRows Then

                                    Dim maekey As String = "abc"

                                    While k_reader.Read  'データ読み込みループ

                                        Dim Udata As String = CStr(k_reader("UMA_RACE"))
                                        Dim sakujyoKB As String = Udata.Split(","c)(1)

                                        Dim Ukey As String = CStr(k_reader("Pkey"))
                                        ' Same first-row-of-key rule as in Dbr.
                                        If maekey <> Ukey AndAlso sakujyoKB <> "0" Then

                                            IjyuCommand.CommandText = "INSERT INTO UMA_RACE (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) VALUES(@Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @UMA_RACE)"
                                            IjyuCommand.Parameters.Clear()
                                            IjyuCommand.Parameters.AddWithValue("@Year", k_reader("Year"))
                                            IjyuCommand.Parameters.AddWithValue("@MonthDay", k_reader("MonthDay"))
                                            IjyuCommand.Parameters.AddWithValue("@JyoCD", k_reader("JyoCD"))
                                            IjyuCommand.Parameters.AddWithValue("@Kaiji", k_reader("Kaiji"))
                                            IjyuCommand.Parameters.AddWithValue("@Nichiji", k_reader("Nichiji"))
                                            IjyuCommand.Parameters.AddWithValue("@RaceNum", k_reader("RaceNum"))
                                            IjyuCommand.Parameters.AddWithValue("@Umaban", k_reader("Umaban"))
                                            IjyuCommand.Parameters.AddWithValue("@KettoNum", k_reader("KettoNum"))
                                            IjyuCommand.Parameters.AddWithValue("@UMA_RACE", Udata)
                                            IjyuCommand.ExecuteNonQuery()
                                            umaCount += 1   '次の馬でS用データ更新
                                            ' Progress is shown every 200000 runners.
                                            If umaCount Mod 200000 = 0 Then
                                                Me.Text = "馬データ登録中．．．" + umaCount.ToString
                                                Application.DoEvents()
                                            End If

                                        End If
                                        ' Updated on every row, including skipped ones, so only
                                        ' the newest version of each key is considered.
                                        maekey = CStr(k_reader("Pkey"))
                                        Udata = Nothing
                                        sakujyoKB = Nothing
                                        Ukey = Nothing

                                    End While

                                    k_reader.Close()
                                    Me.Text = "馬データ登録完了"
                                Else
                                    PrintOut("馬データがありません")
                                    Ejvread = "馬データがありません"
                                    Exit Sub

                                End If
                            End Using
                        End Using     'コマンドオブジェクト開放
                        sqltrans.Commit()
                        IjyuConnection.Close()
                        sqltrans.Dispose()
                        sqltrans = Nothing

                        PrintOut(umaCount.ToString + " 馬データ登録完了" + vbCrLf)
                    End Using     'コネクション開放
                End Using     'コマンドオブジェクト開放
            End Using     'コネクション開放
            GC.Collect()

        Catch
            Ejvread = "重複処理U:" + Err.Description

            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the DIFN data once and reads it with the same JVReading used for the yearly race data,
    ''' so those records land in the same staging tables. Each failure is prefixed with the failing
    ''' stage and left in Ejvread for setup_Click.
    ''' </summary>
    Sub JVReading2()
        Try
            PrintOut("地方、海外データ処理中・・・" + vbCrLf)
            Me.Text = "地方、海外データ処理中・・・"
            Application.DoEvents()

            Dim PJVOPEN_DataID As String
            Dim PJVOPEN_DataSubID As String = "00000000000000"
            Timer1.Enabled = False
            ' CancelFlag is reset here, so a cancel only counts if it is pressed while this
            ' method's read is running.
            frmOwner = Me.Owner
            CancelFlag = False

            PJVOPEN_DataID = "DIFN"

            'パラメータ設定(オプション4)
            Dim Option2 As Integer = 4

            Me.Cursor = Cursors.AppStarting

            'JVOpen実行
            Dim ret = frmOwner.AxJVLink1.JVOpen(PJVOPEN_DataID,
                                                PJVOPEN_DataSubID,
                                                Option2,
                                                ReadCount,
                                                DownloadCount,
                                                LastFileTimeStamp)

            ' Unlike setup_Click, this treats every nonzero result, including -2, as an error.
            If ret <> 0 Then
                Ejvread = "JVReading2:JVOpenエラー:" & ret.ToString & vbCrLf
                PrintOut("JVOpenエラー:" + ret.ToString + vbCrLf)
                JVClosing()
                Exit Sub
            End If

            If DownloadCount = 0 Then
                Me.Text = "ダウンロード完了"
            Else
                ' ダウンロード中はタイマースタート
                Me.Text = "ダウンロード中・・・"

                Timer1.Enabled = True
            End If

            ' Picks up a message left by an earlier handler and adds a prefix saying where it was
            ' caught.
            If Ejvread <> "" Then
                Ejvread = "JVReading2:Timer1:" + Ejvread
                Exit Sub
            End If
            Timer1.Enabled = False      'ここでタイマーストップ

            JVReading()

            If Ejvread <> "" Then
                Ejvread = "JVReading2:JVReading:" + Ejvread
                JVClosing()
                Exit Sub
            End If

            ' Closes the link after a successful read; a close exception becomes the last error
            ' that setup_Click checks.
            JVClosing()

            If Ejvread <> "" Then
                Ejvread = "JVReading2:JVClosing:" + Ejvread
            End If
        Catch
            Ejvread = "JVReading2:" & Err.Description
        End Try
    End Sub

    ''' <summary>
    ''' Appends text to the log box exactly as given; callers add vbCrLf themselves when they want a
    ''' line break. A failure is recorded in Ejvread instead of being raised.
    ''' </summary>
    Sub PrintOut(ByVal Message As String)
        Try
            '追記　メッセージを行単位で追記する
            RichTextBox1.Focus()
            RichTextBox1.AppendText(Message)

        Catch
            Ejvread = "PrintOut:" + Err.Description
        End Try
    End Sub

    Private Sub FormSU_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Cancel stays disabled until setup_Click begins the yearly downloads.
        cmdCancel.Enabled = False
    End Sub
End Class
