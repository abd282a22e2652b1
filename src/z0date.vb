Imports Microsoft.VisualBasic.Compatibility

Public Class z0date
    '-------------------------------------------------------------------------------
    ' Comment : 日付操作クラス
    '-------------------------------------------------------------------------------
    Const LC_CLASS_NAME As String = "z0date"

    Dim lvstr_errormessage As String    ' エラー内容

    Dim lvcls_str As New z0string

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetError(ByVal vpstr_value As String)
        lvstr_errormessage = "(z0date)->" & vpstr_value
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : 最終エラー設定
    Private Sub lsetErrorException()
        lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : 西暦日付チェック
    Public Function isSeiDate(ByVal vpstr_year As String, _
                              ByVal vpstr_month As String, _
                              ByVal vpstr_day As String) As Boolean

        ' Three blank parts count as valid, so the date is optional. Otherwise the parts are
        ' joined as "y/m/d" and must parse together with IsDate.
        If vpstr_year <> "" Or vpstr_month <> "" Or vpstr_day <> "" Then
            Return IsDate(vpstr_year & "/" & vpstr_month & "/" & vpstr_day)
        End If

        Return True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 時刻チェック
    Public Function isTime(ByVal vpstr_hour As String, _
                           ByVal vpstr_minute As String) As Boolean

        ' Same rule for times: both parts blank is valid, otherwise "h:m" must parse with IsDate.
        If vpstr_hour <> "" Or vpstr_minute <> "" Then
            Return IsDate(vpstr_hour & ":" & vpstr_minute)
        End If

        Return True
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 日付をシフト[yyyyMMdd]
    Public Function addDate(ByVal vpstr_value As String, _
                            ByVal vpint_addyear As Short, _
                            ByVal vpint_addmonth As Short, _
                            ByVal vpint_addday As Short) As String
        ' Input is yyyyMMdd, sliced with Val and rebuilt with DateSerial, whose normalisation lets
        ' offsets cross boundaries. For example, yyyy1231 plus one day gives January 1 of yyyy+1,
        ' and a negative month rolls back a year. On any error the function returns Nothing.
        On Error GoTo ON_ERROR

        addDate = VB6.Format(DateSerial(Val(Mid(vpstr_value, 1, 4)) + vpint_addyear, Val(Mid(vpstr_value, 5, 2)) + vpint_addmonth, Val(Mid(vpstr_value, 7, 2)) + vpint_addday), _
                            "yyyymmdd")
ERR_ADDDATE:
        On Error GoTo 0
        Exit Function

        ' エラー処理
ON_ERROR:
        Resume ERR_ADDDATE
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 日付の差分を取得(日)
    Public Function diffDate(ByVal vpstr_value1 As String, _
                             ByVal vpstr_value2 As String) As Integer
        On Error GoTo ON_ERROR

        Dim lint_value1 As Integer
        Dim lint_value2 As Integer
        Dim ltmp_date As Date

        '***** Date変換
        ltmp_date = DateSerial(Val(Mid(vpstr_value1, 1, 4)), Val(Mid(vpstr_value1, 5, 2)), Val(Mid(vpstr_value1, 7, 2)))
        ' ToOADate counts whole days from a fixed origin, so the difference of the two values is a
        ' day count. The result is value2 minus value1, positive when value2 is later, and 0 on
        ' error.
        lint_value1 = CInt(ltmp_date.ToOADate)
        ltmp_date = DateSerial(Val(Mid(vpstr_value2, 1, 4)), Val(Mid(vpstr_value2, 5, 2)), Val(Mid(vpstr_value2, 7, 2)))
        lint_value2 = CInt(ltmp_date.ToOADate)

        '***** 差分
        diffDate = lint_value2 - lint_value1

ERR_DIFFDATE:
        On Error GoTo 0
        Exit Function

        ' エラー処理
ON_ERROR:
        Resume ERR_DIFFDATE
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 時刻の差分を取得(秒)
    Public Function diffTime(ByVal vpstr_value1 As String, _
                             ByVal vpstr_value2 As String) As Integer
        On Error GoTo ON_ERROR

        '***** 秒に変換 (Date は負にならないので時分秒の差から計算する)
        diffTime = (Val(Mid(vpstr_value2, 1, 2)) - Val(Mid(vpstr_value1, 1, 2))) * 3600 _
                 + (Val(Mid(vpstr_value2, 3, 2)) - Val(Mid(vpstr_value1, 3, 2))) * 60 _
                 + (Val(Mid(vpstr_value2, 5, 2)) - Val(Mid(vpstr_value1, 5, 2)))

ERR_DIFFTIME:
        On Error GoTo 0
        Exit Function

        ' エラー処理
ON_ERROR:
        Resume ERR_DIFFTIME
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 分差
    Public Function diffDatetimeMinute(ByVal vpstr_value1 As String, _
                                        ByVal vpstr_value2 As String) As Integer
        On Error GoTo ON_ERROR

        ' Inputs are yyyyMMddHHmm. The day difference times 1440 is added to the time difference
        ' in seconds divided by 60, then rounded by CInt. For example, 0930 on one day to 0900 the
        ' next gives 1440 + (-1800 / 60) = 1410.
        diffDatetimeMinute = CInt(diffDate(Mid(vpstr_value1, 1, 8), _
                                            Mid(vpstr_value2, 1, 8)) * 24 * 60 _
                                            + diffTime(Mid(vpstr_value1, 9, 4) & "00", _
                                            Mid(vpstr_value2, 9, 4) & "00") / 60)

ERR_DIFF:
        On Error GoTo 0
        Exit Function

        ' エラー処理
ON_ERROR:
        Resume ERR_DIFF
    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 西暦を和暦に変換
    Public Function Seireki8toWareki(ByVal vpstr_seireki1 As String) As String

        Dim lstr_seireki1 As String

        Seireki8toWareki = ""

        If vpstr_seireki1 <> "" Then

            ' Accepts yyyyMMdd, which gets slashes inserted, or a 10-character value used as is.
            ' The result uses the VB6 era pattern "gee.MM.dd", which gives the era, a two-digit
            ' era year, the month and the day. Empty input returns "".
            If Len(vpstr_seireki1) = 8 Then
                lstr_seireki1 = vpstr_seireki1.Substring(0, 4) & "/" & _
                        vpstr_seireki1.Substring(4, 2) & "/" & vpstr_seireki1.Substring(6, 2)
            Else
                If Len(vpstr_seireki1) = 10 Then
                    lstr_seireki1 = vpstr_seireki1
                End If
            End If

            Seireki8toWareki = VB6.Format(CDate(lstr_seireki1), "gee.MM.dd")

        End If

    End Function

    '-------------------------------------------------------------------------------
    ' Function  : 和暦を西暦に変換
    Public Function WarekitoSeireki8(ByVal vpstr_wareki1 As String) As String

        Dim lstr_ret_seireki1 As String
        Dim lstr_seireki_year As String
        Dim lchar_gengo As String

        Dim lint_gengo_baseyear As Integer = 0


        WarekitoSeireki8 = ""

        ' Expects one era letter, two era-year digits, a separator, two month digits, a separator
        ' and two day digits, and returns yyyyMMdd. Each base is the year before the era's first
        ' year, so "H" with era year 01 gives 1988 + 1 = 1989. An unlisted letter leaves the base
        ' at 0.
        If Not vpstr_wareki1 = "" Then
            lchar_gengo = vpstr_wareki1.Substring(0, 1)
            Select Case lchar_gengo
                Case "R"
                    lint_gengo_baseyear = 2018
                Case "H"
                    lint_gengo_baseyear = 1988
                Case "S"
                    lint_gengo_baseyear = 1925
                Case "T"
                    lint_gengo_baseyear = 1911
                Case "M"
                    lint_gengo_baseyear = 1867
            End Select
            lstr_seireki_year = lint_gengo_baseyear + CInt(vpstr_wareki1.Substring(1, 2))
            ' Month and day are copied as text from positions 4 and 7, skipping the separators.
            lstr_ret_seireki1 = lstr_seireki_year & vpstr_wareki1.Substring(4, 2) & vpstr_wareki1.Substring(7, 2)
            WarekitoSeireki8 = lstr_ret_seireki1
        End If

    End Function

End Class
