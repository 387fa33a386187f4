'------------------------------------------------------------------------------------------------
'   F5 表示・F6 即印字・F7 ＰＤＦ・F8 ＣＳＶ と、その元になる規則（伝票分割・税区分・並び・名称）
'------------------------------------------------------------------------------------------------
Public Class OutputTests

    ''' <summary>
    ''' Builds a unique path under the temp folder's hs0502_out; only the folder is created, so the
    ''' file is absent until the program writes it, and tests that need an existing file write it
    ''' themselves.
    ''' </summary>
    Private Shared Function TempFile(ByVal strExt As String) As String
        Dim strDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "hs0502_out")
        IO.Directory.CreateDirectory(strDir)
        Dim strFile As String = IO.Path.Combine(strDir, "slip_" & Guid.NewGuid().ToString("N") & strExt)
        Return strFile
    End Function

    <Fact>
    Public Sub F5_PreviewsOnePagePerSlipPage_FromSortedSplitLines()
        LoadSlipData()
        Dim intPages As Integer = -1, strMarks As String = ""
        Using New IniGuard()
            RunProgram(Sub(wf)
                           SetRange(wf, 1, 99999)
                           PressKey(wf, Keys.F5)
                       End Sub,
                       Function(f)
                           ' The timer hands the preview report form here; returning True while
                           ' the viewer has no Document keeps it open so a later tick, 150 ms on,
                           ' looks again, and the final False lets the timer close it.
                           If TypeOf f Is mFrmRptPrint Then
                               Dim doc As DataDynamics.ActiveReports.Document = ReportDocument(f)
                               If doc Is Nothing Then Return True
                               intPages = doc.Pages.Count
                               strMarks = String.Join(";", doc.Bookmarks.Select(Function(b) b.Key))
                           End If
                           Return False
                       End Function)
        End Using
        ' Three pages: slip 5001's 12 lines are split into SUB 1 and SUB 2, and slip 5002 fills
        ' one more.
        Assert.Equal(3, intPages)
        ' Bookmark keys join the company, ship, section and customer levels with "\"; the codes
        ' match the M_KYAKU row of customer 100 (10, 20, 30).
        Assert.Contains("(会社:10)海運商事 御中\(船名:20)(船名)　  第一丸\(部署:30)(部署名) 機関部\(顧客:100)佐藤花子 様", strMarks)
        Assert.Contains("(会社:22)山田漁業 御中\(船名:21)", strMarks)
        ' 並び：会社・船名・部署・顧客の順、伝票 5001 の 10 行目から SUB 2
        Assert.Equal(14, gdtbMain.Rows.Count)
        Dim rows As DataRow() = gdtbMain.Rows.Cast(Of DataRow).ToArray()
        ' Rows 0 to 11 are slip 5001 of customer 100 and row 12 starts customer 200, although
        ' LoadSlipData inserts 200 first, so this order comes from the program's sort.
        Assert.Equal("100,100,200", String.Join(",", rows(0)("KYAKU"), rows(11)("KYAKU"), rows(12)("KYAKU")))
        Assert.Equal("1,1,2,2,1", String.Join(",", rows(0)("SUB"), rows(8)("SUB"), rows(9)("SUB"), rows(11)("SUB"), rows(12)("SUB")))
        ' 税区分 1 の行（GYO 2）は URKINS・URKEIS、JAN 0 の行（GYO 3）は部門名
        Assert.Equal("110,220,鮮魚,商品1", String.Join(",", rows(1)("URKIN"), rows(1)("URKEI"), rows(2)("JNAME"), rows(0)("JNAME")))
        Assert.Equal("佐藤花子,10,20,30", String.Join(",", rows(0)("KNAME"), rows(0)("KAISYA"), rows(0)("SHIP"), rows(0)("SECTION")))
        ' There is one header row per customer found in the range, here 100 and 200.
        Assert.Equal(2, gdtbKyaku_H.Rows.Count)
    End Sub

    <Fact>
    Public Sub F6_PrintsTheSlipsOnTheDefaultQueue()
        LoadSlipData()
        ' The job must go to the queue named PDF, whose output files are awaited in $HOME/PDF.
        ResetDefaultPrinter()
        Dim strOut As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim intBefore As Integer = If(IO.Directory.Exists(strOut), IO.Directory.GetFiles(strOut).Length, 0)
        Dim strMsg As String = ""
        Using New IniGuard()
            RunProgram(Sub(wf)
                           SetRange(wf, 1, 99999)
                           PressKey(wf, Keys.F6)
                           strMsg = MsgLine()
                       End Sub)
        End Using
        Assert.Equal(Msg(25), strMsg)
        ' Printing finishes after the program has returned, so the folder is polled up to 60 times
        ' at 500 ms, about 30 seconds, for a file beyond those counted before.
        For i As Integer = 1 To 60
            If IO.Directory.Exists(strOut) AndAlso IO.Directory.GetFiles(strOut).Length > intBefore Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.True(IO.Directory.GetFiles(strOut).Length > intBefore, "no cups-pdf output")
    End Sub

    <Fact>
    Public Sub F7_WritesThePdf()
        LoadSlipData()
        Dim strFile As String = TempFile(".PDF")
        Using New IniGuard()
            RunProgram(Sub(wf)
                           SetRange(wf, 1, 99999)
                           PressKey(wf, Keys.F7)
                       End Sub, Function(f) SaveAs(f, strFile))
        End Using
        ' ASCII decoding is enough to find the PDF keywords; \b keeps /Type /Pages from matching,
        ' so the count is one page object per report page, the same three pages as F5.
        Dim strPdf As String = Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(strFile))
        Assert.StartsWith("%PDF", strPdf)
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(strPdf, "/Type\s*/Page\b").Count)
    End Sub

    <Fact>
    Public Sub F8_WritesTheCsv_AndRemembersTheFolder()
        LoadSlipData()
        Dim strFile As String = TempFile(".CSV")
        Dim strMsg As String = ""
        Using New IniGuard()
            RunProgram(Sub(wf)
                           SetRange(wf, 1, 99999)
                           PressKey(wf, Keys.F8)
                           strMsg = MsgLine()
                       End Sub, Function(f) SaveAs(f, strFile))
            ' This is checked inside the Using block because IniGuard's Dispose restores the INI
            ' file.
            Assert.Equal(IO.Path.GetDirectoryName(strFile), GetXml(IniFile, "XmlCSV_WRITE_PATHLast"))
        End Using
        Assert.Equal(Msg(27), strMsg)
        Dim strLines As String() = IO.File.ReadAllLines(strFile, SJIS)
        ' 16 lines: the title, the column header and the 14 data lines.
        Assert.Equal(16, strLines.Length)
        Assert.Equal("売上伝票印字(HS0502)", strLines(0))
        Assert.StartsWith("会社名称,船名,部署名,顧客,", strLines(1))
        Assert.Equal("海運商事,第一丸,機関部,100,佐藤花子,20261201,本店,1,5001,1,鮮魚,4900000000001,商品1,1,100,100,", strLines(2))
        ' Index 14 is the 13th data line, the first of customer 200 after customer 100's 12 lines.
        Assert.StartsWith("山田漁業,第二丸,甲板部,200,鈴木一郎,", strLines(14))
    End Sub

    <Fact>
    Public Sub FileOutput_Cancel_ExistingFile_WriteFailure()
        LoadSlipData()
        Dim strExisting As String = TempFile(".CSV")
        IO.File.WriteAllText(strExisting, "keep")
        Dim strDirAsFile As String = TempFile(".CSV")
        IO.Directory.CreateDirectory(strDirAsFile)
        Dim strPdfExisting As String = TempFile(".PDF")
        IO.File.WriteAllText(strPdfExisting, "keep")
        Dim strMsgs As New List(Of String), strBoxes As String = ""
        Dim strChoice As String = Nothing
        Using New IniGuard()
            RunProgram(Sub(wf)
                           SetRange(wf, 1, 99999)
                           ' Nothing means SaveAs is not tried, so the save dialog is closed as a
                           ' cancel. Next come an existing CSV and a folder path that cannot be
                           ' written as a file, then an existing PDF for F7.
                           For Each s As String In {Nothing, strExisting, strDirAsFile}
                               strChoice = s
                               PressKey(wf, Keys.F8)
                               strMsgs.Add(MsgLine())
                           Next
                           strChoice = strPdfExisting
                           PressKey(wf, Keys.F7)
                           strMsgs.Add(MsgLine())
                       End Sub,
                       Function(f)
                           strBoxes &= MessageText(f)
                           ' Message boxes have no Save button, so SaveAs gives False and the
                           ' timer closes them; MessageText gives Nothing for other forms, which
                           ' adds nothing to strBoxes.
                           Return strChoice IsNot Nothing AndAlso SaveAs(f, strChoice)
                       End Function)
        End Using
        ' 書込み失敗はメッセージボックスの 20、メッセージ行は書出し中（26）のまま
        Assert.Equal({Msg(21), Msg(22), Msg(26), Msg(23)}, strMsgs.ToArray())
        Assert.Equal(Msg(20), strBoxes)
        Assert.Equal("keep", IO.File.ReadAllText(strExisting))
        Assert.Equal("keep", IO.File.ReadAllText(strPdfExisting))
    End Sub

    ''' <summary>
    ''' Customers 300 to 400 match none of the test lines (100 and 200), so only message box 15 may
    ''' appear and no report form.
    ''' </summary>
    <Fact>
    Public Sub NoLinesInRange_ShowsMessage15()
        LoadSlipData()
        Dim strBoxes As String = "", blnReport As Boolean = False
        Using New IniGuard()
            RunProgram(Sub(wf)
                           SetRange(wf, 300, 400)
                           PressKey(wf, Keys.F5)
                       End Sub,
                       Function(f)
                           strBoxes &= MessageText(f)
                           blnReport = blnReport Or TypeOf f Is mFrmRptPrint
                           Return False
                       End Function)
        End Using
        Assert.Equal(Msg(15), strBoxes)
        Assert.False(blnReport)
    End Sub

    <Fact>
    Public Sub CancelDuringFetch_ShowsNothing()
        LoadSlipData()
        ' 30,000 extra lines in range make the fetch long enough for the monitor form to still be
        ' open when the timer looks.
        Sql("INSERT INTO T41_URIDENP SELECT 20261201,2,0,1,g,100,1,5,0,1,0,1,1,1,1,'' FROM generate_series(1, 30000) g")
        Dim blnReport As Boolean = False
        Using New IniGuard()
            RunProgram(Sub(wf)
                           SetRange(wf, 1, 99999)
                           PressKey(wf, Keys.F5)
                       End Sub,
                       Function(f)
                           ' After 中止 is clicked, returning True keeps the timer from closing the
                           ' monitor form, leaving it to the program.
                           If TypeOf f Is Frmモニター明細 Then
                               f.Controls.OfType(Of Button).First(Function(b) b.Text = "中止").PerformClick()
                               Return True
                           End If
                           blnReport = blnReport Or TypeOf f Is mFrmRptPrint
                           Return False
                       End Function)
        End Using
        Assert.False(blnReport)
        Assert.Equal(0, gdtbMain.Rows.Count)
    End Sub

End Class
