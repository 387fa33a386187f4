Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'------------------------------------------------------------------------------------------------
'   テスト用：プログラムを起動からそのまま動かし、画面に操作を送る
'------------------------------------------------------------------------------------------------
Public Module TestHost

    Public ReadOnly Property BinPath As String
        Get
            Return IO.Path.GetDirectoryName(GetType(mFrmHS0502).Assembly.Location)
        End Get
    End Property

    ' 共通初期設定の接続文字列でＳＱＬを実行
    Public Sub Sql(ByVal strSQL As String)
        Dim objDB As New ClsCommDB With {.mstrPATH = BinPath}
        objDB.pfc共通開始(Nothing)
        Using cnn As New NpgsqlConnection(objDB.Xml初期設定.Xmlオラクル)
            cnn.Open()
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' 起動のたびにモジュールの共通オブジェクトを作り直す（前回の終了で Nothing になる）
    Public Sub ResetGlobals()
        gdtbMain = New DataTable : gdtbSyohn_H = New DataTable : gdtbKyaku_H = New DataTable
        mcnnMate = New NpgsqlConnection
        gobjCommDB = New ClsCommDB : gobjTenpo = New ClsTenpo : gobjBumon = New ClsBumon
        gobjTanto = New ClsTanto : gobjSystm = New ClsSystm : gobjSyohn = New ClsSyohn
        gobjKyaku = New ClsKyaku : gFrmMs_Get = New FrmMs_Get
        gFrmモニター明細 = New Frmモニター明細 : gFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲
    End Sub

    ' プログラムを起動し、作業画面が開いたら act を実行して F1 で終わる。
    ' onDialog は開いた別の画面（メッセージ・帳票・保存ダイアログ等）を受け取り、閉じる。
    Public Sub RunProgram(ByVal act As Action(Of Frmプリント範囲.mFrmプリント範囲), Optional ByVal onDialog As Func(Of Form, Boolean) = Nothing)
        ResetGlobals()
        Dim err As Exception = Nothing
        Dim wf As Frmプリント範囲.mFrmプリント範囲 = gFrmプリント範囲
        Dim blnDone As Boolean = False
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                     If f Is wf OrElse TypeOf f Is mFrmHS0502 Then Continue For
                                     Try
                                         If onDialog Is Nothing OrElse Not onDialog(f) Then f.Close()
                                     Catch ex As Exception
                                         err = ex : f.Close()
                                     End Try
                                 Next
                             End Sub
        AddHandler wf.Shown, Sub()
                                 wf.BeginInvoke(New MethodInvoker(Sub()
                                                                      Try
                                                                          act(wf)
                                                                      Catch ex As Exception
                                                                          err = ex
                                                                      End Try
                                                                      PressKey(wf, Keys.F1)
                                                                  End Sub))
                             End Sub
        tmr.Start()
        Application.Run(New mFrmHS0502())
        tmr.Stop()
        If err IsNot Nothing Then Throw New Exception("during the run", err)
    End Sub

    ' 作業画面のキー処理へキーを送る
    Public Sub PressKey(ByVal frm As Form, ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {New KeyEventArgs(key)})
    End Sub

End Module
