<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPingMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPingMain))
        Me.lstIp = New System.Windows.Forms.ListBox()
        Me.objMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.objMenuDel1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.objMenuDelAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.TxtIP1 = New System.Windows.Forms.TextBox()
        Me.TxtIP2 = New System.Windows.Forms.TextBox()
        Me.TxtIP3 = New System.Windows.Forms.TextBox()
        Me.CmdAdd = New System.Windows.Forms.Button()
        Me.objGrid = New System.Windows.Forms.DataGridView()
        Me.objStatus = New System.Windows.Forms.StatusStrip()
        Me.lblTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblMessageStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.objProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.TxtThreadNum = New System.Windows.Forms.TextBox()
        Me.PanBody = New System.Windows.Forms.Panel()
        Me.ChkLogYMDHH = New System.Windows.Forms.CheckBox()
        Me.TxtHHEnd = New System.Windows.Forms.TextBox()
        Me.TxtHHStart = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ChkStartUp = New System.Windows.Forms.CheckBox()
        Me.TxtIntervalNum = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CmbDayNum = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmbFont = New System.Windows.Forms.ComboBox()
        Me.ChkTimer = New System.Windows.Forms.CheckBox()
        Me.lblTimePrev = New System.Windows.Forms.Label()
        Me.lblTimeNext = New System.Windows.Forms.Label()
        Me.objTimer = New System.Windows.Forms.Timer(Me.components)
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblTimeNum = New System.Windows.Forms.Label()
        Me.CmdLog = New System.Windows.Forms.Button()
        Me.CmdStop = New System.Windows.Forms.Button()
        Me.CmdClose = New System.Windows.Forms.Button()
        Me.CmdStart = New System.Windows.Forms.Button()
        Me.CmdExcel = New System.Windows.Forms.Button()
        Me.CmdFind = New System.Windows.Forms.Button()
        Me.objDate = New System.Windows.Forms.DateTimePicker()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.LstLog = New System.Windows.Forms.ListBox()
        Me.PanExcel = New System.Windows.Forms.Panel()
        Me.CmbExcelTitle = New System.Windows.Forms.ComboBox()
        Me.lblDateSt = New System.Windows.Forms.Label()
        Me.lblDateEnd = New System.Windows.Forms.Label()
        Me.CmdToday = New System.Windows.Forms.Button()
        Me.objMenu.SuspendLayout()
        CType(Me.objGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.objStatus.SuspendLayout()
        Me.PanBody.SuspendLayout()
        Me.PanExcel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstIp
        '
        Me.lstIp.ContextMenuStrip = Me.objMenu
        Me.lstIp.FormattingEnabled = True
        Me.lstIp.Location = New System.Drawing.Point(7, 31)
        Me.lstIp.Name = "lstIp"
        Me.lstIp.Size = New System.Drawing.Size(136, 134)
        Me.lstIp.TabIndex = 0
        Me.lstIp.TabStop = False
        '
        'objMenu
        '
        Me.objMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objMenuDel1, Me.objMenuDelAll})
        Me.objMenu.Name = "objMenu"
        Me.objMenu.Size = New System.Drawing.Size(123, 48)
        '
        'objMenuDel1
        '
        Me.objMenuDel1.Name = "objMenuDel1"
        Me.objMenuDel1.Size = New System.Drawing.Size(122, 22)
        Me.objMenuDel1.Text = "選択削除"
        '
        'objMenuDelAll
        '
        Me.objMenuDelAll.Name = "objMenuDelAll"
        Me.objMenuDelAll.Size = New System.Drawing.Size(122, 22)
        Me.objMenuDelAll.Text = "全て削除"
        '
        'TxtIP1
        '
        Me.TxtIP1.Location = New System.Drawing.Point(7, 5)
        Me.TxtIP1.MaxLength = 3
        Me.TxtIP1.Name = "TxtIP1"
        Me.TxtIP1.Size = New System.Drawing.Size(30, 20)
        Me.TxtIP1.TabIndex = 1
        Me.TxtIP1.Text = "xxx"
        Me.TxtIP1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxtIP2
        '
        Me.TxtIP2.Location = New System.Drawing.Point(38, 5)
        Me.TxtIP2.MaxLength = 3
        Me.TxtIP2.Name = "TxtIP2"
        Me.TxtIP2.Size = New System.Drawing.Size(30, 20)
        Me.TxtIP2.TabIndex = 2
        Me.TxtIP2.Text = "xxx"
        Me.TxtIP2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxtIP3
        '
        Me.TxtIP3.Location = New System.Drawing.Point(69, 5)
        Me.TxtIP3.MaxLength = 3
        Me.TxtIP3.Name = "TxtIP3"
        Me.TxtIP3.Size = New System.Drawing.Size(30, 20)
        Me.TxtIP3.TabIndex = 3
        Me.TxtIP3.Text = "xxx"
        Me.TxtIP3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'CmdAdd
        '
        Me.CmdAdd.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdAdd.Location = New System.Drawing.Point(106, 3)
        Me.CmdAdd.Name = "CmdAdd"
        Me.CmdAdd.Size = New System.Drawing.Size(37, 23)
        Me.CmdAdd.TabIndex = 4
        Me.CmdAdd.TabStop = False
        Me.CmdAdd.Text = "Add"
        Me.objToolTip.SetToolTip(Me.CmdAdd, "アドレスの追加")
        Me.CmdAdd.UseVisualStyleBackColor = True
        '
        'objGrid
        '
        Me.objGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.objGrid.Location = New System.Drawing.Point(162, 81)
        Me.objGrid.Name = "objGrid"
        Me.objGrid.RowTemplate.Height = 21
        Me.objGrid.Size = New System.Drawing.Size(599, 368)
        Me.objGrid.TabIndex = 5
        Me.objGrid.TabStop = False
        '
        'objStatus
        '
        Me.objStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblTime, Me.lblMessageStatus, Me.objProgressBar})
        Me.objStatus.Location = New System.Drawing.Point(0, 458)
        Me.objStatus.Name = "objStatus"
        Me.objStatus.Size = New System.Drawing.Size(773, 22)
        Me.objStatus.TabIndex = 6
        Me.objStatus.Text = "StatusStrip1"
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.Color.Navy
        Me.lblTime.ForeColor = System.Drawing.Color.White
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(12, 17)
        Me.lblTime.Text = "-"
        '
        'lblMessageStatus
        '
        Me.lblMessageStatus.BackColor = System.Drawing.Color.Green
        Me.lblMessageStatus.ForeColor = System.Drawing.Color.White
        Me.lblMessageStatus.Name = "lblMessageStatus"
        Me.lblMessageStatus.Size = New System.Drawing.Size(12, 17)
        Me.lblMessageStatus.Text = "-"
        '
        'objProgressBar
        '
        Me.objProgressBar.Name = "objProgressBar"
        Me.objProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'TxtThreadNum
        '
        Me.TxtThreadNum.Location = New System.Drawing.Point(96, 168)
        Me.TxtThreadNum.MaxLength = 3
        Me.TxtThreadNum.Name = "TxtThreadNum"
        Me.TxtThreadNum.Size = New System.Drawing.Size(30, 20)
        Me.TxtThreadNum.TabIndex = 100
        Me.TxtThreadNum.Text = "xxx"
        Me.TxtThreadNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PanBody
        '
        Me.PanBody.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanBody.Controls.Add(Me.ChkLogYMDHH)
        Me.PanBody.Controls.Add(Me.TxtHHEnd)
        Me.PanBody.Controls.Add(Me.TxtHHStart)
        Me.PanBody.Controls.Add(Me.Label6)
        Me.PanBody.Controls.Add(Me.Label5)
        Me.PanBody.Controls.Add(Me.ChkStartUp)
        Me.PanBody.Controls.Add(Me.TxtIntervalNum)
        Me.PanBody.Controls.Add(Me.Label2)
        Me.PanBody.Controls.Add(Me.Label1)
        Me.PanBody.Controls.Add(Me.CmdAdd)
        Me.PanBody.Controls.Add(Me.lstIp)
        Me.PanBody.Controls.Add(Me.TxtThreadNum)
        Me.PanBody.Controls.Add(Me.TxtIP1)
        Me.PanBody.Controls.Add(Me.TxtIP2)
        Me.PanBody.Controls.Add(Me.TxtIP3)
        Me.PanBody.Location = New System.Drawing.Point(1, 4)
        Me.PanBody.Name = "PanBody"
        Me.PanBody.Size = New System.Drawing.Size(156, 445)
        Me.PanBody.TabIndex = 10
        '
        'ChkLogYMDHH
        '
        Me.ChkLogYMDHH.AutoSize = True
        Me.ChkLogYMDHH.Location = New System.Drawing.Point(7, 346)
        Me.ChkLogYMDHH.Name = "ChkLogYMDHH"
        Me.ChkLogYMDHH.Size = New System.Drawing.Size(141, 17)
        Me.ChkLogYMDHH.TabIndex = 108
        Me.ChkLogYMDHH.TabStop = False
        Me.ChkLogYMDHH.Text = "ログは年月日・時単位"
        Me.ChkLogYMDHH.UseVisualStyleBackColor = True
        '
        'TxtHHEnd
        '
        Me.TxtHHEnd.Location = New System.Drawing.Point(96, 249)
        Me.TxtHHEnd.MaxLength = 2
        Me.TxtHHEnd.Name = "TxtHHEnd"
        Me.TxtHHEnd.Size = New System.Drawing.Size(30, 20)
        Me.TxtHHEnd.TabIndex = 103
        Me.TxtHHEnd.Text = "xx"
        Me.TxtHHEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxtHHStart
        '
        Me.TxtHHStart.Location = New System.Drawing.Point(96, 225)
        Me.TxtHHStart.MaxLength = 2
        Me.TxtHHStart.Name = "TxtHHStart"
        Me.TxtHHStart.Size = New System.Drawing.Size(30, 20)
        Me.TxtHHStart.TabIndex = 102
        Me.TxtHHStart.Text = "xx"
        Me.TxtHHStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(45, 252)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(46, 13)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "終了時"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(45, 228)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 13)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "開始時"
        '
        'ChkStartUp
        '
        Me.ChkStartUp.AutoSize = True
        Me.ChkStartUp.Location = New System.Drawing.Point(7, 369)
        Me.ChkStartUp.Name = "ChkStartUp"
        Me.ChkStartUp.Size = New System.Drawing.Size(129, 17)
        Me.ChkStartUp.TabIndex = 107
        Me.ChkStartUp.TabStop = False
        Me.ChkStartUp.Text = "スタートアップに登録"
        Me.ChkStartUp.UseVisualStyleBackColor = True
        '
        'TxtIntervalNum
        '
        Me.TxtIntervalNum.Location = New System.Drawing.Point(96, 194)
        Me.TxtIntervalNum.MaxLength = 3
        Me.TxtIntervalNum.Name = "TxtIntervalNum"
        Me.TxtIntervalNum.Size = New System.Drawing.Size(30, 20)
        Me.TxtIntervalNum.TabIndex = 101
        Me.TxtIntervalNum.Text = "xxx"
        Me.TxtIntervalNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 198)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "処理間隔(分)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(33, 171)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "スレッド数"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(86, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(33, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "表示"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmbDayNum
        '
        Me.CmbDayNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDayNum.FormattingEnabled = True
        Me.CmbDayNum.Location = New System.Drawing.Point(122, 10)
        Me.CmbDayNum.Name = "CmbDayNum"
        Me.CmbDayNum.Size = New System.Drawing.Size(45, 21)
        Me.CmbDayNum.TabIndex = 106
        Me.CmbDayNum.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmbDayNum, "日数の範囲")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Font"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmbFont
        '
        Me.CmbFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbFont.FormattingEnabled = True
        Me.CmbFont.Location = New System.Drawing.Point(38, 10)
        Me.CmbFont.Name = "CmbFont"
        Me.CmbFont.Size = New System.Drawing.Size(45, 21)
        Me.CmbFont.TabIndex = 105
        Me.CmbFont.TabStop = False
        '
        'ChkTimer
        '
        Me.ChkTimer.AutoSize = True
        Me.ChkTimer.Location = New System.Drawing.Point(162, 12)
        Me.ChkTimer.Name = "ChkTimer"
        Me.ChkTimer.Size = New System.Drawing.Size(52, 17)
        Me.ChkTimer.TabIndex = 11
        Me.ChkTimer.TabStop = False
        Me.ChkTimer.Text = "自動"
        Me.objToolTip.SetToolTip(Me.ChkTimer, "タイマーによる自動実行")
        Me.ChkTimer.UseVisualStyleBackColor = True
        '
        'lblTimePrev
        '
        Me.lblTimePrev.BackColor = System.Drawing.Color.Green
        Me.lblTimePrev.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTimePrev.ForeColor = System.Drawing.Color.White
        Me.lblTimePrev.Location = New System.Drawing.Point(371, 10)
        Me.lblTimePrev.Name = "lblTimePrev"
        Me.lblTimePrev.Size = New System.Drawing.Size(145, 20)
        Me.lblTimePrev.TabIndex = 12
        Me.lblTimePrev.Text = "yyyy/MM/dd HH:mm:ss"
        Me.lblTimePrev.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.objToolTip.SetToolTip(Me.lblTimePrev, "前回処理時間")
        '
        'lblTimeNext
        '
        Me.lblTimeNext.BackColor = System.Drawing.Color.Navy
        Me.lblTimeNext.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTimeNext.ForeColor = System.Drawing.Color.White
        Me.lblTimeNext.Location = New System.Drawing.Point(220, 10)
        Me.lblTimeNext.Name = "lblTimeNext"
        Me.lblTimeNext.Size = New System.Drawing.Size(145, 20)
        Me.lblTimeNext.TabIndex = 13
        Me.lblTimeNext.Text = "yyyy/MM/dd HH:mm:ss"
        Me.lblTimeNext.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.objToolTip.SetToolTip(Me.lblTimeNext, "次回処理時間")
        '
        'lblTimeNum
        '
        Me.lblTimeNum.BackColor = System.Drawing.Color.Green
        Me.lblTimeNum.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTimeNum.ForeColor = System.Drawing.Color.White
        Me.lblTimeNum.Location = New System.Drawing.Point(520, 10)
        Me.lblTimeNum.Name = "lblTimeNum"
        Me.lblTimeNum.Size = New System.Drawing.Size(44, 20)
        Me.lblTimeNum.TabIndex = 110
        Me.lblTimeNum.Text = "mmm"
        Me.lblTimeNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.objToolTip.SetToolTip(Me.lblTimeNum, "前回処理時間")
        '
        'CmdLog
        '
        Me.CmdLog.Location = New System.Drawing.Point(566, 9)
        Me.CmdLog.Name = "CmdLog"
        Me.CmdLog.Size = New System.Drawing.Size(19, 21)
        Me.CmdLog.TabIndex = 112
        Me.CmdLog.TabStop = False
        Me.CmdLog.Text = "!"
        Me.objToolTip.SetToolTip(Me.CmdLog, "ログの表示")
        Me.CmdLog.UseVisualStyleBackColor = True
        '
        'CmdStop
        '
        Me.CmdStop.Image = My.Resources.Resources.audiodev_1
        Me.CmdStop.Location = New System.Drawing.Point(647, 1)
        Me.CmdStop.Name = "CmdStop"
        Me.CmdStop.Size = New System.Drawing.Size(52, 34)
        Me.CmdStop.TabIndex = 109
        Me.CmdStop.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdStop, "処理中止")
        Me.CmdStop.UseVisualStyleBackColor = True
        '
        'CmdClose
        '
        Me.CmdClose.BackColor = System.Drawing.Color.Silver
        Me.CmdClose.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdClose.Image = My.Resources.Resources.DevicePairingFolder_1
        Me.CmdClose.Location = New System.Drawing.Point(705, 1)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(56, 34)
        Me.CmdClose.TabIndex = 9
        Me.CmdClose.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdClose, "閉じる")
        Me.CmdClose.UseVisualStyleBackColor = False
        '
        'CmdStart
        '
        Me.CmdStart.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdStart.Image = My.Resources.Resources.dsuiext_10
        Me.CmdStart.Location = New System.Drawing.Point(589, 1)
        Me.CmdStart.Name = "CmdStart"
        Me.CmdStart.Size = New System.Drawing.Size(52, 34)
        Me.CmdStart.TabIndex = 8
        Me.CmdStart.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdStart, "処理の開始")
        Me.CmdStart.UseVisualStyleBackColor = True
        '
        'CmdExcel
        '
        Me.CmdExcel.Image = My.Resources.Resources.EXCEL_0
        Me.CmdExcel.Location = New System.Drawing.Point(540, 2)
        Me.CmdExcel.Name = "CmdExcel"
        Me.CmdExcel.Size = New System.Drawing.Size(52, 34)
        Me.CmdExcel.TabIndex = 112
        Me.CmdExcel.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdExcel, "Excel出力")
        Me.CmdExcel.UseVisualStyleBackColor = True
        '
        'CmdFind
        '
        Me.CmdFind.Image = My.Resources.Resources.shell32_209
        Me.CmdFind.Location = New System.Drawing.Point(484, 2)
        Me.CmdFind.Name = "CmdFind"
        Me.CmdFind.Size = New System.Drawing.Size(52, 34)
        Me.CmdFind.TabIndex = 111
        Me.CmdFind.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdFind, "検索")
        Me.CmdFind.UseVisualStyleBackColor = True
        '
        'objDate
        '
        Me.objDate.CalendarFont = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.objDate.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.objDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.objDate.Location = New System.Drawing.Point(207, 10)
        Me.objDate.MinDate = New Date(2018, 1, 1, 0, 0, 0, 0)
        Me.objDate.Name = "objDate"
        Me.objDate.Size = New System.Drawing.Size(103, 19)
        Me.objDate.TabIndex = 114
        Me.objToolTip.SetToolTip(Me.objDate, "基準日")
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.ForeColor = System.Drawing.Color.Blue
        Me.lblMessage.Location = New System.Drawing.Point(226, 200)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(388, 23)
        Me.lblMessage.TabIndex = 107
        Me.lblMessage.Text = "処理中です..."
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LstLog
        '
        Me.LstLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LstLog.FormattingEnabled = True
        Me.LstLog.Location = New System.Drawing.Point(533, 115)
        Me.LstLog.Name = "LstLog"
        Me.LstLog.Size = New System.Drawing.Size(228, 277)
        Me.LstLog.TabIndex = 113
        Me.LstLog.TabStop = False
        '
        'PanExcel
        '
        Me.PanExcel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanExcel.Controls.Add(Me.CmdToday)
        Me.PanExcel.Controls.Add(Me.objDate)
        Me.PanExcel.Controls.Add(Me.CmbExcelTitle)
        Me.PanExcel.Controls.Add(Me.CmdExcel)
        Me.PanExcel.Controls.Add(Me.Label3)
        Me.PanExcel.Controls.Add(Me.CmbFont)
        Me.PanExcel.Controls.Add(Me.CmbDayNum)
        Me.PanExcel.Controls.Add(Me.Label4)
        Me.PanExcel.Controls.Add(Me.CmdFind)
        Me.PanExcel.Location = New System.Drawing.Point(162, 37)
        Me.PanExcel.Name = "PanExcel"
        Me.PanExcel.Size = New System.Drawing.Size(599, 40)
        Me.PanExcel.TabIndex = 114
        '
        'CmbExcelTitle
        '
        Me.CmbExcelTitle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbExcelTitle.FormattingEnabled = True
        Me.CmbExcelTitle.Location = New System.Drawing.Point(316, 10)
        Me.CmbExcelTitle.Name = "CmbExcelTitle"
        Me.CmbExcelTitle.Size = New System.Drawing.Size(161, 21)
        Me.CmbExcelTitle.TabIndex = 113
        Me.CmbExcelTitle.TabStop = False
        '
        'lblDateSt
        '
        Me.lblDateSt.BackColor = System.Drawing.Color.Red
        Me.lblDateSt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDateSt.Location = New System.Drawing.Point(249, 321)
        Me.lblDateSt.Name = "lblDateSt"
        Me.lblDateSt.Size = New System.Drawing.Size(156, 23)
        Me.lblDateSt.TabIndex = 115
        Me.lblDateSt.Text = "開始"
        Me.lblDateSt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDateEnd
        '
        Me.lblDateEnd.BackColor = System.Drawing.Color.Red
        Me.lblDateEnd.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDateEnd.Location = New System.Drawing.Point(249, 344)
        Me.lblDateEnd.Name = "lblDateEnd"
        Me.lblDateEnd.Size = New System.Drawing.Size(156, 23)
        Me.lblDateEnd.TabIndex = 116
        Me.lblDateEnd.Text = "終了"
        Me.lblDateEnd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CmdToday
        '
        Me.CmdToday.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CmdToday.Location = New System.Drawing.Point(185, 10)
        Me.CmdToday.Name = "CmdToday"
        Me.CmdToday.Size = New System.Drawing.Size(19, 21)
        Me.CmdToday.TabIndex = 115
        Me.CmdToday.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdToday, "当日の日付セット")
        Me.CmdToday.UseVisualStyleBackColor = False
        '
        'frmPingMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(773, 480)
        Me.Controls.Add(Me.lblDateEnd)
        Me.Controls.Add(Me.lblDateSt)
        Me.Controls.Add(Me.PanExcel)
        Me.Controls.Add(Me.LstLog)
        Me.Controls.Add(Me.CmdLog)
        Me.Controls.Add(Me.CmdStop)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.CmdStart)
        Me.Controls.Add(Me.lblTimeNum)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lblTimeNext)
        Me.Controls.Add(Me.lblTimePrev)
        Me.Controls.Add(Me.ChkTimer)
        Me.Controls.Add(Me.objStatus)
        Me.Controls.Add(Me.objGrid)
        Me.Controls.Add(Me.PanBody)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmPingMain"
        Me.Text = "ixroRia"
        Me.objMenu.ResumeLayout(False)
        CType(Me.objGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.objStatus.ResumeLayout(False)
        Me.objStatus.PerformLayout()
        Me.PanBody.ResumeLayout(False)
        Me.PanBody.PerformLayout()
        Me.PanExcel.ResumeLayout(False)
        Me.PanExcel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstIp As ListBox
    Friend WithEvents TxtIP1 As TextBox
    Friend WithEvents TxtIP2 As TextBox
    Friend WithEvents TxtIP3 As TextBox
    Friend WithEvents CmdAdd As Button
    Friend WithEvents objGrid As DataGridView
    Friend WithEvents objStatus As StatusStrip
    Friend WithEvents lblMessageStatus As ToolStripStatusLabel
    Friend WithEvents objProgressBar As ToolStripProgressBar
    Friend WithEvents TxtThreadNum As TextBox
    Friend WithEvents CmdStart As Button
    Friend WithEvents CmdClose As Button
    Friend WithEvents PanBody As Panel
    Friend WithEvents ChkTimer As CheckBox
    Friend WithEvents lblTimePrev As Label
    Friend WithEvents lblTimeNext As Label
    Friend WithEvents TxtIntervalNum As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ChkStartUp As CheckBox
    Friend WithEvents objTimer As Timer
    Friend WithEvents objToolTip As ToolTip
    Friend WithEvents Label3 As Label
    Friend WithEvents CmbFont As ComboBox
    Friend WithEvents lblMessage As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents CmbDayNum As ComboBox
    Friend WithEvents objMenu As ContextMenuStrip
    Friend WithEvents objMenuDel1 As ToolStripMenuItem
    Friend WithEvents objMenuDelAll As ToolStripMenuItem
    Friend WithEvents CmdStop As Button
    Friend WithEvents TxtHHEnd As TextBox
    Friend WithEvents TxtHHStart As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents ChkLogYMDHH As CheckBox
    Friend WithEvents lblTime As ToolStripStatusLabel
    Friend WithEvents lblTimeNum As Label
    Friend WithEvents CmdFind As Button
    Friend WithEvents CmdLog As Button
    Friend WithEvents LstLog As ListBox
    Friend WithEvents PanExcel As Panel
    Friend WithEvents CmdExcel As Button
    Friend WithEvents CmbExcelTitle As ComboBox
    Friend WithEvents lblDateSt As Label
    Friend WithEvents lblDateEnd As Label
    Friend WithEvents objDate As DateTimePicker
    Friend WithEvents CmdToday As Button
End Class
