<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Helpers shared by the tests: running a real form in its own message loop.
Public Module TestSupport

    ' Texts of the message boxes that runForm closed, in order.
    Public gvcol_messages As New List(Of String)

    ' Shows the form with Application.Run and runs each step from a timer, one step a tick, then
    ' closes the form. An open message box is closed first and its text kept in gvcol_messages.
    ' A failed step closes the form at once and is raised again here.
    Public Sub runForm(ByVal vpobj_form As Form, ByVal ParamArray vpobj_steps() As Action)
        Dim lobj_timer As New Timer With {.Interval = 300}
        Dim llng_step As Integer = 0
        Dim lobj_error As Exception = Nothing
        gvcol_messages.Clear()
        AddHandler lobj_timer.Tick, Sub()
                                        If closeMessageBox() Then Exit Sub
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
                                        Do While closeMessageBox()
                                        Loop
                                    End Sub
        lobj_timer.Start()
        Application.Run(vpobj_form)
        lobj_timer.Dispose()
        If lobj_error IsNot Nothing Then Throw New Exception(lobj_error.Message, lobj_error)
    End Sub

    ' Closes the open message box of Mono's Windows Forms, keeping its text.
    Private Function closeMessageBox() As Boolean
        For Each lobj_form As Form In Application.OpenForms
            Dim lobj_field = lobj_form.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If lobj_field IsNot Nothing Then
                gvcol_messages.Add(CStr(lobj_field.GetValue(lobj_form)))
                lobj_form.Close()
                Return True
            End If
        Next
        Return False
    End Function

End Module
