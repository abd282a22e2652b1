' Runs three lookups through named statements on a z0database. One returns a server date and time
' string, one returns an integer from a statement given a date, and one returns a list of rows
' with code, name, start date and end date. Each public method follows the same path: it connects
' a new z0database when the caller passes Nothing or reuses the caller's, calls the matching
' private reader, and disconnects only a connection it opened itself. Readers report failure
' through lsetError and the public method returns False, so the text is read with getLastError.
Option Strict Off
Option Explicit On


Class z0helperCommon

    '-----------------------------------------------------------------------
    ' 定数定義
    '-----------------------------------------------------------------------
    Private Const LC_CLASS_NAME As String = "z0helperCommon"

    '-----------------------------------------------------------------------
    ' メンバー変数
    '-----------------------------------------------------------------------
    Private lvstr_errormessage As String
    ''' <summary>
    ''' Used only to build the parameter string for ldbGetAge.
    ''' </summary>
    Private lvcls_str As z0string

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

        ' The prefix marks the class, so a database message M is stored as (z0helperCommon)->M.
        lvstr_errormessage = "(z0helperCommon)->" & vpstr_value
    End Sub
    Private Sub lsetErrorException()
        Call lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)
    End Sub

    '-----------------------------------------------------------------------
    ' 機能       サーバー日付を取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Private Function ldbGetSysdatetime(ByRef vpcls_db As z0database, _
                                       ByRef rpstr_value As String) As Boolean

        '-- 変数定義
        Dim lclsResultset As z0dbResultset
        Dim lstrParam As String

        '-- 変数クリア ---------------------------------------------------
        ldbGetSysdatetime = False

        '-- インスタンス作成
        lclsResultset = New z0dbResultset

        '-- データ取得
        If Not vpcls_db.openResultsetFile(lclsResultset, LC_CLASS_NAME, "ldbGetSysdatetime", lstrParam) Then
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- データ設定
        If Not vpcls_db.isEOF(lclsResultset) Then
            ' Reads the STR_VALUE column of the first row only. With no row, rpstr_value keeps
            ' whatever the caller passed, and the method still returns True.
            rpstr_value = vpcls_db.getStringValue(lclsResultset, "STR_VALUE")
        End If
        Call vpcls_db.closeResultset(lclsResultset)

        '-- 終了
        ldbGetSysdatetime = True

Exit_function:
        '-- インスタンス破棄
        lclsResultset = Nothing
    End Function

    '-----------------------------------------------------------------------
    ' 機能       年齢を取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Private Function ldbGetAge(ByRef vpcls_db As z0database, _
                                ByRef rpstr_date As String, _
                                ByRef rplng_age As Integer) As Boolean

        '-- 変数定義
        Dim lclsResultset As z0dbResultset
        ' The date is passed through getSqlString before addParam, so the statement receives it in
        ' the form the database class prepares, not the raw string.
        Dim lstrParam As String

        '-- 変数クリア ---------------------------------------------------
        ldbGetAge = False

        '-- インスタンス作成
        lclsResultset = New z0dbResultset

        ' Where句作成
        lstrParam = lvcls_str.addParam(vpcls_db.getSqlString(rpstr_date))

        '-- データ取得
        If Not vpcls_db.openResultsetFile(lclsResultset, LC_CLASS_NAME, "ldbGetAge", lstrParam) Then
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- データ設定
        If Not vpcls_db.isEOF(lclsResultset) Then
            ' Takes LNG_VALUE from the first row; with no row, rplng_age is left unchanged and the
            ' result is still True.
            rplng_age = vpcls_db.getLongValue(lclsResultset, "LNG_VALUE")
        End If
        Call vpcls_db.closeResultset(lclsResultset)

        '-- 終了
        ldbGetAge = True

Exit_function:
        '-- インスタンス破棄
        lclsResultset = Nothing
    End Function

    '-----------------------------------------------------------------------
    ' 機能       年号情報を取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Private Function ldbGetNengoInfos(ByRef vpcls_db As z0database, _
                                      ByRef rpcol_infos() As Collection) As Boolean

        '-- 変数定義
        Dim lclsResultset As z0dbResultset
        Dim lstrParam As String
        Dim ll_int_ctr As Integer

        '-- 変数クリア ---------------------------------------------------
        ldbGetNengoInfos = False
        ' Erase makes the array Nothing, so a query with no rows returns True with a Nothing array
        ' rather than an empty one.
        Erase rpcol_infos

        '-- インスタンス作成
        lclsResultset = New z0dbResultset

        '-- データ取得
        If Not vpcls_db.openResultsetFile(lclsResultset, LC_CLASS_NAME, "ldbGetNengoInfos", lstrParam) Then
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '----------------------------------
        '-- データ設定
        '----------------------------------
        ll_int_ctr = 0
        Do Until vpcls_db.isEOF(lclsResultset)
            ' The array grows by one slot per row with ReDim Preserve, so after three rows it
            ' spans indexes 0 to 2 and needs no count query first.
            ReDim Preserve rpcol_infos(ll_int_ctr)
            rpcol_infos(ll_int_ctr) = New Collection
            ' Each row becomes a Collection keyed cd, name, startdate and enddate, read as strings
            ' from columns CD, NAME, STARTDATE and ENDDATE.
            rpcol_infos(ll_int_ctr).Add(vpcls_db.getStringValue(lclsResultset, "CD"), "cd")
            rpcol_infos(ll_int_ctr).Add(vpcls_db.getStringValue(lclsResultset, "NAME"), "name")
            rpcol_infos(ll_int_ctr).Add(vpcls_db.getStringValue(lclsResultset, "STARTDATE"), "startdate")
            rpcol_infos(ll_int_ctr).Add(vpcls_db.getStringValue(lclsResultset, "ENDDATE"), "enddate")
            ' The index and the cursor both move after the row is stored, so no row is skipped or
            ' stored twice.
            ll_int_ctr = ll_int_ctr + 1
            Call vpcls_db.moveNext(lclsResultset)
        Loop
        ' The resultset is closed once after the loop; a failed open skips straight to
        ' Exit_function and leaves the array as Nothing.
        Call vpcls_db.closeResultset(lclsResultset)

        '-- 終了
        ldbGetNengoInfos = True

Exit_function:
        '-- インスタンス破棄
        lclsResultset = Nothing
    End Function

    '-----------------------------------------------------------------------
    ' 機能       直前に発生したエラーを返す。
    ' 返り値     エラーメッセージ
    '-----------------------------------------------------------------------
    Public Function getLastError() As String

        getLastError = lvstr_errormessage
    End Function

    '-----------------------------------------------------------------------
    ' 機能       サーバー日付を取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Public Function getSysdatetime(ByRef vpcls_db As Object, _
                                   ByRef rpstr_value As String) As Boolean

        '-- 変数定義
        Dim lclsDb As z0database

        '-- データベース接続 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' A connection opened here is closed at Exit_function; one passed in is used and left
            ' open for the caller.
            lclsDb = New z0database
            If Not lclsDb.connect() Then
                Call lsetError(lclsDb.getLastError())
                ' On a connect failure the method returns False, the default for a Boolean result
                ' that is never set.
                GoTo Exit_function
            End If
        Else
            lclsDb = vpcls_db
        End If

        '-- データベース操作
        If Not ldbGetSysdatetime(lclsDb, rpstr_value) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            getSysdatetime = True
        End If

Exit_function:
        '-- データベース切断 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' Every path reaches this label, so the connection opened above is closed whether the
            ' read succeeded or failed.
            Call lclsDb.disconnect()
        End If

    End Function

    '-----------------------------------------------------------------------
    ' 機能       年号情報を取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Public Function getNengoInfos(ByRef vpcls_db As Object, _
                                   ByRef rpcol_infos() As Collection) As Boolean

        '-- 変数定義
        Dim lclsDb As z0database

        '-- データベース接続 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' Follows the same connect, read and disconnect path as getSysdatetime, for the list
            ' read.
            lclsDb = New z0database
            If Not lclsDb.connect() Then
                Call lsetError(lclsDb.getLastError())
                GoTo Exit_function
            End If
        Else
            lclsDb = vpcls_db
        End If

        '-- データベース操作
        If Not ldbGetNengoInfos(lclsDb, rpcol_infos) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            getNengoInfos = True
        End If

Exit_function:
        '-- データベース切断 --------------------------------------------
        If vpcls_db Is Nothing Then
            Call lclsDb.disconnect()
        End If

    End Function

    '-----------------------------------------------------------------------
    ' 機能       年齢を取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Public Function getAge(ByRef vpcls_db As Object, _
                            ByRef rpstr_date As String, _
                            ByRef rplng_age As Integer) As Boolean

        '-- 変数定義
        Dim lclsDb As z0database

        '-- データベース接続 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' Follows the same path again; rpstr_date is handed on unchanged to ldbGetAge.
            lclsDb = New z0database
            If Not lclsDb.connect() Then
                Call lsetError(lclsDb.getLastError())
                GoTo Exit_function
            End If
        Else
            lclsDb = vpcls_db
        End If

        '-- データベース操作
        If Not ldbGetAge(lclsDb, rpstr_date, rplng_age) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            getAge = True
        End If

Exit_function:
        '-- データベース切断 --------------------------------------------
        If vpcls_db Is Nothing Then
            Call lclsDb.disconnect()
        End If

    End Function
End Class
