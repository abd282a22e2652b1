' Holds one set of check settings as plain read/write properties: key, mode, input type, focus
' target, error caption, command, parameter count and parameters. No property validates its value
' or affects any other, so callers must keep lngParamCount consistent with what they put in
' strParams.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic


Friend Class z0errCheckInfo
Dim lvstr_key As String
Dim lvstr_mode As String
Dim lvstr_type As String
Dim lvstr_focus As String
Dim lvstr_caption As String
Dim lvstr_command As String
Dim lvlng_paramcount As Integer
''' <summary>
''' Declared without a type, so it is an Object and can hold an array or any other value; strParams
''' stores and returns it without conversion.
''' </summary>
Dim lvstr_params
'****************************************************************************************************
'*(05) クラスのイベント
'****************************************************************************************************
Private Sub Class_Initialize_Renamed()

End Sub
''' <summary>
''' The base constructor runs first, then the empty initializer, so every string field starts as
''' Nothing and the count as 0 until a caller sets them.
''' </summary>
Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
End Sub
Private Sub Class_Terminate_Renamed()

End Sub

'*** プロパティ設定 ***
'*キー情報
Public Property strKey() As String
    Get
        Return lvstr_key
    End Get
    Set(ByVal Value As String)
        lvstr_key = Value
    End Set
End Property
'*処理モード
Public Property strMode() As String
    Get
        Return lvstr_mode
    End Get
    Set(ByVal Value As String)
        lvstr_mode = Value
    End Set
End Property
'*入力タイプ
Public Property strType() As String
    Get
        Return lvstr_type
    End Get
    Set(ByVal Value As String)
        lvstr_type = Value
    End Set
End Property
'*フォーカス
Public Property strFocus() As String
    Get
        Return lvstr_focus
    End Get
    Set(ByVal Value As String)
        lvstr_focus = Value
    End Set
End Property
'*エラーのキャプション
Public Property strCaption() As String
    Get
        Return lvstr_caption
    End Get
    Set(ByVal Value As String)
        lvstr_caption = Value
    End Set
End Property
'*処理
Public Property strCommand() As String
    Get
        Return lvstr_command
    End Get
    Set(ByVal Value As String)
        lvstr_command = Value
    End Set
End Property
'*パラメータ数
Public Property lngParamCount() As Integer
    Get
        Return lvlng_paramcount
    End Get
    Set(ByVal Value As Integer)
        lvlng_paramcount = Value
    End Set
End Property
'*パラメータ
Public Property strParams() As Object
    Get
        Return lvstr_params
    End Get
    Set(ByVal Value As Object)
        lvstr_params = Value
    End Set
End Property
End Class
