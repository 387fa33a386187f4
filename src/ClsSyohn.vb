'------------------------------------------------------------------------------------------------
'   商品マスタークラス（M_SYOHN）
'------------------------------------------------------------------------------------------------
Public Class ClsSyohn

    ''' <summary>
    ''' Looks up a product name in M_SYOHN. Callers set mintKaisya, mintTenpo and mlngCd, call
    ''' fncSyohn_Check over the open mcnnMate, and read the result from mstrSyohn_Name.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mintKaisya As Integer
    Public mintTenpo As Integer
    Public mlngCd As Long
    Public mstrSyohn_Name As String = ""

    ' 会社・店舗・商品コードの商品名を mstrSyohn_Name へ。戻り値：True=あり
    Public Function fncSyohn_Check() As Boolean
        Using cmd As New NpgsqlCommand("SELECT NAME FROM M_SYOHN WHERE KAISYA = @KAISYA AND TENPO = @TENPO AND CD = @CD", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mintKaisya)
            cmd.Parameters.AddWithValue("TENPO", mintTenpo)
            cmd.Parameters.AddWithValue("CD", mlngCd)
            Dim obj As Object = cmd.ExecuteScalar()
            ' When nothing is found, mstrSyohn_Name still holds the previous name, so check the
            ' return value first.
            If obj Is Nothing Then Return False
            mstrSyohn_Name = CStr(obj)
            Return True
        End Using
    End Function

End Class
