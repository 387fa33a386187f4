'------------------------------------------------------------------------------------------------
'   店舗自由選択画面　（設定の会社の店舗マスターをチェックボックスで選ぶ）
'   決定：mudtTENPO_SET(0～mintTenpo_Max-1) に全店舗のコードと選択の有無
'------------------------------------------------------------------------------------------------
Public Class Frm店舗選択
    Inherits Form
    ''' <summary>
    ''' One store: its code and whether its box was checked when 決定 was pressed.
    ''' </summary>
    Public Structure udtSEL
        Public blnTSEL As Boolean
        Public intCd As Integer
    End Structure
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As udtSEL

    ''' <summary>
    ''' CheckOnClick toggles a box on the first click instead of first selecting the row.
    ''' </summary>
    Private mclbTenpo As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private mdtbTenpo As DataTable

    Public Sub New()
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 40, .FlowDirection = FlowDirection.RightToLeft}
        ' Cancel closes the dialog through DialogResult without running btnOK_Click, so
        ' mudtTENPO_SET keeps its earlier contents.
        Dim btnCancel As New Button With {.Text = "キャンセル", .DialogResult = DialogResult.Cancel, .Size = New Size(90, 28)}
        ' No DialogResult here: btnOK_Click fills the result first and then sets DialogResult,
        ' which closes the modal dialog.
        Dim btnOK As New Button With {.Text = "決定", .Size = New Size(90, 28)}
        AddHandler btnOK.Click, AddressOf btnOK_Click
        pnl.Controls.AddRange({btnCancel, btnOK})
        Me.Controls.Add(mclbTenpo)
        Me.Controls.Add(pnl)
        Me.Text = "店舗選択"
        Me.ClientSize = New Size(360, 400)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    ' 開く度に店舗マスターを読み直す（全て未選択から）
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Not Me.Visible Then Exit Sub
        ' List index i and mdtbTenpo row i name the same store, which btnOK_Click relies on;
        ' clearing the items leaves every box unchecked.
        mdtbTenpo = gobjTenpo.fncTenpo_List(gintIni会社)
        mclbTenpo.Items.Clear()
        For Each dr As DataRow In mdtbTenpo.Rows
            ' Code 12 shows as "00012".
            mclbTenpo.Items.Add(Format(dr("CD"), "00000") & "  " & CStr(dr("NAME")).Trim)
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        mintTenpo_Max = mdtbTenpo.Rows.Count
        ' With no stores, ReDim to -1 gives an empty array and the loop does not run.
        ReDim mudtTENPO_SET(mintTenpo_Max - 1)
        For i As Integer = 0 To mintTenpo_Max - 1
            mudtTENPO_SET(i).intCd = CInt(mdtbTenpo.Rows(i)("CD"))
            mudtTENPO_SET(i).blnTSEL = mclbTenpo.GetItemChecked(i)
        Next
        Me.DialogResult = DialogResult.OK
    End Sub
End Class

'------------------------------------------------------------------------------------------------
'   部門・仕入先・メーカー・季節の選択（集計条件作成が読む項目のみ）
'------------------------------------------------------------------------------------------------
Public Class Frm部門選択
    Inherits Form
    Public Structure udtSEL
        Public blnBSEL As Boolean
        Public intCd As Integer
    End Structure
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As udtSEL
End Class
''' <summary>
''' Result entry shared by the supplier, maker and season forms, which hold only their result
''' fields.
''' </summary>
Public Structure udt選択
    Public blnSEL As Boolean
    Public intCd As Integer
End Structure
Public Class Frm仕入選択
    Inherits Form
    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As udt選択
End Class
Public Class Frmメーカー選択
    Inherits Form
    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As udt選択
End Class
Public Class Frm季節選択
    Inherits Form
    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As udt選択
End Class
