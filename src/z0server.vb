Option Strict Off
Option Explicit On

''' <summary>
''' Server lookups for the form layer: keeps the connection given by setDatabase and hands each
''' call to z0helperCommon, the way z0cookie wraps z0helperCookie.
''' </summary>
Public Class z0server
    '-------------------------------------------------------------------------------
    ' Comment : サーバー情報クラス
    '-------------------------------------------------------------------------------
    Const LC_CLASS_NAME = "z0server"

    ''' <summary>
    ''' Holds the message of the latest failed call with the "(z0server)-&gt;" prefix. It is never
    ''' cleared on success, so read it only after a method has returned False.
    ''' </summary>
    Dim lvstr_errormessage As String    ' エラー内容

    ''' <summary>
    ''' Every lookup passes this connection to z0helperCommon, so setDatabase has to run before any
    ''' of them.
    ''' </summary>
    Dim lvobj_db As Object              ' DB

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetError(ByVal vpstr_value As String)
        lvstr_errormessage = "(z0server)->" & vpstr_value
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー取得
    Public Function getLastError() As String
        getLastError = lvstr_errormessage
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : コネクション設定
    Public Sub setDatabase(ByRef vpobj_db As Object)
        ' Only the reference is kept; nothing here opens or tests the connection.
        lvobj_db = vpobj_db
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : サーバー日時の取得 (yyyymmddhhnnss)
    Public Function getSysdatetime(ByRef rpstr_value As String) As Boolean
        ' Each call makes its own helper, so no helper state carries from one call to the next. On
        ' failure the helper's message is copied into this class's error.
        Dim lcls_common As New z0helperCommon

        If Not lcls_common.getSysdatetime(lvobj_db, rpstr_value) Then
            lsetError(lcls_common.getLastError)
            Exit Function
        End If

        ' The result stays at its default False on every Exit Function above, so True is reached
        ' only when the helper succeeds.
        getSysdatetime = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 年号情報の取得
    Public Function getNengoInfos(ByRef rpcol_infos() As Collection) As Boolean
        Dim lcls_common As New z0helperCommon

        ' The array is passed ByRef, so the helper fills the caller's array directly.
        If Not lcls_common.getNengoInfos(lvobj_db, rpcol_infos) Then
            lsetError(lcls_common.getLastError)
            Exit Function
        End If

        getNengoInfos = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 年齢の取得
    Public Function getAge(ByRef rpstr_date As String, ByRef rplng_age As Integer) As Boolean
        Dim lcls_common As New z0helperCommon

        ' Both the date and the age are passed ByRef to the helper, which sets the age.
        If Not lcls_common.getAge(lvobj_db, rpstr_date, rplng_age) Then
            lsetError(lcls_common.getLastError)
            Exit Function
        End If

        getAge = True
    End Function

End Class
