'------------------------------------------------------------------------------------------------
'   顧客マスタークラス（M_KYAKU）
'------------------------------------------------------------------------------------------------
Public Class ClsKyaku

    ''' <summary>
    ''' Looks up one customer in M_KYAKU by company and code. Slot 0 of mudtKMF holds both the input
    ''' keys and the output record. Callers set mintKAISYA and mlngCD in mudtKMF(0), call fnc顧客_get,
    ''' and read the name and the three class values from the same slot. mcnnMate must already be
    ''' open.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    ''' <summary>
    ''' The bound is 0, so the array holds exactly one element and only index 0 is used.
    ''' </summary>
    Public mudtKMF(0) As udtKMF

    Public Structure udtKMF
        Public mintKAISYA As Integer        ' キー
        Public mlngCD As Long               ' キー
        Public mstrNM As String
        Public mintSKUBN1 As Integer        ' 会社
        Public mintSKUBN2 As Integer        ' 船名
        Public mintSKUBN3 As Integer        ' 部署
    End Structure

    ' mudtKMF(0) のキーの顧客を読む。戻り値：True=あり
    Public Function fnc顧客_get() As Boolean
        Using cmd As New NpgsqlCommand("SELECT NM, SKUBN1, SKUBN2, SKUBN3 FROM M_KYAKU WHERE KAISYA = @KAISYA AND CD = @CD", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mudtKMF(0).mintKAISYA)
            cmd.Parameters.AddWithValue("CD", mudtKMF(0).mlngCD)
            Using rd As NpgsqlDataReader = cmd.ExecuteReader()
                ' With no row, the method returns False and the name and class fields keep their
                ' previous values. Only the first row is read.
                If Not rd.Read() Then Return False
                mudtKMF(0).mstrNM = rd.GetString(0)
                mudtKMF(0).mintSKUBN1 = rd.GetInt32(1)
                mudtKMF(0).mintSKUBN2 = rd.GetInt32(2)
                mudtKMF(0).mintSKUBN3 = rd.GetInt32(3)
                Return True
            End Using
        End Using
    End Function

End Class
