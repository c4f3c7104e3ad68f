' Fills the pUMA_RACEur table in PiData.db by pairing each row of pUMA_RACEu with the race records
' for its Year, MonthDay, JyoCD, Kaiji, Nichiji and RaceNum, and tags each pairing with a class
' label and class number. Testnow4 loads every source row into memory, then for each row queries
' the RACE table of JVData.db. When the row's key equals fkey, it also adds a record built from
' fkeyra (toOrs "to") or records copied from RACEs in sJVData.db (toOrs "s"). It inserts one
' result row per race record inside a single transaction. The form fields fkey, toOrs, fkeyra and
' swt are read, Label1 shows progress, and Emes receives the message of any exception.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.SQLite
Imports System.IO.Compression


Partial Public Class Form3
    Inherits Form


    ''' <summary>
    ''' Runs entirely on the calling thread and returns nothing. The only outcomes are the committed
    ''' rows in pUMA_RACEur or a message left in Emes.
    ''' </summary>
    Private Sub Testnow4()
        Try

            ' The relative file name resolves against the process's current directory, so the
            ' working directory decides which PiData.db is used.
            Using cn As SQLiteConnection = New SQLiteConnection("Data Source=PiData.db")

                cn.Open()

                Dim tran As SQLiteTransaction
                Using cmd As SQLiteCommand = cn.CreateCommand()
                    ' The key joins the p-side race key with the current race key plus Umaban and
                    ' KettoNum; pUmaban and pKettoNum are not part of it. Every column is text, so
                    ' values are compared as strings.
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACEur (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, itu text, interval text, Kurasu text, KurasuNo text, UMA_RACE text, RACE text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    cmd.ExecuteNonQuery()

                    Dim ds As System.Data.DataSet = New System.Data.DataSet
                    Dim dt As New System.Data.DataTable

                    ' The whole source table is read into memory before any insert, so the loop
                    ' works from a fixed snapshot while writing to pUMA_RACEur on the same
                    ' connection.
                    Dim da0 As SQLiteDataAdapter = New SQLiteDataAdapter("SELECT * FROM pUMA_RACEu ORDER BY pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban", cn)
                    da0.Fill(ds, "PO")
                    dt = ds.Tables("PO")
                    da0.Dispose()

                    cmd.CommandText = "pragma synchronous=Normal"
                    cmd.ExecuteNonQuery()

                    ' WALジャーナルに変更 遅い
                    cmd.CommandText = "PRAGMA journal_mode=WAL"
                    cmd.ExecuteNonQuery()

                    ' One transaction covers every insert of the run, so nothing is kept unless
                    ' Commit at the end is reached.
                    tran = cn.BeginTransaction()

                    For Each dr As System.Data.DataRow In dt.Rows

                        ' Assigning the item straight to a String throws on DBNull. Unlike the
                        ' ToString calls used elsewhere, a null here ends the whole run through
                        ' the Catch.
                        Dim pRACE As String = dr.Item("pRACE")

                        Dim pUMA_RACE As String = dr.Item("pUMA_RACE")

                        Dim UMA_RACE As String = dr.Item("UMA_RACE")


                        Dim dt2 As New System.Data.DataTable
                        ' A new JVData.db connection is opened and closed for every source row.
                        ' Fill gives dt2 the RACE table's columns even when no row matches, and
                        ' the NewRow calls below depend on that schema.
                        Using cn2 As SQLiteConnection = New SQLiteConnection("Data Source=JVData.db")

                            cn2.Open()
                            Dim ds2 As System.Data.DataSet = New System.Data.DataSet
                            Dim da2 As SQLiteDataAdapter = New SQLiteDataAdapter("SELECT * FROM RACE" & " WHERE rYear = @rYear And rMonthDay = @rMonthDay And rJyoCD = @rJyoCD And rKaiji = @rKaiji And  rNichiji = @rNichiji And rRaceNum = @rRaceNum", cn2)
                            da2.SelectCommand.Parameters.AddWithValue("@rYear", dr.Item("Year").ToString())
                            da2.SelectCommand.Parameters.AddWithValue("@rMonthDay", dr.Item("MonthDay").ToString())
                            da2.SelectCommand.Parameters.AddWithValue("@rJyoCD", dr.Item("JyoCD").ToString())
                            da2.SelectCommand.Parameters.AddWithValue("@rKaiji", dr.Item("Kaiji").ToString())
                            da2.SelectCommand.Parameters.AddWithValue("@rNichiji", dr.Item("Nichiji").ToString())
                            da2.SelectCommand.Parameters.AddWithValue("@rRaceNum", dr.Item("RaceNum").ToString())
                            da2.Fill(ds2, "PO2")
                            dt2 = ds2.Tables("PO2")
                            da2.Dispose()

                        End Using

                        ' Builds the six race-key fields joined by commas, for example
                        ' "2020,0105,06,1,1,11". fkey must use exactly this text form to match.
                        Dim fkeyrace As String = (dr.Item("Year") & "," & dr.Item("MonthDay") & "," & dr.Item("JyoCD") & "," & dr.Item("Kaiji") & "," & dr.Item("Nichiji") & "," & dr.Item("RaceNum"))
                        ' This is a plain string comparison, so extra spaces or a different field
                        ' order in fkey mean no extra records are added.
                        If fkey = fkeyrace Then

                            ' "to" adds one record made from fkeyra, and "s" copies matching
                            ' records from sJVData.db. Any other value of toOrs adds nothing, and
                            ' only the JVData.db records are used.
                            If toOrs = "to" Then

                                Dim dr2a As System.Data.DataRow = dt2.NewRow
                                dr2a.Item("rYear") = dr.Item("Year")
                                dr2a.Item("rMonthDay") = dr.Item("MonthDay")
                                dr2a.Item("rJyoCD") = dr.Item("JyoCD")
                                dr2a.Item("rKaiji") = dr.Item("Kaiji")
                                dr2a.Item("rNichiji") = dr.Item("Nichiji")
                                dr2a.Item("rRaceNum") = dr.Item("RaceNum")
                                ' fkeyra is later split on commas and read at index 31, so it
                                ' needs at least 32 comma-separated fields or the run ends in the
                                ' Catch.
                                dr2a.Item("RACE") = fkeyra

                                dt2.Rows.Add(dr2a)


                            ElseIf toOrs = "s" Then

                                Dim dt2r As New System.Data.DataTable
                                Using cn2r As SQLiteConnection = New SQLiteConnection("Data Source=sJVData.db")

                                    cn2r.Open()
                                    Dim ds2r As System.Data.DataSet = New System.Data.DataSet
                                    ' Uses the same six-field filter as the JVData.db query, but
                                    ' against the RACEs table of sJVData.db.
                                    Dim da2r As SQLiteDataAdapter = New SQLiteDataAdapter("SELECT * FROM RACEs where rYear = @rYear and rMonthDay = @rMonthDay and rJyoCD = @rJyoCD and rKaiji = @rKaiji and rNichiji = @rNichiji and rRaceNum = @rRaceNum", cn2r)
                                    da2r.SelectCommand.Parameters.AddWithValue("@rYear", dr.Item("Year").ToString())
                                    da2r.SelectCommand.Parameters.AddWithValue("@rMonthDay", dr.Item("MonthDay").ToString())
                                    da2r.SelectCommand.Parameters.AddWithValue("@rJyoCD", dr.Item("JyoCD").ToString())
                                    da2r.SelectCommand.Parameters.AddWithValue("@rKaiji", dr.Item("Kaiji").ToString())
                                    da2r.SelectCommand.Parameters.AddWithValue("@rNichiji", dr.Item("Nichiji").ToString())
                                    da2r.SelectCommand.Parameters.AddWithValue("@rRaceNum", dr.Item("RaceNum").ToString())
                                    da2r.Fill(ds2r, "PO2")
                                    dt2r = ds2r.Tables("PO2")
                                    da2r.Dispose()

                                End Using

                                ' Copies only the six key columns and RACE; any other columns of
                                ' dt2 stay null in the added rows.
                                For Each dr2ra As System.Data.DataRow In dt2r.Rows
                                    Dim RACE2 As String = dr2ra.Item("RACE")

                                    Dim dr2 As System.Data.DataRow = dt2.NewRow
                                    dr2.Item("rYear") = dr2ra.Item("rYear")
                                    dr2.Item("rMonthDay") = dr2ra.Item("rMonthDay")
                                    dr2.Item("rJyoCD") = dr2ra.Item("rJyoCD")
                                    dr2.Item("rKaiji") = dr2ra.Item("rKaiji")
                                    dr2.Item("rNichiji") = dr2ra.Item("rNichiji")
                                    dr2.Item("rRaceNum") = dr2ra.Item("rRaceNum")
                                    dr2.Item("RACE") = RACE2

                                    dt2.Rows.Add(dr2)

                                    RACE2 = ""
                                    RACE2 = Nothing
                                Next

                                ' The temporary table is emptied and released once its rows have
                                ' been copied into dt2.
                                dt2r.Clear()
                                dt2r.Rows.Clear()
                                dt2r.Columns.Clear()
                                dt2r.Dispose()
                                dt2r = Nothing

                            End If

                        End If
                        fkeyrace = Nothing

                        ' The insert below takes its key columns from dr, not from dr2, so every
                        ' record of one source row gets the same primary key. With "do nothing" on
                        ' conflict, only the first record in dt2 is stored: the JVData.db rows
                        ' come first, then the rows added above.
                        For Each dr2 As System.Data.DataRow In dt2.Rows

                            Dim RACE As String = dr2.Item("RACE")
                            Dim Kurasu As String()

                            ' Indexes are zero-based, so RACE must split into at least 32 fields;
                            ' otherwise index 22 or 31 throws and the run ends in the Catch.
                            Kurasu = RACE.Split(","c)

                            Dim rkurasu As String

                            ' Field 22 is a letter code that picks the grade branch. Field 31 is
                            ' only used when that letter is "E" or not listed.
                            Dim Kurasu1 As String = Kurasu(22)
                            Dim Kurasu8 As String = Kurasu(31)

                            ' Maps the letter to a label and a two-character number: A to D give
                            ' 01 to 04, L gives 05, F to H give 51 to 53, "E" uses 11 to 27, and
                            ' other letters use 31 to 47. For example, "E" with field 31 "005"
                            ' gives "500万特別" and "19".
                            Select Case Kurasu1
                                Case "A"
                                    Kurasu1 = "G1"
                                    rkurasu = "01"
                                Case "B"
                                    Kurasu1 = "G2"
                                    rkurasu = "02"
                                Case "C"
                                    Kurasu1 = "G3"
                                    rkurasu = "03"
                                Case "D"
                                    Kurasu1 = "G"
                                    rkurasu = "04"
                                ' Every inner case, including Case Else, overwrites Kurasu1, so
                                ' the label set just below never reaches the insert.
                                Case "E"

                                    Kurasu1 = "特別競走"

                                    Select Case Kurasu8

                                        Case "001"
                                            Kurasu1 = "100万特"
                                            rkurasu = "23"
                                        Case "002"
                                            Kurasu1 = "200万特"
                                            rkurasu = "22"
                                        Case "003"
                                            Kurasu1 = "300万特"
                                            rkurasu = "21"
                                        Case "004"
                                            Kurasu1 = "400万特別"
                                            rkurasu = "20"
                                        Case "005"
                                            Kurasu1 = "500万特別"
                                            rkurasu = "19"
                                        Case "006"
                                            Kurasu1 = "600万特"
                                            rkurasu = "18"
                                        Case "007"
                                            Kurasu1 = "700万特"
                                            rkurasu = "17"
                                        Case "008"
                                            Kurasu1 = "800万特"
                                            rkurasu = "16"
                                        Case "009"
                                            Kurasu1 = "900万特別"
                                            rkurasu = "15"
                                        Case "010"
                                            Kurasu1 = "1000万特別"
                                            rkurasu = "14"
                                        Case "014"
                                            Kurasu1 = "1400万特別"
                                            rkurasu = "13"
                                        Case "015"
                                            Kurasu1 = "1500万特別"
                                            rkurasu = "12"
                                        Case "016"
                                            Kurasu1 = "1600万特別"
                                            rkurasu = "11"
                                        Case "701"
                                            Kurasu1 = "新馬特"
                                            rkurasu = "24"
                                        Case "702"
                                            Kurasu1 = "未出走特"
                                            rkurasu = "25"
                                        Case "703"
                                            Kurasu1 = "未勝利特"
                                            rkurasu = "26"
                                        Case "999"
                                            Kurasu1 = "オープン特別"
                                            ' "999" under "E" gives 06, the same ordering slot
                                            ' family as 07 for "999" in the fallback branch.
                                            rkurasu = "06" ' "オープン特別は"06"
                                        Case "000"
                                            Kurasu1 = "海地特別"
                                            rkurasu = "27"
                                        ' An unrecognised field 31 under "E" gives "er" and "98",
                                        ' which tells it apart from the "99" used by the fallback
                                        ' branch.
                                        Case Else
                                            Kurasu1 = "er"
                                            rkurasu = "98"
                                    End Select

                                Case "F"
                                    Kurasu1 = "JG1"
                                    rkurasu = "51"
                                Case "G"
                                    Kurasu1 = "JG2"
                                    rkurasu = "52"
                                Case "H"
                                    Kurasu1 = "JG3"
                                    rkurasu = "53"
                                Case "L"
                                    Kurasu1 = "リステッド"
                                    rkurasu = "05"
                                ' Any letter not listed above, including an empty field, comes
                                ' here. For example, field 31 "703" gives "未勝利" and "46".
                                Case Else

                                    Select Case Kurasu8

                                        Case "001"
                                            Kurasu1 = "100万"
                                            rkurasu = "43"
                                        Case "002"
                                            Kurasu1 = "200万"
                                            rkurasu = "42"
                                        Case "003"
                                            Kurasu1 = "300万"
                                            rkurasu = "41"
                                        Case "004"
                                            Kurasu1 = "400万"
                                            rkurasu = "40"
                                        Case "005"
                                            Kurasu1 = "500万"
                                            rkurasu = "39"
                                        Case "006"
                                            Kurasu1 = "600万"
                                            rkurasu = "38"
                                        Case "007"
                                            Kurasu1 = "700万"
                                            rkurasu = "37"
                                        Case "008"
                                            Kurasu1 = "800万"
                                            rkurasu = "36"
                                        Case "009"
                                            Kurasu1 = "900万"
                                            rkurasu = "35"
                                        Case "010"
                                            Kurasu1 = "1000万"
                                            rkurasu = "34"
                                        Case "014"
                                            Kurasu1 = "1400万"
                                            rkurasu = "33"
                                        Case "015"
                                            Kurasu1 = "1500万"
                                            rkurasu = "32"
                                        Case "016"
                                            Kurasu1 = "1600万"
                                            rkurasu = "31"
                                        Case "701"
                                            Kurasu1 = "新馬"
                                            rkurasu = "44"
                                        Case "702"
                                            Kurasu1 = "未出走"
                                            rkurasu = "45"
                                        Case "703"
                                            Kurasu1 = "未勝利"
                                            rkurasu = "46"
                                        Case "999"
                                            Kurasu1 = "オープン平"
                                            rkurasu = "07"
                                        Case "000"
                                            Kurasu1 = "海地"
                                            rkurasu = "47"
                                        Case Else
                                            Kurasu1 = "er"
                                            rkurasu = "99"
                                    End Select


                            End Select

                            ' Rows whose 14-column key already exists are skipped without error,
                            ' so running again adds only new pairings and never updates stored
                            ' ones.
                            cmd.CommandText = "INSERT INTO pUMA_RACEur (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, itu, interval, Kurasu, KurasuNo, UMA_RACE, RACE) 
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @itu, @interval, @Kurasu, @KurasuNo, @UMA_RACE, @RACE)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                            ' The same command object is reused for every insert, so the
                            ' parameters are cleared first; otherwise each pass would add
                            ' duplicate parameter names.
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@pYear", dr.Item("pYear").ToString())
                            cmd.Parameters.AddWithValue("@pMonthDay", dr.Item("pMonthDay").ToString())
                            cmd.Parameters.AddWithValue("@pJyoCD", dr.Item("pJyoCD").ToString())
                            cmd.Parameters.AddWithValue("@pKaiji", dr.Item("pKaiji").ToString())
                            cmd.Parameters.AddWithValue("@pNichiji", dr.Item("pNichiji").ToString())
                            cmd.Parameters.AddWithValue("@pRaceNum", dr.Item("pRaceNum").ToString())
                            cmd.Parameters.AddWithValue("@pUmaban", dr.Item("pUmaban").ToString())
                            cmd.Parameters.AddWithValue("@pKettoNum", dr.Item("pKettoNum").ToString())
                            cmd.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                            cmd.Parameters.AddWithValue("@pRACE", pRACE)
                            cmd.Parameters.AddWithValue("@Year", dr.Item("Year").ToString())
                            cmd.Parameters.AddWithValue("@MonthDay", dr.Item("MonthDay").ToString())
                            cmd.Parameters.AddWithValue("@JyoCD", dr.Item("JyoCD").ToString())
                            cmd.Parameters.AddWithValue("@Kaiji", dr.Item("Kaiji").ToString())
                            cmd.Parameters.AddWithValue("@Nichiji", dr.Item("Nichiji").ToString())
                            cmd.Parameters.AddWithValue("@RaceNum", dr.Item("RaceNum").ToString())
                            cmd.Parameters.AddWithValue("@Umaban", dr.Item("Umaban").ToString())
                            cmd.Parameters.AddWithValue("@KettoNum", dr.Item("KettoNum").ToString())
                            cmd.Parameters.AddWithValue("@rNo", dr.Item("rNo").ToString())
                            cmd.Parameters.AddWithValue("@itu", dr.Item("itu").ToString())
                            cmd.Parameters.AddWithValue("@interval", dr.Item("interval").ToString())
                            cmd.Parameters.AddWithValue("@Kurasu", Kurasu1)
                            cmd.Parameters.AddWithValue("@KurasuNo", rkurasu)
                            cmd.Parameters.AddWithValue("@UMA_RACE", UMA_RACE)
                            cmd.Parameters.AddWithValue("@RACE", RACE)
                            cmd.ExecuteNonQuery()

                            ' TimeSpan text has the form "hh:mm:ss.fffffff", and Mid from position
                            ' 4 for 5 characters keeps "mm:ss". For example, "00:03:27.1234567"
                            ' shows "03:27", and the hours are dropped.
                            Label1.Text = "処理中" & Mid(swt.Elapsed.ToString(), 4, 5) & "経過"
                            ' Processes pending window messages after each insert so the label
                            ' repaints during the long loop. It also lets other UI events run
                            ' while the transaction is open.
                            Application.DoEvents()

                            RACE = Nothing
                            Kurasu1 = Nothing
                            rkurasu = Nothing
                            Kurasu8 = Nothing

                        Next

                        pRACE = Nothing
                        pUMA_RACE = Nothing
                        UMA_RACE = Nothing

                        ' The per-row race table is released before the next source row builds a
                        ' new one.
                        dt2.Clear()
                        dt2.Dispose()
                        dt2 = Nothing

                    Next

                    dt.Clear()
                    dt.Dispose()
                    dt = Nothing

                    ' Commit is reached only when every row succeeded. Any exception before this
                    ' point skips it, so no rows from this run are kept.
                    tran.Commit()

                    cn.Close()
                    tran.Dispose()
                    tran = Nothing

                End Using

            End Using
        Catch ex As Exception
            ' The exception is not rethrown: only its message is stored in Emes, and the caller
            ' has to check Emes to know the run failed.
            Emes = ex.Message

        End Try
    End Sub
End Class
