'------------------------------------------------------------------------------------------------
'   ヘッダーパネル　（タイトル・プログラム名・バージョン・店舗・端末・担当者・プリンター）
'------------------------------------------------------------------------------------------------
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Top-docked header of 12 labels placed from the mintPos table, with label 0 enlarged as a
    ''' centred title. Callers write text into mcntHP_NAME and call mcntHP_Disp to copy it to the
    ''' labels. Elsewhere in this code, slot 8 receives the operator code and slot 11 the printer
    ''' name. Changing the array alone does not update the screen.
    ''' </summary>
    Public mcntHP_NAME(11) As String

    Private mlblHP(11) As Label

    ' 表示位置　X, Y, 幅（0 タイトル 1 プログラム名 2 バージョン 3/4 店舗 5/6 端末 7/8 担当者 9/10 予備 11 プリンター）
    Private ReadOnly mintPos(,) As Integer = {{250, 22, 500}, {10, 8, 230}, {10, 30, 230}, {760, 8, 80}, {840, 8, 150},
        {760, 30, 80}, {840, 30, 150}, {760, 52, 80}, {840, 52, 150}, {10, 52, 230}, {10, 74, 230}, {760, 74, 230}}

    Public Sub New()
        Me.Dock = DockStyle.Top
        Me.SetStyle(ControlStyles.Selectable, False)        'クリックで入力欄からフォーカスを取らない
        Me.Height = 96
        Me.BackColor = Color.FromArgb(224, 224, 224)
        For i As Integer = 0 To 11
            ' Each mintPos row gives X, Y and width; every label starts 20 px high.
            mlblHP(i) = New Label With {.AutoSize = False, .Location = New Point(mintPos(i, 0), mintPos(i, 1)),
                                        .Size = New Size(mintPos(i, 2), 20)}
            Me.Controls.Add(mlblHP(i))
        Next
        ' タイトルは大きく中央に
        mlblHP(0).Font = New Font(Me.Font.FontFamily, 18, FontStyle.Bold)
        ' The title is made taller after the loop so its 18-point bold text fits.
        mlblHP(0).Height = 40
        mlblHP(0).TextAlign = ContentAlignment.MiddleCenter
        ' Starts with all slots empty and shown as such.
        mcntHP_Init()
    End Sub

    '------------------------------------------------------------------------------------------------
    '   初期化（全欄クリア）
    '------------------------------------------------------------------------------------------------
    Public Sub mcntHP_Init()
        For i As Integer = 0 To 11
            mcntHP_NAME(i) = ""
        Next
        mcntHP_Disp()
    End Sub

    '------------------------------------------------------------------------------------------------
    '   表示
    '------------------------------------------------------------------------------------------------
    Public Sub mcntHP_Disp()
        For i As Integer = 0 To 11
            mlblHP(i).Text = mcntHP_NAME(i)
        Next
    End Sub

End Class
