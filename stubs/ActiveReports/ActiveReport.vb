' SKELETON (to be replaced): stand-in for the commercial report engine.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms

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
        Public Sub LoadLayout(ByVal t As Type, ByVal name As String)
        End Sub
        Public Function Sections(ByVal name As String) As Section
            Return Nothing
        End Function
        Public Sub Run()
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
    End Class
    Public Class PageHeader
        Inherits Section
    End Class
    Public Class GroupHeader
        Inherits Section
    End Class
    Public Class Detail
        Inherits Section
        Public Sub AddBookmark(ByVal text As String)
        End Sub
    End Class
    Public Class GroupFooter
        Inherits Section
    End Class
    Public Class PageFooter
        Inherits Section
    End Class

    Public Class Document
        Public Sub Print()
        End Sub
    End Class

    Public Class Viewer
        Inherits UserControl
        Public Document As Document
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Pdf
    Public Class PdfExport
        Public Sub Export(ByVal document As DataDynamics.ActiveReports.Document, ByVal filePath As String)
        End Sub
    End Class
End Namespace
