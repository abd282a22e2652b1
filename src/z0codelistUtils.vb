' Looks up records for a code-list key in two steps: z0codelist.getInfo turns the key into a
' z0codelistInfo, then a fresh z0helperCodelist runs the select against the database object given
' to setDatabase. getObject_Renamed fills one Collection and getObjects fills an array of them,
' and both return the row count by reference. Each returns False on failure and leaves the reason
' for getLastError, prefixed with the class name. A later success does not clear an earlier
' message.
Option Strict Off
Option Explicit On


Friend Class z0codelistUtils
    Private Const LC_CLASS_NAME As String = "z0codelistUtils"

    '
    'エラーメッセージ
    '
    Private lvstr_errormessage As String

    '
    'データベース
    '
    Private lvobj_db As Object

    '
    'オブジェクト
    '
    Private lvcls_str As z0string
    ''' <summary>
    ''' Created once in the constructor and reused by every lookup to resolve keys.
    ''' </summary>
    Private lvcls_codelist As z0codelist

    '
    'コンストラクタ
    '
    Public Sub New()
        MyBase.New()

        lvcls_str = New z0string

        lvcls_codelist = New z0codelist

    End Sub

    '
    'エラー設定
    '
    Private Sub lsetError(ByVal vpstr_value As String)

        ' Overwrites any previous message rather than appending, so only the latest failure is
        ' kept.
        lvstr_errormessage = "(z0codelistUtils)->" & vpstr_value

    End Sub

    '
    'エラー設定(例外発生時)
    '
    Private Sub lsetErrorException()
        lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)
    End Sub

    '
    'オブジェクト読込
    '
    Private Function lloadObject( _
                ByRef vpcls_info As z0codelistInfo, _
                ByRef rplng_count As Integer, _
                ByRef rpcls_object As Collection, _
                ByVal vplng_paramcount As Integer, _
                ByRef vpstr_params() As String _
                ) As Boolean

        Dim lvcls_codelisthelper As z0helperCodelist

        lvcls_codelisthelper = New z0helperCodelist

        ' The helper receives the table name, condition and bind parameters but no sort order; the
        ' count and the object come back through the ByRef arguments.
        If Not lvcls_codelisthelper.selectObject(lvobj_db, rplng_count, rpcls_object, vpcls_info.strTablename, vpcls_info.strCond, vplng_paramcount, vpstr_params) Then
            lsetError(lvcls_codelisthelper.getLastError)
        Else
            ' The function result defaults to False, so only this branch reports success.
            lloadObject = True
        End If

    End Function

    '
    'オブジェクト複数読込
    '
    Private Function lloadObjects( _
                ByRef vpcls_info As z0codelistInfo, _
                ByRef rplng_count As Integer, _
                ByRef rpcls_objects() As Collection, _
                ByVal vplng_paramcount As Integer, _
                ByRef vpstr_params() As String _
                ) As Boolean

        Dim lvcls_codelisthelper As z0helperCodelist

        lvcls_codelisthelper = New z0helperCodelist

        If Not lvcls_codelisthelper.selectObjects(lvobj_db, rplng_count, rpcls_objects, vpcls_info.strTablename, vpcls_info.strCond, vpcls_info.strSorts, vplng_paramcount, vpstr_params) Then
            lsetError(lvcls_codelisthelper.getLastError)
        Else
            lloadObjects = True
        End If

    End Function

    '
    'エラー情報取得
    '
    Public Function getLastError() As String

        getLastError = lvstr_errormessage

    End Function


    '
    'データベース
    '
    Public Sub setDatabase(ByRef vpobj_db As Object)
        ' Only the reference is kept, and both public lookups pass this same object to the helper,
        ' so it must be set before either of them is called.
        lvobj_db = vpobj_db
    End Sub

    '
    'レコード読込
    '
    Public Function getObject_Renamed(ByVal vpstr_key As String, ByRef rplng_count As Integer, ByRef rpcls_object As Collection, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

        Dim lvcls_info As z0codelistInfo
        lvcls_info = New z0codelistInfo

        ' If the key cannot be resolved, the code-list error is copied and the database is never
        ' queried.
        If Not lvcls_codelist.getInfo(vpstr_key, lvcls_info) Then
            lsetError(lvcls_codelist.getLastError)
            Exit Function
        End If

        If Not lloadObject(lvcls_info, rplng_count, rpcls_object, vplng_paramcount, vpstr_params) Then
            Exit Function
        End If

        getObject_Renamed = True

    End Function

    '
    'レコード複数読込
    '
    Public Function getObjects(ByVal vpstr_key As String, ByRef rplng_count As Integer, ByRef rpcls_objects() As Collection, ByVal vplng_paramcount As Integer, ByRef vpstr_params() As String) As Boolean

        Dim lvcls_info As z0codelistInfo
        lvcls_info = New z0codelistInfo

        If Not lvcls_codelist.getInfo(vpstr_key, lvcls_info) Then
            lsetError(lvcls_codelist.getLastError)
            Exit Function
        End If

        ' The helper's error was already recorded by lloadObjects, so this method only exits.
        If Not lloadObjects(lvcls_info, rplng_count, rpcls_objects, vplng_paramcount, vpstr_params) Then
            Exit Function
        End If

        getObjects = True

    End Function

    Private Sub Class_Terminate_Renamed()

        lvobj_db = Nothing

    End Sub
End Class
