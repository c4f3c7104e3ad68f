Imports AxJVDTLabLib
Imports System.Data.Odbc
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SQLite
Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each row of pUMA_RACE (one entered horse in one race), this reads the horse's rows from
    ''' pUMA_RACEur and scans those dated before the race. From them it builds a list of
    ''' first-occurrence indexes and a list of four-slot histories. It then inserts every row, with
    ''' both lists appended to interval, into pUMA_RACEur2. All writes share one transaction,
    ''' committed once at the end.
    ''' </summary>
    Private Sub Testnow5()

        ' These counters are declared outside the horse loop and keep their values between horses
        ' until they are zeroed after the insert loop. Any counter added here must also be reset
        ' there. allCount counts earlier races whose abnormality code is not 1, 2 or 3. trackCount
        ' counts those on the same surface label. clsCount, jyoCount and cenCount count nested
        ' subsets of those.
        Dim allCount, trackCount, clsCount, jyoCount, cenCount As Integer
        ' The ...No counters choose the slot (1 to 4) of the matching Cls, Jyo or Cen string. A
        ' value above 4 means the string is full and left as it is.
        Dim winClsNo, winJyoNo, winCenNo As Integer
        ' The d0 to d3 counters give each margin series its own slot number in the Cls, Jyo and
        ' Cen groups. A non-01 race steps all seven counters of its group together. A class 01
        ' race steps only the counter of the series whose event happened. So d0ClsNo and d1ClsNo
        ' can differ for the same horse, and each points at the slot its own string fills next.
        Dim d0ClsNo, d0JyoNo, d0CenNo As Integer
        ' Worked example of the drift: the newest same-surface race is class 01 with +001, and the
        ' next one back is class 01 with +000. Then d1ClsNo and d0ClsNo both end at 1, so each
        ' race lands in slot 1 of its own series, although they are different races with different
        ' aaa values.
        Dim d1ClsNo, d1JyoNo, d1CenNo As Integer
        ' For the +002 series, a non-01 race that won still takes a slot, filled with 999. The
        ' non-01 block steps every counter of the group before it looks at the finishing place.
        Dim d2ClsNo, d2JyoNo, d2CenNo As Integer
        ' The four codes +000, +001, +002 and +003 are matched as exact text. A code written
        ' without the plus sign, or padded differently, falls into the Else branches and gives 999
        ' in every margin series of that group.
        Dim d3ClsNo, d3JyoNo, d3CenNo As Integer
        ' favClsNo, favJyoNo and favCenNo step on a class 01 race only when field 52 is 01. For a
        ' non-01 race they step with the rest of their group, whatever field 52 holds.
        Dim favClsNo, favJyoNo, favCenNo As Integer
        ' oddsClsNo and its two siblings step on a class 01 race only when the horse was not
        ' favourite and its odds were above zero and at most 3.9. For a non-01 race they step with
        ' the rest of their group.
        Dim oddsClsNo, oddsJyoNo, oddsCenNo As Integer

        Try

            ' The path is relative, so PiData.db is looked up against the process's current
            ' directory at the moment of the call. pUMA_RACE and pUMA_RACEur are only read here
            ' and must already exist in that file. Only pUMA_RACEur2 is created below. The Using
            ' block closes the connection on every way out, Exit Sub included.
            Using scn As New SQLiteConnection("Data Source=PiData.db") '事前にDB作っとく必要あり
                scn.Open()
                Dim trans As SQLiteTransaction

                Using cmd As SQLiteCommand = scn.CreateCommand()

                    ' The primary key covers the past race's key plus the current race's key but
                    ' not pUmaban, so a horse has one row per past race per entered race. IF NOT
                    ' EXISTS leaves an existing table's columns and key unchanged, so a schema
                    ' change here only takes effect after the old table is dropped.
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACEur2 (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, rrNo text, itu text, days text, interval text, Kurasu text, KurasuNo text, UMA_RACE text, RACE text, nenBamei text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    ' Because this runs first on every call, a new database gets the output table
                    ' before any row is read. When the table already exists, the statement leaves
                    ' it alone whatever columns it has. The insert below then fails if a named
                    ' column is missing, and that ends in the Catch.
                    cmd.ExecuteNonQuery()

                    ' aa receives the entered-horse table under the name PO, and bb is pointed at
                    ' that table after the Fill.
                    Dim aa As New DataSet
                    ' bb ends up referring to the table inside aa, so the rows walked by the outer
                    ' loop are the rows Fill loaded.
                    Dim bb As New DataTable

                    ' Every entered-horse row is loaded into memory before the transaction starts.
                    ' This ORDER BY fixes the order in which horses are processed and inserted.
                    Dim cc As SQLiteDataAdapter = New SQLiteDataAdapter("SELECT * FROM pUMA_RACE ORDER BY pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban", scn)

                    ' Fill uses the connection that is already open and leaves it open afterwards.
                    ' Every column of every pUMA_RACE row is held in memory for the whole run,
                    ' because the outer loop walks bb to the end.
                    cc.Fill(aa, "PO")
                    ' Tables("PO") returns the table Fill just created under that name. bb and
                    ' aa.Tables("PO") are the same object from here on.
                    bb = aa.Tables("PO")

                    ' Disposing the adapter leaves the filled table intact, so bb stays usable for
                    ' the outer loop.
                    cc.Dispose()

                    ' synchronous is a per-connection SQLite setting and is not stored in the
                    ' file, so it applies only to this connection for this run. NORMAL syncs to
                    ' disk less often than FULL.
                    cmd.CommandText = ("pragma synchronous=Normal")
                    cmd.ExecuteNonQuery()

                    ' The journal mode is set before BeginTransaction because SQLite cannot switch
                    ' into WAL inside an open transaction. WAL mode is stored in the database file
                    ' and stays after this run.
                    cmd.CommandText = "PRAGMA journal_mode=WAL"
                    cmd.ExecuteNonQuery()

                    ' One transaction covers every insert of the run, and nothing is written until
                    ' the Commit at the end. Any Exit Sub or exception before that leaves the
                    ' Using blocks with the transaction uncommitted, and closing the connection
                    ' discards its inserts.
                    trans = scn.BeginTransaction

                    ' NowTrackPre holds the surface label of the current entered race. Each past
                    ' race's label is compared with it to decide whether that race enters the Trk,
                    ' Cls, Jyo and Cen groups.
                    Dim NowTrackPre As String = "" '馬番を飛ばした時のため

                    ' Each row1 is one entered horse in one race, taken in the order set by the
                    ' ORDER BY above. One horse's whole cycle finishes before the next horse
                    ' starts: read its past rows, count them, then insert them. The counters
                    ' declared above the Try depend on that order.
                    For Each row1 As DataRow In bb.Rows

                        ' aa2 and bb2 are created for each horse and cleared and disposed at the
                        ' end of its pass, so no past row of one horse is seen by the next.
                        Dim aa2 As New DataSet
                        ' bb2 is replaced by the filled table right after the Fill below.
                        Dim bb2 As New DataTable

                        ' Rows match on the race key and pKettoNum, not on pUmaban. Sorting only
                        ' by Year and MonthDay descending puts the newest past race first, so aaa
                        ' 1 is the latest earlier race. Rows on the same day have no defined order
                        ' between them.
                        Dim cc2 As SQLiteDataAdapter = New SQLiteDataAdapter("SELECT * FROM pUMA_RACEur WHERE pYear = @pYear And pMonthDay = @pMonthDay And pJyoCD = @pJyoCD And pKaiji = @pKaiji And  pNichiji = @pNichiji And pRaceNum = @pRaceNum And pKettoNum = @pKettoNum ORDER BY Year desc, MonthDay desc", scn)
                        ' All seven values are bound as text through ToString. A DBNull column
                        ' becomes the empty string, which matches only rows that hold an empty
                        ' string, never rows that hold NULL.
                        cc2.SelectCommand.Parameters.AddWithValue("@pYear", row1("pYear").ToString())
                        cc2.SelectCommand.Parameters.AddWithValue("@pMonthDay", row1("pMonthDay").ToString())
                        cc2.SelectCommand.Parameters.AddWithValue("@pJyoCD", row1("pJyoCD").ToString())
                        cc2.SelectCommand.Parameters.AddWithValue("@pKaiji", row1("pKaiji").ToString())
                        cc2.SelectCommand.Parameters.AddWithValue("@pNichiji", row1("pNichiji").ToString())
                        cc2.SelectCommand.Parameters.AddWithValue("@pRaceNum", row1("pRaceNum").ToString())
                        ' pKettoNum narrows the result to this horse's own history under the
                        ' current race key. Two entries in the same race with different pKettoNum
                        ' values each get their own set of past rows.
                        cc2.SelectCommand.Parameters.AddWithValue("@pKettoNum", row1("pKettoNum").ToString())

                        ' Both loops below walk bb2 in this same order, which is what lets the
                        ' insert loop reproduce the first loop's numbering.
                        cc2.Fill(aa2, "PO2")
                        ' bb2 now holds this horse's past rows, newest first. If the query found
                        ' none, bb2 is empty, both loops below do nothing, and no row is inserted
                        ' for this horse. The surface check above this point still runs for it.
                        bb2 = aa2.Tables("PO2")

                        ' As with cc, the filled table outlives the adapter, so bb2 stays usable.
                        cc2.Dispose()

                        ' pMonthDay is read as MMDD: the first two characters are the month, the
                        ' last two the day. A value that is not numeric or not a real date throws
                        ' and ends the run in the Catch, with nothing committed.
                        Dim dt As New DateTime(CInt(row1("pYear")), CInt(Strings.Left(CStr(row1("pMonthDay")), 2)), CInt(Strings.Right(CStr(row1("pMonthDay")), 2)), 0, 0, 0)
                        ' aaa is the 1-based position of a past race among this horse's earlier
                        ' races, newest first. It is the value written into the slots.
                        Dim aaa As Integer = 0

                        ' NowTrackPre is declared outside the horse loop and cleared here, so
                        ' each horse is compared with the surface of its own race.
                        NowTrackPre = ""
                        ' NowTrackPre was cleared on the line before, so this test always passes
                        ' and the surface is read for every horse.
                        If NowTrackPre = "" Then

                            ' Assigning the column value to a String relies on implicit
                            ' conversion. A DBNull in pRACE cannot convert, so it throws here and
                            ' ends the run in the Catch.
                            Dim Rtex1 As String = row1("pRACE")
                            ' Doubling single quotes adds no commas, so field positions after
                            ' Split are the same as in the raw text.
                            If Rtex1.IndexOf("'"c) > -1 Then
                                ' The doubled quotes are used only for the split below. The
                                ' current race text is not written anywhere from this block.
                                Rtex1 = Rtex1.Replace("'", "''")
                            End If
                            ' At least 36 fields are needed, since index 35 is read next. A
                            ' shorter text throws IndexOutOfRangeException and ends in the Catch.
                            Dim Rsp1() As String = Rtex1.Split(","c)

                            ' Field 35 of the current race text holds the numeric surface code
                            ' that the Select below turns into a label.
                            NowTrackPre = Rsp1(35)

                            ' aNowTrack has no initializer. A Dim inside a loop keeps its previous
                            ' value between passes in VB, but every path that reaches the Select
                            ' below assigns it first.
                            Dim aNowTrack As Integer
                            ' A non-numeric code stops the whole run here with the transaction
                            ' uncommitted. Unlike the other surface checks, this path does not
                            ' call Buttyu.
                            If IsNumeric(NowTrackPre) Then
                                ' IsNumeric accepts some text that Integer.Parse rejects, such as
                                ' 12.0. Such a value passes the check, throws here and ends in the
                                ' Catch instead of at the message box.
                                aNowTrack = Integer.Parse(NowTrackPre)
                            Else
                                ' The cursor is restored before the modal box because the run ends
                                ' right after it.
                                Me.Cursor = Cursors.Default
                                ' The box is modal, so the run stops only after the user closes
                                ' it. The rows inserted so far are still uncommitted while it is
                                ' open.
                                MessageBox.Show("Dt芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                ' GC.Collect only asks for a collection. The uncommitted
                                ' transaction is rolled back when the Using blocks close the
                                ' connection.
                                System.GC.Collect()
                                ' This Exit Sub skips the counter reset and the Commit. Every
                                ' horse already handled in this run is lost along with this one,
                                ' because all inserts share the one transaction.
                                Exit Sub
                            End If

                            ' The ranges map codes to labels: 10–22 to 芝, 23–26 to ダート, 27–29 to
                            ' サンド, 51–59 to 障害, and 0 to 未. Any other code stops the run. Later
                            ' comparisons use the label, so two different codes in the same range
                            ' count as the same surface.
                            Select Case aNowTrack
                                ' Example: a current race with code 24 falls in 23 To 26 and
                                ' becomes ダート. A past race with code 25 also becomes ダート, so the
                                ' two count as the same surface.
                                Case 10 To 22
                                    NowTrackPre = "芝"
                                Case 23 To 26
                                    NowTrackPre = "ダート"
                                Case 27 To 29
                                    NowTrackPre = "サンド"
                                Case 51 To 59
                                    NowTrackPre = "障害"
                                ' Code 0 has a label of its own, so a current race with code 0
                                ' matches only past races whose code is also 0.
                                Case 0
                                    NowTrackPre = "未"
                                ' Codes between the listed ranges stop the run: 1 to 9, 30 to 50,
                                ' and anything above 59. Unlike the non-numeric case above, this
                                ' path also calls Buttyu.
                                Case Else
                                    Me.Cursor = Cursors.Default
                                    MessageBox.Show("芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    ' Among the exits in this method, Buttyu is called only on
                                    ' this path, the past-race surface errors and the venue error.
                                    ' It is not called on the odds exit, the non-numeric
                                    ' current-surface exit or in the Catch.
                                    Buttyu()
                                    System.GC.Collect()
                                    Exit Sub
                            End Select
                            ' Only the label in NowTrackPre is read after the Select.
                            aNowTrack = 0
                        End If

                        ' firstList and slotList are rebuilt at the end of every pass of the first
                        ' loop and keep the values from its last pass. If the horse has no rows in
                        ' pUMA_RACEur, both stay empty, and the insert loop then has no rows to
                        ' write.
                        Dim firstList As String = ""
                        ' Both lists are rebuilt at the end of every pass of the first loop,
                        ' including passes for same-day and later rows that the date test skips.
                        ' They are therefore empty only when bb2 has no rows at all.
                        Dim slotList As String = ""
                        ' A slot string is four 3-digit fields joined by commas, 15 characters
                        ' long. Slot n holds aaa of the n-th counted race if the event happened
                        ' there, 999 if it did not, and 000 if fewer than n races were counted.
                        ' Only the first four counted races are recorded.
                        Dim winAll As String = "000,000,000,000"
                        ' The Trk strings take their slot number from trackCount, so their slots
                        ' follow same-surface counted races only. Slot 1 of winTrk can refer to a
                        ' different race than slot 1 of winAll.
                        Dim winTrk As String = "000,000,000,000"
                        ' The Cls strings take their slot number from their own ...ClsNo counters,
                        ' not from clsCount. Each Cls string can therefore reach slot 4 at a
                        ' different race.
                        Dim winCls As String = "000,000,000,000"
                        ' The Jyo strings follow the ...JyoNo counters. For non-01 races they are
                        ' written only when the mapped venue code is not 99.
                        Dim winJyo As String = "000,000,000,000"
                        Dim winCen As String = "000,000,000,000"
                        ' The five d0 strings record races whose timeDiff is +000; d1, d2 and d3
                        ' do the same for +001, +002 and +003. In the All and Trk groups a counted
                        ' race gives aaa to at most one of the four. A win or any other code gives
                        ' 999 to all four.
                        Dim d0All As String = "000,000,000,000"
                        Dim d0Trk As String = "000,000,000,000"
                        Dim d0Cls As String = "000,000,000,000"
                        Dim d0Jyo As String = "000,000,000,000"
                        Dim d0Cen As String = "000,000,000,000"
                        ' The d1 strings follow the same slot rules as the d0 strings, with +001
                        ' as the matching code.
                        Dim d1All As String = "000,000,000,000"
                        Dim d1Trk As String = "000,000,000,000"
                        Dim d1Cls As String = "000,000,000,000"
                        Dim d1Jyo As String = "000,000,000,000"
                        Dim d1Cen As String = "000,000,000,000"
                        ' The d2 strings follow the same slot rules, with +002 as the matching
                        ' code.
                        Dim d2All As String = "000,000,000,000"
                        Dim d2Trk As String = "000,000,000,000"
                        Dim d2Cls As String = "000,000,000,000"
                        Dim d2Jyo As String = "000,000,000,000"
                        Dim d2Cen As String = "000,000,000,000"
                        ' The d3 strings follow the same slot rules, with +003 as the matching
                        ' code.
                        Dim d3All As String = "000,000,000,000"
                        Dim d3Trk As String = "000,000,000,000"
                        Dim d3Cls As String = "000,000,000,000"
                        Dim d3Jyo As String = "000,000,000,000"
                        Dim d3Cen As String = "000,000,000,000"
                        ' The fav strings record races where field 52 of UMA_RACE is 01. A race
                        ' that is not favourite takes 999 in the fav slot of each group it enters.
                        Dim favAll As String = "000,000,000,000"
                        Dim favTrk As String = "000,000,000,000"
                        Dim favCls As String = "000,000,000,000"
                        Dim favJyo As String = "000,000,000,000"
                        Dim favCen As String = "000,000,000,000"
                        ' The odds strings record races where the horse was not favourite and its
                        ' odds were above zero and at most 3.9. Every other race in the group
                        ' takes 999 there.
                        Dim oddsAll As String = "000,000,000,000"
                        Dim oddsTrk As String = "000,000,000,000"
                        Dim oddsCls As String = "000,000,000,000"
                        Dim oddsJyo As String = "000,000,000,000"
                        Dim oddsCen As String = "000,000,000,000"
                        ' The first... markers hold, as three digits, the count value (allCount,
                        ' trackCount, clsCount, jyoCount or cenCount) at the first race where the
                        ' event happened. 000 means it never happened. 000 is also the not-yet-set
                        ' test, so each marker is written at most once per horse.
                        Dim firstWinAll As String = "000"
                        ' firstWinTrk counts in trackCount, so 002 means the second same-surface
                        ' counted race back from the current race, not the second race overall.
                        Dim firstWinTrk As String = "000"
                        ' The Cls markers count in clsCount. For a class 01 race the marker takes
                        ' the next value of clsCount without stepping it, so the next non-01 race
                        ' can carry the same number.
                        Dim firstWinCls As String = "000"
                        ' The Jyo markers count in jyoCount. A non-01 race whose mapped venue is
                        ' 99 never steps jyoCount, so it can never set these markers.
                        Dim firstWinJyo As String = "000"
                        Dim firstWinCen As String = "000"
                        ' The d0 to d3 markers are set only by non-winning races, because a win
                        ' takes the branch that writes 999 and sets no margin marker.
                        Dim firstD0All As String = "000"
                        Dim firstD0Trk As String = "000"
                        Dim firstD0Cls As String = "000"
                        Dim firstD0Jyo As String = "000"
                        Dim firstD0Cen As String = "000"
                        Dim firstD1All As String = "000"
                        Dim firstD1Trk As String = "000"
                        Dim firstD1Cls As String = "000"
                        Dim firstD1Jyo As String = "000"
                        Dim firstD1Cen As String = "000"
                        Dim firstD2All As String = "000"
                        Dim firstD2Trk As String = "000"
                        Dim firstD2Cls As String = "000"
                        Dim firstD2Jyo As String = "000"
                        Dim firstD2Cen As String = "000"
                        Dim firstD3All As String = "000"
                        Dim firstD3Trk As String = "000"
                        Dim firstD3Cls As String = "000"
                        Dim firstD3Jyo As String = "000"
                        Dim firstD3Cen As String = "000"
                        ' The fav markers can be set by any counted race whose field 52 is 01, win
                        ' or not, since the fav test runs apart from the win test.
                        Dim firstFavAll As String = "000"
                        Dim firstFavTrk As String = "000"
                        Dim firstFavCls As String = "000"
                        Dim firstFavJyo As String = "000"
                        Dim firstFavCen As String = "000"
                        Dim firstOddsAll As String = "000"
                        ' The odds markers are set only by a race that is not favourite and whose
                        ' odds are above zero and at most 3.9.
                        Dim firstOddsTrk As String = "000"
                        Dim firstOddsCls As String = "000"
                        Dim firstOddsJyo As String = "000"
                        Dim firstOddsCen As String = "000"
                        ' firstWinSp is the allCount of the first counted win whose race text
                        ' field 24 is 13 or 14.
                        Dim firstWinSp As String = "000"
                        ' This is five characters: the three-digit allCount followed by the
                        ' two-character KurasuNo. For example, allCount 2 and class 31 give
                        ' 00231. It stays 00000 until a matching win occurs in one of the listed
                        ' classes.
                        Dim firstWinSpKurasu As String = "00000"
                        ' firstWinCls01 is the allCount of the first counted win in KurasuNo 01.
                        ' firstSecondCls01 is the allCount of the first counted, non-winning
                        ' KurasuNo 01 race whose field 40 is 02.
                        Dim firstWinCls01 As String = "000"
                        ' firstSecondCls01 uses allCount, so it counts class 01 races of any
                        ' surface, like firstWinCls01.
                        Dim firstSecondCls01 As String = "000"

                        ' The first loop only collects counts and slots; nothing is written to the
                        ' database here.
                        For Each row2 As DataRow In bb2.Rows
                            ' Rtex1, Rtex2 and Rtex3 go through the same quote doubling as the
                            ' current race text. Only Rtex3 and Rtex4 are split in this loop.
                            Dim Rtex1 As String = row2("pRACE")
                            If Rtex1.IndexOf("'"c) > -1 Then
                                Rtex1 = Rtex1.Replace("'", "''")
                            End If
                            Dim Rtex2 As String = row2("pUMA_RACE")
                            If Rtex2.IndexOf("'"c) > -1 Then
                                Rtex2 = Rtex2.Replace("'", "''")
                            End If
                            ' Field 40 of this text is read for every row. Fields 38, 51, 52 and
                            ' 65 are read only for rows dated before the current race, so those
                            ' rows need at least 66 fields or the run ends in the Catch.
                            Dim Rtex3 As String = row2("UMA_RACE")
                            If Rtex3.IndexOf("'"c) > -1 Then
                                Rtex3 = Rtex3.Replace("'", "''")
                            End If
                            ' In this loop Rsp2 splits UMA_RACE and Rsp4 splits RACE, the past
                            ' race's own texts. In the insert loop below, the name Rsp2 is reused
                            ' for pUMA_RACE.
                            Dim Rsp2() As String = Rtex3.Split(","c)
                            ' RACE is the past race's own race text. Field 24 is read from it only
                            ' on counted wins, and field 35 on every counted race.
                            Dim Rtex4 As String = row2("RACE")
                            If Rtex4.IndexOf("'"c) > -1 Then
                                Rtex4 = Rtex4.Replace("'", "''")
                            End If
                            ' Rsp4 must reach index 35 for every counted race, or the surface read
                            ' below throws and ends in the Catch.
                            Dim Rsp4() As String = Rtex4.Split(","c)

                            ' kakuteiJyuni is field 40 of UMA_RACE, the finishing place. The code
                            ' treats 01 as a win everywhere below; any other value counts as not
                            ' winning.
                            Dim kakuteiJyuni As String = Rsp2(40)
                            ' The past row's date is built the same MMDD way as the current
                            ' race's. A malformed Year or MonthDay in any past row throws here,
                            ' even in a row the date test would skip.
                            Dim d2st As New DateTime(CInt(row2("Year")), CInt(Strings.Left(CStr(row2("MonthDay")), 2)), CInt(Strings.Right(CStr(row2("MonthDay")), 2)), 0, 0, 0)

                            ' Only past races dated strictly before the current race are counted.
                            ' Rows on the same day or later are skipped entirely and do not move
                            ' aaa.
                            If DateTime.Compare(dt, d2st) > 0 Then
                                'DateTime変数 > DateTime比較値
                                aaa += 1

                                ' Field 38 is the abnormality code checked below. Field 65 is the time
                                ' difference code, where +000 to +003 feed the d0 to d3 series.
                                Dim ijyoCD As String = Rsp2(38)
                                ' timeDiff is compared as exact text in every group below and is
                                ' cleared at the end of the counted block.
                                Dim timeDiff As String = Rsp2(65)
                                ' Field 51 carries odds with one implied decimal after the third
                                ' digit: 0039 becomes 003.9, i.e. 3.9, and 0125 becomes 012.5. A
                                ' value shorter than three characters throws inside Insert and
                                ' ends in the Catch.
                                Dim Oud As String = Rsp2(51).Insert(3, ".")
                                ' OudNum has no initializer and would keep its value from the
                                ' previous pass. Both paths below either assign it or leave the
                                ' Sub, so a stale value is never read.
                                Dim OudNum As Decimal

                                ' A non-numeric odds figure stops the run with only Emes set:
                                ' there is no message box, no call to Buttyu and no commit.
                                If IsNumeric(Oud) Then
                                    ' IsNumeric and CDec both read text by the current culture's
                                    ' rules. The inserted point therefore acts as the decimal
                                    ' separator only where that culture uses a point.
                                    OudNum = CDec(Oud)
                                Else
                                    ' Emes is the only trace this path leaves. The cursor, Label1
                                    ' and the form stay as they were.
                                    Emes = "7:オッズの数値変換エラー"
                                    ' As with the other exits, every insert made so far in this
                                    ' run is discarded with the uncommitted transaction.
                                    Exit Sub
                                End If

                                ' Every series below counts only rows whose abnormality code in field 38
                                ' is something other than 1, 2 or 3. Races with those codes
                                ' neither advance allCount nor take a slot, though they still
                                ' advanced aaa above.
                                If ijyoCD <> "1" AndAlso ijyoCD <> "2" AndAlso ijyoCD <> "3" Then
                                    ' allCount is the slot number and marker value for the whole
                                    ' All group. Example: the newest earlier race has abnormality
                                    ' code 1 and the next one back does not. The second race has
                                    ' aaa 2 but allCount 1, so slot 1 of each All string holds
                                    ' 002.
                                    allCount += 1

                                    ' The win block, the d0 to d3 block and the fav/odds block
                                    ' below are independent, so one race can fill a win slot and a
                                    ' fav slot at the same time.
                                    If kakuteiJyuni = "01" Then
                                        ' Rows come newest first, so this marker is the number of
                                        ' counted races from the current race back to the most
                                        ' recent win.
                                        If firstWinAll = "000" Then
                                            ' ToString("000") pads the count to three digits, so
                                            ' the fourth counted race gives 004.
                                            firstWinAll = allCount.ToString("000")
                                        End If
                                        ' Races after the fourth still advance allCount and can
                                        ' set a first... marker, but they take no slot.
                                        If allCount <= 4 Then
                                            ' Slot allCount is written here. For allCount 1 the
                                            ' whole string is replaced; for higher counts the
                                            ' earlier slots are kept as the prefix.
                                            Select Case allCount
                                                Case 4
                                                    ' Case n keeps the first n-1 fields and their commas
                                                    ' (Left 4, 8 or 12) and writes field n. The rest is
                                                    ' padded with ,000 so the string stays 15
                                                    ' characters. Example: a win at aaa 2 as allCount
                                                    ' 1 gives 002,000,000,000; a loss as allCount 2
                                                    ' then gives 002,999,000,000.
                                                    winAll = Strings.Left(winAll, 12) & aaa.ToString("000")
                                                ' Left 8 keeps the first two fields and the comma
                                                ' after them, then the new field and one padding
                                                ' field follow. Example: 002,999,000,000 with aaa 5
                                                ' becomes 002,999,005,000.
                                                Case 3
                                                    ' The appended ,000 restores the fourth field cut
                                                    ' off by Left 8, so the string stays 15 characters.
                                                    winAll = Strings.Left(winAll, 8) & aaa.ToString("000") & ",000"
                                                Case 2
                                                    ' Left 4 keeps slot 1 and its comma. Two padding
                                                    ' fields restore slots 3 and 4.
                                                    winAll = Strings.Left(winAll, 4) & aaa.ToString("000") & ",000,000"
                                                Case 1
                                                    ' Case 1 replaces the whole string, so slot 1 holds
                                                    ' aaa and slots 2 to 4 hold 000 until later counted
                                                    ' races fill them.
                                                    winAll = aaa.ToString("000") & ",000,000,000"
                                            End Select
                                        End If
                                        ' KurasuNo is compared as text, so the class column must
                                        ' hold the two characters 01, not the number 1.
                                        If row2("KurasuNo") = "01" Then
                                            ' firstWinCls01 counts in allCount, unlike
                                            ' firstWinCls, so it reflects class 01 wins among
                                            ' counted races on every surface.
                                            If firstWinCls01 = "000" Then
                                                firstWinCls01 = allCount.ToString("000")
                                            End If
                                        End If
                                        ' Field 24 is read from the past race's RACE text, not
                                        ' from the horse's row.
                                        If Rsp4(24) = "13" OrElse Rsp4(24) = "14" Then
                                            ' Only counted wins reach this test, since it sits
                                            ' inside the win branch. firstWinSp is therefore an
                                            ' allCount value of a winning race.
                                            If firstWinSp = "000" Then
                                                firstWinSp = allCount.ToString("000")
                                            End If

                                            ' Only the listed classes set this marker. A win in
                                            ' any other class leaves 00000, so a later win in a
                                            ' listed class can still set it, even though
                                            ' firstWinSp above is already fixed.
                                            If firstWinSpKurasu = "00000" Then
                                                ' The Object value of KurasuNo is compared with each
                                                ' case as text. A class not listed, 01 included,
                                                ' leaves firstWinSpKurasu at 00000 for this race.
                                                Select Case row2("KurasuNo")
                                                    Case "11"
                                                        ' The class code is appended as literal text, so
                                                        ' each case gives three digits of allCount followed
                                                        ' by two of class. Example: allCount 4 in class 14
                                                        ' gives 00414.
                                                        firstWinSpKurasu = allCount.ToString("000") & "11"
                                                    Case "12"
                                                        firstWinSpKurasu = allCount.ToString("000") & "12"
                                                    Case "13"
                                                        firstWinSpKurasu = allCount.ToString("000") & "13"
                                                    Case "31"
                                                        firstWinSpKurasu = allCount.ToString("000") & "31"
                                                    Case "32"
                                                        firstWinSpKurasu = allCount.ToString("000") & "32"
                                                    Case "33"
                                                        firstWinSpKurasu = allCount.ToString("000") & "33"
                                                    Case "14"
                                                        firstWinSpKurasu = allCount.ToString("000") & "14"
                                                    Case "15"
                                                        firstWinSpKurasu = allCount.ToString("000") & "15"
                                                    Case "34"
                                                        firstWinSpKurasu = allCount.ToString("000") & "34"
                                                    Case "35"
                                                        firstWinSpKurasu = allCount.ToString("000") & "35"
                                                    Case "36"
                                                        firstWinSpKurasu = allCount.ToString("000") & "36"
                                                    Case "38"
                                                        firstWinSpKurasu = allCount.ToString("000") & "38"
                                                    Case "19"
                                                        firstWinSpKurasu = allCount.ToString("000") & "19"
                                                    Case "20"
                                                        firstWinSpKurasu = allCount.ToString("000") & "20"
                                                    Case "39"
                                                        firstWinSpKurasu = allCount.ToString("000") & "39"
                                                    Case "40"
                                                        firstWinSpKurasu = allCount.ToString("000") & "40"
                                                    Case "41"
                                                        firstWinSpKurasu = allCount.ToString("000") & "41"
                                                    Case "42"
                                                        ' Every listed case builds the same shape, so a
                                                        ' class added to the list needs one more case
                                                        ' written the same way.
                                                        firstWinSpKurasu = allCount.ToString("000") & "42"
                                                End Select
                                            End If
                                        End If

                                        ' A win is not a timeDiff outcome, so all four margin series
                                        ' get 999 in this slot.
                                        If allCount <= 4 Then
                                            ' A win fills the four margin strings with 999 in the
                                            ' same slot where winAll got aaa. The five All strings
                                            ' tied to the win test stay aligned slot by slot.
                                            Select Case allCount
                                                Case 4
                                                    ' Left 12 keeps the first three fields and their
                                                    ' commas, and 999 becomes field 4.
                                                    d0All = Strings.Left(d0All, 12) & "999"
                                                    d1All = Strings.Left(d1All, 12) & "999"
                                                    d2All = Strings.Left(d2All, 12) & "999"
                                                    d3All = Strings.Left(d3All, 12) & "999"
                                                Case 3
                                                    d0All = Strings.Left(d0All, 8) & "999,000"
                                                    d1All = Strings.Left(d1All, 8) & "999,000"
                                                    d2All = Strings.Left(d2All, 8) & "999,000"
                                                    d3All = Strings.Left(d3All, 8) & "999,000"
                                                Case 2
                                                    d0All = Strings.Left(d0All, 4) & "999,000,000"
                                                    d1All = Strings.Left(d1All, 4) & "999,000,000"
                                                    d2All = Strings.Left(d2All, 4) & "999,000,000"
                                                    d3All = Strings.Left(d3All, 4) & "999,000,000"
                                                Case 1
                                                    d0All = "999,000,000,000"
                                                    d1All = "999,000,000,000"
                                                    d2All = "999,000,000,000"
                                                    d3All = "999,000,000,000"
                                            End Select
                                        End If
                                    Else
                                        ' The win branch and this branch together cover every
                                        ' counted race. While allCount is at most 4, slot allCount
                                        ' of winAll is always written with aaa or 999.
                                        If allCount <= 4 Then
                                            Select Case allCount
                                                Case 4
                                                    ' Example: three counted losses followed by a fourth
                                                    ' counted race that also lost give 999,999,999,999.
                                                    winAll = Strings.Left(winAll, 12) & "999"
                                                Case 3
                                                    winAll = Strings.Left(winAll, 8) & "999,000"
                                                Case 2
                                                    winAll = Strings.Left(winAll, 4) & "999,000,000"
                                                Case 1
                                                    winAll = "999,000,000,000"
                                            End Select
                                        End If

                                        ' firstSecondCls01 is only checked among non-winning rows.
                                        ' A 02 in a winning row cannot occur here, since that row
                                        ' took the win branch.
                                        If row2("KurasuNo") = "01" Then
                                            ' kakuteiJyuni is compared as two-character text, so a
                                            ' place stored as 2 rather than 02 does not match.
                                            If kakuteiJyuni = "02" Then
                                                If firstSecondCls01 = "000" Then
                                                    ' allCount was already stepped for this race, so the
                                                    ' marker is this race's own position among counted
                                                    ' races.
                                                    firstSecondCls01 = allCount.ToString("000")
                                                End If
                                            End If
                                        End If

                                        ' Exactly one of d0 to d3 gets aaa in this slot, and the
                                        ' other three get 999.
                                        If timeDiff = "+000" Then
                                            ' firstD0All is set only on the first +000 race that
                                            ' did not win. Later +000 races leave it.
                                            If firstD0All = "000" Then
                                                ' Example: a horse whose first counted race won and
                                                ' whose second lost with +000 gets firstD0All 002,
                                                ' and d0All 999,002,000,000 if aaa is also 2.
                                                firstD0All = allCount.ToString("000")
                                            End If
                                            ' Slot allCount of the four margin strings is written
                                            ' here even when the slot counts run past 4. Beyond 4
                                            ' the strings are left as they are.
                                            If allCount <= 4 Then
                                                Select Case allCount
                                                    Case 4
                                                        d0All = Strings.Left(d0All, 12) & aaa.ToString("000")
                                                        d1All = Strings.Left(d1All, 12) & "999"
                                                        d2All = Strings.Left(d2All, 12) & "999"
                                                        d3All = Strings.Left(d3All, 12) & "999"
                                                    Case 3
                                                        d0All = Strings.Left(d0All, 8) & aaa.ToString("000") & ",000"
                                                        d1All = Strings.Left(d1All, 8) & "999,000"
                                                        d2All = Strings.Left(d2All, 8) & "999,000"
                                                        d3All = Strings.Left(d3All, 8) & "999,000"
                                                    Case 2
                                                        d0All = Strings.Left(d0All, 4) & aaa.ToString("000") & ",000,000"
                                                        d1All = Strings.Left(d1All, 4) & "999,000,000"
                                                        d2All = Strings.Left(d2All, 4) & "999,000,000"
                                                        d3All = Strings.Left(d3All, 4) & "999,000,000"
                                                    Case 1
                                                        d0All = aaa.ToString("000") & ",000,000,000"
                                                        d1All = "999,000,000,000"
                                                        d2All = "999,000,000,000"
                                                        d3All = "999,000,000,000"
                                                End Select
                                            End If
                                        ElseIf timeDiff = "+001" Then
                                            ' firstD1All stores the allCount of the first counted
                                            ' +001 race that did not win.
                                            If firstD1All = "000" Then
                                                firstD1All = allCount.ToString("000")
                                            End If
                                            If allCount <= 4 Then
                                                Select Case allCount
                                                    Case 4
                                                        d1All = Strings.Left(d1All, 12) & aaa.ToString("000")
                                                        d0All = Strings.Left(d0All, 12) & "999"
                                                        d2All = Strings.Left(d2All, 12) & "999"
                                                        d3All = Strings.Left(d3All, 12) & "999"
                                                    Case 3
                                                        d1All = Strings.Left(d1All, 8) & aaa.ToString("000") & ",000"
                                                        d0All = Strings.Left(d0All, 8) & "999,000"
                                                        d2All = Strings.Left(d2All, 8) & "999,000"
                                                        d3All = Strings.Left(d3All, 8) & "999,000"
                                                    Case 2
                                                        d1All = Strings.Left(d1All, 4) & aaa.ToString("000") & ",000,000"
                                                        d0All = Strings.Left(d0All, 4) & "999,000,000"
                                                        d2All = Strings.Left(d2All, 4) & "999,000,000"
                                                        d3All = Strings.Left(d3All, 4) & "999,000,000"
                                                    Case 1
                                                        d1All = aaa.ToString("000") & ",000,000,000"
                                                        d0All = "999,000,000,000"
                                                        d2All = "999,000,000,000"
                                                        d3All = "999,000,000,000"
                                                End Select
                                            End If
                                        ElseIf timeDiff = "+002" Then
                                            If firstD2All = "000" Then
                                                firstD2All = allCount.ToString("000")
                                            End If
                                            If allCount <= 4 Then
                                                Select Case allCount
                                                    Case 4
                                                        d2All = Strings.Left(d2All, 12) & aaa.ToString("000")
                                                        d0All = Strings.Left(d0All, 12) & "999"
                                                        d1All = Strings.Left(d1All, 12) & "999"
                                                        d3All = Strings.Left(d3All, 12) & "999"
                                                    Case 3
                                                        d2All = Strings.Left(d2All, 8) & aaa.ToString("000") & ",000"
                                                        d0All = Strings.Left(d0All, 8) & "999,000"
                                                        d1All = Strings.Left(d1All, 8) & "999,000"
                                                        d3All = Strings.Left(d3All, 8) & "999,000"
                                                    Case 2
                                                        d2All = Strings.Left(d2All, 4) & aaa.ToString("000") & ",000,000"
                                                        d0All = Strings.Left(d0All, 4) & "999,000,000"
                                                        d1All = Strings.Left(d1All, 4) & "999,000,000"
                                                        d3All = Strings.Left(d3All, 4) & "999,000,000"
                                                    Case 1
                                                        d2All = aaa.ToString("000") & ",000,000,000"
                                                        d0All = "999,000,000,000"
                                                        d1All = "999,000,000,000"
                                                        d3All = "999,000,000,000"
                                                End Select
                                            End If
                                        ElseIf timeDiff = "+003" Then
                                            If firstD3All = "000" Then
                                                firstD3All = allCount.ToString("000")
                                            End If
                                            If allCount <= 4 Then
                                                Select Case allCount
                                                    Case 4
                                                        d3All = Strings.Left(d3All, 12) & aaa.ToString("000")
                                                        d0All = Strings.Left(d0All, 12) & "999"
                                                        d1All = Strings.Left(d1All, 12) & "999"
                                                        d2All = Strings.Left(d2All, 12) & "999"
                                                    Case 3
                                                        d3All = Strings.Left(d3All, 8) & aaa.ToString("000") & ",000"
                                                        d0All = Strings.Left(d0All, 8) & "999,000"
                                                        d1All = Strings.Left(d1All, 8) & "999,000"
                                                        d2All = Strings.Left(d2All, 8) & "999,000"
                                                    Case 2
                                                        d3All = Strings.Left(d3All, 4) & aaa.ToString("000") & ",000,000"
                                                        d0All = Strings.Left(d0All, 4) & "999,000,000"
                                                        d1All = Strings.Left(d1All, 4) & "999,000,000"
                                                        d2All = Strings.Left(d2All, 4) & "999,000,000"
                                                    Case 1
                                                        d3All = aaa.ToString("000") & ",000,000,000"
                                                        d0All = "999,000,000,000"
                                                        d1All = "999,000,000,000"
                                                        d2All = "999,000,000,000"
                                                End Select
                                            End If
                                        Else
                                            ' A timeDiff code outside +000 to +003 marks all four
                                            ' margin series as not happened for this slot.
                                            If allCount <= 4 Then
                                                ' A code outside the four writes 999 to every margin
                                                ' string, as a win does, so slot allCount is filled
                                                ' in all four either way.
                                                Select Case allCount
                                                    Case 4
                                                        d0All = Strings.Left(d0All, 12) & "999"
                                                        d1All = Strings.Left(d1All, 12) & "999"
                                                        d2All = Strings.Left(d2All, 12) & "999"
                                                        d3All = Strings.Left(d3All, 12) & "999"
                                                    Case 3
                                                        d0All = Strings.Left(d0All, 8) & "999,000"
                                                        d1All = Strings.Left(d1All, 8) & "999,000"
                                                        d2All = Strings.Left(d2All, 8) & "999,000"
                                                        d3All = Strings.Left(d3All, 8) & "999,000"
                                                    Case 2
                                                        d0All = Strings.Left(d0All, 4) & "999,000,000"
                                                        d1All = Strings.Left(d1All, 4) & "999,000,000"
                                                        d2All = Strings.Left(d2All, 4) & "999,000,000"
                                                        d3All = Strings.Left(d3All, 4) & "999,000,000"
                                                    Case 1
                                                        d0All = "999,000,000,000"
                                                        d1All = "999,000,000,000"
                                                        d2All = "999,000,000,000"
                                                        d3All = "999,000,000,000"
                                                End Select
                                            End If
                                        End If
                                    End If

                                    ' A field 52 value of 01 is the favourite marker. fav and odds
                                    ' exclude each other: a favourite always gets 999 in the odds
                                    ' slot, even at 3.9 or lower. The odds series therefore
                                    ' records only short-priced races where the horse was not
                                    ' favourite.
                                    If Rsp2(52) = "01" Then
                                        ' Counted races come newest first, so firstFavAll is the
                                        ' count of counted races back to the most recent favourite
                                        ' run.
                                        If firstFavAll = "000" Then
                                            firstFavAll = allCount.ToString("000")
                                        End If
                                        ' favAll follows allCount like winAll, so slot n of favAll
                                        ' and slot n of winAll describe the same race.
                                        If allCount <= 4 Then
                                            Select Case allCount
                                                Case 4
                                                    favAll = Strings.Left(favAll, 12) & aaa.ToString("000")
                                                Case 3
                                                    favAll = Strings.Left(favAll, 8) & aaa.ToString("000") & ",000"
                                                Case 2
                                                    favAll = Strings.Left(favAll, 4) & aaa.ToString("000") & ",000,000"
                                                Case 1
                                                    favAll = aaa.ToString("000") & ",000,000,000"
                                            End Select
                                        End If
                                        ' A favourite never counts as short-priced, so the odds
                                        ' slot gets 999 here.
                                        If allCount <= 4 Then
                                            Select Case allCount
                                                Case 4
                                                    oddsAll = Strings.Left(oddsAll, 12) & "999"
                                                Case 3
                                                    oddsAll = Strings.Left(oddsAll, 8) & "999,000"
                                                Case 2
                                                    oddsAll = Strings.Left(oddsAll, 4) & "999,000,000"
                                                Case 1
                                                    oddsAll = "999,000,000,000"
                                            End Select
                                        End If
                                    Else
                                        ' Not favourite: the fav slot gets 999, and the odds test
                                        ' below decides the odds slot.
                                        If allCount <= 4 Then
                                            ' Every counted race writes slot allCount of favAll
                                            ' and of oddsAll, as aaa or 999, so neither string
                                            ' keeps a 000 in a slot that was reached.
                                            Select Case allCount
                                                Case 4
                                                    favAll = Strings.Left(favAll, 12) & "999"
                                                Case 3
                                                    favAll = Strings.Left(favAll, 8) & "999,000"
                                                Case 2
                                                    favAll = Strings.Left(favAll, 4) & "999,000,000"
                                                Case 1
                                                    favAll = "999,000,000,000"
                                            End Select
                                        End If
                                        ' Odds of zero are treated as not short-priced. The limit
                                        ' includes 3.9 itself, so 0039 counts and 0040 does not.
                                        If OudNum <> 0 AndAlso OudNum <= 3.9 Then
                                            ' firstOddsAll stores the allCount of the first
                                            ' counted race that was short-priced and not
                                            ' favourite.
                                            If firstOddsAll = "000" Then
                                                firstOddsAll = allCount.ToString("000")
                                            End If
                                            ' Example: a non-favourite race at odds 0039 as
                                            ' allCount 1 with aaa 1 gives oddsAll 001,000,000,000.
                                            If allCount <= 4 Then
                                                Select Case allCount
                                                    Case 4
                                                        oddsAll = Strings.Left(oddsAll, 12) & aaa.ToString("000")
                                                    Case 3
                                                        oddsAll = Strings.Left(oddsAll, 8) & aaa.ToString("000") & ",000"
                                                    Case 2
                                                        oddsAll = Strings.Left(oddsAll, 4) & aaa.ToString("000") & ",000,000"
                                                    Case 1
                                                        oddsAll = aaa.ToString("000") & ",000,000,000"
                                                End Select
                                            End If
                                        Else
                                            ' Odds of zero, and odds above 3.9, both give 999
                                            ' here.
                                            If allCount <= 4 Then
                                                Select Case allCount
                                                    Case 4
                                                        oddsAll = Strings.Left(oddsAll, 12) & "999"
                                                    Case 3
                                                        oddsAll = Strings.Left(oddsAll, 8) & "999,000"
                                                    Case 2
                                                        oddsAll = Strings.Left(oddsAll, 4) & "999,000,000"
                                                    Case 1
                                                        oddsAll = "999,000,000,000"
                                                End Select
                                            End If
                                        End If
                                    End If

                                    ' The past race's surface comes from field 35 of its own RACE
                                    ' text and uses the same ranges as the current race.
                                    Dim pastTrack As String = Rsp4(35)
                                    ' aPastTrack has no initializer, but it is assigned before the
                                    ' Select on every path that reaches it. Rsp4 must reach index
                                    ' 35 for the read above, or the run ends in the Catch.
                                    Dim aPastTrack As Integer
                                    ' Unlike the odds check, a bad surface code here shows a box
                                    ' and calls Buttyu before leaving.
                                    If IsNumeric(pastTrack) Then
                                        ' As for the current race, a value such as 12.0 passes
                                        ' IsNumeric and then throws here, ending in the Catch.
                                        aPastTrack = Integer.Parse(pastTrack)
                                    Else
                                        Me.Cursor = Cursors.Default
                                        ' The message text is the same as for the current race, so
                                        ' the box alone does not show which race held the bad
                                        ' code.
                                        MessageBox.Show("Dt芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Buttyu()
                                        System.GC.Collect()
                                        Exit Sub
                                    End If
                                    ' The ranges match the current-race Select. Two codes are the
                                    ' same surface exactly when they fall in the same range.
                                    Select Case aPastTrack
                                        Case 10 To 22
                                            pastTrack = "芝"
                                        Case 23 To 26
                                            pastTrack = "ダート"
                                        Case 27 To 29
                                            pastTrack = "サンド"
                                        Case 51 To 59
                                            pastTrack = "障害"
                                        Case 0
                                            pastTrack = "未"
                                        Case Else
                                            Me.Cursor = Cursors.Default
                                            MessageBox.Show("芝ダ障エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            Buttyu()
                                            System.GC.Collect()
                                            Exit Sub
                                    End Select
                                    ' Only the label in pastTrack is used below; the numeric code
                                    ' is not needed after the Select.
                                    aPastTrack = 0

                                    ' Only counted races with the same surface label as
                                    ' NowTrackPre feed the Trk, Cls, Jyo and Cen series. The All
                                    ' series above takes every counted race regardless of surface.
                                    If NowTrackPre = pastTrack Then
                                        ' trackCount counts same-surface races that are counted,
                                        ' that is, whose abnormality code is not 1, 2 or 3, since
                                        ' this test sits inside that filter.
                                        trackCount += 1

                                        ' Same-surface win. The Trk slot follows trackCount, while
                                        ' class 01 wins also take Cls, Jyo and Cen slots right
                                        ' below.
                                        If kakuteiJyuni = "01" Then
                                            ' firstWinTrk is the trackCount of the most recent
                                            ' same-surface win.
                                            If firstWinTrk = "000" Then
                                                firstWinTrk = trackCount.ToString("000")
                                            End If
                                            ' The Trk slot follows trackCount for every
                                            ' same-surface race, whatever its class.
                                            If trackCount <= 4 Then
                                                Select Case trackCount
                                                    Case 4
                                                        winTrk = Strings.Left(winTrk, 12) & aaa.ToString("000")
                                                    Case 3
                                                        winTrk = Strings.Left(winTrk, 8) & aaa.ToString("000") & ",000"
                                                    Case 2
                                                        winTrk = Strings.Left(winTrk, 4) & aaa.ToString("000") & ",000,000"
                                                    Case 1
                                                        winTrk = aaa.ToString("000") & ",000,000,000"
                                                End Select
                                            End If
                                            ' Class 01 races never advance clsCount, jyoCount or
                                            ' cenCount, and they skip the venue filter applied to
                                            ' the other classes further down. The +1, format, -1
                                            ' sequence stores the index the next non-01 race would
                                            ' get, without counting this race. Example: with
                                            ' clsCount at 2, a class 01 win sets firstWinCls to
                                            ' 003 and clsCount stays 2, so the next non-01 race is
                                            ' also numbered 003.
                                            If row2("KurasuNo") = "01" Then
                                                If firstWinCls = "000" Then
                                                    clsCount += 1
                                                    firstWinCls = clsCount.ToString("000")
                                                    clsCount -= 1
                                                End If
                                                ' A class 01 win sets the venue and centre markers
                                                ' regardless of JyoCD, because the venue filter is
                                                ' applied only to non-01 races.
                                                If firstWinJyo = "000" Then
                                                    ' Example: with jyoCount at 0, a class 01 win sets
                                                    ' firstWinJyo to 001 and jyoCount stays 0. The next
                                                    ' non-01 race with a venue other than 99 then also
                                                    ' gets jyoCount 1.
                                                    jyoCount += 1
                                                    firstWinJyo = jyoCount.ToString("000")
                                                    jyoCount -= 1
                                                End If
                                                ' cenCount follows the same next-index rule. A class
                                                ' 01 win can set firstWinCen even when its venue
                                                ' would be left out of Cen for a non-01 race.
                                                If firstWinCen = "000" Then
                                                    cenCount += 1
                                                    firstWinCen = cenCount.ToString("000")
                                                    cenCount -= 1
                                                End If
                                                ' In class 01 a slot counter moves only when its own
                                                ' event happens, as here on a win. A class 01 race
                                                ' that did not win therefore takes no slot in
                                                ' winCls, winJyo or winCen and leaves no 999 there.
                                                ' Counters in one group can drift apart for this
                                                ' reason.
                                                winClsNo += 1
                                                ' Example: the first class 01 win on this surface
                                                ' steps winClsNo to 1 and writes aaa into slot 1 of
                                                ' winCls.
                                                If winClsNo <= 4 Then
                                                    Select Case winClsNo
                                                        Case 4
                                                            winCls = Strings.Left(winCls, 12) & aaa.ToString("000")
                                                        Case 3
                                                            winCls = Strings.Left(winCls, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            winCls = Strings.Left(winCls, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            winCls = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                ' winJyoNo steps here without any venue check, so a
                                                ' class 01 win fills winJyo at any venue code,
                                                ' including one that maps to 99 for non-01 races.
                                                winJyoNo += 1
                                                If winJyoNo <= 4 Then
                                                    Select Case winJyoNo
                                                        Case 4
                                                            winJyo = Strings.Left(winJyo, 12) & aaa.ToString("000")
                                                        Case 3
                                                            winJyo = Strings.Left(winJyo, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            winJyo = Strings.Left(winJyo, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            winJyo = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                ' winCenNo also steps without the venue check, so a
                                                ' class 01 win at a venue mapped to 30 still fills
                                                ' winCen.
                                                winCenNo += 1
                                                If winCenNo <= 4 Then
                                                    Select Case winCenNo
                                                        Case 4
                                                            winCen = Strings.Left(winCen, 12) & aaa.ToString("000")
                                                        Case 3
                                                            winCen = Strings.Left(winCen, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            winCen = Strings.Left(winCen, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            winCen = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                            End If
                                            ' As in the All series, a win writes 999 to all four
                                            ' margin slots of the Trk series.
                                            If trackCount <= 4 Then
                                                ' The four Trk margin strings take 999 in slot
                                                ' trackCount, matching the aaa that winTrk got
                                                ' above.
                                                Select Case trackCount
                                                    Case 4
                                                        d0Trk = Strings.Left(d0Trk, 12) & "999"
                                                        d1Trk = Strings.Left(d1Trk, 12) & "999"
                                                        d2Trk = Strings.Left(d2Trk, 12) & "999"
                                                        d3Trk = Strings.Left(d3Trk, 12) & "999"
                                                    Case 3
                                                        d0Trk = Strings.Left(d0Trk, 8) & "999,000"
                                                        d1Trk = Strings.Left(d1Trk, 8) & "999,000"
                                                        d2Trk = Strings.Left(d2Trk, 8) & "999,000"
                                                        d3Trk = Strings.Left(d3Trk, 8) & "999,000"
                                                    Case 2
                                                        d0Trk = Strings.Left(d0Trk, 4) & "999,000,000"
                                                        d1Trk = Strings.Left(d1Trk, 4) & "999,000,000"
                                                        d2Trk = Strings.Left(d2Trk, 4) & "999,000,000"
                                                        d3Trk = Strings.Left(d3Trk, 4) & "999,000,000"
                                                    Case 1
                                                        d0Trk = "999,000,000,000"
                                                        d1Trk = "999,000,000,000"
                                                        d2Trk = "999,000,000,000"
                                                        d3Trk = "999,000,000,000"
                                                End Select
                                            End If
                                        Else
                                            ' A same-surface race that did not win gets 999 in its
                                            ' winTrk slot.
                                            If trackCount <= 4 Then
                                                ' A non-winning same-surface race always writes
                                                ' winTrk, while trackCount is at most 4, so winTrk
                                                ' and the Trk margin strings stay aligned.
                                                Select Case trackCount
                                                    Case 4
                                                        winTrk = Strings.Left(winTrk, 12) & "999"
                                                    Case 3
                                                        winTrk = Strings.Left(winTrk, 8) & "999,000"
                                                    Case 2
                                                        winTrk = Strings.Left(winTrk, 4) & "999,000,000"
                                                    Case 1
                                                        winTrk = "999,000,000,000"
                                                End Select
                                            End If

                                            ' Same-surface races split by timeDiff exactly as in the
                                            ' All series. Class 01 races with this code also take
                                            ' a Cls, Jyo and Cen slot below.
                                            If timeDiff = "+000" Then
                                                ' firstD0Trk is the trackCount of the first
                                                ' non-winning same-surface race with +000.
                                                If firstD0Trk = "000" Then
                                                    firstD0Trk = trackCount.ToString("000")
                                                End If
                                                ' Example: trackCount 2, aaa 4 and slot 1 already
                                                ' holding 999 give d0Trk 999,004,000,000.
                                                If trackCount <= 4 Then
                                                    Select Case trackCount
                                                        Case 4
                                                            d0Trk = Strings.Left(d0Trk, 12) & aaa.ToString("000")
                                                            d1Trk = Strings.Left(d1Trk, 12) & "999"
                                                            d2Trk = Strings.Left(d2Trk, 12) & "999"
                                                            d3Trk = Strings.Left(d3Trk, 12) & "999"
                                                        Case 3
                                                            d0Trk = Strings.Left(d0Trk, 8) & aaa.ToString("000") & ",000"
                                                            d1Trk = Strings.Left(d1Trk, 8) & "999,000"
                                                            d2Trk = Strings.Left(d2Trk, 8) & "999,000"
                                                            d3Trk = Strings.Left(d3Trk, 8) & "999,000"
                                                        Case 2
                                                            d0Trk = Strings.Left(d0Trk, 4) & aaa.ToString("000") & ",000,000"
                                                            d1Trk = Strings.Left(d1Trk, 4) & "999,000,000"
                                                            d2Trk = Strings.Left(d2Trk, 4) & "999,000,000"
                                                            d3Trk = Strings.Left(d3Trk, 4) & "999,000,000"
                                                        Case 1
                                                            d0Trk = aaa.ToString("000") & ",000,000,000"
                                                            d1Trk = "999,000,000,000"
                                                            d2Trk = "999,000,000,000"
                                                            d3Trk = "999,000,000,000"
                                                    End Select
                                                End If
                                                ' Class 01 with this timeDiff code moves only d0ClsNo,
                                                ' d0JyoNo and d0CenNo. The other margin series get
                                                ' no 999 for this race, and for class 01 wins none
                                                ' of the d series move.
                                                If row2("KurasuNo") = "01" Then
                                                    ' Like the win markers, this uses the next clsCount
                                                    ' without stepping it, so the race does not shift
                                                    ' any later non-01 race's number.
                                                    If firstD0Cls = "000" Then
                                                        clsCount += 1
                                                        firstD0Cls = clsCount.ToString("000")
                                                        clsCount -= 1
                                                    End If
                                                    If firstD0Jyo = "000" Then
                                                        jyoCount += 1
                                                        firstD0Jyo = jyoCount.ToString("000")
                                                        jyoCount -= 1
                                                    End If
                                                    If firstD0Cen = "000" Then
                                                        cenCount += 1
                                                        firstD0Cen = cenCount.ToString("000")
                                                        cenCount -= 1
                                                    End If
                                                    ' d0ClsNo steps once per class 01 race with +000.
                                                    ' Four such races fill d0Cls with their own aaa
                                                    ' values, with no 999 between them, because class 01
                                                    ' races that do not match write nothing there.
                                                    d0ClsNo += 1
                                                    If d0ClsNo <= 4 Then
                                                        Select Case d0ClsNo
                                                            Case 4
                                                                d0Cls = Strings.Left(d0Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d0Cls = Strings.Left(d0Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d0Cls = Strings.Left(d0Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d0Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    ' d0JyoNo steps here without the venue check, as the
                                                    ' win counters do for class 01.
                                                    d0JyoNo += 1
                                                    If d0JyoNo <= 4 Then
                                                        Select Case d0JyoNo
                                                            Case 4
                                                                d0Jyo = Strings.Left(d0Jyo, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d0Jyo = Strings.Left(d0Jyo, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d0Jyo = Strings.Left(d0Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d0Jyo = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    ' d0CenNo steps without the venue check too, so a
                                                    ' class 01 race at a venue mapped to 30 can still
                                                    ' fill d0Cen.
                                                    d0CenNo += 1
                                                    If d0CenNo <= 4 Then
                                                        Select Case d0CenNo
                                                            Case 4
                                                                d0Cen = Strings.Left(d0Cen, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d0Cen = Strings.Left(d0Cen, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d0Cen = Strings.Left(d0Cen, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d0Cen = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                End If
                                            ElseIf timeDiff = "+001" Then
                                                ' firstD1Trk is the trackCount of the first
                                                ' non-winning same-surface race with +001.
                                                If firstD1Trk = "000" Then
                                                    firstD1Trk = trackCount.ToString("000")
                                                End If
                                                If trackCount <= 4 Then
                                                    Select Case trackCount
                                                        Case 4
                                                            d0Trk = Strings.Left(d0Trk, 12) & "999"
                                                            d1Trk = Strings.Left(d1Trk, 12) & aaa.ToString("000")
                                                            d2Trk = Strings.Left(d2Trk, 12) & "999"
                                                            d3Trk = Strings.Left(d3Trk, 12) & "999"
                                                        Case 3
                                                            d0Trk = Strings.Left(d0Trk, 8) & "999,000"
                                                            d1Trk = Strings.Left(d1Trk, 8) & aaa.ToString("000") & ",000"
                                                            d2Trk = Strings.Left(d2Trk, 8) & "999,000"
                                                            d3Trk = Strings.Left(d3Trk, 8) & "999,000"
                                                        Case 2
                                                            d0Trk = Strings.Left(d0Trk, 4) & "999,000,000"
                                                            d1Trk = Strings.Left(d1Trk, 4) & aaa.ToString("000") & ",000,000"
                                                            d2Trk = Strings.Left(d2Trk, 4) & "999,000,000"
                                                            d3Trk = Strings.Left(d3Trk, 4) & "999,000,000"
                                                        Case 1
                                                            d0Trk = "999,000,000,000"
                                                            d1Trk = aaa.ToString("000") & ",000,000,000"
                                                            d2Trk = "999,000,000,000"
                                                            d3Trk = "999,000,000,000"
                                                    End Select
                                                End If
                                                ' Class 01 races with +001 step only the three d1
                                                ' counters. d0, d2 and d3 in the Cls, Jyo and Cen
                                                ' groups get nothing for this race.
                                                If row2("KurasuNo") = "01" Then
                                                    If firstD1Cls = "000" Then
                                                        clsCount += 1
                                                        firstD1Cls = clsCount.ToString("000")
                                                        clsCount -= 1
                                                    End If
                                                    If firstD1Jyo = "000" Then
                                                        jyoCount += 1
                                                        firstD1Jyo = jyoCount.ToString("000")
                                                        jyoCount -= 1
                                                    End If
                                                    If firstD1Cen = "000" Then
                                                        cenCount += 1
                                                        firstD1Cen = cenCount.ToString("000")
                                                        cenCount -= 1
                                                    End If
                                                    ' Same pattern as d0ClsNo: one step per class 01
                                                    ' race with +001, with aaa written into the new
                                                    ' slot.
                                                    d1ClsNo += 1
                                                    If d1ClsNo <= 4 Then
                                                        Select Case d1ClsNo
                                                            Case 4
                                                                d1Cls = Strings.Left(d1Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d1Cls = Strings.Left(d1Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d1Cls = Strings.Left(d1Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d1Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    d1JyoNo += 1
                                                    If d1JyoNo <= 4 Then
                                                        Select Case d1JyoNo
                                                            Case 4
                                                                d1Jyo = Strings.Left(d1Jyo, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d1Jyo = Strings.Left(d1Jyo, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d1Jyo = Strings.Left(d1Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d1Jyo = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    d1CenNo += 1
                                                    If d1CenNo <= 4 Then
                                                        Select Case d1CenNo
                                                            Case 4
                                                                d1Cen = Strings.Left(d1Cen, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d1Cen = Strings.Left(d1Cen, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d1Cen = Strings.Left(d1Cen, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d1Cen = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                End If
                                            ElseIf timeDiff = "+002" Then
                                                ' firstD2Trk is the trackCount of the first
                                                ' non-winning same-surface race with +002.
                                                If firstD2Trk = "000" Then
                                                    firstD2Trk = trackCount.ToString("000")
                                                End If
                                                If trackCount <= 4 Then
                                                    Select Case trackCount
                                                        Case 4
                                                            d0Trk = Strings.Left(d0Trk, 12) & "999"
                                                            d1Trk = Strings.Left(d1Trk, 12) & "999"
                                                            d2Trk = Strings.Left(d2Trk, 12) & aaa.ToString("000")
                                                            d3Trk = Strings.Left(d3Trk, 12) & "999"
                                                        Case 3
                                                            d0Trk = Strings.Left(d0Trk, 8) & "999,000"
                                                            d1Trk = Strings.Left(d1Trk, 8) & "999,000"
                                                            d2Trk = Strings.Left(d2Trk, 8) & aaa.ToString("000") & ",000"
                                                            d3Trk = Strings.Left(d3Trk, 8) & "999,000"
                                                        Case 2
                                                            d0Trk = Strings.Left(d0Trk, 4) & "999,000,000"
                                                            d1Trk = Strings.Left(d1Trk, 4) & "999,000,000"
                                                            d2Trk = Strings.Left(d2Trk, 4) & aaa.ToString("000") & ",000,000"
                                                            d3Trk = Strings.Left(d3Trk, 4) & "999,000,000"
                                                        Case 1
                                                            d0Trk = "999,000,000,000"
                                                            d1Trk = "999,000,000,000"
                                                            d2Trk = aaa.ToString("000") & ",000,000,000"
                                                            d3Trk = "999,000,000,000"
                                                    End Select
                                                End If
                                                ' Class 01 races with +002 step only the three d2
                                                ' counters.
                                                If row2("KurasuNo") = "01" Then
                                                    If firstD2Cls = "000" Then
                                                        clsCount += 1
                                                        firstD2Cls = clsCount.ToString("000")
                                                        clsCount -= 1
                                                    End If
                                                    If firstD2Jyo = "000" Then
                                                        jyoCount += 1
                                                        firstD2Jyo = jyoCount.ToString("000")
                                                        jyoCount -= 1
                                                    End If
                                                    If firstD2Cen = "000" Then
                                                        cenCount += 1
                                                        firstD2Cen = cenCount.ToString("000")
                                                        cenCount -= 1
                                                    End If
                                                    ' d2ClsNo steps once per class 01 race with +002,
                                                    ' and aaa fills the slot it reaches.
                                                    d2ClsNo += 1
                                                    If d2ClsNo <= 4 Then
                                                        Select Case d2ClsNo
                                                            Case 4
                                                                d2Cls = Strings.Left(d2Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d2Cls = Strings.Left(d2Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d2Cls = Strings.Left(d2Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d2Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    d2JyoNo += 1
                                                    If d2JyoNo <= 4 Then
                                                        Select Case d2JyoNo
                                                            Case 4
                                                                d2Jyo = Strings.Left(d2Jyo, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d2Jyo = Strings.Left(d2Jyo, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d2Jyo = Strings.Left(d2Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d2Jyo = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    d2CenNo += 1
                                                    If d2CenNo <= 4 Then
                                                        Select Case d2CenNo
                                                            Case 4
                                                                d2Cen = Strings.Left(d2Cen, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d2Cen = Strings.Left(d2Cen, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d2Cen = Strings.Left(d2Cen, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d2Cen = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                End If
                                            ElseIf timeDiff = "+003" Then
                                                ' firstD3Trk is the trackCount of the first
                                                ' non-winning same-surface race with +003.
                                                If firstD3Trk = "000" Then
                                                    firstD3Trk = trackCount.ToString("000")
                                                End If
                                                If trackCount <= 4 Then
                                                    Select Case trackCount
                                                        Case 4
                                                            d0Trk = Strings.Left(d0Trk, 12) & "999"
                                                            d1Trk = Strings.Left(d1Trk, 12) & "999"
                                                            d2Trk = Strings.Left(d2Trk, 12) & "999"
                                                            d3Trk = Strings.Left(d3Trk, 12) & aaa.ToString("000")
                                                        Case 3
                                                            d0Trk = Strings.Left(d0Trk, 8) & "999,000"
                                                            d1Trk = Strings.Left(d1Trk, 8) & "999,000"
                                                            d2Trk = Strings.Left(d2Trk, 8) & "999,000"
                                                            d3Trk = Strings.Left(d3Trk, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            d0Trk = Strings.Left(d0Trk, 4) & "999,000,000"
                                                            d1Trk = Strings.Left(d1Trk, 4) & "999,000,000"
                                                            d2Trk = Strings.Left(d2Trk, 4) & "999,000,000"
                                                            d3Trk = Strings.Left(d3Trk, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            d0Trk = "999,000,000,000"
                                                            d1Trk = "999,000,000,000"
                                                            d2Trk = "999,000,000,000"
                                                            d3Trk = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                ' Class 01 races with +003 step only the three d3
                                                ' counters.
                                                If row2("KurasuNo") = "01" Then
                                                    If firstD3Cls = "000" Then
                                                        clsCount += 1
                                                        firstD3Cls = clsCount.ToString("000")
                                                        clsCount -= 1
                                                    End If
                                                    If firstD3Jyo = "000" Then
                                                        jyoCount += 1
                                                        firstD3Jyo = jyoCount.ToString("000")
                                                        jyoCount -= 1
                                                    End If
                                                    If firstD3Cen = "000" Then
                                                        cenCount += 1
                                                        firstD3Cen = cenCount.ToString("000")
                                                        cenCount -= 1
                                                    End If
                                                    ' d3ClsNo steps once per class 01 race with +003,
                                                    ' and aaa fills the slot it reaches.
                                                    d3ClsNo += 1
                                                    If d3ClsNo <= 4 Then
                                                        Select Case d3ClsNo
                                                            Case 4
                                                                d3Cls = Strings.Left(d3Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d3Cls = Strings.Left(d3Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d3Cls = Strings.Left(d3Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d3Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    d3JyoNo += 1
                                                    If d3JyoNo <= 4 Then
                                                        Select Case d3JyoNo
                                                            Case 4
                                                                d3Jyo = Strings.Left(d3Jyo, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d3Jyo = Strings.Left(d3Jyo, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d3Jyo = Strings.Left(d3Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d3Jyo = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    d3CenNo += 1
                                                    If d3CenNo <= 4 Then
                                                        Select Case d3CenNo
                                                            Case 4
                                                                d3Cen = Strings.Left(d3Cen, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d3Cen = Strings.Left(d3Cen, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d3Cen = Strings.Left(d3Cen, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d3Cen = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                End If
                                            Else
                                                ' Same-surface race with any other code: all four
                                                ' Trk margin strings get 999 in slot trackCount. A
                                                ' class 01 race in this case steps no Cls, Jyo or
                                                ' Cen margin counter.
                                                If trackCount <= 4 Then
                                                    Select Case trackCount
                                                        Case 4
                                                            d0Trk = Strings.Left(d0Trk, 12) & "999"
                                                            d1Trk = Strings.Left(d1Trk, 12) & "999"
                                                            d2Trk = Strings.Left(d2Trk, 12) & "999"
                                                            d3Trk = Strings.Left(d3Trk, 12) & "999"
                                                        Case 3
                                                            d0Trk = Strings.Left(d0Trk, 8) & "999,000"
                                                            d1Trk = Strings.Left(d1Trk, 8) & "999,000"
                                                            d2Trk = Strings.Left(d2Trk, 8) & "999,000"
                                                            d3Trk = Strings.Left(d3Trk, 8) & "999,000"
                                                        Case 2
                                                            d0Trk = Strings.Left(d0Trk, 4) & "999,000,000"
                                                            d1Trk = Strings.Left(d1Trk, 4) & "999,000,000"
                                                            d2Trk = Strings.Left(d2Trk, 4) & "999,000,000"
                                                            d3Trk = Strings.Left(d3Trk, 4) & "999,000,000"
                                                        Case 1
                                                            d0Trk = "999,000,000,000"
                                                            d1Trk = "999,000,000,000"
                                                            d2Trk = "999,000,000,000"
                                                            d3Trk = "999,000,000,000"
                                                    End Select
                                                End If
                                            End If
                                        End If

                                        ' Same-surface favourite: favTrk gets aaa and oddsTrk gets
                                        ' 999, as in the All series.
                                        If Rsp2(52) = "01" Then
                                            ' firstFavTrk is the trackCount of the most recent
                                            ' same-surface favourite run.
                                            If firstFavTrk = "000" Then
                                                firstFavTrk = trackCount.ToString("000")
                                            End If
                                            ' The Trk fav slot follows trackCount, like winTrk, so
                                            ' the slots of the Trk strings line up.
                                            If trackCount <= 4 Then
                                                Select Case trackCount
                                                    Case 4
                                                        favTrk = Strings.Left(favTrk, 12) & aaa.ToString("000")
                                                    Case 3
                                                        favTrk = Strings.Left(favTrk, 8) & aaa.ToString("000") & ",000"
                                                    Case 2
                                                        favTrk = Strings.Left(favTrk, 4) & aaa.ToString("000") & ",000,000"
                                                    Case 1
                                                        favTrk = aaa.ToString("000") & ",000,000,000"
                                                End Select
                                            End If
                                            ' A favourite in class 01 moves only the fav counters.
                                            ' oddsCls, oddsJyo and oddsCen get no slot for this
                                            ' race.
                                            If row2("KurasuNo") = "01" Then
                                                ' The fav markers for class 01 use the next
                                                ' clsCount, jyoCount and cenCount without stepping
                                                ' them, as for wins.
                                                If firstFavCls = "000" Then
                                                    clsCount += 1
                                                    firstFavCls = clsCount.ToString("000")
                                                    clsCount -= 1
                                                End If
                                                If firstFavJyo = "000" Then
                                                    jyoCount += 1
                                                    firstFavJyo = jyoCount.ToString("000")
                                                    jyoCount -= 1
                                                End If
                                                If firstFavCen = "000" Then
                                                    cenCount += 1
                                                    firstFavCen = cenCount.ToString("000")
                                                    cenCount -= 1
                                                End If
                                                ' favClsNo steps once per class 01 favourite run. A
                                                ' class 01 race that was not favourite leaves favCls
                                                ' untouched rather than writing 999.
                                                favClsNo += 1
                                                If favClsNo <= 4 Then
                                                    Select Case favClsNo
                                                        Case 4
                                                            favCls = Strings.Left(favCls, 12) & aaa.ToString("000")
                                                        Case 3
                                                            favCls = Strings.Left(favCls, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            favCls = Strings.Left(favCls, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            favCls = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                ' favJyoNo and favCenNo step here without the venue
                                                ' check.
                                                favJyoNo += 1
                                                If favJyoNo <= 4 Then
                                                    Select Case favJyoNo
                                                        Case 4
                                                            favJyo = Strings.Left(favJyo, 12) & aaa.ToString("000")
                                                        Case 3
                                                            favJyo = Strings.Left(favJyo, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            favJyo = Strings.Left(favJyo, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            favJyo = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                favCenNo += 1
                                                If favCenNo <= 4 Then
                                                    Select Case favCenNo
                                                        Case 4
                                                            favCen = Strings.Left(favCen, 12) & aaa.ToString("000")
                                                        Case 3
                                                            favCen = Strings.Left(favCen, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            favCen = Strings.Left(favCen, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            favCen = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                            End If
                                            ' A favourite is never recorded as short-priced in the
                                            ' Trk series.
                                            If trackCount <= 4 Then
                                                Select Case trackCount
                                                    Case 4
                                                        oddsTrk = Strings.Left(oddsTrk, 12) & "999"
                                                    Case 3
                                                        oddsTrk = Strings.Left(oddsTrk, 8) & "999,000"
                                                    Case 2
                                                        oddsTrk = Strings.Left(oddsTrk, 4) & "999,000,000"
                                                    Case 1
                                                        oddsTrk = "999,000,000,000"
                                                End Select
                                            End If
                                        Else
                                            ' Not favourite on the same surface: favTrk gets 999
                                            ' in slot trackCount before the odds test decides
                                            ' oddsTrk.
                                            If trackCount <= 4 Then
                                                Select Case trackCount
                                                    Case 4
                                                        favTrk = Strings.Left(favTrk, 12) & "999"
                                                    Case 3
                                                        favTrk = Strings.Left(favTrk, 8) & "999,000"
                                                    Case 2
                                                        favTrk = Strings.Left(favTrk, 4) & "999,000,000"
                                                    Case 1
                                                        favTrk = "999,000,000,000"
                                                End Select
                                            End If
                                            ' Same limit as in the All series: above zero and at
                                            ' most 3.9.
                                            If OudNum <> 0 AndAlso OudNum <= 3.9 Then
                                                ' firstOddsTrk is the trackCount of the first
                                                ' same-surface race that was short-priced and not
                                                ' favourite.
                                                If firstOddsTrk = "000" Then
                                                    firstOddsTrk = trackCount.ToString("000")
                                                End If
                                                If trackCount <= 4 Then
                                                    Select Case trackCount
                                                        Case 4
                                                            oddsTrk = Strings.Left(oddsTrk, 12) & aaa.ToString("000")
                                                        Case 3
                                                            oddsTrk = Strings.Left(oddsTrk, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            oddsTrk = Strings.Left(oddsTrk, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            oddsTrk = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                ' A short-priced class 01 race moves only the odds
                                                ' counters. favCls, favJyo and favCen get no slot
                                                ' for this race.
                                                If row2("KurasuNo") = "01" Then
                                                    ' Same next-index rule as the other class 01
                                                    ' markers: the counts are stepped, read and stepped
                                                    ' back.
                                                    If firstOddsCls = "000" Then
                                                        clsCount += 1
                                                        firstOddsCls = clsCount.ToString("000")
                                                        clsCount -= 1
                                                    End If
                                                    If firstOddsJyo = "000" Then
                                                        jyoCount += 1
                                                        firstOddsJyo = jyoCount.ToString("000")
                                                        jyoCount -= 1
                                                    End If
                                                    If firstOddsCen = "000" Then
                                                        cenCount += 1
                                                        firstOddsCen = cenCount.ToString("000")
                                                        cenCount -= 1
                                                    End If
                                                    ' oddsClsNo, oddsJyoNo and oddsCenNo step once per
                                                    ' short-priced, non-favourite class 01 race, and aaa
                                                    ' fills the slot each reaches.
                                                    oddsClsNo += 1
                                                    If oddsClsNo <= 4 Then
                                                        Select Case oddsClsNo
                                                            Case 4
                                                                oddsCls = Strings.Left(oddsCls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                oddsCls = Strings.Left(oddsCls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                oddsCls = Strings.Left(oddsCls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                oddsCls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    oddsJyoNo += 1
                                                    If oddsJyoNo <= 4 Then
                                                        Select Case oddsJyoNo
                                                            Case 4
                                                                oddsJyo = Strings.Left(oddsJyo, 12) & aaa.ToString("000")
                                                            Case 3
                                                                oddsJyo = Strings.Left(oddsJyo, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                oddsJyo = Strings.Left(oddsJyo, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                oddsJyo = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    oddsCenNo += 1
                                                    If oddsCenNo <= 4 Then
                                                        Select Case oddsCenNo
                                                            Case 4
                                                                oddsCen = Strings.Left(oddsCen, 12) & aaa.ToString("000")
                                                            Case 3
                                                                oddsCen = Strings.Left(oddsCen, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                oddsCen = Strings.Left(oddsCen, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                oddsCen = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                End If
                                            Else
                                                ' A same-surface race that is neither favourite nor
                                                ' short-priced gets 999 in oddsTrk.
                                                If trackCount <= 4 Then
                                                    Select Case trackCount
                                                        Case 4
                                                            oddsTrk = Strings.Left(oddsTrk, 12) & "999"
                                                        Case 3
                                                            oddsTrk = Strings.Left(oddsTrk, 8) & "999,000"
                                                        Case 2
                                                            oddsTrk = Strings.Left(oddsTrk, 4) & "999,000,000"
                                                        Case 1
                                                            oddsTrk = "999,000,000,000"
                                                    End Select
                                                End If
                                            End If
                                        End If

                                        ' Non-01 races on the same surface advance clsCount and
                                        ' all seven Cls slot counters together. Each Cls series
                                        ' then gets either aaa or 999 in the same slot for this
                                        ' race.
                                        If row2("KurasuNo") <> "01" Then
                                            ' clsCount counts only non-01 same-surface counted
                                            ' races. It is the value stored in the Cls markers for
                                            ' this branch.
                                            clsCount += 1
                                            ' Stepping all seven together puts this race into the
                                            ' same slot number of each Cls string only when the
                                            ' counters were equal beforehand. Class 01 races may
                                            ' already have moved some of them apart.
                                            winClsNo += 1
                                            favClsNo += 1
                                            oddsClsNo += 1
                                            d0ClsNo += 1
                                            d1ClsNo += 1
                                            d2ClsNo += 1
                                            d3ClsNo += 1

                                            ' A non-01 win uses clsCount directly; it was already
                                            ' advanced above, so the first non-01 race in this
                                            ' series is numbered 001.
                                            If kakuteiJyuni = "01" Then
                                                ' firstWinCls may already hold a next-index value
                                                ' set by a class 01 win. In that case this non-01
                                                ' win leaves it.
                                                If firstWinCls = "000" Then
                                                    firstWinCls = clsCount.ToString("000")
                                                End If
                                                ' Example: after one class 01 win, winClsNo is 1.
                                                ' The first non-01 win then steps it to 2 and fills
                                                ' slot 2 of winCls.
                                                If winClsNo <= 4 Then
                                                    Select Case winClsNo
                                                        Case 4
                                                            winCls = Strings.Left(winCls, 12) & aaa.ToString("000")
                                                        Case 3
                                                            winCls = Strings.Left(winCls, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            winCls = Strings.Left(winCls, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            winCls = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                ' A win gives 999 to all four margin slots of the
                                                ' Cls series.
                                                If d0ClsNo <= 4 Then
                                                    Select Case d0ClsNo
                                                        Case 4
                                                            d0Cls = Strings.Left(d0Cls, 12) & "999"
                                                        Case 3
                                                            d0Cls = Strings.Left(d0Cls, 8) & "999,000"
                                                        Case 2
                                                            d0Cls = Strings.Left(d0Cls, 4) & "999,000,000"
                                                        Case 1
                                                            d0Cls = "999,000,000,000"
                                                    End Select
                                                End If
                                                ' Each margin string uses its own counter here, so
                                                ' the 999 can land in different slot numbers across
                                                ' d0Cls to d3Cls.
                                                If d1ClsNo <= 4 Then
                                                    Select Case d1ClsNo
                                                        Case 4
                                                            d1Cls = Strings.Left(d1Cls, 12) & "999"
                                                        Case 3
                                                            d1Cls = Strings.Left(d1Cls, 8) & "999,000"
                                                        Case 2
                                                            d1Cls = Strings.Left(d1Cls, 4) & "999,000,000"
                                                        Case 1
                                                            d1Cls = "999,000,000,000"
                                                    End Select
                                                End If
                                                If d2ClsNo <= 4 Then
                                                    Select Case d2ClsNo
                                                        Case 4
                                                            d2Cls = Strings.Left(d2Cls, 12) & "999"
                                                        Case 3
                                                            d2Cls = Strings.Left(d2Cls, 8) & "999,000"
                                                        Case 2
                                                            d2Cls = Strings.Left(d2Cls, 4) & "999,000,000"
                                                        Case 1
                                                            d2Cls = "999,000,000,000"
                                                    End Select
                                                End If
                                                If d3ClsNo <= 4 Then
                                                    Select Case d3ClsNo
                                                        Case 4
                                                            d3Cls = Strings.Left(d3Cls, 12) & "999"
                                                        Case 3
                                                            d3Cls = Strings.Left(d3Cls, 8) & "999,000"
                                                        Case 2
                                                            d3Cls = Strings.Left(d3Cls, 4) & "999,000,000"
                                                        Case 1
                                                            d3Cls = "999,000,000,000"
                                                    End Select
                                                End If
                                            Else
                                                ' A non-01 race that did not win gets 999 in its
                                                ' winCls slot.
                                                If winClsNo <= 4 Then
                                                    ' A non-winning non-01 race writes winCls, so class
                                                    ' 01 losses leave gaps while non-01 losses leave
                                                    ' 999.
                                                    Select Case winClsNo
                                                        Case 4
                                                            winCls = Strings.Left(winCls, 12) & "999"
                                                        Case 3
                                                            winCls = Strings.Left(winCls, 8) & "999,000"
                                                        Case 2
                                                            winCls = Strings.Left(winCls, 4) & "999,000,000"
                                                        Case 1
                                                            winCls = "999,000,000,000"
                                                    End Select
                                                End If

                                                ' The timeDiff split in the Cls series mirrors the All
                                                ' series: aaa for the matching code, 999 for the
                                                ' other three.
                                                If timeDiff = "+000" Then
                                                    ' firstD0Cls may already hold a next-index value
                                                    ' from a class 01 +000 race, in which case it stays.
                                                    If firstD0Cls = "000" Then
                                                        firstD0Cls = clsCount.ToString("000")
                                                    End If
                                                    ' Example: d0ClsNo was 1 after a class 01 +000 race
                                                    ' and d1ClsNo was 0. A non-01 +000 race then writes
                                                    ' slot 2 of d0Cls and 999 into slot 1 of d1Cls.
                                                    If d0ClsNo <= 4 Then
                                                        Select Case d0ClsNo
                                                            Case 4
                                                                d0Cls = Strings.Left(d0Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d0Cls = Strings.Left(d0Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d0Cls = Strings.Left(d0Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d0Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    If d1ClsNo <= 4 Then
                                                        Select Case d1ClsNo
                                                            Case 4
                                                                d1Cls = Strings.Left(d1Cls, 12) & "999"
                                                            Case 3
                                                                d1Cls = Strings.Left(d1Cls, 8) & "999,000"
                                                            Case 2
                                                                d1Cls = Strings.Left(d1Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d1Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d2ClsNo <= 4 Then
                                                        Select Case d2ClsNo
                                                            Case 4
                                                                d2Cls = Strings.Left(d2Cls, 12) & "999"
                                                            Case 3
                                                                d2Cls = Strings.Left(d2Cls, 8) & "999,000"
                                                            Case 2
                                                                d2Cls = Strings.Left(d2Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d2Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d3ClsNo <= 4 Then
                                                        Select Case d3ClsNo
                                                            Case 4
                                                                d3Cls = Strings.Left(d3Cls, 12) & "999"
                                                            Case 3
                                                                d3Cls = Strings.Left(d3Cls, 8) & "999,000"
                                                            Case 2
                                                                d3Cls = Strings.Left(d3Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d3Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                ElseIf timeDiff = "+001" Then
                                                    ' The +001 case mirrors +000 in the Cls group, with
                                                    ' d1Cls taking aaa.
                                                    If firstD1Cls = "000" Then
                                                        firstD1Cls = clsCount.ToString("000")
                                                    End If
                                                    If d1ClsNo <= 4 Then
                                                        Select Case d1ClsNo
                                                            Case 4
                                                                d1Cls = Strings.Left(d1Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d1Cls = Strings.Left(d1Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d1Cls = Strings.Left(d1Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d1Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    If d0ClsNo <= 4 Then
                                                        Select Case d0ClsNo
                                                            Case 4
                                                                d0Cls = Strings.Left(d0Cls, 12) & "999"
                                                            Case 3
                                                                d0Cls = Strings.Left(d0Cls, 8) & "999,000"
                                                            Case 2
                                                                d0Cls = Strings.Left(d0Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d0Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d2ClsNo <= 4 Then
                                                        Select Case d2ClsNo
                                                            Case 4
                                                                d2Cls = Strings.Left(d2Cls, 12) & "999"
                                                            Case 3
                                                                d2Cls = Strings.Left(d2Cls, 8) & "999,000"
                                                            Case 2
                                                                d2Cls = Strings.Left(d2Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d2Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d3ClsNo <= 4 Then
                                                        Select Case d3ClsNo
                                                            Case 4
                                                                d3Cls = Strings.Left(d3Cls, 12) & "999"
                                                            Case 3
                                                                d3Cls = Strings.Left(d3Cls, 8) & "999,000"
                                                            Case 2
                                                                d3Cls = Strings.Left(d3Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d3Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                ElseIf timeDiff = "+002" Then
                                                    ' The +002 case mirrors +000 in the Cls group, with
                                                    ' d2Cls taking aaa.
                                                    If firstD2Cls = "000" Then
                                                        firstD2Cls = clsCount.ToString("000")
                                                    End If
                                                    If d2ClsNo <= 4 Then
                                                        Select Case d2ClsNo
                                                            Case 4
                                                                d2Cls = Strings.Left(d2Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d2Cls = Strings.Left(d2Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d2Cls = Strings.Left(d2Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d2Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    If d0ClsNo <= 4 Then
                                                        Select Case d0ClsNo
                                                            Case 4
                                                                d0Cls = Strings.Left(d0Cls, 12) & "999"
                                                            Case 3
                                                                d0Cls = Strings.Left(d0Cls, 8) & "999,000"
                                                            Case 2
                                                                d0Cls = Strings.Left(d0Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d0Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d1ClsNo <= 4 Then
                                                        Select Case d1ClsNo
                                                            Case 4
                                                                d1Cls = Strings.Left(d1Cls, 12) & "999"
                                                            Case 3
                                                                d1Cls = Strings.Left(d1Cls, 8) & "999,000"
                                                            Case 2
                                                                d1Cls = Strings.Left(d1Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d1Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d3ClsNo <= 4 Then
                                                        Select Case d3ClsNo
                                                            Case 4
                                                                d3Cls = Strings.Left(d3Cls, 12) & "999"
                                                            Case 3
                                                                d3Cls = Strings.Left(d3Cls, 8) & "999,000"
                                                            Case 2
                                                                d3Cls = Strings.Left(d3Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d3Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                ElseIf timeDiff = "+003" Then
                                                    ' The +003 case mirrors +000 in the Cls group, with
                                                    ' d3Cls taking aaa.
                                                    If firstD3Cls = "000" Then
                                                        firstD3Cls = clsCount.ToString("000")
                                                    End If
                                                    If d3ClsNo <= 4 Then
                                                        Select Case d3ClsNo
                                                            Case 4
                                                                d3Cls = Strings.Left(d3Cls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                d3Cls = Strings.Left(d3Cls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                d3Cls = Strings.Left(d3Cls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                d3Cls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    If d0ClsNo <= 4 Then
                                                        Select Case d0ClsNo
                                                            Case 4
                                                                d0Cls = Strings.Left(d0Cls, 12) & "999"
                                                            Case 3
                                                                d0Cls = Strings.Left(d0Cls, 8) & "999,000"
                                                            Case 2
                                                                d0Cls = Strings.Left(d0Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d0Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d1ClsNo <= 4 Then
                                                        Select Case d1ClsNo
                                                            Case 4
                                                                d1Cls = Strings.Left(d1Cls, 12) & "999"
                                                            Case 3
                                                                d1Cls = Strings.Left(d1Cls, 8) & "999,000"
                                                            Case 2
                                                                d1Cls = Strings.Left(d1Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d1Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d2ClsNo <= 4 Then
                                                        Select Case d2ClsNo
                                                            Case 4
                                                                d2Cls = Strings.Left(d2Cls, 12) & "999"
                                                            Case 3
                                                                d2Cls = Strings.Left(d2Cls, 8) & "999,000"
                                                            Case 2
                                                                d2Cls = Strings.Left(d2Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d2Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                Else
                                                    ' A timeDiff code outside +000 to +003 gives 999 to all
                                                    ' four Cls margin series.
                                                    If d0ClsNo <= 4 Then
                                                        ' Each of the four writes uses its own counter, so
                                                        ' the four 999s can go to different slot numbers.
                                                        Select Case d0ClsNo
                                                            Case 4
                                                                d0Cls = Strings.Left(d0Cls, 12) & "999"
                                                            Case 3
                                                                d0Cls = Strings.Left(d0Cls, 8) & "999,000"
                                                            Case 2
                                                                d0Cls = Strings.Left(d0Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d0Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d1ClsNo <= 4 Then
                                                        Select Case d1ClsNo
                                                            Case 4
                                                                d1Cls = Strings.Left(d1Cls, 12) & "999"
                                                            Case 3
                                                                d1Cls = Strings.Left(d1Cls, 8) & "999,000"
                                                            Case 2
                                                                d1Cls = Strings.Left(d1Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d1Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d2ClsNo <= 4 Then
                                                        Select Case d2ClsNo
                                                            Case 4
                                                                d2Cls = Strings.Left(d2Cls, 12) & "999"
                                                            Case 3
                                                                d2Cls = Strings.Left(d2Cls, 8) & "999,000"
                                                            Case 2
                                                                d2Cls = Strings.Left(d2Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d2Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d3ClsNo <= 4 Then
                                                        Select Case d3ClsNo
                                                            Case 4
                                                                d3Cls = Strings.Left(d3Cls, 12) & "999"
                                                            Case 3
                                                                d3Cls = Strings.Left(d3Cls, 8) & "999,000"
                                                            Case 2
                                                                d3Cls = Strings.Left(d3Cls, 4) & "999,000,000"
                                                            Case 1
                                                                d3Cls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                End If
                                            End If

                                            ' As elsewhere, fav and odds exclude each other: a
                                            ' favourite gets 999 in oddsCls.
                                            If Rsp2(52) = "01" Then
                                                ' firstFavCls may already hold a next-index value
                                                ' from a class 01 favourite run, in which case it
                                                ' stays.
                                                If firstFavCls = "000" Then
                                                    firstFavCls = clsCount.ToString("000")
                                                End If
                                                ' favClsNo was stepped with the rest of the group
                                                ' above, so this writes the slot for this race.
                                                If favClsNo <= 4 Then
                                                    Select Case favClsNo
                                                        Case 4
                                                            favCls = Strings.Left(favCls, 12) & aaa.ToString("000")
                                                        Case 3
                                                            favCls = Strings.Left(favCls, 8) & aaa.ToString("000") & ",000"
                                                        Case 2
                                                            favCls = Strings.Left(favCls, 4) & aaa.ToString("000") & ",000,000"
                                                        Case 1
                                                            favCls = aaa.ToString("000") & ",000,000,000"
                                                    End Select
                                                End If
                                                If oddsClsNo <= 4 Then
                                                    Select Case oddsClsNo
                                                        Case 4
                                                            oddsCls = Strings.Left(oddsCls, 12) & "999"
                                                        Case 3
                                                            oddsCls = Strings.Left(oddsCls, 8) & "999,000"
                                                        Case 2
                                                            oddsCls = Strings.Left(oddsCls, 4) & "999,000,000"
                                                        Case 1
                                                            oddsCls = "999,000,000,000"
                                                    End Select
                                                End If
                                            Else
                                                ' A non-favourite non-01 race fills favCls with 999
                                                ' in its slot.
                                                If favClsNo <= 4 Then
                                                    Select Case favClsNo
                                                        Case 4
                                                            favCls = Strings.Left(favCls, 12) & "999"
                                                        Case 3
                                                            favCls = Strings.Left(favCls, 8) & "999,000"
                                                        Case 2
                                                            favCls = Strings.Left(favCls, 4) & "999,000,000"
                                                        Case 1
                                                            favCls = "999,000,000,000"
                                                    End Select
                                                End If
                                                ' A race that is not favourite takes aaa in oddsCls
                                                ' only when its odds are above zero and at most 3.9;
                                                ' otherwise it takes 999.
                                                If OudNum <> 0 AndAlso OudNum <= 3.9 Then
                                                    ' firstOddsCls keeps any earlier value, including
                                                    ' one set by a class 01 race.
                                                    If firstOddsCls = "000" Then
                                                        firstOddsCls = clsCount.ToString("000")
                                                    End If
                                                    If oddsClsNo <= 4 Then
                                                        Select Case oddsClsNo
                                                            Case 4
                                                                oddsCls = Strings.Left(oddsCls, 12) & aaa.ToString("000")
                                                            Case 3
                                                                oddsCls = Strings.Left(oddsCls, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                oddsCls = Strings.Left(oddsCls, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                oddsCls = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                Else
                                                    ' Odds of zero or above 3.9 give 999 in oddsCls for
                                                    ' this race.
                                                    If oddsClsNo <= 4 Then
                                                        Select Case oddsClsNo
                                                            Case 4
                                                                oddsCls = Strings.Left(oddsCls, 12) & "999"
                                                            Case 3
                                                                oddsCls = Strings.Left(oddsCls, 8) & "999,000"
                                                            Case 2
                                                                oddsCls = Strings.Left(oddsCls, 4) & "999,000,000"
                                                            Case 1
                                                                oddsCls = "999,000,000,000"
                                                        End Select
                                                    End If
                                                End If
                                            End If

                                            ' JyoCD is read as text. A non-numeric code becomes
                                            ' 99, so that race is left out of the Jyo and Cen
                                            ' series instead of stopping the run.
                                            Dim jyoCode As String = CStr(row2("JyoCD"))
                                            ' jyoNo has no initializer, but both branches below
                                            ' assign it before the Select reads it.
                                            Dim jyoNo As Integer
                                            ' IsNumeric of an empty string is False, so an empty
                                            ' JyoCD also becomes 99.
                                            If IsNumeric(jyoCode) Then
                                                ' Leading zeros parse away, so 05 becomes 5.
                                                ' Example: JyoCD 05 gives 5, which the Select keeps
                                                ' as 5.
                                                jyoNo = Integer.Parse(jyoCode)
                                            Else
                                                ' 99 is the same value a real code of 99 maps to, so
                                                ' the two cases are treated alike below.
                                                jyoNo = 99
                                            End If
                                            ' Codes 1 to 10 keep their value, 0 becomes 100, 30 to
                                            ' 61 become 30, and 99 stays 99. Any other number (11
                                            ' to 29, 62 to 98, 100 and up) stops the run. Only 99
                                            ' and 30 matter below: 99 is left out of both the Jyo
                                            ' and Cen series, 30 only out of Cen.
                                            Select Case jyoNo
                                                Case 0
                                                    ' 100 differs from both 30 and 99, so a race with
                                                    ' code 0 stays in both the Jyo and the Cen group.
                                                    jyoNo = 100
                                                Case 1
                                                    jyoNo = 1
                                                Case 2
                                                    jyoNo = 2
                                                Case 3
                                                    jyoNo = 3
                                                Case 4
                                                    jyoNo = 4
                                                Case 5
                                                    jyoNo = 5
                                                Case 6
                                                    jyoNo = 6
                                                Case 7
                                                    jyoNo = 7
                                                Case 8
                                                    jyoNo = 8
                                                Case 9
                                                    jyoNo = 9
                                                Case 10
                                                    jyoNo = 10
                                                ' Example: JyoCD 45 becomes 30. The race enters the
                                                ' Jyo group but not the Cen group.
                                                Case 30 To 61
                                                    jyoNo = 30
                                                ' A race mapped to 99 enters neither the Jyo nor the
                                                ' Cen group, though it has already been counted in
                                                ' Cls.
                                                Case 99
                                                    jyoNo = 99
                                                ' Example: JyoCD 20 reaches this branch and stops
                                                ' the run with the venue message. Every insert of
                                                ' the run is discarded with the transaction.
                                                Case Else
                                                    Me.Cursor = Cursors.Default
                                                    MessageBox.Show("場エラー", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                    Buttyu()
                                                    System.GC.Collect()
                                                    Exit Sub
                                            End Select

                                            ' The Jyo series takes non-01 same-surface races whose
                                            ' mapped code is not 99. jyoCount and the seven Jyo
                                            ' slot counters advance together.
                                            If jyoNo <> 99 Then
                                                ' jyoCount counts non-01 same-surface counted races
                                                ' whose venue is not 99. It is the value stored in
                                                ' the Jyo markers here.
                                                jyoCount += 1
                                                winJyoNo += 1
                                                favJyoNo += 1
                                                oddsJyoNo += 1
                                                d0JyoNo += 1
                                                d1JyoNo += 1
                                                d2JyoNo += 1
                                                d3JyoNo += 1

                                                ' A win in the Jyo series gives aaa to winJyo and
                                                ' 999 to the four margin series.
                                                If kakuteiJyuni = "01" Then
                                                    ' firstWinJyo may already hold a next-index value
                                                    ' from a class 01 win, in which case this win leaves
                                                    ' it.
                                                    If firstWinJyo = "000" Then
                                                        firstWinJyo = jyoCount.ToString("000")
                                                    End If
                                                    ' winJyoNo was stepped above with the rest of the
                                                    ' group, so this fills the slot for this race.
                                                    If winJyoNo <= 4 Then
                                                        Select Case winJyoNo
                                                            Case 4
                                                                winJyo = Strings.Left(winJyo, 12) & aaa.ToString("000")
                                                            Case 3
                                                                winJyo = Strings.Left(winJyo, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                winJyo = Strings.Left(winJyo, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                winJyo = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    ' A win gives 999 to each Jyo margin string in the
                                                    ' slot its own counter now points at.
                                                    If d0JyoNo <= 4 Then
                                                        Select Case d0JyoNo
                                                            Case 4
                                                                d0Jyo = Strings.Left(d0Jyo, 12) & "999"
                                                            Case 3
                                                                d0Jyo = Strings.Left(d0Jyo, 8) & "999,000"
                                                            Case 2
                                                                d0Jyo = Strings.Left(d0Jyo, 4) & "999,000,000"
                                                            Case 1
                                                                d0Jyo = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d1JyoNo <= 4 Then
                                                        Select Case d1JyoNo
                                                            Case 4
                                                                d1Jyo = Strings.Left(d1Jyo, 12) & "999"
                                                            Case 3
                                                                d1Jyo = Strings.Left(d1Jyo, 8) & "999,000"
                                                            Case 2
                                                                d1Jyo = Strings.Left(d1Jyo, 4) & "999,000,000"
                                                            Case 1
                                                                d1Jyo = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d2JyoNo <= 4 Then
                                                        Select Case d2JyoNo
                                                            Case 4
                                                                d2Jyo = Strings.Left(d2Jyo, 12) & "999"
                                                            Case 3
                                                                d2Jyo = Strings.Left(d2Jyo, 8) & "999,000"
                                                            Case 2
                                                                d2Jyo = Strings.Left(d2Jyo, 4) & "999,000,000"
                                                            Case 1
                                                                d2Jyo = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    If d3JyoNo <= 4 Then
                                                        Select Case d3JyoNo
                                                            Case 4
                                                                d3Jyo = Strings.Left(d3Jyo, 12) & "999"
                                                            Case 3
                                                                d3Jyo = Strings.Left(d3Jyo, 8) & "999,000"
                                                            Case 2
                                                                d3Jyo = Strings.Left(d3Jyo, 4) & "999,000,000"
                                                            Case 1
                                                                d3Jyo = "999,000,000,000"
                                                        End Select
                                                    End If
                                                Else
                                                    ' A race that did not win gets 999 in winJyo, then
                                                    ' the timeDiff split decides the margin slots.
                                                    If winJyoNo <= 4 Then
                                                        ' A non-winning race in the Jyo group writes winJyo,
                                                        ' unlike a class 01 race that did not win.
                                                        Select Case winJyoNo
                                                            Case 4
                                                                winJyo = Strings.Left(winJyo, 12) & "999"
                                                            Case 3
                                                                winJyo = Strings.Left(winJyo, 8) & "999,000"
                                                            Case 2
                                                                winJyo = Strings.Left(winJyo, 4) & "999,000,000"
                                                            Case 1
                                                                winJyo = "999,000,000,000"
                                                        End Select
                                                    End If

                                                    ' The timeDiff split in the Jyo series mirrors the All
                                                    ' series.
                                                    If timeDiff = "+000" Then
                                                        ' firstD0Jyo keeps any earlier value, including a
                                                        ' next-index value set by a class 01 +000 race.
                                                        If firstD0Jyo = "000" Then
                                                            firstD0Jyo = jyoCount.ToString("000")
                                                        End If
                                                        If d0JyoNo <= 4 Then
                                                            Select Case d0JyoNo
                                                                Case 4
                                                                    d0Jyo = Strings.Left(d0Jyo, 12) & aaa.ToString("000")
                                                                Case 3
                                                                    d0Jyo = Strings.Left(d0Jyo, 8) & aaa.ToString("000") & ",000"
                                                                Case 2
                                                                    d0Jyo = Strings.Left(d0Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                                Case 1
                                                                    d0Jyo = aaa.ToString("000") & ",000,000,000"
                                                            End Select
                                                        End If
                                                        If d1JyoNo <= 4 Then
                                                            Select Case d1JyoNo
                                                                Case 4
                                                                    d1Jyo = Strings.Left(d1Jyo, 12) & "999"
                                                                Case 3
                                                                    d1Jyo = Strings.Left(d1Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d1Jyo = Strings.Left(d1Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d1Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d2JyoNo <= 4 Then
                                                            Select Case d2JyoNo
                                                                Case 4
                                                                    d2Jyo = Strings.Left(d2Jyo, 12) & "999"
                                                                Case 3
                                                                    d2Jyo = Strings.Left(d2Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d2Jyo = Strings.Left(d2Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d2Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d3JyoNo <= 4 Then
                                                            Select Case d3JyoNo
                                                                Case 4
                                                                    d3Jyo = Strings.Left(d3Jyo, 12) & "999"
                                                                Case 3
                                                                    d3Jyo = Strings.Left(d3Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d3Jyo = Strings.Left(d3Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d3Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    ElseIf timeDiff = "+001" Then
                                                        ' The +001 case mirrors +000 in the Jyo group, with
                                                        ' d1Jyo taking aaa.
                                                        If firstD1Jyo = "000" Then
                                                            firstD1Jyo = jyoCount.ToString("000")
                                                        End If
                                                        If d1JyoNo <= 4 Then
                                                            Select Case d1JyoNo
                                                                Case 4
                                                                    d1Jyo = Strings.Left(d1Jyo, 12) & aaa.ToString("000")
                                                                Case 3
                                                                    d1Jyo = Strings.Left(d1Jyo, 8) & aaa.ToString("000") & ",000"
                                                                Case 2
                                                                    d1Jyo = Strings.Left(d1Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                                Case 1
                                                                    d1Jyo = aaa.ToString("000") & ",000,000,000"
                                                            End Select
                                                        End If
                                                        If d0JyoNo <= 4 Then
                                                            Select Case d0JyoNo
                                                                Case 4
                                                                    d0Jyo = Strings.Left(d0Jyo, 12) & "999"
                                                                Case 3
                                                                    d0Jyo = Strings.Left(d0Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d0Jyo = Strings.Left(d0Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d0Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d2JyoNo <= 4 Then
                                                            Select Case d2JyoNo
                                                                Case 4
                                                                    d2Jyo = Strings.Left(d2Jyo, 12) & "999"
                                                                Case 3
                                                                    d2Jyo = Strings.Left(d2Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d2Jyo = Strings.Left(d2Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d2Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d3JyoNo <= 4 Then
                                                            Select Case d3JyoNo
                                                                Case 4
                                                                    d3Jyo = Strings.Left(d3Jyo, 12) & "999"
                                                                Case 3
                                                                    d3Jyo = Strings.Left(d3Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d3Jyo = Strings.Left(d3Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d3Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    ElseIf timeDiff = "+002" Then
                                                        ' The +002 case mirrors +000 in the Jyo group, with
                                                        ' d2Jyo taking aaa.
                                                        If firstD2Jyo = "000" Then
                                                            firstD2Jyo = jyoCount.ToString("000")
                                                        End If
                                                        If d2JyoNo <= 4 Then
                                                            Select Case d2JyoNo
                                                                Case 4
                                                                    d2Jyo = Strings.Left(d2Jyo, 12) & aaa.ToString("000")
                                                                Case 3
                                                                    d2Jyo = Strings.Left(d2Jyo, 8) & aaa.ToString("000") & ",000"
                                                                Case 2
                                                                    d2Jyo = Strings.Left(d2Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                                Case 1
                                                                    d2Jyo = aaa.ToString("000") & ",000,000,000"
                                                            End Select
                                                        End If
                                                        If d0JyoNo <= 4 Then
                                                            Select Case d0JyoNo
                                                                Case 4
                                                                    d0Jyo = Strings.Left(d0Jyo, 12) & "999"
                                                                Case 3
                                                                    d0Jyo = Strings.Left(d0Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d0Jyo = Strings.Left(d0Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d0Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d1JyoNo <= 4 Then
                                                            Select Case d1JyoNo
                                                                Case 4
                                                                    d1Jyo = Strings.Left(d1Jyo, 12) & "999"
                                                                Case 3
                                                                    d1Jyo = Strings.Left(d1Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d1Jyo = Strings.Left(d1Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d1Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d3JyoNo <= 4 Then
                                                            Select Case d3JyoNo
                                                                Case 4
                                                                    d3Jyo = Strings.Left(d3Jyo, 12) & "999"
                                                                Case 3
                                                                    d3Jyo = Strings.Left(d3Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d3Jyo = Strings.Left(d3Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d3Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    ElseIf timeDiff = "+003" Then
                                                        ' The +003 case mirrors +000 in the Jyo group, with
                                                        ' d3Jyo taking aaa.
                                                        If firstD3Jyo = "000" Then
                                                            firstD3Jyo = jyoCount.ToString("000")
                                                        End If
                                                        If d3JyoNo <= 4 Then
                                                            Select Case d3JyoNo
                                                                Case 4
                                                                    d3Jyo = Strings.Left(d3Jyo, 12) & aaa.ToString("000")
                                                                Case 3
                                                                    d3Jyo = Strings.Left(d3Jyo, 8) & aaa.ToString("000") & ",000"
                                                                Case 2
                                                                    d3Jyo = Strings.Left(d3Jyo, 4) & aaa.ToString("000") & ",000,000"
                                                                Case 1
                                                                    d3Jyo = aaa.ToString("000") & ",000,000,000"
                                                            End Select
                                                        End If
                                                        If d0JyoNo <= 4 Then
                                                            Select Case d0JyoNo
                                                                Case 4
                                                                    d0Jyo = Strings.Left(d0Jyo, 12) & "999"
                                                                Case 3
                                                                    d0Jyo = Strings.Left(d0Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d0Jyo = Strings.Left(d0Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d0Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d1JyoNo <= 4 Then
                                                            Select Case d1JyoNo
                                                                Case 4
                                                                    d1Jyo = Strings.Left(d1Jyo, 12) & "999"
                                                                Case 3
                                                                    d1Jyo = Strings.Left(d1Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d1Jyo = Strings.Left(d1Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d1Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d2JyoNo <= 4 Then
                                                            Select Case d2JyoNo
                                                                Case 4
                                                                    d2Jyo = Strings.Left(d2Jyo, 12) & "999"
                                                                Case 3
                                                                    d2Jyo = Strings.Left(d2Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d2Jyo = Strings.Left(d2Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d2Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    Else
                                                        ' Outside the four codes, the four Jyo margin
                                                        ' strings get 999, each in its own slot. Example: if
                                                        ' class 01 races left d0JyoNo at 3 and d1JyoNo at 2,
                                                        ' this race writes slot 3 of d0Jyo and slot 2 of
                                                        ' d1Jyo.
                                                        If d0JyoNo <= 4 Then
                                                            Select Case d0JyoNo
                                                                Case 4
                                                                    d0Jyo = Strings.Left(d0Jyo, 12) & "999"
                                                                Case 3
                                                                    d0Jyo = Strings.Left(d0Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d0Jyo = Strings.Left(d0Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d0Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d1JyoNo <= 4 Then
                                                            Select Case d1JyoNo
                                                                Case 4
                                                                    d1Jyo = Strings.Left(d1Jyo, 12) & "999"
                                                                Case 3
                                                                    d1Jyo = Strings.Left(d1Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d1Jyo = Strings.Left(d1Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d1Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d2JyoNo <= 4 Then
                                                            Select Case d2JyoNo
                                                                Case 4
                                                                    d2Jyo = Strings.Left(d2Jyo, 12) & "999"
                                                                Case 3
                                                                    d2Jyo = Strings.Left(d2Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d2Jyo = Strings.Left(d2Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d2Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d3JyoNo <= 4 Then
                                                            Select Case d3JyoNo
                                                                Case 4
                                                                    d3Jyo = Strings.Left(d3Jyo, 12) & "999"
                                                                Case 3
                                                                    d3Jyo = Strings.Left(d3Jyo, 8) & "999,000"
                                                                Case 2
                                                                    d3Jyo = Strings.Left(d3Jyo, 4) & "999,000,000"
                                                                Case 1
                                                                    d3Jyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    End If
                                                End If

                                                ' Favourite in the Jyo series: favJyo gets aaa and
                                                ' oddsJyo gets 999.
                                                If Rsp2(52) = "01" Then
                                                    ' firstFavJyo keeps any earlier value, including a
                                                    ' next-index value from a class 01 favourite run.
                                                    If firstFavJyo = "000" Then
                                                        firstFavJyo = jyoCount.ToString("000")
                                                    End If
                                                    If favJyoNo <= 4 Then
                                                        Select Case favJyoNo
                                                            Case 4
                                                                favJyo = Strings.Left(favJyo, 12) & aaa.ToString("000")
                                                            Case 3
                                                                favJyo = Strings.Left(favJyo, 8) & aaa.ToString("000") & ",000"
                                                            Case 2
                                                                favJyo = Strings.Left(favJyo, 4) & aaa.ToString("000") & ",000,000"
                                                            Case 1
                                                                favJyo = aaa.ToString("000") & ",000,000,000"
                                                        End Select
                                                    End If
                                                    If oddsJyoNo <= 4 Then
                                                        Select Case oddsJyoNo
                                                            Case 4
                                                                oddsJyo = Strings.Left(oddsJyo, 12) & "999"
                                                            Case 3
                                                                oddsJyo = Strings.Left(oddsJyo, 8) & "999,000"
                                                            Case 2
                                                                oddsJyo = Strings.Left(oddsJyo, 4) & "999,000,000"
                                                            Case 1
                                                                oddsJyo = "999,000,000,000"
                                                        End Select
                                                    End If
                                                Else
                                                    ' A non-favourite race in the Jyo group gets 999 in
                                                    ' favJyo before the odds test.
                                                    If favJyoNo <= 4 Then
                                                        Select Case favJyoNo
                                                            Case 4
                                                                favJyo = Strings.Left(favJyo, 12) & "999"
                                                            Case 3
                                                                favJyo = Strings.Left(favJyo, 8) & "999,000"
                                                            Case 2
                                                                favJyo = Strings.Left(favJyo, 4) & "999,000,000"
                                                            Case 1
                                                                favJyo = "999,000,000,000"
                                                        End Select
                                                    End If
                                                    ' Not favourite: oddsJyo gets aaa only when the odds
                                                    ' are above zero and at most 3.9.
                                                    If OudNum <> 0 AndAlso OudNum <= 3.9 Then
                                                        ' firstOddsJyo keeps any earlier value, including
                                                        ' one set by a class 01 race.
                                                        If firstOddsJyo = "000" Then
                                                            firstOddsJyo = jyoCount.ToString("000")
                                                        End If
                                                        If oddsJyoNo <= 4 Then
                                                            Select Case oddsJyoNo
                                                                Case 4
                                                                    oddsJyo = Strings.Left(oddsJyo, 12) & aaa.ToString("000")
                                                                Case 3
                                                                    oddsJyo = Strings.Left(oddsJyo, 8) & aaa.ToString("000") & ",000"
                                                                Case 2
                                                                    oddsJyo = Strings.Left(oddsJyo, 4) & aaa.ToString("000") & ",000,000"
                                                                Case 1
                                                                    oddsJyo = aaa.ToString("000") & ",000,000,000"
                                                            End Select
                                                        End If
                                                    Else
                                                        ' Odds of zero or above 3.9 give 999 in oddsJyo.
                                                        If oddsJyoNo <= 4 Then
                                                            Select Case oddsJyoNo
                                                                Case 4
                                                                    oddsJyo = Strings.Left(oddsJyo, 12) & "999"
                                                                Case 3
                                                                    oddsJyo = Strings.Left(oddsJyo, 8) & "999,000"
                                                                Case 2
                                                                    oddsJyo = Strings.Left(oddsJyo, 4) & "999,000,000"
                                                                Case 1
                                                                    oddsJyo = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    End If
                                                End If

                                                ' The Cen series is a subset of the Jyo series.
                                                ' Codes mapped to 30 (raw 30 to 61) are also left
                                                ' out here. Code 0, mapped to 100, is kept in both
                                                ' series.
                                                If jyoNo <> 30 Then
                                                    ' cenCount counts non-01 same-surface counted races
                                                    ' whose mapped venue is neither 99 nor 30. It is the
                                                    ' value stored in the Cen markers here.
                                                    cenCount += 1
                                                    winCenNo += 1
                                                    favCenNo += 1
                                                    oddsCenNo += 1
                                                    d0CenNo += 1
                                                    d1CenNo += 1
                                                    d2CenNo += 1
                                                    d3CenNo += 1

                                                    ' A win in the Cen series gives aaa to winCen and
                                                    ' 999 to the four margin series.
                                                    If kakuteiJyuni = "01" Then
                                                        ' firstWinCen keeps any next-index value already set
                                                        ' by a class 01 win.
                                                        If firstWinCen = "000" Then
                                                            firstWinCen = cenCount.ToString("000")
                                                        End If
                                                        ' winCenNo was stepped above with the rest of the
                                                        ' group, so this fills the slot for this race.
                                                        If winCenNo <= 4 Then
                                                            Select Case winCenNo
                                                                Case 4
                                                                    winCen = Strings.Left(winCen, 12) & aaa.ToString("000")
                                                                Case 3
                                                                    winCen = Strings.Left(winCen, 8) & aaa.ToString("000") & ",000"
                                                                Case 2
                                                                    winCen = Strings.Left(winCen, 4) & aaa.ToString("000") & ",000,000"
                                                                Case 1
                                                                    winCen = aaa.ToString("000") & ",000,000,000"
                                                            End Select
                                                        End If
                                                        ' A win gives 999 to each Cen margin string in the
                                                        ' slot its own counter points at.
                                                        If d0CenNo <= 4 Then
                                                            Select Case d0CenNo
                                                                Case 4
                                                                    d0Cen = Strings.Left(d0Cen, 12) & "999"
                                                                Case 3
                                                                    d0Cen = Strings.Left(d0Cen, 8) & "999,000"
                                                                Case 2
                                                                    d0Cen = Strings.Left(d0Cen, 4) & "999,000,000"
                                                                Case 1
                                                                    d0Cen = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d1CenNo <= 4 Then
                                                            Select Case d1CenNo
                                                                Case 4
                                                                    d1Cen = Strings.Left(d1Cen, 12) & "999"
                                                                Case 3
                                                                    d1Cen = Strings.Left(d1Cen, 8) & "999,000"
                                                                Case 2
                                                                    d1Cen = Strings.Left(d1Cen, 4) & "999,000,000"
                                                                Case 1
                                                                    d1Cen = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d2CenNo <= 4 Then
                                                            Select Case d2CenNo
                                                                Case 4
                                                                    d2Cen = Strings.Left(d2Cen, 12) & "999"
                                                                Case 3
                                                                    d2Cen = Strings.Left(d2Cen, 8) & "999,000"
                                                                Case 2
                                                                    d2Cen = Strings.Left(d2Cen, 4) & "999,000,000"
                                                                Case 1
                                                                    d2Cen = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        If d3CenNo <= 4 Then
                                                            Select Case d3CenNo
                                                                Case 4
                                                                    d3Cen = Strings.Left(d3Cen, 12) & "999"
                                                                Case 3
                                                                    d3Cen = Strings.Left(d3Cen, 8) & "999,000"
                                                                Case 2
                                                                    d3Cen = Strings.Left(d3Cen, 4) & "999,000,000"
                                                                Case 1
                                                                    d3Cen = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    Else
                                                        ' A race that did not win gets 999 in winCen, then
                                                        ' the timeDiff split decides the margin slots.
                                                        If winCenNo <= 4 Then
                                                            ' A non-winning race in the Cen group writes winCen
                                                            ' with 999.
                                                            Select Case winCenNo
                                                                Case 4
                                                                    winCen = Strings.Left(winCen, 12) & "999"
                                                                Case 3
                                                                    winCen = Strings.Left(winCen, 8) & "999,000"
                                                                Case 2
                                                                    winCen = Strings.Left(winCen, 4) & "999,000,000"
                                                                Case 1
                                                                    winCen = "999,000,000,000"
                                                            End Select
                                                        End If

                                                        ' The timeDiff split in the Cen series mirrors the All
                                                        ' series.
                                                        If timeDiff = "+000" Then
                                                            ' firstD0Cen keeps any earlier value, including a
                                                            ' next-index value from a class 01 +000 race.
                                                            If firstD0Cen = "000" Then
                                                                firstD0Cen = cenCount.ToString("000")
                                                            End If
                                                            If d0CenNo <= 4 Then
                                                                Select Case d0CenNo
                                                                    Case 4
                                                                        d0Cen = Strings.Left(d0Cen, 12) & aaa.ToString("000")
                                                                    Case 3
                                                                        d0Cen = Strings.Left(d0Cen, 8) & aaa.ToString("000") & ",000"
                                                                    Case 2
                                                                        d0Cen = Strings.Left(d0Cen, 4) & aaa.ToString("000") & ",000,000"
                                                                    Case 1
                                                                        d0Cen = aaa.ToString("000") & ",000,000,000"
                                                                End Select
                                                            End If
                                                            If d1CenNo <= 4 Then
                                                                Select Case d1CenNo
                                                                    Case 4
                                                                        d1Cen = Strings.Left(d1Cen, 12) & "999"
                                                                    Case 3
                                                                        d1Cen = Strings.Left(d1Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d1Cen = Strings.Left(d1Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d1Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d2CenNo <= 4 Then
                                                                Select Case d2CenNo
                                                                    Case 4
                                                                        d2Cen = Strings.Left(d2Cen, 12) & "999"
                                                                    Case 3
                                                                        d2Cen = Strings.Left(d2Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d2Cen = Strings.Left(d2Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d2Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d3CenNo <= 4 Then
                                                                Select Case d3CenNo
                                                                    Case 4
                                                                        d3Cen = Strings.Left(d3Cen, 12) & "999"
                                                                    Case 3
                                                                        d3Cen = Strings.Left(d3Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d3Cen = Strings.Left(d3Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d3Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                        ElseIf timeDiff = "+001" Then
                                                            ' The +001 case mirrors +000 in the Cen group, with
                                                            ' d1Cen taking aaa.
                                                            If firstD1Cen = "000" Then
                                                                firstD1Cen = cenCount.ToString("000")
                                                            End If
                                                            If d1CenNo <= 4 Then
                                                                Select Case d1CenNo
                                                                    Case 4
                                                                        d1Cen = Strings.Left(d1Cen, 12) & aaa.ToString("000")
                                                                    Case 3
                                                                        d1Cen = Strings.Left(d1Cen, 8) & aaa.ToString("000") & ",000"
                                                                    Case 2
                                                                        d1Cen = Strings.Left(d1Cen, 4) & aaa.ToString("000") & ",000,000"
                                                                    Case 1
                                                                        d1Cen = aaa.ToString("000") & ",000,000,000"
                                                                End Select
                                                            End If
                                                            If d0CenNo <= 4 Then
                                                                Select Case d0CenNo
                                                                    Case 4
                                                                        d0Cen = Strings.Left(d0Cen, 12) & "999"
                                                                    Case 3
                                                                        d0Cen = Strings.Left(d0Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d0Cen = Strings.Left(d0Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d0Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d2CenNo <= 4 Then
                                                                Select Case d2CenNo
                                                                    Case 4
                                                                        d2Cen = Strings.Left(d2Cen, 12) & "999"
                                                                    Case 3
                                                                        d2Cen = Strings.Left(d2Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d2Cen = Strings.Left(d2Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d2Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d3CenNo <= 4 Then
                                                                Select Case d3CenNo
                                                                    Case 4
                                                                        d3Cen = Strings.Left(d3Cen, 12) & "999"
                                                                    Case 3
                                                                        d3Cen = Strings.Left(d3Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d3Cen = Strings.Left(d3Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d3Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                        ElseIf timeDiff = "+002" Then
                                                            ' The +002 case mirrors +000 in the Cen group, with
                                                            ' d2Cen taking aaa.
                                                            If firstD2Cen = "000" Then
                                                                firstD2Cen = cenCount.ToString("000")
                                                            End If
                                                            If d2CenNo <= 4 Then
                                                                Select Case d2CenNo
                                                                    Case 4
                                                                        d2Cen = Strings.Left(d2Cen, 12) & aaa.ToString("000")
                                                                    Case 3
                                                                        d2Cen = Strings.Left(d2Cen, 8) & aaa.ToString("000") & ",000"
                                                                    Case 2
                                                                        d2Cen = Strings.Left(d2Cen, 4) & aaa.ToString("000") & ",000,000"
                                                                    Case 1
                                                                        d2Cen = aaa.ToString("000") & ",000,000,000"
                                                                End Select
                                                            End If
                                                            If d0CenNo <= 4 Then
                                                                Select Case d0CenNo
                                                                    Case 4
                                                                        d0Cen = Strings.Left(d0Cen, 12) & "999"
                                                                    Case 3
                                                                        d0Cen = Strings.Left(d0Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d0Cen = Strings.Left(d0Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d0Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d1CenNo <= 4 Then
                                                                Select Case d1CenNo
                                                                    Case 4
                                                                        d1Cen = Strings.Left(d1Cen, 12) & "999"
                                                                    Case 3
                                                                        d1Cen = Strings.Left(d1Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d1Cen = Strings.Left(d1Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d1Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d3CenNo <= 4 Then
                                                                Select Case d3CenNo
                                                                    Case 4
                                                                        d3Cen = Strings.Left(d3Cen, 12) & "999"
                                                                    Case 3
                                                                        d3Cen = Strings.Left(d3Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d3Cen = Strings.Left(d3Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d3Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                        ElseIf timeDiff = "+003" Then
                                                            ' The +003 case mirrors +000 in the Cen group, with
                                                            ' d3Cen taking aaa.
                                                            If firstD3Cen = "000" Then
                                                                firstD3Cen = cenCount.ToString("000")
                                                            End If
                                                            If d3CenNo <= 4 Then
                                                                Select Case d3CenNo
                                                                    Case 4
                                                                        d3Cen = Strings.Left(d3Cen, 12) & aaa.ToString("000")
                                                                    Case 3
                                                                        d3Cen = Strings.Left(d3Cen, 8) & aaa.ToString("000") & ",000"
                                                                    Case 2
                                                                        d3Cen = Strings.Left(d3Cen, 4) & aaa.ToString("000") & ",000,000"
                                                                    Case 1
                                                                        d3Cen = aaa.ToString("000") & ",000,000,000"
                                                                End Select
                                                            End If
                                                            If d0CenNo <= 4 Then
                                                                Select Case d0CenNo
                                                                    Case 4
                                                                        d0Cen = Strings.Left(d0Cen, 12) & "999"
                                                                    Case 3
                                                                        d0Cen = Strings.Left(d0Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d0Cen = Strings.Left(d0Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d0Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d1CenNo <= 4 Then
                                                                Select Case d1CenNo
                                                                    Case 4
                                                                        d1Cen = Strings.Left(d1Cen, 12) & "999"
                                                                    Case 3
                                                                        d1Cen = Strings.Left(d1Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d1Cen = Strings.Left(d1Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d1Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d2CenNo <= 4 Then
                                                                Select Case d2CenNo
                                                                    Case 4
                                                                        d2Cen = Strings.Left(d2Cen, 12) & "999"
                                                                    Case 3
                                                                        d2Cen = Strings.Left(d2Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d2Cen = Strings.Left(d2Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d2Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                        Else
                                                            ' Outside the four codes, each Cen margin string
                                                            ' gets 999 in the slot its own counter points at.
                                                            If d0CenNo <= 4 Then
                                                                Select Case d0CenNo
                                                                    Case 4
                                                                        d0Cen = Strings.Left(d0Cen, 12) & "999"
                                                                    Case 3
                                                                        d0Cen = Strings.Left(d0Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d0Cen = Strings.Left(d0Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d0Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d1CenNo <= 4 Then
                                                                Select Case d1CenNo
                                                                    Case 4
                                                                        d1Cen = Strings.Left(d1Cen, 12) & "999"
                                                                    Case 3
                                                                        d1Cen = Strings.Left(d1Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d1Cen = Strings.Left(d1Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d1Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d2CenNo <= 4 Then
                                                                Select Case d2CenNo
                                                                    Case 4
                                                                        d2Cen = Strings.Left(d2Cen, 12) & "999"
                                                                    Case 3
                                                                        d2Cen = Strings.Left(d2Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d2Cen = Strings.Left(d2Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d2Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                            If d3CenNo <= 4 Then
                                                                Select Case d3CenNo
                                                                    Case 4
                                                                        d3Cen = Strings.Left(d3Cen, 12) & "999"
                                                                    Case 3
                                                                        d3Cen = Strings.Left(d3Cen, 8) & "999,000"
                                                                    Case 2
                                                                        d3Cen = Strings.Left(d3Cen, 4) & "999,000,000"
                                                                    Case 1
                                                                        d3Cen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                        End If
                                                    End If

                                                    ' Favourite in the Cen series: favCen gets aaa and
                                                    ' oddsCen gets 999.
                                                    If Rsp2(52) = "01" Then
                                                        ' firstFavCen keeps any earlier value, including one
                                                        ' set by a class 01 favourite run.
                                                        If firstFavCen = "000" Then
                                                            firstFavCen = cenCount.ToString("000")
                                                        End If
                                                        If favCenNo <= 4 Then
                                                            Select Case favCenNo
                                                                Case 4
                                                                    favCen = Strings.Left(favCen, 12) & aaa.ToString("000")
                                                                Case 3
                                                                    favCen = Strings.Left(favCen, 8) & aaa.ToString("000") & ",000"
                                                                Case 2
                                                                    favCen = Strings.Left(favCen, 4) & aaa.ToString("000") & ",000,000"
                                                                Case 1
                                                                    favCen = aaa.ToString("000") & ",000,000,000"
                                                            End Select
                                                        End If
                                                        If oddsCenNo <= 4 Then
                                                            Select Case oddsCenNo
                                                                Case 4
                                                                    oddsCen = Strings.Left(oddsCen, 12) & "999"
                                                                Case 3
                                                                    oddsCen = Strings.Left(oddsCen, 8) & "999,000"
                                                                Case 2
                                                                    oddsCen = Strings.Left(oddsCen, 4) & "999,000,000"
                                                                Case 1
                                                                    oddsCen = "999,000,000,000"
                                                            End Select
                                                        End If
                                                    Else
                                                        ' A non-favourite race in the Cen group gets 999 in
                                                        ' favCen before the odds test.
                                                        If favCenNo <= 4 Then
                                                            Select Case favCenNo
                                                                Case 4
                                                                    favCen = Strings.Left(favCen, 12) & "999"
                                                                Case 3
                                                                    favCen = Strings.Left(favCen, 8) & "999,000"
                                                                Case 2
                                                                    favCen = Strings.Left(favCen, 4) & "999,000,000"
                                                                Case 1
                                                                    favCen = "999,000,000,000"
                                                            End Select
                                                        End If
                                                        ' Not favourite: oddsCen gets aaa only when the odds
                                                        ' are above zero and at most 3.9.
                                                        If OudNum <> 0 AndAlso OudNum <= 3.9 Then
                                                            ' firstOddsCen keeps any earlier value, including
                                                            ' one set by a class 01 race.
                                                            If firstOddsCen = "000" Then
                                                                firstOddsCen = cenCount.ToString("000")
                                                            End If
                                                            If oddsCenNo <= 4 Then
                                                                Select Case oddsCenNo
                                                                    Case 4
                                                                        oddsCen = Strings.Left(oddsCen, 12) & aaa.ToString("000")
                                                                    Case 3
                                                                        oddsCen = Strings.Left(oddsCen, 8) & aaa.ToString("000") & ",000"
                                                                    Case 2
                                                                        oddsCen = Strings.Left(oddsCen, 4) & aaa.ToString("000") & ",000,000"
                                                                    Case 1
                                                                        oddsCen = aaa.ToString("000") & ",000,000,000"
                                                                End Select
                                                            End If
                                                        Else
                                                            ' Odds of zero or above 3.9 give 999 in oddsCen.
                                                            If oddsCenNo <= 4 Then
                                                                Select Case oddsCenNo
                                                                    Case 4
                                                                        oddsCen = Strings.Left(oddsCen, 12) & "999"
                                                                    Case 3
                                                                        oddsCen = Strings.Left(oddsCen, 8) & "999,000"
                                                                    Case 2
                                                                        oddsCen = Strings.Left(oddsCen, 4) & "999,000,000"
                                                                    Case 1
                                                                        oddsCen = "999,000,000,000"
                                                                End Select
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' timeDiff is declared inside this block and given a new value on
                                ' every counted pass, so clearing it does not affect later rows.
                                timeDiff = ""
                                timeDiff = Nothing
                            End If

                            ' firstList has 39 fields. First come 35 markers: win, d0, d1, d2, d3,
                            ' fav and odds, each by All, Trk, Cls, Jyo and Cen. Then come
                            ' firstWinCls01, firstSecondCls01, firstWinSp and the five-character
                            ' firstWinSpKurasu. It is rebuilt on every row, so the value left
                            ' after the loop reflects all rows.
                            firstList = firstWinAll & "," & firstWinTrk & "," & firstWinCls & "," & firstWinJyo & "," & firstWinCen & "," & firstD0All & "," & firstD0Trk & "," & firstD0Cls & "," & firstD0Jyo & "," & firstD0Cen & "," & firstD1All & "," & firstD1Trk & "," & firstD1Cls & "," & firstD1Jyo & "," & firstD1Cen & "," & firstD2All & "," & firstD2Trk & "," & firstD2Cls & "," & firstD2Jyo & "," & firstD2Cen & "," & firstD3All & "," & firstD3Trk & "," & firstD3Cls & "," & firstD3Jyo & "," & firstD3Cen & "," & firstFavAll & "," & firstFavTrk & "," & firstFavCls & "," & firstFavJyo & "," & firstFavCen & "," & firstOddsAll & "," & firstOddsTrk & "," & firstOddsCls & "," & firstOddsJyo & "," & firstOddsCen & "," & firstWinCls01 & "," & firstSecondCls01 & "," & firstWinSp & "," & firstWinSpKurasu
                            ' slotList holds 35 slot strings of four fields each, 140
                            ' comma-separated fields in all. They follow the same category order
                            ' as the first 35 fields of firstList.
                            slotList = winAll & "," & winTrk & "," & winCls & "," & winJyo & "," & winCen & "," & d0All & "," & d0Trk & "," & d0Cls & "," & d0Jyo & "," & d0Cen & "," & d1All & "," & d1Trk & "," & d1Cls & "," & d1Jyo & "," & d1Cen & "," & d2All & "," & d2Trk & "," & d2Cls & "," & d2Jyo & "," & d2Cen & "," & d3All & "," & d3Trk & "," & d3Cls & "," & d3Jyo & "," & d3Cen & "," & favAll & "," & favTrk & "," & favCls & "," & favJyo & "," & favCen & "," & oddsAll & "," & oddsTrk & "," & oddsCls & "," & oddsJyo & "," & oddsCen

                            ' Mid from character 4 for 5 characters cuts minutes and seconds out
                            ' of an hh:mm:ss text: 00:03:27.1234567 shows 03:27. Hours are not
                            ' shown, so 01:02:03 also shows 02:03.
                            Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                            ' DoEvents lets the label repaint while this loop holds the UI thread.
                            ' It runs once per past row in each of the two loops.
                            Application.DoEvents()

                            ' These locals are declared inside the loop body and assigned again on
                            ' the next pass.
                            d2st = Nothing
                            Rtex4 = ""
                            Rtex4 = Nothing
                            ' ReDim to one element, then Nothing, drops the split array before the
                            ' next row is split.
                            ReDim Rsp4(0)
                            Rsp4 = Nothing
                            Rtex1 = ""
                            Rtex1 = Nothing
                            Rtex2 = ""
                            Rtex2 = Nothing
                            Rtex3 = ""
                            Rtex3 = Nothing
                            ReDim Rsp2(0)
                            Rsp2 = Nothing
                        Next

                        ' Clearing these after the lists are built does not change firstList or
                        ' slotList, and the Dim lines with initial values give the next horse
                        ' fresh defaults.
                        winAll = ""
                        winTrk = ""
                        winCls = ""
                        winJyo = ""
                        winCen = ""
                        ' The next horse's Dim lines give these strings fresh initial values, so
                        ' this clearing does not affect the next horse's result.
                        winAll = Nothing
                        winTrk = Nothing
                        winCls = Nothing
                        winJyo = Nothing
                        winCen = Nothing
                        d0All = ""
                        d0Trk = ""
                        d0Cls = ""
                        d0Jyo = ""
                        d0Cen = ""
                        d0All = Nothing
                        d0Trk = Nothing
                        d0Cls = Nothing
                        d0Jyo = Nothing
                        d0Cen = Nothing
                        d1All = ""
                        d1Trk = ""
                        d1Cls = ""
                        d1Jyo = ""
                        d1Cen = ""
                        d1All = Nothing
                        d1Trk = Nothing
                        d1Cls = Nothing
                        d1Jyo = Nothing
                        d1Cen = Nothing
                        d2All = ""
                        d2Trk = ""
                        d2Cls = ""
                        d2Jyo = ""
                        d2Cen = ""
                        d2All = Nothing
                        d2Trk = Nothing
                        d2Cls = Nothing
                        d2Jyo = Nothing
                        d2Cen = Nothing
                        d3All = ""
                        d3Trk = ""
                        d3Cls = ""
                        d3Jyo = ""
                        d3Cen = ""
                        d3All = Nothing
                        d3Trk = Nothing
                        d3Cls = Nothing
                        d3Jyo = Nothing
                        d3Cen = Nothing
                        favAll = ""
                        favTrk = ""
                        favCls = ""
                        favJyo = ""
                        favCen = ""
                        favAll = Nothing
                        favTrk = Nothing
                        favCls = Nothing
                        favJyo = Nothing
                        favCen = Nothing
                        oddsAll = ""
                        oddsTrk = ""
                        oddsCls = ""
                        oddsJyo = ""
                        oddsCen = ""
                        oddsAll = Nothing
                        oddsTrk = Nothing
                        oddsCls = Nothing
                        oddsJyo = Nothing
                        oddsCen = Nothing

                        ' The counters live outside the horse loop, so they must be zeroed here.
                        ' Without this, counts and slot positions would carry over to the next
                        ' horse.
                        allCount = 0
                        trackCount = 0
                        clsCount = 0
                        jyoCount = 0
                        cenCount = 0
                        ' The No counters must be reset with the counts. Otherwise the next
                        ' horse's Cls, Jyo and Cen strings would start part-way through, or
                        ' already be full.
                        winClsNo = 0
                        winJyoNo = 0
                        winCenNo = 0
                        favClsNo = 0
                        favJyoNo = 0
                        favCenNo = 0
                        oddsClsNo = 0
                        oddsJyoNo = 0
                        oddsCenNo = 0
                        ' The d counters are reset with the others. Keep this block in step with
                        ' the declarations at the top of the method.
                        d0ClsNo = 0
                        d1ClsNo = 0
                        d2ClsNo = 0
                        d3ClsNo = 0
                        d0JyoNo = 0
                        d1JyoNo = 0
                        d2JyoNo = 0
                        d3JyoNo = 0
                        d0CenNo = 0
                        d1CenNo = 0
                        d2CenNo = 0
                        d3CenNo = 0

                        ' The first... markers are also set back to 000 by their Dim lines at the
                        ' start of the next horse. Their reset therefore does not depend on these
                        ' lines.
                        firstWinAll = ""
                        firstWinTrk = ""
                        firstWinCls = ""
                        firstWinJyo = ""
                        firstWinCen = ""
                        firstWinAll = Nothing
                        firstWinTrk = Nothing
                        firstWinCls = Nothing
                        firstWinJyo = Nothing
                        firstWinCen = Nothing
                        firstD0All = ""
                        firstD0Trk = ""
                        firstD0Cls = ""
                        firstD0Jyo = ""
                        firstD0Cen = ""
                        firstD0All = Nothing
                        firstD0Trk = Nothing
                        firstD0Cls = Nothing
                        firstD0Jyo = Nothing
                        firstD0Cen = Nothing
                        firstD1All = ""
                        firstD1Trk = ""
                        firstD1Cls = ""
                        firstD1Jyo = ""
                        firstD1Cen = ""
                        firstD1All = Nothing
                        firstD1Trk = Nothing
                        firstD1Cls = Nothing
                        firstD1Jyo = Nothing
                        firstD1Cen = Nothing
                        firstD2All = ""
                        firstD2Trk = ""
                        firstD2Cls = ""
                        firstD2Jyo = ""
                        firstD2Cen = ""
                        firstD2All = Nothing
                        firstD2Trk = Nothing
                        firstD2Cls = Nothing
                        firstD2Jyo = Nothing
                        firstD2Cen = Nothing
                        firstD3All = ""
                        firstD3Trk = ""
                        firstD3Cls = ""
                        firstD3Jyo = ""
                        firstD3Cen = ""
                        firstD3All = Nothing
                        firstD3Trk = Nothing
                        firstD3Cls = Nothing
                        firstD3Jyo = Nothing
                        firstD3Cen = Nothing
                        firstFavAll = ""
                        firstFavTrk = ""
                        firstFavCls = ""
                        firstFavJyo = ""
                        firstFavCen = ""
                        firstFavAll = Nothing
                        firstFavTrk = Nothing
                        firstFavCls = Nothing
                        firstFavJyo = Nothing
                        firstFavCen = Nothing
                        firstOddsAll = ""
                        firstOddsTrk = ""
                        firstOddsCls = ""
                        firstOddsJyo = ""
                        firstOddsCen = ""
                        firstOddsAll = Nothing
                        firstOddsTrk = Nothing
                        firstOddsCls = Nothing
                        firstOddsJyo = Nothing
                        firstOddsCen = Nothing
                        ' The next horse's Dim lines reset firstWinSp to 000 and firstWinSpKurasu
                        ' to 00000.
                        firstWinSp = ""
                        firstWinSpKurasu = ""
                        firstWinSp = Nothing
                        firstWinSpKurasu = Nothing
                        ' The next horse's Dim lines reset both class 01 markers to 000.
                        firstWinCls01 = ""
                        firstSecondCls01 = ""
                        firstWinCls01 = Nothing
                        firstSecondCls01 = Nothing

                        ' aaa restarts for the insert loop, which numbers the rows again in the
                        ' same order.
                        aaa = 0

                        ' The second loop writes every row of bb2, including same-day and later
                        ' rows, and each row carries this horse's two lists.
                        For Each row2 As DataRow In bb2.Rows

                            ' d2t is built from the same columns as d2st. Each row is therefore
                            ' sorted into before, on, or after the current race's date exactly as
                            ' in the first loop.
                            Dim d2t As New DateTime(CInt(row2("Year")), CInt(Strings.Left(CStr(row2("MonthDay")), 2)), CInt(Strings.Right(CStr(row2("MonthDay")), 2)), 0, 0, 0)

                            ' days stays 0000 for rows on or after the current race's date.
                            Dim spif As String = "0000"
                            ' pointee is assigned on every pass below, from aaa as it stands after
                            ' the date test.
                            Dim pointee As String

                            ' Rows arrive newest first. Rows dated after the current race get rrNo
                            ' 999. A row on the same day resets aaa to 0 and gets 000. After such
                            ' a row, earlier rows number 001 upward exactly as in the first loop.
                            If DateTime.Compare(dt, d2t) > 0 Then
                                'DateTime変数 > DateTime比較値
                                aaa += 1
                                ' This branch runs only when dt is later than d2t, so the span is
                                ' positive.
                                Dim td As New TimeSpan
                                td = dt - d2t
                                ' days is the gap to the current race in four digits: a past race
                                ' 35 days earlier gives 0035.
                                spif = td.Days.ToString("0000")
                                ' Only spif is kept from the span. td is recreated on the next
                                ' pass.
                                td = Nothing

                            ElseIf DateTime.Compare(dt, d2t) < 0 Then
                                'DateTime変数 < DateTime比較値
                                aaa = 999

                            ElseIf DateTime.Compare(dt, d2t) = 0 Then
                                'DateTime変数 = DateTime比較値
                                aaa = 0

                            End If
                            ' pointee is 000 for a same-day row and 999 for a later row. Example:
                            ' rows newest first that lie after, on and before the race date give
                            ' 999, 000 and 001.
                            pointee = aaa.ToString("000")

                            ' These texts are the raw column values. They are passed as
                            ' parameters, so they are not quote-doubled here as they were in the
                            ' first loop.
                            Dim Rtex1 As String = row2("pRACE")
                            ' Rtex2 is split for nenBamei and also bound unchanged as the
                            ' pUMA_RACE parameter.
                            Dim Rtex2 As String = row2("pUMA_RACE")
                            Dim Rtex3 As String = row2("UMA_RACE")
                            Dim Rtex4 As String = row2("RACE")

                            ' Here Rsp2 splits pUMA_RACE, the current race's text, not UMA_RACE.
                            Dim Rsp2() As String = Rtex2.Split(","c)

                            ' nenBamei is the current race's pYear followed by field 12 of
                            ' pUMA_RACE with trailing spaces removed; leading spaces stay.
                            Dim nenBamei As String = row1("pYear") + Rsp2(12).TrimEnd()
                            ' This appends firstList and slotList to the interval text already in
                            ' the row, with no separator between the old value and firstList. It
                            ' changes only the in-memory DataRow. bb2 is never written back
                            ' through an adapter, so pUMA_RACEur keeps its value. Every row of one
                            ' horse gets the same two lists.
                            row2("interval") = row2("interval") & firstList & "," & slotList

                            ' When the key is already present the row is skipped, not updated. A
                            ' rerun therefore leaves rows stored earlier, and their interval text,
                            ' as first written. Those rows must be deleted from pUMA_RACEur2
                            ' before their values can be recomputed.
                            cmd.CommandText =
                            "INSERT INTO pUMA_RACEur2 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, UMA_RACE, RACE, nenBamei) 
                                                                                                VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @UMA_RACE, @RACE, @nenBamei)
                                                                                                On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                                                                                                do nothing"
                            ' cmd is shared with the statements above, so the previous row's
                            ' parameters must be cleared before new ones are added.
                            cmd.Parameters.Clear()
                            ' Every key and text column is bound through ToString, so values reach
                            ' pUMA_RACEur2 as text, matching its text columns.
                            cmd.Parameters.AddWithValue("@pYear", row2("pYear").ToString())
                            cmd.Parameters.AddWithValue("@pMonthDay", row2("pMonthDay").ToString())
                            cmd.Parameters.AddWithValue("@pJyoCD", row2("pJyoCD").ToString())
                            cmd.Parameters.AddWithValue("@pKaiji", row2("pKaiji").ToString())
                            cmd.Parameters.AddWithValue("@pNichiji", row2("pNichiji").ToString())
                            cmd.Parameters.AddWithValue("@pRaceNum", row2("pRaceNum").ToString())
                            ' pUmaban is stored, but as noted at the table creation it is not part
                            ' of the key.
                            cmd.Parameters.AddWithValue("@pUmaban", row2("pUmaban").ToString())
                            ' pKettoNum is part of neither key group; only the past race's
                            ' KettoNum is, so it is stored for lookup only.
                            cmd.Parameters.AddWithValue("@pKettoNum", row2("pKettoNum").ToString())
                            ' The raw texts are bound here, not the quote-doubled ones from the
                            ' first loop, so the stored texts keep their original quotes.
                            cmd.Parameters.AddWithValue("@pUMA_RACE", Rtex2)
                            ' pRACE is stored raw as well.
                            cmd.Parameters.AddWithValue("@pRACE", Rtex1)
                            cmd.Parameters.AddWithValue("@Year", row2("Year").ToString())
                            cmd.Parameters.AddWithValue("@MonthDay", row2("MonthDay").ToString())
                            cmd.Parameters.AddWithValue("@JyoCD", row2("JyoCD").ToString())
                            cmd.Parameters.AddWithValue("@Kaiji", row2("Kaiji").ToString())
                            cmd.Parameters.AddWithValue("@Nichiji", row2("Nichiji").ToString())
                            cmd.Parameters.AddWithValue("@RaceNum", row2("RaceNum").ToString())
                            cmd.Parameters.AddWithValue("@Umaban", row2("Umaban").ToString())
                            cmd.Parameters.AddWithValue("@KettoNum", row2("KettoNum").ToString())
                            ' rNo is copied unchanged from the source row. The recomputed position
                            ' goes into rrNo.
                            cmd.Parameters.AddWithValue("@rNo", row2("rNo").ToString())
                            ' rrNo stores the position computed in this loop (pointee). The source
                            ' row's own rNo goes into rNo.
                            cmd.Parameters.AddWithValue("@rrNo", pointee)
                            ' itu is copied unchanged from the source row.
                            cmd.Parameters.AddWithValue("@itu", row2("itu").ToString())
                            ' days stores the freshly computed gap, not any value from the source
                            ' row.
                            cmd.Parameters.AddWithValue("@days", spif)
                            ' This is the interval text with both lists already appended in memory
                            ' above.
                            cmd.Parameters.AddWithValue("@interval", row2("interval").ToString())
                            ' Kurasu and KurasuNo are copied as text. KurasuNo keeps its
                            ' two-character form, such as 01.
                            cmd.Parameters.AddWithValue("@Kurasu", row2("Kurasu").ToString())
                            cmd.Parameters.AddWithValue("@KurasuNo", row2("KurasuNo").ToString())
                            ' The past race's UMA_RACE and RACE texts are stored raw.
                            cmd.Parameters.AddWithValue("@UMA_RACE", Rtex3)
                            cmd.Parameters.AddWithValue("@RACE", Rtex4)
                            ' nenBamei is built from the current race's pUMA_RACE, so it is the
                            ' same for every row of this horse.
                            cmd.Parameters.AddWithValue("@nenBamei", nenBamei)

                            ' A row whose key already exists is dropped by the conflict clause,
                            ' and ExecuteNonQuery then reports 0 rows. The count is not read, so a
                            ' dropped row leaves no trace.
                            cmd.ExecuteNonQuery()

                            ' The label is refreshed once per inserted row, after the row is sent.
                            Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                            Application.DoEvents()

                            ' pointee and spif are assigned again on the next pass.
                            pointee = ""
                            pointee = Nothing
                            spif = ""
                            spif = Nothing

                            d2t = Nothing

                            ' The raw texts are read again from the next row.
                            Rtex4 = ""
                            Rtex4 = Nothing
                            Rtex1 = ""
                            Rtex1 = Nothing
                            Rtex2 = ""
                            Rtex2 = Nothing
                            Rtex3 = ""
                            Rtex3 = Nothing

                            ' Rsp2 is split again from the next row's pUMA_RACE.
                            ReDim Rsp2(0)
                            Rsp2 = Nothing
                            nenBamei = ""
                            nenBamei = Nothing

                        Next

                        ' The next horse rebuilds both lists from empty strings in its own Dim
                        ' lines.
                        firstList = ""
                        firstList = Nothing
                        slotList = ""
                        slotList = Nothing
                        ' dt is rebuilt from the next row1 before any comparison uses it.
                        dt = Nothing
                        ' aaa is also reset before the insert loop and set to 0 at the start of
                        ' each horse.
                        aaa = 0
                        ' This frees the horse's past-row tables before the next horse is read.
                        bb2.Clear()
                        ' Clearing and disposing bb2 and aa2 drops this horse's past rows before
                        ' the next horse's query runs.
                        bb2.Dispose()
                        bb2 = Nothing
                        ' aa2 owns bb2's table, so it is cleared and disposed as well.
                        aa2.Clear()
                        aa2.Dispose()
                        aa2 = Nothing
                    Next

                    ' This is the only Commit, so the inserts for all horses become visible
                    ' together.
                    trans.Commit()

                    ' Close runs after Commit, so the inserts are already stored. The Using blocks
                    ' dispose the connection and command again on exit.
                    scn.Close()
                    ' After Commit the transaction has nothing left to roll back, so disposing it
                    ' changes no data.
                    trans.Dispose()
                    trans = Nothing

                End Using
            End Using

        Catch ex As Exception
            ' Every failure caught here only sets Emes; no message box is shown from this handler.
            ' The transaction was never committed, so its inserts are discarded when the
            ' connection closes.
            Emes = ex.Message
        End Try

    End Sub

End Class
