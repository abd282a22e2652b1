''' <summary>
''' Reads and writes settings in ini files, choosing the file with help from a bootstrap app.ini.
''' Each public method first copies its optional file name into lvstr_ini_filename, then
''' lgetIniNamePath turns it into a full path. An absolute or UNC name is used as given; otherwise
''' app.ini is found in the current directory, or else the Windows directory, and its config section
''' supplies a folder and a default file name. getString, getLong and setString then hand the work
''' to the z0api profile functions, while getSectionStrings reads the file line by line through
''' z0file and parses sections itself. Failures return False, with a message for getLastError on
''' some paths.
''' </summary>
Public Class z0property

    Private Const LC_CLASS_NAME = "z0property"

    '   ini
    Private Const LC_INI_FILENAME As String = "app.ini"
    ''' <summary>
    ''' Section and keys read from app.ini: path gives the folder and filename the default ini name.
    ''' </summary>
    Private Const LC_INI_SECTION As String = "config"
    Private Const LC_INI_KEY_PATH As String = "path"
    Private Const LC_INI_KEY_FILE As String = "filename"

    '***** OBJECTS ********************************************************
    Private lvcls_api As New z0api

    '**********************************************************************
    'PRIVATE
    '**********************************************************************
    'lsetError
    'lsetErrorException
    'lgetIniNamePath

    '**********************************************************************
    'PROTECTED
    '**********************************************************************

    '**********************************************************************
    'PUBLIC
    '**********************************************************************
    'getLastError
    '<ini lib>
    'getString
    'setString
    'getSectionStrings

    '**********************************************************************
    'MEMBER DECLARE
    '**********************************************************************
    Private lvstr_errormessage As String
    ''' <summary>
    ''' Input to lgetIniNamePath, which reads this field rather than a parameter, so every caller
    ''' sets it immediately before the call.
    ''' </summary>
    Private lvstr_ini_filename As String

    '**********************************************************************
    'MEMBER PROCEDURES
    '**********************************************************************

    'ERROR STOCK
    Private Sub lsetError(ByVal vpstr_value As String)
        lvstr_errormessage = "(z0property)->" & vpstr_value
        Exit Sub
    End Sub
    Private Sub lsetErrorException()
        lsetError("[Exception]" & Err.Description & ControlChars.CrLf & Err.GetException.StackTrace)
    End Sub

    'ini file full pathを取得する
    Private Function lgetIniNamePath(ByRef vpstr_ini_filename As String) As Boolean
        lgetIniNamePath = False

        ' Any runtime error jumps to ERR and returns False without a message.
        On Error GoTo ERR

        Dim lcstr_name As String
        Dim lcstr_path As String
        Dim lcstr_filename As String
        ' A ":" in position 2 marks a drive path such as "C:\cfg\a.ini", and a leading "\\" marks
        ' a UNC path; either is returned unchanged and app.ini is not read. Any other name,
        ' relative ones included, is joined to the folder from app.ini.
        If (Mid(lvstr_ini_filename, 2, 1) = ":") Or (Left(lvstr_ini_filename, 2) = "\\") Then
            '   UNC OR 絶対パス
            lcstr_name = lvstr_ini_filename
        Else
            '   実行パスにあるのか？
            lcstr_name = lvcls_api.APIgetCurrentDirectory & "\" & LC_INI_FILENAME
            ' Dir returns an empty string when no file matches, so the current directory wins over
            ' the Windows directory when both hold app.ini.
            If Dir(lcstr_name, FileAttribute.Normal) = "" Then
                '   Windowsにあるのか？
                lcstr_name = lvcls_api.APIgetWindowsDirectory & "\" & LC_INI_FILENAME
                If Dir(lcstr_name, FileAttribute.Normal) = "" Then
                    Call lsetError("プロパティファイル｢" & lcstr_name & "｣が見つかりません。")
                    ' Returns False with the searched Windows-directory path in the message.
                    Exit Function
                End If
            End If

            'ini file名取得
            If Not lvcls_api.APIgetProfileString(lcstr_name, LC_INI_SECTION, LC_INI_KEY_PATH, lcstr_path, True) Then
                Exit Function
            End If

            '   ファイル名
            If Not lvcls_api.APIgetProfileString(lcstr_name, LC_INI_SECTION, LC_INI_KEY_FILE, lcstr_filename, True) Then
                Exit Function
            End If

            ' No separator is added, so the path value must end with "\": path=C:\cfg\ with
            ' filename=main.ini gives C:\cfg\main.ini, and a caller name other.ini gives
            ' C:\cfg\other.ini.
            If lvstr_ini_filename = "" Then
                lcstr_name = lcstr_path & lcstr_filename
            Else
                lcstr_name = lcstr_path & lvstr_ini_filename
            End If

        End If

        vpstr_ini_filename = lcstr_name

        lgetIniNamePath = True
        Exit Function

ERR:
        Exit Function

    End Function

    '**********************************************************************
    ' ***** <ini lib>
    '**********************************************************************

    '   getLastError
    'RETURN:
    '   エラーメッセージ<br>
    'DETAIL:
    '   lib error only.<br>
    Public Function getLastError() As String
        getLastError = lvstr_errormessage
        Exit Function
    End Function

    ''' <summary>
    ''' メモリ上からキーの文字列を取得します。
    ''' </summary>
    ''' <param name="vPstrSec">[I/ ]セクション名。</param>
    ''' <param name="vPstrKey">[I/ ]キー名。</param>
    ''' <param name="rPstrValue">[ /O]取得した文字列を戻します。</param>
    ''' <param name="vpblnErr">[I/ ]エラー時ダイアログ出力フラグ。</param>
    ''' <returns>[True ]成功。<br />[False]失敗。</returns>
    ''' <remarks>
    ''' <para>＜機能＞</para>
    ''' <para>　OUT:keyに指定された文字列（プロファイル）value</para>
    ''' <para>　 IN:vpstr_ini_filename=""（デフォルトのプロパティファイルを使用する）</para>
    ''' </remarks>
    Public Function getString(ByVal vPstrSec As String, _
                                ByVal vPstrKey As String, _
                                ByRef rPstrValue As String, _
                                Optional ByRef vpstr_ini_filename As String = "", _
                                Optional ByRef vPblnErr As Boolean = True _
                                ) As Boolean
        getString = False

        ' Set before lgetIniNamePath, which reads the field; an empty name selects the file named
        ' in app.ini.
        lvstr_ini_filename = vpstr_ini_filename

        Dim lcstr_ini_filename As String
        If Not lgetIniNamePath(lcstr_ini_filename) Then
            Exit Function
        End If

        If Not lvcls_api.APIgetProfileString(lcstr_ini_filename, vPstrSec, vPstrKey, rPstrValue, vPblnErr) Then
            ' The z0api message is copied with this class's prefix, so getLastError reports why
            ' the read failed.
            lsetError(lvcls_api.APIgetLastError)
            Exit Function
        End If

        getString = True

        Exit Function
    End Function

    ''' <summary>
    ''' メモリ上からキーの数値を取得します。
    ''' </summary>
    ''' <param name="vPstrSec">[I/ ]セクション名。</param>
    ''' <param name="vPstrKey">[I/ ]キー名。</param>
    ''' <param name="rPlngValue">[ /O]取得した文字列を戻します。</param>
    ''' <param name="vpblnErr">[I/ ]エラー時ダイアログ出力フラグ。</param>
    ''' <returns>[True ]成功。<br />[False]失敗。</returns>
    ''' <remarks>
    ''' <para>＜機能＞</para>
    ''' <para>　OUT:keyに指定された文字列（プロファイル）value</para>
    ''' <para>　 IN:vpstr_ini_filename=""（デフォルトのプロパティファイルを使用する）</para>
    ''' </remarks>
    Public Function getLong(ByVal vPstrSec As String, _
                                ByVal vPstrKey As String, _
                                ByRef rPlngValue As Integer, _
                                Optional ByRef vpstr_ini_filename As String = "", _
                                Optional ByRef vPblnErr As Boolean = False _
                                ) As Boolean
        getLong = False

        ' Same resolution as getString, though vPblnErr defaults to False here and to True in
        ' getString.
        lvstr_ini_filename = vpstr_ini_filename

        Dim lcstr_ini_filename As String
        If Not lgetIniNamePath(lcstr_ini_filename) Then
            Exit Function
        End If

        If Not lvcls_api.APIgetProfileLong(lcstr_ini_filename, vPstrSec, vPstrKey, rPlngValue, vPblnErr) Then
            Exit Function
        End If

        getLong = True

        Exit Function
    End Function

    ''' <summary>
    ''' ini file にキーの文字列を書き込みます。
    ''' </summary>
    ''' <param name="vPstrSec">[I/ ]セクション名。</param>
    ''' <param name="vPstrKey">[I/ ]キー名。</param>
    ''' <param name="vPstrValue">[I/ ]文字列。</param>
    ''' <param name="vpstr_ini_filename">[I/ ]ini file资料。[省略可]</param>
    ''' <returns>[True ]成功。<br />[False]失敗。</returns>
    ''' <remarks>
    ''' <para>＜機能＞</para>
    ''' <para>　文字列（プロファイル）valueをkeyに設定する。key = value</para>
    ''' <para>　 IN:vpstr_ini_filename=""（デフォルトのプロパティファイルを使用する）</para>
    ''' </remarks>
    Public Function setString(ByVal vPstrSec As String, _
                                ByVal vPstrKey As String, _
                                ByVal vPstrValue As String, _
                                Optional ByRef vpstr_ini_filename As String = "" _
                                ) As Boolean
        setString = False

        ' Resolves the same way as getString, so a write and a read with the same name argument
        ' reach the same file.
        lvstr_ini_filename = vpstr_ini_filename

        Dim lcstr_ini_filename As String
        If Not lgetIniNamePath(lcstr_ini_filename) Then
            Exit Function
        End If

        If Not lvcls_api.APIwriteProfileString(lcstr_ini_filename, vPstrSec, vPstrKey, vPstrValue) Then
            Exit Function
        End If

        setString = True

        Exit Function
    End Function

    ''' <summary>
    ''' メモリ上から指定されたセクションのキー、値を取得します。
    ''' </summary>
    ''' <param name="vpstr_section">[I/ ]セクション名。""の場合全セクション。</param>
    ''' <param name="rplng_count">[I/ ]有効なキー数。</param>
    ''' <param name="rpstr_keys">[ /O]キー一覧。</param>
    ''' <param name="rpstr_values">[ /O]値一覧。rpstr_keys()と対。</param>
    ''' <param name="vpstr_ini_filename">[I/ ]ini file资料。[省略可]</param>
    ''' <param name="vpbln_sectionlimit">[I/ ]同じ名前のセクションが複数存在した場合に先頭のセクションのみ取り出すか否かを指定します。[省略可]</param>
    ''' <returns>[True ]成功。<br />[False]失敗(rplng_count=0)。 ※rplng_count=0で失敗はフォールトではないので注意。</returns>
    ''' <remarks>
    ''' <para>＜機能＞</para>
    ''' <para>　IN :セクション名指定形式で文字列にて指定する。</para>
    ''' </remarks>
    Public Function getSectionStrings(ByVal vpstr_section As String, _
                                            ByRef rplng_count As Integer, _
                                            ByRef rpstr_keys() As String, _
                                            ByRef rpstr_values() As String, _
                                            Optional ByRef vpstr_ini_filename As String = "", _
                                            Optional ByRef vpbln_sectionlimit As Boolean = False _
                                        ) As Boolean
        getSectionStrings = False

        Dim lclib_file As New z0file
        Dim lcifo_file As New z0fileInfo
        Dim lcint_ss As Short
        Dim lcint_se As Short
        Dim lcstr_n As String
        Dim lcstr_v As String
        Dim lcstr_line As String
        Dim lcstr_ini_filename As String
        Dim lcbln_sec_found As Boolean

        ' Outputs are reset first, so any failure leaves a count of 0 and Nothing arrays; check
        ' rplng_count before indexing.
        rplng_count = 0
        rpstr_keys = Nothing
        rpstr_values = Nothing

        lvstr_ini_filename = vpstr_ini_filename

        If Not lgetIniNamePath(lcstr_ini_filename) Then
            ' Every exit, this one included, passes through EXIT_PROC so closeFile runs.
            GoTo EXIT_PROC
        End If

        If Not lclib_file.openFile(lcifo_file, lcstr_ini_filename, "r") Then
            lsetError(lclib_file.getLastError)
            GoTo EXIT_PROC
        End If

        ' An empty section name collects from the first line on: key lines of every section, and
        ' any before the first header, are returned together, and no header stops the scan.
        If vpstr_section = "" Then
            lcbln_sec_found = True
        End If

        Do Until lclib_file.isEOF(lcifo_file)
            '   1行読む
            If Not lclib_file.getLine(lcifo_file, lcstr_line) Then
                '   失敗

                lsetError(lclib_file.getLastError)
                GoTo EXIT_PROC

            End If

            '   左右の空白を削除
            lcstr_line = Trim(lcstr_line)

            ' Only whole lines are skipped: empty ones and those whose first non-blank character
            ' is ";" or "#"; a ";" later in a line stays part of the key or value.
            If lcstr_line <> "" And InStr(";#", Left(lcstr_line, 1)) < 1 Then
                '   コメント行でもない空行でもない

                '   [H]が最初に登場した[I]まで
                lcint_ss = InStr(lcstr_line, "[")
                ' A "[" after the "=" of a key line is part of its value, so "a=[1]" stays a key.
                If InStr(lcstr_line, "=") > 0 And InStr(lcstr_line, "=") < lcint_ss Then lcint_ss = 0
                ' With this flag a header counts only when "[" is its first character; without it,
                ' a line with "[" before "]" and no "=" before them is taken as a header.
                If vpbln_sectionlimit = True Then
                    '   対応する[I]が無ければlcint_ss=0
                    If lcint_ss > 1 Then
                        ' For example "x [a]" is a header named a without the flag, but with it
                        ' the "[" sits at position 3, so once a section is found the line becomes
                        ' key "x [a]" with an empty value.
                        lcint_ss = 0
                    End If
                End If
                lcint_se = InStr(lcstr_line, "]")
                ' A header needs a "]" after the first "[": "[Db]" gives positions 1 and 4 and the
                ' name Mid(line, 2, 2) = "Db", while "a]b[c]" fails because its first "]" comes
                ' before the "[".
                If lcint_ss > 0 And lcint_se > 0 And lcint_se > lcint_ss Then
                    If vpstr_section <> "" Then
                        ' Any header after the matched section ends the scan, whatever its name,
                        ' so only the first section with the requested name is read and a later
                        ' duplicate is ignored.
                        If lcbln_sec_found Then
                            '   最初に見つけたセクションを登録後に次のセクション見つけたらexit
                            Exit Do
                        End If
                        '   セクション名検査
                        lcstr_n = Mid(lcstr_line, lcint_ss + 1, (lcint_se - lcint_ss) - 1)
                        ' Names compare case-insensitively, so a header CONFIG matches "config".
                        If LCase(lcstr_n) = LCase(vpstr_section) Then
                            '   OK
                            lcbln_sec_found = True
                        End If
                    End If
                ElseIf lcbln_sec_found Then
                    '   キーと値を取得
                    lcint_ss = InStr(lcstr_line, "=")
                    ' A line without "=" becomes a key equal to the whole trimmed line, such as
                    ' "flag", with an empty value.
                    If lcint_ss < 1 Then
                        '   値省略
                        lcstr_n = lcstr_line
                        lcstr_v = ""
                    Else
                        ' Only the first "=" splits: "a = b = c" gives key "a" and value "b = c",
                        ' both trimmed.
                        lcstr_n = Trim(Left(lcstr_line, lcint_ss - 1))
                        lcstr_v = Trim(Mid(lcstr_line, lcint_ss + 1))
                    End If

                    '   配列に格納
                    '   初期化注意
                    ReDim Preserve rpstr_keys(rplng_count)
                    ' Both arrays grow by one element per key, at index rplng_count before it is
                    ' incremented, so keys(i) pairs with values(i), duplicate keys are kept in
                    ' file order, and each array ends with rplng_count elements.
                    ReDim Preserve rpstr_values(rplng_count)
                    rpstr_keys(rplng_count) = lcstr_n
                    rpstr_values(rplng_count) = lcstr_v
                    rplng_count = rplng_count + 1

                End If

            End If

        Loop

        ' Reached whenever the file is read to its end, so a section that is not present returns
        ' True with rplng_count 0.
        getSectionStrings = True

EXIT_PROC:
        lclib_file.closeFile(lcifo_file)

        Exit Function
    End Function

End Class
