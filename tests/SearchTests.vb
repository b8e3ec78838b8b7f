Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' One sweep of 127.000.000 today (127.0.0.128-255 NG), and one NG row for 127.000.000.001 three
''' days ago and ten days ago, inside and outside the 07-day range.
''' </summary>
Public Class SweptDatabase
    ''' <summary>
    ''' Read once, so the stored rows and the tests' date columns refer to the same day even if the
    ''' run crosses midnight.
    ''' </summary>
    Public ReadOnly datToday As Date = Today

    Public Sub New()
        ResetAll()
        Dim frm As frmPingMain = OpenForm()
        AddRange(frm, "127", "0", "0")
        frm.TxtThreadNum.Text = "50"
        ' The sweep stores one row per address of 127.000.000, with NG for .128 to .255.
        NoMessage(Sub() frm.CmdStart.PerformClick())
        For Each intDays As Integer In {3, 10}
            ' 10:00 three and ten days before today. Only the three-day row falls inside a
            ' seven-day range ending today.
            Dim datOld As Date = datToday.AddDays(-intDays).AddHours(10)
            ' status_flg 1 marks NG. serch_ymd is the yyyyMMdd integer and serch_ymdhh the
            ' yyyyMMdd-HH text, matching the hour of 10.
            Execute("Insert Into T_IPADDRESS (IPADDRESS, IPADDRESS4, serch_date, serch_ymd, serch_hh, serch_ymdhh, status_flg, message_err) Values (?, ?, ?, ?, ?, ?, 1, ?)",
                    "127.000.000.001", "001", Format(datOld, "yyyy/MM/dd HH:mm:ss"), CInt(Format(datOld, "yyyyMMdd")), 10, Format(datOld, "yyyyMMdd-HH"), "TimedOut")
        Next
        CloseForm(frm)
    End Sub
End Class

''' <summary>
''' IClassFixture builds SweptDatabase once for the class, so the sweep runs once and each test
''' opens its own form over the same database.
''' </summary>
Public Class SearchTests
    Implements IClassFixture(Of SweptDatabase), IDisposable

    Private ReadOnly frm As frmPingMain
    Private ReadOnly datToday As Date

    Public Sub New(db As SweptDatabase)
        datToday = db.datToday
        ' Clearing the desktop before each test lets the export tests count exactly the files they
        ' write.
        For Each strFile As String In If(Directory.Exists(Desktop), Directory.GetFiles(Desktop), {})
            File.Delete(strFile)
        Next
        frm = OpenForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseForm(frm)
    End Sub

    Private Function Search(strTitle As String) As DataTable
        frm.CmbExcelTitle.Text = strTitle
        ' The fixture's day is used rather than Today, so the column names match what the fixture
        ' stored.
        frm.objDate.Value = datToday
        NoMessage(Sub() frm.CmdFind.PerformClick())
        Return DirectCast(frm.objGrid.DataSource, DataTable)
    End Function

    Private Function Columns() As String()
        Return frm.objGrid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray()
    End Function

    <Fact>
    Public Sub DailySummaryCountsNgPerDateOfTheDayRange()
        Dim tb As DataTable = Search("日別集計表(指定日範囲)")

        ' Date columns appear only for days with rows: three days ago and today. The ten-day row
        ' is outside the range.
        Assert.Equal({"IPADDRESS", "IPADDRESS4", "TOTAL", Format(datToday.AddDays(-3), "yyyyMMdd"), Format(datToday, "yyyyMMdd")}, Columns())
        Assert.Equal(256, frm.objGrid.Rows.Count)
        Assert.Equal(1L, CLng(tb.Rows(1)("TOTAL")))
        Assert.Equal(1L, CLng(tb.Rows(1)(Format(datToday.AddDays(-3), "yyyyMMdd"))))
        Assert.Equal(0L, CLng(tb.Rows(1)(Format(datToday, "yyyyMMdd"))))
        ' .200 is in the unanswered half, so it is NG once, today.
        Assert.Equal(1L, CLng(tb.Rows(200)("TOTAL")))
        ' The range runs seven days back from the chosen date.
        Assert.Equal(Format(datToday.AddDays(-7), "yyyyMMdd"), frm.lblDateSt.Text)
        Assert.Equal(Format(datToday, "yyyyMMdd"), frm.lblDateEnd.Text)
    End Sub

    <Fact>
    Public Sub DayHourCountsNgPerHourOfTheChosenDate()
        Dim tb As DataTable = Search("日別時間別(指定日)")

        Dim strHours As String() = Columns().Skip(3).ToArray()
        Assert.Equal({"IPADDRESS", "IPADDRESS4", "TOTAL"}, Columns().Take(3))
        Assert.NotEmpty(strHours)
        Assert.All(strHours, Sub(h) Assert.StartsWith(Format(datToday, "yyyyMMdd") & "-", h))
        Assert.Equal(256, frm.objGrid.Rows.Count)
        ' Only the chosen date's hours count, so the older NG of .001 gives 0 here.
        Assert.Equal(0L, CLng(tb.Rows(1)("TOTAL")))
        Assert.Equal(1L, CLng(tb.Rows(200)("TOTAL")))
        Assert.Equal(frm.lblDateSt.Text, frm.lblDateEnd.Text)
    End Sub

    <Fact>
    Public Sub DetailListsEveryPingOfTheRangeWithOkNgAndMessage()
        Dim tb As DataTable = Search("明細(指定日範囲)")

        ' 256 rows from today's sweep plus the three-day NG row; the ten-day row is left out.
        Assert.Equal(257, frm.objGrid.Rows.Count)
        ' The asserts expect the older NG row of .001 at index 1, ahead of its OK of today at
        ' index 2.
        Assert.Equal("127.000.000.001", tb.Rows(1)("IPADDRESS"))
        Assert.Equal("NG", tb.Rows(1)("状態"))
        Assert.Equal("TimedOut", tb.Rows(1)("エラーメッセージ"))
        Assert.Equal("OK", tb.Rows(2)("状態"))
        Assert.Equal("NG", tb.Select("IPADDRESS = '127.000.000.200'")(0)("状態"))
    End Sub

    <Fact>
    Public Sub TodaySetsTheDatePickerToToday()
        frm.objDate.Value = datToday.AddDays(-20)
        frm.CmdToday.PerformClick()
        Assert.Equal(Today, frm.objDate.Value.Date)
    End Sub

    <Fact>
    Public Sub LogButtonShowsAndHidesTheSweepLog()
        ' The log starts hidden and holds one line, from the fixture's sweep.
        Assert.False(frm.LstLog.Visible)
        frm.CmdLog.PerformClick()
        Assert.True(frm.LstLog.Visible)
        Assert.Equal(1, frm.LstLog.Items.Count)
        frm.CmdLog.PerformClick()
        Assert.False(frm.LstLog.Visible)
    End Sub

    <Fact>
    Public Sub ExcelWritesTheGridToTheDesktopAndShowsItInExplorer()
        Search("日別集計表(指定日範囲)")
        ' The name is ping_, then the title, then the start and end dates of the range.
        Dim strFile As String = Path.Combine(Desktop, "ping_日別集計表(指定日範囲)(" & Format(datToday.AddDays(-7), "yyyyMMdd") & "-" & Format(datToday, "yyyyMMdd") & ").xlsx")
        ' Explorer is asked to show the file: this one writes down what it was asked.
        Dim strBin As String = Path.Combine(Path.GetTempPath(), "explorer-bin")
        Directory.CreateDirectory(strBin)
        ' The script is put first on PATH, so a launch of explorer.exe by name runs it. The
        ' Finally restores PATH even when the export fails.
        File.WriteAllText(Path.Combine(strBin, "explorer.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & strBin & "/asked""" & vbLf)
        Process.Start("chmod", "+x " & strBin & "/explorer.exe").WaitForExit()
        Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", strBin & ":" & strPath)
        Try
            Assert.Equal("Excel出力をしますか?", Answer("Yes", Sub() frm.CmdExcel.PerformClick()))
            ' Gives the launch time to write its arguments before they are read.
            Pump(1000)
        Finally
            Environment.SetEnvironmentVariable("PATH", strPath)
        End Try

        Assert.Equal("/select," & strFile, File.ReadAllText(Path.Combine(strBin, "asked")).Trim())
        Using wb As New XLWorkbook(strFile)
            Dim ws As IXLWorksheet = wb.Worksheet("一覧")
            Assert.Equal("IPADDRESS", ws.Cell(1, 1).GetString())
            ' Column 5 is today: IPADDRESS, IPADDRESS4, TOTAL, three days ago, today.
            Assert.Equal(Format(datToday, "yyyyMMdd"), ws.Cell(1, 5).GetString())
            Assert.Equal("127.000.000.000", ws.Cell(2, 1).GetString())
            ' The header takes row 1, so the 256 addresses fill rows 2 to 257.
            Assert.Equal("127.000.000.255", ws.Cell(257, 1).GetString())
            Assert.Equal(XLFillPatternValues.Solid, ws.Cell(1, 1).Style.Fill.PatternType)
            Assert.Equal(XLBorderStyleValues.Thin, ws.Cell(257, 5).Style.Border.BottomBorder)
            Assert.True(ws.AutoFilter.Enabled)
            ' A split at row 1 and column 1 freezes the header row and the first column.
            Assert.Equal(1, ws.SheetView.SplitRow)
            Assert.Equal(1, ws.SheetView.SplitColumn)
        End Using
    End Sub

    <Fact>
    Public Sub ExcelReportsAnOpenFileAndExportsNothingFromAnEmptyGrid()
        ' Before a search the grid is empty, so no message is shown and no file is written.
        Assert.Null(Answer("No", Sub() frm.CmdExcel.PerformClick()))
        Assert.Empty(If(Directory.Exists(Desktop), Directory.GetFiles(Desktop), {}))

        Search("日別時間別(指定日)")
        Answer("No", Sub() frm.CmdExcel.PerformClick())
        ' Even after No, exactly one workbook must be on the desktop, as Single requires.
        Dim strFile As String = Directory.GetFiles(Desktop).Single()
        Assert.Equal("ping_日別時間別(指定日)(" & Format(datToday, "yyyyMMdd") & "-" & Format(datToday, "yyyyMMdd") & ").xlsx", Path.GetFileName(strFile))
        ' Holding the file open with only read sharing makes the next export unable to write,
        ' which is reported with a message answered OK.
        Using objOpen As New FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Equal("出力先ファイルが使用中です.", Answer("OK", Sub() frm.CmdExcel.PerformClick()))
        End Using
    End Sub

End Class
