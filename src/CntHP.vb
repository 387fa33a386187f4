' SKELETON (to be replaced)
Public Class CntHP
    Inherits UserControl
    Public mcntHP_NAME(11) As String
    Public Sub mcntHP_Init()
    End Sub
    Public Sub mcntHP_Disp()
    End Sub
End Class
