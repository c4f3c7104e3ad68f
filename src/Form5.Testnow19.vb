Imports System.Data.SQLite

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds pUMA_RACEm in sKakoJyu.db: the rows of KakoJyuK.db's pUMA_RACEur5 with Uezyuu,
    ''' Sazyu, Nizyu and GNzyu (Jyusyo.MakeJyusyo, shared with Form3), less the rows whose Pi race
    ''' does not fit the chosen radio button (for 前走, the rows other than each runner's last run
    ''' before the Pi race). The rows go after the four columns are counted, which needs all the
    ''' runner's earlier runs. Failures are left in Emes.
    ''' </summary>
    Private Sub Testnow19()
        Try
            Jyusyo.MakeJyusyo("KakoJyuK.db", "pUMA_RACEur5", "sKakoJyu.db", "pUMA_RACEm")

            ' Radio buttons by JyoCD 01 to 10.
            Dim Jyo() As RadioButton = {RadioButton15, RadioButton16, RadioButton11, RadioButton12, RadioButton8, RadioButton7, RadioButton13, RadioButton9, RadioButton10, RadioButton14}
            Using cn As New SQLiteConnection("Data Source=sKakoJyu.db")
                cn.Open()
                Dim dt As New DataTable
                Using da As New SQLiteDataAdapter("SELECT rowid, pRACE, pJyoCD, rrNo FROM pUMA_RACEm", cn)
                    da.Fill(dt)
                End Using
                Using cmd = cn.CreateCommand()
                    Dim tran As SQLiteTransaction = cn.BeginTransaction()
                    For Each row As DataRow In dt.Rows
                        Dim pr() As String = CStr(row("pRACE")).Split(","c)
                        ' Field 24 is the race kind (11: 2歳, 12: 3歳, 13: 3歳以上, 14: 4歳以上), the
                        ' second character of field 25 the sex rule ("2": fillies and mares only), and
                        ' field 35 the track code, grouped as in Testnow5.
                        Dim Syu As String = pr(24)
                        Dim Hin As Boolean = Mid(pr(25).TrimEnd(), 2, 1) = "2"
                        Dim Tr As Integer = CInt(pr(35))
                        Dim Siba As Boolean = Tr >= 10 AndAlso Tr <= 22
                        Dim Kob As Boolean = Syu = "13" OrElse Syu = "14"
                        Dim Erabi As Boolean
                        If RadioButton1.Checked Then
                            Erabi = Syu = "11"
                        ElseIf RadioButton2.Checked Then
                            Erabi = Syu = "12"
                        ElseIf RadioButton3.Checked Then
                            Erabi = Syu = "13" AndAlso Siba AndAlso Not Hin
                        ElseIf RadioButton4.Checked Then
                            Erabi = Syu = "14" AndAlso Siba AndAlso Not Hin
                        ElseIf RadioButton5.Checked Then
                            Erabi = Kob AndAlso Siba AndAlso Hin
                        ElseIf RadioButton6.Checked Then
                            Erabi = Kob AndAlso Tr >= 23 AndAlso Tr <= 26
                        ElseIf RadioButton17.Checked Then
                            Erabi = CStr(row("rrNo")) = "001"
                        Else
                            For i As Integer = 0 To Jyo.Length - 1
                                If Jyo(i).Checked Then Erabi = CStr(row("pJyoCD")) = (i + 1).ToString("00")
                            Next
                        End If
                        If Not Erabi Then
                            cmd.CommandText = "DELETE FROM pUMA_RACEm WHERE rowid = @rowid"
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@rowid", row("rowid"))
                            cmd.ExecuteNonQuery()
                        End If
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
