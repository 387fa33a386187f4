'------------------------------------------------------------------------------------------------
'   Shift+F5 設定：プリンターの選択
'------------------------------------------------------------------------------------------------
Public Class SettingsTests

    ' 設定画面でプリンターを選び、OK かキャンセルを押す
    Private Shared Function Choose(ByVal f As Form, ByVal strPrinter As String, ByVal strButton As String) As Boolean
        If Not TypeOf f Is FrmHS0502_設定 Then Return False
        f.Controls.OfType(Of ListBox).First().SelectedItem = strPrinter
        f.Controls.OfType(Of Button).First(Function(b) b.Text = strButton).PerformClick()
        Return True
    End Function

    <Fact>
    Public Sub ShiftF5_ChosenPrinterIsSavedShownAndMadeDefault()
        Using New IniGuard()
            ResetDefaultPrinter()
            Dim strSeen As String = ""
            RunProgram(Sub(wf)
                           PressKey(wf, Keys.F5 Or Keys.Shift)
                           strSeen = wf.CntHP.mcntHP_NAME(11) & "|" & DefaultPrinter()
                       End Sub, Function(f) Choose(f, "PDF2", "OK"))
            Assert.Equal("PDF2|PDF2", strSeen)
            Assert.Equal("PDF2", GetXml(DefFile, "Xmlプリンター"))
        End Using
    End Sub

    <Fact>
    Public Sub ShiftF5_CancelChangesNothing()
        Using New IniGuard()
            ResetDefaultPrinter()
            RunProgram(Nothing)
            Dim strBefore As String = GetXml(DefFile, "Xmlプリンター")
            Dim strSeen As String = ""
            RunProgram(Sub(wf)
                           PressKey(wf, Keys.F5 Or Keys.Shift)
                           strSeen = wf.CntHP.mcntHP_NAME(11) & "|" & DefaultPrinter()
                       End Sub, Function(f) Choose(f, "PDF2", "キャンセル"))
            Assert.Equal(strBefore & "|PDF", strSeen)
            Assert.Equal(strBefore, GetXml(DefFile, "Xmlプリンター"))
        End Using
    End Sub

End Class
