'------------------------------------------------------------------------------------------------
'   モニター明細　（条件の明細を gdtbOutTableM へ読む。進捗表示と中止ボタン付き）
'------------------------------------------------------------------------------------------------
Public Class Frmモニター明細
    Inherits Form

    ''' <summary>
    ''' One range condition: when blnWhereFlag is set, sub明細読込 adds "column BETWEEN lngFrom AND
    ''' lngTo" (both ends included) for the column that mstr条件列 gives this index; only indexes 1 and
    ''' 12 are looked up.
    ''' </summary>
    Public Structure udtPara基本
        Public blnWhereFlag As Boolean
        Public lngFrom As Long
        Public lngTo As Long
    End Structure
    ''' <summary>
    ''' When blnGetFlag is set, the column that mstr取得列 pairs with this index is selected; indexes
    ''' absent from that map are never read.
    ''' </summary>
    Public Structure udtPara取得
        Public blnGetFlag As Boolean
    End Structure

    Public gcnnMate As NpgsqlConnection
    Public gintBaraType As Integer                  ' 実行モード
    Public gblnFrmDisp As Boolean                   ' フォーム表示フラグ
    Public gintTABLE As Integer                     ' 検索テーブル
    Public gblnGeT明細 As Boolean
    Public gblnGet合計 As Boolean
    ''' <summary>
    ''' Fixed bounds 0 to 40 and 0 to 60: every key in mstr条件列 and mstr取得列 must stay within them, or
    ''' the lookup in sub明細読込 throws.
    ''' </summary>
    Public gPara基本(40) As udtPara基本             ' 検索条件
    Public gPara取得M(60) As udtPara取得            ' 取得項目
    ''' <summary>
    ''' Each read adds its columns to this table, so subPara_new must run before the form is shown
    ''' again; adding a column name already present throws.
    ''' </summary>
    Public gdtbOutTableM As New DataTable
    ''' <summary>
    ''' Polled once per fetched row; rows added before a cancel stay in gdtbOutTableM.
    ''' </summary>
    Public gblnCancel As Boolean

    ' 自由選択の条件
    Public mudtTENPO_SET() As Integer
    Public mintTENPO_Free_MAX As Integer
    Public mblnTenpoFree As Boolean
    Public mudtBUMON_SET() As Integer
    Public mintBUMON_Free_MAX As Integer
    Public mblnBumonFree As Boolean
    Public mudtSIIRE_SET() As Integer
    Public mintSIIRE_Free_MAX As Integer
    Public mblnSiireFree As Boolean
    Public mudtMAKER_SET() As Long
    Public mintMAKER_Free_MAX As Integer
    Public mblnMakerFree As Boolean
    Public mudtKISETU_SET() As Integer
    Public mintKISETU_Free_MAX As Integer
    Public mblnKisetuFree As Boolean

    Private WithEvents btn中止 As New Button
    Private lblMsg As New Label
    Private pbr As New ProgressBar

    Public Sub New()
        Me.Text = "モニター明細"
        Me.ClientSize = New Size(360, 110)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        lblMsg.SetBounds(12, 10, 336, 20)
        lblMsg.Text = "明細を読込んでいます。"
        pbr.SetBounds(12, 36, 336, 20)
        btn中止.SetBounds(264, 70, 84, 28)
        btn中止.Text = "中止"
        Me.Controls.AddRange(New Control() {lblMsg, pbr, btn中止})
    End Sub

    '------------------------------------------------------------------------------------------------
    '   条件・取得項目・中止フラグ・結果のクリア
    '------------------------------------------------------------------------------------------------
    Public Sub subPara_new()
        ' ReDim without Preserve resets every flag and bound, so conditions from an earlier search
        ' never carry over.
        ReDim gPara基本(40)
        ReDim gPara取得M(60)
        gblnCancel = False
        ' A new table rather than Clear, so the columns go too and the next read can add them
        ' again.
        gdtbOutTableM = New DataTable
    End Sub

    Private Sub btn中止_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn中止.Click
        gblnCancel = True
    End Sub

    ' 表示のたびに読む（Shown は初回しか起きない）
    Private Sub Frmモニター明細_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        ' VisibleChanged also fires when the form hides or closes; only the change to visible
        ' starts a read.
        If Not Me.Visible Then Exit Sub
        ' BeginInvoke queues the read until the show has finished; Refresh paints the label and
        ' bar before the read holds the UI thread, and Close runs once the read returns, whether
        ' it ran to the end or was cancelled.
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             Me.Refresh()
                                             sub明細読込()
                                             Me.Close()
                                         End Sub))
    End Sub

    '------------------------------------------------------------------------------------------------
    '   取得項目番号とその列（gintTABLE 34 = T41_URIDENP）
    '------------------------------------------------------------------------------------------------
    Private Shared ReadOnly mstr取得列 As New Dictionary(Of Integer, String) From {
        {5, "KYAKU"}, {7, "S_DATE"}, {10, "TENPO"}, {11, "REGNO, DENP"}, {16, "KUBN"}, {18, "GYO"},
        {22, "BUMON"}, {23, "JAN"}, {28, "KOSU"}, {29, "URKIN, URKEI"}, {34, "TAXKUBN"},
        {35, "URKINS, URKEIS"}, {57, "COLOR"}}
    ' 条件番号とその列
    Private Shared ReadOnly mstr条件列 As New Dictionary(Of Integer, String) From {{1, "S_DATE"}, {12, "KYAKU"}}
    ''' <summary>
    ''' Only table 34 is mapped; any other gintTABLE makes the lookups in sub明細読込 throw
    ''' KeyNotFoundException.
    ''' </summary>
    Private Shared ReadOnly mstrTABLE As New Dictionary(Of Integer, String) From {{34, "T41_URIDENP"}}

    '------------------------------------------------------------------------------------------------
    '   明細読込（中止されたら途中で終わる）
    '------------------------------------------------------------------------------------------------
    Private Sub sub明細読込()
        ' At least one 取得 flag must be set: with none, the column list is empty and nothing stands
        ' between SELECT and FROM.
        Dim lst列 As New List(Of String)
        For Each kv As KeyValuePair(Of Integer, String) In mstr取得列
            If gPara取得M(kv.Key).blnGetFlag Then lst列.Add(kv.Value)
        Next
        Dim strWhere As String = ""
        Using cmd As New NpgsqlCommand("", gcnnMate)
            For Each kv As KeyValuePair(Of Integer, String) In mstr条件列
                If gPara基本(kv.Key).blnWhereFlag Then
                    ' Only fixed column names from mstr条件列 enter the SQL text; bounds go as
                    ' parameters. With conditions 1 and 12 on, strWhere becomes " WHERE S_DATE
                    ' BETWEEN @F1 AND @T1 AND KYAKU BETWEEN @F12 AND @T12".
                    strWhere &= IIf(strWhere = "", " WHERE ", " AND ") & kv.Value & " BETWEEN @F" & kv.Key & " AND @T" & kv.Key
                    cmd.Parameters.AddWithValue("F" & kv.Key, gPara基本(kv.Key).lngFrom)
                    cmd.Parameters.AddWithValue("T" & kv.Key, gPara基本(kv.Key).lngTo)
                End If
            Next
            ' The count reuses the same command and parameters, so it covers the rows the SELECT
            ' below returns; Math.Max keeps the bar's Maximum at 1 or more when nothing matches.
            cmd.CommandText = "SELECT COUNT(*) FROM " & mstrTABLE(gintTABLE) & strWhere
            pbr.Maximum = Math.Max(1, CInt(cmd.ExecuteScalar()))
            cmd.CommandText = "SELECT " & String.Join(", ", lst列) & " FROM " & mstrTABLE(gintTABLE) & strWhere
            Using rd As NpgsqlDataReader = cmd.ExecuteReader()
                For i As Integer = 0 To rd.FieldCount - 1
                    ' PostgreSQL returns unquoted column names in lower case, so ToUpper gives
                    ' names such as S_DATE; each column's type comes from the reader.
                    gdtbOutTableM.Columns.Add(rd.GetName(i).ToUpper, rd.GetFieldType(i))
                Next
                Dim obj(rd.FieldCount - 1) As Object
                Do While rd.Read()
                    rd.GetValues(obj)
                    gdtbOutTableM.Rows.Add(obj)
                    ' Math.Min keeps Value within Maximum if more rows arrive than were counted.
                    pbr.Value = Math.Min(pbr.Maximum, gdtbOutTableM.Rows.Count)
                    ' DoEvents lets the 中止 click run and the bar repaint while this loop holds the
                    ' UI thread; without it gblnCancel could not change during the read.
                    Application.DoEvents()
                    If gblnCancel Then Exit Do
                Loop
            End Using
        End Using
    End Sub

End Class
