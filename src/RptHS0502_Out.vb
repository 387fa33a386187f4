' Fills an ActiveReports report in unbound mode from the shared table gdtbMain, one row per
' FetchData call. DataInitialize registers the field names, loads the system name, address and
' phone, and sets the progress bar maximum to the row count. FetchData then walks the rows through
' the mintI cursor, formats each row into the fields, builds a numeric HEAD_KEY and advances the
' progress bar. The Detail and PageFooter format handlers read the rendered controls back to add a
' bookmark per row and to repeat the customer name and sales total in the footer.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing

Public Class RptHS0502_Out


    ''' <summary>
    ''' Cursor into gdtbMain, starting at 0: the index of the next row FetchData will send.
    ''' </summary>
    Dim mintI As Integer = 0
    Dim i As Integer = 1

    Dim mintGyo As Integer                  '行ｶｳﾝﾄ用
    Dim mintDataMax As Integer              'Fettchﾃﾞｰﾀカウント用
    ''' <summary>
    ''' Read once when the report object is constructed, so gdtbMain must already hold its final
    ''' rows; rows added later are never fetched.
    ''' </summary>
    Dim mintDitailMax As Integer = gdtbMain.Rows.Count    'Detailmain行数
    Dim mintMaxPage As Integer              '最大ページ数
    Dim mintPage As Integer                 'リアルページ

    Dim mbln1LinePrint As Boolean           '1行印字用

    Dim mintSeq As Integer                  '行№の制御に利用
    Dim mintTenpo As Integer                '店舗（日付Ｖ)


    Dim mintInitFlag As Integer



    Dim Row_M As DataRow          '納品書ヘッダレコード


    Dim intbackSyuuT As Integer

    Dim mintTotal As Integer = 0



    Private Sub RptHS0502_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize

        '2008/11/21 項目削除処理 ------------------------------------------------------------------------------------------------------------>>>>>
        With Me.Fields
            ' Each name that FetchData assigns by name must be registered here first.
            .Add(("SYSADDR"))                       '住所
            .Add(("SYSNM"))                       '名称
            .Add(("SYSTEL"))                       '電話
            '2004.11.19 EDIT START 改造
            .Add("HEAD_KEY")
            .Add(("SDATE"))
            .Add(("KAISYACD"))
            .Add(("SHIPCD"))
            .Add(("SECTIONCD"))
            .Add(("KAISYA"))
            .Add(("SHIP"))
            .Add(("SECTION"))
            .Add(("CODE"))
            .Add(("DENP"))
            .Add(("SUB"))
            .Add(("KYAKU"))
            .Add(("SYOHN"))
            .Add(("KOSU"))
            .Add(("URKIN"))
            .Add(("URKEI"))
            .Add(("KNAME"))
            .Add(("SANTI"))
        End With
        '-------------------------------------------------------------------------------->>

        mbln1LinePrint = True            '初期化(B)



        '帳票に出力する文字列を変数にセットする
        Me.Fields.Item("SYSADDR").Value = gstrSysADDR      '住所
        Me.Fields.Item("SYSNM").Value = gstrSysNM         '名称
        Me.Fields.Item("SYSTEL").Value = "Tel " + gstrSysTel        'Tel
        '2008/11/21 項目削除処理 ------------------------------------------------------------------------------------------------------------<<<<<


        '2004/06/03 ADD  制御するバーの最大値を設定する。
        gcntFP.mcntFPintPbar(0) = mintDitailMax     'ページカウント

        ' Row counter: it starts at 1 here and FetchData adds 1 for each row.
        mintGyo = 1



    End Sub


    Private Sub RptHS0502_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData       'eArgsオブジェクトがデータを送る時に実行．データを送り終わると次のデータソースへ移る．
        Dim decHEAD_KEY As Decimal = 0


        ' Stops once the cursor passes the last row. With an empty table the first call already
        ' sets EOF, so no detail prints.
        If mintI > mintDitailMax - 1 Then
            eArgs.EOF = True
            Exit Sub

        End If

        '-------------------------------------------------------------------
        '条件追加

        Me.txtURKEI.Visible = True      '表示


        Dim row As DataRow
        row = gdtbMain.Rows(mintI)

        mintGyo = mintGyo + 1

        '----- キーセット -------------------------------------
        'KEY=SDATE* 10^18 + TENPO* 10^13 + REGNO* 10^9 + DENP* 100 + SUB
        decHEAD_KEY = CDec(row.Item("SDATE")) * 1000000000000000000D + CDec(row.Item("TENPO")) * 10000000000000D + CDec(row.Item("REGNO")) * 1000000000D _
            + CDec(row.Item("DENP")) * 100 + CDec(row.Item("SUB"))
        ' Each part keeps its own decimal slot only while SUB < 100, DENP < 10^7, REGNO < 10^4 and
        ' TENPO < 10^5. For example, SDATE 5, TENPO 2, REGNO 3, DENP 4 and SUB 1 give
        ' 5000020003000000401. Decimal is needed because the SDATE term already exceeds Long once
        ' SDATE reaches 10.
        Me.Fields("HEAD_KEY").Value = decHEAD_KEY         'キー
        '------------------------------------------------------

        Me.Fields.Item("SDATE").Value = Format(CInt(row.Item("SDATE")) Mod 1000000, "000000") ''日付(入出荷日）
        ' Codes pass through CInt, so a DBNull or non-numeric cell raises an exception during the
        ' fetch. The "#0" format prints them without padding.
        Me.Fields.Item("KAISYACD").Value = Format(CInt(row.Item("KAISYA")), "#0")             '会社コード
        Me.Fields.Item("SHIPCD").Value = Format(CInt(row.Item("SHIP")), "#0")                 '船コード
        Me.Fields.Item("SECTIONCD").Value = Format(CInt(row.Item("SECTION")), "#0")           '部署コード


        Me.Fields.Item("KAISYA").Value = fncKAISYA_Nm_Get(CInt(row.Item("KAISYA"))) & " 御中"        '会社名
        Me.Fields.Item("SHIP").Value = "(船名)　  " & fncSHIP_Nm_Get(CInt(row.Item("SHIP")))          '船名
        Me.Fields.Item("SECTION").Value = "(部署名) " & fncSECTION_Nm_Get(CInt(row.Item("SECTION")))  '部署名

        ' This is Long arithmetic, and SHIP and SECTION must stay below 10000. For example,
        ' KAISYA 3, SHIP 12 and SECTION 5 give 300120005.
        Me.Fields.Item("CODE").Value = Format(CLng(row.Item("KAISYA")) * 100000000 + CInt(row.Item("SHIP")) * 10000 + CInt(row.Item("SECTION")), "#0") 'コード

        Me.Fields.Item("DENP").Value = Format(CInt(row.Item("DENP")), "#0")
        Me.Fields.Item("SUB").Value = Format(CInt(row.Item("SUB")), "0")                     '左コメント（項目固定）


        Me.Fields.Item("KYAKU").Value = Format(CLng(row.Item("KYAKU")), "#0")         '顧客コード
        Me.Fields.Item("SYOHN").Value = CStr(row.Item("JNAME"))           '品名
        Me.Fields.Item("KOSU").Value = Format(CInt(row.Item("KOSU")), "#0")           '個数
        Me.Fields.Item("URKIN").Value = Format(CInt(row.Item("URKIN")), "#0")         '売上金額
        Me.Fields.Item("URKEI").Value = Format(CInt(row.Item("URKEI")), "#0")          '売上計
        Me.Fields.Item("SANTI").Value = CStr(row.Item("COLOR"))          '産地

        Me.Fields.Item("KNAME").Value = CStr(row.Item("KNAME")) & " 様"

        ' Running sum of URKEI over every row fetched so far.
        mintTotal = mintTotal + CInt(row.Item("URKEI"))
        '2004/06/03 ADD  ページの増加
        mintI = mintI + 1
        ' The progress value equals the number of rows sent, so it reaches the maximum set in
        ' DataInitialize after the last row.
        gcntFP.mcntFPintPbar(1) = mintI
        gcntFP.cntsubFP_Disp(6)


        ' Tells the report that a row was supplied, so it formats a Detail section and calls
        ' FetchData again.
        eArgs.EOF = False       'データあり

    End Sub

    '------------------
    '------------------
    '------------------



    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Builds a backslash-separated bookmark path of company, ship, section and customer from
        ' the detail controls' current text. This gives one entry per printed row.
        Me.Detail.AddBookmark("(会社:" & lblKAISYACD.Text & ")" & lblKAISYA.Text.Trim & "\(船名:" & lblSHIPCD.Text & ")" & lblSHIP.Text.Trim & "\(部署:" & lblSECTIONCD.Text & ")" & lblSECTION.Text.Trim & "\(顧客:" & lblKYAKU.Text & ")" & lblKNAME.Text.Trim)
    End Sub

    Private Sub PageFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFooter.Format
        ' Runs after the page's details are formatted, so the footer shows the customer name and
        ' sales total of the last detail row on that page.
        Me.lblTKNAME.Text = Me.lblKNAME.Text
        Me.txtTURKEI.Text = Me.txtURKEI.Text
    End Sub


    Private Sub GHEAD_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GHEAD.Format

    End Sub
End Class
