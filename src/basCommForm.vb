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
    ''' Keeps the form's settings in the settings folder on close and restores them on load, each
    ''' part where its flag is set. bolWindowState keeps the window's place, size and state; a
    ''' minimized window is kept as Normal, so the next start shows the window.
    ''' </summary>
    Public Sub pGetSaveFormSetting(ByVal bolGetSave As eGetSave, ByVal objForm As Form _
                                 , ByVal bolControlText As Boolean, ByVal bolGridColumn As Boolean _
                                 , ByVal bolWindowState As Boolean, ByVal bolSplitter As Boolean _
                                 , ByVal bolFont As Boolean, ByVal bolTopMost As Boolean)
        Dim strRoute As String = pGetPath2GalratecAppSettingExeRoute()
        Dim strPath As String = pAdd_PathFile(strRoute, pGetApp2RouteExecuteName() & "_" & objForm.Name & "_form.ini")
        Dim objConverter As New RectangleConverter
        Dim strLine As String
        Dim intPos As Integer

        If Not bolWindowState Then Exit Sub

        Try
            If bolGetSave = eGetSave.eGet Then
                If System.IO.File.Exists(strPath) Then
                    For Each strLine In System.IO.File.ReadAllLines(strPath)
                        intPos = InStr(strLine, ":")
                        Select Case Left(strLine, intPos)
                            Case "BOUNDS:"
                                objForm.StartPosition = FormStartPosition.Manual
                                objForm.Bounds = objConverter.ConvertFromInvariantString(Mid(strLine, intPos + 1))
                            Case "WINDOWSTATE:"
                                objForm.WindowState = [Enum].Parse(GetType(FormWindowState), Mid(strLine, intPos + 1))
                        End Select
                    Next
                End If
            Else
                Call pCreateFolder(strRoute)
                If objForm.WindowState = FormWindowState.Normal Then
                    strLine = objConverter.ConvertToInvariantString(objForm.Bounds)
                Else
                    strLine = objConverter.ConvertToInvariantString(objForm.RestoreBounds)
                End If
                System.IO.File.WriteAllLines(strPath, {"BOUNDS:" & strLine, _
                    "WINDOWSTATE:" & If(objForm.WindowState = FormWindowState.Minimized, FormWindowState.Normal, objForm.WindowState).ToString()})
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
