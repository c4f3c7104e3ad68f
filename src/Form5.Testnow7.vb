' Reads every row of table pUMA_RACEm from the SQLite file sKakoJyu.db and flattens it into one
' wide DataTable. Each row holds four comma-separated records: a race, a horse's entry in it, and
' a second race and entry whose columns are prefixed "Pi". Digit strings become Decimal values by
' inserting a decimal point, and codes become names through objCodeConv.GetCodeName. The table is
' bound to DataGridView1, then copied into a new Excel workbook column by column through
' late-bound COM, and Excel is shown. Failures end up in Emes, and the database file is deleted
' only when the export finishes without an exception.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reports failure only through Emes and never returns a value; objCodeConv, swt, Label1 and
    ''' DataGridView1 must already exist when it is called.
    ''' </summary>
    Private Sub Testnow7()

        ' Any exception thrown below, including one rethrown from the Excel block, is caught at
        ' the end and its message is stored in Emes.
        Try
            Dim DT5 As New DataTable
            Dim DS As New DataSet

            ' The relative data source is resolved against the process's current directory, and
            ' the Using block closes the connection once the data is in memory.
            Using sqliteCn As New SQLiteConnection("Data Source=sKakoJyu.db")
                sqliteCn.Open()
                ' This ORDER BY sets the row order of both the grid and the workbook: year, then
                ' month-day, then pUmaban, then pKettoNum.
                Dim SQLite5 As New SQLiteDataAdapter("SELECT * FROM pUMA_RACEm ORDER BY pYear, pMonthDay, pUmaban, pKettoNum", sqliteCn)
                ' Fill creates the table "KORE" inside DS with columns taken from the query, so
                ' every DR5(...) lookup below depends on these column names.
                SQLite5.Fill(DS, "KORE")
                'クエリしたデータテーブルの取り出し
                DT5 = DS.Tables("KORE")
                'データアダプタを破棄する
                SQLite5.Dispose()
            End Using


            '先にデータテーブルを作成してから行を1行づつ追加して最後にデータグリッドビューのデータソースに指定する
            Dim DtTbl As New DataTable
            ' Headers are later written to Excel by column index, so this Add order is the sheet's
            ' column order. Columns added without a type hold String and later get text format.
            ' Typed Int32 and Decimal columns convert the strings assigned to them, and a
            ' non-numeric value throws into the outer Catch.
            DtTbl.Columns.Add("Pi年") '0
            DtTbl.Columns.Add("Pi月日")
            DtTbl.Columns.Add("Piレース名")
            DtTbl.Columns.Add("Piグレード")
            DtTbl.Columns.Add("馬名")
            DtTbl.Columns.Add("性")
            DtTbl.Columns.Add("齢", Type.GetType("System.Int32")) '6
            DtTbl.Columns.Add("itu")
            DtTbl.Columns.Add("rNo")
            DtTbl.Columns.Add("rrNo")
            DtTbl.Columns.Add("年") '10
            DtTbl.Columns.Add("月日")
            DtTbl.Columns.Add("回", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("場")
            DtTbl.Columns.Add("日目", Type.GetType("System.Int32")) '14
            DtTbl.Columns.Add("天候")
            DtTbl.Columns.Add("Rn", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("レース名")
            DtTbl.Columns.Add("競争種")
            DtTbl.Columns.Add("重")
            DtTbl.Columns.Add("Kurasu")
            DtTbl.Columns.Add("KN")
            DtTbl.Columns.Add("性制")
            DtTbl.Columns.Add("頭", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("枠", Type.GetType("System.Int32")) '24
            DtTbl.Columns.Add("番", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("オッズ", Type.GetType("System.Decimal"))
            DtTbl.Columns.Add("人", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("着", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("騎手")
            DtTbl.Columns.Add("斤量", Type.GetType("System.Decimal"))
            DtTbl.Columns.Add("距離")
            DtTbl.Columns.Add("馬場siba")
            DtTbl.Columns.Add("馬場da")
            DtTbl.Columns.Add("タイム")
            DtTbl.Columns.Add("タイム差", Type.GetType("System.Decimal"))
            DtTbl.Columns.Add("着差")
            DtTbl.Columns.Add("1c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("2c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("3c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("4c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("前半3F")
            DtTbl.Columns.Add("後半3F")
            DtTbl.Columns.Add("前半4F")
            DtTbl.Columns.Add("後半4F")
            DtTbl.Columns.Add("上り4")
            DtTbl.Columns.Add("上り3")
            DtTbl.Columns.Add("馬体重")
            DtTbl.Columns.Add("符号")
            DtTbl.Columns.Add("増減差")
            DtTbl.Columns.Add("days")
            DtTbl.Columns.Add("interval")
            DtTbl.Columns.Add("L3f")
            DtTbl.Columns.Add("L3fJyuni")
            DtTbl.Columns.Add("L3fJyuniS")
            DtTbl.Columns.Add("Time5s")
            DtTbl.Columns.Add("上重賞")
            DtTbl.Columns.Add("３重賞")
            DtTbl.Columns.Add("２重賞")
            DtTbl.Columns.Add("GN重賞")
            DtTbl.Columns.Add("Pi性")
            DtTbl.Columns.Add("Pi齢", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi着", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Piオッズ", Type.GetType("System.Decimal"))
            DtTbl.Columns.Add("Pi人", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi回", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi場")
            DtTbl.Columns.Add("Pi日目", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi天候")
            DtTbl.Columns.Add("PiRn", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi頭", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi枠", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi番", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi騎手")
            DtTbl.Columns.Add("Pi斤量", Type.GetType("System.Decimal"))
            DtTbl.Columns.Add("Pi距離")
            DtTbl.Columns.Add("Pi馬場siba")
            DtTbl.Columns.Add("Pi馬場da")
            DtTbl.Columns.Add("Piタイム")
            DtTbl.Columns.Add("Piタイム差", Type.GetType("System.Decimal"))
            DtTbl.Columns.Add("Pi着差")
            DtTbl.Columns.Add("Pi1c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi2c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi3c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi4c", Type.GetType("System.Int32"))
            DtTbl.Columns.Add("Pi前半3F")
            DtTbl.Columns.Add("Pi後半3F")
            DtTbl.Columns.Add("Pi前半4F")
            DtTbl.Columns.Add("Pi後半4F")
            DtTbl.Columns.Add("Pi上り4")
            DtTbl.Columns.Add("Pi上り3")
            DtTbl.Columns.Add("Pi馬体重")
            DtTbl.Columns.Add("Pi符号")
            DtTbl.Columns.Add("Pi増減差")
            DtTbl.Columns.Add("年馬名")
            DtTbl.Columns.Add("古勝")
            DtTbl.Columns.Add("古条勝")


            ' Each source row yields exactly one output row, unless a numeric conversion fails and
            ' the method returns early.
            For Each DR5 As DataRow In DT5.Rows

                ' Single quotes are doubled before splitting, so a quote inside any field reaches
                ' the grid and sheet as two quotes. A DBNull value here would fail the String
                ' conversion and end in the outer Catch.
                Dim PRACE As String = DR5("pRACE")
                If PRACE.IndexOf("'"c) > -1 Then
                    PRACE = PRACE.Replace("'", "''")
                End If
                ' All field lookups below are by position in these split arrays. A record with too
                ' few commas throws IndexOutOfRangeException.
                Dim PraceLn() As String = PRACE.Split(","c)

                Dim PUma_RACE As String = DR5("pUMA_RACE")
                If PUma_RACE.IndexOf("'"c) > -1 Then
                    PUma_RACE = PUma_RACE.Replace("'", "''")
                End If
                Dim PUmaRaceLn() As String = PUma_RACE.Split(","c)

                Dim UMA_RACE As String = DR5("UMA_RACE")
                If UMA_RACE.IndexOf("'"c) > -1 Then
                    UMA_RACE = UMA_RACE.Replace("'", "''")
                End If
                Dim UmaRaceLn() As String = UMA_RACE.Split(","c)

                Dim RACE As String = DR5("RACE")
                If RACE.IndexOf("'"c) > -1 Then
                    RACE = RACE.Replace("'", "''")
                End If
                Dim RaceLn() As String = RACE.Split(","c)

                ' Takes the second character of field 25 after trimming. For example, "04" gives
                ' "4", which maps to 牡牝, while an empty or one-character field gives "" and falls
                ' to "er".
                Dim P24 As String = Mid(RaceLn(25).TrimEnd(), 2, 1)
                Dim Sei24 As String
                Select Case P24
                    Case "4"
                        Sei24 = "牡牝"
                    Case "2"
                        Sei24 = "牝"
                    Case "3"
                        Sei24 = "牡セ"
                    Case "1"
                        Sei24 = "牡"
                    Case "0"
                        Sei24 = "なし"
                    Case Else
                        Sei24 = "er"
                End Select

                ' A time difference of "0000" is replaced by "8888" only when field 1 of the entry
                ' is B, A or 7. That value then reads as 888.8 and is not mistaken for a real zero
                ' gap.
                Dim STIME As String = UmaRaceLn(65)
                If STIME = "0000" Then
                    If UmaRaceLn(1) = "B" OrElse UmaRaceLn(1) = "A" OrElse UmaRaceLn(1) = "7" Then
                        STIME = "8888"
                    End If
                End If
                ' The last digit becomes the fraction, so "0012" becomes "001.2" and then 1.2. A
                ' string shorter than three characters makes Insert throw.
                STIME = STIME.Insert(3, ".")
                Dim STIMEn As Decimal
                If IsNumeric(STIME) Then
                    STIMEn = CDec(STIME)
                Else
                    ' This is the only failure path that clears and drops both tables before
                    ' returning; the "7:" prefix marks where in this method the error arose.
                    Emes = "7:タイム差の数値変換エラー"
                    DT5.Clear()
                    DT5.Dispose()
                    DT5 = Nothing
                    DtTbl.Clear()
                    DtTbl.Dispose()
                    DtTbl = Nothing
                    Exit Sub
                End If

                '競争種別 コード2005
                '0:平地 1:ハードル 2:障害  3:障害 4:障害 5:平地 6:平地 
                Dim KsSb As String = objCodeConv.GetCodeName("2005", RaceLn(24), "2")
                ' Removes ラ and 害 from the code name looked up for field 24 before it is stored as
                ' 競争種.
                KsSb = KsSb.Replace("ラ", "")
                KsSb = KsSb.Replace("害", "")
                ' Shortens the class text, turning オープン into OP and dropping 別.
                Dim KeiShuY As String = DR5("Kurasu")
                KeiShuY = KeiShuY.Replace("オープン", "OP")
                KeiShuY = KeiShuY.Replace("別", "")
                ' Odds are stored with one implied decimal place. For example, "0123" becomes
                ' "012.3" and then 12.3.
                Dim ODS As String = UmaRaceLn(51).Insert(3, ".")
                Dim ODSn As Decimal
                If IsNumeric(ODS) Then
                    ODSn = CDec(ODS)
                Else
                    Emes = "7:オッズの数値変換エラー"
                    ' Unlike the time-difference failure above, this path and the three below
                    ' return without clearing DT5 or DtTbl.
                    Exit Sub
                End If

                ' The carried weight has one implied decimal place after two integer digits. For
                ' example, "550" becomes "55.0" and then 55.0.
                Dim KEI As String = UmaRaceLn(25).Insert(2, ".")
                Dim KEIn As Decimal
                If IsNumeric(KEI) Then
                    KEIn = CDec(KEI)
                Else
                    Emes = "7:斤量の数値変換エラー"
                    Exit Sub
                End If

                ' The Pi entry's odds and weight use the same scaling as the current entry above.
                Dim PiODS As String = PUmaRaceLn(51).Insert(3, ".")
                Dim PiODSn As Decimal
                If IsNumeric(PiODS) Then
                    PiODSn = CDec(PiODS)
                Else
                    Emes = "7:Piオッズの数値変換エラー"
                    Exit Sub
                End If

                Dim PiKEI As String = PUmaRaceLn(25).Insert(2, ".")
                Dim PiKEIn As Decimal
                If IsNumeric(PiKEI) Then
                    PiKEIn = CDec(PiKEI)
                Else
                    Emes = "7:Pi斤量の数値変換エラー"
                    Exit Sub
                End If

                ' The Pi time difference gets no "0000" substitution, so "0000" becomes 0.0.
                Dim PiTIME As String = PUmaRaceLn(65).Insert(3, ".")
                Dim PiTimen As Decimal
                If IsNumeric(PiTIME) Then
                    PiTimen = CDec(PiTIME)
                Else
                    Emes = "7:Piタイム差の数値変換エラー"
                    Exit Sub
                End If

                ' The interval field packs a four-character prefix and a comma list. The prefix
                ' fills the interval column, and items 37 and 38 of the list, counted after the
                ' fourth character, fill 古勝 and 古条勝.
                Dim tmpMuenzon As String = Microsoft.VisualBasic.Left(DR5("interval"), 4)
                Dim Muento() As String = CStr(DR5("interval").Substring(4)).Split(","c)
                ' NewRow gives a row with DtTbl's schema that belongs to no table until Rows.Add
                ' below.
                Dim DR3 As DataRow = DtTbl.NewRow

                DR3("Pi年") = PraceLn(3)
                DR3("Pi月日") = PraceLn(4)
                DR3("Piレース名") = PraceLn(11).TrimEnd()
                DR3("Piグレード") = objCodeConv.GetCodeName("2003", PraceLn(22), "1")
                ' The horse name comes from the Pi entry record, not the current one.
                DR3("馬名") = PUmaRaceLn(12).TrimEnd()
                ' Only the first character of the looked-up sex name is kept here, while Pi性 below
                ' keeps the full name.
                DR3("性") = Microsoft.VisualBasic.Left(objCodeConv.GetCodeName("2202", UmaRaceLn(14), "1"), 1)
                DR3("齢") = UmaRaceLn(17)
                DR3("itu") = DR5("itu")
                DR3("rNo") = DR5("rNo")
                DR3("rrNo") = DR5("rrNo")
                DR3("年") = RaceLn(3)
                DR3("月日") = RaceLn(4)
                DR3("回") = RaceLn(6)
                DR3("場") = objCodeConv.GetCodeName("2001", RaceLn(5), "3")
                DR3("日目") = RaceLn(7)
                DR3("天候") = objCodeConv.GetCodeName("2011", RaceLn(64), "1")
                DR3("Rn") = RaceLn(8)
                DR3("レース名") = RaceLn(11).TrimEnd()
                DR3("競争種") = KsSb
                DR3("重") = Microsoft.VisualBasic.Left(objCodeConv.GetCodeName("2008", RaceLn(26), "1"), 1)
                DR3("Kurasu") = KeiShuY
                DR3("KN") = DR5("KurasuNo")
                DR3("性制") = Sei24

                ' Strings assigned to Int32 or Decimal columns are converted by the DataRow when
                ' assigned. For example, "16" becomes 16 in 頭.
                DR3("頭") = RaceLn(61)
                DR3("枠") = UmaRaceLn(9)
                DR3("番") = UmaRaceLn(10)
                DR3("オッズ") = ODSn
                DR3("人") = UmaRaceLn(52)
                DR3("着") = UmaRaceLn(40)
                DR3("騎手") = UmaRaceLn(31)
                DR3("斤量") = KEIn
                DR3("距離") = RaceLn(33)
                DR3("馬場siba") = objCodeConv.GetCodeName("2010", RaceLn(65), "1")
                DR3("馬場da") = objCodeConv.GetCodeName("2010", RaceLn(66), "1")
                DR3("タイム") = UmaRaceLn(43)
                DR3("タイム差") = STIMEn
                DR3("着差") = objCodeConv.GetCodeName("2102", UmaRaceLn(44), "2")
                DR3("1c") = UmaRaceLn(47)
                DR3("2c") = UmaRaceLn(48)
                DR3("3c") = UmaRaceLn(49)
                DR3("4c") = UmaRaceLn(50)
                DR3("前半3F") = RaceLn(93)
                DR3("後半3F") = RaceLn(95)
                DR3("前半4F") = RaceLn(94)
                DR3("後半4F") = RaceLn(96)
                DR3("上り4") = UmaRaceLn(57)
                DR3("上り3") = UmaRaceLn(58)
                DR3("馬体重") = UmaRaceLn(35)
                DR3("符号") = UmaRaceLn(36)
                DR3("増減差") = UmaRaceLn(37)
                DR3("days") = DR5("days")
                ' Only the four-character prefix is stored, while the rest of the interval text is
                ' used only through Muento.
                DR3("interval") = tmpMuenzon
                DR3("L3f") = DR5("L3f")
                DR3("L3fJyuni") = DR5("L3fJyuni")
                DR3("L3fJyuniS") = DR5("L3fJyuniS")
                DR3("Time5s") = DR5("Time5s")

                DR3("上重賞") = DR5("Uezyuu")
                DR3("３重賞") = DR5("Sazyu")
                DR3("２重賞") = DR5("Nizyu")
                DR3("GN重賞") = DR5("GNzyu")


                DR3("Pi性") = objCodeConv.GetCodeName("2202", PUmaRaceLn(14), "1")
                DR3("Pi齢") = PUmaRaceLn(17)
                DR3("Pi着") = PUmaRaceLn(40)
                DR3("Piオッズ") = PiODSn
                DR3("Pi人") = PUmaRaceLn(52)
                DR3("Pi回") = PraceLn(6)
                DR3("Pi場") = objCodeConv.GetCodeName("2001", PraceLn(5), "3")
                DR3("Pi日目") = PraceLn(7)
                DR3("Pi天候") = objCodeConv.GetCodeName("2011", PraceLn(64), "1")
                DR3("PiRn") = PraceLn(8)
                DR3("Pi頭") = PraceLn(61)
                DR3("Pi枠") = PUmaRaceLn(9)
                DR3("Pi番") = PUmaRaceLn(10)
                DR3("Pi騎手") = PUmaRaceLn(31)
                DR3("Pi斤量") = PiKEIn
                DR3("Pi距離") = PraceLn(33)
                DR3("Pi馬場siba") = objCodeConv.GetCodeName("2010", PraceLn(65), "1")
                DR3("Pi馬場da") = objCodeConv.GetCodeName("2010", PraceLn(66), "1")
                DR3("Piタイム") = PUmaRaceLn(43)
                DR3("Piタイム差") = PiTimen
                DR3("Pi着差") = objCodeConv.GetCodeName("2102", PUmaRaceLn(44), "2")
                DR3("Pi1c") = PUmaRaceLn(47)
                DR3("Pi2c") = PUmaRaceLn(48)
                DR3("Pi3c") = PUmaRaceLn(49)
                DR3("Pi4c") = PUmaRaceLn(50)
                DR3("Pi前半3F") = PraceLn(93)
                DR3("Pi後半3F") = PraceLn(95)
                DR3("Pi前半4F") = PraceLn(94)
                DR3("Pi後半4F") = PraceLn(96)
                DR3("Pi上り4") = PUmaRaceLn(57)
                DR3("Pi上り3") = PUmaRaceLn(58)
                DR3("Pi馬体重") = PUmaRaceLn(35)
                DR3("Pi符号") = PUmaRaceLn(36)
                DR3("Pi増減差") = PUmaRaceLn(37)
                DR3("年馬名") = DR5("nenBamei")
                DR3("古勝") = Muento(37)
                DR3("古条勝") = Muento(38)

                '追加
                DtTbl.Rows.Add(DR3)
                ' Characters 4 to 8 of swt.Elapsed as text are shown, so "00:01:23.45" displays
                ' 01:23. DoEvents repaints the label and lets other UI events run in the middle of
                ' the loop.
                Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                Application.DoEvents()
            Next
            ' The source rows are no longer needed once every output row has been built.
            DT5.Clear()
            DT5.Dispose()
            'DG表示
            DataGridView1.DataSource = DtTbl

            ' Declared outside the inner Try so the Finally block can release whichever COM
            ' objects were actually created.
            Dim xlapp As Object = Nothing
            Dim xb As Object = Nothing
            Dim xw As Object = Nothing
            Dim xs As Object = Nothing
            Dim xr As Object = Nothing
            Dim xr_Start As Object = Nothing
            Dim xr_End As Object = Nothing
            Dim xc As Object = Nothing

            'シリアル値の変換はエクセル任せ！

            DtTbl = CType(DataGridView1.DataSource, DataTable).Copy

            Try
                ' CreateObject returns a late-bound Object, and member calls on it such as
                ' Workbooks and Cells compile only because Option Strict is Off.
                xlapp = CreateObject("Excel.Application")
                xb = xlapp.Workbooks
                xw = xlapp.Workbooks.Add
                xs = xw.WorkSheets(1)
                xr = xs.Cells
                '書き込み速度向上の対応↓
                Dim Data2(DtTbl.Rows.Count, 1) As Object
                ' Data2 is refilled for each column, and only its first column from rows 0 to
                ' Count-1 is written; the larger array size is not used.
                Dim R As Integer
                Dim C As Integer
                R = 1
                C = 1
                ' Writes one sheet column per loop: the header goes in row 1, and all data values
                ' go into rows 2 onward in a single Range assignment instead of one cell at a
                ' time.
                For C = 1 To DtTbl.Columns.Count
                    R = 1
                    Dim dc As DataColumn = DtTbl.Columns.Item(C - 1)
                    xr(R, C).value = dc.ColumnName '見出しの書き込み
                    R = R + 1

                    For r2 = 0 To DtTbl.Rows.Count - 1
                        ' Every value is written as text; DBNull becomes an empty string and
                        ' numbers become their string form.
                        Data2(r2, 0) = String.Format("{0}", DtTbl.Rows(r2)(C - 1)) '10/01は文字列として出力/あとエクセルで変換
                    Next

                    '次に1列Data(,c-1)は出力済み、出力した配列と同じサイズの空のセル範囲を取得
                    xr_Start = xr(R, C)
                    ' The target range spans exactly as many rows as the table. For example, 3
                    ' rows gives rows 2 to 4 of column C.
                    xr_End = xr(R + DtTbl.Rows.Count - 1, C)

                    xc = xs.Range(xr_Start, xr_End)

                    '各列ごとで対応が違うので列を多用 型で分ける
                    Select Case Type.GetTypeCode(dc.DataType)
                        Case TypeCode.String
                            xc.NumberFormatLocal = "@"
                        Case TypeCode.DateTime
                            xc.NumberFormatLocal = "yyyy/mm/dd"

                    End Select
                    ' With no rows the range would reach back over the header.
                    If DtTbl.Rows.Count > 0 Then xc.value = Data2
                    Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                    Application.DoEvents()
                Next

                ' AutoFit runs once after all columns are filled, so widths reflect the written
                ' content.
                With xr 'まだすべての列のサイズを一括して変更できる。
                    .EntireColumn.AutoFit()
                End With

                ' UsedRange covers the header row and all data, and LineStyle 1 draws continuous
                ' borders on every cell.
                xc = xs.UsedRange
                xc.Borders.LineStyle = 1
                ' Excel is made visible and left running for the user, and it is not quit on
                ' success.
                xlapp.Visible = True

            Catch ex As Exception
                ' On failure Excel is closed without save prompts. The rethrow sends the error to
                ' the outer Catch, so the file deletion below is skipped.
                If xlapp IsNot Nothing Then
                    xlapp.DisplayAlerts = False
                    xlapp.Quit()
                End If
                Throw
            Finally
                ' Runs on both success and failure. ReleaseComObject drops this process's
                ' reference to each COM object, and GC.Collect then lets any remaining runtime
                ' wrappers be finalized.
                If xr_Start IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xr_Start)
                End If
                If xr_End IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xr_End)
                End If
                If xc IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xc)
                End If
                If xr IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xr)
                End If
                If xs IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xs)
                End If
                If xb IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xb)
                End If
                If xw IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xw)
                End If
                If xlapp IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
                End If
                GC.Collect()
            End Try
            ' Reached only when the export completed, so the database file is kept whenever an
            ' exception occurred.
            IO.File.Delete(Application.StartupPath & "\sKakoJyu.db")

        Catch ex As Exception
            ' Errors from the query, field parsing, column conversion or Excel all end here as a
            ' message without the "7:" prefix.
            Emes = ex.Message
        End Try

    End Sub

End Class
