'------------------------------------------------------------------------------------------------
'   売上伝票　出力（gintPrintType 1 画面 2 印刷 3 ＰＤＦ）
'
'   帳票は開いた時に作る（作成時に gdtbMain の行数を数えるため、コンストラクタでは作らない）
'------------------------------------------------------------------------------------------------
Public Class mFrmRptPrint
    Inherits Form

    Private Viewer1 As New DataDynamics.ActiveReports.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = gstrName
        Me.Size = New Size(1100, 900)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(Viewer1)
    End Sub

    '------------------------------------------------------------------------------------------------
    '   表示後　帳票作成・出力
    '------------------------------------------------------------------------------------------------
    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Run executes on the UI thread inside Shown, so the window is already up and shows the
        ' wait cursor while pages are built.
        Me.Cursor = Cursors.WaitCursor
        Dim rpt As New RptHS0502_Out
        rpt.Run()
        Me.Cursor = Cursors.Default

        ' Any other value leaves the viewer empty and the window open.
        Select Case gintPrintType
            Case 1          '画面（閉じるまで表示）
                Viewer1.Document = rpt.Document
            Case 2          '印刷（既定のプリンター）
                ' Printing and PDF close the form straight after, so only mode 1 stays on screen.
                rpt.Document.Print()
                Me.Close()
            Case 3          'ＰＤＦ
                Dim pdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                ' The file name comes from gobjCommDB.mstrCSV_Write_File_Name, which must be set
                ' before this form opens.
                pdf.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

End Class
