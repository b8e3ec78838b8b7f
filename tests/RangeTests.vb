''' <summary>
''' Checks adding and deleting third-octet ranges through the form, comparing the list box with the
''' rows of M_IPADDRESS3 that have invalid_flg 0. The constructor resets the settings, database and
''' desktop and then opens a form, and Dispose closes it, so each test starts as a first start.
''' StoredRanges reads the valid rows in address order, so they can be compared directly with the
''' list.
''' </summary>
Public Class RangeTests
    Implements IDisposable

    Private ReadOnly frm As frmPingMain

    Public Sub New()
        ResetAll()
        frm = OpenForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseForm(frm)
    End Sub

    Private Function StoredRanges() As String()
        Return Query("Select IPADDRESS3 From M_IPADDRESS3 Where invalid_flg = 0 Order By IPADDRESS3").
            Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub AddStoresZeroPaddedRangeOnceAndRefusesPartOver255()
        AddRange(frm, "127", "0", "0")
        ' Parts 0 and 000 both pad to 000, so the second add is a duplicate and leaves one entry.
        AddRange(frm, "127", "000", "0")
        Assert.Equal({"127.000.000"}, frm.lstIp.Items.Cast(Of String)())
        Assert.Equal({"127.000.000"}, StoredRanges())
        Dim row As DataRow = Query("Select * From M_IPADDRESS3").Rows(0)
        Assert.Equal(Environment.MachineName, row("mk_computer"))
        Assert.Equal(Environment.UserName, row("mk_loginuser"))

        ' A part of 256 is outside 0 to 255. The message is answered OK and nothing is stored.
        Dim strMessage As String = Answer("OK", Sub() AddRange(frm, "127", "256", "1"))
        Assert.Equal("IpAddressが無効です.", strMessage)
        Assert.Equal({"127.000.000"}, StoredRanges())
    End Sub

    <Fact>
    Public Sub DeleteSelectedRemovesItFromListAndTable()
        AddRange(frm, "127", "0", "0")
        AddRange(frm, "127", "0", "1")
        frm.lstIp.SelectedItem = "127.000.001"

        frm.objMenuDel1.PerformClick()

        Assert.Equal({"127.000.000"}, frm.lstIp.Items.Cast(Of String)())
        Assert.Equal(1, Query("Select * From M_IPADDRESS3").Rows.Count)
        Assert.Equal({"127.000.000"}, StoredRanges())
    End Sub

    <Fact>
    Public Sub DeleteAllEmptiesListAndTableOnlyAfterYes()
        AddRange(frm, "127", "0", "0")
        AddRange(frm, "127", "0", "1")

        ' Answering No to the confirmation keeps both entries; only Yes clears them.
        Assert.Equal("Ipリストを全て削除します.", Answer("No", Sub() frm.objMenuDelAll.PerformClick()))
        Assert.Equal(2, frm.lstIp.Items.Count)
        Assert.Equal(2, StoredRanges().Length)

        Answer("Yes", Sub() frm.objMenuDelAll.PerformClick())
        Assert.Empty(frm.lstIp.Items)
        Assert.Equal(0, Query("Select * From M_IPADDRESS3").Rows.Count)
    End Sub

End Class
