' The Windows DLL stand-in (stubs/win32) through z0property, z0api, z0file and z0form.
Public Class Win32Tests

    ''' <summary>
    ''' Reading the default file takes an empty file name and True as the last argument. The values
    ''' expected here come from the app.ini in the current directory.
    ''' </summary>
    <Fact>
    Public Sub SettingsReadThroughAppIniAndWrittenBack()
        Dim lcls_prop As New z0property
        Dim lstr_value As String = ""
        Assert.True(lcls_prop.getString("config", "system.name", lstr_value, "", True))
        Assert.Equal("KSP", lstr_value)
        Dim llng_value As Integer
        ' The section and key are written in capitals here but in lower case above, so this lookup
        ' only passes if names are matched without regard to case.
        Assert.True(lcls_prop.getLong("CONFIG", "DBTIMEOUT", llng_value, "", True))
        Assert.Equal(30, llng_value)

        ' The file is deleted first, so the writes below start from nothing and the exact file
        ' text checked further down holds only what they add.
        IO.File.Delete("conf/written.ini")
        Assert.True(lcls_prop.setString("sec", "key", "値1", "written.ini"))
        ' Writing the same key a second time must replace its value, not add a second line. The
        ' file-content check below proves there is only one line for the key.
        Assert.True(lcls_prop.setString("sec", "key", "令和七年も宜しく", "written.ini"))
        Assert.True(lcls_prop.getString("sec", "key", lstr_value, "written.ini"))
        Assert.Equal("令和七年も宜しく", lstr_value)
        ' The written file must have a [sec] header, CRLF line ends and the non-ASCII text in an
        ' encoding that ReadAllText detects.
        Assert.Equal("[sec]" & vbCrLf & "key=令和七年も宜しく" & vbCrLf, IO.File.ReadAllText("conf/written.ini"))
        ' the same value through the rule-file reader (z0file)
        Dim llng_count As Integer
        Dim lstr_keys() As String = Nothing
        Dim lstr_values() As String = Nothing
        ' The key and value arrays come back by reference. Only their first llng_count entries
        ' count, so each check takes just that many.
        Assert.True(lcls_prop.getSectionStrings("sec", llng_count, lstr_keys, lstr_values, "written.ini"))
        Assert.Equal({"令和七年も宜しく"}, lstr_values.Take(llng_count))
        ' a value in square brackets is no section header
        Assert.True(lcls_prop.setString("sec", "list", "[1]", "written.ini"))
        Assert.True(lcls_prop.setString("sec", "last", "2", "written.ini"))
        Assert.True(lcls_prop.getSectionStrings("sec", llng_count, lstr_keys, lstr_values, "written.ini"))
        Assert.Equal({"令和七年も宜しく", "[1]", "2"}, lstr_values.Take(llng_count))

        ' A key that is not there gives False, and the error text names the missing key.
        Assert.False(lcls_prop.getString("config", "nokey", lstr_value, "", True))
        Assert.Contains("nokey", lcls_prop.getLastError())
    End Sub

    <Fact>
    Public Sub MissingAppIniIsReported()
        ' The temp folder name is fixed, so it may be left over from an earlier run. The prepare
        ' step deletes app.ini explicitly rather than expecting an empty folder.
        runInFolder("ksp-noini", Sub(lstr_temp) IO.File.Delete(IO.Path.Combine(lstr_temp, "app.ini")),
                    Sub()
                        Dim lcls_prop As New z0property
                        Dim lstr_value As String = ""
                        Assert.False(lcls_prop.getString("config", "system.name", lstr_value, "", True))
                        Assert.Contains("app.ini", lcls_prop.getLastError())
                    End Sub)
    End Sub

    <Fact>
    Public Sub OperatingSystemServices()
        Dim lcls_api As New z0api
        Dim lstr_name As String = ""
        Assert.True(lcls_api.APIgetComputerName(lstr_name))
        ' Machine names are compared without regard to case.
        Assert.Equal(Environment.MachineName.ToLower, lstr_name.ToLower)
        Assert.Equal(IO.Directory.GetCurrentDirectory(), lcls_api.APIgetCurrentDirectory())

        Dim lobj_watch As Stopwatch = Stopwatch.StartNew()
        lcls_api.APIsleep(200)
        ' The range allows for timer granularity below 200 ms and for a slow machine above it.
        Assert.InRange(lobj_watch.ElapsedMilliseconds, 190, 2000)

        Dim llng_exit As Integer
        ' With the wait flag True, the call returns after the shell ends and passes back its exit
        ' code, 3.
        Assert.True(lcls_api.APIcreateProcess("/bin/sh", "-c ""exit 3""", True, llng_exit))
        Assert.Equal(3, llng_exit)
        ' A registry key that is not there gives an empty string.
        Assert.Equal("", lcls_api.APIgetLocalMacRegString("SOFTWARE\KSP\Missing"))

        Dim llng_handle As Integer
        Dim llng_other As Integer
        ' Opening a name before any event has that name fails. After the create, the open returns
        ' a second handle to the same event.
        Assert.False(lcls_api.APIopenEvent(llng_other, "ksp-test-missing"))
        Assert.True(lcls_api.APIcreateEvent(llng_handle, "ksp-test-event"))
        Assert.True(lcls_api.APIopenEvent(llng_other, "ksp-test-event"))
        Assert.True(lcls_api.APIactiveEvent(llng_other))
        ' The event is set through the second handle, and the wait on the first handle sees it.
        Assert.True(lcls_api.APIwaitObject(llng_handle))
        Assert.True(lcls_api.APIcloseEvent(llng_other))
        Assert.True(lcls_api.APIcloseEvent(llng_handle))
        Assert.False(lcls_api.APIwaitObject(llng_handle))
        ' gone with its last handle: created again, it starts unset and a wait blocks until set,
        ' however long that takes (here longer than 65535 ms)
        Assert.True(lcls_api.APIcreateEvent(llng_handle, "ksp-test-event"))
        ' The wait runs on a pool thread with its own z0api. Wait(66000) returning False means it
        ' is still blocked past 65535 ms, so the timeout is not cut to 16 bits.
        Dim lobj_wait As Task(Of Boolean) = Task.Run(Function() (New z0api).APIwaitObject(llng_handle))
        Assert.False(lobj_wait.Wait(66000))
        Assert.True(lcls_api.APIactiveEvent(llng_handle))
        Assert.True(lobj_wait.Wait(5000))
        Assert.True(lobj_wait.Result)
        Assert.True(lcls_api.APIcloseEvent(llng_handle))
    End Sub

    <Fact>
    Public Sub FileCopied()
        Dim lcls_file As New z0file
        IO.File.WriteAllText("copy-src.txt", "abc")
        IO.Directory.CreateDirectory("work")
        ' The destination comes first and the source second. The backslash paths must resolve as
        ' folder separators, since the file is then read through a forward-slash path.
        Assert.True(lcls_file.copyFile("work\copy-dst.txt", "copy-src.txt"))
        Assert.Equal("abc", IO.File.ReadAllText("work/copy-dst.txt"))
        Assert.False(lcls_file.copyFile("work\copy-dst.txt", "no-such-file.txt"))
        IO.File.SetLastWriteTime("work/copy-dst.txt", #5/1/2019 2:07:09 PM#)
        Dim lstr_time As String = ""
        Assert.True(lcls_file.getTimestamp("work\copy-dst.txt", lstr_time))
        ' The timestamp is written as year/month/day and a 24-hour time.
        Assert.Equal("2019/05/01 14:07:09", lstr_time)
    End Sub

    <Fact>
    Public Sub EnterAndKeyEventsMoveTheFocus()
        Dim lobj_form As New Form With {.Name = "frmPlain"}
        Dim lobj_first As New TextBox With {.Name = "txtFirst", .TabIndex = 0}
        Dim lobj_second As New TextBox With {.Name = "txtSecond", .TabIndex = 1, .Top = 30}
        lobj_form.Controls.Add(lobj_first)
        lobj_form.Controls.Add(lobj_second)
        ' With KeyPreview on, the form sees the keys before the text box does.
        lobj_form.KeyPreview = True
        Dim lcls_form As New z0form
        lcls_form.thisObject = lobj_form
        ' runForm runs one step per 300 ms tick, so the posted message (code 13, Enter) and the
        ' key are handled before the next step checks the focus. Tab from the second box wraps to
        ' the first because there are only two boxes.
        runForm(lobj_form,
                Sub() lobj_first.Focus(),
                Sub() Assert.True((New z0api).APIpostMessage(lobj_first.Handle.ToInt32, &H102, 13, 0) <> 0),
                Sub() Assert.Same(lobj_second, lobj_form.ActiveControl),
                Sub() Assert.True((New z0api).APIkeybd_event(Keys.Tab, 0, 0, 0)),
                Sub() Assert.Same(lobj_first, lobj_form.ActiveControl))
        Assert.Empty(gvcol_messages)
    End Sub

    <Fact>
    Public Sub CaptureControlCopiesTheFormPixels()
        Dim lobj_form As New Form With {.Name = "frmPlain", .ClientSize = New Size(120, 80)}
        ' The red panel covers x 0–59, so pixel (20,40) falls inside it and (100,40) falls outside
        ' it.
        lobj_form.Controls.Add(New Panel With {.BackColor = Color.Red, .Size = New Size(60, 80)})
        Dim lcls_form As New z0form
        lcls_form.thisObject = lobj_form
        runForm(lobj_form,
                Sub()
                    Dim lobj_bitmap As Bitmap = lcls_form.CaptureControl(lobj_form)
                    Assert.Equal(Color.Red.ToArgb, lobj_bitmap.GetPixel(20, 40).ToArgb)
                    Assert.NotEqual(Color.Red.ToArgb, lobj_bitmap.GetPixel(100, 40).ToArgb)
                End Sub)
        Assert.Empty(gvcol_messages)
    End Sub

    ' The default printer is the CUPS PDF queue that .ci/run sets up; it writes to $HOME/PDF.
    <Fact>
    Public Sub PrintFormPrintsAPage()
        Dim lstr_dir As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        IO.Directory.CreateDirectory(lstr_dir)
        ' Existing PDFs are counted first, so only a new file counts. Printing finishes on its own
        ' time, which is why the loop below polls for up to 30 s.
        Dim llng_before As Integer = IO.Directory.GetFiles(lstr_dir, "*.pdf").Length
        Dim lobj_form As New Form With {.Name = "frmPlain", .ClientSize = New Size(120, 80)}
        Dim lcls_form As New z0form
        lcls_form.thisObject = lobj_form
        runForm(lobj_form, Sub() Assert.True(lcls_form.PrintForm()))
        Assert.Empty(gvcol_messages)
        Dim lobj_watch As Stopwatch = Stopwatch.StartNew()
        Do While IO.Directory.GetFiles(lstr_dir, "*.pdf").Length = llng_before And lobj_watch.ElapsedMilliseconds < 30000
            Threading.Thread.Sleep(200)
        Loop
        Assert.Equal(llng_before + 1, IO.Directory.GetFiles(lstr_dir, "*.pdf").Length)
    End Sub

End Class
