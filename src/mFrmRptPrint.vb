' SKELETON (to be replaced)
Public Class mFrmRptPrint
    Inherits Form
End Class
