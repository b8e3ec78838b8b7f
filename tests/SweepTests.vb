Imports System.IO

''' <summary>
''' The run's network namespace answers 127.0.0.0-127 and not 127.0.0.128-255 (tests/run.sh).
''' </summary>
Public Class SweepTests
    Implements IDisposable

    Private ReadOnly frm As frmPingMain

    Public Sub New()
        ResetAll()
        frm = OpenForm()
        AddRange(frm, "127", "0", "0")
        ' Twenty threads for the 256 addresses of 127.000.000.
        frm.TxtThreadNum.Text = "20"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseForm(frm)
    End Sub

    <Fact>
    Public Sub StartPingsEveryAddressAndStoresOkAndNgWithLogAndNextTime()
        frm.ChkLogYMDHH.Checked = False
        Dim datBefore As DateTime = Now

        ' The click returns only after the sweep, so the asserts can read its results straight
        ' away.
        NoMessage(Sub() frm.CmdStart.PerformClick())

        Dim tb As DataTable = Query("Select IPADDRESS, IPADDRESS4, status_flg, message_err, serch_ymd, serch_ymdhh From T_IPADDRESS Order By IPADDRESS")
        Assert.Equal(256, tb.Rows.Count)
        ' Sorting the padded text puts address n at index n. Index 10 is .010 and answered; index
        ' 200 is NG and has a message.
        Assert.Equal("127.000.000.010", tb.Rows(10)("IPADDRESS"))
        Assert.Equal("010", tb.Rows(10)("IPADDRESS4"))
        Assert.Equal(0, CInt(tb.Rows(10)("status_flg")))
        Assert.Equal(1, CInt(tb.Rows(200)("status_flg")))
        Assert.NotEqual("", tb.Rows(200)("message_err").ToString())
        ' Exactly the 128 answering addresses, .000 to .127.
        Assert.Equal(128, tb.Select("status_flg = 0").Length)
        Assert.Equal(CInt(Format(datBefore, "yyyyMMdd")), CInt(tb.Rows(0)("serch_ymd")))
        Assert.Equal(Format(datBefore, "yyyyMMdd-HH"), tb.Rows(0)("serch_ymdhh"))
        ' The per-address files that pings write to the result folder are gone after the sweep.
        Assert.Empty(Directory.GetFiles(ResultFolder))

        Dim strLog As String() = frm.LstLog.Items(frm.LstLog.Items.Count - 1).ToString().Split(vbTab)
        Assert.Equal("256", strLog(1))
        ' The next run is the log time plus the 60-minute interval a reset leaves. The log's
        ' second field is the address count.
        Assert.Equal(CDate(strLog(0)).AddMinutes(60), CDate(frm.lblTimeNext.Text))
        Assert.Equal("0", frm.lblTimeNum.Text)
        Assert.NotEqual("", frm.lblTimePrev.Text)
        Assert.False(frm.CmdStop.Visible)
        Assert.True(frm.PanBody.Enabled)

        ' Hourly mode: a second pass in the same hour replaces the first one's rows.
        frm.ChkLogYMDHH.Checked = True
        NoMessage(Sub() frm.CmdStart.PerformClick())
        ' The hour of the second pass is taken from its log line.
        Dim strHour As String = Format(CDate(frm.LstLog.Items(frm.LstLog.Items.Count - 1).ToString().Split(vbTab)(0)), "yyyyMMdd-HH")
        Assert.Equal(256, Query("Select * From T_IPADDRESS Where serch_ymdhh = '" & strHour & "'").Rows.Count)
        ' If the hour turned between the passes, the first pass's 256 rows stay under their own
        ' hour, giving 512.
        Assert.Equal(If(strHour = Format(datBefore, "yyyyMMdd-HH"), 256, 512), Query("Select * From T_IPADDRESS").Rows.Count)
    End Sub

    <Fact>
    Public Sub EachPingThreadPingsTheAddressItWasStartedWith()
        ' As StartPing does: one clsPing for all threads, its address set anew before each Start.
        Dim ipObj As New clsPing
        Dim objThreads As New List(Of Threading.Thread)
        Directory.CreateDirectory(ResultFolder)
        For Each strIp As String In {"127.000.000.001", "127.000.000.002"}
            Dim myThread As New Threading.Thread(AddressOf ipObj.pPing)
            ipObj.pIpAddress = strIp
            ' The thread takes the address as its start argument, so setting 003 afterwards must
            ' not reach it. Only 001 and 002 files may appear.
            myThread.Start(ipObj.pIpAddress)
            objThreads.Add(myThread)
        Next
        ipObj.pIpAddress = "127.000.000.003"
        objThreads.ForEach(Sub(t) t.Join())

        Assert.Equal({"127.000.000.001", "127.000.000.002"},
                     Directory.GetFiles(ResultFolder).Select(Function(f) Path.GetFileName(f).Split("_"c)(0)).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub StopStartsNoMorePingsAndStoresThoseStarted()
        ' This WinForms timer can tick during the sweep only while the start click processes
        ' messages. After 1.5 s it clicks Stop.
        Dim objTimer As New Timer With {.Interval = 1500}
        AddHandler objTimer.Tick, Sub()
                                      objTimer.Stop()
                                      frm.CmdStop.PerformClick()
                                  End Sub
        objTimer.Start()

        NoMessage(Sub() frm.CmdStart.PerformClick())
        objTimer.Dispose()

        ' The log's count field holds the pings started, and each of them must have a stored row.
        Dim intStarted As Integer = CInt(frm.LstLog.Items(frm.LstLog.Items.Count - 1).ToString().Split(vbTab)(1))
        Assert.InRange(intStarted, 1, 100)
        Assert.Equal(intStarted, Query("Select * From T_IPADDRESS").Rows.Count)
        Assert.False(frm.CmdStop.Visible)
        Assert.True(frm.CmdStart.Enabled)
    End Sub

    <Fact>
    Public Sub TimerLocksSettingsAndSweepsByItselfAtNextRunTime()
        frm.TxtIntervalNum.Text = "1"
        ' Hours 0 to 23 allow a run at any hour.
        frm.TxtHHStart.Text = "0"
        frm.TxtHHEnd.Text = "23"

        frm.ChkTimer.Checked = True

        Assert.False(frm.PanBody.Enabled)
        Assert.False(frm.CmdStart.Enabled)
        Dim datNext As DateTime = CDate(frm.lblTimeNext.Text)
        ' A one-minute interval puts the next run about 60 s ahead; the window allows for timing.
        Assert.InRange(datNext, Now.AddSeconds(58), Now.AddSeconds(61))
        Dim datEnd As DateTime = Now.AddSeconds(120)
        ' Waits up to 120 s for the timed sweep's log line, then a little longer for its rows.
        Do While frm.LstLog.Items.Count = 0 AndAlso Now < datEnd
            Pump(200)
        Loop
        Pump(500)

        Assert.Equal(256, Query("Select * From T_IPADDRESS").Rows.Count)
        Assert.True(CDate(frm.LstLog.Items(0).ToString().Split(vbTab)(0)) >= datNext)
        ' After the timed sweep the settings stay locked and the next run time moves later.
        Assert.False(frm.PanBody.Enabled)
        Assert.False(frm.CmdStart.Enabled)
        Assert.True(CDate(frm.lblTimeNext.Text) > datNext)
        frm.ChkTimer.Checked = False
    End Sub

End Class
