' Forwards field operations from a form to individual field objects through late-bound calls.
' getTargetClass resolves a field name to an object: the literal "this" means the caller's own
' object, and any other name is looked up with the form's getControls. Each setter, list and combo
' method then calls the matching member on that object. These methods return True only when the
' forwarded call completes; on an exception they return False and store a description that
' getLastError reads back. A few helpers work on their own: window centering, clearing every
' field, selecting a text box's text, and date formatting or difference through the z0date
' instance.
Imports System.Windows.Forms
Public Class z0fieldUtils
    ''' <summary>
    ''' Used as the prefix of every stored error message, so the message shows which class produced
    ''' it.
    ''' </summary>
    Const LC_CLASS_NAME As String = "z0fieldUtils"

    ''' <summary>
    ''' Written only when an error is recorded and never cleared. After a successful call,
    ''' getLastError can still return the message from an earlier failure.
    ''' </summary>
    Private lvstr_errormessage As String            'エラーメッセージ
    Private lvcls_str As New z0string               '文字列クラス
    Private lvcls_date As New z0date               '日付クラス

    ' エラーメッセージ設定
    Private Sub lsetError(ByVal vpstr_value As String)
        ' lsetError("x") stores "(z0fieldUtils)->x". The previous message is replaced, not
        ' appended.
        lvstr_errormessage = "(" & LC_CLASS_NAME & ")" & "->" & vpstr_value
    End Sub

    ' 例外エラーメッセージ設定
    Private Sub lsetErrorException(Optional ByRef vpstr_function As String = "")
        ' Produces "[Exception](name)" followed by the error description, a line break and the
        ' stack trace. The "(name)" part is left out when no function name is passed, which is the
        ' case for the basic setters above loadCombo. It must run inside an active error handler,
        ' because it reads the current Err state.
        Call lsetError("[Exception]" & IIf(vpstr_function <> "", "(" & vpstr_function & ")", "") &
                 Err().Description & vbNewLine &
                 Err.GetException().StackTrace)
    End Sub

    ' エラーメッセージの戻り
    Public Function getLastError() As String
        getLastError = lvstr_errormessage
    End Function

    ' 対象フィールドオブジェクト取得
    Public Function getTargetClass(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String) As Object
        Dim lpobj_subform As Object
        ' The literal "this" selects the object passed in by the caller instead of a lookup. This
        ' lets a field act on itself without knowing its own name.
        If vpstr_field = "this" Then
            lpobj_subform = rpobj_this
        Else
            ' Late-bound: the form object must expose getControls taking a name. The result is not
            ' checked here. An unknown name only fails later, when a member is called on the
            ' returned value.
            lpobj_subform = rpobj_form.getControls(vpstr_field)
        End If
        getTargetClass = lpobj_subform
    End Function
    Public Function getObject_Renamed(ByRef rpobj_value As Object) As Object
        ' Returns the wrapper's thisObject member. centeringWindow relies on that member being a
        ' Windows Forms Form.
        getObject_Renamed = rpobj_value.thisObject
    End Function

    ' プロパティ取得(ブール)
    Public Function getPropBoolean(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String) As String
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Dim lpbln_value As Boolean
        lpbln_value = lpobj_subform.getBoolean()
        ' The Boolean passes through a String return type, so callers receive the text "True" or
        ' "False", not a Boolean.
        getPropBoolean = lpbln_value
    End Function

    ' プロパティ取得(文字列)
    Public Function getPropString(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String) As String
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Dim lpstr_value As String
        lpstr_value = lpobj_subform.getString()
        getPropString = lpstr_value
    End Function

    ' プロパティ設定(色)
    Public Function setBackColor(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String, ByVal vpstr_value As String) As Boolean
        ' Same pattern as every setter below. The result starts as False and becomes True only
        ' after the forwarded call returns. Any error jumps to errorHandler, which records the
        ' message, and Resume exitHandler then leaves with False still set.
        On Error GoTo errorHandler
        setBackColor = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        lpobj_subform.setBackColor(vpstr_value)
        setBackColor = True
exitHandler:
        ' Turns off the local handler before leaving, so an error raised later in the caller is
        ' not routed back into this function's labels.
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException()
        Resume exitHandler
    End Function
    ' プロパティ設定(文字列)
    Public Function setPropString(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String, ByVal vpstr_value As String) As Boolean
        On Error GoTo errorHandler
        setPropString = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        lpobj_subform.setString(vpstr_value)
        setPropString = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException()
        Resume exitHandler
    End Function

    ' プロパティ設定(ブール)
    Public Function setPropBoolean(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String, ByVal vpbln_value As Boolean) As Boolean
        On Error GoTo errorHandler
        setPropBoolean = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        lpobj_subform.setBoolean(vpbln_value)
        setPropBoolean = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException()
        Resume exitHandler
    End Function
    ' プロパティ設定(使用可)
    Public Function setPropEnabled(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String, ByVal vpbln_value As Boolean) As Boolean
        On Error GoTo errorHandler
        setPropEnabled = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        lpobj_subform.setEnabled(vpbln_value)
        setPropEnabled = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException()
        Resume exitHandler
    End Function

    ' プロパティ設定(表示)
    Public Function setPropVisible(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String, ByVal vpbln_value As Boolean) As Boolean
        On Error GoTo errorHandler
        setPropVisible = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        lpobj_subform.setVisible(vpbln_value)
        setPropVisible = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException()
        Resume exitHandler
    End Function
    ' プロパティクリア
    Public Function clearProp(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String) As Boolean
        On Error GoTo errorHandler
        clearProp = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        lpobj_subform.clearValue()
        clearProp = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException()
        Resume exitHandler
    End Function
    ' 選択
    Public Function setFocus(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String) As Boolean
        On Error GoTo errorHandler
        setFocus = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        lpobj_subform.setFocus()
        setFocus = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException()
        Resume exitHandler
    End Function

    ' コンボ読込
    Public Function loadCombo(ByRef rpobj_form As Object,
                              ByRef rpobj_this As Object,
                              ByVal vpstr_field As String,
                              ByVal vplng_count As Integer,
                              ByRef vpcol_objects() As Collection,
                              ByVal vpstr_code As String,
                              ByVal vpstr_name As String,
                              ByVal vpbln_dispcode As Boolean) As Boolean
        On Error GoTo errorHandler
        loadCombo = False
        ' Typed as z0control rather than Object. If the resolved field is a different kind of
        ' object, the assignment itself fails and the method returns False through the handler.
        Dim lpobj_subform As z0control
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        ' Passes the item count, the collection array, the code and name keys, and the display
        ' flag through unchanged. Filling the combo is done entirely by the control.
        Call lpobj_subform.loadCombo(vplng_count, vpcol_objects, vpstr_code, vpstr_name, vpbln_dispcode)
        loadCombo = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("loadCombo")
        Resume exitHandler
    End Function

    ' リストコンボ読込
    Public Function loadListCombo(ByRef rpobj_form As Object,
                              ByRef rpobj_this As Object,
                              ByVal vpstr_field As String,
                              ByVal vplng_row As Integer,
                              ByVal vpstr_col As String,
                              ByVal vplng_count As Integer,
                              ByRef vpcol_objects() As Collection,
                              ByVal vpstr_code As String,
                              ByVal vpstr_name As String,
                              ByVal vpbln_dispcode As Boolean) As Boolean
        On Error GoTo errorHandler
        loadListCombo = False
        Dim lpobj_subform As z0control
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        ' The row number and column name pick the cell whose combo is filled. The remaining
        ' arguments have the same meaning as in loadCombo.
        Call lpobj_subform.loadListCombo(vplng_row, vpstr_col, _
                                         vplng_count, vpcol_objects, _
                                         vpstr_code, vpstr_name, vpbln_dispcode)
        loadListCombo = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("loadListCombo")
        Resume exitHandler
    End Function
    ' リストコンボコード解除
    Public Function unloadListCombo(ByRef rpobj_form As Object,
                              ByRef rpobj_this As Object,
                              ByVal vpstr_field As String,
                              ByVal vplng_row As Integer,
                              ByVal vpstr_col As String) As Boolean
        On Error GoTo errorHandler
        unloadListCombo = False
        Dim lpobj_subform As z0control
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Call lpobj_subform.unloadListCombo(vplng_row, vpstr_col)
        unloadListCombo = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("unloadListCombo")
        Resume exitHandler
    End Function
    ' リスト選択変更
    Public Function changedList(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String) As Boolean
        On Error GoTo errorHandler
        changedList = False
        Dim lpobj_subform As z0control
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Call lpobj_subform.changedList()
        changedList = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("changedList")
        Resume exitHandler
    End Function
    ' リストフィールド取得(文字列)
    Public Function getListString(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String,
                                  ByVal vplng_row As Integer, ByVal vpstr_col As String) As String
        ' Unlike the other getters, this one has a handler. lpstr_value is never set before the
        ' call, so on an error it stays Nothing.
        On Error GoTo errorHandler
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Dim lpstr_value As String
        lpstr_value = lpobj_subform.getListString(vplng_row, vpstr_col)
exitHandler:
        On Error GoTo 0
        ' The result is assigned after the exitHandler label, so the normal path and the error
        ' path both return through this line. An error therefore returns Nothing rather than
        ' raising.
        getListString = lpstr_value
        Exit Function
errorHandler:
        Call lsetErrorException("getListString")
        Resume exitHandler
    End Function

    ' プロパティリスト読込数 設定
    Public Function setListCount(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String,
                                 ByVal vplng_count As Integer) As Boolean
        On Error GoTo errorHandler
        setListCount = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        ' Only forwards the count. Any resizing or clearing of list rows is up to the field
        ' object.
        Call lpobj_subform.setListCount(vplng_count)
        setListCount = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("setListCount")
        Resume exitHandler
    End Function
    ' プロパティリスト設定(文字列)
    Public Function setListString(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String,
                                  ByVal vplng_row As Integer, ByVal vpstr_col As String, ByVal vpstr_value As String) As Boolean
        On Error GoTo errorHandler
        setListString = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Call lpobj_subform.setListString(vplng_row, vpstr_col, vpstr_value)
        setListString = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("setListString")
        Resume exitHandler
    End Function
    ' プロパティリストアクティベート
    Public Function setListActivate(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String,
                                  ByVal vplng_row As Integer, ByVal vpstr_col As String) As Boolean
        On Error GoTo errorHandler
        setListActivate = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Call lpobj_subform.setListActivate(vplng_row, vpstr_col)
        setListActivate = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("setListActivate")
        Resume exitHandler
    End Function
    ' プロパティリスト使用可
    Public Function setListEnabled(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String,
                                   ByVal vplng_row As Integer, ByVal vpstr_col As String, ByVal vplng_rowsize As Integer, ByVal vplng_colsize As Integer, _
                                   ByVal vpbln_value As Boolean) As Boolean
        On Error GoTo errorHandler
        setListEnabled = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        ' Forwards the starting row and column with the row and column sizes and the flag,
        ' unchanged. No range checks are made here.
        Call lpobj_subform.setListEnabled(vplng_row, vpstr_col, vplng_rowsize, vplng_colsize, vpbln_value)
        setListEnabled = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("setListEnabled")
        Resume exitHandler
    End Function
    ' プロパティリスト フィールド名設定
    Public Function setListFieldNames(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String,
                                     ByRef vpstr_names() As String) As Boolean
        On Error GoTo errorHandler
        setListFieldNames = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        ' The name array is passed by reference, so the field object receives the caller's array,
        ' not a separate copy.
        Call lpobj_subform.setListFieldNames(vpstr_names)
        setListFieldNames = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("setListFieldNames")
        Resume exitHandler
    End Function
    ' ウィンドウ表示位置 画面中央
    Public Sub centeringWindow(ByRef rpobj_form As Object)
        Dim lpobj_form As Form
        ' Assigning to a Form variable fails with an error if thisObject is not a Form. There is
        ' no handler here, so that error reaches the caller.
        lpobj_form = getObject_Renamed(rpobj_form)
        ' StartPosition is applied when the form is shown. Setting it on a form that is already
        ' visible does not move it.
        lpobj_form.StartPosition = FormStartPosition.CenterScreen
    End Sub
    ' 全クリア
    Public Sub clearAll(ByRef rpobj_form As Object)
        Dim lpcol_subform As Collection
        Dim j As Integer
        Dim lpobj_subform As Object
        ' Called with no name, getControls is expected to return every field as a Collection.
        ' Collection indexes start at 1, which is why the loop runs from 1 to Count.
        lpcol_subform = rpobj_form.getControls()
        For j = 1 To lpcol_subform.Count
            lpobj_subform = lpcol_subform(j)
            ' There is no handler. The first clearValue that fails stops the loop, leaves the
            ' remaining fields uncleared and propagates the error.
            lpobj_subform.clearValue()
        Next
    End Sub

    ' 文字列選択状態
    Public Sub selectedValue(ByRef rpobj_field As Object)
        Dim lvlng_len As Integer
        Dim lvobj_field As TextBox
        ' Objects that are not a TextBox are ignored without any error. Disabled boxes and empty
        ' boxes are also left as they are.
        If TypeOf rpobj_field Is TextBox Then
            lvobj_field = rpobj_field
            If lvobj_field.Enabled Then
                lvlng_len = Len(lvobj_field.Text)
                If lvlng_len > 0 Then
                    ' Selects the whole text. For "abc", SelectionStart is 0 and SelectionLength
                    ' is 3.
                    lvobj_field.SelectionStart = 0
                    lvobj_field.SelectionLength = lvlng_len
                End If
            End If
        End If
    End Sub

    ' 日付表示取得
    Public Function getDspDate(ByVal vpstr_date As String) As String
        Dim lvstr_yyyy As String
        Dim lvstr_mm As String
        Dim lvstr_dd As String
        Dim lvstr_rtn As String
        lvstr_rtn = Nothing
        ' Input shorter than 8 characters returns Nothing. Characters after the eighth are
        ' ignored.
        If Len(vpstr_date) >= 8 Then
            lvstr_yyyy = Mid(vpstr_date, 1, 4)
            lvstr_mm = Mid(vpstr_date, 5, 2)
            lvstr_dd = Mid(vpstr_date, 7, 2)
            ' Characters 1–4, 5–6 and 7–8 are checked as year, month and day. Only if isSeiDate
            ' accepts them does "YYYYMMDD" become "YYYY年MM月DD日"; otherwise the result stays
            ' Nothing.
            If lvcls_date.isSeiDate(lvstr_yyyy, lvstr_mm, lvstr_dd) Then
                lvstr_rtn = lvstr_yyyy & "年" & _
                            lvstr_mm & "月" & _
                            lvstr_dd & "日"
            End If
        End If
        getDspDate = lvstr_rtn
    End Function
    ' 日時差分
    Public Function getDiffDatetimeMinute(ByVal vpstr_value1 As String, ByVal vpstr_value2 As String) As Integer
        ' Passes both strings straight through. Argument order is kept, so swapping them may
        ' change the sign of the result.
        getDiffDatetimeMinute = lvcls_date.diffDatetimeMinute(vpstr_value1, vpstr_value2)
    End Function
    ' プロパティ設定(入力項目)
    Public Function setConfigInput(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String,
                                ByRef vpstr_params() As String) As Boolean
        On Error GoTo errorHandler
        setConfigInput = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        Dim i As Integer
        Dim j As Integer
        Dim lpstr_params() As String
        ' Element 0 is sent separately as the first argument, and the rest are shifted down into
        ' lpstr_params. If getArraySize reports 3, j becomes 2 and lpstr_params receives elements
        ' 1 and 2 at indexes 0 and 1.
        j = lvcls_str.getArraySize(vpstr_params, 1)
        j = j - 1
        ' When one element or none remains, lpstr_params is never allocated and is forwarded as
        ' Nothing. An array with no element 0 makes the next call fail, and the method returns
        ' False.
        If j > 0 Then
            ReDim lpstr_params(j - 1)
            For i = 0 To j - 1
                lpstr_params(i) = vpstr_params(i + 1)
            Next
        End If
        Call lpobj_subform.setConfigInput(vpstr_params(0), lpstr_params)
        setConfigInput = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("setConfigInput")
        Resume exitHandler
    End Function
    ' プロパティ設定(フィルタ)
    Public Function setConfigFilter(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_field As String, ByVal vpstr_type As String) As Boolean
        On Error GoTo errorHandler
        setConfigFilter = False
        Dim lpobj_subform As Object
        lpobj_subform = getTargetClass(rpobj_form, rpobj_this, vpstr_field)
        ' The type string is forwarded unchanged. Which values are valid is decided by the field
        ' object.
        Call lpobj_subform.setConfigFilter(vpstr_type)
        setConfigFilter = True
exitHandler:
        On Error GoTo 0
        Exit Function
errorHandler:
        Call lsetErrorException("setConfigFilter")
        Resume exitHandler
    End Function


End Class
