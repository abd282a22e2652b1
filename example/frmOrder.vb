''' <summary>
''' An order form driven by conf\rules\frmOrder-a/-e/-c.properties. The library runs the rules;
''' dispatch carries out the actions they name.
''' </summary>
Public Class frmOrder
    Inherits z0baseForm

    Private lvcls_form As New z0form
    Private lvcls_disp As New z0dispMessage
    ''' <summary>
    ''' Keyed by control Name and filled by laddField; adding a second control with the same name
    ''' replaces the earlier entry.
    ''' </summary>
    Private lvobj_fields As New Dictionary(Of String, Control)
    ''' <summary>
    ''' Ticks every 1000 ms once enabled; it is handed to lvcls_form in the constructor rather than
    ''' placed on the form.
    ''' </summary>
    Private lvobj_timer As New z0baseTimer With {.Name = "tmrClock", .Interval = 1000}

    Public Sub New(ByVal vpcls_db As z0database)
        Name = "frmOrder"
        Text = "Order"
        KeyPreview = True
        ClientSize = New Size(560, 420)
        ' label, field name: text boxes in two columns
        Dim llng_no As Integer = 0
        ' Each entry is "label:control name"; entries are placed two per row, left column first.
        For Each lstr_field As String In {"Year:txtYear", "Month:txtMonth", "Day:txtDay", "Date:txtDate", "Era:txtEra",
                                          "Era year:txtWaYear", "Amount:txtAmount", "Payment code:txtCode", "Payment:txtPayment",
                                          "Today:txtToday", "Memo:txtMemo", "Clock:txtClock"}
            Dim lstr_parts() As String = lstr_field.Split(":"c)
            ' Even entries go to x 10, odd ones to x 280. Entry 3 (Date) gets x 280 and y
            ' (3\2)*26+10 = 36; its box sits at x 375.
            Dim llng_x As Integer = (llng_no Mod 2) * 270 + 10
            ' Twelve entries fill six rows, the last at y 140, so the combo and check box at 170
            ' sit below them.
            Dim llng_y As Integer = (llng_no \ 2) * 26 + 10
            Controls.Add(New Label With {.Text = lstr_parts(0), .Left = llng_x, .Top = llng_y + 3, .Width = 90})
            laddField(New TextBox With {.Name = lstr_parts(1), .Left = llng_x + 95, .Top = llng_y, .Width = 150})
            llng_no += 1
        Next
        laddField(New ComboBox With {.Name = "cboSlip", .Left = 105, .Top = 170, .Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList})
        laddField(New CheckBox With {.Name = "chkDone", .Text = "Done", .Left = 375, .Top = 170})
        Dim lobj_grid As New z0baseGrid With {.Name = "grdLines", .Left = 10, .Top = 200, .Width = 540, .Height = 150, .AllowUserToAddRows = False}
        For Each lstr_column As String In {"code", "name", "amount"}
            lobj_grid.Columns.Add(lstr_column, lstr_column)
        Next
        laddField(lobj_grid)
        laddField(New Button With {.Name = "btnCalc", .Text = "Calc", .Left = 10, .Top = 360})
        laddField(New Button With {.Name = "btnSave", .Text = "Save (F12)", .Left = 100, .Top = 360})

        ' The database, the owning form and the timer are given to lvcls_form before init. The
        ' timer starts only after init has returned.
        lvcls_form.setDatabase(vpcls_db)
        lvcls_form.thisObject = Me
        lvcls_form.registControl(lvobj_timer)
        lvcls_form.init()
        lvobj_timer.Enabled = True
    End Sub

    Private Sub laddField(ByVal vpobj_control As Control)
        Controls.Add(vpobj_control)
        lvobj_fields(vpobj_control.Name) = vpobj_control
    End Sub

    ''' <summary>
    ''' save: runs the Save checks, then marks the form saved. clear: empties the order fields.
    ''' </summary>
    Public Overrides Function dispatch(ByVal vpstr_mode As String, ByRef rpstr_retvalue As String,
                                       ByRef rpstr_errormessage As String, ByRef vpstr_params() As String) As Boolean
        Select Case vpstr_mode
            Case "save"
                ' When the Save checks fail, False is returned and the form keeps its changed
                ' state.
                If Not lvcls_form.checkItems("Save") Then Return False
                lvcls_form.setChanged(False)
                lvcls_disp.dispInfo("Saved: " & lvcls_form.getPropString("txtDate") & " " & lvcls_form.getPropString("txtAmount"))
            Case "clear"
                ' Each parameter is a field name set to an empty string; an empty array clears
                ' nothing.
                For Each lstr_field As String In vpstr_params
                    lvcls_form.setPropString(lstr_field, "")
                Next
        End Select
        ' Any mode other than save or clear also returns True without acting.
        Return True
    End Function

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' The timer is disposed here because it was never added to the form's Controls.
        lvobj_timer.Dispose()
        lvcls_form.free()
    End Sub

End Class
