Imports System.IO
Imports System.Text

Public Class StartTests

    Public Sub New()
        ResetAll()
    End Sub

    <Fact>
    Public Sub StartOpensTitledWindowAndLoadsActiveRangesAndLastWeeksLog()
        ' The first start makes the database: then an active and a removed range, and two log lines.
        CloseForm(OpenForm())
        Directory.CreateDirectory(SettingsFolder)
        ' The log is written in Shift-JIS. The line ten days old is beyond the week and must not
        ' load.
        File.WriteAllLines(Path.Combine(SettingsFolder, "logping.txt"),
                           {Format(Now.AddDays(-2), "yyyy/MM/dd HH:mm:ss") & vbTab & "256",
                            Format(Now.AddDays(-10), "yyyy/MM/dd HH:mm:ss") & vbTab & "256"},
                           Encoding.GetEncoding("Shift-JIS"))
        ' pMDBConnect opens pDBConn again after the form has closed, so Execute can insert the
        ' ranges.
        basPing.pMDBConnect("")
        Execute("Insert Into M_IPADDRESS3 (IPADDRESS3, invalid_flg) Values (?, 0)", "127.000.001")
        ' invalid_flg 9 marks a removed range, so only 127.000.001 is listed.
        Execute("Insert Into M_IPADDRESS3 (IPADDRESS3, invalid_flg) Values (?, 9)", "127.000.002")

        Dim frm As frmPingMain = OpenForm()
        Try
            ' The title carries the assembly version.
            Assert.Equal("ixroRia ver." & GetType(frmPingMain).Assembly.GetName().Version.ToString(), frm.Text)
            Assert.NotNull(frm.Icon)
            For Each objButton As Button In {frm.CmdStart, frm.CmdStop, frm.CmdClose, frm.CmdExcel, frm.CmdFind}
                Assert.NotNull(objButton.Image)
            Next
            Assert.Equal({"127.000.001"}, frm.lstIp.Items.Cast(Of String)())
            Assert.Equal(1, frm.LstLog.Items.Count)
            Assert.StartsWith(Format(Now.AddDays(-2), "yyyy/MM/dd"), frm.LstLog.Items(0).ToString())
            Assert.False(frm.lblMessage.Visible)
            ' Laid out for the window as it opens: Close at the right edge.
            Assert.Equal(frm.ClientSize.Width - frm.CmdClose.Width - frm.PanBody.Left, frm.CmdClose.Left)
            Assert.True(frm.CmdStart.Enabled AndAlso frm.CmdAdd.Enabled AndAlso frm.CmdFind.Enabled)
        Finally
            CloseForm(frm)
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseThatCannotOpenLeavesOnlyCloseEnabledAndKeepsTheLog()
        ' A folder in the database file's place makes opening the database fail.
        Directory.CreateDirectory(Path.Combine(SettingsFolder, "ixroRia.mdb"))
        Dim strLog As String = Path.Combine(SettingsFolder, "logping.txt")
        File.WriteAllText(strLog, Format(Now, "yyyy/MM/dd HH:mm:ss") & vbTab & "256" & vbCrLf)

        Dim frm As frmPingMain = OpenForm()
        Try
            Assert.Equal("利用できません.", frm.lblMessage.Text)
            Assert.True(frm.lblMessage.Visible)
            Assert.True(frm.CmdClose.Enabled)
            ' Each of these buttons is disabled; the name identifies any that fails.
            For Each objButton As Button In {frm.CmdStart, frm.CmdAdd, frm.CmdFind, frm.CmdExcel, frm.CmdLog, frm.CmdToday}
                Assert.False(objButton.Enabled, objButton.Name)
            Next
            Assert.Empty(frm.lstIp.Items)
        Finally
            CloseForm(frm)
        End Try
        ' After close the log file still ends with the line written before the start.
        Assert.EndsWith(vbTab & "256" & vbCrLf, File.ReadAllText(strLog))
    End Sub

End Class
