<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Helpers shared by the tests: running a real form in its own message loop.
Public Module TestSupport

    ' Texts and captions of the message boxes that were closed, in order.
    Public gvcol_messages As New List(Of String)
    Public gvcol_captions As New List(Of String)

    ' Runs the action while a timer closes every message box it opens (they are modal).
    Public Sub closeMessagesDuring(ByVal vpobj_action As Action)
        Dim lobj_timer As New Timer With {.Interval = 200}
        gvcol_messages.Clear()
        gvcol_captions.Clear()
        AddHandler lobj_timer.Tick, Sub() closeMessageBox()
        lobj_timer.Start()
        Try
            vpobj_action()
        Finally
            lobj_timer.Dispose()
        End Try
    End Sub

    ' Shows the form with Application.Run and runs each step from a timer, one step a tick, then
    ' closes the form. Message boxes are closed meanwhile (closeMessagesDuring). A failed step
    ' closes the form at once and is raised again here.
    Public Sub runForm(ByVal vpobj_form As Form, ByVal ParamArray vpobj_steps() As Action)
        Dim lobj_timer As New Timer With {.Interval = 300}
        Dim llng_step As Integer = 0
        Dim lobj_error As Exception = Nothing
        AddHandler lobj_timer.Tick, Sub()
                                        Try
                                            If llng_step < vpobj_steps.Length Then
                                                llng_step += 1
                                                vpobj_steps(llng_step - 1)()
                                                Exit Sub
                                            End If
                                        Catch ex As Exception
                                            lobj_error = ex
                                        End Try
                                        lobj_timer.Stop()
                                        vpobj_form.Close()
                                    End Sub
        lobj_timer.Start()
        closeMessagesDuring(Sub() Application.Run(vpobj_form))
        lobj_timer.Dispose()
        If lobj_error IsNot Nothing Then Throw New Exception(lobj_error.Message, lobj_error)
    End Sub

    ' Runs the action with a new folder under the temp folder as the current directory, for
    ' settings other than the shipped ones. vpobj_prepare fills the folder first.
    Public Sub runInFolder(ByVal vpstr_name As String, ByVal vpobj_prepare As Action(Of String), ByVal vpobj_action As Action)
        Dim lstr_dir As String = IO.Directory.GetCurrentDirectory()
        Dim lstr_temp As String = IO.Path.Combine(IO.Path.GetTempPath(), vpstr_name)
        IO.Directory.CreateDirectory(lstr_temp)
        vpobj_prepare(lstr_temp)
        IO.Directory.SetCurrentDirectory(lstr_temp)
        Try
            vpobj_action()
        Finally
            IO.Directory.SetCurrentDirectory(lstr_dir)
        End Try
    End Sub

    ' Closes the open message box of Mono's Windows Forms, keeping its text.
    Private Function closeMessageBox() As Boolean
        For Each lobj_form As Form In Application.OpenForms
            Dim lobj_field = lobj_form.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If lobj_field IsNot Nothing Then
                gvcol_messages.Add(CStr(lobj_field.GetValue(lobj_form)))
                gvcol_captions.Add(lobj_form.Text)
                lobj_form.Close()
                Return True
            End If
        Next
        Return False
    End Function

End Module
