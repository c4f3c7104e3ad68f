Imports System.Data.SQLite

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These fields start as Nothing, 0 or False when the form is created, and neither New nor
    ''' Form3_Load assigns any of them, so code that reads one must not assume it was set before
    ''' that point.
    ''' </summary>
    Private Emes As String
    Private sPi As String
    ''' <summary>
    ''' swt stays Nothing until a Stopwatch is assigned to it, so calling Start or reading Elapsed
    ''' on it before then throws a NullReferenceException.
    ''' </summary>
    Private swt As Stopwatch
    Private rCoun As Integer
    Private srCoun As Boolean
    Private mNentuki As String
    Private imNentuki As Integer
    Private fkey As String
    Private fkeyra As String
    Private toOrs As String

    ''' <summary>
    ''' InitializeComponent must run before anything touches a control, because the control fields
    ''' stay Nothing until it creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base form release its own handle even if disposing the designer
        ' components throws.
        Try
            ' When disposing is False the call comes from finalization, so managed objects are
            ' left alone. InitializeComponent never assigns components, so as this form stands the
            ' check finds Nothing and skips the inner Dispose.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The same disposing flag is passed on, so the base form follows the same
            ' explicit-dispose or finalizer path as this override.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(29, 89)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 50)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "決定"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!)
        Me.TextBox1.Location = New System.Drawing.Point(12, 57)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(144, 23)
        Me.TextBox1.TabIndex = 1
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.Location = New System.Drawing.Point(197, 12)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowTemplate.Height = 21
        Me.DataGridView1.Size = New System.Drawing.Size(970, 537)
        Me.DataGridView1.TabIndex = 4
        '
        'ComboBox3
        '
        Me.ComboBox3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!)
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Location = New System.Drawing.Point(12, 27)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(179, 24)
        Me.ComboBox3.TabIndex = 5
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(29, 145)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(83, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "レース名クリア"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(29, 174)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 23)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "グリッドビュークリア"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(29, 203)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "行削除"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(29, 232)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 23)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "行追加"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button7.Location = New System.Drawing.Point(29, 312)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(80, 50)
        Me.Button7.TabIndex = 11
        Me.Button7.Text = "出力"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(29, 489)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(75, 23)
        Me.Button8.TabIndex = 12
        Me.Button8.Text = "全CSV"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(26, 533)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 16)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "経過時間00:00"
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button6.Location = New System.Drawing.Point(29, 389)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(80, 50)
        Me.Button6.TabIndex = 14
        Me.Button6.Text = "実績検索"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("MS UI Gothic", 11.0!)
        Me.CheckBox1.Location = New System.Drawing.Point(29, 287)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(113, 19)
        Me.CheckBox1.TabIndex = 15
        Me.CheckBox1.Text = "当該レースまで"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Form3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(1184, 561)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.ComboBox3)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Name = "Form3"
        Me.Text = "レース選択"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses attach to these controls. Removing it from a
    ''' field breaks every handler that names that control.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' AllowUserToAddRows is False in InitializeComponent, so the grid never shows the blank
    ''' new-row line, and Rows.Count equals the number of real rows.
    ''' </summary>
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Form3_Load fills this list and makes it DropDownList, so before Load runs it has no items
    ''' and accepts typed text.
    ''' </summary>
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As CheckBox

    ''' <summary>
    ''' Runs once each time this form instance loads, in this order: CheckBox1 is ticked, the race
    ''' list is filled, the grid is emptied and unbound, and a fresh clsCodeConv is created and
    ''' given the code table path. Because objCodeConv is replaced with a new instance on every
    ''' load, nothing held by an earlier instance carries into this form.
    ''' </summary>
    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '***********************************************************************************************************************************
        'Form3のLoadイベント
        '
        'データグリッドビューのクリア　コンボボックスのセットをしてCodeConvのインスタンスの作成をします。
        'コードコンバートのプロパティ設定コードテープルのパス取得　これで重賞条件を取り出し一致が合ったもののみ表示する
        '***********************************************************************************************************************************
        ''チェックボックスデフォルトオン
        CheckBox1.Checked = True
        ''コンボボックスの入力規制
        With ComboBox3
            ' DropDownList stops free typing, so the selection can only be one of the strings
            ' added below.
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' Each item is stored exactly as written, asterisks included, and the selected text is
            ' that exact string. Entries differ in which ends carry an asterisk, so edit them one
            ' by one rather than by pattern.
            .Items.Add("*中山金杯*")
            ' Sorted is left at False, so the dropdown shows entries in the order they are added
            ' here, and moving a line moves that entry in the list.
            .Items.Add("*京都金杯*")
            .Items.Add("*シンザン記念*")
            .Items.Add("*フェアリーステークス*")
            .Items.Add("*愛知杯*")
            ' This entry has no asterisk at either end, unlike its neighbours, and its selected
            ' text is the bare name.
            .Items.Add("京成杯")
            .Items.Add("*日経新春杯*")
            .Items.Add("*アメリカジョッキークラブカップ*")
            .Items.Add("*東海ステークス*")
            .Items.Add("*根岸ステークス*")
            .Items.Add("*シルクロードステークス*")
            .Items.Add("*東京新聞杯*")
            .Items.Add("*きさらぎ賞*")
            .Items.Add("*クイーンカップ*")
            .Items.Add("*共同通信杯*")
            .Items.Add("*京都記念*")
            .Items.Add("*ダイヤモンドステークス*")
            .Items.Add("*京都牝馬ステークス*")
            .Items.Add("*フェブラリーステークス*")
            .Items.Add("*小倉大賞典*")
            .Items.Add("*中山記念*")
            .Items.Add("*阪急杯*")
            .Items.Add("*オーシャンステークス*")
            .Items.Add("*チューリップ賞*")
            .Items.Add("*弥生賞*")
            .Items.Add("*中山牝馬ステークス*")
            .Items.Add("*金鯱賞*")
            .Items.Add("*フィリーズレビュー*")
            .Items.Add("*フラワーカップ*")
            .Items.Add("*ファルコンステークス*")
            .Items.Add("*スプリングステークス*")
            .Items.Add("*阪神大賞典*")
            ' This entry has an asterisk only at the end, while the next one has one only at the
            ' start.
            .Items.Add("日経賞*")
            .Items.Add("*毎日杯")
            .Items.Add("*マーチステークス*")
            .Items.Add("*高松宮記念*")
            .Items.Add("*ダービー卿チャレンジトロフィー*")
            .Items.Add("*大阪杯*")
            .Items.Add("*ニュージーランドトロフィー*")
            .Items.Add("*阪神牝馬ステークス*")
            .Items.Add("*桜花賞*")
            .Items.Add("*アーリントンカップ*")
            .Items.Add("*皐月賞*")
            .Items.Add("*アンタレスステークス*")
            .Items.Add("*福島牝馬ステークス*")
            .Items.Add("*フローラステークス*")
            .Items.Add("*マイラーズカップ*")
            .Items.Add("*青葉賞*")
            .Items.Add("*天皇賞（春）*")
            .Items.Add("*京都新聞杯*")
            .Items.Add("*新潟大賞典*")
            .Items.Add("*ＮＨＫマイルカップ*")
            .Items.Add("*京王杯スプリングカップ*")
            .Items.Add("*ヴィクトリアマイル*")
            .Items.Add("*平安ステークス*")
            .Items.Add("*優駿牝馬*")
            .Items.Add("*東京優駿*")
            .Items.Add("*目黒記念*")
            .Items.Add("*葵ステークス*")
            .Items.Add("*鳴尾記念*")
            .Items.Add("*安田記念*")
            .Items.Add("*函館スプリントステークス*")
            .Items.Add("*エプソムカップ*")
            .Items.Add("*ユニコーンステークス*")
            .Items.Add("*マーメイドステークス*")
            .Items.Add("*宝塚記念*")
            .Items.Add("*ラジオＮＩＫＫＥＩ賞*")
            .Items.Add("*ＣＢＣ賞*")
            .Items.Add("*七夕賞*")
            .Items.Add("*プロキオンステークス*")
            .Items.Add("*函館２歳ステークス*")
            .Items.Add("*函館記念*")
            .Items.Add("*中京記念*")
            .Items.Add("*アイビスサマーダッシュ*")
            .Items.Add("*北海道新聞杯クイーンステークス*")
            .Items.Add("*エルムステークス*")
            .Items.Add("*レパードステークス*")
            .Items.Add("*関屋記念*")
            .Items.Add("*小倉記念*")
            .Items.Add("*札幌記念*")
            .Items.Add("*北九州記念*")
            .Items.Add("*キーンランドカップ*")
            .Items.Add("*新潟２歳ステークス*")
            .Items.Add("*札幌２歳ステークス*")
            .Items.Add("*新潟記念*")
            .Items.Add("*小倉２歳ステークス*")
            .Items.Add("*紫苑ステークス*")
            .Items.Add("*オータムハンデキャップ*")
            .Items.Add("*セントウルステークス*")
            .Items.Add("*賞ローズステークス*")
            .Items.Add("*セントライト記念*")
            .Items.Add("*オールカマー*")
            .Items.Add("*神戸新聞杯*")
            .Items.Add("*シリウスステークス*")
            .Items.Add("*スプリンターズステークス*")
            ' This name without asterisks and the longer combined entry further down are separate
            ' items with different selected text.
            .Items.Add("サウジアラビアロイヤルカップ")
            .Items.Add("*毎日王冠*")
            .Items.Add("*京都大賞典*")
            .Items.Add("*府中牝馬ステークス*")
            .Items.Add("*秋華賞*")
            .Items.Add("*サウジアラビアロイヤルカップ富士ステークス*")
            ' This entry carries an asterisk only at its end, unlike the combined entry just above
            ' that contains the same name.
            .Items.Add("富士ステークス*")
            .Items.Add("*菊花賞*")
            .Items.Add("*アルテミスステークス*")
            .Items.Add("*スワンステークス*")
            .Items.Add("*天皇賞（秋）*")
            .Items.Add("*京王杯２歳ステークス*")
            .Items.Add("*ファンタジーステークス*")
            .Items.Add("*アルゼンチン共和国杯*")
            .Items.Add("*みやこステークス*")
            .Items.Add("*武蔵野ステークス*")
            .Items.Add("*デイリー杯２歳ステークス*")
            .Items.Add("*福島記念*")
            .Items.Add("*エリザベス女王杯*")
            .Items.Add("*東京スポーツ杯２歳ステークス*")
            ' This entry and the ジャパンカップ entry below have an asterisk only at the start.
            .Items.Add("*マイルチャンピオンシップ")
            .Items.Add("*ラジオＮＩＫＫＥＩ杯*")
            .Items.Add("*ジャパンカップ")
            .Items.Add("*京阪杯*")
            .Items.Add("*ステイヤーズステークス*")
            .Items.Add("*チャレンジカップ*")
            .Items.Add("*チャンピオンズカップ*")
            .Items.Add("*中日新聞杯*")
            .Items.Add("*カペラステークス*")
            .Items.Add("*阪神ジュベナイルフィリーズ*")
            .Items.Add("*ターコイズステークス*")
            .Items.Add("*フューチュリティステークス*")
            .Items.Add("*阪神カップ*")
            .Items.Add("*有馬記念*")
            ' No item is selected after the list is filled, so SelectedIndex stays at -1 and
            ' SelectedItem stays Nothing until the user picks a race.
            .Items.Add("*ホープフルステークス*")

        End With
        ''データグリットビューのクリア
        With DataGridView1
            ' The grid starts with no columns. Columns have to be created again before any row can
            ' be added.
            .Columns.Clear()
            ' Once Columns.Clear has run the grid can hold no rows, so this line only makes the
            ' empty state certain.
            .Rows.Clear()
            ' A fresh form has never been bound, so this makes the unbound state explicit.
            ' Rows.Add throws while a DataSource is set, so any code that binds the grid must
            ' reset this to Nothing before adding rows by hand.
            .DataSource = Nothing
        End With
        ''ClassModuleClrのインスタンス作成
        objCodeConv = New clsCodeConv                          'ClassModuleClrのインスタンスの作成
        ' Only FileName is set here. Nothing in this method opens CodeTable.csv or checks that it
        ' exists, so a missing file is not reported when the form loads.
        With objCodeConv                                       'コードコンバートのプロパティ設定
            ' StartupPath has no trailing separator, so the backslash is added here. The table is
            ' looked for beside the executable, not in the current working directory.
            .FileName = Application.StartupPath & "\CodeTable.csv" 'コードテープルのパス取得　これで重賞条件を取り出し一致が合ったもののみ表示する
        End With
    End Sub

End Class
