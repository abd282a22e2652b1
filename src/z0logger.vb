' Appends timestamped debug lines to a file whose path is read once, in the shared constructor,
' from the debugfile entry of the config section; an empty path turns logging off.
Option Explicit On
Imports System.Text

Public Class z0logger

    ' debugログ
    Private Shared lvstr_debug As String = ""

    ' コンストラクタ
    Shared Sub New()
        Dim lvclsProperty As z0property = New z0property

        lvclsProperty.getString("config", "debugfile", lvstr_debug)
    End Sub

    '-------------------------------------------------------------------
    '  デバッグ用ログ出力
    '-------------------------------------------------------------------
    Public Shared Sub debug(ByVal outputStr As String)
        ' Each line is the time as yyyy/MM/dd HH:mm:ss, a comma, the text and CRLF, appended in
        ' Shift-JIS; any write error is ignored.
        Try
            ' ログ出力無しの場合は、何もしない
            If lvstr_debug = "" Then
                Return
            End If

            ' 出力文字列の編集
            outputStr = Format(Now(), "yyyy/MM/dd HH:mm:ss") & "," & outputStr & vbCrLf

            ' ログ書込み
            System.IO.File.AppendAllText(lvstr_debug, outputStr, Encoding.GetEncoding("shift-jis"))

        Catch ex As Exception
            'エラーは無視
            Return
        End Try
    End Sub
End Class
