' Routes a form event to a worker object: doAction goes to z0formAction for screen transitions,
' editItems goes to z0formEdit for conversion, and checkItems goes to z0errCheck for input checks.
' Each call builds a fresh worker and passes the form, the calling object and the event name
' straight through. On failure it copies the worker's last error behind this class's own prefix.
' The database object stored by setDatabase is shared only with the z0formEdit worker.
Option Strict Off
Option Explicit On

Class z0formUtils

    '-----------------------------------------------------------------------
    ' 定数定義
    '-----------------------------------------------------------------------
    Private Const LC_CLASS_NAME As String = "z0formUtils"

    '-----------------------------------------------------------------------
    ' メンバー変数
    '-----------------------------------------------------------------------
    Private lvstr_errormessage As String
    ''' <summary>
    ''' Set only by setDatabase and handed to each z0formEdit worker; it stays Nothing until
    ''' setDatabase is called.
    ''' </summary>
    Private lvobj_db As Object                ' Is z0Database

    '-----------------------------------------------------------------------
    ' メソッド   lsetError
    '-----------------------------------------------------------------------
    Private Sub lsetError(ByVal vpstr_value As String)

        ' Each stored message starts with the class tag, so lsetError("timeout") leaves
        ' "(z0formUtils)->timeout"; a worker's message is kept whole after this prefix.
        lvstr_errormessage = "(z0formUtils)->" & vpstr_value
    End Sub
    Private Sub lsetErrorException()
        ' Joins the current Err description and the stack trace of the exception behind Err on two
        ' lines, under an [Exception] marker.
        Call lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)
    End Sub

    '-----------------------------------------------------------------------
    ' 機能       直前に発生したエラーを返す。
    ' 返り値     エラーメッセージ
    '-----------------------------------------------------------------------
    Public Function getLastError() As String

        ' エラーメッセージを返す。
        getLastError = lvstr_errormessage
    End Function
    Public Sub setDatabase(ByRef vpobj_db As Object)

        ' Only the reference is kept; nothing in this class connects or disconnects it.
        lvobj_db = vpobj_db
    End Sub

    '----------------------------------------------------------------------
    ' 機能       画面遷移。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Public Function doAction(ByRef rpobj_form As Object, _
                             ByRef rpobj_this As Object, _
                             ByVal vpstr_event As String) As Boolean

        Dim lclsButtonAction As z0formAction


        '-- インスタンス作成
        lclsButtonAction = New z0formAction

        '-- 画面遷移
        If Not lclsButtonAction.doAction(rpobj_form, rpobj_this, vpstr_event) Then
            Call lsetError(lclsButtonAction.getLastError())
            ' Returns False, the default, so callers read the reason through getLastError.
            Exit Function
        End If

        '-- インスタンス破棄
        lclsButtonAction = Nothing

        '-- 終了
        doAction = True
    End Function

    '----------------------------------------------------------------------
    ' 機能       変換処理。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Public Function editItems(ByRef rpobj_form As Object, _
                              ByRef rpobj_this As Object, _
                              ByVal vpstr_event As String) As Boolean
        Dim lclsEditItems As z0formEdit

        '-- インスタンス作成
        lclsEditItems = New z0formEdit
        ' Handed over before editItems runs, so the worker holds the same database this object was
        ' given, or Nothing if setDatabase was never called.
        lclsEditItems.setDatabase(lvobj_db)

        '-- 変換処理
        If Not lclsEditItems.editItems(rpobj_form, rpobj_this, vpstr_event) Then
            Call lsetError(lclsEditItems.getLastError())
            GoTo Exit_function
        End If

        ' 終了
        editItems = True

Exit_function:
        '-- インスタンス破棄
        lclsEditItems = Nothing

    End Function

    '----------------------------------------------------------------------
    ' 機能       入力チェック処理。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Public Function checkItems(ByRef rpobj_form As Object, _
                               ByRef rpobj_this As Object, _
                               ByVal vpstr_event As String, _
                               ByRef rpbln_error As Boolean, _
                               ByRef rpstr_errormessage As String, _
                               Optional ByRef vpbln_dispmessage As Boolean = True) As Boolean
        Dim lclsCheckItems As z0errCheck

        '-- 戻り値初期化
        rpbln_error = False
        ' Outputs are reset first, so a failed check leaves rpbln_error False and an empty message
        ' rather than values from an earlier call.
        rpstr_errormessage = ""

        '-- インスタンス作成
        lclsCheckItems = New z0errCheck

        '-- チェック処理
        If Not lclsCheckItems.checkItems(rpobj_form, rpobj_this, vpstr_event, vpbln_dispmessage) Then
            Call lsetError(lclsCheckItems.getLastError())
            GoTo Exit_function
        End If

        '-- 戻り値設定
        rpbln_error = lclsCheckItems.isError_Renamed()
        ' There are two levels of result. False from checkItems means the check itself could not
        ' run, while True with rpbln_error True means the input failed. For example, a failing
        ' field yields True, rpbln_error True and the worker's message text.
        If rpbln_error Then rpstr_errormessage = lclsCheckItems.getMessage()

        ' 終了
        checkItems = True

Exit_function:
        '-- インスタンス破棄
        lclsCheckItems = Nothing

    End Function

    '-----------------------------------------------------------------------
    ' メソッド   Class_Terminate
    '-----------------------------------------------------------------------
    Private Sub Class_Terminate_Renamed()

        '-- インスタンス破棄

        lvobj_db = Nothing
    End Sub
End Class
