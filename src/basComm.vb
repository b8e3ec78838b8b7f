Option Explicit On
Module basComm
    '共通の定義と変換

#Region "Enum Type"
    '--取得・保存の指示
    Public Enum eGetSave
        eGet
        eSave
    End Enum

    '--処理結果
    Public Enum eRetCode
        ok
        failed
    End Enum
#End Region

#Region "Const"
    '--グリッドの数値・日付書式
    Public Const pDATAGRIDVIEW_FORMAT_NUMBER As String = "#,##0"
    Public Const pDATAGRIDVIEW_DATE As String = "yyyy/MM/dd HH:mm:ss"
#End Region

#Region "Variable"
    Public pRetVal As eRetCode = eRetCode.ok
    ''' <summary>
    ''' Set by the form at Load and written to the mk_/up_ columns of every insert.
    ''' </summary>
    Public pCompuerName As String = ""
    Public pCompuerLogInUserName As String = ""
#End Region

#Region "Function"

    '--アセンブリのバージョン
    Public Function pGetAppVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    '--ログインユーザー名
    Public Function pGetUserName() As String
        Return Environment.UserName
    End Function

    '--PC名
    Public Function pGetComputerName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' The number in a value or text. Nothing, empty or text that is not a number gives 0.
    ''' </summary>
    Public Function pIn2Number(ByVal objIn As Object) As Double
        If IsNumeric(objIn) Then Return CDbl(objIn)
        Return 0
    End Function

    ''' <summary>
    ''' The text of a value. Nothing or DBNull gives strDefault.
    ''' </summary>
    Public Function pIn2String(ByVal objIn As Object, Optional ByVal bolTrim As Boolean = False, Optional ByVal strDefault As String = "") As String
        If objIn Is Nothing OrElse IsDBNull(objIn) Then Return strDefault
        If bolTrim Then Return objIn.ToString().Trim()
        Return objIn.ToString()
    End Function

    ''' <summary>
    ''' ok for four dot-separated parts, each a number 0 to 255. Zero-padded parts such as 007
    ''' pass.
    ''' </summary>
    Public Function pIsIpAddress(ByVal strIp As String) As eRetCode
        Dim strPart As String() = pIn2String(strIp).Split("."c)

        If strPart.Length <> 4 Then Return eRetCode.failed
        For Each strWork As String In strPart
            If Not System.Text.RegularExpressions.Regex.IsMatch(strWork, "^[0-9]{1,3}$") Then Return eRetCode.failed
            If CInt(strWork) > 255 Then Return eRetCode.failed
        Next
        Return eRetCode.ok
    End Function

#End Region

End Module
