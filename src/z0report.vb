' Builds spreadsheet reports in two phases, with all run state kept in one z0repInfo record. In
' the first phase a caller runs initReport. Then, for each dataset, it calls openDat, writes csv
' rows with putDatLine or putDatLineArray, writes command lines with the putCmd methods, and calls
' closeDat. In the second phase doPrint, doPrintSet or doPreview start the application through
' MclsApp and open the .xls template. They then replay each dataset's command file through
' lcommandLoop and ldispatchCmd, whose handlers act on the output workbook and the template. Every
' step reports an error in a message box and returns False, and the do methods then close whatever
' is still open.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Keeps all per-run state in the z0repInfo passed ByRef to each method, such as paths, file
''' handles, workbook objects, sheet names and the dataset count. The only fields are the three
''' helper objects created with the instance.
''' </summary>
Public Class z0report

    ' Command delimiter for csv data file
    Private Const MC_CMDDELIMITER As String = Chr(8)                          ' Command delimiter in csv file Chrn(8): BS

    ''' <summary>
    ''' Each command name is written verbatim by a putCmd method and matched in ldispatchCmd against
    ''' the upper-cased first field. So each name must stay all upper case and identical on both
    ''' sides, or that command stops the run as unknown.
    ''' </summary>
    Private Const MC_CMD_NEWPAGE As String = "NEWPAGE"                        ' New page creation command
    Private Const MC_CMD_PAGENAME As String = "PAGENAME"                      ' Change page nmae
    Private Const MC_CMD_IMPORT As String = "IMPORT"                          ' Import csv data command
    Private Const MC_CMD_SETFIRSTPAGENUMBER As String = "SETFIRSTPAGENUMBER" ' Set first page number command
    Private Const MC_CMD_SETVALUE As String = "SETVALUE"                      ' Set value command
    Private Const MC_CMD_SETFORMULA As String = "SETFORMULA"                  ' Set formula command
    Private Const MC_CMD_SETBORDER As String = "SETBORDER"                    ' Set border command
    Private Const MC_CMD_SETHEADER As String = "SETHEADER"                    ' Set header command
    Private Const MC_CMD_SETFOOTER As String = "SETFOOTER"                    ' Set footer command
    Private Const MC_CMD_VPAGEBREAK As String = "VPAGEBREAK"                  ' Verticl Page Break command
    Private Const MC_CMD_HPAGEBREAK As String = "HPAGEBREAK"                  ' Horizonal Page Break command
    Private Const MC_CMD_FORMATNORMAL As String = "FORMATNORMAL"              ' Set paste normal format command
    Private Const MC_CMD_FORMATSPECIAL As String = "FORMATSPECIAL"            ' Set paste special format format command
    Private Const MC_CMD_FORMATSPECIALROW As String = "FORMATSPECIALROW"      ' Set paste special format format command
    Private Const MC_CMD_FORMATSPECIALCOL As String = "FORMATSPECIALCOL"      ' Set paste special format format command
    Private Const MC_CMD_SETCELLSFIT As String = "SETCELLSFIT"                ' Set Cells.EntireColumn.AutoFit
    ''' <summary>
    ''' MATRIXTRANSFORM is dispatched like the others, but its writer and handler come at the end of
    ''' the class.
    ''' </summary>
    Private Const MC_CMD_MATRIXTRANSFORM As String = "MATRIXTRANSFORM"        ' Matrix clear and create
    '----------------------------------------------------------------------------------------------------
    '
    '   Class Valiables
    '
    '----------------------------------------------------------------------------------------------------
    Private MclsStr As New z0string
    ''' <summary>
    ''' Every lcmd handler and every application or file wrapper goes through this object, passing
    ''' rPudtRpt.udtApp with each call.
    ''' </summary>
    Private MclsApp As New z0xls
    ''' <summary>
    ''' Read for the configuration paths in initReport, with an empty file argument, and for
    ''' template definitions in getDefString and getDefRange, with the .def path.
    ''' </summary>
    Private MclsIni As New z0property

    '----------------------------------------------------------------------------------------------------
    '
    '   Error Handling Subroutine
    '
    '----------------------------------------------------------------------------------------------------
    Private Sub ErrAction(ByRef rPudtRpt As z0repInfo, ByVal vPstrFuncName As String)
        ' Shows the current Err description and stack trace in a modal message box titled with the
        ' caller's name. The caller then resumes at its exit label, so a failure reaches the user
        ' as a message and the caller as a False return, not as an exception.
        MsgBox(Err.Description & vbCrLf & Err.GetException.StackTrace, vbExclamation, vPstrFuncName)
    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Private Function lgetFilenameDst(ByRef rPudtRpt As z0repInfo, ByVal vPlngDatNo As Integer) As String
        ' Output workbook path for a dataset index. The index is shifted to 1-based and
        ' zero-padded to eight digits, so index 0 ends in _00000001.xls after the path, the file
        ' id and the run stamp from initReport.
        lgetFilenameDst = rPudtRpt.strPathDst & rPudtRpt.getFileId() & "_" & rPudtRpt.strSID & "_" & _
                VB6.Format(vPlngDatNo + 1, "00000000") & ".xls"
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Private Function lgetFilenameSrc(ByRef rPudtRpt As z0repInfo) As String
        ' Template workbook, named by the report id alone, so every run of the same report reads
        ' the same file.
        lgetFilenameSrc = rPudtRpt.strPathSrc & rPudtRpt.strPID & ".xls"
    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Private Function lgetFilenameDef(ByRef rPudtRpt As z0repInfo) As String
        ' Definition file beside the template with the same stem, read by section and key in
        ' getDefString and getDefRange.
        lgetFilenameDef = rPudtRpt.strPathSrc & rPudtRpt.strPID & ".def"
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Private Function lgetFilenameDat(ByRef rPudtRpt As z0repInfo, ByVal vPlngDatNo As Integer) As String
        ' Same naming as the output workbook, but under strPathDat with .csv. openDat creates this
        ' file and lcmdImport loads it back by the same index.
        lgetFilenameDat = rPudtRpt.strPathDat & rPudtRpt.getFileId() & "_" & rPudtRpt.strSID & "_" & _
                VB6.Format(vPlngDatNo + 1, "00000000") & ".csv"
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Private Function lgetFilenameCmd(ByRef rPudtRpt As z0repInfo, ByVal vPlngDatNo As Integer) As String
        ' Same stem as the data file, with .txt under strPathCmd. initReport fills strPathDat and
        ' strPathCmd from one key, so a dataset's csv and command file differ only in extension.
        lgetFilenameCmd = rPudtRpt.strPathCmd & rPudtRpt.getFileId() & "_" & rPudtRpt.strSID & "_" & _
                VB6.Format(vPlngDatNo + 1, "00000000") & ".txt"
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdInitApp
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdInitApp(ByRef rPudtRpt As z0repInfo) As Boolean
        ' Every wrapper in this class has one shape: the result stays False unless the last step
        ' is reached and sets it to True, and any runtime error goes through ErrAction and resumes
        ' at the exit label with the result still False.
        On Error GoTo Err_Handler

            ' Starting the application is the first step of each do method; a False here stops the
            ' run before any file is opened.
            If Not MclsApp.sInit(rPudtRpt.udtApp) Then Exit Function

        lcmdInitApp = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdInitApp")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdShowApp
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdShowApp(ByRef rPudtRpt As z0repInfo) As Boolean
        On Error GoTo Err_Handler

            ' Called only by doPreview, after the output has been saved and the template closed.
            If Not MclsApp.sShow(rPudtRpt.udtApp) Then Exit Function

        lcmdShowApp = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdShowApp")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdTermApp
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Sub lcmdTermApp(ByRef rPudtRpt As z0repInfo, Optional ByVal vPblnQuit As Boolean = True)
        On Error GoTo Err_Handler

            ' vPblnQuit defaults to True. doPreview passes False after making the application
            ' visible, while the print paths and lcmdCloseAll use the default.
            Call MclsApp.sTerm(rPudtRpt.udtApp, vPblnQuit)

Exit_Sub:
        On Error GoTo 0
        Exit Sub

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdTermApp")
        Resume Exit_Sub

    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdOpenSrc
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdOpenSrc(ByRef rPudtRpt As z0repInfo) As Boolean
        On Error GoTo Err_Handler

        Dim objWkSrc As Object

            ' The template path is stored on rPudtRpt before the open call, so it stays available
            ' even when the open fails.
            rPudtRpt.strFilenameSrc = lgetFilenameSrc(rPudtRpt)
            If Not MclsApp.sOpenFile(rPudtRpt.udtApp, objWkSrc, rPudtRpt.strFilenameSrc) Then Exit Function

        ' objSrc is set only after a successful open, so lcmdCloseAll can test it against Nothing
        ' to decide whether the template needs closing.
        rPudtRpt.objSrc = objWkSrc
        lcmdOpenSrc = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdOpenSrc")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdCloseSrc
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Sub lcmdCloseSrc(ByRef rPudtRpt As z0repInfo)
        On Error GoTo Err_Handler

            Call MclsApp.sCloseFile(rPudtRpt.udtApp, rPudtRpt.objSrc)
            ' Clearing the reference keeps lcmdCloseAll from closing the template a second time
            ' after a later failure.
            rPudtRpt.objSrc = Nothing
            
Exit_Sub:
        On Error GoTo 0
        Exit Sub

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdCloseSrc")
        Resume Exit_Sub

    End Sub
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdInitDst
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdInitDst(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer _
                        ) As Boolean
        On Error GoTo Err_Handler

            ' strFilenameDst at this index receives the output path; lcmdSaveDst reads it back at
            ' the same index.
            rPudtRpt.strFilenameDst(vPlngPageNo) = lgetFilenameDst(rPudtRpt, vPlngPageNo)
            ' Clearing the flag makes the next NEWPAGE take its create-workbook branch, not add a
            ' sheet to a workbook left from earlier.
            rPudtRpt.blnOpenDst = False

        lcmdInitDst = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdInitDst")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdSaveDst
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdSaveDst(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer _
                        ) As Boolean
        On Error GoTo Err_Handler

            ' Saves to the path that lcmdInitDst recorded at the same index. doPrint passes the
            ' dataset index, while doPrintSet and doPreview always pass 0.
            If Not MclsApp.sSaveFile(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strFilenameDst(vPlngPageNo)) Then Exit Function

        lcmdSaveDst = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdSaveDst")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdPrintDst
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdPrintDst(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer _
                        ) As Boolean
        On Error GoTo Err_Handler

            ' Acts on the whole output workbook held in objDst, as it stands after lcmdSaveDst.
            If Not MclsApp.sPrintFile(rPudtRpt.udtApp, rPudtRpt.objDst) Then Exit Function

        lcmdPrintDst = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdPrintDst")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdCloseAll
    '   Desc: Close what a failed run left open and end the application
    '----------------------------------------------------------------------------------------------------
    Private Sub lcmdCloseAll(ByRef rPudtRpt As z0repInfo)
        ' Without an application object none of the later close calls are attempted.
        If rPudtRpt.udtApp.objApp Is Nothing Then Exit Sub
        ' Each reference is tested for Nothing because the run may have failed before the template
        ' opened or before NEWPAGE created the output. The output closes before the template, and
        ' the application ends last.
        If Not rPudtRpt.objDst Is Nothing Then lcmdCloseDst(rPudtRpt, 0)
        If Not rPudtRpt.objSrc Is Nothing Then lcmdCloseSrc(rPudtRpt)
        ' Ends the application with the default quit flag, so a failed preview is shut down the
        ' same way as a failed print.
        lcmdTermApp(rPudtRpt)
    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdCloseDst
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Sub lcmdCloseDst(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer _
                        )
        On Error GoTo Err_Handler

            Call MclsApp.sCloseFile(rPudtRpt.udtApp, rPudtRpt.objDst)
            ' Clearing objDst and blnOpenDst together means the next NEWPAGE starts a new
            ' workbook, and lcmdCloseAll will not close this one again.
            rPudtRpt.objDst = Nothing
            rPudtRpt.blnOpenDst = False

Exit_Sub:
        On Error GoTo 0
        Exit Sub

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdCloseDst")
        Resume Exit_Sub

    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdNewPage
    '   Desc: Copy page with new sheet
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdNewPage(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler

            '' Param(1): param(0)=Command String, param(1)= Page name
            Dim objDstResult As Object
            Dim strWk As String

            ' Keeps the current output sheet name before it is overwritten, because sCopyPage
            ' receives it together with the new name when the workbook already exists.
            strWk = rPudtRpt.strPageDst
            ' The new sheet name depends only on the dataset index, shifted to 1-based and stored
            ' as text: index 0 gives "1" and index 2 gives "3". Two NEWPAGE lines in one command
            ' file therefore ask for the same name unless PAGENAME renames the sheet in between.
            rPudtRpt.strPageDst = vPlngPageNo + 1
            ' The parameter names a template sheet. It stays in strPageSrc for the FORMAT
            ' commands, which copy formats from it, and it carries over into later datasets until
            ' another NEWPAGE replaces it.
            rPudtRpt.strPageSrc = rPstrParam(1)
            ' The first NEWPAGE after lcmdInitDst or lcmdCloseDst takes the else branch and
            ' creates the workbook; later ones add a sheet to it. In doPrintSet and doPreview,
            ' dataset 0 creates the file and datasets 1 and 2 add sheets "2" and "3".
            If rPudtRpt.blnOpenDst Then
                If Not MclsApp.sCopyPage(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, strWk, rPudtRpt.objSrc, rPudtRpt.strPageSrc) Then Exit Function
            Else
                If Not MclsApp.sCopyPageNewFile(rPudtRpt.udtApp, objDstResult, rPudtRpt.strPageDst, rPudtRpt.objSrc, rPudtRpt.strPageSrc) Then Exit Function
                ' The workbook is stored and the flag set only after the copy succeeds, so a
                ' failed creation leaves no output recorded as open.
                rPudtRpt.objDst = objDstResult
                rPudtRpt.blnOpenDst = True
            End If

        lcmdNewPage = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdNewPage")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdPageName
    '   Desc: Set page name command
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdPageName(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
        '' Param(1): param(0)=Command String, param(1)= Page name
        Dim strWk As String
            ' param(1) is the new sheet name. If the line had fewer fields, this index raises an
            ' error that the handler reports before returning False.
            strWk = rPstrParam(1)
            Dim strOrg As String
                strOrg = rPudtRpt.strPageDst
            ' strPageDst takes the new name before the rename call. All later commands, and the
            ' previous-sheet argument of the next NEWPAGE, then address the sheet by that name.
            rPudtRpt.strPageDst = strWk

            If Not MclsApp.sPageName(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, strOrg) Then Exit Function

        lcmdPageName = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdPageName")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdImport
    '   Desc:     Import csv data
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdImport(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngPosRow As Integer
            Dim lngPosCol As Integer
            
            '' Param(1): param(0)=Command String, param(1)=PosRow param(2)= Position Col
            lngPosRow = Val(rPstrParam(1))
            ' Val reads leading digits and stops at the first character that cannot be part of a
            ' number, so "12" and "12 rows" both give 12 and plain text gives 0. A result outside
            ' the Integer range raises an overflow error that reaches the handler.
            lngPosCol = Val(rPstrParam(2))

            ' Loads the csv that openDat created for the same dataset index onto the current
            ' output sheet, at the given row and column. An IMPORT line therefore only makes sense
            ' in the command file of that dataset.
            If Not MclsApp.sImport(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, lngPosRow, lngPosCol, rPudtRpt.strFilenameDat(vPlngPageNo)) Then Exit Function

        lcmdImport = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdImport")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdSetFirstPageNumber
    '   Desc:     Set first page number
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdSetFirstPageNumber(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngFirstPageNumber As Integer
            
            '' Param(1): param(0)=Command String, param(1)=FirstPageNumber
            lngFirstPageNumber = Val(rPstrParam(1))

            ' Applied to the current output sheet named by strPageDst; putCmdSetFirstPageNumber
            ' writes the number as a plain integer.
            If Not MclsApp.sSetFirstPageNumber(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, lngFirstPageNumber) Then Exit Function

        lcmdSetFirstPageNumber = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdSetFirstPageNumber")
        Resume Exit_Function

    End Function


    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdSetValue
    '   Desc:     Set value
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdSetValue(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngRow As Integer
            Dim lngCol As Integer
            Dim strVal As String
            
            '' Param(1): param(0)=Command String,
            '' param(1)=Row, param(2)=Col, param(3)=Value
            lngRow = Val(rPstrParam(1))
            lngCol = Val(rPstrParam(2))
            ' The value is taken as written, with no conversion. Any delimiter in the original
            ' text already split it, so only the part before the first delimiter arrives here.
            strVal = rPstrParam(3)

            ' Row and column address a cell on the current output sheet, so NEWPAGE must have
            ' created objDst earlier in the command file.
            If Not MclsApp.sSetValue(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, lngRow, lngCol, strVal) Then Exit Function

        lcmdSetValue = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdSetValue")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdSetFormula
    '   Desc:     Set Formura
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdSetFormula(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngRow As Integer
            Dim lngCol As Integer
            Dim strVal As String
            
            '' Param(1): param(0)=Command String,
            '' param(1)=Row, param(2)=Col, param(3)=Formula
            lngRow = Val(rPstrParam(1))
            lngCol = Val(rPstrParam(2))
            ' Formula text passes through unchanged from param(3), so it keeps whatever syntax the
            ' caller gave putCmdSetFormula.
            strVal = rPstrParam(3)

            If Not MclsApp.sSetFormula(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, lngRow, lngCol, strVal) Then Exit Function

        lcmdSetFormula = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "lcmdSetFormula")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdCellsFit
    '   Desc:     set Cells.EntireColumn.AutoFit
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdCellsFit(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            
            ' Reads no parameters beyond the command name, so the trailing delimiter written by
            ' putCmdCellsFit has no effect.
            If Not MclsApp.sSetCellsFit(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst) Then Exit Function

        lcmdCellsFit = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "lcmdSetFormula")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdSetBorder
    '   Desc:     Draw border
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdSetBorder(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngStartRow As Integer
            Dim lngStartCol As Integer
            Dim lngEndRow As Integer
            Dim lngEndCol As Integer
            Dim strLines As String
            Dim lngLineStyle As Integer
            Dim lngWeight As Integer
            Dim lngColorIndex As Integer

            '' Param(1): param(0)=Command String, param(1)= StartRow, param(2)=StartCol
            ''        param(3)=EndRow, param(4)=EndCol, param(5)=Lines,
            ''        param(6)=LineStyle, param(7)=Weight, param(8)=ColorIndex
            lngStartRow = Val(rPstrParam(1))
            lngStartCol = Val(rPstrParam(2))
            lngEndRow = Val(rPstrParam(3))
            lngEndCol = Val(rPstrParam(4))
            ' Lines stays text, while style, weight and colour index go through Val, so a
            ' non-numeric style arrives as 0 and is passed on without a check.
            strLines = rPstrParam(5)
            lngLineStyle = Val(rPstrParam(6))
            lngWeight = Val(rPstrParam(7))
            lngColorIndex = Val(rPstrParam(8))

            ' All eight values reach sSetBorder in the order putCmdSetBorder wrote them, so the
            ' writer and this reader must change together.
            If Not MclsApp.sSetBorder(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngStartRow, lngStartCol, lngEndRow, lngEndCol, _
                        strLines, lngLineStyle, lngWeight, lngColorIndex) Then Exit Function

        lcmdSetBorder = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdSetBorder")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdSetHeader
    '   Desc:     Set Header
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdSetHeader(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngPos As Integer
            Dim strValue As String

            '' Param(1): param(0)=Command String, param(1)= Pos, param(2)=Value
            lngPos = Val(rPstrParam(1))
            ' Pos is passed to sSetHeader as an integer, unchanged; the text may hold anything
            ' except the delimiter.
            strValue = rPstrParam(2)

            If Not MclsApp.sSetHeader(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngPos, strValue) Then Exit Function

        lcmdSetHeader = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdSetHeader")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdSetFooter
    '   Desc:     Set Footer
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdSetFooter(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngPos As Integer
            Dim strValue As String

            '' Param(1): param(0)=Command String, param(1)= Pos, param(2)=Value
            lngPos = Val(rPstrParam(1))
            ' Same layout as SETHEADER, read as param(1) position and param(2) text, and passed to
            ' sSetFooter.
            strValue = rPstrParam(2)

            If Not MclsApp.sSetFooter(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngPos, strValue) Then Exit Function

        lcmdSetFooter = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdSetFooter")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdVPageBrebak
    '   Desc:     Set Vertical Page Brebak
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdVPageBreak(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngPosCol As Integer

            '  Param(1): param(0)=Command String, param(1)=Pos Col
            lngPosCol = Val(rPstrParam(1))

            ' Sets one break at the given column of the current output sheet; each VPAGEBREAK line
            ' sets one break.
            If Not MclsApp.sVPageBreak(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngPosCol) Then Exit Function

        lcmdVPageBreak = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdVPageBreak")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdHPageBrebak
    '   Desc:     Set Horizontal Page Brebak
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdHPageBreak(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngPosRow As Integer

            '  Param(1): param(0)=Command String, param(1)=Pos Row
            lngPosRow = Val(rPstrParam(1))

            ' lcmdFormatNormal also calls sHPageBreak itself for each repeated body block, so
            ' HPAGEBREAK lines add to those breaks.
            If Not MclsApp.sHPageBreak(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngPosRow) Then Exit Function

        lcmdHPageBreak = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdHPageBreak")
        Resume Exit_Function

    End Function


    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdFormatNormal
    '   Desc:     Copy Format Row
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdFormatNormal(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim intLineCnt As Integer
            Dim intPageCnt As Integer
            Dim intPageRowSize As Integer
            Dim lngHedStart As Integer
            Dim lngHedEnd As Integer
            Dim lngMeiStart As Integer
            Dim lngMeiEnd As Integer
            Dim lngMeiSize As Integer
            Dim lngDstMeiStart As Integer
            Dim lngDstMeiEnd As Integer
            Dim i As Integer

            '  Param(1): param(0)=Command String, param(1)=Dst HedStart, param(2)=Dst HedEnd
            '            param(3)=Dst MeiStart, param(4)=DstMeiEnd
            lngHedStart = Val(rPstrParam(1))
            lngHedEnd = Val(rPstrParam(2))
            lngMeiStart = Val(rPstrParam(3))
            lngMeiEnd = Val(rPstrParam(4))
            
            ' Header height in rows. The body formats are placed right after this many rows, which
            ' lines up with the header end only when the header starts at row 1.
            intPageRowSize = lngHedEnd - lngHedStart + 1
            ' Height of one body block. A zero height, with MeiEnd one below MeiStart, makes the
            ' division below raise an error that the handler reports.
            lngMeiSize = lngMeiEnd - lngMeiStart + 1

            ' The line count is read from the output sheet as it stands, so this command must
            ' follow the commands that fill the sheet.
            intLineCnt = MclsApp.sGetLineCount(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst)
            ' Rounds the body rows up to whole blocks, since Int((n + size - 1) / size) is the
            ' ceiling of n / size. With header rows 1 to 3, body rows 4 to 13 and a count of 25,
            ' (25 - 3 + 9) / 10 = 3.1 gives 3 blocks.
            intPageCnt = Int((intLineCnt - intPageRowSize + (lngMeiSize - 1)) / lngMeiSize)
            lngDstMeiStart = intPageRowSize + 1
            ' Continuing the example, the destination range runs from row 4 to row 3 + 3 * 10 =
            ' 33.
            lngDstMeiEnd = intPageRowSize + intPageCnt * lngMeiSize

            ' The format of template rows lngMeiStart to lngMeiEnd on the sheet last named by
            ' NEWPAGE is applied to the destination rows computed above.
            If Not MclsApp.sCopyFormatRow(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngDstMeiStart, lngDstMeiEnd, _
                        rPudtRpt.objSrc, rPudtRpt.strPageSrc, _
                        lngMeiStart, lngMeiEnd) Then Exit Function

            ' page break
            If intPageCnt > 1 Then
                ' Adds one break before each block after the first: in the example, i = 1 and 2
                ' give rows 3 + 10 + 1 = 14 and 3 + 20 + 1 = 24. With one block or none, no breaks
                ' are added.
                For i = 1 To intPageCnt - 1
                    If Not MclsApp.sHPageBreak(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, intPageRowSize + lngMeiSize * i + 1) Then Exit Function
                Next
            End If

        lcmdFormatNormal = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdFormatNormal")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdFormatSpecial
    '   Desc:     Special Copy Format of dst cells
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdFormatSpecial(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler

            '  Param(1): param(0)=Command String, param(1)=Dst StartRow, param(2)=Dst StartCol
            '            param(3)=Dst EndRow, param(4)=Dst EndCol
            '            param(5)=Src StartRom, param(6)=Src StartCol
            '            param(7)=Src EndRow, param(8)=Src EndCol
            Dim lngDstStartRow As Integer
            Dim lngDstStartCol As Integer
            Dim lngDstEndRow As Integer
            Dim lngDstEndCol As Integer
            Dim lngSrcStartRow As Integer
            Dim lngSrcStartCol As Integer
            Dim lngSrcEndRow As Integer
            Dim lngSrcEndCol As Integer
            
            lngDstStartRow = Val(rPstrParam(1))
            lngDstStartCol = Val(rPstrParam(2))
            lngDstEndRow = Val(rPstrParam(3))
            lngDstEndCol = Val(rPstrParam(4))
            lngSrcStartRow = Val(rPstrParam(5))
            lngSrcStartCol = Val(rPstrParam(6))
            lngSrcEndRow = Val(rPstrParam(7))
            lngSrcEndCol = Val(rPstrParam(8))

            ' Copies formats from an explicit template rectangle to an explicit output rectangle,
            ' not a derived range as in FORMATNORMAL. The template sheet is the one named by the
            ' last NEWPAGE.
            If Not MclsApp.sCopyFormat(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngDstStartRow, lngDstStartCol, lngDstEndRow, lngDstEndCol, _
                        rPudtRpt.objSrc, rPudtRpt.strPageSrc, _
                        lngSrcStartRow, lngSrcStartCol, lngSrcEndRow, lngSrcEndCol) Then Exit Function

        lcmdFormatSpecial = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdFormatSpecial")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdFormatSpecialRow
    '   Desc:     Special Copy Format of dst Row
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdFormatSpecialRow(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler

            '  Param(1): param(0)=Command String, param(1)=Dst StartRow, param(2)=Dst EndRow
            '            param(3)=Src StartRow, param(4)=Src EndRow
            Dim lngDstStartRow As Integer
            Dim lngDstEndRow As Integer
            Dim lngSrcStartRow As Integer
            Dim lngSrcEndRow As Integer
            
            lngDstStartRow = Val(rPstrParam(1))
            lngDstEndRow = Val(rPstrParam(2))
            lngSrcStartRow = Val(rPstrParam(3))
            lngSrcEndRow = Val(rPstrParam(4))

            ' Works on whole rows: destination rows take the format of template rows on
            ' strPageSrc, and unlike FORMATNORMAL no page breaks are added.
            If Not MclsApp.sCopyFormatRow(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngDstStartRow, lngDstEndRow, _
                        rPudtRpt.objSrc, rPudtRpt.strPageSrc, _
                        lngSrcStartRow, lngSrcEndRow) Then Exit Function

        lcmdFormatSpecialRow = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdFormatSpecialRow")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdFormatSpecialCol
    '   Desc:     Special Copy Format of dst Col
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdFormatSpecialCol(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler

            '  Param(1): param(0)=Command String, param(1)=Dst StartCol, param(2)=Dst EndCol
            '            param(3)=Src StartCol, param(4)=Src EndCol
            Dim lngDstStartCol As Integer
            Dim lngDstEndCol As Integer
            Dim lngSrcStartCol As Integer
            Dim lngSrcEndCol As Integer
            
            lngDstStartCol = Val(rPstrParam(1))
            lngDstEndCol = Val(rPstrParam(2))
            lngSrcStartCol = Val(rPstrParam(3))
            lngSrcEndCol = Val(rPstrParam(4))

            ' Column counterpart of FORMATSPECIALROW, working on whole columns of the current
            ' output sheet and of strPageSrc.
            If Not MclsApp.sCopyFormatCol(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                        lngDstStartCol, lngDstEndCol, _
                        rPudtRpt.objSrc, rPudtRpt.strPageSrc, _
                        lngSrcStartCol, lngSrcEndCol) Then Exit Function

        lcmdFormatSpecialCol = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdFormatSpecialCol")
        Resume Exit_Function

    End Function
    '----------------------------------------------------------------------------------------------------
    '   Name:    ldispatchCmd
    '   Desc:     Dispatch Command
    '----------------------------------------------------------------------------------------------------
    Private Function ldispatchCmd(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim blnFlgWk As Boolean
            
            ' UCase makes the command name case-insensitive. The whole array goes to the handler,
            ' which picks its own fields by position.
            Select Case UCase(rPstrParam(0))
            Case MC_CMD_NEWPAGE
                blnFlgWk = lcmdNewPage(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_PAGENAME
                blnFlgWk = lcmdPageName(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_IMPORT
                blnFlgWk = lcmdImport(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_SETFIRSTPAGENUMBER
                blnFlgWk = lcmdSetFirstPageNumber(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_SETVALUE
                blnFlgWk = lcmdSetValue(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_SETFORMULA
                blnFlgWk = lcmdSetFormula(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_SETBORDER
                blnFlgWk = lcmdSetBorder(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_SETHEADER
                blnFlgWk = lcmdSetHeader(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_SETFOOTER
                blnFlgWk = lcmdSetFooter(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_VPAGEBREAK
                blnFlgWk = lcmdVPageBreak(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_HPAGEBREAK
                blnFlgWk = lcmdHPageBreak(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_FORMATNORMAL
                blnFlgWk = lcmdFormatNormal(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_FORMATSPECIAL
                blnFlgWk = lcmdFormatSpecial(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_FORMATSPECIALROW
                blnFlgWk = lcmdFormatSpecialRow(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_FORMATSPECIALCOL
                blnFlgWk = lcmdFormatSpecialCol(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_SETCELLSFIT
                blnFlgWk = lcmdCellsFit(rPudtRpt, vPlngPageNo, rPstrParam)
            Case MC_CMD_MATRIXTRANSFORM
                blnFlgWk = lcmdMatrixTransform(rPudtRpt, vPlngPageNo, rPstrParam)
            End Select
            ' An unknown command matches no case and leaves blnFlgWk False, so it stops the run
            ' just like a failing handler.
            If Not blnFlgWk Then Exit Function

        ldispatchCmd = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "ldispatchCmd")
        Resume Exit_Function
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcommandLoop
    '   Desc:    Command Execute Loop
    '----------------------------------------------------------------------------------------------------
    Private Function lcommandLoop(ByRef rPudtRpt As z0repInfo, _
                        ByVal rPlngPageNo As Integer _
                        ) As Boolean
        On Error GoTo Err_Handler

            Dim strLine As String
            Dim strParam() As String
            '-
            rPudtRpt.intFileCmd = FreeFile()                                                ' command file No.
            ' The command file is picked by dataset index, matching the name openDat stored for
            ' that index.
            FileOpen(rPudtRpt.intFileCmd, rPudtRpt.strFilenameCmd(rPlngPageNo), OpenMode.Input)    ' open command file
            
            '- read command LOOP
            Do Until EOF(rPudtRpt.intFileCmd)
                ' Reading stops at end of file or at the first blank line. An empty file runs no
                ' commands and still returns True.
                strLine = LineInput(rPudtRpt.intFileCmd)
                ' A blank or whitespace-only line ends this dataset, so commands written after an
                ' empty line never run.
                If Trim(strLine) = "" Then Exit Do
                ' Splits on the command delimiter into strParam; field 0 is the command name and
                ' the rest are its parameters as text.
                Call MclsStr.split_Renamed(strLine, MC_CMDDELIMITER, strParam)
                '-
                If Not ldispatchCmd(rPudtRpt, rPlngPageNo, strParam) Then
                    ' The jump skips the normal close and the True result, and the exit block
                    ' closes the file instead.
                    GoTo Exit_Function
                End If
            Loop

            FileClose(rPudtRpt.intFileCmd)                                                  ' close command file
            ' Zero marks the handle as closed, so the exit block and closeDat skip it.
            rPudtRpt.intFileCmd = 0

        lcommandLoop = True

Exit_Function:
        On Error GoTo 0
        ' A failed command leaves the command file open; it is closed here.
        If rPudtRpt.intFileCmd <> 0 Then
            ' Runs only when the loop left early or an error was raised with the file still open.
            FileClose(rPudtRpt.intFileCmd)
            rPudtRpt.intFileCmd = 0
        End If
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "lcommandLoop")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function initReport(ByRef rPudtRpt As z0repInfo, ByVal vPstrPid As String) As Boolean
        On Error GoTo Err_Handler
            Dim strWkLine As String

            rPudtRpt.strPID = vPstrPid
            ' Run stamp to the second. It goes into every data, command and output file name, so
            ' all files of one run share it.
            rPudtRpt.strSID = VB6.Format(Now, "yyyymmddhhnnss")

            '- report destination path
            If Not MclsIni.getString("config", "rptpath", strWkLine, "", True) Then Exit Function
            rPudtRpt.strPathDst = strWkLine

            '- report source path
            If Not MclsIni.getString("config", "rptsrcpath", strWkLine, "", True) Then Exit Function
            rPudtRpt.strPathSrc = strWkLine

            '- report dat path 
            If Not MclsIni.getString("config", "rptworkpath", strWkLine, "", True) Then Exit Function
            ' rptworkpath is read again for the command path below, so both kinds of work file
            ' share one directory.
            rPudtRpt.strPathDat = strWkLine

            '- report cmd path 
            If Not MclsIni.getString("config", "rptworkpath", strWkLine, "", True) Then Exit Function
            rPudtRpt.strPathCmd = strWkLine
            
            '- reset file numbers and data count
            rPudtRpt.intFileDat = 0
            rPudtRpt.intFileCmd = 0
            ' Resetting the count restarts dataset numbering at 0, so the next openDat produces
            ' file number 00000001.
            rPudtRpt.lngDatCount = 0
            
        initReport = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "initReport")
        Resume Exit_Function

    End Function
    
    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Sub termReport(ByRef rPudtRpt As z0repInfo)
        ' No statements run between setting the handler and the exit, so a call leaves rPudtRpt
        ' unchanged.
        On Error GoTo Err_Handler

Exit_Sub:
        On Error GoTo 0
        Exit Sub

Err_Handler:
        Call ErrAction(rPudtRpt, "termReport")
        Resume Exit_Sub
    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function setFilename(ByRef rPudtRpt As z0repInfo, ByVal vPstrFileName As String) As Boolean
        On Error GoTo Err_Handler
            ' Only stores the given name on rPudtRpt.
            rPudtRpt.strFilename = vPstrFileName

        setFilename = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "setFilename")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function getDefString(ByRef rPudtRpt As z0repInfo, ByVal vPstrSec As String, ByVal vPstrKey As String, ByRef rPstrValue As String) As Boolean
        On Error GoTo Err_Handler
            Dim strFilenameDef As String
            
            strFilenameDef = lgetFilenameDef(rPudtRpt)
            ' Reads from the .def file beside the template, named from strPID, so initReport must
            ' have run first.
            If Not MclsIni.getString(vPstrSec, vPstrKey, rPstrValue, strFilenameDef, True) Then Exit Function

        getDefString = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "getDefString")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function getDefRange(ByRef rPudtRpt As z0repInfo, ByVal vPstrSec As String, ByVal vPstrKey As String, _
                ByRef rPlngStartRow As Integer, ByRef rPlngStartCol As Integer, _
                ByRef rPlngEndRow As Integer, ByRef rPlngEndCol As Integer) As Boolean
        On Error GoTo Err_Handler
            Dim strFilenameDef As String
            Dim strParams() As String
            Dim strWk As String

            strFilenameDef = lgetFilenameDef(rPudtRpt)
            If Not MclsIni.getString(vPstrSec, vPstrKey, strWk, strFilenameDef, True) Then Exit Function
            ' The entry must hold four comma-separated numbers in the order start row, start
            ' column, end row, end column, for example "2,1,10,5". Fewer fields raise an index
            ' error that the handler reports.
            Call MclsStr.split_Renamed(strWk, ",", strParams)
            ' Val turns empty or non-numeric fields into 0 rather than failing, so a malformed
            ' entry can still return True with zeros.
            rPlngStartRow = Val(strParams(0))
            rPlngStartCol = Val(strParams(1))
            rPlngEndRow = Val(strParams(2))
            rPlngEndCol = Val(strParams(3))

        getDefRange = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "getDefRange")
        Resume Exit_Function

    End Function
    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function openDat(ByRef rPudtRpt As z0repInfo) As Boolean
        On Error GoTo Err_Handler
            Dim lngCntDat As Integer                                                  ' data file No.

            '- ready for csv file
            lngCntDat = rPudtRpt.lngDatCount
            ' set file names
            rPudtRpt.strFilenameDat(lngCntDat) = lgetFilenameDat(rPudtRpt, lngCntDat)       ' csv file name
            ' The current count is the index for this dataset, so the first call fills index 0 and
            ' names its files with 00000001.
            rPudtRpt.strFilenameCmd(lngCntDat) = lgetFilenameCmd(rPudtRpt, lngCntDat)       ' txt file name

            ' open dat file
            rPudtRpt.intFileDat = FreeFile()                                          ' csv file No.
            ' OpenMode.Output creates the csv or truncates an existing one.
            FileOpen(rPudtRpt.intFileDat, rPudtRpt.strFilenameDat(lngCntDat), OpenMode.Output)

            ' open cmd file
            rPudtRpt.intFileCmd = FreeFile()                                          ' txt file No.
            ' Both handle fields are overwritten on each call, so closeDat must run before the
            ' next openDat, or the earlier files can no longer be closed through rPudtRpt.
            FileOpen(rPudtRpt.intFileCmd, rPudtRpt.strFilenameCmd(lngCntDat), OpenMode.Output)

            ' The count rises only after both files open, so a failed open leaves it unchanged.
            ' The do methods later loop over indexes 0 to lngDatCount - 1.
            rPudtRpt.lngDatCount = rPudtRpt.lngDatCount + 1

        openDat = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "openDat")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Sub closeDat(ByRef rPudtRpt As z0repInfo)
        On Error GoTo Err_Handler

            ' Each handle is closed only when nonzero and then zeroed, so a second call, or a call
            ' with only one file open, does nothing further.
            If rPudtRpt.intFileDat <> 0 Then
                FileClose(rPudtRpt.intFileDat)                                                   ' close dat file
                rPudtRpt.intFileDat = 0
            End If

            If rPudtRpt.intFileCmd <> 0 Then
                FileClose(rPudtRpt.intFileCmd)                                                   ' close cmd file
                rPudtRpt.intFileCmd = 0
            End If

Exit_Sub:
        On Error GoTo 0
        Exit Sub

Err_Handler:
        Call ErrAction(rPudtRpt, "closeDat")
        Resume Exit_Sub

    End Sub

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putDatLine(ByRef rPudtRpt As z0repInfo, ByVal vPstrLine As String) As Boolean
        On Error GoTo Err_Handler

            ' Writes to the csv opened by the last openDat. Lines are written as given, so the
            ' caller builds the csv text itself.
            PrintLine(rPudtRpt.intFileDat, vPstrLine)
            ' Also echoed to the debug output.
            Debug.Print(vPstrLine)

        putDatLine = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putDatLine")
        Resume Exit_Function

    End Function

    '-==========================================================================================================
    '-==========================================================================================================
    Public Function putDatLineArray(ByRef rPudtRpt As z0repInfo, ByRef vPstrLines() As String) As Boolean
        On Error GoTo Err_Handler
            Dim i As Integer

            ' LBound and UBound cover the array whatever its lower bound. A failed write stops
            ' partway, leaving the earlier lines in the file.
            For i = LBound(vPstrLines) To UBound(vPstrLines)
                PrintLine(rPudtRpt.intFileDat, vPstrLines(i))
                Debug.Print(vPstrLines(i))
            Next

        putDatLineArray = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putDatLineArray")
        Resume Exit_Function
    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdNewPage(ByRef rPudtRpt As z0repInfo, ByVal vPstrPage As String) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' The page argument names a template sheet; on replay lcmdNewPage copies it into a new
            ' output sheet named from the dataset index.
            strWk = MC_CMD_NEWPAGE & MC_CMDDELIMITER & vPstrPage                     ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdNewPage = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdNewPage")
        Resume Exit_Function

    End Function

    ''' <summary>
    ''' Writes an IMPORT line. On replay it loads this dataset's csv onto the current output sheet,
    ''' starting at the given row and column.
    ''' </summary>
    Public Function putCmdImport(ByRef rPudtRpt As z0repInfo, ByVal vPlngPosRow As Integer, ByVal vPlngPosCol As Integer) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String
            
            ' Row 5 and column 2, for example, give IMPORT, 5 and 2 joined by the delimiter, and
            ' lcmdImport reads them back with Val.
            strWk = MC_CMD_IMPORT & MC_CMDDELIMITER & vPlngPosRow & MC_CMDDELIMITER & vPlngPosCol    ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)       ' write line

        putCmdImport = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdImport")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdSetFirstPageNumber(ByRef rPudtRpt As z0repInfo, ByVal vPlngPageNo As Integer) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String
            
            ' The argument becomes param(1) of SETFIRSTPAGENUMBER, which lcmdSetFirstPageNumber
            ' applies to the current output sheet.
            strWk = MC_CMD_SETFIRSTPAGENUMBER & MC_CMDDELIMITER & vPlngPageNo ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)       ' write line

        putCmdSetFirstPageNumber = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdSetFirstPageNumber")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdPageName(ByRef rPudtRpt As z0repInfo, ByVal vPstrPage As String) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String
            
            ' Renames the current output sheet on replay, and later commands in the same file
            ' address the sheet by the new name.
            strWk = MC_CMD_PAGENAME & MC_CMDDELIMITER & vPstrPage                     ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdPageName = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdPageName")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdSetValue(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPosRow As Integer, ByVal vPlngPosCol As Integer, ByVal vPstrValue As String) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String
            
            ' The value is appended last and unescaped, so only text before any embedded delimiter
            ' reaches the cell.
            strWk = MC_CMD_SETVALUE & MC_CMDDELIMITER & vPlngPosRow & MC_CMDDELIMITER & vPlngPosCol & MC_CMDDELIMITER & vPstrValue ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdSetValue = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdSetValue")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdSetFormula(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPosRow As Integer, ByVal vPlngPosCol As Integer, ByVal vPstrValue As String) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String
            
            ' Same layout as SETVALUE; on replay the text goes through sSetFormula instead of
            ' sSetValue.
            strWk = MC_CMD_SETFORMULA & MC_CMDDELIMITER & vPlngPosRow & MC_CMDDELIMITER & vPlngPosCol & MC_CMDDELIMITER & vPstrValue ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdSetFormula = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdSetFormula")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdCellsFit(ByRef rPudtRpt As z0repInfo) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String
            
            ' Ends with a delimiter after the name, and the reader uses only the first field.
            strWk = MC_CMD_SETCELLSFIT & MC_CMDDELIMITER ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdCellsFit = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdCellsFit")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdSetBorder(ByRef rPudtRpt As z0repInfo, _
                    ByVal vPlngStartRow As Integer, ByVal vPlngStartCol As Integer, _
                    ByVal vPlngEndRow As Integer, ByVal vPlngEndCol As Integer, _
                    ByVal vPstrLines As String, ByVal vPlngLineStyle As Integer, _
                    ByVal vPlngWeight As Integer, ByVal vPlngColorIndex As Integer) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' Field order must match the positions lcmdSetBorder reads: the range's start row,
            ' start column, end row and end column first, then lines, style, weight and colour
            ' index.
            strWk = MC_CMD_SETBORDER & MC_CMDDELIMITER & _
                    vPlngStartRow & MC_CMDDELIMITER & vPlngStartCol & MC_CMDDELIMITER & _
                    vPlngEndRow & MC_CMDDELIMITER & vPlngEndCol & MC_CMDDELIMITER & _
                    vPstrLines & MC_CMDDELIMITER & vPlngLineStyle & MC_CMDDELIMITER & _
                    vPlngWeight & MC_CMDDELIMITER & vPlngColorIndex ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdSetBorder = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdSetBorder")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdSetHeader(ByRef rPudtRpt As z0repInfo, ByVal vPlngPos As Integer, _
                    ByVal vPstrValue As String) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' Position and text, read back as param(1) and param(2).
            strWk = MC_CMD_SETHEADER & MC_CMDDELIMITER & vPlngPos & MC_CMDDELIMITER & vPstrValue ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdSetHeader = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdSetHeader")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdSetFooter(ByRef rPudtRpt As z0repInfo, ByVal vPlngPos As Integer, _
                    ByVal vPstrValue As String) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' Same layout as the header line, read back by lcmdSetFooter.
            strWk = MC_CMD_SETFOOTER & MC_CMDDELIMITER & vPlngPos & MC_CMDDELIMITER & vPstrValue ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdSetFooter = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdSetFooter")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdVPageBreak(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPosCol As Integer) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' One column break per line, so call once for each break needed.
            strWk = MC_CMD_VPAGEBREAK & MC_CMDDELIMITER & vPlngPosCol ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdVPageBreak = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdVPageBreak")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdHPageBreak(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPosRow As Integer) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' Row breaks written here add to those that lcmdFormatNormal inserts itself.
            strWk = MC_CMD_HPAGEBREAK & MC_CMDDELIMITER & vPlngPosRow ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdHPageBreak = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdHPageBreak")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdFormatNormal(ByRef rPudtRpt As z0repInfo, _
                    ByVal vPlngHedStartRow As Integer, ByVal vPlngHedEndRow As Integer, _
                    ByVal vPlngMeiStartRow As Integer, ByVal vPlngMeiEndRow As Integer _
                    ) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            '  Param(1): param(0)=Command String, param(1)=Dst HedStart, param(2)=Dst HedEnd
            '            param(3)=Dst MeiStart, param(4)=DstMeiEnd
            strWk = MC_CMD_FORMATNORMAL & MC_CMDDELIMITER & _
                    vPlngHedStartRow & MC_CMDDELIMITER & vPlngHedEndRow & MC_CMDDELIMITER & _
                    vPlngMeiStartRow & MC_CMDDELIMITER & vPlngMeiEndRow ' command line
            ' Rows of the header and of one body block in the template. On replay lcmdFormatNormal
            ' derives the output range and page breaks from them and from the sheet's line count.
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdFormatNormal = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdFormatNormal")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdFormatSpecial(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngDstStartRow As Integer, ByVal vPlngDstStartCol As Integer, _
                        ByVal vPlngDstEndRow As Integer, ByVal vPlngDstEndCol As Integer, _
                        ByVal vPlngSrcStartRow As Integer, ByVal vPlngSrcStartCol As Integer, _
                        ByVal vPlngSrcEndRow As Integer, ByVal vPlngSrcEndCol As Integer _
                       ) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' Destination rectangle first, then the template rectangle, each as start row, start
            ' column, end row, end column.
            strWk = MC_CMD_FORMATSPECIAL & MC_CMDDELIMITER & _
                    vPlngDstStartRow & MC_CMDDELIMITER & vPlngDstStartCol & MC_CMDDELIMITER & _
                    vPlngDstEndRow & MC_CMDDELIMITER & vPlngDstEndCol & MC_CMDDELIMITER & _
                    vPlngSrcStartRow & MC_CMDDELIMITER & vPlngSrcStartCol & MC_CMDDELIMITER & _
                    vPlngSrcEndRow & MC_CMDDELIMITER & vPlngSrcEndCol ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdFormatSpecial = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdFormatSpecial")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdFormatSpecialRow(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngDstStartRow As Integer, _
                        ByVal vPlngDstEndRow As Integer, _
                        ByVal vPlngSrcStartRow As Integer, _
                        ByVal vPlngSrcEndRow As Integer _
                       ) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' Destination rows, then template rows, in the positions lcmdFormatSpecialRow reads.
            strWk = MC_CMD_FORMATSPECIALROW & MC_CMDDELIMITER & _
                    vPlngDstStartRow & MC_CMDDELIMITER & _
                    vPlngDstEndRow & MC_CMDDELIMITER & _
                    vPlngSrcStartRow & MC_CMDDELIMITER & _
                    vPlngSrcEndRow ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdFormatSpecialRow = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdFormatSpecialRow")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdFormatSpecialCol(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngDstStartCol As Integer, _
                        ByVal vPlngDstEndCol As Integer, _
                        ByVal vPlngSrcStartCol As Integer, _
                        ByVal vPlngSrcEndCol As Integer _
                       ) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

            ' Destination columns, then template columns, in the positions lcmdFormatSpecialCol
            ' reads.
            strWk = MC_CMD_FORMATSPECIALCOL & MC_CMDDELIMITER & _
                    vPlngDstStartCol & MC_CMDDELIMITER & _
                    vPlngDstEndCol & MC_CMDDELIMITER & _
                    vPlngSrcStartCol & MC_CMDDELIMITER & _
                    vPlngSrcEndCol ' command line
            PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdFormatSpecialCol = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdFormatSpecialCol")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function doPrint(ByRef rPudtRpt As z0repInfo) As Boolean
        On Error GoTo Err_Handler
            Dim i As Integer

            '- Start application of Excel
            If Not lcmdInitApp(rPudtRpt) Then GoTo Exit_Function

            '- Open Source File
            If Not lcmdOpenSrc(rPudtRpt) Then GoTo Exit_Function

            '- Dataset loop
            For i = 0 To rPudtRpt.lngDatCount - 1
                ' create the dst file to prepare the command execution
                ' and copy the template file for the output.
                If Not lcmdInitDst(rPudtRpt, i) Then GoTo Exit_Function

                ' Each dataset gets its own workbook: lcmdInitDst records path i and clears
                ' blnOpenDst, and the command file's NEWPAGE creates the workbook. It is then
                ' saved, printed and closed before the next index. With lngDatCount 0 the loop
                ' body never runs.
                If Not lcommandLoop(rPudtRpt, i) Then GoTo Exit_Function

                '- save destination file
                If Not lcmdSaveDst(rPudtRpt, i) Then GoTo Exit_Function

                '- print destination file
                If Not lcmdPrintDst(rPudtRpt, i) Then GoTo Exit_Function

                ' Closing resets objDst and blnOpenDst, so the next dataset's commands need their
                ' own NEWPAGE before any command that acts on the output.
                lcmdCloseDst(rPudtRpt, i)
            Next

            '- close file
            lcmdCloseSrc(rPudtRpt)
            ' Reached only when every dataset succeeded; the template closes before the
            ' application ends.
            lcmdTermApp(rPudtRpt)

        doPrint = True

Exit_Function:
        On Error GoTo 0
        ' The function value is still False after every early jump and after the handler resumes,
        ' so this one check routes all failures through lcmdCloseAll.
        If Not doPrint Then lcmdCloseAll(rPudtRpt)
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "doPrint")
        Resume Exit_Function
    End Function

    ''' <summary>
    ''' Like doPrint, except that all datasets build one workbook, which is saved, printed and
    ''' closed once at the end.
    ''' </summary>
    Public Function doPrintSet(ByRef rPudtRpt As z0repInfo) As Boolean
        On Error GoTo Err_Handler
            Dim i As Integer

            '- Start application of Excel
            If Not lcmdInitApp(rPudtRpt) Then GoTo Exit_Function

            '- Open Source File
            If Not lcmdOpenSrc(rPudtRpt) Then GoTo Exit_Function

            ' One output path at index 0 serves all datasets. The first dataset's NEWPAGE creates
            ' the workbook, and each later NEWPAGE adds a sheet to it.
            If Not lcmdInitDst(rPudtRpt, 0) Then GoTo Exit_Function

            '- Dataset loop
            For i = 0 To rPudtRpt.lngDatCount - 1
                ' create the dst file to prepare the command execution
                ' and copy the template file for the output.

                If Not lcommandLoop(rPudtRpt, i) Then GoTo Exit_Function
            Next

                '- save destination file
                If Not lcmdSaveDst(rPudtRpt, 0) Then GoTo Exit_Function

                '- print destination file
                If Not lcmdPrintDst(rPudtRpt, 0) Then GoTo Exit_Function

                ' Runs once after the last dataset; a failing dataset stops the run before
                ' anything is saved or printed.
                lcmdCloseDst(rPudtRpt, 0)
            
            '- close file
            lcmdCloseSrc(rPudtRpt)
            ' Same shutdown order as doPrint: template first, then the application.
            lcmdTermApp(rPudtRpt)

        doPrintSet = True

Exit_Function:
        On Error GoTo 0
        ' Same cleanup rule as doPrint.
        If Not doPrintSet Then lcmdCloseAll(rPudtRpt)
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "doPrintSet")
        Resume Exit_Function
    End Function

    ''' <summary>
    ''' Builds one workbook from all datasets like doPrintSet and saves it, but shows the
    ''' application instead of printing.
    ''' </summary>
    Public Function doPreview(ByRef rPudtRpt As z0repInfo) As Boolean
        On Error GoTo Err_Handler
            Dim i As Integer

            '- Normal report
            '- Start application of Excel
            If Not lcmdInitApp(rPudtRpt) Then GoTo Exit_Function

            '- Open Source File
            If Not lcmdOpenSrc(rPudtRpt) Then GoTo Exit_Function

            '- Create one report file for multi dataset
            If Not lcmdInitDst(rPudtRpt, 0) Then GoTo Exit_Function

            '- Dataset loop
            For i = 0 To rPudtRpt.lngDatCount - 1
                ' create the dst file to prepare the command execution
                ' and copy the template file for the output.

                If Not lcommandLoop(rPudtRpt, i) Then GoTo Exit_Function
            Next

                '- save destination file
                If Not lcmdSaveDst(rPudtRpt, 0) Then GoTo Exit_Function

            '- close file
            lcmdCloseSrc(rPudtRpt)

            '- visible mode
            If Not lcmdShowApp(rPudtRpt) Then GoTo Exit_Function

            ' Ends with the quit flag False after sShow. The output workbook is saved but not
            ' closed on this path.
            lcmdTermApp(rPudtRpt, False)

        doPreview = True

Exit_Function:
        On Error GoTo 0
        ' On failure lcmdCloseAll ends the application with the default quit flag, unlike the
        ' success path.
        If Not doPreview Then lcmdCloseAll(rPudtRpt)
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "doPreview")
        Resume Exit_Function
    End Function
    '----------------------------------------------------------------------------------------------------
    '   Name:
    '   Desc:
    '----------------------------------------------------------------------------------------------------
    Public Function putCmdMatrixTransform(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngTargetStartRow As Integer, ByVal vPlngTargetStartCol As Integer, _
                        ByVal vPlngTitleStartRow As Integer, ByVal vPlngTitleStartCol As Integer, _
                        ByVal vPlngTitleEndRow As Integer, ByVal vPlngTitleEndCol As Integer, _
                        ByVal vPlngDirection As Integer _
                       ) As Boolean
        On Error GoTo Err_Handler
            Dim strWk As String

                ' Seven integers after the name: target start row and column, title range start
                ' row and column, title range end row and column, then direction. These are the
                ' positions lcmdMatrixTransform reads.
                strWk = MC_CMD_MATRIXTRANSFORM & MC_CMDDELIMITER & _
                        vPlngTargetStartRow & MC_CMDDELIMITER & vPlngTargetStartCol & MC_CMDDELIMITER & _
                        vPlngTitleStartRow & MC_CMDDELIMITER & vPlngTitleStartCol & MC_CMDDELIMITER & _
                        vPlngTitleEndRow & MC_CMDDELIMITER & vPlngTitleEndCol & MC_CMDDELIMITER & _
                        vPlngDirection ' command line
                PrintLine(rPudtRpt.intFileCmd, strWk)                                       ' write line

        putCmdMatrixTransform = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "putCmdMatrixTransform")
        Resume Exit_Function

    End Function

    '----------------------------------------------------------------------------------------------------
    '   Name:    lcmdMatrixTransform
    '   Desc:     Matrix transform
    '----------------------------------------------------------------------------------------------------
    Private Function lcmdMatrixTransform(ByRef rPudtRpt As z0repInfo, _
                        ByVal vPlngPageNo As Integer, _
                        ByRef rPstrParam() As String _
                        ) As Boolean
        On Error GoTo Err_Handler
            Dim lngDirection As Integer
            Dim lngTargetStartRow As Integer
            Dim lngTargetStartCol As Integer
            Dim lngTitleStartRow As Integer
            Dim lngTitleStartCol As Integer
            Dim lngTitleEndRow As Integer
            Dim lngTitleEndCol As Integer

            '  Param(1): param(0)=Command String, param(1)=Target StartRow, param(2)=Target StartCol,
            '            param(3)=Title StartRow, param(4)=Title StartCol
            '            param(5)=Tiltle EndRow, param(6)=Title EndCol, param(7)=Direction
            lngTargetStartRow = Val(rPstrParam(1))
            lngTargetStartCol = Val(rPstrParam(2))
            lngTitleStartRow = Val(rPstrParam(3))
            lngTitleStartCol = Val(rPstrParam(4))
            lngTitleEndRow = Val(rPstrParam(5))
            lngTitleEndCol = Val(rPstrParam(6))
            ' Direction goes to sMatrixTransform as an integer, with no range check here.
            lngDirection = Val(rPstrParam(7))
            lngTitleEndRow = Val(rPstrParam(5))

            ' Unlike the FORMAT handlers, this passes the template workbook but not strPageSrc, so
            ' it acts on the current output sheet and the template workbook object.
            If Not MclsApp.sMatrixTransform(rPudtRpt.udtApp, rPudtRpt.objDst, rPudtRpt.strPageDst, _
                    lngTargetStartRow, lngTargetStartCol, _
                    lngTitleStartRow, lngTitleStartCol, lngTitleEndRow, lngTitleEndCol, _
                    lngDirection, _
                    rPudtRpt.objSrc) Then Exit Function
        lcmdMatrixTransform = True

Exit_Function:
        On Error GoTo 0
        Exit Function

Err_Handler:
        Call ErrAction(rPudtRpt, "CmdMatrixTransform")
        Resume Exit_Function

    End Function

End Class
