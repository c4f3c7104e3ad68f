' Builds the table pUMA_RACEur in KakoJyuK.db by pairing each row of pUMA_RACEu with the matching
' race rows read from the RACE table in JVData.db. For each pair it works out a class label and a
' two-digit class code from two fields of the race record, then inserts one combined row. One
' connection to KakoJyuK.db stays open for the whole run, while a second connection to JVData.db
' is opened and closed for each source row. All inserts share one transaction that is committed
' only after the last row, and any exception ends the run with its message stored in Emes.
Imports System.Data.SQLite

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    Private Sub Testnow4()
        Try
            ' The file name is relative, so which database is opened depends on the process's
            ' current directory; JVData.db below is opened the same way.
            Using cn As New SQLiteConnection("Data Source=KakoJyuK.db")
                cn.Open()
                Dim trn As SQLiteTransaction
                Using cmd = cn.CreateCommand()
                    ' The primary key joins the current race and horse key with the previous race
                    ' key, but leaves out pUmaban and pKettoNum. IF NOT EXISTS keeps the rows from
                    ' earlier runs, and the ON CONFLICT clause of the insert then skips pairs
                    ' already stored, so a rerun only adds new pairs.
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACEur (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, itu text, interval text, Kurasu text, KurasuNo text, UMA_RACE text, RACE text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    cmd.ExecuteNonQuery()

                    Dim dts As New DataSet
                    Dim dtb As New DataTable

                    ' Loads the whole source table into memory before any insert. The ORDER BY
                    ' sets the order in which rows are inserted. Each source row carries a
                    ' previous race key (the p columns) and a current race key.
                    Dim adp As New SQLiteDataAdapter("SELECT * FROM pUMA_RACEu ORDER BY pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban", cn)
                    adp.Fill(dts, "PO")
                    dtb = dts.Tables("PO")
                    adp.Dispose()

                    ' NORMAL synchronous mode together with WAL cuts down on disk syncs during the
                    ' bulk insert. WAL mode is stored in the database file, so later connections
                    ' to KakoJyuK.db also use it.
                    cmd.CommandText = "pragma synchronous=Normal"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "PRAGMA journal_mode=WAL"
                    cmd.ExecuteNonQuery()

                    ' With a single transaction, the thousands of inserts are written at one
                    ' commit instead of one by one, and a failure before the commit leaves none of
                    ' this run's rows behind.
                    trn = cn.BeginTransaction

                    For Each row As DataRow In dtb.Rows
                        ' These values are assigned to String through late binding. A DBNull in
                        ' any of these columns cannot be converted, so it throws and ends the
                        ' whole run through the Catch.
                        Dim pRACE As String = row.Item("pRACE")
                        Dim pUMA_RACE As String = row.Item("pUMA_RACE")
                        Dim UMA_RACE As String = row.Item("UMA_RACE")

                        Dim dtc As New DataTable

                        ' A fresh connection per source row means the file is opened and closed
                        ' once for every row of pUMA_RACEu.
                        Using cn2 As New SQLiteConnection("Data Source=JVData.db")
                            cn2.Open()
                            Dim dts2 As New DataSet
                            ' Matches only the six race-key columns, not the horse number. Every
                            ' RACE row with that key yields one insert below, so each source row
                            ' can produce one insert, several inserts or none.
                            Dim adp2 As New SQLiteDataAdapter("SELECT * FROM RACE WHERE rYear = @Year And rMonthDay = @MonthDay And rJyoCD = @JyoCD" &
                                                            " And rKaiji = @Kaiji And  rNichiji = @Nichiji And rRaceNum = @RaceNum", cn2)
                            ' Parameters are bound as text through ToString, so the comparison is
                            ' made on the text form of each key part.
                            adp2.SelectCommand.Parameters.AddWithValue("@Year", row.Item("Year").ToString())
                            adp2.SelectCommand.Parameters.AddWithValue("@MonthDay", row.Item("MonthDay").ToString())
                            adp2.SelectCommand.Parameters.AddWithValue("@JyoCD", row.Item("JyoCD").ToString())
                            adp2.SelectCommand.Parameters.AddWithValue("@Kaiji", row.Item("Kaiji").ToString())
                            adp2.SelectCommand.Parameters.AddWithValue("@Nichiji", row.Item("Nichiji").ToString())
                            adp2.SelectCommand.Parameters.AddWithValue("@RaceNum", row.Item("RaceNum").ToString())
                            adp2.Fill(dts2, "PO2")
                            ' The DataTable is filled in memory, so it stays usable after cn2 is
                            ' closed at the end of the Using block.
                            dtc = dts2.Tables("PO2")
                            adp2.Dispose()
                        End Using

                        ' If no RACE row matched, this loop does not run and the source row adds
                        ' nothing to pUMA_RACEur.
                        For Each rows As DataRow In dtc.Rows

                            Dim RACE As String = rows.Item("RACE")

                            ' The race record is one comma-separated string. Fields 22 and 31 are
                            ' read below, so a record with fewer than 32 fields throws
                            ' IndexOutOfRangeException and aborts the run.
                            Dim ipty As String() = (RACE.Split(","))
                            Dim KurasuNo As String
                            Dim Kur As String = ipty(22)
                            Dim Kur2 As String = ipty(31)
                            ' Field 22 picks the group and field 31 refines it. A to D and L give
                            ' codes 01 to 05, F to H give 51 to 53, and E uses field 31 to give 06
                            ' or 11 to 27. Any other value, including an empty field, falls to the
                            ' last branch, where field 31 gives 07 or 31 to 47. For example, "E"
                            ' with "005" becomes "500万特別" and "19", while "X" with "005" becomes
                            ' "500万" and "39".
                            Select Case Kur
                                Case "A"
                                    Kur = "G1"
                                    KurasuNo = "01"
                                Case "B"
                                    Kur = "G2"
                                    KurasuNo = "02"
                                Case "C"
                                    Kur = "G3"
                                    KurasuNo = "03"
                                Case "D"
                                    Kur = "G"
                                    KurasuNo = "04"
                                Case "E"
                                    Kur = "特別競走"
                                    Select Case Kur2
                                        ' Within this table the code falls as field 31 rises: 001
                                        ' gives 23 and 016 gives 11. 701 to 703 map to 24 to 26,
                                        ' 999 to 06 and 000 to 27.
                                        Case "001"
                                            Kur = "100万特"
                                            KurasuNo = "23"
                                        Case "002"
                                            Kur = "200万特"
                                            KurasuNo = "22"
                                        Case "003"
                                            Kur = "300万特"
                                            KurasuNo = "21"
                                        Case "004"
                                            Kur = "400万特別"
                                            KurasuNo = "20"
                                        Case "005"
                                            Kur = "500万特別"
                                            KurasuNo = "19"
                                        Case "006"
                                            Kur = "600万特"
                                            KurasuNo = "18"
                                        Case "007"
                                            Kur = "700万特"
                                            KurasuNo = "17"
                                        Case "008"
                                            Kur = "800万特"
                                            KurasuNo = "16"
                                        Case "009"
                                            Kur = "900万特別"
                                            KurasuNo = "15"
                                        Case "010"
                                            Kur = "1000万特別"
                                            KurasuNo = "14"
                                        Case "014"
                                            Kur = "1400万特別"
                                            KurasuNo = "13"
                                        Case "015"
                                            Kur = "1500万特別"
                                            KurasuNo = "12"
                                        Case "016"
                                            Kur = "1600万特別"
                                            KurasuNo = "11"
                                        Case "701"
                                            Kur = "新馬特"
                                            KurasuNo = "24"
                                        Case "702"
                                            Kur = "未出走特"
                                            KurasuNo = "25"
                                        Case "703"
                                            Kur = "未勝利特"
                                            KurasuNo = "26"
                                        Case "999"
                                            Kur = "オープン特別"
                                            KurasuNo = "06"
                                        Case "000"
                                            Kur = "海地特別"
                                            KurasuNo = "27"
                                        ' An unknown field 31 under group E is still inserted,
                                        ' labelled "er" with code 98, so it can be found
                                        ' afterwards.
                                        Case Else
                                            Kur = "er"
                                            KurasuNo = "98"
                                    End Select
                                Case "F"
                                    Kur = "JG1"
                                    KurasuNo = "51"
                                Case "G"
                                    Kur = "JG2"
                                    KurasuNo = "52"
                                Case "H"
                                    Kur = "JG3"
                                    KurasuNo = "53"
                                Case "L"
                                    Kur = "リステッド"
                                    KurasuNo = "05"
                                ' This plain table mirrors the E table shifted by 20: 001 gives 43
                                ' instead of 23. Its unknown case uses 99, so "er" rows from the
                                ' two tables can be told apart.
                                Case Else
                                    Select Case Kur2
                                        Case "001"
                                            Kur = "100万"
                                            KurasuNo = "43"
                                        Case "002"
                                            Kur = "200万"
                                            KurasuNo = "42"
                                        Case "003"
                                            Kur = "300万"
                                            KurasuNo = "41"
                                        Case "004"
                                            Kur = "400万"
                                            KurasuNo = "40"
                                        Case "005"
                                            Kur = "500万"
                                            KurasuNo = "39"
                                        Case "006"
                                            Kur = "600万"
                                            KurasuNo = "38"
                                        Case "007"
                                            Kur = "700万"
                                            KurasuNo = "37"
                                        Case "008"
                                            Kur = "800万"
                                            KurasuNo = "36"
                                        Case "009"
                                            Kur = "900万"
                                            KurasuNo = "35"
                                        Case "010"
                                            Kur = "1000万"
                                            KurasuNo = "34"
                                        Case "014"
                                            Kur = "1400万"
                                            KurasuNo = "33"
                                        Case "015"
                                            Kur = "1500万"
                                            KurasuNo = "32"
                                        Case "016"
                                            Kur = "1600万"
                                            KurasuNo = "31"
                                        Case "701"
                                            Kur = "新馬"
                                            KurasuNo = "44"
                                        Case "702"
                                            Kur = "未出走"
                                            KurasuNo = "45"
                                        Case "703"
                                            Kur = "未勝利"
                                            KurasuNo = "46"
                                        Case "999"
                                            Kur = "オープン平"
                                            KurasuNo = "07"
                                        Case "000"
                                            Kur = "海地"
                                            KurasuNo = "47"
                                        Case Else
                                            Kur = "er"
                                            KurasuNo = "99"
                                    End Select
                            End Select

                            cmd.CommandText = "INSERT INTO pUMA_RACEur (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, itu, interval, Kurasu, KurasuNo, UMA_RACE, RACE) 
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @itu, @interval, @Kurasu, @KurasuNo, @UMA_RACE, @RACE)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                            ' Without Clear, the parameters from the previous row would stay in
                            ' the collection alongside the new ones.
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@pYear", row.Item("pYear").ToString())
                            cmd.Parameters.AddWithValue("@pMonthDay", row.Item("pMonthDay").ToString())
                            cmd.Parameters.AddWithValue("@pJyoCD", row.Item("pJyoCD").ToString())
                            cmd.Parameters.AddWithValue("@pKaiji", row.Item("pKaiji").ToString())
                            cmd.Parameters.AddWithValue("@pNichiji", row.Item("pNichiji").ToString())
                            cmd.Parameters.AddWithValue("@pRaceNum", row.Item("pRaceNum").ToString())
                            cmd.Parameters.AddWithValue("@pUmaban", row.Item("pUmaban").ToString())
                            cmd.Parameters.AddWithValue("@pKettoNum", row.Item("pKettoNum").ToString())
                            ' The previous race values were read once from the source row before
                            ' the inner loop, so each insert made for that source row gets the
                            ' same values.
                            cmd.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                            cmd.Parameters.AddWithValue("@pRACE", pRACE)
                            cmd.Parameters.AddWithValue("@Year", row.Item("Year").ToString())
                            cmd.Parameters.AddWithValue("@MonthDay", row.Item("MonthDay").ToString())
                            cmd.Parameters.AddWithValue("@JyoCD", row.Item("JyoCD").ToString())
                            cmd.Parameters.AddWithValue("@Kaiji", row.Item("Kaiji").ToString())
                            cmd.Parameters.AddWithValue("@Nichiji", row.Item("Nichiji").ToString())
                            cmd.Parameters.AddWithValue("@RaceNum", row.Item("RaceNum").ToString())
                            cmd.Parameters.AddWithValue("@Umaban", row.Item("Umaban").ToString())
                            cmd.Parameters.AddWithValue("@KettoNum", row.Item("KettoNum").ToString())
                            cmd.Parameters.AddWithValue("@rNo", row.Item("rNo").ToString())
                            cmd.Parameters.AddWithValue("@itu", row.Item("itu").ToString())
                            cmd.Parameters.AddWithValue("@interval", row.Item("interval").ToString())
                            cmd.Parameters.AddWithValue("@Kurasu", Kur)
                            cmd.Parameters.AddWithValue("@KurasuNo", KurasuNo)
                            cmd.Parameters.AddWithValue("@UMA_RACE", UMA_RACE)
                            ' The raw race record is stored whole next to its derived class label
                            ' and code.
                            cmd.Parameters.AddWithValue("@RACE", RACE)
                            cmd.ExecuteNonQuery()
                            ' Elapsed.ToString gives the form hh:mm:ss.fffffff, and Mid from
                            ' position 4 for 5 characters keeps minutes and seconds. For example,
                            ' 00:03:27.1234567 shows as 03:27, and any hours are not shown.
                            Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                            ' The loop runs on the UI thread, so DoEvents lets the label repaint.
                            ' It also lets other form events run while the transaction is still
                            ' open.
                            Application.DoEvents()

                            RACE = Nothing
                            KurasuNo = Nothing
                            Kur = Nothing
                            Kur2 = Nothing
                        Next

                        pRACE = Nothing
                        pUMA_RACE = Nothing
                        UMA_RACE = Nothing

                        ' Each per-row race table is released before the next source row, so only
                        ' one of them is held at a time.
                        dtc.Clear()
                        dtc.Dispose()
                        dtc = Nothing

                    Next

                    dtb.Clear()
                    dtb.Dispose()
                    dtb = Nothing

                    ' The commit comes after every source row has been processed, so only a run
                    ' that finishes writes anything.
                    trn.Commit()
                    cn.Close()
                    trn.Dispose()
                    trn = Nothing
                End Using
            End Using
        Catch ex As Exception
            ' The error is not rethrown, so callers learn of a failure only through Emes. The
            ' uncommitted transaction is rolled back when the Using blocks close the connection.
            Emes = ex.Message
        End Try
    End Sub
End Class
