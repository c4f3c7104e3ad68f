Imports System.Data.SQLite

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds pUMA_RACE in KakoJyuK.db, in the columns of Form3's pUMA_RACE: every runner of the
    ''' graded races (grade code A to D) of 2019 to 2024 in JVData.db, with its UMA_RACE and the
    ''' RACE text of its race. Failures are left in Emes.
    ''' </summary>
    Private Sub Testnow2()
        Try
            Using cn As New SQLiteConnection("Data Source=KakoJyuK.db")
                cn.Open()
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACE (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text,
                                                                    PRIMARY KEY(pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum))"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "pragma synchronous=Normal"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "PRAGMA journal_mode=WAL"
                    cmd.ExecuteNonQuery()
                    ' ATTACH is not allowed inside a transaction.
                    cmd.CommandText = "ATTACH DATABASE 'JVData.db' AS jv"
                    cmd.ExecuteNonQuery()

                    Dim dt As New DataTable
                    Using da As New SQLiteDataAdapter("SELECT * FROM jv.RACE WHERE rYear BETWEEN @from AND @to ORDER BY rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum", cn)
                        da.SelectCommand.Parameters.AddWithValue("@from", "2019")
                        da.SelectCommand.Parameters.AddWithValue("@to", "2024")
                        da.Fill(dt)
                    End Using

                    Dim tran As SQLiteTransaction = cn.BeginTransaction()
                    For Each row As DataRow In dt.Rows
                        Dim RACE As String = row("RACE")
                        ' Field 22 of RACE is the grade code: A to C are G1 to G3, D a graded race
                        ' without a grade number.
                        Select Case RACE.Split(","c)(22)
                            Case "A", "B", "C", "D"
                                cmd.CommandText = "INSERT INTO pUMA_RACE (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE)
                                                   SELECT Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, UMA_RACE, @RACE FROM jv.UMA_RACE
                                                   WHERE Year = @Year And MonthDay = @MonthDay And JyoCD = @JyoCD And Kaiji = @Kaiji And Nichiji = @Nichiji And RaceNum = @RaceNum
                                                   On conflict do nothing"
                                cmd.Parameters.Clear()
                                cmd.Parameters.AddWithValue("@RACE", RACE)
                                cmd.Parameters.AddWithValue("@Year", row("rYear").ToString())
                                cmd.Parameters.AddWithValue("@MonthDay", row("rMonthDay").ToString())
                                cmd.Parameters.AddWithValue("@JyoCD", row("rJyoCD").ToString())
                                cmd.Parameters.AddWithValue("@Kaiji", row("rKaiji").ToString())
                                cmd.Parameters.AddWithValue("@Nichiji", row("rNichiji").ToString())
                                cmd.Parameters.AddWithValue("@RaceNum", row("rRaceNum").ToString())
                                cmd.ExecuteNonQuery()
                        End Select
                    Next
                    tran.Commit()
                    tran.Dispose()
                End Using
            End Using
        Catch ex As Exception
            Emes = ex.Message
        End Try
    End Sub

End Class
