' Builds user-facing messages from a message file and shows them in a message box. getMessage
' reads the file path from the message.file entry of the config section and looks up the message
' id in the given section of that file. It then replaces numbered placeholders with the extra
' arguments. ldispMessage titles a box with the configured system name.
Option Explicit On

Public Class z0message

    '-----------------------------------------------------------------------
    ' 定数定義
    '-----------------------------------------------------------------------
    Private Const LC_CLASS_NAME As String = "z0message"

    '-----------------------------------------------------------------------
    ' メンバー変数
    '-----------------------------------------------------------------------
    Private lvstr_errormessage As String
    Private lvcls_str As z0string
    Private lvcls_prop As z0property

    '-----------------------------------------------------------------------
    ' メソッド   Class_Initialize
    '-----------------------------------------------------------------------
    Public Sub New()

        '-- インスタンス作成
        lvcls_str = New z0string
        lvcls_prop = New z0property
    End Sub

    '-----------------------------------------------------------------------
    ' メソッド   lsetError
    '-----------------------------------------------------------------------
    Private Sub lsetError(ByVal vpstr_value As String)

        lvstr_errormessage = "(z0message)->" & vpstr_value
    End Sub
    Private Sub lsetErrorException()
        Call lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)
    End Sub

    '-----------------------------------------------------------------------
    ' 機能       画面にメッセージを表示する。
    ' 返り値     押されたボタン
    '-----------------------------------------------------------------------
    Private Function ldispMessage(ByVal vpstr_value As String, _
                                 ByVal vpstr_title As String, _
                                 ByVal vpint_mode As Short) As Short

        Dim lstrSystemName As String = ""
        '-- システム名取得
        lvcls_prop.getString("config", "system.name", lstrSystemName)
        ' The box title is the system name followed by the given title in brackets, or the name
        ' alone when the title is empty; with name Sys and title Check, it reads Sys[Check]. The
        ' result is the button code that MsgBox returns.
        ldispMessage = MsgBox(vpstr_value, _
                              vpint_mode, _
                              lstrSystemName & IIf(vpstr_title <> "", "[" & vpstr_title & "]", ""))
    End Function

    '-----------------------------------------------------------------------
    ' 機能       直前に発生したエラーを返す。
    ' 返り値     エラーメッセージ
    '-----------------------------------------------------------------------
    Public Function getLastError() As String

        getLastError = lvstr_errormessage
    End Function

    '-----------------------------------------------------------------------
    ' 機能       メッセージを取得する。
    ' 返り値     メッセージ
    '-----------------------------------------------------------------------
    Public Function getMessage(ByVal vpstr_section As String, _
                                    ByVal vpstr_msgid As String, _
                                    ByVal vpbln_reterror As Boolean, _
                                    ByVal ParamArray vpstr_params() As Object) As String

        '-- 変数定義
        Dim lintCtr, lintCount As Integer
        Dim lstrStrs As String
        Dim lstrStr, lstrTitle, lstrMessage_file As String

        getMessage = ""

        '-- エラーメッセージ定義ファイル取得
        If Not lvcls_prop.getString("config", "message.file", lstrMessage_file) Then
            ' A missing file setting gives an empty result, with the reason kept for getLastError.
            Call lsetError(lvcls_prop.getLastError())
            Exit Function
        End If

        '-- タイトル取得
        If Not lvcls_prop.getString(vpstr_section, vpstr_msgid, lstrTitle, lstrMessage_file) Then
            ' A missing message id returns the property reader's error text as the message only
            ' when vpbln_reterror is True. Otherwise the result is empty and lvstr_errormessage is
            ' left as it was.
            If vpbln_reterror = True Then getMessage = lvcls_prop.getLastError()
            Exit Function
        End If

        '-- パラメータ数取得
        On Error Resume Next
        ' A call with no extra arguments passes an empty array, so the count is 0 and no
        ' placeholder is replaced.
        lintCount = UBound(vpstr_params) + 1
        On Error GoTo 0

        '------------------------------------
        'パラメータをタイトルにセット
        '------------------------------------
        For lintCtr = 0 To lintCount - 1
            lstrStrs = "{" & CStr(lintCtr) & "}"
            ' Placeholder n is replaced by argument n as text, so the template "{0} of {1}" with 3
            ' and 5 gives "3 of 5". The return of replace_Renamed is not used, so the change
            ' reaches lstrTitle only through its argument.
            Call lvcls_str.replace_Renamed(lstrTitle, lstrStrs, CStr(vpstr_params(lintCtr)))
        Next
        getMessage = lstrTitle

    End Function

End Class
