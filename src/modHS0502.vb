'------------------------------------------------------------------------------------------------
'   HS0502 売上伝票印刷　共通変数・共通関数
'------------------------------------------------------------------------------------------------
Public Module modHS0502

    ' プログラム情報
    Public gstrPGMID As String = "HS0502"
    ''' <summary>
    ''' Also the window title of mFrmRptPrint.
    ''' </summary>
    Public gstrName As String = "売上伝票印刷"
    Public gstrVER As String = ""
    Public gstrAPL_PATH As String = ""
    Public gHeaderTitle As String = ""
    Public gstrPrinterNm As String = ""
    Public gint処理タイプ As Integer
    ''' <summary>
    ''' Read by mFrmRptPrint when it is shown; values outside 1 to 3 do nothing there.
    ''' </summary>
    Public gintPrintType As Integer             ' 1 画面 2 印刷 3 ＰＤＦ

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer

    ' システムマスター（帳票用）
    Public gstrSysADDR As String = ""
    Public gstrSysNM As String = ""
    Public gstrSysTel As String = ""

    ' 共通初期設定の写し
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    ' ファンクションキーの色
    Public gcolB表示 As Color = Color.LightGreen
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightSkyBlue
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Wheat
    Public gcolFＣＳＶ As Color = Color.Black

    ' データテーブル
    Public gdtbMain As New DataTable
    Public gdtbSyohn_H As New DataTable
    Public gdtbKyaku_H As New DataTable

    ' 画面定義
    Public gudt項目Data(23) As udt項目Data
    Public gudtCommandData(5) As udtCommandData
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data

    ' 接続と共通オブジェクト
    Public mcnnMate As New NpgsqlConnection
    Public gcntFP As CntFP
    Public gobjCommDB As New ClsCommDB
    Public gobjTenpo As New ClsTenpo
    Public gobjBumon As New ClsBumon
    Public gobjTanto As New ClsTanto
    Public gobjSystm As New ClsSystm
    Public gobjSyohn As New ClsSyohn
    Public gobjKyaku As New ClsKyaku
    Public gobj日付管理 As New Cls日付管理
    Public gFrmMs_Get As New FrmMs_Get
    ''' <summary>
    ''' Module-level New: one instance lives for the whole run and is reused on each show, so its
    ''' subPara_new must run before every new search.
    ''' </summary>
    Public gFrmモニター明細 As New Frmモニター明細
    Public gFrmプリント範囲 As New Frmプリント範囲.mFrmプリント範囲

    '------------------------------------------------------------------------------------------------
    '   画面定義の型
    '------------------------------------------------------------------------------------------------
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure

    ' チェックボックス・ラジオボタンのグループ定義
    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm7Flag As Boolean
        Public mintchkNm7_X As Integer
        Public mintchkNm7_Y As Integer
        Public mstrchkNm7 As String
        Public mblnchkNm8Flag As Boolean
        Public mintchkNm8_X As Integer
        Public mintchkNm8_Y As Integer
        Public mstrchkNm8 As String
    End Structure

    ''' <summary>
    ''' Thirty header captions per report header set.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    '------------------------------------------------------------------------------------------------
    '   名称取得（見つからない時は ""）
    '------------------------------------------------------------------------------------------------
    ' 顧客の区分 1 会社 2 船名 3 部署
    Public Function fncKAISYA_Nm_Get(ByVal intCd As Integer) As String
        ' Kind 1 of M_SKUBN; fncSHIP_Nm_Get and fncSECTION_Nm_Get read kinds 2 and 3 the same way.
        Return fnc区分名称_Get(1, intCd)
    End Function

    Public Function fncSHIP_Nm_Get(ByVal intCd As Integer) As String
        Return fnc区分名称_Get(2, intCd)
    End Function

    Public Function fncSECTION_Nm_Get(ByVal intCd As Integer) As String
        Return fnc区分名称_Get(3, intCd)
    End Function

    ''' <summary>
    ''' Reads M_SKUBN by company, kind and code: fncSHIP_Nm_Get(7) runs it with KAISYA = gintIni会社,
    ''' KUBN = 2 and CD = 7.
    ''' </summary>
    Private Function fnc区分名称_Get(ByVal intKubn As Integer, ByVal intCd As Integer) As String
        ' The kind goes through the optional intKubn parameter, which the other lookups leave at
        ' 0.
        Return fncName_Select("SELECT NAME FROM M_SKUBN WHERE KAISYA = @KAISYA AND KUBN = @KUBN AND CD = @CD", _
                              gintIni会社, intCd, intKubn)
    End Function

    ''' <summary>
    ''' Store names are keyed by company and code only.
    ''' </summary>
    Public Function fncTenpo_Nm_Get(ByVal intCd As Integer) As String
        Return fncName_Select("SELECT NAME FROM M_TENPO WHERE KAISYA = @KAISYA AND CD = @CD", gintIni会社, intCd)
    End Function

    ''' <summary>
    ''' Same lookup as fncTenpo_Nm_Get, on M_BUMON.
    ''' </summary>
    Public Function fncBumon_Nm_Get(ByVal intCd As Integer) As String
        Return fncName_Select("SELECT NAME FROM M_BUMON WHERE KAISYA = @KAISYA AND CD = @CD", gintIni会社, intCd)
    End Function

    ' 一件の名称を読む
    Private Function fncName_Select(ByVal strSQL As String, ByVal intKaisya As Integer, ByVal lngCd As Long, _
                                    Optional ByVal intKubn As Integer = 0) As String
        ' The query texts all come fixed from this module and only values pass as parameters; all
        ' three parameters are added every time, whether or not the SQL names @KUBN.
        Using cmd As New NpgsqlCommand(strSQL, gobjCommDB.mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", intKaisya)
            ' intCd arrives widened to Long through lngCd.
            cmd.Parameters.AddWithValue("CD", lngCd)
            cmd.Parameters.AddWithValue("KUBN", intKubn)
            ' If several rows match, ExecuteScalar gives the first column of the first row.
            Dim obj As Object = cmd.ExecuteScalar()
            ' No matching row gives Nothing and a null NAME gives DBNull; both become "".
            If obj Is Nothing OrElse IsDBNull(obj) Then Return ""
            ' Trim drops leading and trailing blanks, such as the padding of a fixed-width column.
            Return CStr(obj).Trim
        End Using
    End Function

End Module
