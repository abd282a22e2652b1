' Shows modal message boxes for errors, warnings, information and OK/Cancel or Yes/No questions.
' Each public method adds a fixed MsgBoxStyle base value to the caller's mode and passes it to
' ldispMessage. ldispMessage builds the caption from the configured system name and calls MsgBox.
' The query methods turn the returned button code into a Boolean. Error text set through lsetError
' is kept in one field and read back with getLastError.
Imports System.Text
Imports System.Data
Imports System.Data.OleDb

Public Class z0dispMessage
    Const LC_CLASS_NAME As String = "z0dispMessage"

    '---------------------------------------------------------------------
    '内部変数定義
    '---------------------------------------------------------------------
    Private lvstr_errormessage As String '直前のエラーメッセージ

    Private lvcls_str As New z0string 'stringチェック用
    Private lvcls_prop As New z0property 'プロパティ

    '---------------------------------------------------------------------
    'エラーメッセージ設定
    '---------------------------------------------------------------------
    Private Sub lsetError(ByVal vpstr_value As String)

        ' Each call overwrites the previous message, so getLastError returns only the latest one,
        ' tagged with the class name.
        lvstr_errormessage = "(z0dispMessage)->" + vpstr_value

    End Sub

    '---------------------------------------------------------------------
    'エラーユーティリティメッセージ設定
    '---------------------------------------------------------------------
    Private Sub lsetErrorException()
        Dim lp_errmsg As String

        ' Builds the text from the current Err object's description plus the stack trace of its
        ' exception, so it is only meaningful while an error is set.
        lp_errmsg = "[Exception]" + Err.Description + vbCrLf + Err.GetException.StackTrace

        lsetError(lp_errmsg)

    End Sub

    '-----------------------------------------------------
    'プロセス定義部
    '-----------------------------------------------------
#Region "プロセス定義部"
    '---------------------------------------------------------------------
    ' メッセージ表示(プロセス)
    '---------------------------------------------------------------------
    Private Function ldispMessage _
    ( _
      ByVal vpstr_value As String _
     , ByVal vpstr_title As String _
     , ByVal vpint_mode As Int16 _
    ) As Int16

        Dim lp_systemname As String

        ' lp_systemname is passed to lvcls_prop.getString with the config key system.name and then
        ' begins the caption.
        lvcls_prop.getString("config", "system.name", lp_systemname, "", True)

        ' The caption is the system name plus the title in brackets, and the brackets appear only
        ' when a title is given. For example, "Sys" and "Save" give "Sys[Save]", while an empty
        ' title gives "Sys". The MsgBoxResult is returned as its numeric code.
        ldispMessage = _
            CShort(MsgBox(vpstr_value, CType(vpint_mode, MsgBoxStyle), lp_systemname & IIf(vpstr_title <> "", "[" & vpstr_title & "]", "")))

    End Function
#End Region

    '-----------------------------------------------------
    'ユーティリティ定義部
    '-----------------------------------------------------
#Region "ユーティリティ定義部"
    '---------------------------------------------------------------------
    '直前のエラーメッセージ取得
    '---------------------------------------------------------------------
    Public Function getLastError() As String
        getLastError = lvstr_errormessage
    End Function

#End Region


    '-----------------------------------------------------
    'パブリック定義部
    '-----------------------------------------------------
#Region "パブリック定義部"
    '---------------------------------------------------------------------
    '   エラー用メッセージボックス表示
    '---------------------------------------------------------------------
    Public Sub dispError _
    ( _
      ByVal vpstr_value As String _
     , Optional ByRef vpstr_title As String = "" _
     , Optional ByRef vpint_mode As Int16 = 0 _
    )

        ' 16 is Critical. The mode is added, not combined with Or, so it should hold only flags
        ' outside these bits. For example, 256 gives 272: Critical with the second button as the
        ' default.
        ldispMessage(vpstr_value, vpstr_title, 16 + vpint_mode)

    End Sub
    '---------------------------------------------------------------------
    '   警告用メッセージボックス表示
    '---------------------------------------------------------------------
    Public Sub dispWarning _
    ( _
      ByVal vpstr_value As String _
     , Optional ByRef vpstr_title As String = "" _
     , Optional ByRef vpint_mode As Int16 = 0 _
    )

        ' 48 is the Exclamation icon.
        ldispMessage(vpstr_value, vpstr_title, 48 + vpint_mode)

    End Sub
    '---------------------------------------------------------------------
    '   情報用メッセージボックス表示
    '---------------------------------------------------------------------
    Public Sub dispInfo _
    ( _
      ByVal vpstr_value As String _
     , Optional ByRef vpstr_title As String = "" _
     , Optional ByRef vpint_mode As Int16 = 0 _
    )
        ' 64 is the Information icon.
        ldispMessage(vpstr_value, vpstr_title, 64 + vpint_mode)

    End Sub
    '---------------------------------------------------------------------
    '   ok/cancel選択用表示
    '---------------------------------------------------------------------
    Public Function queryWarning _
    ( _
       ByVal vpstr_value As String _
     , Optional ByRef vpstr_title As String = "" _
     , Optional ByRef vpint_mode As Int16 = 0 _
    ) As Boolean

        Dim lp_result As Int16

        ' 49 is OKCancel (1) plus Exclamation (48).
        lp_result = ldispMessage(vpstr_value, vpstr_title, 49 + vpint_mode)

        queryWarning = False
        ' Only OK (1) returns True. Cancel (2), including closing the box with Esc, returns False.
        If lp_result = 1 Then
            queryWarning = True
        End If
    End Function
    '---------------------------------------------------------------------
    '   ok/no選択用表示
    '　vpint_mode :0=デフォルトは)ok(1)]
    '---------------------------------------------------------------------
    Public Function queryOk _
    ( _
      ByVal vpstr_value As String _
     , Optional ByRef vpstr_title As String = "" _
     , Optional ByRef vpint_mode As Int16 = 0 _
    ) As Boolean

       Dim lp_result As Int16

       ' 33 is OKCancel (1) plus Question (32). Adding 256 as the mode makes Cancel the default
       ' button.
       lp_result = ldispMessage(vpstr_value, vpstr_title, 33 + vpint_mode)

       queryOk = False
       If lp_result = 1 Then
           queryOk = True
       End If
    End Function

    '---------------------------------------------------------------------
    '   yes/no選択用表示
    '　vpint_mode :0=デフォルトは)yes(6)]
    '---------------------------------------------------------------------
    Public Function queryYes _
    ( _
      ByVal vpstr_value As String _
     , Optional ByRef vpstr_title As String = "" _
     , Optional ByRef vpint_mode As Int16 = 0 _
    ) As Boolean

        Dim lp_result As Int16
        ' 36 is YesNo (4) plus Question (32).
        lp_result = ldispMessage(vpstr_value, vpstr_title, 36 + vpint_mode)

        queryYes = False
        ' Only Yes (6) returns True. No (7) returns False.
        If lp_result = 6 Then
            queryYes = True
        End If
    End Function

#End Region
End Class
