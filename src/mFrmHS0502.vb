' Runs a sales-slip printing screen. At load it opens or adopts the database connection and shares
' it with the lookup objects and subforms. It then reads the Shift_JIS XML screen definition, or
' writes a default one if the file is missing, and parses its comma strings into the global item,
' checkbox, radio and report-header arrays. Shown configures the range-entry form and runs it
' modally, and this form closes as soon as that dialog returns. Function keys on that form arrive
' in gFrmプリント範囲_Out, which checks the range form's error flag, fetches sale lines through the
' monitor-detail form, fills gdtbMain with cached product and customer names, sorts it and numbers
' slip pages before preview, print, PDF or CSV output. The default printer is switched to the
' configured one on load and restored on close.
Imports System.Management

Partial Public Class mFrmHS0502

#Region "initial - セッティング"
    ''' <summary>
    ''' Relative path that subXml_画面定義_Read appends to the application start folder. The leading
    ''' backslash is needed because Application.StartupPath has no trailing separator. Shown also
    ''' hands this value to the range form.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\HS0502_売上伝票印刷.xml"
    ''' <summary>
    ''' Full path built at read time and reused by subXML_NoFile when it writes the default
    ''' definition. It must therefore be assigned before subXML_NoFile runs, which subXml_画面定義_Read
    ''' guarantees by setting it first.
    ''' </summary>
    Private mstrXml画面定義_File As String

    ' shift JISコード取得
    Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    '画面項目情報格納変数
    Public mXml画面定義 As XmlData = New XmlData
    ' シリアライズの作成
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmHS0502.XmlData))

    '帳票データーのレコード件数
    Private mdecRec_Cnt As Decimal = 0D
    Private mdecRec_Cnt_M As Decimal = 0D
    Private mdecRec_Cnt_T As Decimal = 0D     'デバック用 2013/10/29

    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer                    'インクリメントのキャンセルフラグ

    ''' <summary>
    ''' Filled from Command() in Load before the definition is read, because subXml_to_項目Data splits
    ''' it on commas into gudtCommandData. Reading the definition first would split an empty string.
    ''' </summary>
    Private mstrCommand As String               ' コマンドライン
    ''' <summary>
    ''' Index of the last field that raised the range form's Got event. gFrmプリント範囲_Got runs its body
    ''' only when focus moves to a different index, so repeated Got events on the same field are
    ''' ignored. It starts at 0.
    ''' </summary>
    Private mintBakGot_e As Integer             'フォーカスの１世代前保持
    ''' <summary>
    ''' True only when Load opened the connection itself. FormClosed closes the connection only in
    ''' that case, so a connection that was already open when Load ran is left open for whoever
    ''' opened it.
    ''' </summary>
    Private mblnDBOpen As Boolean                 ' DB Open Flag
    Private mblnBumonFree_Get As Boolean  '部門自由取得フラグ
    Private mblnMakerFree_Get As Boolean  '仕入先自由取得フラグ
    Private mblnkisetFree_Get As Boolean  '季節自由取得フラグ

    ' プリンタ関連
    Private DPrint As New System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Captured when the form is constructed, before Load changes the system default printer, so
    ''' FormClosed can put the original default back. A new PrintDocument starts with the default
    ''' printer's settings, which is why its PrinterName holds the default at this point.
    ''' </summary>
    Private DefPrintName As String = DPrint.PrinterSettings.PrinterName
    ''' <summary>
    ''' WMI query over every installed printer.
    ''' </summary>
    Private mos As New ManagementObjectSearcher("select * from win32_printer")
    ''' <summary>
    ''' The printer collection is fetched once at construction and enumerated again in both Load and
    ''' FormClosed, so a printer installed while the form is open is not seen by either loop.
    ''' </summary>
    Private moc As ManagementObjectCollection = mos.Get()
    Private mo As ManagementObject

#End Region

#Region " メイン処理 "

    ''' <summary>
    ''' The Windows Forms UI thread needs a single-threaded apartment for its COM-based dialogs and
    ''' controls.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()

        ' Blocks until this form closes. All real work happens in the Load and Shown handlers and
        ' in the range-form events they attach.
        Application.Run(New mFrmHS0502())

    End Sub

    '------------------------------------------------------------------------------------------------
    '   FrmHS0502　クローズ
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub mFrmHS0502_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' デフォルトのプリンタ名に戻す処理
        For Each mo In moc
            ' Compares each installed printer's NAME with the default captured at construction and
            ' calls the WMI method setdefaultprinter on the match. This undoes the switch to the
            ' configured printer made at the end of Load. If no name matches, the default is left
            ' unchanged.
            If CStr(mo("NAME")) = DefPrintName Then
                mo.InvokeMethod("setdefaultprinter", Nothing, Nothing)
            End If
        Next

        ' Writes the session's operator, operator level and last CSV folder back into the shared
        ' settings before psb共通終了 runs. This lets values changed during the run, such as the
        ' operator copied back on F1 or the folder saved after a successful CSV write, reach the
        ' shutdown routine. For example, operator 12 is stored as "00012" and level 3 as "3".
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        ' The shared shutdown routine runs before the connection is closed, so it can still use
        ' the connection if it needs it.
        gobjCommDB.psb共通終了()
        ' Closes the connection only if Load opened it (see mblnDBOpen).
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' Drops every global object and subform reference. Anything that touches these after
        ' FormClosed, including another form in the same process, finds them Nothing.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjKyaku = Nothing
        gFrmMs_Get = Nothing
        gFrmモニター明細 = Nothing
        gFrmプリント範囲 = Nothing

    End Sub

    '------------------------------------------------------------------------------------------------
    '   FrmHS0502　ロード
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub mFrmHS0502_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Version text shown in header-panel slot 2 by Shown.
        gstrVER = "Ver " & Me.ProductVersion
        ' アプリケーションのパス
        gstrAPL_PATH = Application.StartupPath()

        'DBオープン 
        '---------------------------------------------------------------------------------------------
        gobjCommDB.mstrPATH = gstrAPL_PATH

        ' pfc共通開始 loads the shared settings that the Xml初期設定 reads below depend on. On failure,
        ' End stops the process at once, without the close handler running, so the printer switch
        ' and the operator write-back are both skipped.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            '異常終了
            MsgBox("プログラム開始できませんでした。強制終了いたします。")                 '==IN
            End
        End If

        '---------------------------------------------------------------------------------------------
        If mcnnMate.State = ConnectionState.Closed Then
            ' If this form's connection is still closed, the common object opens one and this form
            ' adopts it and records ownership. Otherwise the existing connection is pushed into
            ' the common object and ownership stays elsewhere. The End on failure again skips
            ' FormClosed.
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")                 '==IN
                End
            End If
            ' Adopts the connection the common object just opened.
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            ' The connection was already open, so the common object is pointed at it instead.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every lookup object and subform gets the same connection. This must come after the
        ' branch above, because only then does gobjCommDB.mcnnMate hold a live connection.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKyaku.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmモニター明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' The lookup objects and the range form also receive the common DB object itself, which
        ' gives them access to the shared message and CSV helpers.
        gobjTenpo.mobjcommDB = gobjCommDB         '共通DBクラスの設定 2008/08/18
        gobjBumon.mobjcommDB = gobjCommDB         '共通DBクラスの設定 2008/08/18

        gobjTanto.mobjcommDB = gobjCommDB         '共通DBクラスの設定 2008/08/18

        gobjSyohn.mobjcommDB = gobjCommDB         '共通DBクラスの設定 2008/08/18
        gobjKyaku.mobjcommDB = gobjCommDB         '共通DBクラスの設定 2008/08/18
        gFrmプリント範囲.gobjCommDB = gobjCommDB

        ' The database date and time are copied into the start globals here. Further down in Load
        ' these are replaced by values from the local clock.
        gobjCommDB.pfcGetSysdate()

        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' 共通項目取得
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        ' Copies the shared settings into globals used across the program. Of these, only the
        ' operator, operator level and last CSV folder are written back in FormClosed.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        ' Command() returns only the argument text after the program name. An empty command line
        ' gives an empty string, which later leaves command slot 1 empty and the processing type
        ' 0.
        mstrCommand = Command()

        ' Xmlファイルの読込み
        Call subXml_画面定義_Read()
        ' The rest of Load needs the parsed item data and gstrPrinterNm, both of which come from
        ' the definition. The read closes the form when the file can't be deserialized or parsed,
        ' so Load stops here.
        If Me.IsDisposed Then Exit Sub               '定義ファイルが読めず閉じた
        ' 日付管理クラス設定
        gobjSystm.subシステム_Clear_All()
        ' Record 0 must carry the company code before fncシステム_get runs. The values read back from
        ' record 0 supply the fiscal-period start, closing day, company address, name and phone.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        ' The two address lines are trimmed and joined with no separator between them.
        gstrSysADDR = gobjSystm.mudtSYSTM(0).mstrADDR1.Trim & gobjSystm.mudtSYSTM(0).mstrADDR2.Trim
        gstrSysNM = gobjSystm.mudtSYSTM(0).mstrNM
        gstrSysTel = gobjSystm.mudtSYSTM(0).mstrTEL

        ' The date-management object is configured with the week-start day from settings and the
        ' period start and closing day just read.
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        'システム日付取得
        gintSTART_Date = Format(Now, "yyyyMMdd")
        ' Format turns the current time into text that is then stored as an Integer, so 09:05:07
        ' becomes "090507" and then 90507. The date is handled the same way, and Disp_New_Go later
        ' reformats it with slashes.
        gintSTART_Time = Format(Now, "HHmmss")

        ' Defines the columns of the working table and the two name caches. Each Set routine adds
        ' columns, so they can run only once per form instance or Columns.Add would meet duplicate
        ' names.
        Call subMainDataTable_Set()
        Call subSyohn_HDataTable_Set()
        Call subKyaku_HDataTable_Set()

        ' The caches start empty, so each product and customer is fetched from its master the
        ' first time it appears.
        gdtbSyohn_H.Clear()
        gdtbKyaku_H.Clear()

        ' デフォルトのプリンタ名が印字する為のプリンタに変更処理
        For Each mo In moc
            ' gstrPrinterNm comes from the definition's printer field, which subXml_to_項目Data
            ' copies. Only an installed printer with exactly that name becomes the default. If
            ' none matches, the current default is kept and the close handler still restores
            ' DefPrintName.
            If CStr(mo("NAME")) = gstrPrinterNm Then
                mo.InvokeMethod("setdefaultprinter", Nothing, Nothing)
            End If
        Next

    End Sub

    '------------------------------------------------------------------------------------------------
    '   FrmHS0502　表示
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub FrmHS0502_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim wf As Frmプリント範囲.mFrmプリント範囲

        ' Load may already have closed the form because the definition was unreadable, and none of
        ' the range-form setup below may run then.
        If Me.IsDisposed Then Exit Sub               'Mono は Load で閉じても Shown を起こす
        '---------------------------------------------------------------------------------------------
        wf = gFrmプリント範囲
        ' イベント追加
        AddHandler wf.Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
        ' The range form raises these events back into this form. They are attached once per
        ' Shown, before ShowDialog, so every key, focus and text change on that form reaches the
        ' handlers in this file.
        AddHandler wf.Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
        AddHandler wf.Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
        AddHandler wf.Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
        AddHandler wf.Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
        AddHandler wf.Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
        AddHandler wf.Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
        AddHandler wf.Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
        AddHandler wf.Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
        AddHandler wf.Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
        AddHandler wf.Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
        AddHandler wf.Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

        ' The range form receives the same definition file name.
        wf.mstr画面定義_File = mstr画面定義_File

        'Command項目設定
        ReDim wf.gudtCommandData(gudtCommandData.Length)
        ' The ReDim is followed by an assignment of the array itself. Arrays are references, so
        ' the range form ends up sharing the very same arrays as the globals, and later writes
        ' through either name, such as the checkbox defaults set further down, change both.
        wf.gudtCommandData = gudtCommandData
        'チェック項目設定
        ReDim wf.gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
        wf.gudtチェックボックス項目Data = gudtチェックボックス項目Data

        'ラジオボタン項目設定
        ReDim wf.gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
        wf.gudtラジオボックス項目Data = gudtラジオボックス項目Data

        ReDim wf.gudt項目Data(gudt項目Data.Length)
        wf.gudt項目Data = gudt項目Data           '項目設定

        ' Item 0's Memo1 (field 17 of the title row) is the report title. The window caption is
        ' the program ID followed by the title with both full-width and half-width spaces removed,
        ' so a title "売上 伝票" yields "売上伝票" after the ID.
        gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
        wf.Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

        ' Header panel: slots 0 to 8 get the title, name, version and labelled store, terminal and
        ' operator numbers. Format "####0" prints 0 as "0" and 123 as "123".
        wf.CntHP.mcntHP_Init()

        wf.CntHP.mcntHP_NAME(0) = gHeaderTitle   'プログラム名
        wf.CntHP.mcntHP_NAME(1) = gstrName       'プログラム名
        wf.CntHP.mcntHP_NAME(2) = gstrVER        'バージョン
        wf.CntHP.mcntHP_NAME(3) = "店舗番号:"
        wf.CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
        wf.CntHP.mcntHP_NAME(5) = "端末番号:"
        wf.CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
        wf.CntHP.mcntHP_NAME(7) = "担当者:"
        wf.CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

        ' Slot 11 is filled only when the definition names a printer. A blank or all-space value
        ' leaves whatever mcntHP_Init put there.
        If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then    'プリンターの設定
            wf.CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
        End If

        wf.CntHP.mcntHP_Disp()

        ' ファンクション --------------------
        wf.CntFP.mcntFP_Init()
        ' Function-key table indexed by key number: FUNC is the enabled flag, L_NAME the key
        ' label, B_NAME the caption, and the two colours the background and text. Keys not set
        ' here keep the values from mcntFP_Init.
        wf.CntFP.mcntFPintF_FUNC(0) = True
        wf.CntFP.mcntFPintF_FUNC(1) = True
        wf.CntFP.mcntFPstrL_NAME(1) = "F1"
        wf.CntFP.mcntFPstrB_NAME(1) = "終了"
        wf.CntFP.mcntFPcolBColor(1) = Color.LightCoral
        wf.CntFP.mcntFPcolFColor(1) = Color.Black
        wf.CntFP.mcntFPintF_FUNC(3) = False
        wf.CntFP.mcntFPstrL_NAME(3) = "F3"
        wf.CntFP.mcntFPstrB_NAME(3) = "中止"
        wf.CntFP.mcntFPcolBColor(3) = Color.LightPink
        wf.CntFP.mcntFPcolFColor(3) = Color.Red
        'F5 表示キー設定
        wf.CntFP.mcntFPintF_FUNC(5) = True
        wf.CntFP.mcntFPstrL_NAME(5) = "F5"
        wf.CntFP.mcntFPstrB_NAME(5) = "表示"
        wf.CntFP.mcntFPcolBColor(5) = gcolB表示
        wf.CntFP.mcntFPcolFColor(5) = gcolF表示
        'F6 即印字キー設定
        wf.CntFP.mcntFPintF_FUNC(6) = True
        wf.CntFP.mcntFPstrL_NAME(6) = "F6"
        wf.CntFP.mcntFPstrB_NAME(6) = "即印字"
        wf.CntFP.mcntFPcolBColor(6) = gcolB即印字
        wf.CntFP.mcntFPcolFColor(6) = gcolF即印字
        'F7 ＰＤＦキー設定
        wf.CntFP.mcntFPintF_FUNC(7) = True
        wf.CntFP.mcntFPstrL_NAME(7) = "F7"
        wf.CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
        wf.CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
        wf.CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
        'F8 ＣＳＶ
        wf.CntFP.mcntFPintF_FUNC(8) = True
        wf.CntFP.mcntFPstrL_NAME(8) = "F8"
        wf.CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
        wf.CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
        wf.CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ
        'F9   再分析
        wf.CntFP.mcntFPintF_FUNC(9) = False
        wf.CntFP.mcntFPstrL_NAME(9) = "F9"
        wf.CntFP.mcntFPstrB_NAME(9) = "再分析"
        wf.CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
        wf.CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ
        'F12 実行キー設定
        wf.CntFP.mcntFPintF_FUNC(12) = False
        wf.CntFP.mcntFPstrL_NAME(12) = "F12"
        wf.CntFP.mcntFPstrB_NAME(12) = "実行"
        wf.CntFP.mcntFPcolBColor(12) = Color.White
        wf.CntFP.mcntFPcolFColor(12) = Color.Black
        'F13 担当者 2013/10/15
        wf.CntFP.mcntFPintF_FUNC(13) = False
        wf.CntFP.mcntFPstrL_NAME(13) = "F1 "
        wf.CntFP.mcntFPstrB_NAME(13) = "担当者"
        wf.CntFP.mcntFPcolBColor(13) = Color.LightGray
        wf.CntFP.mcntFPcolFColor(13) = Color.Black
        'F17 設定キー設定
        wf.CntFP.mcntFPintF_FUNC(17) = False
        wf.CntFP.mcntFPstrL_NAME(17) = "F5 "
        wf.CntFP.mcntFPstrB_NAME(17) = "設定"
        wf.CntFP.mcntFPcolBColor(17) = Color.LightGray
        wf.CntFP.mcntFPcolFColor(17) = Color.Black
        Dim intKey As Integer
        ' Copies all 24 enabled flags into the form's Fkey array so the first display matches the
        ' table above.
        For intKey = 1 To 24
            wf.Fkey(intKey) = wf.CntFP.mcntFPintF_FUNC(intKey)
        Next

        ' Mode 1 redraws the key panel. Elsewhere in this file, mode 5 follows a message change
        ' and mode 6 follows a progress-bar change.
        wf.CntFP.cntsubFP_Disp(1)

        ' Cleared so the first focus-lost event on the range form is handled, not skipped.
        wf.mblnChk_Cancel = False

        wf.CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
        wf.CntHP.mcntHP_Disp()   '是正要望 255
        ' These assignments override the FUNC flags set above: F3, F13 and F17 become enabled and
        ' F12 stays disabled. subFkey_Function then applies the final Fkey state.
        wf.Fkey(1) = True             '終了キー
        wf.Fkey(3) = True             '中止キー
        wf.Fkey(5) = True             '表示キー
        wf.Fkey(6) = True             '即印字キー
        wf.Fkey(7) = True             '印刷キー
        wf.Fkey(8) = True

        wf.Fkey(12) = False           '実行キー
        wf.Fkey(13) = True            '担当者キー 2013/10/15
        wf.Fkey(17) = True            '設定
        wf.subFkey_Function()

        ' Derives the processing type from the first command-line argument before the dialog
        ' opens.
        Call subCommand_処理()

        ' Both boxes of checkbox group 1 start checked. Because the arrays are shared, the global
        ' checkbox data changes too.
        wf.gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
        wf.gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True
        wf.gblnSNAME_Home_get = True
        ' Blocks until the range form closes. Every preview, print, PDF and CSV run happens inside
        ' this call, through the Out event handled by gFrmプリント範囲_Out.
        gFrmプリント範囲.ShowDialog()
        gFrmプリント範囲.Dispose()

        ' 戻る場合はクローズのみ
        Me.Enabled = True             'Mono は無効なフォームを閉じないため
        ' Once the range form is gone there is nothing left to show, so this form closes, which
        ' triggers FormClosed and ends Application.Run.
        Me.Close()
        wf = Nothing

    End Sub

    ''------------------------------------------------------------------------------------------------
    ''   基幹システムのコマンドより起動を行う
    ''------------------------------------------------------------------------------------------------
    Private Sub subCommand_処理()

        ' An empty first argument gives type 0. Otherwise Val reads the leading number, so "3"
        ' gives 3, "3,x" never occurs here because slots come from a comma split, and "abc" gives
        ' 0.
        If gudtCommandData(1).mstrConnand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = Val(gudtCommandData(1).mstrConnand)
        End If
    End Sub

#End Region

#Region "Xml"

    '------------------------------------------------------------------------------------------------
    '   Xml 処理
    '------------------------------------------------------------------------------------------------
    Private Sub subXml_画面定義_Read()

        ' Start folder plus the relative definition path. This must be set before either branch
        ' below, because subXML_NoFile writes to this path.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        ' Xml画面定義が存在しない場合の処理
        If IO.File.Exists(mstrXml画面定義_File) = True Then

            ' Read as Shift_JIS, the same encoding subXML_NoFile uses to write, so Japanese labels
            ' round-trip.
            Dim sr As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)

            Try
                ' デシリアライズする
                Me.mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()

                subXml_to_項目Data()

            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)                       ''==IN
                    End If
                End With
                ' The reader is closed here too, because an exception skipped the Close in the Try
                ' block.
                sr.Close()  'ファイルを閉じる
                Me.Enabled = True             'Mono は無効なフォームを閉じないため
                ' The close is noticed by Load through IsDisposed, and by Shown's guard.
                Me.Close() 'フォームの終了

            End Try

        Else
            ''//-----------------------------------------------------------------------------------
            ''// Xmlがない場合はカレントディレクトリーの所にファイルを作成する
            ''//-----------------------------------------------------------------------------------
            subXML_NoFile()

            ' The freshly written defaults are parsed exactly like a file that was read. No reread
            ' happens, because mXml画面定義 already holds the same values.
            subXml_to_項目Data()

        End If


    End Sub

    '------------------------------------------------------------------------------------------------
    '   Xml 処理
    '------------------------------------------------------------------------------------------------
    Private Sub subXML_NoFile()

        ' Each item row is a comma list: index 0 is a placeholder and indexes 1 to 18 are read by
        ' sub各項目定義変換処理 in this order: name, flag, key, X, Y, index, tab stop, home, order, note
        ' flag, note text, to-text flag, range from, range to, max bytes, copy flag, memo 1, memo
        ' 2. This header row names those columns and is stored in the file, but it is never
        ' parsed.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' The title row's field 17 becomes gHeaderTitle, which is used for the caption and for the
        ' CSV and PDF file names.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,売上伝票印字                                               ,                  ,"
        ' Worked example, tracing the store row through sub各項目定義変換処理: "0001" gives flag 1, so the
        ' to-text field "000000001" is kept as 1. Position "0220","0110" gives X 220 and Y 110.
        ' The range is 0 to 99999 and the maximum is 5 bytes.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0220,0110,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,日付範囲*:     ,0001,001,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000088888888,0000000010,00000001,基準日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0200,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0000,006,0220,0250,0000,0000,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0300,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,顧客*:       ,0001,012,0220,0370,0006,0001,0022,00001,0000,得意先　              ,000000001,0000000000001,0000000099999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,ランク設定 :   ,0000,019,0220,0480,0000,0000,0999,00001,0001,　　                  ,000000001,0000000000070,0000000000090,0000000002,00000000,ＡＢランクの累積構成比を設定してください。　             　　　,                  ,"
        ' This row's range-from field is -100, so the range for this item can start below zero.
        mXml画面定義.Xmlレポート = "Dummy,対象在庫 : ,0000,015,0220,0400,0000,0000,0999,00001,0000,対象在庫　　          ,000000001,         -100,0000000099999,0000000005,00000000,対象在庫数を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Row 16 is the one sub各項目定義変換処理 keeps as text. Its range-from is the blank field as
        ' written and its range-to is the trimmed letter string, not numbers.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,会社*:   　　,0001,021,0220,0220,0003,0001,1391,00001,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,船名*:   　　,0001,021,0220,0270,0004,0001,1392,00001,0000,船名　                ,000000001,0000000000000,0000000009999,0000000004,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,部署*:     　　,0001,021,0220,0320,0005,0001,1393,00001,0000,部署　　              ,000000001,0000000000000,0000000009999,0000000004,00000001,部署番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0215,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        ' Checkbox layout: field 1 is the group flag, 2 the group name, 3 and 4 the group
        ' position, 5 and 6 its size, then eight groups of four fields (enabled, X, Y, label) at
        ' indexes 7 to 38. CBool("1") gives True and CBool("0") gives False.
        mXml画面定義.Xmlチェック1 = "Dummy,0,プリント店舗,220,500,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        ' The radio rows follow the checkbox layout. The full-width space before Dummy sits in
        ' index 0, which is never read.
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,縦軸項目　　,820,100,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        ' Report header rows: indexes 1 to 30 become HeaderNm1 to HeaderNm30. Empty fields between
        ' commas give empty header names. A row needs at least 31 comma-separated parts to be
        ' parsed.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,店舗,店舗名称,順位,商品,メーカー,メーカー名称,商品名称,分類,部門,希望価,実績,4週前,３週前,2週前,１週前,今週,現在庫,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,アイテム区分,,売上,粗利,売上,粗利,売上,粗利,売上,粗利,売上,粗利,売上,粗利,売上,粗利,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,ｱｲﾃﾑ,ｱｲﾃﾑ名称,ﾌﾞﾗﾝﾄﾞ,ﾌﾞﾗﾝﾄﾞ名称,分類小計,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' This printer name is what Load later tries to make the system default.
        mXml画面定義.Xmlプリンター = "EPSON ESC/P 2001"

        ' False overwrites any existing file. The INI folder under the start folder must already
        ' exist, otherwise the StreamWriter constructor throws, and nothing in this method catches
        ' it.
        Dim sw As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        ' XmlSerializer writes each public field of XmlData as an element named after the field,
        ' in declaration order.
        serializer.Serialize(sw, mXml画面定義)

        sw.Close()

    End Sub

    '------------------------------------------------------------------------------------------------
    '   Xml 項目定義設定
    '------------------------------------------------------------------------------------------------
    Private Sub subXml_to_項目Data()

        Dim strbuf() As String

        ' ホーム設定
        gudt項目Data(0).mintHome = 14

        ' Items 0 to 23 follow a fixed order of definition fields. The range form relies on these
        ' indexes, for example item 1 for the store flag in Disp_New_Go and item 16 for the
        ' text-valued range.
        strbuf = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strbuf, 0)
        strbuf = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strbuf, 1)
        strbuf = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strbuf, 2)
        strbuf = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strbuf, 3)
        strbuf = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strbuf, 4)
        strbuf = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strbuf, 5)
        strbuf = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strbuf, 6)
        strbuf = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strbuf, 7)

        strbuf = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strbuf, 8)
        strbuf = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strbuf, 9)
        strbuf = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strbuf, 10)
        strbuf = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strbuf, 11)
        strbuf = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strbuf, 12)
        strbuf = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strbuf, 13)
        strbuf = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strbuf, 14)
        strbuf = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strbuf, 15)

        strbuf = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strbuf, 16)
        strbuf = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strbuf, 17)
        strbuf = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strbuf, 18)
        strbuf = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strbuf, 19)

        strbuf = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strbuf, 20)
        strbuf = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strbuf, 21)
        strbuf = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strbuf, 22)
        strbuf = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strbuf, 23)

        ' Checkbox and radio groups use slots 1 and up, matching the index that Shown sets on
        ' checkbox group 1.
        strbuf = Split(mXml画面定義.Xmlチェック1, ",")

        Call subチェックボックス定義変換処理(strbuf, 1)

        strbuf = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strbuf, 2)

        strbuf = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strbuf, 1)
        strbuf = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strbuf, 2)
        strbuf = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strbuf, 3)

        strbuf = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strbuf, 1)
        strbuf = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strbuf, 2)
        strbuf = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strbuf, 3)
        strbuf = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strbuf, 4)

        ' Load uses this name to pick the default printer.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' Splits the command-line text and stores up to five parts in gudtCommandData, which Shown
        ' then shares with the range form.
        strbuf = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strbuf)

    End Sub

    '------------------------------------------------------------------------------------------------
    '   Xmlファィル内容をチェックボックス項目に移し変える
    '
    '   In  : strData      Xmlから読込んだ値
    '         intI         チェックボックス項目番号
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Each numeric field is converted from text by an implicit conversion, so leading zeros
        ' are dropped ("0220" gives 220). A non-numeric value throws, and when the definition came
        ' from a file the read method's Catch handles it.
        gudtチェックボックス項目Data(intI).mintFlag = strData(1)                 'Ａフラグ
        gudtチェックボックス項目Data(intI).mstrGbxNm = strData(2)                 'groupbox名
        gudtチェックボックス項目Data(intI).mintLocationX = strData(3)             'groupbox位置X
        gudtチェックボックス項目Data(intI).mintLocationY = strData(4)             'groupbox位置Y

        gudtチェックボックス項目Data(intI).mintSizeWidth = strData(5)            'チェックボックス幅
        gudtチェックボックス項目Data(intI).mintSizeHeight = strData(6)           'チェックボックス高さ

        gudtチェックボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))     'チェック１Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm1_X = strData(8)              'チェック１位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm1_Y = strData(9)              'チェック１位置Ｙ
        ' Labels are trimmed because the definition pads them with spaces to keep the columns
        ' aligned.
        gudtチェックボックス項目Data(intI).mstrchkNm1 = strData(10).Trim()       'チェック１ラベル名

        gudtチェックボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))     'チェック2Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm2_X = strData(12)              'チェック2位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm2_Y = strData(13)              'チェック2位置Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm2 = strData(14).Trim()         'チェック2ラベル名

        gudtチェックボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))     'チェック3Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm3_X = strData(16)              'チェック3位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm3_Y = strData(17)              'チェック3位置Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm3 = strData(18).Trim()         'チェック3ラベル名

        gudtチェックボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))     'チェック4Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm4_X = strData(20)              'チェック4位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm4_Y = strData(21)              'チェック4位置Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm4 = strData(22).Trim()         'チェック4ラベル名

        gudtチェックボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))     'チェック5Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm5_X = strData(24)              'チェック5位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm5_Y = strData(25)              'チェック5位置Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm5 = strData(26).Trim()         'チェック5ラベル名

        gudtチェックボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))     'チェック6Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm6_X = strData(28)              'チェック6位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm6_Y = strData(29)              'チェック6位置Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm6 = strData(30).Trim()         'チェック6ラベル名

        gudtチェックボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))     'チェック7Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm7_X = strData(32)              'チェック7位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm7_Y = strData(33)              'チェック7位置Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm7 = strData(34).Trim()         'チェック7ラベル名

        gudtチェックボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))     'チェック8Ａフラグ
        gudtチェックボックス項目Data(intI).mintchkNm8_X = strData(36)              'チェック8位置Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm8_Y = strData(37)              'チェック8位置Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm8 = strData(38).Trim()         'チェック8ラベル名

    End Sub
    '------------------------------------------------------------------------------------------------
    '   Xmlファィル内容をラジオボックス項目に移し変える
    '
    '   In  : strData      Xmlから読込んだ値
    '         intI         ラジオボックス項目番号
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Same field layout as subチェックボックス定義変換処理, stored in the radio-group array instead.
        gudtラジオボックス項目Data(intI).mintFlag = strData(1)                 'Ａフラグ
        gudtラジオボックス項目Data(intI).mstrGbxNm = strData(2)                 'groupbox名
        gudtラジオボックス項目Data(intI).mintLocationX = strData(3)             'groupbox位置X
        gudtラジオボックス項目Data(intI).mintLocationY = strData(4)             'groupbox位置Y

        gudtラジオボックス項目Data(intI).mintSizeWidth = strData(5)            'ラジオボックス幅
        gudtラジオボックス項目Data(intI).mintSizeHeight = strData(6)           'ラジオボックス高さ

        gudtラジオボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))     'ラジオボックス１Ａフラグ
        gudtラジオボックス項目Data(intI).mintchkNm1_X = strData(8)              'ラジオボックス１位置Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm1_Y = strData(9)              'ラジオボックス１位置Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm1 = strData(10).Trim         'ラジオボックス１ラベル名

        gudtラジオボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))
        gudtラジオボックス項目Data(intI).mintchkNm2_X = strData(12)
        gudtラジオボックス項目Data(intI).mintchkNm2_Y = strData(13)
        gudtラジオボックス項目Data(intI).mstrchkNm2 = strData(14).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))
        gudtラジオボックス項目Data(intI).mintchkNm3_X = strData(16)
        gudtラジオボックス項目Data(intI).mintchkNm3_Y = strData(17)
        gudtラジオボックス項目Data(intI).mstrchkNm3 = strData(18).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))
        gudtラジオボックス項目Data(intI).mintchkNm4_X = strData(20)
        gudtラジオボックス項目Data(intI).mintchkNm4_Y = strData(21)
        gudtラジオボックス項目Data(intI).mstrchkNm4 = strData(22).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))
        gudtラジオボックス項目Data(intI).mintchkNm5_X = strData(24)
        gudtラジオボックス項目Data(intI).mintchkNm5_Y = strData(25)
        gudtラジオボックス項目Data(intI).mstrchkNm5 = strData(26).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))
        gudtラジオボックス項目Data(intI).mintchkNm6_X = strData(28)
        gudtラジオボックス項目Data(intI).mintchkNm6_Y = strData(29)
        gudtラジオボックス項目Data(intI).mstrchkNm6 = strData(30).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))
        gudtラジオボックス項目Data(intI).mintchkNm7_X = strData(32)
        gudtラジオボックス項目Data(intI).mintchkNm7_Y = strData(33)
        gudtラジオボックス項目Data(intI).mstrchkNm7 = strData(34).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))
        gudtラジオボックス項目Data(intI).mintchkNm8_X = strData(36)
        gudtラジオボックス項目Data(intI).mintchkNm8_Y = strData(37)
        gudtラジオボックス項目Data(intI).mstrchkNm8 = strData(38).Trim

    End Sub

    '------------------------------------------------------------------------------------------------
    '   Xmlファィル内容を項目に移し変える
    '
    '   In  : strData      Xmlから読込んだ値
    '         intI        項目番号
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' The name is stored untrimmed, so any padding written in the definition, such as trailing
        ' spaces after the colon, reaches the range form as-is.
        gudt項目Data(intI).mstrName = strData(1)
        gudt項目Data(intI).mintFlag = strData(2)
        gudt項目Data(intI).mintKey = strData(3)
        gudt項目Data(intI).mintPosX = strData(4)
        gudt項目Data(intI).mintPosY = strData(5)
        gudt項目Data(intI).mintIndex = strData(6)
        gudt項目Data(intI).mintTabStop = strData(7)
        gudt項目Data(intI).mintHome = strData(8)
        gudt項目Data(intI).mintOrder = strData(9)
        gudt項目Data(intI).mintNoteFlag = strData(10)
        gudt項目Data(intI).mstrNoteContents = strData(11)

        ' The to-text flag is honoured only for items whose flag is 1. For the default rows, the
        ' store row (flag "0001") keeps 1, while the year-month row (flag "0000") gets 0 even
        ' though its field says 1.
        If gudt項目Data(intI).mintFlag = 1 Then
            gudt項目Data(intI).mintToTxtFlag = strData(12)
        Else
            gudt項目Data(intI).mintToTxtFlag = 0
        End If


        ' Item 16 holds a text range, so its bounds go into the string fields. Every other item
        ' converts fields 13 and 14 to Long, which needs them to be numeric.
        If intI = 16 Then
            gudt項目Data(intI).mstrInitFrom = strData(13)
            gudt項目Data(intI).mstrInitTo = strData(14).Trim()
        Else
            gudt項目Data(intI).mlngInitFrom = strData(13)
            gudt項目Data(intI).mlngInitTo = strData(14)
        End If


        gudt項目Data(intI).mintNnsMaxByte = strData(15)
        gudt項目Data(intI).mintCopyFlag = strData(16)

        ' Item 0's Memo1 becomes the report title in Shown, and each item's Memo1 holds the prompt
        ' text written in the definition.
        gudt項目Data(intI).mstrMemo1 = strData(17)
        gudt項目Data(intI).mstrMemo2 = strData(18)
    End Sub

    '------------------------------------------------------------------------------------------------
    '   Commandファィル内容を変数に移し変える
    '
    '------------------------------------------------------------------------------------------------
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        ' Parts 0 to 4 go to slots 1 to 5. Extra parts are ignored, and missing ones leave their
        ' slots unchanged. For example "2,ABC" sets slot 1 to "2" and slot 2 to "ABC". An empty
        ' command line splits into a single empty part, so slot 1 becomes "" and the processing
        ' type is 0.
        Dim lngI As Integer
        For lngI = 0 To strData.GetUpperBound(0)
            Select Case lngI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
            End Select
        Next
    End Sub

    '------------------------------------------------------------------------------------------------
    '   Xmlファィル内容を帳票ヘッダー項目に移し変える
    '
    '   In  : strData      Xmlから読込んだ値
    '         intI        項目番号
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Copies indexes 1 to 30 as text with no trimming or conversion, so header names keep any
        ' spaces written in the definition.
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm10 = strData(10)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm20 = strData(20)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm30 = strData(30)

    End Sub

    '------------------------------------------------------------------------------------------------
    '   出力条件指定画面へテキスト入力処理
    '
    '   In  : e     イベントが発生したＴＥＸＴ位置
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Select Case e

        End Select
    End Sub

    '------------------------------------------------------------------------------------------------
    '   実行処理　
    '
    '   注意　：なし
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_ShownGo()
        ' Runs when the range form appears: it redraws the header with the report title and puts
        ' the cursor in the first store field.
        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()

            .txt店舗From.Focus()
        End With
    End Sub

    '------------------------------------------------------------------------------------------------
    '   表示実行処理　
    '
    '
    '   注意　：なし
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Disp_New_Go()
        With gFrmプリント範囲

            ' Both date fields start at the load date. Format with "0000/00/00" inserts slashes
            ' after the fourth and sixth digits of the eight-digit number, and Fncデータ取得実行 strips
            ' them again.
            .txt日付From.Text = Format(gintSTART_Date, "0000/00/00")
            .txt日付To.Text = Format(gintSTART_Date, "0000/00/00")

            ' A processing-store setting of 99999 selects between store entry and free store
            ' selection. If item 1 (store) is enabled by its flag, focus goes to the store field.
            ' Otherwise focus goes to the date field and the free store selection is opened. Any
            ' other store setting starts at the date field.
            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                Else
                    .txt年月日From.Focus()
                    .Sub店舗自由選択()
                End If

            Else
                .txt日付From.Focus()
            End If

        End With

    End Sub

    '------------------------------------------------------------------------------------------------
    '   出力条件指定画面へテキスト変更処理
    '
    '   In  ：e    イベントが発生したＴＥＸＴ位置
    '   注意：なし
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        With gFrmプリント範囲

            Select Case e

            End Select
        End With

    End Sub

    '------------------------------------------------------------------------------------------------
    '   出力条件指定画面へフォーカス離脱処理
    '
    '   In  : e     イベントが発生したＴＥＸＴ位置
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        ' The event can arrive after the range form reference was dropped, so Nothing is checked
        ' first.
        If gFrmプリント範囲 Is Nothing Then
        Else
            With gFrmプリント範囲

                ' mblnChk_Cancel suppresses exactly one focus-lost event: it is reset and the
                ' handler returns. On a normal pass the flag is also cleared at the end.
                If .mblnChk_Cancel = True Then
                    .mblnChk_Cancel = False
                    Exit Sub
                End If

                Select Case e

                End Select

                .mblnChk_Cancel = False
            End With
        End If
    End Sub

    '------------------------------------------------------------------------------------------------
    '   ラジオボタン１　
    '
    '   注意　：なし
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub

    '------------------------------------------------------------------------------------------------
    '   ラジオボタン２　
    '
    '   注意　：なし
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    '------------------------------------------------------------------------------------------------
    '   ラジオボタン３　
    '
    '   注意　：なし
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    '------------------------------------------------------------------------------------------------
    '   チェックボックス１　
    '
    '   注意　：なし
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub
    '------------------------------------------------------------------------------------------------
    '   チェックボックス２　
    '
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5

        End Select
    End Sub

    '------------------------------------------------------------------------------------------------
    '   出力条件指定画面へフォーカスＧｏｔ処理
    '
    '   In  : e     イベントが発生したＴＥＸＴ位置
    '
    '   戻り値：なし
    '
    '   注　意：なし
    '
    '------------------------------------------------------------------------------------------------
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)
        ' Only a change of focused field updates the remembered index. Repeated Got events for the
        ' same field do nothing.
        If mintBakGot_e <> e Then
            mintBakGot_e = e
            With gFrmプリント範囲
                Select Case e

                End Select
            End With
        End If
    End Sub

#End Region

#Region "ＣＳＶ書出処理"
    '------------------------------------------------------------------------------------------------
    '   ＣＳＶ書出処理
    '
    '   戻り値：なし
    '
    '------------------------------------------------------------------------------------------------
    Private Sub subＣＳＶ書出処理()
        Dim intRC As Integer

        With gobjCommDB                       'DBメッセージ取得
            ' Message 26 is shown in the key panel before the file dialog opens, and again after a
            ' successful choice.
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With

        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ' The dialog title and the file name both use the report title with all spaces removed.
        ' The start folder is the last CSV folder when gintIniCSV_WRITE_Last is 1, and otherwise
        ' the configured CSV folder.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"   'ＣＳＶタイトル
        If gintIniCSV_WRITE_Last = 1 Then                                  '前回書き込み場所
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast      '前回書込み場所
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH          '書込み場所
        End If
        ' With program ID "HS0502" and title "売上伝票印字", the suggested name would be
        ' "売上伝票印字_HS0502.csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"   'フィルター
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"                   'フィルターチェック
        '----------------------------------------------------------------------------------------------------
        '   ＣＳＶ書込み　メイン
        '----------------------------------------------------------------------------------------------------
        gobjCommDB.pfcCSV_Write_Main()
        ' Each status selects a different message, and only status 0 goes on to write anything.
        ' Statuses other than 0, 1 and 2 are all treated as the error case.
        intRC = gobjCommDB.mintCSV_Write_Status                           'ファイル流出

        If intRC = 0 Then                                                 ' 正常
            With gobjCommDB                                               'DBメッセージ取得
                If .FncGET_MSG(26, 26) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            ' Writes the header line, then the title line, then the data rows, stopping at the
            ' first failure. Only a fully written file stores the chosen folder as the last CSV
            ' folder, and FormClosed then saves that into settings.
            If fncCSV_Write_Head() = True Then
                If fncCSV_Write_Item() = True Then
                    With gobjCommDB                                            'DBメッセージ取得
                        If .FncGET_MSG(27, 27) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path     '前回書込み場所
                End If
            End If

        ElseIf intRC = 1 Then                                               ' キャンセル
            With gobjCommDB                                                'DBメッセージ取得
                If .FncGET_MSG(21, 21) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intRC = 2 Then                                               ' 重複
            With gobjCommDB                                                'DBメッセージ取得
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else                                                             '系外エラー
            With gobjCommDB                                              'DBメッセージ取得
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If
    End Sub

    '------------------------------------------------------------------------------------------------
    '   ＣＳＶヘッダー書き込み処理
    '
    '   戻り値：True=正常、False=異常
    '
    '------------------------------------------------------------------------------------------------
    Private Function fncCSV_Write_Head() As Boolean
        Dim strHeadBuf As String

        ' The first line is the spaceless title followed by the program ID in parentheses and a
        ' line break. This first write passes False where every later write passes True.
        strHeadBuf = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf
        'ヘッダー情報書込み　作成
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strHeadBuf) = True Then
            If fncCSV_Write_Title() = True Then      'タイトル情報書込み　作成
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else                                     'DBメッセージ取得  書込み失敗
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)                       ''==IN
                End If
            End With

            fncCSV_Write_Head = False
        End If
    End Function

    '------------------------------------------------------------------------------------------------
    '   ＣＳＶタイトル書き込み処理
    '
    '   戻り値：True=正常、False=異常
    '
    '------------------------------------------------------------------------------------------------
    Private Function fncCSV_Write_Title() As Boolean
        Dim strDataBuf As String

        strDataBuf = ""

        ' These 16 column names match, in the same order, the 16 values fncCSV_Write_Item writes
        ' per row.
        strDataBuf = strDataBuf & "会社名称,船名,部署名,顧客,顧客名称,売上日付,店舗名称,レジ番号,伝票番号,行番号,"

        strDataBuf = strDataBuf & "部門名称,商品番号,商品名称,個数,売上単価,売上金額"


        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strDataBuf) = True Then     'タイトル情報書込み　作成
            fncCSV_Write_Title = True
        Else                                                                      '  書込み失敗
            'DBメッセージ取得
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)                       ''==IN
                End If
            End With
            fncCSV_Write_Title = False
        End If
    End Function

    '------------------------------------------------------------------------------------------------
    '   ＣＳＶの明細行書き込み処理
    '
    '   戻り値：True=正常、False=異常
    '
    '------------------------------------------------------------------------------------------------
    Private Function fncCSV_Write_Item() As Boolean
        Dim intROW As Integer
        Dim dROW1 As DataRow

        Dim strData As String
        Dim blnRC_FC As Boolean

        '　カウンタ処理追加
        Dim lngKENSU1 As Integer
        ' The progress bar's maximum is the last row index and its position is the current index.
        ' With no rows the loop doesn't run and the result is True, but Fncデータ取得実行 already refuses
        ' to continue when gdtbMain is empty.
        lngKENSU1 = gdtbMain.Rows.Count
        With gFrmプリント範囲
            gFrmプリント範囲.CntFP.mcntFPintPbar(0) = lngKENSU1 - 1

            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0

            fncCSV_Write_Item = True

            For intROW = 0 To lngKENSU1 - 1

                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intROW
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

                dROW1 = gdtbMain.Rows(intROW)                       ' ロック無し

                strData = ""
                ' Company, ship and section are written as names obtained from their codes. Those
                ' codes came from the customer master through sub顧客情報_Get.
                strData = strData & fncKAISYA_Nm_Get(dROW1("KAISYA")) & ","
                strData = strData & fncSHIP_Nm_Get(dROW1("SHIP")) & ","
                strData = strData & fncSECTION_Nm_Get(dROW1("SECTION")) & ","

                strData = strData & Format(CLng(dROW1("KYAKU")), "#0") & ","      '顧客
                strData = strData & CStr(dROW1("KNAME")) & ","                     '顧客名称
                ' "000000" pads to at least six digits, so an eight-digit date prints in full and
                ' 12345 prints as "012345".
                strData = strData & Format(CInt(dROW1("SDATE")), "000000") & ","   '売上日付
                strData = strData & fncTenpo_Nm_Get(dROW1("TENPO")) & ","          '店舗名称
                strData = strData & Format(CInt(dROW1("REGNO")), "#0") & ","      'レジ番号

                strData = strData & Format(CInt(dROW1("DENP")), "#0") & ","       '伝票番号
                strData = strData & Format(CInt(dROW1("GYO")), "#0") & ","        '行番号

                strData = strData & fncBumon_Nm_Get(dROW1("BUMON")) & ","          '部門名称
                strData = strData & Format(CLng(dROW1("JAN")), "#0") & ","        '商品番号
                strData = strData & CStr(dROW1("JNAME")) & ","                     '商品名称
                ' CInt rounds the Decimal columns half to even, so a quantity of 2.5 is written as
                ' 2 and 3.5 as 4. A value beyond the Integer range throws OverflowException.
                strData = strData & Format(CInt(dROW1("KOSU")), "#0") & ","       '個数
                strData = strData & Format(CInt(dROW1("URKIN")), "#0") & ","      '売上単価
                ' Each row ends with a comma after the amount, so every data line carries one
                ' trailing empty field.
                strData = strData & Format(CInt(dROW1("URKEI")), "#0") & ","      '売上金額

                ' A failed write has already shown message 20 inside FncCSV_Write, and the loop
                ' stops so no further rows are attempted.
                blnRC_FC = FncCSV_Write(strData)             '書込み
                If blnRC_FC = False Then
                    fncCSV_Write_Item = False
                    Exit For
                End If


            Next
        End With
    End Function
    '------------------------------------------------------------------------------------------------
    '   ＣＳＶの書込み処理
    '
    '   In  : strData    編集されたデータ
    '
    '   戻り値：True=正常、False=異常
    '
    '------------------------------------------------------------------------------------------------
    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        Dim blnRC_FC As Boolean
        blnRC_FC = True
        '明細情報書込み
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
        Else                                                          '明細情報書込み 失敗
            With gobjCommDB                                           'DBメッセージ取得
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)                           ''==IN
                End If
            End With

            ' Success leaves the True set above, and failure shows message 20 before returning
            ' False.
            blnRC_FC = False
        End If
        Return blnRC_FC
    End Function
#End Region

#Region "データ抽出　共通"
    '------------------------------------------------------------------------------------------------
    '   dtbData  To  dtbMain
    '------------------------------------------------------------------------------------------------
    Private Sub subdtbData_To_dtbMain_Syori(ByVal intType As Integer)
        Dim dROW As DataRow

        Dim lngMEISAI_MAX As Integer
        Dim intR As Integer
        With gFrmモニター明細
            ' Copies every row the monitor-detail form returned in its detail table. The row type
            ' passed in is forwarded unchanged and is not used by subRowData_Syori.
            lngMEISAI_MAX = .gdtbOutTableM.Rows.Count                 '明細 

            For intR = 0 To lngMEISAI_MAX - 1                              '明細
                dROW = .gdtbOutTableM.Rows(intR)
                subRowData_Syori(intType, dROW)
            Next

        End With
    End Sub

    '------------------------------------------------------------------------------------------------
    '   ロックのrowData To  dtbMain
    '------------------------------------------------------------------------------------------------
    Private Sub subRowData_Syori(ByVal intType As Integer, ByVal dROW As DataRow)
        Dim dRowMain As DataRow

        dRowMain = gdtbMain.NewRow()     ' ロック無し
        ' Source column S_DATE becomes SDATE. SUB starts at 1 and is renumbered per slip by
        ' sub伝票分割処理 after sorting.
        dRowMain("SDATE") = CInt(dROW("S_DATE"))
        dRowMain("TENPO") = CInt(dROW("TENPO"))
        dRowMain("KUBN") = CInt(dROW("KUBN"))
        dRowMain("REGNO") = CInt(dROW("REGNO"))
        dRowMain("DENP") = CInt(dROW("DENP"))
        dRowMain("SUB") = 1
        dRowMain("GYO") = CInt(dROW("GYO"))
        dRowMain("KYAKU") = CLng(dROW("KYAKU"))
        dRowMain("BUMON") = CInt(dROW("BUMON"))
        dRowMain("JAN") = CLng(dROW("JAN"))
        dRowMain("KOSU") = CDec(dROW("KOSU"))
        ' When TAXKUBN is 1, the unit price and line amount come from the URKINS and URKEIS
        ' columns, otherwise from URKIN and URKEI. Both are converted to Long before going into
        ' Decimal columns, so any fraction is rounded.
        If CInt(dROW("TAXKUBN")) = 1 Then
            dRowMain("URKIN") = CLng(dROW("URKINS"))
            dRowMain("URKEI") = CLng(dROW("URKEIS"))
        Else
            dRowMain("URKIN") = CLng(dROW("URKIN"))
            dRowMain("URKEI") = CLng(dROW("URKEI"))
        End If

        '商品名検索
        dRowMain("JNAME") = Fnc商品名称_Get(dROW("TENPO"), dROW("BUMON"), dROW("JAN"))
        '得意先 顧客情報 取得　20141010
        Call sub顧客情報_Get(dRowMain, dROW("KYAKU"))

        ' The colour column is fetched because the monitor query asks for field 57. It is kept on
        ' the row but is not written to the CSV.
        dRowMain("COLOR") = CStr(dROW("COLOR"))

        ' Rows are appended in the monitor form's order and sorted later by Fncデータ取得実行.
        gdtbMain.Rows.Add(dRowMain)

    End Sub

    '------------------------------------------------------------------------------------------------
    '   得意先 顧客情報　マスターより取得
    '------------------------------------------------------------------------------------------------
    Private Sub sub顧客情報_Get(ByRef row As System.Data.DataRow, ByVal lngKYAKU As Long)
        ' Single-element key array matching the one-column primary key set in
        ' subKyaku_HDataTable_Set. Rows.Find requires that primary key.
        Dim KEY1(0) As Object
        Dim drowH As DataRow
        KEY1(0) = lngKYAKU

        drowH = gdtbKyaku_H.Rows.Find(KEY1)
        ' On a cache miss the customer master is queried. On success the customer is cached, so
        ' later lines for the same customer skip the query. If the lookup fails nothing is cached,
        ' the row keeps its defaults (0 codes and an empty name), and the next line with the same
        ' code queries again.
        If drowH Is Nothing Then
            With gobjKyaku

                .mudtKMF(0).mintKAISYA = gintIni会社
                .mudtKMF(0).mlngCD = lngKYAKU

                If .fnc顧客_get() = True Then
                    'new row
                    drowH = gdtbKyaku_H.NewRow()
                    drowH("KYAKU") = lngKYAKU
                    drowH("NAME") = .mudtKMF(0).mstrNM
                    ' The customer's three classification values are stored as company, ship and
                    ' section. These then drive both the sort order and the names written to the
                    ' CSV.
                    drowH("KAISYA") = .mudtKMF(0).mintSKUBN1
                    drowH("SHIP") = .mudtKMF(0).mintSKUBN2
                    drowH("SECTION") = .mudtKMF(0).mintSKUBN3

                    gdtbKyaku_H.Rows.Add(drowH)

                    '販売
                    row("KAISYA") = drowH("KAISYA")
                    row("SHIP") = drowH("SHIP")
                    row("SECTION") = drowH("SECTION")
                    row("KNAME") = drowH("NAME")
                End If
            End With

        Else
            '設定
            '販売
            row("KAISYA") = drowH("KAISYA")
            row("SHIP") = drowH("SHIP")
            row("SECTION") = drowH("SECTION")
            row("KNAME") = drowH("NAME")
        End If
    End Sub

    '------------------------------------------------------------------------------------------------
    ' 商品名称　結合関連
    '------------------------------------------------------------------------------------------------
    Private Function Fnc商品名称_Get(ByVal intTenpo As Integer, ByVal intBumon As Integer, ByVal lngJAN As Long) As String

        Dim strBuf As String = ""

        ' A JAN of 0 marks a department-level line, so the department name stands in for a product
        ' name.
        If lngJAN = 0 Then
            strBuf = fncBumon_Nm_Get(intBumon)
        Else
            strBuf = FncSyohn_Get(intTenpo, lngJAN)
        End If
        Return strBuf
    End Function
    '------------------------------------------------------------------------------------------------
    '  商品名称　取得   'dataset
    '------------------------------------------------------------------------------------------------
    Private Function FncSyohn_Get(ByVal intTenpo As Integer, ByVal lngJan As Long) As String
        ' Key values must follow the primary-key column order, store then product, set in
        ' subSyohn_HDataTable_Set.
        Dim KEY1(1) As Object
        Dim drowH As DataRow
        Dim strBuf As String = ""

        KEY1(0) = intTenpo
        KEY1(1) = lngJan

        drowH = gdtbSyohn_H.Rows.Find(KEY1)
        If drowH Is Nothing Then        '' TMD見出 検索 ''
            With gobjSyohn
                .mintKaisya = gintIni会社
                .mintTenpo = intTenpo
                .mlngCd = lngJan

                ' Only a successful product check is cached. A failed one returns "" and will be
                ' looked up again for the next line.
                If .fncSyohn_Check() = True Then
                    'new row
                    drowH = gdtbSyohn_H.NewRow()
                    drowH("TENPO") = intTenpo
                    drowH("SYOHN") = lngJan
                    drowH("NAME") = .mstrSyohn_Name

                    gdtbSyohn_H.Rows.Add(drowH)
                    strBuf = drowH("NAME")
                End If
            End With
        Else
            strBuf = drowH("NAME")
        End If

        Return strBuf
    End Function

    '------------------------------------------------------------------------------------------------
    '   データテーブル設定
    '------------------------------------------------------------------------------------------------
    Private Sub subMainDataTable_Set()
        ' Every column has a default, so columns the copy never sets (KUBN is set, but KNAME and
        ' the company fields stay at defaults when the customer lookup fails) hold 0 or "" instead
        ' of DBNull. This keeps the CStr and CInt calls in fncCSV_Write_Item from failing on them.
        gdtbMain.Clear()

        gdtbMain.Columns.Add("SDATE", GetType(Int32))
        gdtbMain.Columns("SDATE").DefaultValue = 0
        gdtbMain.Columns.Add("TENPO", GetType(Int32))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns.Add("REGNO", GetType(Int32))
        gdtbMain.Columns("REGNO").DefaultValue = 0
        gdtbMain.Columns.Add("KUBN", GetType(Int32))
        gdtbMain.Columns("KUBN").DefaultValue = 0
        gdtbMain.Columns.Add("DENP", GetType(Int32))
        gdtbMain.Columns("DENP").DefaultValue = 0
        gdtbMain.Columns.Add("SUB", GetType(Int32))
        gdtbMain.Columns("SUB").DefaultValue = 0
        gdtbMain.Columns.Add("GYO", GetType(Int32))
        gdtbMain.Columns("GYO").DefaultValue = 0

        gdtbMain.Columns.Add("KYAKU", GetType(Int64))
        gdtbMain.Columns("KYAKU").DefaultValue = 0

        gdtbMain.Columns.Add("KAISYA", GetType(Int32))
        gdtbMain.Columns("KAISYA").DefaultValue = 0
        gdtbMain.Columns.Add("SHIP", GetType(Int32))
        gdtbMain.Columns("SHIP").DefaultValue = 0
        gdtbMain.Columns.Add("SECTION", GetType(Int32))
        gdtbMain.Columns("SECTION").DefaultValue = 0


        gdtbMain.Columns.Add("BUMON", GetType(Int32))
        gdtbMain.Columns("BUMON").DefaultValue = 0
        gdtbMain.Columns.Add("JAN", GetType(Int64))
        gdtbMain.Columns("JAN").DefaultValue = 0

        gdtbMain.Columns.Add("KOSU", GetType(Decimal))
        gdtbMain.Columns("KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("URKIN", GetType(Decimal))
        gdtbMain.Columns("URKIN").DefaultValue = 0
        gdtbMain.Columns.Add("URKEI", GetType(Decimal))
        gdtbMain.Columns("URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("JNAME", GetType(String))
        gdtbMain.Columns("JNAME").DefaultValue = ""

        gdtbMain.Columns.Add("KNAME", GetType(String))
        gdtbMain.Columns("KNAME").DefaultValue = ""

        gdtbMain.Columns.Add("COLOR", GetType(String))
        gdtbMain.Columns("COLOR").DefaultValue = ""


    End Sub

    '------------------------------------------------------------------------------------------------
    '   データテーブル設定
    '------------------------------------------------------------------------------------------------
    Private Sub subSyohn_HDataTable_Set()
        ' Composite primary key of store and product code, needed by Rows.Find in FncSyohn_Get.
        Dim PrimaryKey(1) As DataColumn

        gdtbSyohn_H.Clear()

        PrimaryKey(0) = gdtbSyohn_H.Columns.Add("TENPO", GetType(Int32))
        gdtbSyohn_H.Columns("TENPO").DefaultValue = 0
        PrimaryKey(1) = gdtbSyohn_H.Columns.Add("SYOHN", GetType(Int64))
        gdtbSyohn_H.Columns("SYOHN").DefaultValue = 0
        gdtbSyohn_H.PrimaryKey = PrimaryKey

        gdtbSyohn_H.Columns.Add("NAME", GetType(String))
        gdtbSyohn_H.Columns("NAME").DefaultValue = ""

    End Sub
    '------------------------------------------------------------------------------------------------
    '   データテーブル設定
    '------------------------------------------------------------------------------------------------
    Private Sub subKyaku_HDataTable_Set()
        ' Customer code is the only key column.
        Dim PrimaryKey(0) As DataColumn

        gdtbKyaku_H.Clear()

        PrimaryKey(0) = gdtbKyaku_H.Columns.Add("KYAKU", GetType(Int64))
        gdtbKyaku_H.Columns("KYAKU").DefaultValue = 0
        gdtbKyaku_H.PrimaryKey = PrimaryKey

        gdtbKyaku_H.Columns.Add("NAME", GetType(String))
        gdtbKyaku_H.Columns("NAME").DefaultValue = ""

        gdtbKyaku_H.Columns.Add("KAISYA", GetType(Int32))
        gdtbKyaku_H.Columns("KAISYA").DefaultValue = 0
        gdtbKyaku_H.Columns.Add("SHIP", GetType(Int32))
        gdtbKyaku_H.Columns("SHIP").DefaultValue = 0
        gdtbKyaku_H.Columns.Add("SECTION", GetType(Int32))
        gdtbKyaku_H.Columns("SECTION").DefaultValue = 0

    End Sub
#End Region

#Region "印刷処理"
    '------------------------------------------------------------------------------------------------
    '   ファンクションキー　実行
    '------------------------------------------------------------------------------------------------
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        ' A new report form is created for each key press. The output modes that reach ShowDialog
        ' dispose it afterwards. The report form reads gintPrintType to choose between screen (1),
        ' printer (2) and PDF (3).
        Dim wFrmRptPrint As mFrmRptPrint = New mFrmRptPrint
        Dim intRC As Integer

        With gFrmプリント範囲


            ' The progress bar is reset to a scale of 20 and the message is cleared before any key
            ' is handled.
            .CntFP.mcntFPintPbar(0) = 20
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""         'メッセージ消去
            .CntFP.cntsubFP_Disp(5)


            ' 処理分岐 *****************************************

            Select Case e

                ' F17 opens the settings dialog modally and redraws the key panel afterwards.
                Case 17
                    Dim frm As FrmHS0502_設定 = New FrmHS0502_設定()
                    ' プリント範囲　設定

                    frm.ShowDialog()
                    frm.Dispose()
                    frm = Nothing
                    .CntFP.cntsubFP_Disp(1)


                Case 1

                    ' F1 copies the operator chosen on the range form into the global, so
                    ' FormClosed saves it. Closing the range form ends its ShowDialog in Shown,
                    ' and this form then closes as well.
                    glngIni担当者 = .glngIni担当者
                    gFrmプリント範囲.Close()
                    Me.Close()
                Case 5
                    ' F5, F6, F7 and F8 share the same gate: the range form must report no input
                    ' error, and the fetch must produce at least one row before any output starts.
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            gintPrintType = 1          '画面

                            wFrmRptPrint.ShowDialog()                 '==IN
                            wFrmRptPrint.Dispose()
                            wFrmRptPrint = Nothing
                        End If
                    End If
                Case 6
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            gintPrintType = 2          '印刷
                            With gobjCommDB                     'DBメッセージ取得
                                If .FncGET_MSG(24, 24) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' Forces the key panel to repaint so message 24 is visible while the
                            ' modal report form is up.
                            gFrmプリント範囲.CntFP.Refresh() '2010/06/30

                            wFrmRptPrint.ShowDialog()          '==IN
                            wFrmRptPrint.Dispose()
                            wFrmRptPrint = Nothing
                            With gobjCommDB                      'DBメッセージ取得
                                If .FncGET_MSG(25, 25) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                Case 7
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            With gobjCommDB                      'DBメッセージ取得
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' The report opens for PDF only on status 0. Cancel, an existing file
                            ' or an error leave just the message set in fncPDFFile_Out.
                            intRC = fncPDFFile_Out()
                            If intRC = 0 Then
                                gintPrintType = 3          ' ＰＤＦ
                                wFrmRptPrint.ShowDialog()                   '==IN
                                wFrmRptPrint.Dispose()
                                wFrmRptPrint = Nothing
                            End If
                        Else
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""     'メッセージ消去
                            End With
                            ' A failed or cancelled fetch leaves the panel with no message.
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If

                Case 8
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            subＣＳＶ書出処理()
                        End If
                    End If
                Case Else
            End Select

        End With
        ' e is passed ByVal, so this changes only this call's copy.
        e = 0
    End Sub
    '------------------------------------------------------------------------------------------------
    '   実行条件　確認
    '   
    '   Out  : True=実行可, False=エラーあり
    '------------------------------------------------------------------------------------------------
    Private Function fnc実行条件チェック() As Boolean
        ' The only check made is the range form's error flag. Field-level validation is left to
        ' that form, and when the flag is set message 17 is shown.
        Dim blnRC As Boolean = True

        With gFrmプリント範囲

            If .mblnERR_On = True Then
                With gobjCommDB                       'DBメッセージ取得
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                blnRC = False
                Return blnRC
            End If

        End With

        Return blnRC
    End Function

    '------------------------------------------------------------------------------------------------
    '   モニター明細 共通　項目作成      01.6.8
    '------------------------------------------------------------------------------------------------
    Private Sub subモニター明細_共通項目作成()

    End Sub

    '------------------------------------------------------------------------------------------------
    '   店舗範囲　集計条件作成
    '------------------------------------------------------------------------------------------------
    Private Sub sub店舗_範囲_To_集計()
        Dim i As Integer
        Dim intCNT As Integer
        Dim intF As Integer

        intCNT = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrmモニター明細
            intF = -1
            .gPara基本(3).blnWhereFlag = True
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True

            For i = 0 To intCNT - 1         '検索台帳数
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(i).blnTSEL = True Then
                    intF = intF + 1
                    .mintTENPO_Free_MAX = intF + 1
                    ReDim Preserve .mudtTENPO_SET(intF)
                    .mudtTENPO_SET(intF) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(i).intCd
                End If
            Next
        End With
    End Sub
    '------------------------------------------------------------------------------------------------
    '   部門範囲　集計条件作成
    '------------------------------------------------------------------------------------------------
    Private Sub sub部門_範囲_To_集計()
        Dim i As Integer
        Dim intCNT As Integer
        Dim intF As Integer

        intCNT = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrmモニター明細
            intF = -1
            .gPara基本(6).blnWhereFlag = True
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True

            For i = 0 To intCNT - 1         '検索台帳数
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(i).blnBSEL = True Then
                    intF = intF + 1
                    .mintBUMON_Free_MAX = intF + 1
                    ReDim Preserve .mudtBUMON_SET(intF)
                    .mudtBUMON_SET(intF) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(i).intCd
                End If
            Next
        End With
    End Sub
    '------------------------------------------------------------------------------------------------
    '   仕入先範囲　集計条件作成
    '------------------------------------------------------------------------------------------------
    Private Sub sub仕入先_範囲_To_集計()
        Dim i As Integer
        Dim intCNT As Integer
        Dim intF As Integer

        intCNT = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrmモニター明細
            intF = -1
            .gPara基本(7).blnWhereFlag = True
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True

            For i = 0 To intCNT - 1         '検索台帳数
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(i).blnSEL = True Then
                    intF = intF + 1
                    .mintSIIRE_Free_MAX = intF + 1
                    ReDim Preserve .mudtSIIRE_SET(intF)
                    .mudtSIIRE_SET(intF) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(i).intCd
                End If
            Next
        End With
    End Sub

    '------------------------------------------------------------------------------------------------
    '   メーカ範囲 集計条件作成
    '------------------------------------------------------------------------------------------------
    Private Sub subメーカー_範囲_To_集計()
        Dim i As Integer
        Dim intCNT As Integer
        Dim intF As Integer

        intCNT = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrmモニター明細
            intF = -1
            .gPara基本(8).blnWhereFlag = True
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True

            For i = 0 To intCNT - 1         '検索台帳数
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(i).blnSEL = True Then
                    intF = intF + 1
                    .mintMAKER_Free_MAX = intF + 1
                    ReDim Preserve .mudtMAKER_SET(intF)
                    .mudtMAKER_SET(intF) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(i).intCd
                End If
            Next
        End With
    End Sub

    '------------------------------------------------------------------------------------------------
    '   季節範囲　集計条件作成　01.6.22
    '------------------------------------------------------------------------------------------------
    Private Sub sub季節_範囲_To_集計()
        Dim i As Integer
        Dim intCNT As Integer
        Dim intF As Integer

        intCNT = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrmモニター明細
            intF = -1
            .gPara基本(29).blnWhereFlag = True
            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0
            .mblnKisetuFree = True

            For i = 0 To intCNT - 1         '検索台帳数
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(i).blnSEL = True Then
                    intF = intF + 1
                    .mintKISETU_Free_MAX = intF + 1
                    ReDim Preserve .mudtKISETU_SET(intF)
                    .mudtKISETU_SET(intF) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(i).intCd
                End If
            Next
        End With
    End Sub

#End Region

#Region "ＰＤＦ書出処理"
    '------------------------------------------------------------------------------------------------
    '   ＰＤＦ書出処理
    '
    '   戻り値：書出しステータス
    '
    '------------------------------------------------------------------------------------------------
    Private Function fncPDFFile_Out() As Integer
        Dim intRC As Integer
        ' Reuses the CSV file-dialog routine with PDF settings. The start folder is always the
        ' configured PDF folder, since there is no last-folder option. The message numbers for
        ' cancel and duplicate differ from those used by the CSV path.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        '----------------------------------------------------------------------------------------------------
        '   書込み　メイン
        '----------------------------------------------------------------------------------------------------
        gobjCommDB.pfcCSV_Write_Main()
        intRC = gobjCommDB.mintCSV_Write_Status                           'ファイル流出

        If intRC = 0 Then                                                 ' 正常
            With gobjCommDB
                If .FncGET_MSG(29, 29) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intRC = 1 Then                                               ' キャンセル
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intRC = 2 Then                                               ' 重複
            With gobjCommDB
                If .FncGET_MSG(23, 23) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else                                                             '系外エラー
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If

        ' Returns the dialog status unchanged so the caller can decide whether to open the report
        ' for PDF output.
        fncPDFFile_Out = intRC
    End Function
#End Region

#Region "データ取得"
    '------------------------------------------------------------------------------------------------
    '   データ取得　実行
    '   
    '   Out  : true=正常, false=異常
    '   Main : システムのデータを取得する  
    '------------------------------------------------------------------------------------------------
    Private Function Fncデータ取得実行() As Boolean
        Dim strOrder As String

        Dim intS_YMDFrom As Integer         ' 日付From
        Dim intS_YMDTo As Integer           ' 日付To
        Dim lngKYAKUFrom As Long       ' 顧客コードFrom
        Dim lngKYAKUTo As Long     ' 顧客コードTo


        ' DataView sort order: company, ship and section (from the customer master), then
        ' customer, date, store, register, slip and line. This keeps the lines of each slip
        ' together and in line order, which is what sub伝票分割処理 relies on.
        strOrder = "" _
        & " KAISYA , SHIP , SECTION , KYAKU , SDATE , TENPO , REGNO , DENP , GYO "

        ' The function's own name serves as the running status. Each later stage checks it and
        ' runs only while it is still True.
        Fncデータ取得実行 = True
        '初期処理
        intS_YMDFrom = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
        intS_YMDTo = Replace(gFrmプリント範囲.txt日付To.Text, "/", "")

        ' A blank or non-numeric customer field also throws on conversion to Long. The range form
        ' must therefore supply both bounds.
        lngKYAKUFrom = gFrmプリント範囲.txt得意先From.Text
        lngKYAKUTo = gFrmプリント範囲.txt得意先To.Text

        '作成中の表示
        With gobjCommDB              'DBメッセージ取得  作成中
            If .FncGET_MSG(37, 37) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        'カウンタークリア
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = 5
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

        mdecRec_Cnt = 0

        ' Clear removes rows but keeps the columns defined at load.
        gdtbMain.Clear()              ' データセットクリア


        '----------------------------------------------------------------------------------------------------
        '   売上行（サブ）情報
        '----------------------------------------------------------------------------------------------------
        'モニター明細情報クラス

        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 1
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

        With gFrmモニター明細
            '----------------------------------------------------------------------------------------------------
            If Fncデータ取得実行 = True Then
                '■売上行データを取得する
                '           共通項目作成
                .subPara_new()
                .gintBaraType = 0                                ' 実行モード  0品番  1科目  2売上伝票
                .gblnFrmDisp = True                              ' フォーム表示フラグ
                .gintTABLE = 34                      ' T41_URIDENP の検索
                .gblnGeT明細 = True                           ' 明細取得
                .gblnGet合計 = False                         ' 総合計取得
                .gPara基本(1).blnWhereFlag = True                ' 日付範囲の設定
                .gPara基本(1).lngFrom = intS_YMDFrom               ' 日付範囲・開始
                .gPara基本(1).lngTo = intS_YMDTo               ' 日付範囲・終了
                .gPara基本(12).blnWhereFlag = True                ' 顧客 検索条件
                .gPara基本(12).lngFrom = lngKYAKUFrom                ' 顧客コード
                .gPara基本(12).lngTo = lngKYAKUTo                ' 顧客コード
                .gPara取得M(2).blnGetFlag = True          ' 会社
                .gPara取得M(3).blnGetFlag = True          ' 船名
                .gPara取得M(4).blnGetFlag = True          ' 部署
                .gPara取得M(5).blnGetFlag = True          ' 顧客
                .gPara取得M(7).blnGetFlag = True          ' 日付
                .gPara取得M(10).blnGetFlag = True          ' 店舗
                .gPara取得M(11).blnGetFlag = True          ' レジ
                .gPara取得M(16).blnGetFlag = True          ' サブ
                .gPara取得M(18).blnGetFlag = True          ' 行
                .gPara取得M(23).blnGetFlag = True          ' JAN
                .gPara取得M(22).blnGetFlag = True          ' 部門
                .gPara取得M(28).blnGetFlag = True          ' 個数
                .gPara取得M(29).blnGetFlag = True          ' 金額
                .gPara取得M(34).blnGetFlag = True          ' 売上ヘッダー訂正継続
                .gPara取得M(35).blnGetFlag = True          ' 金額
                .gPara取得M(57).blnGetFlag = True          ' カラー'20130716

                .ShowDialog()                                                                             '==IN

                ' A cancelled monitor run returns False, so no output mode continues.
                If .gblnCancel <> True Then
                    gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 2
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                    subdtbData_To_dtbMain_Syori(0)
                Else
                    Fncデータ取得実行 = False
                End If
            End If
        End With

        If Fncデータ取得実行 = True Then

            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 3
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            '並び替え
            Dim dv As DataView      'input
            Dim drv As DataRowView  'output
            Dim dt As DataTable     'default
            ' Sorting copies the rows in view order into a schema-only clone, which then replaces
            ' gdtbMain. The old table is cleared first, so any reference still held to it now sees
            ' no rows.
            dv = gdtbMain.DefaultView
            dt = gdtbMain.Clone()
            dv.Sort = strOrder

            For Each drv In dv
                dt.ImportRow(drv.Row)
            Next

            gdtbMain.Clear()                  'データセットクリア
            gdtbMain = dt

            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 5
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            ' 伝票分割処理を行う
            Call sub伝票分割処理()

        End If

        If Fncデータ取得実行 = True Then

            ' The count is taken after sorting and splitting. Zero rows shows message 15 through
            ' SubNo_Data and returns False.
            mdecRec_Cnt = gdtbMain.Rows.Count

            If mdecRec_Cnt = 0 Then

                Call SubNo_Data()
                Fncデータ取得実行 = False
            Else
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 5
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            End If

        End If

        ' The key-panel message is cleared on every path, including the cancelled and empty cases.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""              'メッセージ消去
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gFrmプリント範囲.CntFP.Refresh()

    End Function

    '------------------------------------------------------------------------------------------------
    '   該当データがない
    '
    '------------------------------------------------------------------------------------------------
    Private Sub SubNo_Data()
        With gobjCommDB                                 'DBメッセージ取得
            If .FncGET_MSG(15, 15) = True Then
                MsgBox(.mstrMsg_1)

                ' Focus goes back to the first editable range field: the store field when it is
                ' enabled, otherwise the date field. The progress bar is reset to zero.
                If gFrmプリント範囲.txt店舗From.Enabled = True Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If

                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            End If
        End With
    End Sub

#End Region

#Region "伝票分割処理"
    '------------------------------------------------------------------------------------------------
    '   伝票分割処理(前提：gdtbMainがセット済みであること)
    '------------------------------------------------------------------------------------------------
    Private Sub sub伝票分割処理()

        ' The counters rely on Visual Basic initialising locals to 0. The first row never matches
        ' the empty previous key, so it sets both counters to 1 before they are used.
        Dim intCnt As Integer
        Dim strDenp1 As String
        Dim strDenp2 As String
        Dim intR As Integer
        Dim lngMEISAI_MAX As Integer
        Dim intI As Integer
        Dim dRow As DataRow
        strDenp1 = ""
        strDenp2 = ""
        lngMEISAI_MAX = gdtbMain.Rows.Count
        For intR = 0 To lngMEISAI_MAX - 1      ' 件数
            dRow = gdtbMain.Rows(intR)
            ' A slip is the date, store, register and DENP of the report's HEAD_KEY, so a new slip
            ' starts when any of them differs from the previous row.
            strDenp1 = dRow("SDATE") & "," & dRow("TENPO") & "," & dRow("REGNO") & "," & dRow("DENP")
            If strDenp1 = strDenp2 Then
                intCnt = intCnt + 1
                If intCnt > 9 Then
                    intI = intI + 1
                    intCnt = 1
                End If
            Else
                ' First line of a different slip: both the page and the line count restart at 1.
                intI = 1
                intCnt = 1
            End If
            ' The new SUB value is written in place into gdtbMain, replacing the 1 set during the
            ' copy.
            dRow("SUB") = intI
            strDenp2 = strDenp1
        Next

    End Sub
#End Region

#Region " Xmlクラス作成 "

    '----------------------------------------------------------------------------
    ' モニター画面Xmlクラス作成
    '----------------------------------------------------------------------------
    Public Structure XmlData
        ''' <summary>
        ''' Each field is serialized as an element named after it, and except for Xmlプリンター each
        ''' holds a comma list parsed in subXml_to_項目Data. A file lacking an element leaves that
        ''' field Nothing. Splitting Nothing then gives too few parts, the parse throws, and the
        ''' read's Catch closes the form.
        ''' </summary>
        Public Xml名称 As String              '00001
        Public Xmlタイトル As String          '00002
        Public Xml店舗 As String              '00003
        Public Xml年月 As String              '00004
        Public Xml日付 As String              '00005
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String          '担当者
        Public Xmlクラス As String          'クラス
        Public Xml委託 As String          '委託
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xml品番 As String          '品番
        ''' <summary>
        ''' Despite its name, this field holds the row that subXml_to_項目Data places in item 17,
        ''' whose default label is a company number.
        ''' </summary>
        Public Xmlカラー As String            '会社
        Public Xmlサイズ As String            '船名
        Public Xml季節 As String            '部署
        Public Xml年月日 As String            '仕入期間
        Public Xml年月日２ As String            '売上期間
        Public Xml年月日３ As String            '年月日３
        Public Xml年月日４ As String            '年月日４
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String           'ラジオ1
        Public Xmlラジオ2 As String           'ラジオ2
        Public Xmlラジオ3 As String           'ラジオ3

        Public Xml帳票ヘッダーA As String           '帳票ヘッダー
        Public Xml帳票ヘッダーB As String           '帳票ヘッダー
        Public Xml帳票ヘッダーC As String           '帳票ヘッダー
        Public Xml帳票ヘッダーD As String           '帳票ヘッダー

        ''' <summary>
        ''' Plain printer name, not a comma list. It is copied to gstrPrinterNm and, when non-blank,
        ''' shown in header slot 11.
        ''' </summary>
        Public Xmlプリンター As String

    End Structure

#End Region

End Class
