Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' Switches the cursor to wait and back. One instance remembers one form and the cursor it
''' replaced.
''' </summary>
Public Class z0MouseUtils

    Private Const LC_CLASS_NAME As String = "z0mouseUtils"

    ' メンバー変数
    Private lvobj_form As Object
    Private lvobj_cursor As Cursor

    Public Function name() As String

        name = LC_CLASS_NAME
    End Function

    '-----------------------------------------------------------------------
    ' 機能       マウスポインタをビジー状態にする。
    ' 返り値     なし
    '-----------------------------------------------------------------------
    Public Function pointerWait(ByRef rpcls_form As z0form) As Boolean

        ' The form is taken only when none is held, so pointerWait must be paired with
        ' pointerNormal before another form is used. The cursor is saved by the call that takes
        ' the form, so a nested call keeps the cursor that pointerNormal puts back.
        ' Cursor.Current is shared, so the saved and set cursor is the application-wide one, not
        ' a per-form cursor.
        If lvobj_form Is Nothing Then
            lvobj_form = rpcls_form.thisObject
            If Not lvobj_form Is Nothing Then lvobj_cursor = lvobj_form.Cursor().Current
        End If
        If Not lvobj_form Is Nothing Then
            lvobj_form.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        End If

    End Function

    '-----------------------------------------------------------------------
    ' 機能       マウスポインタを元に戻す。
    ' 返り値     なし
    '-----------------------------------------------------------------------
    Public Function pointerNormal() As Boolean

        If Not lvobj_form Is Nothing Then
            lvobj_form.Cursor.Current = lvobj_cursor
            ' Cleared so the next pointerWait takes its form again.
            lvobj_form = Nothing
        End If

    End Function
End Class
