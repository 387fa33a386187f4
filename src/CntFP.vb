'------------------------------------------------------------------------------------------------
'   ファンクションパネル　（キー 1～24 を 12 個ずつ２段・メッセージ行・プログレスバー）
'------------------------------------------------------------------------------------------------
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' Bottom-docked panel of 24 labels that act as function keys, plus a message line and a
    ''' progress bar. Callers fill the public arrays and then call cntsubFP_Disp with a mode to copy
    ''' them onto the controls: nothing appears until that call. Clicking a key label raises
    ''' mcntFP_Click with its number from 1 to 24. Arrays have index 0, but the display uses only
    ''' 1–24.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    ''' <summary>
    ''' Upper caption line. It is joined to mcntFPstrB_NAME with a CRLF in mode 1.
    ''' </summary>
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    ''' <summary>
    ''' Index 0 is the maximum and index 1 the current value; they are applied only by
    ''' cntsubFP_Disp(6).
    ''' </summary>
    Public mcntFPintPbar(1) As Integer

    ' キーのクリック（キー番号）
    Public Event mcntFP_Click(ByVal intKey As Integer)

    ' キー（フォーカスを取らないようラベルで作る）。有効・無効は画面の subFkey_Function が決める
    Friend mlblF(24) As Label
    Private mlblMsg As New Label With {.Location = New Point(6, 4), .Size = New Size(790, 24), .BorderStyle = BorderStyle.FixedSingle,
                                       .BackColor = Color.White, .ForeColor = Color.Blue, .TextAlign = ContentAlignment.MiddleLeft}
    Private mpgbBar As New ProgressBar With {.Location = New Point(806, 6), .Size = New Size(188, 20)}

    Public Sub New()
        Me.Dock = DockStyle.Bottom
        ' Labels cannot take focus anyway, and this keeps the panel itself from taking it too.
        Me.SetStyle(ControlStyles.Selectable, False)        'クリックで入力欄からフォーカスを取らない
        Me.Height = 112
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpgbBar)
        For i As Integer = 1 To 24
            ' Key i goes in column (i-1) Mod 12 and row (i-1) \ 12, 82 px apart. Example: key 14
            ' is column 1, row 1, so it sits at X 88, Y 72.
            mlblF(i) = New Label With {.AutoSize = False, .BorderStyle = BorderStyle.Fixed3D, .Tag = i,
                                       .TextAlign = ContentAlignment.MiddleCenter, .Size = New Size(80, 38),
                                       .Location = New Point(6 + ((i - 1) Mod 12) * 82, 32 + ((i - 1) \ 12) * 40)}
            AddHandler mlblF(i).Click, AddressOf lblF_Click
            Me.Controls.Add(mlblF(i))
        Next
        mcntFP_Init()
    End Sub

    Private Sub lblF_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Tag holds the key number set in the constructor.
        RaiseEvent mcntFP_Click(CInt(CType(sender, Label).Tag))
    End Sub

    '------------------------------------------------------------------------------------------------
    '   初期化（キー名称・色・メッセージ・プログレスバーをクリア）
    '------------------------------------------------------------------------------------------------
    Public Sub mcntFP_Init()
        For i As Integer = 0 To 24
            mcntFPintF_FUNC(i) = False
            mcntFPstrL_NAME(i) = ""
            mcntFPstrB_NAME(i) = ""
            ' Color.Empty makes the labels fall back to the panel's colours when mode 1 applies
            ' them.
            mcntFPcolBColor(i) = Color.Empty
            mcntFPcolFColor(i) = Color.Empty
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
        ' Mode 1 pushes the cleared captions and colours onto the labels, mode 5 clears the
        ' message line and mode 6 resets the bar.
        cntsubFP_Disp(1)
        cntsubFP_Disp(5)
        cntsubFP_Disp(6)
    End Sub

    '------------------------------------------------------------------------------------------------
    '   表示　1 キー　5 メッセージ　6 プログレスバー（0 最大値 1 現在値）
    '------------------------------------------------------------------------------------------------
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                For i As Integer = 1 To 24
                    ' Trim drops the CRLF when either line is empty: "F1" with an empty lower line
                    ' shows just "F1".
                    mlblF(i).Text = (mcntFPstrL_NAME(i) & vbCrLf & mcntFPstrB_NAME(i)).Trim
                    mlblF(i).BackColor = mcntFPcolBColor(i)
                    mlblF(i).ForeColor = mcntFPcolFColor(i)
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                ' Refresh repaints right away, so the message shows even while the UI thread stays
                ' busy.
                mlblMsg.Refresh()
            Case 6
                ' 範囲外の値でも例外にしない
                mpgbBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                mpgbBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpgbBar.Maximum)
                mpgbBar.Refresh()
        End Select
    End Sub

End Class
