Imports System.Reflection
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'------------------------------------------------------------------------------------------------
'   テスト用：プログラムを起動からそのまま動かし、作業画面にキーを送り、開いた画面を受け取る
'------------------------------------------------------------------------------------------------
Public Module TestHost

    ''' <summary>
    ''' The INI files and the CSV output are Shift_JIS, so every read and write of them here uses
    ''' this encoding.
    ''' </summary>
    Public ReadOnly SJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")

    Public ReadOnly Property BinPath As String
        Get
            ' The path is taken from the program's assembly, so IniFile and DefFile are the files
            ' the program under test reads.
            Return IO.Path.GetDirectoryName(GetType(mFrmHS0502).Assembly.Location)
        End Get
    End Property
    Public ReadOnly Property IniFile As String
        Get
            Return IO.Path.Combine(BinPath, "INI", "共通初期設定.xml")
        End Get
    End Property
    Public ReadOnly Property DefFile As String
        Get
            Return IO.Path.Combine(BinPath, "INI", "HS0502_売上伝票印刷.xml")
        End Get
    End Property

    ' Shift_JIS の XML ファイルの要素を読む・書く
    Public Function GetXml(ByVal strFile As String, ByVal strTag As String) As String
        ' Takes the first element that holds plain text; a missing or self-closed tag gives an
        ' empty string.
        Return Regex.Match(IO.File.ReadAllText(strFile, SJIS), "<" & strTag & ">([^<]*)</" & strTag & ">").Groups(1).Value
    End Function
    Public Sub SetXml(ByVal strFile As String, ByVal strTag As String, ByVal strValue As String)
        Dim s As String = IO.File.ReadAllText(strFile, SJIS)
        ' Replaces either a self-closed or a filled element with the new value; if the tag is
        ' absent, the file is written back unchanged.
        s = Regex.Replace(s, "<" & strTag & "\s*/>|<" & strTag & ">[^<]*</" & strTag & ">", "<" & strTag & ">" & strValue & "</" & strTag & ">")
        IO.File.WriteAllText(strFile, s, SJIS)
    End Sub

    ' 共通初期設定の接続文字列でＳＱＬを実行
    Public Sub Sql(ByVal strSQL As String)
        ' Each call opens its own connection from the INI's Xmlオラクル string, and several statements
        ' joined by semicolons run as one command.
        Using cnn As New NpgsqlConnection(GetXml(IniFile, "Xmlオラクル"))
            cnn.Open()
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' 既定のプリンターを PDF に戻す
    Public Sub ResetDefaultPrinter()
        Using p As Process = Process.Start(New ProcessStartInfo("lpoptions", "-d PDF") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reading the output to its end waits until lpoptions closes it.
            p.StandardOutput.ReadToEnd()
        End Using
    End Sub

    ' 既定のプリンター（lpstat -d）
    Public Function DefaultPrinter() As String
        Dim psi As New ProcessStartInfo("lpstat", "-d") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' lpstat -d prints a label and then the queue after a colon; the trimmed text after
            ' the last colon is the name.
            Return p.StandardOutput.ReadToEnd().Split(":"c).Last().Trim()
        End Using
    End Function

    ' 試験データ：会社 1、顧客 100（伝票 5001 は 12 行）と 200（伝票 5002）、日付 2026/12/01
    Public Sub LoadSlipData()
        Sql("DELETE FROM T41_URIDENP; DELETE FROM M_SYSTEM; DELETE FROM M_KYAKU; DELETE FROM M_SKUBN; DELETE FROM M_SYOHN; DELETE FROM M_TENPO; DELETE FROM M_BUMON; DELETE FROM M_TANTO;" &
            "INSERT INTO M_SYSTEM VALUES (1, 4, 31, '東京都港区', '芝浦1-2-3', '株式会社テスト水産', '03-1234-5678');" &
            "INSERT INTO M_SKUBN VALUES (1,1,10,'海運商事'),(1,2,20,'第一丸'),(1,3,30,'機関部'),(1,1,22,'山田漁業'),(1,2,21,'第二丸'),(1,3,31,'甲板部');" &
            "INSERT INTO M_KYAKU VALUES (1,200,'鈴木一郎',22,21,31),(1,100,'佐藤花子',10,20,30);" &
            "INSERT INTO M_TENPO VALUES (1,1,'本店'),(1,2,'支店');" &
            "INSERT INTO M_BUMON VALUES (1,5,'鮮魚');" &
            "INSERT INTO M_TANTO VALUES (1,42,'山本');" &
            "INSERT INTO M_SYOHN SELECT 1, 1, 4900000000000 + g, '商品' || g FROM generate_series(1, 12) g;" &
            "INSERT INTO T41_URIDENP VALUES (20261201,1,0,2,5002,1,200,5,4900000000001,1,0,500,500,540,540,'静岡');" &
            "INSERT INTO T41_URIDENP VALUES (20261201,1,0,2,5002,2,200,5,4900000000002,2,0,300,600,324,648,'静岡');" &
            "INSERT INTO T41_URIDENP SELECT 20261201,1,0,1,5001,g,100,5,CASE g WHEN 3 THEN 0 ELSE 4900000000000 + g END," &
            " g, CASE g WHEN 2 THEN 1 ELSE 0 END, 100, 100 * g, 110, 110 * g, '焼津' FROM generate_series(1, 12) g;")
    End Sub

    ' INI の二つのファイルを元に戻す
    Public Class IniGuard
        Implements IDisposable
        ''' <summary>
        ''' The bytes are captured when the guard is created and written back on Dispose, so the
        ''' Shift_JIS text returns exactly; a definition file that was absent at the start is
        ''' deleted again.
        ''' </summary>
        Private ReadOnly mbytIni As Byte() = IO.File.ReadAllBytes(IniFile)
        Private ReadOnly mbytDef As Byte() = If(IO.File.Exists(DefFile), IO.File.ReadAllBytes(DefFile), Nothing)
        Public Sub Dispose() Implements IDisposable.Dispose
            IO.File.WriteAllBytes(IniFile, mbytIni)
            If mbytDef Is Nothing Then IO.File.Delete(DefFile) Else IO.File.WriteAllBytes(DefFile, mbytDef)
        End Sub
    End Class

    ' 起動のたびにモジュールの共通オブジェクトを作り直す（前回の終了で Nothing になる）
    Public Sub ResetGlobals()
        ' This must run before RunProgram takes wf from gFrmプリント範囲, or wf would be the previous
        ' run's form.
        gdtbMain = New DataTable : gdtbSyohn_H = New DataTable : gdtbKyaku_H = New DataTable
        mcnnMate = New NpgsqlConnection
        gobjCommDB = New ClsCommDB : gobjTenpo = New ClsTenpo : gobjBumon = New ClsBumon
        gobjTanto = New ClsTanto : gobjSystm = New ClsSystm : gobjSyohn = New ClsSyohn
        gobjKyaku = New ClsKyaku : gFrmMs_Get = New FrmMs_Get
        gFrmモニター明細 = New Frmモニター明細 : gFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲
    End Sub

    ' プログラムを起動し、作業画面が開いたら act を実行して F1 で終える。
    ' 途中で開いた画面（メッセージ・帳票・保存ダイアログ等）は onDialog に渡し、False なら閉じる。
    Public Sub RunProgram(ByVal act As Action(Of Frmプリント範囲.mFrmプリント範囲), Optional ByVal onDialog As Func(Of Form, Boolean) = Nothing)
        ResetGlobals()
        Dim err As Exception = Nothing
        Dim wf As Frmプリント範囲.mFrmプリント範囲 = gFrmプリント範囲
        ' A WinForms timer ticks on the UI thread, also inside the nested loops of modal dialogs,
        ' so every 150 ms it sees the forms the program has opened.
        Dim tmr As New Timer With {.Interval = 150}
        AddHandler tmr.Tick, Sub()
                                 ' The forms are copied to a list because closing forms changes
                                 ' OpenForms during the loop.
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                     ' 処理中の例外の後は、残った画面（無効のままの作業画面も）を閉じて終える
                                     If err IsNot Nothing AndAlso Not TypeOf f Is mFrmHS0502 Then f.Enabled = True : f.Close() : Continue For
                                     ' The working screen, the main form and hidden forms are
                                     ' never handed to onDialog.
                                     If f Is wf OrElse TypeOf f Is mFrmHS0502 OrElse Not f.Visible Then Continue For
                                     ' 自分で閉じる画面（明細の読込、印刷・ＰＤＦの帳票）は待つ
                                     If TypeOf f Is Frmモニター明細 AndAlso (onDialog Is Nothing OrElse Not onDialog(f)) Then Continue For
                                     ' Only report forms with gintPrintType 1, which the F5
                                     ' preview gives, reach onDialog.
                                     If TypeOf f Is mFrmRptPrint AndAlso gintPrintType <> 1 Then Continue For
                                     Try
                                         ' True from onDialog means the handler dealt with the
                                         ' form and leaves it open; False, or no handler, closes
                                         ' it.
                                         If onDialog Is Nothing OrElse Not onDialog(f) Then f.Close()
                                     Catch ex As Exception
                                         ' Only the first exception is kept, and the form is
                                         ' closed so the program can finish.
                                         err = If(err, ex) : f.Close()
                                     End Try
                                 Next
                             End Sub
        ' BeginInvoke posts act to run after the Shown handlers return; F1 is sent even when act
        ' throws, so Application.Run still returns.
        AddHandler wf.Shown, Sub() wf.BeginInvoke(New MethodInvoker(Sub()
                                                                        Try
                                                                            If act IsNot Nothing Then act(wf)
                                                                        Catch ex As Exception
                                                                            err = If(err, ex)
                                                                        End Try
                                                                        PressKey(wf, Keys.F1)
                                                                    End Sub))
        tmr.Start()
        Try
            Application.Run(New mFrmHS0502())
        Finally
            tmr.Stop()
        End Try
        ' Wrapping keeps the first exception as InnerException, so the test fails with its cause.
        If err IsNot Nothing Then Throw New Exception("during the run", err)
    End Sub

    ' 作業画面の範囲：テストデータの日付（2026/12/01）と顧客の範囲
    Public Sub SetRange(ByVal wf As Frmプリント範囲.mFrmプリント範囲, ByVal lngFrom As Long, ByVal lngTo As Long)
        wf.txt日付From.Text = "2026/12/01"
        wf.txt日付To.Text = "2026/12/01"
        wf.txt得意先From.Text = CStr(lngFrom)
        wf.txt得意先To.Text = CStr(lngTo)
    End Sub

    ' 作業画面のキー処理へキーを送る
    Public Sub PressKey(ByVal frm As Form, ByVal key As Keys)
        ' OnKeyDown is protected, so reflection calls it on the form directly, running its key
        ' handling without focus; a modal dialog it opens blocks here until the timer closes it.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {New KeyEventArgs(key)})
    End Sub

    ' メッセージボックスの本文（メッセージボックスでなければ Nothing）
    Public Function MessageText(ByVal f As Form) As String
        ' Forms with a private msgbox_text field are taken as message boxes.
        Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(fi Is Nothing, Nothing, CStr(fi.GetValue(f)))
    End Function

    ' 保存ダイアログならファイル名を入れて保存を押す
    Public Function SaveAs(ByVal f As Form, ByVal strFile As String) As Boolean
        ' A save dialog is recognised by its Save button. The file name box is the ComboBox whose
        ' text equals mstrCSV_Write_Name, the name the program proposed, and First throws if no
        ' box matches.
        Dim btn As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Save")
        If btn Is Nothing Then Return False
        f.Controls.OfType(Of ComboBox).First(Function(c) c.Text = gobjCommDB.mstrCSV_Write_Name).Text = strFile
        btn.PerformClick()
        Return True
    End Function

    ' 帳票画面のビューアーが表示している Document
    Public Function ReportDocument(ByVal f As Form) As DataDynamics.ActiveReports.Document
        ' Throws if the form holds no Viewer.
        Return f.Controls.OfType(Of DataDynamics.ActiveReports.Viewer).First().Document
    End Function

    ' 作業画面のメッセージ行
    Public Function MsgLine() As String
        Return gFrmプリント範囲.CntFP.mcntFPstrMsg
    End Function

    ' メッセージ表の文
    Public Function Msg(ByVal intNo As Integer) As String
        ' Opens its own ClsCommDB on BinPath and the database to fetch message intNo alone, so the
        ' expected texts come from the same table the program reads.
        Dim objDB As New ClsCommDB With {.mstrPATH = BinPath}
        objDB.pfc共通開始(Nothing)
        objDB.pfcDBOpen()
        objDB.FncGET_MSG(intNo, intNo)
        objDB.mcnnMate.Close()
        Return objDB.mstrMsg_1
    End Function

End Module
