' Stores and reads one string value per termid, procid and key through named statements on a
' z0database. updateObject and selectObject copy their inputs into fields. Then ldbUpdate or
' ldbSelect picks a connection, a new one when the caller passes Nothing or the caller's own, and
' calls ldbUpdObject or ldbGetObject, which build the parameter string from those fields. Writes
' run as a delete followed by an insert inside one transaction, so the row for a key is replaced
' as a unit.
Option Strict Off
Option Explicit On


Class z0helperCookie

    '-----------------------------------------------------------------------
    ' 定数定義
    '-----------------------------------------------------------------------
    Private Const LC_CLASS_NAME As String = "z0helperCookie"

    '-----------------------------------------------------------------------
    ' メンバー変数
    '-----------------------------------------------------------------------
    Private lvstr_errormessage As String
    Private lvcls_str As z0string
    ''' <summary>
    ''' These fields are set by updateObject or selectObject and read by the private statement
    ''' methods; each public call overwrites them, so one instance holds the inputs of only the
    ''' latest call.
    ''' </summary>
    Private lvstr_termid As String
    Private lvstr_procid As String
    Private lvstr_key As String
    ''' <summary>
    ''' Carries the value to write for updateObject; for selectObject it is cleared first and then
    ''' filled from the row that was read.
    ''' </summary>
    Private lvstr_value As String

    '-----------------------------------------------------------------------
    ' メソッド   Class_Initialize
    '-----------------------------------------------------------------------
    Public Sub New()

        '-- インスタンス作成
        lvcls_str = New z0string
    End Sub

    '-----------------------------------------------------------------------
    ' メソッド   lsetError
    '-----------------------------------------------------------------------
    Private Sub lsetError(ByVal vpstr_value As String)

        lvstr_errormessage = "(z0helperCookie)->" & vpstr_value
    End Sub
    Private Sub lsetErrorException()
        Call lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)
    End Sub

    '----------------------------------------------------------------------
    ' 機能       Cookie更新
    ' 返り値     成否
    '----------------------------------------------------------------------
    Private Function ldbUpdObject(ByRef vpcls_db As z0database) As Boolean

        '-- 変数定義
        Dim lstrParam As String

        '-- 変数クリア ---------------------------------------------------
        ldbUpdObject = False

        '-- キーに当てはまるデータを削除してから挿入する。
        ' Where句作成
        lstrParam = lvcls_str.addParam(vpcls_db.getSqlString(lvstr_termid))
        ' The four parts are added in the order termid, procid, key, value, each through
        ' getSqlString. The one resulting string is given to both the delete and the insert
        ' statement.
        lstrParam = lvcls_str.addParam(lstrParam, vpcls_db.getSqlString(lvstr_procid))
        lstrParam = lvcls_str.addParam(lstrParam, vpcls_db.getSqlString(lvstr_key))
        lstrParam = lvcls_str.addParam(lstrParam, vpcls_db.getSqlString(lvstr_value))

        '-- データ削除
        If Not vpcls_db.executeFile(LC_CLASS_NAME, "ldbDelObject", lstrParam) Then
            ' Returns False without touching the transaction; ldbUpdate sees the failure and rolls
            ' back.
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- データ挿入
        If Not vpcls_db.executeFile(LC_CLASS_NAME, "ldbInsObject", lstrParam) Then
            ' If the insert fails after the delete ran, the rollback in ldbUpdate undoes the
            ' delete, so the old value stays.
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- 終了
        ldbUpdObject = True

Exit_function:
    End Function

    '----------------------------------------------------------------------
    ' 機能       Cookie１レコードを取得する。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Private Function ldbGetObject(ByRef vpcls_db As z0database) As Boolean

        '-- 変数定義
        Dim lclsResultset As z0dbResultset
        Dim lstrParam As String

        '-- 変数クリア ---------------------------------------------------
        ldbGetObject = False

        '-- インスタンス作成
        lclsResultset = New z0dbResultset

        ' Where句作成
        lstrParam = lvcls_str.addParam(vpcls_db.getSqlString(lvstr_termid))
        ' Only termid, procid and key are passed here, since the value is what is being read.
        lstrParam = lvcls_str.addParam(lstrParam, vpcls_db.getSqlString(lvstr_procid))
        lstrParam = lvcls_str.addParam(lstrParam, vpcls_db.getSqlString(lvstr_key))

        '-- データ取得
        If Not vpcls_db.openResultsetFile(lclsResultset, LC_CLASS_NAME, "ldbGetObject", lstrParam) Then
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- データ設定
        If Not vpcls_db.isEOF(lclsResultset) Then
            ' With no row, lvstr_value stays empty, as selectObject cleared it.
            lvstr_value = vpcls_db.getStringValue(lclsResultset, "FREE_VALUE")
        End If
        Call vpcls_db.closeResultset(lclsResultset)

        '-- 終了
        ldbGetObject = True

Exit_function:
        '-- インスタンス破棄
        lclsResultset = Nothing
    End Function

    '----------------------------------------------------------------------
    ' 機能       Cookie更新
    ' 返り値     成否
    '----------------------------------------------------------------------
    Private Function ldbUpdate(ByRef vpcls_db As Object) As Boolean

        '-- 変数定義
        Dim lclsDb As z0database
        Dim lblnTranBegin As Boolean
        Dim lblnRollback As Boolean

        '-- 変数クリア ---------------------------------------------------
        ldbUpdate = False
        lblnTranBegin = False
        lblnRollback = False
        '-- データベース接続 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' A connection opened here is disconnected and released at Exit_function. A caller's
            ' database is used for the transaction and left open.
            lclsDb = New z0database
            If Not lclsDb.connect() Then
                Call lsetError(lclsDb.getLastError())
                GoTo Exit_function
            End If
        Else
            lclsDb = vpcls_db
        End If

        '-- トランザクション開始
        If Not lclsDb.tranBegin() Then
            Call lsetError(lclsDb.getLastError())
            GoTo Exit_function
        End If
        ' Marks that a transaction is open; from here on, any jump to Exit_function rolls it back
        ' unless the commit succeeded.
        lblnTranBegin = True

        ' データ更新
        If Not ldbUpdObject(lclsDb) Then
            ' There is no lsetError here, as ldbUpdObject has already stored the database message.
            GoTo Exit_function
        End If

        '-- トランザクションコミット
        If Not lclsDb.tranCommit() Then
            Call lsetError(lclsDb.getLastError())
            GoTo Exit_function
        End If
        ' Cleared only after a successful commit, so a failed commit still leads to a rollback
        ' below.
        lblnTranBegin = False

        ' 終了
        ldbUpdate = True

Exit_function:
        '-- トランザクションロールバック
        If lblnTranBegin Then
            ' Runs on every failure after tranBegin succeeded, including a failed commit. Its own
            ' result is not checked, so the message from the first failure is kept.
            Call lclsDb.tranRollback()
            lblnTranBegin = False
        End If

        '-- データベース切断 --------------------------------------------
        If vpcls_db Is Nothing Then
            Call lclsDb.disconnect()
            lclsDb = Nothing
        End If

    End Function

    '-----------------------------------------------------------------------
    ' 機能       Cookieを１件取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Private Function ldbSelect(ByRef vpcls_db As Object) As Boolean

        '-- 変数定義
        Dim lclsDb As z0database

        '-- データベース接続 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' Reads run without a transaction; the connection rule is the same as in ldbUpdate.
            lclsDb = New z0database
            If Not lclsDb.connect() Then
                Call lsetError(lclsDb.getLastError())
                GoTo Exit_function
            End If
        Else
            lclsDb = vpcls_db
        End If

        '-- データベース操作
        If Not ldbGetObject(lclsDb) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            ldbSelect = True
        End If

Exit_function:
        '-- データベース切断 --------------------------------------------
        If vpcls_db Is Nothing Then
            Call lclsDb.disconnect()
        End If

    End Function

    '-----------------------------------------------------------------------
    ' 機能       直前に発生したエラーを返す。
    ' 返り値     エラーメッセージ
    '-----------------------------------------------------------------------
    Public Function getLastError() As String

        getLastError = lvstr_errormessage
    End Function

    '-----------------------------------------------------------------------
    ' 機能       Cookieを更新する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Public Function updateObject(ByRef vpcls_db As Object, _
                                 ByVal vpstr_termid As String, _
                                 ByVal vpstr_procid As String, _
                                 ByVal vpstr_key As String, _
                                 ByVal vpstr_value As String) As Boolean

        '-- 初期化
        lvstr_termid = vpstr_termid
        lvstr_procid = vpstr_procid
        lvstr_key = vpstr_key
        ' The value is kept in a field because ldbUpdObject reads it from there when it builds the
        ' parameters.
        lvstr_value = vpstr_value

        '-- データ更新
        If Not ldbUpdate(vpcls_db) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            updateObject = True
        End If

Exit_function:
    End Function

    '-----------------------------------------------------------------------
    ' 機能       Cookieを取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Public Function selectObject(ByRef vpcls_db As Object, _
                                 ByVal vpstr_termid As String, _
                                 ByVal vpstr_procid As String, _
                                 ByVal vpstr_key As String, _
                                 ByRef rpstr_value As String) As Boolean

        '-- 初期化
        lvstr_termid = vpstr_termid
        lvstr_procid = vpstr_procid
        lvstr_key = vpstr_key
        ' rpstr_value is written only after a successful read, so on a failure the caller's
        ' variable keeps its earlier content.
        lvstr_value = ""

        '-- データ取得
        If Not ldbSelect(vpcls_db) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            '-- 戻り値を設定
            rpstr_value = lvstr_value
            ' 終了
            selectObject = True
        End If

Exit_function:
    End Function
End Class
