'------------------------------------------------------------------------------------------------
'   Shift+F5 設定：プリンターの選択
'------------------------------------------------------------------------------------------------
Public Class SettingsTests

    ' 設定画面でプリンターを選び、OK かキャンセルを押す
    Private Shared Function Choose(ByVal f As Form, ByVal strPrinter As String, ByVal strButton As String) As Boolean
        ' Other forms give False and are closed by the timer; the printer is chosen by its name in
        ' the first ListBox.
        If Not TypeOf f Is FrmHS0502_設定 Then Return False
        f.Controls.OfType(Of ListBox).First().SelectedItem = strPrinter
        f.Controls.OfType(Of Button).First(Function(b) b.Text = strButton).PerformClick()
        Return True
    End Function

    ' 印刷の終わったジョブ（lpstat -W completed -o）のうち、その待ち行列のもの
    Private Shared Function CompletedJobs(ByVal strQueue As String) As Integer
        Dim psi As New ProcessStartInfo("lpstat", "-W completed -o") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' Job lines start with the queue name and a hyphen, so "PDF2-" counts only that queue
            ' and not PDF; completed jobs stay listed, hence the count taken before the run.
            Return p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Count(Function(l) l.StartsWith(strQueue & "-"))
        End Using
    End Function

    ''' <summary>
    ''' Choosing PDF2 with OK must show it in header slot 11, make it the CUPS default and store it
    ''' in the definition file. The F6 job must then go to PDF2, which is polled for up to about 30
    ''' seconds.
    ''' </summary>
    <Fact>
    Public Sub ShiftF5_ChosenPrinterIsSavedShownMadeDefaultAndPrintedOn()
        LoadSlipData()
        Using New IniGuard()
            ResetDefaultPrinter()
            Dim intBefore As Integer = CompletedJobs("PDF2")
            Dim strSeen As String = ""
            RunProgram(Sub(wf)
                           PressKey(wf, Keys.F5 Or Keys.Shift)
                           strSeen = wf.CntHP.mcntHP_NAME(11) & "|" & DefaultPrinter()
                           SetRange(wf, 1, 99999)
                           PressKey(wf, Keys.F6)
                       End Sub, Function(f) Choose(f, "PDF2", "OK"))
            Assert.Equal("PDF2|PDF2", strSeen)
            Assert.Equal("PDF2", GetXml(DefFile, "Xmlプリンター"))
            For i As Integer = 1 To 60
                If CompletedJobs("PDF2") > intBefore Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Assert.True(CompletedJobs("PDF2") > intBefore, "F6 did not print on PDF2")
        End Using
    End Sub

    <Fact>
    Public Sub ShiftF5_CancelChangesNothing()
        Using New IniGuard()
            ResetDefaultPrinter()
            ' A first run creates the definition file, so its printer value can be read before the
            ' cancelled change.
            RunProgram(Nothing)
            Dim strBefore As String = GetXml(DefFile, "Xmlプリンター")
            Dim strSeen As String = ""
            RunProgram(Sub(wf)
                           PressKey(wf, Keys.F5 Or Keys.Shift)
                           strSeen = wf.CntHP.mcntHP_NAME(11) & "|" & DefaultPrinter()
                       End Sub, Function(f) Choose(f, "PDF2", "キャンセル"))
            ' After キャンセル the header keeps the stored printer and the CUPS default stays PDF, as
            ' ResetDefaultPrinter left it.
            Assert.Equal(strBefore & "|PDF", strSeen)
            Assert.Equal(strBefore, GetXml(DefFile, "Xmlプリンター"))
        End Using
    End Sub

End Class
