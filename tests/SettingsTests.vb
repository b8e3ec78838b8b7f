Imports System.IO
Imports Microsoft.Win32

Public Class SettingsTests

    Public Sub New()
        ResetAll()
    End Sub

    ''' <summary>
    ''' Returns the program's value under the current user's Run key, or Nothing when the key is
    ''' absent.
    ''' </summary>
    Private Function StartUpEntry() As Object
        Using objKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
            Return If(objKey Is Nothing, Nothing, objKey.GetValue("ixroRia"))
        End Using
    End Function

    <Fact>
    Public Sub StartUpRegistersOnCheckAndRemovesAfterYesAndStartsMinimizedWithTimer()
        Dim frm As frmPingMain = OpenForm()
        frm.ChkStartUp.Checked = True
        Assert.Contains("ixroRia.exe", StartUpEntry().ToString())

        ' Unchecking asks first; with No the entry stays registered.
        Answer("No", Sub() frm.ChkStartUp.Checked = False)
        Assert.NotNull(StartUpEntry())
        frm.ChkStartUp.Checked = True
        ' With Yes the entry is removed.
        Assert.Equal("スタートアップから解除します.", Answer("Yes", Sub() frm.ChkStartUp.Checked = False))
        Assert.Null(StartUpEntry())

        frm.ChkStartUp.Checked = True
        frm.ChkTimer.Checked = True
        ' Closing keeps startup and timer mode on, so the next open starts minimized with the
        ' settings panel locked.
        CloseForm(frm)
        frm = OpenForm()
        Pump(1000)
        Try
            Assert.Equal(FormWindowState.Minimized, frm.WindowState)
            Assert.False(frm.PanBody.Enabled)
        Finally
            ' Timer mode is turned off in Finally, so it is not left on when an assert fails.
            frm.ChkTimer.Checked = False
            CloseForm(frm)
        End Try
    End Sub

    <Fact>
    Public Sub CloseKeepsBoxesChecksCombosWindowAndLogForNextStart()
        Dim frm As frmPingMain = OpenForm()
        frm.TxtThreadNum.Text = ""
        frm.TxtIntervalNum.Text = "15"
        frm.TxtHHStart.Text = "2"
        frm.TxtHHEnd.Text = "5"
        frm.CmbFont.Text = "12"
        frm.CmbDayNum.Text = "14"
        frm.CmbExcelTitle.Text = "明細(指定日範囲)"
        frm.ChkLogYMDHH.Checked = False
        ' A line stamped now stays inside the week that is reloaded at start.
        frm.LstLog.Items.Add(Format(Now, "yyyy/MM/dd HH:mm:ss") & vbTab & "256")
        frm.Bounds = New Drawing.Rectangle(40, 30, 900, 600)
        ' Lets the move and resize be processed before the form closes and keeps them.
        Pump(300)
        CloseForm(frm)

        frm = OpenForm()
        Try
            ' An empty thread count comes back as 100.
            Assert.Equal("100", frm.TxtThreadNum.Text)
            Assert.Equal("15", frm.TxtIntervalNum.Text)
            Assert.Equal("2", frm.TxtHHStart.Text)
            Assert.Equal("5", frm.TxtHHEnd.Text)
            Assert.Equal("12", frm.CmbFont.Text)
            Assert.Equal("14", frm.CmbDayNum.Text)
            Assert.Equal("明細(指定日範囲)", frm.CmbExcelTitle.Text)
            Assert.False(frm.ChkLogYMDHH.Checked)
            Assert.Equal(New Drawing.Rectangle(40, 30, 900, 600), frm.Bounds)
            Assert.Equal(FormWindowState.Normal, frm.WindowState)
            Assert.Equal(1, frm.LstLog.Items.Count)
        Finally
            CloseForm(frm)
        End Try
    End Sub

    <Fact>
    Public Sub EnterMovesFocusTextBoxSelectsOnFocusAndResizeLaysOut()
        Dim frm As frmPingMain = OpenForm()
        Try
            frm.TxtIP2.Text = "12"
            frm.TxtIP1.Focus()
            Pump(100)
            ' Enter moves focus to the next box, and entering TxtIP2 selects both of its
            ' characters; Shift+Enter moves focus back.
            SendKeys.SendWait("{ENTER}")
            Pump(100)
            Assert.Equal(frm.TxtIP2.Name, frm.ActiveControl.Name)
            Assert.Equal(2, frm.TxtIP2.SelectionLength)
            SendKeys.SendWait("+{ENTER}")
            Pump(100)
            Assert.Equal(frm.TxtIP1.Name, frm.ActiveControl.Name)

            ' With a width of 1000 and a margin m taken from PanBody.Left, Close ends m from the
            ' right edge and Stop sits flush to its left. The grid ends 2m from the edge, the
            ' Excel panel shares its width and the log shares its right edge. For m = 10 and a
            ' Close 75 wide, Close.Left is 915.
            frm.ClientSize = New Drawing.Size(1000, 600)
            Pump(100)
            Dim intMargin As Integer = frm.PanBody.Left
            Assert.Equal(1000 - frm.CmdClose.Width - intMargin, frm.CmdClose.Left)
            Assert.Equal(frm.CmdClose.Left - frm.CmdStop.Width, frm.CmdStop.Left)
            Assert.Equal(1000 - frm.objGrid.Left - intMargin * 2, frm.objGrid.Width)
            Assert.Equal(frm.objGrid.Width, frm.PanExcel.Width)
            Assert.Equal(frm.objGrid.Left + frm.objGrid.Width, frm.LstLog.Left + frm.LstLog.Width)
        Finally
            CloseForm(frm)
        End Try
    End Sub

End Class
