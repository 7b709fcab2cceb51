' Exercises the data layer's own members against a live SQL Server database: DataTable inserts,
' edits and deletes, transactions that are committed or rolled back, and stored procedures the
' data layer creates. Each Fact passes one shared scenario sub to Client.Run. Each scenario builds
' its own Db and first deletes the codes it is about to use, so a rerun starts clean. Procedure
' creation needs bankparameters.systemlock at 1, so the scenarios set it and reset it to 0 in
' Finally. Procedure calls run on a connection and transaction from GetTransaction, which are
' rolled back at the end.
Imports System.Data
Imports Solroza.Banking.CBS.CBSData

' DataCommon's own members on the SQL Server stand-in, from a client's config. Its protected members
' are reached as the data classes reach them, from a class that inherits it.
Public Class DataLayerTests

    <Fact>
    Public Sub TheBuilderInsertsUpdatesAndDeletesRows()
        Client.Run(AddressOf BuilderScenario)
    End Sub

    Private Shared Sub BuilderScenario()
        Dim db As New Db
        ' Deleting first makes the select return an empty table that still has the states columns,
        ' so the Rows.Add values below fill it by column position.
        db.Execute("delete from states where code in (901, 902)")
        Dim dt As DataTable = db.Table("select * from states where code in (901, 902)")
        dt.TableName = "states"
        dt.Rows.Add(901, "North", 1, DBNull.Value, "N")
        dt.Rows.Add(902, "South", 1, DBNull.Value, "S")
        db.Save(dt)

        ' Ordering by code makes Rows(0) 901 and Rows(1) 902, so this single Save sends one update
        ' and one delete.
        dt = db.Table("select * from states where code in (901, 902) order by code")
        dt.TableName = "states"
        dt.Rows(0)("Name") = "North East"
        dt.Rows(1).Delete()
        db.Save(dt)
        Assert.Equal("North East", db.Scalar("select name from states where code = 901"))
        ' A count of 0 shows that the deleted row reached the database and was not merely dropped
        ' from the DataTable.
        Assert.Equal(0, CInt(db.Scalar("select count(*) from states where code = 902")))
    End Sub

    <Fact>
    Public Sub ARolledBackTransactionLeavesNothingAndACommittedOneStays()
        Client.Run(AddressOf TransactionScenario)
    End Sub

    Private Shared Sub TransactionScenario()
        Dim db As New Db
        db.Execute("delete from states where code in (903, 904)")
        ' Each call uses its own transaction, so 903 is gone after its rollback while 904,
        ' committed, can be read back on a fresh connection.
        db.ExecuteInTransaction("insert into states (code, name) values (903, 'Rolled back')", False)
        db.ExecuteInTransaction("insert into states (code, name) values (904, 'Committed')", True)
        Assert.Equal(0, CInt(db.Scalar("select count(*) from states where code = 903")))
        Assert.Equal("Committed", db.Scalar("select name from states where code = 904"))
    End Sub

    <Fact>
    Public Sub TheDailyAutoProcedureTheDataLayerCreatesReturnsTheNextNumber()
        Client.Run(AddressOf DailyAutoScenario)
    End Sub

    Private Shared Sub DailyAutoScenario()
        Dim db As New Db
        Dim sErr As String = ""
        ' The data layer creates its procedures only while the bank is in day-end mode.
        Assert.False(db.CreateGetNextDailyAutoProc(sErr))
        Assert.Equal("Bank Has To Be In Day-End Mode,To Run This Program.", sErr)
        ' The Finally puts the lock back to 0 even when the assertion fails, so other scenarios
        ' never run with the bank locked.
        db.Execute("update bankparameters set systemlock = 1")
        Try
            Assert.True(db.CreateGetNextDailyAutoProc(sErr))
        Finally
            db.Execute("update bankparameters set systemlock = 0")
        End Try
        ' A branch's first voucher of the day is numbered branch * 100000 + 1, the next ones follow on.
        Dim iLast As Integer = CInt(db.Scalar("select isnull(max(auto), 0) from dailytransactions where branchcode = 1001 and trndate = '14-Dec-2026'"))
        ' With no vouchers yet for branch 1001 on 14-Dec, the expected value is 1001 * 100000 + 1
        ' = 100100001. If the last number is 100100007, the next is 100100008.
        Assert.Equal(If(iLast = 0, 1001 * 100000 + 1, iLast + 1), New dDailytransactions().GetNextDailyAutoBySP(1001, #12/14/2026#))
    End Sub


    <Fact>
    Public Sub TheCashierProcedureTheDataLayerCreatesRefusesAWrongKey()
        Client.Run(AddressOf CashierKeyScenario)
    End Sub

    Private Shared Sub CashierKeyScenario()
        Dim db As New Db
        Dim sErr As String = ""
        db.Execute("update bankparameters set systemlock = 1")
        Try
            Assert.True(db.CreateCashierTransStoredProc(sErr))
        Finally
            db.Execute("update bankparameters set systemlock = 0")
        End Try
        ' No class of the library calls it: the client calls it as SqlClient does, by name.
        Dim conn As Common.DbConnection = Nothing
        ' GetTransaction fills conn through ByRef, so the command has to use that same connection
        ' and its transaction.
        Dim tr As Common.DbTransaction = db.GetTransaction(conn)
        Using cmd As New SqlClient.SqlCommand("lanvovexProc_CashierTransInsert", CType(conn, SqlClient.SqlConnection), CType(tr, SqlClient.SqlTransaction))
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("@pCheckSum", "WRONG KEY")
            ' Every other input goes as DBNull. The assertions expect the wrong key alone to
            ' produce return value 99 and "Invalid Key".
            For Each sName As String In Split("@TrnDate @BranchCode @Acno @DepositNumber @CashierNumber @CashierID @TokenID @Amount @C10000 @C5000 @C2000 @C1000 @C500 @C200 @C100 @C50 @C25 @C20 @C10 @C5 @C2 @C1 @Coins @C99 @OptionId @Status @Authorised @EntryNode @ToCashierNo @CurrencyCode @CurrencyRate @CurrencyAmount @CrDr @IsReversed @C250 @Coin1 @Coin2 @Coin5 @Coin10")
                cmd.Parameters.AddWithValue(sName, DBNull.Value)
            Next
            cmd.Parameters.Add("@Auto", SqlDbType.Int).Direction = ParameterDirection.Output
            cmd.Parameters.Add("@poutErrMsg", SqlDbType.VarChar, 2000).Direction = ParameterDirection.Output
            cmd.Parameters.Add("@Return", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
            cmd.ExecuteNonQuery()
            Assert.Equal(99, cmd.Parameters("@Return").Value)
            Assert.Equal("Invalid Key", cmd.Parameters("@poutErrMsg").Value)
        End Using
        ' The rollback discards anything the call wrote, and the connection is closed by hand
        ' because nothing else owns it.
        tr.Rollback()
        conn.Close()
    End Sub

    <Fact>
    Public Sub TheAlertProcedureTheDataLayerCreatesAnswersInItsOutputs()
        Client.Run(AddressOf AlertKeyScenario)
    End Sub

    ' The mobile alert procedure, made in day-end mode and called by name as the client calls it, answers
    ' in its output parameters: a wrong key comes back as reason 99, "Invalid Key".
    Private Shared Sub AlertKeyScenario()
        Dim db As New Db
        Dim sErr As String = ""
        InDayEndMode(Sub() Assert.True(db.CreateAlertMarkingStoredProc(sErr), sErr))
        Dim conn As Common.DbConnection = Nothing
        Dim tr As Common.DbTransaction = db.GetTransaction(conn)
        Using cmd As New SqlClient.SqlCommand("vstlProc_MakeAlertEntryInPool", CType(conn, SqlClient.SqlConnection), CType(tr, SqlClient.SqlTransaction))
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("@pCheckSum", "WRONG KEY")
            For Each sName As String In Split("@pAcno @pAmount @pCrDr @pTrnDate @pTerminalId @pUserID @pTrnActualTime @pBankName")
                cmd.Parameters.AddWithValue(sName, DBNull.Value)
            Next
            cmd.Parameters.Add("@poutErrMsg", SqlDbType.VarChar, 1000).Direction = ParameterDirection.Output
            cmd.Parameters.Add("@poutReasonInd", SqlDbType.TinyInt).Direction = ParameterDirection.Output
            cmd.ExecuteNonQuery()
            Assert.Equal("Invalid Key", cmd.Parameters("@poutErrMsg").Value)
            ' @poutReasonInd is TinyInt, so its value arrives as a boxed Byte. CInt turns it into
            ' an Integer that can equal 99; @Return above is already an Int.
            Assert.Equal(99, CInt(cmd.Parameters("@poutReasonInd").Value))
        End Using
        tr.Rollback()
        conn.Close()
    End Sub

End Class
