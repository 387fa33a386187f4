Public Class StartTests

    <Fact>
    Public Sub Start_ShowsWorkingScreen_AndF1WritesSettingsBack()
        Dim strDef As String = IO.Path.Combine(BinPath, "INI", "HS0502_売上伝票印刷.xml")
        If IO.File.Exists(strDef) Then IO.File.Delete(strDef)
        Dim strHead As String = ""
        RunProgram(Sub(wf) strHead = wf.Text)
        Assert.True(IO.File.Exists(strDef))
        Assert.Equal("HS0502売上伝票印字", strHead)
    End Sub

End Class
