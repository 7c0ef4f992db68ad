''' <summary>
''' The library's example: a reservation of two barcodes for stores 1 and 2 is registered, read,
''' counted, checked, listed for its start date and deleted. The connection string comes from
''' BAIHN_CONNECTION (README.md).
''' </summary>
Module Program

    ''' <summary>
    ''' BAIHN_CONNECTION is used when it is set; otherwise the same local default as the tests is
    ''' used.
    ''' </summary>
    Sub Main()
        Dim objBAIHN As New clsBAIHN.mclsBAIHN
        Dim dtbData As New DataTable

        With objBAIHN
            .mcnnMate.ConnectionString = If(Environment.GetEnvironmentVariable("BAIHN_CONNECTION"), "Data Source=localhost;User Id=baihn;Password=baihn;Database=baihn")
            .mcnnMate.Open()
            ' mobjcommDB runs its SYSDATE and SEQ queries on its own mcnnMate, so it is handed
            ' this opened connection in place of the unopened one it was created with.
            .mobjcommDB.mcnnMate = .mcnnMate

            .mintKaisya = 1
            .mintCd = 500
            .mstrPGMID = "example"
            .mintM_udt_Max = 2
            ' Rows are read from index 1 to mintM_udt_Max, so the array gets one slot more than
            ' the two rows and slot 0 is left unused.
            ReDim .mudtM(2)
            .mudtM(1) = New clsBAIHN.mclsBAIHN.Data_M With {.lngJAN = 4901234567894, .intSTRDATE = 20270401, .decUKINS = 120, .decDKINS = 80.5D, .decUKIN = 98, .decDKIN = 80.5D}
            .mudtM(2) = New clsBAIHN.mclsBAIHN.Data_M With {.lngJAN = 4909876543213, .intSTRDATE = 20270401, .decUKINS = 300, .decDKINS = 210, .decUKIN = 258, .decDKIN = 210}
            ' Each store in the array gets both rows, so four rows are written: two JANs for store
            ' 1 and two for store 2.
            Console.WriteLine("FncBAIHN_Insert_Syori (stores 1, 2): " & .FncBAIHN_Insert_Syori(New Integer() {1, 2}))

            .mintTenpo = 1
            ' FncData_Get refills mudtM from index 1 for the store in mintTenpo and sets
            ' mintM_Raed_Max to the number of rows it read.
            Console.WriteLine("FncData_Get (store 1): " & .FncData_Get() & ", " & .mintM_Raed_Max & " rows")
            For intLine As Integer = 1 To .mintM_Raed_Max
                Console.WriteLine("  JAN " & .mudtM(intLine).lngJAN & " from " & .mudtM(intLine).intSTRDATE & ": " & .mudtM(intLine).decUKINS & " -> " & .mudtM(intLine).decUKIN)
            Next
            Console.WriteLine("FncGetCount (store 1): " & .FncGetCount())
            .mlngJAN = 4901234567894
            Console.WriteLine("FncJAN_Chk (JAN " & .mlngJAN & ", False when held): " & .FncJAN_Chk())

            ' The arguments are stores 1 to 2, the start date, and codes 500 to 500, with both
            ' ends included, so all four rows are expected.
            Console.WriteLine("Fnc売変適用取得 (stores 1-2, 20270401): " & .Fnc売変適用取得(dtbData, 1, 2, 20270401, 500, 500) & ", " & dtbData.Rows.Count & " rows")
            For Each dtrRow As DataRow In dtbData.Rows
                Console.WriteLine("  store " & dtrRow("TENPO") & " JAN " & dtrRow("JAN") & ": " & dtrRow("UKINS") & " -> " & dtrRow("UKIN"))
            Next

            ' FncDelete_Syori deletes for the single store in mintTenpo, so each store is set and
            ' deleted in turn, and its count afterwards should be 0.
            For Each intTenpo As Integer In New Integer() {1, 2}
                .mintTenpo = intTenpo
                Console.WriteLine("FncDelete_Syori (store " & intTenpo & "): " & .FncDelete_Syori() & ", " & .FncGetCount() & " rows left")
            Next

            .mcnnMate.Close()
        End With
    End Sub

End Module
