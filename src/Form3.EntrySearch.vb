' Finds the first race entry record in a SQLite database that passes a set of filters and adds it
' as one row to DataGridView1. Each public method reads its table in a fixed sort order, splits
' the RACE text on commas, and tests the deletion flag, an optional racecourse-code list, the Like
' pattern in sPi and the threshold in imNentuki. The first row that passes fills the grid cells,
' copies a key slice into fkey and its row number into rCoun, then the scan stops. Callers must
' set sPi and imNentuki beforehand, and errors come back as text in Emes, not as exceptions.
Imports System.Data.SQLite

Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans Toku in ToJVData.db and keeps only the ten racecourse codes listed below. On a match
    ''' it fills one grid row and sets fkey, fkeyra and rCoun. If nothing matches, the grid and
    ''' those fields are left unchanged.
    ''' </summary>
    Public Sub ToComtori()
        Try
            ' The data source is a relative file name, so the file that opens depends on the
            ' process's current directory.
            Using DB As New SQLiteConnection("Data Source=ToJVData.db")
                DB.Open()
                Using cmd As SQLiteCommand = DB.CreateCommand             'コマンド定義

                    ' This sort order decides which record is "first". The earliest row by year,
                    ' month-day, course, kaiji, nichiji and race number that passes every filter
                    ' is the one shown.
                    cmd.CommandText = "SELECT * FROM Toku ORDER BY tYear, tMonthDay, tJyoCD, tKaiji, tNichiji, tRaceNum"
                    Using rd As SQLiteDataReader = cmd.ExecuteReader          'Dtataセット
                        ' An empty table goes to the Else branch, which leaves the method through
                        ' Exit Try. Emes is not set in that case.
                        If rd.HasRows Then
                            While rd.Read

                                ' The column value is converted implicitly to String. A null RACE
                                ' value throws there, and the Catch below turns that into Emes.
                                Dim str As String = rd("RACE")
                                ' Each single quote becomes two, and the doubled quotes carry into
                                ' the split fields, grid cells, fkey and fkeyra. After "O'X", for
                                ' example, the slice taken by Mid(str, 15, 21) also starts one
                                ' character earlier in the original text.
                                If str.IndexOf("'"c) > -1 Then
                                    str = str.Replace("'", "''")
                                End If
#Region "分割処理"
                                'コンマで分割
                                Dim strAry() As String = str.Split(","c)
#End Region

                                '条件指定（データ区分 、コース名　）
                                If strAry(1) <> "9" Then                   '削除されたレースを除く
                                    ' The split needs at least two fields for the deletion check
                                    ' to run. Any matching row must reach index 37 because of
                                    ' fkeyra. A shorter array throws IndexOutOfRangeException,
                                    ' which the Catch turns into Emes.
                                    Dim jyoCD As String = rd("tJyoCD")
                                    Select Case jyoCD
                                        ' Only these ten codes go on to the pattern and date
                                        ' tests. Any other code falls out of the Select with no
                                        ' Case Else and the loop moves to the next row.
                                        Case "05", "06", "08", "09", "03", "04", "07", "10", "01", "02"        '他場を除く
                                            ' Like is VB pattern matching, so wildcards in sPi (*,
                                            ' ?, #, [...]) apply. Leading and trailing spaces in
                                            ' field 11 are trimmed before the match.
                                            If strAry(11).Trim Like sPi Then           'コース名の複数
                                                ' The two columns are joined as text before parsing.
                                                ' For example, "12" and "0345" give "120345", which
                                                ' parses to 120345.
                                                Dim dat As String = rd("tYear") & rd("tMonthDay")
                                                Dim num As Integer
                                                ' A value that is not a valid Integer (non-digits,
                                                ' or too large for Integer) ends the whole scan with
                                                ' this message in Emes. Rows later in the sort order
                                                ' are not looked at.
                                                If (Integer.TryParse(dat, num) = True) Then
                                                    num = Integer.Parse(dat)
                                                Else
                                                    Emes = "2:Tonentukiの数値変換エラー"
                                                    Exit Try
                                                End If
                                                ' The comparison is strictly greater, so a record
                                                ' whose number equals imNentuki is skipped. With
                                                ' imNentuki at 0, any positive number passes.
                                                If num > imNentuki Then
#Region "性別"
                                                    ' Takes the second character of field 24 after
                                                    ' trailing spaces are removed. For "x2", sexCD is
                                                    ' "2" and the label is "牝". A field shorter than two
                                                    ' characters gives an empty string, which falls to
                                                    ' Case Else and yields "er".
                                                    Dim sexCD As String = Mid(strAry(24).TrimEnd, 2, 1)
                                                    Dim sex As String
                                                    Select Case sexCD
                                                        Case "4"
                                                            sex = "牡牝"
                                                        Case "2"
                                                            sex = "牝"
                                                        Case "3"
                                                            sex = "牡セ"
                                                        Case "1"
                                                            sex = "牡"
                                                        Case "0"
                                                            sex = "なし"
                                                        Case Else
                                                            sex = "er"
                                                    End Select
#End Region
                                                    'データグリッドビューに、出馬表の入力
                                                    Dim n As Integer
                                                    ' Rows.Count - 1 is taken as the index of the row
                                                    ' just added. With two rows before the add, n is 2
                                                    ' and the No. cell shows 3.
                                                    DataGridView1.Rows.Add()
                                                    n = DataGridView1.Rows.Count - 1
                                                    DataGridView1.Rows(n).Cells(0).Value = n + 1                     'No.
                                                    DataGridView1.Rows(n).Cells(1).Value = strAry(3)                 '枠番
                                                    DataGridView1.Rows(n).Cells(2).Value = strAry(4)                 '馬番
                                                    DataGridView1.Rows(n).Cells(3).Value = strAry(6)                 '馬名
                                                    ' Columns 4, 7, 8, 9 and 12 go through
                                                    ' objCodeConv.GetCodeName with a fixed table string,
                                                    ' the raw field value and a third argument. Column 9
                                                    ' keeps only the first character of that result.
                                                    DataGridView1.Rows(n).Cells(4).Value = objCodeConv.GetCodeName("2001", strAry(5), "3")                   '注目度
                                                    DataGridView1.Rows(n).Cells(5).Value = strAry(7)            '騎手 FullName
                                                    DataGridView1.Rows(n).Cells(6).Value = strAry(11).TrimEnd   '騎手名（文字）
                                                    DataGridView1.Rows(n).Cells(7).Value = objCodeConv.GetCodeName("2003", strAry(22), "1")                 '調教師
                                                    DataGridView1.Rows(n).Cells(8).Value = objCodeConv.GetCodeName("2005", strAry(23), "2")                  '馬主
                                                    DataGridView1.Rows(n).Cells(9).Value = Strings.Left(objCodeConv.GetCodeName("2008", strAry(25), "1"), 1)                      '生産者
                                                    DataGridView1.Rows(n).Cells(10).Value = sex                      '性別
                                                    DataGridView1.Rows(n).Cells(11).Value = strAry(31)               '父
                                                    DataGridView1.Rows(n).Cells(12).Value = objCodeConv.GetCodeName("2009", strAry(32), "2")                 '母
                                                    ' Mid is 1-based, so this takes characters 15
                                                    ' through 35 of the quote-doubled record. If the
                                                    ' record is shorter, Mid returns whatever is there
                                                    ' and does not throw.
                                                    DataGridView1.Rows(n).Cells(13).Value = Mid(str, 15, 21)         '出馬表キー
                                                    fkey = Mid(str, 15, 21)
                                                    ' fkeyra rebuilds the record in a wider layout.
                                                    ' Source fields 0–22 come first, then a blank field,
                                                    ' then fields 23–30, a fixed full-width-space field,
                                                    ' field 31, "0000", field 32, "00", field 33, a
                                                    ' blank, runs of fixed zero fields, field 37, and
                                                    ' more fixed filler. Fields 34–36 are not carried.
                                                    ' From field 23 on, fkeyra positions are therefore
                                                    ' shifted from strAry positions: source 23 lands at
                                                    ' 24, 24 at 25, 31 at 33 and 32 at 35.
                                                    fkeyra = strAry(0) & "," & strAry(1) & "," & strAry(2) & "," & strAry(3) & "," & strAry(4) & "," & strAry(5) & "," & strAry(6) & "," & strAry(7) & "," & strAry(8) & "," & strAry(9) & "," & strAry(10) & "," & strAry(11) & "," & strAry(12) & "," & strAry(13) & "," & strAry(14) & "," & strAry(15) & "," & strAry(16) & "," & strAry(17) & "," & strAry(18) & "," & strAry(19) & "," & strAry(20) & "," & strAry(21) & "," & strAry(22) & ", ," & strAry(23) & "," & strAry(24) & "," & strAry(25) & "," & strAry(26) & "," & strAry(27) & "," & strAry(28) & "," & strAry(29) & "," & strAry(30) & "," &
                                                               "　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　," & strAry(31) & ",0000," & strAry(32) & ",00," & strAry(33) & ",  ,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,0000,0000," & strAry(37) & ",00,00,0,0,0,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,0000,000,000,000,000,0,0,                                                                      ,0,0,                                                                      ,0,0,                                                                      ,0,0,                                                                      ,0"
                                                    ' The date threshold is cleared after a match.
                                                    ' Before another search, the caller must set
                                                    ' mNentuki and imNentuki again, or the next call of
                                                    ' any method here accepts every positive date
                                                    ' number.
                                                    mNentuki = Nothing                                  'Tonentuki初期化
                                                    imNentuki = 0
                                                    sexCD = Nothing
                                                    sex = Nothing
                                                    ' rCoun holds the 1-based grid row number, the same
                                                    ' value written to the No. cell.
                                                    rCoun = n + 1
                                                    str = Nothing
                                                    strAry = Nothing
                                                    ' Only the first passing record is added per call.
                                                    ' Exit While skips the per-row clearing below, which
                                                    ' does not matter because str and strAry go out of
                                                    ' scope anyway.
                                                    Exit While
                                                End If
                                            End If
                                    End Select
                                    jyoCD = Nothing
                                End If
                                str = Nothing
                                strAry = Nothing
                            End While
                            ' Closes the reader before the enclosing Using disposes it, so the
                            ' connection close that follows runs with no open reader.
                            rd.Close()
                        Else
                            ' Exit Try inside the Using blocks still disposes the reader, command
                            ' and connection as control leaves them.
                            DB.Close()
                            Exit Try
                        End If
                    End Using
                End Using
                DB.Close()
            End Using

        Catch ex As Exception
            ' Only the message text is kept and nothing is rethrown. A failure after
            ' DataGridView1.Rows.Add leaves that row in the grid, partly filled.
            Emes = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same path as ToComtori but has no racecourse-code filter, so a passing row from
    ''' any course can be picked. It writes the same grid columns and the same fkey, fkeyra and
    ''' rCoun values.
    ''' </summary>
    Public Sub ToTbtori()
        Try
            Using DB As New SQLiteConnection("Data Source=ToJVData.db")
                DB.Open()
                Using cmd As SQLiteCommand = DB.CreateCommand             'コマンド定義

                    cmd.CommandText = "SELECT * FROM Toku ORDER BY tYear, tMonthDay, tJyoCD, tKaiji, tNichiji, tRaceNum"
                    Using rd As SQLiteDataReader = cmd.ExecuteReader          'Dtataセット
                        If rd.HasRows Then
                            While rd.Read

                                Dim str As String = rd("RACE")
                                If str.IndexOf("'"c) > -1 Then
                                    str = str.Replace("'", "''")
                                End If
#Region "分割処理"
                                'コンマで分割
                                Dim strAry() As String = str.Split(","c)
#End Region

                                '条件指定（データ区分 、コース名　）
                                If strAry(1) <> "9" Then                   '削除されたレースを除く
                                    ' Here the pattern test comes straight after the deletion
                                    ' check, because there is no Select on tJyoCD.
                                    If strAry(11).Trim Like sPi Then           'コース名の複数
                                        Dim dat As String = rd("tYear") & rd("tMonthDay")
                                        Dim num As Integer
                                        If (Integer.TryParse(dat, num) = True) Then
                                            num = Integer.Parse(dat)
                                        Else
                                            Emes = "2:Tonentukiの数値変換エラー"
                                            Exit Try
                                        End If
                                        ' The same strict comparison applies: a number equal to
                                        ' imNentuki is skipped.
                                        If num > imNentuki Then
#Region "性別"
                                            Dim sexCD As String = Mid(strAry(24).TrimEnd, 2, 1)
                                            Dim sex As String
                                            Select Case sexCD
                                                Case "4"
                                                    sex = "牡牝"
                                                Case "2"
                                                    sex = "牝"
                                                Case "3"
                                                    sex = "牡セ"
                                                Case "1"
                                                    sex = "牡"
                                                Case "0"
                                                    sex = "なし"
                                                Case Else
                                                    sex = "er"
                                            End Select
#End Region
                                            'データグリッドビューに、出馬表の入力
                                            Dim n As Integer
                                            DataGridView1.Rows.Add()
                                            n = DataGridView1.Rows.Count - 1
                                            DataGridView1.Rows(n).Cells(0).Value = n + 1                     'No.
                                            DataGridView1.Rows(n).Cells(1).Value = strAry(3)                 '枠番
                                            DataGridView1.Rows(n).Cells(2).Value = strAry(4)                 '馬番
                                            DataGridView1.Rows(n).Cells(3).Value = strAry(6)                 '馬名
                                            DataGridView1.Rows(n).Cells(4).Value = objCodeConv.GetCodeName("2001", strAry(5), "3")                   '注目度
                                            DataGridView1.Rows(n).Cells(5).Value = strAry(7)            '騎手 FullName
                                            DataGridView1.Rows(n).Cells(6).Value = strAry(11).TrimEnd   '騎手名（文字）
                                            DataGridView1.Rows(n).Cells(7).Value = objCodeConv.GetCodeName("2003", strAry(22), "1")                 '調教師
                                            DataGridView1.Rows(n).Cells(8).Value = objCodeConv.GetCodeName("2005", strAry(23), "2")                  '馬主
                                            DataGridView1.Rows(n).Cells(9).Value = Strings.Left(objCodeConv.GetCodeName("2008", strAry(25), "1"), 1)                      '生産者
                                            DataGridView1.Rows(n).Cells(10).Value = sex                      '性別
                                            DataGridView1.Rows(n).Cells(11).Value = strAry(31)               '父
                                            DataGridView1.Rows(n).Cells(12).Value = objCodeConv.GetCodeName("2009", strAry(32), "2")                 '母
                                            DataGridView1.Rows(n).Cells(13).Value = Mid(str, 15, 21)         '出馬表キー
                                            fkey = Mid(str, 15, 21)
                                            ' This builds the same wider layout as in ToComtori,
                                            ' so readers of fkeyra see one format whichever method
                                            ' produced it.
                                            fkeyra = strAry(0) & "," & strAry(1) & "," & strAry(2) & "," & strAry(3) & "," & strAry(4) & "," & strAry(5) & "," & strAry(6) & "," & strAry(7) & "," & strAry(8) & "," & strAry(9) & "," & strAry(10) & "," & strAry(11) & "," & strAry(12) & "," & strAry(13) & "," & strAry(14) & "," & strAry(15) & "," & strAry(16) & "," & strAry(17) & "," & strAry(18) & "," & strAry(19) & "," & strAry(20) & "," & strAry(21) & "," & strAry(22) & ", ," & strAry(23) & "," & strAry(24) & "," & strAry(25) & "," & strAry(26) & "," & strAry(27) & "," & strAry(28) & "," & strAry(29) & "," & strAry(30) & "," &
                                                       "　　　　　　　　　　　　　　　　　　　　　　　　　　　　　　," & strAry(31) & ",0000," & strAry(32) & ",00," & strAry(33) & ",  ,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,00000000,0000,0000," & strAry(37) & ",00,00,0,0,0,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,000,0000,000,000,000,000,0,0,                                                                      ,0,0,                                                                      ,0,0,                                                                      ,0,0,                                                                      ,0"
                                            ' As in ToComtori, imNentuki must be set again before
                                            ' the next search.
                                            mNentuki = Nothing                                  'Tonentuki初期化
                                            imNentuki = 0
                                            sexCD = Nothing
                                            sex = Nothing
                                            rCoun = n + 1
                                            str = Nothing
                                            strAry = Nothing
                                            ' The scan stops at the first row added. Later rows in
                                            ' the sort order are never read.
                                            Exit While
                                        End If
                                    End If
                                End If
                                str = Nothing
                                strAry = Nothing
                            End While
                            rd.Close()
                        Else
                            DB.Close()
                            Exit Try
                        End If
                    End Using
                End Using
                DB.Close()
            End Using

        Catch ex As Exception
            ' A failure leaves Emes holding the exception message. Any grid row already added
            ' stays in place.
            Emes = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The sJVData.db counterpart of ToComtori: takes the first race of RACEs at racecourse codes
    ''' 01-10 whose name matches sPi and whose date is after imNentuki, adds its grid row, fills
    ''' fkey and sets srCoun.
    ''' </summary>
    Public Sub sComtori()
        sTori(True)
    End Sub

    ''' <summary>
    ''' Same as sComtori but without the racecourse-code filter, as ToTbtori is to ToComtori.
    ''' </summary>
    Public Sub sTbtori()
        sTori(False)
    End Sub

    ''' <summary>
    ''' Reads RACEs in sJVData.db and applies the same filters as ToComtori, with the course-code
    ''' check switched by jyoOnly. It reads no HasRows flag: an empty table just ends the While loop
    ''' and nothing is set.
    ''' </summary>
    Private Sub sTori(jyoOnly As Boolean)
        Try
            Using DB As New SQLiteConnection("Data Source=sJVData.db")
                DB.Open()
                Using cmd As SQLiteCommand = DB.CreateCommand
                    ' The r-prefixed columns give the same ordering rule as the Toku query, so the
                    ' first passing record is the earliest by these keys.
                    cmd.CommandText = "SELECT * FROM RACEs ORDER BY rYear, rMonthDay, rJyoCD, rKaiji, rNichiji, rRaceNum"
                    Using rd As SQLiteDataReader = cmd.ExecuteReader
                        While rd.Read
                            Dim str As String = rd("RACE")
                            If str.IndexOf("'"c) > -1 Then
                                str = str.Replace("'", "''")
                            End If
                            ' RACEs holds the layout of RACE in JVData.db, so the fields are those
                            ' that Comtori reads.
                            Dim strAry() As String = str.Split(","c)
                            ' rJyoCD is read for every row, even when jyoOnly is False and the
                            ' value is never tested.
                            Dim jyoCD As String = rd("rJyoCD")
                            ' AndAlso and OrElse short-circuit. When jyoOnly is False, Contains is
                            ' skipped. When the deletion flag is "9", neither the code list nor
                            ' the pattern is evaluated.
                            If strAry(1) <> "9" AndAlso (jyoOnly = False OrElse
                                {"05", "06", "08", "09", "03", "04", "07", "10", "01", "02"}.Contains(jyoCD)) AndAlso
                                strAry(11).Trim Like sPi Then
                                Dim num As Integer
                                ' The joined year and month-day text must parse as Integer. A
                                ' failure sets this message and ends the scan with no row added.
                                If Integer.TryParse(rd("rYear") & rd("rMonthDay"), num) = False Then
                                    Emes = "2:snentukiの数値変換エラー"
                                    Exit Try
                                End If
                                If num > imNentuki Then
                                    Dim sex As String
                                    ' Index 25 here matches where fkeyra places source field 24.
                                    ' In the same way, indices 24, 26, 33 and 35 below match
                                    ' fkeyra's positions for source fields 23, 25, 31 and 32.
                                    ' Index 22 is the same in both layouts.
                                    Select Case Mid(strAry(25).TrimEnd, 2, 1)
                                        Case "4"
                                            sex = "牡牝"
                                        Case "2"
                                            sex = "牝"
                                        Case "3"
                                            sex = "牡セ"
                                        Case "1"
                                            sex = "牡"
                                        Case "0"
                                            sex = "なし"
                                        Case Else
                                            sex = "er"
                                    End Select
                                    DataGridView1.Rows.Add()
                                    Dim n As Integer = DataGridView1.Rows.Count - 1
                                    DataGridView1.Rows(n).Cells(0).Value = n + 1
                                    DataGridView1.Rows(n).Cells(1).Value = strAry(3)
                                    DataGridView1.Rows(n).Cells(2).Value = strAry(4)
                                    DataGridView1.Rows(n).Cells(3).Value = strAry(6)
                                    DataGridView1.Rows(n).Cells(4).Value = objCodeConv.GetCodeName("2001", strAry(5), "3")
                                    DataGridView1.Rows(n).Cells(5).Value = strAry(7)
                                    DataGridView1.Rows(n).Cells(6).Value = strAry(11).TrimEnd
                                    DataGridView1.Rows(n).Cells(7).Value = objCodeConv.GetCodeName("2003", strAry(22), "1")
                                    ' The owner, breeder, sire and dam columns read the shifted
                                    ' positions 24, 26, 33 and 35 described above.
                                    DataGridView1.Rows(n).Cells(8).Value = objCodeConv.GetCodeName("2005", strAry(24), "2")
                                    DataGridView1.Rows(n).Cells(9).Value = Strings.Left(objCodeConv.GetCodeName("2008", strAry(26), "1"), 1)
                                    DataGridView1.Rows(n).Cells(10).Value = sex
                                    DataGridView1.Rows(n).Cells(11).Value = strAry(33)
                                    DataGridView1.Rows(n).Cells(12).Value = objCodeConv.GetCodeName("2009", strAry(35), "2")
                                    DataGridView1.Rows(n).Cells(13).Value = Mid(str, 15, 21)
                                    ' Mid is applied to the whole record string, so the slice
                                    ' covers characters 15 through 35 as in the Toku methods.
                                    fkey = Mid(str, 15, 21)
                                    ' The same threshold reset applies, so the caller must set
                                    ' imNentuki again before the next search.
                                    mNentuki = Nothing
                                    imNentuki = 0
                                    rCoun = n + 1
                                    ' srCoun is set only on this path. It becomes True only when a
                                    ' row was added from sJVData.db.
                                    srCoun = True
                                    Exit While
                                End If
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Errors, including a short split array or a null RACE value, end up only as message
            ' text in Emes.
            Emes = ex.Message
        End Try
    End Sub

End Class
