'------------------------------------------------------------------------------------------------
'   店舗マスタークラス（M_TENPO）
'------------------------------------------------------------------------------------------------
Public Class ClsTenpo

    ''' <summary>
    ''' Returns a company's stores, code and name, ordered by code as a DataTable filled over
    ''' mcnnMate.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB

    ' 会社の店舗一覧（CD, NAME　コード順）
    Public Function fncTenpo_List(ByVal intKaisya As Integer) As DataTable
        ' A company with no stores gives a table with no rows, not Nothing.
        Dim dtb As New DataTable
        Using cmd As New NpgsqlCommand("SELECT CD, NAME FROM M_TENPO WHERE KAISYA = @KAISYA ORDER BY CD", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", intKaisya)
            Using da As New NpgsqlDataAdapter(cmd)
                da.Fill(dtb)
            End Using
        End Using
        Return dtb
    End Function

End Class
