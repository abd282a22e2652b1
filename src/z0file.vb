' Wraps VB file-number I/O, file copy and delete, and directory listing in Boolean-returning
' methods that store a text message instead of raising. openFile takes a free file number and
' stores it in the z0fileInfo passed in. The read, write, EOF and close methods then act on that
' number, so the same z0fileInfo must be passed to each of them. Failures in the Boolean methods
' other than isExist and getTimestamp leave a message that getLastError returns. closeFile and
' isEOF have no handler, so their errors reach the caller. findNext continues whichever Dir
' pattern was given last, so it must follow findFirst or findFirstDir.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Public Class z0file
    Private Const LCS_MODULE As String = "z0file"

    ''' <summary>
    ''' Holds the latest error message. Every lset routine overwrites it and nothing resets it, so
    ''' after a successful call it may still describe an earlier failure.
    ''' </summary>
    Private LVS_msg As String
    Private LVS_err As String
    Private LVS_errapi As Compatibility.VB6.FixedLengthString

    '--------------------------------------------------------------------------------
    'APIﾌﾟﾛﾄﾀｲﾌﾟ
    '--------------------------------------------------------------------------------
    Private Declare Function GetLastErrorAPI Lib "kernel32" Alias "GetLastError" () As Integer
    ''' <summary>
    ''' Returns zero on failure; the reason is then read through Err.LastDllError.
    ''' </summary>
    Private Declare Function CopyFileAPI Lib "kernel32" Alias "CopyFileA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal bFailIfExists As Integer) As Integer

    '--------------------------------------------------------------------------------
    'クラス インスタンス作成時に初期設定
    '--------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        LVS_errapi = New VB6.FixedLengthString(256) 'APIでのエラーメッセージ格納領域
    End Sub

    '--------------------------------------------------------------------------------
    'エラー検出ルーチン
    '--------------------------------------------------------------------------------
    Private Sub lgetError(ByRef p_msg As String)
        p_msg = LVS_msg
    End Sub
    Private Sub lsetError(ByVal p_msg As String)
        LVS_msg = p_msg
    End Sub
    Private Sub lsetErrorLib(ByVal p_msg As String)
        LVS_msg = "<z0file>" & vbCrLf & p_msg
    End Sub
    Private Sub lsetErrorLibApi(ByVal ps_proc As String)
        ' Err.LastDllError keeps the code from the most recent Declare call, so this must run
        ' right after the failing API call.
        LVS_msg = "<z0file>" & vbCrLf & "API[" & ps_proc & "] error(" & CStr(Err.LastDllError) & ")"
    End Sub
    ''' <summary>
    ''' Reads the exception behind the current Err, so it is only meaningful inside an error
    ''' handler.
    ''' </summary>
    Private Sub lsetErrorException()
        LVS_msg = "<z0file:SYSTEM>" & vbCrLf & _
                    Err.Description & vbCrLf & _
                    Err.GetException.StackTrace

    End Sub
    ''' <summary>
    ''' Success never clears the stored message, so this can return text from an older failure.
    ''' </summary>
    Public Function getLastError() As String
        Dim LRS_msg As String

        '--- 呼び出し ---
        Call lgetError(LRS_msg)

        '--- 戻り値 ---
        getLastError = LRS_msg
    End Function


    '============================================================================================================================================================
    'ファイル処理
    '============================================================================================================================================================
    '----------------------------------------------------------------------------------------------------------------
    'オープンモードはbin,rwa
    '----------------------------------------------------------------------------------------------------------------
    Public Function openFile(ByRef vpcls_finfo As z0fileInfo, ByVal vpstr_filename As String, ByVal vpstr_openmode As String) As Boolean

        openFile = False

        On Error GoTo L1

        ' The number is stored before the open is attempted, so after a failure vpcls_finfo still
        ' holds a number that was never opened.
        vpcls_finfo.intFileNo = FreeFile()
        ' Mode letters are tested in the order b, w, a, and the first one found wins. For example,
        ' "rw" opens Output and truncates the file, and "ab" opens Binary for read/write. Any
        ' string without these letters, including "r" or "", opens for Input.
        If InStr(vpstr_openmode, "b") > 0 Then
            FileOpen(vpcls_finfo.intFileNo, vpstr_filename, OpenMode.Binary, OpenAccess.ReadWrite)
        Else
            If InStr(vpstr_openmode, "w") > 0 Then
                FileOpen(vpcls_finfo.intFileNo, vpstr_filename, OpenMode.Output, OpenAccess.Write)
            Else
                If InStr(vpstr_openmode, "a") > 0 Then
                    FileOpen(vpcls_finfo.intFileNo, vpstr_filename, OpenMode.Append, OpenAccess.Write)
                Else
                    FileOpen(vpcls_finfo.intFileNo, vpstr_filename, OpenMode.Input, OpenAccess.Read)
                End If
            End If
        End If

        openFile = True

L0:
        On Error GoTo 0
        ' The handler has already saved the exception details, but this message replaces them, so
        ' getLastError reports only which file could not be opened.
        If Not openFile Then
            Call lsetError("ファイル[" & vpstr_filename & "]が開けません。")
        End If
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Sub closeFile(ByVal vpcls_finfo As z0fileInfo)
        FileClose(vpcls_finfo.intFileNo)
    End Sub

    '----------------------------------------------------------------------------------------------------------------
    Public Function isEOF(ByVal vpcls_finfo As z0fileInfo) As Boolean
        isEOF = EOF(vpcls_finfo.intFileNo)
    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function getString(ByVal vpcls_finfo As z0fileInfo, ByRef rpstr_value As String) As Boolean

        getString = False

        On Error GoTo L1
        ' Input reads one comma- or newline-delimited field and strips enclosing quotes, while
        ' getLine reads the whole line. Reading past the end raises, and the method then returns
        ' False.
        Input(vpcls_finfo.intFileNo, rpstr_value)

        getString = True

L0:

        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0
    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function getLine(ByVal vpcls_finfo As z0fileInfo, ByRef rpstr_value As String) As Boolean

        getLine = False

        On Error GoTo L1
        rpstr_value = LineInput(vpcls_finfo.intFileNo)

        getLine = True

L0:

        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function putString(ByVal vpcls_finfo As z0fileInfo, ByVal vpstr_value As String) As Boolean

        putString = False

        On Error GoTo L1

        ' Print writes no line terminator, so successive putString calls run together on one line;
        ' putLine adds the terminator.
        Print(vpcls_finfo.intFileNo, vpstr_value)

        putString = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function putLine(ByVal vpcls_finfo As z0fileInfo, ByVal vpstr_value As String) As Boolean

        putLine = False

        On Error GoTo L1

        PrintLine(vpcls_finfo.intFileNo, vpstr_value)

        putLine = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function copyFile(ByVal vpstr_dstfilename As String, ByVal vpstr_srcfilename As String) As Boolean

        copyFile = False

        On Error GoTo L1

        ' The source is passed first even though this method takes the destination first. A
        ' bFailIfExists of 0 lets an existing destination be overwritten.
        If CopyFileAPI(vpstr_srcfilename, vpstr_dstfilename, 0) = 0 Then
            Call lsetErrorLibApi("CopyFile")
            Exit Function
        End If

        copyFile = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function deleteFile(ByVal vpstr_filename As String) As Boolean

        deleteFile = False

        On Error GoTo L1

        ' Kill accepts wildcards, so a name containing * or ? deletes every matching file.
        Kill(vpstr_filename)
        deleteFile = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function findFirst(ByVal vpstr_path As String, ByRef rpstr_filename As String) As Boolean

        findFirst = False
        rpstr_filename = ""

        On Error GoTo L1

        ' The * is appended with no separator, so vpstr_path must end in one to list a folder's
        ' contents: "dir\" gives "dir\*", while "dir" gives "dir*". When nothing matches, Dir
        ' returns "" and the method still returns True, so callers stop on an empty name rather
        ' than on False.
        rpstr_filename = Dir(vpstr_path & "*", FileAttribute.Normal)
        findFirst = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function findNext(ByRef rpstr_filename As String) As Boolean

        findNext = False
        rpstr_filename = ""

        On Error GoTo L1

        ' Calling Dir with no arguments continues the most recent Dir call that had a pattern,
        ' including the ones in isExist and findFirstDir. Calling either of those mid-listing
        ' therefore restarts it on their pattern.
        rpstr_filename = Dir()
        findNext = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function isExist(ByVal vpstr_filename As String) As Boolean

        isExist = False

        On Error GoTo L1

        ' With the Normal attribute, Dir skips hidden and system files and directories, so these
        ' report as absent. Errors such as an invalid path go to L1 and return False without
        ' storing a message.
        If Dir(vpstr_filename, FileAttribute.Normal) = "" Then Exit Function

        isExist = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Resume L0
    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function getTimestamp(ByVal vpstr_filename As String, ByRef rpstr_value As String) As Boolean

        getTimestamp = False

        On Error GoTo L1

        ' In this format nn means minutes. If the call fails, rpstr_value keeps its old value and
        ' no message is stored.
        ' "/" separates on Windows too, and Mono's FileDateTime takes no "\" (MONO_IOMAP).
        rpstr_value = VB6.Format(FileDateTime(Replace(vpstr_filename, "\", "/")), "yyyy/mm/dd hh:nn:ss")

        getTimestamp = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Resume L0

    End Function

    '----------------------------------------------------------------------------------------------------------------
    Public Function findFirstDir(ByVal vpstr_path As String, ByRef rpstr_filename As String) As Boolean

        findFirstDir = False
        rpstr_filename = ""

        On Error GoTo L1

        ' The Directory attribute returns directories in addition to normal files, including "."
        ' and "..", so callers must check each name. Continue the listing with findNext.
        rpstr_filename = Dir(vpstr_path & "*", FileAttribute.Directory)
        findFirstDir = True

L0:
        On Error GoTo 0
        Exit Function

L1:
        Call lsetErrorException()
        Resume L0

    End Function

End Class
