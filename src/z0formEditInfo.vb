' Carries one conversion setting as four independent fields that callers fill through the
' properties and read back later. The class keeps no link between the fields, so setting strParams
' does not change lngParamCount, and the reverse is also true. With Option Strict Off, the
' Object-typed parameter field accepts any value and is read back late bound.
Option Strict Off
Option Explicit On

'-----------------------------------------------------------------------
' KSP システム
'
'   クラス名:z0formEditInfo
'     機能  : 変換情報
'-----------------------------------------------------------------------
''' <summary>
''' Holds one conversion setting: key, command name, parameter count and parameters. Values are
''' stored exactly as given, with no checks.
''' </summary>
Friend Class z0formEditInfo

    '-----------------------------------------------------------------------
    ' メンバー変数
    '-----------------------------------------------------------------------
    Private lvstr_key As String
    Private lvstr_command As String
    Private lvlng_paramcount As Integer
    ''' <summary>
    ''' Declared Object rather than String, so whatever is assigned is held and returned as it is,
    ''' whether a single string, an array or Nothing; callers must agree on its shape themselves.
    ''' </summary>
    Private lvstr_params As Object                ' Is String

    '-----------------------------------------------------------------------
    ' メソッド   Class_Initialize
    '-----------------------------------------------------------------------
    Private Sub Class_Initialize_Renamed()
    End Sub
    Public Sub New()
        MyBase.New()
        ' Class_Initialize_Renamed is empty, so a new instance starts with Nothing in both string
        ' fields and in the parameters, and with 0 as the count.
        Class_Initialize_Renamed()
    End Sub

    '-----------------------------------------------------------------------
    ' メソッド   Class_Terminate
    '-----------------------------------------------------------------------
    Private Sub Class_Terminate_Renamed()
    End Sub

    '-----------------------------------------------------------------------
    ' プロパティ strKey
    '-----------------------------------------------------------------------
    Public Property strKey() As String

        Get
            strKey = lvstr_key
        End Get
        Set(ByVal Value As String)
            lvstr_key = Value
        End Set
    End Property

    '-----------------------------------------------------------------------
    ' プロパティ strCommand
    '-----------------------------------------------------------------------
    Public Property strCommand() As String

        Get
            strCommand = lvstr_command
        End Get
        Set(ByVal Value As String)
            lvstr_command = Value
        End Set
    End Property

    '-----------------------------------------------------------------------
    ' プロパティ lngParamCount
    '-----------------------------------------------------------------------
    Public Property lngParamCount() As Integer

        Get
            lngParamCount = lvlng_paramcount
        End Get
        Set(ByVal Value As Integer)
            ' There is no range check: a negative count, or one that differs from the number of
            ' items in strParams, is stored unchanged.
            lvlng_paramcount = Value
        End Set
    End Property

    '-----------------------------------------------------------------------
    ' プロパティ strParams
    '-----------------------------------------------------------------------
    Public Property strParams() As Object

        Get
            strParams = lvstr_params
        End Get
        Set(ByVal Value As Object)
            lvstr_params = Value
        End Set
    End Property

End Class
