' Copies the per-horse rows of every race listed in pUMA_RACEur2 (KakoJyuK.db) from the UMA_RACE
' table of JVData.db into UMA_RACE_3F, adding three fields taken from fixed positions of the
' comma-separated UMA_RACE text. Testnow10 walks the race keys in order, looks up that race's rows
' in the second database, and inserts each row inside one transaction on the first connection,
' updating Label1 after each race. Any failure lands in the Catch, whose message goes to Emes.
Imports System.Data.SQLite
Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    Private Sub Testnow10()

        Try
            Using SQL_cn As New SQLiteConnection("Data Source=KakoJyuK.db")
                SQL_cn.Open()
                Using SQL_cmdx As SQLiteCommand = SQL_cn.CreateCommand()
                    ' The eight-column primary key matches the ON CONFLICT target of the insert
                    ' below, so a horse already stored for a race is skipped rather than
                    ' duplicated.
                    SQL_cmdx.CommandText =
                        "CREATE TABLE IF NOT EXISTS UMA_RACE_3F (Year text, MonthDay text, JyoCD text, Kaiji text, Nichiji text, RaceNum text, Umaban text, KettoNum text, L3f text, Time text, Kakutei text, UMA_RACE text,
                                PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum))"
                    SQL_cmdx.ExecuteNonQuery()

                    SQL_cmdx.CommandText = "pragma synchronous=Normal"
                    SQL_cmdx.ExecuteNonQuery()
                    SQL_cmdx.CommandText = "PRAGMA journal_mode=WAL"
                    SQL_cmdx.ExecuteNonQuery()
                    ' All inserts from the loop stay in this one transaction until the commit
                    ' after the loop. If an exception is thrown, control jumps to the Catch and
                    ' that commit never runs.
                    Dim myTrans As SQLiteTransaction = SQL_cn.BeginTransaction()
                    Using SQL_cn2 As New SQLiteConnection("Data Source=KakoJyuK.db")
                        SQL_cn2.Open()
                        Using SQL_cm2 As SQLiteCommand = SQL_cn2.CreateCommand()

                            SQL_cm2.CommandText = "SELECT * FROM pUMA_RACEur2 ORDER BY Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum"
                            Using reader As SQLiteDataReader = SQL_cm2.ExecuteReader()
                                ' With no race keys, nothing is inserted, Emes gets a message, and
                                ' the empty transaction is still committed.
                                If reader.HasRows Then
                                    While reader.Read = True
                                        Dim Tbl As New DataTable
                                        Dim CYTbl As New DataSet

                                        Using SQL_cn3 As New SQLiteConnection("Data Source=JVData.db")
                                            SQL_cn3.Open()
                                            Using SQL_cm3 As SQLiteCommand = SQL_cn3.CreateCommand()
                                                ' Each race key read from pUMA_RACEur2 opens its own
                                                ' connection to JVData.db and loads only that race's
                                                ' rows, ordered by Umaban. The six key values are
                                                ' passed as text.
                                                Dim da As New SQLiteDataAdapter("SELECT * FROM UMA_RACE WHERE Year = @Year And MonthDay = @MonthDay And JyoCD = @JyoCD And Kaiji = @Kaiji And  Nichiji = @Nichiji And RaceNum = @RaceNum ORDER BY Umaban", SQL_cn3)
                                                da.SelectCommand.Parameters.AddWithValue("@Year", reader("Year").ToString())
                                                da.SelectCommand.Parameters.AddWithValue("@MonthDay", reader("MonthDay").ToString())
                                                da.SelectCommand.Parameters.AddWithValue("@JyoCD", reader("JyoCD").ToString())
                                                da.SelectCommand.Parameters.AddWithValue("@Kaiji", reader("Kaiji").ToString())
                                                da.SelectCommand.Parameters.AddWithValue("@Nichiji", reader("Nichiji").ToString())
                                                da.SelectCommand.Parameters.AddWithValue("@RaceNum", reader("RaceNum").ToString())

                                                da.Fill(CYTbl, "ORG1")
                                                Tbl = (CYTbl.Tables("ORG1"))
                                                da.Dispose()
                                            End Using
                                            SQL_cn3.Close()

                                        End Using
                                        For Each dr As DataRow In Tbl.Rows
                                            ' Assigning the column to a String raises an exception
                                            ' on a null value. That exception ends the whole run
                                            ' through the Catch.
                                            Dim v As String = dr("UMA_RACE")
                                            Dim track() As String = v.Split(","c)
                                            ' Splitting on commas yields zero-based fields, so
                                            ' track(58) is the 59th field. A record with fewer
                                            ' than 59 fields throws IndexOutOfRangeException,
                                            ' which also goes to the Catch.
                                            Dim L3f As String = track(58)
                                            Dim Time As String = track(43)
                                            Dim Kakutei As String = track(40)
                                            ' SQL_cmdx is reused for every row. The OR-ignore
                                            ' style ON CONFLICT clause makes reruns leave existing
                                            ' rows unchanged.
                                            SQL_cmdx.CommandText =
                                            "INSERT INTO UMA_RACE_3F (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, L3f, Time, Kakutei, UMA_RACE) 
                                                                                     VALUES(@Year, @MonthDay, @JyoCD, @Kaiji, @Nichiji, @RaceNum, @Umaban, @KettoNum, @L3f, @Time, @Kakutei, @UMA_RACE)
                                                                                     On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum)
                                                                                     do nothing"
                                            ' The command keeps the parameters from the previous
                                            ' row. Without Clear, AddWithValue would add a second
                                            ' set of parameters with the same names.
                                            SQL_cmdx.Parameters.Clear()
                                            SQL_cmdx.Parameters.AddWithValue("@Year", dr("Year").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@MonthDay", dr("MonthDay").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@JyoCD", dr("JyoCD").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@Kaiji", dr("Kaiji").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@Nichiji", dr("Nichiji").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@RaceNum", dr("RaceNum").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@Umaban", dr("Umaban").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@KettoNum", dr("KettoNum").ToString())
                                            SQL_cmdx.Parameters.AddWithValue("@L3f", L3f)
                                            SQL_cmdx.Parameters.AddWithValue("@Time", Time)
                                            SQL_cmdx.Parameters.AddWithValue("@Kakutei", Kakutei)
                                            SQL_cmdx.Parameters.AddWithValue("@UMA_RACE", v)
                                            SQL_cmdx.ExecuteNonQuery()

                                            v = Nothing
                                            L3f = Nothing
                                        Next
                                        Tbl.Clear()
                                        Tbl.Dispose()
                                        Tbl = Nothing
                                        CYTbl.Clear()
                                        CYTbl.Dispose()
                                        CYTbl = Nothing
                                        ' Mid is 1-based, so it takes characters 4 to 8. For
                                        ' elapsed text such as 00:03:27.1234567, that gives 03:27,
                                        ' the minutes and seconds shown in the label.
                                        Label1.Text = "処理中" & Mid(swt.Elapsed.ToString, 4, 5) & "経過"
                                        ' Lets the form repaint the label between races, because
                                        ' this loop runs on the UI thread.
                                        Application.DoEvents()
                                    End While
                                    ' Closes the reader before its command and connection are
                                    ' disposed.
                                    reader.Close()

                                Else
                                    Emes = "pUMA_RACEur2のレコードがありません"
                                End If
                            End Using
                        End Using
                        SQL_cn2.Close()
                    End Using
                    ' The commit makes all inserted rows visible at once, after the reading
                    ' connection has closed.
                    myTrans.Commit()
                    SQL_cn.Close()
                    myTrans.Dispose()
                    myTrans = Nothing
                End Using
            End Using
            GC.Collect()

        Catch ex As Exception
            Emes = ex.Message
        End Try

    End Sub

End Class
