' Fills the SQLite table pUMA_RACEur5 in PiData.db by copying each row of pUMA_RACEur4 and adding
' a text of five time gaps. For each source row, Testnow15 loads every row of that row's race from
' UMA_RACE_3F ordered by Time and converts the first five times other than 0000 into integers. It
' then finds the source row's own horse by Umaban and KettoNum and subtracts each of those five
' values from the horse's own converted time. All inserts run on one connection inside one
' transaction that is committed at the end. A second connection streams the source rows and a
' third runs the per-race queries, while progress goes to Label1 and messages go to Emes.
Imports System.Data.OleDb
Imports System.Math
Imports System.Runtime.InteropServices
Imports AxJVDTLABLib
Imports JVDTLABLib
Imports System.Data.SQLite

Partial Public Class Form3
    Inherits Form

    Private Sub Testnow15()

        ' Any exception in the run lands in the Catch, which keeps only its message. Commit is
        ' then skipped and the connection is disposed with the transaction still open, so SQLite
        ' discards every insert made so far in this run.
        Try
            ' PiData.db is a relative path, so SQLite opens the file, or creates it, in the
            ' process's current directory.
            Using connection As New SQLiteConnection("Data Source=PiData.db")
                connection.Open()
                Using command As SQLiteCommand = connection.CreateCommand()
                    ' The 14-column primary key pairs the current race and horse with the race
                    ' named by the p-prefixed columns; pUmaban and pKettoNum are not part of it.
                    ' All columns are text, so the gap string built below is stored exactly as
                    ' written.
                    command.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACEur5 (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text, " & _
                        " pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, rrNo text, itu text, days text, interval text, Kurasu text, KurasuNo text, L3f text, L3fJyuni text, L3fJyuniS text, Time5s text, UMA_RACE text, RACE text, nenBamei text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    command.ExecuteNonQuery()
                    command.CommandText = "pragma synchronous=Normal"
                    command.ExecuteNonQuery()
                    command.CommandText = "PRAGMA journal_mode=WAL"
                    command.ExecuteNonQuery()
                    Dim t1 As SQLiteTransaction
                    ' Every INSERT goes through command on this connection, so all of them belong
                    ' to t1. They become visible together at Commit, and a failure before Commit
                    ' leaves none of this run's rows.
                    t1 = connection.BeginTransaction()

                    ' Reading uses separate connections. connection1 stays busy with the open
                    ' reader for the whole loop, and connection2 serves the per-race adapter
                    ' queries, which leaves connection free for the writes.
                    Using connection1 As New SQLiteConnection("Data Source=PiData.db")
                        connection1.Open()
                        Using command1 As SQLiteCommand = connection1.CreateCommand()
                            Using connection2 As New SQLiteConnection("Data Source=PiData.db")
                                connection2.Open()
                                Using command2 As SQLiteCommand = connection2.CreateCommand()

                                    Dim pRACE As String
                                    Dim pUMA_RACE As String
                                    Dim UMA_RACE As String
                                    Dim RACE As String

                                    Dim myds As DataSet
                                    Dim mydt As DataTable
                                    Dim MyDA As SQLiteDataAdapter

                                    ' The ORDER BY puts rows of the same race next to each other.
                                    ' Each row is still handled on its own, and the UMA_RACE_3F
                                    ' query is repeated for each row even when the race repeats.
                                    command1.CommandText = "SELECT * FROM pUMA_RACEur4 ORDER BY Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum"

                                    Using reader As SQLiteDataReader = command1.ExecuteReader()

                                        ' With no source rows nothing is inserted and only Emes is
                                        ' set. The table created above keeps whatever rows it
                                        ' already had.
                                        If reader.HasRows Then
                                            While reader.Read()
                                                ' These four text values are pasted inside quoted
                                                ' SQL literals below, so each single quote is
                                                ' doubled (A'B becomes A''B) to keep each literal
                                                ' closed in the right place. A null in one of these
                                                ' columns cannot convert to String and ends the
                                                ' whole run through the Catch.
                                                pRACE = reader("pRACE")
                                                If pRACE.IndexOf("'"c) > -1 Then
                                                    pRACE = pRACE.Replace("'", "''")
                                                End If

                                                pUMA_RACE = reader("pUMA_RACE")
                                                If pUMA_RACE.IndexOf("'"c) > -1 Then
                                                    pUMA_RACE = pUMA_RACE.Replace("'", "''")
                                                End If

                                                UMA_RACE = reader("UMA_RACE")
                                                If UMA_RACE.IndexOf("'"c) > -1 Then
                                                    UMA_RACE = UMA_RACE.Replace("'", "''")
                                                End If

                                                RACE = reader("RACE")
                                                If RACE.IndexOf("'"c) > -1 Then
                                                    RACE = RACE.Replace("'", "''")
                                                End If

                                                myds = New DataSet
                                                mydt = New DataTable
                                                ' A fresh DataSet and adapter for each source row
                                                ' fetch every horse of the same race (Year through
                                                ' RaceNum) from UMA_RACE_3F on connection2. Time is
                                                ' read below as four digit characters, and for such
                                                ' strings text order matches numeric order, so 0000
                                                ' sorts first and the smallest real times follow.
                                                MyDA = New SQLiteDataAdapter("SELECT * FROM UMA_RACE_3F WHERE Year = '" & reader("Year") _
                                                & "' And MonthDay = '" & reader("MonthDay") & "' And JyoCD = '" & reader("JyoCD") _
                                                & "' And Kaiji = '" & reader("Kaiji") & "' And  Nichiji = '" & reader("Nichiji") _
                                                & "' And RaceNum = '" & reader("RaceNum") & "' ORDER BY Time", connection2)

                                                ' Fill creates the table ORG1 inside the DataSet,
                                                ' and mydt is then taken from there, replacing the
                                                ' empty DataTable just made.
                                                MyDA.Fill(myds, "ORG1")
                                                mydt = myds.Tables("ORG1")

                                                ' st1 to st5 receive the converted times of the
                                                ' first five rows in Time order whose Time is not
                                                ' 0000, which are the five smallest real times. A
                                                ' slot left at 0 means the race has fewer timed rows
                                                ' than that.
                                                Dim st5 As Integer = 0
                                                Dim st4 As Integer = 0
                                                Dim st3 As Integer = 0
                                                Dim st2 As Integer = 0
                                                Dim st1 As Integer = 0
                                                Dim Time5s As Integer = 0
                                                Dim Time4s As Integer = 0
                                                Dim Time3s As Integer = 0
                                                Dim Time2s As Integer = 0
                                                Dim Time1s As Integer = 0
                                                Dim c10 As Integer = 0
                                                For Each dr As DataRow In mydt.Rows
                                                    ' Rows with 0000 are skipped and use no slot,
                                                    ' because c10 counts only timed rows. A sixth or
                                                    ' later timed row falls through the Select Case and
                                                    ' changes nothing.
                                                    If dr("Time") <> "0000" Then
                                                        c10 = c10 + 1
                                                        Select Case c10
                                                            Case 1
                                                                ' The conversion multiplies the first character by
                                                                ' 600 and adds the other three characters read as a
                                                                ' number, using late-bound string-to-number
                                                                ' conversion. For example, 1234 gives 1*600 + 234 =
                                                                ' 834, and 0598 gives 598.
                                                                st1 = dr("Time").Substring(0, 1) * 600
                                                                st1 = st1 + dr("Time").Substring(1, 3)
                                                            Case 2
                                                                st2 = dr("Time").Substring(0, 1) * 600
                                                                st2 = st2 + dr("Time").Substring(1, 3)
                                                            Case 3
                                                                st3 = dr("Time").Substring(0, 1) * 600
                                                                st3 = st3 + dr("Time").Substring(1, 3)
                                                            Case 4
                                                                st4 = dr("Time").Substring(0, 1) * 600
                                                                st4 = st4 + dr("Time").Substring(1, 3)
                                                            Case 5
                                                                st5 = dr("Time").Substring(0, 1) * 600
                                                                st5 = st5 + dr("Time").Substring(1, 3)
                                                        End Select
                                                    End If
                                                Next dr

                                                c10 = 0

                                                For Each dr As DataRow In mydt.Rows
                                                    ' The race keys already match through the query, so
                                                    ' in practice Umaban and KettoNum pick this source
                                                    ' row's own horse. If no row matches, nothing is
                                                    ' inserted for the source row. If several rows
                                                    ' match, each tries an insert but the primary key
                                                    ' admits only the first.
                                                    If reader("Year") = dr("Year") And
                                                       reader("MonthDay") = dr("MonthDay") And
                                                       reader("JyoCD") = dr("JyoCD") And
                                                       reader("Kaiji") = dr("Kaiji") And
                                                       reader("Nichiji") = dr("Nichiji") And
                                                       reader("RaceNum") = dr("RaceNum") And
                                                       reader("Umaban") = dr("Umaban") And
                                                       reader("KettoNum") = dr("KettoNum") Then

                                                        ' Times1 has no initializer, and a VB local declared
                                                        ' inside a loop keeps its value between iterations.
                                                        ' That is why it is assigned before use and reset to
                                                        ' 0 after the insert.
                                                        Dim Times1 As Integer
                                                        Dim ss As String
                                                        Dim Time15s As String
                                                        Dim Time25s As String
                                                        Dim Time35s As String
                                                        Dim Time45s As String
                                                        Dim Time55s As String

                                                        ' There are three outcomes, all using the same
                                                        ' INSERT and differing only in the string stored in
                                                        ' Time5s: computed gaps, 9999 in all five places
                                                        ' when the horse's own Time is 0000, or 9997 in all
                                                        ' five when neither comparison holds.
                                                        If dr("Time") <> "0000" Then

                                                            Times1 = dr("Time").Substring(0, 1) * 600
                                                            Times1 = Times1 + dr("Time").Substring(1, 3)

                                                            ' Gap n is this horse's converted time minus st n. A
                                                            ' nonzero st5 means five timed rows; otherwise the
                                                            ' first zero slot decides how many gaps are real,
                                                            ' and the rest get 9998. For example, st1 to st3 of
                                                            ' 820, 826 and 834 with the horse's own 834 give 14,
                                                            ' 8, 0, 9998, 9998.
                                                            If st5 <> 0 Then
                                                                Time1s = Times1 - st1
                                                                Time2s = Times1 - st2
                                                                Time3s = Times1 - st3
                                                                Time4s = Times1 - st4
                                                                Time5s = Times1 - st5
                                                            ElseIf st2 = 0 Then
                                                                Time1s = Times1 - st1
                                                                Time2s = 9998
                                                                Time3s = 9998
                                                                Time4s = 9998
                                                                Time5s = 9998
                                                            ElseIf st3 = 0 Then
                                                                Time1s = Times1 - st1
                                                                Time2s = Times1 - st2
                                                                Time3s = 9998
                                                                Time4s = 9998
                                                                Time5s = 9998
                                                            ElseIf st4 = 0 Then
                                                                Time1s = Times1 - st1
                                                                Time2s = Times1 - st2
                                                                Time3s = Times1 - st3
                                                                Time4s = 9998
                                                                Time5s = 9998
                                                            ElseIf st5 = 0 Then
                                                                ' By this point st5 is always 0 because the first
                                                                ' test failed, so this branch covers exactly four
                                                                ' timed rows.
                                                                Time1s = Times1 - st1
                                                                Time2s = Times1 - st2
                                                                Time3s = Times1 - st3
                                                                Time4s = Times1 - st4
                                                                Time5s = 9998
                                                            End If

                                                            ' Each gap is padded to four digits, so 14 becomes
                                                            ' 0014. For a horse that is itself among the first
                                                            ' five, the later gaps are negative and keep a minus
                                                            ' sign, so -8 becomes -0008.
                                                            Time15s = Time1s.ToString("0000")
                                                            Time25s = Time2s.ToString("0000")
                                                            Time35s = Time3s.ToString("0000")
                                                            Time45s = Time4s.ToString("0000")
                                                            Time55s = Time5s.ToString("0000")


                                                            ' The five padded gaps are joined with commas into
                                                            ' one text, for example 0014,0008,0000,9998,9998,
                                                            ' and that text is what goes into the Time5s column.
                                                            ss = Time15s & "," & Time25s & "," & Time35s & "," & Time45s & "," & Time55s

                                                            ' The INSERT copies every column of the source row,
                                                            ' swapping in the four quote-doubled strings and ss.
                                                            ' ON CONFLICT over the full primary key skips a row
                                                            ' whose key already exists, so a rerun or a repeated
                                                            ' match keeps the first stored gaps rather than
                                                            ' replacing them.
                                                            command.CommandText = "INSERT INTO pUMA_RACEur5 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, Time5s, UMA_RACE, RACE, nenBamei) 
                                                                                                VALUES('" & reader("pYear") & "', '" & reader("pMonthDay") & "', '" & reader("pJyoCD") & "', '" & reader("pKaiji") & "', '" & reader("pNichiji") & "', '" & reader("pRaceNum") & "', '" & reader("pUmaban") & "', '" & reader("pKettoNum") & "', '" & pUMA_RACE & "', '" & pRACE & "', '" & reader("Year") & "', '" & reader("MonthDay") & "', '" & reader("JyoCD") & "', '" & reader("Kaiji") & "', '" & reader("Nichiji") & "', '" & reader("RaceNum") & "', '" & reader("Umaban") & "', '" & reader("KettoNum") & "', '" & reader("rNo") & "', '" & reader("rrNo") & "', '" & reader("itu") & "', '" & reader("days") & "', '" & reader("interval") & "', '" & reader("Kurasu") & "', '" & reader("KurasuNo") & "', '" & reader("L3f") & "', '" & reader("L3fJyuni") & "', '" & reader("L3fJyuniS") & "', '" & ss & "', '" & UMA_RACE & "', '" & RACE & "', '" & reader("nenBamei") & "')
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                                            command.ExecuteNonQuery()
                                                        ElseIf dr("Time") = "0000" Then

                                                            ' A horse whose own Time is 0000 gets 9999 in all
                                                            ' five slots, whatever st1 to st5 hold.
                                                            ss = "9999,9999,9999,9999,9999"

                                                            command.CommandText = "INSERT INTO pUMA_RACEur5 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, Time5s, UMA_RACE, RACE, nenBamei) 
                                                                                                VALUES('" & reader("pYear") & "', '" & reader("pMonthDay") & "', '" & reader("pJyoCD") & "', '" & reader("pKaiji") & "', '" & reader("pNichiji") & "', '" & reader("pRaceNum") & "', '" & reader("pUmaban") & "', '" & reader("pKettoNum") & "', '" & pUMA_RACE & "', '" & pRACE & "', '" & reader("Year") & "', '" & reader("MonthDay") & "', '" & reader("JyoCD") & "', '" & reader("Kaiji") & "', '" & reader("Nichiji") & "', '" & reader("RaceNum") & "', '" & reader("Umaban") & "', '" & reader("KettoNum") & "', '" & reader("rNo") & "', '" & reader("rrNo") & "', '" & reader("itu") & "', '" & reader("days") & "', '" & reader("interval") & "', '" & reader("Kurasu") & "', '" & reader("KurasuNo") & "', '" & reader("L3f") & "', '" & reader("L3fJyuni") & "', '" & reader("L3fJyuniS") & "', '" & ss & "', '" & UMA_RACE & "', '" & RACE & "', '" & reader("nenBamei") & "')
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                                            command.ExecuteNonQuery()
                                                        Else

                                                            ' 9997 is written only when dr("Time") tests neither
                                                            ' unequal nor equal to 0000 under the late-bound
                                                            ' comparisons above.
                                                            ss = "9997,9997,9997,9997,9997"

                                                            command.CommandText = "INSERT INTO pUMA_RACEur5 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, Time5s, UMA_RACE, RACE, nenBamei) 
                                                                                                VALUES('" & reader("pYear") & "', '" & reader("pMonthDay") & "', '" & reader("pJyoCD") & "', '" & reader("pKaiji") & "', '" & reader("pNichiji") & "', '" & reader("pRaceNum") & "', '" & reader("pUmaban") & "', '" & reader("pKettoNum") & "', '" & pUMA_RACE & "', '" & pRACE & "', '" & reader("Year") & "', '" & reader("MonthDay") & "', '" & reader("JyoCD") & "', '" & reader("Kaiji") & "', '" & reader("Nichiji") & "', '" & reader("RaceNum") & "', '" & reader("Umaban") & "', '" & reader("KettoNum") & "', '" & reader("rNo") & "', '" & reader("rrNo") & "', '" & reader("itu") & "', '" & reader("days") & "', '" & reader("interval") & "', '" & reader("Kurasu") & "', '" & reader("KurasuNo") & "', '" & reader("L3f") & "', '" & reader("L3fJyuni") & "', '" & reader("L3fJyuniS") & "', '" & ss & "', '" & UMA_RACE & "', '" & RACE & "', '" & reader("nenBamei") & "')
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                                                            command.ExecuteNonQuery()
                                                        End If

                                                        ' These resets clear the per-horse values before any
                                                        ' further matching row. Time1s to Time5s are
                                                        ' declared once per source row, not once per horse,
                                                        ' so they would otherwise carry over.
                                                        ss = Nothing
                                                        Time1s = 0
                                                        Time2s = 0
                                                        Time3s = 0
                                                        Time4s = 0
                                                        Time5s = 0
                                                        Time15s = Nothing
                                                        Time25s = Nothing
                                                        Time35s = Nothing
                                                        Time45s = Nothing
                                                        Time55s = Nothing
                                                        Times1 = 0

                                                    End If
                                                Next dr

                                                ' The per-race DataSet and adapter are released
                                                ' before the next source row creates new ones. The
                                                ' st slots and the four escaped strings are reset
                                                ' below for the same reason.
                                                myds.Clear()
                                                mydt.Clear()

                                                MyDA.Dispose()
                                                MyDA = Nothing
                                                myds = Nothing
                                                mydt = Nothing

                                                c10 = 0

                                                st5 = 0
                                                st4 = 0
                                                st3 = 0
                                                st2 = 0
                                                st1 = 0


                                                UMA_RACE = Nothing
                                                pUMA_RACE = Nothing
                                                pRACE = Nothing
                                                RACE = Nothing


                                                ' The label shows five characters of swt.Elapsed's
                                                ' text starting at the fourth, so text printed as
                                                ' 00:03:27.1234567 shows 03:27.
                                                Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"

                                                ' DoEvents processes pending messages so the label
                                                ' repaints during the long loop. Other form events
                                                ' can also run here while the reader and the
                                                ' transaction are still open.
                                                Application.DoEvents()
                                            End While
                                            reader.Close()
                                        Else
                                            ' Only an empty pUMA_RACEur4 reaches this branch. Emes
                                            ' receives the message and nothing is written.
                                            Emes = "pUMA_RACEur4のレコードがありません"
                                        End If
                                    End Using
                                End Using
                                connection2.Close()
                            End Using
                        End Using
                        connection1.Close()
                    End Using
                    ' Commit runs only after the loop has finished and connection1 and connection2
                    ' are closed, so every inserted row is stored in one step.
                    t1.Commit()
                    connection.Close()
                    t1.Dispose()
                    t1 = Nothing
                End Using
            End Using

            ' This forces a garbage collection after the many DataSets and adapters created in the
            ' loop.
            GC.Collect()

        Catch ex As Exception
            ' Only the message is kept in Emes and nothing is rethrown, so the method returns
            ' normally and any failure is visible only through Emes.
            Emes = ex.Message
        End Try

    End Sub

End Class
