Imports System.Data.OracleClient
Imports System.IO
''' <summary>
''' The system's common DB helper: the database date, a new monitor SEQ and the log. Its queries run
''' on mcnnMate, which the caller hands in or opens.
''' </summary>
Public Class mclsCommDB

    Public mcnnMate As New OracleConnection             'DB connection
    Public mintSYSDATE As Integer                       'database date (YYYYMMDD)
    Public mintSYSDATE_Time As Integer                  'database time (HHMMSS)
    Public mintHacyuSEQ_888 As Integer                  'last SEQ taken from SEQ_HACYU_888

    Private Const C_PGMID As String = "clsCommDB"
    Private Const C_LOGFILE As String = "clsCommDB.log" 'in the current directory

    Public Function pfcGetSysdate() As Boolean
        Dim drdMate As OracleDataReader = fncSQL_Read_Exec(" SELECT TO_CHAR(SYSDATE,'YYYYMMDD'), TO_CHAR(SYSDATE,'HH24MISS') FROM DUAL ")
        If drdMate Is Nothing Then Return False
        drdMate.Read()
        mintSYSDATE = drdMate.Item(0)
        mintSYSDATE_Time = drdMate.Item(1)
        drdMate.Close()
        Return True
    End Function

    Public Function pfcGetHacyuSEQ_888() As Boolean
        Dim drdMate As OracleDataReader = fncSQL_Read_Exec(" SELECT SEQ_HACYU_888.NEXTVAL FROM DUAL ")
        If drdMate Is Nothing Then Return False
        drdMate.Read()
        mintHacyuSEQ_888 = drdMate.Item(0)
        drdMate.Close()
        Return True
    End Function

    ''' <summary>
    ''' Runs a query on mcnnMate. A failure is logged, and Nothing is returned.
    ''' </summary>
    Private Function fncSQL_Read_Exec(ByVal strSQL As String) As OracleDataReader
        Try
            Return New OracleCommand With {.CommandText = strSQL, .Connection = mcnnMate}.ExecuteReader()
        Catch objExcept As Exception
            psbログ出力ERR(C_PGMID, strSQL, objExcept)
            Return Nothing
        End Try
    End Function

    Public Sub psbログ出力(ByVal strMessage As String)
        File.AppendAllText(C_LOGFILE, Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & strMessage & vbCrLf)
    End Sub

    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal objExcept As Exception)
        psbログ出力("ERR " & strPGMID & " " & strSQL & " " & objExcept?.Message)
    End Sub
End Class
