' Stand-in for the commercial report engine (namespace DataDynamics.ActiveReports), written from
' its callers and no copy of it: a report reads its own simple XML layout (sections holding
' labels and text boxes, sizes in mm), Run lays the fetched records out into pages, and one
' drawing routine per page (Page.Draw, through Page.ToBitmap) serves the viewer, the printer and the PDF export.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Xml

Namespace DataDynamics.ActiveReports

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class
        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)
        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Document
        Private ReadOnly mlstSection As New List(Of Section)
        Private msngWidth, msngHeight, msngTop, msngBottom As Single
        Private mstrFont As String
        Private mPage As Page               ' 組み中のページ（Nothing = ページなし）
        Private msngY As Single             ' 次の区分の上端

        '----- レイアウト読込（type のアセンブリの埋め込みリソース name）
        Public Sub LoadLayout(ByVal t As Type, ByVal name As String)
            Dim xd As New XmlDocument
            xd.Load(t.Assembly.GetManifestResourceStream(name))
            Dim xr As XmlElement = xd.DocumentElement
            msngWidth = N(xr, "Width") : msngHeight = N(xr, "Height")
            msngTop = N(xr, "Top") : msngBottom = N(xr, "Bottom") : mstrFont = xr.GetAttribute("Font")
            For Each xs As XmlElement In xr.SelectNodes("*")
                Dim s As Section = Make(xs)
                s.Name = xs.GetAttribute("Name") : s.Height = N(xs, "Height") : s.DataField = xs.GetAttribute("DataField")
                s.NewPage = xs.GetAttribute("NewPage") = "Before"
                For Each xc As XmlElement In xs.SelectNodes("*")
                    Dim c As ARControl = Make(xc)
                    c.Text = xc.GetAttribute("Text") : c.DataField = xc.GetAttribute("DataField")
                    c.Bounds = New RectangleF(N(xc, "X"), N(xc, "Y"), N(xc, "W"), N(xc, "H"))
                    c.FontSize = N(xc, "Size", 10) : c.Bold = xc.GetAttribute("Bold") = "1"
                    c.Border = xc.GetAttribute("Border") = "1"
                    c.Align = CType("LCR".IndexOf((xc.GetAttribute("Align") & "L")(0)), StringAlignment)
                    c.Sum = xc.GetAttribute("Sum") = "Group" : c.OutputFormat = xc.GetAttribute("Format")
                    s.Controls.Add(c)
                Next
                mlstSection.Add(s)
            Next
        End Sub

        Private Shared Function Make(ByVal x As XmlElement) As Object
            Return Activator.CreateInstance(GetType(Section).Assembly.GetType("DataDynamics.ActiveReports." & x.Name))
        End Function

        Private Shared Function N(ByVal x As XmlElement, ByVal name As String, Optional ByVal def As Single = 0) As Single
            Return If(x.HasAttribute(name), CSng(Val(x.GetAttribute(name))), def)
        End Function

        Public Function Sections(ByVal name As String) As Section
            Return mlstSection.Find(Function(s) s.Name = name)
        End Function

        Private Function Find(Of T As Section)() As T
            Return CType(mlstSection.Find(Function(s) TypeOf s Is T), T)
        End Function

        '----- 実行：DataInitialize、EOF まで FetchData、グループの切れ目で フッター／ヘッダー
        Public Sub Run()
            ' Run here takes the group key from the first GroupHeader and, through Lay, the height
            ' of a PageFooter, so a layout lacking either fails with a null reference; the library
            ' also runs reports that have no group header or page footer.
            Dim grp As GroupHeader = Find(Of GroupHeader)()
            Dim blnGroup As Boolean = False
            Dim objKey As Object = Nothing
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Do
                Dim e As New FetchEventArgs
                RaiseEvent FetchData(Me, e)
                If e.EOF Then Exit Do
                Dim objNew As Object = Fields(grp.DataField).Value
                If Not blnGroup OrElse Not Equals(objNew, objKey) Then
                    If blnGroup Then GroupEnd()
                    If grp.NewPage AndAlso mPage IsNot Nothing Then PageEnd()
                    Bind()
                    Lay(grp)
                    objKey = objNew : blnGroup = True
                Else
                    Bind()
                End If
                Lay(Find(Of Detail)())
            Loop
            If blnGroup Then GroupEnd()
            If mPage IsNot Nothing Then PageEnd()
        End Sub

        ' 項目に結び付いたコントロールへ値（集計は加算）
        Private Sub Bind()
            For Each s As Section In mlstSection
                For Each c As ARControl In s.Controls
                    If c.DataField = "" Then Continue For
                    Dim v As Object = Fields(c.DataField).Value
                    If c.Sum Then c.Total += CDec(v) Else c.Text = CStr(v)
                Next
            Next
        End Sub

        ' グループの終わり：集計を出してフッターを置く
        Private Sub GroupEnd()
            Dim s As GroupFooter = Find(Of GroupFooter)()
            For Each c As ARControl In s.Controls
                If c.Sum Then c.Text = Format(c.Total, c.OutputFormat) : c.Total = 0
            Next
            Lay(s)
        End Sub

        ' 区分を Format の後にページへ置く（入らなければ改ページ）
        Private Sub Lay(ByVal s As Section)
            s.OnFormat()
            If mPage Is Nothing Then PageStart()
            If msngY + s.Height > msngHeight - msngBottom - Find(Of PageFooter)().Height Then PageEnd() : PageStart()
            mPage.Add(s, msngY)
            msngY += s.Height
            If s.Bookmark <> "" Then Document.Bookmarks.Add(New KeyValuePair(Of String, Integer)(s.Bookmark, Document.Pages.Count - 1))
            s.Bookmark = ""
        End Sub

        Private Sub PageStart()
            mPage = New Page(msngWidth, msngHeight, mstrFont)
            Document.Pages.Add(mPage)
            msngY = msngTop
            Lay(Find(Of PageHeader)())
        End Sub

        Private Sub PageEnd()
            Dim s As PageFooter = Find(Of PageFooter)()
            s.OnFormat()
            mPage.Add(s, msngHeight - msngBottom - s.Height)
            mPage = Nothing
        End Sub
    End Class

    Public Class Field
        Public Value As Object
    End Class

    Public Class FieldCollection
        Private ReadOnly mdic As New Dictionary(Of String, Field)
        Public Sub Add(ByVal name As String)
            mdic(name) = New Field
        End Sub
        Default Public ReadOnly Property Item(ByVal name As String) As Field
            Get
                Return mdic(name)
            End Get
        End Property
    End Class

    Public Class ARControl
        Public Text As String = ""
        Public Visible As Boolean = True
        Friend DataField, OutputFormat As String
        Friend Bounds As RectangleF
        Friend FontSize As Single
        Friend Bold, Border, Sum As Boolean
        Friend Align As StringAlignment
        Friend Total As Decimal
    End Class
    Public Class Label
        Inherits ARControl
    End Class
    Public Class TextBox
        Inherits ARControl
    End Class

    Public Class Section
        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Public ReadOnly Controls As New List(Of ARControl)
        Friend Height As Single
        Friend DataField As String
        Friend NewPage As Boolean
        Friend Bookmark As String = ""
        Public Name As String
        Friend Sub OnFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class
    Public Class PageHeader
        Inherits Section
    End Class
    Public Class GroupHeader
        Inherits Section
    End Class
    Public Class Detail
        Inherits Section
        ' 区分が置かれたページに付く（"\" で階層を分ける）
        Public Sub AddBookmark(ByVal text As String)
            Bookmark = text
        End Sub
    End Class
    Public Class GroupFooter
        Inherits Section
    End Class
    Public Class PageFooter
        Inherits Section
    End Class

    '----- 1 ページ：置かれたコントロールとその時の文字
    Public Class Page
        Public ReadOnly Width, Height As Single      ' mm
        Private ReadOnly mstrFont As String
        Private ReadOnly mlstItem As New List(Of Tuple(Of ARControl, Single, String))

        Friend Sub New(ByVal w As Single, ByVal h As Single, ByVal font As String)
            Width = w : Height = h : mstrFont = font
        End Sub

        Friend Sub Add(ByVal s As Section, ByVal y As Single)
            For Each c As ARControl In s.Controls
                If c.Visible Then mlstItem.Add(Tuple.Create(c, y, c.Text))
            Next
        End Sub

        ' 描画（画面・プリンター・ＰＤＦ共通。ToBitmap の画像へ、mm を画素に換算して描く）
        Private Sub Draw(ByVal g As Graphics)
            g.PageUnit = GraphicsUnit.Pixel
            g.ScaleTransform(g.DpiX / 25.4F, g.DpiY / 25.4F)
            Using sf As New StringFormat(StringFormatFlags.NoWrap), pen As New Pen(Color.Black, 0.25F)
                sf.LineAlignment = StringAlignment.Center
                For Each it In mlstItem
                    Dim c As ARControl = it.Item1
                    Dim r As RectangleF = c.Bounds
                    r.Y += it.Item2
                    If c.Border Then g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height)
                    r.Inflate(-1, 0)
                    sf.Alignment = c.Align
                    Using f As New Font(mstrFont, c.FontSize * 25.4F / 72, If(c.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.World)
                        g.DrawString(it.Item3, f, Brushes.Black, r, sf)
                    End Using
                Next
            End Using
        End Sub

        Public Function ToBitmap(ByVal sngDpi As Single) As Bitmap
            Dim bmp As New Bitmap(CInt(Width * sngDpi / 25.4F), CInt(Height * sngDpi / 25.4F))
            bmp.SetResolution(sngDpi, sngDpi)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
                Draw(g)
            End Using
            Return bmp
        End Function
    End Class

    Public Class Document
        Public ReadOnly Pages As New List(Of Page)
        Public ReadOnly Bookmarks As New List(Of KeyValuePair(Of String, Integer))   ' 見出し, ページ番号(0～)

        '----- 既定のプリンターへ印刷（ページの画像を用紙いっぱいに）
        '      Mono は既定のプリンターを起動時に一度だけ読むので、いまの CUPS の既定（lpstat -d）を使う
        Public Sub Print()
            Dim i As Integer = 0
            Using pd As New PrintDocument
                Dim strDefault As String = CupsDefault()
                If strDefault <> "" Then pd.PrinterSettings.PrinterName = strDefault
                ' Paper here is always A4 and every page image is stretched over the whole sheet,
                ' whatever size the layout gives; the library prints with the report's own page
                ' settings.
                pd.DefaultPageSettings.PaperSize = New PaperSize("A4", 827, 1169)     ' 1/100 inch
                AddHandler pd.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                             Using bmp As Bitmap = Pages(i).ToBitmap(300)
                                                 e.Graphics.DrawImage(bmp, e.PageBounds)
                                             End Using
                                             i += 1
                                             e.HasMorePages = i < Pages.Count
                                         End Sub
                pd.Print()
            End Using
        End Sub

        Private Shared Function CupsDefault() As String
            Dim psi As New Diagnostics.ProcessStartInfo("lpstat", "-d") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            psi.EnvironmentVariables("LANG") = "C"
            Using p As Diagnostics.Process = Diagnostics.Process.Start(psi)
                Dim strOut As String = p.StandardOutput.ReadToEnd().Trim()
                p.WaitForExit()
                Return If(strOut.StartsWith("system default destination:"), strOut.Substring(strOut.IndexOf(":"c) + 1).Trim(), "")
            End Using
        End Function
    End Class

End Namespace
