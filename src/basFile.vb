Option Explicit On
Module basFile
    'ファイル・フォルダ・起動登録の共通処理

    ''' <summary>
    ''' The key of the programs started at logon for this user.
    ''' </summary>
    Private Const mREG_STARTUP As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    '--このプログラムの設定フォルダ(ini, logping.txt, データベース)
    Public Function pGetPath2GalratecAppSettingExeRoute() As String
        Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Galratec", pGetApp2RouteExecuteName())
    End Function

    '--プログラムのファイル名(拡張子なし)
    Public Function pGetApp2RouteExecuteName() As String
        Return System.IO.Path.GetFileNameWithoutExtension(pGetApp2ExecutePath())
    End Function

    Private Function pGetApp2ExecutePath() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().Location
    End Function

    '--フォルダが無ければ作成
    Public Sub pCreateFolder(ByVal strPath As String)
        If Not System.IO.Directory.Exists(strPath) Then
            System.IO.Directory.CreateDirectory(strPath)
        End If
    End Sub

    '--フォルダ + ファイル名
    Public Function pAdd_PathFileNet(ByVal strFolder As String, ByVal strFile As String) As String
        Return System.IO.Path.Combine(strFolder, strFile)
    End Function

    Public Function pAdd_PathFile(ByVal strFolder As String, ByVal strFile As String) As String
        Return pAdd_PathFileNet(strFolder, strFile)
    End Function

    '--Tempフォルダ
    Public Function pGetPath2Temp() As String
        Return System.IO.Path.GetTempPath()
    End Function

    ''' <summary>
    ''' The user's desktop. Under Mono it is $HOME/Desktop, which may not exist yet, so it is made.
    ''' </summary>
    Public Function pGetPath2DeskTop() As String
        Dim strPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        Call pCreateFolder(strPath)
        Return strPath
    End Function

    '--ファイルの存在確認
    Public Function pChk_File(ByVal strPath As String) As eRetCode
        If System.IO.File.Exists(strPath) Then Return eRetCode.ok
        Return eRetCode.failed
    End Function

    ''' <summary>
    ''' ok when the file is gone afterwards. A file that another holds open is in use, as on
    ''' Windows, and gives failed.
    ''' </summary>
    Public Function pFileDelete(ByVal strPath As String, ByVal strMessage As String) As eRetCode
        Try
            If System.IO.File.Exists(strPath) Then
                Using objStream As New System.IO.FileStream(strPath, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
                End Using
                System.IO.File.Delete(strPath)
            End If
        Catch ex As Exception
        End Try

        If System.IO.File.Exists(strPath) Then Return eRetCode.failed
        Return eRetCode.ok
    End Function

    '--スタートアップ登録(ログオン時に起動)
    Public Sub pCreateStatUp(ByVal strArguments As String)
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(mREG_STARTUP)
            objKey.SetValue(pGetApp2RouteExecuteName(), """" & pGetApp2ExecutePath() & """ " & strArguments)
        End Using
    End Sub

    '--スタートアップ解除
    Public Sub pDelStartUp()
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(mREG_STARTUP)
            objKey.DeleteValue(pGetApp2RouteExecuteName(), False)
        End Using
    End Sub

    '--エクスプローラーでファイルを選択表示
    Public Sub pOpenExploer(ByVal strFile As String)
        System.Diagnostics.Process.Start("explorer.exe", "/select,""" & strFile & """")
    End Sub

End Module
