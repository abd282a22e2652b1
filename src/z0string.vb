Option Strict Off
Option Explicit On

''' <summary>
''' String helpers shared by the library: parameter strings joined by Chr(8), splitting, replacing,
''' lengths counted in Shift_JIS bytes, line wrapping, CSV fields and rounding.
''' </summary>
Public Class z0string

    Private Const LC_CLASS_NAME As String = "z0string"
    ''' <summary>
    ''' Chr(8), the backspace control character, ends every value that addParam writes.
    ''' </summary>
    Private Const LC_PARAM_DELIMITER As Integer = &H8

    ''' <summary>
    ''' Shift_JIS is used for every byte count in this class, so ASCII characters count 1 byte and
    ''' double-byte characters count 2.
    ''' </summary>
    Private lvobj_encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    '-------------------------------------------------------------------------------
    ' 機能       パラメータ文字列に値を追加する (値 & Chr(8))。引数が1つなら新しいリスト。
    ' 返り値     パラメータ文字列
    '-------------------------------------------------------------------------------
    Public Function addParam(ByVal vpstr_value As String, Optional ByVal vpstr_param As String = "") As String
        ' The result is the value, then the param text, then one delimiter, so addParam("a") gives
        ' "a" & Chr(8).
        addParam = vpstr_value & vpstr_param & Chr(LC_PARAM_DELIMITER)
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       区切り文字で分割する (0から始まる新しい配列、空の項目も残す)
    '-------------------------------------------------------------------------------
    Public Sub split_Renamed(ByVal vpstr_value As String, ByVal vpstr_delimiter As String, ByRef rpstr_values() As String)
        rpstr_values = Split(vpstr_value, vpstr_delimiter)
    End Sub

    '-------------------------------------------------------------------------------
    ' 機能       すべて置換し、結果を引数にも書き戻す
    ' 返り値     置換後の文字列
    '-------------------------------------------------------------------------------
    Public Function replace_Renamed(ByRef rpstr_value As String, ByVal vpstr_find As String, ByVal vpstr_replace As String) As String
        ' Appending "" turns Nothing into an empty string. The ByRef argument is overwritten, so
        ' the caller's variable holds the replaced text as well as the return value.
        rpstr_value = Replace(rpstr_value & "", vpstr_find, vpstr_replace)
        replace_Renamed = rpstr_value
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       Shift_JIS のバイト数
    '-------------------------------------------------------------------------------
    Public Function length(ByVal vpstr_value As String) As Integer
        ' Example: "aあ" gives 3, which is 1 byte plus 2 bytes.
        length = lvobj_encoding.GetByteCount(vpstr_value & "")
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       先頭から指定バイト数まで (2バイト文字は分割しない)
    '-------------------------------------------------------------------------------
    Public Function leftValue(ByVal vpstr_value As String, ByVal vplng_length As Integer) As String
        ' This is midValue from byte position 1, so the same rule about double-byte characters
        ' applies.
        leftValue = midValue(vpstr_value, 1, vplng_length)
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       開始バイト位置(1から)から指定バイト数まで (2バイト文字は分割しない)
    '-------------------------------------------------------------------------------
    Public Function midValue(ByVal vpstr_value As String, ByVal vplng_start As Integer, ByVal vplng_length As Integer) As String
        Dim lstr_result As New System.Text.StringBuilder
        Dim llng_pos As Integer = 1
        Dim lstr_char As String

        For Each lstr_char In (vpstr_value & "").ToCharArray
            ' A character is kept only if it starts at or after vplng_start and ends inside the
            ' window, so a double-byte character that straddles either edge is dropped. For "aあb"
            ' with start 2 and length 2, 'a' (position 1) is before the window, 'あ' (2 to 3) fits,
            ' and 'b' (position 4) is past the end, giving "あ".
            If llng_pos >= vplng_start AndAlso llng_pos + length(lstr_char) <= vplng_start + vplng_length Then
                lstr_result.Append(lstr_char)
            End If
            ' The position moves by each character's byte count, so it tracks the byte offset and
            ' not the character index.
            llng_pos = llng_pos + length(lstr_char)
        Next
        midValue = lstr_result.ToString
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       改行で分け、さらに指定バイト数ごとに折り返す
    '            rplng_count:行数、rpstr_lines:行(0から)
    '-------------------------------------------------------------------------------
    Public Sub getMultiline(ByVal vpstr_value As String, ByVal vplng_width As Integer, _
                            ByRef rplng_count As Integer, ByRef rpstr_lines() As String)
        Dim lcol_lines As New List(Of String)
        Dim lstr_line As String
        Dim lstr_part As String

        ' CRLF and lone CR are turned into LF before the split, so each style of line break ends
        ' exactly one line. An empty line still goes through the Do loop once and adds one empty
        ' entry.
        For Each lstr_line In Split(Replace(Replace(vpstr_value & "", vbCrLf, vbLf), vbCr, vbLf), vbLf)
            Do
                lstr_part = lstr_line
                ' A width of 0 or less turns wrapping off, so the whole line becomes one entry.
                If vplng_width > 0 Then lstr_part = leftValue(lstr_line, vplng_width)
                ' 1文字も入らない幅でも1文字は進める
                If lstr_part = "" And lstr_line <> "" Then lstr_part = Left(lstr_line, 1)
                ' Example with width 4 and "abcあ": leftValue gives "abc" because 'あ' would reach
                ' byte 5, and the next pass gives "あ". With width 1, the 2-byte 'あ' would give "",
                ' and the forced first character above keeps the loop from repeating forever.
                lcol_lines.Add(lstr_part)
                ' Len counts characters, which is correct here because lstr_part is always a
                ' character prefix of lstr_line.
                lstr_line = Mid(lstr_line, Len(lstr_part) + 1)
            Loop While lstr_line <> ""
        Next
        rplng_count = lcol_lines.Count
        ' The array is zero-based and holds rplng_count entries.
        rpstr_lines = lcol_lines.ToArray
    End Sub

    '-------------------------------------------------------------------------------
    ' 機能       CSVの文字列項目 (ダブルクォートで囲み、中の " は重ね、改行は除く)
    '-------------------------------------------------------------------------------
    Public Function getCsvString(ByVal vpstr_value As String, ByVal vpstr_option As String) As String
        Dim lstr_value As String

        ' CR and LF are removed, not replaced with spaces, so "a" & vbCrLf & "b" becomes "ab".
        lstr_value = Replace(Replace(vpstr_value & "", vbCr, ""), vbLf, "")
        ' Embedded quotes are doubled, so say "hi" becomes "say ""hi""" including the outer
        ' quotes.
        getCsvString = """" & Replace(lstr_value, """", """""") & """"
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       CSVの数値項目 (囲まない。数値でなければ空)
    '-------------------------------------------------------------------------------
    Public Function getCsvNumber(ByVal vpstr_value As String, ByVal vpstr_option As String) As String
        getCsvNumber = ""
        ' A value that is not numeric leaves the field empty. A numeric one is rewritten through
        ' Decimal, so "0012" becomes "12".
        If IsNumeric(vpstr_value) Then getCsvNumber = CStr(CDec(vpstr_value))
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       CSVの行に項目を追加する
    '-------------------------------------------------------------------------------
    Public Sub addCsv(ByRef rpstr_line As String, ByVal vpstr_value As String)
        ' A comma is always placed first, so addCsv on an empty line gives ",x".
        rpstr_line = rpstr_line & "," & vpstr_value
    End Sub

    '-------------------------------------------------------------------------------
    ' 機能       配列の要素数 (Nothing は0)
    '-------------------------------------------------------------------------------
    Public Function getArraySize(ByVal vpobj_array As Array, Optional ByVal vplng_dimension As Integer = 1) As Integer
        getArraySize = 0
        If vpobj_array Is Nothing Then Exit Function
        ' vplng_dimension counts from 1 while GetLength counts from 0, hence the minus 1. A
        ' dimension above the array's rank throws.
        getArraySize = vpobj_array.GetLength(vplng_dimension - 1)
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       小数点以下 vplng_digits 桁に丸める
    '            vpstr_mode:"truncate" 切り捨て、"roundup" 切り上げ、それ以外は四捨五入
    '-------------------------------------------------------------------------------
    Public Function roundValue(ByVal vpdbl_value As Double, ByVal vplng_digits As Integer, ByVal vpstr_mode As String) As Double
        ' Decimal keeps the scaled value exact. Example with 1.25 and 1 digit: it scales to 12.5,
        ' so truncate gives 1.2, and both roundup and the default give 1.3. Negative digits round
        ' to tens, hundreds and so on.
        Dim ldec_scale As Decimal = CDec(10 ^ vplng_digits)
        Dim ldec_value As Decimal = CDec(vpdbl_value) * ldec_scale

        Select Case vpstr_mode
            Case "truncate"
                ldec_value = Decimal.Truncate(ldec_value)
            Case "roundup"
                ' Ceiling is applied to the absolute value and the sign is then put back, so
                ' "roundup" moves away from zero. -1.25 with 1 digit gives -1.3, while truncate
                ' gives -1.2.
                ldec_value = Math.Sign(ldec_value) * Math.Ceiling(Math.Abs(ldec_value))
            Case Else
                ldec_value = Math.Round(ldec_value, MidpointRounding.AwayFromZero)
        End Select
        roundValue = CDbl(ldec_value / ldec_scale)
    End Function

    '-------------------------------------------------------------------------------
    ' 機能       数字キーまたはBackSpaceか
    '-------------------------------------------------------------------------------
    Public Function isKeyNumeric(ByVal vpint_keyascii As Short) As Boolean
        ' The argument is compared as a character code, and Keys.Back is the BackSpace key code.
        isKeyNumeric = (vpint_keyascii >= Asc("0") And vpint_keyascii <= Asc("9")) Or vpint_keyascii = Keys.Back
    End Function

End Class
