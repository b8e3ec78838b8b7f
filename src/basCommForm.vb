Option Explicit On
Module basCommForm
    'フォーム共通の処理

    ''' <summary>
    ''' Shows the label in front with the text and lets it paint, or hides it.
    ''' </summary>
    Public Sub pShowMessageLabel(ByVal objForm As Form, ByVal objLabel As Label, ByVal bolShow As Boolean, ByVal strMessage As String)
        objLabel.Text = strMessage
        objLabel.Visible = bolShow
        If bolShow Then objLabel.BringToFront()
        objForm.Refresh()
    End Sub

    ''' <summary>
    ''' Sets Enabled of the buttons of the form. bolTextBox takes its text boxes too; bolChild
    ''' goes into panels and other containers.
    ''' </summary>
    Public Sub pEnabledCommandBoutton(ByVal objParent As Control, ByVal bolEnabled As Boolean, ByVal bolTextBox As Boolean, ByVal bolChild As Boolean)
        For Each objCtl As Control In objParent.Controls
            If TypeOf objCtl Is Button OrElse (bolTextBox AndAlso TypeOf objCtl Is TextBox) Then
                objCtl.Enabled = bolEnabled
            End If
            If bolChild AndAlso objCtl.HasChildren Then
                pEnabledCommandBoutton(objCtl, bolEnabled, bolTextBox, bolChild)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps the form's layout in the settings folder on close and restores it on load, each
    ''' part where its flag is set. Only the window state is kept by this program.
    ''' </summary>
    Public Sub pGetSaveFormSetting(ByVal bolGetSave As eGetSave, ByVal objForm As Form _
                                 , ByVal bolLocation As Boolean, ByVal bolSize As Boolean _
                                 , ByVal bolWindowState As Boolean, ByVal bolFont As Boolean _
                                 , ByVal bolColor As Boolean, ByVal bolTopMost As Boolean)
        Dim strRoute As String = pGetPath2GalratecAppSettingExeRoute()
        Dim strPath As String = pAdd_PathFile(strRoute, pGetApp2RouteExecuteName() & "_" & objForm.Name & "_form.ini")
        Dim strLine As String

        If Not bolWindowState Then Exit Sub

        Try
            If bolGetSave = eGetSave.eGet Then
                If System.IO.File.Exists(strPath) Then
                    For Each strLine In System.IO.File.ReadAllLines(strPath)
                        If strLine.StartsWith("WINDOWSTATE:") Then
                            objForm.WindowState = [Enum].Parse(GetType(FormWindowState), Mid(strLine, 13))
                        End If
                    Next
                End If
            Else
                Call pCreateFolder(strRoute)
                ' A minimized window is kept as Normal, so the next start shows the window.
                If objForm.WindowState = FormWindowState.Minimized Then
                    strLine = FormWindowState.Normal.ToString()
                Else
                    strLine = objForm.WindowState.ToString()
                End If
                System.IO.File.WriteAllText(strPath, "WINDOWSTATE:" & strLine & vbCrLf)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Column sizing of the grid: bolFill spreads the columns over the grid's width, otherwise
    ''' each column keeps the width it is given.
    ''' </summary>
    Public Sub pDataGridViewAutoFit(ByVal objGrid As DataGridView, ByVal bolFill As Boolean)
        If bolFill Then
            objGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Else
            objGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        End If
    End Sub

    ''' <summary>
    ''' Adds the text to the list. bolUnique skips a text the list already holds, bolIgnoreCase
    ''' compares without case, bolTrim trims it first, bolSorted leaves the list sorted.
    ''' </summary>
    Public Sub pAddListBoxItem(ByVal strItem As String, ByVal objList As ListBox _
                             , ByVal bolUnique As Boolean, ByVal bolIgnoreCase As Boolean _
                             , ByVal bolTrim As Boolean, ByVal bolSelect As Boolean _
                             , ByVal bolTop As Boolean, ByVal bolClear As Boolean _
                             , ByVal bolSorted As Boolean)
        If bolTrim Then strItem = strItem.Trim()

        If bolUnique Then
            For Each objItem As Object In objList.Items
                If String.Compare(pIn2String(objItem), strItem, bolIgnoreCase) = 0 Then Exit Sub
            Next
        End If

        objList.Items.Add(strItem)
        If bolSorted Then objList.Sorted = True
    End Sub

End Module
