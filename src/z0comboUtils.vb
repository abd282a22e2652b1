'
' 使用例
'
'   ■コンボリスト(キー/値のみ)を作成
'   	lvcls_upd.registObject(cboPic)
'   	lvcls_upd.clearAll()
'   	lvcls_upd.addItems(lng_count, lvcol_obj, "pic_cd", "pic_name", True)
'
'   ■コンボリスト(キー/値のみ)からコードを設定する．
'   	lvcls_upd.registObject(cboPic)
'   	lvcls_upd.selectedList("001")
'
'   ■コンボから選択されているキーを取得する．
'   	lvcls_upd.registObject(cboPic)
'   	str_value = lvcls_upd.getListCode()
'
' ※編集内容に従い下記環境に依存する．
'   ・レコードセット
'

Option Strict Off
Option Explicit On


''' <summary>
''' Wraps one ComboBox chosen with registObject, which must be called before any other public
''' method. Every item is one string of three tab-separated fields: a padded display text, the code
''' and the name. The code and name are read back by splitting on the tab.
''' </summary>
Friend Class z0comboUtils

    Private Const LC_CLASS_NAME As String = "z0comboUtils"

    '
    'エラーメッセージ
    '
    Private lvstr_errormessage As String

    '
    '
    'オブジェクト
    '
    Private lvcls_str As z0string

    ''' <summary>
    ''' Set only by registObject; the list and selection methods all act on this control.
    ''' </summary>
    Private lvobj_target As System.Windows.Forms.ComboBox


    '
    'コンストラクタ
    '
    Public Sub New()
        MyBase.New()
        lvcls_str = New z0string
    End Sub

    '
    'エラー設定
    '
    Private Sub lsetError(ByVal vpstr_value As String)

        lvstr_errormessage = "(z0comboUtils)->" & vpstr_value

    End Sub

    '
    'エラー設定(例外発生時)
    '
    Private Sub lsetErrorException()
        lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)
    End Sub

    '
    'リストボックスにコード値を追加します。
    '
    Private Sub laddItem( _
                ByVal vpstr_code As String, _
                ByVal vpstr_value As String, _
                ByVal vpbln_dispcode As Boolean)

        Dim lvstr_dispvalue As String

        ' With the flag set and a code present, the shown text is code, dash, value: code 001 with
        ' value Main gives 001-Main. An empty code, as in the blank first row, shows the value
        ' alone.
        If vpbln_dispcode Then
            If vpstr_code <> "" Then
                lvstr_dispvalue = vpstr_code & "-"
            End If
        End If
        lvstr_dispvalue = lvstr_dispvalue & vpstr_value
        ' The text is padded with spaces and cut to 256 characters by leftValue, which pushes the
        ' tab-separated code and name beyond the visible part.
        lvstr_dispvalue = lvcls_str.leftValue(lvstr_dispvalue & New String(" "c, 256), 256)
        lvstr_dispvalue = lvstr_dispvalue & vbTab & vpstr_code
        lvstr_dispvalue = lvstr_dispvalue & vbTab & vpstr_value

        lvobj_target.Items.Add(lvstr_dispvalue)

    End Sub


    Private Function lgetCode(ByVal vplng_no As Integer) As Object
        Dim lvobj_return As Object
        Dim lvstr_idxvalue As String
        Dim lvstr_list() As String

        ' Indexes outside the list, including -1 for no selection, return Nothing.
        If 0 <= vplng_no And vplng_no < lvobj_target.Items.Count Then
            lvstr_idxvalue = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(lvobj_target, vplng_no)
            lvcls_str.split_Renamed(lvstr_idxvalue, vbTab, lvstr_list)
            ' Field 1 after splitting on the tab is the code; lgetName reads field 2 the same way.
            lvobj_return = lvstr_list(1)
        End If

        Return lvobj_return
    End Function

    Private Function lgetName(ByVal vplng_no As Integer) As Object
        Dim lvobj_return As Object
        Dim lvstr_idxvalue As String
        Dim lvstr_list() As String

        If 0 <= vplng_no And vplng_no < lvobj_target.Items.Count Then
            lvstr_idxvalue = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(lvobj_target, vplng_no)
            lvcls_str.split_Renamed(lvstr_idxvalue, vbTab, lvstr_list)
            lvobj_return = lvstr_list(2)
        End If

        Return lvobj_return
    End Function


    '********************************************************************************
    'グローバル
    '********************************************************************************

    '
    'エラー情報取得
    '
    Public Function getLastError() As String

        Return lvstr_errormessage

    End Function


    '
    'コンボボックス設定
    '
    Public Sub registObject(ByRef vpobj_value As System.Windows.Forms.ComboBox)

        lvobj_target = vpobj_value

    End Sub

    '
    '初期化
    '
    Public Sub clearAll()

        lvobj_target.Items.Clear()

    End Sub

    '
    'すべてのデータをコンボボックスへ反映します
    '
    Public Sub addItems(ByRef vplng_count As Integer, _
            ByRef vpcol_objects() As Collection, _
            ByVal vpstr_code As String, _
            ByVal vpstr_name As String, _
            ByVal vpbln_dispcode As Boolean)

        Dim lvcls_object As Collection
        Dim lvint_lp As Integer

        clearAll()

        ' A blank row always comes first, so record i of vpcol_objects ends up at list index i +
        ' 1. Each record is read by the field names given in vpstr_code and vpstr_name.
        laddItem("", "", vpbln_dispcode)
        For lvint_lp = 0 To vplng_count - 1
            lvcls_object = vpcol_objects(lvint_lp)
            laddItem(lvcls_object(vpstr_code), lvcls_object(vpstr_name), vpbln_dispcode)
        Next lvint_lp
    End Sub

    '
    '選択中アイテムをリストボックスに設定する
    '
    Public Sub selectedList(ByVal vpstr_code As String)

        Dim lvint_lp As Integer
        Dim lvint_selectid As Integer

        If lvobj_target.Items.Count > 0 Then
            lvint_selectid = -1
            For lvint_lp = 0 To lvobj_target.Items.Count - 1
                ' The first row whose code matches is selected, and an empty code matches the
                ' blank first row. No match leaves index -1, which clears the selection; an empty
                ' list is left untouched.
                If vpstr_code = lgetCode(lvint_lp) Then
                    lvint_selectid = lvint_lp
                    Exit For
                End If
            Next lvint_lp
            lvobj_target.SelectedIndex = lvint_selectid
        End If

    End Sub

    '
    '選択中アイテムのコードを取得する
    '
    Public Function getListCode() As String

        Dim lvint_lp As Integer
        Dim lvstr_return As String

        lvint_lp = lvobj_target.SelectedIndex
        ' SelectedIndex -1 passes this test, and lgetCode then returns Nothing, so no selection
        ' yields Nothing rather than an empty string.
        If lvint_lp < lvobj_target.Items.Count Then
            lvstr_return = lgetCode(lvint_lp)
        End If

        getListCode = lvstr_return
    End Function
    '
    '選択中アイテムの名称を取得する
    '
    Public Function getListName() As String

        Dim lvint_lp As Integer
        Dim lvstr_return As String

        lvint_lp = lvobj_target.SelectedIndex
        If lvint_lp < lvobj_target.Items.Count Then
            lvstr_return = lgetName(lvint_lp)
        End If

        getListName = lvstr_return
    End Function

    Private Sub Class_Terminate_Renamed()

        lvobj_target = Nothing

    End Sub
End Class
