' Reads every row of pUMA_RACEm from a working SQLite file, where each row holds four
' comma-separated records plus ready-made fields, and flattens each one into a wide DataTable row.
' The first column block comes from the RACE and UMA_RACE records, and the Pi-prefixed block comes
' from pRACE and pUMA_RACE. Fields are taken by fixed zero-based position, numeric text gets an
' implied decimal point, and codes become display text through objCodeConv or local Select Case
' tables. The finished table is bound to DataGridView1, and a copy is then written column by
' column into a new Excel workbook through late-bound COM. Any failure leaves only a message in
' Emes and keeps the database file, which is deleted only after a full run.
Imports System.IO
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 過去情報集計（UMA_RACEm,SE_RACEm,RACEm）
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Testnow7b()

        ' Every Exit Try below jumps straight to the outer End Try from inside the loop, so grid
        ' binding, the Excel export and the file delete are all skipped, and only Emes reports
        ' what went wrong.
        Try
            'DB接続
            Dim DT As New DataTable
            ' The DataSet owns the filled table, and DT is pointed at it after Fill, so the empty
            ' table created above is simply replaced.
            Dim DS As New DataSet
            Dim sql As String
            ' The relative file name resolves against the working directory, while the delete at
            ' the end builds its path from Application.StartupPath, so both name the same file
            ' because Form1 makes the startup folder the working directory at start.
            Using Cn As New SQLite.SQLiteConnection("Data Source=sKakoJyu.db")
                Cn.Open()
                ' This ordering is the order of the output rows in both the grid and the workbook.
                sql = "SELECT * FROM pUMA_RACEm ORDER BY pYear, pMonthDay, pUmaban, pKettoNum"
                Dim da As New SQLiteDataAdapter(sql, Cn)
                da.Fill(DS, "KORE")
                DT = DS.Tables("KORE")
                da.Dispose()
            End Using

            ' Columns added without a type hold strings. The Int32 and Decimal columns convert the
            ' string fields assigned to them, and a field that cannot convert throws, which ends
            ' in the outer Catch. The order of the Add calls is also the left-to-right column
            ' order in Excel.
            Dim pDT As New DataTable
            '通常項目
            pDT.Columns.Add("Pi年")
            pDT.Columns.Add("Pi月日")
            pDT.Columns.Add("Piレース名")
            pDT.Columns.Add("Piグレード")
            pDT.Columns.Add("馬名")
            pDT.Columns.Add("性")
            pDT.Columns.Add("齢", System.Type.GetType("System.Int32"))

            pDT.Columns.Add("itu")
            pDT.Columns.Add("rNo")
            pDT.Columns.Add("rrNo")

            pDT.Columns.Add("年")
            pDT.Columns.Add("月日")
            pDT.Columns.Add("回", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("場")
            pDT.Columns.Add("日目", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("天候")
            pDT.Columns.Add("Rn", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("レース名")
            pDT.Columns.Add("競争種")
            pDT.Columns.Add("重")
            pDT.Columns.Add("Kurasu")
            pDT.Columns.Add("KN")
            pDT.Columns.Add("性制")
            pDT.Columns.Add("頭", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("枠", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("番", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("オッズ", System.Type.GetType("System.Decimal"))
            pDT.Columns.Add("人", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("着", System.Type.GetType("System.Int32"))

            pDT.Columns.Add("騎手")
            pDT.Columns.Add("斤量", System.Type.GetType("System.Decimal"))

            pDT.Columns.Add("距離")
            pDT.Columns.Add("馬場siba")
            pDT.Columns.Add("馬場da")
            pDT.Columns.Add("タイム")
            pDT.Columns.Add("タイム差", System.Type.GetType("System.Decimal"))
            pDT.Columns.Add("着差")

            pDT.Columns.Add("1c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("2c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("3c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("4c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("前半3F")
            pDT.Columns.Add("後半3F")
            pDT.Columns.Add("前半4F")
            pDT.Columns.Add("後半4F")

            pDT.Columns.Add("上り4")
            pDT.Columns.Add("上り3")

            pDT.Columns.Add("馬体重")
            pDT.Columns.Add("符号")
            pDT.Columns.Add("増減差")

            pDT.Columns.Add("days")
            pDT.Columns.Add("interval")

            pDT.Columns.Add("L3f")
            pDT.Columns.Add("L3fJyuni")
            pDT.Columns.Add("L3fJyuniS")
            pDT.Columns.Add("Time5s")

            pDT.Columns.Add("上重賞")
            pDT.Columns.Add("３重賞")
            pDT.Columns.Add("２重賞")
            pDT.Columns.Add("GN重賞")



            '比較項目
            pDT.Columns.Add("Pi性")
            pDT.Columns.Add("Pi齢", System.Type.GetType("System.Int32"))

            pDT.Columns.Add("Pi着", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Piオッズ", System.Type.GetType("System.Decimal"))
            pDT.Columns.Add("Pi人", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi回", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi場")
            pDT.Columns.Add("Pi日目", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi天候")
            pDT.Columns.Add("PiRn", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi競争種")
            pDT.Columns.Add("Pi重")
            pDT.Columns.Add("PiKurasu")
            pDT.Columns.Add("PiKN")
            pDT.Columns.Add("Pi性制")
            pDT.Columns.Add("Pi頭", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi枠", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi番", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi騎手")
            pDT.Columns.Add("Pi斤量", System.Type.GetType("System.Decimal"))

            pDT.Columns.Add("Pi距離")
            pDT.Columns.Add("Pi馬場siba")
            pDT.Columns.Add("Pi馬場da")
            pDT.Columns.Add("Piタイム")
            pDT.Columns.Add("Piタイム差", System.Type.GetType("System.Decimal"))
            pDT.Columns.Add("Pi着差")

            pDT.Columns.Add("Pi1c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi2c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi3c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi4c", System.Type.GetType("System.Int32"))
            pDT.Columns.Add("Pi前半3F")
            pDT.Columns.Add("Pi後半3F")
            pDT.Columns.Add("Pi前半4F")
            pDT.Columns.Add("Pi後半4F")

            pDT.Columns.Add("Pi上り4")
            pDT.Columns.Add("Pi上り3")

            pDT.Columns.Add("Pi馬体重")
            pDT.Columns.Add("Pi符号")
            pDT.Columns.Add("Pi増減差")

            ' The columns from 年馬名 onward come from the ready-made query columns and from the
            ' interval text, not from the four records.
            pDT.Columns.Add("年馬名")


            pDT.Columns.Add("古勝")
            pDT.Columns.Add("古条勝")

            pDT.Columns.Add("追加データ")

            ' Each source row yields exactly one output row, and nothing is filtered or merged.
            For Each rows As DataRow In DT.Rows

                Dim PRACE As String = rows("pRACE")
                ' Each apostrophe is doubled before splitting, so any text field containing one is
                ' stored in the doubled form.
                If PRACE.IndexOf("'"c) > -1 Then PRACE = PRACE.Replace("'", "''")
                ' Every record is indexed up to position 96. A record with fewer fields throws
                ' IndexOutOfRangeException, and the outer Catch turns that into Emes.
                Dim PraceLn() As String = PRACE.Split(New Char() {","c})

                Dim PUma_RACE As String = rows("pUMA_RACE")
                If PUma_RACE.IndexOf("'"c) > -1 Then PUma_RACE = PUma_RACE.Replace("'", "''")
                Dim PUmaRaceLn() As String = PUma_RACE.Split(New Char() {","c})

                Dim SERACE As String = rows("UMA_RACE")
                If SERACE.IndexOf("'"c) > -1 Then SERACE = SERACE.Replace("'", "''")
                Dim lSERACE() As String = SERACE.Split(New Char() {","c})

                'sRACEm
                Dim rRACE As String = rows("RACE")
                If rRACE.IndexOf("'"c) > -1 Then rRACE = rRACE.Replace("'", "''")
                Dim lrRACE() As String = rRACE.Split(New Char() {","c})

                '性
                Dim seibetu As String
                ' Only the second character of field 25 is tested after trimming. For example,
                ' "14" gives "4" and so 牡牝, while an empty or one-character field gives "" and
                ' falls through to "er".
                Select Case Mid(lrRACE(25).TrimEnd(), 2, 1)
                    Case "4"
                        seibetu = "牡牝"
                    Case "2"
                        seibetu = "牝"
                    Case "3"
                        seibetu = "牡セ"
                    Case "1"
                        seibetu = "牡"
                    Case "0"
                        seibetu = "なし"
                    Case Else
                        seibetu = "er"
                End Select
                Dim seibetu2 As String
                ' The comparison race uses the same mapping on its own field 25.
                Select Case Mid(PraceLn(25).TrimEnd(), 2, 1)
                    Case "4"
                        seibetu2 = "牡牝"
                    Case "2"
                        seibetu2 = "牝"
                    Case "3"
                        seibetu2 = "牡セ"
                    Case "1"
                        seibetu2 = "牡"
                    Case "0"
                        seibetu2 = "なし"
                    Case Else
                        seibetu2 = "er"
                End Select

                ' Field 65 of UMA_RACE is the time difference. A value of "0000" is replaced by
                ' "8888" only when field 1 is "A", "B" or "7", so the time difference of those
                ' entries reads 888.8 after the point is inserted.
                Dim tm As String = lSERACE(65)
                If tm = "0000" Then
                    If lSERACE(1) = "B" Or lSERACE(1) = "A" Or lSERACE(1) = "7" Then
                        '取消や競走中止は8888とする
                        tm = "8888"
                    End If
                End If
                ' Field 65 carries one implied decimal place. For example, "0123" becomes "012.3",
                ' which converts to 12.3. A field shorter than three characters makes Insert
                ' throw.
                tm = tm.Insert(3, ".")
                Dim STM As Decimal
                If IsNumeric(tm) Then
                    STM = CDec(tm)
                Else
                    ' Only this failure branch clears and disposes both tables before leaving. The
                    ' later conversion failures just set Emes and exit.
                    Emes = "7:タイム差の数値変換エラー"
                    DT.Clear()
                    DT.Dispose()
                    DT = Nothing
                    pDT.Clear()
                    pDT.Dispose()
                    pDT = Nothing
                    Exit Try
                End If

                'レース名（距離）
                Dim RN As String = objCodeConv.GetCodeName("2005", lrRACE(24), "2")
                ' Every ラ and 害 character is stripped from the name looked up for field 24 before
                ' it is stored in 競争種. RNS gets the same treatment for the comparison race.
                RN = RN.Replace("ラ", "")
                RN = RN.Replace("害", "")
                Dim RNS As String = objCodeConv.GetCodeName("2005", PraceLn(24), "2")
                RNS = RNS.Replace("ラ", "")
                RNS = RNS.Replace("害", "")

                ' Kurasu comes ready-made from the query and is shortened the same way as GOE
                ' further down. For example, "オープン特別" becomes "OP特".
                Dim KOKR As String = rows("Kurasu")
                KOKR = KOKR.Replace("オープン", "OP")
                KOKR = KOKR.Replace("別", "")


                ' Odds use the same one-decimal layout as the time. For example, "0123" becomes
                ' "012.3", which is 12.3.
                Dim oddss As String = lSERACE(51).Insert(3, ".")
                Dim odds As Decimal
                If IsNumeric(oddss) Then
                    odds = CDec(oddss)
                Else
                    Emes = "7:オッズの数値変換エラー"
                    Exit Try
                End If
                ' The weight field has its point after two digits. For example, "570" becomes
                ' "57.0", which is 57.0.
                Dim kinn As String = lSERACE(25).Insert(2, ".")
                Dim kin As Decimal
                If IsNumeric(kinn) Then
                    kin = CDec(kinn)
                Else
                    Emes = "7:斤量の数値変換エラー"
                    Exit Try
                End If

                '比較
                'オッズ
                Dim Poddss As String = PUmaRaceLn(51).Insert(3, ".")
                ' The comparison odds, weight and time use the same layouts from PUmaRaceLn fields
                ' 51, 25 and 65. The comparison time has no "0000" to "8888" substitution, so
                ' "0000" simply becomes 0.
                Dim Podds As Decimal
                If IsNumeric(Poddss) Then
                    Podds = CDec(Poddss)
                Else
                    Emes = "7:Piオッズの数値変換エラー"
                    Exit Try
                End If
                '斤量
                Dim Pkinn As String = PUmaRaceLn(25).Insert(2, ".")
                Dim Pkin As Decimal
                If IsNumeric(Pkinn) Then
                    Pkin = CDec(Pkinn)
                Else
                    Emes = "7:Pi斤量の数値変換エラー"
                    Exit Try
                End If

                'タイム
                Dim Ptms As String = PUmaRaceLn(65).Insert(3, ".")
                Dim PTM As Decimal
                If IsNumeric(Ptms) Then
                    PTM = CDec(Ptms)
                Else
                    Emes = "7:Piタイム差の数値変換エラー"
                    Exit Try
                End If

                'レース名小さい括り
                '重賞と条件クラスはGNO、賞金
                Dim GOE As String = PraceLn(22)
                ' SYOKIN, taken from field 31 of the comparison race, matters only when the grade
                ' letter is "E" or is not one of the listed letters.
                Dim SYOKIN As String = PraceLn(31)
                Dim KNO As String
                ' GOE starts as the grade letter from field 22. The letters A–D, F–H and L map
                ' directly to a label and a KNO. "E" picks special-race labels with KNO 06 or
                ' 11–27 by SYOKIN, and any other letter picks plain labels with KNO 07 or 31–47.
                ' An unmatched SYOKIN gives "er" with KNO 98 or 99. For example, "E" with "004"
                ' gives "400万特別" and KNO "20".
                Select Case GOE
                    Case "A"
                        GOE = "G1"
                        KNO = "01"
                    Case "B"
                        GOE = "G2"
                        KNO = "02"
                    Case "C"
                        GOE = "G3"
                        KNO = "03"
                    Case "D"
                        GOE = "G"
                        KNO = "04"
                    Case "E"
                        GOE = "特別競走"
                        '特別競走の時賞金を加える
                        Select Case SYOKIN
                            Case "001"
                                GOE = "100万特"
                                KNO = "23"
                            Case "002"
                                GOE = "200万特"
                                KNO = "22"
                            Case "003"
                                GOE = "300万特"
                                KNO = "21"
                            Case "004"
                                GOE = "400万特別"
                                KNO = "20"
                            Case "005"
                                GOE = "500万特別"
                                KNO = "19"

                            Case "006"
                                GOE = "600万特"
                                KNO = "18"
                            Case "007"
                                GOE = "700万特"
                                KNO = "17"
                            Case "008"
                                GOE = "800万特"
                                KNO = "16"
                            Case "009"
                                GOE = "900万特別"
                                KNO = "15"
                            Case "010"
                                GOE = "1000万特別"
                                KNO = "14"

                            Case "014"
                                GOE = "1400万特別"
                                KNO = "13"
                            Case "015"
                                GOE = "1500万特別"
                                KNO = "12"
                            Case "016"
                                GOE = "1600万特別"
                                KNO = "11"

                            Case "701"
                                GOE = "新馬特"
                                KNO = "24"
                            Case "702"
                                GOE = "未出走特"
                                KNO = "25"
                            Case "703"
                                GOE = "未勝利特"
                                KNO = "26"
                            Case "999"
                                GOE = "オープン特別"
                                KNO = "06"
                            Case "000"
                                GOE = "海地特別"
                                KNO = "27"

                            Case Else
                                '単にオープン競
                                GOE = "er"
                                KNO = "98" 'no
                        End Select
                    Case "F"
                        GOE = "JG1"
                        KNO = "51"
                    Case "G"
                        GOE = "JG2"
                        KNO = "52"
                    Case "H"
                        GOE = "JG3"
                        KNO = "53"
                    Case "L"
                        GOE = "リステッド"
                        KNO = "05"
                    Case Else
                        '賞金
                        Select Case SYOKIN
                            Case "001"
                                GOE = "100万"
                                KNO = "43"
                            Case "002"
                                GOE = "200万"
                                KNO = "42"
                            Case "003"
                                GOE = "300万"
                                KNO = "41"
                            Case "004"
                                GOE = "400万"
                                KNO = "40"
                            Case "005"
                                GOE = "500万"
                                KNO = "39"
                            Case "006"
                                GOE = "600万"
                                KNO = "38"
                            Case "007"
                                GOE = "700万"
                                KNO = "37"
                            Case "008"
                                GOE = "800万"
                                KNO = "36"
                            Case "009"
                                GOE = "900万"
                                KNO = "35"
                            Case "010"
                                GOE = "1000万"
                                KNO = "34"
                            Case "014"
                                GOE = "1400万"
                                KNO = "33"
                            Case "015"
                                GOE = "1500万"
                                KNO = "32"
                            Case "016"
                                GOE = "1600万"
                                KNO = "31"
                            Case "701"
                                GOE = "新馬"
                                KNO = "44"
                            Case "702"
                                GOE = "未出走"
                                KNO = "45"
                            Case "703"
                                GOE = "未勝利"
                                KNO = "46"
                            Case "999"
                                GOE = "オープン平"
                                KNO = "07"
                            Case "000"
                                GOE = "海地"
                                KNO = "47"

                            Case Else
                                '単にオープン競
                                GOE = "er"
                                KNO = "99" 'no
                        End Select
                End Select
                ' This shortening runs after every branch. For example, "オープン特別" becomes "OP特",
                ' "400万特別" becomes "400万特" and "オープン平" becomes "OP平".
                GOE = GOE.Replace("オープン", "OP")
                GOE = GOE.Replace("別", "")

                ' The interval text is split into its first four characters and the
                ' comma-separated remainder. Left returns the whole string when it is shorter, but
                ' Substring(4) throws when the text has fewer than four characters.
                Dim Ttb1 As String = Strings.Left(rows("interval"), 4)
                Dim Ttb2 As String = rows("interval").Substring(4)
                Dim Tta() As String = Ttb2.Split(New Char() {","c})

                ' NewRow only takes the table's schema. The row joins pDT at the Rows.Add call
                ' after all fields are set.
                Dim DR As DataRow = pDT.NewRow()

                DR("Pi年") = PraceLn(3)
                DR("Pi月日") = PraceLn(4)
                DR("Piレース名") = PraceLn(11).TrimEnd()
                ' The grade name is looked up from the raw letter in field 22, not from the GOE
                ' label derived above.
                DR("Piグレード") = objCodeConv.GetCodeName("2003", PraceLn(22), "1")

                DR("馬名") = PUmaRaceLn(12).TrimEnd()
                ' Only the first character of the looked-up name is kept here, whereas Pi性 below
                ' keeps the whole name.
                DR("性") = Strings.Left(objCodeConv.GetCodeName("2202", lSERACE(14), "1"), 1)
                DR("齢") = lSERACE(17)

                DR("itu") = rows("itu")
                DR("rNo") = rows("rNo")
                DR("rrNo") = rows("rrNo")


                DR("年") = lrRACE(3)
                DR("月日") = lrRACE(4)
                DR("回") = lrRACE(6)
                ' The third argument to GetCodeName differs by field ("1", "2" or "3") and is
                ' passed exactly as the other lookups use it.
                DR("場") = objCodeConv.GetCodeName("2001", lrRACE(5), "3")
                DR("日目") = lrRACE(7)
                DR("天候") = objCodeConv.GetCodeName("2011", lrRACE(64), "1")
                DR("Rn") = lrRACE(8)
                DR("レース名") = lrRACE(11).TrimEnd()
                DR("競争種") = RN
                DR("重") = Strings.Left(objCodeConv.GetCodeName("2008", lrRACE(26), "1"), 1)
                DR("Kurasu") = KOKR
                DR("KN") = rows("KurasuNo")
                DR("性制") = seibetu
                DR("頭") = lrRACE(61)
                DR("枠") = lSERACE(9)
                DR("番") = lSERACE(10)
                ' The decimals parsed above are stored here, while the other typed columns convert
                ' their raw string fields on assignment.
                DR("オッズ") = odds
                DR("人") = lSERACE(52)
                DR("着") = lSERACE(40)

                DR("騎手") = lSERACE(31)
                DR("斤量") = kin

                DR("距離") = lrRACE(33)

                DR("馬場siba") = objCodeConv.GetCodeName("2010", lrRACE(65), "1")
                DR("馬場da") = objCodeConv.GetCodeName("2010", lrRACE(66), "1")
                DR("タイム") = lSERACE(43)
                DR("タイム差") = STM
                DR("着差") = objCodeConv.GetCodeName("2102", lSERACE(44), "2")

                DR("1c") = lSERACE(47)
                DR("2c") = lSERACE(48)
                DR("3c") = lSERACE(49)
                DR("4c") = lSERACE(50)
                DR("前半3F") = lrRACE(93)
                DR("後半3F") = lrRACE(95)
                DR("前半4F") = lrRACE(94)
                DR("後半4F") = lrRACE(96)

                DR("上り4") = lSERACE(57)
                DR("上り3") = lSERACE(58)

                DR("馬体重") = lSERACE(35)
                DR("符号") = lSERACE(36)
                DR("増減差") = lSERACE(37)

                DR("days") = rows("days")
                ' Only the four-character head of interval is kept in this column. The remainder
                ' feeds 古勝, 古条勝 and 追加データ.
                DR("interval") = Ttb1

                DR("L3f") = rows("L3f")
                DR("L3fJyuni") = rows("L3fJyuni")
                DR("L3fJyuniS") = rows("L3fJyuniS")
                DR("Time5s") = rows("Time5s")

                DR("上重賞") = rows("Uezyuu")
                DR("３重賞") = rows("Sazyu")
                DR("２重賞") = rows("Nizyu")
                DR("GN重賞") = rows("GNzyu")

                DR("Pi性") = objCodeConv.GetCodeName("2202", PUmaRaceLn(14), "1")
                DR("Pi齢") = PUmaRaceLn(17)

                DR("Pi着") = PUmaRaceLn(40)
                DR("Piオッズ") = Podds
                DR("Pi人") = PUmaRaceLn(52)
                DR("Pi回") = PraceLn(6)
                DR("Pi場") = objCodeConv.GetCodeName("2001", PraceLn(5), "3")
                DR("Pi日目") = PraceLn(7)
                DR("Pi天候") = objCodeConv.GetCodeName("2011", PraceLn(64), "1")
                DR("PiRn") = PraceLn(8)
                DR("Pi競争種") = RNS
                DR("Pi重") = Strings.Left(objCodeConv.GetCodeName("2008", PraceLn(26), "1"), 1)
                ' The comparison class comes from the GOE/KNO mapping of the comparison race,
                ' while Kurasu and KN above come from the query's ready-made columns.
                DR("PiKurasu") = GOE
                DR("PiKN") = KNO
                DR("Pi性制") = seibetu2
                DR("Pi頭") = PraceLn(61)
                DR("Pi枠") = PUmaRaceLn(9)
                DR("Pi番") = PUmaRaceLn(10)
                DR("Pi騎手") = PUmaRaceLn(31)
                DR("Pi斤量") = Pkin

                DR("Pi距離") = PraceLn(33)

                DR("Pi馬場siba") = objCodeConv.GetCodeName("2010", PraceLn(65), "1")
                DR("Pi馬場da") = objCodeConv.GetCodeName("2010", PraceLn(66), "1")
                DR("Piタイム") = PUmaRaceLn(43)
                DR("Piタイム差") = PTM
                DR("Pi着差") = objCodeConv.GetCodeName("2102", PUmaRaceLn(44), "2")

                DR("Pi1c") = PUmaRaceLn(47)
                DR("Pi2c") = PUmaRaceLn(48)
                DR("Pi3c") = PUmaRaceLn(49)
                DR("Pi4c") = PUmaRaceLn(50)
                DR("Pi前半3F") = PraceLn(93)
                DR("Pi後半3F") = PraceLn(95)
                DR("Pi前半4F") = PraceLn(94)
                DR("Pi後半4F") = PraceLn(96)

                DR("Pi上り4") = PUmaRaceLn(57)
                DR("Pi上り3") = PUmaRaceLn(58)

                DR("Pi馬体重") = PUmaRaceLn(35)
                DR("Pi符号") = PUmaRaceLn(36)
                DR("Pi増減差") = PUmaRaceLn(37)

                DR("年馬名") = rows("nenBamei")

                ' These indexes count within the remainder after the first four characters. A
                ' remainder with fewer than 39 comma-separated parts throws.
                DR("古勝") = Tta(37)
                DR("古条勝") = Tta(38)


                ' The whole remainder is also kept as one text value.
                DR("追加データ") = Ttb2


                ' After each row, the label shows the elapsed time. For an elapsed text such as
                ' 00:01:23.4560000, Mid from position 4 for 5 characters gives 01:23. DoEvents
                ' lets the label repaint during the loop.
                pDT.Rows.Add(DR)
                Label1.Text = "処理中" + Mid(swt.Elapsed.ToString(), 4, 5) + "経過"
                Application.DoEvents()
            Next

            ' The source table is no longer needed once every row has been copied into pDT.
            DT.Clear()
            DT.Dispose()

            DataGridView1.DataSource = pDT

            '↓追加
            'エクセルへの書き出し
            Dim objExcelApp As Object = Nothing
            Dim objBooks As Object = Nothing
            Dim objBook As Object = Nothing
            Dim objSheets As Object = Nothing
            Dim objCells As Object = Nothing
            Dim oXlUsed As Object = Nothing
            Dim oXlRange As Object = Nothing
            Dim oXlRange1 As Object = Nothing
            ' The export reads from a detached copy, so the grid keeps its own bound table.
            pDT = CType(DataGridView1.DataSource, DataTable).Copy()
            Try
                'Excel本体
                objExcelApp = CreateObject("Excel.Application")
                'Book集合
                objBooks = objExcelApp.Workbooks
                ' The workbook is a fresh one, and only its first worksheet receives data.
                objBook = objExcelApp.Workbooks.Add
                'sheet選択
                objSheets = objBook.WorkSheets(1)
                'Cells選択
                objCells = objSheets.Cells

                ' One buffer is reused for every column. Each pass overwrites positions 0 to
                ' Rows.Count-1 of its first column before the range write.
                Dim dataArr(pDT.Rows.Count, 1) As Object
                Dim stRow As Integer = 1
                ' Excel cells are 1-based while DataTable columns are 0-based, which is why column
                ' j of the sheet reads pDT.Columns(j - 1).
                For j As Integer = 1 To pDT.Columns.Count
                    ' Row 1 holds the column name and the data starts at row 2, so the counter is
                    ' reset for every column.
                    stRow = 1

                    Dim dCol As DataColumn = pDT.Columns(j - 1)
                    '列名
                    objCells.Item(stRow, j).value = dCol.ColumnName

                    '頭出し
                    stRow += 1
                    'データ行数 + 1
                    For i As Integer = 0 To pDT.Rows.Count - 1
                        ' Every value is written as text through CStr, and the single-placeholder
                        ' format returns that text unchanged.
                        dataArr(i, 0) = String.Format("{0}", CStr(pDT.Rows(i)(j - 1)))
                    Next
                    ' The target range spans from row 2 to row Rows.Count + 1 of column j. For
                    ' example, three data rows fill rows 2 to 4.
                    oXlRange = objCells.Item(stRow, j)
                    oXlRange1 = objCells.Item(stRow + pDT.Rows.Count - 1, j)
                    oXlUsed = objSheets.Range(oXlRange, oXlRange1)
                    ' String columns are set to the text format "@" before the write, so values
                    ' such as "01" keep their leading zero. Int32 and Decimal columns get no
                    ' format, so Excel interprets their text itself.
                    Select Case Type.GetTypeCode(dCol.DataType)
                        Case TypeCode.DateTime
                            oXlUsed.NumberFormatLocal = "yyyy/mm/dd"
                        Case TypeCode.String
                            oXlUsed.NumberFormatLocal = "@"
                    End Select
                    ' Excel takes only the top-left part of the array that fits the one-column
                    ' range. With no rows the range would reach back over the header.
                    If pDT.Rows.Count > 0 Then oXlUsed.value = dataArr
                    '書込完了
                    Label1.Text = "処理中" + Mid(swt.Elapsed.ToString(), 4, 5) + "経過"
                    ' The elapsed-time label is updated once per finished column, not per cell.
                    Application.DoEvents()
                Next
                '自動調整
                objCells.EntireColumn.AutoFit()
                '罫線
                oXlUsed = objSheets.UsedRange
                ' A LineStyle of 1 draws continuous borders around every cell of the used range,
                ' headers included.
                oXlUsed.Borders.LineStyle = 1

                '表示
                objExcelApp.Visible = True

            Catch ex As Exception

                ' On any export failure, Excel is closed without save prompts so that no hidden
                ' instance is left running. On success it stays open and visible for the user.
                If objExcelApp IsNot Nothing Then
                    objExcelApp.DisplayAlerts = False
                    objExcelApp.Quit()
                End If
                ' The rethrow reaches the outer Catch, so the message goes to Emes and the
                ' database file is not deleted.
                Throw

            Finally
                ' These releases run on both success and failure, dropping this code's COM
                ' references so the Excel process is not held by them.
                If oXlRange IsNot Nothing Then Marshal.ReleaseComObject(oXlRange)
                If oXlRange1 IsNot Nothing Then Marshal.ReleaseComObject(oXlRange1)
                If oXlUsed IsNot Nothing Then Marshal.ReleaseComObject(oXlUsed)
                If objCells IsNot Nothing Then Marshal.ReleaseComObject(objCells)
                If objSheets IsNot Nothing Then Marshal.ReleaseComObject(objSheets)
                If objBooks IsNot Nothing Then Marshal.ReleaseComObject(objBooks)
                If objBook IsNot Nothing Then Marshal.ReleaseComObject(objBook)
                If objExcelApp IsNot Nothing Then Marshal.ReleaseComObject(objExcelApp)
                ' Forcing a collection after the releases lets any remaining runtime wrappers be
                ' finalized promptly.
                GC.Collect()

            End Try
            '追加ここまで

            File.Delete(Application.StartupPath & "\" & "sKakoJyu.db")
        Catch ex As Exception
            ' Only the message is kept. Whatever was bound, opened or left on disk at that point
            ' stays as it is, including the database file.
            Emes = ex.Message
        End Try

    End Sub


End Class
