' Fills the pUMA_RACE table in PiData.db. Each race already stored in pRACE is paired with its
' horse entries from JVData.db, and the horse record text is stored next to the race record text
' under one composite key. When fkey is non-empty, one more race named by fkey is added from
' ToJVData.db or sJVData.db, and toOrs chooses which. All inserts go through one reused command
' inside a single transaction on the PiData.db connection, with AddSqlParameters binding the
' values as @p0, @p1 and so on. Failures are not thrown; their text is left in Emes.
Imports AxJVDTLabLib
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports System.Data.SQLite
Imports System.Data

Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pRACE is read into memory once, and every source query runs before the single commit at the
    ''' end. Any return or exception before that commit leaves no inserts committed.
    ''' </summary>
    Private Sub Testnow2()
        Try
            ' The file name is relative, so the database is opened or created in the process's
            ' current directory.
            Using sqli As New SQLiteConnection("Data Source=PiData.db")
                sqli.Open()
                Dim sqlcmd As SQLiteCommand = sqli.CreateCommand
                Dim sqlctra As SQLiteTransaction
                Try
                    ' All columns are text. The key is the six race parts plus Umaban and
                    ' KettoNum, so a given horse in a given race is stored at most once. Each
                    ' insert's ON CONFLICT clause depends on this key.
                    sqlcmd.CommandText = "CREATE TABLE IF NOT EXISTS pUMA_RACE (pYear text, pMonthDay text, pJyoCD text, pKaiji text, pNichiji text, pRaceNum text, pUmaban text, pKettoNum text, pUMA_RACE text,  pRACE text,
                                                                    PRIMARY KEY(pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum))"
                    sqlcmd.ExecuteNonQuery()

                    Dim set9 As New DataSet
                    Dim reader As DataTable = New DataTable
                    ' pRACE uses "pr"-prefixed column names. The whole result is copied into a
                    ' DataTable before the transaction begins, and the loop below walks that copy.
                    Dim myta As New SQLiteDataAdapter("SELECT * FROM pRACE ORDER BY prYear, prMonthDay, prJyoCD, prKaiji, prNichiji, prRaceNum", sqli)
                    myta.Fill(set9, "PO")
                    reader = set9.Tables("PO")
                    myta.Dispose()

                    sqlcmd.CommandText = "pragma synchronous=Normal"
                    sqlcmd.ExecuteNonQuery()
                    sqlcmd.CommandText = "PRAGMA journal_mode=WAL"
                    sqlcmd.ExecuteNonQuery()
                    ' Every insert from all three sources happens inside this one transaction.
                    sqlctra = sqli.BeginTransaction()

                    For Each dr As DataRow In reader.Rows
                        ' This race record text is stored unchanged as pRACE beside every horse
                        ' row of the same race.
                        Dim prace As String = dr("pRACE")

                        Dim rereader As DataTable = New DataTable
                        ' A new JVData.db connection is opened and closed for each race. Its rows
                        ' are copied into rereader so they stay usable after the connection
                        ' closes.
                        Using sqri As New SQLiteConnection("Data Source=JVData.db")
                            sqri.Open()
                            Dim set8 As New DataSet
                            Dim myta2 As New SQLiteDataAdapter("SELECT * FROM UMA_RACE WHERE Year = @p0 And MonthDay = @p1 And JyoCD = @p2 And Kaiji = @p3 And  Nichiji = @p4 And RaceNum = @p5 ORDER BY Umaban", sqri)
                            ' The six key parts of the pRACE row are bound as @p0 to @p5, in the
                            ' same order as the WHERE clause.
                            AddSqlParameters(myta2.SelectCommand, dr("prYear"), dr("prMonthDay"), dr("prJyoCD"), dr("prKaiji"), dr("prNichiji"), dr("prRaceNum"))
                            myta2.Fill(set8, "PO2")
                            rereader = set8.Tables("PO2")
                            myta2.Dispose()

                        End Using
                        For Each dr2 As DataRow In rereader.Rows '1行ずつ取り出す
                            Dim umarace As String = dr2("UMA_RACE")
                            ' UMA_RACE is a comma-separated record, and position 17 is the only
                            ' field this loop may change. A record with fewer than 18 fields
                            ' raises an exception, whose message ends up in Emes.
                            Dim umaspl() As String = umarace.Split(",")
                            Dim yy As String = dr2("Year")
                            Dim yiy As Int32
                            ' If Year is not an integer, the whole method stops here with Emes
                            ' set. This happens before the commit.
                            If (Int32.TryParse(yy, yiy)) Then
                                yiy = Int32.Parse(yy)
                            Else
                                Emes = "2:Yearの数値変換エラー"
                                Return
                            End If
                            ' For years up to and including 2000, field 17 is lowered by one and
                            ' the record is joined again. Example: Year "1999" with field "05"
                            ' gives 5, then 4, then "04". Year "2001" keeps "05". A field of "00"
                            ' becomes -1 and is written as "-01". A non-integer field stops the
                            ' method the same way a bad Year does.
                            If (yiy <= 2000) Then
                                Dim redk As String = umaspl(17)
                                Dim intredk As Int32
                                If (Int32.TryParse(redk, intredk)) Then
                                    intredk = Int32.Parse(redk)
                                Else
                                    Emes = "2:馬齢の数値変換エラー"
                                    Return
                                End If
                                intredk -= 1
                                umaspl(17) = intredk.ToString("00")
                                umarace = String.Join(",", umaspl)

                                redk = Nothing
                                intredk = 0
                            End If


                            ' ON CONFLICT DO NOTHING keeps whichever row was stored first for a
                            ' key. A repeated key, within this run or from an earlier run, is
                            ' skipped without raising an error.
                            sqlcmd.CommandText = "INSERT INTO pUMA_RACE (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE) 
                                                                                                VALUES(@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)
                                                                                                On conflict(pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum)
                                                                                                do nothing"
                            ' Values follow the column list from @p0 to @p9. pUMA_RACE receives
                            ' the record, adjusted or not, and pRACE receives the race record.
                            AddSqlParameters(sqlcmd, dr2("Year"), dr2("MonthDay"), dr2("JyoCD"), dr2("Kaiji"), dr2("Nichiji"), dr2("RaceNum"), dr2("Umaban"), dr2("KettoNum"), umarace, prace)
                            sqlcmd.ExecuteNonQuery()

                            umarace = Nothing
                            umaspl = Nothing
                            yy = Nothing
                            yiy = 0
                        Next
                        rereader.Clear()
                        rereader.Dispose()
                        rereader = Nothing

                        prace = Nothing
                    Next

                    '東京競馬場、名古屋競馬場のオッズ独自連携
                    If (fkey <> "") Then
                        ' fkey is split on commas, and its first six parts are bound to the six
                        ' key columns of the queries below. If fkey has fewer than six parts, an
                        ' exception is raised.
                        Dim fkeyrasplit() As String = fkeyra.Split(",")
                        'fkeyおよびfkeyraを分解
                        Dim fkeysplit() As String = fkey.Split(",")

                        'fkeyからデータ作成
                        If (toOrs = "to") Then
                            ' ToJVData.db supplies only Toku race records. Each one is turned into
                            ' a single horse-style row.
                            Dim reader7 As DataTable = New DataTable

                            Using sqrx7 As New SQLiteConnection("Data Source=ToJVData.db")
                                sqrx7.Open()
                                Dim set7 As New DataSet
                                Dim myta7 As New SQLiteDataAdapter("SELECT * FROM Toku WHERE tYear = @p0 And tMonthDay = @p1 And tJyoCD = @p2 And tKaiji = @p3 And  tNichiji = @p4 And tRaceNum = @p5", sqrx7)
                                ' The same six fkey parts select the Toku rows, which makes the
                                ' result independent of the pRACE loop above.
                                AddSqlParameters(myta7.SelectCommand, fkeysplit(0), fkeysplit(1), fkeysplit(2), fkeysplit(3), fkeysplit(4), fkeysplit(5))
                                myta7.Fill(set7, "PO2")
                                reader7 = set7.Tables("PO2")
                                myta7.Dispose()
                            End Using

                            ' Each Toku row yields one insert with Umaban "00". Several rows
                            ' sharing field 39 therefore collapse into the first one by ON
                            ' CONFLICT.
                            For Each dr7 As DataRow In reader7.Rows
                                Dim rtoData As String = dr7("RACE")
                                Dim rspli() As String = rtoData.Split(",")

                                sqlcmd.CommandText = "INSERT INTO pUMA_RACE (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE) 
                                                                                                    VALUES(@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)
                                                                                                    On conflict(pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum)
                                                                                                    do nothing"
                                ' KettoNum is field 39 of the Toku record. The pUMA_RACE text
                                ' places fields 0–8 and 39–46 of that record at fixed positions,
                                ' with zeros and full-width spaces filling the other positions.
                                ' pRACE receives fkeyra as it is. A record with fewer than 47
                                ' fields raises an exception.
                                AddSqlParameters(sqlcmd, dr7("tYear"), dr7("tMonthDay"), dr7("tJyoCD"), dr7("tKaiji"), dr7("tNichiji"), dr7("tRaceNum"), "00", rspli(39), rspli(0) & "," & rspli(1) & "," & rspli(2) & "," & rspli(3) & "," & rspli(4) & "," & rspli(5) & "," & rspli(6) & "," & rspli(7) & "," & rspli(8) & ",0,00," & rspli(39) & "," & rspli(40) & "," & rspli(41) & "," & rspli(42) & ",0,00,00," & rspli(43) & "," & rspli(44) & "," & rspli(45) & ",000000,　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　,　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　,　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　," & rspli(46) & ",000,0,0,00000,00000,　　　　,　　　　,0,0,   , ,   ,0,00,00,0,0,0000,   ,   ,   ,00,00,00,00,0000,00,00000000,00000000,000,000,000,000,0000000000,　　　　　　　　　　　　　　　　　　,0000000000,　　　　　　　　　　　　　　　　　　,0000000000,　　　　　　　　　　　　　　　　　　,0000,0,0,00000,0000,0000,00,0", fkeyra)
                                sqlcmd.ExecuteNonQuery()
                                rtoData = Nothing
                                Erase rspli
                            Next
                            reader7.Clear()
                            reader7.Dispose()
                            reader7 = Nothing
                        ElseIf (toOrs = "s") Then
                            'sJVData対応
                            Dim reader7 As DataTable = New DataTable

                            ' In the "s" branch, both race and horse records come from sJVData.db.
                            ' They are read through two separate connections using the same six
                            ' key parts.
                            Using sqrx7 As New SQLiteConnection("Data Source=sJVData.db")
                                sqrx7.Open()
                                Dim set7 As New DataSet
                                Dim myta7 As New SQLiteDataAdapter("SELECT * FROM RACEs where rYear = @p0 and rMonthDay = @p1 and rJyoCD = @p2 and rKaiji = @p3 and rNichiji = @p4 and rRaceNum = @p5", sqrx7)
                                AddSqlParameters(myta7.SelectCommand, fkeysplit(0), fkeysplit(1), fkeysplit(2), fkeysplit(3), fkeysplit(4), fkeysplit(5))
                                myta7.Fill(set7, "PO2")
                                reader7 = set7.Tables("PO2")
                                myta7.Dispose()
                            End Using

                            Dim reader8 As DataTable = New DataTable
                            Using sqri As New SQLiteConnection("Data Source=sJVData.db")
                                sqri.Open()
                                Dim set8 As New DataSet
                                Dim myta2 As New SQLiteDataAdapter("SELECT * FROM UMA_RACEs WHERE Year = @p0 And MonthDay = @p1 And JyoCD = @p2 And Kaiji = @p3 And  Nichiji = @p4 And RaceNum = @p5 ORDER BY Umaban", sqri)
                                AddSqlParameters(myta2.SelectCommand, fkeysplit(0), fkeysplit(1), fkeysplit(2), fkeysplit(3), fkeysplit(4), fkeysplit(5))
                                myta2.Fill(set8, "PO2")
                                reader8 = set8.Tables("PO2")
                                myta2.Dispose()

                            End Using
                            ' Every race row is paired with every horse row. With one matching
                            ' race row, this gives one insert per horse. With two, each horse key
                            ' repeats, and ON CONFLICT keeps the text of the first race row.
                            For Each dr7 As DataRow In reader7.Rows
                                Dim rtoData As String = dr7("RACE")
                                For Each dr9 As DataRow In reader8.Rows
                                    Dim rtoData9 As String = dr9("UMA_RACE")
                                    sqlcmd.CommandText = "INSERT INTO pUMA_RACE (pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum, pUMA_RACE, pRACE) 
                                                                                                VALUES(@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)
                                                                                                On conflict(pYear, pMonthDay, pJyoCD, pKaiji, pNichiji, pRaceNum, pUmaban, pKettoNum)
                                                                                                do nothing"
                                    ' Both texts are stored unchanged here. The Year-based change
                                    ' to field 17 is applied only to JVData.db rows.
                                    AddSqlParameters(sqlcmd, dr9("Year"), dr9("MonthDay"), dr9("JyoCD"), dr9("Kaiji"), dr9("Nichiji"), dr9("RaceNum"), dr9("Umaban"), dr9("KettoNum"), rtoData9, rtoData)
                                    sqlcmd.ExecuteNonQuery()
                                    rtoData9 = ""
                                    rtoData9 = Nothing
                                Next
                                rtoData = ""
                                rtoData = Nothing
                            Next

                            reader8.Clear()
                            reader8.Rows.Clear()
                            reader8.Columns.Clear()
                            reader8.Dispose()
                            reader8 = Nothing

                            reader7.Clear()
                            reader7.Rows.Clear()
                            reader7.Columns.Clear()
                            reader7.Dispose()
                            reader7 = Nothing
                        End If

                    End If


                    reader.Clear()
                    reader.Dispose()
                    reader = Nothing

                    ' Commit is reached only after every loop above has finished without error.
                    ' Otherwise the connection is disposed with these inserts uncommitted.
                    sqlctra.Commit()
                    sqli.Close()
                    sqlctra.Dispose()
                    sqlctra = Nothing
                Finally
                    ' The finally block disposes the reused command on every way out of the inner
                    ' Try, including the early returns.
                    If (sqlcmd IsNot Nothing) Then
                        sqlcmd.Dispose()
                    End If
                End Try
            End Using
        Catch ex As Exception
            ' Errors from opening, querying or inserting are reported only through this message in
            ' Emes.
            Emes = ex.Message
        End Try
    End Sub

    Private Shared Sub AddSqlParameters(ByVal cmd As SQLiteCommand, ByVal ParamArray values() As Object)
        ' The parameters are cleared first because one command is reused for every insert. Without
        ' this, the previous statement's @p entries would remain.
        cmd.Parameters.Clear()
        For idx As Integer = 0 To values.Length - 1
            ' Every value is converted to a string, so each column receives text. Nothing becomes
            ' an empty string.
            cmd.Parameters.AddWithValue("@p" & idx, Convert.ToString(values(idx)))
        Next
    End Sub


End Class
