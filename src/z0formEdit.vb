' Reads per-form edit definitions from properties files and applies them to a form and its
' controls. A caller sets the database with setDatabase, then calls editItems with a form, a
' control and an event name. editItems finds the form's "-e.properties" file. lgetAllDefines turns
' each entry of the event's section into a command with comma-separated parameters, and
' leditAllItems passes them in order to leditItem, which picks one ledit handler per command.
' Handlers read and write control values through the shared z0fieldUtils instance, and reach
' server time, era tables, code lists and cookies through helpers that share the database
' reference. A handler that returns False stops the remaining definitions and leaves its message
' for getLastError.
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' フォーム操作基底クラス
''' </summary>
''' <remarks>フォームのプロパティ項目などを操作する</remarks>
Friend Class z0formEdit
	' ***************************************************************
	'  機能      : 変更可能なプロパティに地する操作を行う。
	' ***************************************************************

	''' <summary>クラス名</summary>
	Private Const LC_CLASS_NAME As String = "z0formEdit"

	''' <summary>メッセージ：KEY_DOWN</summary>
	Const LC_WM_KEYDOWN As Short = &H100S
	''' <summary>メッセージ：KEY_UP</summary>
	Const LC_WM_KEYUP As Short = &H101S

	''' <summary>エラーメッセージ</summary>
	Private lvstr_errormessage As String
	''' <summary>DBオブジェクト</summary>
	Private lvobj_db As Object

	''' <summary>文字列系</summary>
	Private lvcls_str As New z0string
	''' <summary>日付系</summary>
	Private lvcls_date As New z0date
	''' <summary>API系</summary>
	Private lvcls_api As New z0api
	''' <summary>プロパティ系</summary>
	Private lvcls_prop As New z0property
	''' <summary>フィールド系</summary>
	Private lvcls_fld As New z0fieldUtils
	''' <summary>コードリスト操作系</summary>
	Private lvcls_codelistutils As New z0codelistUtils
	''' <summary>クッキー操作系</summary>
	Private lvcls_cookie As New z0cookie
	''' <summary>サーバー情報系</summary>
	Private lvcls_server As New z0server

	''' <summary>
	''' エラーメッセージ設定処理
	''' </summary>
	''' <param name="vpstr_value">エラーメッセージ</param>
	''' <remarks>
	''' エラーメッセージを設定し、デバッグログに出力する。
	''' </remarks>
	Private Sub lsetError(ByVal vpstr_value As String)

		' Each call overwrites the stored message, and nothing clears it when a later call
		' succeeds, so getLastError returns the most recent failure. The prefix marks messages
		' raised in this class. A message passed up from the nested instance in leditSubroutine
		' therefore carries the prefix twice.
		lvstr_errormessage = "(z0formEdit)->" & vpstr_value
		' Each error is also written to the debug log with an "ERR," tag. The log keeps every
		' failure, while the field keeps only the latest.
		z0logger.debug("ERR," & lvstr_errormessage)

	End Sub

	''' <summary>
	''' エラーメッセージ設定処理(例外)
	''' </summary>
	''' <remarks>
	''' エラーメッセージを設定し、デバッグログに出力する。
	''' </remarks>
	Private Sub lsetErrorException()

		' Builds the message from the Err object, so it has meaning only while an error is
		' current. The stack trace comes from the exception that Err holds.
		lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)

	End Sub

	''' <summary>
	''' Converts a western date that starts yyyyMMdd into era form: a one-character era code, a
	''' two-digit year within the era, then the four MMdd characters. It scans the server's era list
	''' for the first range whose start and end strings enclose the input. The comparison is a plain
	''' string comparison, so it relies on all three values being fixed-width digit strings.
	''' Example: input "20030615" with an era starting "20010401" gives 2003 - 2001 + 1 = 3, so the
	''' result is the code followed by "030615".
	''' </summary>
	Private Function lprocCnvSei2wa(ByVal vpstr_seidate As String, ByRef rpstr_wadate As String) As Boolean

		Dim lngDate As Integer
		Dim lngWa As Integer
		Dim lvcolNengouList() As Collection
		Dim lngNengouCount As Integer
		Dim i As Integer
		Dim lvcolNengou As Collection
		Dim strStartdate As String
		Dim strEnddate As String

		' False is the default, and only the server lookup can leave it in place.
		lprocCnvSei2wa = False

		' The era table is fetched from the server on every call. Each entry is a Collection with
		' cd, startdate and enddate items.
		If lvcls_server.getNengoInfos(lvcolNengouList) = False Then
			lsetError(lvcls_server.getLastError)
			Exit Function
		End If

		' UBound gives the last index of the zero-based array, so adding one gives the number of
		' eras.
		lngNengouCount = UBound(lvcolNengouList) + 1

		For i = 0 To lngNengouCount - 1
			lvcolNengou = lvcolNengouList(i)
			strStartdate = lvcolNengou.Item("startdate")
			strEnddate = lvcolNengou.Item("enddate")
			' If no range matches, the loop ends without touching rpstr_wadate. It keeps whatever
			' the caller passed, and the function still returns True.
			If vpstr_seidate >= strStartdate And _
			  vpstr_seidate <= strEnddate Then
				' Only the year digits of the era start and of the input are used. The era's first
				' calendar year therefore counts as year 01, whatever month the era begins in.
				lngWa = Val(Mid(strStartdate, 1, 4))
				lngDate = Val(Mid(vpstr_seidate, 1, 4))
				' Mid(vpstr_seidate, 5, 4) keeps only the month and day. Anything after the eighth
				' character, such as a time, does not reach the result.
				rpstr_wadate = lvcolNengou.Item("cd") & VB6.Format(lngDate - lngWa + 1, "00") & Mid(vpstr_seidate, 5, 4)
				Exit For
			End If
		Next i

		lprocCnvSei2wa = True

	End Function
	''' <summary>
	''' Reverses lprocCnvSei2wa. The input is the era code, a two-digit era year and MMdd, and the
	''' output is yyyyMMdd or an empty string. The era is chosen by matching the first character
	''' against each entry's cd, and the rebuilt date must fall inside that era's range. Example:
	''' "X030615" with era X starting "20010401" gives 2001 + 3 - 1 = 2003, so "20030615", kept only
	''' if it lies between the start and end dates.
	''' </summary>
	Private Function lprocCnvWa2sei(ByVal vpstr_wadate As String, ByRef rpstr_seidate As String) As Boolean

		Dim lngDate As Integer
		Dim lngWa As Integer
		Dim lvcolNengouList() As Collection
		Dim lngNengouCount As Integer
		Dim i As Integer
		Dim lvcolNengou As Collection
		Dim strStartdate As String
		Dim strEnddate As String

		lprocCnvWa2sei = False

		' The output is cleared first, so every path that returns True without a match yields an
		' empty string.
		rpstr_seidate = ""

		' An input shorter than seven characters is treated as not entered: the result is empty
		' and the call succeeds without contacting the server.
		If Len(vpstr_wadate) < 7 Then
			lprocCnvWa2sei = True
			Exit Function
		End If

		If lvcls_server.getNengoInfos(lvcolNengouList) = False Then
			lsetError(lvcls_server.getLastError)
			Exit Function
		End If

		lngNengouCount = UBound(lvcolNengouList) + 1

		For i = 0 To lngNengouCount - 1
			lvcolNengou = lvcolNengouList(i)
			' The whole cd value is compared with one character, so an era whose code is longer
			' than one character never matches.
			If Mid(vpstr_wadate, 1, 1) = lvcolNengou.Item("cd") Then
				strStartdate = lvcolNengou.Item("startdate")
				strEnddate = lvcolNengou.Item("enddate")
				lngWa = Val(Mid(strStartdate, 1, 4))
				' Val reads the two digits after the code. Non-digit text there gives 0, which
				' yields the year before the era start, and the range check then rejects it.
				lngDate = Val(Mid(vpstr_wadate, 2, 2))
				rpstr_seidate = VB6.Format(lngWa + lngDate - 1, "0000") & Mid(vpstr_wadate, 4, 4)
				' A date outside the era's range, such as an era year past the era's end, comes
				' back empty rather than as an error.
				If rpstr_seidate < strStartdate Or _
				  rpstr_seidate > strEnddate Then
					rpstr_seidate = ""
				End If
				' Only the first era with a matching code is tried; a later entry with the same
				' code is never reached.
				Exit For
			End If
		Next i

		lprocCnvWa2sei = True

	End Function

	''' <summary>
	''' イベント処理：入力項目設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditConfiginput(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		leditConfiginput = False

		' The whole parameter array goes to the field helper; the parameter count argument is not
		' used here.
		If lvcls_fld.setConfigInput(vpobj_form, vpobj_this, vpstr_key, vpstr_params) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditConfiginput = True

	End Function

	''' <summary>
	''' イベント処理：フィルタ設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditConfigfilter(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		leditConfigfilter = False

		' Only the first parameter is passed, so any extra parameters in the definition are
		' ignored.
		If lvcls_fld.setConfigFilter(vpobj_form, vpobj_this, vpstr_key, vpstr_params(0)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditConfigfilter = True

	End Function

	''' <summary>
	''' イベント処理：自動Tab処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditAutoTab(ByRef vpobj_form As z0form, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strTmp As String
		Dim lngLen As Integer
		Dim lngLimit As Integer
		Dim lngRet As Integer
		Dim objActive As Object
		Dim strActiveName As String

		leditAutoTab = False

		' Parameter 0 names the control to watch and parameter 1 gives the length limit. The
		' string is converted to Integer implicitly, so a non-numeric limit raises a conversion
		' exception.
		lngLimit = vpstr_params(1)

		' The action applies to whichever control currently has focus. That control comes from the
		' compatibility layer, not from vpobj_this.
		objActive = Microsoft.VisualBasic.Compatibility.VB6.GetActiveControl()

		If objActive Is Nothing Then
			leditAutoTab = True
			Exit Function
		End If

		strActiveName = UCase(objActive.Name)
		' Names are compared without regard to case. When another control has focus, nothing is
		' sent and the call still succeeds.
		If UCase(vpstr_params(0)) <> strActiveName Then
			leditAutoTab = True
			Exit Function
		End If

		' A positive limit means tab only once the text is at least that long; for example, limit
		' 4 tabs on "1234" but not on "123". Zero or a negative limit means tab unconditionally.
		If lngLimit > 0 Then
			strTmp = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
			lngLen = lvcls_str.length(strTmp)
			If lngLen >= lngLimit Then
				' SendKeysステートメントは、UIスレッドでSendKeysが終了するまで待機に入り、隣のC#動作中のGUI操作ができなくなるため、
				lngRet = lvcls_api.APIpostMessage(vpobj_form.thishwnd, LC_WM_KEYDOWN, Keys.Tab, 0)
				' A key-up follows the key-down so the window sees a full Tab press. Both go to
				' the form's window handle, and their return values are stored in lngRet but not
				' inspected.
				lngRet = lvcls_api.APIpostMessage(vpobj_form.thishwnd, LC_WM_KEYUP, Keys.Tab, 0)
			End If
		Else
			' The same key-down and key-up pair as above, sent without reading the control's text.
			lngRet = lvcls_api.APIpostMessage(vpobj_form.thishwnd, LC_WM_KEYDOWN, Keys.Tab, 0)
			lngRet = lvcls_api.APIpostMessage(vpobj_form.thishwnd, LC_WM_KEYUP, Keys.Tab, 0)
		End If

		leditAutoTab = True

	End Function

	''' <summary>
	''' イベント処理：項目演算・乗算処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCalcMultiply(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim dblValue As Double
		Dim lngCount As Integer
		Dim strValue As String
		Dim i As Integer

		leditCalcMultiply = False

		' With no parameters the product stays 0 rather than 1, so an empty definition writes "0".
		dblValue = 0.0#

		If vplng_paramcount > 0 Then
			For i = 0 To vplng_paramcount - 1
				' Each parameter names a field, whose current value is read as text and multiplied
				' in order.
				strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(i))

				' Blank or non-numeric fields count as 0, so one empty factor makes the whole
				' product 0: "3", "", "2" gives 3 * 0 * 2 = 0.
				If IsNumeric(strValue) = False Then
					strValue = "0"
				End If

				If i = 0 Then
					' The first value seeds the product directly, which is why the starting 0 does
					' not zero every result.
					dblValue = CDbl(strValue)
				Else
					dblValue = dblValue * CDbl(strValue)
				End If
			Next i
		End If

		' CStr formats with the current culture, so the text written back uses that culture's
		' decimal separator.
		strValue = CStr(dblValue)
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCalcMultiply = True

	End Function

	''' <summary>
	''' イベント処理：項目演算・固定乗算処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCalcFixedmultiply(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngCount As Integer
		Dim strValue As String
		Dim strCnvMode As String
		Dim intKeta As Short
		Dim dblValue As Double
		Dim i As Integer

		leditCalcFixedmultiply = False

		' Parameters 0 and 1 are also passed through getPropString. Their values give the rounding
		' mode, in lower case, and the digit count, parsed with Val.
		strCnvMode = LCase(lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0)))
		' Val stops at the first non-numeric character and returns 0 for blank text, so a blank
		' digits value passes 0 to roundValue.
		intKeta = Val(LCase(lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(1))))
		dblValue = 0.0#

		If vplng_paramcount > 0 Then
			' Factors start at index 2. With fewer than three parameters the loop does not run,
			' and 0 is rounded and written.
			For i = 2 To vplng_paramcount - 1
				strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(i))

				' As in leditCalcMultiply, a non-numeric factor counts as 0 and zeroes the
				' product.
				If IsNumeric(strValue) = False Then
					strValue = "0"
				End If

				If i = 2 Then
					dblValue = CDbl(strValue)
				Else
					dblValue = dblValue * CDbl(strValue)
				End If
			Next
		End If

		' Rounding happens once, on the final product, not on each factor. What the mode text
		' means is decided by roundValue.
		dblValue = lvcls_str.roundValue(dblValue, intKeta, strCnvMode)

		strValue = CStr(dblValue)
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCalcFixedmultiply = True

	End Function

	''' <summary>
	''' イベント処理：項目演算・減算処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCalcMinus(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim dblValue As Double
		Dim lngCount As Integer
		Dim strValue As String
		Dim i As Integer

		leditCalcMinus = False

		dblValue = 0.0#

		If vplng_paramcount > 0 Then
			For i = 0 To vplng_paramcount - 1
				strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(i))

				' Non-numeric fields are skipped rather than treated as 0. If the first field is
				' skipped, the remaining values are subtracted from 0, so "", "5" gives -5, while
				' "10", "", "3" gives 7.
				If IsNumeric(strValue) = True Then
					If i = 0 Then
						dblValue = CDbl(strValue)
					Else
						' Every value after the first is subtracted from the running total: "10",
						' "3", "2" gives 10 - 3 - 2 = 5.
						dblValue = dblValue - CDbl(strValue)
					End If
				End If
			Next i
		End If

		strValue = CStr(dblValue)
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCalcMinus = True

	End Function

	''' <summary>
	''' イベント処理：項目演算・加算処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCalcAdd(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim dblValue As Double
		Dim lngCount As Integer
		Dim strValue As String
		Dim i As Integer

		leditCalcAdd = False

		dblValue = 0.0#

		If vplng_paramcount > 0 Then
			For i = 0 To vplng_paramcount - 1
				strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(i))

				' Blank or non-numeric fields are skipped, so "4", "", "6" sums to 10, and
				' all-blank fields write "0".
				If IsNumeric(strValue) = True Then
					dblValue = dblValue + CDbl(strValue)
				End If
			Next i
		End If

		strValue = CStr(dblValue)
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCalcAdd = True

	End Function

	''' <summary>
	''' イベント処理：文字列設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditString(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strValue As String

		leditString = False

		' Parameter 0 is written as literal text; it is not passed through getPropString.
		strValue = vpstr_params(0)

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditString = True

	End Function

	''' <summary>
	''' イベント処理：ブール値設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditBoolean(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim blnValue As Boolean

		leditBoolean = False

		' The text is converted to Boolean implicitly. "True", "False" and numeric strings
		' convert, while other text raises an InvalidCastException instead of producing a False
		' result.
		blnValue = vpstr_params(0)

		If lvcls_fld.setPropBoolean(vpobj_form, vpobj_this, vpstr_key, blnValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditBoolean = True

	End Function

	''' <summary>
	''' イベント処理：有効／無効設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditEnabled(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim blnValue As Boolean

		leditEnabled = False

		' The same implicit String-to-Boolean conversion as leditBoolean; the value goes to
		' setPropEnabled instead.
		blnValue = vpstr_params(0)

		If lvcls_fld.setPropEnabled(vpobj_form, vpobj_this, vpstr_key, blnValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditEnabled = True

	End Function

	''' <summary>
	''' イベント処理：クリア処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditClear(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		leditClear = False


		' The parameters are ignored; only the key tells clearProp what to reset.
		If lvcls_fld.clearProp(vpobj_form, vpobj_this, vpstr_key) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditClear = True

	End Function

	''' <summary>
	''' イベント処理：部分文字列設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSubstring(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim shtStart As Short
		Dim shtLength As Short
		Dim strValue As String

		leditSubstring = False

		' Parameter 1 is a zero-based start and parameter 2 a zero-based end that is not included,
		' so the length is end minus start.
		shtStart = Val(vpstr_params(1))
		shtLength = Val(vpstr_params(2)) - shtStart

		strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		' Parameter 0 names the source field. An empty source is written through as empty, without
		' calling Mid.
		If strValue <> "" Then
			' Mid is one-based, hence the 1 +. For "ABCDEFG" with start 2 and end 5 this is
			' Mid(value, 3, 3), giving "CDE". An end below the start gives a negative length,
			' which Mid rejects with an exception.
			strValue = Mid(strValue, 1 + shtStart, shtLength)
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSubstring = True

	End Function

	''' <summary>
	''' イベント処理：文字列フォーマット設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>書式はVB6.Format関数に準拠</remarks>
	Private Function leditFormatstring(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strValue As String
		Dim strFmt As String

		leditFormatstring = False

		' The same key is read and rewritten, so the field is formatted in place. Running the
		' command twice applies the pattern to text that is already formatted.
		strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_key)
		' Empty values skip formatting, so a blank field stays blank whatever the pattern.
		If strValue <> "" Then
			strFmt = vpstr_params(0)
			strValue = VB6.Format(strValue, strFmt)
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditFormatstring = True

	End Function

	''' <summary>
	''' イベント処理：文字列結合（入力優先）設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditConcatinputed(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim i As Integer
		Dim strValue As String
		Dim blnIsInput As Boolean

		leditConcatinputed = False

		blnIsInput = True
		strValue = ""

		' The parameters name the fields to join, in order, and their values are appended with no
		' separator.
		For i = 0 To vplng_paramcount - 1
			' The test is on the parameter text itself, not on the field value it names. Only an
			' empty entry in the definition empties the result; an empty field value just adds
			' nothing.
			If vpstr_params(i) = "" Then
				blnIsInput = False
				Exit For
			End If

			strValue = strValue & lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(i))
		Next
		' An empty entry anywhere discards the text gathered so far, and an empty string is
		' written.
		If blnIsInput = False Then
			strValue = ""
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditConcatinputed = True

	End Function

	''' <summary>
	''' イベント処理：背景色設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditBackcolor(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strColor As String

		leditBackcolor = False

		' The colour text is passed on unchanged; setBackColor decides how to read it.
		strColor = vpstr_params(0)

		If lvcls_fld.setBackColor(vpobj_form, vpobj_this, vpstr_key, strColor) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditBackcolor = True

	End Function

	''' <summary>
	''' イベント処理：センタリング処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCentering(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' The result of centeringWindow is not examined, so this handler returns True unless the
		' call throws.
		lvcls_fld.centeringWindow(lvcls_fld.getTargetClass(vpobj_form, vpobj_this, vpstr_key))

		leditCentering = True

	End Function

	''' <summary>
	''' イベント処理：変更設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditChanged(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' CBool converts the first parameter; text that is neither Boolean nor numeric raises an
		' exception. The flag is set on the object that getTargetClass resolves from the key.
		lvcls_fld.getTargetClass(vpobj_form, vpobj_this, vpstr_key).setChanged(CBool(vpstr_params(0)))

		leditChanged = True

	End Function

	''' <summary>
	''' イベント処理：操作中設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditOperating(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' Same pattern as leditChanged, but it sets the operating flag on the resolved target.
		lvcls_fld.getTargetClass(vpobj_form, vpobj_this, vpstr_key).setOperating(CBool(vpstr_params(0)))

		leditOperating = True

	End Function

	''' <summary>
	''' イベント処理：全クリア処理画面
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>画面すべての入力項目をクリア</remarks>
	Private Function leditClearall(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' Clears every input on the target that getTargetClass returns for the key; the result of
		' clearAll is not checked.
		lvcls_fld.clearAll(lvcls_fld.getTargetClass(vpobj_form, vpobj_this, vpstr_key))

		leditClearall = True

	End Function

	''' <summary>
	''' イベント処理：イベントロック処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditEventlocked(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' Sets eventLocked on the resolved target. CBool rejects text that is neither Boolean nor
		' numeric with an exception.
		lvcls_fld.getTargetClass(vpobj_form, vpobj_this, vpstr_key).eventLocked = CBool(vpstr_params(0))

		leditEventlocked = True

	End Function

	''' <summary>
	''' イベント処理：文字列複写処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>指定の項目を複製する。</remarks>
	Private Function leditCopystring(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strValue As String

		leditCopystring = False

		' Parameter 0 names the source field and the key names the destination. The value is
		' copied as text, so an empty source empties the destination.
		strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCopystring = True

	End Function

	''' <summary>
	''' イベント処理：日付設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>年月日を個別の項目として保持している場合の引数３：”m”は月まで</remarks>
	Private Function leditDateby3parts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strYear As String
		Dim strMonth As String
		Dim strDay As String
		Dim strMode As String
		Dim strValue As String

		leditDateby3parts = False

		' Parameters 0 to 2 name the year, month and day fields; parameter 3 is an optional mode
		' string.
		strYear = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		strMonth = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(1))
		strDay = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(2))

		If vplng_paramcount > 3 Then
			strMode = vpstr_params(3)
		End If

		' When the mode has no "m", an empty month defaults to "01"; a mode containing "m" keeps
		' it empty, so the date is rejected. Without a mode parameter, strMode is Nothing and
		' InStr returns 0, which gives the defaulting behaviour.
		If InStr(1, strMode, "m") < 1 Then
			If strMonth = "" Then
				strMonth = "01"
			End If
		End If

		' The same rule applies to the day, using "d". Year "2003", month "6" and an empty day
		' with no mode give "20030601", while mode "d" writes an empty string.
		If InStr(1, strMode, "d") < 1 Then
			If strDay = "" Then
				strDay = "01"
			End If
		End If

		' All three parts must be non-empty after defaulting. Otherwise strValue stays unset and
		' the target is written empty.
		If strYear <> "" And _
		  strMonth <> "" And _
		  strDay <> "" Then

			' Padding turns "6" into "06", so that a valid numeric date joins to eight characters.
			strYear = VB6.Format(strYear, "0000")
			strMonth = VB6.Format(strMonth, "00")
			strDay = VB6.Format(strDay, "00")

			' Only a combination that isSeiDate accepts is written; otherwise the target is
			' emptied.
			If lvcls_date.isSeiDate(strYear, strMonth, strDay) = True Then
				strValue = strYear & strMonth & strDay
			End If

		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditDateby3parts = True

	End Function

	''' <summary>
	''' イベント処理：時刻設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditTimeby2parts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strHour As String
		Dim strMinis As String
		Dim strValue As String

		leditTimeby2parts = False

		strHour = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		strMinis = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(1))

		' Both hour and minute must be entered; unlike leditDateby3parts, there is no defaulting.
		If strHour <> "" And _
		  strMinis <> "" Then

			strHour = VB6.Format(strHour, "00")
			strMinis = VB6.Format(strMinis, "00")

			' A validated pair is written as four digits, so "9" and "5" become "0905". A pair
			' that isTime rejects leaves the target empty.
			If lvcls_date.isTime(strHour, strMinis) = True Then
				strValue = strHour & strMinis
			End If

		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditTimeby2parts = True

	End Function

	''' <summary>
	''' イベント処理：現在年月日設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>サーバーの現在日付時刻</remarks>
	Private Function leditSysdate(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strPart As String
		Dim strTitlename As String
		Dim strSysdatetime As String
		Dim strDatetimenow As String
		Dim strValue As String

		leditSysdate = False

		' The time comes from the server, not the local clock. The offsets used below read it as
		' yyyyMMddHHmmss.
		If lvcls_server.getSysdatetime(strSysdatetime) = False Then
			lsetError(lvcls_server.getLastError)
			Exit Function
		End If

		strTitlename = vpstr_params(0)

		' Parameter 1, when present, is a cut-off time. It is compared as text with the same
		' number of characters taken after the date part.
		If vplng_paramcount > 1 Then
			strPart = vpstr_params(1)
		End If
		If strPart <> "" Then
			' If the current time is earlier than the cut-off, the date moves back one day. With
			' cut-off "0500" and a time starting "0330", "0330" < "0500", so a run at 03:30
			' reports the previous date. The time part is kept as it was.
			If Mid(strSysdatetime, 9, Len(strPart)) < strPart Then
				strSysdatetime = lvcls_date.addDate(Left(strSysdatetime, 8), 0, 0, -1) & Mid(strSysdatetime, 9)
			End If
		End If

		' The part name is matched without regard to case. An unknown name leaves strValue empty,
		' so the target is cleared and no error is raised.
		strDatetimenow = LCase(strTitlename)
		If strDatetimenow = "year" Then
			strValue = Left(strSysdatetime, 4)
		ElseIf strDatetimenow = "month" Then
			strValue = Mid(strSysdatetime, 5, 2)
		ElseIf strDatetimenow = "day" Then
			strValue = Mid(strSysdatetime, 7, 2)
		ElseIf strDatetimenow = "hour" Then
			strValue = Mid(strSysdatetime, 9, 2)
		ElseIf strDatetimenow = "minute" Then
			strValue = Mid(strSysdatetime, 11, 2)
		ElseIf strDatetimenow = "second" Then
			strValue = Mid(strSysdatetime, 13, 2)
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSysdate = True

	End Function

	''' <summary>
	''' イベント処理：現在年月日設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>サーバーの現在日付時刻</remarks>
	Private Function leditSysdateparts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strPartnoymd As String
		Dim strSysdatetime As String
		Dim strSysdate As String

		leditSysdateparts = False

		If lvcls_server.getSysdatetime(strSysdatetime) = False Then
			lsetError(lvcls_server.getLastError)
			Exit Function
		End If

		' Here the cut-off time is parameter 3, after the three target field names, and it works
		' as in leditSysdate.
		If vplng_paramCount > 3 Then
			strPartnoymd = vpstr_params(3)
		End If
		If strPartnoymd <> "" Then
			If Mid(strSysdatetime, 9, Len(strPartnoymd)) < strPartnoymd Then
				strSysdatetime = lvcls_date.addDate(Left(strSysdatetime, 8), 0, 0, -1) & Mid(strSysdatetime, 9)
			End If
		End If

		' Year, month and day go to the fields named by parameters 0, 1 and 2. A failed write
		' stops the rest and leaves the earlier fields already set.
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(0), Left(strSysdatetime, 4)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(1), Mid(strSysdatetime, 5, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(2), Mid(strSysdatetime, 7, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSysdateparts = True

	End Function

	''' <summary>
	''' イベント処理：現在年月日（西暦）設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>サーバーの現在日付時刻</remarks>
	Private Function leditSysdatetimeparts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strPartnoymd As String
		Dim strSysdatetime As String
		Dim strSysdate As String

		leditSysdatetimeparts = False

		If lvcls_server.getSysdatetime(strSysdatetime) = False Then
			lsetError(lvcls_server.getLastError)
			Exit Function
		End If

		' The cut-off is parameter 5, after five target fields for year, month, day, hour and
		' minute; seconds are not written.
		If vplng_paramCount > 5 Then
			strPartnoymd = vpstr_params(5)
		End If
		If strPartnoymd <> "" Then
			If Mid(strSysdatetime, 9, Len(strPartnoymd)) < strPartnoymd Then
				strSysdatetime = lvcls_date.addDate(Left(strSysdatetime, 8), 0, 0, -1) & Mid(strSysdatetime, 9)
			End If
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(0), Left(strSysdatetime, 4)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(1), Mid(strSysdatetime, 5, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(2), Mid(strSysdatetime, 7, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		' Hour and minute come from the same, possibly shifted, string. The shift changes only the
		' date digits, so the hour is the actual server hour.
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(3), Mid(strSysdatetime, 9, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(4), Mid(strSysdatetime, 11, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSysdatetimeparts = True

	End Function

	''' <summary>
	''' イベント処理：和暦→西暦年設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditWa2seiyear(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strWadate As String
		Dim strWayear As String
		Dim strWamonth As String
		Dim strWaday As String
		Dim strSeidate As String

		leditWa2seiyear = False

		' Parameter 0 names the field holding the era code, and parameter 1 names the era-year
		' field, padded to two digits.
		strWadate = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		strWayear = VB6.Format(lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(1)), "00")
		' The month and day fields are optional and default to "01". With only two parameters the
		' date checked is 1 January of that era year. For era year 01 of an era that starts
		' mid-year, that date falls before the era start and the result is empty.
		If vplng_paramcount > 2 Then
			strWamonth = VB6.Format(lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(2)), "00")
		Else
			strWamonth = "01"
		End If
		If vplng_paramcount > 3 Then
			strWaday = VB6.Format(lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(3)), "00")
		Else
			strWaday = "01"
		End If

		' The string passed is code, year, month, day. A conversion that finds nothing leaves
		' strSeidate empty, and the empty year is written as a success.
		If lprocCnvWa2sei(strWadate & strWayear & strWamonth & strWaday, strSeidate) = False Then
			Exit Function
		End If

		' Only the four-digit western year is stored.
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, Mid(strSeidate, 1, 4)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditWa2seiyear = True

	End Function

	''' <summary>
	''' イベント処理：西暦→和暦年月日設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSei2wadateparts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strSeidate As String
		Dim strWadate As String

		leditSei2wadateparts = False

		' The key's own field supplies the western date, read as starting yyyyMMdd. Parameters 0
		' to 3 receive the era code, era year, month and day.
		strSeidate = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_key)

		If lprocCnvSei2wa(strSeidate, strWadate) = False Then
			Exit Function
		End If

		' The era result is split by position: character 1 is the code, then two characters each
		' for year, month and day. If no era matched, strWadate is still Nothing, so every target
		' is written as empty text.
		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(0), Mid(strWadate, 1, 1)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(1), Mid(strWadate, 2, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(2), Mid(strWadate, 4, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(3), Mid(strWadate, 6, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSei2wadateparts = True

	End Function

	''' <summary>
	''' イベント処理：現在年月日設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks>サーバーの現在日付時刻</remarks>
	Private Function leditSyswadateparts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strPartnoymd As String
		Dim strSysdatetime As String
		Dim strWadate As String

		leditSyswadateparts = False

		If lvcls_server.getSysdatetime(strSysdatetime) = False Then
			lsetError(lvcls_server.getLastError)
			Exit Function
		End If

		' The cut-off time is parameter 4, after the four era target fields, and it shifts the
		' date back a day as in leditSysdate.
		If vplng_paramCount > 4 Then
			strPartnoymd = vpstr_params(4)
		End If
		If strPartnoymd <> "" Then
			If Mid(strSysdatetime, 9, Len(strPartnoymd)) < strPartnoymd Then
				strSysdatetime = lvcls_date.addDate(Left(strSysdatetime, 8), 0, 0, -1) & Mid(strSysdatetime, 9)
			End If
		End If

		' The full date-time string is passed. lprocCnvSei2wa compares it with the era range as
		' text and keeps only the month and day after the year.
		If lprocCnvSei2wa(strSysdatetime, strWadate) = False Then
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(0), Mid(strWadate, 1, 1)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(1), Mid(strWadate, 2, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(2), Mid(strWadate, 4, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(3), Mid(strWadate, 6, 2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSyswadateparts = True

	End Function

	''' <summary>
	''' イベント処理：年齢設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditAge(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strSeidate As String
		Dim lngAge As Integer
		Dim strValue2 As String

		leditAge = False

		strSeidate = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))

		' An empty date field clears the target without a server call.
		If strSeidate <> "" Then

			' The age comes from the server, which receives the date text exactly as read from the
			' field.
			If lvcls_server.getAge(strSeidate, lngAge) = False Then
				lsetError(lvcls_server.getLastError)
				Exit Function
			End If

			strValue2 = CStr(lngAge)
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue2) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditAge = True

	End Function

	''' <summary>
	''' イベント処理：端末ID設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditTermid(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strComputer As String

		leditTermid = False

		' The local computer name is written to the key. leditGetcookie and leditSetcookie use the
		' same name as part of the cookie key.
		If lvcls_api.APIgetComputerName(strComputer) = False Then
			lsetError(lvcls_api.APIgetLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strComputer) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditTermid = True

	End Function

	''' <summary>
	''' イベント処理：コードリスト値設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCodeliststring(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngReturncount As Integer
		Dim colReturn As New Collection
		Dim strCodeListName As String
		Dim lngArgcount As Integer
		Dim strItem As String
		Dim lngParamcount As Integer
		Dim strargvalues() As String
		Dim i As Integer
		Dim strKey As String
		Dim strValue As String

		leditCodeliststring = False

		' Parameter 0 is the code list name. Parameter 1 is the result column, lower-cased to
		' match the keys of the returned Collection. Parameters from 2 on name fields whose values
		' become the list arguments.
		strCodeListName = vpstr_params(0)
		strKey = LCase(vpstr_params(1))

		' Example: five parameters give three arguments, read from the fields named in parameters
		' 2, 3 and 4. With exactly two parameters no argument array is built, and Nothing is
		' passed.
		lngArgcount = vplng_paramcount - 2
		If lngArgcount > 0 Then
			ReDim strargvalues(lngArgcount - 1)
			For i = 0 To lngArgcount - 1
				strargvalues(i) = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(2 + i))
			Next i
		End If

		If lvcls_codelistutils.getObject_Renamed(strCodeListName, lngReturncount, colReturn, lngArgcount, strargvalues) = False Then
			lsetError(lvcls_codelistutils.getLastError)
			Exit Function
		End If

		' Only the returned record is used, and with no record the target is written empty. A
		' column name that the Collection lacks makes Item raise an exception.
		If lngReturncount > 0 Then
			strValue = colReturn.Item(strKey)
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCodeliststring = True

	End Function

	''' <summary>
	''' イベント処理：リストコードリスト設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditListcodeliststring(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngRow As Integer
		Dim lngReturncount As Integer
		Dim colReturn As New Collection
		Dim strFieldName As String
		Dim strCodelistname As String
		Dim strListname As String
		Dim lngArgcount As Integer
		Dim strItem As String
		Dim lngParamcount As Integer
		Dim strArgvalues() As String
		Dim strparams() As String
		Dim i As Integer
		Dim strKey As String
		Dim strResult As String

		leditListcodeliststring = False

		' Parameters 0 and 1 give the destination row and field in the list at the key. Parameter
		' 2 is the code list and parameter 3 the result column.
		lngRow = Val(vpstr_params(0))
		strFieldName = vpstr_params(1)
		strCodelistname = vpstr_params(2)
		strKey = LCase(vpstr_params(3))

		lngArgcount = vplng_paramcount - 4
		If lngArgcount > 0 Then
			ReDim strArgvalues(lngArgcount - 1)
			For i = 0 To lngArgcount - 1
				' Each argument parameter is split on ":" into a row number and a field name, so
				' "2:code" reads field code of row 2 from the same list.
				lvcls_str.split_Renamed(vpstr_params(4 + i), ":", strparams)
				strArgvalues(i) = lvcls_fld.getListString(vpobj_form, vpobj_this, vpstr_key, Val(strparams(0)), strparams(1))
			Next i
		End If

		If lvcls_codelistutils.getObject_Renamed(strCodelistname, lngReturncount, colReturn, lngArgcount, strArgvalues) = False Then
			lsetError(lvcls_codelistutils.getLastError)
			Exit Function
		End If

		If lngReturncount > 0 Then
			strResult = colReturn.Item(strKey)
		End If

		' The result goes into a list cell rather than a plain field. An empty result is written
		' when the lookup returns no record.
		If lvcls_fld.setListString(vpobj_form, vpobj_this, vpstr_key, lngRow, strFieldName, strResult) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditListcodeliststring = True

	End Function

	''' <summary>
	''' イベント処理：クッキー取得処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditGetcookie(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strComputer As String
		Dim strDevice As String
		Dim strItem As String
		Dim strValue As String

		leditGetcookie = False

		' The stored value is identified by three parts: this computer's name, the form's id in
		' lower case and the item name from parameter 0.
		If lvcls_api.APIgetComputerName(strComputer) = False Then
			lsetError(lvcls_api.APIgetLastError)
			Exit Function
		End If

		strDevice = LCase(vpobj_form.getId)
		strItem = vpstr_params(0)
		' Whatever getObject_Renamed returns in strValue, empty text included, replaces the key's
		' current value.
		If lvcls_cookie.getObject_Renamed(strComputer, strDevice, strItem, strValue) = False Then
			lsetError(lvcls_cookie.getLastError)
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditGetcookie = True

	End Function

	''' <summary>
	''' イベント処理：クッキー設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSetcookie(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strComputer As String
		Dim strDevice As String
		Dim strItem As String
		Dim strValue As String

		leditSetcookie = False

		If lvcls_api.APIgetComputerName(strComputer) = False Then
			lsetError(lvcls_api.APIgetLastError)
			Exit Function
		End If

		strDevice = LCase(vpobj_form.getId)
		strItem = vpstr_params(0)
		' Works the other way round from leditGetcookie: the key's current value is saved under
		' the same computer, form and item triple. A later getcookie on the same machine and form
		' reads it back.
		strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_key)
		If lvcls_cookie.setObject(strComputer, strDevice, strItem, strValue) = False Then
			lsetError(lvcls_cookie.getLastError)
			Exit Function
		End If

		leditSetcookie = True

	End Function

	''' <summary>
	''' イベント処理：可視／不可視設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramcount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditVisible(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim blnValue As Boolean

		leditVisible = False

		' Uses the implicit String-to-Boolean conversion of leditBoolean, so invalid text raises
		' an exception.
		blnValue = vpstr_params(0)

		If lvcls_fld.setPropVisible(vpobj_form, vpobj_this, vpstr_key, blnValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditVisible = True

	End Function

	''' <summary>
	''' イベント処理：未入力時初期値設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramcount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditNullValue(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strValue As String

		leditNullValue = False

		' Parameter 0 names the source field and parameter 1 is a literal fallback. An empty
		' source with fallback "0" writes "0", while a non-empty source is copied unchanged.
		strValue = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		If strValue = "" Then
			strValue = vpstr_params(1)
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditNullValue = True

	End Function

	''' <summary>
	''' イベント処理：項目演算・比較処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCase(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strKey As String
		Dim strValue As String
		Dim strDefaultValue As String
		Dim lngCount As Integer
		Dim blnAnyValueMode As Boolean
		Dim blnFound As Boolean
		Dim lngArgCount As Integer
		Dim i As Integer

		leditCase = False

		' Parameter 0 names the field to test, and the remaining parameters are value/result
		' pairs. An even total means the last parameter is a fallback for no match, so only the
		' parameters before it form pairs.
		If vplng_paramcount Mod 2 = 0 Then
			blnAnyValueMode = True
			lngArgCount = vplng_paramcount - 2
		Else
			blnAnyValueMode = False
			lngArgCount = vplng_paramcount - 1
		End If

		strKey = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))

		blnFound = False
		' Example: ("kbn", "1", "A", "2", "B", "Z") has six parameters, so the pairs (1, A) and
		' (2, B) are tested, and "Z" is used when kbn holds anything else. With five parameters
		' and no match, the target is cleared.
		For i = 1 To lngArgCount Step 2
			strValue = vpstr_params(i)
			strDefaultValue = vpstr_params(1 + i)

			' A result of "*" stands for empty text, so a pair can clear the target. The fallback
			' is taken as written, without this translation.
			If strDefaultValue = "*" Then
				strDefaultValue = ""
			End If

			' The field value must equal the pair's value exactly, using the default
			' case-sensitive string comparison.
			If strKey = strValue Then
				blnFound = True
				Exit For
			End If
		Next

		If blnFound = False Then
			If blnAnyValueMode = True Then
				strDefaultValue = vpstr_params(vplng_paramcount - 1)
				blnFound = True
			End If
		End If

		' With no match and no fallback, the result of the last pair examined is discarded here.
		If blnFound = False Then
			strDefaultValue = ""
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strDefaultValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCase = True

	End Function

	''' <summary>
	''' イベント処理：コンボボックス設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditLoadcombo(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngCount As Integer
		Dim colList() As Collection
		Dim strCodeListName As String
		Dim strItemKey As String
		Dim strItemValue As String
		Dim blnShowBlank As Boolean
		Dim lngReturncount As Integer
		Dim lngArgcount As Integer
		Dim strItem As String
		Dim strargvalues() As String
		Dim i As Integer

		leditLoadcombo = False

		' Parameters 0 to 3 are the code list name, the key and display columns (lower-cased) and
		' a show-blank flag converted implicitly to Boolean. Parameters from 4 on name fields that
		' supply the list arguments.
		strCodeListName = vpstr_params(0)
		strItemKey = LCase(vpstr_params(1))
		strItemValue = LCase(vpstr_params(2))
		blnShowBlank = vpstr_params(3)

		lngArgcount = vplng_paramcount - 4
		If lngArgcount > 0 Then
			ReDim strargvalues(lngArgcount - 1)
			For i = 0 To lngArgcount - 1
				strargvalues(i) = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(4 + i))
			Next i
		End If

		' コード一覧取得処理
		If lvcls_codelistutils.getObjects(strCodeListName, lngCount, colList, lngArgcount, strargvalues) = False Then
			lsetError(lvcls_codelistutils.getLastError)
			Exit Function
		End If

		' コンボボックスへコード一覧情報を設定する
		If lvcls_fld.loadCombo(vpobj_form, vpobj_this, vpstr_key, lngCount, colList, strItemKey, strItemValue, blnShowBlank) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditLoadcombo = True

	End Function

	''' <summary>
	''' イベント処理：リストコンボボックス設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditLoadlistcombo(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngCount As Integer
		Dim colList() As Collection
		Dim lngRow As Integer
		Dim strField As String
		Dim strCodeListName As String
		Dim strItemKey As String
		Dim strItemValue As String
		Dim blnShowBlank As Boolean
		Dim lngReturncount As Integer
		Dim lngArgcount As Integer
		Dim strItem As String
		Dim strargvalues() As String
		Dim i As Integer

		leditLoadlistcombo = False

		' Same layout as leditLoadcombo, shifted by two. Parameters 0 and 1 pick the list row and
		' field whose combo is filled, and the arguments start at index 6.
		lngRow = Val(vpstr_params(0))
		strField = vpstr_params(1)
		strCodeListName = vpstr_params(2)
		strItemKey = LCase(vpstr_params(3))
		strItemValue = LCase(vpstr_params(4))
		blnShowBlank = vpstr_params(5)

		lngArgcount = vplng_paramcount - 6
		If lngArgcount > 0 Then
			ReDim strargvalues(lngArgcount - 1)
			For i = 0 To lngArgcount - 1
				strargvalues(i) = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(6 + i))
			Next i
		End If

		' コード一覧取得処理
		If lvcls_codelistutils.getObjects(strCodeListName, lngCount, colList, lngArgcount, strargvalues) = False Then
			lsetError(lvcls_codelistutils.getLastError)
			Exit Function
		End If

		' リストコンボボックスへコード一覧情報を設定する
		If lvcls_fld.loadListCombo(vpobj_form, vpobj_this, vpstr_key, lngRow, strField, lngCount, colList, strItemKey, strItemValue, blnShowBlank) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditLoadlistcombo = True

	End Function

	''' <summary>
	''' イベント処理：リストコンボボックス解除処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditUnloadlistcombo(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngRow As Integer
		Dim strField As String

		leditUnloadlistcombo = False

		' Parameter 0 is the row, parsed with Val so that blank text means row 0. Parameter 1 is
		' the field whose list combo is removed.
		lngRow = Val(vpstr_params(0))
		strField = vpstr_params(1)

		If lvcls_fld.unloadListCombo(vpobj_form, vpobj_this, vpstr_key, lngRow, strField) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditUnloadlistcombo = True

	End Function

	''' <summary>
	''' イベント処理：リスト変更処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditListchanged(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' No parameters are used; the key alone tells changedList which list to act on.
		If lvcls_fld.changedList(vpobj_form, vpobj_this, vpstr_key) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditListchanged = True

	End Function

	''' <summary>
	''' イベント処理：リスト項目名設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditConfiglistfieldnames(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' The whole parameter array, one entry per field name in definition order, goes to
		' setListFieldNames.
		If lvcls_fld.setListFieldNames(vpobj_form, vpobj_this, vpstr_key, vpstr_params) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditConfiglistfieldnames = True

	End Function

	''' <summary>
	''' イベント処理：リスト行数設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSetlistcount(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' Val turns the count text into a number, giving 0 for blank or non-numeric text.
		If lvcls_fld.setListCount(vpobj_form, vpobj_this, vpstr_key, Val(vpstr_params(0))) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSetlistcount = True

	End Function

	''' <summary>
	''' イベント処理：リスト文字列設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSetliststring(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' Parameter 0 is the row, parameter 1 the field name in lower case, and parameter 2 the
		' literal text stored in that cell.
		If lvcls_fld.setListString(vpobj_form, vpobj_this, vpstr_key, Val(vpstr_params(0)), LCase(vpstr_params(1)), vpstr_params(2)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSetliststring = True

	End Function

	''' <summary>
	''' イベント処理：リスト項目検索有効性設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSetlistactivate(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' The row and the lower-cased field name pick the list cell passed to setListActivate.
		If lvcls_fld.setListActivate(vpobj_form, vpobj_this, vpstr_key, Val(vpstr_params(0)), LCase(vpstr_params(1))) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSetlistactivate = True

	End Function

	''' <summary>
	''' イベント処理：リスト項目検索要素設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSetlistenabled(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' The parameters are the row, the lower-cased field, two numbers parsed with Val and a
		' final text value, passed in that order to setListEnabled.
		If lvcls_fld.setListEnabled(vpobj_form, vpobj_this, vpstr_key, Val(vpstr_params(0)), LCase(vpstr_params(1)), Val(vpstr_params(2)), Val(vpstr_params(3)), vpstr_params(4)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSetlistenabled = True

	End Function

	''' <summary>
	''' イベント処理：リスト文字列複写処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditCopyliststring(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strfieldvalue As String

		' Copies within one list: the source row and field are parameters 2 and 3, the destination
		' row and field parameters 0 and 1. Only the write can report a failure.
		strfieldvalue = lvcls_fld.getListString(vpobj_form, vpobj_this, vpstr_key, Val(vpstr_params(2)), LCase(vpstr_params(3)))

		If lvcls_fld.setListString(vpobj_form, vpobj_this, vpstr_key, Val(vpstr_params(0)), LCase(vpstr_params(1)), strfieldvalue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditCopyliststring = True

	End Function

	''' <summary>
	''' イベント処理：Slip処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSleep(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngDelay As Integer
		Dim lngRet As Integer

		' The delay is parsed with Val, so blank text gives 0, and the value is passed to APIsleep
		' unchanged.
		lngDelay = Val(vpstr_params(0))

		' 指定時間待機するだけ
		lvcls_api.APIsleep(lngDelay)

		leditSleep = True

	End Function

	''' <summary>
	''' イベント処理：フォーカス移動処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSetfocus(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		leditSetfocus = False

		' The key names the control that setFocus gives focus to; the parameters are ignored.
		If lvcls_fld.setFocus(vpobj_form, vpobj_this, vpstr_key) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditSetfocus = True

	End Function

	''' <summary>
	''' イベント処理：サブルーチンコール処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditSubroutine(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		' A new instance runs another event section, so the nested run keeps its own error text
		' and does not touch this instance's state.
		Dim lvcls_formedit As New z0formEdit
		Dim strEvent As String

		leditSubroutine = False

		' Parameter 0 is the section name. It is looked up in the same form's definition file,
		' because editItems derives the file name from vpobj_form.
		strEvent = vpstr_params(0)

		' データベースオブジェクト設定処理
		lvcls_formedit.setDatabase(lvobj_db)

		' The nested instance gets the database first; otherwise its server, code list and cookie
		' helpers hold no database reference. Its failure message is copied here, so the final
		' text carries this class's prefix twice.
		If lvcls_formedit.editItems(vpobj_form, vpobj_this, strEvent) = False Then
			lsetError(lvcls_formedit.getLastError)
			Exit Function
		End If

		leditSubroutine = True

	End Function

	''' <summary>
	''' イベント処理：メッセージ処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditMessage(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lvcls_message As New z0message
		Dim strSubsystem As String
		Dim strMessagecode As String
		Dim blnIsErrormessage As Boolean
		Dim strMessage As String

		leditMessage = False

		' Parameters 0 and 1 are the subsystem and the message code. Parameter 2, when present, is
		' converted implicitly to Boolean; without it the flag stays False.
		strSubsystem = vpstr_params(0)
		strMessagecode = vpstr_params(1)
		If vplng_paramcount > 2 Then
			blnIsErrormessage = vpstr_params(2)
		End If

		' The text from getMessage is written into the key. No failure from getMessage is checked,
		' so this handler fails only when the write fails.
		strMessage = lvcls_message.getMessage(strSubsystem, strMessagecode, blnIsErrormessage)

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strMessage) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditMessage = True

	End Function

	''' <summary>
	''' イベント処理：アクション処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditAction(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim lngRow As Integer
		Dim strField As String
		Dim lvobj_this As Object
		Dim lngArgCount As Integer
		Dim i As Integer
		Dim strCommand As String
		Dim strKey As String
		Dim strFunction As String
		Dim lngParamCount As Integer
		Dim strArgValues() As String

		leditAction = False

		' The key resolves to a target, and getObject_Renamed yields the object whose dispatch
		' method is called late-bound.
		lvobj_this = lvcls_fld.getObject_Renamed(lvcls_fld.getTargetClass(vpobj_form, vpobj_this, vpstr_key))

		strCommand = vpstr_params(0)
		' UBound is the last index, one less than the parameter count, so it equals the number of
		' arguments after the command: ("save", "a", "b") gives the two arguments "a" and "b".
		' With only a command, strArgValues stays Nothing.
		lngArgCount = UBound(vpstr_params)
		If lngArgCount > 0 Then
			ReDim strArgValues(lngArgCount - 1)
			For i = 0 To lngArgCount - 1
				strArgValues(i) = vpstr_params(1 + i)
			Next i
		End If
		Try
			' The command and arguments go to dispatch along with strKey and strFunction, which
			' are passed as declared without values set in this method.
			lvobj_this.dispatch(strCommand, strKey, strFunction, strArgValues)
		Catch ex As Exception
			' Any exception from the late-bound call, including one for a missing dispatch member,
			' becomes the error text and a False result instead of propagating.
			lsetError("[Exception]" & ex.Message & vbCrLf & ex.StackTrace)
			Exit Function
		End Try

		leditAction = True

	End Function

	''' <summary>
	''' イベント処理：電話番号（二項目）項目設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditTel2parts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strTel As String
		Dim intPos As Short
		Dim strParts(1) As String
		Dim IX As Short

		leditTel2parts = False

		' The key's value is split at the first hyphen into the fields named by parameters 0 and
		' 1.
		strTel = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_key)

		intPos = InStr(strTel, "-")
		' Only the first hyphen counts, so "03-1234-5678" gives "03" and "1234-5678". Without a
		' hyphen the whole value goes to the first field and the second field is emptied.
		If intPos >= 1 Then
			strParts(0) = Left(strTel, intPos - 1)
			strParts(1) = Mid(strTel, intPos + 1)
		Else
			strParts(0) = strTel
			strParts(1) = ""
		End If

		' The two writes happen in sequence, so if the second fails, the first field has already
		' changed.
		For IX = 0 To 1
			If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_params(IX), strParts(IX)) = False Then
				lsetError(lvcls_fld.getLastError)
				Exit Function
			End If
		Next IX

		leditTel2parts = True

	End Function

	''' <summary>
	''' イベント処理：電話番号（二項目）項目設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditTelby2parts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strParts(1) As String
		Dim strValue As String

		leditTelby2parts = False

		strParts(0) = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		strParts(1) = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(1))
		' The hyphen is added when either part is present, so "03" with an empty second part gives
		' "03-", and two empty parts write an empty value. "03-1234" split by leditTel2parts
		' rejoins to the same text.
		If strParts(0) <> "" Or _
		strParts(1) <> "" Then
			strValue = strParts(0) & "-" & strParts(1)
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditTelby2parts = True

	End Function

	''' <summary>
	''' 定義情報取得処理
	''' </summary>
	''' <param name="vpstr_filename">ファイル名</param>
	''' <param name="vpstr_section">セクション名</param>
	''' <param name="rplng_count">個数</param>
	''' <param name="rpcls_defines">定義情報クラス一覧</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function lgetAllDefines(ByVal vpstr_filename As String, ByVal vpstr_section As String, _
	  ByRef rplng_count As Integer, ByRef rpcls_defines() As z0formEditInfo) As Boolean

		Dim strKeys() As String
		Dim strArgs() As String
		Dim strValues() As String
		Dim lngCount As Integer
		Dim lngParamPos As Short
		Dim lngParamPos2 As Short
		Dim i As Integer
		Dim strValue As String

		lgetAllDefines = False

		' セクション内項目情報取得処理
		If lvcls_prop.getSectionStrings(vpstr_section, rplng_count, strKeys, strValues, vpstr_filename, False) = False Then
			' A failure to read the section is reported, and no definitions are returned.
			lsetError(lvcls_prop.getLastError)
			Exit Function
		End If

		' Each entry is a key and a definition text. For example, "total=add(price,tax)" becomes
		' key total, command add and parameters price and tax.
		If rplng_count > 0 Then
			z0logger.debug("load," & System.IO.Path.GetFileName(vpstr_filename) & "," & vpstr_section)
			' The array is sized to the entry count, and each element is a new z0formEditInfo, so
			' entries share no state.
			ReDim rpcls_defines(rplng_count - 1)

			For i = 0 To rplng_count - 1
				rpcls_defines(i) = New z0formEditInfo
				rpcls_defines(i).strKey = strKeys(i)
				' An entry without parentheses keeps a parameter count of 0 and no parameter
				' array.
				rpcls_defines(i).lngParamCount = 0
				strValue = strValues(i)
				' Only the first "(" and the first ")" are used. Parameter text therefore cannot
				' contain a closing parenthesis, and anything after it is ignored.
				lngParamPos = InStr(strValue, "(")
				lngParamPos2 = InStr(strValue, ")")
				If lngParamPos > 0 And _
				  lngParamPos2 > 0 Then
					lvcls_str.split_Renamed(Mid(strValue, lngParamPos + 1, lngParamPos2 - lngParamPos - 1), ",", strArgs)
					' The count is one more than the upper bound that split_Renamed leaves in
					' strArgs.
					rpcls_defines(i).lngParamCount = UBound(strArgs) + 1
					' The entry keeps the copy made by CopyArray, not the local strArgs array.
					rpcls_defines(i).strParams = VB6.CopyArray(strArgs)
					' The command is the text before "(", kept as written, and leditItem
					' lower-cases it when dispatching. Spaces are not removed, so "add (a)" gives
					' the command "add " and fails as undefined.
					rpcls_defines(i).strCommand = Left(strValue, lngParamPos - 1)
				Else
					rpcls_defines(i).strCommand = strValue
				End If
			Next i
		Else
			' An empty section returns True with a count of 0 and no array, which leditAllItems
			' treats as nothing to do.
			rpcls_defines = Nothing
		End If

		lgetAllDefines = True

	End Function

	''' <summary>
	''' フォーム編集処理
	''' </summary>
	''' <param name="vpobj_form">対象フォームオブジェクト</param>
	''' <param name="vpobj_this">対象フィールドオブジェクト</param>
	''' <param name="vpstr_command">コマンド</param>
	''' <param name="vpstr_key">キー</param>
	''' <param name="vplng_paramCount">パラメータ数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditItem(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_command As String, ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strLog As String
		Dim lvobj_this As z0form

		leditItem = False

		' ログ出力
		strLog = "event," & vpobj_form.thisObject.Name & "," & vpobj_this.thisObject.Name & "," & vpstr_command & "," & vpstr_key
		' The parameters are appended comma-joined, so each log line mirrors the definition that
		' is about to run.
		If vplng_paramcount > 0 Then
			strLog = strLog & "," & String.Join(",", vpstr_params)
		End If
		z0logger.debug(strLog)

		' Commands are matched after lower-casing. Each case calls one handler with the same form,
		' control, key and parameters. A False result ends this method, with that handler's error
		' already recorded.
		Select Case LCase(vpstr_command)

			Case "configinput"
				If leditConfiginput(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "configfilter"
				If leditConfigfilter(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "add"
				If leditCalcAdd(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "minus"
				If leditCalcMinus(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "multiply"
				If leditCalcMultiply(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "fixedmultiply"
				If leditCalcFixedmultiply(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "string"
				If leditString(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "boolean"
				If leditBoolean(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "enabled"
				If leditEnabled(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "clear"
				If leditClear(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "substring"
				If leditSubstring(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "formatstring"
				If leditFormatstring(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "backcolor"
				If leditBackcolor(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "concatinputed"
				If leditConcatinputed(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "centering"
				If leditCentering(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "changed"
				If leditChanged(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "operating"
				If leditOperating(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "clearall"
				If leditClearall(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "eventlocked"
				If leditEventlocked(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "copystring"
				If leditCopystring(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "dateby3parts"
				If leditDateby3parts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "timeby2parts"
				If leditTimeby2parts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "sysdate"
				If leditSysdate(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "sysdateparts"
				If leditSysdateparts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "sysdatetimeparts"
				If leditSysdatetimeparts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "wa2seiyear"
				If leditWa2seiyear(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "sei2wadateparts"
				If leditSei2wadateparts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "syswadateparts"
				If leditSyswadateparts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "termid"
				If leditTermid(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "codeliststring"
				If leditCodeliststring(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "listcodeliststring"
				If leditListcodeliststring(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "getcookie"
				If leditGetcookie(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "setcookie"
				If leditSetcookie(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "loadcombo"
				If leditLoadcombo(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "loadlistcombo"
				If leditLoadlistcombo(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "unloadlistcombo"
				If leditUnloadlistcombo(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "listchanged"
				If leditListchanged(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "configlistfieldnames"
				If leditConfiglistfieldnames(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "setlistcount"
				If leditSetlistcount(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "setliststring"
				If leditSetliststring(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "setlistactivate"
				If leditSetlistactivate(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "setlistenabled"
				If leditSetlistenabled(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "copyliststring"
				If leditCopyliststring(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "visible"
				If leditVisible(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "nullvalue"
				If leditNullValue(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "case"
				If leditCase(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "autotab"
				If leditAutoTab(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "tel2parts"
				If leditTel2parts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "telby2parts"
				If leditTelby2parts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "sleep"
				If leditSleep(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "setfocus"
				If leditSetfocus(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "subroutine"
				If leditSubroutine(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "message"
				If leditMessage(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "action"
				If leditAction(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			' wa2seiyear6 takes an era code, year and month, with no day, and converts through
			' lprocCnvWa2sei6.
			Case "wa2seiyear6"
				If leditWa2seiyear6(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "dateby2parts"
				If leditDateby2parts(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			Case "age"
				If leditAge(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) = False Then
					Exit Function
				End If
			' An unknown command is an error, so a mistyped command stops the remaining
			' definitions of the section.
			Case Else
				lsetError("コマンド｢" & vpstr_command & "｣は定義されていません。")
				Exit Function

		End Select

		leditItem = True

	End Function

	''' <summary>
	''' フォーム編集処理
	''' </summary>
	''' <param name="vpobj_form">対象フォームオブジェクト</param>
	''' <param name="vpobj_this">対象フィールドオブジェクト</param>
	''' <param name="vplng_count">定義情報個数</param>
	''' <param name="vpcls_defines">定義情報クラス一覧</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditAllItems(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vplng_count As Integer, ByRef vpcls_defines() As z0formEditInfo) As Boolean

		Dim strParams() As String
		Dim lngRowCount As Integer
		Dim i As Integer
		Dim j As Integer

		leditAllItems = False

		' Definitions run strictly in file order, and the loop stops at the first failure. The
		' effects of earlier definitions stay in place.
		For i = 0 To vplng_count - 1
			If vpcls_defines(i).lngParamCount > 0 Then
				' Each definition gets a fresh copy of its parameters, so a handler that changes
				' the array cannot alter the stored definition.
				ReDim strParams(vpcls_defines(i).lngParamCount - 1)
				For j = 0 To vpcls_defines(i).lngParamCount - 1
					strParams(j) = vpcls_defines(i).strParams(j)
				Next j
			Else
				' A definition with no parameters passes Nothing. A handler that reads
				' vpstr_params(0) then raises an exception for it instead of returning False.
				strParams = Nothing
			End If
			If leditItem(vpobj_form, vpobj_this, vpcls_defines(i).strCommand, vpcls_defines(i).strKey, vpcls_defines(i).lngParamCount, strParams) = False Then
				Exit Function
			End If
		Next i
		' The "load-end" line pairs with the "load," line from lgetAllDefines. It is skipped for
		' an empty section, as that line is.
		If vplng_count > 0 Then
			z0logger.debug("load-end")
		End If

		leditAllItems = True

	End Function

	''' <summary>
	''' エラーメッセージ取得処理
	''' </summary>
	''' <returns>エラーメッセージ</returns>
	''' <remarks></remarks>
	Public Function getLastError() As String
		getLastError = lvstr_errormessage
	End Function

	''' <summary>
	''' コネクション設定処理
	''' </summary>
	''' <param name="vpobj_db">コネクション</param>
	''' <remarks></remarks>
	Public Sub setDatabase(ByRef vpobj_db As Object)
		' The same reference goes to the code list, cookie and server helpers and is kept for
		' leditSubroutine. Call this before editItems whenever the definitions use server time,
		' eras, ages, code lists or cookies.
		lvobj_db = vpobj_db
		lvcls_codelistutils.setDatabase(lvobj_db)
		lvcls_cookie.setDatabase(lvobj_db)
		lvcls_server.setDatabase(lvobj_db)
	End Sub

	''' <summary>
	''' フォームイベント処理
	''' </summary>
	''' <param name="rpobj_form">対象フォームオブジェクト</param>
	''' <param name="rpobj_this">対象フィールドオブジェクト</param>
	''' <param name="vpstr_event">イベント名</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Public Function editItems(ByRef rpobj_form As Object, ByRef rpobj_this As Object, _
	  ByVal vpstr_event As String) As Boolean

		Dim colDefines() As z0formEditInfo
		Dim lngCount As Integer
		Dim strFilename As String
		Dim strPath As String

		editItems = False

		' The definition directory is the "edit.dir" item of the "config" properties. If it cannot
		' be read, the method stops before any file is opened.
		If lvcls_prop.getString("config", "edit.dir", strPath, "", True) = False Then
			lsetError(lvcls_prop.getLastError)
			Exit Function
		End If

		' The directory is joined without adding a separator, so it must end with one: directory
		' "edit\" and form name "frmA" give "edit\frmA-e.properties".
		strFilename = strPath & lvcls_fld.getObject_Renamed(rpobj_form).Name & "-e.properties"

		' 定義情報取得処理
		If lgetAllDefines(strFilename, vpstr_event, lngCount, colDefines) = False Then
			' Each event name is a section of that file, and the definitions are read from the
			' file again on every call.
			Exit Function
		End If

		' フォーム編集処理
		If leditAllItems(rpobj_form, rpobj_this, lngCount, colDefines) = False Then
			Exit Function
		End If

		editItems = True

	End Function

	''' <summary>
	''' USE終了処理
	''' </summary>
	''' <remarks></remarks>
	Private Sub Class_Terminate_Renamed()

		' Drops only this instance's reference to the database; the helpers that received the same
		' reference in setDatabase keep theirs.
		lvobj_db = Nothing

	End Sub

	''' <summary>
	''' Builds a yyyyMMdd value from the year and month fields. Parameter 2 chooses the first day of
	''' the month with "START" or the last day with "END", matched case-sensitively. Parameter 3 is
	''' an optional mode, as in leditDateby3parts. Any other choice writes an empty value.
	''' </summary>
	Private Function leditDateby2parts(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strYear As String
		Dim strMonth As String
		Dim strDay As String
		Dim strStartend As String
		Dim dtmDatetime As Date
		Dim dtmDatetime2 As Date
		Dim strMode As String
		Dim strValue As String

		leditDateby2parts = False

		strYear = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		strMonth = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(1))
		strStartend = vpstr_params(2)
		If vplng_paramcount > 3 Then
			strMode = vpstr_params(3)
		End If

		' Without "m" in the mode, an empty month defaults to "01"; the day is always fixed at
		' "01".
		If InStr(1, strMode, "m") < 1 Then
			If strMonth = "" Then
				strMonth = "01"
			End If
		End If

		strDay = "01"

		If strYear <> "" And _
		  strMonth <> "" Then

			strYear = VB6.Format(strYear, "0000")
			strMonth = VB6.Format(strMonth, "00")
			strDay = VB6.Format(strDay, "00")

			If strStartend = "END" Then
				' The last day is found by taking the first of the month, adding one month and
				' stepping back one day. Year 2004, month 2 gives 2004/03/01 minus one day, so
				' "20040229".
				dtmDatetime = CDate(strYear & "/" & strMonth & "/" & strDay)
				dtmDatetime2 = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, dtmDatetime))
				' The Mid offsets read the Date's text as yyyy/MM/dd, so this path depends on the
				' current culture's short date format. Unlike "START", this value is not checked
				' with isSeiDate.
				strValue = Mid(dtmDatetime2, 1, 4) & Mid(dtmDatetime2, 6, 2) & Mid(dtmDatetime2, 9, 2)
			ElseIf strStartend = "START" Then
				' The first-of-month date is written only if isSeiDate accepts it; otherwise the
				' target is emptied.
				If lvcls_date.isSeiDate(strYear, strMonth, strDay) = True Then
					strValue = strYear & strMonth & strDay
				End If
			End If

		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, strValue) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditDateby2parts = True
	End Function

	''' <summary>
	''' イベント処理：和暦→西暦年設定処理
	''' </summary>
	''' <param name="vpobj_form">対象画面オブジェクト</param>
	''' <param name="vpobj_this">対象コントロールオブジェクト</param>
	''' <param name="vpstr_key">定義情報キー</param>
	''' <param name="vplng_paramCount">パラメータの数</param>
	''' <param name="vpstr_params">パラメータ</param>
	''' <returns>True:正常、False:異常</returns>
	''' <remarks></remarks>
	Private Function leditWa2seiyear6(ByRef vpobj_form As Object, ByRef vpobj_this As Object, _
	  ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

		Dim strWadate As String
		Dim strWayear As String
		Dim strWamonth As String
		Dim strWaday As String
		Dim strSeidate As String

		leditWa2seiyear6 = False

		' Same field layout as leditWa2seiyear, without a day: era code, era year and an optional
		' month that defaults to "01".
		strWadate = lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(0))
		strWayear = VB6.Format(lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(1)), "00")
		If vplng_paramcount > 2 Then
			strWamonth = VB6.Format(lvcls_fld.getPropString(vpobj_form, vpobj_this, vpstr_params(2)), "00")
		Else
			strWamonth = "01"
		End If

		' The code, the two-digit year and the two-digit month make the five-character string that
		' lprocCnvWa2sei6 needs. The first four characters of its yyyyMM result are the year
		' written.
		If lprocCnvWa2sei6(strWadate & strWayear & strWamonth, strSeidate) = False Then
			Exit Function
		End If

		If lvcls_fld.setPropString(vpobj_form, vpobj_this, vpstr_key, Mid(strSeidate, 1, 4)) = False Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If

		leditWa2seiyear6 = True

	End Function
	''' <summary>
	''' 和暦YYYYMM変換処理
	''' </summary>
	Private Function lprocCnvWa2sei6(ByVal vpstr_wadate As String, ByRef rpstr_seidate As String) As Boolean

		Dim lngDate As Integer
		Dim lngWa As Integer
		Dim lvcolNengouList() As Collection
		Dim lngNengouCount As Integer
		Dim i As Integer
		Dim lvcolNengou As Collection
		Dim strStartdate As String
		Dim strEnddate As String

		lprocCnvWa2sei6 = False

		rpstr_seidate = ""

		' Only an input of exactly five characters is converted. Any other length returns True
		' with an empty result, without a server call.
		If Len(vpstr_wadate) <> 5 Then
			lprocCnvWa2sei6 = True
			Exit Function
		End If

		If lvcls_server.getNengoInfos(lvcolNengouList) = False Then
			lsetError(lvcls_server.getLastError)
			Exit Function
		End If

		lngNengouCount = UBound(lvcolNengouList) + 1

		For i = 0 To lngNengouCount - 1
			lvcolNengou = lvcolNengouList(i)
			If Mid(vpstr_wadate, 1, 1) = lvcolNengou.Item("cd") Then
				strStartdate = lvcolNengou.Item("startdate")
				strEnddate = lvcolNengou.Item("enddate")
				lngWa = Val(Mid(strStartdate, 1, 4))
				lngDate = Val(Mid(vpstr_wadate, 2, 2))
				' Example: "X0306" with era X starting "20010401" gives 2001 + 3 - 1 = 2003, so
				' "200306".
				rpstr_seidate = VB6.Format(lngWa + lngDate - 1, "0000") & Mid(vpstr_wadate, 4, 2)
				' The range check compares year and month only, against the first six characters
				' of the era's start and end. A month in which the era starts or ends is therefore
				' accepted as a whole.
				If rpstr_seidate < Mid(strStartdate, 1, 6) Or _
				  Mid(strEnddate, 1, 6) < rpstr_seidate Then
					rpstr_seidate = ""
				End If
				Exit For
			End If
		Next i

		lprocCnvWa2sei6 = True

	End Function

End Class
