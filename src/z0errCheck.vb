' Validates the field values of a form against rules read from a per-form properties file, one
' section per event. checkItems builds the file name from a configured directory and the form's
' name. lgetAllDefines parses each entry of the event's section into a z0errCheckInfo.
' leditAllItems then runs the entries in order through lcheckItem, which picks one check function
' by command name. A failed rule never changes a check function's return value; it sets
' lvbln_error and lvstr_normalmessage through lsetErrorNormal, which leditAllItems reads to show,
' query or stop. Processing faults such as an unreadable setting or an unknown command go to
' lvstr_errormessage instead, are read through getLastError, and make checkItems return False.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class z0errCheck
    Private Const LC_CLASS_NAME As String = "z0errCheck"

    ''' <summary>
    ''' Set by lsetErrorNormal when a rule fails, and cleared by lresetErrorNormal or at the start
    ''' of checkItems. After checkItems it tells the caller whether validation stopped on a rule.
    ''' </summary>
    Private lvbln_error As Boolean
    ''' <summary>
    ''' User-facing text of the most recent failed rule, taken from lvcls_msg.getMessage.
    ''' leditAllItems shows or queries it, and getMessage returns it.
    ''' </summary>
    Private lvstr_normalmessage As String
    ''' <summary>
    ''' Text of processing faults, always carrying the prefix added by lsetError. It is only
    ''' overwritten, never cleared, so getLastError can return text left over from an earlier call.
    ''' </summary>
    Private lvstr_errormessage As String

    ''' <summary>
    ''' Helper instances shared by every check: message lookup, warning dialogs, string length and
    ''' splitting, date and time validation, reading the settings and definition files, and reading
    ''' or focusing form fields by name.
    ''' </summary>
    Private lvcls_msg As z0message
    Private lvcls_disp As z0dispMessage
    Private lvcls_str As z0string
    Private lvcls_date As z0date
    Private lvcls_prop As z0property
    Private lvcls_fld As z0fieldUtils

    '**********************************************
    '関数名  ：Class_Initialize
    '機能    ：
    '**********************************************
    Public Sub New()
        ' Every helper is created here, before any check can run, and the checks call them without
        ' testing for Nothing.
        lvcls_msg = New z0message
        lvcls_disp = New z0dispMessage
        lvcls_str = New z0string
        lvcls_date = New z0date
        lvcls_prop = New z0property
        lvcls_fld = New z0fieldUtils
    End Sub

    '**********************************************
    '関数名  ：setError
    '機能    ：
    '**********************************************
    Private Sub lsetError(ByVal vpstr_value As String)
        ' The class-name prefix shows where the fault arose to whoever reads getLastError. It does
        ' not touch lvbln_error, so a processing fault is never reported as a failed rule.
        lvstr_errormessage = "(z0errCheck)->" & vpstr_value
    End Sub

    '**********************************************
    '関数名  ：setErrorException
    '機能    ：
    '**********************************************
    Private Sub lsetErrorException()
        ' Joins the current Err description with the stack trace of the exception behind it into
        ' the fault text.
        lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)
    End Sub

    '**********************************************
    '関数名  ：setErrorNormal
    '機能    ：
    '**********************************************
    Private Sub lsetErrorNormal(ByVal vpstr_value As String)
        ' Raising the flag and storing the text together keeps isError_Renamed and getMessage in
        ' step.
        lvbln_error = True
        lvstr_normalmessage = vpstr_value
    End Sub

    '**********************************************
    '関数名  ：resetErrorNormal
    '機能    ：
    '**********************************************
    Private Sub lresetErrorNormal()
        ' Called by leditAllItems after a failed rule that did not stop the run, so the next rule
        ' starts from a clear state.
        lvbln_error = False
        lvstr_normalmessage = ""
    End Sub

    ''' <summary>
    ''' Tests one condition taken from three consecutive params starting at vplng_paramindex: a
    ''' field name read from the form, an operator, and a literal value. Returns True only when the
    ''' relation holds. The conditional checks call it at index 0 and skip their own check when it
    ''' returns False. For example, params field, "=", "*" hold only when the field is empty,
    ''' because "*" is replaced with the empty string before comparing.
    ''' </summary>
    Private Function lcheckCond( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        Dim lvstr_value1 As String
        Dim lvstr_operator As String
        Dim lvstr_value2 As String

        ' Only the first param is read from the form; the operator and the second value are used
        ' as written in the definition.
        lvstr_value1 = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
        lvstr_operator = vpstr_params(vplng_paramindex + 1)
        lvstr_value2 = vpstr_params(vplng_paramindex + 2)

        ' This Do ... Loop runs once and serves only as a block that Exit Do can leave early; the
        ' other checks use the same pattern.
        Do
            'ダミーのパラメータ
            If lvstr_value2 = "*" Then lvstr_value2 = ""

            ' Comparisons are between strings, not numbers, so "10" > "9" is False because "1"
            ' sorts before "9". Each case leaves the loop with the result still False when its
            ' relation does not hold.
            Select Case lvstr_operator
                Case "="
                    If lvstr_value1 <> lvstr_value2 Then Exit Do

                Case "!="
                    If lvstr_value1 = lvstr_value2 Then Exit Do

                Case ">"
                    If lvstr_value1 <= lvstr_value2 Then Exit Do

                Case "<"
                    If lvstr_value1 >= lvstr_value2 Then Exit Do

                Case ">="
                    If lvstr_value1 < lvstr_value2 Then Exit Do

                Case "<="
                    If lvstr_value1 > lvstr_value2 Then Exit Do

                ' Any operator other than the six listed makes the condition false, so the
                ' dependent check is skipped.
                Case Else
                    Exit Do
            End Select

            ' Reached only when the operator's relation holds.
            lcheckCond = True
            Exit Do
        Loop

    End Function

    '-----------------------------------
    '関数名  ：lcheckByteLength
    '機能    ：バイト数チェック
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckByteLength( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Fails the rule when the length of the field, as measured by lvcls_str.length, is above
        ' the limit in the second param. Like every check here it returns True, and it reports a
        ' failure only through lsetErrorNormal, and only when vpbln_seterror is set.
        Dim lvstr_value As String
        Dim lvstr_length As String
        Dim lvlng_length As Integer
        Dim lvbln_success As Boolean

        lvstr_value = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
        lvstr_length = vpstr_params(vplng_paramindex + 1)

        ' Val takes the leading number of the limit text, so a limit such as "abc" becomes 0 and
        ' every value with a measured length above zero fails.
        lvlng_length = Val(lvstr_length)

        lvbln_success = False
        Do
            ' Example: with limit "10", a value measured at 12 leaves the loop as a failure, while
            ' one measured at exactly 10 passes.
            If lvcls_str.length(lvstr_value) > lvlng_length Then Exit Do

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                ' The message key is the check-type prefix plus "bytelen", for example
                ' "error.bytelen". The caption and the limit text are the message arguments.
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "bytelen", True, vpstr_caption, lvstr_length))
            End If
        End If

        lcheckByteLength = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckNumComp
    '機能    : 大小チェック
    '   - パラメータ1　（必須）
    '   値1
    '   - パラメータ2　（必須）
    '   値2
    '   - パラメータ3　（任意）
    '   ""：　値1 > 値2
    '   　以外　：　値1>= 値2
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckNumComp( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Compares two fields, both named in the params, as numbers. With two params the rule
        ' fails when the first is greater than the second. When a third param is present, it fails
        ' when the first is greater than or equal to the second.
        Dim lvstr_value1 As String
        Dim lvstr_value2 As String
        Dim lvdbl_value1 As Double
        Dim lvdbl_value2 As Double
        Dim lvbln_num1 As Boolean
        Dim lvbln_num2 As Boolean
        Dim lvbln_greater As Boolean
        Dim lvbln_success As Boolean

        lvstr_value1 = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
        lvstr_value2 = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 1))
        ' A value that IsNumeric rejects marks its side as non-numeric. The 0 stored for it is
        ' never compared, because the comparison needs both sides numeric.
        If IsNumeric(lvstr_value1) Then
            lvbln_num1 = True
            lvdbl_value1 = CDbl(lvstr_value1)
        Else
            lvdbl_value1 = 0
        End If

        If IsNumeric(lvstr_value2) Then
            lvbln_num2 = True
            lvdbl_value2 = CDbl(lvstr_value2)
        Else
            lvdbl_value2 = 0
        End If

        lvbln_greater = True
        ' Only the number of params matters here, not the third param's text. With values 3 and 3
        ' the rule passes with two params and fails with three.
        If vplng_paramcount - vplng_paramindex >= 3 Then
            lvbln_greater = False
        End If

        lvbln_success = False
        Do
            ' If either field is empty or not numeric the comparison is skipped and the rule
            ' passes, so blank fields never fail this check.
            If lvbln_num1 And lvbln_num2 Then
                If lvbln_greater Then
                    If lvdbl_value1 > lvdbl_value2 Then Exit Do
                Else
                    If lvdbl_value1 >= lvdbl_value2 Then Exit Do
                End If
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                ' Uses the same "comp" message key as lcheckStrComp, so both checks share one
                ' message text.
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "comp", True, vpstr_caption))
            End If
        End If

        lcheckNumComp = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckStrComp
    '機能    
    '   - パラメータ1　（必須）
    '   値1
    '   - パラメータ2　（必須）
    '   値2
    '   - パラメータ3　（任意）
    '   ""：　値1 > 値2
    '   　以外　：　値1>= 値2
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckStrComp( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
   ) As Boolean
        ' Text counterpart of lcheckNumComp. Both params name fields, and the same param-count
        ' rule chooses strict or non-strict failure. The values are compared as strings, with no
        ' numeric or empty test.
        Dim lvstr_value1 As String
        Dim lvstr_value2 As String
        Dim lvbln_greater As Boolean
        Dim lvbln_success As Boolean

        lvstr_value1 = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
        lvstr_value2 = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 1))

        lvbln_greater = True
        If vplng_paramcount - vplng_paramindex >= 3 Then
            lvbln_greater = False
        End If

        lvbln_success = False
        Do
            If lvbln_greater Then
                ' Text ordering goes character by character, so "9" > "10" holds and fails the
                ' strict form. An empty first value is never greater than anything; it fails only
                ' in the non-strict form, and only when the second value is also empty.
                If lvstr_value1 > lvstr_value2 Then Exit Do
            Else
                If lvstr_value1 >= lvstr_value2 Then Exit Do
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "comp", True, vpstr_caption))
            End If
        End If

        lcheckStrComp = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckNumRange
    '機能    ：数値範囲チェック
    '   vpstr_params
    '   1: 数値	数値項目
    '   2: 数値	下端	
    '   - *の場合チェックしない　
    '   - 下端と上端とも*の場合必須チェックと同じ
    '   3: 数値	上端	
    '   - *の場合チェックしない　
    '   - 下端と上端とも*の場合必須チェックと同じ
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckNumRange( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Checks that a field's numeric value lies between a lower bound and an upper bound given
        ' literally in params 2 and 3. Either bound can be "*" to leave that side open, and values
        ' equal to a bound pass.
        Dim lvstr_value As String
        Dim lvstr_bottom As String
        Dim lvstr_top As String
        Dim lvdbl_value As Double
        Dim lvdbl_bottom As Double
        Dim lvdbl_top As Double
        Dim lvbln_success As Boolean

        lvstr_value = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
        lvstr_bottom = vpstr_params(vplng_paramindex + 1)
        lvstr_top = vpstr_params(vplng_paramindex + 2)

        ' Text that IsNumeric rejects leaves its variable at 0. A non-numeric field is therefore
        ' compared as 0, and a non-numeric bound other than "*" acts as 0.
        If IsNumeric(lvstr_value) Then lvdbl_value = CDbl(lvstr_value)
        If IsNumeric(lvstr_bottom) Then lvdbl_bottom = CDbl(lvstr_bottom)
        If IsNumeric(lvstr_top) Then lvdbl_top = CDbl(lvstr_top)

        lvbln_success = False
        Do
            ' An empty field passes whatever the bounds are, so this check alone never makes a
            ' field required.
            If lvstr_value = "" Then
                lvbln_success = True
                Exit Do
            End If

            ' Example: with bounds "1" and "10", a field of "15" is not below 1 but is above 10,
            ' so the next test fails the rule.
            If lvstr_bottom <> "*" And lvdbl_value < lvdbl_bottom Then
                Exit Do
            End If

            If lvstr_top <> "*" And lvdbl_value > lvdbl_top Then
                Exit Do
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                ' The message names the bounds that applied. Both bounds use "numrange", an upper
                ' bound alone uses "numgrater" with the top, and a lower bound alone uses
                ' "numless" with the bottom. With both bounds "*" the rule cannot fail, so no
                ' branch is needed for that case.
                If lvstr_bottom <> "*" And lvstr_top <> "*" Then
                    lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "numrange", True, vpstr_caption, lvstr_bottom, lvstr_top))
                ElseIf lvstr_bottom = "*" And lvstr_top <> "*" Then
                    lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "numgrater", True, vpstr_caption, lvstr_top))
                ElseIf lvstr_bottom <> "*" And lvstr_top = "*" Then
                    lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "numless", True, vpstr_caption, lvstr_bottom))
                End If
            End If
        End If

        lcheckNumRange = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckNum
    '機能    ：数値型のチェック
    '   vpstr_params
    '   1: 数値	数値項目
    '   2: 数値 小数点の桁数
    '-----------------------------------
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckNum( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
   ) As Boolean
        ' Checks that a field is numeric and has no more decimal digits than the optional second
        ' param allows. Without that param the limit stays 0, so any value with digits after a
        ' decimal point fails.
        Dim lvstr_value As String
        Dim lvint_decimal_max As Short
        Dim lvint_decimal As Short
        Dim lvint_pos As Short
        Dim lvstr_info As String
        Dim lvbln_success As Boolean

        lvstr_value = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
        If vplng_paramcount - vplng_paramindex >= 2 Then
            lvint_decimal_max = Val(vpstr_params(vplng_paramindex + 1))
        End If

        lvbln_success = False
        Do
            ' An empty field passes, so this check does not make a field required.
            If lvstr_value = "" Then
                lvbln_success = True
                Exit Do
            End If

            If Not IsNumeric(lvstr_value) Then Exit Do

            ' Decimal digits are counted as the characters after the first ".". For "12.345" the
            ' point is at position 3 and the length is 6, giving 3 digits, which fails a limit of
            ' 2.
            lvint_pos = InStr(1, lvstr_value, ".")
            If lvint_pos >= 1 Then
                lvint_decimal = Len(lvstr_value) - lvint_pos
                If lvint_decimal > lvint_decimal_max Then Exit Do
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                ' The extra text states the digit limit, or says there are no decimals when the
                ' limit is 0 or less. It is passed with the caption to the "num" message.
                If lvint_decimal_max > 0 Then
                    lvstr_info = "(小数" & lvint_decimal_max & "桁まで)"
                Else
                    lvstr_info = "(小数なし)"
                End If
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "num", True, vpstr_caption, lvstr_info))
            End If
        End If

        lcheckNum = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckRequired
    '機能    ：ニンチ必須チェック
    '   [Sample]
    '    lvcls_chk.setRequired lvcls_option.lvstr_id, "Option id"
    '   vpstr_params
    '   *引数に指定された項目すべてをチェックする　
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckRequired( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
   ) As Boolean
        ' Every param from vplng_paramindex to the end names a field that must be non-empty. The
        ' caption is used for the message whichever field was empty.
        Dim lvbln_success As Boolean
        Dim lvbln_required_success As Boolean
        Dim lvlng_param_count As Integer
        Dim lvlng_index As Integer
        Dim lvstr_value As String

        lvbln_success = False
        Do
            lvlng_param_count = vplng_paramcount - vplng_paramindex

            lvbln_required_success = True

            ' The flag is dropped before each read and raised again only when the value is
            ' non-empty, so leaving at an empty field keeps it False. With no params the loop does
            ' not run and the rule passes.
            For lvlng_index = 0 To lvlng_param_count - 1
                lvbln_required_success = False
                lvstr_value = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + lvlng_index))
                If lvstr_value = "" Then
                    Exit For
                End If

                lvbln_required_success = True
            Next

            If Not lvbln_required_success Then
                Exit Do
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "require", True, vpstr_caption))
            End If
        End If

        lcheckRequired = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckAnyone
    '機能    ：いずれか必須チェック
    '   [Sample]
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckAnyone( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
   ) As Boolean
        ' Passes when at least one of the fields named from vplng_paramindex onward is non-empty.
        ' Every field is read, even after a filled one has been found.
        Dim lvbln_success As Boolean
        Dim lvbln_required_success As Boolean
        Dim lvlng_param_count As Integer
        Dim lvlng_index As Integer
        Dim lvstr_value As String
        Dim lvlng_cnt_value As Integer

        lvbln_success = False
        Do
            lvlng_param_count = vplng_paramcount - vplng_paramindex

            lvbln_required_success = True
            lvlng_cnt_value = 0

            For lvlng_index = 0 To lvlng_param_count - 1
                lvbln_required_success = False
                lvstr_value = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + lvlng_index))
                If lvstr_value <> "" Then
                    lvlng_cnt_value = lvlng_cnt_value + 1
                End If
                lvbln_required_success = True
            Next

            If Not lvbln_required_success Then
                Exit Do
            End If

            ' The count decides the result. It is 0, and the rule fails, when there are no params
            ' or when every named field is empty.
            If lvlng_cnt_value = 0 Then
                Exit Do
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "anyone", True, vpstr_caption))
            End If
        End If

        lcheckAnyone = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckNumCond
    '機能    ：条件付き数値チェック
    '   [Sample]
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckNumCond( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Params 0 to 2 hold a condition for lcheckCond, and the numeric check's params start at
        ' index 3. These offsets are fixed, so vplng_paramindex has no effect. If the condition
        ' does not hold, the numeric check is skipped and the rule passes. Example: params kind,
        ' "=", "1", amount, "2" require amount to be numeric with at most two decimals only when
        ' kind equals "1".
        Do
            If Not lcheckCond(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, vplng_paramcount, vpstr_params, 0, True) Then
                lcheckNumCond = True
                Exit Do
            End If

            If Not lcheckNum(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, vplng_paramcount, vpstr_params, 3, True) Then
                Exit Do
            End If

            lcheckNumCond = True
            Exit Do
        Loop

    End Function

    '-----------------------------------
    '関数名  ：lcheckDateCond
    '機能    ：有効期間チェック
    '   [Sample]
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckDateCond( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
   ) As Boolean
        ' Same layout as lcheckNumCond: a condition in params 0 to 2 and the date params from
        ' index 3. lcheckDate runs only when the condition holds and records its own failure
        ' message.
        Do
            If Not lcheckCond(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, vplng_paramcount, vpstr_params, 0, True) Then
                lcheckDateCond = True
                Exit Do
            End If

            If Not lcheckDate(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, vplng_paramcount, vpstr_params, 3, True) Then
                Exit Do
            End If

            lcheckDateCond = True
            Exit Do
        Loop
    End Function

    '-----------------------------------
    '関数名  ：checkRequiredCond
    '機能    ：条件付き必須チェック
    '   [Sample]
    '   ２番目のパラメータの値が３番目のパラメータの値であり、１，２番目以降のパラメータが必須
    '   lvcls_chk.setRequireCond lvcls_option.lvstr_id, "オペレータID","O-Operator","="	,"O-User"
    '   3番目のパラメータの値はダミー
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckRequiredCond( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
   ) As Boolean

        ' Same layout as lcheckNumCond: when the condition in params 0 to 2 holds, every field
        ' named from index 3 onward must be non-empty. Otherwise those fields are not checked at
        ' all.
        Do
            If Not lcheckCond(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, vplng_paramcount, vpstr_params, 0, True) Then
                lcheckRequiredCond = True
                Exit Do
            End If

            If Not lcheckRequired(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, vplng_paramcount, vpstr_params, 3, True) Then
                Exit Do
            End If

            lcheckRequiredCond = True
            Exit Do
        Loop
    End Function

    '-----------------------------------
    '関数名  ：lcheckDate
    '機能    : 日付チェック
    '   [Sample]
    '    1. yyyy/mm/dd
    '       lvcls_chk.setDate lvcls_msg.getMessage("issue", "キー発行日"), lvcls_option.lvstr_key_start
    '    2. yyyy/mm
    '       lvcls_chk.setDate lvcls_msg.getMessage("issue", "キー発行日"), lvcls_option.lvstr_key_start, "","dd"
    '    3. yyyy
    '       lvcls_chk.setDate lvcls_msg.getMessage("issue", "キー発行日"), lvcls_option.lvstr_key_start, "", ""
    '   vpstr_params
    '   1: 文字列 年 必須
    '   例1で　yyyy/mm/ddの場合
    '        "num(4)"
    '   例２で　yyyy/mmの場合
    '        "num(4)"
    '       vpstr_paramsの3番目 - ddを指定する
    '   例３で　yyyyの場合
    '        "num(4)"
    '       vpstr_paramsの2,3番目 - mmとddを設定する
    '   2: 文字列 月
    '               3: 文字列 日
    '                       4: 文字列(""のどちらか)
    '                       "m" - 2番目の項目単独チェック
    '                       "d" - 1,2,3組み合わせチェック
    '                       省くと"d"
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex:
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckDate( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Reads year, month and day fields from up to three params and a literal flag from the
        ' fourth. Params that are absent leave their parts empty before the defaults below apply,
        ' and the resulting parts go to lvcls_date.isSeiDate.
        Dim lvbln_success As Boolean
        Dim lvstr_year As String
        Dim lvstr_month As String
        Dim lvstr_day As String
        Dim lvstr_flag As String

        Do
            lvstr_year = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
            If vplng_paramcount - vplng_paramindex >= 2 Then
                lvstr_month = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 1))
            End If
            If vplng_paramcount - vplng_paramindex >= 3 Then
                lvstr_day = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 2))
            End If
            If vplng_paramcount - vplng_paramindex >= 4 Then
                lvstr_flag = vpstr_params(vplng_paramindex + 3)
            End If

            ' A year with a blank month and day gets month "01" unless the flag contains "m".
            ' Because this runs first, the next step then sees a month and also fills day "01", so
            ' year-only input is checked as the first day of that year. With flag "m" the blank
            ' month is passed on as it is.
            If lvstr_year <> "" And lvstr_month = "" And lvstr_day = "" Then
                If InStr(1, lvstr_flag, "m") < 1 Then
                    lvstr_month = "01"
                End If
            End If

            ' A year and month with a blank day get day "01" unless the flag contains "d", so a
            ' year and month are checked as the first day of that month.
            If lvstr_year <> "" And lvstr_month <> "" And lvstr_day = "" Then
                If InStr(1, lvstr_flag, "d") < 1 Then
                    lvstr_day = "01"
                End If
            End If

            ' Every outcome, including how blank parts are treated, is decided by isSeiDate.
            If Not lvcls_date.isSeiDate(lvstr_year, lvstr_month, lvstr_day) Then Exit Do

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "seidate", True, vpstr_caption))
            End If
        End If

        lcheckDate = True
    End Function

    Private Function lcheckTime( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Needs two params naming the hour field and the minute field. Their text is judged by
        ' lvcls_date.isTime, and a failure uses the "time" message key.
        Dim lvbln_success As Boolean
        Dim lvstr_hour As String
        Dim lvstr_minute As String

        Do
            lvstr_hour = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
            lvstr_minute = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 1))

            If Not lvcls_date.isTime(lvstr_hour, lvstr_minute) Then Exit Do

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "time", True, vpstr_caption))
            End If
        End If

        lcheckTime = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckMultiline
    '機能    ：複数行文字列長さチェック
    '   [Sample]
    '   ３番目のパラメータで指定された行数分の２番目のパラメータで指定された文字数内かをチェック
    '   vpstr_params
    '   1: 文字列 項目
    '   2: 数値 文字数
    '               3: 数値 行数
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex: ・・・4
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckMultiline( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Checks that a field's text, laid out by lvcls_str.getMultiline at the character width in
        ' param 2, takes no more lines than param 3 allows.
        Dim lvstr_value As String
        Dim lvlng_line_count As Integer
        Dim lvlng_max_character As Integer
        Dim lvlng_max_line As Integer
        Dim lvstr_array() As String
        Dim lvbln_success As Boolean

        lvstr_value = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex + 0))
        lvlng_max_character = Val(vpstr_params(vplng_paramindex + 1))
        lvlng_max_line = Val(vpstr_params(vplng_paramindex + 2))

        lvbln_success = False
        Do
            ' An empty field passes without calling getMultiline. Example: with width 20 and a
            ' limit of 3 lines, the rule fails when getMultiline reports 4 lines and passes at 3.
            ' The lines returned in lvstr_array are not used further.
            If lvstr_value <> "" Then
                lvcls_str.getMultiline(lvstr_value, lvlng_max_character, _
                    lvlng_line_count, lvstr_array)

                If lvlng_line_count > lvlng_max_line Then Exit Do
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                ' The width and the line limit in the message are the values after Val, so a
                ' non-numeric param shows as 0.
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "multiline", True, vpstr_caption, CStr(lvlng_max_character), CStr(lvlng_max_line)))
            End If
        End If

        lcheckMultiline = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckLongdate
    '機能    : 年月日チェック
    '   [Sample]System.req
    '       lvcls_chk.setDate lvcls_msg.getMessage("issue", "キー発行日"), lvcls_option.lvstr_key_start
    '   vpstr_params
    '   1: 文字列 年月日8桁
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vpstr_checktype:
    '   vpstr_caption:
    '   vplng_paramcount:
    '   vpstr_params:
    '   vplng_paramindex: (In)3
    '   vpbln_seterror:
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lcheckLongdate( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String, _
        ByVal vplng_paramindex As Integer, _
        ByVal vpbln_seterror As Boolean _
    ) As Boolean
        ' Validates a single field holding an eight-character date written as year, month and day.
        ' Only the param at vplng_paramindex is read.
        Dim lvbln_success As Boolean
        Dim lvstr_longdate As String

        Do
            lvstr_longdate = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(vplng_paramindex))
            ' An empty field passes, and any length other than 8 fails before any date test.
            ' Otherwise characters 1-4, 5-6 and 7-8 go to isSeiDate as year, month and day.
            If lvstr_longdate <> "" Then
                If Len(lvstr_longdate) = 8 Then
                    If Not lvcls_date.isSeiDate(Left(lvstr_longdate, 4), Mid(lvstr_longdate, 5, 2), Mid(lvstr_longdate, 7)) Then
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            End If

            lvbln_success = True
            Exit Do
        Loop

        If Not lvbln_success Then
            If vpbln_seterror Then
                lsetErrorNormal(lvcls_msg.getMessage("errorcheck", vpstr_checktype & "seidate", True, vpstr_caption))
            End If
        End If

        lcheckLongdate = True
    End Function

    '-----------------------------------
    '関数名  ：lgetAllDefines
    '機能    ：全てのコマンドと引数を取得
    '引数  
    '   vpstr_filename: (In)
    '   レイアウトを記述させるファイル名
    '   vpstr_section: (In)
    '   対象のフォーム名
    '   rplng_count: (Out)
    '   該当コマンド数
    '   rpcls_defines: (Out)
    '   コマンドと引数を格納する配列
    '戻り値  ：True - Success , False - Failed
    '機能    ：
    '-----------------------------------
    Private Function lgetAllDefines( _
        ByVal vpstr_filename As String, _
        ByVal vpstr_section As String, _
        ByRef rplng_count As Integer, _
        ByRef rpcls_defines() As z0errCheckInfo _
    ) As Boolean
        ' Turns every key/value line of one section of the definition file into a z0errCheckInfo,
        ' in the order lvcls_prop.getSectionStrings returns them.
        Dim lvstr_keys() As String
        Dim lvstr_values() As String
        Dim lvstr_items() As String
        Dim lvstr_params() As String
        Dim lvlng_index As Integer
        Dim lvint_pos1 As Short
        Dim lvint_pos2 As Short
        Dim lvstr_key As String
        Dim lvstr_information As String

        ' A failure to read the section is a processing fault. Its text is passed on through
        ' lsetError and this function returns False, which makes checkItems return False too.
        If Not lvcls_prop.getSectionStrings(vpstr_section, rplng_count, lvstr_keys, lvstr_values, vpstr_filename, False) Then
            lsetError(lvcls_prop.getLastError())
            Exit Function
        End If

        If rplng_count > 0 Then
            ' The array is sized to the count, so its indexes run from 0 to count - 1, matching
            ' the loop in leditAllItems.
            ReDim rpcls_defines(rplng_count - 1)
            For lvlng_index = 0 To rplng_count - 1
                rpcls_defines(lvlng_index) = New z0errCheckInfo
                rpcls_defines(lvlng_index).strKey = lvstr_keys(lvlng_index)

                lvstr_key = lvstr_values(lvlng_index)
                ' Each value is split on commas into mode, type, focus field, caption and rule
                ' text, in that order. Items 0 to 4 are read, so a value needs at least five
                ' items. The type later becomes the message-key prefix and the stop level in
                ' leditAllItems.
                lvcls_str.split_Renamed(lvstr_key, ",", lvstr_items)

                rpcls_defines(lvlng_index).strMode = lvstr_items(0)
                rpcls_defines(lvlng_index).strType = lvstr_items(1)
                rpcls_defines(lvlng_index).strFocus = lvstr_items(2)
                rpcls_defines(lvlng_index).strCaption = lvstr_items(3)
                rpcls_defines(lvlng_index).lngParamCount = 0

                lvstr_information = lvstr_items(4)

                ' The rule text has the form command(p1:p2:...). The command is the part before
                ' "(", and the params are the text between the first "(" and the first ")", split
                ' on ":". For example, required(id:name) gives command "required" with 2 params.
                lvint_pos1 = InStr(lvstr_information, "(")
                lvint_pos2 = InStr(lvstr_information, ")")

                If lvint_pos1 > 0 And lvint_pos2 > 0 Then
                    lvcls_str.split_Renamed(Mid(lvstr_information, lvint_pos1 + 1, lvint_pos2 - lvint_pos1 - 1), ":", lvstr_params)
                    rpcls_defines(lvlng_index).lngParamCount = UBound(lvstr_params) + 1
                    rpcls_defines(lvlng_index).strParams = VB6.CopyArray(lvstr_params)
                    rpcls_defines(lvlng_index).strCommand = Left(lvstr_information, lvint_pos1 - 1)
                Else
                    ' Without both parentheses the whole rule text is the command and the param
                    ' count stays 0.
                    rpcls_defines(lvlng_index).strCommand = lvstr_information
                End If
            Next
        Else
            ' An empty section leaves the array Nothing; leditAllItems never indexes it, because
            ' its loop then runs zero times.
            rpcls_defines = Nothing
        End If

        lgetAllDefines = True
    End Function

    '-----------------------------------
    '関数名  ：lcheckItem
    '機能    ：定義ファイルのコマンドに該当するデータチェック関数を呼び出す
    '引数  
    '   vpobj_form: (In)
    '   vpobj_this: (In)
    '   vpstr_command: (In)
    '   定義ファイルのコマンド
    '   viptr_checktype: (In)
    '   定義ファイルの２番目の項目
    '   vpstr_caption: (In)
    '   定義ファイルの４番目の項目
    '   vplng_paramcount: (In)
    '   定義ファイルの５番目の項目内のコマンドパラメータ数パラメータ数
    '   vpstr_params: (In)
    '   定義ファイルの５番目の項目内のコマンドパラメータ
    '戻り値  ：True - Success , False - Failed
    '機能    ：KSP未対応
    '-----------------------------------
    Private Function lcheckItem( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vpstr_command As String, _
        ByVal vpstr_checktype As String, _
        ByVal vpstr_caption As String, _
        ByVal vplng_paramcount As Integer, _
        ByRef vpstr_params() As String _
   ) As Boolean

        ' Picks the check by the lower-cased command, so "Required" and "required" are the same.
        ' Every call starts at param index 0 and asks for a failure to be recorded. The checks
        ' return True even when a rule fails, so this function returns False only for an unknown
        ' command. A failed rule shows up in isError_Renamed instead.
        Select Case LCase(vpstr_command)

            Case "date" '有効期間チェック
                If Not lcheckDate(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "longdate" '年月日チェック
                If Not lcheckLongdate(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "time" '時間チェック
                If Not lcheckTime(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "required" '必須チェック
                If Not lcheckRequired(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "anyone" 'いずれか必須チェック
                If Not lcheckAnyone(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "num" '数値型のチェック
                If Not lcheckNum(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "numrange" '範囲型チェック
                If Not lcheckNumRange(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "strcomp" '文字列大小チェック
                If Not lcheckStrComp(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "numcomp" '大小チェック
                If Not lcheckNumComp(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "bytelength" 'バイト数チェック
                If Not lcheckByteLength(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "multiline" '複数行文字列長さチェック
                If Not lcheckMultiline(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "requiredcond" '条件つき必須チェック
                If Not lcheckRequiredCond(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "numcond" '条件つき数値サイズチェック
                If Not lcheckNumCond(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            Case "datecond" '条件つき日付チェック
                If Not lcheckDateCond(vpobj_form, vpobj_this, vpstr_checktype, vpstr_caption, _
                    vplng_paramcount, vpstr_params, 0, True) Then Exit Function

            ' An unknown command is a processing fault recorded through lsetError. Returning False
            ' stops the whole run in leditAllItems and in checkItems.
            Case Else
                lsetError("コマンド｢" & vpstr_command & "｣は定義されていません。")
                Exit Function
        End Select


        lcheckItem = True

    End Function

    '-----------------------------------
    '関数名  ：leditAllItems
    '機能    定義ファイル内の全コマンドを実行
    '引数  
    '   vpobj_form: (In)
    '    form object
    '   vpobj_this: (In)
    '   vplng_count: (In)・・・4
    '   vpcls_defines:
    '   vpbln_dispmessage: (In)
    '戻り値  ：(Bool)True - Success , False - Failed
    '機能    ：Empty on Special Failed
    '-----------------------------------
    Private Function leditAllItems( _
        ByRef vpobj_form As Object, _
        ByRef vpobj_this As Object, _
        ByVal vplng_count As Integer, _
        ByRef vpcls_defines() As z0errCheckInfo, _
        ByVal vpbln_dispmessage As Boolean _
   ) As Boolean
        ' Runs the parsed rules in order and stops at the first failure that the rule's level, and
        ' the user's answer, make final.
        Dim lvlng_index As Integer
        Dim lvbln_dispmessage As Boolean
        Dim lvlng_index_param As Integer
        Dim lvstr_checktype As String
        Dim lvstr_param() As String
        Dim lvstr_messagelevel As String

        For lvlng_index = 0 To vplng_count - 1
            ' The lower-cased type plus a dot is the prefix of every message key, so type "Error"
            ' with a required rule looks up "error.require".
            lvstr_checktype = LCase(vpcls_defines(lvlng_index).strType) & "."

            ' The params are copied into a new array of exactly lngParamCount items, so the checks
            ' see indexes 0 to count - 1.
            If vpcls_defines(lvlng_index).lngParamCount > 0 Then
                ReDim lvstr_param(vpcls_defines(lvlng_index).lngParamCount - 1)
                For lvlng_index_param = 0 To vpcls_defines(lvlng_index).lngParamCount - 1
                    lvstr_param(lvlng_index_param) = vpcls_defines(lvlng_index).strParams(lvlng_index_param)
                Next
            Else
                lvstr_param = Nothing
            End If
            ' チェックルール毎に　選択された項目名リスト（複数あり）
            If Not lcheckItem(vpobj_form, vpobj_this, vpcls_defines(lvlng_index).strCommand, lvstr_checktype, vpcls_defines(lvlng_index).strCaption, _
                vpcls_defines(lvlng_index).lngParamCount, lvstr_param) Then Exit Function

            ' After each rule, the shared flag shows whether it failed. An "error" level always
            ' stops the run, after a warning dialog when vpbln_dispmessage is set. A "warning"
            ' level stops only when messages are shown and queryWarning returns False, so with
            ' messages off it never stops. Any other level never stops.
            If isError_Renamed() Then
                lvbln_dispmessage = False
                lvstr_messagelevel = LCase(vpcls_defines(lvlng_index).strType)
                If lvstr_messagelevel = "error" Then
                    If vpbln_dispmessage Then
                        lvcls_disp.dispWarning(getMessage, "", 0)
                    End If
                    lvbln_dispmessage = True

                ElseIf lvstr_messagelevel = "warning" Then
                    If vpbln_dispmessage Then
                        If Not lvcls_disp.queryWarning(getMessage, "", 0) Then
                            lvbln_dispmessage = True
                        End If
                    End If
                End If

                ' When the run stops, focus moves to the rule's focus field, but only if messages
                ' are shown and the field is neither empty nor "*". lvbln_error and the message
                ' stay set for the caller.
                If lvbln_dispmessage Then
                    '********************************
                    'エラーメッセージがある
                    '********************************
                    If vpbln_dispmessage Then
                        If vpcls_defines(lvlng_index).strFocus <> "" And vpcls_defines(lvlng_index).strFocus <> "*" Then
                            lvcls_fld.setFocus(vpobj_form, vpobj_this, vpcls_defines(lvlng_index).strFocus)
                        End If
                    End If
                    Exit For
                End If

                ' A failure that did not stop the run is cleared, so it does not count against the
                ' next rule or the final result.
                lresetErrorNormal()
            End If

        Next

        ' True means the loop either finished or stopped on a rule; the caller tells these apart
        ' with isError_Renamed.
        leditAllItems = True

    End Function

    Public Function getLastError() As String
        ' Returns the processing-fault text set by lsetError, which is kept apart from the rule
        ' message returned by getMessage.
        Return lvstr_errormessage
    End Function

    '**********************************************
    '関数名  ：isError
    '機能    ：
    '**********************************************
    Public Function isError_Renamed() As Boolean
        ' True after checkItems only when a rule stopped the run.
        Return lvbln_error
    End Function

    Public Function getMessage() As String
        ' checkItems does not clear this text, so it is meaningful only while isError_Renamed
        ' returns True.
        Return lvstr_normalmessage
    End Function

    Public Function checkItems( _
        ByRef rpobj_form As Object, _
        ByRef rpobj_this As Object, _
        ByVal vpstr_event As String, _
        Optional ByRef vpbln_dispmessage As Boolean = True) As Boolean
        Dim lvcls_defines() As z0errCheckInfo
        Dim lvlng_defines_count As Integer
        Dim lvstr_directory As String
        Dim lvstr_filename As String

        ' Only the rule flag is reset here; message texts from an earlier call remain until they
        ' are overwritten.
        lvbln_error = False

        ' The directory comes from the "errcheck.dir" key of the "config" settings. Failing to
        ' read it is a processing fault, and the function returns False.
        If Not lvcls_prop.getString("config", "errcheck.dir", lvstr_directory, "", True) Then
            lsetError(lvcls_prop.getLastError())
            Exit Function
        End If

        ' The file name is the directory followed directly by the form's name and "-c.properties",
        ' with no separator added. For directory "conf\" and a form named "frmOrder" the file is
        ' "conf\frmOrder-c.properties". The event name selects the section.
        lvstr_filename = lvstr_directory & lvcls_fld.getObject_Renamed(rpobj_form).Name & "-c.properties"
        If Not lgetAllDefines(lvstr_filename, vpstr_event, lvlng_defines_count, lvcls_defines) Then Exit Function

        If Not leditAllItems(rpobj_form, rpobj_this, lvlng_defines_count, lvcls_defines, vpbln_dispmessage) Then Exit Function

        ' True means the rules were read and run, not that they passed; isError_Renamed and
        ' getMessage give the outcome.
        checkItems = True
    End Function
End Class
