'------------------------------------------------------------------------------------------------
'   共通ＤＢクラス　（共通初期設定・ＤＢ接続・メッセージ・ファイル書出し）
'------------------------------------------------------------------------------------------------
Public Class ClsCommDB

    ' 共通初期設定ファイル（mstrPATH からの相対）
    Public Const INI_FILE As String = "\INI\共通初期設定.xml"

    ''' <summary>
    ''' Reads shared settings from an XML file under mstrPATH and opens an Npgsql (PostgreSQL)
    ''' connection using the Xmlオラクル setting. It also reads the server's date and time, looks up
    ''' messages, runs a save-file dialog and writes Shift_JIS text lines. pfc共通開始 must succeed
    ''' before pfcDBOpen, because the connection string comes from Xml初期設定. pfcGetSysdate and
    ''' FncGET_MSG both use the mcnnMate that pfcDBOpen opens. pfcCSV_Write_Main sets the file name
    ''' that pfcCSV_Write_Item writes to, and psb共通終了 writes the settings back with the same
    ''' serializer and encoding.
    ''' </summary>
    Public mstrPATH As String = ""
    ''' <summary>
    ''' Starts as an empty structure whose strings are all Nothing; a successful pfc共通開始 replaces it
    ''' with the deserialized file contents.
    ''' </summary>
    Public Xml初期設定 As XmlIniData = New XmlIniData
    ''' <summary>
    ''' Stays Nothing until pfcDBOpen runs. If Open fails after the constructor succeeds, this still
    ''' refers to the new connection, which is not open.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection

    ''' <summary>
    ''' Eight-digit YYYYMMDD value from the server. Because the server's text is parsed with CInt,
    ''' leading zeros in the time field are dropped: 09:05:07 becomes 90507.
    ''' </summary>
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    ''' <summary>
    ''' Set only when FncGET_MSG finds a row; otherwise it keeps the text from the previous call.
    ''' </summary>
    Public mstrMsg_1 As String = ""

    ' ファイル書出し
    Public mstrCSV_Write_Title As String = ""
    ''' <summary>
    ''' Initial folder for the dialog. After a file is chosen it is replaced by that file's folder,
    ''' so the next dialog opens there.
    ''' </summary>
    Public mstrCSV_Write_Path As String = ""
    Public mstrCSV_Write_Name As String = ""
    Public mstrCSV_Write_Filter As String = ""
    ''' <summary>
    ''' Extension appended when the chosen name doesn't already end with it, compared without regard
    ''' to case.
    ''' </summary>
    Public mstrCSV_Write_Filter_Chk As String = ""
    Public mstrCSV_Write_File_Name As String = ""
    ''' <summary>
    ''' Only pfcCSV_Write_Main sets this status.
    ''' </summary>
    Public mintCSV_Write_Status As Integer           ' 0 選択 1 キャンセル 2 重複 9 エラー

    ''' <summary>
    ''' Used for both the settings file and the written text files.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' A single serializer is used for both reading and writing, so the file round-trips in the
    ''' same XML shape.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlIniData))

    '------------------------------------------------------------------------------------------------
    '   共通開始　初期設定ファイルを読む
    '   戻り値：True=正常、False=読めない
    '------------------------------------------------------------------------------------------------
    Public Function pfc共通開始(ByVal frm As Form) As Boolean
        ' Any exception (missing file, bad XML) returns False and leaves Xml初期設定 as it was.
        Try
            ' The path is plain concatenation, and INI_FILE already begins with a backslash.
            Using sr As New IO.StreamReader(mstrPATH & INI_FILE, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), XmlIniData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    '   共通終了　初期設定ファイルを書き戻す
    '------------------------------------------------------------------------------------------------
    Public Sub psb共通終了()
        ' Overwrites the whole file, because append is False. There is no Try here, so write
        ' errors reach the caller.
        Using sw As New IO.StreamWriter(mstrPATH & INI_FILE, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    '------------------------------------------------------------------------------------------------
    '   ＤＢ接続（Xmlオラクル の接続文字列）
    '------------------------------------------------------------------------------------------------
    Public Function pfcDBOpen() As Boolean
        ' A bad connection string or a failed Open returns False instead of throwing.
        Try
            mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    '   サーバーの日付・時刻
    '------------------------------------------------------------------------------------------------
    Public Sub pfcGetSysdate()
        ' Both values come from one statement, so the date and the time are taken from the same
        ' now(). to_char returns text, which is then parsed with CInt.
        Using cmd As New NpgsqlCommand("SELECT to_char(now(), 'YYYYMMDD'), to_char(now(), 'HH24MISS')", mcnnMate)
            Using rd As NpgsqlDataReader = cmd.ExecuteReader()
                ' A SELECT without FROM returns exactly one row, so the result of Read is not
                ' checked.
                rd.Read()
                mintSYSDATE = CInt(rd.GetString(0))
                mintSYSDATE_Time = CInt(rd.GetString(1))
            End Using
        End Using
    End Sub

    '------------------------------------------------------------------------------------------------
    '   メッセージ取得　intFrom～intTo の最初のメッセージを mstrMsg_1 へ
    '   戻り値：True=あり、False=なし
    '------------------------------------------------------------------------------------------------
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' ExecuteScalar takes the first column of the first row, so ORDER BY makes the lowest
        ' MSGNO in the range win. FncGET_MSG(40, 40) returns only message 40.
        Using cmd As New NpgsqlCommand("SELECT MSG FROM M_MSG WHERE MSGNO BETWEEN @FROM AND @TO ORDER BY MSGNO", mcnnMate)
            cmd.Parameters.AddWithValue("FROM", intFrom)
            cmd.Parameters.AddWithValue("TO", intTo)
            Dim obj As Object = cmd.ExecuteScalar()
            ' No matching row gives Nothing: the method returns False and mstrMsg_1 is left
            ' untouched.
            If obj Is Nothing Then Return False
            mstrMsg_1 = CStr(obj)
            Return True
        End Using
    End Function

    '------------------------------------------------------------------------------------------------
    '   書出しファイル選択（保存ダイアログ）
    '------------------------------------------------------------------------------------------------
    Public Sub pfcCSV_Write_Main()
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' No overwrite prompt here, because an existing file is detected afterwards and
                ' reported as status 2.
                dlg.OverwritePrompt = False
                ' On Cancel or close, the status is 1 and mstrCSV_Write_File_Name keeps its
                ' earlier value.
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                    Exit Sub
                End If
                mstrCSV_Write_File_Name = dlg.FileName
            End Using
            ' Example: with Filter_Chk ".csv", typing "data" gives "data.csv", while "DATA.CSV" is
            ' left as it is.
            If Not mstrCSV_Write_File_Name.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                mstrCSV_Write_File_Name &= mstrCSV_Write_Filter_Chk
            End If
            ' Remembers the chosen folder for the next call.
            mstrCSV_Write_Path = IO.Path.GetDirectoryName(mstrCSV_Write_File_Name)
            ' 既存のファイルには書かない
            If IO.File.Exists(mstrCSV_Write_File_Name) Then
                ' The existing file is not touched; callers see status 2 and decide what to do.
                mintCSV_Write_Status = 2
            Else
                mintCSV_Write_Status = 0
            End If
        Catch ex As Exception
            ' Any exception, including one from the path handling above, ends as status 9.
            mintCSV_Write_Status = 9
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------
    '   一行書込み（Shift_JIS）
    '   戻り値：True=正常、False=異常
    '------------------------------------------------------------------------------------------------
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        Try
            ' Opens and closes the file on every call. Pass blnAppend False for the first line so
            ' the file is created or truncated, and True afterwards to add lines.
            Using sw As New IO.StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                ' Trailing CR and LF are removed, then exactly one CRLF is added, so "a" and "a"
                ' followed by CRLF both write the same line. A Nothing strText raises an exception
                ' that is not caught here.
                sw.Write(strText.TrimEnd(ControlChars.Cr, ControlChars.Lf) & vbCrLf)
            End Using
            Return True
        Catch ex As IO.IOException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    '   共通初期設定ファイルの内容
    '------------------------------------------------------------------------------------------------
    Public Structure XmlIniData
        ''' <summary>
        ''' Every field is a public String, so XmlSerializer writes each one as an element named
        ''' after the field; numeric settings are therefore stored as text.
        ''' </summary>
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        ''' <summary>
        ''' Passed unchanged to NpgsqlConnection as the connection string by pfcDBOpen.
        ''' </summary>
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
        Public Xml下代表示 As String
        Public XmlTotalPage As String
    End Structure

End Class
