'------------------------------------------------------------------------------------------------
'   プリント範囲画面　（範囲入力・ヘッダー・ファンクションキー）
'   処理はイベントで起動元（mFrmHS0502）へ渡す。F3 中止・Shift+F1 担当者はこの画面で処理する
'------------------------------------------------------------------------------------------------
Namespace Frmプリント範囲

    ''' <summary>
    ''' Print-range entry form with six text fields laid out from gudt項目Data items 1, 3, 10 and 20,
    ''' where items 3 and 10 each have a From and a To field. It also shows a header and a
    ''' function-key panel. Load builds the fields, and Shown raises ShownGo then Disp_New_Go.
    ''' F-keys and panel clicks go through subKey_Go, which ignores disabled keys, handles F1, F3,
    ''' F5–F8 and Shift+F1 locally and then raises Out for the launcher. Leaving a field runs
    ''' validation. mblnChk_Cancel skips one check, and mblnERR_On tracks whether an error message
    ''' is showing.
    ''' </summary>
    Public Class mFrmプリント範囲
        Inherits Form

        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Disp_New_Go()
        ''' <summary>
        ''' Carries the key number from 1 to 24.
        ''' </summary>
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        ''' <summary>
        ''' This and the field events below carry the item number from mintItem, not the field
        ''' index, so both fields of a range report the same number.
        ''' </summary>
        Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
        Public Event Frmプリント範囲_Lost(ByVal e As Integer)
        Public Event Frmプリント範囲_Got(ByVal e As Integer)
        Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

        Public mcnnMate As NpgsqlConnection
        Public gobjCommDB As ClsCommDB
        Public mstr画面定義_File As String
        Public gudt項目Data() As udt項目Data
        Public gudtCommandData() As udtCommandData
        Public gudtチェックボックス項目Data() As udtボックス項目Data
        Public gudtラジオボックス項目Data() As udtボックス項目Data
        ''' <summary>
        ''' Indexes 1–24 match the keys. subKey_Go ignores keys set to False, and subFkey_Function
        ''' copies the values onto the panel labels.
        ''' </summary>
        Public Fkey(24) As Boolean
        ''' <summary>
        ''' When True, the next txt_Leave skips validation.
        ''' </summary>
        Public mblnChk_Cancel As Boolean
        ''' <summary>
        ''' True while a field error message is shown; cleared once every visible field passes.
        ''' </summary>
        Public mblnERR_On As Boolean
        Public glngIni担当者 As Long
        Public gblnSNAME_Home_get As Boolean

        Public CntHP As New HS0502.CntHP
        Public WithEvents CntFP As New HS0502.CntFP
        Public txt店舗From As New NnsTextBox.NnsTextBox
        Public txt日付From As New NnsTextBox.NnsTextBox
        Public txt日付To As New NnsTextBox.NnsTextBox
        Public txt得意先From As New NnsTextBox.NnsTextBox
        Public txt得意先To As New NnsTextBox.NnsTextBox
        Public txt年月日From As New NnsTextBox.NnsTextBox

        Public gFrm店舗選択 As New Frm店舗選択
        Public gFrm部門選択 As New Frm部門選択
        Public gFrm仕入選択 As New Frm仕入選択
        Public gFrmメーカー選択 As New Frmメーカー選択
        Public gFrm季節選択 As New Frm季節選択

        ' 入力欄の一覧：項目番号、To 欄か、範囲の相手（-1 なし）
        Private mtxt() As NnsTextBox.NnsTextBox
        ''' <summary>
        ''' Parallel to mtxt. Fields 1/2 are item 3 From/To, fields 3/4 are item 10 From/To, and
        ''' mintPair links each pair both ways.
        ''' </summary>
        Private ReadOnly mintItem() As Integer = {1, 3, 3, 10, 10, 20}
        Private ReadOnly mblnTo() As Boolean = {False, False, True, False, True, False}
        Private ReadOnly mintPair() As Integer = {-1, 2, 1, 4, 3, -1}

        Public Sub New()
            ' This order fixes each field's Tag, its TabIndex and its position in the three
            ' tables.
            mtxt = {txt店舗From, txt日付From, txt日付To, txt得意先From, txt得意先To, txt年月日From}
            Me.ClientSize = New Size(1000, 720)
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.ControlBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            ' KeyPreview lets function keys reach the form's KeyDown even while a text box has
            ' focus.
            Me.KeyPreview = True
            Me.Controls.Add(CntHP)
            Me.Controls.Add(CntFP)
            For i As Integer = 0 To mtxt.Length - 1
                ' The handlers read Tag as the index into mtxt and the item tables.
                mtxt(i).Tag = i
                mtxt(i).TabIndex = i
                AddHandler mtxt(i).Enter, AddressOf txt_Enter
                AddHandler mtxt(i).TextChanged, AddressOf txt_TextChanged
                AddHandler mtxt(i).Leave, AddressOf txt_Leave
                AddHandler mtxt(i).KeyDown, AddressOf txt_KeyDown
            Next
        End Sub

        '------------------------------------------------------------------------------------------------
        '   ロード　画面定義から入力欄を作る（Flag 1 の項目のみ表示）
        '------------------------------------------------------------------------------------------------
        Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            gcntFP = CntFP
            ' Copies the module's operator code so sub担当者 offers it as the default.
            glngIni担当者 = modHS0502.glngIni担当者
            For i As Integer = 0 To mtxt.Length - 1
                ' gudt項目Data must have an entry at index 20, since mintItem refers to it.
                Dim udt As udt項目Data = gudt項目Data(mintItem(i))
                Dim blnShow As Boolean = (udt.mintFlag = 1)
                ' Width grows with the maximum byte count: 8 bytes gives 8 * 9 + 12 = 84 px.
                Dim intW As Integer = udt.mintNnsMaxByte * 9 + 12
                Dim intX As Integer = udt.mintPosX
                If mblnTo(i) Then
                    ' The To field sits right of its From field, with the "～" label 24 px before
                    ' it. With PosX 200 and width 84, the To field is at X 314 and the tilde at X
                    ' 290.
                    intX = intX + intW + 30
                    Me.Controls.Add(New Label With {.Text = "～", .AutoSize = True, .Location = New Point(intX - 24, udt.mintPosY + 4), .Visible = blnShow})
                Else
                    ' The caption is right-aligned in 160 px, ending 6 px left of the field.
                    Me.Controls.Add(New Label With {.Text = udt.mstrName.Trim, .AutoSize = False, .Size = New Size(160, 22), .Visible = blnShow,
                                                    .TextAlign = ContentAlignment.MiddleRight, .Location = New Point(intX - 166, udt.mintPosY)})
                End If
                mtxt(i).MaxLength = udt.mintNnsMaxByte
                mtxt(i).Bounds = New Rectangle(intX, udt.mintPosY, intW, 22)
                mtxt(i).Visible = blnShow
                ' Hidden fields are also disabled so they take no focus; fncChk_All skips them
                ' through Visible.
                mtxt(i).Enabled = blnShow
                Me.Controls.Add(mtxt(i))
            Next
            ' Runs after the fields are sized, so MaxLength is already set when the initial text
            ' is loaded.
            sub初期値_Set()
        End Sub

        ' 表示時：ShownGo、続けて Disp_New_Go
        Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            ' The launcher's ShownGo handlers always run before its Disp_New_Go handlers.
            RaiseEvent Frmプリント範囲_ShownGo()
            RaiseEvent Frmプリント範囲_Disp_New_Go()
        End Sub

        ' 各欄を項目の初期値に
        Private Sub sub初期値_Set()
            For i As Integer = 0 To mtxt.Length - 1
                ' To fields get mlngInitTo and other fields mlngInitFrom, shown as plain digits
                ' through CStr.
                mtxt(i).Text = CStr(If(mblnTo(i), gudt項目Data(mintItem(i)).mlngInitTo, gudt項目Data(mintItem(i)).mlngInitFrom))
            Next
        End Sub

        '------------------------------------------------------------------------------------------------
        '   ファンクションキーの有効・無効を Fkey() から
        '------------------------------------------------------------------------------------------------
        Public Sub subFkey_Function()
            For i As Integer = 1 To 24
                ' Fkey(0) is never copied, because the panel has no key 0.
                CntFP.mlblF(i).Enabled = Fkey(i)
            Next
        End Sub

        '------------------------------------------------------------------------------------------------
        '   店舗自由選択
        '------------------------------------------------------------------------------------------------
        Public Sub Sub店舗自由選択()
            gFrm店舗選択.ShowDialog(Me)
        End Sub

        '------------------------------------------------------------------------------------------------
        '   キー入力　F1～F12 はキー 1～12、Shift+F1～F12 は 13～24
        '------------------------------------------------------------------------------------------------
        Private Sub mFrmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            ' Alt or Ctrl with an F-key is left alone. Shift adds 12, so Shift+F1 gives 0 + 1 + 12
            ' = 13.
            If e.KeyCode < Keys.F1 OrElse e.KeyCode > Keys.F12 OrElse e.Alt OrElse e.Control Then Exit Sub
            ' Stops the focused text box from also handling the function key.
            e.Handled = True
            e.SuppressKeyPress = True
            subKey_Go(CInt(e.KeyCode - Keys.F1) + 1 + If(e.Shift, 12, 0))
        End Sub

        Private Sub CntFP_mcntFP_Click(ByVal intKey As Integer) Handles CntFP.mcntFP_Click
            subKey_Go(intKey)
        End Sub

        ' 有効なキーのみ処理して Out を起こす
        Private Sub subKey_Go(ByVal intKey As Integer)
            ' A disabled key is dropped entirely, and no Out event is raised.
            If Not Fkey(intKey) Then Exit Sub
            Select Case intKey
                Case 1
                    ' The flag is not reset here, so the Leave caused by closing skips its check.
                    mblnChk_Cancel = True               '終了時はチェックしない
                Case 3
                    sub中止()
                Case 5 To 8
                    ' The launcher gets Out whether or not the check passes; mblnERR_On shows
                    ' which it was.
                    fncChk_All()
                Case 13
                    sub担当者()
            End Select
            ' Every enabled key reaches the launcher, including the ones handled above.
            RaiseEvent Frmプリント範囲_Out(intKey)
        End Sub

        '------------------------------------------------------------------------------------------------
        '   F3 中止　初期値に戻し、エラーを解除して Disp_New_Go
        '------------------------------------------------------------------------------------------------
        Private Sub sub中止()
            ' Guards any Leave that fires while the fields are reset and the launcher redraws,
            ' then turns the guard off again.
            mblnChk_Cancel = True
            sub初期値_Set()
            mblnERR_On = False
            RaiseEvent Frmプリント範囲_Disp_New_Go()
            mblnChk_Cancel = False
        End Sub

        '------------------------------------------------------------------------------------------------
        '   Shift+F1 担当者変更　担当者マスターにあればヘッダーへ、なければメッセージ 40
        '------------------------------------------------------------------------------------------------
        Private Sub sub担当者()
            ' The current operator code is shown zero-padded to five digits (42 becomes "00042").
            ' Cancel returns "", which exits.
            Dim strCd As String = InputBox("担当者コードを入力してください。", "担当者", Format(glngIni担当者, "00000")).Trim
            Dim lngCd As Long
            If strCd = "" Then Exit Sub
            ' AndAlso skips the master lookup when the text is not a number. In both failing
            ' cases, message 40 is shown if it exists.
            If Long.TryParse(strCd, lngCd) AndAlso gobjTanto.fnc担当者_Check(gintIni会社, lngCd) Then
                glngIni担当者 = lngCd
                CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                CntHP.mcntHP_Disp()
            ElseIf gobjCommDB.FncGET_MSG(40, 40) Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If
        End Sub

        ' 入力欄のフォーカス取得・変更
        Private Sub txt_Enter(ByVal sender As Object, ByVal e As EventArgs)
            ' Both fields of a range report the same item; both 日付 fields, for example, report 3.
            RaiseEvent Frmプリント範囲_Got(mintItem(CInt(CType(sender, Control).Tag)))
        End Sub

        Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Frmプリント範囲_Txtchg(mintItem(CInt(CType(sender, Control).Tag)))
        End Sub

        '------------------------------------------------------------------------------------------------
        '   入力欄の Enter キー：TxtIn を起こして次の欄へ
        '------------------------------------------------------------------------------------------------
        Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode <> Keys.Enter Then Exit Sub
            ' Stops Enter from also reaching the text box.
            e.SuppressKeyPress = True
            RaiseEvent Frmプリント範囲_TxtIn(mintItem(CInt(CType(sender, Control).Tag)))
            ' Moves forward through tab stops, into nested controls, wrapping from the last field
            ' to the first.
            Me.SelectNextControl(CType(sender, Control), True, True, False, True)
        End Sub

        '------------------------------------------------------------------------------------------------
        '   フォーカス離脱：入力チェック（mblnChk_Cancel なら一回だけ省く）
        '------------------------------------------------------------------------------------------------
        Private Sub txt_Leave(ByVal sender As Object, ByVal e As EventArgs)
            Dim i As Integer = CInt(CType(sender, Control).Tag)
            ' Read before raising Lost, because a Lost handler may reset the flag.
            Dim blnSkip As Boolean = mblnChk_Cancel
            RaiseEvent Frmプリント範囲_Lost(mintItem(i))         '起動元が mblnChk_Cancel を戻す
            ' A Lost handler may close the form, so nothing is checked on a disposed form.
            If blnSkip OrElse IsDisposed Then Exit Sub
            ' A failing field shows its error. A passing field while an error is up rechecks every
            ' field, so the message clears or moves to the next bad field.
            If Not fncChk(i) Then
                subErr(i)
            ElseIf mblnERR_On Then
                fncChk_All()
            End If
        End Sub

        '------------------------------------------------------------------------------------------------
        '   表示中の全欄をチェック　エラーは最初の欄へ。全て正しければエラー解除
        '   戻り値：True=正常
        '------------------------------------------------------------------------------------------------
        Private Function fncChk_All() As Boolean
            For i As Integer = 0 To mtxt.Length - 1
                ' Only visible fields are checked, and the first failure in mtxt order gets the
                ' message and the focus.
                If mtxt(i).Visible AndAlso Not fncChk(i) Then
                    subErr(i)
                    Return False
                End If
            Next
            If mblnERR_On Then
                mblnERR_On = False
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
            End If
            Return True
        End Function

        ' エラー：項目の Memo1 を表示し、フォーカスをその欄へ戻す
        Private Sub subErr(ByVal i As Integer)
            mblnERR_On = True
            CntFP.mcntFPstrMsg = gudt項目Data(mintItem(i)).mstrMemo1.Trim
            CntFP.cntsubFP_Disp(5)
            ' BeginInvoke runs after the current focus change finishes. The flag keeps the Leave
            ' of the field being left from checking again and looping errors.
            BeginInvoke(New MethodInvoker(Sub()
                                              mblnChk_Cancel = True     '戻る時に離れる欄はチェックしない
                                              mtxt(i).Focus()
                                              mblnChk_Cancel = False
                                          End Sub))
        End Sub

        '------------------------------------------------------------------------------------------------
        '   一欄のチェック　空・数字以外・日付でない（yyyy/MM/dd）・From が To より大きい
        '   戻り値：True=正常
        '------------------------------------------------------------------------------------------------
        Private Function fncChk(ByVal i As Integer) As Boolean
            If Not fnc形式Chk(i) Then Return False
            ' A field without a partner, or whose partner is hidden or malformed, needs only its
            ' own format check.
            Dim j As Integer = mintPair(i)
            If j < 0 OrElse Not mtxt(j).Visible OrElse Not fnc形式Chk(j) Then Return True
            Dim intF As Integer = If(mblnTo(i), j, i)
            Dim intT As Integer = If(mblnTo(i), i, j)
            ' Slashes are removed so dates compare as yyyyMMdd numbers. Equal values pass; From
            ' 120 with To 35 fails.
            Return CLng(Replace(mtxt(intF).Text, "/", "")) <= CLng(Replace(mtxt(intT).Text, "/", ""))
        End Function

        ' 日付項目（NoteFlag 2）は実在の yyyy/MM/dd、他は数字のみ
        Private Function fnc形式Chk(ByVal i As Integer) As Boolean
            Dim strText As String = mtxt(i).Text
            If gudt項目Data(mintItem(i)).mintNoteFlag = 2 Then
                ' Needs two-digit month and day and a day that exists in that month; anything else
                ' fails.
                Return Date.TryParseExact(strText, "yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Nothing)
            End If
            ' Non-empty and digits only: "0012" passes, while "12a", "-5" and " 7" fail.
            Return strText <> "" AndAlso Not strText Like "*[!0-9]*"
        End Function

    End Class

End Namespace
