' Runs a small report script kept as sections of a per-program properties file, driving a report
' object, an optional database connection and a store of named text values. doPrint gets the
' program id from the host object, builds the file name from the configured directory, initialises
' the report and runs the start section through ldoActionProc. Each section is a list of
' "command(arg,...)" keys that lgetAllDefines parses and leditItem hands to one leditXxx handler.
' The subroutine, iterate, loop and KeyInfo_ handlers call ldoActionProc again, so sections nest
' recursively. Handler arguments go through getArgString, where "$name" reads the value store,
' "@rs.field" reads a field of a named resultset and any other text is used as it stands. A
' handler returning False stops its section and every caller up to doPrint, which then releases
' resultsets, the database and the report.
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' 帳票プログラム作成用ツールクラス
''' </summary>
Public Class z0repTool

    'クラス名
    Const LC_CLASS_NAME  As String = "z0repTool"

    '文字列メンバー
    Private lvstr_errormessage As String                    'エラーメッセージ
    ''' <summary>
    ''' Comes from the host object's getPid in doPrint; it names the script file and is passed to
    ''' initReport and to SQL file loading.
    ''' </summary>
    Private lvstr_pid As String                             'PID
    ''' <summary>
    ''' Full path of the script file whose sections ldoActionProc reads; every section lookup reads
    ''' this one file again.
    ''' </summary>
    Private lvstr_filename As String                        'ファイル名

    'オブジェクトメンバー
    Private lvcls_this As Object                            'このクラス
    ''' <summary>
    ''' Raw startup text from setParameters; it is split into values only when an initparam command
    ''' runs, so setParameters must come before doPrint.
    ''' </summary>
    Private lvstr_params As String                          '起動パラメータ
    ''' <summary>
    ''' Value store keyed by lower-cased name, so "$Total" and "$total" are the same entry; numbers
    ''' are stored as their CStr text and read back with Val.
    ''' </summary>
    Private lvcol_vals As Collection                        '値キュー
    Private lvcol_rss As Collection                         'Resultsetキュー

    'Definesのキー
    Private lvbln_dbuse As Boolean                          'データベースを使うか
    ''' <summary>
    ''' Name looked up in the report's "define" section; deforgpage and chgorgpage set it, and the
    ''' looked-up result goes into lvstr_deforgpage for pageopen.
    ''' </summary>
    Private lvstr_defkeyorgpage As String                   '原紙ページキー
    Private lvstr_defkeyheadarea As String                  '見出し領域キー
    Private lvstr_defkeybodyarea As String                  '明細領域キー

    '変数
    Private lvstr_deforgpage As String                      '原紙ページワーク
    ''' <summary>
    ''' The four head bounds come from defheadarea and are used only by pageclose when it is asked
    ''' to format the page.
    ''' </summary>
    Private lvlng_defheadstartrow As Integer                '見出し領域開始行
    Private lvlng_defheadstartcol As Integer                '見出し領域開始列
    Private lvlng_defheadendrow As Integer                  '見出し領域終了行
    Private lvlng_defheadendcol As Integer                  '見出し領域終了列
    ''' <summary>
    ''' pageopen resets the page position to this row and, when asked, imports data at this row and
    ''' the body start column.
    ''' </summary>
    Private lvlng_defbodystartrow As Integer                '明細領域開始行
    Private lvlng_defbodystartcol As Integer                '明細領域開始列
    Private lvlng_defbodyendrow As Integer                  '明細領域終了行
    Private lvlng_defbodyendcol As Integer                  '明細領域終了列
    ''' <summary>
    ''' Depth of the loop stack and the index of its top entry; slot 0 is never filled because the
    ''' first push goes to index 1.
    ''' </summary>
    Private lvlng_loopcount As Integer                      'ループ数
    ''' <summary>
    ''' Stack of active loop commands; lloopKeyNewValue always works on the top entry, which is the
    ''' innermost running loop.
    ''' </summary>
    Private lvcls_loops() As z0repToolLoopInfo              'ループ情報
    ''' <summary>
    ''' Set only while a KeyInfo_ section runs, so the keyvalue and keybreakproc commands in that
    ''' section know which break to fill.
    ''' </summary>
    Private lvcls_activekeybreak As z0repToolKeyInfo        'アクティブなキーブレーク
    ''' <summary>
    ''' Counts pageopen commands during the run; printreport does nothing while it is zero, and
    ''' getSheetCount returns it.
    ''' </summary>
    Private lvlng_pagecount As Integer                      'ページ数
    ''' <summary>
    ''' Row where the next data line will go; pageopen sets it to the body start row and each
    ''' putline adds one, with "_row" kept equal to it.
    ''' </summary>
    Private lvlng_pagepos As Integer                        '現在行ページ上位置

    'オブジェクト
    Private lvcls_rep As z0report                           '帳票オブジェクト
    ''' <summary>
    ''' Passed as the first argument of every call on lvcls_rep, so both objects are created
    ''' together in lrepInit and released together in lrepTerm.
    ''' </summary>
    Private lvcls_repinf As z0repInfo                       '帳票情報
    ''' <summary>
    ''' Created only when dbuse is given a true value; dbselect, addparam, loop and "@" arguments
    ''' call it without a check.
    ''' </summary>
    Private lvcls_db As z0database                          'データベースオブジェクト
    Private lvcls_str As New z0string                       'Utilオブジェクト
    Private lvcls_date As New z0date                        '日付操作オブジェクト
    Private lvcls_prop As New z0property                    'プロパティファイル操作オブジェクト

    '----------------------------------------------------------------
    'クラス終了処理
    '----------------------------------------------------------------
    Private Sub Class_Terminate_Renamed()

        lunloadAllObjects()

    End Sub

    '----------------------------------------------------------------
    'エラーメッセージセット
    '----------------------------------------------------------------
    Private Sub lsetError(ByVal vpstr_value As String)

        ' Each call replaces the previous text, so getLastError reports only the most recent
        ' failure, prefixed with the class name.
        lvstr_errormessage = "(z0repTool)->" & vpstr_value

    End Sub

    '----------------------------------------------------------------
    'エラーメッセージセット(例外)
    '----------------------------------------------------------------
    Private Sub lsetErrorException()

        lsetError("[Exception]" & Err.Description & vbNewLine & Err.GetException.StackTrace)

    End Sub

    '----------------------------------------------------------------
    '値キュー初期化
    '----------------------------------------------------------------
    Private Sub linitVals()

        ' A new collection drops any values left from an earlier run on the same instance.
        lvcol_vals = New Collection

    End Sub

    '----------------------------------------------------------------
    'rs：キュー初期化
    '----------------------------------------------------------------
    Private Sub linitRss()

        lvcol_rss = New Collection

    End Sub

    '----------------------------------------------------------------
    '値キュー登録
    '----------------------------------------------------------------
    Private Sub lregVal(ByVal vpstr_key As String)

        ' Stores an empty text under the name, replacing any earlier value, so "new" and initparam
        ' also clear a name that already exists.
        setValString(vpstr_key, "")

    End Sub

    '----------------------------------------------------------------
    'rs:キュー登録
    '----------------------------------------------------------------
    Private Sub lsetRs(ByVal vpstr_key As String, _
                       ByRef rpcls_rs As z0dbResultset)

        Dim lclsw_rs As z0dbResultset

        ' An empty key stores nothing, so the resultset handed in is not kept in the queue.
        If vpstr_key <> "" Then
            ' Item and Remove raise errors when the key is missing; these are ignored so that the
            ' first store and a replacement follow the same path.
            On Error Resume Next
            lclsw_rs = CType(lvcol_rss.Item(LCase(vpstr_key)), z0dbResultset)
            If Not lclsw_rs Is Nothing Then
                ' The resultset being replaced is closed before the new one is added under the
                ' same key, so reusing a name in dbselect does not leave the old one open.
                lvcls_db.closeResultset(lclsw_rs)
                lclsw_rs = Nothing
            End If
            lvcol_rss.Remove(LCase(vpstr_key))
            lvcol_rss.Add(rpcls_rs, LCase(vpstr_key))
            On Error GoTo 0
        End If
        lclsw_rs = Nothing

    End Sub

    '----------------------------------------------------------------
    'rs:キュー取得
    '----------------------------------------------------------------
    Private Sub lgetRs(ByRef cls_rs As z0dbResultset, _
                       ByVal vpstr_key As String)

        ' A missing key raises an error that is ignored, which leaves cls_rs unchanged, so callers
        ' receive whatever they passed in.
        On Error Resume Next

        If vpstr_key <> "" Then
            cls_rs = CType(lvcol_rss.Item(LCase(vpstr_key)), z0dbResultset)
        End If

        On Error GoTo 0

    End Sub

    '----------------------------------------------------------------
    '操作：ループ:Push
    '----------------------------------------------------------------
    Private Function lloopPush(ByRef rpcls_loop As z0repToolLoopInfo) As Boolean

        ' ReDim Preserve grows the array one slot per push and keeps the entries of outer loops.
        lvlng_loopcount = lvlng_loopcount + 1
        ReDim Preserve lvcls_loops(lvlng_loopcount)
        lvcls_loops(lvlng_loopcount) = rpcls_loop
        lloopPush = True

    End Function

    '----------------------------------------------------------------
    '操作：ループ:Pop
    '----------------------------------------------------------------
    Private Function lloopPop() As Boolean

        ' The slot is cleared but the array is not shrunk; the next push reuses it.
        lvcls_loops(lvlng_loopcount) = Nothing
        lvlng_loopcount = lvlng_loopcount - 1
        lloopPop = True

    End Function

    '----------------------------------------------------------------
    '操作：ループ:キー情報ループ
    '----------------------------------------------------------------
    Private Function lloopKeyInfo(ByRef rpcls_break As z0repToolKeyInfo) As Boolean

        Dim lstr_event As String

        ' The break must be active before its section runs, because keyvalue and keybreakproc
        ' write into lvcls_activekeybreak and nothing else tells them which break to fill.
        lvcls_activekeybreak = rpcls_break
        lstr_event = "KeyInfo_" & rpcls_break.strId
        If Not ldoActionProc(lstr_event) Then
            lvcls_activekeybreak = Nothing
            Exit Function
        End If
        lvcls_activekeybreak = Nothing
        lloopKeyInfo = True

    End Function

    '----------------------------------------------------------------
    '操作：ループ:キー新値セット
    '----------------------------------------------------------------
    Private Function lloopKeyNewValue(ByVal vplng_no As Integer) As Boolean

        Dim i As Integer
        Dim lcls_break As z0repToolKeyInfo
        Dim lstr_value As String

        ' Reads the break from the top loop entry, so it relies on leditLoop pushing the loop
        ' before the first row is processed.
        lcls_break = CType(lvcls_loops(lvlng_loopcount).clsBreaks(vplng_no), z0repToolKeyInfo)
        lstr_value = ""
        For i = 0 To (lcls_break.lngKeyCount - 1)
            ' Each key value is prefixed with ":", so keys "@rs.dept" and "@rs.sec" with values
            ' "A" and "1" give ":A:1", and even one blank value gives ":", which is not empty.
            lstr_value = lstr_value & ":"
            lstr_value = lstr_value & getArgString(CStr(lcls_break.strKeys(i)))
        Next
        lcls_break.strNewKey = lstr_value
        lcls_break = Nothing

    End Function

    '----------------------------------------------------------------
    '操作：ループ:キーブレーク処理
    '----------------------------------------------------------------
    Private Function lloopKeyBreakProcs(ByRef rpcls_loop As z0repToolLoopInfo, _
                                        Optional ByVal vpbln_break As Boolean = False) As Boolean

        ' Runs once per row: every break's key is worked out first, then end sections run for
        ' changed breaks from last to first, then begin sections from first to last. With rows
        ' whose dept is A, A, B: on row 1 the current key is blank and the new key is ":A", so
        ' only begin runs. Row 2 changes nothing. Row 3 ends ":A" and begins ":B". At EOF the
        ' forced pass blanks every new key, so only end runs. Each break compares only its own key
        ' string.
        Dim i As Integer
        Dim lcls_break As z0repToolKeyInfo

        '全てのブレークの新値セット
        For i = 0 To (rpcls_loop.lngBreakCount - 1)
            lcls_break = CType(rpcls_loop.clsBreaks(i), z0repToolKeyInfo)
            ' The forced pass at EOF blanks the new key instead of reading the resultset, which
            ' has already moved past its last row.
            If vpbln_break Then
                lcls_break.strNewKey = ""
            Else
                lloopKeyNewValue(i)
            End If
            lcls_break = Nothing
        Next

        'TERM処理
        For i = (rpcls_loop.lngBreakCount - 1) To 0 Step -1
            lcls_break = CType(rpcls_loop.clsBreaks(i), z0repToolKeyInfo)

            ' An end section runs only when there is a previous key to close, so the first row
            ' never triggers one.
            If (vpbln_break) Or (lcls_break.strNowKey <> lcls_break.strNewKey) Then

                '旧値データがある場合
                If lcls_break.strNowKey <> "" Then

                    'エンド処理実行
                    If Not ldoActionProc(lcls_break.strSecend) Then
                        Exit Function
                    End If

                End If
            End If

        Next

        'Begin処理
        For i = 0 To (rpcls_loop.lngBreakCount - 1)
            lcls_break = CType(rpcls_loop.clsBreaks(i), z0repToolKeyInfo)

            ' A blank new key, as in the forced EOF pass, skips the begin section but still resets
            ' the current key below.
            If (vpbln_break) Or (lcls_break.strNowKey <> lcls_break.strNewKey) Then

                '新値がブランクではない場合
                If lcls_break.strNewKey <> "" Then

                    'ビギン処理実行
                    If Not ldoActionProc(lcls_break.strSecbegin) Then
                        Exit Function
                    End If

                End If
                ' The current key is updated only here, after the begin step, so a failing end or
                ' begin section leaves it unchanged.
                lcls_break.strNowKey = lcls_break.strNewKey

            End If
            lcls_break = Nothing

        Next

        lloopKeyBreakProcs = True
        lcls_break = Nothing


    End Function

    '----------------------------------------------------------------
    '値キュー解放
    '----------------------------------------------------------------
    Private Sub lunloadVals()

        Dim i As Integer
        Dim lng_count As Integer

        ' Removes from the last index down so the remaining indexes stay valid while removing.
        If Not lvcol_vals Is Nothing Then
            lng_count = lvcol_vals.Count
            If lng_count > 0 Then
                For i = lng_count To 1 Step -1
                    lvcol_vals.Remove(i)
                Next
            End If
            lvcol_vals = Nothing
        End If

    End Sub

    '----------------------------------------------------------------
    'rs:キュー解放
    '----------------------------------------------------------------
    Private Sub lunloadRss()

        Dim lclsw_rs As z0dbResultset
        Dim i As Integer
        Dim lng_count As Integer

        If Not lvcol_rss Is Nothing Then
            lng_count = lvcol_rss.Count
            If lng_count > 0 Then
                For i = lng_count To 1 Step -1
                    ' Each resultset is closed through lvcls_db before it leaves the queue, last
                    ' first.
                    lclsw_rs = CType(lvcol_rss.Item(i), z0dbResultset)
                    lvcls_db.closeResultset(lclsw_rs)
                    lvcol_rss.Remove(i)
                Next
            End If
            lvcol_rss = Nothing
        End If

    End Sub

    '----------------------------------------------------------------
    'オブジェクト全て解放
    '----------------------------------------------------------------
    Private Sub lunloadAllObjects()

        ' Resultsets are closed before the connection is dropped, because closeResultset goes
        ' through lvcls_db.
        lunloadRss()
        If Not lvcls_db Is Nothing Then
            lvcls_db.disconnect()
            lvcls_db = Nothing
        End If
        lunloadVals()

    End Sub

    '----------------------------------------------------------------
    '値キー取得
    '----------------------------------------------------------------
    Private Function lgetValKey(ByRef str_key As String, _
                                ByVal vpstr_value As String) As Boolean

        ' "$total" returns True and sets the key to "total"; other text returns False and leaves
        ' str_key unchanged, so a handler given a literal where it needs "$name" ends up with an
        ' empty key and stores nothing.
        If Left(vpstr_value, 1) = "$" Then
            lgetValKey = True
            str_key = Mid(vpstr_value, 2)
        End If

    End Function

    '----------------------------------------------------------------
    'rsキー取得
    '----------------------------------------------------------------
    Private Function lgetRsKey(ByRef str_key As String, _
                               ByRef str_field As String, _
                               ByVal vpstr_value As String) As Boolean

        Dim lsht_i As Short

        ' "@orders.amount" gives key "orders" and field "amount"; "@orders" with no dot gives the
        ' key and an empty field; text without "@" returns False and sets neither.
        If Left(vpstr_value, 1) = "@" Then
            lgetRsKey = True
            str_key = Mid(vpstr_value, 2)
            ' Only the first dot splits, so "@a.b.c" gives key "a" and field "b.c".
            lsht_i = InStr(1, str_key, ".")
            If lsht_i < 1 Then
                str_field = ""
            Else
                str_field = Mid$(str_key, lsht_i + 1)
                str_key = Left$(str_key, lsht_i - 1)
            End If
        End If

    End Function

    '----------------------------------------------------------------
    '帳票オブジェクト初期化
    '----------------------------------------------------------------
    Private Function lrepInit() As Boolean

        ' Both objects are created anew for each doPrint, and initReport receives the program id.
        lvcls_rep = New z0report
        lvcls_repinf = New z0repInfo

        If Not lvcls_rep.initReport(lvcls_repinf, lvstr_pid) Then
            Exit Function
        End If
        lrepInit = True

    End Function

    '----------------------------------------------------------------
    '帳票オブジェクト終了
    '----------------------------------------------------------------
    Private Sub lrepTerm()

        ' termReport runs only when a report was created, so this is harmless after a failed
        ' lrepInit or a second call.
        If Not lvcls_rep Is Nothing Then
            lvcls_rep.termReport(lvcls_repinf)
            lvcls_repinf = Nothing
            lvcls_rep = Nothing
        End If

    End Sub

    '----------------------------------------------------------------
    'dbuse
    '----------------------------------------------------------------
    Private Function leditDbuse(ByVal vplng_paramcount As Integer, _
                                ByRef vpstr_params() As String) As Boolean

        ' The first argument goes through CBool, so "True", "False" or numeric text such as "1" or
        ' "0" work, and text CBool cannot convert raises an error.
        lvbln_dbuse = CBool(vpstr_params(0))
        If lvbln_dbuse Then
            lvcls_db = New z0database
            If Not lvcls_db.connect() Then
                lsetError(lvcls_db.getLastError)
                Exit Function
            End If
        End If
        leditDbuse = True

    End Function

    '----------------------------------------------------------------
    'dbselect
    '----------------------------------------------------------------
    Private Function leditDbselect(ByVal vplng_paramcount As Integer, _
                                   ByRef vpstr_params() As String) As Boolean

        Dim lcls_rs As New z0dbResultset
        Dim lstr_sqlfile As String
        Dim lstr_param As String
        Dim lstr_key As String
        Dim lstr_field As String

        ' Arguments: the SQL file name as written, the target "@name" for the resultset, and an
        ' optional "$name" whose value is passed to openResultsetFile.
        lstr_sqlfile = vpstr_params(0)
        lgetRsKey(lstr_key, lstr_field, vpstr_params(1))
        ' With only two arguments the parameter key stays unset and getValString looks nothing up.
        If vplng_paramcount > 2 Then
            lgetValKey(lstr_param, vpstr_params(2))
        End If
        If Not lvcls_db.openResultsetFile(lcls_rs, lvstr_pid, lstr_sqlfile, getValString(lstr_param)) Then
            lsetError(lvcls_db.getLastError)
            Exit Function
        End If
        ' The resultset is stored only after it opened without error; on failure the database
        ' error text becomes this class's error.
        lsetRs(lstr_key, lcls_rs)
        leditDbselect = True

    End Function

    '----------------------------------------------------------------
    'initparam
    '----------------------------------------------------------------
    Private Function leditInitparam(ByVal vplng_paramcount As Integer, _
                                    ByRef vpstr_params() As String) As Boolean

        Dim lcls_utl As New z0procUtils
        Dim lng_count As Integer
        Dim lng_i As Integer
        Dim astr_params() As String

        ' The startup string is split by the helper object; when it yields no array, UBound raises
        ' an error that is ignored, leaving the count at zero.
        lcls_utl.getParams(lvstr_params, astr_params)
        On Error Resume Next
        lng_count = UBound(astr_params) + 1
        On Error GoTo 0
        ' Each argument is a value name and gets the parsed value at the same position; if the
        ' command lists three names and the parser yields two values, the third name gets empty
        ' text.
        For lng_i = 0 To (vplng_paramcount - 1)
            lregVal(vpstr_params(lng_i))
            If lng_i < lng_count Then
                setValString(vpstr_params(lng_i), astr_params(lng_i))
            Else
                setValString(vpstr_params(lng_i), "")
            End If
        Next
        leditInitparam = True

    End Function

    '----------------------------------------------------------------
    'filename
    '----------------------------------------------------------------
    Private Function leditFilename(ByVal vplng_paramcount As Integer, _
                                   ByRef vpstr_params() As String) As Boolean

        ' The name goes through getArgString, so it can be built from stored values before it is
        ' handed to the report.
        If Not lvcls_rep.setFilename(lvcls_repinf, getArgString(vpstr_params(0))) Then
            Exit Function
        End If
        leditFilename = True

    End Function

    '----------------------------------------------------------------
    'deforgpage
    '----------------------------------------------------------------
    Private Function leditDeforgpage(ByVal vplng_paramcount As Integer, _
                                     ByRef vpstr_params() As String) As Boolean

        ' Reads the define entry named by the argument into lvstr_deforgpage; a failed lookup
        ' fails the command.
        lvstr_defkeyorgpage = getArgString(vpstr_params(0))
        If Not lvcls_rep.getDefString(lvcls_repinf, "define", lvstr_defkeyorgpage, lvstr_deforgpage) Then
            Exit Function
        End If
        leditDeforgpage = True

    End Function

    '----------------------------------------------------------------
    'chgorgpage
    '----------------------------------------------------------------
    Private Function leditChgorgpage(ByVal vplng_paramcount As Integer, _
                                     ByRef vpstr_params() As String) As Boolean

        Dim lstr_param As String
        Dim lstr_case As String

        lvstr_defkeyorgpage = getArgString(vpstr_params(0))
        lstr_param = getArgString(vpstr_params(1))
        lstr_case = getArgString(vpstr_params(2))
        ' Arguments are the default key, a value, a value to match and an alternative key: with
        ' "$kind" holding "2", chgorgpage(base,$kind,2,alt) looks up "alt", while any other value
        ' of kind looks up "base".
        If lstr_param = lstr_case Then
            lvstr_defkeyorgpage = getArgString(vpstr_params(3))
        End If
        If Not lvcls_rep.getDefString(lvcls_repinf, "define", lvstr_defkeyorgpage, lvstr_deforgpage) Then
            Exit Function
        End If
        leditChgorgpage = True

    End Function

    '----------------------------------------------------------------
    'defheadarea
    '----------------------------------------------------------------
    Private Function leditDefheadarea(ByVal vplng_paramcount As Integer, _
                                      ByRef vpstr_params() As String) As Boolean

        lvstr_defkeyheadarea = getArgString(vpstr_params(0))
        ' Looks up the named range in the report's "name" definitions and keeps its four bounds
        ' for pageclose.
        If Not lvcls_rep.getDefRange(lvcls_repinf, _
                                     "name", _
                                     lvstr_defkeyheadarea, _
                                     lvlng_defheadstartrow, _
                                     lvlng_defheadstartcol, _
                                     lvlng_defheadendrow, _
                                     lvlng_defheadendcol) Then
            Exit Function
        End If

        ' The bounds are also stored as "_headstartrow" and the other three names, so script
        ' commands can use them as "$_headstartrow" arguments.
        setValNumber("_headstartrow", lvlng_defheadstartrow)
        setValNumber("_headstartcol", lvlng_defheadstartcol)
        setValNumber("_headendrow", lvlng_defheadendrow)
        setValNumber("_headendcol", lvlng_defheadendcol)
        leditDefheadarea = True

    End Function

    '----------------------------------------------------------------
    'defbodyarea
    '----------------------------------------------------------------
    Private Function leditDefbodyarea(ByVal vplng_paramcount As Integer, _
                                      ByRef vpstr_params() As String) As Boolean

        lvstr_defkeybodyarea = getArgString(vpstr_params(0))
        ' Same as defheadarea for the body; pageopen reads the start row and column, and pageclose
        ' reads the start and end rows.
        If Not lvcls_rep.getDefRange(lvcls_repinf, _
                                     "name", _
                                     lvstr_defkeybodyarea, _
                                     lvlng_defbodystartrow, _
                                     lvlng_defbodystartcol, _
                                     lvlng_defbodyendrow, _
                                     lvlng_defbodyendcol) Then
            Exit Function
        End If

        ' Exposed as "$_bodystartrow" and the other three names for script arithmetic and cell
        ' placement.
        setValNumber("_bodystartrow", lvlng_defbodystartrow)
        setValNumber("_bodystartcol", lvlng_defbodystartcol)
        setValNumber("_bodyendrow", lvlng_defbodyendrow)
        setValNumber("_bodyendcol", lvlng_defbodyendcol)
        leditDefbodyarea = True

    End Function

    '----------------------------------------------------------------
    'new
    '----------------------------------------------------------------
    Private Function leditNew(ByVal vplng_paramcount As Integer, _
                              ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String

        ' The name must be given as "$name"; any other argument form leaves the store unchanged.
        If lgetValKey(lstr_key, vpstr_params(0)) Then
            lregVal(lstr_key)
        End If
        leditNew = True

    End Function

    '----------------------------------------------------------------
    'addparam
    '----------------------------------------------------------------
    Private Function leditAddparam(ByVal vplng_paramcount As Integer, _
                                   ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lstr_value As String

        ' Appends to a "$name" value the argument text as converted by the database object's
        ' getSqlString, so it needs dbuse to have created the database first.
        If lgetValKey(lstr_key, vpstr_params(0)) Then
            lstr_value = getArgString(vpstr_params(1))
            setValString(lstr_key, _
                         lvcls_str.addParam(getValString(lstr_key), _
                                            lvcls_db.getSqlString(lstr_value)))
        End If
        leditAddparam = True

    End Function

    '----------------------------------------------------------------
    'setdouble
    '----------------------------------------------------------------
    Private Function leditSetdouble(ByVal vplng_paramcount As Integer, _
                                    ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String

        ' Stores Val of the second argument, so "12.5" gives 12.5, "12abc" gives 12 and text that
        ' does not start with a number gives 0.
        lgetValKey(lstr_key, vpstr_params(0))
        setValNumber(lstr_key, _
                     Val(getArgString(vpstr_params(1))))
        leditSetdouble = True

    End Function

    '----------------------------------------------------------------
    'sum
    '----------------------------------------------------------------
    Private Function leditSum(ByVal vplng_paramcount As Integer, _
                              ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String

        ' Adds to the stored value, where a missing name counts as 0: with "$total" at "150" and
        ' an argument "25.5" the new text is "175.5".
        lgetValKey(lstr_key, vpstr_params(0))
        setValNumber(lstr_key, _
                     getValNumber(lstr_key) + _
                     Val(getArgString(vpstr_params(1))))
        leditSum = True

    End Function

    '----------------------------------------------------------------
    'diff
    '----------------------------------------------------------------
    Private Function leditDiff(ByVal vplng_paramcount As Integer, _
                               ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String

        ' Subtracts using the same Val rules as sum, with a missing name counting as 0.
        lgetValKey(lstr_key, vpstr_params(0))
        setValNumber(lstr_key, _
                     getValNumber(lstr_key) - _
                     Val(getArgString(vpstr_params(1))))
        leditDiff = True

    End Function

    '----------------------------------------------------------------
    'div
    '----------------------------------------------------------------
    Private Function leditDiv(ByVal vplng_paramcount As Integer, _
                              ByRef vpstr_params() As String) As Boolean

        Dim lint_dividend As Integer
        Dim lint_divisor As Integer
        Dim lstr_quotientkey As String
        Dim lstr_remainderkey As String

        ' Arguments: dividend, divisor, then "$name" targets for the quotient and the remainder.
        lgetValKey(lstr_quotientkey, vpstr_params(2))
        lgetValKey(lstr_remainderkey, vpstr_params(3))
        ' Both operands go through CInt, so fractional text is rounded to a whole number before
        ' dividing.
        lint_dividend = CInt(Val(getArgString(vpstr_params(0))))
        lint_divisor = CInt(Val(getArgString(vpstr_params(1))))
        ' A zero in param 1 fails the command before either key is set.
        If lint_divisor = 0 Then
            Call lsetError("コマンド｢div｣の除数が0です。")
            Exit Function
        End If
        ' With dividend 17 and divisor 5 the quotient stored is 3 and the remainder 2.
        setValNumber(lstr_quotientkey, _
                     Int(lint_dividend / lint_divisor))
        setValNumber(lstr_remainderkey, _
                     lint_dividend Mod lint_divisor)
        leditDiv = True

    End Function

    '----------------------------------------------------------------
    'cmp
    '----------------------------------------------------------------
    Private Function leditCmp(ByVal vplng_paramcount As Integer, _
                              ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lint_val As Integer
        Dim lint_param1 As Integer
        Dim lint_param2 As Integer

        lgetValKey(lstr_key, vpstr_params(0))
        ' Both values are rounded by CInt before comparing, so "2.4" and "2" compare equal and
        ' store 0; a smaller first value stores -1 and a larger one stores 1.
        lint_param1 = CInt(Val(getArgString(vpstr_params(1))))
        lint_param2 = CInt(Val(getArgString(vpstr_params(2))))

        lint_val = 0
        If lint_param1 < lint_param2 Then
            lint_val = -1
        ElseIf lint_param1 > lint_param2 Then
            lint_val = 1
        End If
        setValNumber(lstr_key, lint_val)
        leditCmp = True

    End Function

    '----------------------------------------------------------------
    'concatenate
    '----------------------------------------------------------------
    Private Function leditConcatenate(ByVal vplng_paramcount As Integer, _
                                      ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lstr_string As String
        Dim lng_i As Integer

        lgetValKey(lstr_key, vpstr_params(0))
        lstr_string = ""
        ' All arguments after the target are resolved and joined with no separator; with only the
        ' target, empty text is stored.
        For lng_i = 1 To (vplng_paramcount - 1)
            lstr_string = lstr_string & getArgString(vpstr_params(lng_i))
        Next
        setValString(lstr_key, lstr_string)
        leditConcatenate = True

    End Function

    '----------------------------------------------------------------
    'substring
    '----------------------------------------------------------------
    Private Function leditSubstring(ByVal vplng_paramcount As Integer, _
                                    ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lstr_param As String
        Dim lint_start As Integer
        Dim lint_size As Integer

        lgetValKey(lstr_key, vpstr_params(0))
        lstr_param = getArgString(vpstr_params(1))
        ' Start and length are read as numbers and narrowed to Short for midValue, so values
        ' beyond the Short range raise an overflow error.
        lint_start = CInt(Val(getArgString(vpstr_params(2))))
        lint_size = CInt(Val(getArgString(vpstr_params(3))))

        lstr_param = lvcls_str.midValue(lstr_param, _
                                 CShort(lint_start), _
                                 CShort(lint_size))
        setValString(lstr_key, lstr_param)
        leditSubstring = True

    End Function

    '----------------------------------------------------------------
    'formatstring
    '----------------------------------------------------------------
    Private Function leditFormatstring(ByVal vplng_paramcount As Integer, _
                                       ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lstr_param As String

        lgetValKey(lstr_key, vpstr_params(0))
        lstr_param = getArgString(vpstr_params(1))
        ' Empty source text is stored as empty text without calling Format.
        If lstr_param <> "" Then
            ' The pattern argument is passed as written and not resolved through getArgString, so
            ' it cannot come from a "$" or "@" reference.
            lstr_param = VB6.Format(lstr_param, vpstr_params(2))
        End If
        setValString(lstr_key, lstr_param)
        leditFormatstring = True

    End Function

    '----------------------------------------------------------------
    'case
    '----------------------------------------------------------------
    Private Function leditCase(ByVal vplng_paramcount As Integer, _
                               ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lstr_case As String
        Dim lstr_param As String
        Dim lng_i As Integer

        lgetValKey(lstr_key, vpstr_params(0))
        lstr_case = getArgString(vpstr_params(1))
        lstr_param = ""
        ' After the target and selector, arguments come in match and result pairs with an optional
        ' default last: case($out,$code,1,Yes,2,No,Other) checks "1", then "2", and stores "Other"
        ' when neither matches.
        For lng_i = 2 To (vplng_paramcount - 1) Step 2
            If lng_i < (vplng_paramcount - 1) Then
                If lstr_case = getArgString(vpstr_params(lng_i)) Then
                    lstr_param = getArgString(vpstr_params(lng_i + 1))
                    Exit For
                End If
            Else
                ' A lone last argument is the default; with an even total count there is no
                ' default and empty text is stored when nothing matches.
                lstr_param = getArgString(vpstr_params(lng_i))
            End If
        Next
        setValString(lstr_key, lstr_param)
        leditCase = True

    End Function

    '----------------------------------------------------------------
    'multiline
    '----------------------------------------------------------------
    Private Function leditMultiline(ByVal vplng_paramcount As Integer, _
                               ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lstr_param As String
        Dim lstr_line As String
        Dim lint_line As Integer
        Dim lint_count As Integer
        Dim lint_index As Integer
        Dim astr_lines() As String

        lgetValKey(lstr_key, vpstr_params(0))
        lstr_param = getArgString(vpstr_params(1))
        lint_line = CInt(Val(getArgString(vpstr_params(2))))
        lint_index = CInt(Val(getArgString(vpstr_params(3))))
        ' Arguments: target, source text, a number passed to getMultiline, and the index of the
        ' line to keep from the lines it returns.
        lvcls_str.getMultiline(lstr_param, lint_line, lint_count, astr_lines)
        ' An index at or past the returned line count leaves the stored value empty.
        If lint_index < lint_count Then
            lstr_line = astr_lines(lint_index)
        End If
        setValString(lstr_key, lstr_line)
        leditMultiline = True

    End Function

    '----------------------------------------------------------------
    'putcell
    '----------------------------------------------------------------
    Private Function leditPutcell(ByVal vplng_paramcount As Integer, _
                                  ByRef vpstr_params() As String) As Boolean

        Dim lint_row As Integer
        Dim lint_col As Integer
        Dim lstr_value As String

        lint_row = CInt(Val(getArgString(vpstr_params(0))))
        lint_col = CInt(Val(getArgString(vpstr_params(1))))
        lstr_value = getArgString(vpstr_params(2))
        ' Text containing a line break is passed through getCsvString before it goes to the
        ' report.
        If InStr(lstr_value, vbNewLine) > 0 Then
            lstr_value = lvcls_str.getCsvString(lstr_value, "")
        End If
        If Not lvcls_rep.putCmdSetValue(lvcls_repinf, lint_row, lint_col, lstr_value) Then
            Exit Function
        End If
        leditPutcell = True

    End Function

    '----------------------------------------------------------------
    'putformula
    '----------------------------------------------------------------
    Private Function leditPutformula(ByVal vplng_paramcount As Integer, _
                                     ByRef vpstr_params() As String) As Boolean

        Dim lint_row As Integer
        Dim lint_col As Integer
        Dim lstr_value As String

        lint_row = CInt(Val(getArgString(vpstr_params(0))))
        lint_col = CInt(Val(getArgString(vpstr_params(1))))
        lstr_value = getArgString(vpstr_params(2))
        ' The leading "=" is added here, so the script argument is the formula without it.
        If Not lvcls_rep.putCmdSetFormula(lvcls_repinf, lint_row, lint_col, ("=" & lstr_value)) Then
            Exit Function
        End If
        leditPutformula = True

    End Function

    '----------------------------------------------------------------
    'putline
    '----------------------------------------------------------------
    Private Function leditPutline(ByVal vplng_paramcount As Integer, _
                                  ByRef vpstr_params() As String) As Boolean

        Dim lint_i As Integer
        Dim lstr_line As String
        Dim lstr_cell As String

        lstr_line = ""
        ' Every argument becomes one CSV cell through getCsvValue: the first starts the line and
        ' each later one is appended with addCsv.
        For lint_i = 0 To (vplng_paramcount - 1)
            lstr_cell = getCsvValue(vpstr_params(lint_i))
            If lint_i = 0 Then
                lstr_line = lstr_cell
            Else
                lvcls_str.addCsv(lstr_line, lstr_cell)
            End If
        Next
        If Not lvcls_rep.putDatLine(lvcls_repinf, lstr_line) Then
            Exit Function
        End If
        ' Position and "_row" advance only after a successful write; with the body starting at row
        ' 5, three putline commands leave "_row" at 8.
        lvlng_pagepos = lvlng_pagepos + 1
        setValNumber("_row", lvlng_pagepos)
        leditPutline = True

    End Function

    '----------------------------------------------------------------
    'putheader
    '----------------------------------------------------------------
    Private Function leditPutheader(ByVal vplng_paramcount As Integer, _
                                    ByRef vpstr_params() As String) As Boolean

        Dim lstr_align As String
        Dim lint_align As Integer
        Dim lstr_string As String

        lstr_align = getArgString(vpstr_params(0))
        ' Alignment text is matched without regard to case: left 1, center 2, right 3, and any
        ' other text passes 0.
        Select Case LCase(lstr_align)
            Case "left"
                lint_align = 1
            Case "center"
                lint_align = 2
            Case "right"
                lint_align = 3
        End Select
        lstr_string = getArgString(vpstr_params(1))
        If Not lvcls_rep.putCmdSetHeader(lvcls_repinf, lint_align, lstr_string) Then
            Exit Function
        End If
        leditPutheader = True

    End Function

    '----------------------------------------------------------------
    'putfooter
    '----------------------------------------------------------------
    Private Function leditPutfooter(ByVal vplng_paramcount As Integer, _
                                    ByRef vpstr_params() As String) As Boolean

        Dim lstr_align As String
        Dim lint_align As Integer
        Dim lstr_string As String

        lstr_align = getArgString(vpstr_params(0))
        ' Same alignment mapping as putheader, sent to the footer instead.
        Select Case LCase(lstr_align)
            Case "left"
                lint_align = 1
            Case "center"
                lint_align = 2
            Case "right"
                lint_align = 3
        End Select
        lstr_string = getArgString(vpstr_params(1))
        If Not lvcls_rep.putCmdSetFooter(lvcls_repinf, lint_align, lstr_string) Then
            Exit Function
        End If
        leditPutfooter = True

    End Function

    '----------------------------------------------------------------
    'setborder
    '----------------------------------------------------------------
    Private Function leditSetborder(ByVal vplng_paramcount As Integer, _
                                    ByRef vpstr_params() As String) As Boolean

        Dim lint_borderstyle As Integer
        Dim lint_left As Integer
        Dim lint_top As Integer
        Dim lint_right As Integer
        Dim lint_bottom As Integer
        Dim lint_row As Integer
        Dim lint_col As Integer
        Dim lint_rowcount As Integer
        Dim lint_colcount As Integer
        Dim lstr_direction As String

        ' Reads ten numeric or text arguments in script order, then combines them into the range
        ' and style passed to putCmdSetBorder.
        lint_row = CInt(Val(getArgString(vpstr_params(0))))
        lint_col = CInt(Val(getArgString(vpstr_params(1))))
        lint_left = CInt(Val(getArgString(vpstr_params(2))))
        lint_top = CInt(Val(getArgString(vpstr_params(3))))
        lint_rowcount = CInt(Val(getArgString(vpstr_params(4))))
        lint_colcount = CInt(Val(getArgString(vpstr_params(5))))
        lstr_direction = getArgString(vpstr_params(6))
        lint_right = CInt(Val(getArgString(vpstr_params(7))))
        lint_bottom = CInt(Val(getArgString(vpstr_params(8))))
        lint_borderstyle = CInt(Val(getArgString(vpstr_params(9))))

        If Not lvcls_rep.putCmdSetBorder( _
                                          lvcls_repinf, _
                                          lint_row + lint_col, _
                                          lint_left + lint_top, _
                                          lint_row + lint_col + lint_rowcount - 1, _
                                          lint_left + lint_top + lint_colcount - 1, _
                                          lstr_direction, _
                                          lint_right, _
                                          lint_bottom, _
                                          lint_borderstyle) Then
            Exit Function
        End If
        leditSetborder = True

    End Function

    '----------------------------------------------------------------
    'formatspecialrow
    '----------------------------------------------------------------
    Private Function leditFormatspecialrow(ByVal vplng_paramcount As Integer, _
                                           ByRef vpstr_params() As String) As Boolean

        Dim lint_row As Integer
        Dim lint_rowcount As Integer
        Dim lint_fromcol As Integer
        Dim lint_tocol As Integer

        lint_row = CInt(Val(getArgString(vpstr_params(0))))
        lint_rowcount = CInt(Val(getArgString(vpstr_params(1))))
        lint_fromcol = CInt(Val(getArgString(vpstr_params(2))))
        lint_tocol = CInt(Val(getArgString(vpstr_params(3))))
        If Not lvcls_rep.putCmdFormatSpecialRow( _
                                                 lvcls_repinf, _
                                                 lint_row + lint_rowcount, _
                                                 lint_row + lint_rowcount + lint_tocol - 1, _
                                                 lint_fromcol, _
                                                 lint_fromcol + lint_tocol - 1) Then
            Exit Function
        End If
        leditFormatspecialrow = True

    End Function

    '----------------------------------------------------------------
    'vpagebreak
    '----------------------------------------------------------------
    Private Function leditVpagebreak(ByVal vplng_paramcount As Integer, _
                                     ByRef vpstr_params() As String) As Boolean

        Dim lint_col As Integer
        ' The column is resolved and rounded by CInt, then handed to the report as a vertical page
        ' break.
        lint_col = CInt(Val(getArgString(vpstr_params(0))))
        If Not lvcls_rep.putCmdVPageBreak(lvcls_repinf, lint_col) Then
            Exit Function
        End If
        leditVpagebreak = True

    End Function

    '----------------------------------------------------------------
    'hpagebreak
    '----------------------------------------------------------------
    Private Function leditHpagebreak(ByVal vplng_paramcount As Integer, _
                                     ByRef vpstr_params() As String) As Boolean

        Dim lint_row As Integer
        ' The row is resolved and rounded by CInt, then handed to the report as a horizontal page
        ' break.
        lint_row = CInt(Val(getArgString(vpstr_params(0))))
        If Not lvcls_rep.putCmdHPageBreak(lvcls_repinf, lint_row) Then
            Exit Function
        End If
        leditHpagebreak = True

    End Function

    '----------------------------------------------------------------
    'pageopen
    '----------------------------------------------------------------
    Private Function leditPageopen(ByVal vplng_paramcount As Integer, _
                                   ByRef vpstr_params() As String) As Boolean

        Dim lbln_key As Boolean

        ' The optional first argument goes through CBool and decides whether data is imported at
        ' the body start after the new page is made.
        If vplng_paramcount > 0 Then
            lbln_key = CBool(vpstr_params(0))
        End If
        If Not lvcls_rep.openDat(lvcls_repinf) Then
            Exit Function
        End If
        ' The page counts as opened once openDat succeeds, even if a later step in this command
        ' fails.
        lvlng_pagecount = lvlng_pagecount + 1
        lvlng_pagepos = lvlng_defbodystartrow
        setValNumber("_row", lvlng_pagepos)
        ' Uses the define looked up by deforgpage or chgorgpage, so one of those must run before
        ' pageopen.
        If Not lvcls_rep.putCmdNewPage(lvcls_repinf, lvstr_deforgpage) Then
            Exit Function
        End If
        If lbln_key Then
            If Not lvcls_rep.putCmdImport(lvcls_repinf, lvlng_defbodystartrow, lvlng_defbodystartcol) Then
                Exit Function
            End If
        End If
        leditPageopen = True

    End Function

    '----------------------------------------------------------------
    'pageclose
    '----------------------------------------------------------------
    Private Function leditPageclose(ByVal vplng_paramcount As Integer, _
                                    ByRef vpstr_params() As String) As Boolean

        Dim lbln_key As Boolean

        If vplng_paramcount > 0 Then
            lbln_key = CBool(vpstr_params(0))
        End If
        ' The optional flag applies the normal formatting with the head and body rows from
        ' defheadarea and defbodyarea before closing.
        If lbln_key Then
            If Not lvcls_rep.putCmdFormatNormal(lvcls_repinf, _
                                                lvlng_defheadstartrow, _
                                                lvlng_defheadendrow, _
                                                lvlng_defbodystartrow, _
                                                lvlng_defbodyendrow) Then
                Exit Function
            End If
        End If
        ' The close runs whether or not formatting was requested, and its result is not checked.
        lvcls_rep.closeDat(lvcls_repinf)
        leditPageclose = True

    End Function

    '----------------------------------------------------------------
    'printreport
    '----------------------------------------------------------------
    Private Function leditPrintreport(ByVal vplng_paramcount As Integer, _
                                      ByRef vpstr_params() As String) As Boolean

        Dim lstr_key As String
        Dim lstr_case As String

        ' Does nothing when no page was opened, so a script that produced no pages still finishes
        ' without error.
        If lvlng_pagecount > 0 Then
            lstr_key = getArgString(vpstr_params(0))
            lstr_case = LCase(lstr_key)
            ' "1" previews and "0" prints; any other value does neither and the command still
            ' succeeds.
            Select Case lstr_case
                Case "1"
                    If Not lvcls_rep.doPreview(lvcls_repinf) Then
                        Exit Function
                    End If
                Case "0"
                    If Not lvcls_rep.doPrint(lvcls_repinf) Then
                        Exit Function
                    End If
            End Select
        End If
        leditPrintreport = True

    End Function

    '----------------------------------------------------------------
    'iterate
    '----------------------------------------------------------------
    Private Function leditIterate(ByVal vplng_paramcount As Integer, _
                                  ByRef vpstr_params() As String) As Boolean

        Dim lstr_subroutine As String
        Dim lint_counter As Integer
        Dim i As Integer

        ' The section name is taken as written; the count is resolved and rounded, and zero or a
        ' negative count runs the section no times.
        lstr_subroutine = vpstr_params(0)
        lint_counter = CInt(Val(getArgString(vpstr_params(1))))
        For i = 0 To (lint_counter - 1)
            If Not ldoActionProc(lstr_subroutine) Then
                Exit Function
            End If
        Next
        leditIterate = True

    End Function

    '----------------------------------------------------------------
    'loop
    '----------------------------------------------------------------
    Private Function leditLoop(ByVal vplng_paramcount As Integer, _
                               ByRef vpstr_params() As String) As Boolean

        Dim lcls_rs As z0dbResultset
        Dim lstr_subroutine As String
        Dim lstr_key As String
        Dim lstr_field As String
        Dim lcls_loop As New z0repToolLoopInfo
        Dim lcls_breaks() As z0repToolKeyInfo
        Dim i As Integer

        'SQL取得
        lstr_subroutine = vpstr_params(0)
        ' Arguments: body section name, the "@name" of a resultset stored by dbselect, then any
        ' number of break ids.
        lgetRsKey(lstr_key, lstr_field, vpstr_params(1))
        lcls_loop.strRskey = lstr_key
        lgetRs(lcls_rs, lstr_key)

        'データがある場合
        If Not lvcls_db.isEOF(lcls_rs) Then

            'ブレークカウント設定
            lcls_loop.lngBreakCount = vplng_paramcount - 2

            'ブレークがある場合
            If lcls_loop.lngBreakCount > 0 Then
                ' Each break id gets its own key info, filled by running section "KeyInfo_" plus
                ' the id, so id "dept" runs "KeyInfo_dept".
                ReDim lcls_breaks(lcls_loop.lngBreakCount - 1)
                For i = 0 To (lcls_loop.lngBreakCount - 1)
                    lcls_breaks(i) = New z0repToolKeyInfo
                    lcls_breaks(i).strId = vpstr_params(2 + i)
                    ' A failing KeyInfo section stops the command before the loop is pushed.
                    If Not lloopKeyInfo(lcls_breaks(i)) Then
                        Exit Function
                    End If
                Next
                lcls_loop.clsBreaks = VB6.CopyArray(lcls_breaks)
            End If
            ' The loop is pushed before the first row so lloopKeyNewValue, which reads the top of
            ' the stack, finds these breaks, and nested loops push above it.
            lloopPush(lcls_loop)

            '行ループ
            Do
                ' Break handling runs before the body for each row, so a group's begin section
                ' precedes its first row.
                If Not lloopKeyBreakProcs(lcls_loop) Then
                    Exit Function
                End If
                If Not ldoActionProc(lstr_subroutine) Then
                    Exit Function
                End If

                ' After the last row the forced break pass closes every open group, then the loop
                ' is popped so an outer loop becomes the top again.
                lvcls_db.moveNext(lcls_rs)
                If lvcls_db.isEOF(lcls_rs) Then
                    If Not lloopKeyBreakProcs(lcls_loop, True) Then
                        Exit Function
                    End If
                    If Not lloopPop() Then
                        Exit Function
                    End If
                    Exit Do
                End If
            Loop
        End If

        leditLoop = True
        lcls_rs = Nothing

    End Function

    '----------------------------------------------------------------
    'keyvalue
    '----------------------------------------------------------------
    Private Function leditKeyvalue(ByVal vplng_paramcount As Integer, _
                                   ByRef vpstr_params() As String) As Boolean

        Dim astr_keys() As String
        Dim i As Integer

        ' Stores the arguments as written, not resolved, so each row's values are read when
        ' lloopKeyNewValue resolves them; this relies on being run inside a KeyInfo_ section.
        lvcls_activekeybreak.lngKeyCount = vplng_paramcount
        ReDim astr_keys(lvcls_activekeybreak.lngKeyCount - 1)
        For i = 0 To (lvcls_activekeybreak.lngKeyCount - 1)
            astr_keys(i) = vpstr_params(i)
        Next
        lvcls_activekeybreak.strKeys = VB6.CopyArray(astr_keys)
        leditKeyvalue = True

    End Function

    '-----------------------------------------------------------------------
    'keybreakproc
    '-----------------------------------------------------------------------
    Private Function leditKeybreakproc(ByVal vplng_paramcount As Integer, _
                                      ByRef vpstr_params() As String) As Boolean

        ' Names of the sections run when this break's key starts and ends; an empty name makes
        ' that step a no-op, since ldoActionProc ignores it.
        lvcls_activekeybreak.strSecbegin = vpstr_params(0)
        lvcls_activekeybreak.strSecend = vpstr_params(1)
        leditKeybreakproc = True

    End Function

    '----------------------------------------------------------------
    'subroutine
    '----------------------------------------------------------------
    Private Function leditSubroutine(ByVal vplng_paramcount As Integer, _
                                     ByRef vpstr_params() As String) As Boolean

        Dim lstr_subroutine As String

        ' The section name is used as written, and its failure fails this command.
        lstr_subroutine = vpstr_params(0)
        If Not ldoActionProc(lstr_subroutine) Then
            Exit Function
        End If
        leditSubroutine = True

    End Function

    '----------------------------------------------------------------
    'action
    '----------------------------------------------------------------
    Private Function leditAction(ByVal vplng_paramcount As Integer, _
                                 ByRef vpstr_params() As String) As Boolean

        Dim lstr_command As String
        Dim lstr_params() As String
        Dim lng_count As Integer
        Dim i As Integer

        lstr_command = vpstr_params(0)
        ' The first argument is the command name and the rest are shifted down one place; with no
        ' further arguments the array is left unallocated.
        lng_count = UBound(vpstr_params)
        If lng_count > 0 Then
            ReDim lstr_params(lng_count - 1)
            For i = 0 To (lng_count - 1)
                lstr_params(i) = vpstr_params(1 + i)
            Next
        End If
        ' Hands the command to the host object passed to doPrint through a late-bound dispatch
        ' call, with this instance as the first argument; its result is not checked.
        lvcls_this.dispatch(Me, lstr_command, lstr_params)
        leditAction = True

    End Function

    '----------------------------------------------------------------------------------
    ' （内部使用）すべての定義を取得する
    '----------------------------------------------------------------------------------
    Private Function lgetAllDefines(ByVal vpstr_filename As String, _
                                    ByVal vpstr_section As String, _
                                    ByRef rplng_count As Integer, _
                                    ByRef rpcls_defines() As z0repToolInfo) As Boolean

        Dim i As Integer
        Dim lsht_bracestart As Short
        Dim lsht_bracfound As Short
        Dim lsht_bracend As Short
        Dim lstr_value As String
        Dim astr_values() As String
        Dim astr_params() As String
        Dim astr_keys() As String

        ' The entry keys of the section are the command texts, used in the order getSectionStrings
        ' returns them.
        If Not lvcls_prop.getSectionStrings(vpstr_section, rplng_count, astr_keys, astr_params, vpstr_filename, True) Then
            Call lsetError(lvcls_prop.getLastError)
            Exit Function
        End If
        If rplng_count > 0 Then
            ReDim rpcls_defines(rplng_count - 1)
            For i = 0 To (rplng_count - 1)
                rpcls_defines(i) = New z0repToolInfo
                rpcls_defines(i).lngParamCount = 0
                lstr_value = astr_keys(i)
                ' Splits on the first "(" and the last ")", so "concatenate($a,x,y)" gives command
                ' "concatenate" with arguments "$a", "x" and "y".
                lsht_bracestart = InStr(lstr_value, "(")
                lsht_bracend = 0
                ' Moves forward through every ")" to find the last one, so a closing parenthesis
                ' inside the arguments stays part of them.
                Do
                    lsht_bracfound = InStr(lsht_bracend + 1, lstr_value, ")")
                    If lsht_bracfound < 1 Then
                        Exit Do
                    End If
                    lsht_bracend = lsht_bracfound
                Loop
                ' The argument text is split on every comma, so an argument cannot itself hold a
                ' comma.
                If lsht_bracestart > 0 And lsht_bracend > 0 Then
                    lvcls_str.split_Renamed(Mid(lstr_value, _
                                        lsht_bracestart + 1, _
                                        lsht_bracend - lsht_bracestart - 1), _
                                        ",", _
                                        astr_values)
                    rpcls_defines(i).lngParamCount = UBound(astr_values) + 1
                    rpcls_defines(i).strParams = VB6.CopyArray(astr_values)
                    rpcls_defines(i).strCommand = Left(lstr_value, lsht_bracestart - 1)
                Else
                    ' Text without a matching pair of parentheses is used whole as the command
                    ' name, with zero arguments.
                    rpcls_defines(i).strCommand = lstr_value
                End If
            Next
        Else
            ' An empty section succeeds with no commands.
            rpcls_defines = Nothing
        End If
        lgetAllDefines = True

    End Function

    '----------------------------------------------------------------------------------
    ' （内部使用）１項目の編集を行う
    '----------------------------------------------------------------------------------
    Private Function leditItem(ByVal vpstr_command As String, _
                               ByVal vplng_paramcount As Integer, _
                               ByRef vpstr_params() As String) As Boolean

        Dim lstr_command As String

        ' Command names are matched in lower case, so "PutLine" and "putline" go to the same
        ' handler.
        lstr_command = LCase(vpstr_command)
        Select Case lstr_command

            'データベースを使う
            Case "dbuse"
                If Not leditDbuse(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'データベースから読み込む
            Case "dbselect"
                If Not leditDbselect(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'パラメータの初期化
            Case "initparam"
                If Not leditInitparam(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'ファイル名セット
            Case "filename"
                If Not leditFilename(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'DefineslistへのKey:原紙ページセット
            Case "deforgpage"
                If Not leditDeforgpage(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'DefineslistへのKey:原紙ページセット
            Case "chgorgpage"
                If Not leditChgorgpage(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '見出し領域セット
            Case "defheadarea"
                If Not leditDefheadarea(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '明細領域セット
            Case "defbodyarea"
                If Not leditDefbodyarea(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '変数を生成する
            Case "new"
                If Not leditNew(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'パラメータを追加する
            Case "addparam"
                If Not leditAddparam(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '小数点数字を設定する
            Case "setdouble"
                If Not leditSetdouble(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '合計を計算する
            Case "sum"
                If Not leditSum(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '差を計算する
            Case "diff"
                If Not leditDiff(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '割り算を行う
            Case "div"
                If Not leditDiv(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'パラメータ比較
            Case "cmp"
                If Not leditCmp(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '文字列を結合する
            Case "concatenate"
                If Not leditConcatenate(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '文字列を切り出す
            Case "substring"
                If Not leditSubstring(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '日付などを整形する
            Case "formatstring"
                If Not leditFormatstring(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'ケース
            Case "case"
                If Not leditCase(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '改行を含む文字列から１行を取り出す
            Case "multiline"
                If Not leditMultiline(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'セット
            Case "putcell"
                If Not leditPutcell(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'fomula
            Case "putformula"
                If Not leditPutformula(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'ダットファイルへ行をセット
            Case "putline"
                If Not leditPutline(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'ヘッダーセット
            Case "putheader"
                If Not leditPutheader(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'フッターセット
            Case "putfooter"
                If Not leditPutfooter(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If


                '罫線セット
            Case "setborder"
                If Not leditSetborder(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '罫線フォーマット
            Case "formatspecialrow"
                If Not leditFormatspecialrow(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '縦改ページ
            Case "vpagebreak"
                If Not leditVpagebreak(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '横改ページ
            Case "hpagebreak"
                If Not leditHpagebreak(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '頁開始
            Case "pageopen"
                If Not leditPageopen(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '頁終了
            Case "pageclose"
                If Not leditPageclose(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                '印刷処理
            Case "printreport"
                If Not leditPrintreport(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'イテレート
            Case "iterate"
                If Not leditIterate(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'ループ
            Case "loop"
                If Not leditLoop(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'キー値設定
            Case "keyvalue"
                If Not leditKeyvalue(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'キーブレークメソッド設定
            Case "keybreakproc"
                If Not leditKeybreakproc(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'サブルーチン呼び出し
            Case "subroutine"
                If Not leditSubroutine(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

                'アクション呼び出し
            Case "action"
                If Not leditAction(vplng_paramcount, vpstr_params) Then
                    Exit Function
                End If

            Case Else
                ' An unknown command sets an error naming it and fails, stopping the current
                ' section and every section above it.
                Call lsetError("コマンド｢" & vpstr_command & "｣は定義されていません。")
                Exit Function

        End Select
        leditItem = True

    End Function

    '----------------------------------------------------------------------------------
    ' （内部使用）すべての項目の編集を行う
    '----------------------------------------------------------------------------------
    Private Function leditAllItems(ByVal vplng_count As Integer, _
                                   ByRef vpcls_defines() As z0repToolInfo) As Boolean

        Dim lng_i As Integer
        Dim lng_j As Integer
        Dim astr_params() As String

        ' Arguments are copied into a fresh String array for each command; commands without
        ' arguments receive an unallocated array.
        For lng_i = 0 To (vplng_count - 1)
            If vpcls_defines(lng_i).lngParamCount > 0 Then
                ReDim astr_params(vpcls_defines(lng_i).lngParamCount - 1)
                For lng_j = 0 To (vpcls_defines(lng_i).lngParamCount - 1)
                    astr_params(lng_j) = CStr(vpcls_defines(lng_i).strParams(lng_j))
                Next
            Else
                ' The array is reset so a command without arguments does not receive the previous
                ' command's values.
                astr_params = Nothing
            End If
            If Not leditItem(vpcls_defines(lng_i).strCommand, _
                             vpcls_defines(lng_i).lngParamCount, _
                             astr_params) Then
                Exit Function
            End If
        Next
        leditAllItems = True

    End Function

    '----------------------------------------------------------------------------------
    ' （内部使用）[Action:???]から始まるコマンドを取得する
    '----------------------------------------------------------------------------------
    Private Function ldoActionProc(ByVal vpstr_event As String) As Boolean

        Dim lcls_command() As z0repToolInfo
        Dim lint_count As Integer

        ' An empty section name succeeds without reading the file, which lets optional begin and
        ' end sections be left unset.
        If vpstr_event <> "" Then
            ' Each call reads the file again, so a subroutine called once per row reloads its
            ' section once per row.
            If Not lgetAllDefines(lvstr_filename, _
                                  vpstr_event, _
                                  lint_count, _
                                  lcls_command) Then
                Exit Function
            End If
            If Not leditAllItems(lint_count, lcls_command) Then
                Exit Function
            End If
        End If
        ldoActionProc = True

    End Function


    '*****************************************************************************************************************
    '*                                                                                                        　     *
    '*      外部起動呼び出し用                                                                                       *
    '*                                                                                                        　     *
    '*****************************************************************************************************************

    ''' <summary>
    ''' 最後に起こったエラーメッセージを取得する
    ''' </summary>
    ''' <returns>エラーメッセージ。正常終了の場合は空白</returns>
    Public Function getLastError() As String

        ' Text of the last failure; a successful run that had no failure leaves it as before.
        getLastError = lvstr_errormessage

    End Function

    ''' <summary>
    ''' 処理を開始する前に、パラメータ文字列を設定する。
    ''' </summary>
    Public Sub setParameters(ByVal vpstr_params As String)

        ' Only stores the text; it is split when an initparam command runs during doPrint.
        lvstr_params = vpstr_params
        ' Logs the startup path, this object's text form and the parameters at debug level.
        z0logger.debug(Application.StartupPath & "," & ToString() & "," & vpstr_params)

    End Sub

    ''' <summary>
    ''' 処理を開始する
    ''' </summary>
    ''' <param name="rpobj_this">このクラス</param>
    ''' <param name="vpstr_startup">編集開始雛形名</param>
    ''' <returns>正常に終了した場合 True</returns>
    Public Function doPrint(ByRef rpobj_this As Object, _
                            Optional ByVal vpstr_startup As String = "Main") As Boolean

        Dim lstr_path As String

        ' The host object must provide getPid, and dispatch if the script uses the action command.
        lvcls_this = rpobj_this
        Call linitVals()
        Call linitRss()

        'PIDの取得
        lvstr_pid = lvcls_this.getPid()

        '操作ファイル名
        If Not lvcls_prop.getString("config", _
                                    "reptool.dir", _
                                    lstr_path, _
                                    "", _
                                    True) Then
            ' Without the configured directory the run fails without creating the report, and
            ' cleanup still follows.
            lsetError(lvcls_prop.getLastError)
        Else
            ' Directory and program id are joined with no separator, so a directory "rep/" and id
            ' "A1" give "rep/A1.properties"; the configured value must end with its own separator.
            lvstr_filename = lstr_path & lvstr_pid & ".properties"

            '帳票オブジェクト初期化
            If lrepInit() Then

                '定義を実行
                If ldoActionProc(vpstr_startup) Then
                    doPrint = True
                End If
            End If
        End If

        ' Cleanup runs on success and failure: resultsets, database and values first, then the
        ' report, and finally the host reference.
        lunloadAllObjects()
        lrepTerm()

        lvcls_this = Nothing

    End Function

    ''' <summary>
    ''' 出力した帳票情報を返す。
    ''' 複製Excelに出力する場合に使用する。
    ''' </summary>
    ''' <param name="rpobj_cls">帳票クラス</param>
    ''' <param name="rpobj_info">帳票情報クラス</param>
    Public Sub getRepInfos(ByRef rpobj_cls As Object, _
                           ByRef rpobj_info As Object)

        On Error Resume Next

        ' Hands out this instance's report and report info; errors in the assignments are ignored.
        rpobj_cls = lvcls_rep
        rpobj_info = lvcls_repinf

        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' シート数を返す。
    ''' </summary>
    ''' <returns>シート数</returns>
    Public Function getSheetCount() As Integer

        ' Number of pageopen commands counted so far.
        getSheetCount = lvlng_pagecount

    End Function

    '----------------------------------------------------------------
    '値取得:オブジェクト
    '----------------------------------------------------------------
    Public Sub getValObject(ByRef rpobj_value As Object, _
                            ByVal vpstr_key As String)

        ' A missing key raises an error that is ignored, leaving the caller's variable unchanged.
        On Error Resume Next

        If vpstr_key <> "" Then
            rpobj_value = lvcol_vals.Item(LCase(vpstr_key))
        End If

        On Error GoTo 0

    End Sub

    '----------------------------------------------------------------
    '値取得:文字列
    '----------------------------------------------------------------
    Public Function getValString(ByVal vpstr_key As String) As String

        ' A missing or empty key returns no text instead of raising an error.
        On Error Resume Next

        If vpstr_key <> "" Then
            getValString = CStr(lvcol_vals.Item(LCase(vpstr_key)))
        End If

        On Error GoTo 0

    End Function

    '----------------------------------------------------------------
    '値取得:数値
    '----------------------------------------------------------------
    Public Function getValNumber(ByVal vpstr_key As String) As Double

        Dim lstr_value As String

        On Error Resume Next

        If vpstr_key <> "" Then
            lstr_value = CStr(lvcol_vals.Item(LCase(vpstr_key)))
        End If

        On Error GoTo 0
        ' Val turns the stored text back into a number, so a missing key gives 0 and "3.5" gives
        ' 3.5.
        getValNumber = Val(lstr_value)

    End Function

    '----------------------------------------------------------------
    '実行解釈実パラメータ取得
    '----------------------------------------------------------------
    Public Function getArgString(ByVal vpstr_param As String) As String

        Dim lcls_rs As z0dbResultset
        Dim lstr_key As String
        Dim lstr_field As String
        Dim lstr_string As String

        '値
        If lgetValKey(lstr_key, vpstr_param) Then
            ' "$name" reads the value store, where a missing name gives no text.
            lstr_string = getValString(lstr_key)

            'rs
        ElseIf lgetRsKey(lstr_key, lstr_field, vpstr_param) Then
            ' "@name.field" reads the field from the stored resultset by that name; the value is
            ' read at the row the resultset currently points to.
            lgetRs(lcls_rs, lstr_key)
            lstr_string = lvcls_db.getStringValue(lcls_rs, lstr_field)

            '文字列
        Else
            ' Anything else, including numbers and plain words, is used as written.
            lstr_string = vpstr_param
        End If

        getArgString = lstr_string
        lcls_rs = Nothing

    End Function

    '----------------------------------------------------------------
    'CSVを含む文字列を取得
    '----------------------------------------------------------------
    Public Function getCsvValue(ByVal vpstr_param As String) As String

        ' A trailing "#" marks a number: "$total#" resolves "$total" and formats it with
        ' getCsvNumber; other values go through getCsvString.
        If Right(vpstr_param, 1) = "#" Then
            getCsvValue = lvcls_str.getCsvNumber( _
                                     getArgString(Left(vpstr_param, Len(vpstr_param) - 1)), _
                                     "")
        Else
            getCsvValue = lvcls_str.getCsvString( _
                                     getArgString(vpstr_param), _
                                     "")
        End If

    End Function

    '----------------------------------------------------------------
    '値セット:オブジェクト
    '----------------------------------------------------------------
    Public Sub setValObject(ByVal vpstr_key As String, _
                          ByRef rpobj_value As Object)

        ' Remove then Add replaces any existing entry; the error from removing a missing key is
        ' ignored, and an empty key stores nothing.
        If vpstr_key <> "" Then
            On Error Resume Next
            lvcol_vals.Remove(LCase(vpstr_key))
            lvcol_vals.Add(rpobj_value, LCase(vpstr_key))
            On Error GoTo 0
        End If

    End Sub

    '----------------------------------------------------------------
    '値セット:文字列
    '----------------------------------------------------------------
    Public Sub setValString(ByVal vpstr_key As String, _
                            ByVal vpstr_value As String)

        ' Same replace rule as setValObject, storing text.
        If vpstr_key <> "" Then
            On Error Resume Next
            lvcol_vals.Remove(LCase(vpstr_key))
            lvcol_vals.Add(vpstr_value, LCase(vpstr_key))
            On Error GoTo 0
        End If

    End Sub

    '----------------------------------------------------------------
    '値セット:数値
    '----------------------------------------------------------------
    Public Sub setValNumber(ByVal vpstr_key As String, ByVal vpdbl_value As Double)

        If vpstr_key <> "" Then
            On Error Resume Next
            lvcol_vals.Remove(LCase(vpstr_key))
            ' The number is stored as its CStr text, so getValNumber and "$name" arguments see
            ' text such as "175.5".
            lvcol_vals.Add(CStr(vpdbl_value), LCase(vpstr_key))
            On Error GoTo 0
        End If

    End Sub


End Class
