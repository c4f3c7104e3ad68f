' Loads every stored race record from the local SQLite file, ordered by date, venue and race
' number. It keeps the records whose field 11 matches the pattern in sPi and whose field 1 is not
' "9", and appends one DataGridView1 row for each, using objCodeConv to turn code fields into
' names. Results go to shared form fields: rCoun, mNentuki and imNentuki for the last kept race,
' and Emes for a message. Exceptions are caught here and only reported through Emes.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    Public Sub Tbtori()

        Try
            ' Stays "0" when no race matches, so the entry search then takes any date.
            mNentuki = "0"
            Using sq As New SQLite.SQLiteConnection("Data Source=JVData.db")
                sq.Open()
                Using sc As SQLite.SQLiteCommand = sq.CreateCommand
                    sc.CommandText = "SELECT * FROM RACE ORDER BY rYear, rMonthDay, rJyoCD, " &
                    "rKaiji, rNichiji, rRaceNum"
                    Using sdr As SQLite.SQLiteDataReader = sc.ExecuteReader
                        If sdr.HasRows Then
                            Do While sdr.Read
                                Dim Rsdr As String = sdr.Item("RACE")
                                ' Single quotes are doubled before splitting, so every field
                                ' copied into the grid, and the column 13 substring, carries the
                                ' doubled form.
                                If Rsdr.IndexOf("'"c) > -1 Then
                                    Rsdr = Rsdr.Replace("'", "''")
                                End If
                                ' Fields are comma-separated, and indices up to 35 are read. A
                                ' shorter record throws, and the catch below ends the whole load.
                                Dim s() As String = Rsdr.Split(",")
                                If s(1) <> "9" Then
                                    If s(11).Trim Like sPi Then
                                        ' The second character of field 25 picks the sex label for
                                        ' column 10. Any other character, or a blank, gives "er".
                                        Dim rs As String = Mid(s(25).TrimEnd, 2, 1)
                                        Dim sPs As String
                                        Select Case rs
                                            Case "4"
                                                sPs = "牡牝"
                                            Case "2"
                                                sPs = "牝"
                                            Case "3"
                                                sPs = "牡セ"
                                            Case "1"
                                                sPs = "牡"
                                            Case "0"
                                                sPs = "なし"
                                            Case Else
                                                sPs = "er"

                                        End Select

                                        ' This is overwritten for each kept race, so it ends as
                                        ' the last match's rYear followed by rMonthDay.
                                        mNentuki = sdr.Item("rYear") & sdr.Item("rMonthDay")
                                        DataGridView1.Rows.Add()
                                        ' The new row is always the last one, so i is its index.
                                        ' Cell 0 shows a 1-based number, for example 1 when the
                                        ' grid started empty.
                                        Dim i As Integer = DataGridView1.Rows.Count - 1
                                        DataGridView1.Rows(i).Cells(0).Value = i + 1
                                        DataGridView1.Rows(i).Cells(1).Value = s(3)
                                        DataGridView1.Rows(i).Cells(2).Value = s(4)
                                        DataGridView1.Rows(i).Cells(3).Value = s(6)
                                        DataGridView1.Rows(i).Cells(4).Value = objCodeConv.GetCodeName("2001", s(5), "3")
                                        DataGridView1.Rows(i).Cells(5).Value = s(7)
                                        DataGridView1.Rows(i).Cells(6).Value = s(11).TrimEnd
                                        DataGridView1.Rows(i).Cells(7).Value = objCodeConv.GetCodeName("2003", s(22), "1")
                                        DataGridView1.Rows(i).Cells(8).Value = objCodeConv.GetCodeName("2005", s(24), "2")
                                        ' Only the first character of the looked-up name is shown.
                                        DataGridView1.Rows(i).Cells(9).Value = VB.Left(objCodeConv.GetCodeName("2008", s(26), "1"), 1)
                                        DataGridView1.Rows(i).Cells(10).Value = sPs
                                        DataGridView1.Rows(i).Cells(11).Value = s(33)
                                        DataGridView1.Rows(i).Cells(12).Value = objCodeConv.GetCodeName("2009", s(35), "2")
                                        ' Mid is 1-based, so this copies characters 15 through 35
                                        ' of the record.
                                        DataGridView1.Rows(i).Cells(13).Value = Mid(Rsdr, 15, 21)
                                        rs = Nothing
                                        sPs = Nothing
                                        rCoun = i + 1
                                    End If
                                End If
                                Rsdr = Nothing
                                s = Nothing
                            Loop
                            sdr.Close()
                            ' With no match, mNentuki is still "0" and parses to 0. A non-numeric
                            ' value sets Emes and returns before the rCoun check.
                            If Integer.TryParse(mNentuki, imNentuki) Then
                                imNentuki = Integer.Parse(mNentuki)
                            Else
                                Emes = "2:mNentukiの数値変換エラー"
                                Exit Sub
                            End If
                        Else
                            ' An empty RACE table stops here, before any row is added.
                            Emes = "RACEデータがありません"
                            sq.Close()
                            Exit Sub
                        End If
                    End Using
                    ' rCoun is only assigned when a row is added, so it is zero here only if it
                    ' was zero beforehand and nothing matched.
                    If rCoun = 0 Then
                        Emes = "選択レースはありませんでした。"
                    End If
                End Using
                sq.Close()
            End Using
        Catch ex As Exception
            ' Rows added before the failure stay in the grid.
            Emes = ex.Message
        End Try
    End Sub
End Class
