' Builds the pUMA_RACEu table in KakoJyuK.db by pairing each row of pUMA_RACE with the same
' horse's earlier UMA_RACE rows from JVData.db. For each source row it picks a window of years
' from field 17 of its pUMA_RACE text. It then walks the matching history in date order. Each kept
' history row is written with a running sequence number, the days since the previous kept row and
' the year gap. All inserts share one transaction on the first connection, committed only after
' every source row is done. Any parse failure sets Emes and leaves the method early.
Imports System.Data.SQLite

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Success and failure are reported only through Emes and Label1. No result is returned, and an
    ''' exception anywhere ends the whole run through the Catch.
    ''' </summary>
    Private Sub Testnow3()

        Try
            ' The relative file name is resolved against the process working directory, so both
            ' databases must sit there.
            Using connection = New SQLiteConnection("Data Source=KakoJyuK.db")

                connection.Open()

                Using command = connection.CreateCommand()

                    ' The primary key joins the history race's identity to the source race's
                    ' identity. The same history race can therefore appear once for each source
                    ' race it is paired with. The key has no pUmaban, so two source rows differing
                    ' only in that column collide.
                    command.CommandText =
                "CREATE TABLE IF NOT EXISTS pUMA_RACEu (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, itu text, interval text, UMA_RACE text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    command.ExecuteNonQuery()
                    Dim ds = New DataSet()
                    Dim dt = New DataTable()
                    ' The whole source table is loaded into memory before any insert, so rows
                    ' added to pUMA_RACE during the loop are not seen. The ORDER BY fixes the
                    ' processing order, which affects only the order of inserts.
                    Dim adp = New SQLiteDataAdapter("SELECT * FROM pUMA_RACE ORDER BY pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban", connection)
                    adp.Fill(ds, "PO")
                    dt = ds.Tables("PO")
                    adp.Dispose()
                    command.CommandText = "pragma synchronous=Normal"
                    command.ExecuteNonQuery()
                    command.CommandText = "PRAGMA journal_mode=WAL"
                    command.ExecuteNonQuery()
                    Dim tran As SQLiteTransaction
                    ' Every insert below joins this transaction. It is committed only at the end
                    ' of the outer loop, so an early Exit Sub or an exception leaves this run's
                    ' rows uncommitted.
                    tran = connection.BeginTransaction()
                    ' A default Date acts only as a marker. It is compared with dateZ to tell
                    ' whether a history row has been written yet for the current source row.
                    Dim date99 = New Date
                    For Each row As DataRow In dt.Rows
                        Dim pRace = CType(row("pRACE"), String)
                        Dim pUMA_RACE = CType(row("pUMA_RACE"), String)
                        Dim pbuf As String() = pUMA_RACE.Split(","c)

                        Dim pYMD As Integer
                        ' The source race date is packed into one number by text concatenation,
                        ' such as "2023" and "0415" giving 20230415. Later comparisons with
                        ' history dates then become plain integer comparisons.
                        pYMD = Integer.Parse(row("pYear") & row("pMonthDay"))
                        Dim pBlo As Integer
                        ' Field 17 of the comma-split pUMA_RACE text must exist and be numeric.
                        ' Otherwise an exception goes to the Catch and the run stops.
                        pBlo = Integer.Parse(pbuf(17))
                        Dim pkansan As Integer
                        pkansan = Integer.Parse(row("pYear"))
                        pBlo = pBlo - 2
                        If pBlo < 0 Then
                            pBlo = 0
                        End If

                        ' The search starts two years less than field 17 back from the source
                        ' year. For pYear 2023 and field 17 of 5, pBlo is 3 and sYear is 2020. A
                        ' field 17 of 2 or less gives pBlo 0, so only the source year itself is
                        ' searched.
                        Dim sYear As Integer = pkansan - pBlo

                        Dim dt2 = New DataTable()
                        Using connection2 = New SQLiteConnection("Data Source=JVData.db")
                            connection2.Open()
                            Dim ds2 = New DataSet()

                            ' The year bounds are concatenated as text and compared with the text
                            ' Year column. This works for four-digit years. The horse identifier
                            ' is bound as a parameter, and the rows come back sorted by date so
                            ' the interval and sequence logic below can rely on that order.
                            Dim adp2 = New SQLiteDataAdapter("SELECT * FROM UMA_RACE WHERE Year BETWEEN '" & sYear & "' and '" & pkansan & "' and KettoNum = @KettoNum ORDER BY Year, MonthDay", connection2)
                            adp2.SelectCommand.Parameters.AddWithValue("@KettoNum", row("pKettoNum").ToString())
                            adp2.Fill(ds2, "PO2")
                            dt2 = ds2.Tables("PO2")
                            adp2.Dispose()
                        End Using

                        Dim Year_str = CType(row("pYear"), String)
                        Dim Year_int As Integer
                        ' Year_int is the source year used for the year gap of every history row
                        ' of this source row.
                        If IsNumeric(Year_str) Then
                            Year_int = Integer.Parse(Year_str)
                        Else
                            ' The cleanup closes the main connection without committing, so
                            ' inserts made so far in this run are dropped.
                            Emes = "3:pYearの数値変換エラー"
                            dt2.Clear()
                            dt2.Dispose()
                            dt2 = Nothing
                            pRace = Nothing
                            pUMA_RACE = Nothing
                            date99 = Nothing
                            dt.Clear()
                            dt.Dispose()
                            dt = Nothing
                            connection.Close()
                            Exit Sub
                        End If

                        ' The sequence number restarts at 1 for each source row and rises only for
                        ' history rows that are actually inserted.
                        Dim rno As Integer = 1
                        Dim dateZ = New Date
                        ' dateZ holds the date of the previously inserted history row for this
                        ' source row. It stays at the default until the first insert.
                        For Each row2 As DataRow In dt2.Rows
                            Dim pbuf2 As String = CType(row2("UMA_RACE"), String)
                            Dim pbuf22 As String() = pbuf2.Split(","c)
                            Dim YMD2 As Integer = Integer.Parse(row2("Year") & row2("MonthDay"))

                            ' Only history rows on or before the source race date are kept, the
                            ' same day included. Later rows fetched because they fall inside the
                            ' source year are skipped.
                            If pYMD >= YMD2 Then
                                ' History rows whose second comma field is "9" are skipped
                                ' entirely. They get no sequence number and do not move dateZ.
                                If pbuf22(1) <> "9" Then
                                    Dim time9 As DateTime
                                    time9 = New DateTime(row2("Year"), Strings.Left(row2("MonthDay"), 2), Strings.Right(row2("MonthDay"), 2), 0, 0, 0)

                                    Dim if11 As String
                                    ' The first kept row gets interval "0000". Later rows get the
                                    ' whole days since the previous kept row, such as 2023-03-01
                                    ' to 2023-04-15 giving "0045".
                                    If dateZ = date99 Then
                                        if11 = "0000"
                                    Else
                                        Dim span = New TimeSpan()
                                        span = time9 - dateZ
                                        if11 = span.Days.ToString("0000")
                                        span = Nothing
                                    End If

                                    Dim if12 As String
                                    ' Zero-padded to three digits, so the first kept row is "001".
                                    if12 = rno.ToString("000")

                                    Dim Yeara = CType(row2("Year"), String)
                                    Dim Year2 As Integer
                                    If Integer.TryParse(Yeara, Year2) Then
                                        Year2 = Integer.Parse(Yeara)
                                    Else
                                        Emes = "3:Year2の数値変換エラー"
                                        if11 = Nothing
                                        time9 = Nothing
                                        if12 = Nothing
                                        Yeara = Nothing
                                        Year2 = Nothing
                                        pbuf2 = Nothing
                                        pbuf22 = Nothing
                                        dateZ = Nothing
                                        rno = Nothing
                                        dt2.Clear()
                                        dt2.Dispose()
                                        dt2 = Nothing
                                        pRace = Nothing
                                        pUMA_RACE = Nothing
                                        date99 = Nothing
                                        dt.Clear()
                                        dt.Dispose()
                                        dt = Nothing
                                        connection.Close()
                                        Exit Sub
                                    End If

                                    ' For history years up to 2000, field 17 of the history text
                                    ' is lowered by one and written back as two digits, so "05"
                                    ' becomes "04". The rejoined text is stored in place of the
                                    ' original.
                                    If Year2 <= 2000 Then
                                        Dim bni = pbuf22(17)
                                        Dim Bnum As Integer
                                        If Integer.TryParse(bni, Bnum) Then
                                            Bnum = Integer.Parse(bni)
                                        Else
                                            Emes = "3:馬齢の数値変換エラー"
                                            if11 = Nothing
                                            time9 = Nothing
                                            if12 = Nothing
                                            Yeara = Nothing
                                            Year2 = Nothing
                                            pbuf2 = Nothing
                                            pbuf22 = Nothing
                                            dateZ = Nothing
                                            rno = Nothing
                                            dt2.Clear()
                                            dt2.Dispose()
                                            dt2 = Nothing
                                            pRace = Nothing
                                            pUMA_RACE = Nothing
                                            date99 = Nothing
                                            dt.Clear()
                                            dt.Dispose()
                                            dt = Nothing
                                            connection.Close()
                                            Exit Sub
                                        End If
                                        Bnum = Bnum - 1
                                        pbuf22(17) = Bnum.ToString("00")
                                        pbuf2 = String.Join(",", pbuf22)
                                        bni = Nothing
                                        Bnum = Nothing
                                    End If

                                    Dim giti = CType(row2("Year"), String)
                                    Dim giti2 As Integer
                                    If IsNumeric(giti) Then
                                        giti2 = Integer.Parse(giti)
                                    Else
                                        Emes = "3:Year2の数値変換エラー"
                                        if11 = Nothing
                                        time9 = Nothing
                                        if12 = Nothing
                                        Yeara = Nothing
                                        Year2 = Nothing
                                        pbuf2 = Nothing
                                        pbuf22 = Nothing
                                        dateZ = Nothing
                                        rno = Nothing
                                        dt2.Clear()
                                        dt2.Dispose()
                                        dt2 = Nothing
                                        pRace = Nothing
                                        pUMA_RACE = Nothing
                                        date99 = Nothing
                                        dt.Clear()
                                        dt.Dispose()
                                        dt = Nothing
                                        connection.Close()
                                        Exit Sub
                                    End If
                                    ' The gap is source year minus history year, such as 2023 and
                                    ' 2021 giving "002". It counts calendar years only, not
                                    ' months.
                                    Dim itu = Year_int - giti2
                                    Dim if13 As String
                                    if13 = itu.ToString("000")

                                    ' ON CONFLICT DO NOTHING makes a rerun skip pairs already
                                    ' stored instead of failing. The rNo and interval values
                                    ' already stored for those pairs are kept.
                                    command.CommandText = "INSERT INTO pUMA_RACEu (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, itu, interval, UMA_RACE)
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @itu, @interval, @UMA_RACE)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                    ' The same command object is reused for every insert, so the
                                    ' previous row's parameters must be cleared before binding new
                                    ' ones.
                                    command.Parameters.Clear()
                                    command.Parameters.AddWithValue("@pYear", row("pYear").ToString())
                                    command.Parameters.AddWithValue("@pMonthDay", row("pMonthDay").ToString())
                                    command.Parameters.AddWithValue("@pJyoCD", row("pJyoCD").ToString())
                                    command.Parameters.AddWithValue("@pKaiji", row("pKaiji").ToString())
                                    command.Parameters.AddWithValue("@pNichiji", row("pNichiji").ToString())
                                    command.Parameters.AddWithValue("@pRaceNum", row("pRaceNum").ToString())
                                    command.Parameters.AddWithValue("@pUmaban", row("pUmaban").ToString())
                                    command.Parameters.AddWithValue("@pKettoNum", row("pKettoNum").ToString())
                                    command.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                                    command.Parameters.AddWithValue("@pRACE", pRace)
                                    command.Parameters.AddWithValue("@Year", row2("Year").ToString())
                                    command.Parameters.AddWithValue("@MonthDay", row2("MonthDay").ToString())
                                    command.Parameters.AddWithValue("@JyoCD", row2("JyoCD").ToString())
                                    command.Parameters.AddWithValue("@Kaiji", row2("Kaiji").ToString())
                                    command.Parameters.AddWithValue("@Nichiji", row2("Nichiji").ToString())
                                    command.Parameters.AddWithValue("@RaceNum", row2("RaceNum").ToString())
                                    command.Parameters.AddWithValue("@Umaban", row2("Umaban").ToString())
                                    command.Parameters.AddWithValue("@KettoNum", row2("KettoNum").ToString())
                                    command.Parameters.AddWithValue("@rNo", if12)
                                    command.Parameters.AddWithValue("@itu", if13)
                                    command.Parameters.AddWithValue("@interval", if11)
                                    command.Parameters.AddWithValue("@UMA_RACE", pbuf2)
                                    command.ExecuteNonQuery()
                                    ' Incremented only after a successful insert, so skipped rows
                                    ' leave no gaps in rNo.
                                    rno = rno + 1
                                    ' Takes five characters starting at the fourth of the elapsed
                                    ' text. For a TimeSpan such as 00:12:34.5 that gives 12:34.
                                    Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                                    ' Pumps the message loop so the label repaints during the long
                                    ' transaction. This lets other form events run while the loop
                                    ' is still in progress.
                                    Application.DoEvents()
                                    ' The date of the row just inserted becomes the base for the
                                    ' next row's interval.
                                    dateZ = New Date(row2("Year"), Strings.Left(row2("MonthDay"), 2), Strings.Right(row2("MonthDay"), 2), 0, 0, 0)
                                    time9 = New Date
                                    if11 = Nothing
                                    time9 = Nothing
                                    if12 = Nothing
                                    Yeara = Nothing
                                    Year2 = Nothing
                                End If
                            End If
                            pbuf2 = Nothing
                            pbuf22 = Nothing
                        Next
                        ' rno and dateZ are reset here, but each outer pass declares them again.
                        ' Each source row starts from sequence 1 and the "0000" interval either
                        ' way.
                        dateZ = Nothing
                        rno = Nothing
                        dt2.Clear()
                        dt2.Dispose()
                        dt2 = Nothing
                        pRace = Nothing
                        pUMA_RACE = Nothing
                    Next
                    date99 = Nothing
                    dt.Clear()
                    dt.Dispose()
                    dt = Nothing
                    ' Reached only if every source row was processed without an early exit or
                    ' exception. This is the single point where the run's inserts become
                    ' permanent.
                    tran.Commit()
                    connection.Close()
                    tran.Dispose()
                    tran = Nothing

                End Using
            End Using
        Catch ex As Exception
            ' Only the message is kept. Closing the connection through the Using blocks leaves the
            ' uncommitted transaction's inserts unsaved.
            Emes = ex.Message
        End Try
    End Sub

End Class
