' Holds the settings of one code-list lookup as four strings: a key, a table name, a condition and
' a sort order. The values are stored and returned unchanged. z0codelistUtils has
' z0codelist.getInfo fill one, then hands its table name, condition and sort order to
' z0helperCodelist.
Option Strict Off
Option Explicit On


Friend Class z0codelistInfo
    '
    'キー（キーリスト定義）
    '
    Private lvstr_key As String
    '
    'テーブル名(SQL)
    '
    Private lvstr_tablename As String
    '
    '条件(SQL)
    '
    Private lvstr_cond As String
    '
    '並び順(SQL)
    '
    Private lvstr_sorts As String

    '
    'コンストラクタ
    '
    Private Sub Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Construction and finalization only forward to empty routines, so a new instance starts with
    ''' all four strings Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    '
    'デストラクタ
    '
    Private Sub Class_Terminate_Renamed()
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

    '
    'キー（キーリスト定義）
    'キーと１対１対応づいている。
    '
    Public Property strKey() As String
        Get
            strKey = lvstr_key
        End Get
        Set(ByVal Value As String)
            lvstr_key = Value
        End Set
    End Property


    '
    'テーブル名(SQL)
    '
    Public Property strTablename() As String
        Get
            strTablename = lvstr_tablename
        End Get
        Set(ByVal Value As String)
            lvstr_tablename = Value
        End Set
    End Property

    '
    '条件(SQL)
    '?をセットし、bind処理を行う
    '
    Public Property strCond() As String
        Get
            strCond = lvstr_cond
        End Get
        Set(ByVal Value As String)
            lvstr_cond = Value
        End Set
    End Property

    '
    '並び順(SQL)
    '
    Public Property strSorts() As String
        Get
            ' Within z0codelistUtils only the multi-record load reads this value; the
            ' single-record load ignores it.
            strSorts = lvstr_sorts
        End Get
        Set(ByVal Value As String)
            lvstr_sorts = Value
        End Set
    End Property

End Class
