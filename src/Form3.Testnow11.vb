Imports System.Data.SQLite

Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds pUMA_RACEur4 from pUMA_RACEur2. For each source row it loads that row's race from
    ''' UMA_RACE_3F, ranks the final-three-furlong times, and stores the runner's rank (L3fJyuni)
    ''' and its gaps to the five fastest times (L3fJyuniS). Failures are reported through Emes, not
    ''' thrown.
    ''' </summary>
    Private Sub Testnow11()

        ' The outer Try spans the whole run, from opening the connection to the final commit. Its
        ' Catch turns any exception into a message in Emes, so the caller never sees an exception
        ' from this routine and has to check Emes instead. All three connections opened below name
        ' the same relative file, PiData.db, so they all work on one database.
        Try

            Using scL = New SQLiteConnection("Data Source=PiData.db")

                ' Opening scL first means the table and the journal settings are in place before
                ' the reader connections open and before any row is read.
                scL.Open()

                ' cmdmade2 is the single command used for every statement on scL. Because it is
                ' shared, each insert below sets its own CommandText and clears the parameter
                ' collection before adding values.
                Dim cmdmade2 As SQLiteCommand

                ' The command belongs to scL. In SQLite a transaction belongs to the connection,
                ' so every statement this command runs after BeginTransaction is part of dbTran.
                cmdmade2 = scL.CreateCommand()

                ' This Try/Finally disposes cmdmade2 on every way out of the block: a normal
                ' finish, the Exit Sub in the parsing pass, or an exception travelling to the
                ' outer Catch.
                Try

                    ' The primary key combines the runner's race key with the p-prefixed key. So
                    ' one runner-race can be stored once per p-key, and the ON CONFLICT DO NOTHING
                    ' inserts below rely on this to skip rows already present.
                    cmdmade2.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACEur4 (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text, " &
                " pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, rrNo text, itu text, days text, interval text, " &
                "Kurasu text, KurasuNo text, L3f text, L3fJyuni text, L3fJyuniS text, UMA_RACE text, RACE text, nenBamei text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    ' IF NOT EXISTS leaves an existing table untouched, so a change to the column
                    ' list here does not reach a database that already has pUMA_RACEur4. Every
                    ' column is declared text, so ranks and gaps are stored as the formatted
                    ' strings built below. pUmaban and pKettoNum are stored but are not part of
                    ' the fourteen-column key.
                    cmdmade2.ExecuteNonQuery()

                    ' synchronous=Normal affects only scL. It lets SQLite sync to disk less often
                    ' than the Full level during the long series of inserts.
                    cmdmade2.CommandText = "pragma synchronous=Normal"
                    cmdmade2.ExecuteNonQuery()
                    ' WAL lets the reader connections sc and scR read while scL holds its write
                    ' transaction open for the whole run.
                    cmdmade2.CommandText = "PRAGMA journal_mode=WAL"
                    ' Unlike synchronous, the WAL journal mode is recorded in the database file,
                    ' so it stays in force for later connections as well. It is set before
                    ' BeginTransaction, because SQLite cannot switch into WAL while a transaction
                    ' is open on the connection.
                    cmdmade2.ExecuteNonQuery()

                    ' The loop reads only pUMA_RACEur2 and UMA_RACE_3F and never the table being
                    ' filled. So the open write transaction does not change what the readers see
                    ' during the run.
                    Dim dbTran As System.Data.SQLite.SQLiteTransaction
                    ' Every insert goes into this one transaction, which is committed only after
                    ' the last source row. Nothing written in this run is kept if the routine
                    ' leaves before the commit.
                    dbTran = scL.BeginTransaction

                    ' Reads use their own connections: rd1 stays open on sc for the whole loop,
                    ' scR runs the per-race query, and scL does the writing.
                    Using sc = New SQLiteConnection("Data Source=PiData.db")
                        ' sc is opened only for rd1, the source reader, which stays positioned on
                        ' its current row across every iteration of the loop below.
                        sc.Open()

                        ' cmd1 runs a single statement, the ordered select over the source table,
                        ' and then backs rd1 for the rest of the loop.
                        Using cmd1 = sc.CreateCommand()
                            Using scR = New SQLiteConnection("Data Source=PiData.db")
                                ' scR is opened once and reused for every per-race query. Each
                                ' source row builds a new adapter on this same connection.
                                scR.Open()
                                Using scRA = scR.CreateCommand()

                                    ' This order only sets the processing sequence. Each row
                                    ' fetches and ranks its own race, so the stored values don't
                                    ' depend on it.
                                    cmd1.CommandText = "SELECT * FROM pUMA_RACEur2 ORDER BY Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum"

                                    ' rd1 reads forward only. Every value taken from it below, for
                                    ' the race filter, the runner match and the insert, comes from
                                    ' the source row it is on at that moment.
                                    Using rd1 = cmd1.ExecuteReader

                                        ' HasRows is checked once before the loop. So the Else
                                        ' branch, with its message, runs only when the select
                                        ' returns no rows at all.
                                        If rd1.HasRows Then

                                            ' Each pass of this loop handles one source row from
                                            ' start to end. It loads that row's race, ranks the
                                            ' race, writes the runner's row if the race rows
                                            ' include it, resets, and then updates the progress
                                            ' label.
                                            While rd1.Read

                                                ' These four values are assigned to String. A DBNull
                                                ' in any of them raises a conversion exception,
                                                ' which ends the run through the outer Catch. They
                                                ' go into the insert unchanged as pRACE, pUMA_RACE,
                                                ' UMA_RACE and RACE.
                                                Dim pRACE As String = rd1("pRACE")
                                                Dim pUMA_RACE As String = rd1("pUMA_RACE")
                                                Dim UMA_RACE As String = rd1("UMA_RACE")
                                                Dim RACE As String = rd1("RACE")

                                                ' ds, dt and da are created again for every source
                                                ' row. Several source rows that share a race
                                                ' therefore fetch and rank that race once each.
                                                Dim ds = New DataSet()
                                                Dim dt As New DataTable
                                                Dim da As SQLiteDataAdapter
                                                ' Both passes below depend on this ascending order.
                                                ' Equal times must sit next to each other for tie
                                                ' ranking, and L3flist(0) must be the fastest real
                                                ' time. "000" and "999" are sentinel values handled
                                                ' apart from real times.
                                                da = New SQLiteDataAdapter("SELECT * FROM UMA_RACE_3F WHERE Year = @Year And MonthDay = @MonthDay And JyoCD = @JyoCD And Kaiji = @Kaiji And " &
                                                " Nichiji = @Nichiji And RaceNum = @RaceNum ORDER BY L3f", scR)
                                                ' Only the six race-key values from the current
                                                ' source row filter the query. Umaban and KettoNum
                                                ' are left out, so every runner of the race is
                                                ' loaded, which the ranking needs.
                                                da.SelectCommand.Parameters.AddWithValue("@Year", rd1("Year"))
                                                da.SelectCommand.Parameters.AddWithValue("@MonthDay", rd1("MonthDay"))
                                                da.SelectCommand.Parameters.AddWithValue("@JyoCD", rd1("JyoCD"))
                                                da.SelectCommand.Parameters.AddWithValue("@Kaiji", rd1("Kaiji"))
                                                da.SelectCommand.Parameters.AddWithValue("@Nichiji", rd1("Nichiji"))
                                                da.SelectCommand.Parameters.AddWithValue("@RaceNum", rd1("RaceNum"))
                                                ' Fill creates a table named ORG1 inside ds and
                                                ' loads the race rows into it in L3f order. If the
                                                ' race has no rows in UMA_RACE_3F, both passes find
                                                ' nothing and no row is written for this runner,
                                                ' with no message set.
                                                da.Fill(ds, "ORG1")
                                                ' dt now refers to the filled ORG1 table, replacing
                                                ' the empty DataTable made where dt was declared.
                                                dt = ds.Tables("ORG1")

                                                ' cnt is the current row's competition rank. cnt2
                                                ' counts how many rows of the current tie group came
                                                ' after its first row. L3fp holds the previous row's
                                                ' time. All three start at zero for each source row.
                                                Dim cnt As Integer = 0
                                                Dim cnt2 As Integer = 0
                                                Dim L3fp As Integer = 0
                                                ' cntS is the two-character rank text for the row
                                                ' being handled: a formatted rank for real times, or
                                                ' "98" and "99" for the two sentinels.
                                                Dim cntS As String

                                                ' cntt is the number of real times in the race.
                                                ' L3f2hly is the gap to the fastest time, and
                                                ' L3f2dif to L3f2dif4 are the gaps to the second
                                                ' through fifth fastest. The gaps are filled in only
                                                ' when the runner's own row is found.
                                                Dim cntt As Integer = 0
                                                Dim L3f2hly As Integer = 0
                                                Dim L3f2dif As Integer = 0
                                                Dim L3f2dif2 As Integer = 0
                                                Dim L3f2dif3 As Integer = 0
                                                Dim L3f2dif4 As Integer = 0

                                                ' The first pass collects the real times in order
                                                ' and counts them in cntt. This way the five fastest
                                                ' times are known before any row is ranked.
                                                Dim L3flist As New List(Of Integer)
                                                ' Only values that are exactly the strings "000" or
                                                ' "999" are passed over here. Every other L3f in the
                                                ' race must pass IsNumeric, or the whole run stops
                                                ' with a message.
                                                For Each dR As DataRow In dt.Rows
                                                    If dR("L3f") <> "000" AndAlso dR("L3f") <> "999" Then
                                                        cntt += 1
                                                        Dim L3fno As Integer
                                                        ' IsNumeric screens Integer.Parse, so a non-numeric
                                                        ' time produces the message below instead of a parse
                                                        ' exception.
                                                        If IsNumeric(dR("L3f")) Then
                                                            L3fno = Integer.Parse(dR("L3f"))
                                                        Else
                                                            ' Leaving here skips the commit, so inserts already
                                                            ' made in this run are not kept.
                                                            Emes = "L3fの数値変換エラー"
                                                            ' Leaving with Exit Sub from inside the Using blocks
                                                            ' still disposes the reader, the commands and the
                                                            ' connections, and the Finally still disposes
                                                            ' cmdmade2. Only GC.Collect at the end is skipped.
                                                            Exit Sub
                                                        End If

                                                        ' Rows arrive in ascending L3f order, so L3flist is
                                                        ' ascending as well, and a tie shows up as repeated
                                                        ' entries, for example 345, 345, 350.
                                                        L3flist.Add(L3fno)
                                                    End If
                                                Next

                                                ' The second pass assigns competition ranks where
                                                ' ties share a rank. Times 345, 345, 350 get ranks
                                                ' 1, 1, 3. cnt2 counts how many rows repeated the
                                                ' previous time and is added back when a new time
                                                ' appears.
                                                For Each dR As DataRow In dt.Rows
                                                    ' This pass uses the same sentinel test as the
                                                    ' first, so exactly the rows counted in cntt are
                                                    ' ranked. As a result cnt never goes above cntt,
                                                    ' which the Select cases below rely on.
                                                    If dR("L3f") <> "000" AndAlso dR("L3f") <> "999" Then
                                                        ' cnt first moves to this row's position among the
                                                        ' real times. The tie test below may then move it
                                                        ' back.
                                                        cnt += 1

                                                        ' The first pass has already checked that every
                                                        ' non-sentinel L3f is numeric, so this conversion
                                                        ' doesn't fail for rows that reach it.
                                                        Dim L3fhly As Integer = dR("L3f")

                                                        ' L3fp holds the previous row's time. It is updated
                                                        ' after sentinel rows too, and it is 0 before the
                                                        ' first row.
                                                        If L3fhly = L3fp Then
                                                            ' Undoing the increment keeps a tied row on the rank
                                                            ' of the row before it. With 345, 345 the second row
                                                            ' goes to 2 and back to 1, and cnt2 becomes 1.
                                                            cnt -= 1
                                                            cnt2 += 1

                                                        Else

                                                            ' When a new time follows a tie group, the positions
                                                            ' the group held are added back. With 345, 345, 350
                                                            ' the third row goes from 2 to 3, and cnt2 returns
                                                            ' to 0.
                                                            If cnt2 <> 0 Then
                                                                cnt = cnt + cnt2
                                                                cnt2 = 0
                                                            End If

                                                        End If

                                                        ' The rank text is made for every real-time row,
                                                        ' even though it is written only for the runner's
                                                        ' own row. A rank of 100 or more would give three
                                                        ' characters.
                                                        cntS = cnt.ToString("00")

                                                        ' Every row of the race is ranked, because the rank
                                                        ' depends on all the rows before it. Only the row
                                                        ' for the runner from rd1 is written. And, unlike
                                                        ' AndAlso, evaluates all eight comparisons.
                                                        If rd1("Year") = dR("Year") And rd1("MonthDay") = dR("MonthDay") And rd1("JyoCD") = dR("JyoCD") And rd1("Kaiji") = dR("Kaiji") And
                                                            rd1("Nichiji") = dR("Nichiji") And rd1("RaceNum") = dR("RaceNum") And rd1("Umaban") = dR("Umaban") And rd1("KettoNum") = dR("KettoNum") Then

                                                            ' With shared ranks, L3flist(cnt - 1) is still this
                                                            ' runner's own time, because a tied group's rank is
                                                            ' the index of its first member plus one. Each gap
                                                            ' is the runner's own time minus the n-th fastest
                                                            ' time. So it is 0 against itself and negative
                                                            ' against slower times: an own time of 345 with
                                                            ' fastest 340, 345, 350 gives 5, 0, -5.
                                                            Select Case cnt
                                                                ' For ranks 1 to 4, each possible count of real
                                                                ' times has its own branch. Only slots for times
                                                                ' that exist read L3flist, so no index goes past the
                                                                ' last entry, and the missing slots get 997.
                                                                Case 1

                                                                    ' Gap slots beyond the number of real times (cntt)
                                                                    ' are filled with 997. cnt never exceeds cntt, so
                                                                    ' the cases listed cover every reachable pair of
                                                                    ' rank and count.
                                                                    Select Case cntt

                                                                        ' Rank 1 with at least five real times, for example
                                                                        ' 340, 342, 345, 347, 350. The gaps are 0, -2, -5,
                                                                        ' -7 and -10, stored as "000,-002,-005,-007,-010".
                                                                        Case Is >= 5
                                                                            ' The gap to the fastest is always 0 for rank 1.
                                                                            L3f2hly = L3flist(0) - L3flist(0)
                                                                            L3f2dif = L3flist(0) - L3flist(1)
                                                                            L3f2dif2 = L3flist(0) - L3flist(2)
                                                                            L3f2dif3 = L3flist(0) - L3flist(3)
                                                                            L3f2dif4 = L3flist(0) - L3flist(4)

                                                                        ' With exactly four real times there is no fifth
                                                                        ' fastest, so only the last slot is filled with 997.
                                                                        Case 4
                                                                            L3f2hly = L3flist(0) - L3flist(0)
                                                                            L3f2dif = L3flist(0) - L3flist(1)
                                                                            L3f2dif2 = L3flist(0) - L3flist(2)
                                                                            L3f2dif3 = L3flist(0) - L3flist(3)
                                                                            L3f2dif4 = 997

                                                                        ' With three real times the fourth and fifth slots
                                                                        ' have no time to compare against, so both get 997.
                                                                        Case 3
                                                                            L3f2hly = L3flist(0) - L3flist(0)
                                                                            L3f2dif = L3flist(0) - L3flist(1)
                                                                            L3f2dif2 = L3flist(0) - L3flist(2)
                                                                            L3f2dif3 = 997
                                                                            L3f2dif4 = 997

                                                                        ' With two real times only the second-fastest gap
                                                                        ' can be computed, and the last three slots get 997.
                                                                        Case 2
                                                                            L3f2hly = L3flist(0) - L3flist(0)
                                                                            L3f2dif = L3flist(0) - L3flist(1)
                                                                            L3f2dif2 = 997
                                                                            L3f2dif3 = 997
                                                                            L3f2dif4 = 997

                                                                        ' A runner whose time is the only real time in its
                                                                        ' race gets 0 against itself and 997 in the four
                                                                        ' other slots, giving "000,997,997,997,997".
                                                                        Case 1
                                                                            L3f2hly = L3flist(0) - L3flist(0)
                                                                            L3f2dif = 997
                                                                            L3f2dif2 = 997
                                                                            L3f2dif3 = 997
                                                                            L3f2dif4 = 997

                                                                    End Select

                                                                ' Rank 2 needs at least two real times, so this
                                                                ' inner Select has no branch for a count of 1.
                                                                Case 2

                                                                    Select Case cntt

                                                                        ' With 340, 345, 350, 352, 355 the runner at rank 2
                                                                        ' has the time 345. Its gaps are 5, 0, -5, -7 and
                                                                        ' -10.
                                                                        Case Is >= 5
                                                                            L3f2hly = L3flist(1) - L3flist(0)
                                                                            L3f2dif = L3flist(1) - L3flist(1)
                                                                            L3f2dif2 = L3flist(1) - L3flist(2)
                                                                            L3f2dif3 = L3flist(1) - L3flist(3)
                                                                            L3f2dif4 = L3flist(1) - L3flist(4)

                                                                        ' Four real times at rank 2, for example 340, 345,
                                                                        ' 350, 352, give 5, 0, -5, -7 and then 997 for the
                                                                        ' missing fifth.
                                                                        Case 4
                                                                            L3f2hly = L3flist(1) - L3flist(0)
                                                                            L3f2dif = L3flist(1) - L3flist(1)
                                                                            L3f2dif2 = L3flist(1) - L3flist(2)
                                                                            L3f2dif3 = L3flist(1) - L3flist(3)
                                                                            L3f2dif4 = 997

                                                                        ' Three real times at rank 2: the runner is behind
                                                                        ' the fastest and ahead of the third, so the first
                                                                        ' gap is positive and the third is zero or negative.
                                                                        Case 3
                                                                            L3f2hly = L3flist(1) - L3flist(0)
                                                                            L3f2dif = L3flist(1) - L3flist(1)
                                                                            L3f2dif2 = L3flist(1) - L3flist(2)
                                                                            L3f2dif3 = 997
                                                                            L3f2dif4 = 997

                                                                        ' Two real times at rank 2, for example 340 and 345,
                                                                        ' give "005,000,997,997,997".
                                                                        Case 2
                                                                            L3f2hly = L3flist(1) - L3flist(0)
                                                                            L3f2dif = L3flist(1) - L3flist(1)
                                                                            L3f2dif2 = 997
                                                                            L3f2dif3 = 997
                                                                            L3f2dif4 = 997

                                                                    End Select
                                                                ' Rank 3 needs at least three real times. With
                                                                ' exactly 340, 345, 350 the runner's own time is
                                                                ' 350, and its gaps are 10, 5, 0, 997, 997.
                                                                Case 3

                                                                    Select Case cntt

                                                                        Case Is >= 5
                                                                            ' With five or more times at rank 3, the gaps to the
                                                                            ' fastest and second fastest are zero or positive,
                                                                            ' the third is zero, and the last two are zero or
                                                                            ' negative.
                                                                            L3f2hly = L3flist(2) - L3flist(0)
                                                                            L3f2dif = L3flist(2) - L3flist(1)
                                                                            L3f2dif2 = L3flist(2) - L3flist(2)
                                                                            L3f2dif3 = L3flist(2) - L3flist(3)
                                                                            L3f2dif4 = L3flist(2) - L3flist(4)

                                                                        Case 4
                                                                            L3f2hly = L3flist(2) - L3flist(0)
                                                                            L3f2dif = L3flist(2) - L3flist(1)
                                                                            L3f2dif2 = L3flist(2) - L3flist(2)
                                                                            L3f2dif3 = L3flist(2) - L3flist(3)
                                                                            L3f2dif4 = 997

                                                                        Case 3
                                                                            L3f2hly = L3flist(2) - L3flist(0)
                                                                            L3f2dif = L3flist(2) - L3flist(1)
                                                                            L3f2dif2 = L3flist(2) - L3flist(2)
                                                                            L3f2dif3 = 997
                                                                            L3f2dif4 = 997

                                                                    End Select
                                                                ' Rank 4 needs at least four real times, so only the
                                                                ' branches for four and for five or more remain.
                                                                Case 4

                                                                    Select Case cntt

                                                                        Case Is >= 5
                                                                            ' At rank 4 the runner's time is L3flist(3). For
                                                                            ' 340, 342, 345, 347, 350 this gives 7, 5, 2, 0, -3.
                                                                            L3f2hly = L3flist(3) - L3flist(0)
                                                                            L3f2dif = L3flist(3) - L3flist(1)
                                                                            L3f2dif2 = L3flist(3) - L3flist(2)
                                                                            L3f2dif3 = L3flist(3) - L3flist(3)
                                                                            L3f2dif4 = L3flist(3) - L3flist(4)

                                                                        ' Exactly four real times at rank 4: the runner has
                                                                        ' the slowest real time, so the first four gaps are
                                                                        ' zero or positive, and the fifth slot gets 997.
                                                                        Case 4
                                                                            L3f2hly = L3flist(3) - L3flist(0)
                                                                            L3f2dif = L3flist(3) - L3flist(1)
                                                                            L3f2dif2 = L3flist(3) - L3flist(2)
                                                                            L3f2dif3 = L3flist(3) - L3flist(3)
                                                                            L3f2dif4 = 997

                                                                    End Select
                                                                ' A rank of 5 or lower implies at least five real
                                                                ' times, so all five gaps exist.
                                                                Case Is >= 5
                                                                    ' At rank cnt the runner's own time is L3flist(cnt -
                                                                    ' 1), so rank 7 reads index 6. None of the five
                                                                    ' fastest times is slower than the runner's, so all
                                                                    ' five gaps are zero or positive.
                                                                    If cntt >= 5 Then
                                                                        L3f2hly = L3flist(cnt - 1) - L3flist(0)
                                                                        L3f2dif = L3flist(cnt - 1) - L3flist(1)
                                                                        L3f2dif2 = L3flist(cnt - 1) - L3flist(2)
                                                                        L3f2dif3 = L3flist(cnt - 1) - L3flist(3)
                                                                        L3f2dif4 = L3flist(cnt - 1) - L3flist(4)
                                                                    End If

                                                            End Select

                                                            ' "000" pads to three digits. A negative gap keeps
                                                            ' its sign, so -5 becomes "-005" and that entry is
                                                            ' four characters wide.
                                                            Dim L3f2hlyS As String = L3f2hly.ToString("000")
                                                            ' Each gap uses the same three-digit format, so 0
                                                            ' becomes "000", 12 becomes "012" and the 997 filler
                                                            ' stays "997".
                                                            Dim L3f2difS As String = L3f2dif.ToString("000")
                                                            Dim L3f2dif2S As String = L3f2dif2.ToString("000")
                                                            Dim L3f2dif3S As String = L3f2dif3.ToString("000")
                                                            Dim L3f2dif4S As String = L3f2dif4.ToString("000")

                                                            ' Five comma-separated gaps, to the fastest through
                                                            ' the fifth fastest. Example: own 345 at rank 2
                                                            ' among 340, 345, 350 gives "005,000,-005,997,997".
                                                            Dim L3f2 As String = L3f2hlyS & "," & L3f2difS & "," & L3f2dif2S & "," & L3f2dif3S & "," & L3f2dif4S

                                                            ' ON CONFLICT DO NOTHING leaves an existing row
                                                            ' untouched. A rerun skips rows already stored and
                                                            ' does not refresh them with new values.
                                                            cmdmade2.CommandText = "INSERT INTO pUMA_RACEur4 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, " &
                                                                        "Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, UMA_RACE, RACE, nenBamei) " &
                                                                        "VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, " &
                                                                        "@Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @L3f, @L3fJyuni, @L3fJyuniS, @UMA_RACE, @RACE, @nenBamei) " &
                                                                        "On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum) " &
                                                                        "do nothing"
                                                            ' The same command object is reused for every
                                                            ' insert, so parameters from the previous row must
                                                            ' be cleared first.
                                                            cmdmade2.Parameters.Clear()
                                                            ' The eight p-prefixed values come straight from the
                                                            ' current source row. pUmaban and pKettoNum are
                                                            ' written but take no part in the conflict check.
                                                            cmdmade2.Parameters.AddWithValue("@pYear", rd1("pYear"))
                                                            cmdmade2.Parameters.AddWithValue("@pMonthDay", rd1("pMonthDay"))
                                                            cmdmade2.Parameters.AddWithValue("@pJyoCD", rd1("pJyoCD"))
                                                            cmdmade2.Parameters.AddWithValue("@pKaiji", rd1("pKaiji"))
                                                            cmdmade2.Parameters.AddWithValue("@pNichiji", rd1("pNichiji"))
                                                            cmdmade2.Parameters.AddWithValue("@pRaceNum", rd1("pRaceNum"))
                                                            cmdmade2.Parameters.AddWithValue("@pUmaban", rd1("pUmaban"))
                                                            cmdmade2.Parameters.AddWithValue("@pKettoNum", rd1("pKettoNum"))
                                                            cmdmade2.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                                                            cmdmade2.Parameters.AddWithValue("@pRACE", pRACE)
                                                            ' Year through KettoNum are taken from rd1. They
                                                            ' equal the matched race row's values, because the
                                                            ' row was selected by comparing exactly these eight
                                                            ' fields.
                                                            cmdmade2.Parameters.AddWithValue("@Year", rd1("Year"))
                                                            cmdmade2.Parameters.AddWithValue("@MonthDay", rd1("MonthDay"))
                                                            cmdmade2.Parameters.AddWithValue("@JyoCD", rd1("JyoCD"))
                                                            cmdmade2.Parameters.AddWithValue("@Kaiji", rd1("Kaiji"))
                                                            cmdmade2.Parameters.AddWithValue("@Nichiji", rd1("Nichiji"))
                                                            cmdmade2.Parameters.AddWithValue("@RaceNum", rd1("RaceNum"))
                                                            cmdmade2.Parameters.AddWithValue("@Umaban", rd1("Umaban"))
                                                            cmdmade2.Parameters.AddWithValue("@KettoNum", rd1("KettoNum"))
                                                            ' rNo through KurasuNo are copied from the source
                                                            ' row unchanged. The ranking never reads them.
                                                            cmdmade2.Parameters.AddWithValue("@rNo", rd1("rNo"))
                                                            cmdmade2.Parameters.AddWithValue("@rrNo", rd1("rrNo"))
                                                            cmdmade2.Parameters.AddWithValue("@itu", rd1("itu"))
                                                            cmdmade2.Parameters.AddWithValue("@days", rd1("days"))
                                                            cmdmade2.Parameters.AddWithValue("@interval", rd1("interval"))
                                                            cmdmade2.Parameters.AddWithValue("@Kurasu", rd1("Kurasu"))
                                                            cmdmade2.Parameters.AddWithValue("@KurasuNo", rd1("KurasuNo"))
                                                            ' L3f is the one stored value taken from the
                                                            ' UMA_RACE_3F row and not from the source row, so
                                                            ' the stored time is the time that was ranked.
                                                            cmdmade2.Parameters.AddWithValue("@L3f", dR("L3f"))
                                                            ' cntS is the rank as two digits, for example 3
                                                            ' becomes "03".
                                                            cmdmade2.Parameters.AddWithValue("@L3fJyuni", cntS)
                                                            ' L3fJyuniS receives the five gaps built above, in
                                                            ' order from the fastest to the fifth fastest.
                                                            cmdmade2.Parameters.AddWithValue("@L3fJyuniS", L3f2)
                                                            ' UMA_RACE and RACE are the strings read from rd1 at
                                                            ' the top of this iteration.
                                                            cmdmade2.Parameters.AddWithValue("@UMA_RACE", UMA_RACE)
                                                            cmdmade2.Parameters.AddWithValue("@RACE", RACE)
                                                            cmdmade2.Parameters.AddWithValue("@nenBamei", rd1("nenBamei"))

                                                            ' Run on scL, this insert is part of dbTran. If a
                                                            ' row with the same fourteen key columns already
                                                            ' exists, the statement does nothing and raises no
                                                            ' error, so the loop continues.
                                                            cmdmade2.ExecuteNonQuery()

                                                            ' These are reset so that if a second row in the
                                                            ' same race matched, it would not reuse this row's
                                                            ' gaps.
                                                            L3f2hly = 0
                                                            L3f2dif = 0
                                                            L3f2dif2 = 0
                                                            L3f2dif3 = 0
                                                            L3f2dif4 = 0

                                                            ' The formatted gap strings are cleared along with
                                                            ' the numbers. Each is assigned again by its Dim
                                                            ' line the next time a row matches.
                                                            L3f2hlyS = Nothing
                                                            L3f2difS = Nothing
                                                            L3f2dif2S = Nothing
                                                            L3f2dif3S = Nothing
                                                            L3f2dif4S = Nothing

                                                            L3f2 = Nothing

                                                        End If
                                                    ElseIf dR("L3f") = "000" Then
                                                        ' A "000" time takes no part in ranking: it doesn't
                                                        ' change cnt and is not in L3flist. It is stored
                                                        ' with rank "98" and all five gaps set to "998".
                                                        cntS = "98"
                                                        ' As in the real-time branch, a sentinel row is
                                                        ' written only when it is the runner's own row. The
                                                        ' first six comparisons repeat the race filter of
                                                        ' the query, so Umaban and KettoNum are what pick
                                                        ' out the runner.
                                                        If rd1("Year") = dR("Year") And rd1("MonthDay") = dR("MonthDay") And rd1("JyoCD") = dR("JyoCD") And rd1("Kaiji") = dR("Kaiji") And
                                                            rd1("Nichiji") = dR("Nichiji") And rd1("RaceNum") = dR("RaceNum") And rd1("Umaban") = dR("Umaban") And rd1("KettoNum") = dR("KettoNum") Then

                                                            ' No gap is computed for a "000" time. The text is
                                                            ' fixed, and cnt, cnt2, cntt and L3flist are all
                                                            ' left unchanged.
                                                            Dim L3f2 As String = "998,998,998,998,998"
                                                            ' This is the same statement and conflict rule as
                                                            ' the real-time insert. Only the L3fJyuni and
                                                            ' L3fJyuniS values differ.
                                                            cmdmade2.CommandText = "INSERT INTO pUMA_RACEur4 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, " &
                                                                        "Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, UMA_RACE, RACE, nenBamei) " &
                                                                        "VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, " &
                                                                        "@Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @L3f, @L3fJyuni, @L3fJyuniS, @UMA_RACE, @RACE, @nenBamei) " &
                                                                        "On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum) " &
                                                                        "do nothing"
                                                            ' Clearing drops the previous insert's parameters,
                                                            ' which use the same names, before this insert adds
                                                            ' its own.
                                                            cmdmade2.Parameters.Clear()
                                                            cmdmade2.Parameters.AddWithValue("@pYear", rd1("pYear"))
                                                            cmdmade2.Parameters.AddWithValue("@pMonthDay", rd1("pMonthDay"))
                                                            cmdmade2.Parameters.AddWithValue("@pJyoCD", rd1("pJyoCD"))
                                                            cmdmade2.Parameters.AddWithValue("@pKaiji", rd1("pKaiji"))
                                                            cmdmade2.Parameters.AddWithValue("@pNichiji", rd1("pNichiji"))
                                                            cmdmade2.Parameters.AddWithValue("@pRaceNum", rd1("pRaceNum"))
                                                            cmdmade2.Parameters.AddWithValue("@pUmaban", rd1("pUmaban"))
                                                            cmdmade2.Parameters.AddWithValue("@pKettoNum", rd1("pKettoNum"))
                                                            cmdmade2.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                                                            cmdmade2.Parameters.AddWithValue("@pRACE", pRACE)
                                                            cmdmade2.Parameters.AddWithValue("@Year", rd1("Year"))
                                                            cmdmade2.Parameters.AddWithValue("@MonthDay", rd1("MonthDay"))
                                                            cmdmade2.Parameters.AddWithValue("@JyoCD", rd1("JyoCD"))
                                                            cmdmade2.Parameters.AddWithValue("@Kaiji", rd1("Kaiji"))
                                                            cmdmade2.Parameters.AddWithValue("@Nichiji", rd1("Nichiji"))
                                                            cmdmade2.Parameters.AddWithValue("@RaceNum", rd1("RaceNum"))
                                                            cmdmade2.Parameters.AddWithValue("@Umaban", rd1("Umaban"))
                                                            cmdmade2.Parameters.AddWithValue("@KettoNum", rd1("KettoNum"))
                                                            cmdmade2.Parameters.AddWithValue("@rNo", rd1("rNo"))
                                                            cmdmade2.Parameters.AddWithValue("@rrNo", rd1("rrNo"))
                                                            cmdmade2.Parameters.AddWithValue("@itu", rd1("itu"))
                                                            cmdmade2.Parameters.AddWithValue("@days", rd1("days"))
                                                            cmdmade2.Parameters.AddWithValue("@interval", rd1("interval"))
                                                            cmdmade2.Parameters.AddWithValue("@Kurasu", rd1("Kurasu"))
                                                            cmdmade2.Parameters.AddWithValue("@KurasuNo", rd1("KurasuNo"))
                                                            ' The stored L3f here is the sentinel text itself,
                                                            ' "000".
                                                            cmdmade2.Parameters.AddWithValue("@L3f", dR("L3f"))
                                                            ' cntS is "98" here. It was set just before the
                                                            ' match test, so it holds no rank from an earlier
                                                            ' row.
                                                            cmdmade2.Parameters.AddWithValue("@L3fJyuni", cntS)
                                                            cmdmade2.Parameters.AddWithValue("@L3fJyuniS", L3f2)
                                                            cmdmade2.Parameters.AddWithValue("@UMA_RACE", UMA_RACE)
                                                            cmdmade2.Parameters.AddWithValue("@RACE", RACE)
                                                            cmdmade2.Parameters.AddWithValue("@nenBamei", rd1("nenBamei"))

                                                            ' This insert also runs inside dbTran, and it
                                                            ' changes nothing if the key already exists.
                                                            cmdmade2.ExecuteNonQuery()

                                                        End If
                                                    ElseIf dR("L3f") = "999" Then
                                                        ' A "999" time is likewise kept out of the ranking.
                                                        ' It is stored with rank "99" and all five gaps set
                                                        ' to "999".
                                                        cntS = "99"
                                                        ' "999" sorts after every three-digit real time, so
                                                        ' these rows come last in the pass. They are never
                                                        ' followed by a real time that the tie test could
                                                        ' compare them with.
                                                        If rd1("Year") = dR("Year") And rd1("MonthDay") = dR("MonthDay") And rd1("JyoCD") = dR("JyoCD") And rd1("Kaiji") = dR("Kaiji") And
                                                            rd1("Nichiji") = dR("Nichiji") And rd1("RaceNum") = dR("RaceNum") And rd1("Umaban") = dR("Umaban") And rd1("KettoNum") = dR("KettoNum") Then

                                                            ' This gap text is fixed as well. No ranking value
                                                            ' is read, and the counters keep their values.
                                                            Dim L3f2 As String = "999,999,999,999,999"
                                                            cmdmade2.CommandText = "INSERT INTO pUMA_RACEur4 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, " &
                                                                        "Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, UMA_RACE, RACE, nenBamei) " &
                                                                        "VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, " &
                                                                        "@Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @L3f, @L3fJyuni, @L3fJyuniS, @UMA_RACE, @RACE, @nenBamei) " &
                                                                        "On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum) " &
                                                                        "do nothing"
                                                            ' The parameters are cleared again for the same
                                                            ' reason as in the other two branches: the names
                                                            ' repeat on every insert.
                                                            cmdmade2.Parameters.Clear()
                                                            cmdmade2.Parameters.AddWithValue("@pYear", rd1("pYear"))
                                                            cmdmade2.Parameters.AddWithValue("@pMonthDay", rd1("pMonthDay"))
                                                            cmdmade2.Parameters.AddWithValue("@pJyoCD", rd1("pJyoCD"))
                                                            cmdmade2.Parameters.AddWithValue("@pKaiji", rd1("pKaiji"))
                                                            cmdmade2.Parameters.AddWithValue("@pNichiji", rd1("pNichiji"))
                                                            cmdmade2.Parameters.AddWithValue("@pRaceNum", rd1("pRaceNum"))
                                                            cmdmade2.Parameters.AddWithValue("@pUmaban", rd1("pUmaban"))
                                                            cmdmade2.Parameters.AddWithValue("@pKettoNum", rd1("pKettoNum"))
                                                            cmdmade2.Parameters.AddWithValue("@pUMA_RACE", pUMA_RACE)
                                                            cmdmade2.Parameters.AddWithValue("@pRACE", pRACE)
                                                            cmdmade2.Parameters.AddWithValue("@Year", rd1("Year"))
                                                            cmdmade2.Parameters.AddWithValue("@MonthDay", rd1("MonthDay"))
                                                            cmdmade2.Parameters.AddWithValue("@JyoCD", rd1("JyoCD"))
                                                            cmdmade2.Parameters.AddWithValue("@Kaiji", rd1("Kaiji"))
                                                            cmdmade2.Parameters.AddWithValue("@Nichiji", rd1("Nichiji"))
                                                            cmdmade2.Parameters.AddWithValue("@RaceNum", rd1("RaceNum"))
                                                            cmdmade2.Parameters.AddWithValue("@Umaban", rd1("Umaban"))
                                                            cmdmade2.Parameters.AddWithValue("@KettoNum", rd1("KettoNum"))
                                                            cmdmade2.Parameters.AddWithValue("@rNo", rd1("rNo"))
                                                            cmdmade2.Parameters.AddWithValue("@rrNo", rd1("rrNo"))
                                                            cmdmade2.Parameters.AddWithValue("@itu", rd1("itu"))
                                                            cmdmade2.Parameters.AddWithValue("@days", rd1("days"))
                                                            cmdmade2.Parameters.AddWithValue("@interval", rd1("interval"))
                                                            cmdmade2.Parameters.AddWithValue("@Kurasu", rd1("Kurasu"))
                                                            cmdmade2.Parameters.AddWithValue("@KurasuNo", rd1("KurasuNo"))
                                                            ' L3f is stored as the sentinel text "999", taken
                                                            ' from the race row.
                                                            cmdmade2.Parameters.AddWithValue("@L3f", dR("L3f"))
                                                            ' cntS is "99", set before the match test in this
                                                            ' branch.
                                                            cmdmade2.Parameters.AddWithValue("@L3fJyuni", cntS)
                                                            cmdmade2.Parameters.AddWithValue("@L3fJyuniS", L3f2)
                                                            cmdmade2.Parameters.AddWithValue("@UMA_RACE", UMA_RACE)
                                                            cmdmade2.Parameters.AddWithValue("@RACE", RACE)
                                                            cmdmade2.Parameters.AddWithValue("@nenBamei", rd1("nenBamei"))

                                                            ' This is the last of the three insert paths. Each
                                                            ' source row reaches at most one of them for each
                                                            ' race row that matches the runner.
                                                            cmdmade2.ExecuteNonQuery()

                                                        End If
                                                    End If

                                                    ' Set for every row, including sentinels, so the tie
                                                    ' check always compares against the row just before.
                                                    L3fp = dR("L3f")

                                                    ' cntS is cleared after every race row, and each
                                                    ' branch sets it again before using it.
                                                    cntS = Nothing

                                                Next

                                                ' The per-race data and rank counters are released
                                                ' and reset, so the next source row starts from an
                                                ' empty ranking.
                                                ds.Clear()
                                                ' dt is the ORG1 table inside ds, so ds.Clear has
                                                ' already emptied it before this call.
                                                dt.Clear()
                                                ' The adapter is disposed here, and a new one is
                                                ' built on scR for the next source row.
                                                da.Dispose()
                                                da = Nothing
                                                ds = Nothing
                                                dt = Nothing
                                                ' The rank counters and the previous time are set to
                                                ' zero here. Their Dim lines inside the loop also
                                                ' set them to zero at the start of each source row.
                                                cnt = 0
                                                cnt2 = 0
                                                L3fp = 0

                                                ' The per-row strings are set to Nothing. The next
                                                ' iteration reads them again from rd1 before they
                                                ' are used.
                                                UMA_RACE = Nothing
                                                pUMA_RACE = Nothing
                                                pRACE = Nothing
                                                RACE = Nothing

                                                ' Updating the label and calling DoEvents keeps the
                                                ' form repainting during this long loop on the UI
                                                ' thread. Mid is 1-based, so this shows characters 4
                                                ' through 8 of the elapsed text.
                                                Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                                                ' DoEvents handles pending window messages,
                                                ' including input, between source rows while the
                                                ' write transaction is still open.
                                                Application.DoEvents()
                                            End While

                                            ' The reader is closed once the last source row has
                                            ' been read. The enclosing Using would dispose it as
                                            ' well.
                                            rd1.Close()

                                        Else
                                            ' When the source table is empty, nothing is inserted,
                                            ' and the empty transaction is still committed below.
                                            Emes = "pUMA_RACEur2のレコードがありません"
                                        End If

                                    End Using

                                End Using

                                ' scR is closed before the commit. Only scL's transaction is
                                ' affected by the commit, so the readers can close first.
                                scR.Close()
                            End Using

                        End Using

                        ' sc, which held rd1, is closed here as well, so only scL is still open
                        ' when the commit runs.
                        sc.Close()
                    End Using

                    ' This is the single commit for the whole run. Until it runs, no row written
                    ' by this routine is visible to other connections.
                    dbTran.Commit()

                    ' scL is closed only after the commit, so the inserted rows are already saved
                    ' when the connection goes away.
                    scL.Close()

                    ' The transaction is disposed after its commit, which does not undo the rows
                    ' already committed.
                    dbTran.Dispose()
                    dbTran = Nothing

                Finally
                    ' Disposing the shared command here covers every path out of the inner block.
                    If cmdmade2 IsNot Nothing Then cmdmade2.Dispose()
                End Try

            End Using

            ' GC.Collect runs only on a normal finish, including the empty-source case. The Exit
            ' Sub and any exception skip it.
            GC.Collect()

        Catch ex As Exception
            ' Any exception ends the run with its message in Emes. The uncommitted transaction is
            ' rolled back when scL is disposed, so nothing from this run is kept.
            Emes = ex.Message
        End Try

    End Sub


End Class
