Option Strict Off
Option Explicit On
Partial Class RptHS0502_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    'メモ: 以下のプロシージャは DataDynamics ActiveReports デザイナで必要です。
    'DataDynamics ActiveReports デザイナを使用して修正することができます。
    'コード エディタを使用して変更しないで下さい。
    Public Sub New()
        MyBase.New()
        Me.InitializeReport()
    End Sub

    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Private WithEvents GHEAD As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents GFoot As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter

    Public Sub InitializeReport()
        Me.LoadLayout(Me.GetType, "HS0502.RptHS0502_Out.rpx")
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GHEAD = CType(Me.Sections("GHEAD"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GFoot = CType(Me.Sections("GFoot"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        Me.Label1 = CType(Me.GHEAD.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblKYAKU = CType(Me.GHEAD.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label3 = CType(Me.GHEAD.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblSECTION = CType(Me.GHEAD.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblSHIP = CType(Me.GHEAD.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblKAISYA = CType(Me.GHEAD.Controls(5), DataDynamics.ActiveReports.Label)
        Me.Label7 = CType(Me.GHEAD.Controls(6), DataDynamics.ActiveReports.Label)
        Me.Label8 = CType(Me.GHEAD.Controls(7), DataDynamics.ActiveReports.Label)
        Me.Label9 = CType(Me.GHEAD.Controls(8), DataDynamics.ActiveReports.Label)
        Me.Label10 = CType(Me.GHEAD.Controls(9), DataDynamics.ActiveReports.Label)
        Me.Label11 = CType(Me.GHEAD.Controls(10), DataDynamics.ActiveReports.Label)
        Me.lblKAISYACD = CType(Me.GHEAD.Controls(11), DataDynamics.ActiveReports.Label)
        Me.lblSHIPCD = CType(Me.GHEAD.Controls(12), DataDynamics.ActiveReports.Label)
        Me.lblSECTIONCD = CType(Me.GHEAD.Controls(13), DataDynamics.ActiveReports.Label)
        Me.Label15 = CType(Me.GHEAD.Controls(14), DataDynamics.ActiveReports.Label)
        Me.lblSyohn = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblKOSU = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblURKIN = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblUKEI = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.Label)
        Me.Label = CType(Me.Detail.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblKNAME = CType(Me.GFoot.Controls(0), DataDynamics.ActiveReports.Label)
        Me.txtURKEI = CType(Me.GFoot.Controls(1), DataDynamics.ActiveReports.TextBox)
        Me.lblTKNAME = CType(Me.PageFooter.Controls(0), DataDynamics.ActiveReports.Label)
        Me.txtTURKEI = CType(Me.PageFooter.Controls(1), DataDynamics.ActiveReports.TextBox)
    End Sub
    Private Label1 As DataDynamics.ActiveReports.Label
    Private lblKYAKU As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private lblSECTION As DataDynamics.ActiveReports.Label
    Private lblSHIP As DataDynamics.ActiveReports.Label
    Private lblKAISYA As DataDynamics.ActiveReports.Label
    Private Label7 As DataDynamics.ActiveReports.Label
    Private Label8 As DataDynamics.ActiveReports.Label
    Private Label9 As DataDynamics.ActiveReports.Label
    Private Label10 As DataDynamics.ActiveReports.Label
    Private Label11 As DataDynamics.ActiveReports.Label
    Private lblKAISYACD As DataDynamics.ActiveReports.Label
    Private lblSHIPCD As DataDynamics.ActiveReports.Label
    Private lblSECTIONCD As DataDynamics.ActiveReports.Label
    Private Label15 As DataDynamics.ActiveReports.Label
    Private lblSyohn As DataDynamics.ActiveReports.Label
    Private lblKOSU As DataDynamics.ActiveReports.Label
    Private lblURKIN As DataDynamics.ActiveReports.Label
    Private lblUKEI As DataDynamics.ActiveReports.Label
    Private Label As DataDynamics.ActiveReports.Label
    Private lblKNAME As DataDynamics.ActiveReports.Label
    Private txtURKEI As DataDynamics.ActiveReports.TextBox
    Private lblTKNAME As DataDynamics.ActiveReports.Label
    Private txtTURKEI As DataDynamics.ActiveReports.TextBox
End Class
