Imports System.Data.SQLite

''' <summary>
''' The four 重賞 columns (Uezyuu, Sazyu, Nizyu, GNzyu) that Form3 (pUMA_RACEur3) and Form5
''' (pUMA_RACEm) show as 上重賞, ３重賞, ２重賞 and GN重賞.
''' </summary>
Friend Module Jyusyo

    ''' <summary>
    ''' Copies every row of srcTable (a table with the columns of pUMA_RACEur5) in srcDb into
    ''' dstTable in dstDb, adding Uezyuu, Sazyu, Nizyu and GNzyu. dstTable is created when missing,
    ''' with the columns of srcTable plus the four, all text, and the primary key of pUMA_RACEur5;
    ''' rows already in it are kept (ON CONFLICT DO NOTHING), as in the other steps.
    '''
    ''' Each of the four holds, as three digits, how many 重賞 the horse (pKettoNum) started before
    ''' the race it is entered in (pYear..pRaceNum), counted over the srcTable rows of that race and
    ''' horse, so every row of the pair carries the same four values:
    '''   Uezyuu 上重賞: G1-G3 (KurasuNo 01-03) for 3歳以上 or 4歳以上 (RACE field 24 is 13 or 14)
    '''   Sazyu  ３重賞: G1-G3 for 3歳 (RACE field 24 is 12)
    '''   Nizyu  ２重賞: G1-G3 for 2歳 (RACE field 24 is 11)
    '''   GNzyu  GN重賞: 重賞 without a grade number (KurasuNo 04, grade code D), any age
    ''' A row counts when rrNo is 001 to 998 (dated before the entered race) and UMA_RACE field 38
    ''' is not 1, 2 or 3, the races that Testnow5 leaves uncounted too.
    '''
    ''' Call: Jyusyo.MakeJyusyo("PiData.db", "pUMA_RACEur5", "PiData.db", "pUMA_RACEur3")
    ''' The names are used as "Data Source=" and as table names. Errors are thrown, so the caller
    ''' puts ex.Message into Emes; an empty srcTable throws srcTable &amp; "のレコードがありません".
    ''' </summary>
    Friend Sub MakeJyusyo(srcDb As String, srcTable As String, dstDb As String, dstTable As String)
        Dim dt As New DataTable
        Using cn As New SQLiteConnection("Data Source=" & srcDb)
            cn.Open()
            Using da As New SQLiteDataAdapter("SELECT * FROM " & srcTable & " ORDER BY pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, Year, MonthDay", cn)
                da.Fill(dt)
            End Using
        End Using
        If dt.Rows.Count = 0 Then
            Throw New Exception(srcTable & "のレコードがありません")
        End If

        Dim counts As New Dictionary(Of String, Integer())
        For Each dr As DataRow In dt.Rows
            Dim key As String = PairKey(dr)
            If Not counts.ContainsKey(key) Then
                counts(key) = New Integer(3) {}
            End If
            Dim rrNo As Integer = CInt(dr("rrNo"))
            If rrNo >= 1 AndAlso rrNo <= 998 Then
                Dim ijyo As String = CStr(dr("UMA_RACE")).Split(","c)(38)
                If ijyo <> "1" AndAlso ijyo <> "2" AndAlso ijyo <> "3" Then
                    Select Case CStr(dr("KurasuNo"))
                        Case "01", "02", "03"
                            Select Case CStr(dr("RACE")).Split(","c)(24)
                                Case "13", "14"
                                    counts(key)(0) += 1
                                Case "12"
                                    counts(key)(1) += 1
                                Case "11"
                                    counts(key)(2) += 1
                            End Select
                        Case "04"
                            counts(key)(3) += 1
                    End Select
                End If
            End If
        Next

        Dim names As New List(Of String)
        For Each col As DataColumn In dt.Columns
            names.Add(col.ColumnName)
        Next
        Using cn As New SQLiteConnection("Data Source=" & dstDb)
            cn.Open()
            Using cmd As SQLiteCommand = cn.CreateCommand()
                cmd.CommandText = "CREATE TABLE IF NOT EXISTS " & dstTable & " (" & String.Join(" text, ", names) & " text, Uezyuu text, Sazyu text, Nizyu text, GNzyu text, " &
                    "PRIMARY KEY(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum))"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO " & dstTable & " (" & String.Join(", ", names) & ", Uezyuu, Sazyu, Nizyu, GNzyu) VALUES(@" & String.Join(", @", names) & ", @Uezyuu, @Sazyu, @Nizyu, @GNzyu) " &
                    "On conflict(Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban, KettoNum, pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum) do nothing"
                Using tran As SQLiteTransaction = cn.BeginTransaction()
                    For Each dr As DataRow In dt.Rows
                        cmd.Parameters.Clear()
                        For Each name As String In names
                            cmd.Parameters.AddWithValue("@" & name, dr(name))
                        Next
                        Dim c() As Integer = counts(PairKey(dr))
                        cmd.Parameters.AddWithValue("@Uezyuu", c(0).ToString("000"))
                        cmd.Parameters.AddWithValue("@Sazyu", c(1).ToString("000"))
                        cmd.Parameters.AddWithValue("@Nizyu", c(2).ToString("000"))
                        cmd.Parameters.AddWithValue("@GNzyu", c(3).ToString("000"))
                        cmd.ExecuteNonQuery()
                    Next
                    tran.Commit()
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>The entered race and horse that a row belongs to.</summary>
    Private Function PairKey(dr As DataRow) As String
        Return dr("pYear") & "," & dr("pMonthDay") & "," & dr("pJyoCD") & "," & dr("pKaiji") & "," & dr("pNichiji") & "," & dr("pRaceNum") & "," & dr("pKettoNum")
    End Function

End Module
