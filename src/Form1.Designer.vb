Partial Class Form1
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TextBoxLog = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LabelLog = New System.Windows.Forms.Label()
        Me.TextBoxPickup = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.DataGridViewReserve = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewNGword = New System.Windows.Forms.DataGridView()
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column14 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Column15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column16 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Column23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewOKword = New System.Windows.Forms.DataGridView()
        Me.Column17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ButtonDoNGwork = New System.Windows.Forms.Button()
        Me.LabelHelp = New System.Windows.Forms.Label()
        Me.LabelWorking = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBoxOKdateAdd = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.CheckBoxEscape = New System.Windows.Forms.CheckBox()
        Me.ButtonRefresh = New System.Windows.Forms.Button()
        Me.CheckBoxDoDoubleNoReserve = New System.Windows.Forms.CheckBox()
        Me.CheckBoxCmdSendMail = New System.Windows.Forms.CheckBox()
        Me.ButtonTestSendMail = New System.Windows.Forms.Button()
        Me.ButtonTvRockProgram = New System.Windows.Forms.Button()
        Me.ComboBoxNGdateAdd = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelKeyword = New System.Windows.Forms.Label()
        Me.ButtonCmdLog = New System.Windows.Forms.Button()
        Me.CheckBoxKeywordCheck = New System.Windows.Forms.CheckBox()
        Me.ComboBoxSearchNG = New System.Windows.Forms.ComboBox()
        Me.ComboBoxSearchTitle = New System.Windows.Forms.ComboBox()
        Me.ComboBoxSearchOK = New System.Windows.Forms.ComboBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CheckBoxRemoveMin = New System.Windows.Forms.CheckBox()
        Me.TextBoxRemoveMin = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        CType(Me.DataGridViewReserve, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewNGword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewOKword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBoxLog
        '
        Me.TextBoxLog.AcceptsTab = True
        Me.TextBoxLog.Location = New System.Drawing.Point(0, 775)
        Me.TextBoxLog.Multiline = True
        Me.TextBoxLog.Name = "TextBoxLog"
        Me.TextBoxLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxLog.Size = New System.Drawing.Size(309, 169)
        Me.TextBoxLog.TabIndex = 2
        Me.TextBoxLog.TabStop = False
        '
        'LabelLog
        '
        Me.LabelLog.AutoSize = True
        Me.LabelLog.Location = New System.Drawing.Point(3, 760)
        Me.LabelLog.Name = "LabelLog"
        Me.LabelLog.Size = New System.Drawing.Size(23, 12)
        Me.LabelLog.TabIndex = 6
        Me.LabelLog.Text = "ログ"
        '
        'TextBoxPickup
        '
        Me.TextBoxPickup.Location = New System.Drawing.Point(12, 101)
        Me.TextBoxPickup.Name = "TextBoxPickup"
        Me.TextBoxPickup.Size = New System.Drawing.Size(255, 19)
        Me.TextBoxPickup.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 74)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(265, 24)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "予約無効×のうちキーワードに当てはまるタイトルに着色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & ",カンマ区切りで複数指定可"
        '
        'DataGridViewReserve
        '
        Me.DataGridViewReserve.AllowUserToAddRows = False
        Me.DataGridViewReserve.AllowUserToDeleteRows = False
        Me.DataGridViewReserve.AllowUserToResizeColumns = False
        Me.DataGridViewReserve.AllowUserToResizeRows = False
        Me.DataGridViewReserve.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewReserve.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4, Me.Column5, Me.Column6, Me.Column7, Me.Column8, Me.Column9, Me.Column10, Me.Column11})
        Me.DataGridViewReserve.Location = New System.Drawing.Point(1012, 0)
        Me.DataGridViewReserve.Name = "DataGridViewReserve"
        Me.DataGridViewReserve.RowHeadersVisible = False
        Me.DataGridViewReserve.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridViewReserve.RowTemplate.Height = 21
        Me.DataGridViewReserve.Size = New System.Drawing.Size(891, 985)
        Me.DataGridViewReserve.TabIndex = 20
        '
        'Column1
        '
        Me.Column1.FillWeight = 28.49099!
        Me.Column1.HeaderText = "順"
        Me.Column1.Name = "Column1"
        Me.Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column1.Width = 35
        '
        'Column2
        '
        Me.Column2.FillWeight = 55.96062!
        Me.Column2.HeaderText = "有効"
        Me.Column2.Name = "Column2"
        Me.Column2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column2.Width = 35
        '
        'Column3
        '
        Me.Column3.FillWeight = 50.12999!
        Me.Column3.HeaderText = "PC"
        Me.Column3.Name = "Column3"
        Me.Column3.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column3.Width = 60
        '
        'Column4
        '
        Me.Column4.FillWeight = 47.54074!
        Me.Column4.HeaderText = "デ"
        Me.Column4.Name = "Column4"
        Me.Column4.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column4.Width = 40
        '
        'Column5
        '
        Me.Column5.FillWeight = 46.8455!
        Me.Column5.HeaderText = "リ"
        Me.Column5.Name = "Column5"
        Me.Column5.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column5.Width = 25
        '
        'Column6
        '
        Me.Column6.FillWeight = 67.66589!
        Me.Column6.HeaderText = "終"
        Me.Column6.Name = "Column6"
        Me.Column6.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column6.Width = 25
        '
        'Column7
        '
        Me.Column7.FillWeight = 74.93436!
        Me.Column7.HeaderText = "予"
        Me.Column7.Name = "Column7"
        Me.Column7.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column7.Width = 25
        '
        'Column8
        '
        Me.Column8.FillWeight = 82.01456!
        Me.Column8.HeaderText = "検"
        Me.Column8.Name = "Column8"
        Me.Column8.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column8.Width = 25
        '
        'Column9
        '
        Me.Column9.FillWeight = 228.077!
        Me.Column9.HeaderText = "予約日時"
        Me.Column9.Name = "Column9"
        Me.Column9.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column9.Width = 180
        '
        'Column10
        '
        Me.Column10.FillWeight = 228.0621!
        Me.Column10.HeaderText = "チャンネル"
        Me.Column10.Name = "Column10"
        Me.Column10.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column10.Width = 120
        '
        'Column11
        '
        Me.Column11.FillWeight = 190.2782!
        Me.Column11.HeaderText = "タイトル"
        Me.Column11.Name = "Column11"
        Me.Column11.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column11.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column11.Width = 300
        '
        'DataGridViewNGword
        '
        Me.DataGridViewNGword.AllowUserToAddRows = False
        Me.DataGridViewNGword.AllowUserToDeleteRows = False
        Me.DataGridViewNGword.AllowUserToResizeColumns = False
        Me.DataGridViewNGword.AllowUserToResizeRows = False
        Me.DataGridViewNGword.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewNGword.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column12, Me.Column13, Me.Column14, Me.Column15, Me.Column16, Me.Column23, Me.Column21, Me.Column22, Me.Column19})
        Me.DataGridViewNGword.Location = New System.Drawing.Point(326, 0)
        Me.DataGridViewNGword.Name = "DataGridViewNGword"
        Me.DataGridViewNGword.RowHeadersVisible = False
        Me.DataGridViewNGword.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridViewNGword.RowTemplate.Height = 21
        Me.DataGridViewNGword.Size = New System.Drawing.Size(667, 1018)
        Me.DataGridViewNGword.TabIndex = 21
        '
        'Column12
        '
        Me.Column12.Frozen = True
        Me.Column12.HeaderText = "ＮＧワード"
        Me.Column12.Name = "Column12"
        Me.Column12.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column12.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column12.Width = 186
        '
        'Column13
        '
        Me.Column13.Frozen = True
        Me.Column13.HeaderText = "放送局名"
        Me.Column13.Name = "Column13"
        Me.Column13.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column13.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column13.Width = 115
        '
        'Column14
        '
        Me.Column14.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Column14.Frozen = True
        Me.Column14.HeaderText = ""
        Me.Column14.Items.AddRange(New Object() {"", "以外"})
        Me.Column14.Name = "Column14"
        Me.Column14.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column14.Width = 60
        '
        'Column15
        '
        Me.Column15.Frozen = True
        Me.Column15.HeaderText = "時"
        Me.Column15.Name = "Column15"
        Me.Column15.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column15.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column15.Width = 50
        '
        'Column16
        '
        Me.Column16.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Column16.Frozen = True
        Me.Column16.HeaderText = ""
        Me.Column16.Items.AddRange(New Object() {"", "以外"})
        Me.Column16.Name = "Column16"
        Me.Column16.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column16.Width = 60
        '
        'Column23
        '
        Me.Column23.Frozen = True
        Me.Column23.HeaderText = "有効期限"
        Me.Column23.Name = "Column23"
        Me.Column23.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column23.Width = 85
        '
        'Column21
        '
        Me.Column21.Frozen = True
        Me.Column21.HeaderText = "ヒット"
        Me.Column21.Name = "Column21"
        Me.Column21.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column21.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column21.Width = 40
        '
        'Column22
        '
        Me.Column22.Frozen = True
        Me.Column22.HeaderText = "日時"
        Me.Column22.Name = "Column22"
        Me.Column22.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column22.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column22.Width = 50
        '
        'Column19
        '
        Me.Column19.Frozen = True
        Me.Column19.HeaderText = "ヒットタイトル"
        Me.Column19.Name = "Column19"
        Me.Column19.ReadOnly = True
        Me.Column19.Visible = False
        '
        'DataGridViewOKword
        '
        Me.DataGridViewOKword.AllowUserToAddRows = False
        Me.DataGridViewOKword.AllowUserToDeleteRows = False
        Me.DataGridViewOKword.AllowUserToResizeColumns = False
        Me.DataGridViewOKword.AllowUserToResizeRows = False
        Me.DataGridViewOKword.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewOKword.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column17, Me.Column18, Me.Column24, Me.Column25, Me.Column20})
        Me.DataGridViewOKword.Location = New System.Drawing.Point(1, 248)
        Me.DataGridViewOKword.Name = "DataGridViewOKword"
        Me.DataGridViewOKword.RowHeadersVisible = False
        Me.DataGridViewOKword.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridViewOKword.RowTemplate.Height = 21
        Me.DataGridViewOKword.Size = New System.Drawing.Size(308, 496)
        Me.DataGridViewOKword.TabIndex = 22
        '
        'Column17
        '
        Me.Column17.Frozen = True
        Me.Column17.HeaderText = "OKワード"
        Me.Column17.Name = "Column17"
        Me.Column17.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column17.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column17.Width = 198
        '
        'Column18
        '
        Me.Column18.Frozen = True
        Me.Column18.HeaderText = "有効期限"
        Me.Column18.Name = "Column18"
        Me.Column18.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column18.Width = 90
        '
        'Column24
        '
        Me.Column24.Frozen = True
        Me.Column24.HeaderText = "ヒットカウント"
        Me.Column24.Name = "Column24"
        Me.Column24.ReadOnly = True
        Me.Column24.Visible = False
        '
        'Column25
        '
        Me.Column25.Frozen = True
        Me.Column25.HeaderText = "ヒットタイム"
        Me.Column25.Name = "Column25"
        Me.Column25.ReadOnly = True
        Me.Column25.Visible = False
        '
        'Column20
        '
        Me.Column20.Frozen = True
        Me.Column20.HeaderText = "ヒットタイトル"
        Me.Column20.Name = "Column20"
        Me.Column20.ReadOnly = True
        Me.Column20.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(269, 99)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(40, 23)
        Me.Button1.TabIndex = 23
        Me.Button1.Text = "更新"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ButtonDoNGwork
        '
        Me.ButtonDoNGwork.Location = New System.Drawing.Point(12, 12)
        Me.ButtonDoNGwork.Name = "ButtonDoNGwork"
        Me.ButtonDoNGwork.Size = New System.Drawing.Size(95, 48)
        Me.ButtonDoNGwork.TabIndex = 24
        Me.ButtonDoNGwork.Text = "NG指定を予約一覧に適用する"
        Me.ButtonDoNGwork.UseVisualStyleBackColor = True
        '
        'LabelHelp
        '
        Me.LabelHelp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelHelp.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelHelp.Location = New System.Drawing.Point(678, 101)
        Me.LabelHelp.Name = "LabelHelp"
        Me.LabelHelp.Size = New System.Drawing.Size(719, 425)
        Me.LabelHelp.TabIndex = 25
        Me.LabelHelp.Text = resources.GetString("LabelHelp.Text")
        Me.LabelHelp.Visible = False
        '
        'LabelWorking
        '
        Me.LabelWorking.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelWorking.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelWorking.Location = New System.Drawing.Point(579, 266)
        Me.LabelWorking.Name = "LabelWorking"
        Me.LabelWorking.Size = New System.Drawing.Size(255, 108)
        Me.LabelWorking.TabIndex = 26
        Me.LabelWorking.Text = "更新中です"
        Me.LabelWorking.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelWorking.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(243, 921)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(50, 23)
        Me.Button2.TabIndex = 27
        Me.Button2.Text = "コピー"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 225)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 12)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "OKヒット時延長期限"
        '
        'ComboBoxOKdateAdd
        '
        Me.ComboBoxOKdateAdd.FormattingEnabled = True
        Me.ComboBoxOKdateAdd.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "15", "20", "30", "90", "180", "365"})
        Me.ComboBoxOKdateAdd.Location = New System.Drawing.Point(118, 222)
        Me.ComboBoxOKdateAdd.Name = "ComboBoxOKdateAdd"
        Me.ComboBoxOKdateAdd.Size = New System.Drawing.Size(41, 20)
        Me.ComboBoxOKdateAdd.TabIndex = 29
        Me.ComboBoxOKdateAdd.Text = "30"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(163, 225)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 12)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "日間"
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Location = New System.Drawing.Point(234, 12)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(75, 23)
        Me.ButtonHelp.TabIndex = 31
        Me.ButtonHelp.Text = "入力ヘルプ"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'CheckBoxEscape
        '
        Me.CheckBoxEscape.AutoSize = True
        Me.CheckBoxEscape.Location = New System.Drawing.Point(165, 16)
        Me.CheckBoxEscape.Name = "CheckBoxEscape"
        Me.CheckBoxEscape.Size = New System.Drawing.Size(142, 16)
        Me.CheckBoxEscape.TabIndex = 32
        Me.CheckBoxEscape.Text = "正規表現自動エスケープ"
        Me.CheckBoxEscape.UseVisualStyleBackColor = True
        Me.CheckBoxEscape.Visible = False
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Location = New System.Drawing.Point(120, 12)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(100, 23)
        Me.ButtonRefresh.TabIndex = 33
        Me.ButtonRefresh.Text = "最新状態へ更新"
        Me.ButtonRefresh.UseVisualStyleBackColor = True
        '
        'CheckBoxDoDoubleNoReserve
        '
        Me.CheckBoxDoDoubleNoReserve.AutoSize = True
        Me.CheckBoxDoDoubleNoReserve.Checked = True
        Me.CheckBoxDoDoubleNoReserve.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxDoDoubleNoReserve.Location = New System.Drawing.Point(12, 160)
        Me.CheckBoxDoDoubleNoReserve.Name = "CheckBoxDoDoubleNoReserve"
        Me.CheckBoxDoDoubleNoReserve.Size = New System.Drawing.Size(150, 16)
        Me.CheckBoxDoDoubleNoReserve.TabIndex = 34
        Me.CheckBoxDoDoubleNoReserve.Text = "1週間未満同一予約解除"
        Me.CheckBoxDoDoubleNoReserve.UseVisualStyleBackColor = True
        '
        'CheckBoxCmdSendMail
        '
        Me.CheckBoxCmdSendMail.AutoSize = True
        Me.CheckBoxCmdSendMail.Location = New System.Drawing.Point(12, 138)
        Me.CheckBoxCmdSendMail.Name = "CheckBoxCmdSendMail"
        Me.CheckBoxCmdSendMail.Size = New System.Drawing.Size(182, 16)
        Me.CheckBoxCmdSendMail.TabIndex = 35
        Me.CheckBoxCmdSendMail.Text = "コマンド実行トラブル時メール送信"
        Me.CheckBoxCmdSendMail.UseVisualStyleBackColor = True
        '
        'ButtonTestSendMail
        '
        Me.ButtonTestSendMail.Location = New System.Drawing.Point(197, 134)
        Me.ButtonTestSendMail.Name = "ButtonTestSendMail"
        Me.ButtonTestSendMail.Size = New System.Drawing.Size(96, 23)
        Me.ButtonTestSendMail.TabIndex = 36
        Me.ButtonTestSendMail.Text = "メール送信テスト"
        Me.ButtonTestSendMail.UseVisualStyleBackColor = True
        '
        'ButtonTvRockProgram
        '
        Me.ButtonTvRockProgram.Location = New System.Drawing.Point(120, 37)
        Me.ButtonTvRockProgram.Name = "ButtonTvRockProgram"
        Me.ButtonTvRockProgram.Size = New System.Drawing.Size(100, 23)
        Me.ButtonTvRockProgram.TabIndex = 37
        Me.ButtonTvRockProgram.Text = "TvRock番組表"
        Me.ButtonTvRockProgram.UseVisualStyleBackColor = True
        '
        'ComboBoxNGdateAdd
        '
        Me.ComboBoxNGdateAdd.FormattingEnabled = True
        Me.ComboBoxNGdateAdd.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "15", "20", "30", "90", "180", "365"})
        Me.ComboBoxNGdateAdd.Location = New System.Drawing.Point(118, 201)
        Me.ComboBoxNGdateAdd.Name = "ComboBoxNGdateAdd"
        Me.ComboBoxNGdateAdd.Size = New System.Drawing.Size(41, 20)
        Me.ComboBoxNGdateAdd.TabIndex = 39
        Me.ComboBoxNGdateAdd.Text = "365"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(163, 204)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "日間"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 204)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 12)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "NGヒット時延長期限"
        '
        'LabelKeyword
        '
        Me.LabelKeyword.AutoSize = True
        Me.LabelKeyword.BackColor = System.Drawing.Color.LightYellow
        Me.LabelKeyword.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelKeyword.Location = New System.Drawing.Point(492, 183)
        Me.LabelKeyword.Name = "LabelKeyword"
        Me.LabelKeyword.Size = New System.Drawing.Size(13, 15)
        Me.LabelKeyword.TabIndex = 41
        Me.LabelKeyword.Text = " "
        Me.LabelKeyword.Visible = False
        '
        'ButtonCmdLog
        '
        Me.ButtonCmdLog.Location = New System.Drawing.Point(234, 37)
        Me.ButtonCmdLog.Name = "ButtonCmdLog"
        Me.ButtonCmdLog.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCmdLog.TabIndex = 42
        Me.ButtonCmdLog.Text = "前回ログ"
        Me.ButtonCmdLog.UseVisualStyleBackColor = True
        Me.ButtonCmdLog.Visible = False
        '
        'CheckBoxKeywordCheck
        '
        Me.CheckBoxKeywordCheck.AutoSize = True
        Me.CheckBoxKeywordCheck.Location = New System.Drawing.Point(12, 181)
        Me.CheckBoxKeywordCheck.Name = "CheckBoxKeywordCheck"
        Me.CheckBoxKeywordCheck.Size = New System.Drawing.Size(101, 16)
        Me.CheckBoxKeywordCheck.TabIndex = 43
        Me.CheckBoxKeywordCheck.Text = "予約抜けチェック"
        Me.CheckBoxKeywordCheck.UseVisualStyleBackColor = True
        Me.CheckBoxKeywordCheck.Visible = False
        '
        'ComboBoxSearchNG
        '
        Me.ComboBoxSearchNG.FormattingEnabled = True
        Me.ComboBoxSearchNG.Location = New System.Drawing.Point(335, 27)
        Me.ComboBoxSearchNG.Name = "ComboBoxSearchNG"
        Me.ComboBoxSearchNG.Size = New System.Drawing.Size(121, 20)
        Me.ComboBoxSearchNG.TabIndex = 44
        '
        'ComboBoxSearchTitle
        '
        Me.ComboBoxSearchTitle.FormattingEnabled = True
        Me.ComboBoxSearchTitle.Location = New System.Drawing.Point(1026, 27)
        Me.ComboBoxSearchTitle.Name = "ComboBoxSearchTitle"
        Me.ComboBoxSearchTitle.Size = New System.Drawing.Size(121, 20)
        Me.ComboBoxSearchTitle.TabIndex = 45
        '
        'ComboBoxSearchOK
        '
        Me.ComboBoxSearchOK.FormattingEnabled = True
        Me.ComboBoxSearchOK.Location = New System.Drawing.Point(5, 291)
        Me.ComboBoxSearchOK.Name = "ComboBoxSearchOK"
        Me.ComboBoxSearchOK.Size = New System.Drawing.Size(121, 20)
        Me.ComboBoxSearchOK.TabIndex = 46
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'CheckBoxRemoveMin
        '
        Me.CheckBoxRemoveMin.AutoSize = True
        Me.CheckBoxRemoveMin.Location = New System.Drawing.Point(137, 180)
        Me.CheckBoxRemoveMin.Name = "CheckBoxRemoveMin"
        Me.CheckBoxRemoveMin.Size = New System.Drawing.Size(28, 16)
        Me.CheckBoxRemoveMin.TabIndex = 47
        Me.CheckBoxRemoveMin.Text = " "
        Me.CheckBoxRemoveMin.UseVisualStyleBackColor = True
        '
        'TextBoxRemoveMin
        '
        Me.TextBoxRemoveMin.Location = New System.Drawing.Point(153, 178)
        Me.TextBoxRemoveMin.Name = "TextBoxRemoveMin"
        Me.TextBoxRemoveMin.Size = New System.Drawing.Size(24, 19)
        Me.TextBoxRemoveMin.TabIndex = 48
        Me.TextBoxRemoveMin.Text = "1"
        Me.TextBoxRemoveMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(178, 181)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(133, 12)
        Me.Label5.TabIndex = 49
        Me.Label5.Text = "分以内の番組は予約解除"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1904, 1016)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxRemoveMin)
        Me.Controls.Add(Me.CheckBoxRemoveMin)
        Me.Controls.Add(Me.LabelHelp)
        Me.Controls.Add(Me.ComboBoxSearchTitle)
        Me.Controls.Add(Me.DataGridViewReserve)
        Me.Controls.Add(Me.ComboBoxSearchOK)
        Me.Controls.Add(Me.ComboBoxSearchNG)
        Me.Controls.Add(Me.CheckBoxKeywordCheck)
        Me.Controls.Add(Me.ButtonCmdLog)
        Me.Controls.Add(Me.LabelKeyword)
        Me.Controls.Add(Me.ComboBoxNGdateAdd)
        Me.Controls.Add(Me.ComboBoxOKdateAdd)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ButtonTvRockProgram)
        Me.Controls.Add(Me.ButtonTestSendMail)
        Me.Controls.Add(Me.CheckBoxCmdSendMail)
        Me.Controls.Add(Me.CheckBoxDoDoubleNoReserve)
        Me.Controls.Add(Me.ButtonRefresh)
        Me.Controls.Add(Me.ButtonHelp)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.LabelWorking)
        Me.Controls.Add(Me.ButtonDoNGwork)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.DataGridViewOKword)
        Me.Controls.Add(Me.DataGridViewNGword)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextBoxPickup)
        Me.Controls.Add(Me.LabelLog)
        Me.Controls.Add(Me.TextBoxLog)
        Me.Controls.Add(Me.CheckBoxEscape)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "TVReserveList"
        CType(Me.DataGridViewReserve, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewNGword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewOKword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
