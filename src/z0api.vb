' Wraps Win32 calls from kernel32, user32 and advapi32 behind methods that return a Boolean, a
' String or the API's own result. It covers the Windows and current directories, INI file reads
' and writes, launching a process, the computer name, named events, simulated key presses and
' reading HKEY_LOCAL_MACHINE default values. Several methods record failures through lsetError in
' one per-instance message, which APIgetLastError returns. A later success does not clear that
' message, so it always describes the most recent recorded failure. The event methods form a
' sequence: one side creates or opens a named event to get a handle, another signals it with
' APIactiveEvent, a waiter blocks in APIwaitObject, and APIcloseEvent releases the handle.
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Public Class z0api

    Private Const LC_CLASS_NAME As String = "z0api"

    '========================================
    '変数
    '----------------------------------------
    Private lvstr_errormessage As String


    ' API Definitions:
    Private Const MC_MAX_PATH_LEN As Short = 255

    ''' <summary>
    ''' Handles are carried as 32-bit Integer in these declarations, and the A-suffixed aliases bind
    ''' to the ANSI entry points of each DLL.
    ''' </summary>
    Private Declare Function getLastError Lib "kernel32" Alias "GetLastError" () As Integer
    Private Declare Function CloseHandle Lib "kernel32" ( _
        ByVal hObject As Integer) As Integer
    Private Declare Function WaitForSingleObject Lib "kernel32" ( _
        ByVal hHandle As Integer, _
        ByVal dwMilliseconds As Integer) As Integer

    ''' <summary>
    ''' The literal &amp;HFFFFFFFF is the Integer -1, the all-ones pattern that WaitForSingleObject
    ''' treats as no timeout.
    ''' </summary>
    Private Const INFINITE As Integer = &HFFFFFFFF
    Private Const DETACHED_PROCESS As Integer = &H8

    Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Private Const SYNCHRONIZE As Integer = &H100000
    ''' <summary>
    ''' &amp;HF0000 Or &amp;H100000 Or &amp;H3 gives &amp;H1F0003, so a handle opened with this
    ''' right can be both waited on and set.
    ''' </summary>
    Private Const EVENT_ALL_ACCESS As Integer = STANDARD_RIGHTS_REQUIRED Or SYNCHRONIZE Or &H3

    Private Declare Function createProcess Lib "kernel32" Alias "CreateProcessA" (ByVal lpApplicationName As String, ByVal lpCommandLine As String, ByVal lpProcessAttributes As Integer, ByVal lpThreadAttributes As Integer, ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnvironment As Integer, ByVal lpCurrentDirectory As String, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Integer
    Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Integer, ByRef lpExitCode As Integer) As Integer
    Private Declare Function getCurrentDirectory Lib "kernel32" Alias "GetCurrentDirectoryA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Private Declare Function getWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Private Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    Private Declare Function CreateEvent Lib "kernel32" Alias "CreateEventA" (ByVal lpEventAttributes As Integer, ByVal bManualReset As Integer, ByVal bInitialState As Integer, ByVal lpName As String) As Integer
    Private Declare Function OpenEvent Lib "kernel32" Alias "OpenEventA" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal lpName As String) As Integer
    Private Declare Function SetEvent Lib "kernel32" (ByVal hEvent As Integer) As Integer
    Private Declare Function RegQueryValue Lib "advapi32.dll" Alias "RegQueryValueA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal lpValue As String, ByRef lpcbValue As Integer) As Integer
    Private Declare Function setCurrentDirectory Lib "kernel32" Alias "SetCurrentDirectoryA" (ByVal lcurrentDir As String) As Integer

    Private Declare Sub keybd_event Lib "user32.dll" Alias "keybd_event" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

    ''' <summary>
    ''' Predefined registry roots: HKEY_LOCAL_MACHINE is the root for APIgetLocalMacRegString, and
    ''' APIgetProfileLong uses HKEY_CLASSES_ROOT only as a default value.
    ''' </summary>
    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Private Const HKEY_CURRENT_CONFIG As Integer = &H80000005
    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const HKEY_DYN_DATA As Integer = &H80000006
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const HKEY_PERFORMANCE_DATA As Integer = &H80000004
    Private Const HKEY_USERS As Integer = &H80000003

    '----------------------------------------
    '型の定義
    '----------------------------------------
    Private Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Boolean
    End Structure

    ''' <summary>
    ''' Sequential layout with 4-byte packing keeps the fields in declared order for the
    ''' CreateProcessA declaration.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=4)> _
    Private Structure STARTUPINFO
        Dim cb As Integer
        Dim lpReserved As Integer
        Dim lpDesktop As Integer
        Dim lpTitle As Integer
        Dim dwX As Integer
        Dim dwY As Integer
        Dim dwXSize As Integer
        Dim dwYSize As Integer
        Dim dwXCountChars As Integer
        Dim dwYCountChars As Integer
        Dim dwFillAttribute As Integer
        Dim dwFlags As Integer
        Dim wShowWindow As Short
        Dim cbReserved2 As Short
        Dim lpReserved2 As Byte
        Dim hStdInput As Integer
        Dim hStdOutput As Integer
        Dim hStdError As Integer
    End Structure

    Private Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessId As Integer
        Dim dwThreadId As Integer
    End Structure

    '========================================
    'エラー
    '----------------------------------------
    Private Sub lsetError(ByVal vpstr_value As String)
        ' Each call replaces the previous message instead of appending, so only the latest failure
        ' is kept, for example "(z0api)->cannot SetEvent(6:123)".
        lvstr_errormessage = "(z0api)->" & vpstr_value
    End Sub
    Private Sub lsetErrorException()
        ' Builds the message from the current Err object, including its exception's stack trace;
        ' APIgetComputerName calls it from its On Error handler.
        Call lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)
    End Sub
    Public Function APIgetLastError() As String
        ' Returns Nothing until some method has recorded a failure.
        APIgetLastError = lvstr_errormessage
    End Function

    '========================================
    'APIを使えるようにするモジュール
    '----------------------------------------
    Public Function APIgetWindowsDirectory() As String

        Dim lret_len As Integer
        Dim ls_ret As String
        ' The buffer holds 256 spaces but the API is told 255, so it cannot write past the end.
        ls_ret = Space$(MC_MAX_PATH_LEN + 1)
        lret_len = getWindowsDirectory(ls_ret, MC_MAX_PATH_LEN)

        ' A zero return means the call failed, and the result is then an empty string.
        If lret_len = 0 Then
            APIgetWindowsDirectory = ""
        Else
            ' InStr finds the terminating null, so a 10-character path puts the null at position
            ' 11 and Left keeps 10 characters.
            APIgetWindowsDirectory = Left(ls_ret, InStr(ls_ret, vbNullChar) - 1)
        End If

    End Function

    '========================================
    '現在のカレントディレクトリ
    '----------------------------------------
    Public Function APIgetCurrentDirectory() As String

        ' The fixed-length string is 256 characters long, so Len passes 256 as the buffer size.
        Dim ls_ret As New VB6.FixedLengthString(MC_MAX_PATH_LEN + 1)

        getCurrentDirectory(Len(ls_ret.Value), ls_ret.Value)

        ls_ret.Value = Left(ls_ret.Value, InStr(ls_ret.Value, vbNullChar) - 1)

        ' Trim removes any padding still around the path after the cut at the null.
        APIgetCurrentDirectory = Trim(ls_ret.Value)

    End Function

    '========================================
    'カレントディレクトリの設定
    '----------------------------------------
    Public Function APIsetCurrentDirectory(ByVal lcurrentDir As String) As String

        ' Changes the process-wide current directory, which also changes where APIcreateProcess
        ' resolves bare file names through CurDir().
        setCurrentDirectory(lcurrentDir)

    End Function


    '========================================
    'メッセージのポスト
    '----------------------------------------
    Public Function APIpostMessage(ByVal vPlngHwnd As Integer, ByVal vPlngMsg As Integer, ByVal vPlngParam1 As Integer, ByVal vPlngParam2 As Integer) As Integer

        ' PostMessage only queues the message for the window's thread and returns at once; a
        ' nonzero result means the message was queued.
        APIpostMessage = PostMessage(vPlngHwnd, vPlngMsg, vPlngParam1, vPlngParam2)

    End Function

    '========================================
    '========================================
    'PVファイル内容の読み込み処理
    '   in  vPstrIniName:iniファイル名
    '       vPstrSec    :セクション名
    '       vPstrKey    :キー名
    '       rPblnErr    :エラー出力切換
    '   rPstrValue  :キーの値 (正常時)
    '               :"" (異常時)
    '   Function    :TRUE  (正常時)
    '               :FALSE (異常時)
    '
    Public Function APIgetProfileString(ByVal vPstrIniName As String, _
                                                ByVal vPstrSec As String, _
                                                ByVal vPstrKey As String, _
                                                ByRef rPstrValue As String, _
                                                Optional ByRef vPblnErr As Boolean = True _
                                                ) As Boolean

        Dim ls_ret_string As New VB6.FixedLengthString(MC_MAX_PATH_LEN + 1)
        Dim ls_ret As String
        Dim ls_dflt As String

        On Error GoTo L2
        ' Cleared first so that every failure path leaves the caller an empty value.
        rPstrValue = ""

        ' This marker is passed as the default, so getting it back means the section or key was
        ' not found.
        ls_dflt = "@DefaultValue@"
        GetPrivateProfileString(vPstrSec, vPstrKey, ls_dflt & vbNullChar, ls_ret_string.Value, Len(ls_ret_string.Value), vPstrIniName)
        ' The API fills at most 255 characters plus a null, so longer values arrive truncated.
        ls_ret = Left(ls_ret_string.Value, InStr(ls_ret_string.Value, vbNullChar) - 1)

        ' If the key is missing and vPblnErr is True, the message is recorded and the method
        ' returns False. If vPblnErr is False, a missing key yields True with an empty value.
        If (ls_ret = ls_dflt) Then
            If (vPblnErr = True) Then
                Call Me.lsetError("ファイル｢" & vPstrIniName & "｣からセクション｢" & vPstrSec & "｣キー｢" & vPstrKey & "｣の取得に失敗しました。")
                GoTo L1
            End If
            ls_ret = ""
        End If

        rPstrValue = ls_ret
        APIgetProfileString = True

L1:
        On Error GoTo 0
        Exit Function

' Any runtime error resumes at L1, so the method returns False with rPstrValue empty and no
' message recorded.
L2:
        Resume L1

    End Function

    '========================================
    '========================================
    'PVファイル内容の読み込み処理
    '   in  vPstrIniName:iniファイル名
    '       vPstrSec    :セクション名
    '       vPstrKey    :キー名
    '       rPblnErr    :エラー出力切換
    '   rPlngValue  :キーの値 (正常時)
    '               :0 (異常時)
    '   Function    :TRUE  (正常時)
    '               :FALSE (異常時)
    '
    Public Function APIgetProfileLong(ByVal vPstrIniName As String, _
                                                ByVal vPstrSec As String, _
                                                ByVal vPstrKey As String, _
                                                ByRef rPlngValue As Integer, _
                                                Optional ByRef vPblnErr As Boolean = True _
                                                ) As Boolean

        Dim ln_ret As Integer
        Dim ln_dflt As Integer

        On Error GoTo L1
        rPlngValue = 0

        ' &H80000000 is the most negative Integer, so it serves as the default that marks a
        ' missing key.
        ln_dflt = HKEY_CLASSES_ROOT

        '2019/10/13 定数比較は値が合わず一致しなかったので、削除
        ln_ret = GetPrivateProfileInt(vPstrSec, vPstrKey, ln_dflt, vPstrIniName)
        ' For a missing key the method returns False and rPlngValue stays 0 whatever vPblnErr is,
        ' and no message is recorded.
        If (ln_ret = ln_dflt) Then
            If (vPblnErr = True) Then
                '2019/10/13 定数比較は値が合わず一致しなかったので、警告除去
            Else
            End If
        Else
            ' Any other value is accepted; for example Count=42 in the section gives rPlngValue 42
            ' and True.
            rPlngValue = ln_ret
            APIgetProfileLong = True
        End If


L0:
        On Error GoTo 0
        Exit Function

L1:
        Resume L0

    End Function

    '========================================
    '========================================
    'PVファイル内容の書き込み処理
    '   in  vPstrIniName:iniファイル名
    '       vPstrSec    :セクション名
    '       vPstrKey    :キー名
    '       vPstrValue  :キーの値
    '   Function    :TRUE  (正常時)
    '               :FALSE (異常時)
    '
    Public Function APIwriteProfileString(ByVal vPstrIniName As String, _
                                                ByVal vPstrSec As String, _
                                                ByVal vPstrKey As String, _
                                                ByVal vPstrValue As String) As Boolean

        On Error GoTo L1

        ' The API returns nonzero when the write succeeds, and only then does the method return
        ' True.
        If (WritePrivateProfileString(vPstrSec, vPstrKey & vbNullChar, vPstrValue, vPstrIniName) = 0) Then
        Else
            APIwriteProfileString = True
        End If


L0:
        On Error GoTo 0
        Exit Function

L1:
        Resume L0

    End Function

    '========================================
    'スリープ
    '   in  vPlngMilliseconds:待機時間
    '
    Public Sub APIsleep(ByVal vPlngMilliseconds As Integer)

        ' Blocks the calling thread for the whole interval, so on a UI thread the window stops
        ' responding meanwhile.
        Sleep(vPlngMilliseconds)

    End Sub

    '========================================
    '========================================
    'プロセス生成
    '
    '2019/10/17 Process.Startに変更
    Public Function APIcreateProcess(ByVal exename As String, ByVal args As String, ByVal fsync As Boolean, ByRef ret As Integer) As Boolean
        Dim p As System.Diagnostics.Process

        ' The Do block runs once, and Exit Do acts as an early exit to the shared end of the
        ' method.
        Do
            APIcreateProcess = False
            ' ret stays -1 unless a synchronous run finishes and supplies the exit code.
            ret = -1

            ' A bare name with no backslash or slash is joined to the current directory, so
            ' tool.exe with CurDir C:\work becomes C:\work\tool.exe. A name like sub\tool.exe is
            ' left relative.
            If InStr(exename, "\") < 1 And InStr(exename, "/") < 1 Then
                exename = CurDir() & "\" & exename
            End If

            Try
                Dim psi As System.Diagnostics.ProcessStartInfo = _
                    New System.Diagnostics.ProcessStartInfo()

                psi.FileName = exename
                psi.Arguments = args

                p = System.Diagnostics.Process.Start(psi)

                ' With fsync True the call blocks until the child exits and then reads its exit
                ' code. Otherwise it returns right after launch and ret stays -1.
                If fsync = True Then
                    If (p.HasExited = False) Then
                        p.WaitForExit()
                    End If
                    ret = p.ExitCode
                End If
                ' Dispose releases this object's process resources; it does not end the child
                ' process.
                p.Dispose()

            Catch ex As Exception
                ' Any exception, such as a file that cannot be found, is recorded and the method
                ' returns False.
                Call lsetError(ex.Message & vbCrLf & ex.StackTrace)
                Exit Do
            End Try

            APIcreateProcess = True
            Exit Do

        Loop

        If APIcreateProcess <> True Then
        End If

    End Function

    '========================================
    'コンピューター名の獲得
    '   in  none:
    '   out rpstr_value:コンピューター名
    '       Boolean:TRUE  (正常時)
    '               FALSE (異常時)
    '
    Public Function APIgetComputerName(ByRef rpstr_value As String) As Boolean

        Dim lstruct_value As New VB6.FixedLengthString(MC_MAX_PATH_LEN + 1)
        Dim llng_len As Integer
        Dim lbln_ret As Boolean

        lbln_ret = False
        On Error GoTo L1

        rpstr_value = ""

        ' 255 / 4 is 63.75, which rounds to 64 when assigned to Integer, so the API is told the
        ' buffer holds 64 characters.
        llng_len = MC_MAX_PATH_LEN / 4
        ' nSize is ByRef and is updated by the API; the name itself is taken from the buffer up to
        ' its null.
        GetComputerName(lstruct_value.Value, llng_len)
        rpstr_value = Left(lstruct_value.Value, InStr(lstruct_value.Value, vbNullChar) - 1)

        lbln_ret = True

L0:
        On Error GoTo 0
        APIgetComputerName = lbln_ret

        Exit Function

L1:
        ' Any runtime error is recorded with its stack trace, and lbln_ret stays False as the
        ' result.
        Call lsetErrorException()
        Resume L0

    End Function


    '========================================
    'イベントハンドル作成
    '   in  vPstrEvent:ｲﾍﾞﾝﾄ名文字列(固有名)
    '   out rPlngHandle:ｲﾍﾞﾝﾄのﾊﾝﾄﾞﾙ
    '
    Public Function APIcreateEvent(ByRef rplng_handle As Integer, ByVal vpstr_event As String) As Boolean
        Dim lbln_bManualReset As Integer
        Dim lbln_bInitialState As Integer

        Do

            APIcreateEvent = False

            ' True becomes -1 as an Integer, which the API reads as nonzero. The event is
            ' therefore manual-reset: once set it stays signalled for every waiter until it is
            ' reset.
            lbln_bManualReset = True
            ' The event starts non-signalled, so waiters block until APIactiveEvent sets it.
            lbln_bInitialState = False

            ' Call CreateEvent using the above Function Types:
            rplng_handle = CreateEvent( _
                                                   0, _
                                                   lbln_bManualReset, _
                                                   lbln_bInitialState, _
                                                   vpstr_event)
            ' A zero handle means failure, and False converts to 0 for this comparison. If the
            ' name already exists, CreateEvent returns a handle to that event, so both sides may
            ' call this method with the same name.
            If (rplng_handle = False) Then
                Call lsetError("cannot CreateEvent(" & VB6.Format(getLastError()) & ":" & vpstr_event & ")")
                Exit Do
            End If

            APIcreateEvent = True

            Exit Do
        Loop

        If Not APIcreateEvent Then
            ' An error has occured
        End If
    End Function


    '========================================
    'イベントハンドル取得
    '   in  vPstrEvent:ｲﾍﾞﾝﾄ名文字列(固有名)
    '   out rPlngHandle:ｲﾍﾞﾝﾄのﾊﾝﾄﾞﾙ
    '
    Public Function APIopenEvent(ByRef rplng_handle As Integer, ByVal vpstr_event As String) As Boolean

        Do

            APIopenEvent = False

            ' Call OpenEvent using the above Function Types:
            rplng_handle = OpenEvent( _
                                EVENT_ALL_ACCESS, _
                                False, _
                                vpstr_event)
            If (rplng_handle = False) Then
                Call lsetError("cannot OpenEvent(" & VB6.Format(getLastError()) & ":" & vpstr_event & ")")
                Exit Do
            End If

            APIopenEvent = True

            Exit Do
        Loop

        If Not APIopenEvent Then
            ' An error has occured
        End If
    End Function

    '========================================
    'イベントハンドルオン
    '   in  vplng_handle:ｲﾍﾞﾝﾄのﾊﾝﾄﾞﾙ
    '
    Public Function APIactiveEvent(ByVal vplng_handle As Integer) As Boolean

        Do

            APIactiveEvent = False

            ' SetEvent returns zero on failure, and the error code goes into the message together
            ' with the handle value.
            If SetEvent(vplng_handle) = False Then
                Call lsetError("cannot SetEvent(" & VB6.Format(getLastError()) & ":" & CStr(vplng_handle) & ")")
                Exit Do
            End If

            APIactiveEvent = True
            Exit Do
        Loop

        If Not APIactiveEvent Then
            '//エラーが発生
        End If
    End Function


    '========================================
    'イベントハンドルクローズ
    '   in  vplng_handle:ｲﾍﾞﾝﾄのﾊﾝﾄﾞﾙ
    '
    Public Function APIcloseEvent(ByVal vplng_handle As Integer) As Boolean

        Do
            APIcloseEvent = False

            ' The CloseHandle result is not checked, so the method returns True for any input. A
            ' closed handle must not be passed to the other event methods.
            CloseHandle(vplng_handle)
            APIcloseEvent = True
            Exit Do
        Loop

        If Not APIcloseEvent Then
            '//エラーが発生
        End If
    End Function

    '========================================
    'イベントハンドル待ち
    '   in  vplng_handle:ｲﾍﾞﾝﾄのﾊﾝﾄﾞﾙ
    '
    Public Function APIwaitObject(ByVal vplng_handle As Integer) As Boolean

        ' Because the wait uses INFINITE, it returns only when the event is signalled or the wait
        ' fails, and it can block the calling thread indefinitely.
        Do
            APIwaitObject = False
            ' Only a signalled event (WAIT_OBJECT_0) counts as success.
            If WaitForSingleObject(vplng_handle, INFINITE) <> 0 Then Exit Do
            APIwaitObject = True
            Exit Do
        Loop

        If Not APIwaitObject Then
            '//エラーが発生
        End If
    End Function


    '========================================
    'WIN32APIキーボードエミュレート
    '-----------------------------------------
    Public Function APIkeybd_event(ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer) As Boolean

        ' The key event goes into the system input stream and reaches whichever window has focus.
        ' A full key press needs a second call with the key-up flag in dwFlags.
        keybd_event(bVk, bScan, dwFlags, dwExtraInfo)
        ' keybd_event returns no result, so the method always returns True.
        APIkeybd_event = True

    End Function

    '========================================
    'レジストリ(HKEY_LOCAL_MACHINE)から文字列を取得
    '-----------------------------------------
    Public Function APIgetLocalMacRegString(ByVal vpstr_subKey As String) As String

        Dim lint_len As Integer
        Dim lint_ret As Integer
        Dim ls_value As String
        Dim ls_ret As String

        On Error GoTo L1
        ' RegQueryValue reads the unnamed default value of the subkey under HKEY_LOCAL_MACHINE. On
        ' return lint_len holds the bytes written including the null, so ASCII "abc" gives 4 and
        ' Left keeps 3 characters. A missing subkey or a value longer than the buffer gives "".
        ls_value = New String(" "c, 259)
        lint_len = Len(ls_value) + 1
        lint_ret = RegQueryValue(HKEY_LOCAL_MACHINE, vpstr_subKey, ls_value, lint_len)
        ls_ret = If(lint_ret = 0, Left(ls_value, lint_len - 1), "")

L0:
        On Error GoTo 0
        APIgetLocalMacRegString = ls_ret
        Exit Function

L1:
        ' A runtime error resumes at L0 and returns whatever ls_ret held, which is Nothing if the
        ' error came before it was assigned.
        Resume L0

    End Function

End Class
