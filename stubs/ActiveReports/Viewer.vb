' Stand-in viewer of the report engine: the bookmark tree (levels split on "\") beside the
' current page, with buttons for the previous and next page.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace DataDynamics.ActiveReports

    Public Class Viewer
        Inherits UserControl
        Private mDocument As Document
        Private mintPage As Integer
        Private ReadOnly mTree As New TreeView With {.Dock = DockStyle.Left, .Width = 240}
        Private ReadOnly mPanel As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.Gray}
        Private ReadOnly mPicture As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(8, 8)}
        Private ReadOnly mlblPage As New ToolStripLabel

        Public Sub New()
            Dim bar As New ToolStrip
            bar.Items.Add("◀ 前頁", Nothing, Sub() ShowPage(mintPage - 1))
            bar.Items.Add("次頁 ▶", Nothing, Sub() ShowPage(mintPage + 1))
            bar.Items.Add(mlblPage)
            mPanel.Controls.Add(mPicture)
            Controls.AddRange(New Control() {mPanel, New Splitter, mTree, bar})
            AddHandler mTree.AfterSelect, Sub(s, e) ShowPage(CInt(e.Node.Tag))
        End Sub

        Public Property Document As Document
            Get
                Return mDocument
            End Get
            Set(ByVal value As Document)
                mDocument = value
                mTree.Nodes.Clear()
                For Each bm In value.Bookmarks
                    Dim nodes As TreeNodeCollection = mTree.Nodes
                    For Each strLevel As String In bm.Key.Split("\"c)
                        Dim nd As TreeNode = If(nodes(strLevel), nodes.Add(strLevel, strLevel))
                        If nd.Tag Is Nothing Then nd.Tag = bm.Value
                        nodes = nd.Nodes
                    Next
                Next
                mTree.ExpandAll()
                ShowPage(0)
            End Set
        End Property

        Private Sub ShowPage(ByVal intPage As Integer)
            If mDocument Is Nothing OrElse intPage < 0 OrElse intPage >= mDocument.Pages.Count Then Exit Sub
            mintPage = intPage
            If mPicture.Image IsNot Nothing Then mPicture.Image.Dispose()
            mPicture.Image = mDocument.Pages(intPage).ToBitmap(96)
            mlblPage.Text = (intPage + 1) & " / " & mDocument.Pages.Count
        End Sub
    End Class

End Namespace
