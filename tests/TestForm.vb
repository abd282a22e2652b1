' The test form frmTest: an application form as KSP expects it (z0baseForm + z0form), with its
' rule files in data/conf/rules/frmTest-a/-e/-c.properties. dispatch records each action.
Public Class TestForm
    Inherits z0baseForm

    ''' <summary>
    ''' The constructor links it to the form with setDatabase and thisObject; the tests still call
    ''' init on it before use.
    ''' </summary>
    Public gvcls_form As New z0form
    Public gvcol_actions As New List(Of String)
    ''' <summary>
    ''' Declared without New: the constructor creates each text box and stores it by field name
    ''' through reflection, so each name in its list must match a public field here exactly.
    ''' </summary>
    Public txtYear, txtMonth, txtDay, txtDate, txtAmount, txtCode, txtName, txtEra, txtWaYear,
           txtWaMonth, txtWaDay, txtAge, txtNow, txtMemo, txtTick, txtHour, txtMinute, txtCount As TextBox
    Public mskZip As New MaskedTextBox With {.Name = "mskZip", .Mask = "000-0000", .Left = 420, .Top = 200}
    Public cboSlip As New ComboBox With {.Name = "cboSlip", .DropDownStyle = ComboBoxStyle.DropDownList}
    Public grdList As New z0baseGrid With {.Name = "grdList", .Top = 300, .Width = 400, .AllowUserToAddRows = False}
    Public chkFlag As New CheckBox With {.Name = "chkFlag"}
    Public rdoFlag As New RadioButton With {.Name = "rdoFlag"}
    Public btnSave As New Button With {.Name = "btnSave"}
    Public btnCalc As New Button With {.Name = "btnCalc"}
    Public tabMain As New TabControl With {.Name = "tabMain", .Left = 420}
    Public tmrTick As New z0baseTimer With {.Name = "tmrTick", .Interval = 100}
    ''' <summary>
    ''' OpenFileDialog has no Name, so its Tag carries the id that getDlgPropFileName looks up; like
    ''' the timer, it is registered with gvcls_form instead of being added to Controls.
    ''' </summary>
    Public dlgOpen As New OpenFileDialog With {.Tag = "dlgOpen"}

    Public Sub New(ByVal vpobj_db As z0database)
        Name = "frmTest"
        Text = "Test"
        ' KeyPreview lets the form see keys sent to its text boxes before the boxes do, which the
        ' F5 test depends on.
        KeyPreview = True
        ClientSize = New Size(640, 480)
        Dim llng_top As Integer = 0
        For Each lstr_name As String In {"txtYear", "txtMonth", "txtDay", "txtDate", "txtAmount", "txtCode", "txtName", "txtEra",
                                         "txtWaYear", "txtWaMonth", "txtWaDay", "txtAge", "txtNow", "txtMemo", "txtTick", "txtHour", "txtMinute", "txtCount"}
            ' Text boxes stack 16 pixels apart from the top; only txtMemo is multiline, for the
            ' memo checks.
            Dim lobj_text As New TextBox With {.Name = lstr_name, .Top = llng_top, .Multiline = (lstr_name = "txtMemo")}
            Me.GetType.GetField(lstr_name).SetValue(Me, lobj_text)
            llng_top += 16
        Next
        For Each lobj_control As Control In {txtYear, txtMonth, txtDay, txtDate, txtAmount, txtCode, txtName, txtEra, txtWaYear,
                                             txtWaMonth, txtWaDay, txtAge, txtNow, txtMemo, txtTick, txtHour, txtMinute, txtCount,
                                             mskZip, cboSlip, grdList, chkFlag, rdoFlag, btnSave, btnCalc, tabMain}
            Controls.Add(lobj_control)
        Next
        For Each lstr_name As String In {"code", "name", "amount"}
            grdList.Columns.Add(lstr_name, lstr_name)
        Next
        tabMain.TabPages.Add("tabFirst", "First")
        tabMain.TabPages.Add("tabSecond", "Second")
        gvcls_form.setDatabase(vpobj_db)
        gvcls_form.thisObject = Me
        gvcls_form.registControl(tmrTick)
        gvcls_form.registControl(dlgOpen)
    End Sub

    Public Overrides Function dispatch(ByVal vpstr_mode As String, ByRef rpstr_retvalue As String,
                                       ByRef rpstr_errormessage As String, ByRef vpstr_params() As String) As Boolean
        ' Parameters are joined with commas, so mode save with txtName and 1 is recorded as
        ' save(txtName,1), and a Nothing array records the bare mode; every call returns True.
        gvcol_actions.Add(vpstr_mode & If(vpstr_params Is Nothing, "", "(" & String.Join(",", vpstr_params) & ")"))
        Return True
    End Function
End Class
