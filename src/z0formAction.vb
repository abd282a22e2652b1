' Runs the actions set up for a form event. doAction reads the action directory from the "config"
' properties and opens the file named after the form with "-a.properties" added. It reads the
' section named by the event, and lgetAllDefines parses each entry into a z0formActionInfo.
' leditAllItems then passes the entries in file order to leditItem, which routes each one by
' command name to the action, enabled or subroutine handler. Each step returns False on failure
' and records a message through lsetError, which callers read with getLastError, and processing
' stops at the first failing entry.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class z0formAction
	
	Private Const LC_CLASS_NAME As String = "z0formAction"
	
	''' <summary>
	''' Holds the last error text, prefixed with the class name; only lsetError writes it, so a
	''' later successful call leaves an earlier message in place.
	''' </summary>
	Private lvstr_errormessage As String
	
	Private lvcls_str As z0string
	Private lvcls_prop As z0property
	Private lvcls_fld As z0fieldUtils
	
	Public Sub New()
		lvcls_str = New z0string
		lvcls_prop = New z0property
		lvcls_fld = New z0fieldUtils
	End Sub 'New
	
	Private Sub lsetError(ByVal vpstr_value As String)
		'%-vpstr_value-%:エラーメッセージ（プロセス名＋メッセージ）
		
		lvstr_errormessage = "(z0formAction)->" & vpstr_value
		z0logger.debug("ERR," & lvstr_errormessage)
		
	End Sub 'lsetError
	
	Private Sub lsetErrorException()
		
		' Builds the message from the legacy Err object rather than a caught exception, joining
		' its description and stack trace.
		lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)
		
	End Sub 'lsetErrorException
	
	''' <summary>
	''' Treats the first parameter as the command and shifts the rest down one place: params (save,
	''' a, b) give command save and str_params (a, b), while a single parameter leaves str_params
	''' Nothing; at least one parameter is required.
	''' </summary>
	Private Function leditAction(ByRef vpobj_form As Object, ByRef vpobj_this As Object, ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean
		
		Dim obj_Instance As Object
		Dim str_command1, str_command2, str_command3 As String
		Dim str_params() As String
		
		' The key names the target object, which the field utilities resolve from the form and the
		' current object.
		obj_Instance = lvcls_fld.getObject_Renamed(lvcls_fld.getTargetClass(vpobj_form, vpobj_this, vpstr_key))
		str_command1 = vpstr_params(0)
		
		Dim lng_ubound As Integer
		lng_ubound = UBound(vpstr_params)
		If lng_ubound > 0 Then
			ReDim str_params(lng_ubound - 1)
			For i As Integer = 0 To lng_ubound - 1
				str_params(i) = vpstr_params(1 + i)
			Next i
		End If
		
		' z0baseForm targets report failure through a return value and getLastError; any other
		' object is called late-bound, so a missing dispatch method or its own error arrives as an
		' exception caught below.
		If TypeOf obj_Instance Is z0baseForm Then
			With CType(obj_Instance, z0baseForm)
				If Not .doDispatch(str_command1, str_command2, str_command3, str_params) Then
					lsetError(.getLastError)
					Exit Function
				End If
			End With
		Else
			Try
				obj_Instance.dispatch(str_command1, str_command2, str_command3, str_params)
			Catch ex As Exception
				lsetError("[Exception]" & ex.Message & vbNewLine & ex.StackTrace)
				Exit Function
			End Try
		End If
		
		leditAction = True
		
	End Function 'leditAction
	
	Private Function leditEnabled(ByRef vpobj_form As Object, ByRef vpobj_this As Object, ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean
		
		Dim bol_value As Boolean
		
		' With Option Strict Off the string is converted implicitly, so the text must read as a
		' Boolean, such as True or False, or the conversion throws.
		bol_value = vpstr_params(0)
		
		If Not lvcls_fld.setPropEnabled(vpobj_form, vpobj_this, vpstr_key, bol_value) Then
			lsetError(lvcls_fld.getLastError)
			Exit Function
		End If
		
		leditEnabled = True
		
	End Function 'leditEnabled
	
	Private Function leditSubroutine(ByRef vpobj_form As Object, ByRef vpobj_this As Object, ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean
		
		Dim obj_Instance As KSP.z0formAction
		Dim str_name As String
		
		' A separate instance runs the named section of the same form's action file, and its error
		' text is copied up only on failure.
		obj_Instance = New KSP.z0formAction
		str_name = vpstr_params(0)
		
		If Not obj_Instance.doAction(vpobj_form, vpobj_this, str_name) Then
			lsetError(obj_Instance.getLastError)
			Exit Function
		End If
		
		leditSubroutine = True
		
	End Function 'leditSubroutine
	
	Private Function lgetAllDefines(ByVal vpstr_filename As String, ByVal vpstr_section As String, ByRef rplng_count As Integer, ByRef rpcls_defines() As z0formActionInfo) As Boolean
		
		Dim idx As Integer
		Dim sh_parenstart, sh_parenend As Short
		Dim str_defines() As String
		Dim str_items() As String
		Dim str_item As String
		Dim str_key() As String
		
		' Reads every key and value of the event's section; a count of zero leaves the output
		' array Nothing.
		If Not lvcls_prop.getSectionStrings(vpstr_section, rplng_count, str_key, str_defines, vpstr_filename, False) Then
			lsetError(lvcls_prop.getLastError)
			Exit Function
		End If
		
		If rplng_count > 0 Then
			z0logger.debug("load," & System.IO.Path.GetFileName(vpstr_filename) & "," & vpstr_section)
			ReDim rpcls_defines(rplng_count - 1)
			For idx = 0 To rplng_count - 1
				rpcls_defines(idx) = New z0formActionInfo
				rpcls_defines(idx).strKey = str_key(idx)
				rpcls_defines(idx).lngParamCount = 0
				str_item = str_defines(idx)
				' Splits an entry at its first ( and first ): enabled(False) gives command enabled
				' with one parameter, False, while an entry without both parentheses becomes the
				' whole command with a count of zero.
				sh_parenstart = InStr(str_item, "(")
				sh_parenend = InStr(str_item, ")")
				If sh_parenstart > 0 And sh_parenend > 0 Then
					Call lvcls_str.split_Renamed(Mid(str_item, sh_parenstart + 1, sh_parenend - sh_parenstart - 1), ",", str_items)
					rpcls_defines(idx).lngParamCount = UBound(str_items) + 1
					rpcls_defines(idx).strParams = VB6.CopyArray(str_items)
					rpcls_defines(idx).strCommand = Left(str_item, sh_parenstart - 1)
				Else
					rpcls_defines(idx).strCommand = str_item
				End If
			Next idx
		Else
			rpcls_defines = Nothing
		End If
		
		lgetAllDefines = True
		
	End Function 'lgetAllDefines
	
	Private Function leditItem(ByRef vpobj_form As Object, ByRef vpobj_this As Object, ByVal vpstr_command As String, ByVal vpstr_key As String, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean
		
		Dim str_message As String
		Dim str_lcase As String
		
		' Logs one line per entry with the form and object names, command, key and any parameters,
		' before the command runs.
		str_message = "event," & vpobj_form.thisObject.Name & "," & vpobj_this.thisObject.Name & "," & vpstr_command & "," & vpstr_key
		If vplng_paramcount > 0 Then
			str_message = str_message & "," & String.Join(",", vpstr_params)
		End If
		z0logger.debug(str_message)
		
		' Commands match regardless of case; any other name fails with an undefined-command
		' message.
		str_lcase = LCase(vpstr_command)
		If str_lcase = "action" Then
			If Not leditAction(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) Then
				Exit Function
			End If
		ElseIf str_lcase = "enabled" Then 
			If Not leditEnabled(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) Then
				Exit Function
			End If
		ElseIf str_lcase = "subroutine" Then 
			If Not leditSubroutine(vpobj_form, vpobj_this, vpstr_key, vplng_paramcount, vpstr_params) Then
				Exit Function
			End If
		Else
			lsetError("コマンド｢" & vpstr_command & "｣は定義されていません。")
			Exit Function
		End If
		
		leditItem = True
		
	End Function 'leditItem
	
	Private Function leditAllItems(ByRef vpobj_form As Object, ByRef vpobj_this As Object, ByVal vplng_count As Integer, ByRef vpcls_defines() As z0formActionInfo) As Boolean
		
		Dim str_params() As String
		
		For i As Integer = 0 To vplng_count - 1
			' Builds a fresh parameter array for each entry so a handler never sees values left
			' over from the previous entry.
			If vpcls_defines(i).lngParamCount > 0 Then
				ReDim str_params(vpcls_defines(i).lngParamCount - 1)
				For j As Integer = 0 To vpcls_defines(i).lngParamCount - 1
					str_params(j) = vpcls_defines(i).strParams(j)
				Next j
			Else
				str_params = Nothing
			End If
			If Not leditItem(vpobj_form, vpobj_this, vpcls_defines(i).strCommand, vpcls_defines(i).strKey, vpcls_defines(i).lngParamCount, str_params) Then
				Exit Function
			End If
		Next i
		
		If vplng_count > 0 Then
			z0logger.debug("load-end")
		End If
		
		leditAllItems = True
		
	End Function 'leditAllItems
	
	'********************************************************************************************************************************************
	'* メソッド    : getLastError
	'*
	'* 機能        : 直前のエラーメッセージを返す
	'*
	'* CLASS定義   : class_z0formAction
	'*
	'* appendix/備考:
	'********************************************************************************************************************************************
	
	Public Function getLastError() As String
		
		getLastError = lvstr_errormessage
		
	End Function 'getLastError
	
	''' <summary>
	''' Returns True only when the section loads and every entry in it succeeds.
	''' </summary>
	Public Function doAction(ByRef rpobj_form As Object, ByRef rpobj_this As Object, ByVal vpstr_event As String) As Boolean
		
		Dim lngCount As Integer
		Dim clsDefines() As z0formActionInfo
		Dim strFileName As String
		Dim strDirectory As String
		
		If Not lvcls_prop.getString("config", "action.dir", strDirectory, "", True) Then
			lsetError(lvcls_prop.getLastError)
			Exit Function
		End If
		
		' The directory value is joined directly to the name, so it must end with its own path
		' separator; a form named Main reads Main-a.properties.
		strFileName = strDirectory & lvcls_fld.getObject_Renamed(rpobj_form).Name & "-a.properties"
		If Not lgetAllDefines(strFileName, vpstr_event, lngCount, clsDefines) Then
			Exit Function
		End If
		
		If Not leditAllItems(rpobj_form, rpobj_this, lngCount, clsDefines) Then
			Exit Function
		End If
		
		doAction = True
		
	End Function 'doAction
End Class 'z0formAction
