Imports System.IO
Imports System.Xml

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

    Private Sub Form5_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RadioButton1.Checked = True
        With DataGridView1
            .Columns.Clear()
            .Rows.Clear()
            .DataSource = Nothing
        End With
        objCodeConv = New clsCodeConv
        With objCodeConv
            .FileName = Application.StartupPath & "\CodeTable.csv"
        End With
        ' klftime.xml is the copy of lftime.xml taken when データ作成 last finished, so it tells
        ' which JVData the current KakoJyuK.db was made from.
        If File.Exists(Application.StartupPath & "\klftime.xml") Then
            Label3.Text = Kakotime()
        End If
    End Sub

    ''' <summary>
    ''' データ作成: builds KakoJyuK.db anew from JVData.db, step by step as Form3's Button7 does.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            'クリック後にボタン無効化
            Me.Cursor = Cursors.AppStarting
            Button1.Enabled = False
            Button2.Enabled = False

            'setupチェック
            If (File.Exists(Application.StartupPath & "\lftime.xml") = False) Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("セットアップをしてください。", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Buttyu()
                GC.Collect()
                Exit Sub
            End If

            Emes = ""
            Label1.Text = "処理中00:00経過"
            Application.DoEvents()

            'stopwatch
            swt = New Stopwatch
            swt.Start()

            ' The old file and its time stamp go first, so a run that stops leaves no stamp.
            File.Delete(Application.StartupPath & "\KakoJyuK.db")
            File.Delete(Application.StartupPath & "\klftime.xml")
            Label3.Text = "0000/0000/0000/00"

            Testnow2()
            If Kekka("2") Then Exit Sub
            Testnow3()
            If Kekka("3") Then Exit Sub
            Testnow4()
            If Kekka("4") Then Exit Sub
            Testnow5()
            If Kekka("5") Then Exit Sub
            Testnow10()
            If Kekka("10") Then Exit Sub
            Testnow11()
            If Kekka("11") Then Exit Sub
            Testnow15()
            If Kekka("15") Then Exit Sub

            File.Copy(Application.StartupPath & "\lftime.xml", Application.StartupPath & "\klftime.xml")
            Label3.Text = Kakotime()

            swt.Stop()
            '完了メッセージ
            Label1.Text = "完了" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5)
            Me.Cursor = Cursors.Default
            MessageBox.Show("完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Emes = Nothing
            Buttyu()
            swt = Nothing
            GC.Collect()

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Emes = Nothing
            Buttyu()
            If swt IsNot Nothing Then
                swt.Stop()
            End If
            swt = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' 出力: writes pUMA_RACEm for the chosen radio button and exports it.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            'クリック後にボタン無効化
            Me.Cursor = Cursors.AppStarting
            Button1.Enabled = False
            Button2.Enabled = False

            'setupチェック
            If (File.Exists(Application.StartupPath & "\lftime.xml") = False) Then
                Me.Cursor = Cursors.Default
                MessageBox.Show("セットアップをしてください。", "セットアップをしてください", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Buttyu()
                GC.Collect()
                Exit Sub
            End If

            Emes = ""
            DataGridView1.DataSource = Nothing
            DataGridView1.Columns.Clear()
            DataGridView1.Rows.Clear()
            Label1.Text = "処理中00:00経過"
            Application.DoEvents()

            'stopwatch
            swt = New Stopwatch
            swt.Start()

            File.Delete(Application.StartupPath & "\sKakoJyu.db")
            Testnow19()
            If Kekka("19") Then Exit Sub

            ' A choice by racecourse or 前走 mixes races of every kind, so it takes Testnow7b, which
            ' adds the kind, class and sex rule of each Pi race.
            If RadioButton1.Checked OrElse RadioButton2.Checked OrElse RadioButton3.Checked OrElse RadioButton4.Checked OrElse RadioButton5.Checked OrElse RadioButton6.Checked Then
                Testnow7()
            Else
                Testnow7b()
            End If
            If Kekka("7") Then Exit Sub

            swt.Stop()
            '完了メッセージ
            Label1.Text = "完了" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5)
            Me.Cursor = Cursors.Default
            MessageBox.Show("完了", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Emes = Nothing
            Buttyu()
            swt = Nothing
            GC.Collect()

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Emes = Nothing
            Buttyu()
            If swt IsNot Nothing Then
                swt.Stop()
            End If
            swt = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Ends the run when the step just done left Emes set: shows it with the step number, gives
    ''' the buttons back and stops the stopwatch. Otherwise shows the elapsed time and returns False.
    ''' </summary>
    Private Function Kekka(no As String) As Boolean
        If Emes <> "" Then
            Me.Cursor = Cursors.Default
            MessageBox.Show(no & ":" & Emes, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Emes = Nothing
            Buttyu()
            swt.Stop()
            swt = Nothing
            GC.Collect()
            Return True
        End If
        Label1.Text = "処理中" & Microsoft.VisualBasic.Mid(swt.Elapsed.ToString, 4, 5) & "経過"
        Application.DoEvents()
        Return False
    End Function

    ''' <summary>
    ''' The lftime kept in klftime.xml (yyyyMMddHHmmss) in Label3's form 0000/0000/0000/00.
    ''' </summary>
    Private Function Kakotime() As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Application.StartupPath & "\klftime.xml")
        Dim strlftime As String = xmlDoc.SelectSingleNode("//lftime").InnerText
        Return Microsoft.VisualBasic.Left(strlftime, 4) & "/" & Mid(strlftime, 5, 4) & "/" & Mid(strlftime, 9, 4) & "/" & Mid(strlftime, 13, 2)
    End Function

    'ボタン有効化
    Private Sub Buttyu()
        Button1.Enabled = True
        Button2.Enabled = True
    End Sub

End Class
