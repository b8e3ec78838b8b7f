' Runs a scheduled ping sweep over address prefixes kept in the Access table M_IPADDRESS3 and
' turns the results into grids and Excel workbooks. Load restores the screen settings, and Shown
' opens the database connection and fills the prefix list and run log. Start, pressed by hand or
' fired by the timer inside the hour window, calls StartPing, which pings every host .000 to .255
' under each prefix on worker threads, imports the files left in the temp folder into T_IPADDRESS
' through MDBInSertLog, and sets the next run time. Find rebinds objGrid to one of three queries
' chosen by CmbExcelTitle, and PutExcel writes that grid to the desktop. mbolEvents makes the
' Start, Find and Excel handlers return while Find, Excel or startup is busy, mbolStop is polled
' by the ping and Excel loops to cancel, and mdatNextTime is the moment the timer waits for.
Imports ixroRia.basComm
Imports ixroRia.basCommForm
Imports ixroRia.basFile
Imports ixroRia.basExcel
Imports ixroRia.basPing
Imports System.IO
Imports System.Text

Public Class frmPingMain

    '-------------------------------------------------
    '   モジュール内変数宣言
    '-------------------------------------------------
    Private mbolShown As Boolean = False
    ''' <summary>
    ''' Busy flag set by Shown, CmdFind and CmdExcel for the length of their work; CmdStart,
    ''' CmdFind, CmdExcel and ChkStartUp_CheckedChanged return at once while it is True.
    ''' </summary>
    Private mbolEvents As Boolean = False
    Private mbolGridEventsIni As Boolean = False
    ''' <summary>
    ''' Cancel request raised by CmdStop_Click. StartPing and PutExcel test it once per loop pass,
    ''' so a click takes effect at the next address or row, and each run clears it before starting.
    ''' </summary>
    Private mbolStop As Boolean = False
    ''' <summary>
    ''' Start hour of the run window, read from TxtHHStart on the first due tick. -1 means not read
    ''' yet; once read it is kept, so later edits to the box only apply after the form is reopened.
    ''' </summary>
    Private mHHStart As Integer = -1
    ''' <summary>
    ''' End hour of the run window, read and kept on the same terms as mHHStart.
    ''' </summary>
    Private mHHEnd As Integer = -1
    ''' <summary>
    ''' Moment after which the next timer tick may start a run. CalcNextTime sets it, and
    ''' objTimer_Tick only compares against it.
    ''' </summary>
    Private mdatNextTime As DateTime = Now()

    ' Grid Column ColNo Const.
    Const COL_IP As Integer = 0        ' IP
    Const COL_STATUS As Integer = 1    ' 期間ステータス(０：OK 99:NG)
    Const COL_SUM As Integer = 2       ' 集計数

    ' Grid Column ColNo Const. 日数毎の状態フラグ 0:OK 1:NG
    Const COL_DAY1 As Integer = 3

    ''' <summary>
    ''' These three titles fill CmbExcelTitle, choose the query in CmdFind_Click by exact text
    ''' match, and become part of the Excel file name in PutExcel.
    ''' </summary>
    Const EXCEL_日別集計表 As String = "日別集計表(指定日範囲)"
    Const EXCEL_日別時間別 As String = "日別時間別(指定日)"
    Const EXCEL_明細 As String = "明細(指定日範囲)"

    ''' <summary>
    ''' Saves state in a fixed order: the shared form settings first, then this form's own ini file,
    ''' then the run log.
    ''' </summary>
    Private Sub frmPingMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        '--画面の入力状況を保存
        pGetSaveFormSetting(basComm.eGetSave.eSave, Me, False, False, True, False, False, False)

        '--画面の入力状況を保存
        GetSaveFormSetting(basComm.eGetSave.eSave)

        '--Ipアドレスの保存(データベースに接続できず読み込んでいなければ、ログファイルはそのまま)
        If pDBConn IsNot Nothing AndAlso pDBConn.State = ConnectionState.Open Then GetSaveLog(basComm.eGetSave.eSave)
    End Sub

    ''' <summary>
    ''' Builds the initial screen, restores saved input, records the user and computer names that
    ''' MDBInSertLog and MDBWriteIpAddress write into the audit columns, and hides the parts that
    ''' only appear during a run.
    ''' </summary>
    Private Sub frmPingMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' ClearForm fills the combo boxes with their items and defaults, so it must run before the
        ' two restore calls below, which then overwrite the defaults with saved values. Restoring
        ' TIMER:True also fires ChkTimer_CheckedChanged from here, which starts objTimer before
        ' the form is shown.
        Call ClearForm()

        '--画面の入力状況を復元
        pGetSaveFormSetting(basComm.eGetSave.eGet, Me, False, False, True, False, False, False)

        '--画面の入力状況を復元
        GetSaveFormSetting(basComm.eGetSave.eGet)

        '--タイトルにバージョンを追記
        Me.Text = Me.Text & " ver." & basComm.pGetAppVersion

        '--ログインユーザー名を記憶
        pCompuerLogInUserName = basComm.pGetUserName()

        '--PC名を記憶
        pCompuerName = basComm.pGetComputerName()

        '--ボタン制御
        CmdStop.Visible = False

        '--ログ表示を制御
        LstLog.Visible = False

        '--ログ表示を制御
        lblDateSt.Visible = False
        lblDateEnd.Visible = False

        '--キーイベント制御
        Me.KeyPreview = True

        '--タイマー
        objTimer.Interval = 100 'ms

        '--画面配置(Monoではフォントの自動スケールが初回のResizeの後に入るため、やり直す)
        frmPingMain_Resize(Me, EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Startup work that needs the window on screen: shows a wait message, connects to the
    ''' database, loads the run log and the prefix list, then decides whether Start is usable and
    ''' whether to minimize for unattended timer runs.
    ''' </summary>
    Private Sub frmPingMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If mbolShown = False Then
            '--イベントは止めておく
            mbolEvents = True

            'この一連の流れがおわってからShowメソッドが終了すれば処理開始する
            '（貧弱だがプログレスバー使うの止め）
            '
            '--処理中メッセージ
            Call pShowMessageLabel(Me, lblMessage, True, "準備中です...")

            '--ボタン制御 
            Call pEnabledCommandBoutton(Me, False, False, True)

            '--データベースへの接続
            Dim sqlError As String = ""
            ' pRetVal keeps this connection result until the CmdStart.Enabled test further down,
            ' so nothing between the two may overwrite it.
            pRetVal = pMDBConnect(sqlError)
            If pRetVal = eRetCode.failed Then
                ' When the connection fails the label turns white on red and only the Close button
                ' is re-enabled, so the user can still leave, while the list stays empty.
                lblMessage.Text = "利用できません."
                lblMessage.BackColor = Color.Red
                lblMessage.ForeColor = Color.White
                CmdClose.Enabled = True

            Else


                '--ログファイルの読込
                GetSaveLog(basComm.eGetSave.eGet)

                '--Ipアドレスの取得
                MDBGetIpAddress()

                '--処理中メッセージ
                Call pShowMessageLabel(Me, lblMessage, False, "準備中です...")

                '--ボタン制御 
                Call pEnabledCommandBoutton(Me, True, False, True)

            End If

            '
            If PanBody.Enabled Then
                ' Focus goes to the first prefix box only when the input panel is usable; PanBody
                ' is disabled while the timer is on.
                TxtIP1.Focus()
            End If

            '--タイマーが実行中ならStopボタンOFF(接続できなければOFFのまま)
            CmdStart.Enabled = Not (ChkTimer.Checked) And pRetVal = eRetCode.ok

            ' タイマー実行ONで起動
            If ChkStartUp.Checked And ChkTimer.Checked Then
                ' DoEvents lets the pending paint and layout messages run before the form is
                ' minimized. Under Mono the window manager maps the window after Shown, so the
                ' minimize is posted to run after that.
                Application.DoEvents()
                Me.BeginInvoke(Sub() Me.WindowState = FormWindowState.Minimized)
            End If

            '-----------------------------------
            '--イベントは再開
            '-----------------------------------
            mbolEvents = False
        End If
    End Sub

    ''' <summary>
    ''' Lays the form out relative to PanBody, whose Left serves as the margin unit. With ClientSize
    ''' width 1000, PanBody.Left 8 and PanBody.Width 300, the grid starts at 8 + 300 + 8 = 316 and
    ''' gets 1000 - 316 - 16 = 668 pixels of width; the grid and the panel stop one status bar and
    ''' two margins above the bottom.
    ''' </summary>
    Private Sub frmPingMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim p As Size = Me.ClientSize
        Dim lngWidthMargin As Long
        Dim lngHeightMargin As Long
        Dim lngTop As Integer = PanBody.Top
        Dim lngLeft As Integer = PanBody.Left

        objGrid.Left = lngLeft + PanBody.Width + lngLeft
        objGrid.Width = p.Width - objGrid.Left - (lngLeft * 2)
        objGrid.Height = p.Height - objGrid.Top - (lngLeft * 2) - objStatus.Height

        '--右パネル
        PanBody.Height = p.Height - PanBody.Top - (lngLeft * 2) - objStatus.Height


        ' The four command buttons are chained leftward from CmdClose with no gap, so changing one
        ' button's width shifts every button to its left.
        CmdClose.Left = p.Width - CmdClose.Width - lngLeft
        CmdStop.Left = CmdClose.Left - CmdStop.Width
        CmdStart.Left = CmdStop.Left - CmdStart.Width
        CmdLog.Left = CmdStart.Left - CmdLog.Width

        '------------------------------
        '   ログ位置調整
        '------------------------------
        LstLog.Left = objGrid.Left + objGrid.Width - LstLog.Width
        LstLog.Top = objGrid.Top
        LstLog.Height = objGrid.Height / 2

        PanExcel.Left = objGrid.Left
        PanExcel.Width = objGrid.Width
        ' CmdExcel and CmdFind sit inside PanExcel, so their Left is relative to the panel and is
        ' kept four margins in from its right edge.
        CmdExcel.Left = PanExcel.Width - CmdExcel.Width - (lngLeft * 4)
        CmdFind.Left = CmdExcel.Left - CmdFind.Width

    End Sub


    ''' <summary>
    ''' With KeyPreview on, Enter moves focus like Tab across every focusable control. Only Shift
    ''' alone moves backward; Ctrl+Shift+Enter still moves forward because Modifiers then differs
    ''' from Keys.Shift.
    ''' </summary>
    Private Sub frmPingMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Dim bolForward As Boolean = (e.Modifiers <> Keys.Shift)
            Me.SelectNextControl(Me.ActiveControl, bolForward, True, True, True)
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Closing goes through FormClosing, which saves the settings and the log.
    ''' </summary>
    Private Sub CmdClose_Click(sender As Object, e As EventArgs) Handles CmdClose.Click
        '--フォームを閉じる
        Me.Close()
    End Sub


    ''' <summary>
    ''' Runs one sweep and is also called directly from objTimer_Tick. The timer is stopped for the
    ''' whole sweep because StartPing pumps messages with Application.DoEvents, which would
    ''' otherwise let a due tick start a second sweep inside the first one.
    ''' </summary>
    Private Sub CmdStart_Click(sender As Object, e As EventArgs) Handles CmdStart.Click
        ' CmdStart never sets mbolEvents itself; it only yields to Find, Excel or startup work
        ' already in progress.
        If mbolEvents Then Exit Sub

        '--処理中メッセージ
        Call pShowMessageLabel(Me, lblMessage, True, "処理中です...")

        '--ボタン制御 
        Call pEnabledCommandBoutton(Me, False, False, True)

        '--パネルロック
        PanBody.Enabled = False

        '--タイマー停止
        If ChkTimer.Checked Then objTimer.Stop()

        '--Stopボタンを前面へ
        CmdStop.BringToFront()
        ' The Stop button is brought forward and enabled because it is the only control the user
        ' can click during the sweep, through the DoEvents calls inside StartPing.
        CmdStop.Visible = True
        CmdStop.Enabled = True

        ' mbolStop is cleared before and after the sweep, so a click that arrives after the loops
        ' end cannot cancel the next run.
        mbolStop = False
        ' StartPing returns only after its threads have finished or its wait limit has run out,
        ' after importing results and setting mdatNextTime.
        StartPing()

        '--パネルアンロック
        PanBody.Enabled = Not (ChkTimer.Checked)

        ' The Stop button is hidden here while its Enabled state may still be False from a click;
        ' the next Start sets it back to True.
        CmdStop.Visible = False
        mbolStop = False

        '--処理中メッセージ
        Call pShowMessageLabel(Me, lblMessage, False, "準備中です...")

        '--ボタン制御 
        Call pEnabledCommandBoutton(Me, True, False, True)

        ' In timer mode the timer is restarted and Start stays disabled; the next run waits for
        ' the mdatNextTime that StartPing has just set.
        If ChkTimer.Checked Then
            objTimer.Start()
            CmdStart.Enabled = False
        Else
            ' In manual mode the clock label is hidden, since no run is scheduled.
            lblTime.Visible = False
        End If

        '--後始末
        objProgressBar.Visible = False
        lblMessageStatus.Text = ""
    End Sub


    ''' <summary>
    ''' Fills objGrid with the report named in CmbExcelTitle over the date in objDate and the day
    ''' count in CmbDayNum, with the other controls locked while the query runs.
    ''' </summary>
    Private Sub CmdFind_Click(sender As Object, e As EventArgs) Handles CmdFind.Click
        Dim strTitle As String
        If mbolEvents Then Exit Sub

        '--イベントは止めておく
        mbolEvents = True

        '--処理中メッセージ
        Call pShowMessageLabel(Me, lblMessage, True, "検索中です...")

        '--ボタン制御 
        Call pEnabledCommandBoutton(Me, False, False, True)

        ' If the combo text matches none of the three titles, no query runs and only the button
        ' and message state is restored.
        strTitle = CmbExcelTitle.Text
        Select Case strTitle
            Case EXCEL_日別集計表
                Call FindPingSummary()

            Case EXCEL_日別時間別
                Call FindPingDayHour()

            Case EXCEL_明細
                Call FindPingRow()
        End Select

        '--処理中メッセージ
        Call pShowMessageLabel(Me, lblMessage, False, "準備中です...")

        '--ボタン制御 
        Call pEnabledCommandBoutton(Me, True, False, True)

        '--タイマーが実行中ならStopボタンOFF
        CmdStart.Enabled = Not (ChkTimer.Checked)

        '-----------------------------------
        '--イベントは再開
        '-----------------------------------
        mbolEvents = False
    End Sub

    ''' <summary>
    ''' Format gives a date-only string, so the picker is set to today with a 00:00 time part.
    ''' </summary>
    Private Sub CmdToday_Click(sender As Object, e As EventArgs) Handles CmdToday.Click
        objDate.Value = Format(Now, "yyyy/MM/dd")
    End Sub


    ''' <summary>
    ''' Exports the grid currently shown to an Excel file and, after a successful export, offers to
    ''' open it through pOpenExploer. The file name uses the date labels set by the last Find, so
    ''' the export describes whatever query last filled the grid.
    ''' </summary>
    Private Sub CmdExcel_Click(sender As Object, e As EventArgs) Handles CmdExcel.Click
        Dim strFile As String = ""
        Dim strMessage As String = ""

        If mbolEvents Then Exit Sub

        '--イベントは止めておく
        mbolEvents = True

        ' With an empty grid nothing is exported; only the button and message state below is
        ' restored.
        If objGrid.Rows.Count = 0 Then
            '--処理なし

        Else
            '--処理中メッセージ
            Call pShowMessageLabel(Me, lblMessage, True, "Excel出力中です...")

            '--ボタン制御 
            Call pEnabledCommandBoutton(Me, False, False, True)

            ' Stop is offered during the export; PutExcel checks mbolStop once per grid row.
            CmdStop.Visible = True
            CmdStop.Enabled = True

            mbolStop = False
            ' strFile is filled ByRef with the full output path, which the prompt below passes on.
            pRetVal = PutExcel(strFile)
            CmdStop.Visible = False

            '--後始末
            If Not (pRetVal = eRetCode.failed) Then
                ' pRetVal is failed when the old file could not be deleted or Excel raised an
                ' error, and then no prompt is shown.
                strMessage = "Excel出力をしますか?"
                If MessageBox.Show(Me, strMessage, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    pOpenExploer(strFile)
                End If
            End If

        End If

        '--処理中メッセージ
        Call pShowMessageLabel(Me, lblMessage, False, "準備中です...")

        '--ボタン制御 
        Call pEnabledCommandBoutton(Me, True, False, True)

        '--タイマーが実行中ならStopボタンOFF
        CmdStart.Enabled = Not (ChkTimer.Checked)

        '--イベントは再開
        mbolEvents = False
    End Sub


    ''' <summary>
    ''' Only raises the flag; the running loop notices it on its next pass. Disabling the button
    ''' makes further clicks no-ops until CmdStart enables it again.
    ''' </summary>
    Private Sub CmdStop_Click(sender As Object, e As EventArgs) Handles CmdStop.Click
        '--処理停止
        mbolStop = True

        '--Stopボタン無効化
        CmdStop.Enabled = False
    End Sub


    ''' <summary>
    ''' Validates and adds the three typed octets as a new prefix, saving to the database when the
    ''' list grew, then returns focus for the next entry.
    ''' </summary>
    Private Sub CmdAdd_Click(sender As Object, e As EventArgs) Handles CmdAdd.Click
        SetIpAddress3()
        TxtIP1.Focus()
    End Sub

    ''' <summary>
    ''' Toggles the overlay that lists past runs, one line per sweep with its start time and the
    ''' number of addresses started.
    ''' </summary>
    Private Sub CmdLog_Click(sender As Object, e As EventArgs) Handles CmdLog.Click
        LstLog.Visible = Not (LstLog.Visible)
        If LstLog.Visible Then LstLog.Focus()

    End Sub

    ''' <summary>
    ''' Timer mode locks the input panel and Start, and sets the first run one interval from now
    ''' rather than running at once. Turning it off stops the timer and re-enables Start. This
    ''' handler does not check mbolEvents, so it also runs when the setting is restored during Load.
    ''' </summary>
    Private Sub ChkTimer_CheckedChanged(sender As Object, e As EventArgs) Handles ChkTimer.CheckedChanged
        PanBody.Enabled = Not (ChkTimer.Checked)
        If ChkTimer.Checked = False Then
            TxtIP1.Focus()
            '--タイマー停止
            objTimer.Stop()
            lblTime.Visible = False
            CmdStart.Enabled = True
        Else
            '--次回処理時間の設定

            CalcNextTime(Now())
            '--タイマー起動
            objTimer.Start()
            lblTime.Visible = True
            CmdStart.Enabled = False

        End If
    End Sub

    '----------------------------------------------------------------
    '   処理概要
    '           一定時間ごとに実行
    '----------------------------------------------------------------
    Private Sub objTimer_Tick(sender As Object, e As EventArgs) Handles objTimer.Tick
        ' On each tick the clock label is refreshed; once mdatNextTime has passed, the current
        ' hour decides between running a sweep now or only moving mdatNextTime forward one
        ' interval.
        Dim bolGo As Boolean = False
        ' The hour is read once per tick, so the window test below uses one consistent value.
        Dim H As Integer = Hour(Now())

        '--設定時刻の表示
        lblTime.Text = Format(Now(), "HH:mm:ss")

        '--前回設定時刻の経過チェック
        If mdatNextTime < Now() Then

            '--初回実行時に実行時間帯の数値化
            If mHHStart = -1 Then mHHStart = pIn2Number(TxtHHStart.Text)
            If mHHEnd = -1 Then mHHEnd = pIn2Number(TxtHHEnd.Text)
            ' Hours outside 0..23 fall back to 1 for the start and 6 for the end.
            If mHHStart < 0 Then mHHStart = 1
            If mHHEnd < 0 Then mHHEnd = 6
            If mHHStart > 23 Then mHHStart = 1
            If mHHEnd > 23 Then mHHEnd = 6
            ' When start is not below end the window wraps midnight: start 22 and end 6 run at
            ' hours 22, 23 and 0 to 6. Equal values, such as 3 and 3, satisfy one side for every
            ' hour, so every hour qualifies. Otherwise the window is inclusive on both ends: start
            ' 1 and end 6 run at hours 1 to 6.
            If mHHStart >= mHHEnd Then
                If H >= mHHStart Or H <= mHHEnd Then
                    bolGo = True
                End If
            Else
                If H >= mHHStart And H <= mHHEnd Then
                    bolGo = True
                End If
            End If

            '----------------------------------
            '--実行指示による再実行
            '----------------------------------
            If bolGo Then
                ' The timer checkbox is locked while the sweep runs, because DoEvents inside
                ' StartPing would otherwise let the user switch timer mode in the middle of a run.
                ' If CmdStart_Click returns early on mbolEvents, mdatNextTime is not moved, so the
                ' next tick tries again.
                ChkTimer.Enabled = False
                CmdStart_Click(sender, e)
                ChkTimer.Enabled = True
            Else
                ' Outside the window no sweep runs; the next check comes one interval later,
                ' counted from now.
                CalcNextTime(Now())
            End If

        End If
    End Sub

    '----------------------------------------------------------------
    '   処理概要
    '           スタートアップ登録・解除
    '----------------------------------------------------------------
    Private Sub ChkStartUp_CheckedChanged(sender As Object, e As EventArgs) Handles ChkStartUp.CheckedChanged
        ' Checking the box calls pCreateStatUp with an empty argument straight away. Unchecking
        ' asks for confirmation before pDelStartUp; the box stays unchecked whatever the answer.
        Dim strMessage As String

        '--イベント処理中なら抜ける
        If mbolEvents Then Exit Sub

        '--起動登録・解除 
        If ChkStartUp.Checked Then
            pCreateStatUp("")
        Else
            strMessage = "スタートアップから解除します."
            If MessageBox.Show(Me, strMessage, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                '--解除
                pDelStartUp()
            End If
        End If
    End Sub

    '----------------------------------------------------------------
    '   処理概要
    '           Ipアドレス選択行を削除
    '----------------------------------------------------------------
    Private Sub objMenuDel1_Click(sender As Object, e As EventArgs) Handles objMenuDel1.Click
        ' Removes the selected prefix from M_IPADDRESS3 by its exact text, and from the list only
        ' when the database delete did not fail, so the list and the table stay in step.
        Dim intSelect As Integer = lstIp.SelectedIndex

        '--削除処理(物理）
        If lstIp.Items.Count = 0 Then

        Else
            ' A list with items but no selection makes no change.
            If intSelect = -1 Then
                '--未選択
            Else

                '--削除処理(表示リスト)
                pRetVal = MDBDeleteIp(lstIp.Text)
                If pRetVal = eRetCode.failed Then
                Else
                    ' RemoveAt uses the current selection, the same item whose text was just
                    ' deleted from the table.
                    lstIp.Items.RemoveAt(lstIp.SelectedIndex)
                End If
            End If

        End If

        '--フォーカス処理
        TxtIP1.Focus()

    End Sub

    ''' <summary>
    ''' After a Yes, removes every prefix from M_IPADDRESS3 and then clears the list; a failed
    ''' delete leaves the list untouched.
    ''' </summary>
    Private Sub objMenuDelAll_Click(sender As Object, e As EventArgs) Handles objMenuDelAll.Click
        Dim strMessage As String

        '--削除処理
        If lstIp.Items.Count = 0 Then

        Else
            '--削除確認
            strMessage = "Ipリストを全て削除します."
            If MessageBox.Show(Me, strMessage, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                ' With bolAll True, MDBDeleteIp builds a Delete with no Where clause, so the empty
                ' first argument is not used.
                pRetVal = MDBDeleteIp("", True)
                If pRetVal = eRetCode.failed Then
                Else
                    lstIp.Items.Clear()
                End If
            End If

        End If

        '--フォーカス処理
        TxtIP1.Focus()

    End Sub

    ''' <summary>
    ''' Return and Escape are marked handled so the text boxes never receive them; moving focus on
    ''' Enter is done by the form's KeyDown handler.
    ''' </summary>
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtIP1.KeyPress, TxtIP2.KeyPress, TxtIP3.KeyPress, TxtThreadNum.KeyPress, TxtIntervalNum.KeyPress, TxtHHEnd.KeyPress, TxtHHStart.KeyPress
        If (e.KeyChar = ChrW(Keys.Return) _
            OrElse e.KeyChar = ChrW(Keys.Escape)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Every numeric input box turns the IME off on focus so digits come in as plain half-width
    ''' characters, and selects any existing text so typing replaces it.
    ''' </summary>
    Private Sub Text_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtIP1.GotFocus, TxtIP2.GotFocus, TxtIP3.GotFocus, TxtThreadNum.GotFocus, TxtIntervalNum.GotFocus, TxtHHStart.GotFocus, TxtHHEnd.GotFocus
        ' The sender argument is not used; the focused box is taken from ActiveControl and treated
        ' as a TextBox.
        Dim objText As TextBox = ActiveControl

        '文字入力中に日本とか英語とか余計な世話すんな
        objText.ImeMode = ImeMode.Off

        If objText.Text.Length = 0 Then
            '--処理なし
        Else
            objText.SelectAll()
        End If

    End Sub

    ''' <summary>
    ''' Schedules the next run from a base time plus TxtIntervalNum minutes, with 0 read as 60. A
    ''' base of 10:15:00 and an interval of 30 give 10:45:00. StartPing passes the sweep's start
    ''' time, so the interval is counted from start to start.
    ''' </summary>
    Private Sub CalcNextTime(datBase As DateTime)
        Dim intMinut As Integer = pIn2Number(TxtIntervalNum.Text)

        If intMinut = 0 Then intMinut = 60
        mdatNextTime = DateAdd(DateInterval.Minute, intMinut, datBase)
        lblTimeNext.Text = Format(mdatNextTime, "yyyy/MM/dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Resets the inputs and adds the fixed combo items. It adds items without clearing the combo
    ''' boxes, so a second call would list every choice twice; Load is the only caller here.
    ''' </summary>
    Private Sub ClearForm()
        '--初期化画面表示

        TxtIP1.Text = ""
        TxtIP2.Text = ""
        TxtIP3.Text = ""
        lstIp.Items.Clear()

        TxtThreadNum.Text = ""
        TxtIntervalNum.Text = ""

        lblTimePrev.Text = ""
        lblTimeNext.Text = ""
        lblTimeNum.Text = ""

        lblDateSt.Text = ""
        lblDateEnd.Text = ""

        'コンボボックスの初期状態
        CmbFont.Items.Add("09")
        CmbFont.Items.Add("10")
        CmbFont.Items.Add("11")
        CmbFont.Items.Add("12")
        CmbFont.Items.Add("14")
        CmbFont.Text = "09"

        ' Day counts for the range reports; the query range runs from the picked date minus this
        ' count up to the picked date.
        CmbDayNum.Items.Add("01")
        CmbDayNum.Items.Add("03")
        CmbDayNum.Items.Add("07")
        CmbDayNum.Items.Add("14")
        CmbDayNum.Items.Add("21")
        CmbDayNum.Items.Add("28")
        CmbDayNum.Text = "07"

        CmbExcelTitle.Items.Add(EXCEL_日別集計表)
        CmbExcelTitle.Items.Add(EXCEL_日別時間別)
        CmbExcelTitle.Items.Add(EXCEL_明細)
        CmbExcelTitle.Text = EXCEL_日別集計表

        'ファイル数
        lblMessageStatus.Text = ""

        'メッセージ
        lblMessage.Visible = False

        lblTime.Visible = False

        'プログレスバー非表示
        objProgressBar.Visible = False


    End Sub
    '----------------------------------------------------------------
    '   処理概要
    '           指定日からの日数毎、時間毎に集計表を作成
    '----------------------------------------------------------------
    Private Function FindPingSummary() As eRetCode
        ' Builds a crosstab with one row per prefix and last octet, one column for each search
        ' date found in the range, and TOTAL across the range. Each cell sums status_flg, which
        ' MDBInSertLog stores as 0 for OK and 1 for NG, so a cell is the number of failed checks
        ' that day. With the count 07 and picked day D, the range is D-7 through D, up to eight
        ' date columns.
        Dim rc As eRetCode = eRetCode.failed
        Dim strSQL As String = ""
        Dim sqlCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim da As OleDb.OleDbDataAdapter
        Dim tb As New DataTable
        Dim strMsg As String = ""
        Dim strColumnKeyword As String = ""
        Dim intDayCnt As Integer = pIn2Number(CmbDayNum.Text)
        Dim datBase As Date = objDate.Value
        ' Dates are compared as yyyyMMdd integers, which sort in the same order as the calendar,
        ' so plain >= and <= select the range.
        Dim lngDateSt As Long = pIn2Number(Format(DateAdd(DateInterval.Day, intDayCnt * -1, datBase), "yyyyMMdd"))

        '--画面初期化
        Call GridIni(objGrid)

        ' These labels record the range actually queried; PutExcel builds its file name from them.
        lblDateSt.Text = lngDateSt.ToString
        lblDateEnd.Text = Format(datBase, "yyyyMMdd")

        Try

            ' データグリッドの初期化
            objGrid.DataSource = Nothing
            ' The grid is unbound first, because a DataGridView bound to a DataSource does not
            ' allow Rows.Clear.
            If objGrid.Rows.Count > 0 Then objGrid.Rows.Clear()
            If objGrid.Columns.Count > 0 Then objGrid.Columns.Clear()

            Dim iRow As Integer = 0
            Dim iCol As Integer = 0
            Dim intColMax As Integer = 0

            '対象テーブルを指定する(グリッド期間日数指示)
            sqlCmd.Connection = pDBConn

            ' SQL設定(Access用)
            strSQL = "TRANSFORM Sum(t.[status_flg]) AS status_flgの合計"  ' SQL文字列
            '------------------------------------------------------
            '   select
            '------------------------------------------------------
            strSQL += " SELECT "
            strSQL += "t.[IPADDRESS]"
            strSQL += ",t.[IPADDRESS4]"
            strSQL += ", Sum(t.[status_flg]) AS TOTAL"

            '------------------------------------------------------
            '   from + conditions
            '------------------------------------------------------
            strSQL += " FROM T_IPADDRESS as t"
            ' The upper bound is the picked date itself, so the range includes both end days.
            strSQL += " Where t.serch_ymd >= " & lngDateSt.ToString
            strSQL += " And   t.serch_ymd <= " & pIn2Number(Format(datBase, "yyyyMMdd")).ToString

            '------------------------------------------------------
            '   group by
            '------------------------------------------------------
            strSQL += " GROUP BY t.[IPADDRESS],t.[IPADDRESS4]"

            '------------------------------------------------------
            '   sort by
            '------------------------------------------------------
            strSQL += " Order BY t.[IPADDRESS],t.[IPADDRESS4]"
            ' PIVOT adds a column only for dates that have rows, so a day with no checks gets no
            ' column at all.
            strSQL += " PIVOT t.serch_ymd;"


            ' The adapter runs the query on the shared open connection pDBConn and fills tb, which
            ' becomes the grid's source.
            da = New OleDb.OleDbDataAdapter(strSQL, pDBConn)
            da.Fill(tb)
            ' データグリッドの表示
            Me.objGrid.DataSource = tb

            '列フォーマット
            If objGrid.ColumnCount > 0 Then
                ' Each column's .NET type name, lower-cased and stripped of its namespace, picks a
                ' style: System.Double becomes double and is right-aligned with the number format,
                ' date types get the date format, and everything else is left-aligned. Int32 is
                ' not in this numeric list, so Int32 columns fall to the Else case here.
                For iCol = 0 To tb.Columns.Count - 1
                    strColumnKeyword = tb.Columns(iCol).DataType.ToString.ToLower
                    If strColumnKeyword.IndexOf("system.") > -1 Then
                        strColumnKeyword = strColumnKeyword.Replace("system.", "")
                    End If

                    Select Case strColumnKeyword
                        Case "number", "dec", "numeic", "float", "real", "double", "pls_integer", "simple_integer", "decimal", "int16", "single"
                            objGrid.Columns(iCol).DefaultCellStyle.Format = pDATAGRIDVIEW_FORMAT_NUMBER
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                        Case "date", "datetime"
                            objGrid.Columns(iCol).DefaultCellStyle.Format = pDATAGRIDVIEW_DATE
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        Case Else
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    End Select

                    ' Columns are fitted to their contents and then capped at 200 pixels, so one
                    ' long message cannot push the other columns out of view.
                    objGrid.AutoResizeColumn(iCol, DataGridViewAutoSizeColumnMode.AllCells)
                    If objGrid.Columns(iCol).Width > 200 Then
                        objGrid.Columns(iCol).Width = 200
                    End If
                Next
            End If

            ' ok is returned only when the query and the formatting finished; on any exception a
            ' message box is shown and failed is returned.
            rc = eRetCode.ok

        Catch ex As OleDb.OleDbException
            strMsg = "FindPingData.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            strMsg = "FindPingData.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            sqlCmd.Dispose()

        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Crosstab for a single day, the picked date only, with one column for each serch_ymdhh value
    ''' present, which MDBInSertLog writes as yyyyMMdd-HH, so each column is one hour in which
    ''' checks ran.
    ''' </summary>
    Private Function FindPingDayHour() As eRetCode
        Dim rc As eRetCode = eRetCode.failed
        Dim strSQL As String = ""
        Dim sqlCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim da As OleDb.OleDbDataAdapter
        Dim tb As New DataTable
        Dim strMsg As String = ""
        Dim strColumnKeyword As String = ""
        Dim intDayCnt As Integer = pIn2Number(CmbDayNum.Text)
        Dim datBase As Date = objDate.Value
        ' Start and end labels both show the picked date, because this report covers a single day.
        Dim lngDateSt As Long = pIn2Number(Format(datBase, "yyyyMMdd"))

        '--画面初期化
        Call GridIni(objGrid)

        lblDateSt.Text = lngDateSt.ToString
        lblDateEnd.Text = Format(datBase, "yyyyMMdd")

        Try

            objGrid.DataSource = Nothing
            If objGrid.Rows.Count > 0 Then objGrid.Rows.Clear()
            If objGrid.Columns.Count > 0 Then objGrid.Columns.Clear()

            Dim iRow As Integer = 0
            Dim iCol As Integer = 0
            Dim intColMax As Integer = 0

            '対象テーブルを指定する(グリッド期間日数指示)
            sqlCmd.Connection = pDBConn

            ' SQL設定(Access用)
            strSQL = "TRANSFORM Sum(t.[status_flg]) AS status_flgの合計"  ' SQL文字列
            '------------------------------------------------------
            '   select
            '------------------------------------------------------
            strSQL += " SELECT "
            strSQL += " t.[IPADDRESS]"
            strSQL += ",t.[IPADDRESS4]"
            strSQL += ", Sum(t.[status_flg]) AS TOTAL"

            '------------------------------------------------------
            '   from + conditions
            '------------------------------------------------------
            strSQL += " FROM T_IPADDRESS as t"
            ' Equality on the picked day; CmbDayNum plays no part in this report.
            strSQL += " Where t.serch_ymd = " & lngDateSt.ToString

            '------------------------------------------------------
            '   group by
            '------------------------------------------------------
            strSQL += " GROUP BY t.[IPADDRESS],t.[IPADDRESS4]"

            '------------------------------------------------------
            '   sort by
            '------------------------------------------------------
            strSQL += " Order BY t.[IPADDRESS],t.[IPADDRESS4]"
            ' Pivoting on the text hour key gives columns such as <day>-09 and <day>-14, in text
            ' order.
            strSQL += " PIVOT t.serch_ymdhh"


            da = New OleDb.OleDbDataAdapter(strSQL, pDBConn)
            da.Fill(tb)
            ' データグリッドの表示
            Me.objGrid.DataSource = tb

            '列フォーマット
            If objGrid.ColumnCount > 0 Then
                For iCol = 0 To tb.Columns.Count - 1
                    strColumnKeyword = tb.Columns(iCol).DataType.ToString.ToLower
                    If strColumnKeyword.IndexOf("system.") > -1 Then
                        strColumnKeyword = strColumnKeyword.Replace("system.", "")
                    End If

                    Select Case strColumnKeyword
                        Case "number", "dec", "numeic", "float", "real", "double", "pls_integer", "simple_integer", "decimal", "int16", "single"
                            objGrid.Columns(iCol).DefaultCellStyle.Format = pDATAGRIDVIEW_FORMAT_NUMBER
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                        Case "date", "datetime"
                            objGrid.Columns(iCol).DefaultCellStyle.Format = pDATAGRIDVIEW_DATE
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        Case Else
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    End Select

                    objGrid.AutoResizeColumn(iCol, DataGridViewAutoSizeColumnMode.AllCells)
                    If objGrid.Columns(iCol).Width > 200 Then
                        objGrid.Columns(iCol).Width = 200
                    End If
                Next
            End If

            rc = eRetCode.ok

        Catch ex As OleDb.OleDbException
            strMsg = "FindPingDayHour.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            strMsg = "FindPingDayHour.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            sqlCmd.Dispose()

        End Try

        Return rc
    End Function
    ''' <summary>
    ''' Detail report with one row per recorded check over the same day range as the summary,
    ''' ordered by prefix and then time, with status_flg shown as OK for 0 and NG for anything else.
    ''' </summary>
    Private Function FindPingRow() As eRetCode
        Dim rc As eRetCode = eRetCode.failed
        Dim strSQL As String = ""
        Dim sqlCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim da As OleDb.OleDbDataAdapter
        Dim tb As New DataTable
        Dim strMsg As String = ""
        Dim strColumnKeyword As String = ""
        Dim intDayCnt As Integer = pIn2Number(CmbDayNum.Text)
        Dim datBase As Date = objDate.Value
        ' Same range rule as the summary: the picked date minus the day count, through the picked
        ' date.
        Dim lngDateSt As Long = pIn2Number(Format(DateAdd(DateInterval.Day, intDayCnt * -1, datBase), "yyyyMMdd"))

        '--画面初期化
        Call GridIni(objGrid)

        lblDateSt.Text = lngDateSt.ToString
        lblDateEnd.Text = Format(datBase, "yyyyMMdd")

        Try

            objGrid.DataSource = Nothing
            If objGrid.Rows.Count > 0 Then objGrid.Rows.Clear()
            If objGrid.Columns.Count > 0 Then objGrid.Columns.Clear()

            Dim iRow As Integer = 0
            Dim iCol As Integer = 0
            Dim intColMax As Integer = 0

            '対象テーブルを指定する(グリッド期間日数指示)
            sqlCmd.Connection = pDBConn

            ' SQL設定(Access用)
            '------------------------------------------------------
            '   select
            '------------------------------------------------------
            strSQL = " SELECT "
            strSQL += "t.[IPADDRESS]"
            strSQL += ",t.[IPADDRESS4]"
            strSQL += ", t.serch_date as 調査日時"
            strSQL += ", t.serch_ymd  as 調査日付"
            strSQL += ", t.serch_hh   as 調査時"
            ' IIF turns the stored flag into text here, so this column is a text column and is
            ' left-aligned by the formatting loop.
            strSQL += ", IIF([t.status_flg]=0,'OK','NG') as 状態"
            strSQL += ", t.message_err as エラーメッセージ"

            '------------------------------------------------------
            '   from + conditions
            '------------------------------------------------------
            strSQL += " FROM T_IPADDRESS as t"
            ' Same integer comparison on yyyyMMdd as the summary, inclusive at both ends.
            strSQL += " Where t.serch_ymd >= " & lngDateSt.ToString
            strSQL += " And   t.serch_ymd <= " & pIn2Number(Format(datBase, "yyyyMMdd")).ToString

            '------------------------------------------------------
            '   sort by
            '------------------------------------------------------
            strSQL += " Order BY t.[IPADDRESS], t.serch_date"


            da = New OleDb.OleDbDataAdapter(strSQL, pDBConn)
            da.Fill(tb)
            ' データグリッドの表示
            Me.objGrid.DataSource = tb

            '列フォーマット
            If objGrid.ColumnCount > 0 Then
                For iCol = 0 To tb.Columns.Count - 1
                    strColumnKeyword = tb.Columns(iCol).DataType.ToString.ToLower
                    If strColumnKeyword.IndexOf("system.") > -1 Then
                        strColumnKeyword = strColumnKeyword.Replace("system.", "")
                    End If

                    Select Case strColumnKeyword
                        ' This list includes int32 instead of decimal, so Int32 columns are
                        ' right-aligned with the number format in this report.
                        Case "number", "dec", "numeic", "float", "real", "double", "pls_integer", "simple_integer", "int32", "int16", "single"
                            objGrid.Columns(iCol).DefaultCellStyle.Format = pDATAGRIDVIEW_FORMAT_NUMBER
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                        Case "date", "datetime"
                            objGrid.Columns(iCol).DefaultCellStyle.Format = pDATAGRIDVIEW_DATE
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        Case Else
                            objGrid.Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    End Select

                    objGrid.AutoResizeColumn(iCol, DataGridViewAutoSizeColumnMode.AllCells)
                    If objGrid.Columns(iCol).Width > 200 Then
                        objGrid.Columns(iCol).Width = 200
                    End If
                Next
            End If

            ' Same success rule as the other queries: ok only after formatting finishes.
            rc = eRetCode.ok

        Catch ex As OleDb.OleDbException
            strMsg = "FindPingRow.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            strMsg = "FindPingRow.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            sqlCmd.Dispose()

        End Try

        Return rc
    End Function
    '----------------------------------------------------------------
    '   処理概要
    '           Ipアドレスの保存と取得
    '----------------------------------------------------------------
    Private Sub GetSaveIpList(bolGetSave As basComm.eGetSave)
        ' Reads or writes the prefix list as iplist.txt in the application settings folder,
        ' Shift-JIS text with one prefix per line.
        Dim strRoute As String = pGetPath2GalratecAppSettingExeRoute()
        Dim strPath As String = ""
        Dim strLine As String = ""

        Dim objFileStr As StreamReader
        Dim objFileStw As StreamWriter

        '--フォルダ作成
        Call pCreateFolder(strRoute)

        '----------------------------------------------
        '指定ファイル名を一行ずつ読み込む
        '----------------------------------------------
        strPath = pAdd_PathFile(strRoute, "iplist.txt")

        ' Loading clears the list and turns sorting off while items are added, then turns it back
        ' on so the loaded items end up in text order.
        If bolGetSave = eGetSave.eGet Then
            '初期化
            lstIp.Items.Clear()

            '--文字列ソートOFF
            lstIp.Sorted = False

            If File.Exists(strPath) Then

                '--読み込み
                objFileStr = New StreamReader(strPath, Encoding.GetEncoding("Shift-JIS"))
                Try
                    Do
                        strLine = objFileStr.ReadLine()
                        ' Blank lines are skipped; the final ReadLine returns Nothing, whose Len
                        ' is 0, so nothing is added before the loop ends.
                        If Len(strLine) <> 0 Then
                            lstIp.Items.Add(strLine)
                        End If
                    Loop Until strLine Is Nothing
                    '--後処理
                    objFileStr.Close()

                Catch ex As Exception
                End Try

            End If

            '--文字列ソートON
            lstIp.Sorted = True

        Else
            '----------------------------------------------
            '--ファイル読み込みで初期化
            '----------------------------------------------
            If File.Exists(strPath) Then
                ' The old file is deleted first and any error is swallowed. If it still exists,
                ' the save is abandoned and the old content stays as it was.
                Try
                    File.Delete(strPath)
                Catch ex As Exception
                End Try
                If File.Exists(strPath) Then
                    Exit Sub
                End If
            End If


            ' The file is created fresh without append, and empty entries are not written.
            objFileStw = New StreamWriter(strPath, False, Encoding.GetEncoding("Shift-JIS"))
            Try
                For i = 0 To lstIp.Items.Count - 1
                    strLine = pIn2String(lstIp.Items.Item(i), False, "")
                    If strLine.Length = 0 Then

                    Else
                        objFileStw.WriteLine(strLine)
                    End If

                Next
                '--後処理
                objFileStw.Close()

            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Keeps the run history as logping.txt, one line per sweep in the form yyyy/MM/dd HH:mm:ss, a
    ''' tab, and the number of addresses started, as StartPing writes it. Loading keeps only the
    ''' last seven days; saving rewrites the file from the list.
    ''' </summary>
    Private Sub GetSaveLog(bolGetSave As basComm.eGetSave)
        Dim strRoute As String = pGetPath2GalratecAppSettingExeRoute()
        Dim strPath As String = ""
        Dim strLine As String = ""

        Dim objFileStr As StreamReader
        Dim objFileStw As StreamWriter
        Dim strWk As String()
        ' The cut-off is today minus seven days as yyyyMMdd text, so a line dated seven days ago
        ' is still kept.
        Dim strStDay As String = Format(DateAdd(DateInterval.Day, -7, Now()), "yyyyMMdd")

        '--フォルダ作成
        Call pCreateFolder(strRoute)

        '----------------------------------------------
        '指定ファイル名を一行ずつ読み込む
        '----------------------------------------------
        strPath = pAdd_PathFile(strRoute, "logping.txt")
        If bolGetSave = eGetSave.eGet Then
            '初期化
            LstLog.Items.Clear()

            '--文字列ソートOFF
            LstLog.Sorted = False

            If File.Exists(strPath) Then

                '--読み込み
                objFileStr = New StreamReader(strPath, Encoding.GetEncoding("Shift-JIS"))
                Try
                    Do
                        strLine = objFileStr.ReadLine()
                        ' A line must split into exactly two tab-separated fields with a parsable
                        ' date in the first field; anything else is dropped quietly.
                        If Len(strLine) = 0 Then

                        Else
                            strWk = strLine.Split(vbTab)
                            If strWk.Length = 2 Then
                                If IsDate(strWk(0)) Then
                                    ' Both sides are yyyyMMdd strings of equal length, so text
                                    ' comparison gives chronological order.
                                    If Format(CDate(strWk(0)), "yyyyMMdd") >= strStDay Then
                                        LstLog.Items.Add(strLine)
                                    End If
                                End If
                            End If
                        End If
                    Loop Until strLine Is Nothing
                    '--後処理
                    objFileStr.Close()

                Catch ex As Exception
                End Try

            End If

            '--文字列ソートON
            LstLog.Sorted = True

            '--最新表示
            If LstLog.Items.Count > 0 Then
                ' The newest entry is selected so the list scrolls to it when shown.
                LstLog.SelectedIndex = LstLog.Items.Count - 1
            End If

        Else
            '----------------------------------------------
            '--ファイル読み込みで初期化
            '----------------------------------------------
            If File.Exists(strPath) Then
                ' Same replace rule as the IP list: the file is deleted first, and if it still
                ' exists the save is skipped.
                Try
                    File.Delete(strPath)
                Catch ex As Exception
                End Try
                If File.Exists(strPath) Then
                    Exit Sub
                End If
            End If


            ' Every list line is written back, including lines added by this session's runs; on
            ' the next load the seven-day filter trims the old ones.
            objFileStw = New StreamWriter(strPath, False, Encoding.GetEncoding("Shift-JIS"))
            Try
                For i = 0 To LstLog.Items.Count - 1
                    strLine = pIn2String(LstLog.Items.Item(i), False, "")
                    If strLine.Length = 0 Then

                    Else
                        objFileStw.WriteLine(strLine)
                    End If

                Next
                '--後処理
                objFileStw.Close()

            Catch ex As Exception
            End Try
        End If

    End Sub


    '----------------------------------------------------------------
    '   処理概要
    '           初期画面設定項目　
    '----------------------------------------------------------------
    Private Sub GetSaveFormSetting(bolGet As basComm.eGetSave)
        ' Stores the screen settings in an ini file named after the executable and the form, one
        ' KEY:value per line in Shift-JIS. Loading starts from fixed defaults for the three
        ' checkboxes, so a missing file or key leaves timer and startup off and hourly logging on.
        Dim strRoute As String = pGetPath2GalratecAppSettingExeRoute()
        Dim strPath As String
        Dim strLine As String
        Dim objFileStr As StreamReader
        Dim objFileStw As StreamWriter

        Dim intPos As Integer = 0
        Dim strWord As String
        Dim strValue As String = ""
        Dim dblValue As Double = 0
        Dim bolValue As Boolean = False

        ' The file name joins the executable name, an underscore, this form's Name and .ini.
        strPath = pAdd_PathFile(strRoute, pGetApp2RouteExecuteName & "_" & Me.Name & ".ini")

        If bolGet = eGetSave.eGet Then
            Me.ChkTimer.Checked = False
            Me.ChkStartUp.Checked = False
            Me.ChkLogYMDHH.Checked = True

            If System.IO.File.Exists(strPath) Then

                '--読み込み
                objFileStr = New StreamReader(strPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Try
                    Do
                        strLine = objFileStr.ReadLine()
                        If strLine = "" Then

                        Else
                            ' The key runs up to and including the first colon and the value is
                            ' everything after it. A line such as TIMEPREV: followed by a date and
                            ' time keeps its own colons in the value, because only the first colon
                            ' splits.
                            intPos = InStr(strLine, ":")
                            If intPos > 0 Then

                                'Key:Value -> Key + :
                                strWord = Mid(strLine, 1, intPos)

                                'Key:Value -> Value 
                                strValue = Mid(strLine, intPos + 1)

                                '文字列->Boolean
                                If UCase(strValue) = "TRUE" Then
                                    bolValue = True
                                Else
                                    bolValue = False
                                End If

                                ' The numeric form of the value is only used for TRUNTIMENUM; the
                                ' other keys take the text as it stands.
                                dblValue = pIn2Number(strValue)

                                '--キーワード毎処理
                                Select Case strWord
                                    ' Keys not listed, such as the # File Make Date header line,
                                    ' pass through without effect.
                                    Case "THREADNUM:"
                                        Me.TxtThreadNum.Text = strValue

                                    Case "INTERVAL:"
                                        Me.TxtIntervalNum.Text = strValue

                                    Case "TIMER:"
                                        ' Assigning the checkbox fires its CheckedChanged handler,
                                        ' so a saved True starts objTimer from here.
                                        Me.ChkTimer.Checked = bolValue

                                    Case "STARTUP:"
                                        Me.ChkStartUp.Checked = bolValue

                                    Case "FONTSIZE:"
                                        Me.CmbFont.Text = strValue

                                    Case "DAYNUM:"
                                        Me.CmbDayNum.Text = strValue

                                    Case "EXCELTITLE:"
                                        Me.CmbExcelTitle.Text = strValue

                                    Case "HHSTART:"
                                        Me.TxtHHStart.Text = strValue

                                    Case "HHEND:"
                                        Me.TxtHHEnd.Text = strValue

                                    Case "CHKLOGYMDHH:"
                                        Me.ChkLogYMDHH.Checked = bolValue

                                    Case "TIMEPREV:"
                                        Me.lblTimePrev.Text = strValue
                                    Case "TRUNTIMENUM:"
                                        Me.lblTimeNum.Text = dblValue.ToString

                                End Select
                            End If
                        End If

                    Loop Until strLine Is Nothing
                    '--後処理
                    objFileStr.Close()
                Catch ex As Exception
                End Try


                '--未入力補正
                If pIn2Number(TxtThreadNum.Text) = 0 Then TxtThreadNum.Text = "100"
                ' A value that reads as 0 counts as unset and gets a default: 100 threads, a 60
                ' minute interval and an end hour of 6. HHSTART's default is also 0, so a start
                ' hour of 0 is kept.
                If pIn2Number(TxtIntervalNum.Text) = 0 Then TxtIntervalNum.Text = "60"
                If pIn2Number(TxtHHStart.Text) = 0 Then TxtHHStart.Text = "0"
                If pIn2Number(TxtHHEnd.Text) = 0 Then TxtHHEnd.Text = "6"

                '表示/非表示制御
                lblTime.Visible = ChkTimer.Checked

            End If
        Else

            '----------------------------------------------
            '--既存ファイルの削除
            '----------------------------------------------
            If System.IO.File.Exists(strPath) Then
                ' The file is replaced by delete and rewrite, and the write is skipped if the
                ' delete did not take effect.
                Try
                    System.IO.File.Delete(strPath)
                Catch ex As Exception
                End Try
                If System.IO.File.Exists(strPath) Then
                    Exit Sub
                End If
            End If

            '--設定情報の書き込み
            objFileStw = New StreamWriter(strPath, False, Encoding.GetEncoding("Shift-JIS"))
            Try
                ' The dashed lines contain no colon and the date line's key matches no case, so a
                ' load skips all three header lines.
                objFileStw.WriteLine("------------------------------------------------------")
                objFileStw.WriteLine("# File Make Date:" & Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                objFileStw.WriteLine("------------------------------------------------------")
                objFileStw.WriteLine("THREADNUM:" & Me.TxtThreadNum.Text)
                objFileStw.WriteLine("INTERVAL:" & Me.TxtIntervalNum.Text)
                ' Checkbox states are written as Boolean.ToString text, which the UCase test above
                ' reads back.
                objFileStw.WriteLine("TIMER:" & Me.ChkTimer.Checked.ToString)
                objFileStw.WriteLine("STARTUP:" & Me.ChkStartUp.Checked.ToString)
                objFileStw.WriteLine("FONTSIZE:" & Me.CmbFont.Text)
                objFileStw.WriteLine("DAYNUM:" & Me.CmbDayNum.Text)
                objFileStw.WriteLine("EXCELTITLE:" & Me.CmbExcelTitle.Text)
                objFileStw.WriteLine("HHSTART:" & Me.TxtHHStart.Text)
                objFileStw.WriteLine("HHEND:" & Me.TxtHHEnd.Text)
                objFileStw.WriteLine("CHKLOGYMDHH:" & Me.ChkLogYMDHH.Checked.ToString)
                objFileStw.WriteLine("TIMEPREV:" & lblTimePrev.Text)
                objFileStw.WriteLine("TRUNTIMENUM:" & lblTimeNum.Text)
                '--後処理
                objFileStw.Close()

            Catch ex As Exception
            End Try
        End If
    End Sub

    '----------------------------------------------------------------
    '   処理概要
    '           グリッドの初期化
    '----------------------------------------------------------------
    Private Sub GridIni(ByRef objGrid As DataGridView)
        ' Prepares objGrid for a fresh result: font size from CmbFont with 9 as the fallback for
        ' 0, read-only cells, fixed header height, no automatic sizing and no columns. Any
        ' exception is swallowed, so a bad font value leaves the grid as it was and the query
        ' still runs.
        Dim intFont As Integer = pIn2Number(CmbFont.Text)

        Try

            If intFont = 0 Then intFont = 9
            objGrid.ColumnHeadersDefaultCellStyle.Font = _
                New Font(objGrid.DefaultCellStyle.Font.FontFamily, _
                         intFont, _
                         FontStyle.Regular)
            objGrid.DefaultCellStyle.Font = _
                New Font(objGrid.DefaultCellStyle.Font.FontFamily, _
                         intFont, _
                         FontStyle.Regular)

            '--定形
            objGrid.AllowUserToAddRows = False      'ユーザへの行追加は禁止
            objGrid.AllowUserToResizeColumns = True
            ' Cells change only from code, so the bound query results cannot be edited in the
            ' grid.
            objGrid.EditMode = DataGridViewEditMode.EditProgrammatically

            '行の高さを設定する
            objGrid.RowTemplate.Height = 15
            objGrid.RowTemplate.MinimumHeight = 25

            objGrid.AllowUserToResizeRows = False
            objGrid.ColumnHeadersHeightSizeMode = _
                DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            objGrid.ColumnHeadersHeight = 25
            objGrid.ColumnHeadersDefaultCellStyle.Alignment = _
                DataGridViewContentAlignment.MiddleLeft

            '--グリッドサイズの自動調整ロック
            objGrid.DataSource = Nothing
            ' Automatic sizing is off so the per-column loop in each query decides the widths,
            ' including the 200 pixel cap.
            objGrid.AutoSizeColumnsMode = _
                DataGridViewAutoSizeColumnsMode.None
            objGrid.AutoSizeRowsMode = _
                DataGridViewAutoSizeRowsMode.None

            '--列クリア
            objGrid.Columns.Clear()

            '--Ctrl+C clip時のヘッダテキストをコピーしない
            objGrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            'NullValue = "" にするとClipboard触ったときに":null" となるので設定
            objGrid.DefaultCellStyle.NullValue = "(null)"
            ' Nulls from the crosstab, such as a prefix with no check in a given date column, show
            ' as (null) in the grid and in copied text.
            objGrid.DefaultCellStyle.DataSourceNullValue = "(null)"

            '--右寄せ
            Call pDataGridViewAutoFit(objGrid, False)

            ' Called again after pDataGridViewAutoFit so the grid is left with no rows.
            objGrid.Rows.Clear()

        Catch ex As Exception
        End Try


    End Sub


    '----------------------------------------------------------------
    '   処理概要
    '           pingの実行
    '----------------------------------------------------------------
    Private Sub StartPing()
        ' Expands every prefix into 256 host addresses, starts one ping thread per address with a
        ' cap on live threads, waits up to about a minute for them to finish, then imports the
        ' results, records how long the run took, widens the interval if the run outlasted it,
        ' writes a log line and schedules the next run.
        Dim dateSt As DateTime = Now()
        Dim IpAllWk As String() = Nothing
        Dim IpWk As String = ""
        Dim p As Integer = 0
        Dim q As Integer = 0
        Dim g As Integer = 0
        ' Highest address index: two prefixes give 2 × 256 - 1 = 511, so the array holds 512
        ' addresses.
        Dim gYMax As Integer = (lstIp.Items.Count * 256) - 1
        Dim gY As Integer = -1
        Dim strErr As String = ""
        Dim strLogMessage As String = ""
        Dim ipObj As clsPing = New clsPing
        Dim intStartCnt As Integer = 0
        ' The live-thread limit comes from TxtThreadNum, and the loop below compares it with
        ' ipObj.pIntTheradCount.
        Dim intMaxThread As Integer = pIn2Number(TxtThreadNum.Text)
        Dim intWaitCnt As Integer = 0
        ' Working folder under the temp path; it is created here, and MDBInSertLog reads and
        ' deletes whatever files it finds in it after the sweep.
        Dim strPath As String = pAdd_PathFileNet(pGetPath2Temp(), "ixroria")
        Dim intWaitTm As Integer = 0
        Dim intWaitTmS As Integer = 0
        ' 600 waits of 100 ms each give the thread wait its limit of about 60 seconds.
        Dim intWaitTmMax As Integer = 600
        Dim strLabel As String = "Therad終了待ち."


        '--tempフォルダ作成
        pCreateFolder(strPath)

        Try
            SyncLock ipObj
                '--全Ipアドレスの整形
                ReDim IpAllWk(gYMax)
                For p = 0 To lstIp.Items.Count - 1
                    For q = 0 To 255
                        gY += 1 '--0～(lstIp.Items.Count * 256) - 1
                        ' The last octet is padded to three digits, so hosts run from prefix.000
                        ' to prefix.255; the prefixes are already stored padded, in the same form.
                        IpAllWk(gY) = lstIp.Items(p) & "." & q.ToString("000")
                    Next
                Next


                objProgressBar.Visible = True
                objProgressBar.Value = 0
                ' The bar runs from 0 to the address count while Value only reaches the last
                ' index, so it stops one step short of full.
                objProgressBar.Maximum = gYMax + 1
                objProgressBar.Minimum = 0
                lblMessageStatus.Text = ""
                Application.DoEvents()


                '--全Ipアドレスの走査
                For p = 0 To gYMax
                    objProgressBar.Value = p
                    ' Stop is checked before each new thread, so threads already started keep
                    ' running and are still waited for below.
                    If mbolStop Then Exit For

                    'スレッド数が上限を超えていれば待機
                    While ipObj.pIntTheradCount > intMaxThread
                        intWaitCnt += 1
                        Threading.Thread.Sleep(20)
                        If intWaitCnt Mod 100 = 0 Then
                            '検索処理中...
                            lblMessageStatus.Text = IpAllWk(p) & " の処理をしています."
                            Application.DoEvents()
                        End If
                    End While

                    'スレッド実行
                    Dim myThread As Threading.Thread = New Threading.Thread(AddressOf ipObj.pPing)
                    ' All threads share the one ipObj. pIpAddress is overwritten on the next loop
                    ' pass, so each thread is handed its address at Start.
                    ipObj.pIpAddress = IpAllWk(p)

                    ' A foreground thread keeps the process alive until it ends, even if the form
                    ' closes first.
                    myThread.IsBackground = False  ' TRUE 支配下、False 自立 mainフォームが消えてもバックグラウンド実行するか
                    myThread.Start(ipObj.pIpAddress)

                    '--ステータスバー表示
                    lblMessageStatus.Text = IpAllWk(p) & " の処理をしています."
                    ' DoEvents lets the label, the progress bar and the Stop button respond
                    ' between thread starts.
                    Application.DoEvents()

                    '--次のIpアドレスの処理へ少し時間を開ける
                    Threading.Thread.Sleep(50)
                    ' intStartCnt counts threads started. A stopped pass logs only the addresses
                    ' actually started.
                    intStartCnt += 1
                Next

                '--スレッド終了待ち
                If intStartCnt > 0 Then
                    ' The wait for running threads is only entered when at least one thread was
                    ' started.
                    lblMessageStatus.Text = ""
                    objProgressBar.Value = 0
                    ' Waits in 100 ms steps until the shared thread count falls to 0, updating the
                    ' message every 10 steps, about once a second.
                    While ipObj.pIntTheradCount <> 0
                        Threading.Thread.Sleep(100)
                        intWaitTm += 1
                        If intWaitTm Mod 10 = 0 Then
                            ' Seconds left of the wait: after 100 steps, (600 - 100) / 10 = 50.
                            intWaitTmS = CInt((intWaitTmMax - intWaitTm) / 10)
                            lblMessage.Text = strLabel & " 実行中( " & ipObj.pIntTheradCount.ToString & " ) - あと " & intWaitTmS.ToString & " 秒待機"
                            Application.DoEvents()
                        End If

                        '--スレッド終了待ち最大１分
                        If intWaitTm > intWaitTmMax Then
                            ' After more than 600 steps the wait ends even if threads are still
                            ' running; the import below then goes ahead without them.
                            Exit While
                        End If
                    End While
                End If
            End SyncLock


        Catch ex As Exception
            strErr = "StartPing.で処理エラーがありました."
            strErr += vbCrLf & " " & ex.Message
            strErr += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strErr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
        ' The lines from here on run after the sweep whether it finished, was stopped or raised an
        ' error, so whatever files are in the working folder are always imported and the next run
        ' time is always set.
        lblMessageStatus.Text = ""
        objProgressBar.Value = 0

        '--データベースへのログ登録
        Call MDBInSertLog(strPath, dateSt)

        '--次回処理間隔算出
        '　実際の処理時間＜入力処理時間（分）であること
        lblTimeNum.Text = CStr(DateDiff(DateInterval.Minute, dateSt, Now))
        ' TIMEPREV records when this run finished. lblTimeNum holds the run length in minutes from
        ' DateDiff, which counts minute boundaries crossed, so 10:00:50 to 10:01:10 counts as 1.
        lblTimePrev.Text = Format(Now(), "yyyy/MM/dd HH:mm:ss")

        '--実行時間が設定インターバルを超えていれば次回は倍率
        If pIn2Number(lblTimeNum.Text) > pIn2Number(TxtIntervalNum.Text) Then
            ' If the run took longer than the interval, the interval becomes twice the run time: a
            ' 60 minute interval and a 75 minute run give 150. A run over 180 minutes instead has
            ' its shown length set to 180 and leaves the interval unchanged.
            If pIn2Number(lblTimeNum.Text) > 180 Then
                '--３時間以上なら変える必要なし
                lblTimeNum.Text = "180"
            Else
                '--時間倍率
                TxtIntervalNum.Text = CStr(CDbl(lblTimeNum.Text) * 2)
            End If

        End If

        '--ログ出力
        strLogMessage = Format(dateSt, "yyyy/MM/dd HH:mm:ss") + vbTab + intStartCnt.ToString
        ' The line uses the tab format that GetSaveLog reads back, with the count of addresses
        ' actually started.
        LstLog.Items.Add(strLogMessage)
        ' The new line is selected so the log list scrolls to the latest run.
        LstLog.SelectedIndex = LstLog.Items.Count - 1

        '--次回処理時間の設定
        Call CalcNextTime(dateSt)

    End Sub

    ''' <summary>
    ''' Appends every prefix from M_IPADDRESS3 whose invalid_flg is 0, ordered by IPADDRESS3, to
    ''' lstIp without clearing it first. Prefixes dropped by MDBWriteIpAddress carry 9 and are
    ''' therefore not loaded.
    ''' </summary>
    Private Function MDBGetIpAddress() As eRetCode
        Dim rc As eRetCode = eRetCode.failed
        '------------------------

        Dim strSQL As String = ""
        Dim sqlCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim rstRecordSet As OleDb.OleDbDataReader = Nothing

        Dim bolGetRow As Boolean = False
        Dim strMsg As String = ""

        Try

            '対象テーブルを指定する(検索キー１，２)
            sqlCmd.Connection = pDBConn

            '----------------------------------------------------------------
            '   有効なIPアドレスの取得
            '----------------------------------------------------------------

            ' SQL設定(Access用)
            strSQL = "Select "         ' SQL文字列
            '------------------------------------------------------
            '   使用するカラム
            '------------------------------------------------------
            strSQL += " m.* "

            '------------------------------------------------------
            '   テーブル指定
            '------------------------------------------------------
            strSQL += " From M_IPADDRESS3 as m"

            '------------------------------------------------------
            '   抽出条件
            '------------------------------------------------------
            strSQL += " Where m.invalid_flg = 0 "

            '------------------------------------------------------
            '   並び順
            '------------------------------------------------------
            strSQL += " Order by IPADDRESS3"

            ' SQL実行
            sqlCmd.CommandText = strSQL
            ' The reader runs on the shared open connection pDBConn and is closed before the
            ' command is disposed.
            rstRecordSet = sqlCmd.ExecuteReader

            ' リストへの表示
            If rstRecordSet.HasRows Then
                Do While rstRecordSet.Read
                    ' pIn2String with an empty default is used for each IPADDRESS3 value, so a
                    ' null prefix becomes an empty item.
                    lstIp.Items.Add(pIn2String(rstRecordSet("IPADDRESS3"), False, ""))
                Loop
            End If

            ' 後始末
            rstRecordSet.Close()

            ' ok is returned only when every row was read; errors are shown in a message box and
            ' failed is returned.
            rc = eRetCode.ok


        Catch ex As OleDb.OleDbException
            strMsg = "MDBGetIpAddress.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            strMsg = "MDBGetIpAddress.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            sqlCmd.Dispose()

        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Imports the sweep's result files from strPath and its subfolders into T_IPADDRESS, stamping
    ''' every row with the sweep start time datSt. Each file is a set of Key:value lines; a file
    ''' that names an address gives at most one row, and every file read is deleted afterwards,
    ''' whether or not it produced a row.
    ''' </summary>
    Private Function MDBInSertLog(strPath As String, datSt As DateTime) As eRetCode
        Dim rc As eRetCode = eRetCode.failed
        '------------------------

        Dim strSQL As String = ""
        Dim sqlCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand

        Dim bolUpDate As Boolean = False
        Dim strMsg As String = ""

        Dim strFiles As String()
        Dim intCnt As Integer = 0
        Dim objFileStr As StreamReader = Nothing
        Dim strLine As String = ""
        Dim intPos As Integer = 0
        Dim strKey As String = ""
        Dim dblValue As Double = 0
        Dim strValue As String = ""
        Dim bolValue As Boolean = False
        Dim strIpAddress As String = ""
        Dim strERR As String = ""
        Dim bolIpAddress As Boolean = False
        Dim strIpAddressWhere As String = ""
        Dim strIpWk As String()
        Dim strIpDomain As String = ""
        Dim bolOK As Boolean = False
        Dim strERR_MESSAGE As String = ""
        Dim bolInSert As Boolean

        Try
            Call pShowMessageLabel(Me, lblMessage, True, "処理ログを取込中です...")

            ' Subfolders are searched too. If an error stops the loop, the files not yet handled
            ' stay in place and are read by the next call under that call's start time.
            strFiles = System.IO.Directory.GetFiles(strPath, "*", System.IO.SearchOption.AllDirectories)
            ' With no files there is no database work at all, not even the hourly delete below.
            If strFiles.Length = 0 Then

            Else
                '--ファイルが1件でもあればテーブル書き
                sqlCmd.Connection = pDBConn

                '--ログを時単位にする場合、そのHHの調査データを削除してから登録
                If ChkLogYMDHH.Checked Then
                    ' In hourly mode the rows already stored for the start hour are removed first,
                    ' so a second run in the same hour replaces the first rather than adding to
                    ' it. A run starting at 14:05 deletes that day's rows whose serch_hh is 14.
                    strSQL = " Delete "
                    strSQL += " From T_IPADDRESS as t"
                    strSQL += " Where t.serch_ymd = " & Format(datSt, "yyyyMMdd")
                    strSQL += " And   t.serch_hh  = " & Format(datSt, "HH")
                    '--削除実行
                    sqlCmd.CommandText = strSQL
                    sqlCmd.ExecuteNonQuery()
                End If

                ' The bar is reused to count files; DoEvents every 10 files keeps the window
                ' responsive.
                objProgressBar.Maximum = strFiles.Length
                objProgressBar.Minimum = 0
                objProgressBar.Value = 0
                Application.DoEvents()

                '--ファイル数分繰り返し、登録、ファイル削除
                For intCnt = 0 To strFiles.Length - 1
                    '--ファイル内容読込
                    bolIpAddress = False
                    objProgressBar.Value = intCnt
                    If intCnt Mod 10 = 0 Then
                        Application.DoEvents()
                    End If

                    objFileStr = New StreamReader(strFiles(intCnt), System.Text.Encoding.GetEncoding("Shift-JIS"))
                    Do
                        strLine = objFileStr.ReadLine()
                        ' In VB a Nothing string compares equal to an empty string, so the final
                        ' ReadLine is treated like a blank line and the loop ends without parsing
                        ' it.
                        If strLine = "" Then

                        Else
                            ' Same key rule as the ini file: the key includes the first colon and
                            ' the value is the rest, compared with the pKEY_ constants.
                            intPos = InStr(strLine, ":")
                            If intPos > 0 Then
                                'Key:Value -> Key + :
                                strKey = Mid(strLine, 1, intPos)

                                'Key:Value -> Value 
                                strValue = Mid(strLine, intPos + 1)

                                '文字列->Boolean
                                If UCase(strValue) = "TRUE" Then
                                    bolValue = True
                                Else
                                    bolValue = False
                                End If

                                dblValue = pIn2Number(strValue)

                                '--キーワード毎処理
                                Select Case strKey
                                    Case pKEY_IPADDRESS
                                        strIpAddress = strValue
                                        bolIpAddress = True

                                    Case pKEY_STATUS
                                        ' The status value counts as OK only when it reads TRUE in
                                        ' any case.
                                        bolOK = bolValue

                                    Case pKEY_ERR_MESSAGE
                                        strERR_MESSAGE = strValue

                                    Case pKEY_DATE_START
                                        '--pingの実行期間開始は無視

                                    Case pKEY_DATE_END
                                        '--pingの実行期間終了は無視
                                End Select
                            End If
                        End If

                    Loop Until strLine Is Nothing

                    objFileStr.Close()

                    ' Files without an address key are skipped for the insert but still deleted
                    ' below.
                    If bolIpAddress Then

                        '--キーデータからレコード存在チェック
                        strSQL = " Select "
                        strSQL += " t.IPADDRESS "
                        strSQL += " From T_IPADDRESS as t"
                        strSQL += " Where t.IPADDRESS = ?"
                        ' The existence check uses the address and the exact start time. All rows
                        ' from one sweep share datSt, so a second file for the same address in the
                        ' same sweep is not inserted.
                        strSQL += " And   t.serch_date = #" & Format(datSt, "yyyy/MM/dd HH:mm:ss") & "#"

                        sqlCmd.CommandText = strSQL
                        sqlCmd.Parameters.Clear()
                        sqlCmd.Parameters.AddWithValue("?", strIpAddress & "")
                        Dim rstRecordSet As OleDb.OleDbDataReader = sqlCmd.ExecuteReader

                        '存在有無?
                        If rstRecordSet.HasRows = False Then
                            bolInSert = True
                        Else
                            bolInSert = False
                        End If
                        rstRecordSet.Close()

                        '--Insert処理
                        If bolInSert Then
                            ' IPADDRESS4 keeps the last octet text, for example 023 from an
                            ' address ending in .023; an address that does not have exactly four
                            ' parts gets 000.
                            strIpWk = Split(strIpAddress, ".")
                            If strIpWk.Length = 4 Then
                                strIpDomain = strIpWk(3)
                            Else
                                strIpDomain = "000"
                            End If

                            strSQL = " InSert Into T_IPADDRESS ( "
                            '--キーデータ
                            strSQL += " IPADDRESS"
                            strSQL += " ,serch_date"
                            strSQL += " ,serch_ymd"
                            strSQL += " ,serch_hh"
                            strSQL += " ,serch_ymdhh"
                            '--実行結果
                            strSQL += " ,status_flg"
                            strSQL += " ,message_err"
                            strSQL += " ,IPADDRESS4"
                            '--共通項目
                            strSQL += " ,mk_date"
                            strSQL += " ,up_date"
                            strSQL += " ,mk_computer"
                            strSQL += " ,up_computer"
                            strSQL += " ,mk_loginuser"
                            strSQL += " ,up_loginuser"

                            strSQL += " ) Values ("
                            strSQL += "  ?"
                            ' The search date fields all come from datSt: the full timestamp,
                            ' yyyyMMdd as a number, the hour as a number, and the yyyyMMdd-HH text
                            ' that the day and hour report pivots on.
                            strSQL += " ,'" & Format(datSt, "yyyy/MM/dd HH:mm:ss") & "'"
                            strSQL += " ," & Format(datSt, "yyyyMMdd")
                            strSQL += " ," & Format(datSt, "HH")
                            strSQL += " ,'" & Format(datSt, "yyyyMMdd").Trim & "-" & Format(datSt, "HH").Trim & "'"
                            ' status_flg is 0 for OK and 1 for NG, which is why the crosstab sums
                            ' count failures.
                            If bolOK Then
                                strSQL += " ,0"
                            Else
                                strSQL += " ,1"
                            End If
                            ' OleDb binds ? markers by position, so the seven values below must
                            ' stay in this order: address, error message, last octet, then
                            ' computer name twice and login user twice for the create and update
                            ' columns.
                            strSQL += " ,?"
                            strSQL += " ,?"
                            strSQL += " ,'" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "'"
                            strSQL += " ,'" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "'"
                            strSQL += " ,? "
                            strSQL += " ,? "
                            strSQL += " ,? "
                            strSQL += " ,? "

                            strSQL += " ) "

                            sqlCmd.CommandText = strSQL
                            sqlCmd.Parameters.Clear()
                            sqlCmd.Parameters.AddWithValue("?", strIpAddress & "")
                            sqlCmd.Parameters.AddWithValue("?", strERR_MESSAGE & "")
                            sqlCmd.Parameters.AddWithValue("?", strIpDomain & "")
                            sqlCmd.Parameters.AddWithValue("?", pCompuerName & "")
                            sqlCmd.Parameters.AddWithValue("?", pCompuerName & "")
                            sqlCmd.Parameters.AddWithValue("?", pCompuerLogInUserName & "")
                            sqlCmd.Parameters.AddWithValue("?", pCompuerLogInUserName & "")
                            sqlCmd.ExecuteNonQuery()
                        End If

                    End If
                    '--ファイル削除
                    Call pFileDelete(strFiles(intCnt), "")

                Next
            End If

        Catch ex As OleDb.OleDbException
            strMsg = "MDBInSertLog.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            strMsg = "MDBInSertLog.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            sqlCmd.Dispose()

        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Deletes one prefix row by exact text, or every row when bolAll is True, in which case strIp
    ''' is not used. Returns ok once the statement has run, failed after showing any error.
    ''' </summary>
    Private Function MDBDeleteIp(strIp As String, Optional bolAll As Boolean = False) As eRetCode
        Dim rc As eRetCode = eRetCode.failed
        '------------------------

        Dim strSQL As String = ""
        Dim sqlCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand

        Dim strMSgError As String = ""
        Dim strMsg As String = ""

        Try
            '----------------------------
            '--削除モードSQL
            '----------------------------
            sqlCmd.Connection = pDBConn

            ' SQL設定(Access用)
            strSQL = "Delete "     ' SQL文字列

            '------------------------------------------------------
            '   テーブル指定
            '------------------------------------------------------
            strSQL += " From M_IPADDRESS3 as m"

            '------------------------------------------------------
            '   削除条件
            '------------------------------------------------------
            If Not (bolAll) Then
                ' The parameter is added only with the Where clause, so the delete-all form runs
                ' with no parameters.
                strSQL += " Where m.IPADDRESS3 = ?"
                sqlCmd.Parameters.AddWithValue("?", strIp & "")
            End If

            sqlCmd.CommandText = strSQL
            sqlCmd.ExecuteNonQuery()

            rc = eRetCode.ok


        Catch ex As OleDb.OleDbException
            strMsg = "MDBDeleteIp.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            strMsg = "MDBDeleteIp.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            sqlCmd.Dispose()

        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Makes M_IPADDRESS3 match lstIp. Every row is first marked invalid_flg 9, then each listed
    ''' prefix is either inserted with 0 or set back to 0. Prefixes not in the list stay at 9 and
    ''' are ignored by MDBGetIpAddress, so they are hidden rather than deleted.
    ''' </summary>
    Private Function MDBWriteIpAddress() As eRetCode
        Dim rc As eRetCode = eRetCode.failed
        '------------------------

        Dim strSQL As String = ""
        Dim sqlCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand

        Dim bolUpDate As Boolean = False
        Dim bolInSert As Boolean = False
        Dim intCnt As Integer = 0

        Dim strMSgError As String = ""
        Dim strMsg As String = ""

        Dim strIpAddress As String
        '------------------------


        Try
            '----------------------------------------------
            '--更新モードSQL
            '----------------------------------------------
            sqlCmd.Connection = pDBConn

            ' SQL設定(Access用)
            strSQL = " UpDate M_IPADDRESS3  "     ' SQL文字列

            '------------------------------------------------------
            '   更新カラムと値
            '------------------------------------------------------
            strSQL += " Set invalid_flg = 9 "

            ' This blanket update has no Where clause and must run before the loop; running it
            ' after would hide every prefix.
            sqlCmd.CommandText = strSQL
            sqlCmd.ExecuteNonQuery()


            '----------------------------------------------
            '--登録モードSQL
            '----------------------------------------------
            For intCnt = 0 To lstIp.Items.Count - 1
                '----------------------------------------------
                '--存在チェック
                '----------------------------------------------
                strIpAddress = lstIp.Items(intCnt)

                ' SQL文のパラメータに適用したい値を設定
                strSQL = "Select "
                '------------------------------------------------------
                '   使用するカラム
                '------------------------------------------------------
                strSQL += " m.* "

                '------------------------------------------------------
                '   テーブル指定
                '------------------------------------------------------
                strSQL += " From M_IPADDRESS3 as m"

                '------------------------------------------------------
                '   抽出条件
                '------------------------------------------------------
                strSQL += " Where m.IPADDRESS3 = ?"
                ' Parameters are cleared before each lookup, because the same command object is
                ' reused for every statement in the loop.
                sqlCmd.CommandText = strSQL
                sqlCmd.Parameters.Clear()
                sqlCmd.Parameters.AddWithValue("?", strIpAddress & "")


                ' SQL実行
                Dim rstRecordSet As OleDb.OleDbDataReader = sqlCmd.ExecuteReader

                ' 存在有無?
                If rstRecordSet.HasRows = False Then
                    bolInSert = True
                Else
                    bolInSert = False
                End If
                rstRecordSet.Close()


                '----------------------------------------------
                '--Insert or Update
                '----------------------------------------------
                strSQL = ""
                ' Parameters from the lookup are cleared before the insert or update adds its own.
                sqlCmd.Parameters.Clear()
                If bolInSert Then
                    ' A new prefix gets created and updated timestamps from Now, the computer and
                    ' login names in pairs, and invalid_flg 0 so it is loaded next time.
                    strSQL = " InSert Into M_IPADDRESS3 ( "
                    strSQL += " IPADDRESS3"
                    strSQL += " ,mk_date"
                    strSQL += " ,up_date"
                    strSQL += " ,mk_computer"
                    strSQL += " ,up_computer"
                    strSQL += " ,mk_loginuser"
                    strSQL += " ,up_loginuser"
                    strSQL += " ,invalid_flg"

                    strSQL += " ) Values ("
                    strSQL += "  ?"
                    strSQL += " ,'" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "'"
                    strSQL += " ,'" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "'"
                    strSQL += " ,? "
                    strSQL += " ,? "
                    strSQL += " ,? "
                    strSQL += " ,? "
                    strSQL += " , 0 "
                    strSQL += " ) "
                    sqlCmd.Parameters.AddWithValue("?", strIpAddress & "")
                    sqlCmd.Parameters.AddWithValue("?", pCompuerName & "")
                    sqlCmd.Parameters.AddWithValue("?", pCompuerName & "")
                    sqlCmd.Parameters.AddWithValue("?", pCompuerLogInUserName & "")
                    sqlCmd.Parameters.AddWithValue("?", pCompuerLogInUserName & "")
                Else
                    '----------------------------------------------
                    '--更新モードSQL
                    '----------------------------------------------

                    ' SQL設定(Access用)
                    strSQL = " UpDate M_IPADDRESS3  "     ' SQL文字列

                    '------------------------------------------------------
                    '   更新カラムと値　＆　条件
                    '------------------------------------------------------
                    strSQL += " Set invalid_flg = 0 "
                    ' An existing prefix only has its flag cleared; its audit columns are left as
                    ' they were.
                    strSQL += " Where IPADDRESS3 = ? "
                    sqlCmd.Parameters.AddWithValue("?", strIpAddress & "")

                End If

                sqlCmd.CommandText = strSQL
                sqlCmd.ExecuteNonQuery()
            Next

            ' ok only after every list item has been written; an error shows a message box and
            ' returns failed.
            rc = eRetCode.ok

        Catch ex As OleDb.OleDbException
            strMsg = "MDBWriteIpAddress.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            strMsg = "MDBWriteIpAddress.で処理エラーがありました."
            strMsg += vbCrLf & " " & ex.Message
            strMsg += vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            sqlCmd.Dispose()

        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Turns the three octet boxes into a zero-padded prefix, so an input of 7 becomes 007, checks
    ''' it by appending .001 and passing the result to pIsIpAddress, and saves the list to the
    ''' database only when the prefix was actually added.
    ''' </summary>
    Private Sub SetIpAddress3()
        Dim strWork As String = ""
        Dim strIp As String = ""
        Dim strTest As String = ""
        Dim strMessage As String = ""
        ' The item count before adding; a changed count below is the sign that pAddListBoxItem
        ' added the prefix.
        Dim intCnt As Integer = lstIp.Items.Count

        '-----------------------------------
        '   IP確認
        '-----------------------------------
        strTest = pIn2Number(TxtIP1.Text).ToString("000") & "." & _
                  pIn2Number(TxtIP2.Text).ToString("000") & "." & _
                  pIn2Number(TxtIP3.Text).ToString("000") & ".001"
        strIp = pIn2Number(TxtIP1.Text).ToString("000") & "." & _
                pIn2Number(TxtIP2.Text).ToString("000") & "." & _
                pIn2Number(TxtIP3.Text).ToString("000")
        ' pIsIpAddress checks the full test address, since the prefix alone has only three octets.
        pRetVal = pIsIpAddress(strTest)

        '有効なIPではない
        If pRetVal = eRetCode.failed Then
            strMessage = "IpAddressが無効です."
            MessageBox.Show(Me, strMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        '-----------------------------------
        '   リストボックス重複確認して追加
        '-----------------------------------

        pAddListBoxItem(strIp, lstIp, True, False, True, False, False, False, True)

        ' When the count did not change, nothing is written to the database.
        If lstIp.Items.Count <> intCnt Then
            '--処理中メッセージ
            Call pShowMessageLabel(Me, lblMessage, True, "保存中...")

            '--ボタン制御 
            Call pEnabledCommandBoutton(Me, False, False, True)

            '
            '保存処理
            '
            Call MDBWriteIpAddress()

            '--ボタン制御 
            Call pEnabledCommandBoutton(Me, True, False, True)

            '--処理中メッセージ
            Call pShowMessageLabel(Me, lblMessage, False, "保存中...")
        End If

    End Sub


    '----------------------------------------------------------------
    '   処理概要
    '           Excel出力
    '----------------------------------------------------------------

    Private Function PutExcel(ByRef rFile As String) As eRetCode
        ' Writes every grid row to a new workbook on the desktop, with the header row styled,
        ' filtered, boxed and frozen, and returns the path through rFile. A file already at that
        ' path is deleted first; if that fails the export stops with a message and failed is
        ' returned.
        Dim rc As eRetCode = eRetCode.failed
        Dim pathExcelOut As String = ""
        Dim strTitle As String = ""
        Dim pathExcelBase As String = pGetPath2DeskTop()
        Dim openExcelBase As String = CmbExcelTitle.Text
        Dim newExcelBase As String = openExcelBase & ".xlsx"

        Dim br As Boolean = False
        Dim strMessage As String = ""
        Dim strErr As String = ""
        Dim bolExcel As Boolean = False
        Dim objExcel As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim objExcelSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing

        Dim ppIp As Integer = 0 'IP

        Dim excelSheetRowSt As Integer = 2           ' 開始行
        Dim ppFields As Integer = 0                  ' カラム内ループ
        Dim intFields As Integer = 0
        Dim intColCnt As Integer = objGrid.ColumnCount
        ' Column name of the last grid column, used to build the A1-style ranges for the header
        ' and the border.
        Dim strColName As String = pGetExcelColNo2ColName(intColCnt)
        Dim arrWkRow(objGrid.ColumnCount) As Object

        ' The name joins ping_, the report title and the start and end labels set by the last
        ' Find, so repeating an export of the same report and range replaces the earlier file.
        newExcelBase = "ping_" & CmbExcelTitle.Text & "(" & lblDateSt.Text & "-" & lblDateEnd.Text & ").xlsx"

        rFile = pAdd_PathFileNet(pathExcelBase, newExcelBase)
        ' The old file is deleted only when pChk_File does not report failure.
        pRetVal = pChk_File(rFile)

        If Not (pRetVal = eRetCode.failed) Then

            '--ファイルの消去
            pRetVal = pFileDelete(rFile, "")
            If pRetVal = eRetCode.failed Then
                '--処理対象EXCELファイルが使用中
                strErr = "出力先ファイルが使用中です."
                MessageBox.Show(Me, strErr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                br = True
            End If
        End If

        If br Then
            '--エラ処理なのでスルー
        Else


            '----------------------------------------------------------------
            '   EXCELファイルの操作
            '----------------------------------------------------------------
            Try
                'EXCEL起動
                objExcel = New Microsoft.Office.Interop.Excel.Application

                ' Set right after Excel starts, so the cleanup below quits Excel even if a later
                ' step throws.
                bolExcel = True


                ' Excel runs hidden with alerts off, so SaveAs and Close raise no prompts.
                objExcel.DisplayAlerts = False
                objExcel.ScreenUpdating = False
                objExcel.Visible = False

                '--１ブック追加
                objExcel.Workbooks.Add()

                '--計算式は再計算なし
                objExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual

                '--対象シートの選択
                objExcelSheet = DirectCast(objExcel.ActiveSheet, Global.Microsoft.Office.Interop.Excel.Worksheet)

                ' The workbook has a single sheet, renamed to this fixed name.
                objExcelSheet.Name = "一覧"

                '--書込み配列
                ReDim arrWkRow(objGrid.ColumnCount)


                '--ProgessBar
                objProgressBar.Visible = True
                objProgressBar.Minimum = 0
                objProgressBar.Maximum = objGrid.RowCount
                objProgressBar.Value = 0

                ' Stop is checked per row. A stopped export keeps the rows written so far, and the
                ' workbook is still formatted and saved, with ok returned.
                For ppIp = 0 To objGrid.RowCount - 1
                    If mbolStop Then Exit For

                    ' DoEvents every 10 rows keeps the Stop button and the progress bar
                    ' responsive.
                    If ppIp Mod 10 = 0 Then
                        Application.DoEvents()
                    End If
                    objProgressBar.Value = ppIp

                    For ppFields = 1 To intColCnt
                        ' Header texts go to Excel row 1 during the first data row only.
                        If ppIp = 0 Then
                            objExcelSheet.Cells(ppIp + 1, ppFields).value = pIn2String(objGrid.Columns(ppFields - 1).HeaderText, False, "")
                        End If

                        ' Grid columns are 0-based while Excel columns are 1-based, hence ppFields
                        ' - 1.
                        arrWkRow(ppFields - 1) = objGrid.Item(ppFields - 1, ppIp).Value

                    Next
                    ' The whole row is written as one array into a single range. Grid row ppIp
                    ' lands on Excel row ppIp + 2, so grid row 0 goes to row 2 under the header.
                    objExcelSheet.Range( _
                        objExcelSheet.Cells(ppIp + excelSheetRowSt, 1), _
                        objExcelSheet.Cells(ppIp + excelSheetRowSt, arrWkRow.Length)).Value = arrWkRow

                Next

                '-- autofit
                For ppFields = 0 To intColCnt - 1
                    ' Selecting the column makes objExcel.Selection refer to it, so the width
                    ' check reads the width just fitted; widths over 60 are reset to 30.
                    objExcelSheet.Columns(ppFields + 1).select()
                    objExcelSheet.Columns(ppFields + 1).EntireColumn.AutoFit()
                    If objExcel.Selection.ColumnWidth > 60.0 Then objExcel.Selection.ColumnWidth = 30
                Next

                ' Every cell is set to 10 point before the header styling is applied.
                objExcel.Cells.Select()
                objExcel.Selection.Font.Size = 10


                '--枠とか項目名背景とか
                objExcelSheet.Range("A1:" & strColName & "1").Select()
                Call pDrawBackTitleColorLiteGreen(objExcel)
                Call pSelectionCenter(objExcel)

                '--フィルターボックス
                ' AutoFilter
                Call pSelectionAutoFilter(objExcel)

                ' 外枠
                objExcelSheet.Range("A1:" & strColName & objGrid.RowCount + 1).Select()
                ' The border covers rows 1 to RowCount + 1, which is the header plus every grid
                ' row.
                Call pDrawBoxLine(objExcel)

                '--固定列行
                Call pFreezePanes(objExcel, objExcelSheet, "B2")

                '--カーソル位置消去
                objExcelSheet.Range("A2").Select()

                '--計算式は再計算あり
                objExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic

                ' SaveAs writes to rFile, whose .xlsx extension fixes the file type, and the
                ' workbook is closed afterwards.
                objExcel.ActiveWorkbook.SaveAs(rFile)

                objExcel.ActiveWorkbook.Close()


                rc = eRetCode.ok

            Catch ex As Exception
                strErr = "PutExcel.で処理エラーがありました."
                strErr += vbCrLf & " " & ex.Message
                strErr += vbCrLf & "のエラーがありました."
                MessageBox.Show(Me, strErr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End Try

            ' Excel is shut down whether or not the export succeeded, as long as it was started. A
            ' workbook left open by an error is closed unsaved first, so Quit asks nothing.
            If bolExcel Then
                If objExcel.ActiveWorkbook IsNot Nothing Then objExcel.ActiveWorkbook.Close(False)
                objExcel.DisplayAlerts = True
                objExcel.ScreenUpdating = True
                objExcel.Visible = False
                objExcel.Quit()
                objExcel = Nothing
            End If
        End If


        '--ProgessBar
        objProgressBar.Visible = False

        ' The progress bar is hidden on every path, including the early exit when the old file
        ' could not be deleted.
        Return rc
    End Function


End Class
