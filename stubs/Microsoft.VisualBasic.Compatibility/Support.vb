' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not
' on this machine nor in Mono. Only the members KSP calls: Format with VB6 semantics, CopyArray,
' GetActiveControl, GetItemString, and the class FixedLengthString.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ' 元号(開始日, 頭文字, 漢字名)
        Private ReadOnly lvdat_eras() As Date = {#1/1/1868#, #7/30/1912#, #12/25/1926#, #1/8/1989#, #5/1/2019#}
        Private ReadOnly lvstr_erainitials() As String = {"M", "T", "S", "H", "R"}
        Private ReadOnly lvstr_eranames() As String = {"明治", "大正", "昭和", "平成", "令和"}

        '-------------------------------------------------------------------------------
        ' Function  : VB6のFormat関数
        '             書式なし:CStr、"@"/"&":文字列書式、日付:y m d h n s g e、数値:0 # , . %
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String

            If Expression Is Nothing OrElse IsDBNull(Expression) Then Return ""
            If Style = "" Then Return CStr(Expression)

            If Style.IndexOfAny("@&".ToCharArray) >= 0 Then
                Return lformatString(CStr(Expression), Style)
            End If
            If TypeOf Expression Is Date Then
                Return lformatDate(CDate(Expression), Style)
            End If
            ' Named VB6 formats such as "Currency", "Fixed", "Standard", "Percent" or "General
            ' Number" are not recognised in this stub. Their letters make lisDateStyle return
            ' True, so a number skips the numeric branch and comes back as plain CStr, whereas VB6
            ' Format applies the named number format.
            If Not lisDateStyle(Style) Then
                If IsNumeric(Expression) Then
                    Return CDec(Expression).ToString(Style)
                End If
            ElseIf IsDate(Expression) Then
                Return lformatDate(CDate(Expression), Style)
            End If

            Return CStr(Expression)

        End Function

        Private Function lisDateStyle(ByVal vpstr_style As String) As Boolean
            Dim lstr_char As Char

            For Each lstr_char In LCase(vpstr_style)
                If "ymdhnsge".IndexOf(lstr_char) >= 0 Then Return True
            Next
            Return False
        End Function

        '-------------------------------------------------------------------------------
        ' Function  : 文字列書式 (右から詰める、余った "@" は空白、"&" は詰める)
        Private Function lformatString(ByVal vpstr_value As String, ByVal vpstr_style As String) As String
            Dim llng_pos As Integer
            Dim llng_src As Integer
            Dim lstr_result As String = ""
            Dim lstr_char As Char

            llng_src = Len(vpstr_value)
            For llng_pos = Len(vpstr_style) To 1 Step -1
                lstr_char = vpstr_style.Chars(llng_pos - 1)
                If lstr_char = "@"c Or lstr_char = "&"c Then
                    If llng_src > 0 Then
                        lstr_result = vpstr_value.Chars(llng_src - 1) & lstr_result
                        llng_src = llng_src - 1
                    ElseIf lstr_char = "@"c Then
                        lstr_result = " " & lstr_result
                    End If
                Else
                    lstr_result = lstr_char & lstr_result
                End If
            Next

            Return Left(vpstr_value, llng_src) & lstr_result
        End Function

        '-------------------------------------------------------------------------------
        ' Function  : 日付書式 (大文字小文字を区別しない、時の後の m は分、hh は24時間)
        Private Function lformatDate(ByVal vpdat_value As Date, ByVal vpstr_style As String) As String
            Dim lstr_result As New System.Text.StringBuilder
            Dim lstr_lower As String = LCase(vpstr_style)
            Dim llng_pos As Integer = 0
            Dim llng_run As Integer
            Dim lstr_char As Char
            Dim lbln_afterhour As Boolean = False
            Dim llng_era As Integer

            llng_era = UBound(lvdat_eras)
            Do While llng_era > 0 AndAlso vpdat_value < lvdat_eras(llng_era)
                llng_era = llng_era - 1
            Loop

            Do While llng_pos < lstr_lower.Length
                lstr_char = lstr_lower.Chars(llng_pos)
                llng_run = 1
                Do While llng_pos + llng_run < lstr_lower.Length AndAlso lstr_lower.Chars(llng_pos + llng_run) = lstr_char
                    llng_run = llng_run + 1
                Loop

                Select Case lstr_char
                    Case "y"c
                        If llng_run >= 3 Then
                            lstr_result.Append(vpdat_value.Year.ToString("0000"))
                        ElseIf llng_run = 2 Then
                            lstr_result.Append((vpdat_value.Year Mod 100).ToString("00"))
                        Else
                            lstr_result.Append(vpdat_value.DayOfYear)
                        End If
                    Case "m"c
                        If lbln_afterhour And llng_run <= 2 Then
                            lstr_result.Append(vpdat_value.Minute.ToString(StrDup(llng_run, "0")))
                        ElseIf llng_run <= 2 Then
                            lstr_result.Append(vpdat_value.Month.ToString(StrDup(llng_run, "0")))
                        Else
                            lstr_result.Append(MonthName(vpdat_value.Month, llng_run = 3))
                        End If
                    Case "d"c
                        If llng_run <= 2 Then
                            lstr_result.Append(vpdat_value.Day.ToString(StrDup(llng_run, "0")))
                        Else
                            lstr_result.Append(WeekdayName(Weekday(vpdat_value), llng_run = 3))
                        End If
                    Case "h"c
                        lstr_result.Append(vpdat_value.Hour.ToString(StrDup(Math.Min(llng_run, 2), "0")))
                    Case "n"c
                        lstr_result.Append(vpdat_value.Minute.ToString(StrDup(Math.Min(llng_run, 2), "0")))
                    Case "s"c
                        lstr_result.Append(vpdat_value.Second.ToString(StrDup(Math.Min(llng_run, 2), "0")))
                    Case "g"c
                        If llng_run = 1 Then
                            lstr_result.Append(lvstr_erainitials(llng_era))
                        ElseIf llng_run = 2 Then
                            lstr_result.Append(Left(lvstr_eranames(llng_era), 1))
                        Else
                            lstr_result.Append(lvstr_eranames(llng_era))
                        End If
                    Case "e"c
                        lstr_result.Append((vpdat_value.Year - lvdat_eras(llng_era).Year + 1).ToString(StrDup(Math.Min(llng_run, 2), "0")))
                    Case "\"c
                        llng_run = 1
                        If llng_pos + 1 < vpstr_style.Length Then
                            lstr_result.Append(vpstr_style.Chars(llng_pos + 1))
                            llng_run = 2
                        End If
                    Case """"c
                        llng_run = vpstr_style.IndexOf(""""c, llng_pos + 1)
                        If llng_run < 0 Then llng_run = vpstr_style.Length
                        lstr_result.Append(vpstr_style.Substring(llng_pos + 1, llng_run - llng_pos - 1))
                        llng_run = llng_run - llng_pos + 1
                    ' Other letters, including q, w and the A and P of AM/PM, are copied as they
                    ' stand here, and the m in AM/PM is still read as a month or minute. VB6
                    ' Format instead gives quarter, weekday and week-of-year numbers and an AM/PM
                    ' marker that switches h to a 12-hour clock.
                    Case Else
                        lstr_result.Append(vpstr_style.Substring(llng_pos, llng_run))
                End Select

                ' m の直前が時なら分として扱う (区切り文字は読み飛ばす)
                If "ymdgesn".IndexOf(lstr_char) >= 0 Then
                    lbln_afterhour = False
                ElseIf lstr_char = "h"c Then
                    lbln_afterhour = True
                End If
                llng_pos = llng_pos + llng_run
            Loop

            Return lstr_result.ToString
        End Function

        '-------------------------------------------------------------------------------
        ' Function  : 配列の複写 (Nothing は Nothing のまま)
        Public Function CopyArray(ByVal SourceArray As Array) As Array
            If SourceArray Is Nothing Then Return Nothing
            Return CType(SourceArray.Clone(), Array)
        End Function

        '-------------------------------------------------------------------------------
        ' Function  : アクティブなフォームのアクティブなコントロール
        Public Function GetActiveControl() As Control
            If Form.ActiveForm Is Nothing Then Return Nothing
            Return Form.ActiveForm.ActiveControl
        End Function

        '-------------------------------------------------------------------------------
        ' Function  : コンボボックス/リストボックスの項目の文字列
        Public Function GetItemString(ByVal LB As Control, ByVal Index As Integer) As String
            Dim lobj_list As Object = LB
            Return lobj_list.GetItemText(lobj_list.Items(Index))
        End Function

    End Module

    '-------------------------------------------------------------------------------
    ' Class     : 固定長文字列 (初期値は MaxChars 個の NUL)
    Public Class FixedLengthString
        Private lvlng_maxchars As Integer
        Private lvstr_value As String

        Public Sub New(ByVal MaxChars As Integer)
            lvlng_maxchars = MaxChars
            lvstr_value = New String(ChrW(0), MaxChars)
        End Sub

        Public Property Value() As String
            Get
                Return lvstr_value
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                If value.Length >= lvlng_maxchars Then
                    lvstr_value = value.Substring(0, lvlng_maxchars)
                Else
                    lvstr_value = value.PadRight(lvlng_maxchars)
                End If
            End Set
        End Property
    End Class

End Namespace
