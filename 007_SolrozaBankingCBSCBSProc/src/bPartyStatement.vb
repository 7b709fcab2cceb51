' Loads account statement tables through dPartyStatement and reworks the rows in memory before
' handing them back. For deposit-style statements, each row gets a running balance that starts
' again from opbal whenever AcNo changes. Its Particulars text gets a direction prefix and is cut
' to 100 characters. For loan statements, an optional opening row is merged in, and eight
' cumulative columns are added. Every method creates its own data object and keeps no state
' between calls. Every exception is rethrown through LANVOVEXError with the method name and
' g_modName.
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSData
Imports System.Data
Public Class bPartyStatement
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed as the module argument to LANVOVEXError in every Catch block of this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPartyStatement"

    ''' <summary>
    ''' mNewSDayPro chooses the data source: 0 calls GetPartyStatementForDab, and any other value
    ''' calls GetWrittenOffInterest. Only the first path passes mGSCBCFA and mWOZeroBal, and only
    ''' the second passes mNewSDayPro itself. mProgid never reaches the data layer; it only changes
    ''' how Particulars is rewritten below.
    ''' </summary>
    Public Function GetPartyStatementForDab(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pFromAc As Long, ByVal pToAc As Long, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean, ByVal pTerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mProgid As Int32 = 0, Optional ByVal pUserid As Integer = 0, Optional ByVal mNewSDayPro As Int16 = 0, Optional ByVal mGSCBCFA As Boolean = False, Optional ByVal mWOZeroBal As Boolean = False) As DataTable
        Dim BalanceAmount As Decimal
        Dim mRow As DataRow
        ' Holds the AcNo of the last row that was processed; 0 means no row has been seen yet,
        ' which forces the first row to load its opening balance.
        Dim preAcno As Double
        Dim ds As New DataTable
        Try
            Dim dPartyStmt As New dPartyStatement
            If mNewSDayPro = 0 Then
                ds = dPartyStmt.GetPartyStatementForDab(pBranchCode, pWorkingDate, pFromAc, pToAc, pFromDate, pToDate, pCloseInd, pOnlyNillTrnAc, pTerminalId, mShowSecondDate, pUserid, mGSCBCFA, mWOZeroBal)
            Else
                ds = dPartyStmt.GetWrittenOffInterest(pBranchCode, pWorkingDate, pFromAc, pToAc, pFromDate, pToDate, pCloseInd, pOnlyNillTrnAc, pTerminalId, mShowSecondDate, pUserid, mNewSDayPro)
            End If

            ' An absent or empty result goes back untouched, so the loop below always has at least
            ' one row.
            If ds Is Nothing OrElse ds.Rows.Count = 0 Then Return ds
            ' A lone row with a null amount is returned as is, without a balance or prefixed
            ' particulars.
            If ds.Rows.Count = 1 AndAlso IsDBNull(ds.Rows(0).Item("amount")) Then Return ds
            ' When only nil-transaction accounts are requested, the rows are returned without
            ' balances or reworded particulars.
            If pOnlyNillTrnAc Then Return ds
            For Each mRow In ds.Rows
                ' Rows with a null Amount get no balance and do not update preAcno, so the next
                ' row is still compared with the last account that had an amount.
                If IsDBNull(mRow.Item("Amount")) Then Continue For
                ' The balance restarts on the first row and whenever AcNo differs from the
                ' previous row. A correct running balance per account therefore needs the rows
                ' grouped by AcNo.
                If preAcno = 0 Or preAcno <> mRow.Item("AcNo") Then
                    BalanceAmount = 0
                    ' A null opening balance counts as zero.
                    BalanceAmount = IIf(IsDBNull(mRow.Item("opbal")), 0, mRow.Item("opbal"))
                End If
                ' CrDr values below 4 add the amount and 4 or above subtract it. For example,
                ' opbal 1000, then CrDr 1 with 200, gives 1200; a following CrDr 5 with 50 gives
                ' 1150.
                BalanceAmount = BalanceAmount + IIf(mRow.Item("CrDr") < 4, mRow.Item("Amount"), -(mRow.Item("Amount")))
                ' Balance holds the running balance after this row's amount.
                mRow.Item("Balance") = BalanceAmount
                ' For program 79203, particulars keep their own text, with null turned into an
                ' empty string and then cut to 100 characters.
                If mProgid = 79203 Then
                    mRow.Item("Particulars") = Microsoft.VisualBasic.Left(IIf(IsDBNull(mRow.Item("Particulars")), "", mRow.Item("Particulars")), 100)
                Else
                    ' Otherwise credits read "By - TrnType Particulars" and debits "To - TrnType
                    ' Particulars". The prefix counts toward the 100-character limit, so long
                    ' particulars lose their tail.
                    If mRow.Item("crdr") < 4 Then
                        mRow.Item("Particulars") = Microsoft.VisualBasic.Left("By - " & IIf(IsDBNull(mRow.Item("TrnType")), "", mRow.Item("TrnType")) & " " & mRow.Item("Particulars"), 100)
                    ElseIf mRow.Item("crdr") > 3 Then
                        mRow.Item("Particulars") = Microsoft.VisualBasic.Left("To - " & IIf(IsDBNull(mRow.Item("TrnType")), "", mRow.Item("TrnType")) & " " & mRow.Item("Particulars"), 100)
                    End If
                End If
                ' Recorded last, so the comparison on the next row sees this row's account.
                preAcno = mRow.Item("AcNo")
            Next
            Return ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyStatementForDab", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds the statement for the single account pFromAc. When the data call gives no rows, it
    ''' returns at most one placeholder row built from the account record, so the result is not left
    ''' blank for an account that has one.
    ''' </summary>
    Public Function GetPartyStatementForEmail(pBranchCode As Integer, pWorkingDate As Date, pFromAc As Long, pFromDate As Date, pToDate As Date, pCloseInd As Short, pTerminalId As Integer) As DataTable
        Dim BalanceAmount As Decimal
        Dim mRow As DataRow
        Dim preAcno As Double
        Dim OpBalance, NewOpBalance As Decimal, CustNo As Integer
        Dim Name, AlphaCode As String, pAcNo As Double
        Dim mAcRemarks As String
        Dim aCurrencyCode As String = ""
        Name = "" : AlphaCode = ""
        Dim ds As New DataTable, BAcTrn As bAccountsTrn
        Dim dPartyStmt As dPartyStatement
        Try
            dPartyStmt = New dPartyStatement
            ds = dPartyStmt.GetPartyStatementForEmail(pBranchCode, pWorkingDate, pFromAc, pFromDate, pToDate, pCloseInd, pTerminalId)
            If ds Is Nothing OrElse ds.Rows.Count = 0 Then
                BAcTrn = New bAccountsTrn
                ' If GetAccountRecordForPartyStmt returns False, the empty table is returned
                ' unchanged. If it returns True, the placeholder row uses the CustNo, AlphaCode,
                ' aCurrencyCode, Name and OpBalance values held after the call.
                If BAcTrn.GetAccountRecordForPartyStmt(pFromAc, CustNo, AlphaCode, aCurrencyCode, 0, 0, False, Nothing, "", "", "", "", "", "", Name, OpBalance, Nothing, mAcRemarks, "", 0, 0) Then
                    Dim mNewRowInsert As DataRow
                    mNewRowInsert = ds.NewRow
                    ' recno 0 and an empty Particulars mark the row as having no transaction.
                    ' opbal and clbal are both the opening balance, since nothing moved.
                    mNewRowInsert("recno") = 0 : mNewRowInsert("custno") = CustNo : mNewRowInsert("acno") = pFromAc
                    mNewRowInsert("Name") = Name : mNewRowInsert("opbal") = OpBalance : mNewRowInsert("clbal") = OpBalance
                    mNewRowInsert("alphacode") = AlphaCode : mNewRowInsert("Particulars") = "" : mNewRowInsert("currencycode") = aCurrencyCode
                    ' Balance is written as two-decimal text, so 1500.5 becomes "1500.50", unlike
                    ' the decimal values set by the loop below.
                    mNewRowInsert("Balance") = OpBalance.ToString("0.00")
                    ds.Rows.Add(mNewRowInsert)
                End If
                Return ds
            End If
            ' Same running-balance rule as GetPartyStatementForDab. Here every row is used,
            ' including any with a null Amount, and there is no nil-transaction shortcut.
            For Each mRow In ds.Rows
                If preAcno = 0 Or preAcno <> mRow.Item("AcNo") Then
                    BalanceAmount = 0
                    BalanceAmount = IIf(IsDBNull(mRow.Item("opbal")), 0, mRow.Item("opbal"))
                End If
                BalanceAmount = BalanceAmount + IIf(mRow.Item("CrDr") < 4, mRow.Item("Amount"), -(mRow.Item("Amount")))
                mRow.Item("Balance") = BalanceAmount
                If mRow.Item("crdr") < 4 Then
                    mRow.Item("Particulars") = Microsoft.VisualBasic.Left("By - " & IIf(IsDBNull(mRow.Item("TrnType")), "", mRow.Item("TrnType")) & " " & mRow.Item("Particulars"), 100)
                ElseIf mRow.Item("crdr") > 3 Then
                    mRow.Item("Particulars") = Microsoft.VisualBasic.Left("To - " & IIf(IsDBNull(mRow.Item("TrnType")), "", mRow.Item("TrnType")) & " " & mRow.Item("Particulars"), 100)
                End If
                preAcno = mRow.Item("AcNo")
            Next
            Return ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyStatementForEmail", g_modName)
        Finally
            ' Both references are cleared whether the method returns or throws.
            BAcTrn = Nothing : dPartyStmt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Statement for the account range pFromAc to pToAc, using the same balance and CrDr rules as
    ''' GetPartyStatementForDab. Its prefixes are "By-" and "To-", with no spaces around the dash.
    ''' </summary>
    Public Function GetStatementListForMultipleAcEVBEFEN(pBranchCode As Integer, pWorkingDate As Object, pFromAc As Double, pToAc As Double, pFromDate As Object, _
                                            pToDate As Object, pCloseInd As Short, pOnlyNillTrnAc As Boolean, pTerminalID As Integer, pUserID As Integer) As DataTable
        Dim BalanceAmount As Decimal
        Dim mRow As DataRow
        Dim preAcno As Double
        Dim ds As New DataTable
        Dim dPartyStmt As dPartyStatement
        Try
            dPartyStmt = New dPartyStatement
            ds = dPartyStmt.GetStatementListForMultipleAcForEVBEFEN(pBranchCode, pWorkingDate, pFromAc, pToAc, pFromDate, pToDate, pCloseInd, pOnlyNillTrnAc, pTerminalID, pUserID)
            If ds Is Nothing OrElse ds.Rows.Count = 0 Then Return ds
            ' Nil-transaction listings skip balances and particulars rewriting.
            If pOnlyNillTrnAc Then Return ds
            For Each mRow In ds.Rows
                If preAcno = 0 Or preAcno <> mRow.Item("AcNo") Then
                    BalanceAmount = 0
                    BalanceAmount = IIf(IsDBNull(mRow.Item("opbal")), 0, mRow.Item("opbal"))
                End If
                ' A change of AcNo restarts the balance from that account's opbal; CrDr below 4
                ' adds and 4 or above subtracts.
                BalanceAmount = BalanceAmount + IIf(mRow.Item("CrDr") < 4, mRow.Item("Amount"), -(mRow.Item("Amount")))
                mRow.Item("Balance") = BalanceAmount

                If mRow.Item("crdr") < 4 Then
                    mRow.Item("Particulars") = Microsoft.VisualBasic.Left("By-" & IIf(IsDBNull(mRow.Item("TrnType")), "", mRow.Item("TrnType")) & " " & mRow.Item("Particulars"), 100)
                ElseIf mRow.Item("crdr") > 3 Then
                    mRow.Item("Particulars") = Microsoft.VisualBasic.Left("To-" & IIf(IsDBNull(mRow.Item("TrnType")), "", mRow.Item("TrnType")) & " " & mRow.Item("Particulars"), 100)
                End If
                preAcno = mRow.Item("AcNo")
            Next
            Return ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListForMultipleAcEVBEFEN", g_modName)
        Finally
            dPartyStmt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the call straight to the data layer; only the exception is wrapped.
    ''' </summary>
    Public Function GetLoanRecordForStatementPeldavo(pAcNo As Double, Optional ByVal mWorkingDate As Object = Nothing) As DataTable
        Try
            Dim dAcAsset As New dPartyStatement
            Return dAcAsset.GetLoanRecordForStatementPeldavo(pAcNo, mWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRecordForStatementPeldavo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a loan statement and adds running totals. PWantTrnTypr and mVarFullParticular are
    ''' used only here to shape Particulars. FromDate and ToDate go to the data call by reference,
    ''' and mOpeningTable is read after that call returns.
    ''' </summary>
    Public Function GetLoanStatementForPeldavo(iBranchId As Integer, dblAcNo As Double, OptionId As Short, Optional ByRef FromDate As Object = Nothing, Optional ByRef ToDate As Object = Nothing,
                                       Optional ByVal PWantTrnTypr As Integer = 0, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal TerminalId As Integer = 0,
                                       Optional ByVal StatementDate As Object = Nothing, Optional OpeningDate As Object = Nothing, Optional OpeningBalance As Decimal = 0, Optional mVarFullParticular As Boolean = False) As DataTable
        Dim mRow As DataRow
        Dim tDueCharges, tDuePenal, tDueInterest, tDuePrinciple As Decimal, tRecCharges, tRecPenal, tRecInterest, tRecPrinciple As Decimal
        Dim mOpeningTable As DataTable = Nothing
        Dim dPartyStmt As dPartyStatement
        Dim ds As New DataTable
        Try

            dPartyStmt = New dPartyStatement
            ds = dPartyStmt.GetLoanStatementForPeldavo(iBranchId, dblAcNo, OptionId, mOpeningTable, FromDate, ToDate, pNotDispIntProVch, TerminalId, StatementDate, _
                                                         OpeningDate, OpeningBalance)
            ' The check is on columns, not rows: a table with columns but no rows still gets the
            ' eight running-total columns added.
            If ds Is Nothing OrElse ds.Columns.Count = 0 Then Return ds
            ' Only the first row of mOpeningTable is used. Its t-prefixed columns map to the row's
            ' Rec and Due columns, with nulls taken as 0.
            If mOpeningTable IsNot Nothing AndAlso mOpeningTable.Rows.Count > 0 Then
                mRow = ds.NewRow
                mRow("Particulars") = "Opening Balance"
                mRow("RecPrinciple") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tRecPrinciple")), 0, mOpeningTable.Rows(0).Item("tRecPrinciple"))
                mRow("RecInterest") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tRecInterest")), 0, mOpeningTable.Rows(0).Item("tRecInterest"))
                mRow("RecPenal") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tRecPenal")), 0, mOpeningTable.Rows(0).Item("tRecPenal"))
                mRow("RecCharges") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tRecCharges")), 0, mOpeningTable.Rows(0).Item("tRecCharges"))
                mRow("DuePrinciple") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tDuePrinciple")), 0, mOpeningTable.Rows(0).Item("tDuePrinciple"))
                mRow("DueInterest") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tDueInterest")), 0, mOpeningTable.Rows(0).Item("tDueInterest"))
                mRow("DuePenal") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tDuePenal")), 0, mOpeningTable.Rows(0).Item("tDuePenal"))
                mRow("DueCharges") = IIf(IsDBNull(mOpeningTable.Rows(0).Item("tDueCharges")), 0, mOpeningTable.Rows(0).Item("tDueCharges"))

                ' The opening row is kept only if at least one of the eight amounts is nonzero. It
                ' is then added and committed, and ds is replaced by a copy sorted on trndate then
                ' recno. Because of this, later code works on the new table, not the one returned
                ' by the data call.
                If Not (mRow("RecPrinciple") = 0 AndAlso mRow("RecInterest") = 0 AndAlso mRow("RecPenal") = 0 AndAlso mRow("RecCharges") = 0 _
                        AndAlso mRow("DuePrinciple") = 0 AndAlso mRow("DueInterest") = 0 AndAlso mRow("DuePenal") = 0 AndAlso mRow("DueCharges") = 0) Then
                    ds.Rows.Add(mRow)
                    ds.AcceptChanges()
                    ds.DefaultView.Sort = "trndate,recno"
                    ds = ds.DefaultView.ToTable
                End If
            End If
            ' Added after any re-sort, so the columns belong to the table that is finally
            ' returned.
            ds.Columns.Add(New DataColumn("rRecPrinciple", GetType(Decimal)))
            ds.Columns.Add(New DataColumn("rRecInterest", GetType(Decimal)))
            ds.Columns.Add(New DataColumn("rRecPenal", GetType(Decimal)))
            ds.Columns.Add(New DataColumn("rRecCharges", GetType(Decimal)))
            ds.Columns.Add(New DataColumn("rDuePrinciple", GetType(Decimal)))
            ds.Columns.Add(New DataColumn("rDueInterest", GetType(Decimal)))
            ds.Columns.Add(New DataColumn("rDuePenal", GetType(Decimal)))
            ds.Columns.Add(New DataColumn("rDueCharges", GetType(Decimal)))
            ' Each r column is the previous row's running total plus this row's value, with null
            ' counted as 0. For example, RecPrinciple values 100, null and 50 give rRecPrinciple
            ' 100, 100 and 150. When an opening row is present, it counts toward the totals.
            For Each mRow In ds.Rows
                mRow("rRecPrinciple") = tRecPrinciple + IIf(IsDBNull(mRow("RecPrinciple")), 0, mRow("RecPrinciple"))
                mRow("rRecInterest") = tRecInterest + IIf(IsDBNull(mRow("RecInterest")), 0, mRow("RecInterest"))
                mRow("rRecPenal") = tRecPenal + IIf(IsDBNull(mRow("RecPenal")), 0, mRow("RecPenal"))
                mRow("rRecCharges") = tRecCharges + IIf(IsDBNull(mRow("RecCharges")), 0, mRow("RecCharges"))
                mRow("rDuePrinciple") = tDuePrinciple + IIf(IsDBNull(mRow("DuePrinciple")), 0, mRow("DuePrinciple"))
                mRow("rDueInterest") = tDueInterest + IIf(IsDBNull(mRow("DueInterest")), 0, mRow("DueInterest"))
                mRow("rDuePenal") = tDuePenal + IIf(IsDBNull(mRow("DuePenal")), 0, mRow("DuePenal"))
                mRow("rDueCharges") = tDueCharges + IIf(IsDBNull(mRow("DueCharges")), 0, mRow("DueCharges"))

                ' Rows with a null crdr keep their particulars unchanged; the opening row built
                ' above assigns no crdr.
                If mRow.IsNull("crdr") = False Then
                    ' Credits (crdr below 4) get the Trn0254 message as prefix. With
                    ' mVarFullParticular the text is not truncated; otherwise it is cut to 100
                    ' characters including the prefix.
                    If mRow("crdr") < 4 Then
                        If mVarFullParticular Then
                            ' A PWantTrnTypr of 1 inserts TrnType (null becomes empty) and a space
                            ' between the prefix and the particulars.
                            If PWantTrnTypr = 1 Then
                                mRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & IIf(IsDBNull(mRow("TrnType")), "", mRow("TrnType")) & " " & mRow("Particulars")
                            Else
                                mRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & mRow("Particulars")
                            End If
                        Else
                            If PWantTrnTypr = 1 Then
                                mRow("Particulars") = Microsoft.VisualBasic.Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & IIf(IsDBNull(mRow("TrnType")), "", mRow("TrnType")) & " " & mRow("Particulars"), 100)
                            Else
                                mRow("Particulars") = Microsoft.VisualBasic.Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & mRow("Particulars"), 100)
                            End If
                        End If
                    ElseIf mRow.IsNull("crdr") = False Then
                        ' Every non-null crdr of 4 or more reaches this branch and gets the
                        ' Trn0255 prefix, with the same truncation and TrnType rules as credits.
                        If mRow("crdr") >= 4 Then
                            If mVarFullParticular Then
                                If PWantTrnTypr = 1 Then
                                    mRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & IIf(IsDBNull(mRow("TrnType")), "", mRow("TrnType")) & " " & mRow("Particulars")
                                Else
                                    mRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & mRow("Particulars")
                                End If
                            Else
                                If PWantTrnTypr = 1 Then
                                    mRow("Particulars") = Microsoft.VisualBasic.Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & IIf(IsDBNull(mRow("TrnType")), "", mRow("TrnType")) & " " & mRow("Particulars"), 100)
                                Else
                                    mRow("Particulars") = Microsoft.VisualBasic.Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & mRow("Particulars"), 100)
                                End If
                            End If
                        End If
                    End If
                End If
                ' The totals are carried forward only after the r columns are set, so each row
                ' adds onto the one before it.
                tRecPrinciple = mRow("rRecPrinciple")
                tRecInterest = mRow("rRecInterest")
                tRecPenal = mRow("rRecPenal")
                tRecCharges = mRow("rRecCharges")
                tDuePrinciple = mRow("rDuePrinciple")
                tDueInterest = mRow("rDueInterest")
                tDuePenal = mRow("rDuePenal")
                tDueCharges = mRow("rDueCharges")

            Next
            Return ds
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanStatementForPeldavo", g_modName)
        Finally
            ' The returned table was already taken when Return ran, so clearing ds here does not
            ' affect what the caller receives.
            dPartyStmt = Nothing : ds = Nothing
        End Try
    End Function

End Class
