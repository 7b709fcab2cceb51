' Reads and resets per-account interest figures in the accountmaster table, and loads the
' account-type settings used when interest is applied. Each update method builds one SQL text by
' concatenation, runs it through ExecuteQuery with True, and returns True. Any exception is passed
' to LANVOVEXError with the method name and the result is thrown, so these methods never return
' False. The two loader methods first create a DataSet holding an AccountType table. They then
' pass that DataSet back into OpenDataSet to add an AccountTypeBrParam table, so the two queries
' must run in that order. getBankNature decides which columns and dates some updates write.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Partial Public Class dIntCalc
    Inherits DataCommon
#Const debugline = True

    ''' <summary>
    ''' Removes the history rows for one report description but keeps rows whose auto value is zero
    ''' or negative. Single quotes in the description are doubled, so a'b is sent as a''b inside the
    ''' literal.
    ''' </summary>
    Public Function DeleteIntCalcData(ByVal pReportDesc As String) As Boolean
        Try
            Dim query As String = "delete from interestcalchistory where reportdesc='" & Replace(pReportDesc, "'", "''") & "' and auto > 0 "
            ExecuteQuery(query, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteIntCalcData", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Zeroes the accrued credit interest for one account and stamps the credit application date.
    ''' The date is formatted with SQLDATEFORMAT and the usCulture provider, so the text does not
    ''' depend on the machine's regional settings.
    ''' </summary>
    Public Function gUpdateCrIntApplyDetails(ByVal pAcno As Double, ByVal pIntApplyDate As Date) As Boolean
        Try
            Dim query As String
            query = "update accountmaster set crinterest=0,crinterestappldate='" & pIntApplyDate.ToString(SQLDATEFORMAT, usCulture) & "'"
            ' The account number is appended as an unquoted numeric literal, so the update targets
            ' only rows whose acno equals it.
            query = query & " where acno=" & pAcno
            ExecuteQuery(query, True)
            gUpdateCrIntApplyDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateCrIntApplyDetails", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Zeroes drinterest, stamps the debit application date and overwrites AccumulatedInt with
    ''' pIntAccumAmt. The old AccumulatedInt value is replaced, not added to, so the caller must
    ''' pass the final total.
    ''' </summary>
    Public Function gUpdateDrIntApplyDetails(ByVal pAcno As Double, ByVal pIntAccumAmt As Decimal, ByVal pIntApplyDate As Date) As Boolean
        Try
            Dim query As String
            query = "update accountmaster set drinterest=0,AccumulatedInt=" & pIntAccumAmt & ",drinterestappldate='" & pIntApplyDate.ToString(SQLDATEFORMAT, usCulture) & "'"
            query = query & " where acno=" & pAcno
            ExecuteQuery(query, True)
            gUpdateDrIntApplyDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateDrIntApplyDetails", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Zeroes against-clearing interest and stamps its own application date, separate from the
    ''' credit and debit dates.
    ''' </summary>
    Public Function gUpdateAgClgIntApplyDetails(ByVal pAcno As Double, ByVal pIntApplyDate As Date) As Boolean
        Try
            Dim query As String
            query = "update accountmaster set AgClgInterest=0,AgClgInterestApplDate='" & pIntApplyDate.ToString(SQLDATEFORMAT, usCulture) & "'"
            query = query & " where acno=" & pAcno
            ExecuteQuery(query, True)
            gUpdateAgClgIntApplyDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateAgClgIntApplyDetails", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Zeroes penalinterest only. Unlike the credit, debit and against-clearing resets, it stamps
    ''' no application date.
    ''' </summary>
    Public Function gUpdatePenalIntApplyDetails(ByVal pAcno As Double, ByVal pIntApplyDate As Date) As Boolean
        Try
            Dim query As String
            query = "update accountmaster set penalinterest=0"
            query = query & " where acno=" & pAcno
            ExecuteQuery(query, True)
            gUpdatePenalIntApplyDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdatePenalIntApplyDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes the tax held against credit interest for the account; no date column is written.
    ''' </summary>
    Public Function gUpdateTaxOnCrIntApplyDetails(ByVal pAcno As Double, ByVal pIntApplyDate As Date) As Boolean
        Try
            Dim query As String
            query = "update accountmaster set taxoncrint=0"
            query = query & " where acno=" & pAcno
            ExecuteQuery(query, True)
            gUpdateTaxOnCrIntApplyDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateTaxOnCrIntApplyDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes FLDSIQInterest for the account; no date column is written.
    ''' </summary>
    Public Function gUpdateFLDSIQIntApplyDetails(ByVal pAcno As Double, ByVal pIntApplyDate As Date) As Boolean
        Try
            Dim query As String
            query = "update accountmaster set FLDSIQInterest=0"
            query = query & " where acno=" & pAcno
            ExecuteQuery(query, True)
            gUpdateFLDSIQIntApplyDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateFLDSIQIntApplyDetails", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Zeroes the tax held against debit interest for the account; no date column is written.
    ''' </summary>
    Public Function gUpdateTaxOnDrIntApplyDetails(ByVal pAcno As Double, ByVal pIntApplyDate As Date) As Boolean
        Try
            Dim query As String
            query = "update accountmaster set taxondrint=0"
            query = query & " where acno=" & pAcno
            ExecuteQuery(query, True)
            gUpdateTaxOnDrIntApplyDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateTaxOnDrIntApplyDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes all interest balances and application dates for one account in a single UPDATE, so
    ''' they change together. Every amount is written as an absolute value, so callers pass the new
    ''' balances and not increments.
    ''' </summary>
    Public Function UpdateAccountMstWhileIntApply(ByVal pAcno As Double, _
                                                  ByVal pDrIntApplyDate As Date, _
                                                  ByVal pDrIntAmt As Decimal, _
                                                  ByVal pCrIntApplyDate As Date, _
                                                  ByVal pCrIntAmt As Decimal, _
                                                  ByVal pPenalIntAmt As Decimal, _
                                                  ByVal pAgClgIntApplyDate As Date, _
                                                  ByVal pAgClgIntAmt As Decimal, _
                                                  ByVal pAccumIntAmt As Decimal, _
                                                  ByVal pIntInd7Amt As Decimal, _
                                                  ByVal pTaxOnCrInt As Decimal, _
                                                  ByVal pTaxOnDrInt As Decimal, _
                                                  Optional ByVal pPenalInd7Amt As Decimal = 0, _
                                                  Optional ByVal pBasetype As Integer = 0, _
                                                  Optional ByVal pSilentInt As Decimal = 0, _
                                                  Optional ByVal pNPAAc As Boolean = False) As Boolean

        Dim sql As New StringBuilder
        Try
            ' For a credit co-operative society with an NPA account, pIntInd7Amt goes to
            ' NPAINTEREST and interestind7 is left untouched. In every other case it goes to
            ' interestind7. The other seven amount columns are the same in both branches.
            If getBankNature() = BankNatureEnum.CreditCoOperativeSociety _
            And pNPAAc = True Then
                sql.Append("update accountmaster set drinterest=" & pDrIntAmt & ",crinterest=" & pCrIntAmt & _
                           ",penalinterest=" & pPenalIntAmt & ",agclginterest=" & pAgClgIntAmt & _
                           ",accumulatedint=" & pAccumIntAmt & ",NPAINTEREST =" & pIntInd7Amt & _
                           ",taxoncrint=" & pTaxOnCrInt & ",taxondrint=" & pTaxOnDrInt)

            Else
                sql.Append("update accountmaster set drinterest=" & pDrIntAmt & ",crinterest=" & pCrIntAmt & _
                           ",penalinterest=" & pPenalIntAmt & ",agclginterest=" & pAgClgIntAmt & _
                           ",accumulatedint=" & pAccumIntAmt & ",interestind7=" & pIntInd7Amt & _
                           ",taxoncrint=" & pTaxOnCrInt & ",taxondrint=" & pTaxOnDrInt)

            End If


            ' PenalInterestInd7 is always written, so a caller that omits pPenalInd7Amt resets the
            ' column to 0.
            sql.Append(",PenalInterestInd7 =" & pPenalInd7Amt)

            ' Silent interest for non-scheduled banks
            If getBankNature() = BankNatureEnum.NonScheduledBanks Then
                sql.Append(",silentinterest =" & pSilentInt)
            End If
            ' Date.MinValue marks "no date" and clears the column. Passing Date.MinValue as
            ' pDrIntApplyDate writes drinterestappldate=null; any other date is written as a
            ' quoted formatted literal.
            If pDrIntApplyDate = Date.MinValue Then
                sql.Append(",drinterestappldate=null")
            Else
                sql.Append(",drinterestappldate='" & pDrIntApplyDate.ToString(SQLDATEFORMAT, usCulture) & "'")
            End If
            If pCrIntApplyDate = Date.MinValue Then
                sql.Append(",crinterestappldate=null")
            Else
                sql.Append(",crinterestappldate='" & pCrIntApplyDate.ToString(SQLDATEFORMAT, usCulture) & "'")
            End If
            If pAgClgIntApplyDate = Date.MinValue Then
                sql.Append(",agclginterestappldate=null")
            ElseIf getBankNature() = BankNatureEnum.UrbanCooperativeBank _
            And pBasetype = 5 Then ' Fixed Deposit
                sql.Append(",agclginterestappldate='" & pDrIntApplyDate.ToString(SQLDATEFORMAT, usCulture) & "'")
            Else
                sql.Append(",agclginterestappldate='" & pAgClgIntApplyDate.ToString(SQLDATEFORMAT, usCulture) & "'")
            End If
            ' The WHERE clause must come last. Each earlier Append starts with a comma and
            ' continues the SET list.
            sql.Append(" where acno=" & pAcno)
            ExecuteQuery(sql.ToString, True)
            UpdateAccountMstWhileIntApply = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountMstWhileIntApply", gModuleName)
        Finally
            sql.Length = 0
            sql = Nothing

        End Try
    End Function
    ''' <summary>
    ''' pIntOption chooses the columns: 0 writes interestind7 and PenalInterestInd7, 1 writes only
    ''' PenalInterestInd7, and 2 writes only interestind7. For urban co-operative banks the debit
    ''' application date is left unchanged. Other bank natures also stamp drinterestappldate, using
    ''' GetDateStringForSQL.
    ''' </summary>
    Public Function gUpdateAcMstIntInd7Details(ByVal pAcno As Double, ByVal pDrIntApplyDate As Date, ByVal pIntInd7Amt As Decimal, Optional ByVal pIntInd7PenalAmt As Decimal = 0, Optional ByVal pIntOption As Int16 = 0) As Boolean
        Try
            Dim query As String
            'Interest In7 in the Application date in Case Of Urban Banks. is updated

            If getBankNature() = BankNatureEnum.UrbanCooperativeBank Then
                If pIntOption = 0 Then
                    query = "update accountmaster set interestind7=" & pIntInd7Amt & ",PenalInterestInd7=" & pIntInd7PenalAmt
                ElseIf pIntOption = 1 Then
                    query = "update accountmaster set PenalInterestInd7=" & pIntInd7PenalAmt
                ElseIf pIntOption = 2 Then
                    query = "update accountmaster set interestind7=" & pIntInd7Amt
                End If
                query = query & " where acno=" & pAcno
            Else
                If pIntOption = 0 Then
                    query = "update accountmaster set drinterestappldate='" & GetDateStringForSQL(pDrintApplyDate) & "',interestind7=" & pIntInd7Amt & ",PenalInterestInd7=" & pIntInd7PenalAmt
                ElseIf pIntOption = 1 Then
                    query = "update accountmaster set drinterestappldate='" & GetDateStringForSQL(pDrintApplyDate) & "',PenalInterestInd7=" & pIntInd7PenalAmt
                ElseIf pIntOption = 2 Then
                    query = "update accountmaster set drinterestappldate='" & GetDateStringForSQL(pDrintApplyDate) & "',interestind7=" & pIntInd7Amt
                End If
                query = query & " where acno=" & pAcno

            End If
            ExecuteQuery(query, True)
            gUpdateAcMstIntInd7Details = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateAcMstIntInd7Details", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds the DataSet that interest application reads. It first refreshes the caller's
    ''' pWorkingDate from bankparameters. It then loads account types and their per-branch
    ''' parameters, filtered by the account type range, branch range, currency and base type.
    ''' </summary>
    Public Function gDataSetForIntApplication(ByRef pWorkingDate As Date, _
                                              ByVal pFromAcno As Double, ByVal pToAcno As Double, _
                                              ByVal pFromBr As Integer, ByVal pToBr As Integer, _
                                              ByVal pFromAcType As Int16, ByVal pToAcType As Int16, _
                                              ByVal pCurrencyCode As String, Optional ByVal pBaseType As Short = 0) As DataSet
        Try
            Dim bankPdt As DataTable
            Dim sql As String = "select workingdate from bankparameters"
            bankPdt = OpenDataTable(sql, "BankP")
            ' Only the first row of bankparameters is read. If the table is empty, pWorkingDate
            ' keeps the value the caller passed in.
            If bankPdt.Rows.Count > 0 Then pWorkingDate = CDate(bankPdt.Rows(0).Item("workingdate"))
            bankPdt = Nothing
            sql = "select code,basetype,currencycode,IsITOnDrIntCombOrSep,IsITaxInDrRate,InterestReceivedAccount," & _
                        " InterestPayableAccount,InterestPaidAccount,AgainstClgInterestAccount,PenalInterestAccount, " & _
                        " TDSPayableGLAccount,TaxOnDrIntGLAc,InterestReceivableGLAcno,GenerateInt7RecPayVch" & _
                        ",PrematureAllow,PenalIntReceivableGLAcno,PenalIntPayableAccount,IsBorrowerType" & _
                        ",CheckTurnOverForDrIntCalc,NPAReceivable,NPAPayable,AppIntAtTran,odintondeposit,BankingMethod" & _
                        ",prematurecompounded From AccountType"
            ' A range filters only when both ends are positive. For example, a range from 0 to 20
            ' applies no account-type filter.
            If pFromAcType > 0 And pToAcType > 0 Then sql = sql & " where code between " & pFromAcType & " and " & pToAcType
            If pBaseType <> 0 Then sql = sql & " and basetype = " & pBaseType
            ' The currency match ignores case because both sides are upper-cased, and quotes are
            ' doubled as in DeleteIntCalcData.
            If pCurrencyCode <> "" Then sql = sql & " and upper(currencycode)='" & Replace(pCurrencyCode.ToUpper, "'", "''") & "'"
            gDataSetForIntApplication = OpenDataSet("AccountType", sql)

            ' taxrateoninterestrate is selected twice. The column list is shared with the
            ' branch-parameter query in gDataSetForActypeAndAcTypeBrParameter.
            sql = "select branchcode,a.code,a.currencycode,mindebitinteresttocharge,taxrateoninterestrate," & _
                  " debitinterestroundoff, taxrateoninterestrate, mininteresttopay, creditinterestroundoff " & _
                  " from accounttypebranchparameters a,branchmaster b " & _
                  " where a.branchcode = b.code "
            If pFromBr > 0 And pToBr > 0 Then sql = sql & " and b.code between " & pFromBr & " and " & pToBr
            If pFromAcType > 0 And pToAcType > 0 Then sql = sql & " and a.code between " & pFromAcType & " and " & pToAcType
            If pCurrencyCode <> "" Then sql = sql & " and upper(a.currencycode) ='" & Replace(pCurrencyCode.ToUpper, "'", "''") & "'"
            ' The base type is checked through a subquery on accounttype, so only branch
            ' parameters of account types with that base type are kept.
            If pBaseType <> 0 Then sql = sql & " and a.code in (select code from accounttype where basetype = " & pBaseType & ")"
            ' Ordering by branch code and then account type code keeps each branch's rows together
            ' in ascending type order.
            sql = sql & " order by b.code,a.code"
            ' This call adds AccountTypeBrParam to the DataSet already returned by the first
            ' OpenDataSet call, rather than creating a new one.
            OpenDataSet("AccountTypeBrParam", sql, gDataSetForIntApplication)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "gDataSetForIntApplication", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loads every account type of one base type and all of their branch parameters, with no
    ''' branch, range or currency filter. The result goes into one DataSet with the same two table
    ''' names that gDataSetForIntApplication produces.
    ''' </summary>
    Public Function gDataSetForActypeAndAcTypeBrParameter(ByVal basetype As Enums.EnumClass.BaseTypeEnum) As DataSet
        Try
            Dim sql As String = "select code,basetype,currencycode,IsITOnDrIntCombOrSep,IsITaxInDrRate," & _
                        "InterestReceivedAccount, InterestPayableAccount,InterestPaidAccount," & _
                        "AgainstClgInterestAccount,PenalInterestAccount,  " & _
                        "TDSPayableGLAccount,TaxOnDrIntGLAc,InterestReceivableGLAcno," & _
                        "PenalIntReceivableGLAcno,PenalIntPayableAccount,GenerateInt7RecPayVch,prematureallow," & _
                        "IsBorrowerType,CheckTurnOverForDrIntCalc,NPAReceivable,NPAPayable,AppIntAtTran,odintondeposit,prematurecompounded " & _
                        " From AccountType where basetype= " & basetype & " order by code"
            gDataSetForActypeAndAcTypeBrParameter = OpenDataSet("AccountType", sql)

            ' The join to accounttype restricts branch parameters to the requested base type. The
            ' join to branchmaster drops parameter rows whose branch code has no branch record.
            sql = "select branchcode,a.code,a.currencycode,mindebitinteresttocharge,taxrateoninterestrate," & _
                  " debitinterestroundoff, taxrateoninterestrate, mininteresttopay, creditinterestroundoff " & _
                  " from accounttypebranchparameters a,branchmaster b ,accounttype at" & _
                  " where a.branchcode = b.code " & _
                  " and a.code = at.code " & _
                  " and at.basetype = " & basetype
            sql = sql & " order by b.code,a.code"
            OpenDataSet("AccountTypeBrParam", sql, gDataSetForActypeAndAcTypeBrParameter)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "gDataSetForActypeAndAcTypeBrParameter", gModuleName)
        End Try
    End Function


End Class
