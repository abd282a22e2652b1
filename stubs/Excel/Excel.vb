' Stand-in for Excel, a host program that can't be had here. CreateObject("Excel.Application")
' finds Application by its ProgId. Only the object-model members that z0xls calls are here; the
' workbook work is handed to NPOI (HSSF, .xls). The printer is a device: PrintOut prints nothing.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

<ProgId("Excel.Application")>
Public Class Application
    Private lvcol_books As New List(Of Workbook)
    Friend lvobj_clipboard As Range

    ''' <summary>
    ''' Visible and DisplayAlerts are only stored in this stub and change nothing. In Excel they
    ''' show or hide the window and turn prompts on or off.
    ''' </summary>
    Public Property Visible As Boolean
    Public Property DisplayAlerts As Boolean
    Public Property ActiveWorkbook As Workbook

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return New Workbooks(Me)
        End Get
    End Property

    ' Setting False empties the clipboard, as after a paste.
    Public Property CutCopyMode As Boolean
        Get
            Return lvobj_clipboard IsNot Nothing
        End Get
        Set(ByVal value As Boolean)
            If Not value Then lvobj_clipboard = Nothing
        End Set
    End Property

    Friend Function addBook(ByVal vpobj_book As HSSFWorkbook, ByVal vpstr_file As String) As Workbook
        Dim lobj_book As New Workbook(Me, vpobj_book, vpstr_file)
        lvcol_books.Add(lobj_book)
        ActiveWorkbook = lobj_book
        Return lobj_book
    End Function

    Friend Sub removeBook(ByVal vpobj_book As Workbook)
        lvcol_books.Remove(vpobj_book)
        If ActiveWorkbook Is vpobj_book Then ActiveWorkbook = Nothing
    End Sub

    ''' <summary>
    ''' Quit here only forgets the open workbooks, while Excel closes them and ends its process.
    ''' </summary>
    Public Sub Quit()
        lvcol_books.Clear()
        ActiveWorkbook = Nothing
    End Sub
End Class

Public Class Workbooks
    Private lvobj_app As Application

    Friend Sub New(ByVal vpobj_app As Application)
        lvobj_app = vpobj_app
    End Sub

    ' A .csv file becomes a one-sheet workbook: quoted fields are text, others numbers where
    ' they read as numbers.
    Public Function Open(ByVal Filename As String) As Workbook
        Dim lobj_book As HSSFWorkbook
        If Path.GetExtension(Filename).ToLower = ".csv" Then
            lobj_book = New HSSFWorkbook
            Dim lobj_sheet As ISheet = lobj_book.CreateSheet(Path.GetFileNameWithoutExtension(Filename))
            Dim llng_row As Integer = 0
            For Each lstr_line As String In File.ReadAllLines(Filename, Text.Encoding.Default)
                Dim lobj_row As IRow = lobj_sheet.CreateRow(llng_row)
                Dim llng_col As Integer = 0
                For Each lobj_field As KeyValuePair(Of String, Boolean) In splitCsv(lstr_line)
                    If lobj_field.Key <> "" Then
                        If Not lobj_field.Value AndAlso IsNumeric(lobj_field.Key) Then
                            lobj_row.CreateCell(llng_col).SetCellValue(CDbl(lobj_field.Key))
                        Else
                            lobj_row.CreateCell(llng_col).SetCellValue(lobj_field.Key)
                        End If
                    End If
                    llng_col += 1
                Next
                llng_row += 1
            Next
        Else
            Using lobj_stream As New FileStream(Filename, FileMode.Open, FileAccess.Read)
                lobj_book = New HSSFWorkbook(lobj_stream)
            End Using
        End If
        Return lvobj_app.addBook(lobj_book, Filename)
    End Function

    ' Fields of one csv line, each with True when it was quoted.
    Private Function splitCsv(ByVal vpstr_line As String) As List(Of KeyValuePair(Of String, Boolean))
        Dim lcol_fields As New List(Of KeyValuePair(Of String, Boolean))
        Dim lobj_field As New Text.StringBuilder
        Dim lbln_quoted As Boolean = False
        Dim lbln_inquote As Boolean = False
        Dim i As Integer = 0
        Do While i < vpstr_line.Length
            Dim lchr As Char = vpstr_line(i)
            If lbln_inquote Then
                If lchr = """"c AndAlso i + 1 < vpstr_line.Length AndAlso vpstr_line(i + 1) = """"c Then
                    lobj_field.Append(""""c)
                    i += 1
                ElseIf lchr = """"c Then
                    lbln_inquote = False
                Else
                    lobj_field.Append(lchr)
                End If
            ElseIf lchr = """"c Then
                lbln_inquote = True
                lbln_quoted = True
            ElseIf lchr = ","c Then
                lcol_fields.Add(New KeyValuePair(Of String, Boolean)(lobj_field.ToString, lbln_quoted))
                lobj_field.Clear()
                lbln_quoted = False
            Else
                lobj_field.Append(lchr)
            End If
            i += 1
        Loop
        lcol_fields.Add(New KeyValuePair(Of String, Boolean)(lobj_field.ToString, lbln_quoted))
        Return lcol_fields
    End Function
End Class

Public Class Workbook
    Friend lvobj_app As Application
    Friend lvobj_book As HSSFWorkbook
    Private lvstr_file As String
    ' styles made here from other styles: key "source workbook|style index|change"
    Private lvcol_styles As New Dictionary(Of String, ICellStyle)

    Friend Sub New(ByVal vpobj_app As Application, ByVal vpobj_book As HSSFWorkbook, ByVal vpstr_file As String)
        lvobj_app = vpobj_app
        lvobj_book = vpobj_book
        lvstr_file = vpstr_file
    End Sub

    ' A sheet by name or by 1-based number.
    Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
        Get
            Dim lobj_sheet As ISheet
            If TypeOf Index Is String Then
                lobj_sheet = lvobj_book.GetSheet(CStr(Index))
            ElseIf CInt(Index) >= 1 And CInt(Index) <= lvobj_book.NumberOfSheets Then
                lobj_sheet = lvobj_book.GetSheetAt(CInt(Index) - 1)
            End If
            If lobj_sheet Is Nothing Then Throw New ArgumentException("Subscript out of range: sheet " & CStr(Index))
            Return New Worksheet(Me, lobj_sheet)
        End Get
    End Property

    ''' <summary>
    ''' FileFormat is ignored, and the workbook is always written in HSSF .xls form. Excel writes
    ''' the format that FileFormat names.
    ''' </summary>
    Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
        Using lobj_stream As New FileStream(Filename, FileMode.Create, FileAccess.Write)
            lvobj_book.Write(lobj_stream)
        End Using
        lvstr_file = Filename
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Boolean = False)
        If SaveChanges Then SaveAs(lvstr_file)
        lvobj_app.removeBook(Me)
    End Sub

    Public Sub PrintOut()
    End Sub

    ' The style of this workbook that is vpobj_style (of any workbook) changed by vpobj_change.
    Friend Function getStyle(ByVal vpobj_style As ICellStyle, ByVal vpobj_fromBook As Workbook, ByVal vpstr_change As String,
                             ByVal vpobj_change As Action(Of ICellStyle)) As ICellStyle
        Dim lstr_key As String = vpobj_fromBook.GetHashCode & "|" & vpobj_style.Index & "|" & vpstr_change
        Dim lobj_style As ICellStyle = Nothing
        If vpobj_fromBook Is Me And vpstr_change = "" Then Return vpobj_style
        If Not lvcol_styles.TryGetValue(lstr_key, lobj_style) Then
            lobj_style = lvobj_book.CreateCellStyle()
            lobj_style.CloneStyleFrom(vpobj_style)
            If vpobj_change IsNot Nothing Then vpobj_change(lobj_style)
            lvcol_styles(lstr_key) = lobj_style
        End If
        Return lobj_style
    End Function
End Class

Public Class Worksheet
    Friend lvobj_book As Workbook
    Friend lvobj_sheet As ISheet

    Friend Sub New(ByVal vpobj_book As Workbook, ByVal vpobj_sheet As ISheet)
        lvobj_book = vpobj_book
        lvobj_sheet = vpobj_sheet
    End Sub

    Public Property Name As String
        Get
            Return lvobj_sheet.SheetName
        End Get
        Set(ByVal value As String)
            lvobj_book.lvobj_book.SetSheetName(lvobj_book.lvobj_book.GetSheetIndex(lvobj_sheet), value)
        End Set
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return lvobj_book.lvobj_book.GetSheetIndex(lvobj_sheet) + 1
        End Get
    End Property

    ' With no place given the copy becomes a new workbook; else it goes before or after a sheet.
    ' Each sheet keeps its own print area, the copy that of its source sheet.
    Public Sub Copy(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        Dim lobj_app As Application = lvobj_book.lvobj_app
        Dim lcol_areas As Dictionary(Of String, String)
        If Before Is Nothing And After Is Nothing Then
            Dim lobj_new As HSSFWorkbook
            Using lobj_stream As New MemoryStream
                lvobj_book.lvobj_book.Write(lobj_stream)
                lobj_stream.Position = 0
                lobj_new = New HSSFWorkbook(lobj_stream)
            End Using
            lcol_areas = takePrintAreas(lobj_new)
            For i As Integer = lobj_new.NumberOfSheets - 1 To 0 Step -1
                If i <> Index - 1 Then lobj_new.RemoveSheetAt(i)
            Next
            putPrintAreas(lobj_new, lcol_areas)
            lobj_app.addBook(lobj_new, Nothing)
            Exit Sub
        End If
        Dim lobj_place As Worksheet = If(After, Before)
        Dim lobj_dest As HSSFWorkbook = lobj_place.lvobj_book.lvobj_book
        Dim lstr_area As String = lvobj_book.lvobj_book.GetPrintArea(Index - 1)
        lcol_areas = takePrintAreas(lobj_dest)
        Dim lstr_name As String = Name
        Dim llng_no As Integer = 2
        Do While lobj_dest.GetSheet(lstr_name) IsNot Nothing
            lstr_name = Name & " (" & llng_no & ")"
            llng_no += 1
        Loop
        If lobj_dest Is lvobj_book.lvobj_book Then
            lobj_dest.CloneSheet(Index - 1)
            lobj_dest.SetSheetName(lobj_dest.NumberOfSheets - 1, lstr_name)
        Else
            CType(lvobj_sheet, HSSFSheet).CopyTo(lobj_dest, lstr_name, True, True)
        End If
        lobj_dest.SetSheetOrder(lstr_name, lobj_place.Index - 1 + If(After Is Nothing, 0, 1))
        If lstr_area IsNot Nothing Then lcol_areas(lstr_name) = Regex.Replace(lstr_area, "[^,]*!", "")
        putPrintAreas(lobj_dest, lcol_areas)
        lobj_app.ActiveWorkbook = lobj_place.lvobj_book
    End Sub

    ' NPOI keeps print areas as names by sheet number, which removing, cloning and moving sheets
    ' do not follow: Copy takes them out first (by sheet name, ranges without the sheet) and puts
    ' them back after.
    Private Shared Function takePrintAreas(ByVal vpobj_book As HSSFWorkbook) As Dictionary(Of String, String)
        Dim lcol_areas As New Dictionary(Of String, String)
        For i As Integer = vpobj_book.NumberOfNames - 1 To 0 Step -1
            Dim lobj_name As IName = vpobj_book.GetNameAt(i)
            If lobj_name.NameName = "Print_Area" Then
                lcol_areas(vpobj_book.GetSheetName(lobj_name.SheetIndex)) = Regex.Replace(lobj_name.RefersToFormula, "[^,]*!", "")
                vpobj_book.RemoveName(i)
            End If
        Next
        Return lcol_areas
    End Function

    Private Shared Sub putPrintAreas(ByVal vpobj_book As HSSFWorkbook, ByVal vpcol_areas As Dictionary(Of String, String))
        For Each lobj_area As KeyValuePair(Of String, String) In vpcol_areas
            Dim llng_index As Integer = vpobj_book.GetSheetIndex(lobj_area.Key)
            If llng_index >= 0 Then vpobj_book.SetPrintArea(llng_index, lobj_area.Value)
        Next
    End Sub

    ' One cell, or with no arguments every cell of the sheet.
    Public Function Cells(Optional ByVal Row As Integer = 0, Optional ByVal Column As Integer = 0) As Range
        If Row = 0 Then Return New Range(Me, 1, 1, 65536, 256)
        Return New Range(Me, Row, Column, Row, Column)
    End Function

    Public Function Range(ByVal Cell1 As Range, ByVal Cell2 As Range) As Range
        Return New Range(Me, Math.Min(Cell1.Row, Cell2.Row), Math.Min(Cell1.Column, Cell2.Column),
                         Math.Max(Cell1.lvlng_row2, Cell2.lvlng_row2), Math.Max(Cell1.lvlng_col2, Cell2.lvlng_col2))
    End Function

    ' From A1 to the last cell in use (A1 on an empty sheet).
    Public ReadOnly Property UsedRange As Range
        Get
            ' This stub always starts at A1, while Excel's UsedRange begins at the first used
            ' cell, which need not be A1.
            Dim lobj_last As Range = Cells.SpecialCells(11)
            Return New Range(Me, 1, 1, lobj_last.Row, lobj_last.Column)
        End Get
    End Property

    Public ReadOnly Property PageSetup As PageSetup
        Get
            Return New PageSetup(lvobj_sheet)
        End Get
    End Property

    Public ReadOnly Property HPageBreaks As PageBreaks
        Get
            Return New PageBreaks(lvobj_sheet, True)
        End Get
    End Property

    Public ReadOnly Property VPageBreaks As PageBreaks
        Get
            Return New PageBreaks(lvobj_sheet, False)
        End Get
    End Property
End Class

Public Class Range
    Friend lvobj_ws As Worksheet
    Friend lvlng_row1, lvlng_col1, lvlng_row2, lvlng_col2 As Integer

    Friend Sub New(ByVal vpobj_ws As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
        lvobj_ws = vpobj_ws
        lvlng_row1 = r1 : lvlng_col1 = c1 : lvlng_row2 = r2 : lvlng_col2 = c2
    End Sub

    Public ReadOnly Property Row As Integer
        Get
            Return lvlng_row1
        End Get
    End Property

    Public ReadOnly Property Column As Integer
        Get
            Return lvlng_col1
        End Get
    End Property

    Friend Function getCell(ByVal r As Integer, ByVal c As Integer) As ICell
        Dim lobj_row As IRow = lvobj_ws.lvobj_sheet.GetRow(r - 1)
        If lobj_row Is Nothing Then lobj_row = lvobj_ws.lvobj_sheet.CreateRow(r - 1)
        Dim lobj_cell As ICell = lobj_row.GetCell(c - 1)
        If lobj_cell Is Nothing Then lobj_cell = lobj_row.CreateCell(c - 1)
        Return lobj_cell
    End Function

    ' Existing cells of the range, each with its 1-based row and column.
    Friend Iterator Function existingCells() As IEnumerable(Of ICell)
        For r As Integer = lvlng_row1 To Math.Min(lvlng_row2, lvobj_ws.lvobj_sheet.LastRowNum + 1)
            Dim lobj_row As IRow = lvobj_ws.lvobj_sheet.GetRow(r - 1)
            If lobj_row IsNot Nothing Then
                For Each lobj_cell As ICell In lobj_row.Cells
                    If lobj_cell.ColumnIndex + 1 >= lvlng_col1 And lobj_cell.ColumnIndex + 1 <= lvlng_col2 Then Yield lobj_cell
                Next
            End If
        Next
    End Function

    ' Text typed into Excel: numbers become numbers.
    Public Property Value As Object
        Get
            Dim lobj_cell As ICell = getCell(lvlng_row1, lvlng_col1)
            Select Case lobj_cell.CellType
                Case CellType.Numeric : Return lobj_cell.NumericCellValue
                Case CellType.Boolean : Return lobj_cell.BooleanCellValue
                Case Else : Return lobj_cell.StringCellValue
            End Select
        End Get
        Set(ByVal value As Object)
            For r As Integer = lvlng_row1 To lvlng_row2
                For c As Integer = lvlng_col1 To lvlng_col2
                    Dim lobj_cell As ICell = getCell(r, c)
                    If value Is Nothing OrElse CStr(value) = "" Then
                        lobj_cell.SetCellType(CellType.Blank)
                    ElseIf IsNumeric(value) Then
                        lobj_cell.SetCellValue(CDbl(value))
                    Else
                        lobj_cell.SetCellValue(CStr(value))
                    End If
                Next
            Next
        End Set
    End Property

    Public WriteOnly Property Formula As String
        Set(ByVal value As String)
            ' Only the first cell of the range gets the formula, and text without a leading "=" is
            ' still set as a formula. Excel sets every cell of the range and stores such text as a
            ' constant.
            getCell(lvlng_row1, lvlng_col1).SetCellFormula(value.TrimStart("="c))
        End Set
    End Property

    Public ReadOnly Property Borders(ByVal Index As Integer) As Border
        Get
            Return New Border(Me, Index)
        End Get
    End Property

    Public ReadOnly Property EntireRow As Range
        Get
            Return New Range(lvobj_ws, lvlng_row1, 1, lvlng_row2, 256)
        End Get
    End Property

    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(lvobj_ws, 1, lvlng_col1, 65536, lvlng_col2)
        End Get
    End Property

    ' 11 (xlCellTypeLastCell): the cell at the last used row and column.
    Public Function SpecialCells(ByVal Type As Integer) As Range
        ' The Type argument is ignored, and every value gives the last cell. Excel returns the
        ' cells of the type asked for.
        Dim llng_col As Integer = 1
        For Each lobj_row As IRow In lvobj_ws.lvobj_sheet
            llng_col = Math.Max(llng_col, lobj_row.LastCellNum)
        Next
        Dim llng_row As Integer = lvobj_ws.lvobj_sheet.LastRowNum + 1
        Return New Range(lvobj_ws, llng_row, llng_col, llng_row, llng_col)
    End Function

    Public Sub AutoFit()
        Dim lobj_last As Range = lvobj_ws.Cells.SpecialCells(11)
        For c As Integer = lvlng_col1 To Math.Min(lvlng_col2, lobj_last.Column)
            lvobj_ws.lvobj_sheet.AutoSizeColumn(c - 1)
        Next
    End Sub

    ' With a destination, values and formats go there at once; without, the range waits on the
    ' clipboard for PasteSpecial.
    Public Sub Copy(Optional ByVal Destination As Range = Nothing)
        If Destination Is Nothing Then
            lvobj_ws.lvobj_book.lvobj_app.lvobj_clipboard = Me
        Else
            Destination.pasteFrom(Me, True, False)
        End If
    End Sub

    ' -4122 (xlPasteFormats) pastes formats only; anything else values and formats.
    Public Sub PasteSpecial(Optional ByVal Paste As Integer = -4104, Optional ByVal Transpose As Boolean = False)
        pasteFrom(lvobj_ws.lvobj_book.lvobj_app.lvobj_clipboard, Paste <> -4122, Transpose)
    End Sub

    ' A destination that is a whole multiple of the source repeats it; else it is pasted once.
    Friend Sub pasteFrom(ByVal vpobj_src As Range, ByVal vpbln_values As Boolean, ByVal vpbln_transpose As Boolean)
        Dim llng_height As Integer = vpobj_src.lvlng_row2 - vpobj_src.lvlng_row1 + 1
        Dim llng_width As Integer = vpobj_src.lvlng_col2 - vpobj_src.lvlng_col1 + 1
        If vpbln_transpose Then
            Dim llng_swap As Integer = llng_height : llng_height = llng_width : llng_width = llng_swap
        End If
        Dim llng_dsth As Integer = lvlng_row2 - lvlng_row1 + 1
        Dim llng_dstw As Integer = lvlng_col2 - lvlng_col1 + 1
        Dim llng_tilesh As Integer = If(llng_dsth Mod llng_height = 0, llng_dsth \ llng_height, 1)
        Dim llng_tilesw As Integer = If(llng_dstw Mod llng_width = 0, llng_dstw \ llng_width, 1)
        Dim lobj_book As Workbook = lvobj_ws.lvobj_book
        ' Only cells that exist in the source are pasted, so empty source cells leave the
        ' destination cells as they were. An Excel paste would clear them.
        For Each lobj_src As ICell In vpobj_src.existingCells().ToList
            Dim llng_dr As Integer = lobj_src.RowIndex + 1 - vpobj_src.lvlng_row1
            Dim llng_dc As Integer = lobj_src.ColumnIndex + 1 - vpobj_src.lvlng_col1
            If vpbln_transpose Then
                Dim llng_swap As Integer = llng_dr : llng_dr = llng_dc : llng_dc = llng_swap
            End If
            Dim lobj_style As ICellStyle = lobj_book.getStyle(lobj_src.CellStyle, vpobj_src.lvobj_ws.lvobj_book, "", Nothing)
            For i As Integer = 0 To llng_tilesh - 1
                For j As Integer = 0 To llng_tilesw - 1
                    Dim lobj_dst As ICell = getCell(lvlng_row1 + i * llng_height + llng_dr, lvlng_col1 + j * llng_width + llng_dc)
                    lobj_dst.CellStyle = lobj_style
                    If vpbln_values Then
                        Select Case lobj_src.CellType
                            Case CellType.Numeric : lobj_dst.SetCellValue(lobj_src.NumericCellValue)
                            Case CellType.String : lobj_dst.SetCellValue(lobj_src.StringCellValue)
                            Case CellType.Boolean : lobj_dst.SetCellValue(lobj_src.BooleanCellValue)
                            Case CellType.Formula : lobj_dst.SetCellFormula(lobj_src.CellFormula)
                            Case Else : lobj_dst.SetCellType(CellType.Blank)
                        End Select
                    End If
                Next
            Next
        Next
    End Sub
End Class

' One line of a range's borders: 7 left, 8 top, 9 bottom, 10 right edge, 11 inside vertical,
' 12 inside horizontal. Each property set draws the line again with the values set so far.
Public Class Border
    Private lvobj_range As Range
    Private lvlng_index As Integer
    Private lvlng_linestyle As Integer = 1
    Private lvlng_weight As Integer = 2
    Private lvlng_colorindex As Integer = -4105

    Friend Sub New(ByVal vpobj_range As Range, ByVal vplng_index As Integer)
        lvobj_range = vpobj_range
        lvlng_index = vplng_index
    End Sub

    Public WriteOnly Property LineStyle As Integer
        Set(ByVal value As Integer)
            lvlng_linestyle = value
            draw()
        End Set
    End Property

    Public WriteOnly Property Weight As Integer
        Set(ByVal value As Integer)
            lvlng_weight = value
            draw()
        End Set
    End Property

    Public WriteOnly Property ColorIndex As Integer
        Set(ByVal value As Integer)
            lvlng_colorindex = value
            draw()
        End Set
    End Property

    Private Function borderStyle() As BorderStyle
        Select Case lvlng_linestyle
            Case -4142 : Return NPOI.SS.UserModel.BorderStyle.None
            Case -4119 : Return NPOI.SS.UserModel.BorderStyle.Double
            Case -4118 : Return If(lvlng_weight = -4138, NPOI.SS.UserModel.BorderStyle.MediumDashDotDot, NPOI.SS.UserModel.BorderStyle.Dotted)
            Case -4115 : Return If(lvlng_weight = -4138, NPOI.SS.UserModel.BorderStyle.MediumDashed, NPOI.SS.UserModel.BorderStyle.Dashed)
        End Select
        Select Case lvlng_weight
            Case 1 : Return NPOI.SS.UserModel.BorderStyle.Hair
            Case -4138 : Return NPOI.SS.UserModel.BorderStyle.Medium
            Case 4 : Return NPOI.SS.UserModel.BorderStyle.Thick
        End Select
        Return NPOI.SS.UserModel.BorderStyle.Thin
    End Function

    Private Sub draw()
        Dim lobj_style As BorderStyle = borderStyle()
        ' Excel's palette index n is HSSF's n + 7; automatic is 64.
        Dim lint_color As Short = If(lvlng_colorindex > 0, CShort(lvlng_colorindex + 7), CShort(64))
        Dim lobj_book As Workbook = lvobj_range.lvobj_ws.lvobj_book
        With lvobj_range
            For r As Integer = .lvlng_row1 To .lvlng_row2
                For c As Integer = .lvlng_col1 To .lvlng_col2
                    Dim lstr_side As String = ""
                    Select Case lvlng_index
                        Case 7 : If c = .lvlng_col1 Then lstr_side = "L"
                        Case 8 : If r = .lvlng_row1 Then lstr_side = "T"
                        Case 9 : If r = .lvlng_row2 Then lstr_side = "B"
                        Case 10 : If c = .lvlng_col2 Then lstr_side = "R"
                        Case 11 : If c > .lvlng_col1 Then lstr_side = "L"
                        Case 12 : If r > .lvlng_row1 Then lstr_side = "T"
                    End Select
                    If lstr_side <> "" Then
                        Dim lobj_cell As ICell = .getCell(r, c)
                        lobj_cell.CellStyle = lobj_book.getStyle(lobj_cell.CellStyle, lobj_book, lstr_side & lobj_style & "/" & lint_color,
                            Sub(s)
                                Select Case lstr_side
                                    Case "L" : s.BorderLeft = lobj_style : s.LeftBorderColor = lint_color
                                    Case "T" : s.BorderTop = lobj_style : s.TopBorderColor = lint_color
                                    Case "B" : s.BorderBottom = lobj_style : s.BottomBorderColor = lint_color
                                    Case "R" : s.BorderRight = lobj_style : s.RightBorderColor = lint_color
                                End Select
                            End Sub)
                    End If
                Next
            Next
        End With
    End Sub
End Class

Public Class PageSetup
    Private lvobj_sheet As ISheet

    Friend Sub New(ByVal vpobj_sheet As ISheet)
        lvobj_sheet = vpobj_sheet
    End Sub

    Public WriteOnly Property LeftHeader As String
        Set(ByVal value As String)
            lvobj_sheet.Header.Left = value
        End Set
    End Property
    Public WriteOnly Property CenterHeader As String
        Set(ByVal value As String)
            lvobj_sheet.Header.Center = value
        End Set
    End Property
    Public WriteOnly Property RightHeader As String
        Set(ByVal value As String)
            lvobj_sheet.Header.Right = value
        End Set
    End Property
    Public WriteOnly Property LeftFooter As String
        Set(ByVal value As String)
            lvobj_sheet.Footer.Left = value
        End Set
    End Property
    Public WriteOnly Property CenterFooter As String
        Set(ByVal value As String)
            lvobj_sheet.Footer.Center = value
        End Set
    End Property
    Public WriteOnly Property RightFooter As String
        Set(ByVal value As String)
            lvobj_sheet.Footer.Right = value
        End Set
    End Property

    Public WriteOnly Property FirstPageNumber As Integer
        Set(ByVal value As Integer)
            lvobj_sheet.PrintSetup.UsePage = True
            lvobj_sheet.PrintSetup.PageStart = CShort(value)
        End Set
    End Property
End Class

Public Class PageBreaks
    Private lvobj_sheet As ISheet
    Private lvbln_rows As Boolean

    Friend Sub New(ByVal vpobj_sheet As ISheet, ByVal vpbln_rows As Boolean)
        lvobj_sheet = vpobj_sheet
        lvbln_rows = vpbln_rows
    End Sub

    ' A break before the given cell's row (or column); HSSF counts the row above it, 0-based.
    Public Sub Add(ByVal Before As Range)
        If lvbln_rows Then
            lvobj_sheet.SetRowBreak(Before.Row - 2)
        Else
            lvobj_sheet.SetColumnBreak(Before.Column - 2)
        End If
    End Sub
End Class
