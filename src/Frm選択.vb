' SKELETON (to be replaced)
Public Class Frm店舗選択
    Inherits Form
    Public Structure udtSEL
        Public blnTSEL As Boolean
        Public intCd As Integer
    End Structure
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As udtSEL
End Class
Public Class Frm部門選択
    Inherits Form
    Public Structure udtSEL
        Public blnBSEL As Boolean
        Public intCd As Integer
    End Structure
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As udtSEL
End Class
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
