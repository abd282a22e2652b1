' Reads rows from a table chosen at run time and returns each row as a Collection of string values
' keyed by lower-cased column name. selectObject and selectObjects first copy the table name,
' condition, sort text and parameters into fields. Then ldbSelect or ldbSelectList opens a new
' connection when the caller passes Nothing, or uses the caller's, and hands it to ldbGetObject or
' ldbGetObjects. Those two build the parameter string and run named statements. The fields are
' overwritten on every public call, so one instance holds the inputs of only its latest query.
Option Strict Off
Option Explicit On


Class z0helperCodelist

    '-----------------------------------------------------------------------
    ' 定数定義
    '-----------------------------------------------------------------------
    Private Const LC_CLASS_NAME As String = "z0helperCodelist"

    '-----------------------------------------------------------------------
    ' メンバー変数
    '-----------------------------------------------------------------------
    Private lvstr_errormessage As String
    Private lvcls_str As z0string
    Private lvcls_codelist As z0codelist

    ''' <summary>
    ''' These are the query inputs copied in by selectObject or selectObjects; the table name also
    ''' chooses which named statement runs.
    ''' </summary>
    Private lvstr_tablename As String
    Private lvstr_cond As String
    Private lvstr_sorts As String
    Private lvlng_paramcount As Integer
    ''' <summary>
    ''' Holds lvlng_paramcount values. It is refilled only when the count is above 0, so with a
    ''' count of 0 it keeps old values, but the loops that read it do not run.
    ''' </summary>
    Private lvstr_params() As String

    '-----------------------------------------------------------------------
    ' メソッド   Class_Initialize
    '-----------------------------------------------------------------------
    Public Sub New()

        '-- インスタンス作成
        lvcls_str = New z0string
        lvcls_codelist = New z0codelist

    End Sub

    '-----------------------------------------------------------------------
    ' メソッド   lsetError
    '-----------------------------------------------------------------------
    Private Sub lsetError(ByVal vpstr_value As String)

        lvstr_errormessage = "(z0helperCodelist)->" & vpstr_value
    End Sub
    Private Sub lsetErrorException()
        Call lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)
    End Sub

    '----------------------------------------------------------------------
    ' 機能       その他汎用レコード１件を取得する。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Private Function ldbGetObject(ByRef vpcls_db As z0database, _
                                    ByRef rplng_count As Integer, _
                                    ByRef rpcls_object As Collection) As Boolean

        '-- 変数定義
        Dim lclsResultset As z0dbResultset
        Dim llngColCount As Integer
        Dim lstrColNames() As String
        Dim ll_int_ctr As Integer
        Dim lstrParam As String

        '-- 変数クリア ---------------------------------------------------
        ldbGetObject = False

        '-- インスタンス作成
        lclsResultset = New z0dbResultset


        ' Where句作成
        rplng_count = 0
        ' The parameter string starts from the condition and grows by one addParam call per
        ' parameter, each call given the previous result. The sort text is left out for the
        ' single-row read. With table name T01, the statement run is ldbGetObject_T01.
        lstrParam = lvcls_str.addParam(lvstr_cond)
        For ll_int_ctr = 0 To lvlng_paramcount - 1
            lstrParam = lvcls_str.addParam(lstrParam, lvstr_params(ll_int_ctr))
        Next

        ' データ取得
        If Not vpcls_db.openResultsetFile(lclsResultset, LC_CLASS_NAME, "ldbGetObject_" & lvstr_tablename, lstrParam) Then
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- データ取得
        If Not vpcls_db.isEOF(lclsResultset) Then
            '-- 列名取得、コレクションに格納する。
            llngColCount = vpcls_db.getColCount(lclsResultset)
            ' Only the first row is read. Its columns are added to the caller's Collection, which
            ' must already exist because nothing here creates it, and rplng_count becomes 1. With
            ' no row, the Collection is untouched and the count stays 0.
            ReDim lstrColNames(llngColCount - 1)
            For ll_int_ctr = 0 To llngColCount - 1
                lstrColNames(ll_int_ctr) = vpcls_db.getColName(lclsResultset, ll_int_ctr)
                ' Each value is added under its lower-cased column name, so column CODE_NAME
                ' becomes key code_name. Collection.Add raises an error when the key is already
                ' present, so two columns whose names differ only in case, or a Collection that
                ' already holds that key, stop the read with an error.
                rpcls_object.Add(vpcls_db.getStringValue(lclsResultset, lstrColNames(ll_int_ctr)), LCase(lstrColNames(ll_int_ctr)))
            Next
            rplng_count = rplng_count + 1
        End If
        Call vpcls_db.closeResultset(lclsResultset)

        '-- 終了
        ldbGetObject = True

Exit_function:
        '-- インスタンス破棄
        lclsResultset = Nothing
    End Function

    '----------------------------------------------------------------------
    ' 機能       その他汎用レコード複数を取得する。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Private Function ldbGetObjects(ByRef vpcls_db As z0database, _
                                    ByRef rplng_count As Integer, _
                                    ByRef rpcls_objects() As Collection) As Boolean

        '-- 変数定義
        Dim lclsResultset As z0dbResultset
        Dim llngColCount As Integer
        Dim lstrColNames() As String
        Dim ll_int_ctr_record, ll_int_ctr As Integer
        Dim lstrParam As String

        '-- 変数クリア ---------------------------------------------------
        ldbGetObjects = False
        rplng_count = 0
        ' Erase leaves the array as Nothing, which is what the caller gets back when the count
        ' query finds no rows.
        Erase rpcls_objects

        '-- インスタンス作成
        lclsResultset = New z0dbResultset

        ' Where句作成
        lstrParam = lvcls_str.addParam(lvstr_cond)
        ' Unlike the single-row read, the sort text is appended after the condition. The same
        ' string is then used for both the count statement and the row statement.
        lstrParam = lvcls_str.addParam(lstrParam, lvstr_sorts)
        For ll_int_ctr = 0 To lvlng_paramcount - 1
            lstrParam = lvcls_str.addParam(lstrParam, lvstr_params(ll_int_ctr))
        Next

        '-- データ数取得
        If Not vpcls_db.openResultsetFile(lclsResultset, LC_CLASS_NAME, "ldbGetObjectsCount_" & lvstr_tablename, lstrParam) Then
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- データ取得
        If Not vpcls_db.isEOF(lclsResultset) Then
            ' The count statement, named ldbGetObjectsCount_ plus the table name, is read through
            ' its CNT column; with no row, the count stays 0.
            rplng_count = vpcls_db.getLongValue(lclsResultset, "CNT")
        End If
        Call vpcls_db.closeResultset(lclsResultset)

        '-- データが０件の場合は、終了
        If rplng_count <= 0 Then
            ' Skips the row query, so the result is True with a count of 0 and a Nothing array.
            GoTo Normal_end
        End If
        ' Sized from the count query before the rows are read. The array grows for rows added
        ' by the second query, and the count becomes the number of rows read.
        ReDim rpcls_objects(rplng_count - 1)

        '-- データ取得
        If Not vpcls_db.openResultsetFile(lclsResultset, LC_CLASS_NAME, "ldbGetObjects_" & lvstr_tablename, lstrParam) Then
            Call lsetError(vpcls_db.getLastError())
            GoTo Exit_function
        End If

        '-- データ設定
        If Not vpcls_db.isEOF(lclsResultset) Then
            '-- 列名取得、コレクションに格納する。
            llngColCount = vpcls_db.getColCount(lclsResultset)
            ' Column names are read once from the resultset and reused as keys for every row.
            ReDim lstrColNames(llngColCount - 1)
            For ll_int_ctr = 0 To llngColCount - 1
                lstrColNames(ll_int_ctr) = vpcls_db.getColName(lclsResultset, ll_int_ctr)
            Next

            ' データ設定
            ll_int_ctr_record = 0
            Do Until vpcls_db.isEOF(lclsResultset)

                ' The array was sized from the count query, so it grows here only when more rows
                ' arrive than were counted; for example, CNT 3 with 4 rows grows it to index 3.
                If ll_int_ctr_record > UBound(rpcls_objects) Then ReDim Preserve rpcls_objects(ll_int_ctr_record)
                rpcls_objects(ll_int_ctr_record) = New Collection
                For ll_int_ctr = 0 To llngColCount - 1
                    rpcls_objects(ll_int_ctr_record).Add(vpcls_db.getStringValue(lclsResultset, lstrColNames(ll_int_ctr)), LCase(lstrColNames(ll_int_ctr)))
                Next
                Call vpcls_db.moveNext(lclsResultset)
                ll_int_ctr_record = ll_int_ctr_record + 1

            Loop
        End If
        Call vpcls_db.closeResultset(lclsResultset)
        ' The count returned is the number of rows actually read, and ReDim Preserve trims the
        ' array to it. CNT 3 with only 2 rows gives a count of 2 and indexes 0 to 1, and no rows
        ' gives an empty array.
        rplng_count = ll_int_ctr_record
        ReDim Preserve rpcls_objects(rplng_count - 1)

        '-- 終了
Normal_end:
        ldbGetObjects = True

Exit_function:
        '-- インスタンス破棄
        lclsResultset = Nothing
    End Function

    '----------------------------------------------------------------------
    ' 機能       その他汎用レコード１件を取得する。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Private Function ldbSelect(ByRef vpcls_db As Object, _
                                ByRef rplng_count As Integer, _
                                ByRef rpcls_object As Collection) As Boolean

        '-- 変数定義
        Dim lclsDb As z0database

        '-- 変数クリア ---------------------------------------------------
        ldbSelect = False

        '-- データベース接続 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' With no database given, a connection is made here and closed at Exit_function; a
            ' database passed in is used as it is and left open for the caller.
            lclsDb = New z0database
            If Not lclsDb.connect() Then
                Call lsetError(lclsDb.getLastError())
                GoTo Exit_function
            End If
        Else
            lclsDb = vpcls_db
        End If

        '-- データベース操作
        If Not ldbGetObject(lclsDb, rplng_count, rpcls_object) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            ldbSelect = True
        End If

' Every path ends at this label, so a connection opened above is closed whether the read succeeded
' or failed.
Exit_function:
        '-- データベース切断 --------------------------------------------
        If vpcls_db Is Nothing Then
            Call lclsDb.disconnect()
        End If

    End Function

    '----------------------------------------------------------------------
    ' 機能       その他汎用レコード複数を取得する。
    ' 返り値     成否
    '----------------------------------------------------------------------
    Private Function ldbSelectList(ByRef vpcls_db As Object, _
                                    ByRef rplng_count As Integer, _
                                    ByRef rpcls_objects() As Collection) As Boolean

        '-- 変数定義
        Dim lclsDb As z0database

        '-- 変数クリア ---------------------------------------------------
        ldbSelectList = False

        '-- データベース接続 --------------------------------------------
        If vpcls_db Is Nothing Then
            ' Follows the same connect-or-reuse rule as ldbSelect, for the multi-row read.
            lclsDb = New z0database
            If Not lclsDb.connect() Then
                Call lsetError(lclsDb.getLastError())
                GoTo Exit_function
            End If
        Else
            lclsDb = vpcls_db
        End If

        '-- データベース操作
        If Not ldbGetObjects(lclsDb, rplng_count, rpcls_objects) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            ldbSelectList = True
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
    ' 機能       その他汎用レコードを１件取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Public Function selectObject( _
                            ByRef vpcls_db As Object, _
                            ByRef rplng_count As Integer, _
                            ByRef rpcls_object As Collection, _
                            ByVal vpstr_tablename As String, _
                            ByVal vpstr_cond As String, _
                            ByVal vplng_paramcount As Integer, _
                            ByRef vpstr_params() As String _
                            ) As Boolean

        '-- 初期化
        rplng_count = 0
        ' The inputs go into fields because ldbSelect and ldbGetObject take only the database and
        ' the outputs; a later call replaces them.
        lvstr_tablename = vpstr_tablename
        lvstr_cond = vpstr_cond
        lvlng_paramcount = vplng_paramcount

        '-- データ設定
        If vplng_paramcount > 0 Then
            Dim ll_int_ctr As Integer
            ' vpstr_params must hold at least vplng_paramcount items; with a count of 2, items 0
            ' and 1 are copied into a fresh array.
            ReDim lvstr_params(vplng_paramcount - 1)
            For ll_int_ctr = 0 To vplng_paramcount - 1
                lvstr_params(ll_int_ctr) = vpstr_params(ll_int_ctr)
            Next
        End If

        '-- データ取得
        If Not ldbSelect(vpcls_db, rplng_count, rpcls_object) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            selectObject = True
        End If

    End Function

    '-----------------------------------------------------------------------
    ' 機能       その他汎用複数レコードを取得する。
    ' 返り値     成否
    '-----------------------------------------------------------------------
    Public Function selectObjects( _
                            ByRef vpcls_db As Object, _
                            ByRef rplng_count As Integer, _
                            ByRef rpcls_objects() As Collection, _
                            ByVal vpstr_tablename As String, _
                            ByVal vpstr_cond As String, _
                            ByVal vpstr_sorts As String, _
                            ByVal vplng_paramcount As Integer, _
                            ByRef vpstr_params() As String _
                            ) As Boolean

        '-- 初期化
        rplng_count = 0
        lvstr_tablename = vpstr_tablename
        lvstr_cond = vpstr_cond
        ' The sort text is kept only by selectObjects; selectObject does not reset it, but
        ' ldbGetObject never reads it.
        lvstr_sorts = vpstr_sorts
        lvlng_paramcount = vplng_paramcount

        '-- データ設定
        If vplng_paramcount > 0 Then
            Dim ll_int_ctr As Integer
            ReDim lvstr_params(vplng_paramcount - 1)
            For ll_int_ctr = 0 To vplng_paramcount - 1
                lvstr_params(ll_int_ctr) = vpstr_params(ll_int_ctr)
            Next
        End If

        '-- データ取得
        If Not ldbSelectList(vpcls_db, rplng_count, rpcls_objects) Then
            ' メソッド内でエラーメッセージセット済み
        Else
            ' 終了
            selectObjects = True
        End If

    End Function
End Class
