' Form jobs on the real test form frmTest (TestForm.vb) and its rule files, under Xvfb.
Public Class FormTests

    ''' <summary>
    ''' Builds a TestForm on a freshly connected database and runs init on its z0form; a failed
    ''' connect reports getLastError in the test output.
    ''' </summary>
    Private Function lopenForm() As TestForm
        Dim lcls_db As New z0database
        Assert.True(lcls_db.connect(), lcls_db.getLastError())
        Dim lobj_form As New TestForm(lcls_db)
        Assert.True(lobj_form.gvcls_form.init())
        Return lobj_form
    End Function

    <Fact>
    Public Sub FormIsWrappedWithTitleAndState()
        Dim lobj_form As TestForm = lopenForm()
        Dim lcls_form As z0form = lobj_form.gvcls_form
        ' Each window-state request comes at the end of one step and is checked at the start of
        ' the next, after the requesting step has returned.
        runForm(lobj_form,
                Sub()
                    Assert.Equal("frmTest", lcls_form.getId())
                    Assert.False(lcls_form.getChanged())
                    lcls_form.setChanged(True)
                    ' setChanged(True) rewrites the caption as the original text, two spaces, a
                    ' dash and today's date, with ' (*)' at the end while the form counts as
                    ' changed.
                    Assert.EndsWith(" (*)", lobj_form.Text)
                    Assert.StartsWith("Test  - " & Now.ToString("yyyy/MM/dd"), lobj_form.Text)
                    Assert.Equal("activated", lobj_form.txtTick.Text)
                    lcls_form.doMinimized()
                End Sub,
                Sub()
                    Assert.Equal(FormWindowState.Minimized, lobj_form.WindowState)
                    lcls_form.doNormalize()
                End Sub,
                Sub()
                    Assert.Equal(FormWindowState.Normal, lobj_form.WindowState)
                    lcls_form.setEnabled(False)
                    Assert.False(lobj_form.Enabled)
                    lcls_form.setEnabled(True)
                    lcls_form.freeValue = "kept"
                    Assert.Equal("kept", lcls_form.freeValue)
                End Sub)
        ' Once runForm returns, the form is closed; unloadType holds the CloseReason as an
        ' Integer, UserClosing here, and free must still succeed.
        Assert.Equal(CInt(CloseReason.UserClosing), lcls_form.unloadType)
        Assert.True(lcls_form.free())
        ' An empty gvcol_messages means no rule or error produced a message during the run; the
        ' other form tests end on the same check.
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub FunctionKeyRunsEditThenActionRules()
        Dim lobj_form As TestForm = lopenForm()
        runForm(lobj_form,
                Sub() lobj_form.txtYear.Focus(),
                Sub() Call (New z0api).APIpostMessage(lobj_form.txtYear.Handle.ToInt32, &H100, Keys.F5, 0),
                Sub()
                    ' F5 runs the edit rule first, which fills txtName, and then the action rule,
                    ' which reaches dispatch as refresh with no parameter list.
                    Assert.Equal("F5 edit", lobj_form.txtName.Text)
                    Assert.Equal({"refresh"}, lobj_form.gvcol_actions)
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub EditRulesFillFieldsAndActionsReachDispatch()
        Dim lobj_form As TestForm = lopenForm()
        runForm(lobj_form,
                Sub()
                    lobj_form.txtYear.Text = "2019" : lobj_form.txtMonth.Text = "5" : lobj_form.txtDay.Text = "1"
                    lobj_form.txtCode.Text = "2" : lobj_form.txtMemo.Text = "memo 1"
                    lobj_form.btnCalc.PerformClick()
                    ' Year 2019, month 5 and day 1 are joined into the eight-digit 20190501, with
                    ' month and day zero-padded.
                    Assert.Equal("20190501", lobj_form.txtDate.Text)
                    Assert.Equal("一時払い", lobj_form.txtName.Text)
                    ' The era fields split the same date into R, 01, 05, 01: 2019-05-01 opens year
                    ' 01 of that era, while FoundationTests has 2019-04-30 still at H31.
                    Assert.Equal({"R", "01", "05", "01"}, {lobj_form.txtEra.Text, lobj_form.txtWaYear.Text, lobj_form.txtWaMonth.Text, lobj_form.txtWaDay.Text})
                    ' DateDiff by years compares only year numbers, so one is taken off while
                    ' today is before May 1; on 2025-03-01 it gives 6 and the age is 5.
                    Assert.Equal(CStr(DateDiff(DateInterval.Year, #5/1/2019#, Today) + If(Today < DateSerial(Today.Year, 5, 1), -1, 0)), lobj_form.txtAge.Text)
                    Assert.Equal(CStr(Today.Year), lobj_form.txtNow.Text)
                    Assert.Equal("second", lobj_form.gvcls_form.getListPropString("grdList", 2, "name"))
                    Assert.Equal("2025", lobj_form.txtHour.Text)
                    ' Only year and month change before each recalculation: February 2024 gives
                    ' 20240229 and February 2023 gives 20230228, the month's last day.
                    lobj_form.txtYear.Text = "2024" : lobj_form.txtMonth.Text = "2"
                    lobj_form.btnCalc.PerformClick()
                    Assert.Equal("20240229", lobj_form.txtMinute.Text)
                    lobj_form.txtYear.Text = "2023"
                    lobj_form.btnCalc.PerformClick()
                    Assert.Equal("20230228", lobj_form.txtMinute.Text)
                    ' txtMemo is cleared just before saving and is expected to read memo 1 again
                    ' once the save has run.
                    lobj_form.txtMemo.Text = ""
                    lobj_form.btnSave.PerformClick()
                    Assert.Equal("memo 1", lobj_form.txtMemo.Text)
                    ' The single entry shows that only btnSave reached dispatch, with mode save
                    ' and parameters txtName and 1; the btnCalc clicks added nothing.
                    Assert.Equal({"save(txtName,1)"}, lobj_form.gvcol_actions)
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

    ' Each check family once failing, with its message, and once passing.
    <Fact>
    Public Sub CheckRulesFailAndPass()
        Dim lobj_form As TestForm = lopenForm()
        Dim lobj_cases As New List(Of Tuple(Of String, String, String, String))
        ' section, failing values, passing values (field=value;...), message of the failure
        lobj_cases.Add(Tuple.Create("Required", "txtName=", "txtName=a", "得意先を入力してください。"))
        lobj_cases.Add(Tuple.Create("Anyone", "txtName=;txtCode=", "txtCode=1", "Name or codeのいずれかを入力してください。"))
        lobj_cases.Add(Tuple.Create("Num", "txtNow=1.25", "txtNow=1.5", "Amountは数値(小数1桁まで)で入力してください。"))
        lobj_cases.Add(Tuple.Create("Numrange", "txtNow=100.5", "txtNow=100", "Amountは1から100の範囲で入力してください。"))
        lobj_cases.Add(Tuple.Create("Numcomp", "txtYear=10;txtMonth=9", "txtMonth=10", "Yearsの大小関係が正しくありません。"))
        lobj_cases.Add(Tuple.Create("Strcomp", "txtYear=b;txtMonth=a", "txtMonth=b", "Codesの大小関係が正しくありません。"))
        ' あいう is six bytes against a four-byte limit, while あい is exactly four.
        lobj_cases.Add(Tuple.Create("Bytelength", "txtName=あいう", "txtName=あい", "Nameは4バイト以内で入力してください。"))
        ' Three lines break the two-line limit; abcd and efgh are two lines of exactly four
        ' characters each.
        lobj_cases.Add(Tuple.Create("Multiline", "txtMemo=ab" & vbCrLf & "cd" & vbCrLf & "ef", "txtMemo=abcd" & vbCrLf & "efgh", "Memoは1行4文字、2行以内で入力してください。"))
        lobj_cases.Add(Tuple.Create("Date", "txtYear=2023;txtMonth=2;txtDay=29", "txtYear=2024", "Dateは正しい日付で入力してください。"))
        lobj_cases.Add(Tuple.Create("Longdate", "txtDate=20230229", "txtDate=20240229", "Dateは正しい日付で入力してください。"))
        lobj_cases.Add(Tuple.Create("Time", "txtHour=24;txtMinute=00", "txtHour=23", "Timeは正しい時刻で入力してください。"))
        ' Requiredcond applies only for some codes: with code 5 an empty name fails and with code
        ' 4 it passes; Numcond is the other way round for 1.5.
        lobj_cases.Add(Tuple.Create("Requiredcond", "txtCode=5;txtName=", "txtCode=4", "Nameを入力してください。"))
        lobj_cases.Add(Tuple.Create("Numcond", "txtCode=4;txtNow=1.5", "txtCode=5", "Amountは数値(小数なし)で入力してください。"))
        lobj_cases.Add(Tuple.Create("Datecond", "txtCode=1;txtYear=2023;txtMonth=2;txtDay=29", "txtCode=2", "Dateは正しい日付で入力してください。"))
        ' Splits on ';' and cuts each pair at its first '=', so a value may contain '=' but not
        ' ';', and an empty value clears the field.
        Dim lobj_set As Action(Of String) = Sub(lstr_values)
                                                For Each lstr_pair As String In lstr_values.Split(";"c)
                                                    Dim llng_eq As Integer = lstr_pair.IndexOf("="c)
                                                    lobj_form.gvcls_form.setPropString(lstr_pair.Substring(0, llng_eq), lstr_pair.Substring(llng_eq + 1))
                                                Next
                                            End Sub
        Dim lobj_results As New List(Of String)
        runForm(lobj_form,
                Sub()
                    ' Values carry over from case to case, so the list order matters; passing
                    ' values overwrite failing ones, so for Numcomp txtYear stays 10 and only
                    ' txtMonth goes from 9 to 10.
                    For Each lobj_case In lobj_cases
                        lobj_set(lobj_case.Item2)
                        ' checkItems runs only the named rule section and returns False when it
                        ' fails, and the failure's message is collected in gvcol_messages.
                        lobj_results.Add(lobj_case.Item1 & ":" & lobj_form.gvcls_form.checkItems(lobj_case.Item1))
                        lobj_set(lobj_case.Item3)
                        lobj_results.Add(lobj_case.Item1 & ":" & lobj_form.gvcls_form.checkItems(lobj_case.Item1))
                    Next
                End Sub)
        ' Fourteen cases give 28 results alternating False then True, and exactly one message per
        ' case in list order, all from the failing calls.
        Assert.Equal(lobj_cases.SelectMany(Function(c) {c.Item1 & ":False", c.Item1 & ":True"}), lobj_results)
        Assert.Equal(lobj_cases.Select(Function(c) c.Item4), gvcol_messages)
    End Sub

    <Fact>
    Public Sub FieldsAreReachedByName()
        Dim lobj_form As TestForm = lopenForm()
        Dim lcls_form As z0form = lobj_form.gvcls_form
        runForm(lobj_form,
                Sub()
                    Assert.True(lcls_form.setPropString("txtName", "abc"))
                    Assert.Equal("abc", lcls_form.getPropString("txtName"))
                    lobj_form.chkFlag.Text = "Flag"
                    Assert.Equal("Flag", lcls_form.getPropCaption("chkFlag"))
                    Assert.True(lcls_form.setPropString("chkFlag", "1"))
                    Assert.True(lcls_form.getPropBoolean("chkFlag"))
                    Assert.True(lcls_form.setPropBoolean("rdoFlag", True))
                    Assert.True(lobj_form.rdoFlag.Checked)
                    Assert.True(lcls_form.setPropEnabled("txtName", False))
                    Assert.False(lcls_form.getPropEnabled("txtName"))
                    Assert.True(lcls_form.getPropVisible("txtName"))
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub ComboIsLoadedFromTheCodeList()
        Dim lobj_form As TestForm = lopenForm()
        runForm(lobj_form,
                Sub()
                    ' a blank entry comes first
                    Assert.Equal(6, lobj_form.cboSlip.Items.Count)
                    ' With the blank entry at index 0, index 3 is the third code, and
                    ' getPropString returns that code, 3, rather than the displayed text.
                    lobj_form.cboSlip.SelectedIndex = 3
                    Assert.Equal("3", lobj_form.gvcls_form.getPropString("cboSlip"))
                    Assert.StartsWith("振込 ", lobj_form.cboSlip.Text)
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub GridRowsAreSetSortedAndRemoved()
        Dim lobj_form As TestForm = lopenForm()
        Dim lcls_form As z0form = lobj_form.gvcls_form
        runForm(lobj_form,
                Sub()
                    Assert.Equal(3, lcls_form.getListPropCount("grdList"))
                    ' Select's 0-based index plus 1 gives rows 1 to 3; each comma-separated triple
                    ' is code, name, amount.
                    For Each lobj_row In {"3,c,5", "2,b,100", "1,b,20"}.Select(Function(v, i) Tuple.Create(i + 1, v.Split(","c)))
                        lcls_form.setListPropString("grdList", lobj_row.Item1, "code", lobj_row.Item2(0))
                        lcls_form.setListPropString("grdList", lobj_row.Item1, "name", lobj_row.Item2(1))
                        lcls_form.setListPropLong("grdList", lobj_row.Item1, "amount", CInt(lobj_row.Item2(2)))
                    Next
                    ' Sorting by name, then amount, puts the b rows as 20 before 100 and c last,
                    ' so codes read 1, 2, 3 and row 2 has amount 100.
                    Assert.True(lcls_form.setListPropSort("grdList", "name", "amount"))
                    Assert.Equal({"1", "2", "3"}, Enumerable.Range(1, 3).Select(Function(r) lcls_form.getListPropString("grdList", r, "code")))
                    Assert.Equal(100.0, lcls_form.getListPropDouble("grdList", 2, "amount"))
                    Assert.True(lcls_form.setListPropColVisible("grdList", "name", False))
                    Assert.False(lcls_form.getListCellVisibled("grdList", "name"))
                    Assert.True(lcls_form.getListCellVisibled("grdList", "amount"))
                    Assert.Equal("amount", lcls_form.getListColName("grdList", "3"))
                    ' Inserting at row 1 pushes code 1 down to row 2 and the count up to 4;
                    ' deleting row 1 brings code 1 back to the top.
                    Assert.True(lcls_form.setListPropInsertRow("grdList", 1))
                    Assert.Equal(4, lcls_form.getListPropCount("grdList"))
                    Assert.Equal("1", lcls_form.getListPropString("grdList", 2, "code"))
                    Assert.True(lcls_form.delListPropLine("grdList", 1))
                    Assert.Equal("1", lcls_form.getListPropString("grdList", 1, "code"))
                    lobj_form.grdList.ClearSelection()
                    ' The grid's own Rows collection is 0-based, so Rows(2) is the third row, the
                    ' only row selected after ClearSelection.
                    lobj_form.grdList.Rows(2).Selected = True
                    Assert.Equal(1, lcls_form.getListPropSelectrdRowCount("grdList"))
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub NumberFormatAndNumericKeyFilter()
        Dim lobj_form As TestForm = lopenForm()
        Dim lcls_api As New z0api
        runForm(lobj_form,
                Sub()
                    ' Text assigned in code before the masked box is focused and then left does
                    ' not mark the form as changed.
                    lobj_form.mskZip.Text = "1234567"
                    lobj_form.mskZip.Focus()
                End Sub,
                Sub() lobj_form.txtAmount.Focus(),
                Sub()
                    ' the masked box was left as it was
                    Assert.False(lobj_form.gvcls_form.getChanged())
                    ' The unformatted amount gets its format only once focus moves on to txtCode
                    ' in the next step.
                    lobj_form.txtAmount.Text = "1234567.5"
                    ' a number field with no lengths
                    Assert.True(lobj_form.gvcls_form.setPropString("txtCount", "1234"))
                    Assert.Equal("1234", lobj_form.txtCount.Text)
                End Sub,
                Sub() lobj_form.txtCode.Focus(),
                Sub()
                    ' The field shows the '#,###,##0.00' style checked in FoundationTests, while
                    ' getPropString gives the same value without group separators.
                    Assert.Equal("1,234,567.50", lobj_form.txtAmount.Text)
                    Assert.Equal("1234567.50", lobj_form.gvcls_form.getPropString("txtAmount"))
                    ' &H102 is WM_CHAR; 'a' and then '7' are posted, and only 7 reaches txtCode,
                    ' so the code field takes digits only.
                    lcls_api.APIpostMessage(lobj_form.txtCode.Handle.ToInt32, &H102, Asc("a"), 0)
                    lcls_api.APIpostMessage(lobj_form.txtCode.Handle.ToInt32, &H102, Asc("7"), 0)
                End Sub,
                Sub() Assert.Equal("7", lobj_form.txtCode.Text))
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub TimerRunsItsRules()
        Dim lobj_form As TestForm = lopenForm()
        runForm(lobj_form,
                Sub() lobj_form.tmrTick.Enabled = True,
                Sub()
                    Assert.Equal("ticked", lobj_form.txtTick.Text)
                    Assert.False(lobj_form.tmrTick.Enabled)
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub MousePointerWaitsAndComesBack()
        Dim lobj_form As TestForm = lopenForm()
        Dim lcls_mouse As New z0MouseUtils
        runForm(lobj_form,
                Sub()
                    Dim lobj_before As Cursor = Cursor.Current
                    lcls_mouse.pointerWait(lobj_form.gvcls_form)
                    Assert.Same(Cursors.WaitCursor, Cursor.Current)
                    ' pointerNormal puts back whatever cursor was current before pointerWait, not
                    ' a fixed default.
                    lcls_mouse.pointerNormal()
                    Assert.Same(lobj_before, Cursor.Current)
                End Sub)
    End Sub

    <Fact>
    Public Sub FileDialogReturnsTheChosenFile()
        Dim lobj_form As TestForm = lopenForm()
        Dim lstr_file As String = IO.Path.Combine(IO.Directory.GetCurrentDirectory(), "app.ini")
        Dim lstr_result As String = ""
        ' While getDlgPropFileName waits on the open dialog, this Windows Forms timer keeps
        ' ticking and fills in the file name.
        Dim lobj_picker As New Timer With {.Interval = 500}
        AddHandler lobj_picker.Tick, Sub()
                                         Dim lobj_flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                                         ' The name box and the open button are reached through
                                         ' private FileDialog fields by reflection and are then
                                         ' driven like user input.
                                         Dim lobj_name As ComboBox = GetType(FileDialog).GetField("fileNameComboBox", lobj_flags).GetValue(lobj_form.dlgOpen)
                                         ' Ticks that come before the dialog window is shown
                                         ' return early and leave the timer running for the next
                                         ' try.
                                         If lobj_name.FindForm() Is Nothing OrElse Not lobj_name.FindForm().Visible Then Exit Sub
                                         lobj_name.Text = lstr_file
                                         CType(GetType(FileDialog).GetField("openSaveButton", lobj_flags).GetValue(lobj_form.dlgOpen), Button).PerformClick()
                                         lobj_picker.Stop()
                                     End Sub
        runForm(lobj_form,
                Sub()
                    lobj_picker.Start()
                    lstr_result = lobj_form.gvcls_form.getDlgPropFileName("dlgOpen", "ini|*.ini")
                End Sub)
        Assert.Equal(lstr_file, lstr_result)
    End Sub

    <Fact>
    Public Sub TabsThroughTheirControl()
        Dim lobj_form As TestForm = lopenForm()
        runForm(lobj_form,
                Sub()
                    Dim lcls_tab As z0control = lobj_form.gvcls_form.getControls("tabMain")
                    lcls_tab.setTabString(1, "Renamed")
                    Assert.Equal("Renamed", lobj_form.tabMain.TabPages(1).Text)
                    lobj_form.tabMain.SelectedIndex = 1
                    ' Tab indexes are 0-based as in TabControl, so index 1 is the renamed second
                    ' page; getTabActivePage returns a Short, hence 1S.
                    Assert.Equal(1S, lcls_tab.getTabActivePage())
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

End Class
