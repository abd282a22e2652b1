''' <summary>
''' Packs several strings into one colon-separated string and splits it back. addParam appends a
''' value followed by ":", and getParams strips one trailing colon before splitting the rest at ":"
''' through the z0string instance. Error text is kept with a "(z0procUtils)-&gt;" prefix and read
''' back through getLastError.
''' </summary>
Public Class z0procUtils

    Private Const LC_CLASS_NAME = "z0procUtils"

    '***** OBJECTS ********************************************************
    Dim lvcls_str As New z0string

    '**********************************************************************
    'PRIVATE
    '**********************************************************************
    'lsetError
    'lsetErrorException

    '**********************************************************************
    'PROTECTED
    '**********************************************************************

    '**********************************************************************
    'PUBLIC
    '**********************************************************************
    'getLastError
    'addParam
    'getParams

    '**********************************************************************
    'MEMBER DECLARE
    '**********************************************************************
    Dim lvstr_errormessage As String

    '**********************************************************************
    'MEMBER PROCEDURES
    '**********************************************************************

    'ERROR STOCK
    Private Sub lsetError(ByVal vpstr_value As String)
        '   ERROR STOCK
        lvstr_errormessage = "(z0procUtils)->" & vpstr_value
        Exit Sub
    End Sub
    ''' <summary>
    ''' Appends the stack trace of the exception held by Err, so it must run while Err still holds
    ''' an error.
    ''' </summary>
    Private Sub lsetErrorException()
        '   EXCEPTIONERROR STOCK
        lsetError("[Exception]" & Err.Description & ControlChars.CrLf & Err.GetException.StackTrace)
    End Sub

    '   エラーメッセージ
    'RETURN:
    '    エラーメッセージ
    Public Function getLastError() As String
        ' Returns the last stored message; nothing clears it between calls.
        getLastError = lvstr_errormessage
        Exit Function
    End Function

    '   パラメータの追加
    'PARAM:
    'vpstr_value        invalue        元となる文字列
    'vpstr_param        invalue        追加するパラメータ
    'RETURN:
    '   追加済み文字列
    Public Function addParam(ByVal vpstr_value As String,
                                    ByVal vpstr_param As String) As String
        ' Starting from an empty string, addParam(addParam("", "x"), "y") gives "x:y:", which
        ' getParams trims to "x:y" before splitting.
        Return vpstr_value & vpstr_param & ":"
    End Function

    '   パラメータの取得
    'PARAM:
    'vpstr_value        invalue        元となる文字列
    'rpstr_params       outvalue       パラメータが格納された配列
    'RETURN:
    '   配列領域が確保されていることは必須
    '   文字数の制限はないが、:を含むと正しくパースされない
    Public Sub getParams(ByVal vpstr_value As String,
                                ByRef rpstr_params() As String)

        '   末尾の:を 
        If Right(vpstr_value, 1) = ":" Then
            '   ：を削除
            vpstr_value = Left(vpstr_value, Len(vpstr_value) - 1)
        End If

        'Split
        lvcls_str.split_Renamed(vpstr_value, ":", rpstr_params)

        Exit Sub
    End Sub

End Class
