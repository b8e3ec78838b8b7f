' Wraps Excel COM automation for the rest of the program: opening a workbook or a delimited text
' file in a new Excel instance, reading and writing built-in document properties, turning column
' numbers into letters, and formatting whatever range is currently selected. The open functions
' hand the new Application back through a ByRef argument. The formatting procedures then act on
' objExl.Selection, so a caller selects a range first and then calls one of them. Header and
' footer placeholders shown to users in a ComboBox are turned into Excel header codes by a second
' function, and both rely on the same private constants. Most routines catch exceptions and then
' report failure through eRetCode, show a message, or ignore the error.
Option Explicit On
Module basExcel
    'excel関数

#Region "Enum Type"

    '--------------------------------------------------------------
    'Enum Type
    '--------------------------------------------------------------
    '--Parameter Member
#End Region

#Region "Type"
    '--------------------------------------------------------------
    'Type
    '--------------------------------------------------------------
    '--Parameter Member
    Public Structure pinfExlBuiltinDocumentProperties
        ''' <summary>
        ''' When True, pSetBuiltinDocumentProperties writes every string field, so empty strings
        ''' clear those properties; when False it writes only the non-empty ones.
        ''' </summary>
        Public bolSetSpace As Boolean
        Public strTitle As String
        Public strSubject As String
        Public strCategory As String
        Public strComments As String
        Public strAuthor As String
        Public strAuthorLast As String
        Public strCompany As String
        Public strKeyWord As String
    End Structure
#End Region

#Region "Const"
    '--------------------------------------------------------------
    'Const
    '--------------------------------------------------------------
    '--Public Const
    Private Const mMSG_SPACE As String = ""
    ''' <summary>
    ''' Returned by pColNo2ColName for column numbers outside 1 to 256.
    ''' </summary>
    Private Const mMSG_UNKNOWN As String = "UnKnown"

    ''' <summary>
    ''' These placeholder strings are both the ComboBox items and the search keys in
    ''' pGetHeaderFotterExcelTitle2Code, so editing one text changes both what users see and what
    ''' gets converted.
    ''' </summary>
    Private Const mMSG_ページ番号 As String = "[ページ番号]"
    Private Const mMSG_総ページ数 As String = "[総ページ数]"
    Private Const mMSG_ページ番号総ページ数 As String = "[ページ番号] / [総ページ数]"
    Private Const mMSG_日付 As String = "[日付]"
    Private Const mMSG_時刻 As String = "[時刻]"
    Private Const mMSG_日付時刻 As String = "[日付] + [時刻]"
    Private Const mMSG_パスファイル名 As String = "[パス] + [ファイル名]"
    Private Const mMSG_ファイル名 As String = "[ファイル名]"
    Private Const mMSG_シート名 As String = "[シート名]"

    '--Private Const

    Public xlNone As Integer = -4142
    Public xlAutomatic As Integer = -4105

    Public xlThemeColorDark1 As Integer = 1
    Public xlThemeColorLight2 As Integer = 4
    Public xlThemeColorAccent2 As Integer = 6
    Public xlDiagonalDown As Integer = 5
    Public xlDiagonalUp As Integer = 6
    Public xlEdgeLeft As Integer = 7
    Public xlEdgeTop As Integer = 8
    Public xlEdgeBottom As Integer = 9
    Public xlEdgeRight As Integer = 10
    Public xlInsideVertical As Integer = 11
    Public xlInsideHorizontal As Integer = 12

    Public xlSolid As Integer = 1
    Public xlThin As Integer = 2
    Public xlContinuous As Integer = 1

    Public xlGeneral As Integer = 1

    Public xlCenter As Integer = -4108
    Public xlRight As Integer = -4152
    Public xlLeft As Integer = -4131
    Public xlToLeft As Integer = -4159
    Public xlUp As Integer = -4162
    Public xlToRight As Integer = -4161

    Public xlOpenXMLWorkbook As Integer = 51

    Public xlContext As Integer = -5002

    ''' <summary>
    ''' A NumberFormat pattern rather than an enumeration value, which is why it is a String.
    ''' </summary>
    Public xlFormatMMDD As String = "mm/dd"

    Public xlThemeColorAccent5 As Integer = 9

#End Region

#Region "Variable"
    '--------------------------------------------------------------
    'Variable
    '--------------------------------------------------------------
    '--Public


    '--Static

    '--Private

#End Region

#Region "Function"

    '--------------------------------------------------------------
    'Function
    '--------------------------------------------------------------
    '--Public Function

    '--------------------------------------------------------------
    '機能      : 文字列にシートに使えない文字がある時,全角文字に置き換え
    '          : パラメータに文字列を設定してください
    '          : ':\?[]/*'のチェック文字列が含まれていると
    '            全角に置き換える。

    'though   : Nothing 
    'return   : '文字列を返します.
    '--------------------------------------------------------------
    Public Function pReplaceSheetInvalidChar(ByVal strIn As String) As String

        ' Works on a copy so that each pass feeds the next; each of the seven characters is
        ' swapped for its full-width form, so "a/b*c" becomes "a／b＊c".
        Dim strWork As String = strIn

        ' The CType splits the string into one Char per element, giving the seven characters Excel
        ' refuses in a sheet name.
        Dim cChrSheetInvalidChar() As Char = CType(":\?[]/*", Char())

        For i As Integer = 0 To cChrSheetInvalidChar.Length - 1

            strWork = Replace(strWork, cChrSheetInvalidChar(i).ToString, StrConv(cChrSheetInvalidChar(i).ToString, VbStrConv.Wide))

        Next

        Return strWork


    End Function

    ''' <summary>
    ''' Opens a delimited text file in a new Excel instance and returns that instance through
    ''' objExl. Nothing here closes or quits Excel, and if an exception occurs after the instance is
    ''' created, objExl still refers to it.
    ''' </summary>
    Public Function pOpenExcelToText(ByRef objExl As Microsoft.Office.Interop.Excel.Application _
                           , ByVal strFileFull As String _
                           , Optional ByVal bolMsg As Boolean = False _
                           ) As eRetCode

        ' pChk_File decides whether the file exists; on failure the function returns before Excel
        ' starts, so objExl keeps whatever the caller passed in.
        If pChk_File(strFileFull) = eRetCode.failed Then
            If bolMsg = True Then
                MsgBox(String.Concat("pOpenExcelToText.でエラーがありました.", vbNewLine & " 指定のファイルが存在しません."), MsgBoxStyle.Critical, "確認")
            End If
            Return eRetCode.failed
        End If

        Try

            '-- Excelアプリケーション 起動
            objExl = New Microsoft.Office.Interop.Excel.Application()

            ' Alerts and events are switched off so that opening the file raises no prompts and
            ' runs no workbook event handlers; they are switched back on only on the success path.
            objExl.Application.DisplayAlerts = False
            objExl.Application.EnableEvents = False
            objExl.EnableEvents = False


            '--シートを開く
            Call objExl.Workbooks.OpenText(strFileFull _
                                    , 932 _
                                    , 1 _
                                    , 1 _
                                    , Microsoft.Office.Interop.Excel.XlTextQualifier.xlTextQualifierDoubleQuote _
                                    , False _
                                    , True _
                                    , False _
                                    , False _
                                    , False _
                                    , False _
                                    , Type.Missing _
                                    , Type.Missing _
                                    , Type.Missing _
                                    , Type.Missing _
                                    , Type.Missing _
                                    , True _
                                    , Type.Missing _
                                    )


            objExl.Application.DisplayAlerts = True
            objExl.EnableEvents = True


            Return eRetCode.ok

        Catch ex As Exception

            If bolMsg = True Then
                MsgBox(String.Concat("pOpenExcelToText.でエラーがありました.", vbNewLine & " " & ex.Message & vbNewLine & "のエラーがありました."), MsgBoxStyle.Critical, "確認")

            End If
            Return eRetCode.failed

        End Try

    End Function

    ''' <summary>
    ''' Opens a workbook in a new Excel instance returned through objExl, optionally read-only and
    ''' with a password. rMsgErr receives the reason on both failure paths and is left unchanged on
    ''' success.
    ''' </summary>
    Public Function pOpenExcel(ByRef objExl As Microsoft.Office.Interop.Excel.Application _
                               , ByVal strFileFull As String _
                               , Optional ByVal bolReadOnly As Boolean = False _
                               , Optional ByVal strPass As String = "" _
                               , Optional ByVal bolMsg As Boolean = False _
                               , Optional ByRef rMsgErr As String = "" _
                               ) As eRetCode

        If pChk_File(strFileFull) = eRetCode.failed Then
            If bolMsg = True Then
                MsgBox(String.Concat("pOpenExcelFileでエラーがありました.", vbNewLine & " 指定のファイルが存在しません."), MsgBoxStyle.Critical, "確認")
            End If
            rMsgErr = "指定のファイルが存在しません." & strFileFull
            Return eRetCode.failed

        End If

        Try

            '-- Excelアプリケーション 起動
            objExl = New Microsoft.Office.Interop.Excel.Application()

            objExl.Application.DisplayAlerts = False
            objExl.Application.EnableEvents = False
            objExl.EnableEvents = False

            '-- ブックを開く
            If strPass <> "" Then

                Call objExl.Workbooks.Open(strFileFull, False, bolReadOnly, Type.Missing, strPass)

            Else
                Call objExl.Workbooks.Open(strFileFull _
                                        , False _
                                        , bolReadOnly _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        , Type.Missing _
                                        )
            End If

            ' Only DisplayAlerts is restored here, so EnableEvents stays False on the returned
            ' instance, unlike in pOpenExcelToText.
            objExl.Application.DisplayAlerts = True

            Return eRetCode.ok

        Catch ex As Exception

            rMsgErr = ex.Message

            If bolMsg = True Then
                MsgBox(String.Concat("pOpenExcelFileでエラーがありました.", vbNewLine & " " & ex.Message & vbNewLine & "のエラーがありました."), MsgBoxStyle.Critical, "確認")

            End If
            Return eRetCode.failed

        End Try

    End Function

    ''' <summary>
    ''' Reads seven built-in properties into rinfProperty, each passed through pIn2String, and
    ''' returns ok only if every read succeeds; bolSetSpace is not touched.
    ''' </summary>
    Public Function pGetBuiltinDocumentProperties(ByVal objBk As Microsoft.Office.Interop.Excel.Workbook _
                                        , ByRef rinfProperty As basExcel.pinfExlBuiltinDocumentProperties _
                                        ) As eRetCode

        ' On an exception the fields read so far stay filled in rinfProperty, and rc stays failed.
        ' strKeyWord is used by neither method.
        Dim rc As eRetCode = eRetCode.failed

        Try

            With objBk

                rinfProperty.strTitle = pIn2String(.BuiltinDocumentProperties("Title").value)

                rinfProperty.strSubject = pIn2String(.BuiltinDocumentProperties("Subject").value)

                rinfProperty.strCategory = pIn2String(.BuiltinDocumentProperties("Category").value)

                rinfProperty.strComments = pIn2String(.BuiltinDocumentProperties("Comments").value)

                rinfProperty.strAuthor = pIn2String(.BuiltinDocumentProperties("Author").value)
                rinfProperty.strAuthorLast = pIn2String(.BuiltinDocumentProperties("Last author").value)

                rinfProperty.strCompany = pIn2String(.BuiltinDocumentProperties("Company").value)

            End With

            rc = eRetCode.ok


        Catch ex As Exception

        End Try

        Return rc

    End Function

    ''' <summary>
    ''' Writes the seven properties from infProperty to the workbook. With bolSetSpace False, an
    ''' empty strTitle leaves Title as it is; with bolSetSpace True, the same input sets Title to
    ''' "". A COM error stops the remaining writes and returns failed, and the writes done before it
    ''' stay applied.
    ''' </summary>
    Public Function pSetBuiltinDocumentProperties(ByVal objBk As Microsoft.Office.Interop.Excel.Workbook _
                                                 , ByVal infProperty As pinfExlBuiltinDocumentProperties _
                                                   ) As eRetCode

        Dim rc As eRetCode = eRetCode.failed

        Try

            With objBk

                If infProperty.bolSetSpace = True Then
                    .BuiltinDocumentProperties("Title").value = infProperty.strTitle
                Else
                    If infProperty.strTitle <> "" Then
                        .BuiltinDocumentProperties("Title").value = infProperty.strTitle
                    End If
                End If

                If infProperty.bolSetSpace = True Then
                    .BuiltinDocumentProperties("Subject").value = infProperty.strSubject
                Else
                    If infProperty.strSubject <> "" Then
                        .BuiltinDocumentProperties("Subject").value = infProperty.strSubject
                    End If
                End If

                If infProperty.bolSetSpace = True Then
                    .BuiltinDocumentProperties("Category").value = infProperty.strCategory
                Else
                    If infProperty.strCategory <> "" Then
                        .BuiltinDocumentProperties("Category").value = infProperty.strCategory
                    End If
                End If

                If infProperty.bolSetSpace = True Then
                    .BuiltinDocumentProperties("Comments").value = infProperty.strComments
                Else
                    If infProperty.strComments <> "" Then
                        .BuiltinDocumentProperties("Comments").value = infProperty.strComments
                    End If
                End If

                If infProperty.bolSetSpace = True Then
                    .BuiltinDocumentProperties("Author").value = infProperty.strAuthor
                Else
                    If infProperty.strAuthor <> "" Then
                        .BuiltinDocumentProperties("Author").value = infProperty.strAuthor
                    End If
                End If

                If infProperty.bolSetSpace = True Then
                    .BuiltinDocumentProperties("Last author").value = infProperty.strAuthorLast
                Else
                    If infProperty.strAuthorLast <> "" Then
                        .BuiltinDocumentProperties("Last author").value = infProperty.strAuthorLast
                    End If
                End If

                If infProperty.bolSetSpace = True Then
                    .BuiltinDocumentProperties("Company").value = infProperty.strCompany
                Else
                    If infProperty.strCompany <> "" Then
                        .BuiltinDocumentProperties("Company").value = infProperty.strCompany
                    End If
                End If

            End With

            rc = eRetCode.ok


        Catch ex As Exception

        End Try

        Return rc

    End Function

    ''' <summary>
    ''' Appends an empty entry and then the nine placeholders. Existing items are kept, so calling
    ''' this twice on one ComboBox lists each entry twice.
    ''' </summary>
    Public Sub pSetHeaderFooterExcelTitle2ComboBox(ByVal objCmb As System.Windows.Forms.ComboBox)

        objCmb.Items.Add("")
        objCmb.Items.Add(mMSG_ページ番号)
        objCmb.Items.Add(mMSG_総ページ数)
        objCmb.Items.Add(mMSG_ページ番号総ページ数)
        objCmb.Items.Add(mMSG_日付)
        objCmb.Items.Add(mMSG_時刻)
        objCmb.Items.Add(mMSG_日付時刻)
        objCmb.Items.Add(mMSG_パスファイル名)
        objCmb.Items.Add(mMSG_ファイル名)
        objCmb.Items.Add(mMSG_シート名)

    End Sub

    ''' <summary>
    ''' Replacements run in case order, so a combined placeholder only matches if no earlier case
    ''' has already replaced its parts. "[日付] + [時刻]" reaches case 3 intact and becomes
    ''' "&amp;D &amp;T" before cases 4 and 5 run. "[パス] + [ファイル名]" reaches case 6 intact
    ''' and becomes "&amp;Z\&amp;F" before case 7 runs.
    ''' </summary>
    Public Function pGetHeaderFotterExcelTitle2Code(ByVal strIn As String) As String

        Dim cntLoop As Integer = 0

        Dim strWork As String = pIn2String(strIn)

        Dim strWord As String = ""
        Dim strCode As String = ""

        ' Cases 0 to 8 each set one word and code pair for the Replace below; at 9 the Case Else
        ' leaves the loop, so 10 is never reached. The text "[ページ番号] / [総ページ数]" is already
        ' rewritten by cases 0 and 1, to "&P / [総ページ数]" and then "&P / &N", which is the same
        ' result case 2 would give.
        For cntLoop = 0 To 10

            Select Case cntLoop

                Case 0

                    strWord = mMSG_ページ番号
                    strCode = "&P"

                Case 1

                    strWord = mMSG_総ページ数
                    strCode = "&N"

                Case 2

                    strWord = mMSG_ページ番号総ページ数
                    strCode = "&P / &N"

                Case 3

                    strWord = mMSG_日付時刻
                    strCode = "&D &T"

                Case 4

                    strWord = mMSG_日付
                    strCode = "&D"

                Case 5

                    strWord = mMSG_時刻
                    strCode = "&T"

                Case 6

                    strWord = mMSG_パスファイル名
                    strCode = "&Z\&F"

                Case 7

                    strWord = mMSG_ファイル名
                    strCode = "&F"

                Case 8

                    strWord = mMSG_シート名
                    strCode = "&A"


                Case Else

                    Exit For

            End Select


            ' Replace changes every occurrence, so "[シート名] - [シート名]" becomes "&A - &A"; text that
            ' matches no placeholder passes through unchanged.
            strWork = Replace(strWork, strWord, strCode)

        Next

        Return strWork


    End Function

    ''--------------------------------------------------------------
    ''機能      : エクセルシートの最大行番号を取得する.
    ''though   : Nothing 
    ''return   : 最大行番号
    ''--------------------------------------------------------------
    Public Function pGetSheetRowMax(ByVal objExl As Microsoft.Office.Interop.Excel.Application _
                                  , ByVal objSh As Microsoft.Office.Interop.Excel.Worksheet _
                                  ) As Long

        ' Starts at 1, and that value is returned if reading UsedRange throws. The result is the
        ' row number of the used range's last row, not the row count: a used range of 5 rows
        ' starting at row 3 gives 7.
        Dim cntRowMax As Long = 1
        Try


            ' ROW行の設定
            With objSh.UsedRange

                cntRowMax = .Rows(.Rows.Count).row

            End With

        Catch ex As Exception

        End Try

        Return cntRowMax


    End Function

    ' 列インデックス→アルファベット
    ' ColNumは列インデックス(1で列A, 2で列Bと自動で順番)
    Public Function pColNo2ColName(ByVal objSh As Microsoft.Office.Interop.Excel.Worksheet _
                                 , ByVal ColNum As Integer _
                            ) As String

        ' Accepts only 1 to 256. The address of row 1 in that column has the form "$letters$1", so
        ' the letters start at position 2 and run for the position of "1" minus 3: "$AB$1" has "1"
        ' at position 5, which gives Mid(..., 2, 2) = "AB".
        If ColNum >= 1 And ColNum <= 256 Then

            Return Mid(objSh.Cells(1, ColNum).Address, 2, InStr(objSh.Cells(1, ColNum).Address, "1") - 3)
        Else
            Return mMSG_UNKNOWN

        End If

    End Function




    ''' <summary>
    ''' Draws a thin continuous grid on objExl's current Selection. Both diagonals are cleared, then
    ''' the four outer edges and the inside vertical and horizontal lines get the same style,
    ''' ColorIndex 0 and no tint. The caller must select the target range first, and any COM error
    ''' reaches the caller because nothing here catches it.
    ''' </summary>
    Public Sub pDrawBoxLine(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        With objExl.Selection.Borders(xlDiagonalDown)
            .LineStyle = xlNone
        End With

        With objExl.Selection.Borders(xlDiagonalUp)
            .LineStyle = xlNone
        End With

        With objExl.Selection.Borders(xlEdgeLeft)
            .LineStyle = xlContinuous
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = xlThin
        End With

        With objExl.Selection.Borders(xlEdgeTop)
            .LineStyle = xlContinuous
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = xlThin
        End With

        With objExl.Selection.Borders(xlEdgeBottom)
            .LineStyle = xlContinuous
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = xlThin
        End With

        With objExl.Selection.Borders(xlEdgeRight)
            .LineStyle = xlContinuous
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = xlThin
        End With

        With objExl.Selection.Borders(xlInsideVertical)
            .LineStyle = xlContinuous
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = xlThin
        End With

        With objExl.Selection.Borders(xlInsideHorizontal)
            .LineStyle = xlContinuous
            .ColorIndex = 0
            .TintAndShade = 0
            .Weight = xlThin
        End With

    End Sub

    Public Sub pDrawBackColorGray(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        ' Each fill procedure applies a solid pattern with a fixed Color value to the current
        ' Selection. This one and the other fills without a Try let COM errors reach the caller.
        With objExl.Selection.Interior
            .Pattern = xlSolid
            .PatternColorIndex = xlAutomatic
            .Color = 11711154
            .TintAndShade = 0
            .PatternTintAndShade = 0
        End With

    End Sub

    Public Sub pDrawBackColorLiteGray(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        With objExl.Selection.Interior
            .Pattern = xlSolid
            .PatternColorIndex = xlAutomatic
            .Color = 14540253
            .TintAndShade = 0
            .PatternTintAndShade = 0
        End With


    End Sub

    Public Sub pDrawBackColorLiteGreen(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        With objExl.Selection.Interior
            .Pattern = xlSolid
            .PatternColorIndex = xlAutomatic
            .Color = 13434777
            .TintAndShade = 0
            .PatternTintAndShade = 0
        End With

    End Sub

    Public Sub pDrawBackColorYellow(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        With objExl.Selection.Interior
            .Pattern = xlSolid
            .PatternColorIndex = xlAutomatic
            .Color = 65535
            .TintAndShade = 0
            .PatternTintAndShade = 0
        End With

    End Sub

    Public Sub pDrawBackColorSatday(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            ' Unlike the fills above, this procedure and the next three set no PatternColorIndex
            ' and swallow any exception, so a failed fill goes unnoticed.
            With objExl.Selection.Interior
                .Pattern = xlSolid
                .Color = 16764006
                .TintAndShade = 0
                .PatternTintAndShade = 0
            End With

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pDrawBackColorSunday(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            With objExl.Selection.Interior
                .Pattern = xlSolid
                .Color = 10053375
                .TintAndShade = 0
                .PatternTintAndShade = 0
            End With

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pDrawBackColorLiteBlue(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            With objExl.Selection.Interior
                .Pattern = xlSolid
                .Color = 16764057
                .TintAndShade = 0
                .PatternTintAndShade = 0
            End With

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pDrawBackColorLitePink(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            With objExl.Selection.Interior
                .Pattern = xlSolid
                .Color = 10053375
                .TintAndShade = 0
                .PatternTintAndShade = 0
            End With

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pDrawBackTitleColorLiteGreen(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        ' Follows the same steps as pDrawBackColorLiteGreen with a different Color value, and
        ' errors propagate.
        With objExl.Selection.Interior
            .Pattern = xlSolid
            .PatternColorIndex = xlAutomatic
            .Color = 13434828
            .TintAndShade = 0
            .PatternTintAndShade = 0
        End With

    End Sub

    Public Function pGetExcelColNo2ColName(ByVal intNo As Integer) As String

        Dim intWork As Integer = 0
        Dim strWork As String = "A"

        ' Builds the name by arithmetic instead of asking a sheet, with Chr(n + 64) mapping 1 to
        ' 26 onto "A" to "Z". Above 26, the first letter comes from (intNo - 1) \ 26 and the
        ' second from (intNo - 1) Mod 26 + 1: 28 gives 1 and 2, which is "AB", and 52 gives 1 and
        ' 26, which is "AZ".
        If intNo <= 26 Then
            intWork = intNo
            strWork = Chr(intWork + 64)
        Else
            Dim int1 As Integer = (intNo - 1) \ 26
            intWork = (intNo - 1) Mod 26 + 1
            strWork = Chr(int1 + 64) & Chr(intWork + 64)

        End If


        Return strWork

    End Function

    Public Sub pSelectionFormat(ByVal objExl As Microsoft.Office.Interop.Excel.Application, ByVal objSh As Microsoft.Office.Interop.Excel.Worksheet, ByVal strSelect As String, ByVal strFormat As String)

        Try

            ' The format reaches only what is selected. If Select throws, the next line is skipped
            ' and the error is ignored, so the range keeps its old format.
            objSh.Range(strSelect).Select()
            objExl.Selection.NumberFormatLocal = strFormat

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pSelectionRight(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            ' Resets alignment on the Selection: right horizontally, centered vertically, no
            ' rotation or indent, no shrink-to-fit, and cells unmerged; errors are ignored.
            ' pSelectionLeft and pSelectionCenter set the same members and differ only in
            ' HorizontalAlignment and in how they handle errors.
            With objExl.Selection

                .HorizontalAlignment = xlRight
                .VerticalAlignment = xlCenter
                .Orientation = 0
                .AddIndent = False
                .IndentLevel = 0
                .ShrinkToFit = False
                .ReadingOrder = xlContext
                .MergeCells = False

            End With

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pSelectionLeft(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            With objExl.Selection

                .HorizontalAlignment = xlLeft
                .VerticalAlignment = xlCenter
                .Orientation = 0
                .AddIndent = False
                .IndentLevel = 0
                .ShrinkToFit = False
                .ReadingOrder = xlContext
                .MergeCells = False

            End With

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pSelectionAutoFilter(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            ' Range.AutoFilter with no arguments toggles the filter drop-downs on the selection,
            ' so a second call removes them. A failure is shown to the user rather than returned.
            objExl.Selection.AutoFilter()

        Catch ex As Exception

            MessageBox.Show(String.Concat("pSelectionAutoFilter.で処理エラーがありました.", vbNewLine & " " & ex.Message & vbNewLine & "のエラーがありました."), "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    Public Sub pSelectionCenter(ByVal objExl As Microsoft.Office.Interop.Excel.Application)

        Try

            ' This procedure and pSelectionAutoFilter are the only Selection routines that show a
            ' MessageBox on failure; the other formatting routines stay silent.
            With objExl.Selection

                .HorizontalAlignment = xlCenter
                .VerticalAlignment = xlCenter
                .Orientation = 0
                .AddIndent = False
                .IndentLevel = 0
                .ShrinkToFit = False
                .ReadingOrder = xlContext
                .MergeCells = False

            End With

        Catch ex As Exception

            MessageBox.Show(String.Concat("pSelectionCenter.で処理エラーがありました.", vbNewLine & " " & ex.Message & vbNewLine & "のエラーがありました."), "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    Public Sub pSelectionColumnAutoFit(ByVal objExl As Microsoft.Office.Interop.Excel.Application, ByVal objSh As Microsoft.Office.Interop.Excel.Worksheet, ByVal strColumn As String)

        Try

            ' Selects the columns and sets their width to 100 through the Selection, then AutoFit
            ' resizes the same columns to their contents, so AutoFit decides the final width.
            ' strColumn takes Columns() syntax such as "B" or "B:D".
            objSh.Columns(strColumn).Select()
            objExl.Selection.ColumnWidth = 100
            objSh.Columns(strColumn).EntireColumn.AutoFit()

        Catch ex As Exception

        End Try

    End Sub

    Public Sub pFreezePanes(ByVal objExl As Microsoft.Office.Interop.Excel.Application, ByVal objSh As Microsoft.Office.Interop.Excel.Worksheet, ByVal strCell As String)

        Try

            ' FreezePanes freezes the rows above and the columns to the left of the selected cell
            ' in Excel's ActiveWindow, so "B2" keeps row 1 and column A in view. Because
            ' ActiveWindow is used, objSh must be the sheet shown in that window for the freeze to
            ' land on it.
            objSh.Range(strCell).Select()
            objExl.ActiveWindow.FreezePanes = True

        Catch ex As Exception

        End Try

    End Sub

    '--Protected Overridable


    '--Friend

    '--Private

#End Region


End Module
