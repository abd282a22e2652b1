Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

' Reports: data and command files (z0report), replayed on the template report\KSPTEST.xls through
' z0xls and the Excel stand-in; and the script conf\report\KSPTEST.properties (z0repTool).
Public Class ReportTests

    ''' <summary>
    ''' The whole workbook is read while the stream is open, and Using then closes the file, so the
    ''' test does not keep the report file open.
    ''' </summary>
    Private Function lopenBook(ByVal vpstr_file As String) As HSSFWorkbook
        Using lobj_stream As New IO.FileStream(vpstr_file, IO.FileMode.Open, IO.FileAccess.Read)
            Return New HSSFWorkbook(lobj_stream)
        End Using
    End Function

    Private Function lcell(ByVal vpobj_sheet As ISheet, ByVal vplng_row As Integer, ByVal vplng_col As Integer) As String
        ' Takes 1-based row and column, as the page commands use them, and shifts them to NPOI's
        ' 0-based indexes; DataFormatter returns the text as the cell's number format shows it, so
        ' 1200 reads 1,200.
        Return New DataFormatter().FormatCellValue(vpobj_sheet.GetRow(vplng_row - 1)?.GetCell(vplng_col - 1))
    End Function

    ' Two data sets: each a page from the template with the CSV imported and commands applied.
    Private Function lwriteReport(ByVal vpstr_id As String) As z0repInfo
        Dim lcls_rep As New z0report
        Dim lcls_info As New z0repInfo
        Assert.True(lcls_rep.initReport(lcls_info, "KSPTEST"))
        Assert.True(lcls_rep.setFilename(lcls_info, vpstr_id))
        Dim lstr_page As String = ""
        ' The page sheet name and the body range come from the report definition; only the range's
        ' top-left row and column are used, as the import position.
        Assert.True(lcls_rep.getDefString(lcls_info, "define", "page", lstr_page))
        Dim llng_row, llng_col, llng_endrow, llng_endcol As Integer
        Assert.True(lcls_rep.getDefRange(lcls_info, "name", "body", llng_row, llng_col, llng_endrow, llng_endcol))
        ' Each pass is one data set, opened by openDat and ended by closeDat; data lines and
        ' commands written between them belong to that set.
        For llng_set As Integer = 1 To 2
            Assert.True(lcls_rep.openDat(lcls_info))
            Assert.True(lcls_rep.putDatLine(lcls_info, """A"",""001"",100"))
            ' The third data row's amount is the set number, so C5 tells the two pages apart.
            Assert.True(lcls_rep.putDatLineArray(lcls_info, {"""B"",""002"",250", """C"",""003""," & llng_set}))
            Assert.True(lcls_rep.putCmdNewPage(lcls_info, lstr_page))
            Assert.True(lcls_rep.putCmdImport(lcls_info, llng_row, llng_col))
            Assert.True(lcls_rep.putCmdSetValue(lcls_info, 1, 1, "Set " & llng_set))
            ' Row 6, column 3 sums the three imported amounts, 100 + 250 + 1 = 351 for the first
            ' set.
            Assert.True(lcls_rep.putCmdSetFormula(lcls_info, 6, 3, "=SUM(C3:C5)"))
            Assert.True(lcls_rep.putCmdSetHeader(lcls_info, 3, "right head"))
            Assert.True(lcls_rep.putCmdSetFooter(lcls_info, 1, "left foot"))
            Assert.True(lcls_rep.putCmdSetFirstPageNumber(lcls_info, 5))
            Assert.True(lcls_rep.putCmdFormatSpecialRow(lcls_info, 3, 6, 3, 4))
            ' The bordered block runs from row 3, column 1 to row 5, column 3; lassertPage reads
            ' its left and bottom edges on A5, the block's bottom-left cell.
            Assert.True(lcls_rep.putCmdSetBorder(lcls_info, 3, 1, 5, 3, "LB", 1, -4138, 3))
            Assert.True(lcls_rep.putCmdHPageBreak(lcls_info, 5))
            lcls_rep.closeDat(lcls_info)
        Next
        Return lcls_info
    End Function

    Private Sub lassertPage(ByVal vpobj_sheet As ISheet, ByVal vplng_set As Integer)
        ' A1 holds the set's own text, and rows 3 to 5 hold the imported data, with the code in
        ' column 2 and the amount in column 3.
        Assert.Equal("Set " & vplng_set, lcell(vpobj_sheet, 1, 1))
        Assert.Equal("CODE", lcell(vpobj_sheet, 2, 2))
        Assert.Equal("001", lcell(vpobj_sheet, 3, 2))
        Assert.Equal(CStr(vplng_set), lcell(vpobj_sheet, 5, 3))
        ' GetRow(5).GetCell(2) is 0-based, meaning row 6, column C, where the formula was placed.
        Assert.Equal("SUM(C3:C5)", vpobj_sheet.GetRow(5).GetCell(2).CellFormula)
        Assert.Equal("right head", vpobj_sheet.Header.Right)
        Assert.Equal("left foot", vpobj_sheet.Footer.Left)
        Assert.Equal(5, vpobj_sheet.PrintSetup.PageStart)
        Assert.True(vpobj_sheet.IsRowBroken(3))
        Dim lobj_style As ICellStyle = vpobj_sheet.GetRow(4).GetCell(0).CellStyle
        Assert.Equal(BorderStyle.Medium, lobj_style.BorderLeft)
        Assert.Equal(BorderStyle.Medium, lobj_style.BorderBottom)
        Assert.Equal(CShort(10), lobj_style.LeftBorderColor)
        ' rows 3-6 repeat the template's two detail rows: plain, then filled
        Assert.Equal(FillPattern.NoFill, vpobj_sheet.GetRow(4).GetCell(2).CellStyle.FillPattern)
        Assert.Equal(FillPattern.SolidForeground, vpobj_sheet.GetRow(5).GetCell(2).CellStyle.FillPattern)
        Assert.Equal("#,##0", vpobj_sheet.GetRow(5).GetCell(2).CellStyle.GetDataFormatString())
        ' the template sheet's print area, and no name left over from the template's other sheet
        Dim lobj_book As IWorkbook = vpobj_sheet.Workbook
        Assert.Equal("'" & vpobj_sheet.SheetName & "'!$A$1:$D$6", lobj_book.GetPrintArea(lobj_book.GetSheetIndex(vpobj_sheet)))
        Assert.Equal(lobj_book.NumberOfSheets, lobj_book.NumberOfNames)
    End Sub

    <Fact>
    Public Sub PrintWritesOneWorkbookPerDataSet()
        Dim lcls_info As z0repInfo = lwriteReport("PRINT")
        Assert.True((New z0report).doPrint(lcls_info))
        For llng_set As Short = 1 To 2
            ' strFilenameDst is indexed from 0 while sets count from 1, hence llng_set - 1S; each
            ' file holds one sheet named after its set number.
            Dim lobj_book As HSSFWorkbook = lopenBook(lcls_info.strFilenameDst(llng_set - 1S))
            Assert.Equal(1, lobj_book.NumberOfSheets)
            lassertPage(lobj_book.GetSheet(CStr(llng_set)), llng_set)
        Next
    End Sub

    <Fact>
    Public Sub PrintSetAndPreviewPutAllDataSetsInOneWorkbook()
        ' SET and PREVIEW each write both data sets and expect them as sheets 1 and 2, in that
        ' order, of the first output workbook.
        For Each lstr_mode As String In {"SET", "PREVIEW"}
            Dim lcls_info As z0repInfo = lwriteReport(lstr_mode)
            If lstr_mode = "SET" Then
                Assert.True((New z0report).doPrintSet(lcls_info))
            Else
                Assert.True((New z0report).doPreview(lcls_info))
            End If
            Dim lobj_book As HSSFWorkbook = lopenBook(lcls_info.strFilenameDst(0))
            Assert.Equal({"1", "2"}, {lobj_book.GetSheetName(0), lobj_book.GetSheetName(1)})
            lassertPage(lobj_book.GetSheet("1"), 1)
            lassertPage(lobj_book.GetSheet("2"), 2)
        Next
    End Sub

    <Fact>
    Public Sub MissingTemplateSheetFailsTheReport()
        Dim lcls_rep As New z0report
        Dim lcls_info As New z0repInfo
        Assert.True(lcls_rep.initReport(lcls_info, "KSPTEST"))
        Assert.True(lcls_rep.setFilename(lcls_info, "MISSING"))
        Assert.True(lcls_rep.openDat(lcls_info))
        Assert.True(lcls_rep.putCmdNewPage(lcls_info, "NOSHEET"))
        Assert.True(lcls_rep.putCmdSetValue(lcls_info, 1, 1, "x"))
        lcls_rep.closeDat(lcls_info)
        Dim lbln_result As Boolean = True
        ' All three output modes are run on the same data, and each must fail on the unknown sheet
        ' name with a message naming it.
        For Each lobj_run As Func(Of Boolean) In {Function() lcls_rep.doPrint(lcls_info), Function() lcls_rep.doPrintSet(lcls_info),
                                                  Function() lcls_rep.doPreview(lcls_info)}
            closeMessagesDuring(Sub() lbln_result = lobj_run())
            Assert.False(lbln_result)
            Assert.Contains("NOSHEET", gvcol_messages(0))
            ' the workbooks are closed and the application ended
            Assert.Null(lcls_info.objSrc)
            Assert.Null(lcls_info.objDst)
            Assert.Null(lcls_info.udtApp.objApp)
        Next
    End Sub

    ' The program object that z0repTool calls back: the report id.
    Public Class ReportProgram
        Public Function getPid() As String
            Return "KSPTEST"
        End Function
    End Class

    <Fact>
    Public Sub ScriptPrintsRowsWithKeyBreaks()
        Dim lcls_tool As New z0repTool
        ' The parameter string Sales:0 is what puts Sales in A1 and in the center header.
        lcls_tool.setParameters("Sales:0")
        ' Listing the files before and after the run singles out the one KSPTEST_*.xls this run
        ' wrote, whatever earlier runs left in the report folder.
        Dim lstr_before() As String = IO.Directory.GetFiles("report", "KSPTEST_*.xls")
        Assert.True(lcls_tool.doPrint(New ReportProgram), lcls_tool.getLastError())
        Assert.Equal(1, lcls_tool.getSheetCount())
        Dim lstr_file As String = IO.Directory.GetFiles("report", "KSPTEST_*.xls").Except(lstr_before).Single()
        Dim lobj_sheet As ISheet = lopenBook(lstr_file).GetSheet("1")
        Assert.Equal("Sales", lcell(lobj_sheet, 1, 1))
        Assert.Equal("Sales", lobj_sheet.Header.Center)
        Assert.Equal("KSP", lobj_sheet.Footer.Right)
        Dim lstr_lines As New List(Of String)
        For llng_row As Integer = 3 To 9
            lstr_lines.Add(String.Join("|", Enumerable.Range(1, 4).Select(Function(c) lcell(lobj_sheet, llng_row, c))))
        Next
        ' Rows 3 to 9 hold a key row for each group, its detail lines and a subtotal after it: 350
        ' is 100 + 250, and 1,200 shows the cell's grouping format.
        Assert.Equal({"A|||", "|001|apple|100", "|002|orange|250", "||subtotal|350",
                      "B|||", "|003|melon|1,200", "||subtotal|1,200"}, lstr_lines)
        Assert.True(lobj_sheet.IsRowBroken(3))
        ' a zero divisor fails the script instead of raising
        Assert.False(lcls_tool.doPrint(New ReportProgram, "DivZero"))
        Assert.Contains("div", lcls_tool.getLastError())
    End Sub

End Class
