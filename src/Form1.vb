Imports System.Data.SQLite
Imports System.Xml

Public Class Form1
    Private objCodeConv
    Dim ReadCount As Integer
    Dim DownloadCount As Integer
    Dim LastFileTimeStamp As String
    Dim Ejvread As String
    Dim syMe As String

    Private Sub mnuConfJV_Click(sender As Object, e As EventArgs) Handles mnuConfJV.Click
        Dim lngRC As Long

        Try
            lngRC = AxJVLink1.JVSetUIProperties()

            If lngRC <> 0 Then
                Call PrintOut("JVSetUIPropertiesエラーコード：" & lngRC & vbCrLf)
                MessageBox.Show("JVSetUIPropertiesエラーコード：" & lngRC & "", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Exit Sub
            End If

            Exit Sub
        Catch ex As Exception
            Call PrintOut("mnuConfJV_C:" & Err.Description)
            MessageBox.Show("mnuConfJV_C:" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Databases are opened by relative name but deleted under Application.StartupPath, so both
        ' must name the exe's folder.
        IO.Directory.SetCurrentDirectory(Application.StartupPath)

        Dim strSid As String
        Dim lngRc As Long
        Try
            strSid = "SAXXXXXX/SDXXXXXX/this_move/Ver.1.0.2.3"

            lngRc = AxJVLink1.JVInit(strSid)
            If lngRc <> 0 Then
                Call PrintOut("JVInitエラー　コード：" & lngRc & vbCrLf)
                MessageBox.Show("JVInitエラー　コード：" & lngRc & "", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Cursor = Cursors.Default
                Exit Sub
            End If

            'CodeTable.csv がある場合
            If System.IO.File.Exists(Application.StartupPath & "\CodeTable.csv") Then
                objCodeConv = New clsCodeConv()
                objCodeConv.FileName = Application.StartupPath & "\CodeTable.csv"
            Else
                Call PrintOut("CodeTable.csvがありません" & vbCrLf)
                MessageBox.Show("CodeTable.csvがありません", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            Call PrintOut("frmMain_L:" & Err.Description)
            MessageBox.Show("frmMain_L:" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub mnuConfSU_Click(sender As Object, e As EventArgs) Handles mnuConfSU.Click
        Try
            Dim objfrmSetUp As New FormSU

            'フォームを表示する
            objfrmSetUp.ShowDialog(Me)
            objfrmSetUp.Dispose()
        Catch ex As Exception
            Call PrintOut("mnuConfSU_C:" & Err.Description)
            MessageBox.Show("mnuConfSU_C:" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub PrintOut(ByVal Message As String)
        Try
            RichTextBox1.Focus()
            RichTextBox1.AppendText(Message)
        Catch ex As Exception
            Ejvread = "PrintOut:" & Err.Description
        End Try
    End Sub

    Public Sub PrintFilelist(ByVal strMessage As String)
        Try
            RichTextBox1.Focus()
            RichTextBox1.AppendText(strMessage)
        Catch ex As Exception
            Call PrintOut("PrintFilelist:" & Err.Description)
            Ejvread = "PrintFilelist:" & Err.Description
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Ejvread = ""
            RichTextBox1.Clear()

            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button6.Enabled = False
            Button7.Enabled = False
            Button8.Enabled = False
            mnuConfSU.Enabled = False

            System.IO.File.Delete(Application.StartupPath & "\" & "ktJVData.db")

            Dim strlftime As String
            Dim iFile As Integer
            Dim xmlFileName As String = Application.StartupPath & "\" & "lftime.xml"

            'lftime.xmlがある場合
            If System.IO.File.Exists(xmlFileName) Then
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.Load(xmlFileName)
                Catch ex As Exception
                    Call PrintOut("xmlファイルの読み込み失敗" & vbCrLf)
                    MessageBox.Show("xmlファイルの読み込み失敗", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End Try

                'XmlDocumentから1つのノードだけ取得する
                Dim node As XmlNode = xmlDoc.SelectSingleNode("//lftime")

                If node Is Nothing Then
                    strlftime = "er"
                Else
                    strlftime = node.InnerText
                End If

                '文字列を数値に変換
                Dim strlft As String
                strlft = Microsoft.VisualBasic.Left(strlftime, 8)
                If Integer.TryParse(strlft, iFile) Then
                    '変換成功
                    iFile = Integer.Parse(strlft)
                Else
                    '変換失敗
                    Call PrintOut("LastFileTime数値変換失敗" & vbCrLf)
                    MessageBox.Show("LastFileTime数値変換失敗", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If
            Else
                Call PrintOut("セットアップをしてください" & vbCrLf)
                MessageBox.Show("セットアップをしてください", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                GC.Collect()
                Exit Sub
            End If

            Dim dt As DateTime
            Dim strtoday As String
            dt = DateTime.Now
            strtoday = dt.ToString("yyyyMMdd")

            '数値に変換
            Dim stoday As Integer
            If Integer.TryParse(strtoday, stoday) Then
                '変換成功
                stoday = Integer.Parse(strtoday)
            Else
                '変換失敗
                Call PrintOut("DateTimeの数値変換失敗" & vbCrLf)
                MessageBox.Show("DateTimeの数値変換失敗", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                mnuConfSU.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                GC.Collect()
                Exit Sub
            End If

            '更新確認
            If (stoday - iFile) > 10000 Then
                Call PrintOut("セットアップをしてください" & vbCrLf)
                MessageBox.Show("セットアップをしてください", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                GC.Collect()
                Exit Sub
            End If

            If MessageBox.Show("JV-Linkでデータを取得しますか？", "JV-Link", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                GC.Collect()
                Exit Sub
            End If

            Timer1.Enabled = False
            ProgressBar1.Value = 0
            ProgressBar2.Value = 0
            Dim strDataSpec As String       'データ種別
            Dim iOption As Integer          '取得区分

            strDataSpec = "RACEDIFN"
            iOption = 1

            Cursor = Cursors.AppStarting

            Dim lngRc As Integer
            lngRc = AxJVLink1.JVOpen(strDataSpec, strlftime, iOption, ReadCount, DownloadCount, LastFileTimeStamp)

            If lngRc = -1 Then
                Call PrintOut("データは最新です。:" & lngRc & vbCrLf)

                'JVCloseメソッド呼び出し
                Call JVClosing()
                Cursor = Cursors.Default
                MessageBox.Show("データは最新です。", "JVOpen", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                mnuConfSU.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                Exit Sub
            ElseIf lngRc <> 0 Then
                Call PrintOut("JVOpenエラー:" & lngRc & vbCrLf)

                'JVCloseメソッド呼び出し
                Call JVClosing()
                Cursor = Cursors.Default
                MessageBox.Show("JVOpenエラー:" & lngRc & vbCrLf, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                Exit Sub
            Else
                Call PrintOut("JVOpen正常終了:" & lngRc & vbCrLf)
                Call PrintOut("ReadCount:" & ReadCount & " , " & "DownloadCount:" & DownloadCount & vbCrLf)

                MessageBox.Show("戻り値：" & lngRc & vbCrLf & "読み取りファイル数：" & ReadCount & vbCrLf & "ダウンロードファイル数：" & DownloadCount & vbCrLf & "タイムスタンプ：" & LastFileTimeStamp, "JVOpen正常終了", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                If DownloadCount = 0 Then
                    'ダウンロードするデータがない場合
                    ProgressBar1.Maximum = 100
                    ProgressBar1.Value = ProgressBar1.Maximum
                    Me.Text = "ダウンロード完了"
                    Application.DoEvents()
                Else
                    Me.Text = "ダウンロード中・・・"
                    ProgressBar1.Maximum = DownloadCount
                    'タイマー処理開始
                    Timer1.Enabled = True
                End If

                'タイマー処理完了後の捕捉処理
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                Timer1.Enabled = False
                'JVOpen後の処理
                Call JVReading()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Call JVClosing()
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                'JVCloseメソッド呼び出し
                Call JVClosing()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                Call Dbr()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                Call Dbur()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If


                ' xmlファイルに書く
                Using sw = New System.IO.StreamWriter(Application.StartupPath & "\" & "lftime.xml", False, System.Text.Encoding.GetEncoding("utf-8"))
                    Try
                        sw.WriteLine("<?xml version=""1.0"" encoding=""utf-8"" ?>")
                        sw.WriteLine("<lftime>" & LastFileTimeStamp & "</lftime>")
                    Catch ex As Exception
                        Call PrintOut("タイムスタンプ:" & Err.Description & vbCrLf)
                        Cursor = Cursors.Default
                        MessageBox.Show("タイムスタンプ:" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Button1.Enabled = True
                        Button2.Enabled = True
                        Button3.Enabled = True
                        Button4.Enabled = True
                        Button5.Enabled = True
                        Button6.Enabled = True
                        Button7.Enabled = True
                        Button8.Enabled = True
                        mnuConfSU.Enabled = True
                        GC.Collect()
                        Exit Sub
                    End Try
                End Using

                System.IO.File.Delete(Application.StartupPath & "\" & "ktJVData.db")
                Call PrintOut("データ取込完了" & vbCrLf)
                Cursor = Cursors.Default
                MessageBox.Show("データ取込完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                GC.Collect()
                Exit Sub
            End If

        Catch ex As Exception
            Call PrintOut("Button1_C:" & Err.Description & vbCrLf)
            Cursor = Cursors.Default
            MessageBox.Show("Button1_C:" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            mnuConfSU.Enabled = True
            GC.Collect()
        End Try
    End Sub

    Public Sub JVReading()
        Try
            Dim strBuff As String           'JVRead用バッファ
            Dim lngBuffSize As Integer      'JVRead用バッファサイズ
            Dim strFileName As String
            Dim lngRc As Integer            '返り値

            Dim rec(0) As Byte

            ProgressBar2.Maximum = ReadCount
            Dim i As Integer
            i = 0

            ProgressBar2.Value = 0
            Me.Text = "データ読込み中．．．(0/" & ReadCount & ")"

            lngBuffSize = 110000
            strBuff = New String(Chr(0), lngBuffSize)
            strFileName = String.Empty

            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "ktJVData.db")
                sqlite.Open()

                Using com As SQLiteCommand = sqlite.CreateCommand()
                    com.CommandText = "pragma synchronous=Normal"
                    com.ExecuteNonQuery()
                    com.CommandText = "PRAGMA journal_mode=WAL"
                    com.ExecuteNonQuery()
                    '                                                                           1           2           3          4           5
                    com.CommandText = "CREATE TABLE IF NOT EXISTS RACEt (rPkey text, rMdd text, rYear text, rMonthDay text, rJyoCD text, rKaiji text, rNichiji text, rRaceNum text, RACE text)"
                    com.ExecuteNonQuery()

                    '                                                                             1           2            3           4          5         6           7         8           9        10
                    com.CommandText = "CREATE TABLE IF NOT EXISTS UMA_RACEt (Pkey text, Mdd text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, UMA_RACE text)"
                    com.ExecuteNonQuery()

                    'RA・SE・TK
                    Dim ra As JVLink_Stluct.JV_RA_RACE
                    Dim se As JVLink_Stluct.JV_SE_RACE_UMA

                    'トランザクション開始
                    tran = sqlite.BeginTransaction()

                    'JVReadで1行ずつ読込む
                    Do
                        Application.DoEvents()
                        '-------------------------------------------------------------------------------
                        '   JVRead      - ファイルから 1 レコードずつデータを読込む
                        '
                        ' 構文      - nRc = object.JVRead( bstrBuff, nBuffSize, bstrFileName)
                        '
                        ' 引数
                        ' bstrBuff(String)    - [in/out] バッファ
                        ' nBuffSize(Long)     - [in] バッファサイズ（バイト数）
                        ' bstrFileName(String)- [out] ダウンロードファイル名
                        '
                        ' 戻り値
                        '   -3          : ダウンロード中
                        '   -1          : ファイルの区切り
                        '   0           ：全ファイル読込み終了
                        ' >0           : 正常終了(読込んだバイト数)
                        '   それ以外    : エラーコード
                        '
                        ' 備考
                        '   ダウンロード中の場合は 0.5 秒程度のウェイトを置いてから、再呼出しを行って下さい。
                        '   また、JVDTLab.ocx のコントロールイベント Downloading プロパティを FALSE にする事で、
                        '   コントロールイベント Downloading は発生しないようになっています。
                        '-------------------------------------------------------------------------------
                        'JVReadが正常終了するまで繰り返し呼び出してデータを取得する
                        'ファイル情報が返るのでデータベースに登録する
                        'ファイル情報を全て読み終えて正常終了（0）が返った場合はループを抜ける

                        lngRc = AxJVLink1.JVGets(rec, lngBuffSize, strFileName)

                        Select Case lngRc
                            Case Is > 0
                                'Shift-JISに変換
                                strBuff = System.Text.Encoding.GetEncoding(932).GetString(rec)

                                If Mid(strBuff, 1, 2) = "RA" Then
                                    ra.SetData(strBuff)

                                    If ra.RaceInfo.Hondai.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.Hondai = ra.RaceInfo.Hondai.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.HondaiEng.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.HondaiEng = ra.RaceInfo.HondaiEng.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.Ryakusyo10.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.Ryakusyo10 = ra.RaceInfo.Ryakusyo10.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.Ryakusyo6.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.Ryakusyo6 = ra.RaceInfo.Ryakusyo6.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.Ryakusyo3.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.Ryakusyo3 = ra.RaceInfo.Ryakusyo3.Replace("'", "''")
                                    End If
                                    If ra.JyokenName.IndexOf("'"c) > -1 Then
                                        ra.JyokenName = ra.JyokenName.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.Fukudai.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.Fukudai = ra.RaceInfo.Fukudai.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.Kakko.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.Kakko = ra.RaceInfo.Kakko.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.FukudaiEng.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.FukudaiEng = ra.RaceInfo.FukudaiEng.Replace("'", "''")
                                    End If
                                    If ra.RaceInfo.KakkoEng.IndexOf("'"c) > -1 Then
                                        ra.RaceInfo.KakkoEng = ra.RaceInfo.KakkoEng.Replace("'", "''")
                                    End If

                                    'データ区分が「1」でない場合
                                    If ra.head.DataKubun <> "1" Then
                                        com.CommandText = "INSERT INTO RACEt (rPkey, rMdd, rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) 
                                                                                                    VALUES('" & ra.id.Year & ra.id.MonthDay & ra.id.JyoCD & ra.id.Kaiji & ra.id.Nichiji & ra.id.RaceNum & "', '" & ra.head.MakeDate.Year & ra.head.MakeDate.Month & ra.head.MakeDate.Day & "', '" & ra.id.Year & "', '" & ra.id.MonthDay & "', '" & ra.id.JyoCD & "', '" & ra.id.Kaiji & "', '" & ra.id.Nichiji & "', '" & ra.id.RaceNum & "', '" & ra.head.RecordSpec & "," & ra.head.DataKubun & "," & ra.head.MakeDate.Year & ra.head.MakeDate.Month & ra.head.MakeDate.Day & "," & ra.id.Year & "," & ra.id.MonthDay & "," & ra.id.JyoCD & "," & ra.id.Kaiji & "," & ra.id.Nichiji & "," & ra.id.RaceNum & "," & ra.RaceInfo.YoubiCD & "," & ra.RaceInfo.TokuNum & "," & ra.RaceInfo.Hondai & "," & ra.RaceInfo.Fukudai & "," & ra.RaceInfo.Kakko & "," & ra.RaceInfo.HondaiEng & "," & ra.RaceInfo.FukudaiEng & "," & ra.RaceInfo.KakkoEng & "," & ra.RaceInfo.Ryakusyo10 & "," & ra.RaceInfo.Ryakusyo6 & "," & ra.RaceInfo.Ryakusyo3 & "," & ra.RaceInfo.Kubun & "," & ra.RaceInfo.Nkai & "," & ra.GradeCD & "," & ra.GradeCDBefore & "," & ra.JyokenInfo.SyubetuCD & "," & ra.JyokenInfo.KigoCD & "," & ra.JyokenInfo.JyuryoCD & "," & ra.JyokenInfo.JyokenCD(0) & "," & ra.JyokenInfo.JyokenCD(1) & "," & ra.JyokenInfo.JyokenCD(2) & "," & ra.JyokenInfo.JyokenCD(3) & "," & ra.JyokenInfo.JyokenCD(4) & "," & ra.JyokenName & "," & ra.Kyori & "," & ra.KyoriBefore & "," & ra.TrackCD & "," & ra.TrackCDBefore & "," & ra.CourseKubunCD & "," & ra.CourseKubunCDBefore & "," & ra.Honsyokin(0) & "," & ra.Honsyokin(1) & "," & ra.Honsyokin(2) & "," & ra.Honsyokin(3) & "," & ra.Honsyokin(4) & "," & ra.Honsyokin(5) & "," & ra.Honsyokin(6) & "," & ra.HonsyokinBefore(0) & "," & ra.HonsyokinBefore(1) & "," & ra.HonsyokinBefore(2) & "," & ra.HonsyokinBefore(3) & "," & ra.HonsyokinBefore(4) & "," & ra.Fukasyokin(0) & "," & ra.Fukasyokin(1) & "," & ra.Fukasyokin(2) & "," & ra.Fukasyokin(3) & "," & ra.Fukasyokin(4) & "," & ra.FukasyokinBefore(0) & "," & ra.FukasyokinBefore(1) & "," & ra.FukasyokinBefore(2) & "," & ra.HassoTime & "," & ra.HassoTimeBefore & "," & ra.TorokuTosu & "," & ra.SyussoTosu & "," & ra.NyusenTosu & "," & ra.TenkoBaba.TenkoCD & "," & ra.TenkoBaba.SibaBabaCD & "," & ra.TenkoBaba.DirtBabaCD & "," & ra.LapTime(0) & "," & ra.LapTime(1) & "," & ra.LapTime(2) & "," & ra.LapTime(3) & "," & ra.LapTime(4) & "," & ra.LapTime(5) & "," & ra.LapTime(6) & "," & ra.LapTime(7) & "," & ra.LapTime(8) & "," & ra.LapTime(9) & "," & ra.LapTime(10) & "," & ra.LapTime(11) & "," & ra.LapTime(12) & "," & ra.LapTime(13) & "," & ra.LapTime(14) & "," & ra.LapTime(15) & "," & ra.LapTime(16) & "," & ra.LapTime(17) & "," & ra.LapTime(18) & "," & ra.LapTime(19) & "," & ra.LapTime(20) & "," & ra.LapTime(21) & "," & ra.LapTime(22) & "," & ra.LapTime(23) & "," & ra.LapTime(24) & "," & ra.SyogaiMileTime & "," & ra.HaronTimeS3 & "," & ra.HaronTimeS4 & "," & ra.HaronTimeL3 & "," & ra.HaronTimeL4 & "," & ra.CornerInfo(0).Corner & "," & ra.CornerInfo(0).Syukaisu & "," & ra.CornerInfo(0).Jyuni & "," & ra.CornerInfo(1).Corner & "," & ra.CornerInfo(1).Syukaisu & "," & ra.CornerInfo(1).Jyuni & "," & ra.CornerInfo(2).Corner & "," & ra.CornerInfo(2).Syukaisu & "," & ra.CornerInfo(2).Jyuni & "," & ra.CornerInfo(3).Corner & "," & ra.CornerInfo(3).Syukaisu & "," & ra.CornerInfo(3).Jyuni & "," & ra.RecordUpKubun & "')"
                                        com.ExecuteNonQuery()
                                    End If
                                    ReDim rec(0)
                                ElseIf Mid(strBuff, 1, 2) = "SE" Then
                                    se.SetData(strBuff)

                                    If se.Bamei.IndexOf("'"c) > -1 Then
                                        se.Bamei = se.Bamei.Replace("'", "''")
                                    End If
                                    If se.ChakuUmaInfo(0).Bamei.IndexOf("'"c) > -1 Then
                                        se.ChakuUmaInfo(0).Bamei = se.ChakuUmaInfo(0).Bamei.Replace("'", "''")
                                    End If
                                    If se.ChakuUmaInfo(1).Bamei.IndexOf("'"c) > -1 Then
                                        se.ChakuUmaInfo(1).Bamei = se.ChakuUmaInfo(1).Bamei.Replace("'", "''")
                                    End If
                                    If se.ChakuUmaInfo(2).Bamei.IndexOf("'"c) > -1 Then
                                        se.ChakuUmaInfo(2).Bamei = se.ChakuUmaInfo(2).Bamei.Replace("'", "''")
                                    End If

                                    If se.head.DataKubun <> "1" Then
                                        com.CommandText = "INSERT INTO UMA_RACEt (Pkey, Mdd, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) 
                                                                                                    VALUES('" & se.id.Year & se.id.MonthDay & se.id.JyoCD & se.id.Kaiji & se.id.Nichiji & se.id.RaceNum & se.Umaban & se.KettoNum & "', '" & se.head.MakeDate.Year & se.head.MakeDate.Month & se.head.MakeDate.Day & "', '" & se.id.Year & "', '" & se.id.MonthDay & "', '" & se.id.JyoCD & "', '" & se.id.Kaiji & "', '" & se.id.Nichiji & "', '" & se.id.RaceNum & "', '" & se.Umaban & "', '" & se.KettoNum & "', '" & se.head.RecordSpec & "," & se.head.DataKubun & "," & se.head.MakeDate.Year & se.head.MakeDate.Month & se.head.MakeDate.Day & "," & se.id.Year & "," & se.id.MonthDay & "," & se.id.JyoCD & "," & se.id.Kaiji & "," & se.id.Nichiji & "," & se.id.RaceNum & "," & se.Wakuban & "," & se.Umaban & "," & se.KettoNum & "," & se.Bamei & "," & se.UmaKigoCD & "," & se.SexCD & "," & se.HinsyuCD & "," & se.KeiroCD & "," & se.Barei & "," & se.TozaiCD & "," & se.ChokyosiCode & "," & se.ChokyosiRyakusyo & "," & se.BanusiCode & "," & se.BanusiName & "," & se.Fukusyoku & "," & se.reserved1 & "," & se.Futan & "," & se.FutanBefore & "," & se.Blinker & "," & se.reserved2 & "," & se.KisyuCode & "," & se.KisyuCodeBefore & "," & se.KisyuRyakusyo & "," & se.KisyuRyakusyoBefore & "," & se.MinaraiCD & "," & se.MinaraiCDBefore & "," & se.BaTaijyu & "," & se.ZogenFugo & "," & se.ZogenSa & "," & se.IJyoCD & "," & se.NyusenJyuni & "," & se.KakuteiJyuni & "," & se.DochakuKubun & "," & se.DochakuTosu & "," & se.Time & "," & se.ChakusaCD & "," & se.ChakusaCDP & "," & se.ChakusaCDPP & "," & se.Jyuni1c & "," & se.Jyuni2c & "," & se.Jyuni3c & "," & se.Jyuni4c & "," & se.Odds & "," & se.Ninki & "," & se.Honsyokin & "," & se.Fukasyokin & "," & se.reserved3 & "," & se.reserved4 & "," & se.HaronTimeL4 & "," & se.HaronTimeL3 & "," & se.ChakuUmaInfo(0).KettoNum & "," & se.ChakuUmaInfo(0).Bamei & "," & se.ChakuUmaInfo(1).KettoNum & "," & se.ChakuUmaInfo(1).Bamei & "," & se.ChakuUmaInfo(2).KettoNum & "," & se.ChakuUmaInfo(2).Bamei & "," & se.TimeDiff & "," & se.RecordUpKubun & "," & se.DMKubun & "," & se.DMTime & "," & se.DMGosaP & "," & se.DMGosaM & "," & se.DMJyuni & "," & se.KyakusituKubun & "')"
                                        com.ExecuteNonQuery()
                                    End If

                                    ReDim rec(0)
                                Else
                                    ReDim rec(0)
                                    i = i + 1
                                    ProgressBar2.Value = i
                                    Call AxJVLink1.JVSkip()
                                End If

                            Case 0
                                'ファイル終了
                                Call PrintOut("JVRead EndOfFile :" & lngRc & vbCrLf)
                                Me.Text = "データ読込み完了" & "(" & i & "/" & ReadCount & ")"
                                Exit Do

                            Case -1
                                'ファイル切り替え
                                Call PrintFilelist(strFileName & vbCrLf)
                                Call PrintOut("JVRead File :" & lngRc & vbCrLf)

                                i = i + 1
                                ProgressBar2.Value = i
                                Me.Text = "データ読込み中．．．(" & i & "/" & ReadCount & ")"

                            Case -3
                                'ダウンロード中
                                '-----------------------------------------------------------------------
                                '   ダウンロードの終了を待ちます
                                '-----------------------------------------------------------------------

                            Case Is < -1
                                'エラー処理
                                Call PrintOut("JVReadエラー:" & lngRc & vbCrLf)
                                Ejvread = "JVReadエラー:" & lngRc
                                Exit Sub
                        End Select
                    Loop
                End Using

                'コミット
                tran.Commit()

                'データベースをクローズ
                sqlite.Close()
                tran.Dispose()
                tran = Nothing
            End Using


            'ガーベージコレクション実行
            GC.Collect()

        Catch ex As Exception
            Ejvread = "JVReading:" & Err.Description
        End Try

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            Dim lngRc As Integer
            '-------------------------------------------------------------------------------
            '   JVStatus   - 全てのダウンロードファイルを読み込んだかを返します
            '
            '   JVOpen の戻り値で -1 が設定された場合にのみ、JVStatus の実行を行って下さい。
            '
            ' 構文      - nRc = object.JVStatus
            '
            ' 戻り値    - 正常時：JVOpen 時に取得した現在のファイルの読込位置
            '           - 異常時：エラーコード
            '-----------------------------------------------------------------------
            lngRc = AxJVLink1.JVStatus()
            If lngRc < 0 Then
                Call PrintOut("JVStatusエラー:" & lngRc & vbCrLf)

                'タイマー処理停止
                Timer1.Enabled = False

                'JVCloseメソッドの実行
                Call JVClosing()

                Exit Sub
            End If


            If lngRc < DownloadCount Then
                Me.Text = "ダウンロード中．．．(" & lngRc & "/" & DownloadCount & ")"
                ProgressBar1.Value = lngRc
            ElseIf lngRc = DownloadCount Then
                Timer1.Enabled = False
                Me.Text = "ダウンロード完了" & "(" & lngRc & "/" & DownloadCount & ")"
                ProgressBar1.Value = lngRc
                Application.DoEvents()
            End If

        Catch ex As Exception
            Ejvread = "Timer1_T:" & Err.Description

        End Try

    End Sub

    Private Sub JVClosing()
        Dim lngRc As Integer
        Try
            '-------------------------------------------------------------------------------
            '   JVClose     - ダウンロードを中止します
            '
            '   ファイルを全て読み込んだ場合であっても、必ず JVClose を実行して下さい。
            '   リソース等の解放が行われます。
            '
            ' 構文      - nRc = object.JVClose
            '
            ' 戻り値    - 0 :       正常終了
            '           - それ以外: エラーコード
            '
            ' 備考      - 複数のオブジェクトが存在する環境で ダウンロード中のオブジェクト
            '             に対し JVClose を実行した場合、エラー(-203)を返します。
            '             JVStatus 関数（リアルタイム系提供サービス）又は Downloading イベント（蓄積系提供サービス）
            '             で、自身がダウンロード中であることを確認後、JVClose を実行して下さい。
            '-------------------------------------------------------------------------------
            lngRc = AxJVLink1.JVClose()
            Cursor = Cursors.Default
            If lngRc <> 0 Then
                Call PrintOut("JVCloseエラー:" & lngRc & vbCrLf)
            Else
                Call PrintOut("JVClose正常終了:" & lngRc & vbCrLf)

            End If
        Catch ex As Exception
            Ejvread = "JVClosing:" & Err.Description
        End Try
    End Sub

    Private Sub Dbr()
        Try
            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "JVData.db")
                sqlite.Open()

                Using com As SQLiteCommand = sqlite.CreateCommand()
                    '                                                                       1           2           3          4           5
                    com.CommandText = "CREATE TABLE IF NOT EXISTS RACE (rYear text, rMonthDay text, rJyoCD text, rKaiji text, rNichiji text, rRaceNum text, RACE text,
                                PRIMARY KEY(rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum))"
                    com.ExecuteNonQuery()
                    com.CommandText = "pragma synchronous=Normal"
                    com.ExecuteNonQuery()
                    com.CommandText = "PRAGMA journal_mode=WAL"
                    com.ExecuteNonQuery()
                    tran = sqlite.BeginTransaction()

                    Using sqliteA = New System.Data.SQLite.SQLiteConnection("Data Source=" & "ktJVData.db")
                        sqliteA.Open()
                        Using comA As SQLiteCommand = sqliteA.CreateCommand()
                            comA.CommandText = "SELECT * FROM RACEt ORDER BY rPkey, rMdd DESC "
                            Using readerA As SQLiteDataReader = comA.ExecuteReader()
                                If readerA.HasRows Then
                                    Dim sKey As String
                                    Dim sData As String

                                    sKey = "abc"
                                    While readerA.Read()
                                        sData = CType(readerA("RACE"), String)
                                        If sData.IndexOf("'"c) > -1 Then
                                            sData = sData.Replace("'", "''")
                                        End If
                                        Dim data() As String
                                        data = sData.Split(","c)
                                        Dim SCob As String
                                        SCob = data(1)
                                        Dim sPKey As String
                                        sPKey = readerA("rPkey")

                                        '前回と今回のキーが違う場合登録処理（前回と同一の場合（昔のデータ）は上書きされるため登録不要）
                                        If sKey <> sPKey Then

                                            If SCob <> "0" Then
                                                com.CommandText = "INSERT INTO RACE (rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) 
                                                                                                    VALUES('" & readerA("rYear") & "', '" & readerA("rMonthDay") & "', '" & readerA("rJyoCD") & "', '" & readerA("rKaiji") & "', '" & readerA("rNichiji") & "', '" & readerA("rRaceNum") & "', '" & sData & "')
                                                                                                    On conflict(rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum)
                                                                                                    do update
                                                                                                    set
                                                                                                    (rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) = ('" & readerA("rYear") & "', '" & readerA("rMonthDay") & "', '" & readerA("rJyoCD") & "', '" & readerA("rKaiji") & "', '" & readerA("rNichiji") & "', '" & readerA("rRaceNum") & "', '" & sData & "')"
                                                com.ExecuteNonQuery()
                                            ElseIf SCob = "0" Then
                                                'つまり取消又は中止だったらデータがあっても削除する
                                                com.CommandText = "DELETE FROM RACE WHERE rYear = '" & readerA("rYear") & "' And rMonthDay = '" & readerA("rMonthDay") & "' And rJyoCD = '" & readerA("rJyoCD") & "' And rKaiji = '" & readerA("rKaiji") & "' And rNichiji = '" & readerA("rNichiji") & "' And rRaceNum = '" & readerA("rRaceNum") & "'"
                                                com.ExecuteNonQuery()
                                            End If
                                        End If
                                        sKey = readerA("rPkey")
                                        sData = Nothing
                                        SCob = Nothing
                                        sPKey = Nothing
                                    End While
                                Else
                                    Call PrintOut("登録すべきレースデータはありませんでした。" & vbCrLf)
                                    Exit Sub
                                End If
                            End Using
                        End Using

                        'コミット
                        tran.Commit()

                        'データベースをクローズ
                        sqlite.Close()
                        tran.Dispose()
                        tran = Nothing

                        Call PrintOut("レースデータ登録完了" & vbCrLf)
                    End Using

                End Using
            End Using

            'ガーベージコレクション実行
            GC.Collect()

        Catch ex As Exception
            Ejvread = "重複処理R:" & Err.Description
            'ガーベージコレクション実行
            GC.Collect()
        End Try

    End Sub


    Private Sub Dbur()
        Try
            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "JVData.db")
                sqlite.Open()

                Using com As SQLiteCommand = sqlite.CreateCommand()
                    '                                                                       1           2            3           4          5         6           7         8           9        10
                    com.CommandText = "CREATE TABLE IF NOT EXISTS UMA_RACE (Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, UMA_RACE text,
                                PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum))"
                    com.ExecuteNonQuery()
                    com.CommandText = "pragma synchronous=Normal"
                    com.ExecuteNonQuery()
                    com.CommandText = "PRAGMA journal_mode=WAL"
                    com.ExecuteNonQuery()
                    tran = sqlite.BeginTransaction()

                    Using sqliteA = New System.Data.SQLite.SQLiteConnection("Data Source=" & "ktJVData.db")
                        sqliteA.Open()
                        Using comA As SQLiteCommand = sqliteA.CreateCommand()
                            comA.CommandText = "SELECT * FROM UMA_RACEt ORDER BY Pkey, Mdd DESC "
                            Using readerA As SQLiteDataReader = comA.ExecuteReader()

                                If readerA.HasRows Then
                                    Dim sKey As String
                                    Dim sData As String

                                    sKey = "abc"
                                    While readerA.Read()
                                        sData = CType(readerA("UMA_RACE"), String)
                                        If sData.IndexOf("'"c) > -1 Then
                                            sData = sData.Replace("'", "''")
                                        End If
                                        Dim data() As String
                                        data = sData.Split(","c)
                                        Dim SCob As String
                                        SCob = data(1)
                                        Dim sPKey As String
                                        sPKey = readerA("Pkey")

                                        If sKey <> sPKey Then
                                            If SCob <> "0" Then
                                                com.CommandText = "INSERT INTO UMA_RACE (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) 
                                                                                                    VALUES('" & readerA("Year") & "', '" & readerA("MonthDay") & "', '" & readerA("JyoCD") & "', '" & readerA("Kaiji") & "', '" & readerA("Nichiji") & "', '" & readerA("RaceNum") & "', '" & readerA("Umaban") & "', '" & readerA("KettoNum") & "', '" & sData & "')
                                                                                                    On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum)
                                                                                                    do update
                                                                                                    set
                                                                                                    (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) = ('" & readerA("Year") & "', '" & readerA("MonthDay") & "', '" & readerA("JyoCD") & "', '" & readerA("Kaiji") & "', '" & readerA("Nichiji") & "', '" & readerA("RaceNum") & "', '" & readerA("Umaban") & "', '" & readerA("KettoNum") & "', '" & sData & "')"
                                                com.ExecuteNonQuery()
                                            ElseIf SCob = "0" Then
                                                'つまり取消又は中止だったらデータがあっても削除する
                                                com.CommandText = "DELETE FROM UMA_RACE WHERE Year = '" & readerA("Year") & "' And MonthDay = '" & readerA("MonthDay") & "' And JyoCD = '" & readerA("JyoCD") & "' And Kaiji = '" & readerA("Kaiji") & "' And Nichiji = '" & readerA("Nichiji") & "' And RaceNum = '" & readerA("RaceNum") & "' And Umaban = '" & readerA("Umaban") & "' And KettoNum = '" & readerA("KettoNum") & "'"
                                                com.ExecuteNonQuery()
                                            End If
                                        End If
                                        sKey = readerA("Pkey")
                                        sData = Nothing
                                        SCob = Nothing
                                        sPKey = Nothing
                                    End While
                                Else
                                    Call PrintOut("登録すべき馬データはありませんでした。" & vbCrLf)
                                    Exit Sub
                                End If
                            End Using
                        End Using

                        'コミット
                        tran.Commit()

                        'データベースをクローズ
                        sqlite.Close()
                        tran.Dispose()
                        tran = Nothing

                        Call PrintOut("馬データ登録完了" & vbCrLf)
                    End Using
                End Using
            End Using

            'ガーベージコレクション実行
            GC.Collect()

        Catch ex As Exception
            Ejvread = "重複処理U:" & Err.Description
            'ガーベージコレクション実行
            GC.Collect()
        End Try

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim xmlFileName As String = Application.StartupPath & "\" & "lftime.xml"
        If Not System.IO.File.Exists(xmlFileName) Then
            Call PrintOut("セットアップをしてください" & vbCrLf)
            MessageBox.Show("セットアップをしてください", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            GC.Collect()
            Exit Sub
        End If
        Try
            Cursor = Cursors.AppStarting
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button6.Enabled = False
            Button7.Enabled = False
            Button8.Enabled = False
            mnuConfSU.Enabled = False
            If System.IO.File.Exists(Application.StartupPath & "\" & "JVData.db") Then

                'データベースをオープン
                Using sqlite2 = New System.Data.SQLite.SQLiteConnection("Data Source=" & "JVData.db")
                    sqlite2.Open()

                    Using com As SQLiteCommand = sqlite2.CreateCommand()
                        com.CommandText = "VACUUM"
                        com.ExecuteNonQuery()
                        sqlite2.Close()
                    End Using
                End Using
                Cursor = Cursors.Default
                MessageBox.Show("完了", "VACUUM", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Else
                Cursor = Cursors.Default
                MessageBox.Show("JVData.dbがありません" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            mnuConfSU.Enabled = True
            GC.Collect()
        Catch ex As Exception
            Call PrintOut("VACUUM" & Err.Description & vbCrLf)
            Cursor = Cursors.Default
            MessageBox.Show("VACUUM:" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            mnuConfSU.Enabled = True
            GC.Collect()
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            Dim objSelect As New Form3

            'フォームを表示する
            objSelect.ShowDialog(Me)
            objSelect.Dispose()
        Catch ex As Exception
            Call PrintOut("レース選択" & Err.Description & vbCrLf)
            MessageBox.Show("レース選択" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Cursor = Cursors.AppStarting
        RichTextBox1.Clear()

        Button1.Enabled = False
        Button2.Enabled = False
        Button3.Enabled = False
        Button4.Enabled = False
        Button5.Enabled = False
        Button6.Enabled = False
        Button7.Enabled = False
        Button8.Enabled = False
        mnuConfSU.Enabled = False
        Dim strlftime As String
        Dim xmlFileName As String = Application.StartupPath & "\" & "lftime.xml"

        'lftime.xmlがある場合
        If System.IO.File.Exists(xmlFileName) Then
            Dim xmlDoc As New XmlDocument
            Try
                xmlDoc.Load(xmlFileName)
            Catch ex As Exception
                Call PrintOut("xmlファイルの読み込み失敗" & vbCrLf)
                Cursor = Cursors.Default
                MessageBox.Show("xmlファイルの読み込み失敗", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                GC.Collect()
                Exit Sub
            End Try

            'XmlDocumentから1つのノードだけ取得する
            Dim node As XmlNode = xmlDoc.SelectSingleNode("//lftime")

            If node Is Nothing Then
                strlftime = "er"
            Else
                strlftime = node.InnerText
            End If
            Call PrintOut("LastFileTime:" & strlftime & vbCrLf)
        Else
            Call PrintOut("セットアップをしてください" & vbCrLf)
            Cursor = Cursors.Default
            MessageBox.Show("セットアップをしてください", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            mnuConfSU.Enabled = True
            GC.Collect()
            Exit Sub
        End If

        'データベースをオープン
        Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "JVData.db")
            sqlite.Open()


            Using com As SQLiteCommand = sqlite.CreateCommand()
                com.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE TYPE='table' AND name='RACE'"
                If Convert.ToInt32(com.ExecuteScalar) > 0 Then
                    com.CommandText = "SELECT COUNT(*) FROM RACE"
                    Call PrintOut("RACE:          " & Convert.ToInt32(com.ExecuteScalar) & vbCrLf)
                End If
            End Using

            Using com2 As SQLiteCommand = sqlite.CreateCommand()
                com2.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE TYPE='table' AND name='UMA_RACE'"
                If Convert.ToInt32(com2.ExecuteScalar) > 0 Then
                    com2.CommandText = "SELECT COUNT(*) FROM UMA_RACE"
                    Call PrintOut("UMA_RACE: " & Convert.ToInt32(com2.ExecuteScalar) & vbCrLf)
                End If
            End Using

            sqlite.Close()
        End Using
        Cursor = Cursors.Default
        MessageBox.Show("完了", "登録データ数", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
        Button4.Enabled = True
        Button5.Enabled = True
        Button6.Enabled = True
        Button7.Enabled = True
        Button8.Enabled = True
        mnuConfSU.Enabled = True
        GC.Collect()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Ejvread = ""
        RichTextBox1.Clear()

        Button1.Enabled = False
        Button2.Enabled = False
        Button3.Enabled = False
        Button4.Enabled = False
        Button5.Enabled = False
        Button6.Enabled = False
        Button7.Enabled = False
        Button8.Enabled = False
        mnuConfSU.Enabled = False
        System.IO.File.Delete(Application.StartupPath & "\" & "ToJVData.db")
        System.IO.File.Delete(Application.StartupPath & "\" & "tlftime.xml")

        Dim xmlFileName As String = Application.StartupPath & "\" & "lftime.xml"
        If Not System.IO.File.Exists(xmlFileName) Then
            Call PrintOut("セットアップをしてください" & vbCrLf)
            Cursor = Cursors.Default
            MessageBox.Show("セットアップをしてください", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            mnuConfSU.Enabled = True
            GC.Collect()
            Exit Sub
        End If

        'JVOpen後の処理
        Call ToJVReading2()
        If Not (Ejvread = "") Then
            Call PrintOut("特別登録データ:" & Ejvread)
            Cursor = Cursors.Default
            MessageBox.Show("特別登録データ:" & Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Ejvread = ""
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            mnuConfSU.Enabled = True
            Exit Sub
        End If
        Cursor = Cursors.Default
        MessageBox.Show("完了", "特別登録データ", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
        Button4.Enabled = True
        Button5.Enabled = True
        Button6.Enabled = True
        Button7.Enabled = True
        Button8.Enabled = True
        mnuConfSU.Enabled = True
        GC.Collect()
    End Sub

    Public Sub ToJVReading2()
        Try
            Dim strlftime As String

            Dim xmlFileName As String = Application.StartupPath & "\" & "tlftime.xml"

            Dim strDataSpec As String       'データ種別
            Dim iOption As Integer          '取得区分

            'tlftime.xmlがある場合
            If System.IO.File.Exists(xmlFileName) Then
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.Load(xmlFileName)
                Catch ex As Exception
                    Call PrintOut("xmlファイルの読み込み失敗")
                    Ejvread = "xmlファイルの読み込み失敗"
                    Exit Sub
                End Try

                'XmlDocumentから1つのノードだけ取得する
                Dim node As XmlNode = xmlDoc.SelectSingleNode("//tlftime")

                If node Is Nothing Then
                    strlftime = "er"
                Else
                    strlftime = node.InnerText
                End If
            Else
                strlftime = "00000000000000"
            End If

            Timer1.Enabled = False
            strDataSpec = "TOKU"

            iOption = 2

            Cursor = Cursors.AppStarting

            Dim lngRc As Integer
            lngRc = AxJVLink1.JVOpen(strDataSpec, strlftime, iOption, ReadCount, DownloadCount, LastFileTimeStamp)

            If lngRc = -1 Then
                Call PrintOut("データは最新です。:" + lngRc.ToString + vbCrLf)

                'JVCloseメソッド呼び出し
                Call JVClosing()
                Exit Sub

            ElseIf lngRc <> 0 Then
                Ejvread = "JVReading2:JVOpenエラー:" + lngRc.ToString + vbCrLf
                Call PrintOut("JVOpenエラー:" + lngRc.ToString + vbCrLf)

                'JVCloseメソッド呼び出し
                Call JVClosing()
                Exit Sub
            Else
                If DownloadCount = 0 Then
                    'ダウンロードするデータがない場合
                    Me.Text = "ダウンロード完了"
                Else
                    Me.Text = "ダウンロード中・・・"
                    'タイマー処理開始
                    Timer1.Enabled = True
                End If

                'タイマー処理完了後の捕捉処理
                If Not (Ejvread = "") Then
                    Ejvread = "ToJVReading2:Timer1:" + Ejvread
                    Exit Sub
                End If

                Timer1.Enabled = False
                'JVOpen後の処理
                Call ToJVReadingk()
                If Not (Ejvread = "") Then
                    Ejvread = "ToJVReading2:ToJVReading:" + Ejvread
                    Call JVClosing()
                    Exit Sub
                End If

                'JVCloseメソッド呼び出し
                Call JVClosing()
                If Not (Ejvread = "") Then
                    Ejvread = "ToJVReading2:JVClosing:" + Ejvread
                    Exit Sub
                End If

                Call TORACE()
                If Not (Ejvread = "") Then
                    Ejvread = "ToJVReading2:TORACE:" + Ejvread
                    Exit Sub
                End If


                System.IO.File.Delete(Application.StartupPath & "\" & "kToJVData.db")

                ' xmlファイルに書く
                Using sw = New System.IO.StreamWriter(Application.StartupPath & "\" & "tlftime.xml", False, System.Text.Encoding.GetEncoding("utf-8"))
                    Try
                        sw.WriteLine("<?xml version=""1.0"" encoding=""utf-8"" ?>")
                        sw.WriteLine("<tlftime>" & LastFileTimeStamp & "</tlftime>")
                    Catch ex As Exception
                        Ejvread = "タイムスタンプ:" & Err.Description
                        Cursor = Cursors.Default
                        Exit Sub
                    End Try
                End Using

            End If

        Catch ex As Exception
            PrintOut("JVReading2:" & Err.Description & vbCrLf)
            Ejvread = "ToJVReading2:" & Err.Description
        End Try
    End Sub

    Public Sub ToJVReadingk()
        Try
            System.IO.File.Delete(Application.StartupPath & "\" & "kToJVData.db")

            Dim strBuff As String           'JVRead用バッファ
            Dim lngBuffSize As Integer      'JVRead用バッファサイズ
            Dim strFileName As String
            Dim lngRc As Integer            '返り値

            Dim rec(0) As Byte
            Dim toku As JVLink_Stluct.JV_TK_TOKUUMA
            Dim i As Integer
            i = 0
            Me.Text = "データ読込み中．．．(0/" & ReadCount & ")"

            lngBuffSize = 110000
            strBuff = New String(Chr(0), lngBuffSize)
            strFileName = String.Empty

            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "kToJVData.db")
                sqlite.Open()

                Using com As SQLiteCommand = sqlite.CreateCommand()
                    com.CommandText = "pragma synchronous=Normal"
                    com.ExecuteNonQuery()
                    com.CommandText = "PRAGMA journal_mode=WAL"
                    com.ExecuteNonQuery()

                    '                                                                           1           2           3            4           5         6            7           8           9          10         11
                    com.CommandText = "CREATE TABLE IF NOT EXISTS Toku (tPkey text, tuPkey text, tMdd text, tYear text, tMonthDay text, tJyoCD text, tKaiji text, tNichiji text, tRaceNum text,  KettoNum text, RACE text)"
                    com.ExecuteNonQuery()

                    'トランザクション開始
                    tran = sqlite.BeginTransaction()

                    'JVReadで1行ずつ読込む
                    Do
                        Application.DoEvents()
                        '-------------------------------------------------------------------------------
                        '   JVRead      - ファイルから 1 レコードずつデータを読込む
                        '
                        ' 構文      - nRc = object.JVRead( bstrBuff, nBuffSize, bstrFileName)
                        '
                        ' 引数
                        ' bstrBuff(String)    - [in/out] バッファ
                        ' nBuffSize(Long)     - [in] バッファサイズ（バイト数）
                        ' bstrFileName(String)- [out] ダウンロードファイル名
                        '
                        ' 戻り値
                        '   -3          : ダウンロード中
                        '   -1          : ファイルの区切り
                        '   0           ：全ファイル読込み終了
                        ' >0           : 正常終了(読込んだバイト数)
                        '   それ以外    : エラーコード
                        '
                        ' 備考
                        '   ダウンロード中の場合は 0.5 秒程度のウェイトを置いてから、再呼出しを行って下さい。
                        '   また、JVDTLab.ocx のコントロールイベント Downloading プロパティを FALSE にする事で、
                        '   コントロールイベント Downloading は発生しないようになっています。
                        '-------------------------------------------------------------------------------
                        'JVReadが正常終了するまで繰り返し呼び出してデータを取得する
                        'ファイル情報が返るのでデータベースに登録する
                        'ファイル情報を全て読み終えて正常終了（0）が返った場合はループを抜ける

                        lngRc = AxJVLink1.JVGets(rec, lngBuffSize, strFileName)

                        Select Case lngRc
                            Case Is > 0
                                'Shift-JISに変換
                                strBuff = System.Text.Encoding.GetEncoding(932).GetString(rec)

                                If Mid(strBuff, 1, 2) = "TK" Then
                                    toku.SetData(strBuff)

                                    If toku.RaceInfo.Hondai.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.Hondai = toku.RaceInfo.Hondai.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.HondaiEng.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.HondaiEng = toku.RaceInfo.HondaiEng.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.Ryakusyo10.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.Ryakusyo10 = toku.RaceInfo.Ryakusyo10.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.Ryakusyo6.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.Ryakusyo6 = toku.RaceInfo.Ryakusyo6.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.Ryakusyo3.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.Ryakusyo3 = toku.RaceInfo.Ryakusyo3.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.Fukudai.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.Fukudai = toku.RaceInfo.Fukudai.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.Kakko.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.Kakko = toku.RaceInfo.Kakko.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.FukudaiEng.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.FukudaiEng = toku.RaceInfo.FukudaiEng.Replace("'", "''")
                                    End If
                                    If toku.RaceInfo.KakkoEng.IndexOf("'"c) > -1 Then
                                        toku.RaceInfo.KakkoEng = toku.RaceInfo.KakkoEng.Replace("'", "''")
                                    End If

                                    Dim stoku As String
                                    Dim itoku As Integer
                                    stoku = toku.TorokuTosu            '登録頭数
                                    If Integer.TryParse(stoku, itoku) Then
                                        '変換成功
                                        itoku = Integer.Parse(stoku)
                                    Else
                                        Ejvread = "TorokuTosuの数値変換エラー"
                                        Exit Sub
                                    End If
                                    For j As Integer = 0 To itoku - 1

                                        com.CommandText = "INSERT INTO Toku (tPkey, tuPkey, tMdd, tYear, tMonthDay, tJyoCD, tKaiji, tNichiji, tRaceNum,  KettoNum, RACE) 
                                                                                                    VALUES('" & toku.id.Year & toku.id.MonthDay & toku.id.JyoCD & toku.id.Kaiji & toku.id.Nichiji & toku.id.RaceNum & "', '" & toku.id.Year & toku.id.MonthDay & toku.id.JyoCD & toku.id.Kaiji & toku.id.Nichiji & toku.id.RaceNum & toku.TokuUmaInfo(j).KettoNum & "', '" & toku.head.MakeDate.Year & toku.head.MakeDate.Month & toku.head.MakeDate.Day & "', '" & toku.id.Year & "', '" & toku.id.MonthDay & "', '" & toku.id.JyoCD & "', '" & toku.id.Kaiji & "', '" & toku.id.Nichiji & "', '" & toku.id.RaceNum & "', '" & toku.TokuUmaInfo(j).KettoNum & "', '" & toku.head.RecordSpec & "," & toku.head.DataKubun & "," & toku.head.MakeDate.Year & toku.head.MakeDate.Month & toku.head.MakeDate.Day & "," & toku.id.Year & "," & toku.id.MonthDay & "," & toku.id.JyoCD & "," & toku.id.Kaiji & "," & toku.id.Nichiji & "," & toku.id.RaceNum & "," & toku.RaceInfo.YoubiCD & "," & toku.RaceInfo.TokuNum & "," & toku.RaceInfo.Hondai & "," & toku.RaceInfo.Fukudai & "," & toku.RaceInfo.Kakko & "," & toku.RaceInfo.HondaiEng & "," & toku.RaceInfo.FukudaiEng & "," & toku.RaceInfo.KakkoEng & "," & toku.RaceInfo.Ryakusyo10 & "," & toku.RaceInfo.Ryakusyo6 & "," & toku.RaceInfo.Ryakusyo3 & "," & toku.RaceInfo.Kubun & "," & toku.RaceInfo.Nkai & "," & toku.GradeCD & "," & toku.JyokenInfo.SyubetuCD & "," & toku.JyokenInfo.KigoCD & "," & toku.JyokenInfo.JyuryoCD & "," & toku.JyokenInfo.JyokenCD(0) & "," & toku.JyokenInfo.JyokenCD(1) & "," & toku.JyokenInfo.JyokenCD(2) & "," & toku.JyokenInfo.JyokenCD(3) & "," & toku.JyokenInfo.JyokenCD(4) & "," & toku.Kyori & "," & toku.TrackCD & "," & toku.CourseKubunCD & "," & toku.HandiDate.Year & "," & toku.HandiDate.Month & "," & toku.HandiDate.Day & "," & toku.TorokuTosu & "," & toku.TokuUmaInfo(j).Num & "," & toku.TokuUmaInfo(j).KettoNum & "," & toku.TokuUmaInfo(j).Bamei & "," & toku.TokuUmaInfo(j).UmaKigoCD & "," & toku.TokuUmaInfo(j).SexCD & "," & toku.TokuUmaInfo(j).TozaiCD & "," & toku.TokuUmaInfo(j).ChokyosiCode & "," & toku.TokuUmaInfo(j).ChokyosiRyakusyo & "," & toku.TokuUmaInfo(j).Futan & "," & toku.TokuUmaInfo(j).Koryu & "')"
                                        com.ExecuteNonQuery()
                                    Next
                                Else
                                    ReDim rec(0)
                                    i = i + 1
                                    Call AxJVLink1.JVSkip()
                                End If

                                ReDim rec(0)

                            Case 0
                                'ファイル終了
                                Me.Text = "データ読込み完了" & "(" & i.ToString() & "/" & ReadCount.ToString() & ")"
                                Exit Do

                            Case -1
                                'ファイル切り替え
                                i = i + 1

                            Case -3
                                'ダウンロード中
                                '-----------------------------------------------------------------------
                                '   ダウンロードの終了を待ちます
                                '-----------------------------------------------------------------------

                            Case Is < -1
                                'エラー処理
                                Ejvread = "ToJVReadエラー:" + lngRc.ToString
                                Exit Sub
                        End Select
                    Loop

                    'コミット
                    tran.Commit()

                    'データベースをクローズ
                    sqlite.Close()
                    tran.Dispose()
                    tran = Nothing
                End Using
            End Using

            'ガーベージコレクション実行
            GC.Collect()
        Catch ex As Exception
            Ejvread = "ToJVReadingk:" & Err.Description
        End Try
    End Sub


    Public Sub TORACE()
        Try
            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqliteA = New System.Data.SQLite.SQLiteConnection("Data Source=" & "ToJVData.db")
                sqliteA.Open()
                Using comA As SQLiteCommand = sqliteA.CreateCommand()
                    '                                                                       1      2         3            4           5           6           7         8           9           10        11
                    comA.CommandText = "CREATE TABLE IF NOT EXISTS Toku (tPkey text, tuPkey text, tMdd text, tYear text, tMonthDay text, tJyoCD text, tKaiji text, tNichiji text, tRaceNum text, KettoNum text, RACE text,
                                PRIMARY KEY(tYear, tMonthDay, tJyoCD, tKaiji, tNichiji, tRaceNum, KettoNum))"
                    comA.ExecuteNonQuery()
                    comA.CommandText = "pragma synchronous=Normal"
                    comA.ExecuteNonQuery()
                    comA.CommandText = "PRAGMA journal_mode=WAL"
                    comA.ExecuteNonQuery()

                    'トランザクション開始
                    tran = sqliteA.BeginTransaction()

                    Using sqliteB = New System.Data.SQLite.SQLiteConnection("Data Source=" & "kToJVData.db")
                        sqliteB.Open()

                        Using comB As SQLiteCommand = sqliteB.CreateCommand()
                            comB.CommandText = "SELECT * FROM Toku ORDER BY tuPkey, tMdd DESC"

                            Using readerB As SQLiteDataReader = comB.ExecuteReader()

                                If readerB.HasRows Then
                                    Dim sKey As String
                                    Dim sData As String

                                    sKey = "abc"
                                    While readerB.Read()
                                        sData = CType(readerB("RACE"), String)
                                        If sData.IndexOf("'"c) > -1 Then
                                            sData = sData.Replace("'", "''")
                                        End If
                                        Dim data() As String
                                        data = sData.Split(","c)
                                        Dim SCob As String
                                        SCob = data(1)
                                        Dim sPKey As String
                                        sPKey = readerB("tuPkey")

                                        If sKey <> sPKey Then
                                            If SCob <> "0" Then
                                                comA.CommandText = "INSERT INTO Toku (tPkey, tuPkey, tMdd, tYear, tMonthDay, tJyoCD, tKaiji, tNichiji, tRaceNum, KettoNum, RACE) 
                                                                                                    VALUES('" & readerB("tPkey") & "', '" & readerB("tuPkey") & "', '" & readerB("tMdd") & "', '" & readerB("tYear") & "', '" & readerB("tMonthDay") & "', '" & readerB("tJyoCD") & "', '" & readerB("tKaiji") & "', '" & readerB("tNichiji") & "', '" & readerB("tRaceNum") & "', '" & readerB("KettoNum") & "', '" & sData & "')
                                                                                                    On conflict(tYear, tMonthDay, tJyoCD, tKaiji, tNichiji, tRaceNum, KettoNum)
                                                                                                    do update
                                                                                                    set
                                                                                                    (tPkey, tuPkey, tMdd, tYear, tMonthDay, tJyoCD, tKaiji, tNichiji, tRaceNum, KettoNum, RACE) = ('" & readerB("tPkey") & "', '" & readerB("tuPkey") & "', '" & readerB("tMdd") & "', '" & readerB("tYear") & "', '" & readerB("tMonthDay") & "', '" & readerB("tJyoCD") & "', '" & readerB("tKaiji") & "', '" & readerB("tNichiji") & "', '" & readerB("tRaceNum") & "', '" & readerB("KettoNum") & "', '" & sData & "')"
                                                comA.ExecuteNonQuery()

                                            ElseIf SCob = "0" Then
                                                'つまり取消又は中止だったらデータがあっても削除する
                                                comA.CommandText = "DELETE FROM Toku WHERE tYear = '" & readerB("tYear") & "' And tMonthDay = '" & readerB("tMonthDay") & "' And tJyoCD = '" & readerB("tJyoCD") & "' And tKaiji = '" & readerB("tKaiji") & "' And tNichiji = '" & readerB("tNichiji") & "' And tRaceNum = '" & readerB("tRaceNum") & "'"
                                                comA.ExecuteNonQuery()
                                            End If

                                        End If
                                        sKey = readerB("tuPkey")
                                        sData = Nothing
                                        SCob = Nothing
                                        sPKey = Nothing
                                    End While
                                Else
                                    Call PrintOut("登録すべきデータはありませんでした。" & vbCrLf)
                                    Exit Sub
                                End If
                            End Using
                        End Using

                        'コミット
                        tran.Commit()

                        'データベースをクローズ
                        sqliteA.Close()
                        tran.Dispose()
                        tran = Nothing

                        Call PrintOut("データ登録完了" & vbCrLf)
                    End Using

                End Using
            End Using

            'ガーベージコレクション実行
            GC.Collect()

        Catch ex As Exception
            Ejvread = "TO処理:" & Err.Description
            'ガーベージコレクション実行
            GC.Collect()
        End Try
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        System.IO.File.Delete(Application.StartupPath & "\" & "ToJVData.db")
        System.IO.File.Delete(Application.StartupPath & "\" & "tlftime.xml")
        Call PrintOut("特別登録データ削除完了" & vbCrLf)
        MessageBox.Show("削除完了", "特別登録データ", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Try
            syMe = ""
            Ejvread = ""
            RichTextBox1.Clear()

            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button6.Enabled = False
            Button7.Enabled = False
            Button8.Enabled = False
            mnuConfSU.Enabled = False

            System.IO.File.Delete(Application.StartupPath & "\" & "sJVData.db")
            System.IO.File.Delete(Application.StartupPath & "\" & "ksJVData.db")

            Timer1.Enabled = False
            ProgressBar1.Value = 0
            ProgressBar2.Value = 0
            Dim strDataSpec As String       'データ種別
            Dim strFromTime As String       'レースデータの取得開始年月日時分秒“YYYYMMDDHHMMSS"
            Dim iOption As Integer          '取得区分

            strDataSpec = "RACE"
            strFromTime = "00000000000000"
            iOption = 2

            Cursor = Cursors.AppStarting

            Dim lngRc As Integer
            lngRc = AxJVLink1.JVOpen(strDataSpec, strFromTime, iOption, ReadCount, DownloadCount, LastFileTimeStamp)

            If lngRc = -1 Then
                Call PrintOut("データは最新です。:" & lngRc & vbCrLf)

                'JVCloseメソッド呼び出し
                Call JVClosing()
                Cursor = Cursors.Default
                MessageBox.Show("データは最新です。", "JVOpen", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                Exit Sub
            ElseIf lngRc <> 0 Then
                Call PrintOut("JVOpenエラー:" & lngRc & vbCrLf)

                'JVCloseメソッド呼び出し
                Call JVClosing()
                Cursor = Cursors.Default
                MessageBox.Show("JVOpenエラー:" & lngRc & vbCrLf, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Button1.Enabled = True
                Button2.Enabled = True
                Button3.Enabled = True
                Button4.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button8.Enabled = True
                mnuConfSU.Enabled = True
                Exit Sub
            Else
                Call PrintOut("JVOpen正常終了:" & lngRc & vbCrLf)
                Call PrintOut("ReadCount:" & ReadCount & " , " & "DownloadCount:" & DownloadCount & vbCrLf)

                MessageBox.Show("戻り値：" & lngRc & vbCrLf & "読み取りファイル数：" & ReadCount & vbCrLf & "ダウンロードファイル数：" & DownloadCount & vbCrLf & "タイムスタンプ：" & LastFileTimeStamp, "JVOpen正常終了", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                If DownloadCount = 0 Then
                    'ダウンロードするデータがない場合
                    ProgressBar1.Maximum = 100
                    ProgressBar1.Value = ProgressBar1.Maximum
                    Me.Text = "ダウンロード完了"
                    Application.DoEvents()
                Else
                    Me.Text = "ダウンロード中・・・"
                    ProgressBar1.Maximum = DownloadCount
                    'タイマー処理開始
                    Timer1.Enabled = True
                End If

                'タイマー処理完了後の捕捉処理
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                Timer1.Enabled = False
                'JVOpen後の処理
                Call SJVReading()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Call JVClosing()
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                'JVCloseメソッド呼び出し
                Call JVClosing()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True

                    Button4.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                Call DbrS()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                Call DburS()
                If Not (Ejvread = "") Then
                    Call PrintOut(Ejvread & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(Ejvread, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Ejvread = ""
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If

                If Not (syMe = "") Then
                    System.IO.File.Delete(Application.StartupPath & "\" & "sJVData.db")
                    System.IO.File.Delete(Application.StartupPath & "\" & "ksJVData.db")
                    Call PrintOut("データ取込完了" & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show(syMe, "完了", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button4.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                Else
                    System.IO.File.Delete(Application.StartupPath & "\" & "ksJVData.db")

                    Call PrintOut("データ取込完了" & vbCrLf)
                    Cursor = Cursors.Default
                    MessageBox.Show("データ取込完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Button3.Enabled = True
                    Button5.Enabled = True
                    Button6.Enabled = True
                    Button7.Enabled = True
                    Button8.Enabled = True

                    Button4.Enabled = True
                    mnuConfSU.Enabled = True
                    GC.Collect()
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            Call PrintOut("Button1_C:" & Err.Description & vbCrLf)
            Cursor = Cursors.Default
            MessageBox.Show("Button1_C:" & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            mnuConfSU.Enabled = True
            GC.Collect()
        End Try
    End Sub

    Public Sub SJVReading()
        Try
            Dim strBuff As String           'JVRead用バッファ
            Dim lngBuffSize As Integer      'JVRead用バッファサイズ
            Dim strFileName As String
            Dim lngRc As Integer            '返り値

            Dim rec(0) As Byte

            ProgressBar2.Maximum = ReadCount
            Dim i As Integer
            i = 0

            ProgressBar2.Value = 0
            Me.Text = "データ読込み中．．．(0/" & ReadCount & ")"

            lngBuffSize = 110000
            strBuff = New String(Chr(0), lngBuffSize)
            strFileName = String.Empty

            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "ksJVData.db")
                sqlite.Open()

                Using com As SQLiteCommand = sqlite.CreateCommand()
                    com.CommandText = "pragma synchronous=Normal"
                    com.ExecuteNonQuery()
                    com.CommandText = "PRAGMA journal_mode=WAL"
                    com.ExecuteNonQuery()
                    '                                                                           1           2           3          4           5
                    com.CommandText = "CREATE TABLE IF NOT EXISTS RACEks (rPkey text, rMdd text, rYear text, rMonthDay text, rJyoCD text, rKaiji text, rNichiji text, rRaceNum text, RACE text)"
                    com.ExecuteNonQuery()

                    '                                                                             1           2            3           4          5         6           7         8           9        10
                    com.CommandText = "CREATE TABLE IF NOT EXISTS UMA_RACEks (Pkey text, Mdd text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, UMA_RACE text)"
                    com.ExecuteNonQuery()

                    'RA・SE・TK
                    Dim ra As JVLink_Stluct.JV_RA_RACE
                    Dim se As JVLink_Stluct.JV_SE_RACE_UMA

                    'トランザクション開始
                    tran = sqlite.BeginTransaction()

                    'JVReadで1行ずつ読込む
                    Do
                        Application.DoEvents()
                        '-------------------------------------------------------------------------------
                        '   JVRead      - ファイルから 1 レコードずつデータを読込む
                        '
                        ' 構文      - nRc = object.JVRead( bstrBuff, nBuffSize, bstrFileName)
                        '
                        ' 引数
                        ' bstrBuff(String)    - [in/out] バッファ
                        ' nBuffSize(Long)     - [in] バッファサイズ（バイト数）
                        ' bstrFileName(String)- [out] ダウンロードファイル名
                        '
                        ' 戻り値
                        '   -3          : ダウンロード中
                        '   -1          : ファイルの区切り
                        '   0           ：全ファイル読込み終了
                        ' >0           : 正常終了(読込んだバイト数)
                        '   それ以外    : エラーコード
                        '
                        ' 備考
                        '   ダウンロード中の場合は 0.5 秒程度のウェイトを置いてから、再呼出しを行って下さい。
                        '   また、JVDTLab.ocx のコントロールイベント Downloading プロパティを FALSE にする事で、
                        '   コントロールイベント Downloading は発生しないようになっています。
                        '-------------------------------------------------------------------------------
                        'JVReadが正常終了するまで繰り返し呼び出してデータを取得する
                        'ファイル情報が返るのでデータベースに登録する
                        'ファイル情報を全て読み終えて正常終了（0）が返った場合はループを抜ける

                        lngRc = AxJVLink1.JVGets(rec, lngBuffSize, strFileName)

                        Select Case lngRc
                            Case Is > 0
                                'Shift-JISに変換
                                strBuff = System.Text.Encoding.GetEncoding(932).GetString(rec)

                                If Mid(strBuff, 1, 2) = "RA" Then
                                    ra.SetData(strBuff)
                                    If ra.head.DataKubun = "1" Then

                                        If ra.RaceInfo.Hondai.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.Hondai = ra.RaceInfo.Hondai.Replace("'", "''")
                                        End If
                                        If ra.RaceInfo.HondaiEng.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.HondaiEng = ra.RaceInfo.HondaiEng.Replace("'", "''")
                                        End If
                                        If ra.RaceInfo.Ryakusyo10.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.Ryakusyo10 = ra.RaceInfo.Ryakusyo10.Replace("'", "''")
                                        End If
                                        If ra.RaceInfo.Ryakusyo6.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.Ryakusyo6 = ra.RaceInfo.Ryakusyo6.Replace("'", "''")
                                        End If
                                        If ra.RaceInfo.Ryakusyo3.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.Ryakusyo3 = ra.RaceInfo.Ryakusyo3.Replace("'", "''")
                                        End If
                                        If ra.JyokenName.IndexOf("'"c) > -1 Then
                                            ra.JyokenName = ra.JyokenName.Replace("'", "''")
                                        End If

                                        If ra.RaceInfo.Fukudai.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.Fukudai = ra.RaceInfo.Fukudai.Replace("'", "''")
                                        End If
                                        If ra.RaceInfo.Kakko.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.Kakko = ra.RaceInfo.Kakko.Replace("'", "''")
                                        End If
                                        If ra.RaceInfo.FukudaiEng.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.FukudaiEng = ra.RaceInfo.FukudaiEng.Replace("'", "''")
                                        End If
                                        If ra.RaceInfo.KakkoEng.IndexOf("'"c) > -1 Then
                                            ra.RaceInfo.KakkoEng = ra.RaceInfo.KakkoEng.Replace("'", "''")
                                        End If

                                        If ra.head.DataKubun = "1" Then
                                            com.CommandText = "INSERT INTO RACEks (rPkey, rMdd, rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) 
                                                                                                    VALUES('" & ra.id.Year & ra.id.MonthDay & ra.id.JyoCD & ra.id.Kaiji & ra.id.Nichiji & ra.id.RaceNum & "', '" & ra.head.MakeDate.Year & ra.head.MakeDate.Month & ra.head.MakeDate.Day & "', '" & ra.id.Year & "', '" & ra.id.MonthDay & "', '" & ra.id.JyoCD & "', '" & ra.id.Kaiji & "', '" & ra.id.Nichiji & "', '" & ra.id.RaceNum & "', '" & ra.head.RecordSpec & "," & ra.head.DataKubun & "," & ra.head.MakeDate.Year & ra.head.MakeDate.Month & ra.head.MakeDate.Day & "," & ra.id.Year & "," & ra.id.MonthDay & "," & ra.id.JyoCD & "," & ra.id.Kaiji & "," & ra.id.Nichiji & "," & ra.id.RaceNum & "," & ra.RaceInfo.YoubiCD & "," & ra.RaceInfo.TokuNum & "," & ra.RaceInfo.Hondai & "," & ra.RaceInfo.Fukudai & "," & ra.RaceInfo.Kakko & "," & ra.RaceInfo.HondaiEng & "," & ra.RaceInfo.FukudaiEng & "," & ra.RaceInfo.KakkoEng & "," & ra.RaceInfo.Ryakusyo10 & "," & ra.RaceInfo.Ryakusyo6 & "," & ra.RaceInfo.Ryakusyo3 & "," & ra.RaceInfo.Kubun & "," & ra.RaceInfo.Nkai & "," & ra.GradeCD & "," & ra.GradeCDBefore & "," & ra.JyokenInfo.SyubetuCD & "," & ra.JyokenInfo.KigoCD & "," & ra.JyokenInfo.JyuryoCD & "," & ra.JyokenInfo.JyokenCD(0) & "," & ra.JyokenInfo.JyokenCD(1) & "," & ra.JyokenInfo.JyokenCD(2) & "," & ra.JyokenInfo.JyokenCD(3) & "," & ra.JyokenInfo.JyokenCD(4) & "," & ra.JyokenName & "," & ra.Kyori & "," & ra.KyoriBefore & "," & ra.TrackCD & "," & ra.TrackCDBefore & "," & ra.CourseKubunCD & "," & ra.CourseKubunCDBefore & "," & ra.Honsyokin(0) & "," & ra.Honsyokin(1) & "," & ra.Honsyokin(2) & "," & ra.Honsyokin(3) & "," & ra.Honsyokin(4) & "," & ra.Honsyokin(5) & "," & ra.Honsyokin(6) & "," & ra.HonsyokinBefore(0) & "," & ra.HonsyokinBefore(1) & "," & ra.HonsyokinBefore(2) & "," & ra.HonsyokinBefore(3) & "," & ra.HonsyokinBefore(4) & "," & ra.Fukasyokin(0) & "," & ra.Fukasyokin(1) & "," & ra.Fukasyokin(2) & "," & ra.Fukasyokin(3) & "," & ra.Fukasyokin(4) & "," & ra.FukasyokinBefore(0) & "," & ra.FukasyokinBefore(1) & "," & ra.FukasyokinBefore(2) & "," & ra.HassoTime & "," & ra.HassoTimeBefore & "," & ra.TorokuTosu & "," & ra.SyussoTosu & "," & ra.NyusenTosu & "," & ra.TenkoBaba.TenkoCD & "," & ra.TenkoBaba.SibaBabaCD & "," & ra.TenkoBaba.DirtBabaCD & "," & ra.LapTime(0) & "," & ra.LapTime(1) & "," & ra.LapTime(2) & "," & ra.LapTime(3) & "," & ra.LapTime(4) & "," & ra.LapTime(5) & "," & ra.LapTime(6) & "," & ra.LapTime(7) & "," & ra.LapTime(8) & "," & ra.LapTime(9) & "," & ra.LapTime(10) & "," & ra.LapTime(11) & "," & ra.LapTime(12) & "," & ra.LapTime(13) & "," & ra.LapTime(14) & "," & ra.LapTime(15) & "," & ra.LapTime(16) & "," & ra.LapTime(17) & "," & ra.LapTime(18) & "," & ra.LapTime(19) & "," & ra.LapTime(20) & "," & ra.LapTime(21) & "," & ra.LapTime(22) & "," & ra.LapTime(23) & "," & ra.LapTime(24) & "," & ra.SyogaiMileTime & "," & ra.HaronTimeS3 & "," & ra.HaronTimeS4 & "," & ra.HaronTimeL3 & "," & ra.HaronTimeL4 & "," & ra.CornerInfo(0).Corner & "," & ra.CornerInfo(0).Syukaisu & "," & ra.CornerInfo(0).Jyuni & "," & ra.CornerInfo(1).Corner & "," & ra.CornerInfo(1).Syukaisu & "," & ra.CornerInfo(1).Jyuni & "," & ra.CornerInfo(2).Corner & "," & ra.CornerInfo(2).Syukaisu & "," & ra.CornerInfo(2).Jyuni & "," & ra.CornerInfo(3).Corner & "," & ra.CornerInfo(3).Syukaisu & "," & ra.CornerInfo(3).Jyuni & "," & ra.RecordUpKubun & "')"
                                            com.ExecuteNonQuery()
                                        End If
                                    End If

                                    ReDim rec(0)
                                ElseIf Mid(strBuff, 1, 2) = "SE" Then
                                    se.SetData(strBuff)
                                    '--＄－ データ区分が「1」であればデータが有効です。	 ---------------------------------
                                    If se.head.DataKubun = "1" Then
                                        If se.Bamei.IndexOf("'"c) > -1 Then
                                            se.Bamei = se.Bamei.Replace("'", "''")
                                        End If
                                        If se.ChakuUmaInfo(0).Bamei.IndexOf("'"c) > -1 Then
                                            se.ChakuUmaInfo(0).Bamei = se.ChakuUmaInfo(0).Bamei.Replace("'", "''")
                                        End If
                                        If se.ChakuUmaInfo(1).Bamei.IndexOf("'"c) > -1 Then
                                            se.ChakuUmaInfo(1).Bamei = se.ChakuUmaInfo(1).Bamei.Replace("'", "''")
                                        End If
                                        If se.ChakuUmaInfo(2).Bamei.IndexOf("'"c) > -1 Then
                                            se.ChakuUmaInfo(2).Bamei = se.ChakuUmaInfo(2).Bamei.Replace("'", "''")
                                        End If

                                        If se.head.DataKubun = "1" Then
                                            com.CommandText = "INSERT INTO UMA_RACEks (Pkey, Mdd, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) 
                                                                                                    VALUES('" & se.id.Year & se.id.MonthDay & se.id.JyoCD & se.id.Kaiji & se.id.Nichiji & se.id.RaceNum & se.Umaban & se.KettoNum & "', '" & se.head.MakeDate.Year & se.head.MakeDate.Month & se.head.MakeDate.Day & "', '" & se.id.Year & "', '" & se.id.MonthDay & "', '" & se.id.JyoCD & "', '" & se.id.Kaiji & "', '" & se.id.Nichiji & "', '" & se.id.RaceNum & "', '" & se.Umaban & "', '" & se.KettoNum & "', '" & se.head.RecordSpec & "," & se.head.DataKubun & "," & se.head.MakeDate.Year & se.head.MakeDate.Month & se.head.MakeDate.Day & "," & se.id.Year & "," & se.id.MonthDay & "," & se.id.JyoCD & "," & se.id.Kaiji & "," & se.id.Nichiji & "," & se.id.RaceNum & "," & se.Wakuban & "," & se.Umaban & "," & se.KettoNum & "," & se.Bamei & "," & se.UmaKigoCD & "," & se.SexCD & "," & se.HinsyuCD & "," & se.KeiroCD & "," & se.Barei & "," & se.TozaiCD & "," & se.ChokyosiCode & "," & se.ChokyosiRyakusyo & "," & se.BanusiCode & "," & se.BanusiName & "," & se.Fukusyoku & "," & se.reserved1 & "," & se.Futan & "," & se.FutanBefore & "," & se.Blinker & "," & se.reserved2 & "," & se.KisyuCode & "," & se.KisyuCodeBefore & "," & se.KisyuRyakusyo & "," & se.KisyuRyakusyoBefore & "," & se.MinaraiCD & "," & se.MinaraiCDBefore & "," & se.BaTaijyu & "," & se.ZogenFugo & "," & se.ZogenSa & "," & se.IJyoCD & "," & se.NyusenJyuni & "," & se.KakuteiJyuni & "," & se.DochakuKubun & "," & se.DochakuTosu & "," & se.Time & "," & se.ChakusaCD & "," & se.ChakusaCDP & "," & se.ChakusaCDPP & "," & se.Jyuni1c & "," & se.Jyuni2c & "," & se.Jyuni3c & "," & se.Jyuni4c & "," & se.Odds & "," & se.Ninki & "," & se.Honsyokin & "," & se.Fukasyokin & "," & se.reserved3 & "," & se.reserved4 & "," & se.HaronTimeL4 & "," & se.HaronTimeL3 & "," & se.ChakuUmaInfo(0).KettoNum & "," & se.ChakuUmaInfo(0).Bamei & "," & se.ChakuUmaInfo(1).KettoNum & "," & se.ChakuUmaInfo(1).Bamei & "," & se.ChakuUmaInfo(2).KettoNum & "," & se.ChakuUmaInfo(2).Bamei & "," & se.TimeDiff & "," & se.RecordUpKubun & "," & se.DMKubun & "," & se.DMTime & "," & se.DMGosaP & "," & se.DMGosaM & "," & se.DMJyuni & "," & se.KyakusituKubun & "')"
                                            com.ExecuteNonQuery()
                                        End If

                                        ReDim rec(0)
                                    End If
                                Else
                                    ReDim rec(0)
                                    i = i + 1
                                    ProgressBar2.Value = i
                                    Call AxJVLink1.JVSkip()
                                End If

                            Case 0
                                'ファイル終了
                                Call PrintOut("JVRead EndOfFile :" & lngRc & vbCrLf)
                                Me.Text = "データ読込み完了" & "(" & i & "/" & ReadCount & ")"
                                Exit Do

                            Case -1
                                'ファイル切り替え
                                Call PrintFilelist(strFileName & vbCrLf)
                                Call PrintOut("JVRead File :" & lngRc & vbCrLf)

                                i = i + 1
                                ProgressBar2.Value = i
                                Me.Text = "データ読込み中．．．(" & i & "/" & ReadCount & ")"

                            Case -3
                                'ダウンロード中
                                '-----------------------------------------------------------------------
                                '   ダウンロードの終了を待ちます
                                '-----------------------------------------------------------------------

                            Case Is < -1
                                'エラー処理
                                Call PrintOut("JVReadエラー:" & lngRc & vbCrLf)
                                Ejvread = "JVReadエラー:" & lngRc
                                Exit Sub
                        End Select
                    Loop
                End Using

                'コミット
                tran.Commit()

                'データベースをクローズ
                sqlite.Close()
                tran.Dispose()
                tran = Nothing
            End Using

            'ガーベージコレクション実行
            GC.Collect()

        Catch ex As Exception
            Ejvread = "JVReading:" & Err.Description
        End Try

    End Sub

    Private Sub DbrS()
        Try
            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "sJVData.db")
                sqlite.Open()

                Using com As SQLiteCommand = sqlite.CreateCommand()
                    '                                                                           1           2           3          4           5
                    com.CommandText = "CREATE TABLE IF NOT EXISTS RACEs (rYear text, rMonthDay text, rJyoCD text, rKaiji text, rNichiji text, rRaceNum text, RACE text,
                                PRIMARY KEY(rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum))"
                    com.ExecuteNonQuery()
                    com.CommandText = "pragma synchronous=Normal"
                    com.ExecuteNonQuery()
                    com.CommandText = "PRAGMA journal_mode=WAL"
                    com.ExecuteNonQuery()
                    tran = sqlite.BeginTransaction()

                    Using sqliteA = New System.Data.SQLite.SQLiteConnection("Data Source=" & "ksJVData.db")
                        sqliteA.Open()


                        Using comA As SQLiteCommand = sqliteA.CreateCommand()
                            comA.CommandText = "SELECT * FROM RACEks ORDER BY rPkey, rMdd DESC "
                            Using readerA As SQLiteDataReader = comA.ExecuteReader()
                                If readerA.HasRows Then
                                    Dim sKey As String
                                    Dim sData As String

                                    sKey = "abc"
                                    While readerA.Read()
                                        sData = CType(readerA("RACE"), String)
                                        If sData.IndexOf("'"c) > -1 Then
                                            sData = sData.Replace("'", "''")
                                        End If
                                        Dim data() As String
                                        data = sData.Split(","c)
                                        Dim SCob As String
                                        SCob = data(1)
                                        Dim sPKey As String
                                        sPKey = readerA("rPkey")

                                        '前回と今回のキーが違う場合登録処理（前回と同一の場合（昔のデータ）は上書きされるため登録不要）
                                        If sKey <> sPKey Then

                                            If SCob <> "0" Then
                                                com.CommandText = "INSERT INTO RACEs (rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) 
                                                                                                    VALUES('" & readerA("rYear") & "', '" & readerA("rMonthDay") & "', '" & readerA("rJyoCD") & "', '" & readerA("rKaiji") & "', '" & readerA("rNichiji") & "', '" & readerA("rRaceNum") & "', '" & sData & "')
                                                                                                    On conflict(rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum)
                                                                                                    do update
                                                                                                    set
                                                                                                    (rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum, RACE) = ('" & readerA("rYear") & "', '" & readerA("rMonthDay") & "', '" & readerA("rJyoCD") & "', '" & readerA("rKaiji") & "', '" & readerA("rNichiji") & "', '" & readerA("rRaceNum") & "', '" & sData & "')"
                                                com.ExecuteNonQuery()
                                            ElseIf SCob = "0" Then
                                                'つまり取消又は中止だったらデータがあっても削除する
                                                com.CommandText = "DELETE FROM RACEs WHERE rYear = '" & readerA("rYear") & "' And rMonthDay = '" & readerA("rMonthDay") & "' And rJyoCD = '" & readerA("rJyoCD") & "' And rKaiji = '" & readerA("rKaiji") & "' And rNichiji = '" & readerA("rNichiji") & "' And rRaceNum = '" & readerA("rRaceNum") & "'"
                                                com.ExecuteNonQuery()
                                            End If
                                        End If
                                        sKey = readerA("rPkey")
                                        sData = Nothing
                                        SCob = Nothing
                                        sPKey = Nothing
                                    End While
                                Else
                                    Call PrintOut("登録すべきレースデータはありませんでした。" & vbCrLf)
                                    syMe = "登録すべきレースデータはありませんでした。"
                                    Exit Sub
                                End If
                            End Using
                        End Using

                        'コミット
                        tran.Commit()

                        'データベースをクローズ
                        sqlite.Close()
                        tran.Dispose()
                        tran = Nothing

                        Call PrintOut("レースデータ登録完了" & vbCrLf)
                    End Using

                End Using
            End Using

            'ガーベージコレクション実行
            GC.Collect()

        Catch ex As Exception
            Ejvread = "重複処理R:" & Err.Description
            'ガーベージコレクション実行
            GC.Collect()
        End Try

    End Sub


    Private Sub DburS()
        Try
            Dim tran As SQLite.SQLiteTransaction

            'データベースをオープン
            Using sqlite = New System.Data.SQLite.SQLiteConnection("Data Source=" & "sJVData.db")
                sqlite.Open()

                Using com As SQLiteCommand = sqlite.CreateCommand()
                    '                                                                           1           2            3           4          5         6           7         8           9        10
                    com.CommandText = "CREATE TABLE IF NOT EXISTS UMA_RACEs (Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, UMA_RACE text,
                                PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum))"
                    com.ExecuteNonQuery()
                    com.CommandText = "pragma synchronous=Normal"
                    com.ExecuteNonQuery()
                    com.CommandText = "PRAGMA journal_mode=WAL"
                    com.ExecuteNonQuery()
                    tran = sqlite.BeginTransaction()

                    Using sqliteA = New System.Data.SQLite.SQLiteConnection("Data Source=" & "ksJVData.db")
                        sqliteA.Open()

                        Using comA As SQLiteCommand = sqliteA.CreateCommand()
                            comA.CommandText = "SELECT * FROM UMA_RACEks ORDER BY Pkey, Mdd DESC "
                            Using readerA As SQLiteDataReader = comA.ExecuteReader()

                                If readerA.HasRows Then
                                    Dim sKey As String
                                    Dim sData As String

                                    sKey = "abc"
                                    While readerA.Read()
                                        sData = CType(readerA("UMA_RACE"), String)
                                        If sData.IndexOf("'"c) > -1 Then
                                            sData = sData.Replace("'", "''")
                                        End If
                                        Dim data() As String
                                        data = sData.Split(","c)
                                        Dim SCob As String
                                        SCob = data(1)
                                        Dim sPKey As String
                                        sPKey = readerA("Pkey")

                                        If sKey <> sPKey Then
                                            If SCob <> "0" Then
                                                com.CommandText = "INSERT INTO UMA_RACEs (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) 
                                                                                                    VALUES('" & readerA("Year") & "', '" & readerA("MonthDay") & "', '" & readerA("JyoCD") & "', '" & readerA("Kaiji") & "', '" & readerA("Nichiji") & "', '" & readerA("RaceNum") & "', '" & readerA("Umaban") & "', '" & readerA("KettoNum") & "', '" & sData & "')
                                                                                                    On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum)
                                                                                                    do update
                                                                                                    set
                                                                                                    (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE) = ('" & readerA("Year") & "', '" & readerA("MonthDay") & "', '" & readerA("JyoCD") & "', '" & readerA("Kaiji") & "', '" & readerA("Nichiji") & "', '" & readerA("RaceNum") & "', '" & readerA("Umaban") & "', '" & readerA("KettoNum") & "', '" & sData & "')"
                                                com.ExecuteNonQuery()
                                            ElseIf SCob = "0" Then
                                                'つまり取消又は中止だったらデータがあっても削除する
                                                com.CommandText = "DELETE FROM UMA_RACEs WHERE Year = '" & readerA("Year") & "' And MonthDay = '" & readerA("MonthDay") & "' And JyoCD = '" & readerA("JyoCD") & "' And Kaiji = '" & readerA("Kaiji") & "' And Nichiji = '" & readerA("Nichiji") & "' And RaceNum = '" & readerA("RaceNum") & "' And Umaban = '" & readerA("Umaban") & "' And KettoNum = '" & readerA("KettoNum") & "'"
                                                com.ExecuteNonQuery()
                                            End If
                                        End If
                                        sKey = readerA("Pkey")
                                        sData = Nothing
                                        SCob = Nothing
                                        sPKey = Nothing
                                    End While
                                Else
                                    Call PrintOut("登録すべき馬データはありませんでした。" & vbCrLf)
                                    Exit Sub
                                End If
                            End Using
                        End Using

                        'コミット
                        tran.Commit()

                        'データベースをクローズ
                        sqlite.Close()
                        tran.Dispose()
                        tran = Nothing

                        Call PrintOut("馬データ登録完了" & vbCrLf)
                    End Using
                End Using
            End Using

            'ガーベージコレクション実行
            GC.Collect()

        Catch ex As Exception
            Ejvread = "重複処理U:" & Err.Description
            'ガーベージコレクション実行
            GC.Collect()
        End Try

    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        System.IO.File.Delete(Application.StartupPath & "\" & "sJVData.db")
        System.IO.File.Delete(Application.StartupPath & "\" & "ksJVData.db")
        Call PrintOut("出走馬名表データ削除完了" & vbCrLf)
        MessageBox.Show("削除完了", "特別登録データ", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Dim objSelect As New Form5

        'フォームを表示する
        objSelect.ShowDialog(Me)
        objSelect.Dispose()
    End Sub
End Class
