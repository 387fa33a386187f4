'------------------------------------------------------------------------------------------------
'   部門マスタークラス（M_BUMON）　名称は fncBumon_Nm_Get
'------------------------------------------------------------------------------------------------
Public Class ClsBumon

    ''' <summary>
    ''' Holds a database connection and a shared ClsCommDB reference; the class declares no methods
    ''' of its own.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB

End Class
