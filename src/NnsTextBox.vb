' SKELETON (to be replaced)
Namespace NnsTextBox
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox
    End Class
End Namespace
