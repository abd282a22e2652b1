''' <summary>
''' Runs SQL against a database connection through the z0oleDb wrapper, after connect has read the
''' connection string, log file, script directory and timeout from the "config" settings via
''' z0property. Queries come either as text or from .sql files. For files, lgetScriptFromFile strips
''' comments, picks a [section] and substitutes &amp;n parameters before openResultset or execute
''' runs the result. Connect, query, execute and stored-procedure calls append the SQL and its
''' outcome to the log file when one is configured. Failures store a message that getLastError
''' returns, and the method returns False. Result sets travel inside z0dbResultset, whose objRs
''' holds the recordset between openResultset and closeResultset.
''' </summary>
Public Class z0database
    '-------------------------------------------------------------------------------
    ' 機能 : データベースクラス
    '-------------------------------------------------------------------------------
    Const LCS_MODULE As String = "z0database"

    '-------------------------------------------------------------------------------
    ' 定数
    '-------------------------------------------------------------------------------

    '-------------------------------------------------------------------------------
    ' 変数
    '-------------------------------------------------------------------------------
    Private lvobj_db As z0oleDbConnection     ' コネクション

    ''' <summary>
    ''' Last error text. It is overwritten by each failure and never cleared on success, so it only
    ''' describes the most recent call that returned False.
    ''' </summary>
    Private lvstr_msg As String                 ' エラーメッセージ
    Private lvstr_err As String

    ''' <summary>
    ''' Filled by connect and passed to the wrapper, then written to the log on every connect
    ''' attempt.
    ''' </summary>
    Private lvstr_connect As String             ' DB接続文字列
    ''' <summary>
    ''' Filled by connect; an empty value turns all logging off in lputLog.
    ''' </summary>
    Private lvstr_logfilename As String         ' ログファイル名
    ''' <summary>
    ''' Filled by connect and prepended verbatim to SQL file names that lack a drive letter, so it
    ''' must end with a path separator.
    ''' </summary>
    Private lvstr_scriptdir As String           ' スクリプトディレクトリパス

    ''' <summary>
    ''' Does the actual connection, query and transaction work; each call passes it lvobj_db and
    ''' copies its getLastError text on failure.
    ''' </summary>
    Private lvcls_oledb As New z0oleDb
    Private lvcls_str As New z0string                 ' 文字列操作クラスオブジェクト
    Private lvcls_prop As New z0property            ' プロパティオブジェクト


    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー取得
    Private Sub lgetError(ByRef p_msg As String)
        ' Called by getLastError with the function's own result variable as the ByRef argument.
        p_msg = lvstr_msg
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetError(ByVal p_msg As String)
        lvstr_msg = p_msg
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetErrorLib(ByVal p_msg As String)
        lvstr_msg = "<z0database>" & vbCrLf & p_msg
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetErrorException()
        ' Only Err.Description is kept, so the exception's stack trace does not reach the message
        ' or the log.
        lvstr_msg = "<z0database:SYSTEM>" & vbCrLf & Err.Description
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : SQLファイル読込
    Private Function lgetScriptFromFile(ByVal vPstrFileName As String, _
                                        ByVal vPstrID As String, _
                                        ByVal vPstrParam As String, _
                                        ByRef rPstr_value As String) As Boolean

        Dim lobjStreamReader As System.IO.StreamReader
        Dim lstr_line As String
        Dim lbln_withflg As Boolean     ' ブロックコメント継続フラグ
        Dim lbln_ok As Boolean          ' 処理成功フラグ
        ' True while lines belong to the requested section, or from the start when no section is
        ' given; once set, the next different section header ends reading.
        Dim lbln_idsw As Boolean            ' セクションスイッチ
        ' Stays False only when a section was requested and no matching header appeared, which
        ' makes the function fail.
        Dim lbln_idfound As Boolean         ' セクション指定が存在するか？
        Dim lint_cr As Integer              ' 改行位置
        Dim lstr_pmtmp As String
        Dim lstr_piitem As String
        Dim lint_cditer As Short
        Dim parms() As String
        Dim lstr_rsltsql As String      ' 結果SQL

        Try
            lstr_rsltsql = String.Empty
            parms = Nothing

            '***** パスの補完
            lstr_pmtmp = vPstrFileName
            ' A ":" as second character marks a drive-letter path; anything else is treated as
            ' relative to the script directory.
            If Mid(lstr_pmtmp, 2, 1) <> ":" Then
                lstr_pmtmp = lvstr_scriptdir & vPstrFileName
            End If

            '***** 拡張子の補完
            lstr_pmtmp = IIf(InStr(LCase(lstr_pmtmp), ".sql") <> 0, lstr_pmtmp, lstr_pmtmp & ".sql")

            '***** パラメータ分割
            If Right(vPstrParam, 1) = Chr(&H8) Then
                vPstrParam = Left(vPstrParam, Len(vPstrParam) - 1)      ' 最終データはデリミタ扱い
            End If
            lvcls_str.split_Renamed(vPstrParam, Chr(&H8), parms)

            '***** IDがフルデータならオープン
            If Trim(vPstrID) = "" Then
                lbln_idsw = True
                lbln_idfound = True
            End If

            '***** ファイルをオープン
            lobjStreamReader = New System.IO.StreamReader(lstr_pmtmp, _
                    System.Text.Encoding.GetEncoding("shift-jis"))

            Do While lobjStreamReader.Peek() > -1

                lstr_line = lobjStreamReader.ReadLine()

                '----- コメントカット()
                lint_cr = InStr(lstr_line, "--")
                If lint_cr > 0 Then
                    lstr_line = Left(lstr_line, lint_cr - 1)
                End If

                '----- コメント[/*...*/]のカット ※状態を持つので、ちょっと複雑
                Dim lbln_comment_end As Boolean
                lbln_comment_end = False
                Dim copos1, copos2 As Integer
                '----- 商用ブロックコメントカットループ
                Do
                    copos1 = InStr(lstr_line, "/*")    ' 開始タグ
                    copos2 = InStr(lstr_line, "*/")    ' 終了タグ

                    ' Or on the two Integer positions is non-zero when either tag was found.
                    If copos1 Or copos2 Then

                        '--- 開始タグあり（終了タグは後ろ、またはなし）
                        If ((copos1 > 0) And (copos2 > copos1)) Or ((copos1 > 0) And (copos2 = 0)) Then
                            '--- 終了タグがあれば間をカット、なければ前の部分を残して継続
                            If copos2 > 0 Then
                                lstr_line = Left(lstr_line, copos1 - 1) & Mid(lstr_line, copos2 + 2)
                                lbln_withflg = False
                            Else
                                lstr_line = Left(lstr_line, copos1 - 1)
                                lbln_withflg = True
                            End If
                        Else

                            '--- 終端のみ→スイッチオフ。次へスキップ
                            lstr_line = Mid(lstr_line, copos2 + 2)
                            lbln_withflg = False
                        End If
                        ' Records that this line itself contained a tag, so its remaining text is
                        ' kept even though a block comment is still open.
                        lbln_comment_end = True
                    End If
                    ' ※両方コメントの場合、２度ループしてカットする
                Loop While copos1 Or copos2

                '***** ゼロレングスはカット
                lstr_piitem = Trim(Replace(lstr_line, vbTab, " "))
                If lstr_piitem = "" Then
                    GoTo CONT_INPUTSQLFILE
                End If

                '***** コメント継続中の行はスキップ
                If lbln_withflg And Not lbln_comment_end Then
                    GoTo CONT_LOOP
                End If

                '***** セクション指定
                If Trim(vPstrID) <> "" Then
                    ' A trimmed line that starts with "[" and ends with "]" is a section header;
                    ' its inner name is trimmed and compared case-insensitively, so "[ Sel1 ]"
                    ' matches ID "sel1".
                    If (Left(lstr_piitem, 1) = "[") And (Right(lstr_piitem, 1) = "]") Then

                        '----- 対象のセクションならスイッチを立てる
                        If UCase(Trim(Mid(lstr_piitem, 2, Len(lstr_piitem) - 2))) = _
                            UCase(vPstrID) Then
                            lbln_idsw = True
                            lbln_idfound = True
                            GoTo CONT_INPUTSQLFILE
                        Else
                            '----- 他のセクション。オープン中なら終了、それ以外はスキップする
                            If lbln_idsw Then
                                ' Reaching another header after the requested section stops
                                ' reading, so any later text in the file is ignored.
                                GoTo SKIP_INPUTSQLFILE
                            End If
                            GoTo CONT_INPUTSQLFILE
                        End If
                    Else
                        '----- セクションタグ以外は、スイッチオフと判定
                        If Not lbln_idsw Then
                            GoTo CONT_INPUTSQLFILE
                        End If
                    End If
                End If

                '***** SQLクエリに追加
                If lstr_rsltsql <> "" Then
                    lstr_rsltsql = lstr_rsltsql & vbCrLf
                End If
                lstr_rsltsql = lstr_rsltsql & lstr_line
CONT_INPUTSQLFILE:
CONT_LOOP:
            Loop
SKIP_INPUTSQLFILE:

            '***** 指定セクションのヒットなしならエラー
            If Not lbln_idfound Then
                lsetError("SQLファイルに指定されたセクションが見つかりませんでした。" & vbCrLf _
                           & vbCrLf _
                           & "ファイル" & vbTab & "->" & lstr_pmtmp & vbCrLf _
                           & "セクション" & vbTab & "->" & vPstrID)
                ' Jumps past the success flag to the cleanup, so the function returns False with
                ' this message.
                GoTo ERR_INPUTSQLFILE
            End If

            '***** パラメータがあればデータ変換
            If Trim(lstr_rsltsql) <> "" Then

                '-- パラメータの置換
                For lint_cditer = UBound(parms) To 0 Step -1
                    lstr_rsltsql = Replace(lstr_rsltsql, "&" & (lint_cditer + 1) & "", parms(lint_cditer))
                Next
            End If

            rPstr_value = lstr_rsltsql


            lbln_ok = True

' Reached on both success and the missing-section error, so the reader is closed either way.
ERR_INPUTSQLFILE:
            '***** 後処理
            If Not lobjStreamReader Is Nothing Then
                Try
                    lobjStreamReader.Close()
                    lobjStreamReader = Nothing
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ' Any exception, including a file that cannot be opened, ends here with
            ' Err.Description as the message and a False result.
            lsetErrorException()
            If Not lobjStreamReader Is Nothing Then lobjStreamReader.Close()
        End Try

        lgetScriptFromFile = lbln_ok
    End Function


    '-------------------------------------------------------------------------------
    ' Function  : ファイルログ出力
    Private Sub outputFileLog(ByVal strFilename As String, ByVal strLine As String)
        ' A failure to create the directory is ignored here; a failure of the append itself is not
        ' caught and reaches the caller.
        Try
            ' ディレクトリがなければ作る
            Dim strDirName As String = System.IO.Path.GetDirectoryName(strFilename)
            If Not System.IO.Directory.Exists(strDirName) Then
                System.IO.Directory.CreateDirectory(strDirName)
            End If
        Catch ex As Exception
        End Try

        ' Each call appends the text plus CRLF in Shift-JIS, creating the file if it does not
        ' exist.
        System.IO.File.AppendAllText(strFilename, _
            strLine & vbCrLf, System.Text.Encoding.GetEncoding("shift_jis"))

    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : ログ出力
    Private Function lputLog(ByVal vpstr_value As String, ByVal vpbln_ok As Boolean) As Boolean
        ' Problems while logging never propagate to the database call; they only make this
        ' function return False.
        On Error GoTo ON_ERROR

        If lvstr_logfilename <> "" Then
            Dim lstr_line As String

            ' Each entry starts with a blank line and a dashed rule, then "[Error]" or "[Success]"
            ' with the current time. Failed calls also record lvstr_msg, and the logged SQL or
            ' procedure name follows as a second append.
            lstr_line = vbCrLf & "-------------------------------------------------------------------------------------"
            If Not vpbln_ok Then
                outputFileLog(lvstr_logfilename, _
                              lstr_line & _
                              vbCrLf & "[Error]" & _
                              Format(Now, "yyyy/MM/dd HH:mm:ss") & vbCrLf & _
                              lvstr_msg)
            Else
                outputFileLog(lvstr_logfilename, _
                              lstr_line & _
                              vbCrLf & "[Success]" & _
                              Format(Now, "yyyy/MM/dd HH:mm:ss"))
            End If
            outputFileLog(lvstr_logfilename, vpstr_value)
        End If

        lputLog = True

ERR_PUTLOG:
        On Error GoTo 0
        GoTo EXIT_PUTLOG

        ' エラー処理
ON_ERROR:
        ' A failed call keeps its own message rather than the log's.
        If vpbln_ok Then lsetErrorException()
        Resume ERR_PUTLOG

EXIT_PUTLOG:
    End Function


    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー取得
    Public Function getLastError() As String
        ' The function's own result variable is passed ByRef, so lgetError writes the message
        ' straight into the return value.
        lgetError(getLastError)
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : DB接続
    Public Function connect() As Boolean
        Dim lstr_val As String
        Dim lint_timeout As Integer

        Dim lbln_ok As Boolean
        Dim lbln_conned As Boolean          ' コネクション確立フラグ

        lstr_val = String.Empty
        lbln_ok = False                     ' 返値
        lbln_conned = False

        '***** DB接続文字列読込
        If Not lvcls_prop.getString("config", "dbconnect", lstr_val, "", True) Then
        End If
        lvstr_connect = lstr_val

        '***** ログ出力ファイル読込
        If Not lvcls_prop.getString("config", "dblogfile", lstr_val, "", True) Then
        End If
        lvstr_logfilename = lstr_val

        '***** スクリプトディレクトリ読込
        If Not lvcls_prop.getString("config", "dbscriptpath", lstr_val, "", True) Then
        End If
        lvstr_scriptdir = lstr_val

        '***** タイムアウト時間読込
        If Not lvcls_prop.getString("config", "dbtimeout", lstr_val, "", True) Then
        End If
        ' Val turns a missing or non-numeric timeout into 0, and "30s" into 30.
        lint_timeout = Val(lstr_val)

        '***** DB接続
        If Not lvcls_oledb.connect(lvobj_db, lvstr_connect, lint_timeout) Then
            lsetError(lvcls_oledb.getLastError)
            GoTo ERR_CONNECT
        End If
        lbln_conned = True

        lbln_ok = True
ERR_CONNECT:
        '***** 異常時の終了処理
        If Not lbln_ok Then
            '***** DB切断
            If lbln_conned Then
                lvcls_oledb.disconnect(lvobj_db)
                lbln_conned = False
            End If
        End If

        '***** ログ出力
        lputLog("connect string: " & lvstr_connect, lbln_ok)
        connect = lbln_ok

    End Function

    '-------------------------------------------------------------------------------
    ' Function  : DB切断
    Public Sub disconnect()
        lvcls_oledb.disconnect(lvobj_db)
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : レコードセット取得
    Public Function openResultset(ByRef vpcls_rs As z0dbResultset, _
                                  ByVal p_sql As String _
                                  ) As Boolean
        ' The wrapper fills this local recordset, which is copied into the caller's holder only
        ' after success, so objRs is untouched on failure.
        Dim lcls_rs As z0oleDbRecordSet = Nothing

        openResultset = False
        If Not lvcls_oledb.openResultset(lvobj_db, lcls_rs, p_sql) Then
            lsetError(lvcls_oledb.getLastError)
            GoTo ERR_OPENRS
        End If
        ' vpcls_rs must already be an instance; its objRs is set rather than a new holder being
        ' created.
        vpcls_rs.objRs = lcls_rs

        openResultset = True
' Both outcomes fall through to here, and the SQL is logged with the result flag choosing
' [Success] or [Error].
ERR_OPENRS:
        '***** ログ出力
        lputLog(p_sql, openResultset)
    End Function

    ' Function  : SQLファイル実行
    Public Function openResultsetFile(ByRef vpcls_rs As z0dbResultset, _
                                  ByVal vpstr_filename As String, ByVal vpstr_section As String, _
                                  ByVal vpstr_params As String) As Boolean
        ' A failure while building SQL from the file returns before openResultset, so it is
        ' reported through getLastError but not written to the log.
        Dim lstr_sql As String = String.Empty

        openResultsetFile = False

        '***** SQL取得
        If Not lgetScriptFromFile(vpstr_filename, vpstr_section, vpstr_params, lstr_sql) Then
            Exit Function
        End If

        '***** レコードセット取得
        If Not openResultset(vpcls_rs, lstr_sql) Then
            Exit Function
        End If

        openResultsetFile = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : レコードセットクローズ
    Public Sub closeResultset(ByRef vpcls_rs As z0dbResultset)
        ' The stored Object is cast back to z0oleDbRecordSet, the type openResultset put there;
        ' objRs is then cleared so the holder no longer refers to the closed recordset.
        lvcls_oledb.closeResultset(CType(vpcls_rs.objRs, z0oleDbRecordSet))
        vpcls_rs.objRs = Nothing
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : execute実行
    Public Function execute(ByVal p_sql As String) As Boolean
        execute = False
        If Not lvcls_oledb.execute(lvobj_db, p_sql) Then

            lsetError(lvcls_oledb.getLastError)
            GoTo ERR_EXEC
        End If

        execute = True
' As in openResultset, the statement is logged on both outcomes.
ERR_EXEC:
        '***** ログ出力
        lputLog(p_sql, execute)
    End Function

    ' Function  : SQLファイル実行
    Public Function executeFile(ByVal vpstr_filename As String, ByVal vpstr_section As String, _
                                ByVal vpstr_params As String) As Boolean
        ' Same flow as openResultsetFile, with execute in place of openResultset.
        Dim lstr_sql As String = String.Empty

        executeFile = False

        '***** SQL取得
        If Not lgetScriptFromFile(vpstr_filename, vpstr_section, vpstr_params, lstr_sql) Then
            Exit Function
        End If

        '***** SQL実行
        If Not execute(lstr_sql) Then
            Exit Function
        End If

        executeFile = True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : ストアド実行
    Public Function doProcedure(ByVal vpstr_procId As String, _
                                ByVal lngParamCnt As Integer, ByRef vntParamIds() As Object, ByRef vntParamValues() As Object, _
                                ByVal lngResCnt As Integer, ByRef vntResIds() As Object, ByRef vntResValues() As Object) As Boolean
        ' Calls a PostgreSQL function through Npgsql directly on the wrapper's clsConn and
        ' clsTran. It uses the first lngParamCnt entries of the id and value arrays as arguments
        ' and reads the result columns named in vntResIds.
        Dim lcls_cmd As Npgsql.NpgsqlCommand = Nothing
        Dim lcls_rdr As Npgsql.NpgsqlDataReader = Nothing
        Dim lstr_sql As String
        Dim lint_i As Integer

        ' The result stays False unless the reader step completes; the log entry written
        ' afterwards records only the procedure name, not its arguments.
        doProcedure = False
        Try
            '***** 名前付き引数で呼び出す (値はパラメータで渡す)
            lstr_sql = ""
            ' For ids "p_a" and "p_b" the list becomes "p_a => @p_a, p_b => @p_b", which is
            ' wrapped as "SELECT * FROM <procId>(...)". The values are bound as parameters rather
            ' than placed in the text.
            For lint_i = 0 To lngParamCnt - 1
                lstr_sql = lstr_sql & IIf(lint_i > 0, ", ", "") & vntParamIds(lint_i) & " => @" & vntParamIds(lint_i)
            Next
            lstr_sql = "SELECT * FROM " & vpstr_procId & "(" & lstr_sql & ")"
            lcls_cmd = New Npgsql.NpgsqlCommand(lstr_sql, lvobj_db.clsConn, lvobj_db.clsTran)
            For lint_i = 0 To lngParamCnt - 1
                lcls_cmd.Parameters.AddWithValue(CStr(vntParamIds(lint_i)), vntParamValues(lint_i))
            Next

            '***** 結果の取得 (1行目の結果IDの列)
            ReDim vntResValues(lngResCnt - 1)
            lcls_rdr = lcls_cmd.ExecuteReader()
            ' Only the first row is read; with no rows the slots stay Nothing and the call still
            ' returns True.
            If lcls_rdr.Read() Then
                For lint_i = 0 To lngResCnt - 1
                    vntResValues(lint_i) = lcls_rdr.Item(CStr(vntResIds(lint_i)))
                Next
            End If
            doProcedure = True
        Catch ex As Exception
            lsetErrorException()
        Finally
            ' The reader is closed before the command is disposed, on both the success and the
            ' exception path.
            If Not lcls_rdr Is Nothing Then lcls_rdr.Close()
            If Not lcls_cmd Is Nothing Then lcls_cmd.Dispose()
        End Try

        ' ログ出力
        lputLog("storedProcedure[" & vpstr_procId & "]", doProcedure)
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : Transaction開始
    Public Function tranBegin() As Boolean
        ' Transaction calls set lvstr_msg on failure but, unlike queries, are not logged.
        tranBegin = False

        '***** トランザクション開始
        If Not lvcls_oledb.tranBegin(lvobj_db) Then

            lsetError(lvcls_oledb.getLastError)
            GoTo ERR_TRANBEGIN
        End If

        tranBegin = True
ERR_TRANBEGIN:
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : Transactionコミット
    Public Function tranCommit() As Boolean
        tranCommit = False

        '***** トランザクションコミット
        If Not lvcls_oledb.tranCommit(lvobj_db) Then

            lsetError(lvcls_oledb.getLastError)
            GoTo ERR_TRANCOMMIT
        End If

        tranCommit = True
ERR_TRANCOMMIT:
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : Transactionロールバック
    Public Function tranRollback() As Boolean
        tranRollback = False

        '***** トランザクションロールバック
        If Not lvcls_oledb.tranRollback(lvobj_db) Then

            lsetError(lvcls_oledb.getLastError)
            GoTo ERR_TRANROLLBACK
        End If

        tranRollback = True
ERR_TRANROLLBACK:
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : カラム数取得
    Public Function getColCount(ByRef vpcls_rs As z0dbResultset) As Integer
        ' The column and value accessors cast objRs back to z0oleDbRecordSet and delegate; they do
        ' not set lvstr_msg.
        Return lvcls_oledb.getColCount(CType(vpcls_rs.objRs, z0oleDbRecordSet))
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : カラム名取得
    Public Function getColName(ByRef vpcls_rs As z0dbResultset, _
                               ByVal vplng_no As Integer) As String
        Return lvcls_oledb.getColName(CType(vpcls_rs.objRs, z0oleDbRecordSet), vplng_no)
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 項目取得
    Public Function getStringValue(ByRef vpcls_rs As z0dbResultset, _
                                    ByVal vpstr_field As String) As String
        ' The wave dash character is mapped to the fullwidth tilde in every string read, so
        ' callers only ever see the latter.
        Return Replace(lvcls_oledb.getStringValue(CType(vpcls_rs.objRs, z0oleDbRecordSet), vpstr_field), _
                            "〜", "～")
    End Function
    Public Function getLongValue(ByRef vpcls_rs As z0dbResultset, _
                                    ByVal vpstr_field As String) As Integer
        Return lvcls_oledb.getLongValue(CType(vpcls_rs.objRs, z0oleDbRecordSet), vpstr_field)
    End Function
    Public Function getDoubleValue(ByRef vpcls_rs As z0dbResultset, _
                                    ByVal vpstr_field As String) As Double
        Return lvcls_oledb.getDoubleValue(CType(vpcls_rs.objRs, z0oleDbRecordSet), vpstr_field)
    End Function
    Public Function getByteaValue(ByRef vpcls_rs As z0dbResultset, _
                                    ByVal vpstr_field As String) As Byte()
        Return lvcls_oledb.getByteaValue(CType(vpcls_rs.objRs, z0oleDbRecordSet), vpstr_field)
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : SQLデータ変換[文字列]
    Public Function getSqlString(ByVal vpstr_value As String) As String
        ' Doubles each single quote for use inside a literal, so it's becomes it''s; the caller
        ' still supplies the surrounding quotes.
        getSqlString = lvcls_str.replace_Renamed(vpstr_value, "'", "''")
    End Function
    '-------------------------------------------------------------------------------
    ' Function  : SQLデータ変換[numeric/datetime]
    Public Function getSqlLong(ByVal vpstr_value As String) As String
        ' An empty string becomes the SQL keyword null; any other text is returned unchanged and
        ' unquoted, so it must already be a valid numeric or date literal.
        Return IIf(vpstr_value = "", "null", vpstr_value)
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 終端検知
    Public Function isEOF(ByRef vpcls_rs As z0dbResultset) As Boolean
        Return lvcls_oledb.isEOF(CType(vpcls_rs.objRs, z0oleDbRecordSet))
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : レコードセット移動
    Public Function moveNext(ByRef vpcls_rs As z0dbResultset) As Boolean
        ' If the wrapper call throws, moveNext keeps its default False and the wrapper's last
        ' error is copied.
        On Error Resume Next
        moveNext = lvcls_oledb.moveNext(CType(vpcls_rs.objRs, z0oleDbRecordSet))
        If Not moveNext Then lsetError(lvcls_oledb.getLastError)
        On Error GoTo 0
    End Function

End Class
