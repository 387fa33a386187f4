'------------------------------------------------------------------------------------------------
'   システムマスタークラス（M_SYSTEM）
'------------------------------------------------------------------------------------------------
Public Class ClsSystm

    ''' <summary>
    ''' Holds one company's system record in mudtSYSTM(0). subシステム_Clear_All resets every slot,
    ''' including the key, to zero and empty strings. Callers must therefore set
    ''' mudtSYSTM(0).mintKAISYA after clearing and before calling fncシステム_get, which fills the start
    ''' month, closing day, address, name and phone from M_SYSTEM over the open mcnnMate.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    ''' <summary>
    ''' The bound is 0, so the array has a single element; the clear loop runs once.
    ''' </summary>
    Public mudtSYSTM(0) As udtSYSTM

    Public Structure udtSYSTM
        Public mintKAISYA As Integer        ' キー
        Public mintHAJIME As Integer        ' 期首
        Public mintSIME As Integer          ' 締日
        Public mstrADDR1 As String
        Public mstrADDR2 As String
        Public mstrNM As String
        Public mstrTEL As String
    End Structure

    Public Sub subシステム_Clear_All()
        For i As Integer = 0 To mudtSYSTM.Length - 1
            ' New zeroes the integers and leaves the strings Nothing. The lines below replace
            ' Nothing with "" so display code can use the strings directly.
            mudtSYSTM(i) = New udtSYSTM
            mudtSYSTM(i).mstrADDR1 = ""
            mudtSYSTM(i).mstrADDR2 = ""
            mudtSYSTM(i).mstrNM = ""
            mudtSYSTM(i).mstrTEL = ""
        Next
    End Sub

    ' mudtSYSTM(0).mintKAISYA の行を読む。戻り値：True=あり
    Public Function fncシステム_get() As Boolean
        Using cmd As New NpgsqlCommand("SELECT HAJIME, SIME, ADDR1, ADDR2, NM, TEL FROM M_SYSTEM WHERE KAISYA = @KAISYA", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mudtSYSTM(0).mintKAISYA)
            Using rd As NpgsqlDataReader = cmd.ExecuteReader()
                ' A missing company returns False and leaves the slot's data fields as they were.
                If Not rd.Read() Then Return False
                mudtSYSTM(0).mintHAJIME = rd.GetInt32(0)
                mudtSYSTM(0).mintSIME = rd.GetInt32(1)
                mudtSYSTM(0).mstrADDR1 = rd.GetString(2)
                mudtSYSTM(0).mstrADDR2 = rd.GetString(3)
                mudtSYSTM(0).mstrNM = rd.GetString(4)
                mudtSYSTM(0).mstrTEL = rd.GetString(5)
                Return True
            End Using
        End Using
    End Function

End Class
