' Checks whether an item type, slip type and payment type may be combined, and whether a
' replenishment amount fits the receipt amount. Checkcombine first looks up the item and slip
' names through named queries of z0helperCodelist on the caller's database. It then applies one
' rule set chosen by item code, followed by the replenishment rule. A broken rule records a number
' in lvint_err and jumps to lbl_disp, which shows the matching message from the errorcheck group
' and returns False; a failed query shows the database error instead.
Option Strict Off
Option Explicit On
Public Class z0combine
    
    ''' <summary>
    ''' Item codes compared with str_item; only 01 to 07, 10, 11 and 20 have rules, so any other
    ''' code, such as 90, goes straight to the replenishment check.
    ''' </summary>
    Const Item_Kasai As String = "01" '火災
    Const Item_Tyousou As String = "02" '調査報告書
    Const Item_Car As String = "03" 'レンタカー
    Const Item_New As String = "04" '取り寄せ
    Const Item_Unsou As String = "05" '運送
    Const Item_Dantai As String = "06" '団体
    Const Item_Jibai As String = "07" '自動車賠償責任
    Const Item_Syuukin As String = "10"
    Const Item_Shinki As String = "11"
    Const Item_Gan As String = "20"
    Const Item_Hoka As String = "90" 'その他
    
    ''' <summary>
    ''' Slip codes; only 2, 3 and 5 are compared with str_Slip, while 1, 2 and 3 are also passed as
    ''' codes to the payment-type name lookup.
    ''' </summary>
    Const Slip_Syukin As String = "1" '集金
    Const Slip_Tyoku As String = "2" '直入
    Const Slip_Hurikomi As String = "3" '振込
    Const Slip_Mibarai As String = "5" '未払い計上
    Const Slip_Kaiyaku As String = "6" '解約返料
    Const Slip_Haraizumi As String = "7" '支払済
    Const Slip_Jihuri As String = "8" '自払振
    Const Slip_Gengaku As String = "9" '減額
    Const Slip_Shibou As String = "A"
    Const Slip_Henshi As String = "B"
    Const Slip_kouza As String = "C" '口座振込
    
    ''' <summary>
    ''' Payment codes compared with str_Payment.
    ''' </summary>
    Const Payment_Tsujo As String = "1" '通常分
    Const Payment_Itiji As String = "2" '一時払い
    Const Payment_Sokuhuri As String = "3" '即払い
    
    Private lvcls_str As z0string
    Private lvcls_db As z0database
    Private lvcls_msg As z0message
    Private lvcls_disp As z0dispMessage

    Public Sub New()
        MyBase.New()
        lvcls_str = New z0string
        lvcls_db = New z0database
        lvcls_msg = New z0message
        lvcls_disp = New z0dispMessage
    End Sub

    ''' <summary>
    ''' Returns True when no rule is broken, and every False return has already shown a message. The
    ''' arguments are ByRef but are never assigned here.
    ''' </summary>
    Public Function Checkcombine(ByRef rpcls_db As z0database, ByRef str_item As String, ByRef str_Slip As String, ByRef str_Payment As String, ByRef lng_Hoju As Integer, ByRef lng_Ryoshu As Integer) As Boolean

        Dim lvstr_sql As String, lvint_err As Integer
        Dim lvcls_rst As z0dbResultset
        Dim lvstr_param As String
        ' Message arguments: index 0 holds the item name, 1 the payment-type name and 2 the slip
        ' name.
        Dim lvstr_value(3) As String
        Dim lvstr_words As String

        lvcls_rst = New z0dbResultset
        ' Zero means no rule fired; the label then shows nothing more, which is the path taken
        ' after a failed query.
        lvint_err = 0
        'パラメーター設定
        lvstr_param = lvcls_str.addParam(lvstr_param, str_item)
        'SQL文作成
        lvstr_param = lvcls_str.addParam(lvstr_param, str_item)
        '保守種目情報から種目データを取得
        If Not rpcls_db.openResultsetFile(lvcls_rst, "z0helperCodelist", "ldbGetObject_syumoku", lvstr_param) Then
            ' On failure the code falls through to lbl_disp with lvint_err still 0, so the method
            ' returns False after showing only the database error.
            lvcls_disp.dispError(rpcls_db.getLastError, "", 0)
        Else
            '種目名(1)
            lvstr_value(0) = rpcls_db.getStringValue(lvcls_rst, "ITEM_NAME")
            '全体のパラメーター設定
            lvstr_param = ""
            'パラメーター設定
            lvstr_param = lvcls_str.addParam(lvstr_param, str_Slip)
            ' As with the item lookup, the code is appended twice; the parameter string is reset
            ' first so the item code is not carried over.
            lvstr_param = lvcls_str.addParam(lvstr_param, str_Slip)
            'SQL文作成
            If Not rpcls_db.openResultsetFile(lvcls_rst, "z0helperCodelist", "ldbGetObject_denkbn", lvstr_param) Then
                lvcls_disp.dispError(rpcls_db.getLastError, "", 0)
            Else
                '伝票区分名(2)
                lvstr_value(2) = rpcls_db.getStringValue(lvcls_rst, "SLIP_NAME")
                ' Each branch that breaks a rule jumps past the replenishment check, and a branch
                ' that passes falls out of the Select and continues to it.
                Select Case str_item
                    ' For items 01 to 06 only the unpaid slip 5 is restricted, and it requires
                    ' payment 1: item 03 with slip 5 and payment 2 gives error 1.
                    Case Item_Kasai, Item_Tyousou, Item_Car, Item_New, Item_Unsou, Item_Dantai
                        '未払い計上
                        If str_Slip = Slip_Mibarai Then '5（未払い計上）
                            '支払区分が通常でない時
                            If str_Payment <> Payment_Tsujo Then '1（通常）
                                lvstr_param = ""
                                lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Syukin)
                                lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Syukin)
                                If Not rpcls_db.openResultsetFile(lvcls_rst, "z0helperCodelist", "ldbGetObject_haraikbn", lvstr_param) Then
                                    lvcls_disp.dispError(rpcls_db.getLastError, "", 0)
                                    GoTo lbl_disp
                                Else
                                    lvstr_value(1) = rpcls_db.getStringValue(lvcls_rst, "PAYMENT_NAME")
                                    ' error.mibarai takes no arguments, so the looked-up payment
                                    ' name is not shown in this message.
                                    lvint_err = 1
                                    GoTo lbl_disp
                                End If
                            End If
                        End If
                    ' Item 07 needs payment 1, and with payment 1 slip 5 is refused: payment 2
                    ' gives error 2 naming payment 1, while payment 1 with slip 5 gives error 3.
                    Case Item_Jibai
                        '支払区分が通常でない時
                        If str_Payment <> Payment_Tsujo Then '1（通常）
                            lvstr_param = ""
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Syukin)
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Syukin)
                            If Not rpcls_db.openResultsetFile(lvcls_rst, "z0helperCodelist", "ldbGetObject_haraikbn", lvstr_param) Then
                                lvcls_disp.dispError(rpcls_db.getLastError, "", 0)
                                GoTo lbl_disp
                            Else
                                lvstr_value(1) = rpcls_db.getStringValue(lvcls_rst, "PAYMENT_NAME")
                                lvint_err = 2
                                GoTo lbl_disp
                            End If
                        Else
                            If str_Slip = Slip_Mibarai Then '5（未払い計上）
                                lvint_err = 3
                                GoTo lbl_disp
                            End If
                        End If
                    ' Item 10 refuses payment 2 with error 5 naming payment 2; with any other
                    ' payment, slip 5 is still refused with error 3.
                    Case Item_Syuukin
                        '支払区分が一時払い
                        If str_Payment = Payment_Itiji Then '2（一時払い）
                            lvstr_param = ""
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Tyoku)
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Tyoku)
                            If Not rpcls_db.openResultsetFile(lvcls_rst, "z0helperCodelist", "ldbGetObject_haraikbn", lvstr_param) Then
                                lvcls_disp.dispError(rpcls_db.getLastError, "", 0)
                                GoTo lbl_disp
                            Else
                                lvstr_value(1) = rpcls_db.getStringValue(lvcls_rst, "PAYMENT_NAME")
                                lvint_err = 5
                                GoTo lbl_disp
                            End If
                        Else
                            If str_Slip = Slip_Mibarai Then '5（未払い計上）
                                lvint_err = 3
                                GoTo lbl_disp
                            End If
                        End If
                    ' Items 11 and 20 run the same rule: payment must be 3, otherwise error 2
                    ' naming payment 3; with payment 3, slip 5 gives error 3.
                    Case Item_Shinki
                        '支払区分が即払いでない時
                        If str_Payment <> Payment_Sokuhuri Then '3（即払い）
                            lvstr_param = ""
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Hurikomi)
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Hurikomi)
                            If Not rpcls_db.openResultsetFile(lvcls_rst, "z0helperCodelist", "ldbGetObject_haraikbn", lvstr_param) Then
                                lvcls_disp.dispError(rpcls_db.getLastError, "", 0)
                                GoTo lbl_disp
                            Else
                                lvstr_value(1) = rpcls_db.getStringValue(lvcls_rst, "PAYMENT_NAME")
                                lvint_err = 2
                                GoTo lbl_disp
                            End If
                        Else
                            If str_Slip = Slip_Mibarai Then '5（未払い計上）
                                lvint_err = 3
                                GoTo lbl_disp
                            End If
                        End If
                    Case Item_Gan
                        '支払区分が即払いでない時
                        If str_Payment <> Payment_Sokuhuri Then '3（即払い）
                            lvstr_param = ""
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Hurikomi)
                            lvstr_param = lvcls_str.addParam(lvstr_param, Slip_Hurikomi)
                            If Not rpcls_db.openResultsetFile(lvcls_rst, "z0helperCodelist", "ldbGetObject_haraikbn", lvstr_param) Then
                                lvcls_disp.dispError(rpcls_db.getLastError, "", 0)
                                GoTo lbl_disp
                            Else
                                lvstr_value(1) = rpcls_db.getStringValue(lvcls_rst, "PAYMENT_NAME")
                                lvint_err = 2
                                GoTo lbl_disp
                            End If
                        Else
                            If str_Slip = Slip_Mibarai Then '5（未払い計上）
                                lvint_err = 3
                                GoTo lbl_disp
                            End If
                        End If
                    Case Else
                End Select
                '補充がある場合
                If lng_Hoju <> 0 Then
                    ' A nonzero replenishment is allowed only on slip 2 or 3: slip 1 with lng_Hoju
                    ' 500 gives error 4.
                    If Not (str_Slip = Slip_Tyoku Or str_Slip = Slip_Hurikomi) Then
                        lvint_err = 4
                        GoTo lbl_disp
                    Else
                        ' The receipt must cover the replenishment, and equality passes:
                        ' lng_Ryoshu 300 with lng_Hoju 500 gives error 6, while 500 with 500
                        ' passes.
                        If lng_Ryoshu < lng_Hoju Then
                            lvint_err = 6
                            GoTo lbl_disp
                        End If
                    End If
                End If
                ' Reached only when both name lookups succeeded and no rule fired.
                Return True
            End If
        End If
' Reached by a GoTo from a broken rule or a failed payment lookup, or by falling through after a
' failed item or slip lookup.
lbl_disp:
    Select Case lvint_err
        Case 1
            lvcls_disp.dispInfo(lvcls_msg.getMessage("errorcheck", "error.mibarai", True), "", 0)
        Case 2
            lvcls_disp.dispInfo(lvcls_msg.getMessage("errorcheck", "error.payment", True, lvstr_value(0), lvstr_value(1)), "", 0)
        Case 3
            lvcls_disp.dispInfo(lvcls_msg.getMessage("errorcheck", "error.slip", True, lvstr_value(0), lvstr_value(2)), "", 0)
        Case 4
            lvcls_disp.dispInfo(lvcls_msg.getMessage("errorcheck", "error.hoju", True), "", 0)
        Case 5
            lvcls_disp.dispInfo(lvcls_msg.getMessage("errorcheck", "error.payment2", True, lvstr_value(0), lvstr_value(1)), "", 0)
        Case 6
            lvcls_disp.dispInfo(lvcls_msg.getMessage("errorcheck", "error.hoju2", True), "", 0)
    End Select
    ' Every path that reaches the label returns False, whether or not a message was shown here.
    Return False
End Function
End Class
