' Stand-in for Microsoft.Office.Interop.Excel. Excel is a Windows program driven through COM, and
' there is no COM and no Excel here, so these classes keep the names the callers use and hand the
' work to ClosedXML: values, sheet names, column widths, fonts, fills, borders, alignment, the auto
' filter and frozen panes end up in the .xlsx that Workbook.SaveAs writes. Only the members that
' ixroRia calls exist. Members without a ClosedXML counterpart just keep the value they are given.
Option Explicit On
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
        xlCalculationSemiautomatic = 2
    End Enum

    Public Enum XlTextQualifier
        xlTextQualifierDoubleQuote = 1
        xlTextQualifierNone = -4142
        xlTextQualifierSingleQuote = 2
    End Enum

    Public Class Application
        Private mBook As Workbook
        Private mSelection As Object
        Friend ActiveCell As Range

        ''' <summary>
        ''' DisplayAlerts, ScreenUpdating, Visible and EnableEvents are only kept, and nothing in
        ''' this stub reads them. Unlike Excel, no dialog, redraw or event ever depends on them.
        ''' </summary>
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property Visible As Boolean
        Public Property EnableEvents As Boolean = True
        ' Only kept: ClosedXML does not calculate while cells are written.
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic

        Public ReadOnly Property Workbooks As Workbooks

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return mBook
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return If(mBook Is Nothing, Nothing, mBook.ActiveSheet)
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return New Window(Me)
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return mSelection
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return DirectCast(ActiveSheet, Worksheet).Cells
            End Get
        End Property

        Public Sub Quit()
            ' Each book is closed without saving, even while DisplayAlerts is True; Excel would
            ' ask about unsaved changes.
            For Each wb As Workbook In Workbooks.List.ToArray()
                wb.Close()
            Next
        End Sub

        Friend Sub Activate(wb As Workbook)
            mBook = wb
            mSelection = Nothing
            ActiveCell = Nothing
        End Sub

        Friend Sub SetSelection(rng As Range)
            rng.Sheet.Book.ActiveSheet = rng.Sheet
            mBook = rng.Sheet.Book
            mSelection = rng
            ActiveCell = New Range(rng.Sheet, rng.R1, rng.C1, rng.R1, rng.C1)
        End Sub
    End Class

    Public Class Window
        Private ReadOnly mApp As Application

        Friend Sub New(app As Application)
            mApp = app
        End Sub

        ' True freezes the rows above and the columns left of the active cell of the selection.
        Public Property FreezePanes As Boolean
            Get
                Dim ws As Worksheet = TryCast(mApp.ActiveSheet, Worksheet)
                Return ws IsNot Nothing AndAlso (ws.XL.SheetView.SplitRow > 0 OrElse ws.XL.SheetView.SplitColumn > 0)
            End Get
            Set(value As Boolean)
                Dim ws As Worksheet = TryCast(mApp.ActiveSheet, Worksheet)
                If ws Is Nothing Then Return
                If Not value Then
                    ws.XL.SheetView.SplitRow = 0
                    ws.XL.SheetView.SplitColumn = 0
                ElseIf mApp.ActiveCell IsNot Nothing Then
                    ws.XL.SheetView.Freeze(mApp.ActiveCell.R1 - 1, mApp.ActiveCell.C1 - 1)
                End If
            End Set
        End Property
    End Class

    Public Class Workbooks
        Private ReadOnly mApp As Application
        Friend ReadOnly List As New List(Of Workbook)

        Friend Sub New(app As Application)
            mApp = app
        End Sub

        Friend Function AddBook(xl As XLWorkbook, path As String) As Workbook
            Dim wb As New Workbook(mApp, xl, path)
            List.Add(wb)
            mApp.Activate(wb)
            Return wb
        End Function

        Friend Sub Remove(wb As Workbook)
            List.Remove(wb)
            mApp.Activate(If(List.Count = 0, Nothing, List(List.Count - 1)))
        End Sub

        ''' <summary>
        ''' Template is ignored, and the new book always has exactly one sheet named Sheet1. Excel
        ''' would base the book on the template or on its own new-book settings.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim xl As New XLWorkbook()
            xl.Worksheets.Add("Sheet1")
            Return AddBook(xl, Nothing)
        End Function

        ' Read-only, password and the other options have no ClosedXML counterpart and are ignored.
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                             Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing,
                             Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing,
                             Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            Return AddBook(New XLWorkbook(Filename), Filename)
        End Function

        ' Reads a delimited text file into the first sheet of a new workbook. Origin is a code page
        ' (932 = Shift-JIS); 1 to 3 (Excel's platform codes) or nothing mean the system encoding.
        ' FieldInfo, separators and the other layout options are ignored.
        Public Sub OpenText(Filename As String, Optional Origin As Object = Nothing, Optional StartRow As Object = Nothing,
                            Optional DataType As Object = Nothing, Optional TextQualifier As Object = Nothing, Optional ConsecutiveDelimiter As Object = Nothing,
                            Optional Tab As Object = Nothing, Optional Semicolon As Object = Nothing, Optional Comma As Object = Nothing,
                            Optional Space As Object = Nothing, Optional Other As Object = Nothing, Optional OtherChar As Object = Nothing,
                            Optional FieldInfo As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional DecimalSeparator As Object = Nothing,
                            Optional ThousandsSeparator As Object = Nothing, Optional TrailingMinusNumbers As Object = Nothing, Optional Local As Object = Nothing)
            Dim enc As System.Text.Encoding = System.Text.Encoding.Default
            If Given(Origin) AndAlso CInt(Origin) > 3 Then enc = System.Text.Encoding.GetEncoding(CInt(Origin))
            Dim delims As New List(Of Char)
            If Given(Tab) AndAlso CBool(Tab) Then delims.Add(ControlChars.Tab)
            If Given(Semicolon) AndAlso CBool(Semicolon) Then delims.Add(";"c)
            If Given(Comma) AndAlso CBool(Comma) Then delims.Add(","c)
            If Given(Space) AndAlso CBool(Space) Then delims.Add(" "c)
            If Given(Other) AndAlso CBool(Other) AndAlso Given(OtherChar) AndAlso CStr(OtherChar) <> "" Then delims.Add(CStr(OtherChar)(0))
            Dim qual As Integer = If(Given(TextQualifier), CInt(TextQualifier), 1)
            Dim q As Char = If(qual = 2, "'"c, """"c)
            Dim skipEmpty As Boolean = Given(ConsecutiveDelimiter) AndAlso CBool(ConsecutiveDelimiter)

            Dim text As String = System.IO.File.ReadAllText(Filename, enc)
            Dim rows As New List(Of List(Of String)), row As New List(Of String)
            Dim sb As New System.Text.StringBuilder
            Dim inQuote, atStart As Boolean, lastDelim As Boolean
            atStart = True
            Dim i As Integer = 0
            While i < text.Length
                Dim ch As Char = text(i)
                If inQuote Then
                    If ch = q AndAlso i + 1 < text.Length AndAlso text(i + 1) = q Then
                        sb.Append(q) : i += 1
                    ElseIf ch = q Then
                        inQuote = False
                    Else
                        sb.Append(ch)
                    End If
                ElseIf qual <> -4142 AndAlso ch = q AndAlso atStart Then
                    inQuote = True : atStart = False : lastDelim = False
                ElseIf delims.Contains(ch) Then
                    If Not (skipEmpty AndAlso lastDelim) Then row.Add(sb.ToString())
                    sb.Clear() : atStart = True : lastDelim = True
                ElseIf ch = ControlChars.Cr OrElse ch = ControlChars.Lf Then
                    If ch = ControlChars.Cr AndAlso i + 1 < text.Length AndAlso text(i + 1) = ControlChars.Lf Then i += 1
                    row.Add(sb.ToString()) : rows.Add(row)
                    row = New List(Of String) : sb.Clear() : atStart = True : lastDelim = False
                Else
                    sb.Append(ch) : atStart = False : lastDelim = False
                End If
                i += 1
            End While
            If sb.Length > 0 OrElse row.Count > 0 Then row.Add(sb.ToString()) : rows.Add(row)

            Dim xl As New XLWorkbook()
            Dim name As String = System.IO.Path.GetFileNameWithoutExtension(Filename)
            If name.Length > 31 Then name = name.Substring(0, 31)
            Dim ws As IXLWorksheet
            Try
                ws = xl.Worksheets.Add(name)
            Catch ex As Exception
                ws = xl.Worksheets.Add("Sheet1")
            End Try
            Dim first As Integer = If(Given(StartRow), CInt(StartRow), 1)
            For r As Integer = first - 1 To rows.Count - 1
                For c As Integer = 0 To rows(r).Count - 1
                    If rows(r)(c) <> "" Then ws.Cell(r - first + 2, c + 1).Value = rows(r)(c)
                Next
            Next
            AddBook(xl, Filename)
        End Sub

        Friend Shared Function Given(v As Object) As Boolean
            Return v IsNot Nothing AndAlso Not TypeOf v Is System.Reflection.Missing
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly App As Application
        Friend ReadOnly XL As XLWorkbook
        Private mPath As String
        Private mActive As Worksheet
        Private ReadOnly mSheets As New Dictionary(Of IXLWorksheet, Worksheet)

        Friend Sub New(app As Application, xl As XLWorkbook, path As String)
            Me.App = app : Me.XL = xl : mPath = path
        End Sub

        Friend Function Wrap(ws As IXLWorksheet) As Worksheet
            If Not mSheets.ContainsKey(ws) Then mSheets(ws) = New Worksheet(Me, ws)
            Return mSheets(ws)
        End Function

        Public Property ActiveSheet As Object
            Get
                If mActive Is Nothing AndAlso XL.Worksheets.Count > 0 Then
                    Dim ws As IXLWorksheet = XL.Worksheets.FirstOrDefault(Function(s) s.TabActive)
                    mActive = Wrap(If(ws, XL.Worksheet(1)))
                End If
                Return mActive
            End Get
            Friend Set(value As Object)
                mActive = DirectCast(value, Worksheet)
            End Set
        End Property

        ''' <summary>
        ''' FileFormat is ignored: ClosedXML always writes an .xlsx package, whatever name or format
        ''' is asked for. Excel would save as CSV, text or an older format when told to.
        ''' </summary>
        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing)
            XL.SaveAs(CStr(Filename))
            mPath = CStr(Filename)
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing)
            ' With SaveChanges omitted or False, nothing is saved and nothing is asked, where
            ' Excel would ask about unsaved changes while alerts are on. True on a book made by
            ' Add and never saved also saves nothing, where Excel would ask for a file name.
            If Workbooks.Given(SaveChanges) AndAlso CBool(SaveChanges) AndAlso mPath <> "" Then XL.SaveAs(mPath)
            App.Workbooks.Remove(Me)
            XL.Dispose()
        End Sub

        Public ReadOnly Property BuiltinDocumentProperties(Index As Object) As DocumentProperty
            Get
                Return New DocumentProperty(XL.Properties, CStr(Index))
            End Get
        End Property
    End Class

    ' One of Excel's built-in document properties, read and written in ClosedXML's wb.Properties.
    Public Class DocumentProperty
        Private ReadOnly mProps As XLWorkbookProperties
        Private ReadOnly mMember As String
        Public ReadOnly Name As String

        Friend Sub New(props As XLWorkbookProperties, propName As String)
            mProps = props : Name = propName
            ' Only these seven names are accepted, and any other throws ArgumentException. Excel
            ' knows more built-in properties, such as Keywords.
            Select Case propName.ToLowerInvariant()
                Case "title", "subject", "author", "comments", "category", "company"
                    mMember = propName
                Case "last author" : mMember = "LastModifiedBy"
                Case Else : Throw New ArgumentException("Unknown document property: " & propName)
            End Select
        End Sub

        Public Property Value As Object
            Get
                Return CallByName(mProps, mMember, CallType.Get)
            End Get
            Set(v As Object)
                CallByName(mProps, mMember, CallType.Let, If(v Is Nothing, "", v))
            End Set
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly XL As IXLWorksheet
        Friend Const MaxRow As Integer = 1048576, MaxCol As Integer = 16384
        Friend Const ModeCells As Integer = 0, ModeRows As Integer = 1, ModeColumns As Integer = 2

        Friend Sub New(wb As Workbook, ws As IXLWorksheet)
            Book = wb : XL = ws
        End Sub

        Public Property Name As String
            Get
                Return XL.Name
            End Get
            Set(value As String)
                XL.Name = value
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, ModeColumns)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, ModeRows)
            End Get
        End Property

        Public ReadOnly Property UsedRange As Range
            Get
                Dim used As IXLRange = XL.RangeUsed()
                If used Is Nothing Then Return New Range(Me, 1, 1, 1, 1)
                Return FromXL(used)
            End Get
        End Property

        ' Cell1 and Cell2 are Range objects (the box between them) or A1-style addresses.
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim a As Range = ToRange(Cell1)
                If Not Workbooks.Given(Cell2) Then Return a
                Dim b As Range = ToRange(Cell2)
                Return New Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
            End Get
        End Property

        Private Function ToRange(v As Object) As Range
            If TypeOf v Is Range Then Return DirectCast(v, Range)
            Return FromXL(XL.Range(CStr(v)))
        End Function

        Private Function FromXL(r As IXLRange) As Range
            Dim a As IXLRangeAddress = r.RangeAddress
            Return New Range(Me, a.FirstAddress.RowNumber, a.FirstAddress.ColumnNumber, a.LastAddress.RowNumber, a.LastAddress.ColumnNumber)
        End Function

        ' The style to change for a box: the sheet's, whole columns', whole rows' or the range's,
        ' so that a whole-sheet or whole-column change does not create a million cells.
        Friend Function StyleOf(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As IXLStyle
            Dim allRows As Boolean = (r1 = 1 AndAlso r2 = MaxRow), allCols As Boolean = (c1 = 1 AndAlso c2 = MaxCol)
            If allRows AndAlso allCols Then Return XL.Style
            If allRows Then Return XL.Columns(c1, c2).Style
            If allCols Then Return XL.Rows(r1, r2).Style
            Return XL.Range(r1, c1, r2, c2).Style
        End Function
    End Class

    Public Class Range
        Private Const ModeCells As Integer = Worksheet.ModeCells, ModeRows As Integer = Worksheet.ModeRows, ModeColumns As Integer = Worksheet.ModeColumns
        Friend ReadOnly Sheet As Worksheet, XL As IXLWorksheet
        Friend ReadOnly R1, C1, R2, C2, Mode As Integer
        ' Kept values only; no ClosedXML counterpart.
        Public Property AddIndent As Object = False
        ''' <summary>
        ''' The alignment and merge getters give back only what was last set through this same Range
        ''' object. Every Cells, Item or Range call makes a new object, so a fresh one reports 1,
        ''' -4107 and False whatever the cells hold; Excel reads the cells.
        ''' </summary>
        Private mMerge As Object = False, mHAlign As Object = 1, mVAlign As Object = -4107

        Friend Sub New(ws As Worksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, Optional rangeMode As Integer = ModeCells)
            Sheet = ws : XL = ws.XL : Mode = rangeMode
            R1 = Math.Min(row1, row2) : R2 = Math.Max(row1, row2)
            C1 = Math.Min(col1, col2) : C2 = Math.Max(col1, col2)
        End Sub

        Friend Function Style() As IXLStyle
            Return Sheet.StyleOf(R1, C1, R2, C2)
        End Function

        ''' <summary>
        ''' Getters that use this read only the top-left cell; Excel gives Null when the cells of
        ''' the range differ.
        ''' </summary>
        Private Function FirstStyle() As IXLStyle
            Return XL.Cell(R1, C1).Style
        End Function

        Private Function WholeColumns() As Boolean
            Return R1 = 1 AndAlso R2 = Worksheet.MaxRow
        End Function

        Private Function WholeRows() As Boolean
            Return C1 = 1 AndAlso C2 = Worksheet.MaxCol
        End Function

        ' Item(row, column) is relative to the range. With one index: the n-th row of Rows, the
        ' n-th column (or a letter such as "B" or "B:D") of Columns, otherwise the n-th cell.
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If Workbooks.Given(ColumnIndex) Then
                    Dim c As Integer = If(TypeOf ColumnIndex Is String, XLHelper.GetColumnNumberFromLetter(CStr(ColumnIndex)), CInt(ColumnIndex))
                    Return New Range(Sheet, R1 + CInt(RowIndex) - 1, C1 + c - 1, R1 + CInt(RowIndex) - 1, C1 + c - 1)
                End If
                If Mode = ModeColumns AndAlso TypeOf RowIndex Is String Then
                    Dim parts() As String = CStr(RowIndex).Replace("$", "").Split(":"c)
                    Return New Range(Sheet, R1, C1 + XLHelper.GetColumnNumberFromLetter(parts(0)) - 1, R2,
                                     C1 + XLHelper.GetColumnNumberFromLetter(parts(parts.Length - 1)) - 1, ModeColumns)
                End If
                Dim i As Integer = CInt(RowIndex) - 1
                If Mode = ModeColumns Then Return New Range(Sheet, R1, C1 + i, R2, C1 + i, ModeColumns)
                If Mode = ModeRows Then Return New Range(Sheet, R1 + i, C1, R1 + i, C2, ModeRows)
                Dim w As Integer = C2 - C1 + 1
                Return New Range(Sheet, R1 + i \ w, C1 + i Mod w, R1 + i \ w, C1 + i Mod w)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, ModeRows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, ModeColumns)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If Mode = ModeRows Then Return R2 - R1 + 1
                If Mode = ModeColumns Then Return C2 - C1 + 1
                Return CInt(CLng(R2 - R1 + 1) * (C2 - C1 + 1))
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Dim L As Func(Of Integer, String) = Function(n) "$" & XLHelper.GetColumnLetterFromNumber(n, False)
                If WholeRows Then Return "$" & R1 & ":$" & R2
                If WholeColumns Then Return L(C1) & ":" & L(C2)
                Dim a As String = L(C1) & "$" & R1
                If R1 <> R2 OrElse C1 <> C2 Then a &= ":" & L(C2) & "$" & R2
                Return a
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, C1, Worksheet.MaxRow, C2)
            End Get
        End Property

        ' One cell: its value (Nothing when empty). Several: a 1-based two-dimensional array.
        ' Setting an array writes its elements across the cells row by row; a scalar goes into
        ' every cell; Nothing empties them.
        Public Property Value As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return CellValue(R1, C1)
                Dim a As Array = Array.CreateInstance(GetType(Object), {R2 - R1 + 1, C2 - C1 + 1}, {1, 1})
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        a.SetValue(CellValue(r, c), r - R1 + 1, c - C1 + 1)
                    Next
                Next
                Return a
            End Get
            Set(v As Object)
                Dim a As Array = TryCast(v, Array)
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        Dim x As Object = v
                        If a IsNot Nothing AndAlso a.Rank = 1 Then
                            Dim j As Integer = a.GetLowerBound(0) + c - C1
                            ' Cells beyond the array's bounds are emptied here; Excel writes #N/A
                            ' into them.
                            x = If(j <= a.GetUpperBound(0), a.GetValue(j), Nothing)
                        ElseIf a IsNot Nothing Then
                            Dim i As Integer = a.GetLowerBound(0) + r - R1, j As Integer = a.GetLowerBound(1) + c - C1
                            x = If(i <= a.GetUpperBound(0) AndAlso j <= a.GetUpperBound(1), a.GetValue(i, j), Nothing)
                        End If
                        If x Is Nothing OrElse TypeOf x Is DBNull Then
                            XL.Range(r, c, r, c).Clear(XLClearOptions.Contents)
                        Else
                            XL.Cell(r, c).Value = x
                        End If
                    Next
                Next
            End Set
        End Property

        Private Function CellValue(r As Integer, c As Integer) As Object
            Dim cell As IXLCell = XL.Range(r, c, r, c).FirstCellUsed()
            Return If(cell Is Nothing, Nothing, cell.Value)
        End Function

        Public Function [Select]() As Object
            Sheet.Book.App.SetSelection(Me)
            Return True
        End Function

        Public Function AutoFit() As Object
            If Mode = ModeRows OrElse (WholeRows AndAlso Not WholeColumns) Then
                XL.Rows(R1, R2).AdjustToContents()
            ElseIf WholeColumns AndAlso WholeRows Then
                XL.Columns().AdjustToContents()
            ElseIf WholeColumns Then
                XL.Columns(C1, C2).AdjustToContents()
            Else
                XL.Columns(C1, C2).AdjustToContents(R1, R2)
            End If
            Return True
        End Function

        Public Property ColumnWidth As Object
            Get
                ' This is only the first column's width; Excel gives Null when the columns of the
                ' range differ.
                Return XL.Column(C1).Width
            End Get
            Set(v As Object)
                If WholeRows Then
                    XL.ColumnWidth = CDbl(v)
                    XL.Columns().Width = CDbl(v)
                Else
                    XL.Columns(C1, C2).Width = CDbl(v)
                End If
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Borders(Index As Object) As Border
            Get
                Return New Border(Me, CInt(Index))
            End Get
        End Property

        Public Property NumberFormatLocal As Object
            Get
                Return FirstStyle().NumberFormat.Format
            End Get
            Set(v As Object)
                Style().NumberFormat.Format = CStr(v)
            End Set
        End Property

        ' -4108 center, -4152 right, -4131 left; anything else is general.
        Public Property HorizontalAlignment As Object
            Get
                Return mHAlign
            End Get
            Set(v As Object)
                mHAlign = v
                Select Case CInt(v)
                    Case -4108 : Style().Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                    Case -4152 : Style().Alignment.Horizontal = XLAlignmentHorizontalValues.Right
                    Case -4131 : Style().Alignment.Horizontal = XLAlignmentHorizontalValues.Left
                    Case Else : Style().Alignment.Horizontal = XLAlignmentHorizontalValues.General
                End Select
            End Set
        End Property

        ' -4108 center, -4160 top; anything else is bottom.
        Public Property VerticalAlignment As Object
            Get
                Return mVAlign
            End Get
            Set(v As Object)
                mVAlign = v
                Select Case CInt(v)
                    Case -4108 : Style().Alignment.Vertical = XLAlignmentVerticalValues.Center
                    Case -4160 : Style().Alignment.Vertical = XLAlignmentVerticalValues.Top
                    Case Else : Style().Alignment.Vertical = XLAlignmentVerticalValues.Bottom
                End Select
            End Set
        End Property

        ' Degrees; Excel's named orientations (xlHorizontal and the like) count as 0.
        Public Property Orientation As Object
            Get
                Return FirstStyle().Alignment.TextRotation
            End Get
            Set(v As Object)
                Style().Alignment.TextRotation = If(Math.Abs(CInt(v)) <= 90, CInt(v), 0)
            End Set
        End Property

        Public Property IndentLevel As Object
            Get
                Return FirstStyle().Alignment.Indent
            End Get
            Set(v As Object)
                Style().Alignment.Indent = CInt(v)
            End Set
        End Property

        Public Property ShrinkToFit As Object
            Get
                Return FirstStyle().Alignment.ShrinkToFit
            End Get
            Set(v As Object)
                Style().Alignment.ShrinkToFit = CBool(v)
            End Set
        End Property

        ' -5002 context, -5003 left to right, -5004 right to left.
        Public Property ReadingOrder As Object
            Get
                Return -5002 - CInt(FirstStyle().Alignment.ReadingOrder)
            End Get
            Set(v As Object)
                Style().Alignment.ReadingOrder = CType(Math.Max(0, Math.Min(2, -5002 - CInt(v))), XLAlignmentReadingOrderValues)
            End Set
        End Property

        ' True merges the range; False is only kept (it does not unmerge).
        Public Property MergeCells As Object
            Get
                Return mMerge
            End Get
            Set(v As Object)
                mMerge = v
                ' Whole rows or whole columns are not merged here at all, where Excel would merge
                ' them.
                If CBool(v) AndAlso Not WholeRows AndAlso Not WholeColumns Then XL.Range(R1, C1, R2, C2).Merge()
            End Set
        End Property

        ' Like Excel's AutoFilter() with no arguments: toggles the sheet's filter. The box is the
        ' range extended down to the last used row, standing in for Excel's current region.
        Public Function AutoFilter() As Object
            If XL.AutoFilter.IsEnabled Then
                XL.AutoFilter.Range.SetAutoFilter(False)
                Return True
            End If
            Dim last As IXLRow = XL.LastRowUsed()
            Dim lastRow As Integer = If(WholeColumns, R1, R2), lastCol As Integer = C2
            If last IsNot Nothing Then lastRow = Math.Max(lastRow, last.RowNumber())
            If WholeRows Then
                Dim used As IXLColumn = XL.LastColumnUsed()
                lastCol = If(used Is Nothing, C1, used.ColumnNumber())
            End If
            XL.Range(R1, C1, lastRow, lastCol).SetAutoFilter()
            Return True
        End Function
    End Class

    Public Class Font
        Private ReadOnly mRange As Range

        Friend Sub New(rng As Range)
            mRange = rng
        End Sub

        Public Property Size As Object
            Get
                Return mRange.XL.Cell(mRange.R1, mRange.C1).Style.Font.FontSize
            End Get
            Set(v As Object)
                mRange.Style().Font.FontSize = CDbl(v)
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly mRange As Range
        ''' <summary>
        ''' As with Range, Pattern and Color give back only what was set through this same Interior
        ''' object. Each Interior call makes a new object reporting pattern 1 and no colour, while
        ''' Excel reads the cells.
        ''' </summary>
        Private mPattern As Object = 1, mColor As Object
        ' Kept values only.
        Public Property PatternColorIndex As Object
        Public Property TintAndShade As Object = 0
        Public Property PatternTintAndShade As Object = 0

        Friend Sub New(rng As Range)
            mRange = rng
        End Sub

        ' 1 (xlSolid) fills, -4142 (xlNone) clears; other patterns are kept only.
        Public Property Pattern As Object
            Get
                Return mPattern
            End Get
            Set(v As Object)
                mPattern = v
                If CInt(v) = 1 Then mRange.Style().Fill.PatternType = XLFillPatternValues.Solid
                If CInt(v) = -4142 Then mRange.Style().Fill.PatternType = XLFillPatternValues.None
            End Set
        End Property

        ' Excel colours are BGR integers: red in the low byte.
        Public Property Color As Object
            Get
                Return mColor
            End Get
            Set(v As Object)
                mColor = v
                Dim n As Integer = CInt(v)
                Dim fill As IXLFill = mRange.Style().Fill
                fill.BackgroundColor = XLColor.FromArgb(n And 255, (n >> 8) And 255, (n >> 16) And 255)
                fill.PatternType = XLFillPatternValues.Solid
            End Set
        End Property
    End Class

    ' One edge of a range: 5/6 diagonals, 7 left, 8 top, 9 bottom, 10 right, 11 inside vertical,
    ' 12 inside horizontal. LineStyle and Weight pick the ClosedXML border style.
    Public Class Border
        Private ReadOnly mRange As Range
        Private ReadOnly mIndex As Integer
        ''' <summary>
        ''' A new Border reports Nothing for LineStyle and 2 for Weight, whatever lines the cells
        ''' already carry; Excel reads the cells.
        ''' </summary>
        Private mLineStyle As Object, mWeight As Object = 2
        ' Kept values only.
        Public Property ColorIndex As Object
        Public Property TintAndShade As Object

        Friend Sub New(rng As Range, index As Integer)
            mRange = rng : mIndex = index
        End Sub

        Public Property LineStyle As Object
            Get
                Return mLineStyle
            End Get
            Set(v As Object)
                mLineStyle = v
                Apply()
            End Set
        End Property

        ' 1 hairline, 2 thin, -4138 medium, 4 thick. Setting a weight draws a line.
        Public Property Weight As Object
            Get
                Return mWeight
            End Get
            Set(v As Object)
                mWeight = v
                If mLineStyle Is Nothing OrElse CInt(mLineStyle) = -4142 Then mLineStyle = 1
                Apply()
            End Set
        End Property

        Private Function Kind() As XLBorderStyleValues
            ' -4142 (xlNone) clears; every other line style is drawn as a solid line.
            If CInt(mLineStyle) = -4142 Then Return XLBorderStyleValues.None
            Select Case CInt(mWeight)
                Case 1 : Return XLBorderStyleValues.Hair
                Case -4138 : Return XLBorderStyleValues.Medium
                Case 4 : Return XLBorderStyleValues.Thick
                Case Else : Return XLBorderStyleValues.Thin
            End Select
        End Function

        Private Sub Apply()
            Dim k As XLBorderStyleValues = Kind()
            Dim isOn As Boolean = (k <> XLBorderStyleValues.None)
            Dim ws As Worksheet = mRange.Sheet
            Dim r1 As Integer = mRange.R1, c1 As Integer = mRange.C1, r2 As Integer = mRange.R2, c2 As Integer = mRange.C2
            Select Case mIndex
                Case 5, 6
                    Dim b As IXLBorder = mRange.Style().Border
                    If isOn Then b.DiagonalBorder = k
                    If mIndex = 5 Then b.DiagonalDown = isOn Else b.DiagonalUp = isOn
                Case 7 : ws.StyleOf(r1, c1, r2, c1).Border.LeftBorder = k
                Case 8 : ws.StyleOf(r1, c1, r1, c2).Border.TopBorder = k
                Case 9 : ws.StyleOf(r2, c1, r2, c2).Border.BottomBorder = k
                Case 10 : ws.StyleOf(r1, c2, r2, c2).Border.RightBorder = k
                Case 11 : If c2 > c1 Then ws.StyleOf(r1, c1, r2, c2 - 1).Border.RightBorder = k
                Case 12 : If r2 > r1 Then ws.StyleOf(r1, c1, r2 - 1, c2).Border.BottomBorder = k
            End Select
        End Sub
    End Class

End Namespace
