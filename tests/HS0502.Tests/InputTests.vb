Imports System.Reflection

'------------------------------------------------------------------------------------------------
'   作業画面の入力：入力チェック、F3 中止、Shift+F1 担当者、店舗自由選択
'------------------------------------------------------------------------------------------------
Public Class InputTests

    ''' <summary>
    ''' Each of the four entries must set mblnERR_On, put message 17 on the message line and leave
    ''' gdtbMain with 0 rows. The four entries are an empty From code, a non-numeric From code, the
    ''' impossible date 2026/02/30, and From 500 above To 100. Then leaving the emptied From box
    ''' must show item 10's Memo1. Finally the valid range 1 to 99999 must clear the flag and load
    ''' 14 rows.
    ''' </summary>
    <Fact>
    Public Sub InputChecks_EachFailureStopsOutputWithMessage17_AndACorrectEntryClears()
        LoadSlipData()
        Dim strSeen As New List(Of String)
        Using New IniGuard()
            RunProgram(Sub(wf)
                           For Each c As String() In {({"", "99999", "2026/12/01"}), ({"12a", "99999", "2026/12/01"}),
                                                      ({"1", "99999", "2026/02/30"}), ({"500", "100", "2026/12/01"})}
                               wf.txt得意先From.Text = c(0) : wf.txt得意先To.Text = c(1)
                               wf.txt日付From.Text = c(2) : wf.txt日付To.Text = "2026/12/01"
                               PressKey(wf, Keys.F5)
                               ' One "flag:message:rows" string per case lets the single array
                               ' comparison at the end show which case differs.
                               strSeen.Add(wf.mblnERR_On & ":" & MsgLine() & ":" & gdtbMain.Rows.Count)
                           Next
                           ' 欄を離れた時のチェックは項目の Memo1
                           wf.txt得意先From.Text = ""
                           ' OnLeave is protected, so it is called through reflection on the text
                           ' box itself, which runs its Leave handling without moving the focus.
                           GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wf.txt得意先From, {EventArgs.Empty})
                           strSeen.Add(wf.mblnERR_On & ":" & MsgLine())
                           wf.txt得意先From.Text = "1" : wf.txt得意先To.Text = "99999"
                           PressKey(wf, Keys.F5)
                           ' 14 is every line of LoadSlipData: 12 of slip 5001 for customer 100
                           ' plus 2 of slip 5002 for customer 200, all dated 2026/12/01, the date
                           ' the last case left in the From box.
                           strSeen.Add(wf.mblnERR_On & ":" & gdtbMain.Rows.Count)
                       End Sub)
        End Using
        Dim str17 As String = "True:" & Msg(17) & ":0"
        Assert.Equal({str17, str17, str17, str17, "True:" & gudt項目Data(10).mstrMemo1.Trim, "False:14"}, strSeen.ToArray())
    End Sub

    <Fact>
    Public Sub F3_ResetsTheBoxes_AndClearsTheError()
        Dim strSeen As String = ""
        Using New IniGuard()
            RunProgram(Sub(wf)
                           wf.txt得意先From.Text = "500" : wf.txt得意先To.Text = "100" : wf.txt日付From.Text = "2026/02/30"
                           PressKey(wf, Keys.F5)
                           PressKey(wf, Keys.F3)
                           strSeen = String.Join("|", wf.mblnERR_On, wf.txt日付From.Text, wf.txt得意先From.Text, wf.txt得意先To.Text)
                       End Sub)
        End Using
        Assert.Equal("False|" & Format(Now, "yyyy/MM/dd") & "|1|99999", strSeen)
    End Sub

    ' 担当者の入力画面にコードを入れて OK
    Private Shared Function EnterCode(ByVal f As Form, ByVal strCd As String, ByVal strBoxes As List(Of String)) As Boolean
        ' A message box is recorded and handed back with False so RunProgram's timer closes it,
        ' and a form without a TextBox is closed the same way; True, after OK is clicked, keeps
        ' the timer from closing it.
        If MessageText(f) IsNot Nothing Then strBoxes.Add(MessageText(f)) : Return False
        Dim txt As TextBox = f.Controls.OfType(Of TextBox).FirstOrDefault()
        If txt Is Nothing Then Return False
        txt.Text = strCd
        f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
        Return True
    End Function

    ''' <summary>
    ''' M_TANTO holds only operator 42, so entering 777 must bring message 40 and leave 00001 both
    ''' in header slot 8 and in the INI; entering 42 must show and store it padded to five digits as
    ''' 00042.
    ''' </summary>
    <Fact>
    Public Sub ShiftF1_KnownOperatorIsShownAndWritten_UnknownIsRefused()
        LoadSlipData()
        Dim strBoxes As New List(Of String), strHead As String = ""
        Using New IniGuard()
            SetXml(IniFile, "Xml担当者", "00001")
            Dim strCd As String = "777"
            RunProgram(Sub(wf)
                           PressKey(wf, Keys.F1 Or Keys.Shift)
                           strHead = wf.CntHP.mcntHP_NAME(8)
                       End Sub, Function(f) EnterCode(f, strCd, strBoxes))
            Assert.Equal("00001", strHead)
            Assert.Equal({Msg(40)}, strBoxes.ToArray())
            Assert.Equal("00001", GetXml(IniFile, "Xml担当者"))
            ' The lambda captures the variable strCd, not its value, so this assignment changes
            ' what the second run types.
            strCd = "42"
            RunProgram(Sub(wf)
                           PressKey(wf, Keys.F1 Or Keys.Shift)
                           strHead = wf.CntHP.mcntHP_NAME(8)
                       End Sub, Function(f) EnterCode(f, strCd, strBoxes))
            Assert.Equal("00042", strHead)
            Assert.Equal("00042", GetXml(IniFile, "Xml担当者"))
        End Using
    End Sub

    <Fact>
    Public Sub StoreFreeSelection_ListsTheMastersStores_AndKeepsTheChoice()
        LoadSlipData()
        Dim strItems As String = "", strSet As String = ""
        Using New IniGuard()
            ' A bare run writes the definition file (StartTests checks this), so it exists for the
            ' Xml店舗 edit on the next line.
            RunProgram(Nothing)
            SetXml(DefFile, "Xml店舗", GetXml(DefFile, "Xml店舗").Replace(",0001,003,", ",0000,003,"))
            ' 99999 is not a store in M_TENPO, which holds only stores 1 and 2.
            SetXml(IniFile, "Xml処理店舗", "99999")
            RunProgram(Sub(wf)
                           With wf.gFrm店舗選択
                               strSet = .mintTenpo_Max & ":" & String.Join(",", .mudtTENPO_SET.Select(Function(t) t.intCd & "=" & t.blnTSEL))
                           End With
                       End Sub,
                       Function(f)
                           ' Any other form returns False and is closed by the timer.
                           If Not TypeOf f Is Frm店舗選択 Then Return False
                           Dim clb As CheckedListBox = f.Controls.OfType(Of CheckedListBox).First()
                           strItems = String.Join(",", clb.Items.Cast(Of String))
                           ' Index 1 is the second list item, 00002 支店, which gives 2=True and
                           ' 1=False in the expected selection, with 2 as mintTenpo_Max.
                           clb.SetItemChecked(1, True)
                           f.Controls.OfType(Of FlowLayoutPanel).First().Controls.OfType(Of Button).First(Function(b) b.Text = "決定").PerformClick()
                           Return True
                       End Function)
        End Using
        Assert.Equal("00001  本店,00002  支店", strItems)
        Assert.Equal("2:1=False,2=True", strSet)
    End Sub

End Class
