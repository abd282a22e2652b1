' The example program's order form (example/), run as the example runs it.
Public Class ExampleTests

    <Fact>
    Public Sub OrderFormCalculatesChecksAndSaves()
        ' A connected database is handed to the form, and asserting connect stops the test before
        ' the form is built without one.
        Dim lcls_db As New z0database
        Assert.True(lcls_db.connect())
        Dim lobj_form As New KSPExample.frmOrder(lcls_db)
        ' Controls are looked up by name in the form's top-level Controls collection only, so each
        ' name must belong to a control added directly to the form.
        Dim lobj_field As Func(Of String, Control) = Function(lstr_name) lobj_form.Controls(lstr_name)
        runForm(lobj_form,
                Sub()
                    lobj_field("txtYear").Text = "1995" : lobj_field("txtMonth").Text = "3" : lobj_field("txtDay").Text = "15"
                    lobj_field("txtCode").Text = "3" : lobj_field("txtAmount").Text = "12.5"
                    CType(lobj_field("btnCalc"), Button).PerformClick()
                    Assert.Equal("19950315", lobj_field("txtDate").Text)
                    Assert.Equal("H", lobj_field("txtEra").Text)
                    Assert.Equal("07", lobj_field("txtWaYear").Text)
                    Assert.Equal("即払い", lobj_field("txtPayment").Text)
                    Assert.Equal(CStr(Today.Year), lobj_field("txtToday").Text)
                    CType(lobj_field("btnSave"), Button).PerformClick()
                    lobj_field("txtAmount").Text = "1200"
                    CType(lobj_field("btnSave"), Button).PerformClick()
                End Sub)
        ' Two saves give two messages in order: the first save, with 12.5, fails the whole-number
        ' rule, and the second, with 1200, reports the save.
        Assert.Equal({"Amountは数値(小数なし)で入力してください。", "Saved: 19950315 1200"}, gvcol_messages)
        lcls_db.disconnect()
    End Sub

End Class
