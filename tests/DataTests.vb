' Data-layer jobs against the PostgreSQL server that .ci/run starts (src/conf/ksp.ini).
Public Class DataTests

    ''' <summary>
    ''' Every test that touches the database starts here. It connects, then runs the dbtestclear
    ''' file with an empty section and no parameters, so each test begins from whatever state that
    ''' file sets up. The text from getLastError is passed as the assertion message, so a failed
    ''' connect or script shows its cause.
    ''' </summary>
    Private Function lconnect() As z0database
        Dim lcls_db As New z0database
        Assert.True(lcls_db.connect(), lcls_db.getLastError())
        Assert.True(lcls_db.executeFile("dbtestclear", "", ""), lcls_db.getLastError())
        Return lcls_db
    End Function

    ''' <summary>
    ''' Reads the NAME column of every row that the selSample section returns for parameter "0" and
    ''' joins the values, each followed by a semicolon. For example, a single row named "committed"
    ''' gives "committed;", which is what the transaction test compares against.
    ''' </summary>
    Private Function lreadNames(ByVal vpcls_db As z0database) As String
        Dim lcls_rs As New z0dbResultset
        Dim lcls_str As New z0string
        Dim lstr_names As String = ""
        Assert.True(vpcls_db.openResultsetFile(lcls_rs, "dbtest", "selSample", lcls_str.addParam("0")), vpcls_db.getLastError())
        Do Until vpcls_db.isEOF(lcls_rs)
            lstr_names = lstr_names & vpcls_db.getStringValue(lcls_rs, "NAME") & ";"
            vpcls_db.moveNext(lcls_rs)
        Loop
        vpcls_db.closeResultset(lcls_rs)
        Return lstr_names
    End Function

    <Fact>
    Public Sub SqlFilesRunWithParameters()
        Dim lcls_db As z0database = lconnect()
        Dim lcls_str As New z0string
        Dim lstr_param As String = lcls_str.addParam("1")
        ' The second addParam call appends to the parameter list built from "1". getSqlString
        ' turns O'Neil into a SQL literal, and the later read-back of the exact text "O'Neil"
        ' checks that the apostrophe survived the quoting.
        lstr_param = lcls_str.addParam(lstr_param, lcls_db.getSqlString("O'Neil"))
        Assert.True(lcls_db.executeFile("dbtest", "insSample", lstr_param), lcls_db.getLastError())
        ' getSqlLong is given an empty string, and this row's NAME is later expected to read back
        ' as "", so an empty number has to produce something the INSERT accepts.
        Assert.True(lcls_db.execute("INSERT INTO ksp_sample VALUES (2, " & lcls_db.getSqlLong("") & ")"))

        Dim lcls_rs As New z0dbResultset
        ' With parameter "1", selSample is expected to return the row with ID 1 and then the row
        ' with ID 2, in that order.
        Assert.True(lcls_db.openResultsetFile(lcls_rs, "dbtest", "selSample", lcls_str.addParam("1")))
        Assert.Equal(2, lcls_db.getColCount(lcls_rs))
        ' Column indexes start at zero here: with two columns, index 1 is the name column.
        ' PostgreSQL reports unquoted identifiers in lower case, while the value lookups below use
        ' "ID" and "NAME" in upper case and still find their columns.
        Assert.Equal("name", lcls_db.getColName(lcls_rs, 1))
        Assert.Equal(1, lcls_db.getLongValue(lcls_rs, "ID"))
        Assert.Equal("O'Neil", lcls_db.getStringValue(lcls_rs, "NAME"))
        lcls_db.moveNext(lcls_rs)
        Assert.True(lcls_db.getStringValue(lcls_rs, "NAME") = "")
        lcls_db.moveNext(lcls_rs)
        Assert.True(lcls_db.isEOF(lcls_rs))
        lcls_db.closeResultset(lcls_rs)

        ' A failed open returns False and puts the missing section name into getLastError. An SQL
        ' error does the same with the table name.
        Assert.False(lcls_db.openResultsetFile(lcls_rs, "dbtest", "noSection", ""))
        Assert.Contains("noSection", lcls_db.getLastError())
        Assert.False(lcls_db.execute("SELECT * FROM no_such_table"))
        Assert.Contains("no_such_table", lcls_db.getLastError())
        lcls_db.disconnect()

        ' the layer beneath: a failed open leaves nothing for closeResultset to trip on
        Dim lcls_ado As New z0oleDb
        Dim lobj_conn As z0oleDbConnection = Nothing
        Dim lobj_rs As z0oleDbRecordSet = Nothing
        Dim lstr_connect As String = ""
        ' The raw connection string is read from the dbconnect key of the config section, so this
        ' lower layer uses the same server as z0database.
        Assert.True((New z0property).getString("config", "dbconnect", lstr_connect, "", True))
        Assert.True(lcls_ado.connect(lobj_conn, lstr_connect))
        Assert.False(lcls_ado.openResultset(lobj_conn, lobj_rs, "SELECT * FROM no_such_table"))
        lcls_ado.closeResultset(lobj_rs)
        lcls_ado.disconnect(lobj_conn)
    End Sub

    <Fact>
    Public Sub TransactionsRollBackAndCommit()
        Dim lcls_db As z0database = lconnect()
        ' The first insert is rolled back and the second is committed, so lreadNames must return
        ' only the committed row.
        Assert.True(lcls_db.tranBegin())
        Assert.True(lcls_db.execute("INSERT INTO ksp_sample VALUES (1, 'rolled back')"))
        Assert.True(lcls_db.tranRollback())
        Assert.True(lcls_db.tranBegin())
        Assert.True(lcls_db.execute("INSERT INTO ksp_sample VALUES (2, 'committed')"))
        Assert.True(lcls_db.tranCommit())
        Assert.Equal("committed;", lreadNames(lcls_db))
        lcls_db.disconnect()
    End Sub

    <Fact>
    Public Sub StoredProcedureFillsResults()
        Dim lcls_db As z0database = lconnect()
        Dim lobj_ids() As Object = {"a", "b"}
        Dim lobj_values() As Object = {6, 7}
        Dim lobj_resids() As Object = {"product", "total"}
        Dim lobj_results() As Object = Nothing
        ' The arguments are the procedure name, the input count, the input names and values, the
        ' output count, the output names, and the array that receives the results. With a=6 and
        ' b=7, the expected product is 42 and the total is 13.
        Assert.True(lcls_db.doProcedure("ksp_calc", 2, lobj_ids, lobj_values, 2, lobj_resids, lobj_results), lcls_db.getLastError())
        Assert.Equal(New Object() {42, 13}, lobj_results)
        ' An unknown procedure must fail, not throw, and its name must appear in the error text.
        Assert.False(lcls_db.doProcedure("no_such_procedure", 2, lobj_ids, lobj_values, 2, lobj_resids, lobj_results))
        Assert.Contains("no_such_procedure", lcls_db.getLastError())
        lcls_db.disconnect()
    End Sub

    <Fact>
    Public Sub CodeListsReadThroughTheDefines()
        Dim lcls_db As z0database = lconnect()
        Dim lcls_codelist As New z0codelistUtils
        lcls_codelist.setDatabase(lcls_db)
        Dim llng_count As Integer
        Dim lcol_object As New Collection
        ' Reads list haraikbn with one key value, "2", into a single Collection. The count must
        ' come back as 1, and the row's payment_name must be the lump-sum payment label.
        Assert.True(lcls_codelist.getObject_Renamed("haraikbn", llng_count, lcol_object, 1, {"2"}), lcls_codelist.getLastError())
        Assert.Equal(1, llng_count)
        Assert.Equal("一時払い", lcol_object("payment_name"))
        Dim lcol_objects() As Collection = Nothing
        ' Reads list denkbn with no key values into an array of Collections. All five rows must
        ' come back, indexed from zero, so the first row's cd is "1" and the fifth row holds the
        ' last slip name.
        Assert.True(lcls_codelist.getObjects("denkbn", llng_count, lcol_objects, 0, Nothing), lcls_codelist.getLastError())
        Assert.Equal(5, llng_count)
        Assert.Equal("1", lcol_objects(0)("cd"))
        Assert.Equal("解約返料", lcol_objects(4)("slip_name"))
        Assert.False(lcls_codelist.getObjects("nolist", llng_count, lcol_objects, 0, Nothing))
        Assert.Contains("nolist", lcls_codelist.getLastError())
        lcls_db.disconnect()
    End Sub

    <Fact>
    Public Sub CookieKeepsTheLastValue()
        Dim lcls_db As z0database = lconnect()
        Dim lcls_cookie As New z0cookie
        lcls_cookie.setDatabase(lcls_db)
        Assert.True(lcls_cookie.setObject("term1", "proc1", "key", "最初"), lcls_cookie.getLastError())
        ' Writing the same term, process and key a second time must replace the first value, not
        ' add a row. The apostrophe in the new value also checks quoting on the way in.
        Assert.True(lcls_cookie.setObject("term1", "proc1", "key", "it's 2"), lcls_cookie.getLastError())
        Dim lstr_value As String = ""
        Assert.True(lcls_cookie.getObject_Renamed("term1", "proc1", "key", lstr_value))
        Assert.Equal("it's 2", lstr_value)
        lcls_db.disconnect()
    End Sub

    <Fact>
    Public Sub ServerTimeAgeAndEras()
        Dim lcls_db As z0database = lconnect()
        Dim lcls_server As New z0server
        lcls_server.setDatabase(lcls_db)
        Dim lstr_now As String = ""
        Assert.True(lcls_server.getSysdatetime(lstr_now), lcls_server.getLastError())
        ' The server time comes back as yyyyMMddHHmmss and must be within one minute of the local
        ' clock.
        Assert.InRange(DateTime.ParseExact(lstr_now, "yyyyMMddHHmmss", Nothing), Now.AddMinutes(-1), Now.AddMinutes(1))
        Dim llng_age As Integer
        ' The birth date is twenty years ago plus one day, so the twentieth birthday is tomorrow.
        ' An age of 19 shows that only completed years are counted.
        Assert.True(lcls_server.getAge(Now.AddYears(-20).AddDays(1).ToString("yyyyMMdd"), llng_age))
        Assert.Equal(19, llng_age)
        Dim lcol_eras() As Collection = Nothing
        ' Five eras are expected. The last one has code R and starts on 20190501.
        Assert.True(lcls_server.getNengoInfos(lcol_eras))
        Assert.Equal(5, lcol_eras.Length)
        Assert.Equal("R", lcol_eras(4)("cd"))
        Assert.Equal("20190501", lcol_eras(4)("startdate"))
        lcls_db.disconnect()
    End Sub

    <Fact>
    Public Sub MessagesFillPlaceholdersAndShowTheSystemName()
        Dim lcls_msg As New z0message
        ' The three trailing arguments fill the placeholders of error.numrange in order: the field
        ' name, the lower bound and the upper bound. An unknown key gives an empty string instead
        ' of an error.
        Assert.Equal("金額は1から9の範囲で入力してください。", lcls_msg.getMessage("errorcheck", "error.numrange", True, "金額", "1", "9"))
        Assert.Equal("", lcls_msg.getMessage("errorcheck", "no.such", False))
        ' closeMessagesDuring runs the action and leaves the shown message texts in gvcol_messages
        ' and their captions in gvcol_captions. The caption is expected to be the system name
        ' followed by the title in square brackets.
        closeMessagesDuring(Sub() Call (New z0dispMessage).dispError("失敗", "入力"))
        Assert.Equal({"失敗"}, gvcol_messages)
        Assert.Equal({"KSP[入力]"}, gvcol_captions)
    End Sub

    <Fact>
    Public Sub CombinationsAreChecked()
        Dim lcls_db As z0database = lconnect()
        Dim lcls_combine As New z0combine
        Dim lbln_result As Boolean = True
        ' Code 01 with payment class 1 passes and shows no message. Code 07 with payment class 2
        ' fails with the message that asks for the normal payment class. Code 90 with amounts 5000
        ' and 3000 fails because the receipt amount is below the replenishment amount.
        closeMessagesDuring(Sub() lbln_result = lcls_combine.Checkcombine(lcls_db, "01", "1", "1", 0, 0))
        Assert.True(lbln_result)
        Assert.Empty(gvcol_messages)
        closeMessagesDuring(Sub() lbln_result = lcls_combine.Checkcombine(lcls_db, "07", "1", "2", 0, 0))
        Assert.False(lbln_result)
        Assert.Equal({"自動車賠償責任の支払区分は通常分にしてください。"}, gvcol_messages)
        closeMessagesDuring(Sub() lbln_result = lcls_combine.Checkcombine(lcls_db, "90", "2", "1", 5000, 3000))
        Assert.False(lbln_result)
        Assert.Equal({"領収額が補充額より少なくなっています。"}, gvcol_messages)
        lcls_db.disconnect()
    End Sub

    <Fact>
    Public Sub DebugLogUsesTheTwentyFourHourClock()
        z0logger.debug("logged line")
        ' debug.log is read as Shift_JIS, and only its last line is checked: it must end with the
        ' logged text after a comma.
        Dim lstr_lines() As String = IO.File.ReadAllLines("debug.log", Text.Encoding.GetEncoding("shift_jis"))
        Dim lstr_last As String = lstr_lines(lstr_lines.Length - 1)
        Assert.EndsWith(",logged line", lstr_last)
        ' The first 19 characters are parsed with HH. A 12-hour stamp written in the afternoon
        ' would land twelve hours off and fall outside the one-minute window.
        Assert.InRange(DateTime.ParseExact(lstr_last.Substring(0, 19), "yyyy/MM/dd HH:mm:ss", Nothing), Now.AddMinutes(-1), Now.AddMinutes(1))
    End Sub

    <Fact>
    Public Sub FilesWrittenReadAndFound()
        Dim lcls_file As New z0file
        Dim lcls_info As New z0fileInfo
        ' Mode "w" writes the file and mode "r" reads it back. After two getLine calls on a
        ' two-line file, isEOF must already be True.
        Assert.True(lcls_file.openFile(lcls_info, "lines.txt", "w"))
        Assert.True(lcls_file.putLine(lcls_info, "first"))
        Assert.True(lcls_file.putLine(lcls_info, "second"))
        lcls_file.closeFile(lcls_info)
        Dim lstr_line As String = ""
        Assert.True(lcls_file.openFile(lcls_info, "lines.txt", "r"))
        Assert.True(lcls_file.getLine(lcls_info, lstr_line))
        Assert.Equal("first", lstr_line)
        Assert.True(lcls_file.getLine(lcls_info, lstr_line))
        Assert.True(lcls_file.isEOF(lcls_info))
        lcls_file.closeFile(lcls_info)
        Assert.True(lcls_file.isExist("lines.txt"))
        ' Deleting must return True, and isExist must then report the file as gone.
        Assert.True(lcls_file.deleteFile("lines.txt"))
        Assert.False(lcls_file.isExist("lines.txt"))
    End Sub

    <Fact>
    Public Sub BadPasswordIsReported()
        ' runInFolder runs the first action with a temporary folder path to set it up, then runs
        ' the second action. Here the setup copies app.ini and writes a conf/ksp.ini whose
        ' password has been replaced.
        runInFolder("ksp-badpass",
                    Sub(lstr_temp)
                        IO.File.Copy("app.ini", IO.Path.Combine(lstr_temp, "app.ini"), True)
                        IO.Directory.CreateDirectory(IO.Path.Combine(lstr_temp, "conf"))
                        IO.File.WriteAllText(IO.Path.Combine(lstr_temp, "conf", "ksp.ini"),
                                             IO.File.ReadAllText("conf/ksp.ini").Replace("Password=ksp", "Password=wrong"))
                    End Sub,
                    Sub()
                        Dim lcls_db As New z0database
                        Assert.False(lcls_db.connect())
                        Assert.Contains("password", lcls_db.getLastError())
                        ' A second connect after a failed one must fail again in the same way and
                        ' must not throw.
                        Assert.False(lcls_db.connect())
                    End Sub)
    End Sub

End Class
