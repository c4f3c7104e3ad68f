' Builds the pUMA_RACEu table in PiData.db by pairing each race-card row of pUMA_RACE with that
' horse's runs read from UMA_RACE in JVData.db, plus extra rows chosen by toOrs. For each card row
' it takes a year window from field 17 of the card's comma-separated record and loads the horse's
' runs in that window into a working table. It may append a row for the card race itself, or rows
' from sJVData.db. It then walks that table in order and inserts one numbered row per kept run,
' with the day gap since the previous inserted run and the year gap to the card. All inserts share
' one command and one transaction, which is committed only after every card row is done. A parse
' failure or an exception before that point leaves a message in Emes and ends the call without
' committing.
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Data.Common

Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing; the form's CheckBox1, toOrs and fkey steer it,
    ''' Label1 shows progress from swt, and Emes receives any error text instead of an exception
    ''' being raised.
    ''' </summary>
    Private Sub Testnow3()

        Try
            ' PiData.db is opened by a relative path, so it resolves against the current working
            ' directory. This one connection both reads the card table and receives every insert.
            Using con = New SQLiteConnection("Data Source=PiData.db")
                con.Open()
                Using cmd As SQLiteCommand = con.CreateCommand()
                    With cmd
                        ' The primary key joins the run's full key (Year to KettoNum) with the
                        ' card's race key (pYear to pRaceNum, without pUmaban or pKettoNum). One
                        ' run is therefore stored at most once per card race, and the ON CONFLICT
                        ' clause of the inserts below depends on exactly this column list.
                        .CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACEu (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, itu text, interval text, UMA_RACE text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                        .ExecuteNonQuery()
                    End With
                    Dim ds1 As New DataSet
                    Dim dt1 = New DataTable
                    ' The whole card table is read into memory before any insert, ordered race by
                    ' race and then by horse number. The loop below works only from this snapshot.
                    Dim da1 As New SQLiteDataAdapter("SELECT * FROM pUMA_RACE ORDER BY pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban", con)
                    da1.Fill(ds1, "PO")
                    dt1 = ds1.Tables("PO")
                    ' Only the adapter is disposed here; dt1 stays alive and is released after the
                    ' loop or on an early exit.
                    da1.Dispose()

                    cmd.CommandText = "pragma synchronous=Normal"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "PRAGMA journal_mode=WAL"
                    cmd.ExecuteNonQuery()
                    ' One transaction covers every insert for every card row. If any early Exit
                    ' Sub or exception prevents Commit, no row inserted in this call is kept,
                    ' although the table itself may already have been created.
                    Dim mytrans As SQLiteTransaction = con.BeginTransaction()
                    ' t1 keeps the default Date value and is only compared with t2. For each card,
                    ' t2 equals it until the first run has been inserted, which is how the first
                    ' interval becomes 0000.
                    Dim t1 As Date = Nothing

                    For Each row1 As DataRow In dt1.Rows
                        ' CStr cannot convert a null cell, so a card row with an empty pRACE or
                        ' pUMA_RACE throws and ends the whole call through the Catch.
                        Dim pRACE As String = CStr(row1.Item("pRACE"))

                        Dim pUMA_RACE As String = CStr(row1.Item("pUMA_RACE"))

                        ' Fields of the record are reached by position. Index 17 is read and
                        ' rewritten below, so a record with fewer than 18 fields throws and is
                        ' handled by the Catch.
                        Dim pUmaFields() = pUMA_RACE.Split(","c)
                        Dim dt4 As New DataTable

                        ' Year and MonthDay are joined as digits: "2023" and "0415" give 20230415,
                        ' which compares as a date against nYMD below.
                        Dim pYMD As Integer = Integer.Parse(row1.Item("pYear") & row1.Item("pMonthDay"))
                        ' Field 17 sets how many years back to search: 0 gives 18 years, otherwise
                        ' its value minus two, floored at 0. For pYear 2023 and "04", tNen is 2
                        ' and oldY 2021. For "00", oldY is 2005. For "01", tNen is -1, clamped to
                        ' 0, so oldY is 2023.
                        Dim tNen As Integer = Integer.Parse(pUmaFields(17))
                        Dim nen As Integer = Integer.Parse(row1.Item("pYear"))
                        If tNen = 0 Then
                            tNen = 18
                        Else
                            tNen = tNen - 2
                        End If
                        If tNen < 0 Then tNen = 0
                        Dim oldY As Integer = nen - tNen
                        ' When checked, the window runs from oldY to the card's own year. The date
                        ' filter in the numbering loop then also drops runs later in that year
                        ' than the card.
                        If CheckBox1.Checked = True Then
                            Using con2 = New SQLiteConnection("Data Source=JVData.db")
                                con2.Open()
                                Dim s2 As New DataSet
                                ' Year is a text column and both bounds are bound as strings, so
                                ' BETWEEN compares text. This matches numeric order only while
                                ' every Year has four digits.
                                Dim da2 As New SQLiteDataAdapter("SELECT * FROM UMA_RACE WHERE Year BETWEEN @oldY and @nen and KettoNum = @KettoNum ORDER BY Year, MonthDay", con2)
                                da2.SelectCommand.Parameters.AddWithValue("@oldY", CStr(oldY))
                                da2.SelectCommand.Parameters.AddWithValue("@nen", CStr(nen))
                                ' Appending "" turns the cell into a string, so the horse id is
                                ' bound as text like the KettoNum column it is compared with.
                                da2.SelectCommand.Parameters.AddWithValue("@KettoNum", row1.Item("pKettoNum") & "")
                                da2.Fill(s2, "PO2")
                                ' The horse's runs arrive oldest first. The interval and numbering
                                ' steps below depend on that order.
                                dt4 = s2.Tables("PO2")
                                da2.Dispose()
                            End Using
                        Else
                            ' When unchecked, the window is widened to 18 years after oldY, so
                            ' later runs are loaded too; oldY 2021 gives 2021 through 2039. From
                            ' here on nen no longer holds the card year, which is why pYears is
                            ' parsed separately below.
                            nen = oldY + 18
                            Using con2 = New SQLiteConnection("Data Source=JVData.db")
                                con2.Open()
                                Dim s3 As New DataSet
                                Dim da3 As New SQLiteDataAdapter("SELECT * FROM UMA_RACE WHERE Year BETWEEN @oldY and @nen and KettoNum = @KettoNum ORDER BY Year, MonthDay", con2)
                                da3.SelectCommand.Parameters.AddWithValue("@oldY", CStr(oldY))
                                da3.SelectCommand.Parameters.AddWithValue("@nen", CStr(nen))
                                da3.SelectCommand.Parameters.AddWithValue("@KettoNum", row1.Item("pKettoNum") & "")
                                da3.Fill(s3, "PO2")
                                dt4 = s3.Tables("PO2")
                                da3.Dispose()
                            End Using
                        End If


                        ' toOrs decides how dt4 is extended before numbering. "to" appends one row
                        ' for the card race itself, and only for the card whose race key equals
                        ' fkey. "s" appends the matching rows from sJVData.db. Any other value
                        ' appends nothing.
                        If toOrs = "to" Then
                            ' The key is built with the same six comma-separated parts as fkey,
                            ' year first, which is why pffss(0) is treated below as the year of
                            ' the race.
                            Dim key As String = row1.Item("pYear") & "," & row1.Item("pMonthDay") & "," & row1.Item("pJyoCD") & "," & row1.Item("pKaiji") & "," & row1.Item("pNichiji") & "," & row1.Item("pRaceNum")
                            If fkey = key Then
                                ' Takes the latest run, since dt4 is ordered by Year and MonthDay.
                                ' With no earlier runs (a debut), ma is -1 and the card's own
                                ' record is read instead, so its age is kept as it is.
                                Dim ma As Integer = dt4.Rows.Count - 1
                                ' The chosen record is taken from column position 8 of the
                                ' UMA_RACE row, not by name, and split on commas like the card
                                ' record. Its field 3 is compared with the race year and its field
                                ' 17 supplies the value written into the card.
                                Dim Rbc = CStr(If(ma < 0, row1.Item("pUMA_RACE"), dt4.Rows(ma)(8))).Split(","c)
                                Dim py As String = Rbc(3)
                                Dim pb As String = Rbc(17)
                                Dim pfs As String = CStr(row1.Item("pUMA_RACE"))
                                Dim pfss() As String = pfs.Split(","c)
                                Dim pffss() As String = fkey.Split(","c)
                                Dim filly As Integer
                                Dim Filla As Integer
                                ' If field 3 of the chosen record equals the fkey year, its field
                                ' 17 is copied unchanged into both copies of the card record, pfs
                                ' and pUMA_RACE.
                                If py = pffss(0) Then
                                    pfss(17) = pb

                                    pfs = String.Join(",", pfss)
                                    pUmaFields(17) = pb
                                    pUMA_RACE = String.Join(",", pUmaFields)
                                Else
                                    ' Otherwise field 17 is advanced by the year gap. With field 3
                                    ' "2022", field 17 "03" and fkey year "2023", the gap is 1 and
                                    ' the card gets "04".
                                    Dim filly1 As String = pffss(0)
                                    If IsNumeric(py) Then
                                        Filla = Integer.Parse(py)

                                    Else
                                        ' A non-numeric field 3 stores a message in Emes, releases
                                        ' both tables, closes the connection and returns. Because
                                        ' Commit has not run, inserts made earlier in this call
                                        ' are not kept.
                                        Emes = "t3:pYearの数値変換エラー"

                                        dt4.Clear()
                                        dt4.Dispose()
                                        dt4 = Nothing
                                        pRACE = Nothing
                                        pUMA_RACE = Nothing
                                        t1 = Nothing
                                        dt1.Clear()
                                        dt1.Dispose()
                                        dt1 = Nothing
                                        con.Close()
                                        Exit Sub
                                    End If
                                    If IsNumeric(filly1) Then
                                        filly = Integer.Parse(filly1)

                                    Else
                                        ' The same early exit as above, taken when the year part
                                        ' of fkey is not numeric.
                                        Emes = "t3:fkeyraの数値変換エラー"

                                        dt4.Clear()
                                        dt4.Dispose()
                                        dt4 = Nothing
                                        pRACE = Nothing
                                        pUMA_RACE = Nothing
                                        t1 = Nothing
                                        dt1.Clear()
                                        dt1.Dispose()
                                        dt1 = Nothing
                                        con.Close()
                                        Exit Sub
                                    End If

                                    ' filly becomes the year gap, the fkey year minus field 3 of
                                    ' the chosen record.
                                    filly = filly - Filla
                                    Dim pbarei1 As Integer
                                    If IsNumeric(pb) Then
                                        pbarei1 = Integer.Parse(pb)

                                    Else
                                        ' The same early exit, taken when the field 17 read from
                                        ' the chosen record is not numeric.
                                        Emes = "t3:pbareiの数値変換エラー"

                                        dt4.Clear()
                                        dt4.Dispose()
                                        dt4 = Nothing
                                        pRACE = Nothing
                                        pUMA_RACE = Nothing
                                        t1 = Nothing
                                        dt1.Clear()
                                        dt1.Dispose()
                                        dt1 = Nothing
                                        con.Close()
                                        Exit Sub
                                    End If
                                    pbarei1 = pbarei1 + filly
                                    ' Formatting with 00 keeps two digits, so 4 is written as
                                    ' "04", the same width used when the numbering loop rewrites
                                    ' field 17.
                                    pb = pbarei1.ToString("00")
                                    pfss(17) = pb
                                    pfs = String.Join(",", pfss)
                                    pUmaFields(17) = pb
                                    pUMA_RACE = String.Join(",", pUmaFields)
                                    filly1 = Nothing
                                    filly = Nothing
                                    Filla = Nothing
                                    pbarei1 = Nothing
                                End If

                                ' NewRow takes dt4's columns from the UMA_RACE Fill, so that
                                ' result must contain Year through UMA_RACE columns; columns not
                                ' set here stay null. The row is added after the horse's sorted
                                ' runs, so it is numbered last, and its date equals the card date,
                                ' so the checked filter keeps it.
                                Dim drs As DataRow
                                drs = dt4.NewRow

                                drs("Year") = row1.Item("pYear")
                                drs("MonthDay") = row1.Item("pMonthDay")
                                drs("JyoCD") = row1.Item("pJyoCD")
                                drs("Kaiji") = row1.Item("pKaiji")
                                drs("Nichiji") = row1.Item("pNichiji")
                                drs("RaceNum") = row1.Item("pRaceNum")
                                drs("Umaban") = row1.Item("pUmaban")
                                drs("KettoNum") = row1.Item("pKettoNum")
                                drs("UMA_RACE") = pfs
                                ' Only dt4 in memory gets this row; it reaches the database
                                ' through the insert loop below like any loaded run.
                                dt4.Rows.Add(drs)
                                ma = Nothing
                                py = ""
                                py = Nothing
                                pb = ""
                                pb = Nothing
                                pfs = ""
                                pfs = Nothing
                                ReDim pfss(0)
                                pfss = Nothing
                                ReDim pffss(0)
                                pffss = Nothing
                                key = ""
                                key = Nothing
                            End If
                        ElseIf toOrs = "s" Then
                            ' In "s" mode the extra rows come from the UMA_RACEs table of a
                            ' separate file, sJVData.db, opened per card row.
                            Dim dts As New DataTable
                            Using cons = New SQLiteConnection("Data Source=sJVData.db")
                                cons.Open()
                                Dim s1s As New DataSet
                                ' The query matches the card's exact race key and horse id,
                                ' ordered by horse number. Every match is copied into dt4 after
                                ' the runs from JVData.db.
                                Dim das1 As New SQLiteDataAdapter("SELECT * FROM UMA_RACEs WHERE Year = @Year And MonthDay = @MonthDay And JyoCD = @JyoCD And Kaiji = @Kaiji And  Nichiji = @Nichiji And RaceNum = @RaceNum And KettoNum = @KettoNum ORDER BY Umaban", cons)
                                das1.SelectCommand.Parameters.AddWithValue("@Year", row1.Item("pYear") & "")
                                das1.SelectCommand.Parameters.AddWithValue("@MonthDay", row1.Item("pMonthDay") & "")
                                das1.SelectCommand.Parameters.AddWithValue("@JyoCD", row1.Item("pJyoCD") & "")
                                das1.SelectCommand.Parameters.AddWithValue("@Kaiji", row1.Item("pKaiji") & "")
                                das1.SelectCommand.Parameters.AddWithValue("@Nichiji", row1.Item("pNichiji") & "")
                                das1.SelectCommand.Parameters.AddWithValue("@RaceNum", row1.Item("pRaceNum") & "")
                                das1.SelectCommand.Parameters.AddWithValue("@KettoNum", row1.Item("pKettoNum") & "")
                                das1.Fill(s1s, "PO2")
                                dts = s1s.Tables("PO2")
                                das1.Dispose()
                            End Using

                            ' Rows are copied column by column because dt4 and dts are separate
                            ' tables; only the key columns and the record are carried over.
                            For Each rows As DataRow In dts.Rows
                                Dim pUMA_RACE1 As String = CStr(rows.Item("UMA_RACE"))


                                Dim drs As DataRow
                                drs = dt4.NewRow

                                drs("Year") = rows.Item("Year")
                                drs("MonthDay") = rows.Item("MonthDay")
                                drs("JyoCD") = rows.Item("JyoCD")
                                drs("Kaiji") = rows.Item("Kaiji")
                                drs("Nichiji") = rows.Item("Nichiji")
                                drs("RaceNum") = rows.Item("RaceNum")
                                drs("Umaban") = rows.Item("Umaban")
                                drs("KettoNum") = rows.Item("KettoNum")
                                drs("UMA_RACE") = pUMA_RACE1
                                dt4.Rows.Add(drs)
                                pUMA_RACE1 = ""
                                pUMA_RACE1 = Nothing

                            Next
                            ' dts is emptied and disposed once its rows have been copied, since
                            ' the copies in dt4 no longer depend on it.
                            dts.Clear()
                            dts.Rows.Clear()
                            dts.Columns.Clear()
                            dts.Dispose()
                            dts = Nothing
                        End If
                        ' pYears holds the card year for the itu value of every run. A non-numeric
                        ' year ends the call the same way as the exits above.
                        Dim py1 As String = CStr(row1.Item("pYear"))
                        Dim pYears As Integer
                        If IsNumeric(py1) Then
                            pYears = Integer.Parse(py1)

                        Else
                            Emes = "3:pYearの数値変換エラー"

                            dt4.Clear()
                            dt4.Dispose()
                            dt4 = Nothing
                            pRACE = Nothing
                            pUMA_RACE = Nothing
                            t1 = Nothing
                            dt1.Clear()
                            dt1.Dispose()
                            dt1 = Nothing
                            con.Close()
                            Exit Sub
                        End If
                        ' q1 numbers the inserted runs from 1 for each card row, and t2 holds the
                        ' date of the last inserted run. Both restart for every card, and rows
                        ' skipped below advance neither.
                        Dim q1 As Integer = 1
                        Dim t2 As Date = Nothing
                        For Each rows4 As DataRow In dt4.Rows

                            Dim pUMA_RACE1 As String = CStr(rows4.Item("UMA_RACE"))
                            Dim pUmaa_Race() = pUMA_RACE1.Split(","c)
                            ' This joins digits the same way as pYMD. A non-numeric result throws
                            ' and is handled by the outer Catch.
                            Dim nYMD As Integer = Integer.Parse(CStr(rows4.Item("Year") & rows4.Item("MonthDay")))
                            If CheckBox1.Checked = True Then

                                ' Only runs on or before the card's date are numbered. With pYMD
                                ' 20230415, a run on 20230416 is skipped.
                                If pYMD >= nYMD Then

                                    ' Records whose second field is "9" are not inserted and do
                                    ' not move q1 or t2, so the next kept run measures its
                                    ' interval from the last kept one.
                                    If pUmaa_Race(1) <> "9" Then
                                        ' MonthDay must be four digits, month then day. Any other
                                        ' shape makes New Date throw, and the Catch handles it.
                                        Dim t3 As Date = New Date(CInt(rows4.Item("Year")), CInt(Strings.Left(CStr(rows4.Item("MonthDay")), 2)), CInt(Strings.Right(CStr(rows4.Item("MonthDay")), 2)), 0, 0, 0)
                                        Dim i As String
                                        ' The first inserted run gets 0000. Later runs get the
                                        ' whole days since the previous inserted run; 2023-03-01
                                        ' followed by 2023-04-15 gives 0045.
                                        If t2 = t1 Then
                                            i = "0000"
                                        Else
                                            Dim Interval As TimeSpan = Nothing
                                            Interval = t3 - t2
                                            i = Interval.Days.ToString("0000")
                                            Interval = Nothing
                                        End If
                                        ' rn is the run's position among the kept runs for this
                                        ' card, padded to three digits: the first is "001", the
                                        ' twelfth "012".
                                        Dim rn As String = q1.ToString("000")
                                        Dim yy1 As String = CStr(rows4.Item("Year"))
                                        Dim yy As Integer
                                        If Integer.TryParse(yy1, yy) Then
                                            yy = Integer.Parse(yy1)
                                        Else
                                            ' A non-numeric run year ends the call through the
                                            ' same uncommitted exit as the card checks.
                                            Emes = "3:Year2の数値変換エラー"
                                            i = Nothing
                                            t3 = Nothing
                                            rn = Nothing
                                            yy1 = Nothing
                                            yy = Nothing
                                            pUMA_RACE1 = Nothing
                                            pUmaa_Race = Nothing
                                            t2 = Nothing
                                            q1 = Nothing

                                            dt4.Clear()
                                            dt4.Dispose()
                                            dt4 = Nothing
                                            pRACE = Nothing
                                            pUMA_RACE = Nothing
                                            t1 = Nothing
                                            dt1.Clear()
                                            dt1.Dispose()
                                            dt1 = Nothing
                                            con.Close()
                                            Exit Sub
                                        End If
                                        ' For runs dated 2000 or earlier, field 17 of the run's
                                        ' record is lowered by one before storing, so "04" becomes
                                        ' "03". Later runs are stored as read.
                                        If yy <= 2000 Then
                                            Dim ym1 As String = pUmaa_Race(17)
                                            Dim ym As Integer
                                            If Integer.TryParse(ym1, ym) Then
                                                ym = Integer.Parse(ym1)
                                            Else
                                                ' A non-numeric field 17 in an old run's record also
                                                ' ends the call without committing.
                                                Emes = "3:馬齢の数値変換エラー"
                                                i = Nothing
                                                t3 = Nothing
                                                rn = Nothing
                                                yy1 = Nothing
                                                yy = Nothing
                                                pUMA_RACE1 = Nothing
                                                pUmaa_Race = Nothing
                                                t2 = Nothing
                                                q1 = Nothing

                                                dt4.Clear()
                                                dt4.Dispose()
                                                dt4 = Nothing
                                                pRACE = Nothing
                                                pUMA_RACE = Nothing
                                                t1 = Nothing
                                                dt1.Clear()
                                                dt1.Dispose()
                                                dt1 = Nothing
                                                con.Close()
                                                Exit Sub
                                            End If

                                            ym = ym - 1
                                            pUmaa_Race(17) = ym.ToString("00")
                                            pUMA_RACE1 = String.Join(",", pUmaa_Race)
                                            ym1 = Nothing
                                            ym = Nothing
                                        End If

                                        Dim yyy1 As String = CStr(rows4.Item("Year"))
                                        Dim yyy As Integer
                                        If IsNumeric(yyy1) Then
                                            yyy = Integer.Parse(yyy1)

                                        Else
                                            Emes = "3:Year2の数値変換エラー"
                                            i = Nothing
                                            t3 = Nothing
                                            rn = Nothing
                                            yy1 = Nothing
                                            yy = Nothing
                                            pUMA_RACE1 = Nothing
                                            pUmaa_Race = Nothing
                                            t2 = Nothing
                                            q1 = Nothing

                                            dt4.Clear()
                                            dt4.Dispose()
                                            dt4 = Nothing
                                            pRACE = Nothing
                                            pUMA_RACE = Nothing
                                            t1 = Nothing
                                            dt1.Clear()
                                            dt1.Dispose()
                                            dt1 = Nothing
                                            con.Close()
                                            Exit Sub
                                        End If
                                        ' itu is the card year minus the run year, padded to three
                                        ' digits. Card 2023 and run 2021 give "002"; a run after
                                        ' the card year gives a negative value such as "-002".
                                        Dim nyyyy As Integer = pYears - yyy

                                        Dim syy As String = nyyyy.ToString("000")
                                        ' ON CONFLICT DO NOTHING makes a repeat call skip pairs
                                        ' that are already stored. An existing row keeps its old
                                        ' rNo, interval and records.
                                        cmd.CommandText = "INSERT INTO pUMA_RACEu (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, itu, interval, UMA_RACE)
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @itu, @interval, @UMA_RACE)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                        ' One command serves every insert, so its parameters are
                                        ' cleared before each new set is bound.
                                        cmd.Parameters.Clear()
                                        cmd.Parameters.AddWithValue("@pYear", row1.Item("pYear") & "")
                                        cmd.Parameters.AddWithValue("@pMonthDay", row1.Item("pMonthDay") & "")
                                        cmd.Parameters.AddWithValue("@pJyoCD", row1.Item("pJyoCD") & "")
                                        cmd.Parameters.AddWithValue("@pKaiji", row1.Item("pKaiji") & "")
                                        cmd.Parameters.AddWithValue("@pNichiji", row1.Item("pNichiji") & "")
                                        cmd.Parameters.AddWithValue("@pRaceNum", row1.Item("pRaceNum") & "")
                                        cmd.Parameters.AddWithValue("@pUmaban", row1.Item("pUmaban") & "")
                                        cmd.Parameters.AddWithValue("@pKettoNum", row1.Item("pKettoNum") & "")
                                        ' pUMA_RACE is the card record, including any field 17
                                        ' change made in the "to" branch.
                                        cmd.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                                        cmd.Parameters.AddWithValue("@pRACE", pRACE)
                                        cmd.Parameters.AddWithValue("@Year", rows4.Item("Year") & "")
                                        cmd.Parameters.AddWithValue("@MonthDay", rows4.Item("MonthDay") & "")
                                        cmd.Parameters.AddWithValue("@JyoCD", rows4.Item("JyoCD") & "")
                                        cmd.Parameters.AddWithValue("@Kaiji", rows4.Item("Kaiji") & "")
                                        cmd.Parameters.AddWithValue("@Nichiji", rows4.Item("Nichiji") & "")
                                        cmd.Parameters.AddWithValue("@RaceNum", rows4.Item("RaceNum") & "")
                                        cmd.Parameters.AddWithValue("@Umaban", rows4.Item("Umaban") & "")
                                        cmd.Parameters.AddWithValue("@KettoNum", rows4.Item("KettoNum") & "")
                                        cmd.Parameters.AddWithValue("@rNo", rn)
                                        cmd.Parameters.AddWithValue("@itu", syy)
                                        cmd.Parameters.AddWithValue("@interval", i)
                                        ' pUMA_RACE1 is the run's record, with field 17 lowered
                                        ' for runs up to 2000.
                                        cmd.Parameters.AddWithValue("@UMA_RACE", pUMA_RACE1)
                                        cmd.ExecuteNonQuery()
                                        q1 = q1 + 1
                                        ' Mid takes five characters from position 4 of the elapsed
                                        ' TimeSpan text, its minutes and seconds:
                                        ' "00:12:34.5670000" shows "12:34".
                                        Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"

                                        ' DoEvents lets the label repaint and the form handle
                                        ' messages during the long loop.
                                        System.Windows.Forms.Application.DoEvents()
                                        ' t2 moves to this run's date only after a successful
                                        ' insert, so the next interval is measured from the last
                                        ' stored run.
                                        t2 = New Date(CInt(rows4.Item("Year")), CInt(Strings.Left(CStr(rows4.Item("MonthDay")), 2)), CInt(Strings.Right(CStr(rows4.Item("MonthDay")), 2)), 0, 0, 0)
                                        i = ""
                                        i = Nothing
                                        t3 = Nothing
                                        rn = ""
                                        rn = Nothing
                                        yy1 = ""
                                        yy1 = Nothing
                                        yy = Nothing
                                    End If
                                End If
                            Else
                                ' When unchecked, the steps are the same as the checked branch but
                                ' with no date filter, so runs after the card's date inside the
                                ' widened window are numbered too.
                                If pUmaa_Race(1) <> "9" Then
                                    ' MonthDay is split as in the checked branch; a malformed
                                    ' value throws into the Catch.
                                    Dim t3 As Date = New Date(CInt(rows4.Item("Year")), CInt(Strings.Left(CStr(rows4.Item("MonthDay")), 2)), CInt(Strings.Right(CStr(rows4.Item("MonthDay")), 2)), 0, 0, 0)
                                    Dim i As String
                                    ' The first kept run for the card gets 0000, and later ones
                                    ' get the day gap from t2.
                                    If t2 = t1 Then
                                        i = "0000"
                                    Else
                                        Dim Interval As TimeSpan = Nothing
                                        Interval = t3 - t2
                                        i = Interval.Days.ToString("0000")
                                        Interval = Nothing
                                    End If
                                    Dim rn As String = q1.ToString("000")
                                    Dim yy1 As String = CStr(rows4.Item("Year"))
                                    Dim yy As Integer
                                    If Integer.TryParse(yy1, yy) Then
                                        yy = Integer.Parse(yy1)
                                    Else
                                        Emes = "3:Year2の数値変換エラー"
                                        i = Nothing
                                        t3 = Nothing
                                        rn = Nothing
                                        yy1 = Nothing
                                        yy = Nothing
                                        pUMA_RACE1 = Nothing
                                        pUmaa_Race = Nothing
                                        t2 = Nothing
                                        q1 = Nothing

                                        dt4.Clear()
                                        dt4.Dispose()
                                        dt4 = Nothing
                                        pRACE = Nothing
                                        pUMA_RACE = Nothing
                                        t1 = Nothing
                                        dt1.Clear()
                                        dt1.Dispose()
                                        dt1 = Nothing
                                        con.Close()

                                        Exit Sub
                                    End If
                                    ' Field 17 of runs dated 2000 or earlier is lowered by one, as
                                    ' in the checked branch.
                                    If yy <= 2000 Then
                                        Dim ym1 As String = pUmaa_Race(17)
                                        Dim ym As Integer
                                        If Integer.TryParse(ym1, ym) Then
                                            ym = Integer.Parse(ym1)
                                        Else
                                            Emes = "3:馬齢の数値変換エラー"
                                            i = Nothing
                                            t3 = Nothing
                                            rn = Nothing
                                            yy1 = Nothing
                                            yy = Nothing
                                            pUMA_RACE1 = Nothing
                                            pUmaa_Race = Nothing
                                            t2 = Nothing
                                            q1 = Nothing

                                            dt4.Clear()
                                            dt4.Dispose()
                                            dt4 = Nothing
                                            pRACE = Nothing
                                            pUMA_RACE = Nothing
                                            t1 = Nothing
                                            dt1.Clear()
                                            dt1.Dispose()
                                            dt1 = Nothing
                                            con.Close()
                                            Exit Sub
                                        End If

                                        ym = ym - 1
                                        pUmaa_Race(17) = ym.ToString("00")
                                        pUMA_RACE1 = String.Join(",", pUmaa_Race)
                                        ym1 = Nothing
                                        ym = Nothing
                                    End If

                                    Dim yyy1 As String = CStr(rows4.Item("Year"))
                                    Dim yyy As Integer
                                    If IsNumeric(yyy1) Then
                                        yyy = Integer.Parse(yyy1)

                                    Else
                                        Emes = "3:Year2の数値変換エラー"
                                        i = Nothing
                                        t3 = Nothing
                                        rn = Nothing
                                        yy1 = Nothing
                                        yy = Nothing
                                        pUMA_RACE1 = Nothing
                                        pUmaa_Race = Nothing
                                        t2 = Nothing
                                        q1 = Nothing

                                        dt4.Clear()
                                        dt4.Dispose()
                                        dt4 = Nothing
                                        pRACE = Nothing
                                        pUMA_RACE = Nothing
                                        t1 = Nothing
                                        dt1.Clear()
                                        dt1.Dispose()
                                        dt1 = Nothing
                                        con.Close()
                                        Exit Sub
                                    End If
                                    ' itu here can be negative for runs after the card year, since
                                    ' the unchecked window extends forward.
                                    Dim nyyyy As Integer = pYears - yyy

                                    Dim syy As String = nyyyy.ToString("000")
                                    ' The insert and its conflict rule are the same as in the
                                    ' checked branch, so both modes write into the same key space.
                                    cmd.CommandText = "INSERT INTO pUMA_RACEu (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, itu, interval, UMA_RACE)
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @itu, @interval, @UMA_RACE)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                    cmd.Parameters.Clear()
                                    cmd.Parameters.AddWithValue("@pYear", row1.Item("pYear") & "")
                                    cmd.Parameters.AddWithValue("@pMonthDay", row1.Item("pMonthDay") & "")
                                    cmd.Parameters.AddWithValue("@pJyoCD", row1.Item("pJyoCD") & "")
                                    cmd.Parameters.AddWithValue("@pKaiji", row1.Item("pKaiji") & "")
                                    cmd.Parameters.AddWithValue("@pNichiji", row1.Item("pNichiji") & "")
                                    cmd.Parameters.AddWithValue("@pRaceNum", row1.Item("pRaceNum") & "")
                                    cmd.Parameters.AddWithValue("@pUmaban", row1.Item("pUmaban") & "")
                                    cmd.Parameters.AddWithValue("@pKettoNum", row1.Item("pKettoNum") & "")
                                    cmd.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                                    cmd.Parameters.AddWithValue("@pRACE", pRACE)
                                    cmd.Parameters.AddWithValue("@Year", rows4.Item("Year") & "")
                                    cmd.Parameters.AddWithValue("@MonthDay", rows4.Item("MonthDay") & "")
                                    cmd.Parameters.AddWithValue("@JyoCD", rows4.Item("JyoCD") & "")
                                    cmd.Parameters.AddWithValue("@Kaiji", rows4.Item("Kaiji") & "")
                                    cmd.Parameters.AddWithValue("@Nichiji", rows4.Item("Nichiji") & "")
                                    cmd.Parameters.AddWithValue("@RaceNum", rows4.Item("RaceNum") & "")
                                    cmd.Parameters.AddWithValue("@Umaban", rows4.Item("Umaban") & "")
                                    cmd.Parameters.AddWithValue("@KettoNum", rows4.Item("KettoNum") & "")
                                    cmd.Parameters.AddWithValue("@rNo", rn)
                                    cmd.Parameters.AddWithValue("@itu", syy)
                                    cmd.Parameters.AddWithValue("@interval", i)
                                    cmd.Parameters.AddWithValue("@UMA_RACE", pUMA_RACE1)
                                    cmd.ExecuteNonQuery()
                                    q1 = q1 + 1
                                    Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"

                                    System.Windows.Forms.Application.DoEvents()
                                    ' Advancing t2 here keeps the next interval relative to the
                                    ' last stored run.
                                    t2 = New Date(CInt(rows4.Item("Year")), CInt(Strings.Left(CStr(rows4.Item("MonthDay")), 2)), CInt(Strings.Right(CStr(rows4.Item("MonthDay")), 2)), 0, 0, 0)
                                    i = ""
                                    i = Nothing
                                    t3 = Nothing
                                    rn = ""
                                    rn = Nothing
                                    yy1 = ""
                                    yy1 = Nothing
                                    yy = Nothing
                                End If

                            End If
                            ' The per-row locals are cleared before the next run; this does not
                            ' touch what was already inserted.
                            pUMA_RACE1 = ""
                            pUMA_RACE1 = Nothing
                            ReDim pUmaa_Race(0)
                            pUmaa_Race = Nothing
                            nYMD = Nothing
                        Next
                        ' Clearing t2 returns it to the default Date, equal to t1, so the next
                        ' card starts with interval 0000; q1 is reset to 1 when the next card is
                        ' processed.
                        t2 = Nothing
                        q1 = Nothing
                        ' dt4 is rebuilt for every card row, so it is released here before the
                        ' next one.
                        dt4.Clear()
                        dt4.Dispose()
                        dt4 = Nothing
                        pRACE = ""
                        pRACE = Nothing
                        pUMA_RACE = ""
                        pUMA_RACE = Nothing
                        ReDim pUmaFields(0)
                        pUmaFields = Nothing
                        pYMD = Nothing
                        tNen = Nothing
                        nen = Nothing
                        oldY = Nothing
                    Next
                    ' dt1 is released only after all card rows have been processed, and only then
                    ' is the transaction committed.
                    t1 = Nothing
                    dt1.Clear()
                    dt1.Dispose()
                    dt1 = Nothing
                    ' Commit is reached only when every card row passed every check. The
                    ' connection is closed before the transaction object is disposed.
                    mytrans.Commit()
                    con.Close()


                    mytrans.Dispose()
                    mytrans = Nothing
                End Using
            End Using

        Catch ex As Exception
            ' Any exception ends up here, such as a failed Integer.Parse, a record with too few
            ' fields, a null cell or a malformed date. The message goes to Emes, the Using blocks
            ' dispose the connection, and the uncommitted inserts are not kept.
            Emes = ex.Message
        End Try

    End Sub

End Class
