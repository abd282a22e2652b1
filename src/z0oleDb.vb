' Runs SQL against PostgreSQL through Npgsql and hands results back as in-memory recordsets. A
' z0oleDbConnection carries the connection and the current transaction, and a z0oleDbRecordSet
' carries a DataTable, a DataTableReader over it and an end-of-data flag. Callers connect, may
' call tranBegin, then use execute or openResultset. They read fields with the get*Value functions
' while isEOF is False, advance with moveNext, and finish with closeResultset, tranCommit or
' tranRollback, and disconnect. The Boolean functions catch errors, return False and keep the
' error text, which getLastError reads back. The timeout given to connect is kept on this instance
' and applied to every later command it creates.
Imports Npgsql
Public Class z0oleDb

    ''' <summary>
    ''' Wrapped in angle brackets at the head of each stored error message, followed by a line
    ''' break.
    ''' </summary>
    Private Const LCS_MODULE = "z0oleDb"

    '***** OBJECTS ********************************************************

    '**********************************************************************
    'MEMBER DECLARE
    '**********************************************************************
    Private LVS_msg As String
    Private LVS_err As String
    ''' <summary>
    ''' Command timeout in seconds for every command this instance creates; -1 leaves the Npgsql
    ''' default in place. One value is shared by all connections used through the same instance, and
    ''' connect sets it only when it opens a new connection.
    ''' </summary>
    Private LVL_timeout As Integer

    '   コンストラクタ
    Public Sub New()
        LVL_timeout = -1
        Exit Sub
    End Sub

    'エラーメッセージ ステイタス取得
    Private Sub lgetError(ByRef p_msg As String)
        p_msg = LVS_msg

        Exit Sub
    End Sub

    'エラーメッセージ ステイタス設定
    Private Sub lsetError(ByVal p_msg As String)
        LVS_msg = p_msg

        Exit Sub
    End Sub

    'エラーメッセージ lib error
    Private Sub lsetErrorLib(ByVal p_msg As String)
        ' Same layout as an exception message but with a caller-given text: p_msg "bad" gives
        ' "<z0oleDb>", a line break, then "bad".
        LVS_msg = "<" & LCS_MODULE & ">" & ControlChars.CrLf & p_msg

        Exit Sub
    End Sub

    'エラーメッセージ exception error
    Private Sub lsetErrorException()
        ' Reads Err, so callers must call it before Resume, which clears the error.
        LVS_msg = "<" & LCS_MODULE & ":SYSTEM>" & ControlChars.CrLf & Err.Description

        Exit Sub
    End Sub

    'エラーメッセージ取得
    Public Function getLastError() As String
        ' No code clears the stored message after a success, so it only describes a failure when
        ' read right after a call returned False.
        Dim lcs_msg As String

        lcs_msg = String.Empty
        Call lgetError(lcs_msg)

        getLastError = lcs_msg

        Exit Function
    End Function

    'connect
    Public Function connect(ByRef vpobj_db As z0oleDbConnection, _
                                ByVal connStr As String, _
                                Optional ByVal vplng_timeout As Integer = -1) As Boolean
        connect = False

        On Error GoTo L1

        '------------------------------------------------------------------------------------------
        '   ノーマル
        '------------------------------------------------------------------------------------------
        If vpobj_db Is Nothing Then
            vpobj_db = New z0oleDbConnection
            vpobj_db.clsConn.ConnectionString = connStr
            vpobj_db.clsConn.Open()
            ' Stored only after Open succeeded, so a failed connect keeps the earlier timeout.
            LVL_timeout = vplng_timeout
        End If

        connect = True

PROC_EXIT:
        On Error GoTo 0


        Exit Function

        '   例外エラー
L1:
        ' Records Err.Description and resumes at PROC_EXIT, so the function returns False. The
        ' unopened connection is dropped, so a later connect opens a new one.
        Call lsetErrorException()
        vpobj_db = Nothing
        Resume PROC_EXIT

    End Function

    'disconnect
    Public Sub disconnect(ByRef rpobj_db As z0oleDbConnection)
        ' Errors from Close are swallowed so the caller's reference is cleared even when Close
        ' throws; clsTran is not touched here.
        If rpobj_db Is Nothing = False Then
            Try
                rpobj_db.clsConn.Close()
                rpobj_db.clsConn = Nothing
            Catch ex As Exception

            End Try
            rpobj_db = Nothing
        End If

        Exit Sub

    End Sub

    'recordset取得
    Public Function openResultset(ByRef vpobj_db As z0oleDbConnection, _
                                    ByRef rpobj_rs As z0oleDbRecordSet, _
                                    ByVal vpstr_sql As String) As Boolean
        openResultset = False

        On Error GoTo L1

        rpobj_rs = New z0oleDbRecordSet

        Dim clsDa As NpgsqlDataAdapter
        Dim clsCm As NpgsqlCommand

        clsCm = New NpgsqlCommand()
        ' The command joins the transaction stored by tranBegin; with clsTran Nothing it runs
        ' outside any transaction.
        clsCm.Connection = vpobj_db.clsConn
        clsCm.Transaction = vpobj_db.clsTran
        clsCm.CommandText = vpstr_sql
        clsCm.CommandType = CommandType.Text
        ' Only a non-negative timeout is applied: connect(db, s, 30) makes this 30 seconds, while
        ' the default -1 skips the assignment.
        If LVL_timeout >= 0 Then
            clsCm.CommandTimeout = LVL_timeout
        End If
        ' Execute的な

        clsDa = New NpgsqlDataAdapter(clsCm)

        rpobj_rs.clsTbl = New DataTable()

        ' Fill reads every row into the table before returning, so the server result is finished
        ' here and later reads come from memory.
        clsDa.Fill(rpobj_rs.clsTbl)

        ' The reader walks the in-memory table, so disposing the adapter and command below does
        ' not affect it.
        rpobj_rs.clsRdr = rpobj_rs.clsTbl.CreateDataReader

        clsDa.Dispose()
        clsDa = Nothing

        clsCm.Dispose()
        clsCm = Nothing

        ' Reads the first row at once: for an empty result blnEOF becomes True immediately, and
        ' otherwise the get*Value functions see row one without calling moveNext.
        rpobj_rs.blnEOF = Not rpobj_rs.clsRdr.Read

        openResultset = True

PROC_EXIT:
        On Error GoTo 0


        Exit Function

        '   例外エラー
L1:
        ' No half-built recordset is handed back, so closeResultset has nothing to close.
        Call lsetErrorException()
        rpobj_rs = Nothing
        Resume PROC_EXIT

    End Function

    'recordset終了
    Public Sub closeResultset(ByRef rpobj_rs As z0oleDbRecordSet)
        If rpobj_rs Is Nothing = False Then
            ' Expects clsRdr and clsTbl to be set, as openResultset leaves them when it returns
            ' True; the caller's reference is cleared afterwards.
            rpobj_rs.clsRdr.Close()
            rpobj_rs.clsRdr = Nothing
            rpobj_rs.clsTbl.Dispose()
            rpobj_rs.clsTbl = Nothing
            rpobj_rs = Nothing
        End If

    End Sub

    'SQL execute
    Public Function execute(ByRef vpobj_db As z0oleDbConnection, _
                                vpstr_sql As String) As Boolean
        execute = False

        On Error GoTo L1


        Dim clsCm As NpgsqlCommand

        clsCm = New NpgsqlCommand()
        clsCm.Connection = vpobj_db.clsConn
        clsCm.Transaction = vpobj_db.clsTran
        clsCm.CommandText = vpstr_sql
        clsCm.CommandType = CommandType.Text
        If LVL_timeout >= 0 Then
            clsCm.CommandTimeout = LVL_timeout
        End If
        ' The affected-row count from ExecuteNonQuery is discarded; only success or failure
        ' reaches the caller.
        clsCm.ExecuteNonQuery()

        clsCm.Dispose()
        clsCm = Nothing

        execute = True

PROC_EXIT:
        On Error GoTo 0

        Exit Function

        '   例外エラー
L1:
        Call lsetErrorException()
        Resume PROC_EXIT
    End Function

    'tran begin
    Public Function tranBegin(ByRef rpobj_db As z0oleDbConnection) As Boolean
        tranBegin = False

        On Error GoTo L1


        ' Stores the new transaction on the connection object so execute and openResultset attach
        ' their commands to it.
        rpobj_db.clsTran = rpobj_db.clsConn.BeginTransaction()

        tranBegin = True

PROC_EXIT:
        On Error GoTo 0

        Exit Function

        '   例外エラー
L1:
        Call lsetErrorException()
        Resume PROC_EXIT
    End Function

    'tran commit
    Public Function tranCommit(ByRef rpobj_db As z0oleDbConnection) As Boolean
        tranCommit = False

        On Error GoTo L1


        ' With no transaction stored there is nothing to commit, and the function still returns
        ' True.
        If rpobj_db.clsTran Is Nothing Then
        Else
            rpobj_db.clsTran.Commit()
        End If

        tranCommit = True

PROC_EXIT:
        On Error GoTo 0

        Exit Function

        '   例外エラー
L1:
        Call lsetErrorException()
        Resume PROC_EXIT
    End Function

    'tran rollback
    Public Function tranRollback(ByRef rpobj_db As z0oleDbConnection) As Boolean
        tranRollback = False

        On Error GoTo L1


        ' As in tranCommit, no stored transaction means True without a call.
        If rpobj_db.clsTran Is Nothing Then
        Else
            rpobj_db.clsTran.Rollback()
        End If

        tranRollback = True

PROC_EXIT:
        On Error GoTo 0

        Exit Function

        '   例外エラー
L1:
        Call lsetErrorException()
        Resume PROC_EXIT
    End Function

    'col count
    Public Function getColCount(ByRef vpobj_rs As z0oleDbRecordSet) As Integer
        ' Column count and names come from the reader; getColName's index is zero-based, so
        ' columns run from 0 to getColCount - 1.
        getColCount = vpobj_rs.clsRdr.FieldCount
        Exit Function
    End Function
    'col name
    Public Function getColName(ByRef vpobj_rs As z0oleDbRecordSet, _
                                ByVal vplng_no As Integer) As String
        getColName = vpobj_rs.clsRdr.GetName(vplng_no)
        Exit Function
    End Function

    'get String
    Public Function getStringValue(ByRef vpobj_rs As z0oleDbRecordSet, _
                                        ByVal vpstr_field As String) As String
        getStringValue = String.Empty

        On Error Resume Next

        Dim lobj_value As Object

        ' Errors are ignored: for an unknown field lobj_value stays Nothing and that is returned;
        ' DBNull returns an empty string.
        lobj_value = vpobj_rs.clsRdr.Item(vpstr_field)

        '   was DBNull
        '   intilial value was "Nothing"
        '   and "Nothing" NOT EQUAL "DBNULL"
        If IsDBNull(lobj_value) = False Then

            ' Non-string values are converted to text, so an integer 42 becomes "42"; a failed
            ' conversion is skipped and leaves the empty string.
            getStringValue = lobj_value

        End If

        On Error GoTo 0

        Exit Function

    End Function

    'get Long
    Public Function getLongValue(ByRef vpobj_rs As z0oleDbRecordSet, _
                                ByVal vpstr_field As String) As Integer
        ' No starting value is set, so DBNull, a missing field or a failed conversion returns 0.
        On Error Resume Next

        Dim lobj_value As Object

        lobj_value = vpobj_rs.clsRdr.Item(vpstr_field)

        '   was DBNull
        '   intilial value was "Nothing"
        '   and "Nothing" NOT EQUAL "DBNULL"
        If IsDBNull(lobj_value) = False Then

            ' Conversion to Integer rounds halves to even, so 2.5 gives 2 and 3.5 gives 4; a
            ' bigint beyond the Integer range raises an overflow that Resume Next skips, leaving
            ' 0.
            getLongValue = lobj_value

        End If

        On Error GoTo 0

        Exit Function

    End Function

    'get Double
    Public Function getDoubleValue(ByRef vpobj_rs As z0oleDbRecordSet, _
                                ByVal vpstr_field As String) As Double
        ' DBNull, a missing field or a failed conversion returns 0.
        On Error Resume Next

        Dim lobj_value As Object

        lobj_value = vpobj_rs.clsRdr.Item(vpstr_field)

        '   was DBNull
        '   intilial value was "Nothing"
        '   and "Nothing" NOT EQUAL "DBNULL"
        If IsDBNull(lobj_value) = False Then

            getDoubleValue = lobj_value

        End If

        On Error GoTo 0

        Exit Function

    End Function
    'get byta
    Public Function getByteaValue(ByRef vpobj_rs As z0oleDbRecordSet, _
                                ByVal vpstr_field As String) As Byte()
        getByteaValue = Nothing

        On Error Resume Next

        Dim lobj_value As Object

        lobj_value = vpobj_rs.clsRdr.Item(vpstr_field)

        '   was DBNull
        '   intilial value was "Nothing"
        '   and "Nothing" NOT EQUAL "DBNULL"
        If IsDBNull(lobj_value) = False Then

            ' A value that is not a byte array fails this assignment, which is skipped and leaves
            ' Nothing.
            getByteaValue = lobj_value

        End If

        On Error GoTo 0

        Exit Function

    End Function

    'EOF
    Public Function isEOF(ByRef vpobj_rs As z0oleDbRecordSet) As Boolean
        isEOF = vpobj_rs.blnEOF

        Exit Function
    End Function

    '   next record
    Public Function moveNext(ByRef vpobj_rs As z0oleDbRecordSet) As Boolean

        On Error Resume Next

        ' When Read throws, Resume Next skips this whole statement, so blnEOF keeps its previous
        ' value.
        vpobj_rs.blnEOF = Not vpobj_rs.clsRdr.Read
        ' True means the step ran, not that a row exists: after the last row moveNext returns True
        ' and isEOF becomes True, so loops must test isEOF.
        moveNext = (Err.Number = 0)
        If Not moveNext Then Call lsetErrorException()

        On Error GoTo 0

        Exit Function

    End Function

End Class

'Ole DB connection class
Public Class z0oleDbConnection

    Public clsConn As NpgsqlConnection
    Public clsTran As NpgsqlTransaction

    Public Sub New()
        clsConn = Nothing
        clsTran = Nothing

        ' The connection is created unopened; connect supplies the connection string and opens it,
        ' and clsTran stays Nothing until tranBegin.
        clsConn = New NpgsqlConnection()

    End Sub
End Class

'Ole DB recordset class
Public Class z0oleDbRecordSet

    Public clsTbl As DataTable
    Public clsRdr As DataTableReader
    Public blnEOF As Boolean

    Public Sub New()
        clsTbl = Nothing
        clsRdr = Nothing
        ' blnEOF only gains meaning once openResultset has read the first row.
        blnEOF = False

    End Sub
End Class
