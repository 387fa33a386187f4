'------------------------------------------------------------------------------------------------
'   起動・終了（設定の書き戻し、プリンターの切替と復元）と起動のエラー
'------------------------------------------------------------------------------------------------
Public Class StartTests

    ''' <summary>
    ''' With the definition file deleted and operator 7 in the INI, the screen must open with today
    ''' in both date boxes and 1 to 99999, and show 00007 in header slot 8. It must also recreate
    ''' the definition file and write 00007 back on F1.
    ''' </summary>
    <Fact>
    Public Sub Start_ShowsWorkingScreen_AndF1WritesOperatorBack()
        Using New IniGuard()
            If IO.File.Exists(DefFile) Then IO.File.Delete(DefFile)
            SetXml(IniFile, "Xml担当者", "7")
            Dim strHead(11) As String, strBox As String = ""
            Dim frmRange As Form = Nothing
            RunProgram(Sub(wf)
                           frmRange = wf
                           ' The header is copied inside act, while the working screen is open.
                           Array.Copy(wf.CntHP.mcntHP_NAME, strHead, 12)
                           strBox = String.Join("|", wf.Text, wf.txt日付From.Text, wf.txt日付To.Text, wf.txt得意先From.Text, wf.txt得意先To.Text)
                       End Sub)
            Dim strToday As String = Format(Now, "yyyy/MM/dd")
            Assert.Equal("HS0502売上伝票印字|" & strToday & "|" & strToday & "|1|99999", strBox)
            Assert.Equal("売上伝票印字", strHead(0).Trim)
            Assert.StartsWith("Ver ", strHead(2))
            Assert.Equal({"1", "1", "00007"}, {strHead(4), strHead(6), strHead(8)})
            Assert.True(IO.File.Exists(DefFile))
            Assert.Equal("00007", GetXml(IniFile, "Xml担当者"))
            ' 範囲の画面は終了時に破棄される（残るとメッセージの後始末で Mono が落ちる）
            Assert.True(frmRange.IsDisposed)
        End Using
    End Sub

    ''' <summary>
    ''' The definition's printer PDF2 must be the CUPS default during the run, and PDF, set just
    ''' before the run, must be the default again after exit.
    ''' </summary>
    <Fact>
    Public Sub Start_SwitchesToDefinitionPrinter_AndExitRestoresIt()
        Using New IniGuard()
            RunProgram(Nothing)
            SetXml(DefFile, "Xmlプリンター", "PDF2")
            ResetDefaultPrinter()
            Dim strDuring As String = ""
            RunProgram(Sub(wf) strDuring = DefaultPrinter() & "|" & wf.CntHP.mcntHP_NAME(11))
            Assert.Equal("PDF2|PDF2", strDuring)
            Assert.Equal("PDF", DefaultPrinter())
        End Using
    End Sub

    ''' <summary>
    ''' Unterminated XML in a temporary INI folder must make pfc共通開始 fail, while the real folder
    ''' succeeds. Then a connection string to port 1 on the local host, with a 3-second timeout,
    ''' must make pfcDBOpen return False quickly.
    ''' </summary>
    <Fact>
    Public Sub StartErrors_SettingsUnreadable_DatabaseUnreachable()
        Dim strDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "hs0502_ini")
        IO.Directory.CreateDirectory(IO.Path.Combine(strDir, "INI"))
        IO.File.WriteAllText(IO.Path.Combine(strDir, "INI", "共通初期設定.xml"), "<broken")
        Dim objDB As New ClsCommDB With {.mstrPATH = strDir}
        Assert.False(objDB.pfc共通開始(Nothing))

        objDB.mstrPATH = BinPath
        Assert.True(objDB.pfc共通開始(Nothing))
        objDB.Xml初期設定.Xmlオラクル = "Host=127.0.0.1;Port=1;Database=hs0502;Username=hs0502;Password=hs0502;Timeout=3"
        Assert.False(objDB.pfcDBOpen())
    End Sub

    <Fact>
    Public Sub Start_DefinitionUnreadable_ShowsMessage90()
        Using New IniGuard()
            ' Writes unterminated XML as the definition file; message 90 is the only message box
            ' expected.
            IO.File.WriteAllText(DefFile, "<XmlData><broken", SJIS)
            Dim strSeen As String = ""
            RunProgram(Nothing, Function(f)
                                    strSeen &= MessageText(f)
                                    Return False
                                End Function)
            Assert.Equal(Msg(90), strSeen)
        End Using
    End Sub

End Class
