' SKELETON (to be replaced)
Public Class CntFP
    Inherits UserControl
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    Public mcntFPintPbar(1) As Integer
    Public Sub mcntFP_Init()
    End Sub
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
    End Sub
End Class
