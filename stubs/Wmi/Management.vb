' Stand-in for WMI (System.Management), which Mono does not implement: only the members the
' program calls. The printers are the CUPS queues Mono lists; "setdefaultprinter" runs
' lpoptions -d NAME. Mono reads its default printer once a process, so the report stand-in's
' Print asks CUPS (lpstat -d) for the default of the moment.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Drawing.Printing

Namespace System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly mstrQuery As String

        ' Only "select * from win32_printer" is answered.
        Public Sub New(ByVal queryString As String)
            mstrQuery = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim list As New List(Of ManagementObject)
            If mstrQuery.ToLower().Contains("win32_printer") Then
                For Each strName As String In PrinterSettings.InstalledPrinters
                    list.Add(New ManagementObject(strName))
                Next
            End If
            Return New ManagementObjectCollection(list)
        End Function
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly mlist As List(Of ManagementObject)

        Friend Sub New(ByVal list As List(Of ManagementObject))
            mlist = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mlist.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mlist.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly mstrName As String

        Friend Sub New(ByVal strName As String)
            mstrName = strName
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                If propertyName.ToUpper() = "NAME" Then Return mstrName
                Return Nothing
            End Get
        End Property

        ' Makes this printer the default of the user's CUPS settings.
        Public Function InvokeMethod(ByVal methodName As String, ByVal inParameters As Object, ByVal options As Object) As Object
            If methodName.ToLower() <> "setdefaultprinter" Then
                Throw New NotSupportedException(methodName)
            End If
            Dim psi As New ProcessStartInfo("lpoptions", "-d """ & mstrName & """")
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            Using p As Process = Process.Start(psi)
                p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return p.ExitCode
            End Using
        End Function
    End Class

End Namespace
