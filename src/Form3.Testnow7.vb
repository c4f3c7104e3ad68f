' Testnow7 reads every row of the SQLite table pUMA_RACEur3 in order. Each row holds
' comma-separated race and run records: RACE and UMA_RACE feed the unprefixed columns, and pRACE
' and pUMA_RACE feed most of the Pi-prefixed ones. Fields are picked by fixed index, code fields
' are turned into names through objCodeConv.GetCodeName, and one wide row per input row is built
' in dt3. dt3 is then written to Pickcsv\Pick.csv, bound to DataGridView1, and copied from the
' grid's DataSource into a new, visible Excel workbook through late-bound COM. Errors end up as
' text in the shared Emes field rather than as exceptions, and Label1 shows elapsed time from the
' swt stopwatch throughout.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Console
Imports System.Text

Imports System.Runtime.InteropServices.Marshal         'Excel
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Runtime.InteropServices

Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The outer Try turns any exception, including one rethrown by the Excel block, into a message
    ''' in Emes. Callers must check Emes, because nothing propagates.
    ''' </summary>
    Private Sub Testnow7()

        Try

            ' The grid is emptied before loading, so a failed run leaves it blank rather than
            ' showing stale rows.
            DataGridView1.Columns.Clear()
            DataGridView1.Rows.Clear()
            DataGridView1.DataSource = Nothing

            Dim dt As New DataTable
            Dim ds As New DataSet

            ' The relative path is resolved against the process's current directory. The
            ' connection is closed once Fill returns, but dt keeps the rows in memory.
            Using cnn As New SQLiteConnection("Data Source=PiData.db")
                cnn.Open()
                ' This ORDER BY fixes the row order that the CSV file, the grid and the Excel
                ' sheet all show.
                Dim adapter As New SQLiteDataAdapter("SELECT * FROM pUMA_RACEur3  ORDER BY pYear, pMonthDay, pUmaban, pKettoNum", cnn)

                adapter.Fill(ds, "KORE")
                dt = ds.Tables("KORE")
                adapter.Dispose()
            End Using

            Dim dr As DataRow

            ' Columns added without a type hold strings. For Int32 and Decimal columns, the
            ' DataRow converts assigned strings, and a value it cannot convert throws, which ends
            ' the whole method through the outer Catch. The order of the Add calls sets the column
            ' order in the CSV and in Excel.
            Dim dt3 As New DataTable
            dt3.Columns.Add("Pi年")
            dt3.Columns.Add("Pi月日")
            dt3.Columns.Add("Piレース名")
            dt3.Columns.Add("Piグレード")

            dt3.Columns.Add("馬名")
            dt3.Columns.Add("性")
            dt3.Columns.Add("齢", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("itu")
            dt3.Columns.Add("rNo")
            dt3.Columns.Add("rrNo")
            dt3.Columns.Add("年")
            dt3.Columns.Add("月日")

            dt3.Columns.Add("回", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("場")
            dt3.Columns.Add("日目", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("天候")
            dt3.Columns.Add("Rn", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("レース名")
            dt3.Columns.Add("競争種")
            dt3.Columns.Add("重")
            dt3.Columns.Add("Kurasu")
            dt3.Columns.Add("KN")
            dt3.Columns.Add("性制")
            dt3.Columns.Add("頭", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("枠", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("番", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("オッズ", System.Type.GetType("System.Decimal"))
            dt3.Columns.Add("人", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("着", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("騎手")
            dt3.Columns.Add("斤量", System.Type.GetType("System.Decimal"))
            dt3.Columns.Add("距離")
            dt3.Columns.Add("馬場siba")
            dt3.Columns.Add("馬場da")
            dt3.Columns.Add("タイム")
            dt3.Columns.Add("タイム差", System.Type.GetType("System.Decimal"))
            dt3.Columns.Add("着差")
            dt3.Columns.Add("1c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("2c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("3c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("4c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("前半3F")
            dt3.Columns.Add("後半3F")
            dt3.Columns.Add("前半4F")
            dt3.Columns.Add("後半4F")
            dt3.Columns.Add("上り4")
            dt3.Columns.Add("上り3")
            dt3.Columns.Add("馬体重")
            dt3.Columns.Add("符号")
            dt3.Columns.Add("増減差")
            dt3.Columns.Add("days")
            dt3.Columns.Add("interval")
            dt3.Columns.Add("L3f")
            dt3.Columns.Add("L3fJyuni")
            dt3.Columns.Add("L3fJyuniS")
            dt3.Columns.Add("Time5s")
            dt3.Columns.Add("上重賞")
            dt3.Columns.Add("３重賞")
            dt3.Columns.Add("２重賞")
            dt3.Columns.Add("GN重賞")
            dt3.Columns.Add("Pi性")
            dt3.Columns.Add("Pi齢", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi着", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Piオッズ", System.Type.GetType("System.Decimal"))
            dt3.Columns.Add("Pi人", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi回", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi場")
            dt3.Columns.Add("Pi日目", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi天候")
            dt3.Columns.Add("PiRn", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi頭", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi枠", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi番", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi騎手")
            dt3.Columns.Add("Pi斤量", System.Type.GetType("System.Decimal"))
            dt3.Columns.Add("Pi距離")
            dt3.Columns.Add("Pi馬場siba")
            dt3.Columns.Add("Pi馬場da")
            dt3.Columns.Add("Piタイム")
            dt3.Columns.Add("Piタイム差", System.Type.GetType("System.Decimal"))
            dt3.Columns.Add("Pi着差")
            dt3.Columns.Add("Pi1c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi2c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi3c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi4c", System.Type.GetType("System.Int32"))
            dt3.Columns.Add("Pi前半3F")
            dt3.Columns.Add("Pi後半3F")
            dt3.Columns.Add("Pi前半4F")
            dt3.Columns.Add("Pi後半4F")
            dt3.Columns.Add("Pi上り4")
            dt3.Columns.Add("Pi上り3")
            dt3.Columns.Add("Pi馬体重")
            dt3.Columns.Add("Pi符号")
            dt3.Columns.Add("Pi増減差")
            dt3.Columns.Add("年馬名")
            dt3.Columns.Add("古勝")
            dt3.Columns.Add("古条勝")
            Dim dr3 As DataRow
            ' Each input row either becomes one dt3 row or is skipped through OWA. One failure,
            ' the RACE time conversion, abandons the whole run.
            For Each dr In dt.Rows

                Dim pRACE As String = dr("pRACE")
                ' Doubled apostrophes stay in the split values, so they reach dt3, the CSV and
                ' Excel as two characters.
                If pRACE.IndexOf("'"c) > -1 Then
                    pRACE = pRACE.Replace("'", "''")
                End If
                ' Indexes below are zero-based positions in this split. A record with fewer fields
                ' than an index used throws IndexOutOfRangeException, which stops the whole
                ' method.
                Dim mpRACE() As String = pRACE.Split(","c)

                Dim pUMA_RACE As String = dr("pUMA_RACE")
                If pUMA_RACE.IndexOf("'"c) > -1 Then
                    pUMA_RACE = pUMA_RACE.Replace("'", "''")
                End If
                Dim mpUMA_RACE() As String = pUMA_RACE.Split(","c)

                Dim UMA_RACE As String = dr("UMA_RACE")
                If UMA_RACE.IndexOf("'"c) > -1 Then
                    UMA_RACE = UMA_RACE.Replace("'", "''")
                End If
                Dim mUMA_RACE() As String = UMA_RACE.Split(","c)
                Dim RACE As String = dr("RACE")
                If RACE.IndexOf("'"c) > -1 Then
                    RACE = RACE.Replace("'", "''")
                End If
                Dim mRACE() As String = RACE.Split(","c)
                ' Takes the second character of field 25 after trimming trailing spaces, so "04"
                ' gives "4" and maps to 牡牝. A field shorter than two characters gives "" and falls
                ' to "er".
                Dim Ubakei As String = Microsoft.VisualBasic.Mid(mRACE(25).TrimEnd(), 2, 1)
                Select Case Ubakei
                    Case "4"
                        Ubakei = "牡牝"
                    Case "2"
                        Ubakei = "牝"
                    Case "3"
                        Ubakei = "牡セ"
                    Case "1"
                        Ubakei = "牡"
                    Case "0"
                        Ubakei = "なし"
                    Case Else
                        Ubakei = "er"
                End Select
                ' When the value is "0000" and field 1 is B, A or 7, it becomes "8888". Insert
                ' then puts a point after the third digit, so "0012" becomes "001.2" and converts
                ' to 1.2, while "8888" becomes 888.8. A string shorter than three characters makes
                ' Insert throw.
                Dim hyoji_time As String = mUMA_RACE(65)
                If hyoji_time = "0000" Then
                    If mUMA_RACE(1) = "B" OrElse mUMA_RACE(1) = "A" OrElse mUMA_RACE(1) = "7" Then
                        hyoji_time = "8888"
                    End If
                End If
                hyoji_time = hyoji_time.Insert(3, ".")
                Dim itimedecimal As Decimal
                Dim h_time As String = ""
                ' Unlike the later conversions, a failure here clears both tables and leaves the
                ' method entirely. The CSV and Excel steps are skipped, and the grid stays empty.
                If IsNumeric(hyoji_time) Then
                    itimedecimal = CType(hyoji_time, Decimal)
                Else
                    Emes = "7:タイム差の数値変換エラー"
                    dt.Clear()
                    dt.Dispose()
                    dt = Nothing
                    dt3.Clear()
                    dt3.Dispose()
                    dt3 = Nothing
                    Exit Sub
                End If
                ' The "ラ" and "害" characters are removed from the looked-up name before it is
                ' stored as 競争種.
                Dim clas As String = objCodeConv.GetCodeName("2005", mRACE(24), "2")
                clas = clas.Replace("ラ", "")
                clas = clas.Replace("害", "")

                ' "オープン" is shortened to "OP" and "別" is removed from the stored class text.
                Dim Kurasu As String = dr("Kurasu")
                Kurasu = Kurasu.Replace("オープン", "OP")
                Kurasu = Kurasu.Replace("別", "")

                ' Odds are stored with one implied decimal place, so "0123" becomes "012.3", which
                ' is 12.3.
                Dim hyoujitansho As String = mUMA_RACE(51).Insert(3, ".")
                Dim hyoujitansho2 As Decimal
                If IsNumeric(hyoujitansho) Then
                    hyoujitansho2 = CType(hyoujitansho, Decimal)
                Else
                    Emes = "7:オッズの数値変換エラー"
                    ' GoTo OWA skips building this row but keeps the loop going. Emes keeps the
                    ' last such message even when later rows succeed.
                    GoTo OWA
                End If
                ' Weight gets its point after two digits, so "550" becomes "55.0", which is 55.0.
                Dim hyojikinryo As String = mUMA_RACE(25).Insert(2, ".")
                Dim hyojikinryo2 As Decimal
                If IsNumeric(hyojikinryo) Then
                    hyojikinryo2 = CType(hyojikinryo, Decimal)
                Else
                    Emes = "7:斤量の数値変換エラー"
                    GoTo OWA
                End If
                ' The same one-decimal odds rule applies to the p-side record: "0045" becomes 4.5.
                Dim hyoujitansho3 As String = mpUMA_RACE(51).Insert(3, ".")
                Dim hyoujitansho4 As Decimal
                If IsNumeric(hyoujitansho3) Then
                    hyoujitansho4 = CType(hyoujitansho3, Decimal)
                Else
                    Emes = "7:Piオッズの数値変換エラー"
                    GoTo OWA
                End If
                Dim hyojikinryo3 As String = mpUMA_RACE(25).Insert(2, ".")
                Dim hyojikinryo4 As Decimal
                If IsNumeric(hyojikinryo3) Then
                    hyojikinryo4 = CType(hyojikinryo3, Decimal)
                Else
                    Emes = "7:Pi斤量の数値変換エラー"
                    GoTo OWA
                End If
                ' The p-side time gets the same three-digit point insertion, but without the
                ' "0000" to "8888" substitution used for the RACE side.
                Dim hyoji_time3 As String = mpUMA_RACE(65).Insert(3, ".")
                Dim hyoji_time4 As Decimal
                If IsNumeric(hyoji_time3) Then
                    hyoji_time4 = CType(hyoji_time3, Decimal)
                Else
                    Emes = "7:Piタイム差の数値変換エラー"
                    GoTo OWA
                End If

                ' Only the first four characters of interval are stored. Everything after them is
                ' split on commas so that positions 37 and 38 can fill 古勝 and 古条勝.
                Dim intsp As String = Microsoft.VisualBasic.Left(CType(dr("interval"), String), 4)
                Dim intsp2() As String = dr("interval").Substring(4).Split(","c)

                ' dt3 receives the row only at the Rows.Add below, so a skipped row leaves nothing
                ' partial in the table.
                dr3 = dt3.NewRow

                ' The Piレース名 value drops trailing padding from the fixed-width field. Piグレード is
                ' looked up with code table "2003" from field 22.
                dr3("Pi年") = mpRACE(3)
                dr3("Pi月日") = mpRACE(4)
                dr3("Piレース名") = mpRACE(11).TrimEnd()
                dr3("Piグレード") = objCodeConv.GetCodeName("2003", mpRACE(22), "1")

                dr3("馬名") = mpUMA_RACE(12).TrimEnd()
                ' Only the first character of the looked-up name is kept here, whereas Pi性 below
                ' stores the full name.
                dr3("性") = Microsoft.VisualBasic.Left(objCodeConv.GetCodeName("2202", mUMA_RACE(14), "1"), 1)
                ' A string such as "03" is converted by the Int32 column to 3.
                dr3("齢") = mUMA_RACE(17)
                dr3("itu") = dr("itu")
                dr3("rNo") = dr("rNo")
                dr3("rrNo") = dr("rrNo")

                dr3("年") = mRACE(3)
                dr3("月日") = mRACE(4)

                dr3("回") = mRACE(6)
                ' Venue, weather, track condition and margin each come from their own GetCodeName
                ' table. RACE and pRACE use the same tables and field positions.
                dr3("場") = objCodeConv.GetCodeName("2001", mRACE(5), "3")
                dr3("日目") = mRACE(7)
                dr3("天候") = objCodeConv.GetCodeName("2011", mRACE(64), "1")
                dr3("Rn") = mRACE(8)
                dr3("レース名") = mRACE(11).TrimEnd()
                dr3("競争種") = clas
                ' Like 性, only the first character of the looked-up name is kept.
                dr3("重") = Microsoft.VisualBasic.Left(objCodeConv.GetCodeName("2008", mRACE(26), "1"), 1)

                dr3("Kurasu") = Kurasu
                dr3("KN") = dr("KurasuNo")
                dr3("性制") = Ubakei
                dr3("頭") = mRACE(61)
                dr3("枠") = mUMA_RACE(9)
                dr3("番") = mUMA_RACE(10)
                dr3("オッズ") = hyoujitansho2
                dr3("人") = mUMA_RACE(52)
                dr3("着") = mUMA_RACE(40)

                dr3("騎手") = mUMA_RACE(31)
                dr3("斤量") = hyojikinryo2

                dr3("距離") = mRACE(33)

                ' Both condition fields, 65 and 66, use code table "2010", one for each surface
                ' column.
                dr3("馬場siba") = objCodeConv.GetCodeName("2010", mRACE(65), "1")
                dr3("馬場da") = objCodeConv.GetCodeName("2010", mRACE(66), "1")

                dr3("タイム") = mUMA_RACE(43)
                dr3("タイム差") = itimedecimal
                dr3("着差") = objCodeConv.GetCodeName("2102", mUMA_RACE(44), "2")
                dr3("1c") = mUMA_RACE(47)
                dr3("2c") = mUMA_RACE(48)
                dr3("3c") = mUMA_RACE(49)
                dr3("4c") = mUMA_RACE(50)
                ' The field indexes run 93, 95, 94, 96 for 前半3F, 後半3F, 前半4F and 後半4F. They do not
                ' follow the order of the columns.
                dr3("前半3F") = mRACE(93)
                dr3("後半3F") = mRACE(95)
                dr3("前半4F") = mRACE(94)
                dr3("後半4F") = mRACE(96)
                dr3("上り4") = mUMA_RACE(57)
                dr3("上り3") = mUMA_RACE(58)
                dr3("馬体重") = mUMA_RACE(35)
                dr3("符号") = mUMA_RACE(36)
                dr3("増減差") = mUMA_RACE(37)
                dr3("days") = dr("days")
                dr3("interval") = intsp
                dr3("L3f") = dr("L3f")
                dr3("L3fJyuni") = dr("L3fJyuni")
                dr3("L3fJyuniS") = dr("L3fJyuniS")
                dr3("Time5s") = dr("Time5s")
                dr3("上重賞") = dr("Uezyuu")
                dr3("３重賞") = dr("Sazyu")
                dr3("２重賞") = dr("Nizyu")
                dr3("GN重賞") = dr("GNzyu")

                ' Unlike 性, the full looked-up name is stored here.
                dr3("Pi性") = objCodeConv.GetCodeName("2202", mpUMA_RACE(14), "1")
                dr3("Pi齢") = mpUMA_RACE(17)
                dr3("Pi着") = mpUMA_RACE(40)
                dr3("Piオッズ") = hyoujitansho4
                dr3("Pi人") = mpUMA_RACE(52)
                dr3("Pi回") = mpRACE(6)
                dr3("Pi場") = objCodeConv.GetCodeName("2001", mpRACE(5), "3")
                dr3("Pi日目") = mpRACE(7)
                dr3("Pi天候") = objCodeConv.GetCodeName("2011", mpRACE(64), "1")
                dr3("PiRn") = mpRACE(8)
                dr3("Pi頭") = mpRACE(61)
                dr3("Pi枠") = mpUMA_RACE(9)
                dr3("Pi番") = mpUMA_RACE(10)
                dr3("Pi騎手") = mpUMA_RACE(31)
                dr3("Pi斤量") = hyojikinryo4
                dr3("Pi距離") = mpRACE(33)
                dr3("Pi馬場siba") = objCodeConv.GetCodeName("2010", mpRACE(65), "1")
                dr3("Pi馬場da") = objCodeConv.GetCodeName("2010", mpRACE(66), "1")
                dr3("Piタイム") = mpUMA_RACE(43)
                dr3("Piタイム差") = hyoji_time4
                dr3("Pi着差") = objCodeConv.GetCodeName("2102", mpUMA_RACE(44), "2")
                dr3("Pi1c") = mpUMA_RACE(47)
                dr3("Pi2c") = mpUMA_RACE(48)
                dr3("Pi3c") = mpUMA_RACE(49)
                dr3("Pi4c") = mpUMA_RACE(50)
                dr3("Pi前半3F") = mpRACE(93)
                dr3("Pi後半3F") = mpRACE(95)
                dr3("Pi前半4F") = mpRACE(94)
                dr3("Pi後半4F") = mpRACE(96)
                dr3("Pi上り4") = mpUMA_RACE(57)
                dr3("Pi上り3") = mpUMA_RACE(58)
                dr3("Pi馬体重") = mpUMA_RACE(35)
                dr3("Pi符号") = mpUMA_RACE(36)
                dr3("Pi増減差") = mpUMA_RACE(37)
                dr3("年馬名") = dr("nenBamei")
                ' intsp2 needs at least 39 elements, or this line throws and ends the method.
                dr3("古勝") = intsp2(37)
                dr3("古条勝") = intsp2(38)

                dt3.Rows.Add(dr3)
' Both added and skipped rows reach here. Elapsed.ToString gives "hh:mm:ss.fffffff", and Mid from
' character 4 for 5 characters keeps "mm:ss", so "00:01:23.4567890" shows "01:23". DoEvents lets
' the form repaint during the loop.
OWA:
                Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                System.Windows.Forms.Application.DoEvents()

            Next dr

            ' The source table is not needed after the loop, because every value has been copied
            ' into dt3.
            dt.Clear()
            dt.Dispose()
            ' The Pickcsv folder must already exist. Deleting a missing file is harmless, but a
            ' missing folder throws here.
            System.IO.File.Delete(Application.StartupPath & "\Pickcsv\Pick.csv")
            ' GetEncoding is a shared method reached through the variable. For UTF-8, StreamWriter
            ' writes a byte-order mark at the start of the file.
            Dim enc As Encoding = enc.GetEncoding("utf-8")
            Dim filePath As String = Application.StartupPath & "\Pickcsv\Pick.csv"
            ' False means any existing file is overwritten, not appended to.
            Dim file As New StreamWriter(filePath, False, enc)

            Dim colCount As Integer = dt3.Columns.Count
            Dim LastColIndex As Integer = colCount - 1

            Dim i As Integer

            ' The header row puts each column name in double quotes, with a comma after every name
            ' except the last.
            For i = 0 To colCount - 1

                Dim colName As String = dt3.Columns(i).ColumnName

                colName = """" + colName + """"
                file.Write(colName)
                If LastColIndex > i Then
                    file.Write(","c)
                End If
            Next i

            file.Write(vbCrLf)

            Dim rows As DataRow
            For Each rows In dt3.Rows

                For i = 0 To colCount - 1

                    ' DBNull becomes an empty string. Decimal and Int32 values use their ToString
                    ' text.
                    Dim row As String = rows(i).ToString

                    row = """" + row + """"
                    file.Write(row)
                    If LastColIndex > i Then
                        file.Write(","c)
                    End If
                Next i

                file.Write(vbCrLf)
                Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                System.Windows.Forms.Application.DoEvents()
            Next
            ' Close flushes the buffered text to disk.
            file.Close()
            file.Dispose()
            ' The Excel step below reads from this DataSource, so binding must happen first.
            DataGridView1.DataSource = dt3

            ' Excel

            Dim ExcelApp As Object = Nothing
            Dim ExcelBooks As Object = Nothing
            Dim ExcelBook As Object = Nothing
            Dim ExcelSheets As Object = Nothing
            Dim ExcelCells As Object = Nothing
            Dim ExcelRange As Object = Nothing

            Dim ExcelStartPos As Object = Nothing
            Dim ExcelEndPos As Object = Nothing
            Dim rowIndex As Integer
            Dim colIndex As Integer
            Dim rowInd As Integer

            ' Excel is fed from a copy of the bound table, so the grid's own table is not used
            ' while the sheet is filled.
            dt3 = CType(DataGridView1.DataSource, DataTable).Copy
            Try
                ' Excelの準備
                ExcelApp = CreateObject("Excel.Application")
                ExcelBooks = ExcelApp.Workbooks
                ExcelBook = ExcelApp.Workbooks.Add
                ExcelSheets = ExcelBook.WorkSheets(1)

                ExcelCells = ExcelSheets.Cells        'セル作成

                ' The array bounds give Rows.Count+1 by 2 slots. Only column 0 is filled, and the
                ' same buffer is refilled for each column.
                Dim mVal(dt3.Rows.Count, 1) As Object

                rowIndex = 1 '行
                colIndex = 1 '列
                For colIndex = 1 To dt3.Columns.Count
                    rowIndex = 1
                    Dim caption As DataColumn = dt3.Columns(colIndex - 1)
                    ' Row 1 of the sheet holds the column names, and data starts at row 2.
                    ExcelCells(rowIndex, colIndex).value = caption.ColumnName

                    rowIndex = rowIndex + 1

                    '###配列セット
                    For rowInd = 0 To dt3.Rows.Count - 1
                        ' Every value goes to Excel as text from String.Format. DBNull gives "".
                        mVal(rowInd, 0) = String.Format("{0}", dt3.Rows(rowInd)(colIndex - 1))
                    Next

                    ExcelStartPos = ExcelCells(rowIndex, colIndex)
                    ' With 3 data rows and column 5, the range runs from cell (2,5) to cell (4,5).
                    ExcelEndPos = ExcelCells(rowIndex + dt3.Rows.Count - 1, colIndex)
                    ExcelRange = ExcelSheets.Range(ExcelStartPos, ExcelEndPos)

                    ' The switch is on the DataTable column type, not on each value. String
                    ' columns get text format "@" so that codes such as "0012" keep their leading
                    ' zeros. Int32 and Decimal columns keep Excel's default format.
                    Select Case System.Type.GetTypeCode(caption.DataType)
                        Case TypeCode.String
                            ExcelRange.NumberFormatLocal = "@"

                        Case TypeCode.DateTime
                            ExcelRange.NumberFormatLocal = "yyyy/mm/dd"
                    End Select


                    ' The range is one column of Rows.Count rows, so only that part of the buffer
                    ' is written. With no rows it would reach back over the header.
                    If dt3.Rows.Count > 0 Then ExcelRange.value = mVal

                    Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                    System.Windows.Forms.Application.DoEvents()

                Next

                ' Every column is auto-fitted after all the data is in, so widths match the final
                ' contents.
                ExcelCells.EntireColumn.AutoFit()       ' カラムオートフィット

                ' UsedRange covers the header and all data. LineStyle 1 draws continuous borders
                ' on every cell.
                ExcelRange = ExcelSheets.UsedRange       ' 罫線設定
                ExcelRange.Borders.LineStyle = 1

                ' Excel is left running and visible for the user, and the workbook is neither
                ' saved nor closed.
                ExcelApp.Visible = True

            Catch ex As Exception
                ' 例外が発生した時の処理
                If ExcelApp IsNot Nothing Then
                    ' Turning alerts off lets Quit close the unsaved workbook without a prompt.
                    ' Throw then hands the error to the outer Catch.
                    ExcelApp.DisplayAlerts = False
                    ExcelApp.Quit()
                End If
                Throw
            Finally

                ' The Finally block releases each COM reference that was obtained. The variables
                ' hold only the last column's start, end and range objects.
                If ExcelStartPos IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelStartPos)
                End If
                If ExcelEndPos IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelEndPos)
                End If
                If ExcelRange IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelRange)
                End If
                If ExcelCells IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelCells)
                End If
                If ExcelSheets IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelSheets)
                End If
                If ExcelBooks IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelBooks)
                End If
                If ExcelBook IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelBook)
                End If
                If ExcelApp IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)
                End If

                ' The forced collection lets any remaining runtime-callable wrappers be finalized,
                ' so their Excel references are dropped.
                GC.Collect()

            End Try

        Catch ex As Exception
            ' Only the message is kept. The stack trace and the exception type are discarded.
            Emes = ex.Message
        End Try

    End Sub
End Class
