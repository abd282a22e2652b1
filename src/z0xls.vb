Option Strict Off
Option Explicit On

''' <summary>
''' Excel automation for z0report. The application is created late-bound with
''' CreateObject("Excel.Application") and kept in the report's z0xlsInfo. Sheets are addressed by
''' name. Each call returns True when done; a failure raises, and z0report's handler reports it.
''' </summary>
Public Class z0xls

    Private Const LC_CLASS_NAME As String = "z0xls"

    '----------------------------------------------------------------------------------------------------
    '   Excel constants
    '----------------------------------------------------------------------------------------------------
    Private Const xlWorkbookNormal As Integer = -4143          ' .xls
    ''' <summary>
    ''' Values of Excel's enumerations, declared here because Excel is bound late and its named
    ''' constants are not available to the code.
    ''' </summary>
    Private Const xlPasteAll As Integer = -4104
    Private Const xlPasteFormats As Integer = -4122
    Private Const xlCellTypeLastCell As Integer = 11
    Private Const xlEdgeLeft As Integer = 7
    Private Const xlEdgeTop As Integer = 8
    Private Const xlEdgeBottom As Integer = 9
    Private Const xlEdgeRight As Integer = 10
    Private Const xlInsideVertical As Integer = 11
    Private Const xlInsideHorizontal As Integer = 12

    '----------------------------------------------------------------------------------------------------
    '   Name:    sInit
    '   Desc:    Start Excel, hidden and without alerts
    '----------------------------------------------------------------------------------------------------
    Public Function sInit(ByRef rPudtApp As z0xlsInfo) As Boolean
        ' Starts a new Excel instance through its ProgId. Every later call that uses objApp
        ' depends on this having run first, and on sTerm not having run since.
        rPudtApp.objApp = CreateObject("Excel.Application")
        rPudtApp.objApp.Visible = False
        ' With alerts off, Excel asks no questions: sSaveFile overwrites an existing file without
        ' a prompt, and no dialog can stall the hidden instance.
        rPudtApp.objApp.DisplayAlerts = False
        sInit = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sShow
    '   Desc:    Show Excel
    '----------------------------------------------------------------------------------------------------
    Public Function sShow(ByRef rPudtApp As z0xlsInfo) As Boolean
        ' Used when the report should stay open for the user. It is typically followed by sTerm
        ' with vPblnQuit False, so the visible Excel keeps running.
        rPudtApp.objApp.Visible = True
        sShow = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sTerm
    '   Desc:    Quit Excel when asked, and release it
    '----------------------------------------------------------------------------------------------------
    Public Function sTerm(ByRef rPudtApp As z0xlsInfo, ByVal vPblnQuit As Boolean) As Boolean
        ' With vPblnQuit False, Excel and its open workbooks keep running after the reference is
        ' dropped. This is the case for a report left on screen after sShow.
        If vPblnQuit Then
            rPudtApp.objApp.Quit()
        End If
        ' The reference is cleared in both cases, so any later call that touches objApp fails
        ' until sInit runs again.
        rPudtApp.objApp = Nothing
        sTerm = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sOpenFile / sCloseFile / sSaveFile / sPrintFile
    '   Desc:    Open a workbook; close it without saving; save it as .xls (overwrite); print it
    '----------------------------------------------------------------------------------------------------
    Public Function sOpenFile(ByRef rPudtApp As z0xlsInfo, ByRef rPobjBook As Object, ByVal vPstrFile As String) As Boolean
        ' The opened workbook is handed back through rPobjBook. The caller passes it as rPobjDst
        ' or rPobjSrc to the other methods, and finally to sCloseFile.
        rPobjBook = rPudtApp.objApp.Workbooks.Open(vPstrFile)
        sOpenFile = True
    End Function

    Public Function sCloseFile(ByRef rPudtApp As z0xlsInfo, ByRef rPobjBook As Object) As Boolean
        ' Unsaved changes are discarded, so sSaveFile must run before this call if the result is
        ' to be kept.
        rPobjBook.Close(SaveChanges:=False)
        rPobjBook = Nothing
        sCloseFile = True
    End Function

    Public Function sSaveFile(ByRef rPudtApp As z0xlsInfo, ByRef rPobjBook As Object, ByVal vPstrFile As String) As Boolean
        ' The format is the Excel 97-2003 workbook whatever extension vPstrFile has. After SaveAs
        ' the workbook refers to the new path.
        rPobjBook.SaveAs(Filename:=vPstrFile, FileFormat:=xlWorkbookNormal)
        sSaveFile = True
    End Function

    Public Function sPrintFile(ByRef rPudtApp As z0xlsInfo, ByRef rPobjBook As Object) As Boolean
        ' Prints every sheet of the workbook to the default printer with the sheets' own page
        ' setup. This includes any headers, footers, breaks and first page number set by the
        ' methods below.
        rPobjBook.PrintOut()
        sPrintFile = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sCopyPage
    '   Desc:    Copy the source sheet behind vPstrAfter and name the copy vPstrNew
    '----------------------------------------------------------------------------------------------------
    Public Function sCopyPage(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrNew As String, _
                              ByVal vPstrAfter As String, ByRef rPobjSrc As Object, ByVal vPstrSrc As String) As Boolean
        Dim objAfter As Object

        ' The anchor sheet is looked up before the copy because its Index after the copy gives the
        ' position of the new sheet. rPobjSrc may be the same workbook as rPobjDst or another open
        ' one.
        objAfter = rPobjDst.Worksheets(vPstrAfter)
        rPobjSrc.Worksheets(vPstrSrc).Copy(After:=objAfter)
        ' The copy is found by position, not by name, because Excel may give it a suffixed name
        ' such as "Sheet (2)". For example, if vPstrAfter is at Index 3, the copy lands at 4 and
        ' is renamed there. The rename fails if vPstrNew is already taken in rPobjDst.
        rPobjDst.Worksheets(objAfter.Index + 1).Name = vPstrNew
        sCopyPage = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sCopyPageNewFile
    '   Desc:    Copy the source sheet into a new workbook and name it vPstrNew
    '----------------------------------------------------------------------------------------------------
    Public Function sCopyPageNewFile(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrNew As String, _
                                     ByRef rPobjSrc As Object, ByVal vPstrSrc As String) As Boolean
        ' Copy with no place given puts the sheet into a new workbook, which Excel makes the
        ' active one.
        rPobjSrc.Worksheets(vPstrSrc).Copy()
        ' The new workbook is taken as the active one, so nothing may activate another workbook
        ' between these two lines. rPobjDst is overwritten, and the caller then owns this workbook
        ' and must save or close it.
        rPobjDst = rPudtApp.objApp.ActiveWorkbook
        ' The new workbook holds only the copied sheet, so it is always number 1.
        rPobjDst.Worksheets(1).Name = vPstrNew
        sCopyPageNewFile = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sPageName
    '   Desc:    Rename a sheet
    '----------------------------------------------------------------------------------------------------
    Public Function sPageName(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrNew As String, ByVal vPstrOld As String) As Boolean
        ' Fails if vPstrOld does not exist, or if vPstrNew is already used by another sheet or is
        ' not a valid sheet name.
        rPobjDst.Worksheets(vPstrOld).Name = vPstrNew
        sPageName = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sImport
    '   Desc:    Put the csv file's data on the sheet from the given cell on
    '----------------------------------------------------------------------------------------------------
    Public Function sImport(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                            ByVal vPlngRow As Integer, ByVal vPlngCol As Integer, ByVal vPstrCsv As String) As Boolean
        Dim objCsv As Object

        ' Excel parses the csv itself, so field types follow Excel's own reading of the file, for
        ' example numbers and dates.
        objCsv = rPudtApp.objApp.Workbooks.Open(vPstrCsv)
        ' UsedRange of the csv sheet is pasted with its top-left at the given cell. For example,
        ' row 3 and column 2 put the first csv field in B3 and the rest to its right and below.
        ' Cells already there are overwritten.
        objCsv.Worksheets(1).UsedRange.Copy(Destination:=rPobjDst.Worksheets(vPstrPage).Cells(vPlngRow, vPlngCol))
        ' The temporary csv workbook is closed unchanged, so the csv file on disk is never
        ' rewritten.
        objCsv.Close(SaveChanges:=False)
        sImport = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sSetFirstPageNumber / sSetValue / sSetFormula / sSetCellsFit
    '----------------------------------------------------------------------------------------------------
    Public Function sSetFirstPageNumber(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, ByVal vPlngNo As Integer) As Boolean
        ' Page numbers printed by the &P code in headers or footers start at vPlngNo. This lets
        ' several sheets or files continue one numbering, for example 11 after a ten-page first
        ' part.
        rPobjDst.Worksheets(vPstrPage).PageSetup.FirstPageNumber = vPlngNo
        sSetFirstPageNumber = True
    End Function

    Public Function sSetValue(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                              ByVal vPlngRow As Integer, ByVal vPlngCol As Integer, ByVal vPstrValue As String) As Boolean
        ' Excel reads the text as if it were typed into the cell, so strings that look like
        ' numbers or dates can be stored as numbers or dates.
        rPobjDst.Worksheets(vPstrPage).Cells(vPlngRow, vPlngCol).Value = vPstrValue
        sSetValue = True
    End Function

    Public Function sSetFormula(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                                ByVal vPlngRow As Integer, ByVal vPlngCol As Integer, ByVal vPstrFormula As String) As Boolean
        ' vPstrFormula is expected with its leading "=", in A1 notation with English function
        ' names, as the Formula property takes it.
        rPobjDst.Worksheets(vPstrPage).Cells(vPlngRow, vPlngCol).Formula = vPstrFormula
        sSetFormula = True
    End Function

    Public Function sSetCellsFit(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String) As Boolean
        ' Every column of the sheet is sized to its widest content. Call it after values are
        ' written, or the widths will not fit the final contents.
        rPobjDst.Worksheets(vPstrPage).Cells.EntireColumn.AutoFit()
        sSetCellsFit = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sSetBorder
    '   Desc:    Draw borders on a range. vPstrLines names the lines, in any order and case:
    '            L left, T top, R right, B bottom edge, V inside vertical, H inside horizontal.
    '----------------------------------------------------------------------------------------------------
    Public Function sSetBorder(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                               ByVal vPlngStartRow As Integer, ByVal vPlngStartCol As Integer, _
                               ByVal vPlngEndRow As Integer, ByVal vPlngEndCol As Integer, _
                               ByVal vPstrLines As String, ByVal vPlngLineStyle As Integer, _
                               ByVal vPlngWeight As Integer, ByVal vPlngColorIndex As Integer) As Boolean
        Dim objSheet As Object
        Dim objRange As Object
        Dim intIndex As Integer
        Dim i As Integer

        objSheet = rPobjDst.Worksheets(vPstrPage)
        ' The two corner cells give the range in any order, because Range spans the rectangle
        ' between them.
        objRange = objSheet.Range(objSheet.Cells(vPlngStartRow, vPlngStartCol), objSheet.Cells(vPlngEndRow, vPlngEndCol))
        ' One border line is set for each letter. For example, "LTRB" draws the four outer edges
        ' and "ltrbvh" a full grid. Unknown letters give intIndex 0 and are skipped, and a
        ' repeated letter only sets the same line again.
        For i = 1 To Len(vPstrLines)
            Select Case UCase(Mid(vPstrLines, i, 1))
                Case "L" : intIndex = xlEdgeLeft
                Case "T" : intIndex = xlEdgeTop
                Case "R" : intIndex = xlEdgeRight
                Case "B" : intIndex = xlEdgeBottom
                Case "V" : intIndex = xlInsideVertical
                Case "H" : intIndex = xlInsideHorizontal
                Case Else : intIndex = 0
            End Select
            If intIndex <> 0 Then
                ' All chosen lines take the same style, weight and colour. These are Excel's
                ' line-style, border-weight and palette colour-index values, passed through
                ' unchanged.
                With objRange.Borders(intIndex)
                    .LineStyle = vPlngLineStyle
                    .Weight = vPlngWeight
                    .ColorIndex = vPlngColorIndex
                End With
            End If
        Next
        sSetBorder = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sSetHeader / sSetFooter
    '   Desc:    vPlngPos 1 left, 2 center, 3 right
    '----------------------------------------------------------------------------------------------------
    Public Function sSetHeader(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                               ByVal vPlngPos As Integer, ByVal vPstrValue As String) As Boolean
        With rPobjDst.Worksheets(vPstrPage).PageSetup
            ' Positions other than 1, 2 or 3 change nothing and still return True. vPstrValue may
            ' contain Excel's header codes such as &P for the page number.
            Select Case vPlngPos
                Case 1 : .LeftHeader = vPstrValue
                Case 2 : .CenterHeader = vPstrValue
                Case 3 : .RightHeader = vPstrValue
            End Select
        End With
        sSetHeader = True
    End Function

    Public Function sSetFooter(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                               ByVal vPlngPos As Integer, ByVal vPstrValue As String) As Boolean
        With rPobjDst.Worksheets(vPstrPage).PageSetup
            ' Same position rule as sSetHeader: any other value of vPlngPos is ignored silently.
            Select Case vPlngPos
                Case 1 : .LeftFooter = vPstrValue
                Case 2 : .CenterFooter = vPstrValue
                Case 3 : .RightFooter = vPstrValue
            End Select
        End With
        sSetFooter = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sVPageBreak / sHPageBreak
    '   Desc:    Page break before the given column / row
    '----------------------------------------------------------------------------------------------------
    Public Function sVPageBreak(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, ByVal vPlngCol As Integer) As Boolean
        With rPobjDst.Worksheets(vPstrPage)
            ' The break goes to the left of column vPlngCol. For example, 5 keeps columns 1 to 4
            ' on one page and starts the next page at column 5.
            .VPageBreaks.Add(Before:=.Cells(1, vPlngCol))
        End With
        sVPageBreak = True
    End Function

    Public Function sHPageBreak(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, ByVal vPlngRow As Integer) As Boolean
        With rPobjDst.Worksheets(vPstrPage)
            ' The break goes above row vPlngRow. For example, 20 ends a page after row 19.
            .HPageBreaks.Add(Before:=.Cells(vPlngRow, 1))
        End With
        sHPageBreak = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sGetLineCount
    '   Desc:    Last used row of the sheet
    '----------------------------------------------------------------------------------------------------
    Public Function sGetLineCount(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String) As Integer
        ' Gives the row of the last cell Excel counts as used, not the number of filled rows.
        ' Formatted empty cells count too, and an empty sheet gives 1.
        sGetLineCount = rPobjDst.Worksheets(vPstrPage).Cells.SpecialCells(xlCellTypeLastCell).Row
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sCopyFormat / sCopyFormatRow / sCopyFormatCol
    '   Desc:    Paste the formats of the source cells, rows or columns of the template sheet. A
    '            destination that is a whole multiple of the source repeats it.
    '----------------------------------------------------------------------------------------------------
    Private Sub lpasteFormats(ByRef rPudtApp As z0xlsInfo, ByVal vPobjFrom As Object, ByVal vPobjTo As Object)
        ' The source range goes to the clipboard, and only its formats are pasted. Source and
        ' destination may be in different workbooks.
        vPobjFrom.Copy()
        vPobjTo.PasteSpecial(Paste:=xlPasteFormats)
        ' Ends copy mode so the range no longer waits on the clipboard and a later paste cannot
        ' pick it up by accident.
        rPudtApp.objApp.CutCopyMode = False
    End Sub

    Public Function sCopyFormat(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                                ByVal vPlngDstStartRow As Integer, ByVal vPlngDstStartCol As Integer, _
                                ByVal vPlngDstEndRow As Integer, ByVal vPlngDstEndCol As Integer, _
                                ByRef rPobjSrc As Object, ByVal vPstrSrc As String, _
                                ByVal vPlngSrcStartRow As Integer, ByVal vPlngSrcStartCol As Integer, _
                                ByVal vPlngSrcEndRow As Integer, ByVal vPlngSrcEndCol As Integer) As Boolean
        Dim objSrc As Object
        Dim objDst As Object

        objSrc = rPobjSrc.Worksheets(vPstrSrc)
        objDst = rPobjDst.Worksheets(vPstrPage)
        ' Corners are given separately for source and destination. For example, source rows 5 to 6
        ' pasted onto rows 10 to 19 repeat the two-row pattern five times, because 10 is a whole
        ' multiple of 2.
        lpasteFormats(rPudtApp, objSrc.Range(objSrc.Cells(vPlngSrcStartRow, vPlngSrcStartCol), objSrc.Cells(vPlngSrcEndRow, vPlngSrcEndCol)), _
                      objDst.Range(objDst.Cells(vPlngDstStartRow, vPlngDstStartCol), objDst.Cells(vPlngDstEndRow, vPlngDstEndCol)))
        sCopyFormat = True
    End Function

    Public Function sCopyFormatRow(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                                   ByVal vPlngDstStartRow As Integer, ByVal vPlngDstEndRow As Integer, _
                                   ByRef rPobjSrc As Object, ByVal vPstrSrc As String, _
                                   ByVal vPlngSrcStartRow As Integer, ByVal vPlngSrcEndRow As Integer) As Boolean
        Dim objSrc As Object
        Dim objDst As Object

        objSrc = rPobjSrc.Worksheets(vPstrSrc)
        objDst = rPobjDst.Worksheets(vPstrPage)
        ' Column 1 only marks the rows, and EntireRow widens both ranges to whole rows, so formats
        ' in every column come along. For example, template rows 2 to 3 onto rows 4 to 23 repeat
        ' ten times.
        lpasteFormats(rPudtApp, objSrc.Range(objSrc.Cells(vPlngSrcStartRow, 1), objSrc.Cells(vPlngSrcEndRow, 1)).EntireRow, _
                      objDst.Range(objDst.Cells(vPlngDstStartRow, 1), objDst.Cells(vPlngDstEndRow, 1)).EntireRow)
        sCopyFormatRow = True
    End Function

    Public Function sCopyFormatCol(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                                   ByVal vPlngDstStartCol As Integer, ByVal vPlngDstEndCol As Integer, _
                                   ByRef rPobjSrc As Object, ByVal vPstrSrc As String, _
                                   ByVal vPlngSrcStartCol As Integer, ByVal vPlngSrcEndCol As Integer) As Boolean
        Dim objSrc As Object
        Dim objDst As Object

        objSrc = rPobjSrc.Worksheets(vPstrSrc)
        objDst = rPobjDst.Worksheets(vPstrPage)
        ' Row 1 only marks the columns, and EntireColumn widens both ranges to whole columns, so
        ' every row's formats come along.
        lpasteFormats(rPudtApp, objSrc.Range(objSrc.Cells(1, vPlngSrcStartCol), objSrc.Cells(1, vPlngSrcEndCol)).EntireColumn, _
                      objDst.Range(objDst.Cells(1, vPlngDstStartCol), objDst.Cells(1, vPlngDstEndCol)).EntireColumn)
        sCopyFormatCol = True
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    sMatrixTransform
    '   Desc:    Copy the title block to the target cell, turned rows to columns when vPlngDirection
    '            is not 0, then clear the copy mode
    '----------------------------------------------------------------------------------------------------
    Public Function sMatrixTransform(ByRef rPudtApp As z0xlsInfo, ByRef rPobjDst As Object, ByVal vPstrPage As String, _
                                     ByVal vPlngTargetStartRow As Integer, ByVal vPlngTargetStartCol As Integer, _
                                     ByVal vPlngTitleStartRow As Integer, ByVal vPlngTitleStartCol As Integer, _
                                     ByVal vPlngTitleEndRow As Integer, ByVal vPlngTitleEndCol As Integer, _
                                     ByVal vPlngDirection As Integer, ByRef rPobjSrc As Object) As Boolean
        Dim objDst As Object

        objDst = rPobjDst.Worksheets(vPstrPage)
        ' The title block is read from the destination sheet itself. Source and target are both on
        ' vPstrPage.
        objDst.Range(objDst.Cells(vPlngTitleStartRow, vPlngTitleStartCol), objDst.Cells(vPlngTitleEndRow, vPlngTitleEndCol)).Copy()
        ' xlPasteAll brings values, formulas and formats. With Transpose, the block is turned, so
        ' a title of 1 row by 4 columns pasted at row 3, column 1 fills rows 3 to 6 of column 1.
        objDst.Cells(vPlngTargetStartRow, vPlngTargetStartCol).PasteSpecial(Paste:=xlPasteAll, Transpose:=(vPlngDirection <> 0))
        ' Ends copy mode as lpasteFormats does, so the clipboard holds nothing after the call.
        rPudtApp.objApp.CutCopyMode = False
        sMatrixTransform = True
    End Function

End Class
