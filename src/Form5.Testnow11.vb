' Builds table pUMA_RACEur4 from pUMA_RACEur2. For each row, it loads every runner of the same
' race from UMA_RACE_3F, sorted by L3f, and writes the row back out with two additions: that
' horse's L3f rank and its L3f differences against the first five L3f values of the race.
' Testnow11 drives the pass on three connections to KakoJyuK.db. One reads pUMA_RACEur2, one runs
' the per-race lookup, and the one holding a single transaction performs the inserts. SetUr4Insert
' only rebinds the shared insert command, so the caller must execute it afterwards. Failures leave
' a message in Emes, and the transaction is committed only after the whole reader has been read.
Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing. The outcome is visible only through the rows
    ''' written, the progress label and Emes, which is set on a non-numeric L3f, on an empty
    ''' pUMA_RACEur2 or on any exception.
    ''' </summary>
    Private Sub Testnow11()
        Try
            Using scn = New SQLite.SQLiteConnection("Data Source=KakoJyuK.db")
                scn.Open()
                Using scmd = scn.CreateCommand
                    ' The key is the output row's race-and-horse columns plus the six race columns
                    ' of the p-prefixed key. pUmaban and pKettoNum are not part of it.
                    ' SetUr4Insert's ON CONFLICT target names the same fourteen columns. SQLite
                    ' accepts that target only if it matches a uniqueness constraint, so a change
                    ' to this key must be repeated there.
                    scmd.CommandText =
                        "CREATE TABLE IF NOT EXISTS pUMA_RACEur4 (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text, Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, rNo text, rrNo text, itu text, days text, interval text, Kurasu text, KurasuNo text, L3f text, L3fJyuni text, L3fJyuniS text, UMA_RACE text, RACE text, nenBamei text,
                                                                    PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                    scmd.ExecuteNonQuery()
                    ' NORMAL syncs the disk less often than the default FULL mode. With WAL below,
                    ' this trades some durability on power loss for write speed.
                    scmd.CommandText = "pragma synchronous=Normal" '高速化周りの設定個所
                    scmd.ExecuteNonQuery()
                    ' WAL lets the two reading connections opened below keep reading the file
                    ' while this connection holds an open write transaction.
                    scmd.CommandText = "PRAGMA journal_mode=WAL"
                    scmd.ExecuteNonQuery()

                    Dim scTrans As SQLite.SQLiteTransaction
                    ' One transaction wraps every insert of the pass, so they are committed
                    ' together at the end instead of once per row. The early Exit Sub and the
                    ' Catch both leave before Commit is reached.
                    scTrans = scn.BeginTransaction() 'スピード稼ぎbegin

                    ' The outer reader gets a connection of its own, so the inserts running on scn
                    ' while dr01 is open never share its connection.
                    Using scn02 = New SQLite.SQLiteConnection("Data Source=KakoJyuK.db")
                        scn02.Open()
                        Using scmd01 = scn02.CreateCommand
                            ' A third connection serves the per-race data adapter below while dr01
                            ' is still open on scn02.
                            Using scn01 = New SQLite.SQLiteConnection("Data Source=KakoJyuK.db") 'Inner SELECT
                                scn01.Open()
                                Using scmd2 = scn01.CreateCommand
                                    ' Rows arrive in race order. Each row becomes one output row,
                                    ' and its own race columns choose which race in UMA_RACE_3F to
                                    ' rank.
                                    scmd01.CommandText = "SELECT * FROM pUMA_RACEur2 ORDER BY Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum"
                                    Using dr01 As SQLite.SQLiteDataReader = scmd01.ExecuteReader()
                                        ' When pUMA_RACEur2 has no rows, nothing is inserted and
                                        ' Emes is set, but the empty transaction is still
                                        ' committed below.
                                        If dr01.HasRows Then ' DB収容台数のデータがあれば実施するように変更
                                            While dr01.Read()
                                                ' These four values are read once per row and passed
                                                ' unchanged to every insert for this row. A DBNull
                                                ' in any of them fails the conversion to String and
                                                ' ends up in the Catch.
                                                Dim p_RACE As String = dr01("pRACE") '1レコード取得する(次の行を読む)
                                                Dim p_UMA_RACE As String = dr01("pUMA_RACE") '1レコード取得する(次の行を読む)
                                                Dim d_UMA_RACE As String = dr01("UMA_RACE") '1レコード取得する(次の行を読む)
                                                Dim d_RACE As String = dr01("RACE") '1レコード取得する(次の行を読む)

                                                Dim ds As DataSet = New DataSet
                                                Dim dt As DataTable = New DataTable
                                                ' Ranking and differences both depend on ORDER BY
                                                ' L3f. The two loops below assume each row's value
                                                ' is not lower than the one before it.
                                                Dim da As SQLite.SQLiteDataAdapter = New SQLite.SQLiteDataAdapter("SELECT * FROM UMA_RACE_3F WHERE Year = @Year And MonthDay = @MonthDay And JyoCD = @JyoCD And Kaiji = @Kaiji And  Nichiji = @Nichiji And RaceNum = @RaceNum ORDER BY L3f", scn01)
                                                ' & "" turns a DBNull key into an empty string, so a
                                                ' parameter is always bound with a string value.
                                                da.SelectCommand.Parameters.AddWithValue("@Year", dr01("Year") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@MonthDay", dr01("MonthDay") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@JyoCD", dr01("JyoCD") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@Kaiji", dr01("Kaiji") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@Nichiji", dr01("Nichiji") & "")
                                                da.SelectCommand.Parameters.AddWithValue("@RaceNum", dr01("RaceNum") & "")
                                                ' scn01 is already open, so Fill uses it as it is,
                                                ' and it stays open for the next pUMA_RACEur2 row.
                                                da.Fill(ds, "ORG1")
                                                dt = ds.Tables("ORG1")

                                                ' L3f_Count becomes the competition rank of the
                                                ' runner being walked. L3fJyuni_R_OLD counts runners
                                                ' tied with the previous value, and L3f_R_OLD holds
                                                ' that previous value. Their initialisers reset all
                                                ' three for each pUMA_RACEur2 row.
                                                Dim L3f_Count As Integer = 0 'レース内の出走してきたそれぞれの馬
                                                Dim L3fJyuni_R_OLD As Integer = 0 '同着があった際に2件目は同じ番号にする
                                                Dim L3f_R_OLD As Integer = 0 '前回の値を保持して今回のデータと一致するか否か
                                                ' agari_count ends as the number of runners with a
                                                ' usable L3f. It decides how many of the five
                                                ' differences are real and how many become 997.
                                                Dim agari_count As Integer = 0 'レース内にL3fがどのぐらいあるのか検証するのに使う
                                                Dim tyakusa_3f1 As Integer = 0 '1走前との差
                                                Dim tyakusa_3f2 As Integer = 0 '2走前との差
                                                Dim tyakusa_3f3 As Integer = 0 '3走前との差
                                                Dim tyakusa_3f4 As Integer = 0 '4走前との差
                                                Dim tyakusa_3f5 As Integer = 0 '5走前との差

                                                ' These have no initialisers, so they keep their
                                                ' last value across iterations of the outer loop.
                                                ' Every path assigns them before they are read.
                                                Dim L3f_sai As String ' レース内の内部名称で連結する場合に必要
                                                Dim tyakusa_3fCombine As String

                                                ' L3fTyaku holds the usable L3f values in the rows'
                                                ' sorted order, duplicates included, so index k is
                                                ' the value at position k+1 of the race.
                                                Dim L3fTyaku As New List(Of Integer)
                                                Dim L3fTyaku_scope As Integer

                                                ' First pass: collect every usable L3f. The values
                                                ' 000 and 999 are markers and are kept out of both
                                                ' the count and the list.
                                                For Each record As DataRow In dt.Rows
                                                    If record("L3f") <> "000" AndAlso record("L3f") <> "999" Then
                                                        agari_count += 1
                                                        If IsNumeric(record("L3f")) Then
                                                            L3fTyaku_scope = Integer.Parse(record("L3f"))
                                                        Else
                                                            Emes = "L3fの数値変換エラー"
                                                            ' Leaves the method at once. The outer loop stops
                                                            ' here and Commit is never reached, so inserts made
                                                            ' for earlier races stay uncommitted.
                                                            Exit Sub
                                                        End If
                                                        L3fTyaku.Add(L3fTyaku_scope)
                                                    End If
                                                Next
                                                ' Second pass: walks the same rows to rank each
                                                ' usable value, and writes the output row when it
                                                ' meets the horse of the current pUMA_RACEur2 row.
                                                For Each record As DataRow In dt.Rows
                                                    If record("L3f") <> "000" AndAlso record("L3f") <> "999" Then
                                                        L3f_Count += 1
                                                        ' This gives standard competition ranks. Example
                                                        ' with L3f 340, 345, 345, 350: 340 gets 1, the first
                                                        ' 345 gets 2. The second 345 equals the previous
                                                        ' value, so the count drops back to 2 and one tie is
                                                        ' remembered. 350 differs, so the count rises to 3
                                                        ' and the remembered tie adds 1, giving 4.
                                                        If CInt(record("L3f")) = L3f_R_OLD Then
                                                            L3f_Count -= 1
                                                            L3fJyuni_R_OLD += 1
                                                        Else
                                                            If L3fJyuni_R_OLD <> 0 Then
                                                                L3f_Count += L3fJyuni_R_OLD
                                                                L3fJyuni_R_OLD = 0
                                                            End If
                                                        End If
                                                        ' Two-digit rank text, so 4 becomes 04. Runners with
                                                        ' the marker values get 98 and 99 below instead.
                                                        L3f_sai = L3f_Count.ToString("00")
                                                        ' Only the runner that is the horse of the current
                                                        ' pUMA_RACEur2 row is written. The other runners are
                                                        ' walked only to keep the rank counting. And
                                                        ' evaluates all eight comparisons, and all of them
                                                        ' must hold.
                                                        If dr01("Year") = record("Year") And dr01("MonthDay") = record("MonthDay") _
                                                            And dr01("JyoCD") = record("JyoCD") And dr01("Kaiji") = record("Kaiji") _
                                                            And dr01("Nichiji") = record("Nichiji") And dr01("RaceNum") = record("RaceNum") _
                                                            And dr01("Umaban") = record("Umaban") And dr01("KettoNum") = record("KettoNum") Then
                                                            ' Each difference is this runner's L3f minus the
                                                            ' value at one of the first five sorted positions.
                                                            ' With ties, the rank points at the first of the
                                                            ' equal values, so L3fTyaku(L3f_Count - 1) is this
                                                            ' runner's own value. The difference at its own
                                                            ' position is therefore 0.
                                                            Select Case L3f_Count
                                                                Case 1
                                                                    ' The rank can never exceed agari_count, so these
                                                                    ' nested cases cover every reachable pair. Positions
                                                                    ' beyond agari_count have no value and get 997.
                                                                    ' Example: agari_count 3, values 340, 345, 350, rank
                                                                    ' 1 gives 0, -5, -10, 997, 997.
                                                                    Select Case agari_count
                                                                        Case Is >= 5
                                                                            tyakusa_3f1 = L3fTyaku(0) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(0) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(0) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(0) - L3fTyaku(3)
                                                                            tyakusa_3f5 = L3fTyaku(0) - L3fTyaku(4)
                                                                        Case 4
                                                                            tyakusa_3f1 = L3fTyaku(0) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(0) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(0) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(0) - L3fTyaku(3)
                                                                            tyakusa_3f5 = 997
                                                                        Case 3
                                                                            tyakusa_3f1 = L3fTyaku(0) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(0) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(0) - L3fTyaku(2)
                                                                            tyakusa_3f4 = 997
                                                                            tyakusa_3f5 = 997
                                                                        Case 2
                                                                            tyakusa_3f1 = L3fTyaku(0) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(0) - L3fTyaku(1)
                                                                            tyakusa_3f3 = 997
                                                                            tyakusa_3f4 = 997
                                                                            tyakusa_3f5 = 997
                                                                        Case 1
                                                                            tyakusa_3f1 = L3fTyaku(0) - L3fTyaku(0)
                                                                            tyakusa_3f2 = 997
                                                                            tyakusa_3f3 = 997
                                                                            tyakusa_3f4 = 997
                                                                            tyakusa_3f5 = 997
                                                                    End Select
                                                                Case 2
                                                                    ' Example: agari_count 3, values 340, 345, 350, rank
                                                                    ' 2 gives 345-340 = 5, then 0, then 345-350 = -5,
                                                                    ' then 997, 997.
                                                                    Select Case agari_count
                                                                        Case Is >= 5
                                                                            tyakusa_3f1 = L3fTyaku(1) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(1) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(1) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(1) - L3fTyaku(3)
                                                                            tyakusa_3f5 = L3fTyaku(1) - L3fTyaku(4)
                                                                        Case 4
                                                                            tyakusa_3f1 = L3fTyaku(1) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(1) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(1) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(1) - L3fTyaku(3)
                                                                            tyakusa_3f5 = 997
                                                                        Case 3
                                                                            tyakusa_3f1 = L3fTyaku(1) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(1) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(1) - L3fTyaku(2)
                                                                            tyakusa_3f4 = 997
                                                                            tyakusa_3f5 = 997
                                                                        Case 2
                                                                            tyakusa_3f1 = L3fTyaku(1) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(1) - L3fTyaku(1)
                                                                            tyakusa_3f3 = 997
                                                                            tyakusa_3f4 = 997
                                                                            tyakusa_3f5 = 997
                                                                    End Select
                                                                Case 3
                                                                    ' Rank 3 needs at least three usable values, so
                                                                    ' agari_count 1 and 2 cannot occur here.
                                                                    Select Case agari_count
                                                                        Case Is >= 5
                                                                            tyakusa_3f1 = L3fTyaku(2) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(2) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(2) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(2) - L3fTyaku(3)
                                                                            tyakusa_3f5 = L3fTyaku(2) - L3fTyaku(4)
                                                                        Case 4
                                                                            tyakusa_3f1 = L3fTyaku(2) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(2) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(2) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(2) - L3fTyaku(3)
                                                                            tyakusa_3f5 = 997
                                                                        Case 3
                                                                            tyakusa_3f1 = L3fTyaku(2) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(2) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(2) - L3fTyaku(2)
                                                                            tyakusa_3f4 = 997
                                                                            tyakusa_3f5 = 997
                                                                    End Select
                                                                Case 4
                                                                    ' Rank 4 is reachable only with four or more usable
                                                                    ' values, so only those two branches exist.
                                                                    Select Case agari_count
                                                                        Case Is >= 5
                                                                            tyakusa_3f1 = L3fTyaku(3) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(3) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(3) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(3) - L3fTyaku(3)
                                                                            tyakusa_3f5 = L3fTyaku(3) - L3fTyaku(4)
                                                                        Case 4
                                                                            tyakusa_3f1 = L3fTyaku(3) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(3) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(3) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(3) - L3fTyaku(3)
                                                                            tyakusa_3f5 = 997
                                                                    End Select
                                                                ' From rank 5 on, agari_count is at least the rank,
                                                                ' so all five positions exist. The runner's own
                                                                ' value is read through its rank. Only at rank 5 is
                                                                ' one difference zero, the fifth.
                                                                Case Is >= 5
                                                                    Select Case agari_count
                                                                        Case Is >= 5
                                                                            tyakusa_3f1 = L3fTyaku(L3f_Count - 1) - L3fTyaku(0)
                                                                            tyakusa_3f2 = L3fTyaku(L3f_Count - 1) - L3fTyaku(1)
                                                                            tyakusa_3f3 = L3fTyaku(L3f_Count - 1) - L3fTyaku(2)
                                                                            tyakusa_3f4 = L3fTyaku(L3f_Count - 1) - L3fTyaku(3)
                                                                            tyakusa_3f5 = L3fTyaku(L3f_Count - 1) - L3fTyaku(4)
                                                                    End Select
                                                            End Select

                                                            ' Format 000 pads to three digits, so 5 gives 005
                                                            ' and 0 gives 000. A negative difference keeps its
                                                            ' sign, so -5 gives -005, and the fields are not all
                                                            ' the same width.
                                                            Dim tyakusa_3f1_sai As String = tyakusa_3f1.ToString("000")
                                                            Dim tyakusa_3f2_sai As String = tyakusa_3f2.ToString("000")
                                                            Dim tyakusa_3f3_sai As String = tyakusa_3f3.ToString("000")
                                                            Dim tyakusa_3f4_sai As String = tyakusa_3f4.ToString("000")
                                                            Dim tyakusa_3f5_sai As String = tyakusa_3f5.ToString("000")

                                                            ' The five padded differences joined by commas, for
                                                            ' example 005,000,-005,997,997, stored in L3fJyuniS.
                                                            tyakusa_3fCombine =
                                                                tyakusa_3f1_sai & "," & tyakusa_3f2_sai & "," & tyakusa_3f3_sai _
                                                                & "," & tyakusa_3f4_sai & "," & tyakusa_3f5_sai

                                                            ' SetUr4Insert only binds the command, so
                                                            ' ExecuteNonQuery must follow it. A row whose key
                                                            ' already exists is skipped, and the stored row is
                                                            ' left as it was.
                                                            SetUr4Insert(scmd, dr01, record("L3f"), L3f_sai, tyakusa_3fCombine, p_UMA_RACE, p_RACE, d_UMA_RACE, d_RACE)
                                                            scmd.ExecuteNonQuery()
                                                            'tyakusa_3f関連に関して初期化
                                                            tyakusa_3f1 = Nothing
                                                            ' Assigning Nothing to an Integer stores 0.
                                                            tyakusa_3f2 = Nothing
                                                            tyakusa_3f3 = Nothing
                                                            tyakusa_3f4 = Nothing
                                                            tyakusa_3f5 = Nothing
                                                            tyakusa_3f1_sai = Nothing
                                                            tyakusa_3f2_sai = Nothing
                                                            tyakusa_3f3_sai = Nothing
                                                            tyakusa_3f4_sai = Nothing
                                                            tyakusa_3f5_sai = Nothing
                                                            tyakusa_3fCombine = Nothing
                                                        End If
                                                    Else
                                                        ' A 000 runner gets rank 98 and five 998 fields. It
                                                        ' changes neither the rank count nor L3fTyaku, and
                                                        ' it is still written if it is the current horse.
                                                        If record("L3f") = "000" Then
                                                            L3f_sai = "98"
                                                            If dr01("Year") = record("Year") And dr01("MonthDay") = record("MonthDay") _
                                                                And dr01("JyoCD") = record("JyoCD") And dr01("Kaiji") = record("Kaiji") _
                                                                And dr01("Nichiji") = record("Nichiji") And dr01("RaceNum") = record("RaceNum") _
                                                                And dr01("Umaban") = record("Umaban") And dr01("KettoNum") = record("KettoNum") Then
                                                                tyakusa_3fCombine = "998,998,998,998,998"
                                                                SetUr4Insert(scmd, dr01, record("L3f"), L3f_sai, tyakusa_3fCombine, p_UMA_RACE, p_RACE, d_UMA_RACE, d_RACE)
                                                                scmd.ExecuteNonQuery()
                                                            End If
                                                        ElseIf record("L3f") = "999" Then
                                                            ' A 999 runner is handled the same way, with rank 99
                                                            ' and five 999 fields.
                                                            L3f_sai = "99"
                                                            If dr01("Year") = record("Year") And dr01("MonthDay") = record("MonthDay") _
                                                                And dr01("JyoCD") = record("JyoCD") And dr01("Kaiji") = record("Kaiji") _
                                                                And dr01("Nichiji") = record("Nichiji") And dr01("RaceNum") = record("RaceNum") _
                                                                And dr01("Umaban") = record("Umaban") And dr01("KettoNum") = record("KettoNum") Then
                                                                tyakusa_3fCombine = "999,999,999,999,999"
                                                                SetUr4Insert(scmd, dr01, record("L3f"), L3f_sai, tyakusa_3fCombine, p_UMA_RACE, p_RACE, d_UMA_RACE, d_RACE)
                                                                scmd.ExecuteNonQuery()
                                                            End If
                                                        End If
                                                    End If
                                                    ' Every row, marker rows included, becomes the
                                                    ' previous value for the tie test. The text is
                                                    ' converted to Integer here, so 000 leaves 0 and 999
                                                    ' leaves 999.
                                                    L3f_R_OLD = record("L3f")
                                                    L3f_sai = Nothing
                                                Next
                                                ' Releases the per-race table and adapter before the
                                                ' next pUMA_RACEur2 row builds new ones.
                                                ds.Clear()
                                                dt.Clear()
                                                da.Dispose()
                                                da = Nothing
                                                ds = Nothing
                                                dt = Nothing

                                                L3f_Count = 0
                                                L3fJyuni_R_OLD = 0
                                                L3f_R_OLD = 0

                                                d_UMA_RACE = Nothing
                                                p_UMA_RACE = Nothing
                                                p_RACE = Nothing
                                                d_RACE = Nothing
                                                ' Updates the progress label once per pUMA_RACEur2
                                                ' row. Mid takes five characters from the fourth.
                                                ' For the hh:mm:ss text of a TimeSpan that is
                                                ' minutes and seconds, so 00:12:34.5 gives 12:34.
                                                Label1.Text = "処理中" & Mid(swt.Elapsed.ToString(), 4, 5) & "経過"
                                                ' This runs inside the read loop with the
                                                ' transaction still open, so form events can be
                                                ' handled between rows.
                                                Application.DoEvents() '画面表示や、再描画、イベント処理を行う。
                                            End While ' dr01.Read()の繰り返し終端
                                            dr01.Close()
                                        Else
                                            Emes = "pUMA_RACEur2のレコードがありません"
                                        End If
                                    End Using
                                End Using
                                scn01.Close()
                            End Using
                        End Using
                        scn02.Close()
                    End Using

                    ' Reached only after dr01 has been read to the end, so every insert of the
                    ' pass becomes visible in one step.
                    scTrans.Commit()
                    scn.Close()
                    scTrans.Dispose()
                    scTrans = Nothing
                End Using
            End Using
            GC.Collect()
        Catch ex As Exception
            ' Any failure, such as a DBNull cast or a failed insert, ends the pass with only its
            ' message kept. The transaction is not committed on this path.
            Emes = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Fills the shared insert command for one output row. Both key sets and the history columns
    ''' come from dr01's current row. The caller supplies L3f, the rank text, the difference list
    ''' and the four UMA_RACE and RACE texts.
    ''' </summary>
    Private Sub SetUr4Insert(scmd As SQLite.SQLiteCommand, dr01 As SQLite.SQLiteDataReader, L3f As Object, L3f_sai As String, tyakusa_3fCombine As String,
                             p_UMA_RACE As String, p_RACE As String, d_UMA_RACE As String, d_RACE As String)
        ' The text is set again on every call even though it never changes. DO NOTHING on the
        ' fourteen key columns lets a rerun, or a pair met twice, skip rows already written
        ' instead of failing.
        scmd.CommandText = "INSERT INTO pUMA_RACEur4 (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE, Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, rNo, rrNo, itu, days, interval, Kurasu, KurasuNo, L3f, L3fJyuni, L3fJyuniS, UMA_RACE, RACE, nenBamei) 
                            VALUES(@pYear, @pMonthDay, @pJyoCD, @pKaiji, @pNichiji, @pRaceNum, @pUmaban, @pKettoNum, @pUMA_RACE, @pRACE, @Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @rNo, @rrNo, @itu, @days, @interval, @Kurasu, @KurasuNo, @L3f, @L3fJyuni, @L3fJyuniS, @UMA_RACE, @RACE, @nenBamei)
                            On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum)
                            do nothing"
        ' Cleared first, otherwise the AddWithValue calls below would be added beside those of the
        ' previous insert.
        scmd.Parameters.Clear()
        ' Each name serves as both the dr01 column name and the parameter name, so it must exist
        ' in pUMA_RACEur2 and in the VALUES list. & "" turns DBNull into an empty string.
        For Each col As String In {"pYear", "pMonthDay", "pJyoCD", "pKaiji", "pNichiji", "pRaceNum", "pUmaban", "pKettoNum"}
            scmd.Parameters.AddWithValue("@" & col, dr01(col) & "")
        Next
        scmd.Parameters.AddWithValue("@pUMA_RACE", p_UMA_RACE & "")
        scmd.Parameters.AddWithValue("@pRACE", p_RACE & "")
        ' The output row's own race and horse key and its remaining columns are copied unchanged
        ' from the pUMA_RACEur2 row.
        For Each col As String In {"Year", "MonthDay", "JyoCD", "Kaiji", "Nichiji", "RaceNum", "Umaban", "KettoNum", "rNo", "rrNo", "itu", "days", "interval", "Kurasu", "KurasuNo"}
            scmd.Parameters.AddWithValue("@" & col, dr01(col) & "")
        Next
        ' L3f arrives as the raw Object from the UMA_RACE_3F row and is stored as text. For marker
        ' rows it is 000 or 999.
        scmd.Parameters.AddWithValue("@L3f", L3f & "")
        ' L3fJyuni holds the two-digit rank text, or 98 or 99 for the marker values.
        scmd.Parameters.AddWithValue("@L3fJyuni", L3f_sai & "")
        scmd.Parameters.AddWithValue("@L3fJyuniS", tyakusa_3fCombine & "")
        scmd.Parameters.AddWithValue("@UMA_RACE", d_UMA_RACE & "")
        scmd.Parameters.AddWithValue("@RACE", d_RACE & "")
        ' nenBamei is copied from pUMA_RACEur2, so that column must exist there as well.
        scmd.Parameters.AddWithValue("@nenBamei", dr01("nenBamei") & "")
    End Sub
End Class
