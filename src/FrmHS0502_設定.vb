Imports System.Management

'------------------------------------------------------------------------------------------------
'   プリント範囲　設定　（画面定義ファイルのプリンター）
'------------------------------------------------------------------------------------------------
Public Class FrmHS0502_設定
    Inherits Form

    ''' <summary>
    ''' Dialog that lists installed printers and preselects the one saved in the print-range
    ''' screen-definition XML. On OK it writes the choice back to that file, makes the printer the
    ''' Windows default through WMI, and shows it in slot 11 of gFrmプリント範囲's header. Reading happens
    ''' in Load and writing in btnOK_Click, both with the same serializer and Shift_JIS encoding.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmHS0502.XmlData))
    ''' <summary>
    ''' Evaluated when the dialog is constructed, so gstrAPL_PATH and the form's mstr画面定義_File must
    ''' already be set.
    ''' </summary>
    Private mstrFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
    Private mXml画面定義 As mFrmHS0502.XmlData

    Private lblPrinter As New Label
    Private WithEvents lstPrinter As New ListBox
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button

    Public Sub New()
        Me.Text = "プリント範囲 設定"
        Me.ClientSize = New Size(360, 230)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        lblPrinter.SetBounds(12, 10, 336, 20)
        lblPrinter.Text = "プリンター:"
        lstPrinter.SetBounds(12, 32, 336, 148)
        btnOK.SetBounds(172, 190, 84, 28)
        btnOK.Text = "OK"
        btnCancel.SetBounds(264, 190, 84, 28)
        btnCancel.Text = "キャンセル"
        ' Cancel closes the dialog through DialogResult, without saving.
        btnCancel.DialogResult = DialogResult.Cancel
        ' btnOK has no DialogResult of its own, so Enter runs btnOK_Click and the dialog closes
        ' only when that handler sets one.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lblPrinter, lstPrinter, btnOK, btnCancel})
    End Sub

    Private Sub FrmHS0502_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' No Try here: a missing or unreadable definition file throws out of Load.
        Using sr As New IO.StreamReader(mstrFile, Shift_JIS)
            mXml画面定義 = CType(serializer.Deserialize(sr), mFrmHS0502.XmlData)
        End Using
        For Each strName As String In Printing.PrinterSettings.InstalledPrinters
            lstPrinter.Items.Add(strName)
        Next
        ' If the saved printer is not installed, nothing is selected and OK does nothing until one
        ' is picked.
        lstPrinter.SelectedItem = mXml画面定義.Xmlプリンター
    End Sub

    '------------------------------------------------------------------------------------------------
    '   ＯＫ　定義ファイルへ保存し、既定のプリンターにしてヘッダーに表示
    '------------------------------------------------------------------------------------------------
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Without a selection, the dialog stays open and nothing is saved.
        If lstPrinter.SelectedItem Is Nothing Then Exit Sub
        mXml画面定義.Xmlプリンター = CStr(lstPrinter.SelectedItem)
        Using sw As New IO.StreamWriter(mstrFile, False, Shift_JIS)
            serializer.Serialize(sw, mXml画面定義)
        End Using
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' Win32_Printer lists the printers. SetDefaultPrinter runs only on an exact name match, so
        ' with no match the Windows default is left unchanged.
        For Each mo As ManagementObject In New ManagementObjectSearcher("select * from win32_printer").Get()
            If CStr(mo("NAME")) = gstrPrinterNm Then
                mo.InvokeMethod("setdefaultprinter", Nothing, Nothing)
            End If
        Next

        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()
        ' Setting DialogResult closes the modal dialog with OK.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
