' Wraps one WinForms control, an OpenFileDialog or a z0baseTimer behind a single API, so form code
' can read, write, clear, enable, show and focus it, and can drive grid rows, without knowing its
' concrete type. Assigning thisObject stores the control and its name and original back color, and
' sets a type tag. Most public members switch on that tag and do nothing when it does not match.
' Events from the typed WithEvents fields are passed on as "<name>_<event>" keys to
' z0formUtils.editItems and doAction, together with parentClass. parentClass must therefore be set
' before any event fires, and parentForm before a button is clicked. Text boxes can add and remove
' grouping commas for a "number" input type and can filter keys, and grid rows and columns use
' 1-based numbers in this API.
#Region "Imports"

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

#End Region

Public Class z0control

#Region "Enum"

    ''' <summary>
    ''' Records which kind of control is wrapped. Every Select Case in the class branches on it, so
    ''' each member reaches only the typed field that matches. The numeric values are only compared
    ''' with each other and are never stored anywhere else.
    ''' </summary>
    Private Enum LE_CTRLTYPE

        eImDate = 1
        eImNumber = 2
        eLabel = 3
        eTextBox = 4
        eMaskEdBox = 5
        eComboBox = 6
        eRadio = 7
        eSpread = 8
        eTab = 9
        eButton = 10
        eFrame = 11
        eTimer = 12
        eCheckbox = 13
        ePicturebox = 14
        eupdown = 15
        eCommonDialog = 16
        ePanel = 17
    End Enum

#End Region

#Region "Declare-var"

    ''' <summary>
    ''' The focus color is used as an ARGB value: lgotFocus compares it with BackColor.ToArgb() and
    ''' applies it with Color.FromArgb. The two list colors reach the grid through lgetListBackColor
    ''' and ColorTranslator.FromOle.
    ''' </summary>
    Private Const MC_BCOLOR_FOCUS = &HFFFFDFFF
    Private Const MC_BCOLOR_ERROR = &HFFC0E0FF
    Private Const MC_BCOLOR_LISTDEFAULT = &HFFFFFFFF
    Private Const MC_BCOLOR_LISTSELECT = &HFFFFDFFF

    'Control
    Private WithEvents lvobj_label As System.Windows.Forms.Label
    ''' <summary>
    ''' There is one typed WithEvents field per kind of control, and the thisObject setter fills
    ''' only the fields whose type the control matches. Handlers are bound through these fields, so
    ''' only events from the wrapped control reach this class.
    ''' </summary>
    Private WithEvents lvobj_textbox As System.Windows.Forms.TextBox
    Private WithEvents lvobj_maskbox As System.Windows.Forms.MaskedTextBox
    Private WithEvents lvobj_radio As System.Windows.Forms.RadioButton
    Private WithEvents lvobj_select As System.Windows.Forms.ComboBox
    Private WithEvents lvobj_button As System.Windows.Forms.Button
    Private WithEvents lvobj_spread As z0baseGrid
    Private WithEvents lvobj_tab As System.Windows.Forms.TabControl
    Private WithEvents lvobj_frame As System.Windows.Forms.GroupBox
    Private WithEvents lvobj_timer As z0baseTimer
    Private WithEvents lvobj_checkbox As System.Windows.Forms.CheckBox
    Private WithEvents lvobj_picturebox As System.Windows.Forms.PictureBox
    Private WithEvents lvobj_panel As System.Windows.Forms.Panel
    Private lvobj_CommonDialogOpen As OpenFileDialog

    'Class
    Private lvcls_str As z0string
    ''' <summary>
    ''' These helper objects are created in the constructor and live as long as this wrapper. The
    ''' combo helper must be bound to the combo box by the thisObject setter before its list methods
    ''' mean anything.
    ''' </summary>
    Private lvcls_fld As z0fieldUtils
    Private lvcls_cmbutils As z0comboUtils
    Private lvcls_formutils As z0formUtils
    Private lvcls_prop As z0property

    ''' <summary>
    ''' Holds the raw assigned object. The typed fields below hold the same reference, cast for
    ''' event binding.
    ''' </summary>
    Private lvobj_control As Object
    Private lvobj_parentclass As Object
    Private lvobj_parentform As Object

    ''' <summary>
    ''' This is the prefix of every event key handed to z0formUtils. For example, a text box named
    ''' txtQty whose text changed while it had focus sends "txtQty_LostFocus" to both editItems and
    ''' doAction.
    ''' </summary>
    Private lvstr_ctrl_name As String
    ''' <summary>
    ''' Stays at its default (0, no member) until the setter runs, so every Select Case falls
    ''' through and public calls have no effect before a control is assigned.
    ''' </summary>
    Private lvint_ctrl_type As LE_CTRLTYPE

    ''' <summary>
    ''' Set only by setConfigInput, for text boxes. Only "number" (in any letter case) changes the
    ''' text. For that type, params(0) is the count of integer digits and params(1) is the count of
    ''' fraction digits.
    ''' </summary>
    Private lvstr_input_type As String
    Private lvlng_input_paramcnt As Integer
    Private lvstr_input_params() As String
    ''' <summary>
    ''' Set only by setConfigFilter. An empty value lets every key through.
    ''' </summary>
    Private lvstr_filter_type As String

    ''' <summary>
    ''' lvlng_initBackColor is read once, when the control is assigned. lvlng_keepBackColor is the
    ''' color that llostFocus writes back when focus leaves.
    ''' </summary>
    Private lvlng_initBackColor As Integer
    Private lvlng_keepBackColor As Integer

    'Message
    Private MblnErr As Boolean

    'Text
    Private lvbln_focus As Boolean
    ''' <summary>
    ''' Text captured on Enter and compared on Leave, which decides whether the change notification
    ''' and the LostFocus keys are sent. The combo box also uses it to detect a real selection
    ''' change. It is shared, which is safe because one wrapper holds only one control.
    ''' </summary>
    Private lvstr_prevalue As String

    'List
    Private lvstr_listprevalue As String
    ''' <summary>
    ''' lvstr_listprevalue is the cell value captured on CellEnter. lvbln_listforcemodify is set by
    ''' changedList and makes the next CellValidated run even when the value is unchanged. CellEnter
    ''' clears the flag again.
    ''' </summary>
    Private lvbln_listforcemodify As Boolean
    ''' <summary>
    ''' These are the 1-based row and column of the most recent grid cell event. lgetListTargetRow
    ''' uses the row when a caller passes 0 or -1, so handlers can act on "the row that fired".
    ''' </summary>
    Private lvlng_listeventrow As Integer
    Private lvlng_listeventcol As Integer

    'DB
    Private lvobj_db As Object

#End Region

#Region "Constructor / Destructor"

    ''' <summary>
    ''' Only the helper objects are created here. The control itself arrives later through
    ''' thisObject, and the parents through parentClass and parentForm.
    ''' </summary>
    Public Sub New()
        lvcls_str = New z0string
        lvcls_fld = New z0fieldUtils
        lvcls_cmbutils = New z0comboUtils
        lvcls_formutils = New z0formUtils
        lvcls_prop = New z0property
    End Sub

#End Region

#Region "Private-Util"
    ''' <summary>
    ''' Every error from the edit/action pipeline ends here. Title and code are passed blank and
    ''' zero.
    ''' </summary>
    Private Sub ldispError(ByVal vpstr_value As String)
        Dim libMessage As New KSP.z0dispMessage()
        Call libMessage.dispError(vpstr_value, "", 0)
    End Sub

    ''' <summary>
    ''' Tells the parent that the user changed a value. It does nothing when no parent class has
    ''' been set.
    ''' </summary>
    Private Sub lsendChanged()
        If Not lvobj_parentclass Is Nothing Then
            Call lvobj_parentclass.setChanged(True)
        End If
    End Sub

    ''' <summary>
    ''' Called with True before a button's work and with False after it, so the parent can tell that
    ''' an operation is running.
    ''' </summary>
    Private Sub lsendOperating(ByVal vpbln_value As Boolean)
        If Not lvobj_parentclass Is Nothing Then
            Call lvobj_parentclass.setOperating(vpbln_value)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as ldoAction, but also shows a validation message when checkItems
    ''' reports blnError. It returns True in that case too; False means only that checkItems itself
    ''' failed.
    ''' </summary>
    Private Function lcheckItems(ByVal vpstr_event As String) As Boolean
        Dim blnError As Boolean
        Dim strMessage As String

        ' While the parent's eventLocked is true, no rule runs and success is reported. This lets
        ' the parent fill controls in code without firing their handlers. The parent class must
        ' already be set, because this is read without a Nothing check.
        If CBool(lvobj_parentclass.eventLocked) Then lcheckItems = True : Exit Function

        If Not lvcls_formutils.checkItems(lvobj_parentclass, Me, lvstr_ctrl_name & "_" & vpstr_event, blnError, strMessage, True) Then
            Call ldispError(lvcls_formutils.getLastError())
            Exit Function
        End If

        If blnError Then
            Call ldispError(strMessage)
        End If

        lcheckItems = True
    End Function

    ''' <summary>
    ''' Runs the action configured for "&lt;name&gt;_&lt;event&gt;". If the parent is locked, it
    ''' skips the work and returns True. If z0formUtils reports a failure, it shows that helper's
    ''' last error and returns False. Callers ignore the result, so a failed action does not stop
    ''' the following call.
    ''' </summary>
    Private Function ldoAction(ByVal vpstr_event As String) As Boolean
        Dim blnError As Boolean
        Dim strMessage As String

        If CBool(lvobj_parentclass.eventLocked) Then ldoAction = True : Exit Function

        If Not lvcls_formutils.doAction(lvobj_parentclass, Me, lvstr_ctrl_name & "_" & vpstr_event) Then
            Call ldispError(lvcls_formutils.getLastError())
            Exit Function
        End If

        If blnError Then
            Call ldispError(strMessage)
        End If

        ldoAction = True
    End Function

    ''' <summary>
    ''' Runs the edit rules configured for "&lt;name&gt;_&lt;event&gt;". Each handler calls it
    ''' before ldoAction, so edits are applied before the action for the same key. Lock handling and
    ''' failure behave as in ldoAction.
    ''' </summary>
    Private Function leditItems(ByVal vpstr_event As String) As Boolean

        If CBool(lvobj_parentclass.eventLocked) Then leditItems = True : Exit Function

        If Not lvcls_formutils.editItems(lvobj_parentclass, Me, lvstr_ctrl_name & "_" & vpstr_event) Then
            Call ldispError(lvcls_formutils.getLastError())
            Exit Function
        End If

        leditItems = True
    End Function

    ''' <summary>
    ''' Builds a VB6 numeric format from the digit counts and applies it. For example, params
    ''' ("5","2") give 5 Mod 3 = 2, so the format starts "##". One loop pass adds ",###", making
    ''' "##,###". The last "#" becomes "0" and ".00" is added, giving "##,##0.00", so "12345.6"
    ''' becomes "12,345.60". Empty text, and any input type other than number, come back unchanged.
    ''' </summary>
    Private Function lgetInputFormatValue(ByVal vpstr_value As String) As String
        Dim lngLoop As Integer
        Dim lngIntLen As Integer
        Dim lngFrcLen As Integer
        Dim strDispFormat As String

        Select Case vpstr_value
            Case ""
            Case Else
                Select Case LCase(lvstr_input_type)
                    Case "number"
                        ' Missing parameters leave the length at 0, and Val turns non-numeric text
                        ' into 0, so an unconfigured fraction length adds no decimal part.
                        If lvlng_input_paramcnt > 0 Then lngIntLen = Val(lvstr_input_params(0))
                        If lvlng_input_paramcnt > 1 Then lngFrcLen = Val(lvstr_input_params(1))
                        If (lngIntLen Mod 3) > 0 Then strDispFormat = StrDup(lngIntLen Mod 3, "#")
                        ' Adds one "###" group for each full three digits. For example, a length
                        ' of 6 gives no leading group and two passes, so "###,###" becomes
                        ' "###,##0".
                        For lngLoop = 0 To Fix(lngIntLen / 3) - 1
                            If strDispFormat <> "" Then strDispFormat = strDispFormat & ","
                            strDispFormat = strDispFormat & "###"
                        Next

                        ' Turns the last "#" into "0" so that a zero value still shows one
                        ' digit. Example: an integer length of 7 gives "#,###,###", which
                        ' becomes "#,###,##0". No integer length gives "0".
                        strDispFormat = Left(strDispFormat, Math.Max(Len(strDispFormat) - 1, 0)) & "0"
                        ' The fraction is padded with "0", so decimals are always shown: a
                        ' fraction length of 2 turns 5 into "5.00".
                        If lngFrcLen > 0 Then strDispFormat = strDispFormat & "." & StrDup(lngFrcLen, "0")

                        ' The value is formatted as a string, so only text that VB6.Format can
                        ' read as a number gets the grouping.
                        vpstr_value = VB6.Format(vpstr_value, strDispFormat)
                End Select

        End Select

        lgetInputFormatValue = vpstr_value

    End Function

    ''' <summary>
    ''' Undoes lgetInputFormatValue for the number type by removing every comma, so "12,345.60"
    ''' becomes "12345.60". The decimal part is kept as it is, and other types and empty text pass
    ''' through unchanged.
    ''' </summary>
    Private Function lgetInputUnformatValue(ByVal vpstr_value As String)
        Select Case vpstr_value
            Case ""
            Case Else
                Select Case LCase(lvstr_input_type)
                    Case "number"
                        vpstr_value = lvcls_str.replace_Renamed(vpstr_value, ",", "")
                End Select
        End Select

        lgetInputUnformatValue = vpstr_value

    End Function

    ''' <summary>
    ''' Shows the plain value while the user edits. Text is written only when it actually changes,
    ''' because each write raises TextChanged and so runs the "Change" edit and action keys.
    ''' </summary>
    Private Sub lgotFocusText(ByRef vpobj_value As Object)
        Dim strValue As String
        Dim strNewValue As String

        If Not lvstr_input_type = "" Then
            strValue = vpobj_value.Text
            strNewValue = CStr(lgetInputUnformatValue(strValue))

            If Not (strNewValue = strValue) Then vpobj_value.Text = strNewValue
        End If

    End Sub

    ''' <summary>
    ''' Puts the display format back when focus leaves. Like lgotFocusText, it writes only on a real
    ''' difference, which avoids an extra "Change" round.
    ''' </summary>
    Private Sub llostFocusText(ByRef vpobj_value As Object)
        Dim strValue As String
        Dim strNewValue As String

        If Not lvstr_input_type = "" Then
            strValue = vpobj_value.Text
            strNewValue = lgetInputFormatValue(strValue)

            If Not (strNewValue = strValue) Then vpobj_value.Text = strNewValue
        End If
    End Sub

    ''' <summary>
    ''' Rejects a key by setting KeyAscii to 0, which the KeyPress handlers then mark as handled.
    ''' Only the "numeric" filter (any letter case) is checked, through z0string.isKeyNumeric. An
    ''' empty or unknown filter type passes every key.
    ''' </summary>
    Private Sub lprocFilterText(ByRef vpobj_value As Object, ByRef KeyAscii As Short)
        Dim blnPassed As Boolean

        If Not (lvstr_filter_type = "") Then
            Select Case LCase(lvstr_filter_type)
                Case "numeric"
                    ' The jump skips the line that sets blnPassed, so a rejected key reaches the
                    ' label with blnPassed still False.
                    If Not lvcls_str.isKeyNumeric(KeyAscii) Then GoTo FILTER_END
            End Select
        End If

        blnPassed = True

FILTER_END:
        If Not blnPassed Then KeyAscii = 0

    End Sub

    ''' <summary>
    ''' Saves the color to restore on leave and highlights controls that can be edited. If the
    ''' current color is neither the initial color nor the focus color, the initial color is saved
    ''' instead. For example, a color set with setBackColor is therefore replaced by the original
    ''' color after one enter and leave.
    ''' </summary>
    Private Sub lgotFocus(ByRef vpobj_value As Object)
        Dim lngTextLen As Integer
        Dim blnFlag As Boolean
        Dim objTextBox As TextBox
        Dim objMaskBox As MaskedTextBox

        lvlng_keepBackColor = vpobj_value.BackColor.ToArgb()
        If lvlng_keepBackColor <> lvlng_initBackColor And lvlng_keepBackColor <> MC_BCOLOR_FOCUS Then
            lvlng_keepBackColor = lvlng_initBackColor
        End If

        If TypeOf vpobj_value Is TextBox Then
            objTextBox = vpobj_value
            With objTextBox
                ' A read-only or disabled text box is not highlighted, but its text is still
                ' selected through z0fieldUtils.selectedValue.
                If .Enabled = True And .ReadOnly = False Then blnFlag = True
                Call lvcls_fld.selectedValue(objTextBox)
            End With
        End If

        If TypeOf vpobj_value Is MaskedTextBox Then
            objMaskBox = vpobj_value
            With objMaskBox
                If .Enabled = True Then blnFlag = True

                If .Enabled Then
                    ' After this, Text returns only the characters the user typed, without prompts
                    ' or literals. The selection length is taken from that shorter text, and the
                    ' Enter handler's snapshot uses the same form.
                    .TextMaskFormat = MaskFormat.ExcludePromptAndLiterals
                    lngTextLen = Len(.Text)
                    If lngTextLen > 0 Then
                        .SelectionStart = 0
                        .SelectionLength = lngTextLen
                    End If
                End If
            End With
        End If

        ' Radio buttons and combo boxes get the highlight whenever they are enabled. Other control
        ' kinds never reach this routine.
        If TypeOf vpobj_value Is RadioButton Or TypeOf vpobj_value Is ComboBox Then
            If vpobj_value.Enabled = True Then blnFlag = True
        End If

        If blnFlag = True Then vpobj_value.BackColor = Drawing.Color.FromArgb(MC_BCOLOR_FOCUS)
        lvbln_focus = True
    End Sub

    ''' <summary>
    ''' The saved color is restored whether or not a highlight was applied. This relies on lgotFocus
    ''' having run on Enter first.
    ''' </summary>
    Private Sub llostFocus(ByRef vpobj_value As Object)
        vpobj_value.BackColor = Drawing.Color.FromArgb(lvlng_keepBackColor)
        lvbln_focus = False
    End Sub

    ''' <summary>
    ''' Turns a caller's row argument into a 1-based grid row. Values of 1 or more are used as they
    ''' are, values below -1 become 0, and 0 or -1 mean the last event row. For example, after a
    ''' click on grid RowIndex 2, lvlng_listeventrow is 3, so getListString(0, "qty") reads row 3.
    ''' </summary>
    Private Function lgetListTargetRow(ByVal vplng_row As Integer) As Integer
        If vplng_row >= 1 Then
            lgetListTargetRow = vplng_row
        ElseIf vplng_row < -1 Then
            lgetListTargetRow = 0
        Else
            lgetListTargetRow = lvlng_listeventrow
        End If
    End Function

    ''' <summary>
    ''' The same as lgetListTargetRow, except that -1 is passed through unchanged instead of meaning
    ''' the event row. It is used only by the row visible and row enabled setters.
    ''' </summary>
    Private Function lgetListTargetRowExt(ByVal vplng_row As Integer) As Integer
        If vplng_row = -1 Then
            lgetListTargetRowExt = vplng_row
        Else
            lgetListTargetRowExt = lgetListTargetRow(vplng_row)
        End If
    End Function

#End Region

#Region "Public-Util"
    '一応プロパティを実装
    Public Property thisObject() As Object
        Get
            ' Returns the typed field for the current tag, so callers get back the control they
            ' assigned. It returns Nothing before any assignment.
            Select Case lvint_ctrl_type
                Case LE_CTRLTYPE.eLabel : thisObject = lvobj_label
                Case LE_CTRLTYPE.eTextBox : thisObject = lvobj_textbox
                Case LE_CTRLTYPE.eMaskEdBox : thisObject = lvobj_maskbox
                Case LE_CTRLTYPE.eRadio : thisObject = lvobj_radio
                Case LE_CTRLTYPE.eComboBox : thisObject = lvobj_select
                Case LE_CTRLTYPE.eButton : thisObject = lvobj_button
                Case LE_CTRLTYPE.eSpread : thisObject = lvobj_spread
                Case LE_CTRLTYPE.eTab : thisObject = lvobj_tab
                Case LE_CTRLTYPE.eFrame : thisObject = lvobj_frame
                Case LE_CTRLTYPE.eTimer : thisObject = lvobj_timer
                Case LE_CTRLTYPE.eCheckbox : thisObject = lvobj_checkbox
                Case LE_CTRLTYPE.ePicturebox : thisObject = lvobj_picturebox
                Case LE_CTRLTYPE.ePanel : thisObject = lvobj_panel
                Case LE_CTRLTYPE.eCommonDialog : thisObject = lvobj_CommonDialogOpen
            End Select
        End Get
        Set(ByVal Value As Object)

            ' The name is read late-bound: CommonDialog objects contribute their Tag, and every
            ' other object must expose Name.
            lvobj_control = Value
            lvstr_ctrl_name = If(TypeOf Value Is CommonDialog, Value.Tag, Value.Name)

            ' The back color is read late-bound. Objects without BackColor, such as timers and
            ' dialogs, raise an error that is skipped here, so lvlng_initBackColor stays 0 for
            ' them.
            On Error Resume Next
            lvlng_initBackColor = Value.BackColor.ToArgb()
            On Error GoTo 0
            ' The checks are separate If blocks, not ElseIf. A control that matches more than one
            ' type fills each matching field, and the last match sets the tag.
            If TypeOf Value Is Label Then
                lvobj_label = Value
                lvint_ctrl_type = LE_CTRLTYPE.eLabel
            End If
            If TypeOf Value Is TextBox Then
                lvobj_textbox = Value
                lvint_ctrl_type = LE_CTRLTYPE.eTextBox
            End If
            If TypeOf Value Is MaskedTextBox Then
                lvobj_maskbox = Value
                lvint_ctrl_type = LE_CTRLTYPE.eMaskEdBox
            End If
            If TypeOf Value Is RadioButton Then
                lvobj_radio = Value
                lvint_ctrl_type = LE_CTRLTYPE.eRadio
            End If
            If TypeOf Value Is ComboBox Then
                lvobj_select = Value
                lvint_ctrl_type = LE_CTRLTYPE.eComboBox
                ' Binds the combo helper to this box. getListCode, getListName, selectedList,
                ' addItems and clearAll all work on the box registered here.
                Call lvcls_cmbutils.registObject(Value)
            End If
            If TypeOf Value Is Button Then
                lvobj_button = Value
                lvint_ctrl_type = LE_CTRLTYPE.eButton
            End If
            ' The match is on DataGridView, but the field is typed z0baseGrid. Every list method
            ' calls z0baseGrid members on it, such as getField, getString and setString.
            If TypeOf Value Is DataGridView Then
                lvobj_spread = Value
                lvint_ctrl_type = LE_CTRLTYPE.eSpread
            End If
            If TypeOf Value Is TabControl Then
                lvobj_tab = Value
                lvint_ctrl_type = LE_CTRLTYPE.eTab
            End If
            If TypeOf Value Is GroupBox Then
                lvobj_frame = Value
                lvint_ctrl_type = LE_CTRLTYPE.eFrame
            End If
            If TypeOf Value Is Timer Then
                lvobj_timer = Value
                lvint_ctrl_type = LE_CTRLTYPE.eTimer
            End If
            If TypeOf Value Is CheckBox Then
                lvobj_checkbox = Value
                lvint_ctrl_type = LE_CTRLTYPE.eCheckbox
            End If

            If TypeOf Value Is PictureBox Then
                lvobj_picturebox = Value
                lvint_ctrl_type = LE_CTRLTYPE.ePicturebox
            End If
            If TypeOf Value Is Panel Then
                lvobj_panel = Value
                lvint_ctrl_type = LE_CTRLTYPE.ePanel
            End If
            If TypeOf Value Is OpenFileDialog Then
                lvobj_CommonDialogOpen = Value
                lvint_ctrl_type = LE_CTRLTYPE.eCommonDialog
            End If
        End Set
    End Property

    ''' <summary>
    ''' This object is the target of setChanged, setOperating and eventLocked, and it is passed to
    ''' z0formUtils as the owner of the rules. It has to be set before the wrapped control raises
    ''' any event.
    ''' </summary>
    Public Property parentClass() As Object
        Get
            parentClass = lvobj_parentclass
        End Get
        Set(ByVal Value As Object)
            lvobj_parentclass = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the button click handler uses this; it disables and re-enables the form around
    ''' DoEvents.
    ''' </summary>
    Public Property parentForm() As Object
        Get
            parentForm = lvobj_parentform
        End Get
        Set(ByVal Value As Object)
            lvobj_parentform = Value
        End Set
    End Property

    ''' <summary>
    ''' Drops this wrapper's references to the wrapped control, the parents and the database object.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        lvobj_label = Nothing
        lvobj_textbox = Nothing
        lvobj_maskbox = Nothing
        lvobj_radio = Nothing
        lvobj_select = Nothing
        lvobj_button = Nothing
        lvobj_spread = Nothing
        lvobj_tab = Nothing
        lvobj_frame = Nothing
        lvobj_timer = Nothing
        lvobj_checkbox = Nothing

        lvobj_control = Nothing
        lvobj_parentclass = Nothing
        lvobj_parentform = Nothing

        lvobj_db = Nothing

        lvobj_CommonDialogOpen = Nothing

    End Sub

#End Region

#Region "VBControl_Event"

    ''' <summary>
    ''' Clicks on a disabled button are ignored. setOperating(True) and setOperating(False) surround
    ''' the edit step and the action step, which run in that order for the same "Click" key.
    ''' </summary>
    Private Sub lvobj_button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_button.Click
        If Not lvobj_button.Enabled Then Exit Sub
        Call lsendOperating(True)
        Call leditItems("Click")
        Call ldoAction("Click")
        ' While the form is disabled, DoEvents dispatches clicks and keys that were queued
        ' during the work, and a disabled form drops them. Input made while busy therefore
        ' does not start a second action.
        lvobj_parentform.Enabled = False
        Call Application.DoEvents()
        lvobj_parentform.Enabled = True
        Call lsendOperating(False)
    End Sub

    ''' <summary>
    ''' CheckStateChanged also fires when code changes the state, for example through setString or
    ''' clearValue. Those changes are reported as modifications too, and they run the "Click" keys.
    ''' </summary>
    Private Sub lvobj_checkbox_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_checkbox.CheckStateChanged
        Call lsendChanged()
        Call leditItems("Click")
        Call ldoAction("Click")
    End Sub

    ''' <summary>
    ''' Runs on every change of text, whether typed or set in code, so the "Change" rules see each
    ''' intermediate value.
    ''' </summary>
    Private Sub lvobj_maskbox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_maskbox.TextChanged
        Call leditItems("Change")
        Call ldoAction("Change")
    End Sub

    Private Sub lvobj_maskbox_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_maskbox.Enter
        Call lgotFocus(lvobj_maskbox)
        ' Taken after lgotFocus switches the box to entered characters only, as Leave reads it.
        lvstr_prevalue = lvobj_maskbox.Text
    End Sub

    ''' <summary>
    ''' The key goes through the same filter as text boxes. A zeroed key is marked handled so that
    ''' the box ignores it, and any other key passes through unchanged.
    ''' </summary>
    Private Sub lvobj_maskbox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lvobj_maskbox.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Call lprocFilterText(lvobj_maskbox, KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The color is restored first. The Enter snapshot is then compared with the current text, and
    ''' only a real change marks the parent changed and runs the "LostFocus" keys.
    ''' </summary>
    Private Sub lvobj_maskbox_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_maskbox.Leave
        Call llostFocus(lvobj_maskbox)
        If Not (lvstr_prevalue = lvobj_maskbox.Text) Then
            Call lsendChanged()
            Call leditItems("LostFocus")
            Call ldoAction("LostFocus")
        End If

    End Sub


    ''' <summary>
    ''' CheckedChanged fires both for the button that becomes checked and for the one that becomes
    ''' unchecked. Only the checked side reports a change and runs "Click", so one user choice runs
    ''' the keys once.
    ''' </summary>
    Private Sub lvobj_radio_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_radio.CheckedChanged

        If CBool(eventSender.Checked) Then
            Call lsendChanged()
            Call leditItems("Click")
            Call ldoAction("Click")
        End If
    End Sub


    ''' <summary>
    ''' The "Click" keys run only when the text differs from the stored value, and the stored value
    ''' is then updated, so picking the same item again does nothing. The "Selected" keys run on
    ''' every index change, including SelectedIndex = -1 from clearValue.
    ''' </summary>
    Private Sub lvobj_select_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_select.SelectedIndexChanged

        If Not (lvstr_prevalue = lvobj_select.Text) Then
            Call lsendChanged()

            Call leditItems("Click")
            Call ldoAction("Click")

            lvstr_prevalue = lvobj_select.Text
        End If
        Call leditItems("Selected")
        Call ldoAction("Selected")

    End Sub


    ''' <summary>
    ''' Grid indexes are stored 1-based. A click on the header row (RowIndex -1) gives row 0 and is
    ''' ignored. The key is the column's field name plus a suffix: a button column with field "del"
    ''' runs "del_ButtonClickedCell".
    ''' </summary>
    Private Sub lvobj_spread_ButtonClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lvobj_spread.CellContentClick
        Dim strField As String

        lvlng_listeventrow = e.RowIndex + 1
        lvlng_listeventcol = e.ColumnIndex + 1

        If lvlng_listeventrow <= 0 Then Exit Sub

        strField = lvobj_spread.getField(lvlng_listeventcol)

        If strField <> "" Then
            Call leditItems(strField & "_ButtonClickedCell")
            Call ldoAction(strField & "_ButtonClickedCell")
        End If

    End Sub

    ''' <summary>
    ''' The control-level "Click" keys run before the event row and column are updated, so during
    ''' them getListEventRow still returns the previous event's row. Header clicks are not filtered
    ''' out here.
    ''' </summary>
    Private Sub lvobj_spread_ClickEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lvobj_spread.CellClick
        Dim strField As String

        Call leditItems("Click")
        Call ldoAction("Click")

        lvlng_listeventrow = e.RowIndex + 1
        lvlng_listeventcol = e.ColumnIndex + 1

        strField = lvobj_spread.getField(lvlng_listeventcol)

        If strField <> "" Then
            Call leditItems(strField & "_ClickCell")
            Call ldoAction(strField & "_ClickCell")
        End If
    End Sub

    ''' <summary>
    ''' The cell-level keys run first and then the control-level ones. For "DblClick", the action
    ''' runs before the edit, which is the reverse of the other handlers.
    ''' </summary>
    Private Sub lvobj_spread_DblClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lvobj_spread.CellDoubleClick
        Dim strField As String

        lvlng_listeventrow = e.RowIndex + 1
        lvlng_listeventcol = e.ColumnIndex + 1

        strField = lvobj_spread.getField(lvlng_listeventcol)

        If strField <> "" Then
            Call leditItems(strField & "_DblClickCell")
            Call ldoAction(strField & "_DblClickCell")
        End If

        Call ldoAction("DblClick")
        Call leditItems("DblClick")

    End Sub

    Private Sub lvobj_spread_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_spread.Enter

    End Sub

    ''' <summary>
    ''' Only the edit rule runs here, not an action. It runs for editable cells whose value differs
    ''' from the value captured on CellEnter, or when changedList has forced it. The cell lookup
    ''' turns the stored 1-based numbers back into 0-based indexes.
    ''' </summary>
    Private Sub lvobj_spread_LostFocusCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lvobj_spread.CellValidated
        Dim strField As String

        lvlng_listeventrow = e.RowIndex + 1
        lvlng_listeventcol = e.ColumnIndex + 1

        strField = lvobj_spread.getField(lvlng_listeventcol)

        If strField <> "" Then
            'ロック中は無し
            If lvobj_spread.Item(lvlng_listeventcol - 1, lvlng_listeventrow - 1).ReadOnly = False Then
                If lvbln_listforcemodify Or Not (lvstr_listprevalue = lvobj_spread.getString(lvlng_listeventrow, strField)) Then
                    Call leditItems(strField & "_LostFocusCell")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The value is captured after the "_GotFocusCell" edit has run, so values that the edit writes
    ''' into the cell are not counted as user changes when the cell is validated.
    ''' </summary>
    Private Sub lvobj_spread_GetFocusCell(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lvobj_spread.CellEnter
        Dim strField As String

        lvlng_listeventrow = e.RowIndex + 1
        lvlng_listeventcol = e.ColumnIndex + 1

        strField = lvobj_spread.getField(lvlng_listeventcol)

        If strField <> "" Then
            'ロック中は無し
            If lvobj_spread.Item(lvlng_listeventcol - 1, lvlng_listeventrow - 1).ReadOnly = False Then
                lvbln_listforcemodify = False
                Call leditItems(strField & "_GotFocusCell")
                lvstr_listprevalue = lvobj_spread.getString(lvlng_listeventrow, strField)
            End If
        End If

    End Sub

    Private Sub lvobj_spread_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_spread.Leave

    End Sub

    ''' <summary>
    ''' Runs for typed text and for every Text write made in code, including the comma stripping and
    ''' reformatting done on focus changes.
    ''' </summary>
    Private Sub lvobj_textbox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_textbox.TextChanged
        Call leditItems("Change")
        Call ldoAction("Change")
    End Sub

    ''' <summary>
    ''' The snapshot is taken before the commas are stripped, and Leave compares it after they are
    ''' put back. An unedited "1,234" therefore matches and no change is reported.
    ''' </summary>
    Private Sub lvobj_textbox_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_textbox.Enter
        lvstr_prevalue = lvobj_textbox.Text
        Call lgotFocusText(lvobj_textbox)
        Call lgotFocus(lvobj_textbox)
    End Sub

    ''' <summary>
    ''' The same key filtering as the masked box: a key set to 0 is marked handled and dropped.
    ''' </summary>
    Private Sub lvobj_textbox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lvobj_textbox.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Call lprocFilterText(lvobj_textbox, KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The text is reformatted before the comparison, so the stored and current values are both in
    ''' display format.
    ''' </summary>
    Private Sub lvobj_textbox_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_textbox.Leave
        Call llostFocus(lvobj_textbox)
        Call llostFocusText(lvobj_textbox)
        If Not (lvstr_prevalue = lvobj_textbox.Text) Then
            Call lsendChanged()
            Call leditItems("LostFocus")
            Call ldoAction("LostFocus")
        End If

    End Sub

    ''' <summary>
    ''' Radio buttons only get the focus highlight. Change handling happens in CheckedChanged.
    ''' </summary>
    Private Sub lvobj_radio_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_radio.Enter
        Call lgotFocus(lvobj_radio)
    End Sub

    Private Sub lvobj_radio_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_radio.Leave
        Call llostFocus(lvobj_radio)
    End Sub


    ''' <summary>
    ''' Takes the snapshot that SelectedIndexChanged compares against, so a change made while the
    ''' box has focus runs "Click" only once per new item.
    ''' </summary>
    Private Sub lvobj_select_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_select.Enter
        lvstr_prevalue = lvobj_select.Text
        Call lgotFocus(lvobj_select)
    End Sub

    Private Sub lvobj_select_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvobj_select.Leave
        Call llostFocus(lvobj_select)
    End Sub

#End Region

#Region "Public-Property"

    ''' <summary>
    ''' The database object is kept here and handed to z0formUtils, which gets it before the edit
    ''' and action calls that the event handlers make.
    ''' </summary>
    Public Sub setDatabase(ByRef vpobj_db As Object)
        lvobj_db = vpobj_db
        Call lvcls_formutils.setDatabase(lvobj_db)
    End Sub

#End Region

#Region "Public-Accessable"

    ''' <summary>
    ''' Clearing in code raises the controls' own change events (TextChanged, SelectedIndexChanged,
    ''' CheckStateChanged), so the configured "Change", "Selected" or "Click" keys run unless the
    ''' parent is locked. Buttons are left as they are.
    ''' </summary>
    Public Sub clearValue()
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eLabel
                lvobj_label.Text = ""

            Case LE_CTRLTYPE.eTextBox
                lvobj_textbox.Text = ""

            Case LE_CTRLTYPE.eMaskEdBox
                lvobj_maskbox.Text = ""

            Case LE_CTRLTYPE.eRadio
                lvobj_radio.Checked = False

            Case LE_CTRLTYPE.eComboBox
                lvobj_select.SelectedIndex = -1

            Case LE_CTRLTYPE.eButton

            Case LE_CTRLTYPE.eSpread
                lvobj_spread.clearAll()

            Case LE_CTRLTYPE.eCheckbox
                lvobj_checkbox.CheckState = CheckState.Unchecked

        End Select

    End Sub

#End Region

#Region "Public-Accessable-Get"

    ''' <summary>
    ''' A configured text box returns its text without commas, for example "12,345.60" gives
    ''' "12345.60". A radio button returns "True" or "False", and a check box returns its CheckState
    ''' number as text ("0", "1" or "2"). A combo box returns its code from the combo helper, and
    ''' other kinds return Nothing.
    ''' </summary>
    Public Function getString() As String

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eLabel
                getString = lvobj_label.Text

            Case LE_CTRLTYPE.eTextBox
                If Not (lvstr_input_type = "") Then
                    getString = lgetInputUnformatValue(lvobj_textbox.Text)
                Else
                    getString = lvobj_textbox.Text
                End If

            Case LE_CTRLTYPE.eMaskEdBox
                getString = lvobj_maskbox.Text

            Case LE_CTRLTYPE.eRadio
                getString = lvobj_radio.Checked

            Case LE_CTRLTYPE.eComboBox
                getString = lvcls_cmbutils.getListCode()

            Case LE_CTRLTYPE.eCheckbox
                getString = lvobj_checkbox.CheckState

        End Select

    End Function

    ''' <summary>
    ''' A combo box returns the display name of its selected item, and a check box returns its label
    ''' text. Other kinds return Nothing.
    ''' </summary>
    Public Function getCaption() As String
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eComboBox
                getCaption = lvcls_cmbutils.getListName()

            Case LE_CTRLTYPE.eCheckbox
                getCaption = lvobj_checkbox.Text
        End Select
    End Function

    ''' <summary>
    ''' The result is text. A check box gives "True" for both Checked and Indeterminate, because
    ''' CBool treats any non-zero state as true.
    ''' </summary>
    Public Function getBoolean() As String
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eRadio
                getBoolean = lvobj_radio.Checked

            Case LE_CTRLTYPE.eCheckbox
                getBoolean = CBool(lvobj_checkbox.CheckState)
        End Select
    End Function

    ''' <summary>
    ''' Returns "True" or "False" as text. Labels and dialogs are not handled and give Nothing.
    ''' </summary>
    Public Function getEnabled() As String
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTextBox
                getEnabled = lvobj_textbox.Enabled

            Case LE_CTRLTYPE.eMaskEdBox
                getEnabled = lvobj_maskbox.Enabled

            Case LE_CTRLTYPE.eRadio
                getEnabled = lvobj_radio.Enabled

            Case LE_CTRLTYPE.eComboBox
                getEnabled = lvobj_select.Enabled

            Case LE_CTRLTYPE.eButton
                getEnabled = lvobj_button.Enabled

            Case LE_CTRLTYPE.eSpread
                getEnabled = lvobj_spread.Enabled

            Case LE_CTRLTYPE.eTab
                getEnabled = lvobj_tab.Enabled

            Case LE_CTRLTYPE.eFrame
                getEnabled = lvobj_frame.Enabled

            Case LE_CTRLTYPE.eTimer
                getEnabled = lvobj_timer.Enabled

            Case LE_CTRLTYPE.eCheckbox
                getEnabled = lvobj_checkbox.Enabled

            Case LE_CTRLTYPE.ePicturebox
                getEnabled = lvobj_picturebox.Enabled

            Case LE_CTRLTYPE.ePanel
                getEnabled = lvobj_panel.Enabled

        End Select
    End Function

    ''' <summary>
    ''' Returns "True" or "False" as text. Timers and dialogs give Nothing.
    ''' </summary>
    Public Function getVisible() As String
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eLabel
                getVisible = lvobj_label.Visible

            Case LE_CTRLTYPE.eTextBox
                getVisible = lvobj_textbox.Visible

            Case LE_CTRLTYPE.eMaskEdBox
                getVisible = lvobj_maskbox.Visible

            Case LE_CTRLTYPE.eRadio
                getVisible = lvobj_radio.Visible

            Case LE_CTRLTYPE.eComboBox
                getVisible = lvobj_select.Visible

            Case LE_CTRLTYPE.eButton
                getVisible = lvobj_button.Visible

            Case LE_CTRLTYPE.eSpread
                getVisible = lvobj_spread.Visible

            Case LE_CTRLTYPE.eTab
                getVisible = lvobj_tab.Visible

            Case LE_CTRLTYPE.eFrame
                getVisible = lvobj_frame.Visible


            Case LE_CTRLTYPE.eCheckbox
                getVisible = lvobj_checkbox.Visible

            Case LE_CTRLTYPE.ePicturebox
                getVisible = lvobj_picturebox.Visible

            Case LE_CTRLTYPE.ePanel
                getVisible = lvobj_panel.Visible
        End Select
    End Function

#End Region

#Region "Public-Accessable-Set"
    ''' <summary>
    ''' This is the inverse of getString. A configured text box gets the number format applied, and
    ''' a radio button is checked only for the exact string "True". A check box takes a CheckState
    ''' number, so "1" checks it and non-numeric text makes CShort raise an error. Each write raises
    ''' the control's change event.
    ''' </summary>
    Public Sub setString(ByVal vpstr_value As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eLabel
                lvobj_label.Text = vpstr_value

            Case LE_CTRLTYPE.eTextBox
                If Not (lvstr_input_type = "") Then
                    lvobj_textbox.Text = lgetInputFormatValue(vpstr_value)
                Else
                    lvobj_textbox.Text = vpstr_value
                End If

            Case LE_CTRLTYPE.eMaskEdBox
                lvobj_maskbox.Text = vpstr_value

            Case LE_CTRLTYPE.eRadio
                If vpstr_value = "True" Then
                    lvobj_radio.Checked = True
                Else
                    lvobj_radio.Checked = False
                End If

            Case LE_CTRLTYPE.eComboBox
                lvcls_cmbutils.selectedList(vpstr_value)

            Case LE_CTRLTYPE.eButton
                lvobj_button.Text = vpstr_value

            Case LE_CTRLTYPE.eCheckbox
                lvobj_checkbox.CheckState = CShort(vpstr_value)
        End Select
    End Sub

    ''' <summary>
    ''' Only radio buttons are handled; other kinds are left alone.
    ''' </summary>
    Public Sub setBoolean(ByVal vpbln_value As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eRadio
                lvobj_radio.Checked = vpbln_value
        End Select
    End Sub

    ''' <summary>
    ''' Labels and dialogs have no case here, so they keep their state.
    ''' </summary>
    Public Sub setEnabled(ByVal vpbln_value As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTextBox
                lvobj_textbox.Enabled = vpbln_value

            Case LE_CTRLTYPE.eMaskEdBox
                lvobj_maskbox.Enabled = vpbln_value

            Case LE_CTRLTYPE.eRadio
                lvobj_radio.Enabled = vpbln_value

            Case LE_CTRLTYPE.eComboBox
                lvobj_select.Enabled = vpbln_value

            Case LE_CTRLTYPE.eButton
                lvobj_button.Enabled = vpbln_value

            Case LE_CTRLTYPE.eSpread
                lvobj_spread.Enabled = vpbln_value

            Case LE_CTRLTYPE.eTab
                lvobj_tab.Enabled = vpbln_value

            Case LE_CTRLTYPE.eFrame
                lvobj_frame.Enabled = vpbln_value

            Case LE_CTRLTYPE.eTimer
                lvobj_timer.Enabled = vpbln_value

            Case LE_CTRLTYPE.eCheckbox
                lvobj_checkbox.Enabled = vpbln_value

            Case LE_CTRLTYPE.ePicturebox
                lvobj_picturebox.Enabled = vpbln_value

            Case LE_CTRLTYPE.ePanel
                lvobj_panel.Enabled = vpbln_value

        End Select
    End Sub

    Public Sub setVisible(ByVal vpbln_value As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eLabel
                lvobj_label.Visible = vpbln_value

            Case LE_CTRLTYPE.eTextBox
                lvobj_textbox.Visible = vpbln_value

            Case LE_CTRLTYPE.eMaskEdBox
                lvobj_maskbox.Visible = vpbln_value

            Case LE_CTRLTYPE.eRadio
                lvobj_radio.Visible = vpbln_value

            Case LE_CTRLTYPE.eComboBox
                lvobj_select.Visible = vpbln_value

            Case LE_CTRLTYPE.eButton
                lvobj_button.Visible = vpbln_value

            Case LE_CTRLTYPE.eSpread
                lvobj_spread.Visible = vpbln_value

            Case LE_CTRLTYPE.eTab
                lvobj_tab.Visible = vpbln_value

            Case LE_CTRLTYPE.eFrame
                lvobj_frame.Visible = vpbln_value

            Case LE_CTRLTYPE.eCheckbox
                lvobj_checkbox.Visible = vpbln_value

            Case LE_CTRLTYPE.ePicturebox
                lvobj_picturebox.Visible = vpbln_value

            Case LE_CTRLTYPE.ePanel
                lvobj_panel.Visible = vpbln_value
        End Select
    End Sub

    ''' <summary>
    ''' Any error from Focus is ignored, so calling this for a control that cannot take focus does
    ''' nothing instead of failing. Labels, frames and timers are not handled.
    ''' </summary>
    Public Sub setFocus()
        On Error Resume Next
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTextBox
                lvobj_textbox.Focus()

            Case LE_CTRLTYPE.eMaskEdBox
                lvobj_maskbox.Focus()

            Case LE_CTRLTYPE.eRadio
                lvobj_radio.Focus()

            Case LE_CTRLTYPE.eComboBox
                lvobj_select.Focus()

            Case LE_CTRLTYPE.eButton
                lvobj_button.Focus()

            Case LE_CTRLTYPE.eSpread
                lvobj_spread.Focus()

            Case LE_CTRLTYPE.eTab
                lvobj_tab.Focus()

            Case LE_CTRLTYPE.eCheckbox
                lvobj_checkbox.Focus()

        End Select
        On Error GoTo 0
    End Sub

#End Region

#Region "Public-Accessable-Combo"

    ''' <summary>
    ''' Removes the combo box's items through the helper registered in the setter; other kinds do
    ''' nothing.
    ''' </summary>
    Public Sub clearCombo()
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eComboBox
                Call lvcls_cmbutils.clearAll()
        End Select
    End Sub

    ''' <summary>
    ''' Fills the combo box through its helper. The code and name arguments and the display flag are
    ''' passed on unchanged.
    ''' </summary>
    Public Sub loadCombo(ByVal vplng_count As Integer, ByRef vpcol_objects() As Collection, ByVal vpstr_code As String, ByVal vpstr_name As String, ByVal vpbln_dispcode As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eComboBox
                Call lvcls_cmbutils.addItems(vplng_count, vpcol_objects, vpstr_code, vpstr_name, vpbln_dispcode)
        End Select
    End Sub

#End Region

#Region "Public-Accessable-List"

    ''' <summary>
    ''' Fills the in-cell combo of a grid column. The row argument follows lgetListTargetRow, so 0
    ''' targets the last event row.
    ''' </summary>
    Public Sub loadListCombo(ByVal vplng_row As Integer, ByVal vpstr_col As String, ByVal vplng_count As Integer, ByRef vpcol_objects() As Collection, ByVal vpstr_code As String, ByVal vpstr_name As String, ByVal vpbln_dispcode As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.addComboItems(lgetListTargetRow(vplng_row), vpstr_col, vplng_count, vpcol_objects, vpstr_code, vpstr_name, vpbln_dispcode)
        End Select
    End Sub

    ''' <summary>
    ''' The row is resolved the same way as in loadListCombo.
    ''' </summary>
    Public Sub unloadListCombo(ByVal vplng_row As Integer, ByVal vpstr_col As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.delCombo(lgetListTargetRow(vplng_row), vpstr_col)
        End Select
    End Sub

    ''' <summary>
    ''' Forces the next CellValidated to run its "_LostFocusCell" edit even when the cell value is
    ''' unchanged. The next CellEnter clears the flag again.
    ''' </summary>
    Public Sub changedList()
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvbln_listforcemodify = True
        End Select
    End Sub

    ''' <summary>
    ''' The count comes straight from the grid and includes any new-row placeholder row it shows.
    ''' </summary>
    Public Function getListCount() As Integer
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListCount = lvobj_spread.RowCount()
        End Select
    End Function

    ''' <summary>
    ''' Returns a 1-based row, or -1 when there is no current cell. If that -1 is passed back to a
    ''' row argument, lgetListTargetRow reads it as the last event row.
    ''' </summary>
    Public Function getListActiveRow() As Integer
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                If lvobj_spread.CurrentCell Is Nothing Then
                    getListActiveRow = -1
                Else
                    getListActiveRow = lvobj_spread.CurrentCell.RowIndex + 1
                End If
        End Select
    End Function

    ''' <summary>
    ''' Returns the column stored by the most recent grid cell event, or 0 if none has fired.
    ''' </summary>
    Public Function getListEventCol() As Integer
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListEventCol = lvlng_listeventcol
        End Select
    End Function

    Public Function getListEventRow() As Integer
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListEventRow = lvlng_listeventrow
        End Select
    End Function

    ''' <summary>
    ''' Walks every row and adds each selected one to the array, growing it by one element at a
    ''' time. For example, if 0-based rows 0 and 2 are selected, the array becomes {1, 3} and 2 is
    ''' returned. With no selection the array is Nothing and 0 is returned.
    ''' </summary>
    Public Function getListMultiSelected(ByRef rplng_rows() As Integer) As Integer
        Dim lngLoop As Integer
        Dim blnFlag As Boolean

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListMultiSelected = 0

                rplng_rows = Nothing

                If lvobj_spread.RowCount = 0 Then Exit Function

                Do
                    blnFlag = lvobj_spread.Rows(lngLoop).Selected
                    If blnFlag Then
                        ReDim Preserve rplng_rows(getListMultiSelected)
                        rplng_rows(getListMultiSelected) = lngLoop + 1
                        getListMultiSelected = getListMultiSelected + 1
                    End If

                    lngLoop = lngLoop + 1
                Loop Until lngLoop >= lvobj_spread.RowCount
        End Select
    End Function

    ''' <summary>
    ''' The typed getters and setters below resolve the row first and then address the cell by row
    ''' and field name through z0baseGrid.
    ''' </summary>
    Public Function getListString(ByVal vplng_row As Integer, ByVal vpstr_field As String) As String
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListString = lvobj_spread.getString(lgetListTargetRow(vplng_row), vpstr_field)
        End Select
    End Function

    Public Function getListLong(ByVal vplng_row As Integer, ByVal vpstr_field As String) As Integer
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListLong = lvobj_spread.getLong(lgetListTargetRow(vplng_row), vpstr_field)
        End Select
    End Function

    Public Function getListDouble(ByVal vplng_row As Integer, ByVal vpstr_field As String) As Double
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListDouble = lvobj_spread.getDouble(lgetListTargetRow(vplng_row), vpstr_field)
        End Select
    End Function

    Public Function getListComboCount(ByVal vplng_row As Integer, ByVal vpstr_field As String) As Integer
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListComboCount = lvobj_spread.getComboItemCount(lgetListTargetRow(vplng_row), vpstr_field)
        End Select
    End Function

    Public Function getListComboItems(ByVal vplng_row As Integer, ByVal vpstr_field As String) As String()
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListComboItems = lvobj_spread.getComboItems(lgetListTargetRow(vplng_row), vpstr_field)
        End Select
    End Function

    ''' <summary>
    ''' Setting RowCount on the grid adds or removes rows at the end.
    ''' </summary>
    Public Sub setListCount(ByVal vplng_value As Integer)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvobj_spread.RowCount = vplng_value
        End Select
    End Sub

    Public Sub setListString(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpstr_value As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvobj_spread.setString(lgetListTargetRow(vplng_row), vpstr_field, vpstr_value)
        End Select

    End Sub

    Public Overloads Sub setListLong(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vplng_value As Integer)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvobj_spread.setLong(lgetListTargetRow(vplng_row), vpstr_field, vplng_value)
        End Select

    End Sub

    Public Overloads Sub setListDouble(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpdbl_value As Double)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvobj_spread.setDouble(lgetListTargetRow(vplng_row), vpstr_field, vpdbl_value)
        End Select

    End Sub

    ''' <summary>
    ''' The color text goes through lgetListBackColor and is then converted as an OLE color for the
    ''' whole row.
    ''' </summary>
    Public Sub setListRowBackColor(ByVal vplng_row As Integer, ByVal vpstr_color As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvobj_spread.setRowBackColor(lgetListTargetRow(vplng_row), System.Drawing.ColorTranslator.FromOle(lgetListBackColor(vpstr_color)))
        End Select
    End Sub

    ''' <summary>
    ''' Same color handling as setListRowBackColor, applied to one cell named by its field.
    ''' </summary>
    Public Sub setListBackColor(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpstr_color As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvobj_spread.setBackColor(lgetListTargetRow(vplng_row), vpstr_field, System.Drawing.ColorTranslator.FromOle(lgetListBackColor(vpstr_color)))
        End Select

    End Sub

    ''' <summary>
    ''' "select" (any letter case) and empty text map to the two list constants. Any other text goes
    ''' through Val, so "255" gives 255, "&amp;HFF" gives 255, and text that is not a number gives
    ''' 0.
    ''' </summary>
    Private Function lgetListBackColor(ByVal vpstr_color As String) As Integer
        Select Case LCase(vpstr_color)
            Case "select" : lgetListBackColor = MC_BCOLOR_LISTSELECT
            Case "" : lgetListBackColor = MC_BCOLOR_LISTDEFAULT
            Case Else : lgetListBackColor = Val(vpstr_color)
        End Select
    End Function


    ''' <summary>
    ''' False suspends layout and True resumes it, so each call with False should be followed by one
    ''' with True.
    ''' </summary>
    Public Sub setListRefresh(ByVal vpbln_value As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                If vpbln_value Then
                    lvobj_spread.ResumeLayout()
                Else
                    lvobj_spread.SuspendLayout()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The field names are what every field-based list call resolves to columns through z0baseGrid.
    ''' </summary>
    Public Sub setListFieldNames(ByRef vpstr_names() As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.setFieldNames(vpstr_names)
        End Select
    End Sub

    Public Sub setListRowHeader(ByVal vplng_row As Integer, ByVal vpstr_value As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                lvobj_spread.setRowHeader(lgetListTargetRow(vplng_row), vpstr_value)
        End Select
    End Sub


    Public Sub setListSort(ByRef vpstr_params() As String)
        Dim lngLoop As Integer
        Dim lngLoop2 As Integer
        Dim lngSize As Integer
        Dim lngSize2 As Integer
        Dim strTemp As String

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                ' 昇順のバブルソート。キーが前の行より小さい行は、全列の値を前の行と入れ替える
                lngSize = lvobj_spread.RowCount
                ' The placeholder row for new entries is left out of the sort. Only cell values
                ' are swapped, so row-level settings such as colors, read-only state and cell
                ' combo items stay with their positions. For example, keys 3,1,2: the first pass
                ' swaps rows 2 and 1, giving 1,3,2, and the second pass gives 1,2,3.
                If lvobj_spread.AllowUserToAddRows Then lngSize = lngSize - 1
                lngSize2 = lvobj_spread.ColumnCount
                For lngLoop = 1 To lngSize - 1
                    For lngLoop2 = lngSize - 1 To lngLoop Step -1
                        ' The helper takes 1-based rows, so lngLoop2 + 1 and lngLoop2 are the rows
                        ' at 0-based indexes lngLoop2 and lngLoop2 - 1 that are swapped below.
                        ' Swapping only on a result below zero keeps equal keys in their original
                        ' order.
                        If lcompareListRows(lngLoop2 + 1, lngLoop2, vpstr_params) < 0 Then
                            For lngCol As Integer = 0 To lngSize2 - 1
                                Dim objValue As Object = lvobj_spread(lngCol, lngLoop2).Value
                                lvobj_spread(lngCol, lngLoop2).Value = lvobj_spread(lngCol, lngLoop2 - 1).Value
                                lvobj_spread(lngCol, lngLoop2 - 1).Value = objValue
                            Next
                        End If
                    Next
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Compares two rows field by field: as numbers where both values are numeric, as text
    ''' otherwise. Below zero when the first row comes before the second.
    ''' </summary>
    Private Function lcompareListRows(ByVal vplng_row1 As Integer, ByVal vplng_row2 As Integer, ByRef vpstr_fields() As String) As Integer
        ' The fields are checked in array order, and the first one that differs decides. Two
        ' numeric values compare as numbers, so "10" sorts after "9". If either value is not
        ' numeric, the comparison is ordinal and case-sensitive, so "10" sorts before "9a".
        Dim i As Integer
        Dim lstr_value1 As String
        Dim lstr_value2 As String
        lcompareListRows = 0
        For i = 0 To UBound(vpstr_fields)
            lstr_value1 = lvobj_spread.getString(vplng_row1, vpstr_fields(i))
            lstr_value2 = lvobj_spread.getString(vplng_row2, vpstr_fields(i))
            If IsNumeric(lstr_value1) And IsNumeric(lstr_value2) Then
                lcompareListRows = CDbl(lstr_value1).CompareTo(CDbl(lstr_value2))
            Else
                lcompareListRows = StrComp(lstr_value1, lstr_value2, CompareMethod.Binary)
            End If
            If lcompareListRows <> 0 Then Exit Function
        Next
    End Function

    ''' <summary>
    ''' The combo item methods below act on a single cell's list, with the row resolved as in the
    ''' other list methods.
    ''' </summary>
    Public Sub setListComboClear(ByVal vplng_row As Integer, ByVal vpstr_field As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.clearComboItems(lgetListTargetRow(vplng_row), vpstr_field)
        End Select
    End Sub

    Public Sub setListComboAdd(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpobj_value As Object)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.addComboItem(lgetListTargetRow(vplng_row), vpstr_field, vpobj_value)
        End Select
    End Sub

    Public Sub setListComboDel(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpint_index As Integer)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.delComboItem(lgetListTargetRow(vplng_row), vpstr_field, vpint_index)
        End Select
    End Sub


    ''' <summary>
    ''' Passing 0 or -1 deletes the row of the last grid event.
    ''' </summary>
    Public Sub deleteListLine(ByVal vplng_row As Integer)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.deleteRow(lgetListTargetRow(vplng_row))
        End Select
    End Sub

    ''' <summary>
    ''' Moves the grid's current cell to the given row and field.
    ''' </summary>
    Public Sub setListActivate(ByVal vplng_row As Integer, ByVal vpstr_field As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.setActivate(lgetListTargetRow(vplng_row), vpstr_field)
        End Select
    End Sub

    Public Sub setListColVisible(ByVal vpstr_field As String, ByVal vpbln_visible As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.setColVisible(vpstr_field, vpbln_visible)
        End Select
    End Sub

    ''' <summary>
    ''' Passes a block size in rows and columns, starting at the resolved row and the named field,
    ''' to the grid's setEnabled.
    ''' </summary>
    Public Sub setListEnabled(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vplng_rowsize As Integer, ByVal vplng_colsize As Integer, ByVal vpbln_value As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.setEnabled(lgetListTargetRow(vplng_row), vpstr_field, vplng_rowsize, vplng_colsize, vpbln_value)
        End Select
    End Sub

    ''' <summary>
    ''' Uses lgetListTargetRowExt, so -1 reaches the grid unchanged here.
    ''' </summary>
    Public Sub setListRowVisible(ByVal vplng_row As Integer, ByVal vpbln_visible As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.setRowVisible(lgetListTargetRowExt(vplng_row), vpbln_visible)
        End Select
    End Sub

    Public Sub setListRowEnabled(ByVal vplng_row As Integer, ByVal vpbln_enabled As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call lvobj_spread.setRowEnabled(lgetListTargetRowExt(vplng_row), vpbln_enabled)
        End Select

    End Sub

#End Region

#Region "Public-Accessable-Form"

    ''' <summary>
    ''' Only text boxes are configured. The parameters are copied, so the caller's array can be
    ''' reused afterwards. For example, ("number", {"7", "0"}) makes the display format "#,###,##0".
    ''' Passing an empty type turns the formatting off again.
    ''' </summary>
    Public Sub setConfigInput(ByVal vpstr_type As String, ByRef vpstr_params() As String)
        Dim lngLoop As Integer

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTextBox
                lvstr_input_type = vpstr_type
                lvlng_input_paramcnt = lvcls_str.getArraySize(vpstr_params, 1)
                If lvlng_input_paramcnt > 0 Then
                    ' When no parameters are passed, the count becomes 0 and the previous array is
                    ' kept but no longer read.
                    ReDim lvstr_input_params(lvlng_input_paramcnt - 1)
                    For lngLoop = 0 To lvlng_input_paramcnt - 1
                        lvstr_input_params(lngLoop) = vpstr_params(lngLoop)
                    Next
                End If

            Case LE_CTRLTYPE.eComboBox
            Case LE_CTRLTYPE.eFrame
            Case LE_CTRLTYPE.eButton
            Case LE_CTRLTYPE.eSpread
            Case LE_CTRLTYPE.eRadio
        End Select
    End Sub

    ''' <summary>
    ''' The text is read with Val and converted as an OLE color. A color set this way differs from
    ''' the initial color, so lgotFocus saves the initial color instead, and the next leave restores
    ''' that.
    ''' </summary>
    Public Sub setBackColor(ByVal vpstr_value As String)

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTextBox
                lvobj_textbox.BackColor = System.Drawing.ColorTranslator.FromOle(Val(vpstr_value))

            Case LE_CTRLTYPE.eRadio
                lvobj_radio.BackColor = System.Drawing.ColorTranslator.FromOle(Val(vpstr_value))

            Case LE_CTRLTYPE.eComboBox
                lvobj_select.BackColor = System.Drawing.ColorTranslator.FromOle(Val(vpstr_value))

            Case LE_CTRLTYPE.eButton
                lvobj_button.BackColor = System.Drawing.ColorTranslator.FromOle(Val(vpstr_value))

            Case LE_CTRLTYPE.eFrame
                lvobj_frame.BackColor = System.Drawing.ColorTranslator.FromOle(Val(vpstr_value))

        End Select
    End Sub

    ''' <summary>
    ''' Only text boxes keep a filter type; the other listed kinds accept the call and ignore it.
    ''' </summary>
    Public Sub setConfigFilter(ByVal vpstr_type As String)
        Select Case lvint_ctrl_type

            Case LE_CTRLTYPE.eTextBox
                lvstr_filter_type = vpstr_type

            Case LE_CTRLTYPE.eComboBox
            Case LE_CTRLTYPE.eFrame
            Case LE_CTRLTYPE.eButton
            Case LE_CTRLTYPE.eSpread
            Case LE_CTRLTYPE.eRadio
        End Select
    End Sub
#End Region

#Region "Timer-event"
    ''' <summary>
    ''' Every tick runs the "Timer" edit and action keys, subject to the parent's lock like any
    ''' other event.
    ''' </summary>
    Private Sub lvobj_timer_Tick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lvobj_timer.Tick
        Call leditItems("Timer")
        Call ldoAction("Timer")
    End Sub
#End Region

#Region "Tab-Accessable"

    ''' <summary>
    ''' The page index is 0-based, as in TabPages.
    ''' </summary>
    Public Sub setTabString(ByVal vpint_no As Short, ByVal vpstr_value As String)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTab
                lvobj_tab.TabPages.Item(vpint_no).Text = vpstr_value
        End Select
    End Sub

    Public Sub setTabVisible(ByVal vpint_no As Short, ByVal vpbln_value As Boolean)
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTab
                lvobj_tab.TabPages.Item(vpint_no).Visible = vpbln_value
        End Select
    End Sub

    ''' <summary>
    ''' Returns the 0-based selected page, or -1 when no page is selected.
    ''' </summary>
    Public Function getTabActivePage() As Short
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eTab
                getTabActivePage = lvobj_tab.SelectedIndex
        End Select
    End Function

#End Region

#Region "Add"

    ''' <summary>
    ''' 一覧　任意の行に 1行 挿入
    ''' </summary>
    ''' <param name="vplng_row"></param>
    ''' <remarks></remarks>
    Public Sub setListInsertRow(ByVal vplng_row As Integer)

        ' Inserts one row at the resolved position; 0 or -1 use the last event row.
        Select Case Me.lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                Call Me.lvobj_spread.sInsertRow(Me.lgetListTargetRow(vplng_row), 1)
        End Select

    End Sub

    ''' <summary>
    ''' 項目の情報設定をもとにFの時のDLGのＩＮＩファイル名の参照を求める
    ''' </summary>
    ''' <param name="vpstr_Filter">オープンするファイルの種類を選択する項目</param>
    ''' <remarks></remarks>
    Public Function getDlgPropFileName(ByRef vpstr_Filter As String) As String

        ' Any error jumps to the end and returns the value set so far. FileName is cleared before
        ' the dialog opens, so a cancelled dialog also returns an empty string. The start folder
        ' is read from the "config"/"csvpath" property.
        On Error GoTo ERROR_Renamed

        Dim strfiledirectory As String

        'オープンするファイル名のデフォルトの設定
        getDlgPropFileName = ""
        lvobj_CommonDialogOpen.FileName = getDlgPropFileName

        Call lvcls_prop.getString("config", "csvpath", strfiledirectory, "", True)
        lvobj_CommonDialogOpen.InitialDirectory = strfiledirectory
        'オープンするファイル名の種類を選択
        lvobj_CommonDialogOpen.Filter = vpstr_Filter
        'ファイルの種類の初期インデックス設定
        lvobj_CommonDialogOpen.FilterIndex = 1
        'ダイアログを起動する
        lvobj_CommonDialogOpen.ShowDialog()

        'オープンするファイル名の取得
        getDlgPropFileName = lvobj_CommonDialogOpen.FileName

ERROR_Renamed:
    End Function

    ''' <summary>
    ''' 一覧　選択行の行数取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListSelectrdRowsCount() As Integer

        ' Counts the grid's SelectedRows one by one. It returns -1 only if that collection is
        ' Nothing, and 0 for any other control kind.
        Dim obj_datarow As DataGridViewRow

        getListSelectrdRowsCount = 0

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread

                If Me.lvobj_spread.SelectedRows Is Nothing Then
                    getListSelectrdRowsCount = -1
                    Exit Function
                End If

                For Each obj_datarow In Me.lvobj_spread.SelectedRows
                    getListSelectrdRowsCount = getListSelectrdRowsCount + 1
                Next

        End Select

    End Function

    ''' <summary>
    ''' 一覧　選択行の取得
    ''' </summary>
    ''' <param name="vpint_Select_RowsCount">取得した選択行数の情報が設定される：無い場合は「０」が設定される</param>
    ''' <param name="vplng_row_no">該当行の無い場合は未設定、該当行数のインデックスが設定される：通常は「１－１」</param>
    ''' <returns>機能が正常終了したかを示す:[True:正常終了][False:異常終了]</returns>
    ''' <remarks></remarks>
    Public Function getListSelectrdRows(ByRef vpint_Select_RowsCount As Integer, ByRef vplng_row_no() As Integer) As Boolean

        ' Fills the array with 1-based row numbers, in the order the SelectedRows collection lists
        ' them. With no selection it returns False and sets the count to 0. A wrapper that is not
        ' a grid returns True without touching either argument.
        Dim i_Rows As Integer
        Dim i_rowindex As Integer
        Dim lobj_row As Object

        getListSelectrdRows = False
        i_Rows = 0
        i_rowindex = 0
        lobj_row = Nothing

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread

                i_Rows = getListSelectrdRowsCount()
                vpint_Select_RowsCount = i_Rows
                If i_Rows <= 0 Then GoTo MAIN_EXIT

                ' The array is sized from the count taken just above, before the rows are read.
                ReDim vplng_row_no(0 To i_Rows)

                For Each lobj_row In Me.lvobj_spread.SelectedRows
                    vplng_row_no(i_rowindex) = lobj_row.index + 1
                    i_rowindex = i_rowindex + 1
                Next
        End Select

        getListSelectrdRows = True
MAIN_EXIT:

    End Function


    ''' <summary>
    ''' 一覧　セル表示の有無を取得
    ''' </summary>
    ''' <param name="vpstr_colfield">フィールド名</param>
    ''' <returns>結果[True:表示][False:非表示]</returns>
    ''' <remarks></remarks>
    Public Function getListCellVisibled(ByVal vpstr_colfield As String) As Boolean
        Dim i_colindex As Integer
        i_colindex = 0

        '初期化
        getListCellVisibled = False
        ' getColNo returns a 1-based column number, which is turned into a 0-based index for
        ' Columns. This lookup runs before the type check.
        i_colindex = Me.lvobj_spread.getColNo(vpstr_colfield)

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListCellVisibled = Me.lvobj_spread.Columns(i_colindex - 1).Visible
        End Select
    End Function

    ''' <summary>
    ''' 一覧　項目毎のフィールドの情報を取得
    ''' </summary>
    ''' <param name="vpstr_colfield">設定されているフィールド名が設定される：無い場合は「空白」が設定される</param>
    ''' <param name="vpint_colno">該当行データのフィールドのインデックスが設定される</param>
    ''' <returns>取得したフィールド名</returns>
    ''' <remarks></remarks>
    Public Function getListColname(ByVal vpstr_colfield As String, ByVal vpint_colno As Integer) As String
        ' Returns the field name of the 1-based column vpint_colno through getField. Other kinds
        ' return Nothing.
        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListColname = Me.lvobj_spread.getField(vpint_colno)
        End Select
    End Function

    ''' <summary>
    ''' 一覧　セルの背景カラーを取得
    ''' </summary>
    ''' <param name="vpstr_field">行のフィールド名称</param>
    ''' <param name="vplng_row">行のデータインデックス値</param>
    ''' <param name="vpstr_colfield">フィールド名</param>
    ''' <remarks></remarks>
    Public Function getListColBackColor(ByVal vpstr_field As String, ByVal vplng_row As Integer, ByVal vpstr_colfield As String) As Color

        ' Starts as Color.Empty, so any kind other than a grid returns an empty color. For a grid,
        ' the color comes from z0baseGrid.getBackColor for the given row and field.
        getListColBackColor = Color.Empty

        Select Case lvint_ctrl_type
            Case LE_CTRLTYPE.eSpread
                getListColBackColor = Me.lvobj_spread.getBackColor(vplng_row, vpstr_colfield)
        End Select

    End Function

#End Region

End Class
