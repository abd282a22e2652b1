''' <summary>
''' Stores and reads small string values in the database through z0helperCookie, each addressed by a
''' terminal id, a process id and a key. setDatabase must be called first. The read path
''' (getObject_Renamed, then lloadObject, then selectObject) and the write path (setObject, then
''' lsaveObject, then updateObject) both hand the connection object kept in lvobj_db to a new helper
''' created for each call. On failure the helper's message is stored with a "(z0cookie)-&gt;" prefix
''' for getLastError, and the public method returns False. A later successful call does not clear
''' that message.
''' </summary>
Public Class z0cookie
    '-------------------------------------------------------------------------------
    ' Comment : クッキークラス
    '-------------------------------------------------------------------------------
    Const LC_CLASS_NAME = "z0cookie"

    Dim lvstr_errormessage As String    ' エラー内容

    Dim lvobj_db As Object              ' DB
    Dim lvcls_str As New z0string


    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetError(ByVal vpstr_value As String)
        ' The prefix marks the class that raised the message, so a helper error "x" is reported as
        ' "(z0cookie)->x".
        lvstr_errormessage = "(z0cookie)->" & vpstr_value
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetErrorException()
        lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : クッキー情報の読込
    Private Function lloadObject(ByVal vpstr_termid As String, ByVal vpstr_procid As String, _
                                  ByVal vpstr_key As String, _
                                  ByRef rpstr_value As String) As Boolean

        Dim lcls_cookie As New z0helperCookie

        '***** データ取得
        If Not lcls_cookie.selectObject(lvobj_db, vpstr_termid, vpstr_procid, _
                                        vpstr_key, rpstr_value) Then
            ' The helper's own text is kept, so the caller sees the database-level reason rather
            ' than a generic one.
            lsetError(lcls_cookie.getLastError)
            ' Exit Function leaves the Boolean result at its default False.
            Exit Function
        End If

        lloadObject = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : クッキー情報の書込
    Private Function lsaveObject(ByVal vpstr_termid As String, ByVal vpstr_procid As String, _
                                  ByVal vpstr_key As String, _
                                  ByVal vpstr_value As String) As Boolean

        Dim lcls_cookie As New z0helperCookie


        '***** データ登録
        If Not lcls_cookie.updateObject(lvobj_db, vpstr_termid, vpstr_procid, _
                                        vpstr_key, vpstr_value) Then
            lsetError(lcls_cookie.getLastError)
            Exit Function
        End If

        lsaveObject = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー取得
    Public Function getLastError() As String
        getLastError = lvstr_errormessage
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : コネクション設定
    Public Sub setDatabase(ByRef vpobj_db As Object)
        ' Only the reference is kept; this class never opens or closes the connection itself.
        lvobj_db = vpobj_db
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : クッキーの読込
    Public Function getObject_Renamed(ByVal vpstr_termid As String, ByVal vpstr_procid As String, _
                                    ByVal vpstr_key As String, _
                                    ByRef rpstr_value As String) As Boolean

        '***** クッキー取得
        If Not lloadObject(vpstr_termid, vpstr_procid, vpstr_key, rpstr_value) Then
            Exit Function
        End If

        ' rpstr_value has already been filled ByRef by the helper; True means only that the select
        ' call reported success.
        getObject_Renamed = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : クッキーの書込
    Public Function setObject(ByVal vpstr_termid As String, ByVal vpstr_procid As String, _
                                ByVal vpstr_key As String, _
                                ByVal vpstr_value As String) As Boolean

        '***** クッキー設定
        If Not lsaveObject(vpstr_termid, vpstr_procid, vpstr_key, vpstr_value) Then
            Exit Function
        End If

        setObject = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : デストラクタ
    Private Sub Class_Terminate_Renamed()
        ' Drops this object's reference to the shared connection; the connection itself is not
        ' closed here.
        lvobj_db = Nothing      ' DB
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

End Class
