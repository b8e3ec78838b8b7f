Option Explicit On
Module basPing
    'pingの実行とデータベース接続

#Region "Const"
    ''' <summary>
    ''' The Key:Value keys of a result file, colon included. MDBInSertLog compares the text up to
    ''' and with the first colon.
    ''' </summary>
    Public Const pKEY_IPADDRESS As String = "IPADDRESS:"
    Public Const pKEY_STATUS As String = "STATUS:"
    Public Const pKEY_ERR_MESSAGE As String = "ERR_MESSAGE:"
    Public Const pKEY_DATE_START As String = "DATE_START:"
    Public Const pKEY_DATE_END As String = "DATE_END:"
#End Region

#Region "Variable"
    Public pDBConn As OleDb.OleDbConnection
#End Region

#Region "Function"

    ''' <summary>
    ''' Opens the program's Access database in the settings folder. On failure rMsgErr holds the
    ''' error.
    ''' </summary>
    Public Function pMDBConnect(ByRef rMsgErr As String) As eRetCode
        Dim strRoute As String = pGetPath2GalratecAppSettingExeRoute()
        Dim strPath As String = pAdd_PathFile(strRoute, pGetApp2RouteExecuteName() & ".mdb")

        Try
            Call pCreateFolder(strRoute)
            pDBConn = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strPath & ";")
            pDBConn.Open()
            Return eRetCode.ok

        Catch ex As Exception
            rMsgErr = ex.Message
            Return eRetCode.failed
        End Try
    End Function

#End Region

End Module

''' <summary>
''' One object is shared by all threads of a sweep. Each thread pings the address that it is
''' started with (pIpAddress at Start), and leaves one result file in the temp folder.
''' </summary>
Public Class clsPing
    Public pIpAddress As String = ""
    ''' <summary>
    ''' The pings running now, counted with Interlocked: StartPing holds SyncLock on this object
    ''' for the whole sweep.
    ''' </summary>
    Public pIntTheradCount As Integer = 0

    Private Const mPING_TIMEOUT As Integer = 1000   ' ms

    Public Sub pPing(ByVal objIpAddress As Object)
        Dim strIp As String = CStr(objIpAddress)
        Dim datSt As DateTime = Now()
        Dim bolOK As Boolean = False
        Dim strErr As String = ""
        Dim strPath As String = pAdd_PathFileNet(pGetPath2Temp(), "ixroria")

        System.Threading.Interlocked.Increment(pIntTheradCount)
        Try
            Try
                ' Each part is read as a decimal number: 127.000.000.010 is 127.0.0.10.
                Dim strAddress As String = String.Join(".", Array.ConvertAll(strIp.Split("."c), Function(s) CInt(s).ToString()))
                Using objPing As New System.Net.NetworkInformation.Ping
                    Dim objReply As System.Net.NetworkInformation.PingReply = objPing.Send(strAddress, mPING_TIMEOUT)
                    bolOK = (objReply.Status = System.Net.NetworkInformation.IPStatus.Success)
                    strErr = objReply.Status.ToString()
                End Using
            Catch ex As Exception
                bolOK = False
                strErr = ex.Message
                If ex.InnerException IsNot Nothing Then strErr = ex.InnerException.Message
            End Try

            '--結果ファイル
            System.IO.File.WriteAllText(pAdd_PathFileNet(strPath, strIp & "_" & Format(datSt, "yyyyMMddHHmmssfff") & ".txt"), _
                pKEY_IPADDRESS & strIp & vbCrLf & _
                pKEY_STATUS & bolOK.ToString() & vbCrLf & _
                pKEY_ERR_MESSAGE & strErr & vbCrLf & _
                pKEY_DATE_START & Format(datSt, "yyyy/MM/dd HH:mm:ss") & vbCrLf & _
                pKEY_DATE_END & Format(Now(), "yyyy/MM/dd HH:mm:ss") & vbCrLf, _
                System.Text.Encoding.GetEncoding("Shift-JIS"))
        Finally
            System.Threading.Interlocked.Decrement(pIntTheradCount)
        End Try
    End Sub
End Class
