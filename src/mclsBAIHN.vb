' Reads, counts, inserts and deletes rows of the Oracle table BAIHN for a company, store and code,
' holding JAN-level rows in the mudtM array of Data_M. Callers set the public key fields first.
' Each method then builds SQL text in the shared mstrSQL and passes it to fncSQL_Read_Exec for
' queries or FncSQL_Write_Exec for writes, both of which run on the single command mcmdMate over
' mcnnMate. Query results come back in the shared reader mdrdMate, and each calling method closes
' it itself. Writes join mtrnOracle, which the delete and insert methods begin, then commit and
' log on success or roll back on failure.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Public Class mclsBAIHN

    '#########################################################
    'b@ु@HVKpί°ϋ
    '#########################################################

    '############################################################################
    '   قΜgpθ`
    '############################################################################
    Public mcnnMate As New OracleConnection            'DBRlN^
    ''' <summary>
    ''' Shared helper that supplies the date, time and sequence values and writes both the info log
    ''' and the error log for this class.
    ''' </summary>
    Public mobjcommDB As New clsCommDB.mclsCommDB 'CommonΜNX
    Public mintKaisya As Integer                       'νΝ¶
    Public mintTenpo As Integer                        'TMSiΪTBκ)
    ''' <summary>
    ''' Together with mintKaisya and mintTenpo this forms the key used by every query, delete and
    ''' insert here, except Fnc売変適用取得, which takes a code range instead.
    ''' </summary>
    Public mintCd As Integer                           'TMSiΪTBκ)
    ''' <summary>
    ''' Read only by FncJAN_Chk, SubCSV_Insert_SQL and SubCSV_Delate_SQL; the row-by-row inserts
    ''' take lngJAN from each Data_M instead.
    ''' </summary>
    Public mlngJAN As Long                             '
    Public mintGyo As Integer                          ' s
    Public mstrPGMID As String                         'PGMID
    ''' <summary>
    ''' Highest index filled by FncData_Get. Because rows start at index 1, this equals the number
    ''' of rows read.
    ''' </summary>
    Public mintM_Raed_Max As Integer                   'ζΎAMbZ[ΙΜi[@
    ''' <summary>
    ''' Upper bound of the insert loop in FncInsert_Syori. Nothing in this class sets it, so the
    ''' caller must, and it must not exceed the upper bound of mudtM.
    ''' </summary>
    Public mintM_udt_Max As Integer                    'ζΎAMbZ[ΙΜi[@
    Public mblnMoniter As Boolean                      'j^[ΟXp
    ''' <summary>
    ''' Overwritten with the sequence from mobjcommDB each time a delete or insert run starts.
    ''' </summary>
    Public mintMoniterSEQ As Integer                   'j^[pVKKV`SEQ
    Public mlngTANTO As Long                           'SΦ
    ''' <summary>
    ''' Written unchanged into the TNMTNO column of every inserted row.
    ''' </summary>
    Public mintTNMTNO As Integer                       'c@β¦TB

    '################################################################################
    '   ΞXe[uΩe
    '################################################################################
    'TMSiΪTBκ)
    Public Structure Data_M
        Public lngJAN As Long         'AN
        Public intSTRDATE As Integer   ' 
        Public decUKINS As Decimal 'όΰΏ
        Public decDKINS As Decimal 'όΰΏ
        Public decUKIN As Decimal  'όγ
        Public decDKIN As Decimal  'όγ
        ''' <summary>
        ''' FncInsert_Syori skips rows where this is nonzero. FncData_Get leaves it at 0, so fetched
        ''' rows are inserted unless the caller marks them.
        ''' </summary>
        Public intchkDelete As Integer
    End Structure

    'ΟΚθίΝ
    Public mudtM() As Data_M

    '################################################################################
    '   CRρΜίΝθ`
    '################################################################################
    Public mstrSQL As String 'SQL¶

    '################################################################################
    '   CRpΤέΎΎ ΨΨΨΨ
    '################################################################################
    Private mdrdMate As OracleDataReader  'Ι³pOracleDataReaderNX 
    ''' <summary>
    ''' One command object is reused by every statement. Its Transaction property keeps the last
    ''' value that a write assigned.
    ''' </summary>
    Private mcmdMate As New OracleCommand 'CRpΙNXΜNXΙΗΑΎΎ ΨΨΨΨ
    ''' <summary>
    ''' A transaction begun outside can be used by FncSQL_Write_Exec_NO and by
    ''' FncInsert_Syori(False), neither of which begins or ends one.
    ''' </summary>
    Public mtrnOracle As OracleTransaction 'fξ σ­{ξ σEΎΎ ΨΨΨΨ

    '###############################################################################
    '   e[uΦAΏΜ`
    '###############################################################################
    Private mintIns_Co As Integer '@}Έο
    Private mintUpd_Co As Integer          ' XVο
    Private mintDel_Co As Integer
    ''' <summary>
    ''' Taken from mobjcommDB once at the start of each write run, so every row inserted in that run
    ''' carries the same SETDATE, KOSDATE and KOSTIME.
    ''' </summary>
    Private mintSysDate As Integer         ' VXeΪt(YYYYMMDD)
    Private mintSysTime As Integer         ' VXeΤ(HHMMSS)

    '################################################################################
    '   ^
    '################################################################################
    Private Const C_PGMID As String = "clsBAIHN"    'PGMID

    '################################################################################
    '   Φ`
    '################################################################################
    '   [@\Φ`
    Private Const 新規 As Integer = 1
    Private Const 変更 As Integer = 2
    Private Const 削除 As Integer = 3

    '################################################################################    
    '   ΪΡfίέ(clsbaihn.csv)
    '################################################################################

    Public Function FncJAN_Chk() As Boolean
        '####### Ogά ############################################################
        '	@\Fήΐiέ^U^j
        '
        '	@\T v:ϋ
        '	  Fήΐiέ^U^j
        '
        '#######################################################################
        Dim blnRtn As Boolean

        ' Returns False when at least one row already exists for this company, store, code and
        ' barcode or the query fails, and True when none does.
        blnRtn = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " SELECT COUNT(*)  FROM BAIHN "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "   KAISYA = " & mintKaisya                                         'ρC
        mstrSQL = mstrSQL & "   AND TENPO  = " & mintTenpo                                          'X
        mstrSQL = mstrSQL & "   AND CD  = " & mintCd
        mstrSQL = mstrSQL & "   AND JAN = " & mlngJAN
        ' A failed query also yields False, so the result alone cannot tell an existing row from a
        ' database error; only the error log shows which it was.
        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .Read = True Then
                    ' COUNT(*) returns one row, so Read normally succeeds. CInt converts the
                    ' Oracle number to an Integer.
                    If CInt(.Item(0)) > 0 Then
                        blnRtn = False
                    End If
                End If
            End With
        Else
            blnRtn = False
        End If
        ' fncSQL_Read_Exec leaves the reader open, and closing it here frees it before the next
        ' statement runs on the shared command.
        If Not mdrdMate Is Nothing Then
            Call mdrdMate.Close()
        End If

        Return blnRtn
    End Function

    ''' <summary>
    ''' Builds, without running, an INSERT of the single row in mudtM(0) for the current company,
    ''' store, code and mlngJAN. FncSQL_Write_Exec_NO can run it inside mtrnOracle.
    ''' </summary>
    Public Sub SubCSV_Insert_SQL()
        '####### Ogά ############################################################
        '	@\Fήΐiέ^U^j
        '
        '	@\T v:ϋ
        '	  Fήΐiέ^U^j
        '
        '#######################################################################
        mstrSQL = " INSERT INTO BAIHN ( "           ' @€@VKo^
        mstrSQL = mstrSQL & "  KAISYA  "                 'ρC
        mstrSQL = mstrSQL & " ,TENPO   "                'X
        mstrSQL = mstrSQL & " ,CD      "                'ώPΖ}XΜόCD
        mstrSQL = mstrSQL & " ,JAN     "                ' 
        mstrSQL = mstrSQL & " ,STRDATE "                ' 
        mstrSQL = mstrSQL & " ,UKINS    "               'ό 
        mstrSQL = mstrSQL & " ,DKINS    "               'ό 
        mstrSQL = mstrSQL & " ,UKIN    "                'όγ
        mstrSQL = mstrSQL & " ,DKIN    "                'όγ
        mstrSQL = mstrSQL & " ,SETDATE "                'Έϋϊt
        mstrSQL = mstrSQL & " ,HENDATE "                'Xϊt
        mstrSQL = mstrSQL & " ,KOSDATE "                '@oΟXVϊt(YYYYMMDD)
        mstrSQL = mstrSQL & " ,KOSTIME "                '@oΟXVήΤ(HHMMSS)
        mstrSQL = mstrSQL & " ,TNMTNO  "                'c@β¦TB
        mstrSQL = mstrSQL & " ,PGMID   "                'PGM-ID
        mstrSQL = mstrSQL & " ) VALUES ( "          'l
        mstrSQL = mstrSQL & "   " & mintKaisya.ToString()        'ρC
        mstrSQL = mstrSQL & " , " & mintTenpo.ToString()        'X
        mstrSQL = mstrSQL & " , " & mintCd.ToString()            'ώPΖ}XΜόCD
        mstrSQL = mstrSQL & " ," & mlngJAN.ToString()            ' 
        ' mudtM must have at least index 0, for example after subClear. The JAN written is
        ' mlngJAN, not mudtM(0).lngJAN.
        mstrSQL = mstrSQL & " ," & mudtM(0).intSTRDATE.ToString()             ' 
        mstrSQL = mstrSQL & " ," & mudtM(0).decUKINS.ToString()           ' ό
        mstrSQL = mstrSQL & " ," & mudtM(0).decDKINS.ToString()           ' ό
        mstrSQL = mstrSQL & " ," & mudtM(0).decUKIN.ToString()           ' όΰ‘
        mstrSQL = mstrSQL & " ," & mudtM(0).decDKIN.ToString()            ' όΰ‘
        ' Dates here come from the local clock through Now, unlike subMakeSQL_Insert_M, which uses
        ' the values fetched from mobjcommDB into mintSysDate and mintSysTime.
        mstrSQL = mstrSQL & " , " & Format(Now, "yyyyMMdd")    'Έϋϊt
        ' HENDATE is written as 0 on every insert.
        mstrSQL = mstrSQL & " , 0 "    'Έϋϊt
        mstrSQL = mstrSQL & " , " & Format(Now, "yyyyMMdd") 'Xϊt
        ' As an unquoted literal the leading zero is lost: 09:05:07 gives 090507, which Oracle
        ' reads as the number 90507.
        mstrSQL = mstrSQL & " , " & Format(Now, "HHmmss")                     '@oΟXVϊt
        mstrSQL = mstrSQL & " , " & mintTNMTNO.ToString()                     'c@β¦TB
        ' Single quotes are doubled, so a PGMID of a'b becomes the literal 'a''b'.
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'" 'PGM-ID
        mstrSQL = mstrSQL & "  ) "
    End Sub
    ''' <summary>
    ''' Appends a DELETE for one JAN row to mstrSQL instead of assigning it. mstrSQL must therefore
    ''' be empty beforehand, or the result is the earlier text followed by this statement.
    ''' </summary>
    Public Sub SubCSV_Delate_SQL()
        '####### Ogά ############################################################
        '	@\Fήΐiέ^U^j
        '
        '	@\T v:ϋ
        '	@ CSV poΈίήΉήΏ­Ό½'΄
        '	  Fήΐiέ^U^j
        '
        '#######################################################################
        mstrSQL = mstrSQL & " DELETE FROM BAIHN "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "   KAISYA = " & mintKaisya                                         'ρC
        mstrSQL = mstrSQL & "   AND TENPO  = " & mintTenpo                                          'X
        mstrSQL = mstrSQL & "   AND CD  = " & mintCd
        mstrSQL = mstrSQL & "   AND JAN = " & mlngJAN
    End Sub
    '##############################################################################
    '   CRpΤέΎΎ ΨΨΨΨ
    '##############################################################################

    Public Sub subClear()

        ' Leaves one zeroed Data_M at index 0, which is the slot SubCSV_Insert_SQL reads.
        ReDim mudtM(0)

    End Sub


    ''' <summary>
    ''' Loads every BAIHN row for the current company, store and code into mudtM, starting at index
    ''' 1, and returns False only when the query fails.
    ''' </summary>
    Public Function FncData_Get() As Boolean
        '##############################################################################
        '   @\ }X^f[^ζΎ
        '
        '   @\T v:ϋ
        '
        '       }X^f[^ζΎΖ»ΜώΚΎΌέ΄²ήέ½Β·θ
        '
        '##############################################################################
        Dim blnRst As Boolean
        mstrSQL = ""
        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & "   NVL(JAN     ,0 ) AS JAN "           '  
        mstrSQL = mstrSQL & "  ,NVL(STRDATE ,0 ) AS STRDATE "                'KpJn
        mstrSQL = mstrSQL & "  ,NVL(UKINS   ,0 ) AS UKINS "           'όΰΏ
        mstrSQL = mstrSQL & "  ,NVL(DKINS   ,0 ) AS DKINS "           'όΰΏ
        mstrSQL = mstrSQL & "  ,NVL(UKIN    ,0 ) AS UKIN "            'όΰ
        mstrSQL = mstrSQL & "  ,NVL(DKIN    ,0 ) AS DKIN "            'όΰ
        mstrSQL = mstrSQL & " FROM BAIHN"
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "   KAISYA = " & mintKaisya 'ρC
        mstrSQL = mstrSQL & "   AND TENPO  = " & mintTenpo 'X
        mstrSQL = mstrSQL & "   AND CD = " & mintCd
        mintM_Raed_Max = 0
        If fncSQL_Read_Exec() = True Then
            ' ReDim to -1 empties the array, so the first ReDim Preserve below creates indices 0
            ' and 1 and index 0 stays zeroed. With three rows the loop ends with mintM_Raed_Max =
            ' 3 and mudtM(0..3). On failure mudtM keeps its previous contents.
            ReDim mudtM(-1)

            Do Until mdrdMate.Read() = False

                mintM_Raed_Max += 1
                ReDim Preserve mudtM(mintM_Raed_Max)

                With mudtM(mintM_Raed_Max)


                    ' Reader Items are typed Object, so these assignments compile only because
                    ' Option Strict is Off and are converted at run time. NVL in the query keeps
                    ' DBNull from reaching them.
                    .lngJAN = mdrdMate.Item("JAN")
                    .intSTRDATE = mdrdMate.Item("STRDATE")
                    .decUKINS = mdrdMate.Item("UKINS")                 'όΰΏ
                    .decDKINS = mdrdMate.Item("DKINS")                 'όΰΏ
                    .decUKIN = mdrdMate.Item("UKIN")                 'όΰ
                    .decDKIN = mdrdMate.Item("DKIN")                 'όΰ

                End With


            Loop

            ' No rows still counts as success: mudtM is left empty and mintM_Raed_Max is 0.
            blnRst = True

        Else

            blnRst = False

        End If
        If Not mdrdMate Is Nothing Then
            mdrdMate.Close()
        End If

        Return blnRst

    End Function

    ''' <summary>
    ''' Deletes all rows for the current company, store and code in a transaction of its own. It
    ''' commits and logs on success and rolls back otherwise.
    ''' </summary>
    Public Function FncDelete_Syori() As Boolean
        '##############################################################################
        '   @\ ΟX`FbN
        '
        '   @\T v:ϋ
        '
        '##############################################################################
        Dim blnRst As Boolean

        blnRst = True

        '   VKj^[pVKKVbNo
        mobjcommDB.pfcGetSysdate()
        mintSysDate = mobjcommDB.mintSYSDATE
        mintSysTime = mobjcommDB.mintSYSDATE_Time

        mobjcommDB.pfcGetHacyuSEQ_888() 'V KSEQζΎ

        'j^[pSEQ
        mintMoniterSEQ = mobjcommDB.mintHacyuSEQ_888

        mstrSQL = ""
        mstrSQL = mstrSQL & " DELETE FROM BAIHN"
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "   KAISYA = " & mintKaisya 'ρC
        mstrSQL = mstrSQL & "   AND TENPO  = " & mintTenpo 'X
        mstrSQL = mstrSQL & "   AND CD = " & mintCd

        'foRb`JnξΆ¬
        mtrnOracle = mcnnMate.BeginTransaction()

        blnRst = FncSQL_Write_Exec()

        If blnRst = True Then
            mtrnOracle.Commit()     'foRb`fέ΄

            ' The log line is written only after the commit succeeds.
            mobjcommDB.psbログ出力("clsBAIHN ,予約売価変更  ,店舗番号 : " & mintTenpo.ToString() & " ,予約番号 : " & mintCd.ToString() & " ,削除しました。")

        Else
            mtrnOracle.Rollback()
        End If

        Return blnRst

    End Function


    ''' <summary>
    ''' Returns -1 when the query fails and otherwise the number of rows for the key; for example,
    ''' four rows give 4.
    ''' </summary>
    Public Function FncGetCount() As Integer
        '##############################################################################
        '   @\ ΟX`FbN
        '
        '##############################################################################
        Dim 変更件数 As Integer

        変更件数 = -1

        mstrSQL = ""
        mstrSQL = mstrSQL & " SELECT COUNT(*)  FROM BAIHN"
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "   KAISYA = " & mintKaisya 'ρC
        mstrSQL = mstrSQL & "   AND TENPO  = " & mintTenpo 'X
        mstrSQL = mstrSQL & "   AND CD = " & mintCd

        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .Read() = True Then
                    変更件数 = .Item(0)
                Else
                    変更件数 = 0
                End If
            End With
        End If

        If Not mdrdMate Is Nothing Then
            mdrdMate.Close()
        End If

        Return 変更件数

    End Function


    ''' <summary>
    ''' Runs mstrSQL as a query and leaves the open reader in mdrdMate for the caller to read and
    ''' close. It sets no Transaction, so the command keeps whatever transaction the last write
    ''' assigned.
    ''' </summary>
    Private Function fncSQL_Read_Exec() As Boolean
        '##############################################################################
        '   @\ SQLΐέHi¨Dara ReaderlNXXjζΎ
        '
        '##############################################################################

        Try

            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With

            mdrdMate = mcmdMate.ExecuteReader()

            fncSQL_Read_Exec = True

        Catch objExcept As Exception

            ' Only the program id and the SQL text are logged; the exception itself is not passed
            ' on.
            Call mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            fncSQL_Read_Exec = False
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Runs mstrSQL as a non-query inside mtrnOracle. It never commits or rolls back; that is left
    ''' to the method that began the transaction.
    ''' </summary>
    Private Function FncSQL_Write_Exec() As Boolean
        '##############################################################################
        '   @\ SQLΐέHi¨Dara ReaderlNXXjhλΑ·θ
        '
        '##############################################################################
        Try
            mcmdMate.Transaction = mtrnOracle
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            mcmdMate.ExecuteNonQuery()

            FncSQL_Write_Exec = True

        Catch objExcept As Exception

            Call mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)                                       'G[OvHL^
            FncSQL_Write_Exec = False
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Performs the same steps as FncSQL_Write_Exec but is public, so outside code can run
    ''' statements built by SubCSV_Insert_SQL or SubCSV_Delate_SQL. mtrnOracle must already hold the
    ''' intended transaction.
    ''' </summary>
    Public Function FncSQL_Write_Exec_NO() As Boolean
        '##############################################################################
        '   @\ SQLΐέHi¨Dara ReaderlNXXjhλΑ·θ
        '
        '##############################################################################
        Try
            mcmdMate.Transaction = mtrnOracle
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            mcmdMate.ExecuteNonQuery()

            FncSQL_Write_Exec_NO = True

        Catch objExcept As Exception

            Call mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)                                       'G[OvHL^
            FncSQL_Write_Exec_NO = False
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Inserts the same mudtM rows once for each store in intTenpo, all under one transaction, so a
    ''' failure for any store rolls back the rows of every store.
    ''' </summary>
    Public Function FncBAIHN_Insert_Syori(ByVal intTenpo() As Integer) As Boolean
        '##############################################################################
        '   @\ o^`FbN
        '
        '##############################################################################
        Dim blnRst As Boolean
        Dim blnTransact As Boolean
        Dim intTenpoCount As Integer
        Dim intLine As Integer

        ' Passing False makes FncInsert_Syori use this method's transaction instead of starting
        ' and committing its own.
        blnTransact = False

        blnRst = True

        intTenpoCount = 0

        '   VKj^[pVKKVbNo
        mobjcommDB.pfcGetSysdate()
        mintSysDate = mobjcommDB.mintSYSDATE
        mintSysTime = mobjcommDB.mintSYSDATE_Time

        mobjcommDB.pfcGetHacyuSEQ_888() 'V KSEQζΎ

        'j^[pSEQ
        mintMoniterSEQ = mobjcommDB.mintHacyuSEQ_888

        'foRb`JnξΆ¬
        mtrnOracle = mcnnMate.BeginTransaction()

        ' Example: with stores {101, 102}, if inserting for 102 fails, the loop stops with
        ' intTenpoCount = 1 and the rollback also undoes the rows for 101. An empty array commits
        ' an empty transaction.
        For intLine = 0 To intTenpo.Length - 1

            ' This overwrites the public store key, so after the call mintTenpo holds the last
            ' store processed.
            mintTenpo = intTenpo(intLine)

            blnRst = FncInsert_Syori(blnTransact)

            If blnRst = False Then
                Exit For
            End If

            intTenpoCount = intTenpoCount + 1

        Next

        If blnRst = True Then
            mtrnOracle.Commit()     'foRb`fέ΄

            ' Each FncInsert_Syori call resets mintIns_Co, so the count logged is the number of
            ' rows inserted for the last store, not the total.
            mobjcommDB.psbログ出力("clsBAIHN ,予約売価変更 登録  ,店舗数 : " & intTenpoCount.ToString() & "件 ,特売番号 : " & mintCd.ToString() & " ," & mintIns_Co & "件追加登録しました。")

        Else
            mtrnOracle.Rollback()
        End If

        Return blnRst

    End Function

    ''' <summary>
    ''' Inserts rows 1 to mintM_udt_Max of mudtM whose intchkDelete is 0. With blnTransact True it
    ''' wraps them in its own transaction and log; with False it relies on a transaction already
    ''' held in mtrnOracle.
    ''' </summary>
    Public Function FncInsert_Syori(ByVal blnTransact As Boolean) As Boolean
        '##############################################################################
        '   @\ o^`FbN
        '
        '##############################################################################

        Dim blnRst As Boolean

        blnRst = True


        If blnTransact = True Then

            '   VKj^[pVKKVbNo
            mobjcommDB.pfcGetSysdate()
            mintSysDate = mobjcommDB.mintSYSDATE
            mintSysTime = mobjcommDB.mintSYSDATE_Time

            mobjcommDB.pfcGetHacyuSEQ_888() 'V KSEQζΎ

            'j^[pSEQ
            mintMoniterSEQ = mobjcommDB.mintHacyuSEQ_888

            'foRb`JnξΆ¬
            mtrnOracle = mcnnMate.BeginTransaction()

        End If


        mintIns_Co = 0

        ' Index 0 is never inserted, matching FncData_Get, which fills from index 1. For example,
        ' mintM_udt_Max = 3 with row 2 marked gives two inserts and mintIns_Co = 2. A value of 0
        ' inserts nothing and returns True.
        For intLine As Integer = 1 To mintM_udt_Max

            If mudtM(intLine).intchkDelete = 0 Then
                If FncInsert_Sub(intLine) = True Then
                    mintIns_Co = mintIns_Co + 1
                Else
                    blnRst = False
                    ' Stopping at the first failure leaves the earlier inserts pending in the
                    ' transaction, where either the rollback here or the caller's rollback undoes
                    ' them.
                    Exit For
                End If
            End If

        Next

        If blnTransact = True Then

            If blnRst = True Then
                mtrnOracle.Commit()     'foRb`fέ΄

                mobjcommDB.psbログ出力("clsBAIHN ,予約売価変更登録  ,予約番号 : " & mintCd.ToString() & " ," & mintIns_Co & "件追加登録しました。")

            Else
                mtrnOracle.Rollback()
            End If

        End If

        FncInsert_Syori = blnRst

    End Function
    ''' <summary>
    ''' Builds and runs the INSERT for one array row, using the store in mintTenpo, within whatever
    ''' transaction mtrnOracle holds.
    ''' </summary>
    Public Function FncInsert_Sub(ByVal intLine As Integer) As Boolean
        '##############################################################################
        '   @\ o^`FbN
        '
        '##############################################################################
        Dim blnRst As Boolean

        blnRst = True

        '   o^pSQL¶ξΆ¬
        subMakeSQL_Insert_M(mudtM(intLine))

        'o^Js
        If FncSQL_Write_Exec() = True Then
        Else
            blnRst = False
        End If

        FncInsert_Sub = blnRst

    End Function

    ''' <summary>
    ''' Builds the INSERT for one Data_M passed by value. The key comes from the class fields and
    ''' the dates from mintSysDate and mintSysTime, so all rows of one run share a timestamp.
    ''' HENDATE is 0 and PGMID quotes are doubled, as in SubCSV_Insert_SQL.
    ''' </summary>
    Private Sub subMakeSQL_Insert_M(ByVal Item As Data_M)
        '#######################################################################
        '   @\   o^pSQL¶Μξΐ
        '#######################################################################

        mstrSQL = " INSERT INTO BAIHN ( "           ' @€@VKo^
        mstrSQL = mstrSQL & "  KAISYA  "                 'ρC
        mstrSQL = mstrSQL & " ,TENPO   "                'X
        mstrSQL = mstrSQL & " ,CD      "                'ώPΖ}XΜόCD
        mstrSQL = mstrSQL & " ,JAN     "                ' 
        mstrSQL = mstrSQL & " ,STRDATE "                ' 
        mstrSQL = mstrSQL & " ,UKINS "            'όΰΏ
        mstrSQL = mstrSQL & " ,DKINS "            'όΰΏ 
        mstrSQL = mstrSQL & " ,UKIN    "                'όγ
        mstrSQL = mstrSQL & " ,DKIN    "                'όγ
        mstrSQL = mstrSQL & " ,SETDATE "                'Έϋϊt
        mstrSQL = mstrSQL & " ,HENDATE "                'Xϊt
        mstrSQL = mstrSQL & " ,KOSDATE "                '@oΟXVϊt(YYYYMMDD)
        mstrSQL = mstrSQL & " ,KOSTIME "                '@oΟXVήΤ(HHMMSS)
        mstrSQL = mstrSQL & " ,TNMTNO  "                'c@β¦TB
        mstrSQL = mstrSQL & " ,PGMID   "                'PGM-ID
        mstrSQL = mstrSQL & " ) VALUES ( "          'l
        mstrSQL = mstrSQL & "   " & mintKaisya.ToString()       'ρC
        mstrSQL = mstrSQL & " , " & mintTenpo.ToString()        'X
        mstrSQL = mstrSQL & " , " & mintCd.ToString()           'ύCD
        mstrSQL = mstrSQL & " ," & Item.lngJAN.ToString()            ' 
        mstrSQL = mstrSQL & " ," & Item.intSTRDATE.ToString()        ' 
        mstrSQL = mstrSQL & " ," & Item.decUKINS.ToString()         ' όΰΏ
        mstrSQL = mstrSQL & " ," & Item.decDKINS.ToString()         ' όΰΏ
        mstrSQL = mstrSQL & " ," & Item.decUKIN.ToString()          'όΰ‘
        mstrSQL = mstrSQL & " ," & Item.decDKIN.ToString()          'όΰ‘
        mstrSQL = mstrSQL & " , " & mintSysDate.ToString() 'Έϋϊt
        mstrSQL = mstrSQL & " , 0 " 'Έϋϊt
        mstrSQL = mstrSQL & " , " & mintSysDate.ToString() 'Xϊt
        mstrSQL = mstrSQL & " , " & mintSysTime.ToString()           '@oΟXVϊt
        mstrSQL = mstrSQL & " , " & mintTNMTNO.ToString()            'c@β¦TB
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"     'PGM-ID
        mstrSQL = mstrSQL & "  ) "

    End Sub
    ''' <summary>
    ''' Loads into dtbData the company's rows whose store and code fall in the given ranges and
    ''' whose STRDATE equals intDate, sorted by store, code and JAN. It uses a local SQL string, so
    ''' mstrSQL is left untouched. If the query fails it returns False and leaves the table cleared.
    ''' </summary>
    Public Function Fnc売変適用取得(ByRef dtbData As DataTable, ByVal intTenpo_S As Integer, ByVal intTEnpo_E As Integer, ByVal intDate As Integer, ByVal intCD_S As Integer, ByVal intCD_E As Integer) As Boolean
        Dim blnReturn As Boolean = True
        Dim strSQL As String = ""

        strSQL &= " SELECT "
        strSQL &= "        NVL(TENPO    , 0   ) AS TENPO "
        strSQL &= "      , NVL(CD       , 0   ) AS CD "
        strSQL &= "      , NVL(JAN      , 0   ) AS JAN "
        strSQL &= "      , NVL(UKINS    , 0   ) AS UKINS "
        strSQL &= "      , NVL(DKINS    , 0   ) AS DKINS "
        strSQL &= "      , NVL(UKIN     , 0   ) AS UKIN "
        strSQL &= "      , NVL(DKIN     , 0   ) AS DKIN "
        strSQL &= "   FROM BAIHN "
        strSQL &= "  WHERE KAISYA  = " & Me.mintKaisya
        ' BETWEEN is inclusive: a store range of 1 to 5 includes stores 1 and 5.
        strSQL &= "    AND TENPO  BETWEEN " & intTenpo_S & " AND " & intTEnpo_E
        strSQL &= "    AND STRDATE = " & intDate
        strSQL &= "    AND CD     BETWEEN " & intCD_S & " AND " & intCD_E
        strSQL &= "  ORDER BY 1 , 2 , 3 "

        dtbData.Clear()

        Try

            With Me.mcmdMate
                .CommandText = strSQL
                .Connection = Me.mcnnMate
            End With

            mdrdMate = Me.mcmdMate.ExecuteReader()
            dtbData.Clear()
            ' Load reads the reader to its end, and OverwriteChanges replaces the values of any
            ' matching rows.
            dtbData.Load(mdrdMate, LoadOption.OverwriteChanges)

        Catch objExcept As Exception
            ' Errors are logged under mstrPGMID rather than C_PGMID, so the caller must have set
            ' it.
            Call Me.mobjcommDB.psbログ出力ERR(Me.mstrPGMID, strSQL, Nothing)
            blnReturn = False
        End Try

        ' Load may already have closed the reader, which is why IsClosed is checked before calling
        ' Close.
        If Not mdrdMate Is Nothing AndAlso mdrdMate.IsClosed = False Then mdrdMate.Close()

        Return blnReturn

    End Function
End Class
