'------------------------------------------------------------------------------------------------
'   担当者マスタークラス（M_TANTO）
'------------------------------------------------------------------------------------------------
Public Class ClsTanto

    ''' <summary>
    ''' Looks up an operator name in M_TANTO by company and code over the open mcnnMate. The name
    ''' goes into mstrTanto_Name only when the row is found.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mstrTanto_Name As String = ""

    ' 会社・担当者コードの担当者名を mstrTanto_Name へ。戻り値：True=あり
    Public Function fnc担当者_Check(ByVal intKaisya As Integer, ByVal lngCd As Long) As Boolean
        Using cmd As New NpgsqlCommand("SELECT NAME FROM M_TANTO WHERE KAISYA = @KAISYA AND CD = @CD", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", intKaisya)
            cmd.Parameters.AddWithValue("CD", lngCd)
            Dim obj As Object = cmd.ExecuteScalar()
            ' When no row is found, the method returns False and the previous name stays.
            If obj Is Nothing Then Return False
            mstrTanto_Name = CStr(obj)
            Return True
        End Using
    End Function

End Class
