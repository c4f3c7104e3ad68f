' Builds the pUMA_RACEur5 table in KakoJyuK.db from the rows of pUMA_RACEur4. For each of those
' rows, the race's entries are loaded from UMA_RACE_3F and their Time values are turned into
' numbers. The Time of the horse that row names is then compared with the five best times in that
' race. The five gaps are stored as one comma-joined Time5s string next to the copied columns.
' Reads run on two other connections while every insert goes through Cn's single transaction,
' which is committed only after both readers are closed.
Imports System.Data.SQLite
Partial Public Class Form5
    Inherits Form

    ''' <summary>
    ''' Works through every pUMA_RACEur4 row and inserts at most one pUMA_RACEur5 row per matching
    ''' entry. Errors are not thrown to the caller: the message goes into Emes, and Emes is also set
    ''' when pUMA_RACEur4 is empty.
    ''' </summary>
    Private Sub Testnow15()

        Try
            Using Cn As New SQLiteConnection("Data Source=KakoJyuK.db")
                Cn.Open()
                Using Cmd As SQLiteCommand = Cn.CreateCommand

                    ' The 14-column primary key joins the current race entry with the p-prefixed
                    ' race entry. It is the key that the ON CONFLICT clauses below test against.
                    Cmd.CommandText =
                        "CREATE TABLE IF NOT EXISTS pUMA_RACEur5 (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, rrNo text, itu text, days text, interval text, Kurasu text, KurasuNo text, L3f text, L3fJyuni text, L3fJyuniS text, Time5s text, UMA_RACE text, RACE text, nenBamei text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"

                    ' Creation runs before the transaction starts, so the table exists even if the
                    ' later work fails.
                    Cmd.ExecuteNonQuery()

                    ' Normal sync lowers the flushes per commit; with WAL below this keeps one
                    ' large commit fast.
                    Cmd.CommandText = "pragma synchronous=Normal"
                    Cmd.ExecuteNonQuery()
                    ' In WAL mode the readers on Cn2 and Cn3 can read the file while Cn holds the
                    ' open write transaction.
                    Cmd.CommandText = "PRAGMA journal_mode=WAL"
                    Cmd.ExecuteNonQuery()

                    ' From here every Cmd statement on Cn is part of this one transaction, so
                    ' nothing is written until Commit. If an exception jumps to Catch, Commit
                    ' never runs and this run's inserts are not kept.
                    Dim sqlt As SQLiteTransaction = Cn.BeginTransaction()

                    ' Cn2 holds the reader over pUMA_RACEur4 open for the whole loop, so the
                    ' adapter queries need their own connection, Cn3.
                    Using Cn2 As New SQLiteConnection("Data Source=KakoJyuK.db")
                        Cn2.Open()
                        Using cmd2 As SQLiteCommand = Cn2.CreateCommand
                            Using Cn3 As New SQLiteConnection("Data Source=KakoJyuK.db")
                                Cn3.Open()
                                Using cmd3 As SQLiteCommand = Cn3.CreateCommand
                                    '馬データのTimeがわかる
                                    cmd2.CommandText = "SELECT * FROM pUMA_RACEur4 ORDER BY Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum"
                                    ' Rows come in race-key order, and each row is handled on its
                                    ' own without depending on the one before it.
                                    Using sdr As SQLiteDataReader = cmd2.ExecuteReader()
                                        If sdr.HasRows = True Then

                                            While sdr.Read = True

                                                ' These four values are passed to AddUr5Parameters
                                                ' as they are, not read from the reader again.
                                                Dim pRACE As String = sdr.Item("pRACE")
                                                Dim pUMA_RACE As String = sdr.Item("pUMA_RACE")
                                                Dim UMA_RACE As String = sdr.Item("UMA_RACE")
                                                Dim RACE As String = sdr.Item("RACE")
                                                Dim ds1 As New DataSet
                                                Dim dt As New DataTable
                                                Dim da As SQLiteDataAdapter

                                                ' Loads every entry of the race that the current row
                                                ' names. ORDER BY Time sorts the text values, so for
                                                ' four-digit strings the fastest time comes first.
                                                da = New SQLiteDataAdapter("SELECT * FROM UMA_RACE_3F WHERE Year = @Year And MonthDay = @MonthDay And JyoCD = @JyoCD And Kaiji = @Kaiji And  Nichiji = @Nichiji And RaceNum = @RaceNum ORDER BY Time", Cn3)
                                                da.SelectCommand.Parameters.AddWithValue("@Year", sdr.Item("Year") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@MonthDay", sdr.Item("MonthDay") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@JyoCD", sdr.Item("JyoCD") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@Kaiji", sdr.Item("Kaiji") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@Nichiji", sdr.Item("Nichiji") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@RaceNum", sdr.Item("RaceNum") & "")
                                                ' The table name ORG1 is local to ds1, which is made
                                                ' fresh on each outer row.
                                                da.Fill(ds1, "ORG1")
                                                dt = ds1.Tables("ORG1")

                                                ' p counts valid times, and T1 to T5 keep the first
                                                ' five of them. A race with fewer valid times leaves
                                                ' the rest at 0.
                                                Dim p As Integer = 0
                                                Dim T1 As Integer = 0
                                                Dim T2 As Integer = 0
                                                Dim T3 As Integer = 0
                                                Dim T4 As Integer = 0
                                                Dim T5 As Integer = 0
                                                Dim t12 As Integer = 0
                                                Dim t13 As Integer = 0
                                                Dim t14 As Integer = 0
                                                Dim t15 As Integer = 0
                                                Dim t16 As Integer = 0
                                                ' The Time value "0000" is skipped, so it neither
                                                ' takes a rank nor moves p.
                                                For Each rowd As DataRow In dt.Rows
                                                    'G1を集計
                                                    If rowd.Item("Time") <> "0000" Then
                                                        p = p + 1
                                                        ' Since rows are sorted by Time, T1 ends up holding
                                                        ' the smallest valid time and T5 the fifth smallest.
                                                        Select Case p
                                                            Case 1
                                                                ' The first character times 600, plus the next three
                                                                ' characters read as a number. For example, "1234"
                                                                ' becomes 1*600+234 = 834. Time must be at least
                                                                ' four characters or Substring throws.
                                                                T1 = rowd.Item("Time").Substring(0, 1) * 600
                                                                T1 = T1 + rowd.Item("Time").Substring(1, 3)

                                                            Case 2
                                                                T2 = rowd.Item("Time").Substring(0, 1) * 600
                                                                T2 = T2 + rowd.Item("Time").Substring(1, 3)

                                                            Case 3
                                                                T3 = rowd.Item("Time").Substring(0, 1) * 600
                                                                T3 = T3 + rowd.Item("Time").Substring(1, 3)

                                                            Case 4
                                                                T4 = rowd.Item("Time").Substring(0, 1) * 600
                                                                T4 = T4 + rowd.Item("Time").Substring(1, 3)

                                                            Case 5
                                                                T5 = rowd.Item("Time").Substring(0, 1) * 600
                                                                T5 = T5 + rowd.Item("Time").Substring(1, 3)

                                                        End Select
                                                    End If
                                                Next
                                                ' The second pass looks only for the row of the
                                                ' horse that the outer row names.
                                                p = 0
                                                'G1を入手の場合、G2を集計
                                                For Each rowd As DataRow In dt.Rows
                                                    ' Matches the race key plus Umaban and KettoNum.
                                                    ' Each matching row gives one insert attempt, and a
                                                    ' repeat key is dropped by ON CONFLICT.
                                                    If sdr.Item("Year") = rowd.Item("Year") And sdr.Item("MonthDay") = rowd.Item("MonthDay") And sdr.Item("JyoCD") = rowd.Item("JyoCD") And sdr.Item("Kaiji") = rowd.Item("Kaiji") And sdr.Item("Nichiji") = rowd.Item("Nichiji") And sdr.Item("RaceNum") = rowd.Item("RaceNum") And sdr.Item("Umaban") = rowd.Item("Umaban") And sdr.Item("KettoNum") = rowd.Item("KettoNum") Then
                                                        Dim rt As Integer
                                                        Dim t21 As String
                                                        Dim t22 As String
                                                        Dim t23 As String
                                                        Dim t25 As String
                                                        Dim t26 As String
                                                        Dim time5 As String
                                                        ' A horse with a valid time gets gaps; "0000" and
                                                        ' anything else fall to the fixed codes below.
                                                        If rowd.Item("Time") <> "0000" Then
                                                            ' The same conversion as T1 to T5, so the gaps
                                                            ' compare like with like.
                                                            rt = rowd.Item("Time").Substring(0, 1) * 600
                                                            rt = rt + rowd.Item("Time").Substring(1, 3)

                                                            ' With five valid times every gap is real. For
                                                            ' example, rt=834 with T1=820 gives t12=14, and with
                                                            ' T5=840 gives t16=-6.
                                                            If T5 <> 0 Then
                                                                t12 = rt - T1
                                                                t13 = rt - T2
                                                                t14 = rt - T3
                                                                t15 = rt - T4
                                                                t16 = rt - T5
                                                            Else
                                                                ' Each rank the race did not fill gets 9998 in place
                                                                ' of a gap. Because this horse's own time is valid,
                                                                ' T1 is always set here.
                                                                If T2 = 0 Then
                                                                    t12 = rt - T1
                                                                    t13 = 9998
                                                                    t14 = 9998
                                                                    t15 = 9998
                                                                    t16 = 9998

                                                                ElseIf T3 = 0 Then
                                                                    t12 = rt - T1
                                                                    t13 = rt - T2
                                                                    t14 = 9998
                                                                    t15 = 9998
                                                                    t16 = 9998

                                                                ElseIf T4 = 0 Then
                                                                    t12 = rt - T1
                                                                    t13 = rt - T2
                                                                    t14 = rt - T3
                                                                    t15 = 9998
                                                                    t16 = 9998

                                                                ElseIf T5 = 0 Then
                                                                    t12 = rt - T1
                                                                    t13 = rt - T2
                                                                    t14 = rt - T3
                                                                    t15 = rt - T4
                                                                    t16 = 9998

                                                                End If


                                                            End If

                                                            ' The format pads to four digits. 14 becomes "0014",
                                                            ' and a negative gap such as -6 becomes "-0006", so
                                                            ' fields do not all have the same width.
                                                            t21 = t12.ToString("0000")
                                                            t22 = t13.ToString("0000")
                                                            t23 = t14.ToString("0000")
                                                            t25 = t15.ToString("0000")
                                                            t26 = t16.ToString("0000")

                                                            ' Example result: "0014,0008,0000,9998,9998" for a
                                                            ' race with only three valid times.
                                                            time5 = t21 & "," & t22 & "," & t23 & "," & t25 & "," & t26

                                                            ' DO NOTHING on a key conflict keeps the row already
                                                            ' there. Running the method again therefore adds
                                                            ' only keys that are new.
                                                            Cmd.CommandText =
"INSERT INTO pUMA_RACEur5 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, Time5s, UMA_RACE, RACE, nenBamei) 
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @L3f, @L3fJyuni, @L3fJyuniS, @Time5s, @UMA_RACE, @RACE, @nenBamei)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                                            ' Parameters are rebuilt for each insert because Cmd
                                                            ' is reused for every row.
                                                            AddUr5Parameters(Cmd, sdr, pUMA_RACE, pRACE, time5, UMA_RACE, RACE)
                                                            Cmd.ExecuteNonQuery()


                                                        ElseIf rowd.Item("Time") = "0000" Then
                                                            ' A horse whose Time is "0000" gets 9999 in all five
                                                            ' places.
                                                            time5 = "9999,9999,9999,9999,9999"

                                                            Cmd.CommandText =
"INSERT INTO pUMA_RACEur5 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, Time5s, UMA_RACE, RACE, nenBamei) 
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @L3f, @L3fJyuni, @L3fJyuniS, @Time5s, @UMA_RACE, @RACE, @nenBamei)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                                            AddUr5Parameters(Cmd, sdr, pUMA_RACE, pRACE, time5, UMA_RACE, RACE)
                                                            Cmd.ExecuteNonQuery()
                                                        Else
                                                            ' 9997 is written only when Time is neither unequal
                                                            ' nor equal to "0000".
                                                            time5 = "9997,9997,9997,9997,9997"

                                                            Cmd.CommandText =
                                            "INSERT INTO pUMA_RACEur5 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, Time5s, UMA_RACE, RACE, nenBamei) 
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @L3f, @L3fJyuni, @L3fJyuniS, @Time5s, @UMA_RACE, @RACE, @nenBamei)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                                            AddUr5Parameters(Cmd, sdr, pUMA_RACE, pRACE, time5, UMA_RACE, RACE)
                                                            Cmd.ExecuteNonQuery()

                                                        End If
                                                        ' Clears the per-horse values so nothing is carried
                                                        ' into the next matching row.
                                                        time5 = Nothing
                                                        t12 = 0
                                                        t13 = 0
                                                        t14 = 0
                                                        t15 = 0
                                                        t16 = 0
                                                        t21 = Nothing
                                                        t22 = Nothing
                                                        t23 = Nothing
                                                        t25 = Nothing
                                                        t26 = Nothing
                                                        rt = 0
                                                    End If
                                                Next

                                                ' Frees the race's DataTable and adapter before the
                                                ' next outer row loads its own.
                                                ds1.Clear()
                                                dt.Clear()
                                                da.Dispose()
                                                da = Nothing
                                                ds1 = Nothing
                                                dt = Nothing


                                                p = 0
                                                T1 = 0
                                                T2 = 0
                                                T3 = 0
                                                T4 = 0
                                                T5 = 0

                                                UMA_RACE = Nothing
                                                pUMA_RACE = Nothing
                                                pRACE = Nothing
                                                RACE = Nothing
                                                ' Shows the elapsed time of swt. If Elapsed formats
                                                ' as hh:mm:ss.fffffff, taking 5 characters from
                                                ' position 4 keeps mm:ss, e.g. "00:03:27.1234567"
                                                ' gives "03:27".
                                                Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                                                ' Lets the form repaint and take input during this
                                                ' long loop on the UI thread.
                                                Application.DoEvents()

                                            End While
                                            sdr.Close()
                                        Else
                                            ' Only this message is set; the transaction is still
                                            ' committed, with no rows added.
                                            Emes = "pUMA_RACEur4のレコードがありません"

                                        End If
                                    End Using
                                End Using
                                ' Both reader connections are closed before Commit, so no read is
                                ' left open when Cn writes its changes.
                                Cn3.Close()

                            End Using
                        End Using
                        Cn2.Close()

                    End Using
                    ' One commit for all inserts of the run.
                    sqlt.Commit()

                    Cn.Close()


                    sqlt.Dispose()
                    sqlt = Nothing
                End Using

            End Using

                ' Forces a collection once all connections and per-row objects are released.
                GC.Collect()

        Catch ex As Exception
            ' Any failure, including a bad Time format or a lock on the file, ends the run here
            ' with only the message kept.
            Emes = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Binds all 32 parameters of the pUMA_RACEur5 insert. 27 of them are copied by name from the
    ''' current pUMA_RACEur4 row, and 5 come from the caller.
    ''' </summary>
    Private Shared Sub AddUr5Parameters(cmd As SQLiteCommand, sdr As SQLiteDataReader, pUMA_RACE As String, pRACE As String, time5 As String, UMA_RACE As String, RACE As String)
        ' Without clearing, the parameters of the previous insert would pile up on the reused
        ' command.
        cmd.Parameters.Clear()
        ' Each name here must be both a column of pUMA_RACEur4 and a parameter name in the INSERT
        ' text, or the read or the bind fails.
        For Each col As String In New String() {"pYear", "pMonthDay", "pJyoCD", "pKaiji", "pNichiji", "pRaceNum", "pUmaban", "pKettoNum", "Year", "MonthDay", "JyoCD", "Kaiji", "Nichiji", "RaceNum", "Umaban", "KettoNum", "rNo", "rrNo", "itu", "days", "interval", "Kurasu", "KurasuNo", "L3f", "L3fJyuni", "L3fJyuniS", "nenBamei"}
            ' Joining with an empty string stores every value as text, and a null value turns into
            ' an empty string.
            cmd.Parameters.AddWithValue("@" & col, sdr.Item(col) & "")
        Next
        cmd.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE & "")
        cmd.Parameters.AddWithValue("@pRACE", pRACE & "")
        ' time5 is the comma-joined gap string, or one of the fixed 9999 or 9997 strings, built by
        ' the caller.
        cmd.Parameters.AddWithValue("@Time5s", time5 & "")
        cmd.Parameters.AddWithValue("@UMA_RACE", UMA_RACE & "")
        cmd.Parameters.AddWithValue("@RACE", RACE & "")
    End Sub
End Class
