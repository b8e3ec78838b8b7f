Imports System.IO
Imports ixroRia.basPing

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives frmPingMain as a user does. Every run has a HOME of its own, so the settings folder,
''' the database and the desktop below it belong to the tests.
''' </summary>
Friend Module TestSupport

    Friend ReadOnly Property SettingsFolder As String
        Get
            Return basFile.pGetPath2GalratecAppSettingExeRoute()
        End Get
    End Property

    Friend ReadOnly Property ResultFolder As String
        Get
            Return Path.Combine(Path.GetTempPath(), "ixroria")
        End Get
    End Property

    Friend ReadOnly Property Desktop As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        End Get
    End Property

    ''' <summary>
    ''' A first start: no settings, database, result files, desktop files or logon entry.
    ''' </summary>
    Friend Sub ResetAll()
        If pDBConn IsNot Nothing Then pDBConn.Close()
        pDBConn = Nothing
        For Each strFolder As String In {SettingsFolder, ResultFolder, Desktop}
            If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
        Next
        basFile.pDelStartUp()
    End Sub

    Friend Function OpenForm() As frmPingMain
        Dim frm As New frmPingMain
        frm.Show()
        Pump(300)
        Return frm
    End Function

    Friend Sub CloseForm(frm As frmPingMain)
        frm.Close()
        frm.Dispose()
        Pump(100)
    End Sub

    Friend Sub Pump(intMilliseconds As Integer)
        Dim datEnd As DateTime = Now.AddMilliseconds(intMilliseconds)
        Do While Now < datEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Friend Sub AddRange(frm As frmPingMain, a As String, b As String, c As String)
        frm.TxtIP1.Text = a
        frm.TxtIP2.Text = b
        frm.TxtIP3.Text = c
        frm.CmdAdd.PerformClick()
    End Sub

    ''' <summary>
    ''' Runs the action and answers the message box that it shows with the button of that text,
    ''' as a user would. Returns the message's text, or Nothing where none was shown.
    ''' </summary>
    Friend Function Answer(strButton As String, objAction As Action) As String
        Dim strText As String = Nothing
        Dim objTimer As New Timer With {.Interval = 100}
        AddHandler objTimer.Tick,
            Sub()
                For Each frmBox As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If frmBox.GetType().Name = "MessageBoxForm" Then
                        strText = frmBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frmBox)
                        frmBox.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = strButton).PerformClick()
                    End If
                Next
            End Sub
        objTimer.Start()
        Try
            objAction()
        Finally
            objTimer.Dispose()
        End Try
        Return strText
    End Function

    ''' <summary>
    ''' Runs the action, which must show no message box: one that it shows is answered OK and fails.
    ''' </summary>
    Friend Sub NoMessage(objAction As Action)
        Assert.Null(Answer("OK", objAction))
    End Sub

    Friend Function Query(strSQL As String) As DataTable
        Dim tb As New DataTable
        Dim da As New OleDb.OleDbDataAdapter(strSQL, pDBConn)
        da.Fill(tb)
        Return tb
    End Function

    Friend Sub Execute(strSQL As String, ParamArray values As Object())
        Using sqlCmd As New OleDb.OleDbCommand
            sqlCmd.Connection = pDBConn
            sqlCmd.CommandText = strSQL
            For Each objValue As Object In values
                sqlCmd.Parameters.AddWithValue("?", objValue)
            Next
            sqlCmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
