'------------------------------------------------------------------------------------------------
'   範囲入力テキストボックス（最大桁数は画面定義の NnsMaxByte を MaxLength へ）
'------------------------------------------------------------------------------------------------
Namespace NnsTextBox
    ''' <summary>
    ''' Adds nothing to TextBox; it only gives the control its own type.
    ''' </summary>
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox
    End Class
End Namespace
