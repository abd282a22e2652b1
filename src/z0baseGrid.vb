' Wraps a DataGridView so callers address cells by 1-based row number and field name instead of
' 0-based indexes. setFieldNames must run first: it fills two collections mapping each name to its
' 1-based column number and back, and almost every other public method resolves its column through
' them. Values go in and come out as strings through lsetValue and lgetValue, with check boxes
' stored as "1"/"0". Many methods swallow errors through On Error labels, so failed lookups return
' defaults. Enter moves to the next visible cell. Typing is limited by Shift_JIS byte count.
Partial Public Class z0baseGrid
   Inherits System.Windows.Forms.DataGridView

   ''' <summary>
   ''' Keyed by field name, holding the 1-based column number; VB Collection keys ignore case, so
   ''' "Code" and "code" are the same field.
   ''' </summary>
   Private lvcol_fields As Collection 'アプリケーション側指定のフィールドリストコレクション
   ''' <summary>
   ''' Keyed by the column number as a string (e.g. "2"), holding the field name, so getField can go
   ''' from column back to name.
   ''' </summary>
   Private lvcol_revfields As Collection 'フィールドInfoリストコレクション
   Private lvcls_str As New z0string

   Public Sub New()

      MyBase.New()
      InitializeComponent()

   End Sub

   ''' <summary>
   ''' Row and column are 1-based and converted to the 0-based indexer. Check boxes read as "1" only
   ''' when the cell holds True; every other cell's value comes back as text, with Nothing turned
   ''' into "".
   ''' </summary>
   Private Function lgetValue(ByVal rowNo As Integer, ByVal colNo As Integer) As String

      Dim objCell As DataGridViewCell
      Dim lstr_value As String
      Dim lbln_checked As Boolean

      objCell = Me(colNo - 1, rowNo - 1)

      If TypeOf objCell Is DataGridViewCheckBoxCell Then
         '処理中
         lstr_value = "0"
         ' A value that cannot convert to Boolean, such as the "" that clearAll writes, is
         ' swallowed here and leaves "0".
         Try
            If Not (objCell.Value Is Nothing) Then
               lbln_checked = objCell.Value
               If lbln_checked = True Then
                  lstr_value = "1"
               End If
            End If   '処理end
         Catch ex As System.Exception
            '処理なし
         End Try
      Else
         lstr_value = objCell.Value
         If lstr_value Is Nothing Then
            lstr_value = ""
         End If
      End If

      lgetValue = lstr_value

   End Function

   ''' <summary>
   ''' The reverse of lgetValue: "1" checks a check box and any other string clears it.
   ''' </summary>
   Private Sub lsetValue(ByVal rowNo As Integer, ByVal colNo As Integer, ByVal vpstr_value As String)

      Dim objCell As DataGridViewCell
      Dim objCombo As DataGridViewComboBoxCell

      objCell = Me(colNo - 1, rowNo - 1)
      If TypeOf objCell Is DataGridViewCheckBoxCell Then
         objCell.Value = (vpstr_value = "1")
      ElseIf TypeOf objCell Is DataGridViewComboBoxCell Then
         objCombo = CType(objCell, DataGridViewComboBoxCell)
         ' An unbound combo gets a one-item list holding the value, so the value is always among
         ' its items when assigned below. Bound combos (see addComboItems) must already contain
         ' the code.
         If objCombo.DataSource Is Nothing Then
            objCombo.Items.Clear()
            objCombo.Items.Add(vpstr_value)
         End If
         objCombo.Value = vpstr_value
      Else
         objCell.Value = vpstr_value
      End If '処理end

   End Sub

   ''' <summary>
   ''' Column numbers follow array order. For {"code","name"}, "code" maps to 1 and "name" to 2,
   ''' with the reverse "1"→"code". A duplicate name makes Collection.Add raise, and that error is
   ''' not trapped.
   ''' </summary>
   Public Sub setFieldNames(ByRef vpstr_names() As String)

      Dim lint_cnt As Integer
      Dim lint_size As Integer

      lvcol_fields = New Collection
      lvcol_revfields = New Collection

      ' UBound raises when the array is Nothing; resuming keeps lint_size at 0, so both
      ' collections stay empty.
      On Error Resume Next
      lint_size = UBound(vpstr_names, 1) + 1
      On Error GoTo 0
      For lint_cnt = 0 To lint_size - 1
         lvcol_fields.Add(1 + lint_cnt, vpstr_names(lint_cnt))
         lvcol_revfields.Add(vpstr_names(lint_cnt), CStr(1 + lint_cnt))
      Next

   End Sub

   ''' <summary>
   ''' Returns Nothing when the column number has no field, because the lookup error jumps to fin
   ''' with lstr_return unassigned.
   ''' </summary>
   Public Function getField(ByVal vplng_col As Integer) As String

      Dim lstr_return As String

      On Error GoTo hell

      lstr_return = lvcol_revfields.Item(CStr(vplng_col))

fin:
      On Error GoTo 0

      getField = lstr_return
      Exit Function

hell:
      Resume fin

   End Function

   ''' <summary>
   ''' An unknown field or an out-of-range row yields Nothing rather than "", since the error
   ''' handler skips the assignment.
   ''' </summary>
   Public Function getString(ByVal vplng_row As Integer, ByVal vpstr_field As String) As String

      Dim lstr_outvalue As String
      Dim lint_col As Integer

      On Error GoTo hell

      lint_col = Val(lvcol_fields.Item(vpstr_field))
      lstr_outvalue = lgetValue(vplng_row, lint_col)

fin:
      On Error GoTo 0

      getString = lstr_outvalue
      Exit Function

hell:
      Resume fin

   End Function

   ''' <summary>
   ''' The string converts implicitly to Integer. "" or non-numeric text raises, and that error is
   ''' swallowed, so those cases return 0, just as an unknown field does.
   ''' </summary>
   Public Function getLong(ByVal vplng_row As Integer, ByVal vpstr_field As String) As Integer

      Dim llng_return As Integer

      On Error GoTo hell

      llng_return = getString(vplng_row, vpstr_field)

fin:
      On Error GoTo 0

      getLong = llng_return
      Exit Function

hell:
      Resume fin

   End Function

   ''' <summary>
   ''' Same conversion rule as getLong: anything that is not a number comes back as 0.
   ''' </summary>
   Public Function getDouble(ByVal vplng_row As Integer, ByVal vpstr_field As String) As Double

      Dim ldbl_return As Double

      On Error GoTo hell

      ldbl_return = getString(vplng_row, vpstr_field)

fin:
      On Error GoTo 0

      getDouble = ldbl_return
      Exit Function

hell:
      Resume fin

   End Function

   ''' <summary>
   ''' A row below 1 writes the value into every row 1..RowCount. An error part way through stops
   ''' the remaining rows, and the error is discarded.
   ''' </summary>
   Public Sub setString(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpstr_value As String)

      Dim lint_col As Integer
      Dim lint_row As Integer

      On Error GoTo hell

      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If vplng_row < 1 Then
         '0は一括
         For lint_row = 1 To RowCount
            lsetValue(lint_row, lint_col, vpstr_value)
         Next
      Else
         '指定行にのみ
         lsetValue(vplng_row, lint_col, vpstr_value)
      End If

fin:
      On Error GoTo 0
      Exit Sub

hell:
      Resume fin

   End Sub

   ''' <summary>
   ''' Integer version of setString; the number is written as its CStr text, so getLong reads it
   ''' back.
   ''' </summary>
   Public Sub setLong(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vplng_value As Integer)

      Dim lint_col As Integer
      Dim lint_row As Integer

      On Error GoTo hell

      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If vplng_row < 1 Then
         '0は一括
         For lint_row = 1 To RowCount
            lsetValue(lint_row, lint_col, CStr(vplng_value))
         Next
      Else
         '指定行にのみ
         lsetValue(vplng_row, lint_col, CStr(vplng_value))
      End If

fin:
      On Error GoTo 0
      Exit Sub

hell:
      Resume fin

   End Sub

   ''' <summary>
   ''' Double version of setString; CStr uses the current culture's decimal separator.
   ''' </summary>
   Public Sub setDouble(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpdbl_value As Double)

      Dim lint_col As Integer
      Dim lint_row As Integer

      On Error GoTo hell

      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If vplng_row < 1 Then
         '0は一括
         For lint_row = 1 To RowCount
            lsetValue(lint_row, lint_col, CStr(vpdbl_value))
         Next
      Else
         '指定行にのみ
         lsetValue(vplng_row, lint_col, CStr(vpdbl_value))
      End If

fin:
      On Error GoTo 0
      Exit Sub

hell:
      Resume fin

   End Sub

   ''' <summary>
   ''' Writes "" into every cell, check boxes included; lgetValue then reads those check boxes as
   ''' "0".
   ''' </summary>
   Public Sub clearAll()

      Dim objRow As DataGridViewRow
      Dim objCell As DataGridViewCell

      For Each objRow In Rows
         For Each objCell In objRow.Cells
            objCell.Value = ""
         Next
      Next

   End Sub

   ''' <summary>
   ''' Adds a row of (code, display text) to the table. With vpbln_dispcode True, code "01" and name
   ''' "Tokyo" display as "01-Tokyo". An empty code never gets the "-" prefix.
   ''' </summary>
   Private Sub lAddComboItem(ByVal objDs As DataTable, ByVal vpstr_code As String, ByVal vpstr_value As String, ByVal vpbln_dispcode As Boolean)

      Dim lstr_value As String

      lstr_value = ""
      If vpbln_dispcode = True Then
         '表示の必要あり
         If vpstr_code <> "" Then
            lstr_value = vpstr_code & "-"
         End If
      End If
      lstr_value = lstr_value & vpstr_value
      objDs.Rows.Add(vpstr_code, lstr_value)

   End Sub

   ''' <summary>
   ''' Binds one combo cell to a new table built from vplng_count collections, each read by the keys
   ''' vpstr_code and vpstr_name. The cell's value becomes the code and its display becomes the
   ''' name. Unlike the getters, this has no error trap, so an unknown field raises.
   ''' </summary>
   Public Sub addComboItems(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByRef vplng_count As Integer, ByRef vpcol_objects() As Collection, ByVal vpstr_code As String, ByVal vpstr_name As String, ByVal vpbln_dispcode As Boolean)

      Dim lstr_value As String
      Dim lint_col As Integer
      Dim lint_cnt As Integer
      Dim lobj_col As Collection
      'データセットを使う//////////////
      Dim objDs As DataTable
      Dim objCombo As DataGridViewComboBoxCell

      lstr_value = ""
      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))
      'データセット作成//////////////
      objDs = New DataTable("DataSource")
      objDs.Columns.Add("code", GetType(String))
      objDs.Columns.Add("name", GetType(String))
      '------------------------------
      '先頭に空アイテムを作成
      lAddComboItem(objDs, "", "", vpbln_dispcode)
      '------------------------------
      For lint_cnt = 0 To vplng_count - 1
         lobj_col = vpcol_objects(lint_cnt)
         lAddComboItem(objDs, lobj_col(vpstr_code), lobj_col(vpstr_name), vpbln_dispcode)
      Next
      'コンボのデータソースへ
      If TypeOf Me(lint_col - 1, vplng_row - 1) Is DataGridViewComboBoxCell Then
         objCombo = Me(lint_col - 1, vplng_row - 1)
         objCombo.DataSource = objDs
         objCombo.ValueMember = "code"
         objCombo.DisplayMember = "name"
      End If

   End Sub

   ''' <summary>
   ''' Empties the value and detaches the data source, so a later lsetValue treats the cell as
   ''' unbound and gives it a one-item list again.
   ''' </summary>
   Public Sub delCombo(ByVal vplng_row As Integer, ByVal vpstr_field As String)

      Dim lint_col As Integer
      Dim objCombo As DataGridViewComboBoxCell

      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If TypeOf Me(lint_col - 1, vplng_row - 1) Is DataGridViewComboBoxCell Then
         objCombo = Me(lint_col - 1, vplng_row - 1)
         objCombo.Value = ""
         objCombo.DataSource = Nothing
         objCombo.ValueMember = ""
         objCombo.DisplayMember = ""
      End If

   End Sub

   ''' <summary>
   ''' Moves the current cell to the field's cell. Any error, such as an unknown field, leaves the
   ''' current cell as it was.
   ''' </summary>
   Public Sub setActivate(ByVal vplng_row As Integer, ByVal vpstr_field As String)

      Dim lint_col As Integer

      On Error GoTo hell

      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))
      CurrentCell = Me(lint_col - 1, vplng_row - 1)

fin:
      On Error GoTo 0
      Exit Sub

hell:
      Resume fin

   End Sub

   Public Sub setColVisible(ByVal vpstr_field As String, ByVal vpbln_visible As Boolean)

      Dim lint_col As Integer

      On Error GoTo hell

      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))
      Columns(lint_col - 1).Visible = vpbln_visible

fin:
      On Error GoTo 0
      Exit Sub

hell:
      Resume fin

   End Sub

   ''' <summary>
   ''' Returns 0 for a field that setFieldNames did not register.
   ''' </summary>
   Public Function getColNo(ByVal vpstr_field As String) As Integer

      Dim llng_return As Integer
      Dim lint_col As Integer

      On Error GoTo hell

      '列を求める
      lint_col = Val(lvcol_fields.Item(vpstr_field))

      llng_return = lint_col

fin:
      On Error GoTo 0

      getColNo = llng_return
      Exit Function

hell:
      Resume fin

   End Function

   ''' <summary>
   ''' Row number is 1-based, like the rest of the public methods.
   ''' </summary>
   Public Sub deleteRow(ByVal vPlngRow As Integer)

      Rows.RemoveAt(vPlngRow - 1)

   End Sub

   ''' <summary>
   ''' With a row below 1, vplng_colsize consecutive columns starting at the field's column become
   ''' read-only or editable. A field in column 3 with colsize 2 affects Columns(2) and Columns(3).
   ''' Otherwise only the single cell changes. True means editable, so ReadOnly gets the negation.
   ''' </summary>
   Public Sub setEnabled(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vplng_rowsize As Integer, ByVal vplng_colsize As Integer, ByVal vpbln_value As Boolean)

      Dim lint_col As Integer
      Dim lint_cnt As Integer

      On Error GoTo hell

      'a)列を求める
      If vpstr_field <> "" Then
         lint_col = Val(lvcol_fields.Item(vpstr_field))
      End If

      If vplng_row < 1 Then
         For lint_cnt = 0 To vplng_colsize - 1
            Columns(lint_col - 1 + lint_cnt).ReadOnly = Not vpbln_value
         Next
      Else
         'c>0 指定レコードのみ
         Me(lint_col - 1, vplng_row - 1).ReadOnly = Not vpbln_value
      End If

fin:
      On Error GoTo 0
      Exit Sub

hell:
      Resume fin

   End Sub

   ''' <summary>
   ''' A row of 0 or less applies to every row.
   ''' </summary>
   Public Sub setRowVisible(ByVal vplng_row As Integer, ByVal vpbln_visible As Boolean)

      Dim objRow As DataGridViewRow

      If vplng_row > 0 Then
         Rows(vplng_row - 1).Visible = vpbln_visible
      Else
         For Each objRow In Rows
            objRow.Visible = vpbln_visible
         Next
      End If

   End Sub

   Public Sub setRowEnabled(ByVal vplng_row As Integer, ByVal vpbln_enabled As Boolean)

      Dim objRow As DataGridViewRow

      If vplng_row > 0 Then
         Rows(vplng_row - 1).ReadOnly = Not vpbln_enabled
      Else
         For Each objRow In Rows
            objRow.ReadOnly = Not vpbln_enabled
         Next
      End If

   End Sub

   ''' <summary>
   ''' Inserts the given number of rows so the first new row takes the 1-based position vPlngRow and
   ''' existing rows shift down.
   ''' </summary>
   Public Sub sInsertRow(ByVal vPlngRow As Integer, Optional ByRef vPintInsertRowCnt As Short = 1)

      Rows.Insert(vPlngRow - 1, vPintInsertRowCnt)

   End Sub

   ''' <summary>
   ''' A cell's own Style takes precedence over the row's DefaultCellStyle, so this colour wins over
   ''' setRowBackColor for that cell.
   ''' </summary>
   Public Sub setBackColor(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpobj_color As System.Drawing.Color)

      Dim lint_col As Integer

      If vpstr_field <> "" Then
         lint_col = Val(lvcol_fields(vpstr_field))
      End If

      Me(lint_col - 1, vplng_row - 1).Style.BackColor = vpobj_color

   End Sub

   Public Function getBackColor(ByVal vplng_row As Integer, ByVal vpstr_field As String) As System.Drawing.Color

      Dim lint_col As Integer

      If vpstr_field <> "" Then
         lint_col = Val(lvcol_fields(vpstr_field))
      End If

      getBackColor = Me(lint_col - 1, vplng_row - 1).Style.BackColor

   End Function

   ''' <summary>
   ''' A row of 0 or less recolours all rows through their default style; cells coloured by
   ''' setBackColor keep their own colour.
   ''' </summary>
   Public Sub setRowBackColor(ByVal vplng_row As Integer, ByVal vpobj_color As System.Drawing.Color)

      Dim lobj_row As DataGridViewRow

      If vplng_row > 0 Then
         Rows(vplng_row - 1).DefaultCellStyle.BackColor = vpobj_color
      Else
         For Each lobj_row In Rows
            lobj_row.DefaultCellStyle.BackColor = vpobj_color
         Next
      End If

   End Sub

   Public Sub setRowHeader(ByVal vplng_row As Integer, ByVal vpstr_value As String)

      On Error GoTo hell

      Rows(vplng_row - 1).HeaderCell.Value = vpstr_value

fin:
      On Error GoTo 0
      Exit Sub

hell:
      Resume fin

   End Sub

   ''' <summary>
   ''' Values stored as strings would ignore a numeric format. For "N0" columns, text that parses as
   ''' a number is replaced with a Double, so "1234" displays as "1,234". Other formats and
   ''' non-numeric text pass through unchanged.
   ''' </summary>
   Private Sub z0baseGrid_CellFormatting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles MyBase.CellFormatting

      Dim formatstring As String
      Dim value As Double

      If e.Value Is Nothing Then Exit Sub

      formatstring = Me(e.ColumnIndex, e.RowIndex).InheritedStyle.Format
      If formatstring = "N0" Then
         If Double.TryParse(e.Value, value) Then
            e.Value = value
         End If
      End If

   End Sub

   ''' <summary>
   ''' Handling DataError keeps the grid from showing its default error dialog. The exception
   ''' message is only logged.
   ''' </summary>
   Private Sub z0baseGrid_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles MyBase.DataError
      z0logger.debug("z0baseGrid_DataError():" & e.Exception.Message())
   End Sub

   Private Sub z0baseGrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles MyBase.EditingControlShowing
      If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
         ' The grid reuses its editing control, so the handler is attached once.
         RemoveHandler EditingControl.TextChanged, AddressOf EditingControl_TextChanged
         AddHandler EditingControl.TextChanged, AddressOf EditingControl_TextChanged
      End If
   End Sub

   ''' <summary>
   ''' Length is measured in Shift_JIS bytes, so full-width characters count as two. With
   ''' MaxInputLength 4, "ああa" is 5 bytes. The text and the limit are then passed to
   ''' z0string.leftValue and the result replaces the text.
   ''' </summary>
   Private Sub EditingControl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim currentCell As DataGridViewTextBoxCell
      Dim eCtrl As DataGridViewTextBoxEditingControl
      Dim bytes As Integer
      Dim accessor As z0string
      If TypeOf Me.FindForm().ActiveControl Is  _
            DataGridViewTextBoxEditingControl Then
         eCtrl = CType(Me.FindForm.ActiveControl,  _
                       DataGridViewTextBoxEditingControl)
         currentCell = CType(Me.CurrentCell,  _
                             DataGridViewTextBoxCell)
         bytes = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(eCtrl.Text)
         If (bytes > currentCell.MaxInputLength) Then
            accessor = New z0string
            eCtrl.Text = accessor.leftValue(eCtrl.Text, currentCell.MaxInputLength)
            ' Replacing Text moves the caret, so it is put back at the end for continued typing.
            eCtrl.SelectionStart = eCtrl.TextLength
         End If
      End If
   End Sub

   ''' <summary>
   ''' Returns 0 when the cell is not a combo.
   ''' </summary>
   Public Function getComboItemCount(ByVal vplng_row As Integer, ByVal vpstr_field As String) As Integer

      Dim lint_col As Integer
      Dim objCombo As DataGridViewComboBoxCell

      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If TypeOf Me(lint_col - 1, vplng_row - 1) Is DataGridViewComboBoxCell Then
         objCombo = Me(lint_col - 1, vplng_row - 1)
         getComboItemCount = objCombo.Items.Count
      End If

   End Function

   ''' <summary>
   ''' Returns Nothing when the cell is not a combo; otherwise each item is converted to a string.
   ''' </summary>
   Public Function getComboItems(ByVal vplng_row As Integer, ByVal vpstr_field As String) As String()

      Dim lint_col As Integer
      Dim objCombo As DataGridViewComboBoxCell
      Dim lstr_names() As String = Nothing
      Dim lint_cnt As Integer

      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If TypeOf Me(lint_col - 1, vplng_row - 1) Is DataGridViewComboBoxCell Then
         objCombo = Me(lint_col - 1, vplng_row - 1)
         ReDim lstr_names(objCombo.Items.Count - 1)
         For lint_cnt = 0 To objCombo.Items.Count - 1
            lstr_names(lint_cnt) = objCombo.Items(lint_cnt)
         Next
      End If

      getComboItems = lstr_names

   End Function

   Public Sub clearComboItems(ByVal vplng_row As Integer, ByVal vpstr_field As String)

      Dim lint_col As Integer
      Dim objCombo As DataGridViewComboBoxCell

      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If TypeOf Me(lint_col - 1, vplng_row - 1) Is DataGridViewComboBoxCell Then
         objCombo = Me(lint_col - 1, vplng_row - 1)
         objCombo.Items.Clear()
      End If

   End Sub

   Public Sub addComboItem(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpobj_value As Object)

      Dim lint_col As Integer
      Dim objCombo As DataGridViewComboBoxCell

      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If TypeOf Me(lint_col - 1, vplng_row - 1) Is DataGridViewComboBoxCell Then
         objCombo = Me(lint_col - 1, vplng_row - 1)
         objCombo.Items.Add(vpobj_value)
      End If

   End Sub

   ''' <summary>
   ''' Unlike rows and columns, the item index here is 0-based.
   ''' </summary>
   Public Sub delComboItem(ByVal vplng_row As Integer, ByVal vpstr_field As String, ByVal vpint_index As Integer)

      Dim lint_col As Integer
      Dim objCombo As DataGridViewComboBoxCell

      lint_col = Val(lvcol_fields.Item(vpstr_field))
      If TypeOf Me(lint_col - 1, vplng_row - 1) Is DataGridViewComboBoxCell Then
         objCombo = Me(lint_col - 1, vplng_row - 1)
         objCombo.Items.RemoveAt(vpint_index)
      End If

   End Sub

   ''' <summary>
   ''' Enter is intercepted both here and in ProcessDialogKey, so it moves forward whether or not a
   ''' cell is being edited. When there is no next visible cell, the default Enter handling runs.
   ''' </summary>
   Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
      If e.KeyCode = Keys.Enter Then
         If lmoveNext() Then
            Return True
         End If
      End If
      Return MyBase.ProcessDataGridViewKey(e)
   End Function

   Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
      Select Case keyData And Keys.KeyCode
         Case Keys.Enter
            If lmoveNext() Then
               Return True
            End If
      End Select
      Return MyBase.ProcessDialogKey(keyData)
   End Function

   ''' <summary>
   ''' Scans right, then wraps to column 0 of the next row, stopping at the first visible cell. With
   ''' 3 columns and the current cell at row 0, column 2, the next candidate is row 1, column 0.
   ''' Returns False past the last row or when there are no rows.
   ''' </summary>
   Private Function lmoveNext()
      Dim processed As Boolean = False

      If Me.RowCount = 0 Then
         Return processed
      End If
      Dim currentRow As Integer = Me.CurrentCell.RowIndex
      Dim currentCol As Integer = Me.CurrentCell.ColumnIndex

      Do While True
         currentCol += 1
         If (currentCol >= Me.ColumnCount) Then
            currentRow += 1
            currentCol = 0
         End If
         If (currentRow >= Me.RowCount) Then
            Exit Do
         End If
         If Me(currentCol, currentRow).Visible Then
            Me.CurrentCell = Me(currentCol, currentRow)
            processed = True
            Exit Do
         End If
      Loop
      Return processed
   End Function

   ''' <summary>
   ''' Setting this adds or removes rows through RowCount.
   ''' </summary>
   Public Property MaxRows() As Integer
      Get
         Return Me.RowCount
      End Get
      Set(ByVal vpint_newValue As Integer)
         Me.RowCount = vpint_newValue
      End Set
   End Property

End Class
