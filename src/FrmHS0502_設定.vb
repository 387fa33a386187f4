' SKELETON (to be replaced)
Public Class FrmHS0502_設定
    Inherits Form
End Class
