' Wraps a Windows Forms form so its events, function keys and per-control property access run
' through named script hooks and z0control wrappers. Setting thisObject captures the title, stamps
' the update time and walks the control tree, wrapping each supported control and storing it both
' in an array and in a Collection keyed by Name, with "@form" bound to this object. Form events
' become z0formUtils calls on names prefixed "Form_", edit items before actions. The getProp,
' setProp and ListProp methods look a control up by name, forward to its wrapper and display any
' error. setDatabase belongs before thisObject, and free detaches everything.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Public Class z0form
	
	''' <summary>
	''' Prefix placed in every message built by lsetError, giving text such as
	''' "(z0form)-&gt;message".
	''' </summary>
	Private Const LC_CLASS_NAME As String = "z0form"
	
	''' <summary>
	''' Window message identifiers posted by the KeyPress handler to simulate a Tab key press and
	''' release when Enter is pressed.
	''' </summary>
	Private Const LC_WM_KEYDOWN As Short = &H100s
	Private Const LC_WM_KEYUP As Short = &H101s
	
	''' <summary>
	''' The wrapped form; WithEvents lets the Handles clauses below receive its events, and setting
	''' it to Nothing in free stops them.
	''' </summary>
	Private WithEvents lvobj_form As System.Windows.Forms.Form
	
	''' <summary>
	''' Title captured when thisObject is set; lredrawTitle builds the caption from this value
	''' rather than from the live Text, so the time suffix never accumulates.
	''' </summary>
	Private lvstr_formtitle As String
	''' <summary>
	''' Fourteen-digit stamp in yyyymmddhhnnss layout, written by setChanged and sliced by position
	''' in lredrawTitle.
	''' </summary>
	Private lvstr_lastupdatetime As String
	Private lvbln_changed As Boolean
	''' <summary>
	''' Read only by setChanged, where it keeps the stamp from being refreshed.
	''' </summary>
	Private lvbln_eventlocked As Boolean
	''' <summary>
	''' Holds the CloseReason value of the close in progress, set by FormClosing before the
	''' QueryUnload hooks run so they can read it through unloadType.
	''' </summary>
	Private lvlng_unloadmode As Integer
	''' <summary>
	''' Reset to False before each QueryUnload; a hook that sets cancelUnload to True makes
	''' FormClosing cancel the close.
	''' </summary>
	Private lvbln_unloadcancel As Boolean
	''' <summary>
	''' True from FormClosed until the next Load; while set, setOperating does nothing.
	''' </summary>
	Private lvbln_unloading As Boolean
    ''' <summary>
    ''' Makes the Activate hooks run once per showing of the form; FormClosed clears it.
    ''' </summary>
    Private lvbln_activated As Boolean
    Private lvcls_controls() As z0control
	Private lvcol_controls As Collection
	''' <summary>
	''' Stored and returned unchanged through freeValue; this class never reads it.
	''' </summary>
	Private lvstr_freevalue As String
	
	Private lvcls_api As New z0api
	Private lvcls_disp As New z0dispMessage
	Private lvstr_errormessage As String
	Private lvobj_db As Object
    Private lvcls_formutils As New z0formUtils
	
	
	'＜ 동영상 또는 특정 컨트롤 캡쳐 ＞
	'Win API to capture screen
	<DllImport("gdi32.dll", EntryPoint:="BitBlt")>
	Private Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As System.Int32) As Boolean
	End Function
	
	''' <summary>
	''' Raster operation that makes BitBlt copy source pixels directly to the destination.
	''' </summary>
	Private Const SRCCOPY As Integer = &HCC0020
	
	'Bitmap image 변수
	Private memoryImage As Bitmap
	
	'Screen capture용 함수
	Public Function CaptureControl(ByVal ctrl As Windows.Forms.Control) As Bitmap
		
		' Copies the pixels currently painted in the control's client area from its window device
		' context into a new bitmap of the same size; the caller owns and must dispose the result.
		' A control with zero width or height makes the Bitmap constructor raise an
		' ArgumentException.
		Dim g1 As Graphics
		Dim g2 As Graphics
		Dim hdc1 As IntPtr
		Dim hdc2 As IntPtr
		' This local shadows the class field of the same name; lprintForm stores the returned
		' bitmap into the field itself.
		Dim memoryImage As Bitmap
		
		g1 = ctrl.CreateGraphics
		memoryImage = New Bitmap(ctrl.ClientRectangle.Width, ctrl.ClientRectangle.Height, g1)
		g2 = Graphics.FromImage(memoryImage)
		' Both device contexts are released before their Graphics objects are disposed below; GDI+
		' drawing calls on a Graphics raise while its HDC is held.
		hdc1 = g1.GetHdc
		hdc2 = g2.GetHdc
		BitBlt(hdc2, 0, 0, memoryImage.Width, memoryImage.Height, hdc1, 0, 0, SRCCOPY)
		g1.ReleaseHdc(hdc1)
		g2.ReleaseHdc(hdc2)
		g2.Dispose()
		g1.Dispose()
		
		Return memoryImage
	End Function
	
	'Print용 함수
	Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
		
		' Draws the bitmap captured by lprintForm at the page's top-left corner at native size;
		' HasMorePages stays False, so a single page prints.
		Call e.Graphics.DrawImage(memoryImage, 0, 0)
	End Sub
	
	''' <summary>
	''' Captures the form's client area into the memoryImage field, then prints it through a fresh
	''' PrintDocument with default printer settings. The image is disposed only after Print returns,
	''' because the PrintPage handler reads the field while printing runs.
	''' </summary>
	Private Sub lprintForm(ByVal frm As System.Windows.Forms.Form)
		
		Dim pd As System.Drawing.Printing.PrintDocument
		
		memoryImage = CaptureControl(frm)
		
		pd = New System.Drawing.Printing.PrintDocument
		
		AddHandler pd.PrintPage, AddressOf PrintDocument1_PrintPage
		pd.Print()
		
		memoryImage.Dispose()
		
	End Sub
	
	
	''' <summary>
	''' Forwarders to z0dispMessage; the ERR_trap blocks below pass ldispError the message built by
	''' lsetErrorException.
	''' </summary>
	Private Sub ldispError(ByVal vpstr_value As String)
		lvcls_disp.dispError(vpstr_value)
	End Sub
	
	
	Private Sub ldispWarning(ByVal vpstr_value As String)
		lvcls_disp.dispWarning(vpstr_value)
	End Sub
	
	
	''' <summary>
	''' Rebuilds the caption as the stored title, "  - " and the stamp reformatted by position:
	''' characters 1-4, 5-6 and 7-8 joined by slashes, a space, then 9-10, 11-12 and 13-14 joined by
	''' colons, plus " (*)" while the changed flag is set. A stamp of "12345678901234" shows as
	''' "1234/56/78 90:12:34".
	''' </summary>
	Private Sub lredrawTitle()
		
		'변경여부, 마지막갱신시간
		Dim lstr_lastupdatetime As String
		
		' The local starts unassigned and concatenation treats it as empty; Mid on a stamp shorter
		' than 14 characters returns shorter or empty parts instead of raising.
		lstr_lastupdatetime = lstr_lastupdatetime & Mid(lvstr_lastupdatetime, 1, 4) & "/"
		lstr_lastupdatetime = lstr_lastupdatetime & Mid(lvstr_lastupdatetime, 5, 2) & "/"
		lstr_lastupdatetime = lstr_lastupdatetime & Mid(lvstr_lastupdatetime, 7, 2) & " "
		lstr_lastupdatetime = lstr_lastupdatetime & Mid(lvstr_lastupdatetime, 9, 2) & ":"
		lstr_lastupdatetime = lstr_lastupdatetime & Mid(lvstr_lastupdatetime, 11, 2) & ":"
		lstr_lastupdatetime = lstr_lastupdatetime & Mid(lvstr_lastupdatetime, 13, 2) & ""
		If (lvbln_changed) Then
			lstr_lastupdatetime = lstr_lastupdatetime & " (*)"
		End If
		
		lvobj_form.Text = lvstr_formtitle & "  - " & lstr_lastupdatetime
		
	End Sub
	
	''' <summary>
	''' lsetError("bad key") stores "(z0form)-&gt;bad key"; the message stays until the next error,
	''' since nothing clears it.
	''' </summary>
	Private Sub lsetError(ByVal vpstr_value As String)
		lvstr_errormessage = "(" & LC_CLASS_NAME & ")->" & vpstr_value
	End Sub
	
	''' <summary>
	''' Reads the current Err object, so it must run inside an error handler before Err is reset;
	''' the stack trace follows on a new line.
	''' </summary>
	Private Sub lsetErrorException()
		lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)
	End Sub
	
	''' <summary>
	''' Returns True only for a TextBox whose Multiline is set; any other control, or an error
	''' jumping to ERR_trap, leaves the default False.
	''' </summary>
	Private Function lcheckMultilineText(ByRef vpobj_control As System.Windows.Forms.Control) As Boolean
		
		On Error GoTo ERR_trap
		
		If TypeOf vpobj_control Is System.Windows.Forms.TextBox Then
			Dim tb As TextBox = vpobj_control
			If tb.Multiline Then
				Return True
			End If
		End If
		
ERR_trap: 
		
	End Function
	
	''' <summary>
	''' Runs the action hook for the name "Form_" plus vpstr_event through z0formUtils.DoAction,
	''' passing this object in both positions. On failure it displays z0formUtils' last error and
	''' returns False; otherwise it returns True.
	''' </summary>
	Private Function ldoAction(ByVal vpstr_event As String) As Boolean
		
		Dim lbln_result As Boolean
		Dim lstr_errormessage As String
		If Not (lvcls_formutils.DoAction(Me, Me, "Form_" & vpstr_event)) Then
			Call ldispError(lvcls_formutils.getLastError)
		Else
			If (lbln_result) Then
				Call ldispWarning(lstr_errormessage)
			End If
			ldoAction = True
		End If
	End Function
	
	
	''' <summary>
	''' Same pattern as ldoAction using EditItems; Activated, init and FormClosing skip the action
	''' when this returns False, while leditItemsKeyDown runs both regardless.
	''' </summary>
	Private Function leditItems(ByVal vpstr_event As String) As Boolean
		If Not (lvcls_formutils.EditItems(Me, Me, "Form_" & vpstr_event)) Then
			Call ldispError(lvcls_formutils.getLastError)
		Else
			leditItems = True
		End If
	End Function
	
	
	''' <summary>
	''' Returns True only when z0formUtils.checkItems succeeds and reports no problem through
	''' lbln_result; a reported problem returns False without a display here, so whether a message
	''' appears depends on what checkItems does with vpbln_dispmessage. A failed call displays
	''' z0formUtils' last error.
	''' </summary>
	Private Function lcheckItems(ByVal vpstr_event As String, Optional ByRef vpbln_dispmessage As Boolean = True) As Boolean
		Dim lbln_result As Boolean
		Dim lstr_errormessage As String
		
		If Not (lvcls_formutils.checkItems(Me, Me, "Form_" & vpstr_event, lbln_result, lstr_errormessage, vpbln_dispmessage)) Then
			Call ldispError(lvcls_formutils.getLastError)
		Else
			If (lbln_result) Then
				GoTo Exit_Function
			End If
			lcheckItems = True
		End If
		
Exit_Function: 
	End Function
	
	''' <summary>
	''' Shared handler for F1 to F12: vpstr_id "F05" runs the hooks for "Form_KeyDownF05", edit
	''' items first and then the action, whether or not the first succeeds.
	''' </summary>
	Private Sub leditItemsKeyDown(ByVal vpstr_id As String)
		
		' Toggling Enabled around DoEvents lets queued messages be processed while the form is
		' disabled, before the key's hooks start.
		lvobj_form.Enabled = False
		System.Windows.Forms.Application.DoEvents()
		lvobj_form.Enabled = True
		
		Call leditItems("KeyDown" & vpstr_id)
		Call ldoAction("KeyDown" & vpstr_id)
	End Sub
	
	
	''' <summary>
	''' Depth-first walk over a control tree: each control of a listed type (Labels only when their
	''' Tag is "event") gets a z0control at array index i and a collection entry keyed by Name, then
	''' its children are walked with the advanced index. Returns the next free index, so a GroupBox
	''' holding two TextBoxes registers them at 0, 1 and 2 and returns 3.
	''' </summary>
	Private Function lregistGroupControls(ByVal i As Short, ByVal obj_controls As System.Windows.Forms.Control.ControlCollection) As Short
		Dim obj_control As Object
		Dim obj_ch_control As System.Windows.Forms.Control
		
		For	Each obj_control In obj_controls
			' Two registered controls with the same Name make Collection.Add raise an error; it is
			' not handled here and propagates out through the thisObject setter.
			If ((TypeOf obj_control Is System.Windows.Forms.TextBox) Or (TypeOf obj_control Is System.Windows.Forms.RadioButton) Or (TypeOf obj_control Is System.Windows.Forms.ComboBox) Or (TypeOf obj_control Is System.Windows.Forms.Button) Or (TypeOf obj_control Is z0baseGrid) Or (TypeOf obj_control Is System.Windows.Forms.TabControl) Or (TypeOf obj_control Is System.Windows.Forms.MaskedTextBox) Or (TypeOf obj_control Is z0baseTimer) Or (TypeOf obj_control Is System.Windows.Forms.GroupBox) Or (TypeOf obj_control Is System.Windows.Forms.CheckBox) Or ((TypeOf obj_control Is System.Windows.Forms.Label) And obj_control.Tag = "event") Or (TypeOf obj_control Is System.Windows.Forms.PictureBox) Or (TypeOf obj_control Is System.Windows.Forms.Panel)) Then
				' ReDim Preserve reallocates the array on every registration, keeping the wrappers
				' already stored.
				ReDim Preserve lvcls_controls(i)
				lvcls_controls(i) = New z0control
				' The wrapper is added to the collection before its properties are set; both the
				' array and the collection refer to the same object, so the later assignments are
				' seen through either.
				lvcol_controls.Add(lvcls_controls(i), obj_control.Name)
				lvcls_controls(i).thisObject = obj_control
				lvcls_controls(i).parentClass = Me
				lvcls_controls(i).parentForm = lvobj_form
				Call lvcls_controls(i).setDatabase(lvobj_db)
				i = i + 1
			End If
			
			' Runs for every control, registered or not, so children of unlisted containers are
			' still reached.
			If (TypeOf obj_control Is System.Windows.Forms.Control) Then
				obj_ch_control = obj_control
				If (obj_ch_control.HasChildren) Then
					i = lregistGroupControls(i, obj_ch_control.Controls)
				End If
			End If
		Next obj_control
		lregistGroupControls = i
		
	End Function
	
	Public Sub registControl(ByVal objItem As Object)
		Dim I As Integer
		If Not (lvcls_controls Is Nothing) Then
			I = UBound(lvcls_controls) + 1
		End If
		
		ReDim Preserve lvcls_controls(I)
		lvcls_controls(I) = New z0control
		lvcol_controls.Add(lvcls_controls(I), If(TypeOf objItem Is CommonDialog, objItem.Tag, objItem.Name))
		lvcls_controls(I).thisObject = objItem
		lvcls_controls(I).parentClass = Me
		lvcls_controls(I).parentForm = lvobj_form
		Call lvcls_controls(I).setDatabase(lvobj_db)
	End Sub
	
	'폼의 모든 enable item에 대하여 event evalute 및 action을 구동시킴
	Private Function lregistAllControls() As Boolean
		lvcol_controls = New Collection
		Call lvcol_controls.Add(Me, "@form")
		Call lregistGroupControls(0, lvobj_form.Controls)
		
		lregistAllControls = True
	End Function
	
	''' <summary>
	''' Empties and drops the collection, then clears each array slot and the array itself; both
	''' parts test for absence first, so it also runs when nothing is registered.
	''' </summary>
	Private Function lunregistAllControls() As Boolean
		Dim i As Integer
		
		If Not (lvcol_controls Is Nothing) Then
			
			i = lvcol_controls.Count
			If (i > 0) Then
				' Removing from the last position down keeps the remaining positions valid while
				' the loop runs.
				For i = lvcol_controls.Count To 1 Step -1
					lvcol_controls.Remove(i)
				Next 
			End If
			lvcol_controls = Nothing
			
		End If
		
		' i is 0 on reaching here, since the loop above ends at 0, so if UBound raises on an
		' unallocated array the skipped assignment leaves i at 0 and the clearing below is
		' skipped.
		On Error Resume Next
		i = UBound(lvcls_controls) + 1
		On Error GoTo 0
		
		If (i > 0) Then
			' The upper bound i - 1 is evaluated once before the loop variable reuses i.
			For i = 0 To i - 1
				lvcls_controls(i) = Nothing
			Next 
			lvcls_controls = Nothing
		End If
		
		lunregistAllControls = True
		
	End Function
	
	
	Public ReadOnly Property thishwnd() As Integer
		Get
			' IntPtr.ToInt32 raises an OverflowException if the handle value does not fit in 32
			' bits.
			thishwnd = lvobj_form.Handle.ToInt32
		End Get
	End Property
	
	'z0form으로부터 event or action에서 사용할 자기자신 control 객체를 추출
	Public Property thisObject() As Object
		Get
			thisObject = lvobj_form
		End Get
		Set(ByVal value As System.Object)
			' Order matters: the title must be read before setChanged redraws it, and the form
			' must be stored before registration, which hands it to each wrapper as parentForm. A
			' value that is not a Form fails this late-bound assignment.
			lvobj_form = value
			
			lvstr_formtitle = lvobj_form.Text
			
			' Marks the form unchanged and stamps the current time unless events are locked,
			' producing the first caption with the time suffix.
			Call setChanged(False)
			
			Call lregistAllControls()
			
		End Set
	End Property
	
	''' <summary>
	''' Shows a message box when called before thisObject is set but still returns Nothing, so an
	''' indexed lookup such as getControls(name) then raises inside the caller's error handler.
	''' </summary>
	Public ReadOnly Property getControls() As Collection
		Get
			If (lvcol_controls Is Nothing) Then
				MsgBox("lvcol_controls Is Nothing")
			End If
			getControls = lvcol_controls
		End Get
	End Property
	
	Public Property freeValue() As String
		Get
			freeValue = lvstr_freevalue
		End Get
		Set(ByVal Value As String)
			lvstr_freevalue = Value
		End Set
	End Property
	
	Public Property eventLocked() As Boolean
		Get
			eventLocked = lvbln_eventlocked
		End Get
		Set(ByVal Value As Boolean)
			lvbln_eventlocked = Value
		End Set
	End Property
	
	Public Property unloadType() As Integer
		Get
			unloadType = lvlng_unloadmode
		End Get
		Set(ByVal Value As Integer)
			lvlng_unloadmode = Value
		End Set
	End Property
	
	''' <summary>
	''' Written by QueryUnload hooks to keep the form open; FormClosing resets it before those hooks
	''' run.
	''' </summary>
	Public Property cancelUnload() As Boolean
		Get
			cancelUnload = lvbln_unloadcancel
		End Get
		Set(ByVal Value As Boolean)
            lvbln_unloadcancel = Value
		End Set
	End Property
	
	
    ''' <summary>
    ''' Runs the "Form_Activate" edit and action hooks on the first activation only; later
    ''' activations do nothing until FormClosed clears the flag. The flag is set before the hooks,
    ''' so an activation raised while they run does not re-enter them.
    ''' </summary>
    Private Sub lvobj_form_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_form.Activated
		
		If Not (lvbln_activated) Then
			
			lvbln_activated = True
			
			If Not (leditItems("Activate")) Then
				Exit Sub
			End If
			
			If Not (ldoAction("Activate")) Then
				Exit Sub
			End If
			
		End If
		
		Exit Sub
		
	End Sub
	
	''' <summary>
	''' Maps F1 to F12 onto hook ids "F01" to "F12"; other keys pass through untouched. A form sees
	''' keys pressed in its child controls only when its KeyPreview property is set.
	''' </summary>
	Private Sub lvobj_form_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lvobj_form.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		Select Case KeyCode
			
			Case System.Windows.Forms.Keys.F1
				Call leditItemsKeyDown("F01")
				
			Case System.Windows.Forms.Keys.F2
				Call leditItemsKeyDown("F02")
				
			Case System.Windows.Forms.Keys.F3
				Call leditItemsKeyDown("F03")
				
			Case System.Windows.Forms.Keys.F4
				Call leditItemsKeyDown("F04")
				
			Case System.Windows.Forms.Keys.F5
				Call leditItemsKeyDown("F05")
				
			Case System.Windows.Forms.Keys.F6
				Call leditItemsKeyDown("F06")
				
			Case System.Windows.Forms.Keys.F7
				Call leditItemsKeyDown("F07")
				
			Case System.Windows.Forms.Keys.F8
				Call leditItemsKeyDown("F08")
				
			Case System.Windows.Forms.Keys.F9
				Call leditItemsKeyDown("F09")
				
			Case System.Windows.Forms.Keys.F10
				Call leditItemsKeyDown("F10")
				
			Case System.Windows.Forms.Keys.F11
				Call leditItemsKeyDown("F11")
				
			Case System.Windows.Forms.Keys.F12
				Call leditItemsKeyDown("F12")
				
		End Select
		
	End Sub
	
	''' <summary>
	''' Turns Enter into a posted Tab press and release so focus moves to the next control, except
	''' in a multiline TextBox or a z0baseGrid, where the Enter is left to the control.
	''' </summary>
	Private Sub lvobj_form_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lvobj_form.KeyPress
		
		' Keys.Return has the value 13, the character code of Enter, so comparing it with the
		' typed character works.
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		Dim lng_postret As Integer
		
		If (KeyAscii = Keys.Return) Then
			If Not (lvobj_form Is Nothing) Then
				If Not (lvobj_form.ActiveControl Is Nothing) Then
					If Me.lcheckMultilineText(lvobj_form.ActiveControl) Then
						
					ElseIf TypeOf lvobj_form.ActiveControl Is z0baseGrid Then 
						lng_postret = 0
					Else
						' Posted messages are queued, so the Tab is processed after this handler
						' returns; the Enter itself is suppressed by setting KeyAscii to 0.
						lng_postret = lvcls_api.APIpostMessage(lvobj_form.Handle.ToInt32, LC_WM_KEYDOWN, Keys.Tab, 0)
						lng_postret = lvcls_api.APIpostMessage(lvobj_form.Handle.ToInt32, LC_WM_KEYUP, Keys.Tab, 0)
						KeyAscii = 0
					End If
				End If
			End If
		End If
		
		' For KeyAscii 0 the character is replaced and Handled is set, discarding the Enter; any
		' other character is written back unchanged.
		eventArgs.KeyChar = Chr(KeyAscii)
		If (KeyAscii = 0) Then
			eventArgs.Handled = True
		End If
		
		
	End Sub
	
	''' <summary>
	''' Clears the unloading flag so setOperating acts again when the same form is loaded after a
	''' close.
	''' </summary>
	Private Sub lvobj_form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_form.Load
		
		lvbln_unloading = False
		
	End Sub
	
	
	''' <summary>
	''' Returns the last message built by lsetError; it is not cleared by a later success, so test
	''' the Boolean result of the failing call first.
	''' </summary>
	Public Function getLastError() As String
		getLastError = lvstr_errormessage
	End Function
	
    ''' <summary>
    ''' Call before thisObject is set for registered controls to receive the database, because each
    ''' wrapper gets lvobj_db once, at registration.
    ''' </summary>
    Public Sub setDatabase(ByRef vpobj_db As Object)
        lvobj_db = vpobj_db
        lvcls_formutils.setDatabase(lvobj_db)
    End Sub
	
    Public Sub setParent(ByRef vpcls_parent As Object)
        If (lvcol_controls Is Nothing) Then
            MsgBox("lvcol_controls Is Nothing")

        End If
        lvcol_controls.Add(vpcls_parent, "@parent")
    End Sub
	
	Public Sub doNormalize()
		lvobj_form.WindowState = System.Windows.Forms.FormWindowState.Normal
	End Sub
	
	Public Sub doMinimized()
		lvobj_form.WindowState = System.Windows.Forms.FormWindowState.Minimized
	End Sub
	
	Public Sub doMaximized()
		lvobj_form.WindowState = System.Windows.Forms.FormWindowState.Maximized
	End Sub
	
	''' <summary>
	''' Sets the changed flag and redraws the caption; the stamp is refreshed from Now only while
	''' eventLocked is False, so a locked change still shows " (*)" beside the previous time.
	''' </summary>
	Public Sub setChanged(ByVal vpbln_value As Boolean)
		lvbln_changed = vpbln_value
		
		If Not (lvbln_eventlocked) Then
			lvstr_lastupdatetime = VB6.Format(Now, "yyyymmddhhnnss")
		End If
		
		lredrawTitle()
		
	End Sub
	
	''' <summary>
	''' Shows the wait cursor for True and the default cursor for False, then restores the form's
	''' previous Enabled state. Does nothing after FormClosed or before a form is attached.
	''' </summary>
	Public Sub setOperating(ByVal vpbln_value As Boolean)
		
		Dim lbln_enabled As Boolean
		
		If (lvbln_unloading) Then
			Exit Sub
		End If
		
		If Not (lvobj_form Is Nothing) Then
			
			lbln_enabled = lvobj_form.Enabled
			lvobj_form.Enabled = False
			lvobj_form.Cursor = IIf(vpbln_value, System.Windows.Forms.Cursors.WaitCursor, System.Windows.Forms.Cursors.Default)
			lvobj_form.Enabled = lbln_enabled
		End If
		
	End Sub
	
	Public Function getId() As String
		getId = lvobj_form.Name
	End Function
	
	Public Function getChanged() As Boolean
		getChanged = lvbln_changed
	End Function
	
	Public Function getLastUpdateTime() As String
		getLastUpdateTime = lvstr_lastupdatetime
	End Function
	
	''' <summary>
	''' Runs the "Form_Init" edit and action hooks; the action is skipped when editing fails, and
	''' either failure returns False with the error already displayed.
	''' </summary>
	Public Function init() As Boolean
		
		If Not (leditItems("Init")) Then Exit Function
		
		If Not (ldoAction("Init")) Then Exit Function
		
		init = True
		
	End Function
	
	''' <summary>
	''' Close raises FormClosing, where QueryUnload hooks may cancel; the True result does not
	''' report whether the form actually closed.
	''' </summary>
	Public Function term() As Boolean
		lvobj_form.Close()
		term = True
	End Function
	
	''' <summary>
	''' Drops all registrations and the database and form references; detaching the WithEvents form
	''' stops this object's handlers, and later calls that use the form, such as setEnabled, raise a
	''' NullReferenceException.
	''' </summary>
	Public Function free() As Boolean
		'Detach registed Object
		Call lunregistAllControls()
		lvobj_db = Nothing
		lvobj_form = Nothing
		free = True
	End Function
	
	''' <summary>
	''' vpstr_event is prefixed with "Form_" before the hook lookup, so "Save" targets the hooks
	''' named "Form_Save".
	''' </summary>
	Public Function editItems(ByVal vpstr_event As String) As Boolean
		If Not (leditItems(vpstr_event)) Then
			Exit Function
		End If
		editItems = True
	End Function
	
	''' <summary>
	''' vpbln_dispmessage is passed ByRef down to z0formUtils.checkItems, so any change made there
	''' reaches the caller's variable.
	''' </summary>
	Public Function checkItems(ByVal vpstr_event As String, Optional ByRef vpbln_dispmessage As Boolean = True) As Boolean
		If Not (lcheckItems(vpstr_event, vpbln_dispmessage)) Then
			Exit Function
		End If
		checkItems = True
	End Function
	
	Public Sub clearValue()
	End Sub
	
	''' <summary>
	''' Looks the control up by name in the collection and returns its string value. An unknown name
	''' or a failing getter jumps to ERR_trap, which stores and displays the exception and returns
	''' the default, Nothing. The get and set methods below follow this shape, differing only in the
	''' z0control member they forward to.
	''' </summary>
	Public Function getPropString(ByVal vpstr_Field As String) As String
		
		' that with Private method's Exception,
		'  msgbox(Err.Description) shall be invoked directly.
		' each methods of z0control should not use this method.
		
		Dim lstr_ret As String
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		' getControls(name) indexes the returned Collection by key; the "@form" and "@parent"
		' entries are not z0control objects and fail this assignment.
		lobj_control = getControls(vpstr_Field)
		lstr_ret = lobj_control.getString()
		
Exit_Function: 
		getPropString = lstr_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getPropCaption(ByVal vpstr_Field As String) As String
		Dim lstr_ret As String
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lstr_ret = lobj_control.getCaption()
		
Exit_Function: 
		getPropCaption = lstr_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Returns False both for a False value and after a displayed error.
	''' </summary>
	Public Function getPropBoolean(ByVal vpstr_Field As String) As Boolean
		Dim lbln_ret As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lbln_ret = lobj_control.getBoolean()
		
Exit_Function: 
		getPropBoolean = lbln_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getPropEnabled(ByVal vpstr_Field As String) As Boolean
		Dim lbln_ret As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lbln_ret = lobj_control.getEnabled()
		
Exit_Function: 
		getPropEnabled = lbln_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getPropVisible(ByVal vpstr_Field As String) As Boolean
		Dim lbln_ret As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lbln_ret = lobj_control.getVisible()
		
Exit_Function: 
		getPropVisible = lbln_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Setters return True only when the forwarded call completes; an error leaves the default
	''' False.
	''' </summary>
	Public Function setPropString(ByVal vpstr_Field As String, ByVal vpstr_value As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setString(vpstr_value)
		setPropString = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setPropBoolean(ByVal vpstr_Field As String, ByVal vpbln_value As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setBoolean(vpbln_value)
		setPropBoolean = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setPropEnabled(ByVal vpstr_Field As String, ByVal vpbln_value As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setEnabled(vpbln_value)
		setPropEnabled = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' The array of collections is passed ByRef, so the wrapper's loadCombo receives the caller's
	''' array itself along with the count and field names.
	''' </summary>
	Public Function loadPropCombo(ByVal vpstr_Field As String, ByVal vplng_count As Integer, ByRef vpcol_objects() As Collection, ByVal vpstr_code As String, ByVal vpstr_name As String, ByVal vpbln_dispcode As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.loadCombo(vplng_count, vpcol_objects, vpstr_code, vpstr_name, vpbln_dispcode)
		loadPropCombo = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Integer getters return 0 after an error, which cannot be told apart from a real zero count
	''' or row.
	''' </summary>
	Public Function getListPropCount(ByVal vpstr_Field As String) As Integer
		Dim llng_ret As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_ret = lobj_control.getListCount()
		
Exit_Function: 
		getListPropCount = llng_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropActiveRow(ByVal vpstr_Field As String) As Integer
		Dim llng_ret As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_ret = lobj_control.getListActiveRow()
		
Exit_Function: 
		getListPropActiveRow = llng_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropEventCol(ByVal vpstr_Field As String) As Integer
		Dim llng_ret As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_ret = lobj_control.getListEventCol()
		
Exit_Function: 
		getListPropEventCol = llng_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropEventRow(ByVal vpstr_Field As String) As Integer
		Dim llng_ret As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_ret = lobj_control.getListEventRow()
		
Exit_Function: 
		getListPropEventRow = llng_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' rplng_rows is passed ByRef through to the wrapper, which may resize or fill the caller's
	''' array; the result is whatever getListMultiSelected returns.
	''' </summary>
	Public Function getListPropMultiSelected(ByVal vpstr_Field As String, ByRef rplng_rows() As Integer) As Integer
		Dim llng_ret As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_ret = lobj_control.getListMultiSelected(rplng_rows)
		
Exit_Function: 
		getListPropMultiSelected = llng_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropString(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As String
		Dim lstr_ret As String
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lstr_ret = lobj_control.getListString(vplng_row, vpstr_colfield)
		
Exit_Function: 
		getListPropString = lstr_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropLong(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As Integer
		Dim llng_ret As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_ret = lobj_control.getListLong(vplng_row, vpstr_colfield)
		
Exit_Function: 
		getListPropLong = llng_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropDouble(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As Double
		Dim ldbl_ret As Double
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		ldbl_ret = lobj_control.getListDouble(vplng_row, vpstr_colfield)
		
Exit_Function: 
		getListPropDouble = ldbl_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropComboCount(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As Integer
		Dim llng_ret As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_ret = lobj_control.getListComboCount(vplng_row, vpstr_colfield)
		
Exit_Function: 
		getListPropComboCount = llng_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Returns Nothing after an error rather than an empty array, so callers must test for Nothing
	''' before calling UBound.
	''' </summary>
	Public Function getListPropComboItems(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As String()
		Dim lvstr_items() As String
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lvstr_items = lobj_control.getListComboItems(vplng_row, vpstr_colfield)
		
Exit_Function: 
		getListPropComboItems = lvstr_items
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropCount(ByVal vpstr_Field As String, ByVal vplng_value As Integer) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListCount(vplng_value)
		setListPropCount = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropString(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String, ByVal vpstr_value As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListString(vplng_row, vpstr_colfield, vpstr_value)
		setListPropString = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropLong(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String, ByVal vplng_value As Integer) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListLong(vplng_row, vpstr_colfield, vplng_value)
		setListPropLong = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropDouble(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String, ByVal vpdbl_value As Double) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListDouble(vplng_row, vpstr_colfield, vpdbl_value)
		setListPropDouble = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropBackColor(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_color As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListRowBackColor(vplng_row, vpstr_color)
		setListPropBackColor = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropItemBackColor(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String, ByVal vpstr_color As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListBackColor(vplng_row, vpstr_colfield, vpstr_color)
		setListPropItemBackColor = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropRefresh(ByVal vpstr_Field As String, ByVal vpbln_value As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListRefresh(vpbln_value)
		setListPropRefresh = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function delListPropLine(ByVal vpstr_Field As String, ByVal vplng_row As Integer) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.deleteListLine(vplng_row)
		delListPropLine = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropActivate(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListActivate(vplng_row, vpstr_colfield)
		setListPropActivate = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropColVisible(ByVal vpstr_Field As String, ByVal vpstr_colfield As String, ByVal vpbln_visible As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListColVisible(vpstr_colfield, vpbln_visible)
		setListPropColVisible = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Position, size and value arguments are forwarded unchanged; the wrapper decides what ranges
	''' are accepted.
	''' </summary>
	Public Function setListPropEnabled(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String, ByVal vplng_rowsize As Integer, ByVal vplng_colsize As Integer, ByVal vpbln_value As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListEnabled(vplng_row, vpstr_colfield, vplng_rowsize, vplng_colsize, vpbln_value)
		setListPropEnabled = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropRowVisible(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpbln_visible As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListRowVisible(vplng_row, vpbln_visible)
		setListPropRowVisible = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropRowEnabled(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpbln_enabled As Boolean) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListRowEnabled(vplng_row, vpbln_enabled)
		setListPropRowEnabled = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropRowHeader(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_value As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListRowHeader(vplng_row, vpstr_value)
		setListPropRowHeader = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Copies the ParamArray into a String array before forwarding; with Option Strict Off each
	''' element is converted to String, and a value that cannot convert jumps to ERR_trap. Three
	''' arguments give UBound 2, a count of 3 and an array indexed 0 to 2; no arguments give UBound
	''' -1, a count of 0 and an empty array.
	''' </summary>
	Public Function setListPropSort(ByVal vpstr_Field As String, ByVal ParamArray vpstr_params() As Object) As Boolean
		Dim lobj_control As z0control
		Dim lstr_sort() As String
		Dim i As Integer
		Dim lng_maxparams As Integer = -1
		On Error GoTo ERR_trap
		
        ' If UBound raises, the next line still runs and lifts the starting -1 to a count of 0.
        On Error Resume Next
		lng_maxparams = UBound(vpstr_params)
		lng_maxparams = lng_maxparams + 1
		On Error GoTo ERR_trap
		
		
		
		ReDim lstr_sort(lng_maxparams - 1)
		
		For i = 0 To lng_maxparams - 1
			lstr_sort(i) = vpstr_params(i)
		Next 
		
		
		
		lobj_control = getControls(vpstr_Field)
		' The extra parentheses pass the array as a value expression, so a ByRef parameter in
		' setListSort cannot replace this local.
		lobj_control.setListSort((lstr_sort))
		setListPropSort = True
		
		
To_result: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropComboClear(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		
		lobj_control = getControls(vpstr_Field)
		Call lobj_control.setListComboClear(vplng_row, vpstr_colfield)
		setListPropComboClear = True
		
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropComboAdd(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String, ByVal vpobj_value As Object) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		Call lobj_control.setListComboAdd(vplng_row, vpstr_colfield, vpobj_value)
		setListPropComboAdd = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function setListPropComboDel(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String, ByVal vpint_index As Integer) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListComboDel(vplng_row, vpstr_colfield, vpint_index)
		setListPropComboDel = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Sub setEnabled(ByVal vpbln_value As Boolean)
		' Sets Enabled directly; unlike setOperating it is not skipped while the form is
		' unloading.
		lvobj_form.Enabled = vpbln_value
	End Sub
	
	''' <summary>
	''' Prints the form's current client area as one page; a capture or printer failure is stored
	''' and displayed, and the result stays False.
	''' </summary>
	Public Function PrintForm() As Boolean
		
		On Error GoTo ERR_trap
		
		'화면 PRINT
		lprintForm(lvobj_form)
		
		PrintForm = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Prints the whole form through lprintForm, as PrintForm does.
	''' </summary>
	Public Function doPrint(ByVal vpstr_picturebox As String, ByVal vplng_mode As Integer) As Boolean
		
		On Error GoTo ERR_trap
		
		'화면 PRINT
		lprintForm(lvobj_form)
		
		doPrint = True
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Runs the QueryUnload hooks only for a user close or Application.Exit; other reasons, such as
	''' Windows shutdown, close without them. The unload type is recorded and the cancel flag reset
	''' before the hooks, and if either hook fails the close goes ahead with the incoming Cancel
	''' value.
	''' </summary>
	Private Sub lvobj_form_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles lvobj_form.FormClosing
        ' Starting from the incoming value keeps a cancel already set by an earlier handler.
        Dim f_bCancel As Boolean = eventArgs.Cancel
        Dim Reason As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		
		If (Reason = System.Windows.Forms.CloseReason.UserClosing) Or (Reason = System.Windows.Forms.CloseReason.ApplicationExitCall) Then
			' Stores the enum's numeric value through the property; Option Strict Off allows the
			' implicit conversion to Integer.
			unloadType = Reason
			lvbln_unloadcancel = False
			
			If Not (leditItems("QueryUnload")) Then
				GoTo Exit_Sub
			End If
			
			If Not (ldoAction("QueryUnload")) Then
				GoTo Exit_Sub
			End If
			
			If (lvbln_unloadcancel) Then
				f_bCancel = True
			End If
		End If
		
Exit_Sub: 
		eventArgs.Cancel = f_bCancel
	End Sub
	
	Public Function setListPropInsertRow(ByVal vpstr_Field As String, ByVal vplng_row As Integer) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lobj_control.setListInsertRow(vplng_row)
		setListPropInsertRow = True
		
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
		
	End Function
	
    ''' <summary>
    ''' Marks the form as unloading so setOperating stops touching it, and clears the activation
    ''' flag so the Activate hooks run again after a reload.
    ''' </summary>
    Private Sub lvobj_form_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles lvobj_form.FormClosed
        lvbln_unloading = True
        lvbln_activated = False
    End Sub
	
	''' <summary>
	''' Forwards the filter to the wrapper's file dialog and returns the chosen name, or Nothing
	''' after an error.
	''' </summary>
	Public Function getDlgPropFileName(ByVal vpstr_Field As String, ByVal vpstr_Filter As String) As String
        Dim lstr_ret As String
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lstr_ret = lobj_control.getDlgPropFileName(vpstr_Filter)
		
Exit_Function: 
		getDlgPropFileName = lstr_ret
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' The row count and the row array are ByRef, so the wrapper writes them straight into the
	''' caller's variables.
	''' </summary>
	Public Function getListPropSelectrdRow(ByVal vpstr_Field As String, ByRef vpint_Select_RowsCount As Integer, ByRef vplng_Select_Rows() As Integer) As Boolean
		Dim lbln_ret As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		lbln_ret = lobj_control.getListSelectrdRows(vpint_Select_RowsCount, vplng_Select_Rows)
		
		getListPropSelectrdRow = lbln_ret
		
Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListPropSelectrdRowCount(ByVal vpstr_Field As String) As Integer
		
		Dim llng_rowcount As Integer
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		llng_rowcount = lobj_control.getListSelectrdRowsCount
		
Exit_Function: 
		getListPropSelectrdRowCount = llng_rowcount
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	''' <summary>
	''' Returns False after an error, the same value a hidden column gives.
	''' </summary>
	Public Function getListCellVisibled(ByVal vpstr_Field As String, ByVal vpstr_colfield As String) As Boolean
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
        getListCellVisibled = lobj_control.getListCellVisibled(vpstr_colfield)
		
		Exit Function
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
	Public Function getListColName(ByVal vpstr_Field As String, ByVal vpstr_colNo As String) As String
		Dim lstr_ret As String
		Dim lobj_control As z0control
		
		On Error GoTo ERR_trap
		
		lobj_control = getControls(vpstr_Field)
		
        getListColName = lobj_control.getListColname(vpstr_Field, vpstr_colNo)

Exit_Function: 
		Exit Function
		
ERR_trap: 
		
		Call lsetErrorException()
		Call ldispError(getLastError)
		
	End Function
	
    ''' <summary>
    ''' After an error the result is the default Color value, which equals Color.Empty.
    ''' </summary>
    Public Function getListColBackColor(ByVal vpstr_Field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As System.Drawing.Color
        Dim lobj_control As z0control

        On Error GoTo ERR_trap

        lobj_control = getControls(vpstr_Field)
        getListColBackColor = lobj_control.getListColBackColor(vpstr_Field, vplng_row, vpstr_colfield)

        Exit Function

ERR_trap:

        Call lsetErrorException()
        Call ldispError(getLastError)

    End Function

    ''' <summary>
    ''' Registers the object one past the current upper bound, keyed by Tag for a CommonDialog and
    ''' by Name otherwise; it raises when thisObject has not yet created the collection or the key
    ''' is already present.
    ''' </summary>
    Public Sub addControl(ByVal oValue As Object)
        Dim I As Integer
        ' With no control registered yet, the new entry is the first.
        I = If(lvcls_controls Is Nothing, -1, UBound(lvcls_controls))
        I = I + 1
        ReDim Preserve lvcls_controls(I)
        lvcls_controls(I) = New z0control
        lvcol_controls.Add(lvcls_controls(I), If(TypeOf oValue Is CommonDialog, oValue.Tag, oValue.Name))
        lvcls_controls(I).thisObject = oValue
        lvcls_controls(I).parentClass = Me
        lvcls_controls(I).parentForm = lvobj_form
        lvcls_controls(I).setDatabase(lvobj_db)
        I = I + 1
    End Sub

End Class
