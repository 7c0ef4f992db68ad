Imports System.Data.OracleClient
Imports System.IO
Imports clsBAIHN
Imports Xunit

''' <summary>
''' Each job of mclsBAIHN against the stand-in server (stubs/oracle-db.sh), through an opened
''' mcnnMate that is handed to mobjcommDB as a caller does. Every test starts on an empty BAIHN.
''' </summary>
Public Class mclsBAIHNTests

    ''' <summary>
    ''' This is the start date for every row the tests write; one test also uses the next day,
    ''' C_DATE + 1, so that it falls outside its date filter.
    ''' </summary>
    Private Const C_DATE As Integer = 20270401
    Private ReadOnly mcnnTest As New OracleConnection

    Public Sub New()
        mcnnTest.ConnectionString = ConnectionString()
        mcnnTest.Open()
        ' xUnit builds a new instance for each test, so BAIHN is emptied before every test through
        ' this separate checking connection.
        Scalar("DELETE FROM BAIHN")
    End Sub

    Private Shared Function ConnectionString() As String
        Return If(Environment.GetEnvironmentVariable("BAIHN_CONNECTION"), "Data Source=localhost;User Id=baihn;Password=baihn;Database=baihn")
    End Function

    ''' <summary>
    ''' Gives the first column of the first row, or Nothing when there is no row, as after the
    ''' DELETE; Using closes the reader before the next command runs on mcnnTest.
    ''' </summary>
    Private Function Scalar(ByVal strSQL As String) As Object
        Using drdTest As OracleDataReader = New OracleCommand With {.CommandText = strSQL, .Connection = mcnnTest}.ExecuteReader()
            Return If(drdTest.Read(), drdTest.Item(0), Nothing)
        End Using
    End Function

    Private Function Count(ByVal strWhere As String) As Long
        ' COUNT(*) comes back from the server as a 64-bit value, which is why the asserts compare
        ' it with Long literals such as 2L.
        Return Scalar("SELECT COUNT(*) FROM BAIHN WHERE " & strWhere)
    End Function

    ''' <summary>
    ''' Every JAN gets the same prices and start date in mudtM(1) to mudtM(n), sized n+1. With no
    ''' JANs only slot 0 exists and mintM_udt_Max is 0, which is enough for reads, counts and
    ''' deletes.
    ''' </summary>
    Private Shared Function NewBAIHN(ByVal intTenpo As Integer, ByVal intCd As Integer, ByVal intDate As Integer, ByVal ParamArray lngJAN() As Long) As mclsBAIHN
        Dim objBAIHN As New mclsBAIHN With {.mintKaisya = 1, .mintTenpo = intTenpo, .mintCd = intCd, .mstrPGMID = "test", .mintM_udt_Max = lngJAN.Length}
        objBAIHN.mcnnMate.ConnectionString = ConnectionString()
        objBAIHN.mcnnMate.Open()
        objBAIHN.mobjcommDB.mcnnMate = objBAIHN.mcnnMate
        ReDim objBAIHN.mudtM(lngJAN.Length)
        For intLine As Integer = 1 To lngJAN.Length
            objBAIHN.mudtM(intLine) = New mclsBAIHN.Data_M With {.lngJAN = lngJAN(intLine - 1), .intSTRDATE = intDate, .decUKINS = 120, .decDKINS = 80.5D, .decUKIN = 98, .decDKIN = 80.5D}
        Next
        Return objBAIHN
    End Function

    Private Shared Function ReadLog() As String
        ' The log is only appended to and is shared by all tests, so callers note its length first
        ' and search only the text after it; a missing file counts as empty.
        Return If(File.Exists("clsCommDB.log"), File.ReadAllText("clsCommDB.log"), "")
    End Function

    <Fact>
    Public Sub FncInsert_Syori_InsertsRowsMarkedZeroStampedWithDatabaseDateAndNewSeq()
        Dim objBAIHN As mclsBAIHN = NewBAIHN(1, 10, C_DATE, 11, 12, 13)
        ' Row 2 (JAN 12) is marked with intchkDelete = 1 and must not be written, so of the three
        ' rows only two are inserted and the log reports 2件.
        objBAIHN.mudtM(2).intchkDelete = 1
        Dim strLog As String = ReadLog()

        Assert.True(objBAIHN.FncInsert_Syori(True))

        Assert.Equal(2L, Count("KAISYA = 1 AND TENPO = 1 AND CD = 10 AND JAN IN (11, 13) AND UKINS = 120 AND DKIN = 80.5 AND SETDATE = TO_CHAR(SYSDATE,'YYYYMMDD') AND KOSDATE = SETDATE AND HENDATE = 0 AND PGMID = 'test'"))
        Assert.Equal(0L, Count("JAN = 12"))
        ' The next NEXTVAL should be one more than mintMoniterSEQ, so the insert stored the last
        ' value it drew from SEQ_HACYU_888.
        Assert.Equal(CLng(objBAIHN.mintMoniterSEQ) + 1, CLng(Scalar("SELECT SEQ_HACYU_888.NEXTVAL FROM DUAL")))
        Assert.Contains("予約番号 : 10 ,2件追加登録しました。", ReadLog().Substring(strLog.Length))
    End Sub

    <Fact>
    Public Sub FncBAIHN_Insert_Syori_RegistersEveryStore()
        ' The store in the object is 0 because the stores come from the array: 2 JANs times stores
        ' 1, 2 and 3 gives 6 rows.
        Assert.True(NewBAIHN(0, 10, C_DATE, 11, 12).FncBAIHN_Insert_Syori(New Integer() {1, 2, 3}))

        Assert.Equal(6L, Count("CD = 10 AND TENPO IN (1, 2, 3)"))
    End Sub

    <Fact>
    Public Sub FncBAIHN_Insert_Syori_OneFailingInsertRollsBackEveryStoreAndLogsItsSQL()
        ' This row for store 2, JAN 12 makes the later insert for store 2 fail.
        Assert.True(NewBAIHN(2, 10, C_DATE, 12).FncInsert_Syori(True))
        Dim objBAIHN As mclsBAIHN = NewBAIHN(0, 10, C_DATE, 11, 12)
        Dim strLog As String = ReadLog()

        Assert.False(objBAIHN.FncBAIHN_Insert_Syori(New Integer() {1, 2, 3}))

        Assert.Equal(1L, Count("CD = 10"))
        ' The failing SQL stays in mstrSQL and is logged under clsBAIHN, not under the object's
        ' mstrPGMID.
        Assert.Contains("ERR clsBAIHN " & objBAIHN.mstrSQL, ReadLog().Substring(strLog.Length))
    End Sub

    <Fact>
    Public Sub FncData_Get_FillsRowsFromIndexOne()
        Assert.True(NewBAIHN(1, 10, C_DATE, 11, 12).FncInsert_Syori(True))
        Dim objBAIHN As mclsBAIHN = NewBAIHN(1, 10, C_DATE)

        Assert.True(objBAIHN.FncData_Get())

        Assert.Equal(2, objBAIHN.mintM_Raed_Max)
        Assert.Equal(New Long() {11, 12}, New Long() {objBAIHN.mudtM(1).lngJAN, objBAIHN.mudtM(2).lngJAN}.OrderBy(Function(lng) lng))
        Assert.Equal(C_DATE, objBAIHN.mudtM(1).intSTRDATE)
        Assert.Equal(80.5D, objBAIHN.mudtM(2).decDKINS)
    End Sub

    <Fact>
    Public Sub FncGetCount_CountsOnlyThisReservation()
        Assert.True(NewBAIHN(1, 10, C_DATE, 11, 12).FncInsert_Syori(True))
        Assert.True(NewBAIHN(2, 10, C_DATE, 11).FncInsert_Syori(True))

        Assert.Equal(2, NewBAIHN(1, 10, C_DATE).FncGetCount())
        ' The count is filtered on store and code: store 2 and code 11 are both left out.
        Assert.Equal(0, NewBAIHN(1, 11, C_DATE).FncGetCount())
    End Sub

    <Fact>
    Public Sub FncJAN_Chk_IsFalseOnlyWhenTheReservationHoldsTheBarcode()
        Assert.True(NewBAIHN(1, 10, C_DATE, 11).FncInsert_Syori(True))
        Dim objBAIHN As mclsBAIHN = NewBAIHN(1, 10, C_DATE)

        objBAIHN.mlngJAN = 11
        Assert.False(objBAIHN.FncJAN_Chk())
        objBAIHN.mlngJAN = 12
        Assert.True(objBAIHN.FncJAN_Chk())
        objBAIHN.mintTenpo = 2
        objBAIHN.mlngJAN = 11
        ' The same JAN under another store is not held by this reservation, so the check gives
        ' True.
        Assert.True(objBAIHN.FncJAN_Chk())
    End Sub

    <Fact>
    Public Sub FncDelete_Syori_DeletesEveryBarcodeOfThisReservationOnly()
        Assert.True(NewBAIHN(0, 10, C_DATE, 11, 12).FncBAIHN_Insert_Syori(New Integer() {1, 2}))
        Assert.True(NewBAIHN(1, 20, C_DATE, 11).FncInsert_Syori(True))
        Dim objBAIHN As mclsBAIHN = NewBAIHN(1, 10, C_DATE)
        Dim strLog As String = ReadLog()

        Assert.True(objBAIHN.FncDelete_Syori())

        Assert.Equal(0L, Count("TENPO = 1 AND CD = 10"))
        ' Five rows were written (stores 1 and 2 times JANs 11 and 12, plus store 1 code 20 JAN
        ' 11), and deleting store 1 code 10 removes two of them, leaving 3.
        Assert.Equal(3L, Count("1 = 1"))
        Assert.Equal(CLng(objBAIHN.mintMoniterSEQ) + 1, CLng(Scalar("SELECT SEQ_HACYU_888.NEXTVAL FROM DUAL")))
        Assert.Contains("店舗番号 : 1 ,予約番号 : 10 ,削除しました。", ReadLog().Substring(strLog.Length))
    End Sub

    <Fact>
    Public Sub CSVInsert_RunsInTheCallersTransaction()
        Dim objBAIHN As mclsBAIHN = NewBAIHN(1, 10, C_DATE)
        For Each lngJAN As Long In New Long() {11, 12}
            objBAIHN.subClear()
            ' After subClear, slot 0 carries the start date and price of the single CSV row, and
            ' the barcode comes from mlngJAN.
            objBAIHN.mudtM(0).intSTRDATE = C_DATE
            objBAIHN.mudtM(0).decUKIN = 98.5D
            objBAIHN.mlngJAN = lngJAN
            objBAIHN.SubCSV_Insert_SQL()
            ' The transaction is begun after the SQL is built but before it runs; the command runs
            ' in it, so the commit keeps JAN 11 and the rollback drops JAN 12.
            objBAIHN.mtrnOracle = objBAIHN.mcnnMate.BeginTransaction()
            Assert.True(objBAIHN.FncSQL_Write_Exec_NO())
            If lngJAN = 11 Then objBAIHN.mtrnOracle.Commit() Else objBAIHN.mtrnOracle.Rollback()
        Next

        Assert.Equal(1L, Count("TENPO = 1 AND CD = 10 AND JAN = 11 AND STRDATE = 20270401 AND UKIN = 98.5 AND HENDATE = 0 AND PGMID = 'test'"))
        Assert.Equal(0L, Count("JAN = 12"))
    End Sub

    <Fact>
    Public Sub CSVDelete_DeletesOneBarcode()
        Dim objBAIHN As mclsBAIHN = NewBAIHN(1, 10, C_DATE, 11, 12)
        Assert.True(objBAIHN.FncInsert_Syori(True))

        objBAIHN.mstrSQL = ""
        objBAIHN.mlngJAN = 11
        objBAIHN.SubCSV_Delate_SQL()
        Assert.True(objBAIHN.FncSQL_Write_Exec_NO())

        Assert.Equal(0L, Count("JAN = 11"))
        Assert.Equal(1L, Count("JAN = 12"))
    End Sub

    <Fact>
    Public Sub Fnc売変適用取得_TakesBothEndsOfTheRangesAndOnlyTheDate()
        ' Stores 1 to 4 hold code 10 with JANs 11 and 12. Store 2 also holds code 11 JAN 13, code
        ' 12 JAN 13, and code 10 JAN 14 on the next day.
        Assert.True(NewBAIHN(0, 10, C_DATE, 12, 11).FncBAIHN_Insert_Syori(New Integer() {1, 2, 3, 4}))
        Assert.True(NewBAIHN(0, 11, C_DATE, 13).FncBAIHN_Insert_Syori(New Integer() {2}))
        Assert.True(NewBAIHN(0, 12, C_DATE, 13).FncBAIHN_Insert_Syori(New Integer() {2}))
        Assert.True(NewBAIHN(0, 10, C_DATE + 1, 14).FncBAIHN_Insert_Syori(New Integer() {2}))
        Dim dtbData As New DataTable

        Assert.True(NewBAIHN(0, 0, C_DATE).Fnc売変適用取得(dtbData, 2, 3, C_DATE, 10, 11))

        ' Stores 2 to 3 with codes 10 to 11 on C_DATE leave out stores 1 and 4, code 12 and the
        ' next-day row. The five rows left come back ordered by store, code and JAN.
        Assert.Equal(New String() {"2/10/11", "2/10/12", "2/11/13", "3/10/11", "3/10/12"}, dtbData.Rows.Cast(Of DataRow).Select(Function(dtr) dtr("TENPO") & "/" & dtr("CD") & "/" & dtr("JAN")))
    End Sub

    <Fact>
    Public Sub FailingQueries_ReturnFailureAndLogTheirSQL_EvenBeforeAnyRead()
        ' mcnnMate is never opened and no keys are set, so every query fails.
        Dim objBAIHN As New mclsBAIHN With {.mstrPGMID = "test"}
        Dim strLog As String = ReadLog()

        Assert.Equal(-1, objBAIHN.FncGetCount())
        Assert.False(objBAIHN.FncJAN_Chk())
        Assert.False(objBAIHN.Fnc売変適用取得(New DataTable, 1, 2, C_DATE, 1, 2))
        Assert.False(objBAIHN.FncData_Get())

        strLog = ReadLog().Substring(strLog.Length)
        ' FncGetCount logs under clsBAIHN with every key still 0 and returns -1; the other three
        ' log under the object's mstrPGMID.
        Assert.Contains("ERR clsBAIHN  SELECT COUNT(*)  FROM BAIHN WHERE    KAISYA = 0   AND TENPO  = 0   AND CD = 0", strLog)
        Assert.Contains("ERR test  SELECT ", strLog)
    End Sub

End Class
