' Builds a Crystal interest statement for one account over a date range. It loads the report
' layout and picks the transaction table from how the dates relate to the working date. It then
' queries the authorised transactions and, for one bank nature, adds a running balance that starts
' from overdue history. Next it fetches the address, signatory or guardian and limit data for
' subreports, binds the transactions to the main report and fills the header text. The caller gets
' the report with blnData True, or Nothing with blnData False when no rows were found.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LanvovexCKBarcode128

Partial Public Class ClsReport2
    Inherits clsCommon

#Region " Interest Statement"


    ''' <summary>
    ''' mRepSelCon is appended unchanged to the WHERE clause of every select, so it must be empty or
    ''' begin with a conjunction such as " and ...". dblStartAcNo is passed as both ends of each
    ''' helper's account range, so only one account is reported.
    ''' </summary>
    Public Function GetSingleInterestStatement(ByRef blnData As Boolean, ByVal mRepSelCon As String, ByVal dblStartAcNo As Long, ByVal mFDate As Date, ByVal mTDate As Date, ByVal mBranchCode As Int32, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Int32, ByVal mSelType As Int16, ByVal mRepTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mReport As New clsCallReport
        Dim dtData As New DataTable
        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim dtAccountList As New DataTable
        Dim dtTempOP As New DataTable
        Dim dtCustomer As New DataTable
        Dim dtShareInfo As New DataTable
        Dim dtLimit As New DataTable
        Dim dtIntRate As New DataTable
        Dim dtSignatories As New DataTable

        Dim accounts As New dAccounts
        Dim account As New dAccounts
        Dim customer As New dCustomer
        Dim limitaccount As New dLimitAccount
        Dim intrate As New dIntRateMaster
        Dim guardian As New dGuardian
        Dim jointolders As New dJointNames
        Dim signatories As New dSignatories

        Dim sSql As String = String.Empty
        Dim trnTableStr As String = String.Empty
        Try

            rpt = Nothing

            dtData = New DataTable
            ' All queries below run only when the layout loads; otherwise dtData stays empty and
            ' the method returns Nothing with blnData False.
            If mReport.GetReport(10288, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                ' The table choice runs in order. If both dates equal the working date,
                ' DailyTransactions is used. If the dates share a month and year, and that year
                ' matches the working date's, the table comes from GetTrnMonthTableName. Anything
                ' else uses MonthlyTransactions. For example, a range from the 1st to the 10th of
                ' the working month gives the month table, while a range spanning two months gives
                ' MonthlyTransactions.
                If mFDate = mWorkingDate And mTDate = mWorkingDate Then
                    trnTableStr = "DailyTransactions"
                ElseIf DateAndTime.Month(mFDate) = DateAndTime.Month(mTDate) And DateAndTime.Year(mFDate) = DateAndTime.Year(mTDate) And DateAndTime.Year(mTDate) = DateAndTime.Year(mWorkingDate) Then
                    trnTableStr = GetTrnMonthTableName(mFDate, True)
                Else
                    trnTableStr = "MonthlyTransactions"
                End If
                'Transactions of the account for the statement period
                sSql = " select am.clearbalance,a.OpeningDate,a.Actype,at.alphacode," & _
                        "at.accountname,a.Acno,a.Name, d.trndate ," & GetIsNullForSQL() & _
                        "(tp.name,'') as trntype, case when crdr < 4 then 'By-' else 'To-' end " & _
                        " as RefType ,d.particulars, d.chequenumber,d.depositnumber,  d.crdr,d.amount,d.auto as recno," & _
                        "d.branchcode,d.type as ttype,a.basetype,  d.valuedate as vldate  , " & _
                        "  d.valuedate as TemValueDate, d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode," & _
                        " d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode,dc.actioncode,action.ShortDescr " & _
                        " from accounts a , accounttype at,accountmaster am ," & trnTableStr & " d " & _
                        "  left outer join transactiontype tp on d.type = tp.code " & _
                        " left outer join trnDirectChargesEntry dc on d.auto = dc.dailyauto and d.branchcode = dc.branchcode and d.trndate = dc.trndate " & _
                        " left outer join ActionCode action on dc.actioncode=action.code and d.branchcode = dc.branchcode and d.trndate = dc.trndate " & _
                        " where d.authorised = 1 And " & GetIsNullForSQL() & "(d.status, 0) = 0 And" & _
                        " d.acno = a.acno And a.Acno = d.Acno And a.BranchCode = " & mBranchCode & " and " & _
                        "a.Actype = at.code and a.acno = am.acno and a.branchcode = am.branchcode " & _
                        " and d.acno= " & dblStartAcNo & " and d.trndate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTDate, False) & "' " & mRepSelCon & " "


                ' When the range ends on the working date but starts earlier, DailyTransactions
                ' rows for the same account and range are appended with Union All. Its column list
                ' must stay in the same order as the first select for the union to line up.
                If mTDate = mWorkingDate And mFDate <> mWorkingDate Then
                    sSql = sSql & " Union All select am.clearbalance, a.OpeningDate,a.Actype,at.alphacode," & _
                            "at.accountname, a.Acno,a.Name, d.trndate ," & GetIsNullForSQL() & "(tp.name,'') as trntype, case when crdr < 4 then 'By-' else 'To-' end " & _
                            " as RefType ,d.particulars, d.chequenumber,d.depositnumber,  d.crdr,d.amount,d.auto as recno," & _
                            "d.branchcode,d.type as ttype,a.basetype,  d.valuedate as vldate  , " & _
                            "  d.valuedate as TemValueDate, d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode," & _
                            " d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode,dc.actioncode,action.ShortDescr " & _
                            " from accounts a ,accountmaster am, accounttype at ,DailyTransactions d " & _
                            "  left outer join transactiontype tp on d.type = tp.code " & _
                            " left outer join trnDirectChargesEntry dc on d.auto = dc.dailyauto and d.branchcode = dc.branchcode and d.trndate = dc.trndate " & _
                            " left outer join ActionCode action on dc.actioncode=action.code and d.branchcode = dc.branchcode and d.trndate = dc.trndate " & _
                            " where d.authorised = 1 And " & GetIsNullForSQL() & "(d.status, 0) = 0 And" & _
                            " d.acno = a.acno And a.Acno = d.Acno And a.BranchCode = " & mBranchCode & " and " & _
                            "a.Actype = at.code and a.acno = am.acno and a.branchcode = am.branchcode " & _
                            " and d.acno= " & dblStartAcNo & "  and d.trndate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTDate, False) & "' " & mRepSelCon & "  "

                End If
                ' The ORDER BY covers the whole union and sorts by transaction date, then recno
                ' (d.auto). The Oracle form names the output columns bare, while the other form
                ' qualifies trndate with the d alias.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sSql = sSql & " Order by trndate,recno "
                Else
                    sSql = sSql & " Order by d.trndate,recno "
                End If


                dtData = OpenDataTable(sSql, "", True)


                'Get the dvergent Position for mSelType Option
                If getBankNature() = 20 Then
                    ' With mSelType 1 the start value is silent interest due minus received; any
                    ' other value takes due silent charges. Both read the earliest OverDueHistory
                    ' row on or after the start date.
                    If mSelType = 1 Then

                        sSql = "select " & GetIsNullForSQL() & "(O.DueSilentInterest,0) -  " & GetIsNullForSQL() & "(O.RecSilentInterest,0) As Silentinterest  From OverDueHistory O " & _
            " Where O.TrnDate = (Select Min(TrnDate) From OverDueHistory Where acno=" & dblStartAcNo & " and TrnDate >= '" & GetDateStringForSQL(mFDate, False) & "' ) " & _
            " and acno=" & dblStartAcNo
                    Else
                        sSql = "select " & GetIsNullForSQL() & "(O.DueSilentCharges,0) As SilentCharges   From OverDueHistory O " & _
         " Where O.TrnDate = (Select Min(TrnDate) From OverDueHistory Where acno=" & dblStartAcNo & " and TrnDate >= '" & GetDateStringForSQL(mFDate, False) & "' ) " & _
         " and acno=" & dblStartAcNo
                    End If

                    ' The scalar is joined with "" and passed through Val, so a null result or a
                    ' missing row gives an opening value of 0.
                    Dim decOpeningbal As Decimal = CDec(Val(ExecuteScalar(sSql, True) & ""))

                    ' CurrentBalance exists only on this bank-nature path. Each row adds
                    ' runtimebalance (which is d.amount) when CrDr is below 4 and subtracts it
                    ' otherwise. For example, an opening of 100, then 50 with CrDr 1, then 30 with
                    ' CrDr 5 gives 150 and then 120. Rows with a null CrDr keep a DBNull balance
                    ' and leave the total unchanged.
                    dtData.Columns.Add("CurrentBalance", GetType(Decimal))
                    For Each orow As DataRow In dtData.Rows
                        If Not orow.IsNull("crdr") Then
                            decOpeningbal = decOpeningbal + IIf(orow("CrDr") < 4, orow("runtimebalance"), -orow("runtimebalance"))
                            orow("CurrentBalance") = decOpeningbal
                        End If

                    Next
                End If


                ' The first address row's Custno selects the customer. If the account has no
                ' address row, the error goes to the outer Catch, which closes the report and
                ' rethrows.
                dtTempOP = accounts.GetCustomerAddressListForPartyStmt(mBranchCode, dblStartAcNo, dblStartAcNo, 1, False)
                dtCustomer = customer.GetRecord(dtTempOP.Rows(0).Item("Custno"), "")

                ' A null CustomerType counts as 0. Types 1, 2, 5 and 6 read the account's
                ' signatories; every other type reads the guardian list into the same table.
                Dim [CType] As Int16 = IIf(IsDBNull(dtCustomer.Rows(0).Item("CustomerType")), 0, dtCustomer.Rows(0).Item("CustomerType"))
                If [CType] = 1 Or [CType] = 2 Or [CType] = 5 Or [CType] = 6 Then
                    dtSignatories = signatories.GetListOfAllFieldsForAccount(dblStartAcNo)
                Else
                    dtSignatories = guardian.GetList(dblStartAcNo, 0)
                End If

                ' The limit and interest-rate lookups both take the working date and the statement
                ' range so they match the transaction period.
                dtLimit = limitaccount.GetListForPartyStatement(mBranchCode, dblStartAcNo, dblStartAcNo, mWorkingDate, mFDate, mTDate, False)
                dtIntRate = intrate.GetIntRateDetailsForPartyStmt(mBranchCode, dblStartAcNo, dblStartAcNo, mWorkingDate, mFDate, mTDate, EnumClass.InterestRateTypeEnum.DepositPosting, False, False)

                dtShareInfo = jointolders.GetListForPartyStatement(dblStartAcNo, dblStartAcNo, False, False)
                ' The subreports are bound inside a Try with an empty Catch. If a subreport name
                ' is missing from the layout, binding stops there, any later subreports stay
                ' unbound, and the statement is still produced.
                Try
                    mReport.m_Report.Subreports("CustAddBrForInkjet.rpt").Database.Tables(0).SetDataSource(dtTempOP)
                    mReport.m_Report.Subreports("LimitDetailsBrForInkjet.rpt").Database.Tables(0).SetDataSource(dtLimit)
                    mReport.m_Report.Subreports("Signatories.rpt").Database.Tables(0).SetDataSource(dtSignatories)
                Catch ex As Exception

                End Try

            End If
            ' The log records the last SQL built, which is the overdue-history query whenever that
            ' branch ran.
            AddToLog("GetSingleInterestStatement", sSql)

            ' With no transaction rows the report is closed and disposed before Nothing is
            ' returned. Callers must therefore test blnData rather than use the result directly.
            If dtData.Rows.Count = 0 Then
                mReport.m_Report.Close() : mReport.m_Report.Dispose()
                blnData = False
                Return Nothing
            End If
            ' The header objects are set inside their own empty Catch. If the layout lacks one of
            ' them, the objects after it are skipped but the report is still returned.
            mReport.m_Report.Database.Tables(0).SetDataSource(dtData)
            Try
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mRepTitle
            Catch ex As Exception

            End Try
            blnData = True
            Return mReport.m_Report

        Catch ex As Exception
            ' The report is released before the wrapped exception is rethrown, so a failure never
            ' hands back an open document.
            mReport.m_Report.Close() : mReport.m_Report.Dispose()
            Throw LANVOVEXError(ex, "GetSingleInterestStatement", g_modName, True)
        Finally
            ' This cleanup runs on every exit, including right after the successful Return, and it
            ' clears only the tables listed here.
            If Not dtData Is Nothing Then dtData.Clear() : dtData.Dispose() : dtData = Nothing
            If Not dtAccountList Is Nothing Then dtAccountList.Clear() : dtAccountList.Dispose() : dtAccountList = Nothing
            If Not dtCustomer Is Nothing Then dtCustomer.Clear() : dtCustomer.Dispose() : dtCustomer = Nothing
            If Not dtShareInfo Is Nothing Then dtShareInfo.Clear() : dtShareInfo.Dispose() : dtShareInfo = Nothing
        End Try

    End Function

#End Region
End Class
