Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For every entry in pUMA_RACE this reads the entry's past runs from pUMA_RACEur. From the
    ''' runs dated before the entry it builds grouped summaries and first-hit keys. It then writes
    ''' every past-run row into pUMA_RACEur2 with those summaries appended to interval. Failures are
    ''' reported through Emes or a message box, and in every such case nothing from the call is
    ''' committed.
    ''' </summary>
    Private Sub Testnow5()
        ' These counters live for the whole method, unlike the summary and key strings, which
        ' their Dim lines reset on every entry. They must therefore be zeroed at the end of each
        ' entry.
        Dim CntAll, CntSiba, CntK1, CntK2, CntK3, CntUnsK1, CntUnsK2, CntUnsK3, CntT0K1, CntT1K1, CntT2K1, CntT3K1, CntT0K2, CntT1K2, CntT2K2, CntT3K2, CntT0K3, CntT1K3, CntT2K3, CntT3K3, CntTopK1, CntTopK2, CntTopK3, CntOddsK1, CntOddsK2, CntOddsK3 As Integer
        ' Everything that can fail sits inside this Try. An Exit Try jumps straight past End Try
        ' and skips the Catch, while an exception runs the Catch. Either way control leaves both
        ' Using blocks, which dispose the command and the connection. The only Commit comes after
        ' the entry loop, so leaving early on any path keeps none of this call's inserts. The
        ' CREATE TABLE, which runs outside the transaction, is kept.
        Try
            ' The file name is relative, so it resolves against the process's current directory.
            Using Con = New SQLiteConnection("Data Source=KakoJyuK.db")
                ' With the System.Data.SQLite defaults this connection string does not require an
                ' existing file, so opening creates an empty KakoJyuK.db when none is found. The
                ' SELECT from pUMA_RACE further down then fails on the missing table, and the call
                ' ends in the Catch.
                Con.Open()
                Dim Tx As SQLiteTransaction
                Using Cm = Con.CreateCommand
                    ' The table is created only when missing, and an existing table is left as it
                    ' is, so its columns must match the INSERT below. The primary key combines the
                    ' past run's race keys with the entry's race keys.
                    Cm.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACEur2 (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text, " &
                                                                   " pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, rrNo text, itu text, days text, interval text, Kurasu text, KurasuNo text, UMA_RACE text, RACE text, nenBamei text," &
                                                                   "
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    ' This statement runs in autocommit mode, before BeginTransaction, so the
                    ' table is created and kept even when the rest of the call stops without
                    ' committing.
                    Cm.ExecuteNonQuery()

                    ' OraDs only receives the filled table named PO. The empty DataTable created
                    ' for OraDt on the next line is replaced by that table once Fill has run, so
                    ' nothing is ever added to it.
                    Dim OraDs As DataSet = New DataSet
                    Dim OraDt As DataTable = New DataTable
                    ' Every entry in pUMA_RACE is loaded into memory at once, ordered race by race
                    ' and then by horse number.
                    Dim OraDa As New SQLiteDataAdapter("SELECT * FROM pUMA_RACE ORDER BY pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban", Con)
                    ' Fill reads every pUMA_RACE row into OraDs before any insert is made. The
                    ' entry loop therefore works from a fixed snapshot and holds no reader open on
                    ' the connection while it writes. Because Con is already open, Fill uses it
                    ' and leaves it open.
                    OraDa.Fill(OraDs, "PO")
                    ' The table is looked up by the same name given to Fill. The indexer returns
                    ' Nothing for an unknown name, and the For Each over OraDt.Rows would then
                    ' throw into the Catch.
                    OraDt = OraDs.Tables("PO")
                    ' Disposing the adapter leaves the filled table in OraDs, which the entry loop
                    ' keeps reading.
                    OraDa.Dispose()
                    ' NORMAL makes SQLite sync to disk less often than FULL. Combined with the WAL
                    ' mode set next, a crash cannot corrupt the file, but the most recent commits
                    ' can be lost on a power failure.
                    Cm.CommandText = "pragma synchronous=Normal"
                    Cm.ExecuteNonQuery()
                    ' WAL is set before BeginTransaction because SQLite cannot switch to WAL
                    ' inside a transaction. The mode persists in the database file.
                    Cm.CommandText = "PRAGMA journal_mode=WAL"
                    Cm.ExecuteNonQuery()
                    ' One transaction covers every insert for every entry and is committed only
                    ' after the last entry. SQLite transactions belong to the connection, so Cm
                    ' and the adapters run inside it without setting their Transaction property.
                    ' Any Exit Try or exception leaves it uncommitted, and nothing written in this
                    ' call is kept.
                    Tx = Con.BeginTransaction()
                    ' MySiba holds the entry's own surface label, and the first loop compares it
                    ' with each past run's label. Unlike the summary strings, it is declared
                    ' outside the entry loop.
                    Dim MySiba As String = ""
                    ' Each pass handles one entry, in the ORDER BY order above. It loads that
                    ' entry's past runs, builds keys and summaries from the earlier ones in a
                    ' first loop, then inserts every past run together with those results in a
                    ' second loop. Of the per-entry values, only MySiba and the Cnt counters live
                    ' across passes, and each is reset before it is reused.
                    For Each OraRoww As DataRow In OraDt.Rows
                        ' A fresh DataSet and adapter are made for each entry and released at the
                        ' end of the pass, so OraDt2 never holds rows from another entry.
                        Dim OraDs2 As DataSet = New DataSet
                        Dim OraDt2 As DataTable = New DataTable
                        ' Past runs for one entry come newest first; rows on the same day have no
                        ' defined order between them.
                        Dim OraDa2 As New SQLiteDataAdapter("SELECT * FROM pUMA_RACEur WHERE pYear = @pYear And pMonthDay = @pMonthDay And pJyoCD = @pJyoCD And pKaiji = @pKaiji And pNichiji = @pNichiji And pRaceNum = @pRaceNum And pKettoNum = @pKettoNum ORDER BY Year desc, MonthDay desc", Con)
                        ' The filter uses the entry's race keys and pKettoNum but not pUmaban, so
                        ' the rows returned depend only on these seven values.
                        OraDa2.SelectCommand.Parameters.AddWithValue("@pYear", OraRoww.Item("pYear"))
                        OraDa2.SelectCommand.Parameters.AddWithValue("@pMonthDay", OraRoww.Item("pMonthDay"))
                        OraDa2.SelectCommand.Parameters.AddWithValue("@pJyoCD", OraRoww.Item("pJyoCD"))
                        OraDa2.SelectCommand.Parameters.AddWithValue("@pKaiji", OraRoww.Item("pKaiji"))
                        OraDa2.SelectCommand.Parameters.AddWithValue("@pNichiji", OraRoww.Item("pNichiji"))
                        OraDa2.SelectCommand.Parameters.AddWithValue("@pRaceNum", OraRoww.Item("pRaceNum"))
                        OraDa2.SelectCommand.Parameters.AddWithValue("@pKettoNum", OraRoww.Item("pKettoNum"))
                        ' Fill creates the PO2 table even when no row matches, so OraDt2 is never
                        ' Nothing. For an entry with no past runs, both loops below do nothing and
                        ' no row is inserted for it.
                        OraDa2.Fill(OraDs2, "PO2")
                        OraDt2 = OraDs2.Tables("PO2")
                        ' The adapter is disposed as soon as the rows are in memory. The rows in
                        ' OraDt2 stay usable until the cleanup at the end of the pass.
                        OraDa2.Dispose()
                        Dim Ssb As String = OraRoww.Item("pYear") & OraRoww.Item("pMonthDay")
                        ' MonthDay is read as four characters, month then day, so "0315" gives 15
                        ' March. An impossible date throws and ends in the Catch.
                        Dim MyUmaDate As DateTime = New DateTime(CInt(OraRoww.Item("pYear")), CInt(Microsoft.VisualBasic.Left(OraRoww.Item("pMonthDay"), 2)), CInt(Microsoft.VisualBasic.Right(OraRoww.Item("pMonthDay"), 2)), 0, 0, 0)
                        ' RaceCnt counts only the entry's earlier runs in the first loop. It is
                        ' set back to 0 after that loop so the second loop can count the same rows
                        ' again.
                        Dim RaceCnt As Integer = 0

                        ' MySiba is declared outside the entry loop and cleared here, so each
                        ' entry's surface label comes from its own pRACE field 35.
                        MySiba = ""
                        If MySiba = "" Then
                            ' The value is converted to String on assignment. With Option Strict
                            ' Off, a DBNull pRACE fails that conversion and the call ends in the
                            ' Catch.
                            Dim MyPRace As String = OraRoww.Item("pRACE")
                            ' Doubling quotes adds no comma, so every field keeps its position;
                            ' only fields that themselves contain a quote change.
                            If MyPRace.IndexOf("'"c) > -1 Then MyPRace = MyPRace.Replace("'", "''")
                            ' pRACE needs at least 36 comma-separated fields; fewer throw and end
                            ' in the Catch.
                            MySiba = MyPRace.Split(","c)(35)
                            Dim MySibas As Integer
                            ' IsNumeric accepts more than Integer.Parse does. Text such as "12.5"
                            ' passes here, then Integer.Parse throws, and the call ends in the
                            ' Catch with the exception message in Emes instead of this message
                            ' box.
                            If IsNumeric(MySiba) Then
                                ' Integer.Parse allows leading and trailing spaces and a sign, so
                                ' " 24" and "+24" both give 24 and reach the ranges below.
                                MySibas = Integer.Parse(MySiba)
                            Else
                                ' The form's cursor is set back to the default before the message
                                ' box, so whatever cursor was set before this call does not remain
                                ' during the dialog or after the stop.
                                Cursor = Cursors.Default
                                ' This first stop does not call Buttyu. The stops for an
                                ' out-of-range code, a bad run surface and a bad venue further
                                ' down all do.
                                MessageBox.Show("Dt芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                ' GC.Collect forces a full collection before leaving. It does not
                                ' close the connection or end the transaction; that happens when
                                ' the Using blocks are left.
                                GC.Collect()
                                ' Exit Try bypasses the Catch, so Emes keeps whatever value it had
                                ' before this call and only the message box reports the stop.
                                Exit Try
                            End If
                            ' Field 35 values are grouped into five surface labels. Any other
                            ' value, or a non-numeric one, stops the whole batch with a message
                            ' before anything is committed.
                            Select Case MySibas
                                ' Worked example: field 35 "24" parses to 24 and falls in 23 To
                                ' 26, and "55" falls in 51 To 59. "00" parses to 0 and gets its
                                ' own label, while "30" or "40" match no range and reach Case
                                ' Else.
                                Case 10 To 22
                                    MySiba = "芝"
                                Case 23 To 26
                                    MySiba = "ダート"
                                Case 27 To 29
                                    MySiba = "サンド"
                                Case 51 To 59
                                    MySiba = "障害"
                                Case 0
                                    MySiba = "未"
                                ' Any code outside the listed ranges, such as 1 to 9, 30 to 50, or
                                ' 60 and above, lands here and stops every entry, not only this
                                ' one.
                                Case Else
                                    Cursor = Cursors.Default
                                    MessageBox.Show("芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    ' MessageBox.Show blocks until the user closes the dialog, so
                                    ' Buttyu runs only after that, and the method then leaves
                                    ' through Exit Try.
                                    Buttyu()
                                    GC.Collect()
                                    ' Leaving here also abandons the inserts of every entry
                                    ' handled in earlier passes, since they all wait in the same
                                    ' uncommitted transaction.
                                    Exit Try
                            End Select
                            MySibas = 0
                        End If

                        ' Both stay "" when the entry has no past runs; in that case the second
                        ' loop has no rows to write.
                        Dim MyKeys As String = ""
                        Dim MyKurasuAll As String = ""
                        ' Each summary holds four 14-character slots separated by commas, 59
                        ' characters in all. Slot n belongs to the nth run counted by that group's
                        ' counter. "00000000000000" means no such run yet, and "99999999999999"
                        ' means the run was counted but did not fit the group. Example: the first
                        ' counted run fits at RaceCnt 2 and the second does not, giving "002" plus
                        ' the 11-character class code, then
                        ' ",99999999999999,00000000000000,00000000000000".
                        Dim UnsAll As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim UnsSiba As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim UnsK1 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim UnsK2 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim UnsK3 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T0All As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T0Siba As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T0K1 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T0K2 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T0K3 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T1All As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T1Siba As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T1K1 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T1K2 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T1K3 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T2All As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T2Siba As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T2K1 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T2K2 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T2K3 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T3All As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T3Siba As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T3K1 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T3K2 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim T3K3 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim TopAll As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim TopSiba As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim TopK1 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim TopK2 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim TopK3 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim OddsAll As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim OddsSiba As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim OddsK1 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim OddsK2 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        Dim OddsK3 As String = "00000000000000,00000000000000,00000000000000,00000000000000"
                        ' Each key holds the first qualifying run for its group, which is the most
                        ' recent one because rows arrive newest first. It is a 3-digit group
                        ' position followed by the class code. It stays "00000000000000" until a
                        ' run qualifies, and the equality tests keep only that first hit.
                        Dim KeyUnsAll As String = "00000000000000"
                        Dim KeyUnsSiba As String = "00000000000000"
                        Dim KeyUnsK1 As String = "00000000000000"
                        Dim KeyUnsK2 As String = "00000000000000"
                        Dim KeyUnsK3 As String = "00000000000000"
                        Dim KeyT0All As String = "00000000000000"
                        Dim KeyT0Siba As String = "00000000000000"
                        Dim KeyT0K1 As String = "00000000000000"
                        Dim KeyT0K2 As String = "00000000000000"
                        Dim KeyT0K3 As String = "00000000000000"
                        Dim KeyT1All As String = "00000000000000"
                        Dim KeyT1Siba As String = "00000000000000"
                        Dim KeyT1K1 As String = "00000000000000"
                        Dim KeyT1K2 As String = "00000000000000"
                        Dim KeyT1K3 As String = "00000000000000"
                        Dim KeyT2All As String = "00000000000000"
                        Dim KeyT2Siba As String = "00000000000000"
                        Dim KeyT2K1 As String = "00000000000000"
                        Dim KeyT2K2 As String = "00000000000000"
                        Dim KeyT2K3 As String = "00000000000000"
                        Dim KeyT3All As String = "00000000000000"
                        Dim KeyT3Siba As String = "00000000000000"
                        Dim KeyT3K1 As String = "00000000000000"
                        Dim KeyT3K2 As String = "00000000000000"
                        Dim KeyT3K3 As String = "00000000000000"
                        Dim KeyTopAll As String = "00000000000000"
                        Dim KeyTopSiba As String = "00000000000000"
                        Dim KeyTopK1 As String = "00000000000000"
                        Dim KeyTopK2 As String = "00000000000000"
                        Dim KeyTopK3 As String = "00000000000000"
                        Dim KeyOddsAll As String = "00000000000000"
                        Dim KeyOddsSiba As String = "00000000000000"
                        Dim KeyOddsK1 As String = "00000000000000"
                        Dim KeyOddsK2 As String = "00000000000000"
                        Dim KeyOddsK3 As String = "00000000000000"
                        Dim KeySyo1 As String = "00000000000000"
                        Dim KeySyo2 As String = "00000000000000"
                        Dim KeyKu1 As String = "00000000000000"
                        Dim KeyKu2 As String = "00000000000000"

                        ' This is the first pass over the entry's past runs, newest first. It only
                        ' reads and builds strings: counters, first-hit keys and four-slot
                        ' summaries. Nothing is written to the database until the second loop over
                        ' the same rows.
                        For Each dRow As DataRow In OraDt2.Rows
                            Dim MyUmaAll As String = dRow.Item("pRACE")
                            ' The quote-doubled copies are used only for the field lookups below
                            ' and never change the stored text.
                            If MyUmaAll.IndexOf("'"c) > -1 Then MyUmaAll = MyUmaAll.Replace("'", "''")
                            Dim MyUmaAll2 As String = dRow.Item("pUMA_RACE")
                            If MyUmaAll2.IndexOf("'"c) > -1 Then MyUmaAll2 = MyUmaAll2.Replace("'", "''")
                            ' UMA_RACE supplies fields 38, 40, 51, 52 and 65 of each run, and RACE
                            ' supplies fields 24, 25, 26, 33 and 35. Both are split on every
                            ' comma, so a comma inside any field would move every later field to a
                            ' new index.
                            Dim MyUmaAll3 As String = dRow.Item("UMA_RACE")
                            If MyUmaAll3.IndexOf("'"c) > -1 Then MyUmaAll3 = MyUmaAll3.Replace("'", "''")
                            Dim MyUmaAllBun3() As String = MyUmaAll3.Split(","c)
                            Dim MyUmaAll5 As String = dRow.Item("RACE")
                            If MyUmaAll5.IndexOf("'"c) > -1 Then MyUmaAll5 = MyUmaAll5.Replace("'", "''")
                            ' Field 35 of this array is mapped further down with the same ranges
                            ' used for the entry's own pRACE field 35, which is what makes the
                            ' later surface comparison meaningful.
                            Dim MyUmaAll5Bun() As String = MyUmaAll5.Split(","c)
                            ' This is read before the date test, so every row, later ones
                            ' included, needs at least 41 fields in UMA_RACE. Earlier runs also
                            ' need field 65.
                            Dim MyUmaRace As String = MyUmaAllBun3(40)
                            ' The run date is built before the date test. An impossible MonthDay
                            ' on any past-run row, including a later-dated one, therefore throws
                            ' and ends the whole call in the Catch.
                            Dim Ssb2 As DateTime = New DateTime(CInt(dRow.Item("Year")), CInt(Microsoft.VisualBasic.Left(dRow.Item("MonthDay"), 2)), CInt(Microsoft.VisualBasic.Right(dRow.Item("MonthDay"), 2)), 0, 0, 0)
                            ' Only runs dated before the entry take part in the summaries. Later
                            ' and same-day rows are left out here but are still written in the
                            ' second loop.
                            If MyUmaDate > Ssb2 Then
                                ' RaceCnt is the 1-based position among all earlier runs, newest
                                ' first, and it is what goes into slots. It advances before the
                                ' field-38 test, so excluded runs still use up a number.
                                RaceCnt += 1
                                ' Field 38 is tested only after RaceCnt has moved and after the
                                ' odds have been parsed. A run excluded by field 38 therefore
                                ' still needs a parseable odds field and still uses up a RaceCnt
                                ' number.
                                Dim MyIjyoCD As String = MyUmaAllBun3(38)
                                ' The margin cases further down compare exact text. Only "+000",
                                ' "+001", "+002" and "+003" match, so the same number written with
                                ' another width or with a trailing space goes to Case Else.
                                Dim MyTimeDiff As String = MyUmaAllBun3(65)
                                ' The odds field is read with a decimal point inserted after its
                                ' third character, so "0035" becomes "003.5", which is 3.5. A
                                ' field shorter than three characters throws here and ends in the
                                ' Catch.
                                Dim MyOddss As String = MyUmaAllBun3(51).Insert(3, ".")
                                ' MyOddss2 is assigned on every path that continues, because the
                                ' only other branch leaves with Exit Try.
                                Dim MyOddss2 As Decimal
                                ' Worked example: "0039" becomes "003.9", which is 3.9 and can
                                ' qualify for the Odds groups. "0040" becomes 4.0, which cannot,
                                ' and "0000" becomes 0, which the Odds test rejects.
                                If IsNumeric(MyOddss) Then
                                    MyOddss2 = CDec(MyOddss)
                                Else
                                    ' A non-numeric odds value abandons the whole batch with only
                                    ' Emes set and no message shown. The transaction is never
                                    ' committed.
                                    Emes = "7:オッズの数値変換エラー"
                                    ' This stop differs from the message-box stops: it neither
                                    ' resets the cursor nor calls Buttyu or GC.Collect. The caller
                                    ' sees the problem only through Emes.
                                    Exit Try
                                End If

                                ' Runs whose field 38 is "1", "2" or "3" are left out of every
                                ' summary, key and counter except RaceCnt.
                                If MyIjyoCD <> "1" AndAlso MyIjyoCD <> "2" AndAlso MyIjyoCD <> "3" Then
                                    ' GetCodeName is called with field 24 of RACE and the fixed
                                    ' arguments "2005" and "2". This method does not check the
                                    ' length of the result, which goes into the class code after
                                    ' two characters are stripped out.
                                    Dim MyRee3 As String = objCodeConv.GetCodeName("2005", MyUmaAll5Bun(24), "2")
                                    ' Every "ラ" and "害" in the looked-up name is removed, wherever
                                    ' it occurs.
                                    MyRee3 = MyRee3.Replace("ラ", "")
                                    MyRee3 = MyRee3.Replace("害", "")
                                    ' Mid returns "" when the trimmed field is shorter than two
                                    ' characters, which leads to "er".
                                    Dim MyRee31 As String = Mid(MyUmaAll5Bun(25).TrimEnd(), 2, 1)
                                    ' MyJoken is two characters in every branch, including the
                                    ' "er" fallback, so its share of the class code has a fixed
                                    ' length.
                                    Dim MyJoken As String
                                    ' Worked example: field 25 "04" trims to "04", and its second
                                    ' character "4" picks the first branch. "12" gives "2" and the
                                    ' second branch, while "15" gives "5" and the "er" fallback.
                                    If MyRee31 = "4" Then
                                        MyJoken = "牡牝"
                                    ElseIf MyRee31 = "2" Then
                                        MyJoken = "0牝"
                                    ElseIf MyRee31 = "3" Then
                                        MyJoken = "牡セ"
                                    ElseIf MyRee31 = "1" Then
                                        MyJoken = "0牡"
                                    ElseIf MyRee31 = "0" Then
                                        MyJoken = "なし"
                                    Else
                                        MyJoken = "er"
                                    End If

                                    ' Only the first character of the looked-up name goes into the
                                    ' class code.
                                    Dim MyRee32 As String = Microsoft.VisualBasic.Left(objCodeConv.GetCodeName("2008", MyUmaAll5Bun(26), "1"), 1) '1文字取り出し
                                    ' This is the run's own surface code, read from RACE rather
                                    ' than pRACE, so MyRee describes the past run while MySiba
                                    ' describes the entry.
                                    Dim MyRee As String = MyUmaAll5Bun(35)
                                    Dim MyRee2 As Integer
                                    ' A non-numeric field 35 on any earlier run that passed the
                                    ' field-38 test stops the whole call, even if that run would
                                    ' never have matched the entry's surface.
                                    If IsNumeric(MyRee) Then
                                        MyRee2 = Integer.Parse(MyRee)
                                    Else
                                        Cursor = Cursors.Default
                                        MessageBox.Show("Dt芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Buttyu()
                                        GC.Collect()
                                        Exit Try
                                    End If
                                    Select Case MyRee2
                                        Case 10 To 22
                                            MyRee = "芝"
                                        Case 23 To 26
                                            MyRee = "ダート"
                                        Case 27 To 29
                                            MyRee = "サンド"
                                        Case 51 To 59
                                            MyRee = "障害"
                                        ' Code 0 has its own label, so a run with field 35 of 0
                                        ' matches only an entry whose pRACE field 35 is also 0.
                                        Case 0
                                            MyRee = "未"
                                        Case Else
                                            Cursor = Cursors.Default
                                            MessageBox.Show("芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            Buttyu()
                                            GC.Collect()
                                            Exit Try
                                    End Select
                                    MyRee2 = 0

                                    ' myKurasus is the class code written into every slot and key.
                                    ' The slot arithmetic assumes it is 11 characters. It is built
                                    ' from KurasuNo, the cleaned GetCodeName("2005", …) result,
                                    ' the condition label, one character of the
                                    ' GetCodeName("2008", …) result, the first character of the
                                    ' surface label and the first two characters of field 33 of
                                    ' RACE.
                                    Dim myKurasus As String = dRow.Item("KurasuNo") & MyRee3 & MyJoken & MyRee32 & Microsoft.VisualBasic.Left(MyRee, 1) & Microsoft.VisualBasic.Left(MyUmaAll5Bun(33), 2)
                                    ' These pieces are not needed once myKurasus is built, and
                                    ' each gets a new value on the next qualifying row before it
                                    ' is read.
                                    MyRee3 = ""
                                    MyRee3 = Nothing
                                    MyJoken = ""
                                    MyJoken = Nothing
                                    MyRee32 = ""
                                    MyRee32 = Nothing

                                    ' CntAll is the position among runs that passed the field-38
                                    ' test. Keys use it while slots use RaceCnt, so the two can
                                    ' differ. Example: if the second earlier run was excluded, the
                                    ' third earlier run has CntAll 2 but RaceCnt 3.
                                    CntAll += 1
                                    ' A run whose field 40 is "01" goes into the Uns groups and
                                    ' marks all four margin groups with 9s. Any other value marks
                                    ' Uns with 9s and lets field 65 choose a margin group.
                                    If MyUmaRace = "01" Then
                                        ' The key is set at whatever position the run has. With
                                        ' CntAll 6 it reads "006" plus the class code, although
                                        ' UnsAll keeps only four slots and never records that run.
                                        If KeyUnsAll = "00000000000000" Then KeyUnsAll = CntAll.ToString("000") & myKurasus
                                        ' Only the first four counted runs are slotted. Later runs
                                        ' still advance CntAll, and a key set on the line above
                                        ' can still point at them.
                                        If CntAll <= 4 Then
                                            ' Worked example for a counted run: CntAll 1 builds
                                            ' UnsAll from scratch, while CntAll 3 keeps the first
                                            ' 30 characters (slots 1 and 2 with their commas) and
                                            ' writes the third slot.
                                            Select Case CntAll
                                                Case 1
                                                    ' Case 1 replaces the whole string, dropping any
                                                    ' earlier content; cases 2–4 keep the slots before
                                                    ' their own.
                                                    UnsAll = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                Case 2
                                                    ' Left(…, 15) keeps slot 1 and its comma, Left(…,
                                                    ' 30) slots 1–2 and Left(…, 45) slots 1–3. This only
                                                    ' lines up while every slot is exactly 14
                                                    ' characters, so RaceCnt.ToString("000") & myKurasus
                                                    ' must stay 3 + 11 long.
                                                    UnsAll = Microsoft.VisualBasic.Left(UnsAll, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                ' Worked example: with two slots already written,
                                                ' Left(UnsAll, 30) keeps "slot1,slot2,". The new 14
                                                ' characters plus ",00000000000000" bring the string
                                                ' back to 59 characters.
                                                Case 3
                                                    UnsAll = Microsoft.VisualBasic.Left(UnsAll, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                Case 4
                                                    ' Case 4 keeps the first 45 characters and appends
                                                    ' the last 14 with no trailing comma. The string is
                                                    ' again 59 characters, and a fifth run can no longer
                                                    ' change it.
                                                    UnsAll = Microsoft.VisualBasic.Left(UnsAll, 45) & RaceCnt.ToString("000") & myKurasus
                                            End Select
                                        End If
                                        ' KeyKu1 is the first run with field 40 "01" and class
                                        ' number "01".
                                        If dRow.Item("KurasuNo") = "01" Then
                                            If KeyKu1 = "00000000000000" Then
                                                ' KeyKu1 uses CntAll like KeyUnsAll. When the first
                                                ' field-40 "01" run also has class number "01", the
                                                ' two keys hold the same text.
                                                KeyKu1 = CntAll.ToString("000") & myKurasus
                                            End If
                                        End If
                                        ' KeySyo1 and KeySyo2 are set under the same test at the
                                        ' same time, so they always hold the same value.
                                        If MyUmaAll5Bun(24) = "13" OrElse MyUmaAll5Bun(24) = "14" Then
                                            ' Field 24 of RACE is compared as text, so "13" and
                                            ' "14" qualify but " 13" or "013" do not.
                                            If KeySyo1 = "00000000000000" Then KeySyo1 = CntAll.ToString("000") & myKurasus
                                            If KeySyo2 = "00000000000000" Then KeySyo2 = CntAll.ToString("000") & myKurasus
                                        End If
                                        If CntAll <= 4 Then
                                            ' The T summaries get nines here for a field-40 "01"
                                            ' run, even though its margin field is never looked at
                                            ' on this branch.
                                            Select Case CntAll
                                                Case 1
                                                    ' All four margin summaries get 9s in the same slot,
                                                    ' so their filled slots stay aligned with CntAll.
                                                    T0All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    T1All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    T2All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    T3All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                ' Worked example: if T0All slot 1 already holds a
                                                ' run from CntAll 1, Left(T0All, 15) keeps that slot
                                                ' and its comma, and slot 2 becomes nines. A
                                                ' nine-filled slot never overwrites an earlier slot.
                                                Case 2
                                                    T0All = Microsoft.VisualBasic.Left(T0All, 15) & "99999999999999,00000000000000,00000000000000"
                                                    T1All = Microsoft.VisualBasic.Left(T1All, 15) & "99999999999999,00000000000000,00000000000000"
                                                    T2All = Microsoft.VisualBasic.Left(T2All, 15) & "99999999999999,00000000000000,00000000000000"
                                                    T3All = Microsoft.VisualBasic.Left(T3All, 15) & "99999999999999,00000000000000,00000000000000"
                                                Case 3
                                                    T0All = Microsoft.VisualBasic.Left(T0All, 30) & "99999999999999,00000000000000"
                                                    T1All = Microsoft.VisualBasic.Left(T1All, 30) & "99999999999999,00000000000000"
                                                    T2All = Microsoft.VisualBasic.Left(T2All, 30) & "99999999999999,00000000000000"
                                                    T3All = Microsoft.VisualBasic.Left(T3All, 30) & "99999999999999,00000000000000"
                                                Case 4
                                                    T0All = Microsoft.VisualBasic.Left(T0All, 45) & "99999999999999"
                                                    T1All = Microsoft.VisualBasic.Left(T1All, 45) & "99999999999999"
                                                    T2All = Microsoft.VisualBasic.Left(T2All, 45) & "99999999999999"
                                                    T3All = Microsoft.VisualBasic.Left(T3All, 45) & "99999999999999"
                                            End Select
                                        End If
                                    Else
                                        ' At most one of UnsAll, T0All, T1All, T2All and T3All
                                        ' takes each of the first four counted runs. A run with
                                        ' "01" in field 40 goes to UnsAll, a listed margin goes to
                                        ' one T summary, and every other summary gets nines in
                                        ' that slot.
                                        If CntAll <= 4 Then
                                            Select Case CntAll
                                                Case 1
                                                    ' Worked example: the first counted run has field 40
                                                    ' "03", so UnsAll becomes nines followed by three
                                                    ' zero slots. If the second counted run then has
                                                    ' "01", Case 2 keeps those nines and writes the run
                                                    ' into slot 2.
                                                    UnsAll = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                Case 2
                                                    UnsAll = Microsoft.VisualBasic.Left(UnsAll, 15) & "99999999999999,00000000000000,00000000000000"
                                                Case 3
                                                    UnsAll = Microsoft.VisualBasic.Left(UnsAll, 30) & "99999999999999,00000000000000"
                                                Case 4
                                                    UnsAll = Microsoft.VisualBasic.Left(UnsAll, 45) & "99999999999999"
                                            End Select
                                        End If
                                        ' KeyKu2 is the first run with field 40 "02" and class
                                        ' number "01".
                                        If dRow.Item("KurasuNo") = "01" Then
                                            If MyUmaRace = "02" Then
                                                If KeyKu2 = "00000000000000" Then
                                                    ' KeyKu2 also needs class number "01" but looks only
                                                    ' for field 40 "02". Runs with other non-"01" values
                                                    ' in field 40 reach this branch without setting it.
                                                    KeyKu2 = CntAll.ToString("000") & myKurasus
                                                End If
                                            End If
                                        End If
                                        ' Only "+000" to "+003" select a margin group. The chosen
                                        ' group takes the run and the other three get 9s in the
                                        ' same slot, so the four T summaries always have the same
                                        ' slots filled. Any other value puts 9s in all four.
                                        Select Case MyTimeDiff
                                            Case "+000"
                                                ' Worked example: the first earlier run is excluded
                                                ' by field 38, and the second has margin "+000" and
                                                ' is the first counted. KeyT0All then starts "001"
                                                ' from CntAll, while the T0All slot starts "002"
                                                ' from RaceCnt.
                                                If KeyT0All = "00000000000000" Then KeyT0All = CntAll.ToString("000") & myKurasus
                                                If CntAll <= 4 Then
                                                    Select Case CntAll
                                                        Case 1
                                                            ' Case 1 rebuilds all four T strings whole. That
                                                            ' drops nothing, because CntAll 1 is the first write
                                                            ' to any of them for this entry.
                                                            T0All = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            T1All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T2All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T3All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 30) & "99999999999999,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 30) & "99999999999999,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 45) & RaceCnt.ToString("000") & myKurasus
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 45) & "99999999999999"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 45) & "99999999999999"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 45) & "99999999999999"
                                                    End Select
                                                End If
                                            ' "+001" mirrors "+000" with T1All taking the run.
                                            ' KeyT1All is kept apart from KeyT0All, so each margin
                                            ' value has its own most recent counted run.
                                            Case "+001"
                                                If KeyT1All = "00000000000000" Then KeyT1All = CntAll.ToString("000") & myKurasus
                                                If CntAll <= 4 Then
                                                    Select Case CntAll
                                                        Case 1
                                                            T1All = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            T0All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T2All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T3All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 30) & "99999999999999,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 30) & "99999999999999,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 45) & RaceCnt.ToString("000") & myKurasus
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 45) & "99999999999999"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 45) & "99999999999999"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 45) & "99999999999999"
                                                    End Select
                                                End If
                                            ' For "+002", T2All takes the run and the other three
                                            ' get nines at the same CntAll slot.
                                            Case "+002"
                                                If KeyT2All = "00000000000000" Then KeyT2All = CntAll.ToString("000") & myKurasus
                                                If CntAll <= 4 Then
                                                    Select Case CntAll
                                                        Case 1
                                                            T2All = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            T0All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T1All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T3All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 30) & "99999999999999,00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 30) & "99999999999999,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 45) & RaceCnt.ToString("000") & myKurasus
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 45) & "99999999999999"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 45) & "99999999999999"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 45) & "99999999999999"
                                                    End Select
                                                End If
                                            ' For "+003", T3All takes the run. Values such as
                                            ' "+004" are not listed and go to Case Else.
                                            Case "+003"
                                                If KeyT3All = "00000000000000" Then KeyT3All = CntAll.ToString("000") & myKurasus
                                                If CntAll <= 4 Then
                                                    Select Case CntAll
                                                        Case 1
                                                            T3All = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            T0All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T1All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T2All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 30) & "99999999999999,00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 30) & "99999999999999,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 45) & RaceCnt.ToString("000") & myKurasus
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 45) & "99999999999999"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 45) & "99999999999999"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 45) & "99999999999999"
                                                    End Select
                                                End If
                                            ' No key is set for unlisted margins, so KeyT0All to
                                            ' KeyT3All stay all zeros when every counted run falls
                                            ' here.
                                            Case Else
                                                If CntAll <= 4 Then
                                                    Select Case CntAll
                                                        Case 1
                                                            T0All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T1All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T2All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            T3All = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 15) & "99999999999999,00000000000000,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 30) & "99999999999999,00000000000000"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 30) & "99999999999999,00000000000000"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 30) & "99999999999999,00000000000000"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T0All = Microsoft.VisualBasic.Left(T0All, 45) & "99999999999999"
                                                            T1All = Microsoft.VisualBasic.Left(T1All, 45) & "99999999999999"
                                                            T2All = Microsoft.VisualBasic.Left(T2All, 45) & "99999999999999"
                                                            T3All = Microsoft.VisualBasic.Left(T3All, 45) & "99999999999999"
                                                    End Select
                                                End If
                                        End Select
                                    End If

                                    ' When field 52 is "01", the run goes into Top and Odds gets
                                    ' 9s. Otherwise Top gets 9s, and Odds takes the run only when
                                    ' the odds are above 0 and at most 3.9.
                                    If MyUmaAllBun3(52) = "01" Then
                                        ' A field-52 "01" run goes only to Top, so KeyTopAll and
                                        ' KeyOddsAll never point at the same run.
                                        If KeyTopAll = "00000000000000" Then KeyTopAll = CntAll.ToString("000") & myKurasus
                                        If CntAll <= 4 Then
                                            Select Case CntAll
                                                Case 1
                                                    ' Worked example: the first counted run has field 52
                                                    ' "01", so TopAll slot 1 takes RaceCnt and the class
                                                    ' code, and OddsAll slot 1 gets nines whatever that
                                                    ' run's odds are.
                                                    TopAll = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                Case 2
                                                    TopAll = Microsoft.VisualBasic.Left(TopAll, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                Case 3
                                                    TopAll = Microsoft.VisualBasic.Left(TopAll, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                Case 4
                                                    TopAll = Microsoft.VisualBasic.Left(TopAll, 45) & RaceCnt.ToString("000") & myKurasus
                                            End Select
                                        End If
                                        ' Odds gets nines for every Top run, so a field-52 "01"
                                        ' run with odds 2.0 still stays out of Odds.
                                        If CntAll <= 4 Then
                                            Select Case CntAll
                                                Case 1
                                                    OddsAll = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                Case 2
                                                    OddsAll = Microsoft.VisualBasic.Left(OddsAll, 15) & "99999999999999,00000000000000,00000000000000"
                                                Case 3
                                                    OddsAll = Microsoft.VisualBasic.Left(OddsAll, 30) & "99999999999999,00000000000000"
                                                Case 4
                                                    OddsAll = Microsoft.VisualBasic.Left(OddsAll, 45) & "99999999999999"
                                            End Select
                                        End If
                                    Else
                                        ' Worked example: a run with field 52 "02" and odds "0025"
                                        ' puts nines in TopAll at its CntAll slot. Since 2.5 is
                                        ' within the limit, OddsAll takes the run in the same
                                        ' slot.
                                        If CntAll <= 4 Then
                                            Select Case CntAll
                                                Case 1
                                                    TopAll = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                Case 2
                                                    TopAll = Microsoft.VisualBasic.Left(TopAll, 15) & "99999999999999,00000000000000,00000000000000"
                                                Case 3
                                                    TopAll = Microsoft.VisualBasic.Left(TopAll, 30) & "99999999999999,00000000000000"
                                                Case 4
                                                    TopAll = Microsoft.VisualBasic.Left(TopAll, 45) & "99999999999999"
                                            End Select
                                        End If
                                        ' Zero odds never qualify.
                                        If MyOddss2 <> 0 AndAlso MyOddss2 <= 3.9 Then
                                            ' The Decimal is widened to Double for the comparison
                                            ' with the literal 3.9. A value read as 3.9 converts
                                            ' to that same Double, so 3.9 itself qualifies.
                                            If KeyOddsAll = "00000000000000" Then KeyOddsAll = CntAll.ToString("000") & myKurasus
                                            If CntAll <= 4 Then
                                                Select Case CntAll
                                                    Case 1
                                                        OddsAll = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        OddsAll = Microsoft.VisualBasic.Left(OddsAll, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                    Case 3
                                                        OddsAll = Microsoft.VisualBasic.Left(OddsAll, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                    Case 4
                                                        OddsAll = Microsoft.VisualBasic.Left(OddsAll, 45) & RaceCnt.ToString("000") & myKurasus
                                                End Select
                                            End If
                                        Else
                                            ' A run whose odds fail the test, including zero odds,
                                            ' gets nines in OddsAll at its slot, so it shows nines
                                            ' in both Top and Odds.
                                            If CntAll <= 4 Then
                                                Select Case CntAll
                                                    Case 1
                                                        OddsAll = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        OddsAll = Microsoft.VisualBasic.Left(OddsAll, 15) & "99999999999999,00000000000000,00000000000000"
                                                    Case 3
                                                        OddsAll = Microsoft.VisualBasic.Left(OddsAll, 30) & "99999999999999,00000000000000"
                                                    Case 4
                                                        OddsAll = Microsoft.VisualBasic.Left(OddsAll, 45) & "99999999999999"
                                                End Select
                                            End If
                                        End If
                                    End If

                                    ' Siba groups take only runs whose surface label equals
                                    ' MySiba. CntSiba counts just those runs, so Siba slot n is
                                    ' the nth same-surface run, not the nth run overall. Every K
                                    ' group below is nested in here, so it only ever sees
                                    ' same-surface runs.
                                    If MySiba = MyRee Then
                                        ' CntSiba advances for every same-surface counted run
                                        ' whatever its class, field 40, margin or odds, so all
                                        ' Siba summaries share slot positions.
                                        CntSiba += 1
                                        If MyUmaRace = "01" Then
                                            ' KeyUnsSiba uses CntSiba, so it gives the run's
                                            ' position among same-surface runs, not among all
                                            ' counted runs.
                                            If KeyUnsSiba = "00000000000000" Then KeyUnsSiba = CntSiba.ToString("000") & myKurasus
                                            ' Worked example: the first counted run was on another
                                            ' surface, and the second is same-surface with field
                                            ' 40 "01". CntSiba is then 1 here, UnsSiba slot 1
                                            ' takes the run, and its slot text starts with
                                            ' RaceCnt, for instance "002".
                                            If CntSiba <= 4 Then
                                                Select Case CntSiba
                                                    Case 1
                                                        UnsSiba = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        UnsSiba = Microsoft.VisualBasic.Left(UnsSiba, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                    Case 3
                                                        UnsSiba = Microsoft.VisualBasic.Left(UnsSiba, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                    Case 4
                                                        UnsSiba = Microsoft.VisualBasic.Left(UnsSiba, 45) & RaceCnt.ToString("000") & myKurasus
                                                End Select
                                            End If
                                            ' The run's class number is "01" here. The K keys
                                            ' record the position the run would take (CntK + 1)
                                            ' without moving CntK. Only runs with another class
                                            ' number advance CntK, in the block below.
                                            If dRow.Item("KurasuNo") = "01" Then
                                                ' Each K key is tested on its own, so a class-"01"
                                                ' run can set KeyUnsK1 while KeyUnsK2, already set
                                                ' by an earlier run, keeps its value.
                                                If KeyUnsK1 = "00000000000000" Then
                                                    CntK1 += 1
                                                    KeyUnsK1 = CntK1.ToString("000") & myKurasus
                                                    CntK1 -= 1
                                                End If
                                                If KeyUnsK2 = "00000000000000" Then
                                                    CntK2 += 1
                                                    KeyUnsK2 = CntK2.ToString("000") & myKurasus
                                                    CntK2 -= 1
                                                End If
                                                If KeyUnsK3 = "00000000000000" Then
                                                    CntK3 += 1
                                                    KeyUnsK3 = CntK3.ToString("000") & myKurasus
                                                    CntK3 -= 1
                                                End If
                                                ' In the class "01" path each K summary advances
                                                ' only its own counter, and only when it takes the
                                                ' run, so no 9s are written here. As a result,
                                                ' counters of one level need not stay equal.
                                                CntUnsK1 += 1
                                                If CntUnsK1 <= 4 Then
                                                    Select Case CntUnsK1
                                                        Case 1
                                                            UnsK1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                                ' CntUnsK2 advances here without the venue test that
                                                ' gates K2 for other classes, so a class-"01" run
                                                ' enters UnsK2 and UnsK3 at any venue.
                                                CntUnsK2 += 1
                                                If CntUnsK2 <= 4 Then
                                                    Select Case CntUnsK2
                                                        Case 1
                                                            UnsK2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                                ' Worked example: after two other-class same-surface
                                                ' runs at K3 venues, CntUnsK3 is 2. This class-"01"
                                                ' run then takes slot 3 of UnsK3 while CntK3 stays
                                                ' at 2, so the next other-class K3 run lands in slot
                                                ' 4.
                                                CntUnsK3 += 1
                                                If CntUnsK3 <= 4 Then
                                                    Select Case CntUnsK3
                                                        Case 1
                                                            UnsK3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                            End If
                                            ' The same-surface margin groups follow the All rule:
                                            ' a field-40 "01" run marks all four with 9s in the
                                            ' CntSiba slot.
                                            If CntSiba <= 4 Then
                                                Select Case CntSiba
                                                    Case 1
                                                        T0Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        T1Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        T2Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        T3Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        T0Siba = Microsoft.VisualBasic.Left(T0Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                        T1Siba = Microsoft.VisualBasic.Left(T1Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                        T2Siba = Microsoft.VisualBasic.Left(T2Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                        T3Siba = Microsoft.VisualBasic.Left(T3Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                    Case 3
                                                        T0Siba = Microsoft.VisualBasic.Left(T0Siba, 30) & "99999999999999,00000000000000"
                                                        T1Siba = Microsoft.VisualBasic.Left(T1Siba, 30) & "99999999999999,00000000000000"
                                                        T2Siba = Microsoft.VisualBasic.Left(T2Siba, 30) & "99999999999999,00000000000000"
                                                        T3Siba = Microsoft.VisualBasic.Left(T3Siba, 30) & "99999999999999,00000000000000"
                                                    Case 4
                                                        T0Siba = Microsoft.VisualBasic.Left(T0Siba, 45) & "99999999999999"
                                                        T1Siba = Microsoft.VisualBasic.Left(T1Siba, 45) & "99999999999999"
                                                        T2Siba = Microsoft.VisualBasic.Left(T2Siba, 45) & "99999999999999"
                                                        T3Siba = Microsoft.VisualBasic.Left(T3Siba, 45) & "99999999999999"
                                                End Select
                                            End If
                                        Else
                                            ' For a same-surface run whose field 40 is not "01",
                                            ' UnsSiba gets nines and the margin decides which T
                                            ' Siba summary takes the run, as for the All groups.
                                            If CntSiba <= 4 Then
                                                Select Case CntSiba
                                                    Case 1
                                                        UnsSiba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        UnsSiba = Microsoft.VisualBasic.Left(UnsSiba, 15) & "99999999999999,00000000000000,00000000000000"
                                                    Case 3
                                                        UnsSiba = Microsoft.VisualBasic.Left(UnsSiba, 30) & "99999999999999,00000000000000"
                                                    Case 4
                                                        UnsSiba = Microsoft.VisualBasic.Left(UnsSiba, 45) & "99999999999999"
                                                End Select
                                            End If
                                            ' Same margin selection as for All, slotted by
                                            ' CntSiba.
                                            Select Case MyTimeDiff
                                                Case "+000"
                                                    ' KeyT0Siba holds the CntSiba position of the most
                                                    ' recent same-surface counted run with margin
                                                    ' "+000".
                                                    If KeyT0Siba = "00000000000000" Then KeyT0Siba = CntSiba.ToString("000") & myKurasus
                                                    If CntSiba <= 4 Then
                                                        Select Case CntSiba
                                                            Case 1
                                                                T0Siba = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                T1Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T2Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T3Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 30) & "99999999999999,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 30) & "99999999999999,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 45) & RaceCnt.ToString("000") & myKurasus
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 45) & "99999999999999"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 45) & "99999999999999"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    ' Under class "01", only the K summaries of the
                                                    ' matching margin take the run, using the CntK + 1
                                                    ' key rule.
                                                    If dRow.Item("KurasuNo") = "01" Then
                                                        ' Worked example: with one other-class same-surface
                                                        ' run counted so far, CntK1 is 1 and KeyT0K1 becomes
                                                        ' "002" plus the class code. CntK1 then returns to
                                                        ' 1, so the next other-class run also takes position
                                                        ' 2.
                                                        If KeyT0K1 = "00000000000000" Then
                                                            CntK1 += 1
                                                            KeyT0K1 = CntK1.ToString("000") & myKurasus
                                                            CntK1 -= 1
                                                        End If
                                                        If KeyT0K2 = "00000000000000" Then
                                                            CntK2 += 1
                                                            KeyT0K2 = CntK2.ToString("000") & myKurasus
                                                            CntK2 -= 1
                                                        End If
                                                        If KeyT0K3 = "00000000000000" Then
                                                            CntK3 += 1
                                                            KeyT0K3 = CntK3.ToString("000") & myKurasus
                                                            CntK3 -= 1
                                                        End If
                                                        ' Only the T0 K counters advance for a "+000"
                                                        ' class-"01" run, and T1K1 to T3K1 get no nines.
                                                        ' From here on, T0K1 is one slot ahead of the other
                                                        ' three.
                                                        CntT0K1 += 1
                                                        If CntT0K1 <= 4 Then
                                                            Select Case CntT0K1
                                                                Case 1
                                                                    T0K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT0K2 += 1
                                                        If CntT0K2 <= 4 Then
                                                            Select Case CntT0K2
                                                                Case 1
                                                                    T0K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K2 = Microsoft.VisualBasic.Left(T0K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K2 = Microsoft.VisualBasic.Left(T0K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T0K2 = Microsoft.VisualBasic.Left(T0K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT0K3 += 1
                                                        If CntT0K3 <= 4 Then
                                                            Select Case CntT0K3
                                                                Case 1
                                                                    T0K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K3 = Microsoft.VisualBasic.Left(T0K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K3 = Microsoft.VisualBasic.Left(T0K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T0K3 = Microsoft.VisualBasic.Left(T0K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                    End If
                                                Case "+001"
                                                    ' For "+001", the class-"01" path below advances
                                                    ' only the T1 K counters, so T1K1 to T1K3 move ahead
                                                    ' of the other margin summaries of their level.
                                                    If KeyT1Siba = "00000000000000" Then KeyT1Siba = CntSiba.ToString("000") & myKurasus
                                                    If CntSiba <= 4 Then
                                                        Select Case CntSiba
                                                            Case 1
                                                                T0Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T1Siba = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                T2Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T3Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 30) & "99999999999999,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 30) & "99999999999999,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 45) & "99999999999999"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 45) & RaceCnt.ToString("000") & myKurasus
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 45) & "99999999999999"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    If dRow.Item("KurasuNo") = "01" Then
                                                        If KeyT1K1 = "00000000000000" Then
                                                            CntK1 += 1
                                                            KeyT1K1 = CntK1.ToString("000") & myKurasus
                                                            CntK1 -= 1
                                                        End If
                                                        If KeyT1K2 = "00000000000000" Then
                                                            CntK2 += 1
                                                            KeyT1K2 = CntK2.ToString("000") & myKurasus
                                                            CntK2 -= 1
                                                        End If
                                                        If KeyT1K3 = "00000000000000" Then
                                                            CntK3 += 1
                                                            KeyT1K3 = CntK3.ToString("000") & myKurasus
                                                            CntK3 -= 1
                                                        End If
                                                        CntT1K1 += 1
                                                        If CntT1K1 <= 4 Then
                                                            Select Case CntT1K1
                                                                Case 1
                                                                    T1K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT1K2 += 1
                                                        If CntT1K2 <= 4 Then
                                                            Select Case CntT1K2
                                                                Case 1
                                                                    T1K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K2 = Microsoft.VisualBasic.Left(T1K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K2 = Microsoft.VisualBasic.Left(T1K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T1K2 = Microsoft.VisualBasic.Left(T1K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT1K3 += 1
                                                        If CntT1K3 <= 4 Then
                                                            Select Case CntT1K3
                                                                Case 1
                                                                    T1K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K3 = Microsoft.VisualBasic.Left(T1K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K3 = Microsoft.VisualBasic.Left(T1K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T1K3 = Microsoft.VisualBasic.Left(T1K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                    End If
                                                Case "+002"
                                                    ' "+002" works like "+001", with T2 in place of T1
                                                    ' in both the Siba and the class-"01" K summaries.
                                                    If KeyT2Siba = "00000000000000" Then KeyT2Siba = CntSiba.ToString("000") & myKurasus
                                                    If CntSiba <= 4 Then
                                                        Select Case CntSiba
                                                            Case 1
                                                                T0Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T1Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T2Siba = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                T3Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 30) & "99999999999999,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 30) & "99999999999999,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 45) & "99999999999999"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 45) & "99999999999999"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 45) & RaceCnt.ToString("000") & myKurasus
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    If dRow.Item("KurasuNo") = "01" Then
                                                        If KeyT2K1 = "00000000000000" Then
                                                            CntK1 += 1
                                                            KeyT2K1 = CntK1.ToString("000") & myKurasus
                                                            CntK1 -= 1
                                                        End If
                                                        If KeyT2K2 = "00000000000000" Then
                                                            CntK2 += 1
                                                            KeyT2K2 = CntK2.ToString("000") & myKurasus
                                                            CntK2 -= 1
                                                        End If
                                                        If KeyT2K3 = "00000000000000" Then
                                                            CntK3 += 1
                                                            KeyT2K3 = CntK3.ToString("000") & myKurasus
                                                            CntK3 -= 1
                                                        End If
                                                        CntT2K1 += 1
                                                        If CntT2K1 <= 4 Then
                                                            Select Case CntT2K1
                                                                Case 1
                                                                    T2K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT2K2 += 1
                                                        If CntT2K2 <= 4 Then
                                                            Select Case CntT2K2
                                                                Case 1
                                                                    T2K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K2 = Microsoft.VisualBasic.Left(T2K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K2 = Microsoft.VisualBasic.Left(T2K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T2K2 = Microsoft.VisualBasic.Left(T2K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT2K3 += 1
                                                        If CntT2K3 <= 4 Then
                                                            Select Case CntT2K3
                                                                Case 1
                                                                    T2K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K3 = Microsoft.VisualBasic.Left(T2K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K3 = Microsoft.VisualBasic.Left(T2K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T2K3 = Microsoft.VisualBasic.Left(T2K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                    End If
                                                Case "+003"
                                                    ' "+003" works the same way for T3Siba and, for
                                                    ' class "01", for T3K1 to T3K3.
                                                    If KeyT3Siba = "00000000000000" Then KeyT3Siba = CntSiba.ToString("000") & myKurasus
                                                    If CntSiba <= 4 Then
                                                        Select Case CntSiba
                                                            Case 1
                                                                T0Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T1Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T2Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T3Siba = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            Case 3
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 30) & "99999999999999,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 30) & "99999999999999,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 30) & "99999999999999,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            Case 4
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 45) & "99999999999999"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 45) & "99999999999999"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 45) & "99999999999999"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 45) & RaceCnt.ToString("000") & myKurasus
                                                        End Select
                                                    End If
                                                    If dRow.Item("KurasuNo") = "01" Then
                                                        If KeyT3K1 = "00000000000000" Then
                                                            CntK1 += 1
                                                            KeyT3K1 = CntK1.ToString("000") & myKurasus
                                                            CntK1 -= 1
                                                        End If
                                                        If KeyT3K2 = "00000000000000" Then
                                                            CntK2 += 1
                                                            KeyT3K2 = CntK2.ToString("000") & myKurasus
                                                            CntK2 -= 1
                                                        End If
                                                        If KeyT3K3 = "00000000000000" Then
                                                            CntK3 += 1
                                                            KeyT3K3 = CntK3.ToString("000") & myKurasus
                                                            CntK3 -= 1
                                                        End If
                                                        CntT3K1 += 1
                                                        If CntT3K1 <= 4 Then
                                                            Select Case CntT3K1
                                                                Case 1
                                                                    T3K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT3K2 += 1
                                                        If CntT3K2 <= 4 Then
                                                            Select Case CntT3K2
                                                                Case 1
                                                                    T3K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K2 = Microsoft.VisualBasic.Left(T3K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K2 = Microsoft.VisualBasic.Left(T3K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T3K2 = Microsoft.VisualBasic.Left(T3K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        CntT3K3 += 1
                                                        If CntT3K3 <= 4 Then
                                                            Select Case CntT3K3
                                                                Case 1
                                                                    T3K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K3 = Microsoft.VisualBasic.Left(T3K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K3 = Microsoft.VisualBasic.Left(T3K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T3K3 = Microsoft.VisualBasic.Left(T3K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                    End If
                                                ' For an unlisted margin, all four T Siba summaries
                                                ' get nines, and a class-"01" run touches no K
                                                ' summary or counter here.
                                                Case Else
                                                    If CntSiba <= 4 Then
                                                        Select Case CntSiba
                                                            Case 1
                                                                T0Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T1Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T2Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                T3Siba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 30) & "99999999999999,00000000000000"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 30) & "99999999999999,00000000000000"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 30) & "99999999999999,00000000000000"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T0Siba = Microsoft.VisualBasic.Left(T0Siba, 45) & "99999999999999"
                                                                T1Siba = Microsoft.VisualBasic.Left(T1Siba, 45) & "99999999999999"
                                                                T2Siba = Microsoft.VisualBasic.Left(T2Siba, 45) & "99999999999999"
                                                                T3Siba = Microsoft.VisualBasic.Left(T3Siba, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                            End Select
                                        End If

                                        ' Top and Odds for same-surface runs follow the All rule,
                                        ' slotted by CntSiba. Class "01" runs also fill
                                        ' TopK1–TopK3 here.
                                        If MyUmaAllBun3(52) = "01" Then
                                            ' KeyTopSiba is set whatever the run's class; the
                                            ' class-"01" check below only adds the Top K keys and
                                            ' slots.
                                            If KeyTopSiba = "00000000000000" Then KeyTopSiba = CntSiba.ToString("000") & myKurasus
                                            If CntSiba <= 4 Then
                                                Select Case CntSiba
                                                    Case 1
                                                        TopSiba = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        TopSiba = Microsoft.VisualBasic.Left(TopSiba, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                    Case 3
                                                        TopSiba = Microsoft.VisualBasic.Left(TopSiba, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                    Case 4
                                                        TopSiba = Microsoft.VisualBasic.Left(TopSiba, 45) & RaceCnt.ToString("000") & myKurasus
                                                End Select
                                            End If
                                            ' Class-"01" Top runs fill TopK1 to TopK3 at their own
                                            ' counters without any venue test. Top runs of other
                                            ' classes fill them in the K blocks further down.
                                            If dRow.Item("KurasuNo") = "01" Then
                                                If KeyTopK1 = "00000000000000" Then
                                                    CntK1 += 1
                                                    KeyTopK1 = CntK1.ToString("000") & myKurasus
                                                    CntK1 -= 1
                                                End If
                                                If KeyTopK2 = "00000000000000" Then
                                                    CntK2 += 1
                                                    KeyTopK2 = CntK2.ToString("000") & myKurasus
                                                    CntK2 -= 1
                                                End If
                                                If KeyTopK3 = "00000000000000" Then
                                                    CntK3 += 1
                                                    KeyTopK3 = CntK3.ToString("000") & myKurasus
                                                    CntK3 -= 1
                                                End If
                                                CntTopK1 += 1
                                                If CntTopK1 <= 4 Then
                                                    Select Case CntTopK1
                                                        Case 1
                                                            TopK1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                                CntTopK2 += 1
                                                If CntTopK2 <= 4 Then
                                                    Select Case CntTopK2
                                                        Case 1
                                                            TopK2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            TopK2 = Microsoft.VisualBasic.Left(TopK2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            TopK2 = Microsoft.VisualBasic.Left(TopK2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            TopK2 = Microsoft.VisualBasic.Left(TopK2, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                                CntTopK3 += 1
                                                If CntTopK3 <= 4 Then
                                                    Select Case CntTopK3
                                                        Case 1
                                                            TopK3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            TopK3 = Microsoft.VisualBasic.Left(TopK3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            TopK3 = Microsoft.VisualBasic.Left(TopK3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            TopK3 = Microsoft.VisualBasic.Left(TopK3, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                            End If
                                            ' A same-surface Top run writes nines only into
                                            ' OddsSiba. For a class-"01" run, OddsK1 to OddsK3 and
                                            ' their counters are left alone.
                                            If CntSiba <= 4 Then
                                                Select Case CntSiba
                                                    Case 1
                                                        OddsSiba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 15) & "99999999999999,00000000000000,00000000000000"
                                                    Case 3
                                                        OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 30) & "99999999999999,00000000000000"
                                                    Case 4
                                                        OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 45) & "99999999999999"
                                                End Select
                                            End If
                                        Else
                                            ' For a run not in Top, TopSiba gets nines, and a
                                            ' class-"01" run leaves TopK1 to TopK3 alone on this
                                            ' path.
                                            If CntSiba <= 4 Then
                                                Select Case CntSiba
                                                    Case 1
                                                        TopSiba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                    Case 2
                                                        TopSiba = Microsoft.VisualBasic.Left(TopSiba, 15) & "99999999999999,00000000000000,00000000000000"
                                                    Case 3
                                                        TopSiba = Microsoft.VisualBasic.Left(TopSiba, 30) & "99999999999999,00000000000000"
                                                    Case 4
                                                        TopSiba = Microsoft.VisualBasic.Left(TopSiba, 45) & "99999999999999"
                                                End Select
                                            End If
                                            If MyOddss2 <> 0 AndAlso MyOddss2 <= 3.9 Then
                                                ' OddsSiba uses the same odds rule as OddsAll, so a
                                                ' qualifying same-surface run enters both, each at
                                                ' its own counter's slot.
                                                If KeyOddsSiba = "00000000000000" Then KeyOddsSiba = CntSiba.ToString("000") & myKurasus
                                                If CntSiba <= 4 Then
                                                    Select Case CntSiba
                                                        Case 1
                                                            OddsSiba = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                                ' Under class "01", only qualifying odds runs fill
                                                ' OddsK1–OddsK3, each advancing its own counter.
                                                If dRow.Item("KurasuNo") = "01" Then
                                                    If KeyOddsK1 = "00000000000000" Then
                                                        CntK1 += 1
                                                        KeyOddsK1 = CntK1.ToString("000") & myKurasus
                                                        CntK1 -= 1
                                                    End If
                                                    If KeyOddsK2 = "00000000000000" Then
                                                        CntK2 += 1
                                                        KeyOddsK2 = CntK2.ToString("000") & myKurasus
                                                        CntK2 -= 1
                                                    End If
                                                    If KeyOddsK3 = "00000000000000" Then
                                                        CntK3 += 1
                                                        KeyOddsK3 = CntK3.ToString("000") & myKurasus
                                                        CntK3 -= 1
                                                    End If
                                                    CntOddsK1 += 1
                                                    If CntOddsK1 <= 4 Then
                                                        Select Case CntOddsK1
                                                            Case 1
                                                                OddsK1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            Case 3
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            Case 4
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 45) & RaceCnt.ToString("000") & myKurasus
                                                        End Select
                                                    End If
                                                    CntOddsK2 += 1
                                                    If CntOddsK2 <= 4 Then
                                                        Select Case CntOddsK2
                                                            Case 1
                                                                OddsK2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            Case 3
                                                                OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            Case 4
                                                                OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 45) & RaceCnt.ToString("000") & myKurasus
                                                        End Select
                                                    End If
                                                    CntOddsK3 += 1
                                                    If CntOddsK3 <= 4 Then
                                                        Select Case CntOddsK3
                                                            Case 1
                                                                OddsK3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            Case 3
                                                                OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            Case 4
                                                                OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 45) & RaceCnt.ToString("000") & myKurasus
                                                        End Select
                                                    End If
                                                End If
                                            Else
                                                ' Odds outside the range give nines in OddsSiba, and
                                                ' a class-"01" run then leaves the Odds K summaries
                                                ' alone.
                                                If CntSiba <= 4 Then
                                                    Select Case CntSiba
                                                        Case 1
                                                            OddsSiba = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            OddsSiba = Microsoft.VisualBasic.Left(OddsSiba, 45) & "99999999999999"
                                                    End Select
                                                End If
                                            End If
                                        End If

                                        ' A run with any other class number feeds K1 and,
                                        ' depending on venue, K2 and K3. All eight counters of a
                                        ' level advance together here, so their summaries share
                                        ' slot positions.
                                        If dRow.Item("KurasuNo") <> "01" Then
                                            ' CntK1 advances before any key in this block is
                                            ' built, so keys here are 1-based: the first
                                            ' other-class same-surface run gets "001".
                                            CntK1 += 1
                                            CntUnsK1 += 1
                                            CntTopK1 += 1
                                            CntOddsK1 += 1
                                            CntT0K1 += 1
                                            CntT1K1 += 1
                                            CntT2K1 += 1
                                            CntT3K1 += 1
                                            ' Same field-40, margin and Top/Odds rules as for All,
                                            ' slotted by the K1 counters.
                                            If MyUmaRace = "01" Then
                                                ' KeyUnsK1 may already hold a key set by a
                                                ' class-"01" run through the +1 rule; in that case
                                                ' this run does not replace it.
                                                If KeyUnsK1 = "00000000000000" Then KeyUnsK1 = CntK1.ToString("000") & myKurasus
                                                ' CntUnsK1 can already be past 4 when class-"01"
                                                ' runs have used UnsK1 slots, so an other-class run
                                                ' may find no slot left to write.
                                                If CntUnsK1 <= 4 Then
                                                    Select Case CntUnsK1
                                                        Case 1
                                                            UnsK1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                                ' A field-40 "01" run puts nines into all four T K1
                                                ' summaries at their own counters, which can differ
                                                ' from each other after class-"01" runs moved some
                                                ' of them.
                                                If CntT0K1 <= 4 Then
                                                    Select Case CntT0K1
                                                        Case 1
                                                            T0K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T0K1 = Microsoft.VisualBasic.Left(T0K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T0K1 = Microsoft.VisualBasic.Left(T0K1, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T0K1 = Microsoft.VisualBasic.Left(T0K1, 45) & "99999999999999"
                                                    End Select
                                                End If
                                                If CntT1K1 <= 4 Then
                                                    Select Case CntT1K1
                                                        Case 1
                                                            T1K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T1K1 = Microsoft.VisualBasic.Left(T1K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T1K1 = Microsoft.VisualBasic.Left(T1K1, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T1K1 = Microsoft.VisualBasic.Left(T1K1, 45) & "99999999999999"
                                                    End Select
                                                End If
                                                If CntT2K1 <= 4 Then
                                                    Select Case CntT2K1
                                                        Case 1
                                                            T2K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T2K1 = Microsoft.VisualBasic.Left(T2K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T2K1 = Microsoft.VisualBasic.Left(T2K1, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T2K1 = Microsoft.VisualBasic.Left(T2K1, 45) & "99999999999999"
                                                    End Select
                                                End If
                                                If CntT3K1 <= 4 Then
                                                    Select Case CntT3K1
                                                        Case 1
                                                            T3K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            T3K1 = Microsoft.VisualBasic.Left(T3K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            T3K1 = Microsoft.VisualBasic.Left(T3K1, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            T3K1 = Microsoft.VisualBasic.Left(T3K1, 45) & "99999999999999"
                                                    End Select
                                                End If
                                            Else
                                                ' UnsK1 gets nines at CntUnsK1 when field 40 is not
                                                ' "01".
                                                If CntUnsK1 <= 4 Then
                                                    Select Case CntUnsK1
                                                        Case 1
                                                            UnsK1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            UnsK1 = Microsoft.VisualBasic.Left(UnsK1, 45) & "99999999999999"
                                                    End Select
                                                End If
                                                ' K1 margin selection mirrors the All selection but
                                                ' slots by the T K1 counters. Each listed case
                                                ' writes the run into one summary and nines into the
                                                ' other three.
                                                Select Case MyTimeDiff
                                                    Case "+000"
                                                        ' The K1 margin keys use CntK1, not CntT0K1 to
                                                        ' CntT3K1, so each key gives the run's K1 position.
                                                        If KeyT0K1 = "00000000000000" Then KeyT0K1 = CntK1.ToString("000") & myKurasus
                                                        If CntT0K1 <= 4 Then
                                                            Select Case CntT0K1
                                                                Case 1
                                                                    T0K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        If CntT1K1 <= 4 Then
                                                            Select Case CntT1K1
                                                                Case 1
                                                                    T1K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT2K1 <= 4 Then
                                                            Select Case CntT2K1
                                                                Case 1
                                                                    T2K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT3K1 <= 4 Then
                                                            Select Case CntT3K1
                                                                Case 1
                                                                    T3K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                    ' Worked example: an earlier class-"01" "+000" run
                                                    ' moved CntT0K1 to 1. An other-class "+001" run now
                                                    ' makes CntT0K1 2 and CntT1K1 1, so T1K1 slot 1
                                                    ' takes it while T0K1 gets nines in slot 2.
                                                    Case "+001"
                                                        If KeyT1K1 = "00000000000000" Then KeyT1K1 = CntK1.ToString("000") & myKurasus
                                                        If CntT1K1 <= 4 Then
                                                            Select Case CntT1K1
                                                                Case 1
                                                                    T1K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        If CntT0K1 <= 4 Then
                                                            Select Case CntT0K1
                                                                Case 1
                                                                    T0K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT2K1 <= 4 Then
                                                            Select Case CntT2K1
                                                                Case 1
                                                                    T2K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT3K1 <= 4 Then
                                                            Select Case CntT3K1
                                                                Case 1
                                                                    T3K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                    Case "+002"
                                                        If KeyT2K1 = "00000000000000" Then KeyT2K1 = CntK1.ToString("000") & myKurasus
                                                        If CntT2K1 <= 4 Then
                                                            Select Case CntT2K1
                                                                Case 1
                                                                    T2K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        If CntT0K1 <= 4 Then
                                                            Select Case CntT0K1
                                                                Case 1
                                                                    T0K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT1K1 <= 4 Then
                                                            Select Case CntT1K1
                                                                Case 1
                                                                    T1K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT3K1 <= 4 Then
                                                            Select Case CntT3K1
                                                                Case 1
                                                                    T3K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                    Case "+003"
                                                        If KeyT3K1 = "00000000000000" Then KeyT3K1 = CntK1.ToString("000") & myKurasus
                                                        If CntT3K1 <= 4 Then
                                                            Select Case CntT3K1
                                                                Case 1
                                                                    T3K1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        If CntT0K1 <= 4 Then
                                                            Select Case CntT0K1
                                                                Case 1
                                                                    T0K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT1K1 <= 4 Then
                                                            Select Case CntT1K1
                                                                Case 1
                                                                    T1K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT2K1 <= 4 Then
                                                            Select Case CntT2K1
                                                                Case 1
                                                                    T2K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                    ' Unlisted margins put nines into all four T K1
                                                    ' summaries and set no key.
                                                    Case Else
                                                        If CntT0K1 <= 4 Then
                                                            Select Case CntT0K1
                                                                Case 1
                                                                    T0K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T0K1 = Microsoft.VisualBasic.Left(T0K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT1K1 <= 4 Then
                                                            Select Case CntT1K1
                                                                Case 1
                                                                    T1K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T1K1 = Microsoft.VisualBasic.Left(T1K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT2K1 <= 4 Then
                                                            Select Case CntT2K1
                                                                Case 1
                                                                    T2K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T2K1 = Microsoft.VisualBasic.Left(T2K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT3K1 <= 4 Then
                                                            Select Case CntT3K1
                                                                Case 1
                                                                    T3K1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T3K1 = Microsoft.VisualBasic.Left(T3K1, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                End Select
                                            End If

                                            ' K1 Top and Odds follow the All rule with the K1
                                            ' counters, and their keys come from CntK1.
                                            If MyUmaAllBun3(52) = "01" Then
                                                If KeyTopK1 = "00000000000000" Then KeyTopK1 = CntK1.ToString("000") & myKurasus
                                                If CntTopK1 <= 4 Then
                                                    Select Case CntTopK1
                                                        Case 1
                                                            TopK1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                        Case 3
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                        Case 4
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 45) & RaceCnt.ToString("000") & myKurasus
                                                    End Select
                                                End If
                                                ' A Top run gives nines in OddsK1 at CntOddsK1,
                                                ' keeping OddsK1 in step with TopK1 for runs of
                                                ' other classes.
                                                If CntOddsK1 <= 4 Then
                                                    Select Case CntOddsK1
                                                        Case 1
                                                            OddsK1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 45) & "99999999999999"
                                                    End Select
                                                End If
                                            Else
                                                If CntTopK1 <= 4 Then
                                                    Select Case CntTopK1
                                                        Case 1
                                                            TopK1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                        Case 2
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 15) & "99999999999999,00000000000000,00000000000000"
                                                        Case 3
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 30) & "99999999999999,00000000000000"
                                                        Case 4
                                                            TopK1 = Microsoft.VisualBasic.Left(TopK1, 45) & "99999999999999"
                                                    End Select
                                                End If
                                                ' Worked example: odds of 3.9 on an other-class run
                                                ' not in Top fill OddsK1 at CntOddsK1. If KeyOddsK1
                                                ' is still all zeros, it is set to the CntK1
                                                ' position.
                                                If MyOddss2 <> 0 AndAlso MyOddss2 <= 3.9 Then
                                                    If KeyOddsK1 = "00000000000000" Then KeyOddsK1 = CntK1.ToString("000") & myKurasus
                                                    If CntOddsK1 <= 4 Then
                                                        Select Case CntOddsK1
                                                            Case 1
                                                                OddsK1 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            Case 3
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            Case 4
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 45) & RaceCnt.ToString("000") & myKurasus
                                                        End Select
                                                    End If
                                                Else
                                                    If CntOddsK1 <= 4 Then
                                                        Select Case CntOddsK1
                                                            Case 1
                                                                OddsK1 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                OddsK1 = Microsoft.VisualBasic.Left(OddsK1, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                End If
                                            End If

                                            ' A non-numeric JyoCD becomes 99. That value passes
                                            ' the check below but keeps the run out of K2 and K3.
                                            Dim MyJyoCD As String = dRow.Item("JyoCD")
                                            Dim MyJyo As Integer
                                            ' Text such as "5.0" passes IsNumeric but makes
                                            ' Integer.Parse throw, so it ends the call in the
                                            ' Catch instead of becoming 99.
                                            If IsNumeric(MyJyoCD) Then
                                                MyJyo = Integer.Parse(MyJyoCD)
                                            Else
                                                MyJyo = 99
                                            End If
                                            ' Only codes 0–10, 30–61 and 99 are accepted. 0
                                            ' becomes 100 and 30–61 collapse to 30. Any other code
                                            ' stops the whole batch with a message.
                                            Select Case MyJyo
                                                ' Worked example: JyoCD "05" stays 5, and the run
                                                ' enters K1, K2 and K3. "45" becomes 30 and enters
                                                ' K1 and K2, "00" becomes 100 and enters all three,
                                                ' and "20" reaches Case Else and stops the call.
                                                Case 0
                                                    MyJyo = 100
                                                Case 1
                                                    MyJyo = 1
                                                Case 2
                                                    MyJyo = 2
                                                Case 3
                                                    MyJyo = 3
                                                Case 4
                                                    MyJyo = 4
                                                Case 5
                                                    MyJyo = 5
                                                Case 6
                                                    MyJyo = 6
                                                Case 7
                                                    MyJyo = 7
                                                Case 8
                                                    MyJyo = 8
                                                Case 9
                                                    MyJyo = 9
                                                Case 10
                                                    MyJyo = 10
                                                Case 30 To 61
                                                    MyJyo = 30
                                                Case 99
                                                    MyJyo = 99
                                                ' The venue check runs only for other-class
                                                ' same-surface counted runs, so an unlisted JyoCD on
                                                ' any other row never reaches it.
                                                Case Else
                                                    Cursor = Cursors.Default
                                                    MessageBox.Show("場エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                    Buttyu()
                                                    GC.Collect()
                                                    Exit Try
                                            End Select

                                            ' K2 takes every accepted venue except 99.
                                            If MyJyo <> 99 Then
                                                ' All eight K2 counters advance together only for
                                                ' other-class runs. Class-"01" runs moved some of
                                                ' them one at a time above, so the K2 summaries can
                                                ' still be offset from each other.
                                                CntK2 += 1
                                                CntUnsK2 += 1
                                                CntTopK2 += 1
                                                CntOddsK2 += 1
                                                CntT0K2 += 1
                                                CntT1K2 += 1
                                                CntT2K2 += 1
                                                CntT3K2 += 1
                                                ' Same rules as the K1 block, slotted by the K2
                                                ' counters, with keys from CntK2.
                                                If MyUmaRace = "01" Then
                                                    If KeyUnsK2 = "00000000000000" Then KeyUnsK2 = CntK2.ToString("000") & myKurasus
                                                    If CntUnsK2 <= 4 Then
                                                        Select Case CntUnsK2
                                                            Case 1
                                                                UnsK2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            Case 3
                                                                UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            Case 4
                                                                UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 45) & RaceCnt.ToString("000") & myKurasus
                                                        End Select
                                                    End If
                                                    If CntT0K2 <= 4 Then
                                                        Select Case CntT0K2
                                                            Case 1
                                                                T0K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T0K2 = Microsoft.VisualBasic.Left(T0K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T0K2 = Microsoft.VisualBasic.Left(T0K2, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T0K2 = Microsoft.VisualBasic.Left(T0K2, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    If CntT1K2 <= 4 Then
                                                        Select Case CntT1K2
                                                            Case 1
                                                                T1K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T1K2 = Microsoft.VisualBasic.Left(T1K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T1K2 = Microsoft.VisualBasic.Left(T1K2, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T1K2 = Microsoft.VisualBasic.Left(T1K2, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    If CntT2K2 <= 4 Then
                                                        Select Case CntT2K2
                                                            Case 1
                                                                T2K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T2K2 = Microsoft.VisualBasic.Left(T2K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T2K2 = Microsoft.VisualBasic.Left(T2K2, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T2K2 = Microsoft.VisualBasic.Left(T2K2, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    If CntT3K2 <= 4 Then
                                                        Select Case CntT3K2
                                                            Case 1
                                                                T3K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                T3K2 = Microsoft.VisualBasic.Left(T3K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                T3K2 = Microsoft.VisualBasic.Left(T3K2, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                T3K2 = Microsoft.VisualBasic.Left(T3K2, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                Else
                                                    If CntUnsK2 <= 4 Then
                                                        Select Case CntUnsK2
                                                            Case 1
                                                                UnsK2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                UnsK2 = Microsoft.VisualBasic.Left(UnsK2, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    ' In the K2 margin selection, the chosen T K2
                                                    ' summary takes the run at its own counter and the
                                                    ' other three get nines; keys come from CntK2.
                                                    Select Case MyTimeDiff
                                                        Case "+000"
                                                            If KeyT0K2 = "00000000000000" Then KeyT0K2 = CntK2.ToString("000") & myKurasus
                                                            If CntT0K2 <= 4 Then
                                                                Select Case CntT0K2
                                                                    Case 1
                                                                        T0K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                    Case 3
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                    Case 4
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                                End Select
                                                            End If
                                                            If CntT1K2 <= 4 Then
                                                                Select Case CntT1K2
                                                                    Case 1
                                                                        T1K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT2K2 <= 4 Then
                                                                Select Case CntT2K2
                                                                    Case 1
                                                                        T2K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT3K2 <= 4 Then
                                                                Select Case CntT3K2
                                                                    Case 1
                                                                        T3K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                        Case "+001"
                                                            If KeyT1K2 = "00000000000000" Then KeyT1K2 = CntK2.ToString("000") & myKurasus
                                                            If CntT1K2 <= 4 Then
                                                                Select Case CntT1K2
                                                                    Case 1
                                                                        T1K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                    Case 3
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                    Case 4
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                                End Select
                                                            End If
                                                            If CntT0K2 <= 4 Then
                                                                Select Case CntT0K2
                                                                    Case 1
                                                                        T0K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT2K2 <= 4 Then
                                                                Select Case CntT2K2
                                                                    Case 1
                                                                        T2K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT3K2 <= 4 Then
                                                                Select Case CntT3K2
                                                                    Case 1
                                                                        T3K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                        Case "+002"
                                                            If KeyT2K2 = "00000000000000" Then KeyT2K2 = CntK2.ToString("000") & myKurasus
                                                            If CntT2K2 <= 4 Then
                                                                Select Case CntT2K2
                                                                    Case 1
                                                                        T2K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                    Case 3
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                    Case 4
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                                End Select
                                                            End If
                                                            If CntT0K2 <= 4 Then
                                                                Select Case CntT0K2
                                                                    Case 1
                                                                        T0K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT1K2 <= 4 Then
                                                                Select Case CntT1K2
                                                                    Case 1
                                                                        T1K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT3K2 <= 4 Then
                                                                Select Case CntT3K2
                                                                    Case 1
                                                                        T3K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                        Case "+003"
                                                            If KeyT3K2 = "00000000000000" Then KeyT3K2 = CntK2.ToString("000") & myKurasus
                                                            If CntT3K2 <= 4 Then
                                                                Select Case CntT3K2
                                                                    Case 1
                                                                        T3K2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                    Case 3
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                    Case 4
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 45) & RaceCnt.ToString("000") & myKurasus
                                                                End Select
                                                            End If
                                                            If CntT0K2 <= 4 Then
                                                                Select Case CntT0K2
                                                                    Case 1
                                                                        T0K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT1K2 <= 4 Then
                                                                Select Case CntT1K2
                                                                    Case 1
                                                                        T1K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT2K2 <= 4 Then
                                                                Select Case CntT2K2
                                                                    Case 1
                                                                        T2K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                        Case Else
                                                            If CntT0K2 <= 4 Then
                                                                Select Case CntT0K2
                                                                    Case 1
                                                                        T0K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T0K2 = Microsoft.VisualBasic.Left(T0K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT1K2 <= 4 Then
                                                                Select Case CntT1K2
                                                                    Case 1
                                                                        T1K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T1K2 = Microsoft.VisualBasic.Left(T1K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT2K2 <= 4 Then
                                                                Select Case CntT2K2
                                                                    Case 1
                                                                        T2K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T2K2 = Microsoft.VisualBasic.Left(T2K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                            If CntT3K2 <= 4 Then
                                                                Select Case CntT3K2
                                                                    Case 1
                                                                        T3K2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        T3K2 = Microsoft.VisualBasic.Left(T3K2, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                    End Select
                                                End If

                                                ' K2 Top and Odds follow the K1 rules with the K2
                                                ' counters.
                                                If MyUmaAllBun3(52) = "01" Then
                                                    If KeyTopK2 = "00000000000000" Then KeyTopK2 = CntK2.ToString("000") & myKurasus
                                                    If CntTopK2 <= 4 Then
                                                        Select Case CntTopK2
                                                            Case 1
                                                                TopK2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                TopK2 = Microsoft.VisualBasic.Left(TopK2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                            Case 3
                                                                TopK2 = Microsoft.VisualBasic.Left(TopK2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                            Case 4
                                                                TopK2 = Microsoft.VisualBasic.Left(TopK2, 45) & RaceCnt.ToString("000") & myKurasus
                                                        End Select
                                                    End If
                                                    If CntOddsK2 <= 4 Then
                                                        Select Case CntOddsK2
                                                            Case 1
                                                                OddsK2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                Else
                                                    If CntTopK2 <= 4 Then
                                                        Select Case CntTopK2
                                                            Case 1
                                                                TopK2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                            Case 2
                                                                TopK2 = Microsoft.VisualBasic.Left(TopK2, 15) & "99999999999999,00000000000000,00000000000000"
                                                            Case 3
                                                                TopK2 = Microsoft.VisualBasic.Left(TopK2, 30) & "99999999999999,00000000000000"
                                                            Case 4
                                                                TopK2 = Microsoft.VisualBasic.Left(TopK2, 45) & "99999999999999"
                                                        End Select
                                                    End If
                                                    If MyOddss2 <> 0 AndAlso MyOddss2 <= 3.9 Then
                                                        If KeyOddsK2 = "00000000000000" Then KeyOddsK2 = CntK2.ToString("000") & myKurasus
                                                        If CntOddsK2 <= 4 Then
                                                            Select Case CntOddsK2
                                                                Case 1
                                                                    OddsK2 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                    Else
                                                        If CntOddsK2 <= 4 Then
                                                            Select Case CntOddsK2
                                                                Case 1
                                                                    OddsK2 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    OddsK2 = Microsoft.VisualBasic.Left(OddsK2, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                    End If
                                                End If

                                                ' K3 also leaves out the 30–61 range, so K3 runs are
                                                ' a subset of K2 runs, which are a subset of K1
                                                ' runs.
                                                If MyJyo <> 30 Then
                                                    ' Worked example, with no class-"01" runs in
                                                    ' between: other-class same-surface runs come at
                                                    ' venue 45 and then at venue 5. The second run has
                                                    ' CntK2 2 but CntK3 1, so it sits in slot 2 of the
                                                    ' K2 summaries and slot 1 of the K3 ones.
                                                    CntK3 += 1
                                                    CntUnsK3 += 1
                                                    CntTopK3 += 1
                                                    CntOddsK3 += 1
                                                    CntT0K3 += 1
                                                    CntT1K3 += 1
                                                    CntT2K3 += 1
                                                    CntT3K3 += 1
                                                    ' Same rules as the K1 block, slotted by the K3
                                                    ' counters, with keys from CntK3.
                                                    If MyUmaRace = "01" Then
                                                        If KeyUnsK3 = "00000000000000" Then KeyUnsK3 = CntK3.ToString("000") & myKurasus
                                                        If CntUnsK3 <= 4 Then
                                                            Select Case CntUnsK3
                                                                Case 1
                                                                    UnsK3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        If CntT0K3 <= 4 Then
                                                            Select Case CntT0K3
                                                                Case 1
                                                                    T0K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T0K3 = Microsoft.VisualBasic.Left(T0K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T0K3 = Microsoft.VisualBasic.Left(T0K3, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T0K3 = Microsoft.VisualBasic.Left(T0K3, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT1K3 <= 4 Then
                                                            Select Case CntT1K3
                                                                Case 1
                                                                    T1K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T1K3 = Microsoft.VisualBasic.Left(T1K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T1K3 = Microsoft.VisualBasic.Left(T1K3, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T1K3 = Microsoft.VisualBasic.Left(T1K3, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT2K3 <= 4 Then
                                                            Select Case CntT2K3
                                                                Case 1
                                                                    T2K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T2K3 = Microsoft.VisualBasic.Left(T2K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T2K3 = Microsoft.VisualBasic.Left(T2K3, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T2K3 = Microsoft.VisualBasic.Left(T2K3, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If CntT3K3 <= 4 Then
                                                            Select Case CntT3K3
                                                                Case 1
                                                                    T3K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    T3K3 = Microsoft.VisualBasic.Left(T3K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    T3K3 = Microsoft.VisualBasic.Left(T3K3, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    T3K3 = Microsoft.VisualBasic.Left(T3K3, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                    Else
                                                        If CntUnsK3 <= 4 Then
                                                            Select Case CntUnsK3
                                                                Case 1
                                                                    UnsK3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    UnsK3 = Microsoft.VisualBasic.Left(UnsK3, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        ' K3 margin selection follows the same pattern as K1
                                                        ' and K2, with the K3 counters.
                                                        Select Case MyTimeDiff
                                                            Case "+000"
                                                                If KeyT0K3 = "00000000000000" Then KeyT0K3 = CntK3.ToString("000") & myKurasus
                                                                If CntT0K3 <= 4 Then
                                                                    Select Case CntT0K3
                                                                        Case 1
                                                                            T0K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                        Case 3
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                        Case 4
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                                    End Select
                                                                End If
                                                                If CntT1K3 <= 4 Then
                                                                    Select Case CntT1K3
                                                                        Case 1
                                                                            T1K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT2K3 <= 4 Then
                                                                    Select Case CntT2K3
                                                                        Case 1
                                                                            T2K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT3K3 <= 4 Then
                                                                    Select Case CntT3K3
                                                                        Case 1
                                                                            T3K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                            Case "+001"
                                                                If KeyT1K3 = "00000000000000" Then KeyT1K3 = CntK3.ToString("000") & myKurasus
                                                                If CntT1K3 <= 4 Then
                                                                    Select Case CntT1K3
                                                                        Case 1
                                                                            T1K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                        Case 3
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                        Case 4
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                                    End Select
                                                                End If
                                                                If CntT0K3 <= 4 Then
                                                                    Select Case CntT0K3
                                                                        Case 1
                                                                            T0K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT2K3 <= 4 Then
                                                                    Select Case CntT2K3
                                                                        Case 1
                                                                            T2K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT3K3 <= 4 Then
                                                                    Select Case CntT3K3
                                                                        Case 1
                                                                            T3K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                            Case "+002"
                                                                If KeyT2K3 = "00000000000000" Then KeyT2K3 = CntK3.ToString("000") & myKurasus
                                                                If CntT2K3 <= 4 Then
                                                                    Select Case CntT2K3
                                                                        Case 1
                                                                            T2K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                        Case 3
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                        Case 4
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                                    End Select
                                                                End If
                                                                If CntT0K3 <= 4 Then
                                                                    Select Case CntT0K3
                                                                        Case 1
                                                                            T0K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT1K3 <= 4 Then
                                                                    Select Case CntT1K3
                                                                        Case 1
                                                                            T1K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT3K3 <= 4 Then
                                                                    Select Case CntT3K3
                                                                        Case 1
                                                                            T3K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                            Case "+003"
                                                                If KeyT3K3 = "00000000000000" Then KeyT3K3 = CntK3.ToString("000") & myKurasus
                                                                If CntT3K3 <= 4 Then
                                                                    Select Case CntT3K3
                                                                        Case 1
                                                                            T3K3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                        Case 3
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                        Case 4
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 45) & RaceCnt.ToString("000") & myKurasus
                                                                    End Select
                                                                End If
                                                                If CntT0K3 <= 4 Then
                                                                    Select Case CntT0K3
                                                                        Case 1
                                                                            T0K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT1K3 <= 4 Then
                                                                    Select Case CntT1K3
                                                                        Case 1
                                                                            T1K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT2K3 <= 4 Then
                                                                    Select Case CntT2K3
                                                                        Case 1
                                                                            T2K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                            Case Else
                                                                If CntT0K3 <= 4 Then
                                                                    Select Case CntT0K3
                                                                        Case 1
                                                                            T0K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T0K3 = Microsoft.VisualBasic.Left(T0K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT1K3 <= 4 Then
                                                                    Select Case CntT1K3
                                                                        Case 1
                                                                            T1K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T1K3 = Microsoft.VisualBasic.Left(T1K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT2K3 <= 4 Then
                                                                    Select Case CntT2K3
                                                                        Case 1
                                                                            T2K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T2K3 = Microsoft.VisualBasic.Left(T2K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                                If CntT3K3 <= 4 Then
                                                                    Select Case CntT3K3
                                                                        Case 1
                                                                            T3K3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                        Case 2
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                        Case 3
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 30) & "99999999999999,00000000000000"
                                                                        Case 4
                                                                            T3K3 = Microsoft.VisualBasic.Left(T3K3, 45) & "99999999999999"
                                                                    End Select
                                                                End If
                                                        End Select
                                                    End If

                                                    ' K3 Top and Odds use the same rules as K1 with the
                                                    ' K3 counters, and their keys come from CntK3.
                                                    If MyUmaAllBun3(52) = "01" Then
                                                        If KeyTopK3 = "00000000000000" Then KeyTopK3 = CntK3.ToString("000") & myKurasus
                                                        If CntTopK3 <= 4 Then
                                                            Select Case CntTopK3
                                                                Case 1
                                                                    TopK3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    TopK3 = Microsoft.VisualBasic.Left(TopK3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                Case 3
                                                                    TopK3 = Microsoft.VisualBasic.Left(TopK3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                Case 4
                                                                    TopK3 = Microsoft.VisualBasic.Left(TopK3, 45) & RaceCnt.ToString("000") & myKurasus
                                                            End Select
                                                        End If
                                                        If CntOddsK3 <= 4 Then
                                                            Select Case CntOddsK3
                                                                Case 1
                                                                    OddsK3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                    Else
                                                        If CntTopK3 <= 4 Then
                                                            Select Case CntTopK3
                                                                Case 1
                                                                    TopK3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                Case 2
                                                                    TopK3 = Microsoft.VisualBasic.Left(TopK3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                Case 3
                                                                    TopK3 = Microsoft.VisualBasic.Left(TopK3, 30) & "99999999999999,00000000000000"
                                                                Case 4
                                                                    TopK3 = Microsoft.VisualBasic.Left(TopK3, 45) & "99999999999999"
                                                            End Select
                                                        End If
                                                        If MyOddss2 <> 0 AndAlso MyOddss2 <= 3.9 Then
                                                            If KeyOddsK3 = "00000000000000" Then KeyOddsK3 = CntK3.ToString("000") & myKurasus
                                                            If CntOddsK3 <= 4 Then
                                                                Select Case CntOddsK3
                                                                    Case 1
                                                                        OddsK3 = RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 15) & RaceCnt.ToString("000") & myKurasus & ",00000000000000,00000000000000"
                                                                    Case 3
                                                                        OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 30) & RaceCnt.ToString("000") & myKurasus & ",00000000000000"
                                                                    Case 4
                                                                        OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 45) & RaceCnt.ToString("000") & myKurasus
                                                                End Select
                                                            End If
                                                        Else
                                                            If CntOddsK3 <= 4 Then
                                                                Select Case CntOddsK3
                                                                    Case 1
                                                                        OddsK3 = "99999999999999,00000000000000,00000000000000,00000000000000"
                                                                    Case 2
                                                                        OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 15) & "99999999999999,00000000000000,00000000000000"
                                                                    Case 3
                                                                        OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 30) & "99999999999999,00000000000000"
                                                                    Case 4
                                                                        OddsK3 = Microsoft.VisualBasic.Left(OddsK3, 45) & "99999999999999"
                                                                End Select
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' myKurasus is cleared at the end of the field-38 block; rows
                                    ' excluded by field 38 never build one.
                                    myKurasus = ""
                                    myKurasus = Nothing
                                End If
                                ' MyTimeDiff is cleared for every earlier run, including excluded
                                ' ones, because it was read before the field-38 test.
                                MyTimeDiff = ""
                                MyTimeDiff = Nothing
                            End If
                            ' This is rebuilt after every row, but only the value after the last
                            ' row is used. With 14-character keys it is 39 keys and 38 commas, 584
                            ' characters.
                            MyKeys = KeyUnsAll & "," & KeyUnsSiba & "," & KeyUnsK1 & "," & KeyUnsK2 & "," & KeyUnsK3 & "," & KeyT0All & "," & KeyT0Siba & "," & KeyT0K1 & "," & KeyT0K2 & "," & KeyT0K3 & "," & KeyT1All & "," & KeyT1Siba & "," & KeyT1K1 & "," & KeyT1K2 & "," & KeyT1K3 & "," & KeyT2All & "," & KeyT2Siba & "," & KeyT2K1 & "," & KeyT2K2 & "," & KeyT2K3 & "," & KeyT3All & "," & KeyT3Siba & "," & KeyT3K1 & "," & KeyT3K2 & "," & KeyT3K3 & "," & KeyTopAll & "," & KeyTopSiba & "," & KeyTopK1 & "," & KeyTopK2 & "," & KeyTopK3 & "," & KeyOddsAll & "," & KeyOddsSiba & "," & KeyOddsK1 & "," & KeyOddsK2 & "," & KeyOddsK3 & "," & KeyKu1 & "," & KeyKu2 & "," & KeySyo1 & "," & KeySyo2
                            ' 35 summaries of 59 characters joined by 34 commas, 2099 characters.
                            ' The group order matches MyKeys, which adds four keys at the end.
                            MyKurasuAll = UnsAll & "," & UnsSiba & "," & UnsK1 & "," & UnsK2 & "," & UnsK3 & "," & T0All & "," & T0Siba & "," & T0K1 & "," & T0K2 & "," & T0K3 & "," & T1All & "," & T1Siba & "," & T1K1 & "," & T1K2 & "," & T1K3 & "," & T2All & "," & T2Siba & "," & T2K1 & "," & T2K2 & "," & T2K3 & "," & T3All & "," & T3Siba & "," & T3K1 & "," & T3K2 & "," & T3K3 & "," & TopAll & "," & TopSiba & "," & TopK1 & "," & TopK2 & "," & TopK3 & "," & OddsAll & "," & OddsSiba & "," & OddsK1 & "," & OddsK2 & "," & OddsK3
                            ' For a TimeSpan text such as "00:03:27.1234567" this shows "03:27",
                            ' dropping the hours part.
                            Label1.Text = "処理中" & Mid(swt.Elapsed.ToString(), 4, 5) & "経過"
                            ' Lets the form repaint the label during the long loop.
                            Application.DoEvents()
                            ' Per-row strings and arrays are dropped before the next row, and each
                            ' is declared with a new value at the top of the next pass.
                            Ssb2 = Nothing
                            MyUmaAll5 = ""
                            MyUmaAll5 = Nothing
                            ReDim MyUmaAll5Bun(0)
                            MyUmaAll5Bun = Nothing
                            MyUmaAll = ""
                            MyUmaAll = Nothing
                            MyUmaAll2 = ""
                            MyUmaAll2 = Nothing
                            MyUmaAll3 = ""
                            MyUmaAll3 = Nothing
                            ReDim MyUmaAllBun3(0)
                            MyUmaAllBun3 = Nothing
                        Next

                        ' The summaries are cleared only after the first loop has ended.
                        ' MyKurasuAll already holds their joined text, so clearing them does not
                        ' change what the second loop writes.
                        UnsAll = ""
                        UnsSiba = ""
                        UnsK1 = ""
                        UnsK2 = ""
                        UnsK3 = ""
                        UnsAll = Nothing
                        UnsSiba = Nothing
                        UnsK1 = Nothing
                        UnsK2 = Nothing
                        UnsK3 = Nothing
                        T0All = ""
                        T0Siba = ""
                        T0K1 = ""
                        T0K2 = ""
                        T0K3 = ""
                        T0All = Nothing
                        T0Siba = Nothing
                        T0K1 = Nothing
                        T0K2 = Nothing
                        T0K3 = Nothing
                        T1All = ""
                        T1Siba = ""
                        T1K1 = ""
                        T1K2 = ""
                        T1K3 = ""
                        T1All = Nothing
                        T1Siba = Nothing
                        T1K1 = Nothing
                        T1K2 = Nothing
                        T1K3 = Nothing
                        T2All = ""
                        T2Siba = ""
                        T2K1 = ""
                        T2K2 = ""
                        T2K3 = ""
                        T2All = Nothing
                        T2Siba = Nothing
                        T2K1 = Nothing
                        T2K2 = Nothing
                        T2K3 = Nothing
                        T3All = ""
                        T3Siba = ""
                        T3K1 = ""
                        T3K2 = ""
                        T3K3 = ""
                        T3All = Nothing
                        T3Siba = Nothing
                        T3K1 = Nothing
                        T3K2 = Nothing
                        T3K3 = Nothing
                        TopAll = ""
                        TopSiba = ""
                        TopK1 = ""
                        TopK2 = ""
                        TopK3 = ""
                        TopAll = Nothing
                        TopSiba = Nothing
                        TopK1 = Nothing
                        TopK2 = Nothing
                        TopK3 = Nothing
                        OddsAll = ""
                        OddsSiba = ""
                        OddsK1 = ""
                        OddsK2 = ""
                        OddsK3 = ""
                        OddsAll = Nothing
                        OddsSiba = Nothing
                        OddsK1 = Nothing
                        OddsK2 = Nothing
                        OddsK3 = Nothing
                        ' The counters are zeroed here before the next entry. Any jump to the next
                        ' entry that skips this block would carry counts over.
                        CntAll = 0
                        CntSiba = 0
                        CntK1 = 0
                        CntK2 = 0
                        CntK3 = 0
                        CntUnsK1 = 0
                        CntUnsK2 = 0
                        CntUnsK3 = 0
                        CntTopK1 = 0
                        CntTopK2 = 0
                        CntTopK3 = 0
                        CntOddsK1 = 0
                        CntOddsK2 = 0
                        CntOddsK3 = 0
                        CntT0K1 = 0
                        CntT1K1 = 0
                        CntT2K1 = 0
                        CntT3K1 = 0
                        CntT0K2 = 0
                        CntT1K2 = 0
                        CntT2K2 = 0
                        CntT3K2 = 0
                        CntT0K3 = 0
                        CntT1K3 = 0
                        CntT2K3 = 0
                        CntT3K3 = 0
                        ' The keys are dropped the same way. MyKeys keeps their joined values for
                        ' the second loop, and the next entry declares fresh all-zero keys.
                        KeyUnsAll = ""
                        KeyUnsSiba = ""
                        KeyUnsK1 = ""
                        KeyUnsK2 = ""
                        KeyUnsK3 = ""
                        KeyUnsAll = Nothing
                        KeyUnsSiba = Nothing
                        KeyUnsK1 = Nothing
                        KeyUnsK2 = Nothing
                        KeyUnsK3 = Nothing
                        KeyT0All = ""
                        KeyT0Siba = ""
                        KeyT0K1 = ""
                        KeyT0K2 = ""
                        KeyT0K3 = ""
                        KeyT0All = Nothing
                        KeyT0Siba = Nothing
                        KeyT0K1 = Nothing
                        KeyT0K2 = Nothing
                        KeyT0K3 = Nothing
                        KeyT1All = ""
                        KeyT1Siba = ""
                        KeyT1K1 = ""
                        KeyT1K2 = ""
                        KeyT1K3 = ""
                        KeyT1All = Nothing
                        KeyT1Siba = Nothing
                        KeyT1K1 = Nothing
                        KeyT1K2 = Nothing
                        KeyT1K3 = Nothing
                        KeyT2All = ""
                        KeyT2Siba = ""
                        KeyT2K1 = ""
                        KeyT2K2 = ""
                        KeyT2K3 = ""
                        KeyT2All = Nothing
                        KeyT2Siba = Nothing
                        KeyT2K1 = Nothing
                        KeyT2K2 = Nothing
                        KeyT2K3 = Nothing
                        KeyT3All = ""
                        KeyT3Siba = ""
                        KeyT3K1 = ""
                        KeyT3K2 = ""
                        KeyT3K3 = ""
                        KeyT3All = Nothing
                        KeyT3Siba = Nothing
                        KeyT3K1 = Nothing
                        KeyT3K2 = Nothing
                        KeyT3K3 = Nothing
                        KeyTopAll = ""
                        KeyTopSiba = ""
                        KeyTopK1 = ""
                        KeyTopK2 = ""
                        KeyTopK3 = ""
                        KeyTopAll = Nothing
                        KeyTopSiba = Nothing
                        KeyTopK1 = Nothing
                        KeyTopK2 = Nothing
                        KeyTopK3 = Nothing
                        KeyOddsAll = ""
                        KeyOddsSiba = ""
                        KeyOddsK1 = ""
                        KeyOddsK2 = ""
                        KeyOddsK3 = ""
                        KeyOddsAll = Nothing
                        KeyOddsSiba = Nothing
                        KeyOddsK1 = Nothing
                        KeyOddsK2 = Nothing
                        KeyOddsK3 = Nothing
                        KeySyo1 = ""
                        KeySyo2 = ""
                        KeySyo1 = Nothing
                        KeySyo2 = Nothing
                        KeyKu1 = ""
                        KeyKu2 = ""
                        KeyKu1 = Nothing
                        KeyKu2 = Nothing
                        ' RaceCnt restarts at 0 so the second loop can recount. This matters when
                        ' no later-dated row comes first, or when a same-day row comes between
                        ' such rows and the earlier runs. In those cases the earlier runs get 1, 2
                        ' and so on in the same order as in the first loop, so rrNo matches the
                        ' numbers in the slots.
                        RaceCnt = 0

                        ' The rows are read a second time because the summaries are complete only
                        ' after the first pass, and every row of the entry gets the same MyKeys
                        ' and MyKurasuAll.
                        For Each dRow2 As DataRow In OraDt2.Rows
                            ' The dates are rebuilt from the same rows as in the first loop, so
                            ' each row falls on the same side of the entry date as it did there.
                            Dim Ssb4 As DateTime = New DateTime(CInt(dRow2.Item("Year")), CInt(Microsoft.VisualBasic.Left(dRow2.Item("MonthDay"), 2)), CInt(Microsoft.VisualBasic.Right(dRow2.Item("MonthDay"), 2)), 0, 0, 0)
                            Dim MyDays As String = "0000"
                            ' Earlier runs count on from the value left by the previous row.
                            ' Later-dated rows get 999 and the same-day row gets 0.
                            If MyUmaDate > Ssb4 Then
                                ' RaceCnt advances only for earlier runs, the same rows that
                                ' advanced it in the first loop.
                                RaceCnt += 1
                                Dim Ssb5 As TimeSpan
                                Ssb5 = New TimeSpan
                                ' Subtracting two DateTime values gives a TimeSpan. With both at
                                ' midnight, its Days is the exact number of days between them.
                                Ssb5 = MyUmaDate - Ssb4
                                ' This is the number of days from the run to the entry, as four
                                ' digits. Entry 2020-03-01 and run 2020-02-01 give 29, stored as
                                ' "0029". Same-day and later rows keep "0000".
                                MyDays = Ssb5.Days.ToString("0000")
                                Ssb5 = New TimeSpan
                            ElseIf MyUmaDate < Ssb4 Then
                                ' 999 marks a later-dated row and is written into rrNo as "999".
                                RaceCnt = 999
                            ElseIf MyUmaDate = Ssb4 Then
                                ' The same-day row gets rrNo "000".
                                RaceCnt = 0
                            End If
                            ' ToString("000") pads to three digits, so 7 gives "007", the same
                            ' format the slots use for RaceCnt.
                            Dim MyRNo As String = RaceCnt.ToString("000")
                            ' The insert uses the raw column values, not the quote-doubled copies
                            ' made in the first loop.
                            Dim MyPRace2 As String = dRow2.Item("pRACE")
                            Dim MyPUmaRace As String = dRow2.Item("pUMA_RACE")
                            Dim MyUmaRace2 As String = dRow2.Item("UMA_RACE")
                            Dim MyRace2 As String = dRow2.Item("RACE")
                            ' Only pUMA_RACE is split, for field 12 in nenBamei; the other texts
                            ' go into the insert whole.
                            Dim MyPUmaRaceBun() As String = MyPUmaRace.Split(","c)
                            ' This is the entry's year followed by field 12 of pUMA_RACE without
                            ' trailing spaces. The field needs at least 13 comma-separated parts.
                            Dim MyNenBamei As String = OraRoww.Item("pYear") + MyPUmaRaceBun(12).TrimEnd()
                            ' The summaries are appended straight after the existing interval text
                            ' with no separator added. Only the in-memory row changes, so only the
                            ' inserted copy carries them.
                            dRow2.Item("interval") = dRow2.Item("interval") & MyKeys & "," & MyKurasuAll
                            ' On a duplicate primary key the row is skipped, not updated, so a
                            ' rerun keeps the summaries written first. The key pairs the entry
                            ' race with the past run; pUmaban and pKettoNum are not part of it.
                            Cm.CommandText = "INSERT INTO pUMA_RACEur2 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, UMA_RACE, RACE, nenBamei) " &
                                "VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @UMA_RACE, @RACE, @nenBamei) " &
                                "On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum) do nothing"
                            ' Cm is reused for every insert, so the previous row's parameters must
                            ' be cleared first.
                            Cm.Parameters.Clear()
                            ' The parameter names match the VALUES list one to one. A column added
                            ' to the table must be added to the column list, the VALUES list and
                            ' this block together.
                            Cm.Parameters.AddWithValue("@pYear", dRow2.Item("pYear"))
                            Cm.Parameters.AddWithValue("@pMonthDay", dRow2.Item("pMonthDay"))
                            Cm.Parameters.AddWithValue("@pJyoCD", dRow2.Item("pJyoCD"))
                            Cm.Parameters.AddWithValue("@pKaiji", dRow2.Item("pKaiji"))
                            Cm.Parameters.AddWithValue("@pNichiji", dRow2.Item("pNichiji"))
                            Cm.Parameters.AddWithValue("@pRaceNum", dRow2.Item("pRaceNum"))
                            Cm.Parameters.AddWithValue("@pUmaban", dRow2.Item("pUmaban"))
                            Cm.Parameters.AddWithValue("@pKettoNum", dRow2.Item("pKettoNum"))
                            Cm.Parameters.AddWithValue("@pUMA_RACE", MyPUmaRace)
                            Cm.Parameters.AddWithValue("@pRACE", MyPRace2)
                            Cm.Parameters.AddWithValue("@Year", dRow2.Item("Year"))
                            Cm.Parameters.AddWithValue("@MonthDay", dRow2.Item("MonthDay"))
                            Cm.Parameters.AddWithValue("@JyoCD", dRow2.Item("JyoCD"))
                            Cm.Parameters.AddWithValue("@Kaiji", dRow2.Item("Kaiji"))
                            Cm.Parameters.AddWithValue("@Nichiji", dRow2.Item("Nichiji"))
                            Cm.Parameters.AddWithValue("@RaceNum", dRow2.Item("RaceNum"))
                            Cm.Parameters.AddWithValue("@Umaban", dRow2.Item("Umaban"))
                            Cm.Parameters.AddWithValue("@KettoNum", dRow2.Item("KettoNum"))
                            Cm.Parameters.AddWithValue("@rNo", dRow2.Item("rNo"))
                            ' rrNo holds the position recomputed here, while rNo is copied from
                            ' the source row.
                            Cm.Parameters.AddWithValue("@rrNo", MyRNo)
                            Cm.Parameters.AddWithValue("@itu", dRow2.Item("itu"))
                            ' days is the four-digit text built above, such as "0029", stored in a
                            ' text column.
                            Cm.Parameters.AddWithValue("@days", MyDays)
                            ' interval is read back after the append above, so the inserted value
                            ' carries the keys and summaries.
                            Cm.Parameters.AddWithValue("@interval", dRow2.Item("interval"))
                            Cm.Parameters.AddWithValue("@Kurasu", dRow2.Item("Kurasu"))
                            Cm.Parameters.AddWithValue("@KurasuNo", dRow2.Item("KurasuNo"))
                            Cm.Parameters.AddWithValue("@UMA_RACE", MyUmaRace2)
                            Cm.Parameters.AddWithValue("@RACE", MyRace2)
                            Cm.Parameters.AddWithValue("@nenBamei", MyNenBamei)
                            ' With ON CONFLICT DO NOTHING, a duplicate key raises no error: the
                            ' statement completes and the stored row keeps its first values. Other
                            ' failures, such as an existing table whose columns differ from this
                            ' list, throw and end in the Catch.
                            Cm.ExecuteNonQuery()
                            ' The elapsed-time label is refreshed after each insert as well as
                            ' after each row of the first loop.
                            Label1.Text = "処理中" & Mid(swt.Elapsed.ToString(), 4, 5) & "経過"
                            ' DoEvents processes every queued window message, not only the
                            ' repaint. Other event handlers of the form can therefore run between
                            ' inserts while the transaction is still open.
                            Application.DoEvents()
                            MyRNo = ""
                            MyRNo = Nothing
                            MyDays = ""
                            MyDays = Nothing
                            Ssb4 = Nothing
                            MyRace2 = ""
                            MyRace2 = Nothing
                            MyPRace2 = ""
                            MyPRace2 = Nothing
                            MyPUmaRace = ""
                            MyPUmaRace = Nothing
                            MyUmaRace2 = ""
                            MyUmaRace2 = Nothing
                            ReDim MyPUmaRaceBun(0)
                            MyPUmaRaceBun = Nothing
                            MyNenBamei = ""
                            MyNenBamei = Nothing
                        Next
                        ' MyKeys and MyKurasuAll are released after the entry's last insert, and
                        ' the next entry declares them again as empty strings.
                        MyKeys = ""
                        MyKeys = Nothing
                        MyKurasuAll = ""
                        MyKurasuAll = Nothing
                        MyUmaDate = Nothing
                        ' RaceCnt is zeroed again before the tables are released; the next entry
                        ' declares it afresh at 0 in any case.
                        RaceCnt = 0
                        ' Releases this entry's past-run table before the next entry loads its
                        ' own.
                        OraDt2.Clear()
                        OraDt2.Dispose()
                        OraDt2 = Nothing
                        OraDs2.Clear()
                        OraDs2.Dispose()
                        OraDs2 = Nothing
                    Next
                    ' Commit must come before Close, because closing with the transaction still
                    ' open would discard the whole batch.
                    Tx.Commit()
                    ' Close comes after Commit, so the inserts are already committed. The End
                    ' Using blocks then dispose the closed connection and the command.
                    Con.Close()
                    ' Tx is disposed after the commit, so disposal has nothing left to roll back.
                    Tx.Dispose()
                    Tx = Nothing
                End Using
            End Using
        Catch ex As Exception
            ' Any exception, including the parse and index failures above, ends here with only its
            ' message kept in Emes. By then the Using blocks have closed the connection and the
            ' uncommitted inserts are gone.
            Emes = ex.Message
        End Try
    End Sub

End Class
