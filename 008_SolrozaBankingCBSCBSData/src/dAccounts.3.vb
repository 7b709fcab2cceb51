' Builds SQL text for account listings from the accounts table and the tables joined to it, runs
' each query through the inherited OpenDataTable, and returns the resulting DataTable. One method
' instead saves changes back through UpdateDataTable. The methods share no state. Each one
' concatenates its filter values into the query and, on failure, rethrows the exception wrapped by
' LANVOVEXError with a method name and gModuleName. Dialect differences are handled in two ways:
' GetIsNullForSQL supplies the null-replacement function inline, while the GL methods branch on
' DBType to choose Oracle or SQL Server text.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSMiscellaneous.clsMisc
Imports System.Text
Imports System.Globalization

Partial Public Class dAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Lists deposit accounts within a scheme range and a branch range, excluding status 9 on both
    ''' the account and the deposit. Without an end date it returns a plain distinct list. With an
    ''' end date it also joins customer and tax-rate data, and keeps only deposits whose
    ''' ProvisionDate is set and falls on or before that date. A pFDIntFreq of 9 means any interest
    ''' frequency.
    ''' </summary>
    Public Function GetListByAcTypeFordepositFromDayBegin(ByVal plngAcType As Integer, ByVal plngToAcType As Integer, ByVal plngFrBranch As Integer, ByVal plngToBranch As Integer, _
                                    Optional ByVal pdblFromAcNo As Double = 0, Optional ByVal pdblToAcNo As Double = 0, Optional ByVal pCurrencyCode As String = "", Optional ByVal pFDIntFreq As Int16 = 9, _
                                    Optional ByVal dtEndDate As Date = Nothing, Optional ByVal pIsIncludeFiscal As Boolean = False, Optional ByVal pYarEndDate As Object = Nothing) As DataTable
        Dim sbQuery As New StringBuilder
        Try
            ' An omitted dtEndDate arrives as Date.MinValue, which the second test catches, so
            ' either condition selects the simple listing.
            If IsNothing(dtEndDate) OrElse dtEndDate = Date.MinValue Then
                sbQuery.Append("select distinct a.AcNo,a.AcType,a.BranchCode,a.Name,a.CurrencyCode,a.customernumber,d.depositnumber," & GetIsNullForSQL() & "(d.ITCode,0) as ITCode from accounts a inner join depositmaster d  on A.Acno=D.Acno And a.actype=d.scheme and a.BranchCode=d.BranchCode where  A.status <> 9 And D.status<>9 and a.actype between " & plngAcType & " and  " & plngToAcType & " and a.branchcode between " & plngFrBranch & " and " & plngToBranch)
                ' Only the pair 0,0 turns the range off. If just one bound is 0, for example from
                ' 0 to 500, the between filter still applies and covers 0 through 500.
                If (pdblFromAcNo = 0 And pdblToAcNo = 0) Then
                    'Continue to open complete record set
                Else
                    sbQuery.Append(" and a.AcNo between " & pdblFromAcNo & " and " & pdblToAcNo)
                End If
                If pCurrencyCode <> "" Then
                    ' Both sides are compared in upper case. Single quotes are doubled so the
                    ' value stays inside the literal. An empty code skips this filter in this
                    ' branch.
                    sbQuery.Append(" and UPPER(a.currencycode)=" & "'" & pCurrencyCode.ToUpper().Replace("'", "''") & "'")
                End If
                If pFDIntFreq <> 9 Then
                    sbQuery.Append(" and d.interestfrequency = " & pFDIntFreq)
                End If
                sbQuery.Append(" order by a.acno")
            Else
                ' The dated listing adds customer tax columns. The null-replacement wrapper turns
                ' a missing ITCode, TDSGroup, rate or limit into 0.
                sbQuery.Append("select a.AcNo,a.AcType,a.BranchCode,a.Name,a.CurrencyCode,a.customernumber ," & GetIsNullForSQL() & "(c.itcode,0) as ITcode," & GetIsNullForSQL() & "(c.tdsgroup,0) as TDSGroup,d.DepositNumber," & GetIsNullForSQL() & "(i.ItaxRate,0) as ItaxRate," & GetIsNullForSQL() & "(i.limit,0) as limit ")
                If pIsIncludeFiscal Then
                    ' Adds an optional FiscalAmount column, built by a correlated subquery. It
                    ' sums fiscalamount over the same customer's deposits in the same branch,
                    ' limited to account types with calculatetds = 1 and to deposits from a fixed
                    ' cutoff onward (dateofdeposit, or depositdate when that is null). A deposit
                    ' counts if its status is not 9, or if it has status 9 with a closing date on
                    ' or before pYarEndDate. Its inner aliases d and s shadow the outer ones, so
                    ' only c.code and a.BranchCode tie it to the current row.
                    sbQuery.Append(", (select " & GetIsNullForSQL() & "(sum(fiscalamount),0) FiscalAmount" & " from depositmaster d,accounts s,accounttype t " & " where D.ACNO=s.ACNO AND  s.customernumber= c.code" & " and ((dateofdeposit is not null and  dateofdeposit>='01-jul-1995') or " & "(dateofdeposit is null and depositdate>='01-jul-1995')) " & " and ((d.status=9 and d.closingdate <= '" & GetDateStringForSQL(pYarEndDate) & "') or d.status<>9)  and s.actype = t.code" & " and s.currencycode= t.currencycode and t.calculatetds = 1 " & " and s.branchcode = a.BranchCode and s.branchcode = d.branchcode ) FiscalAmount ")
                End If
                ' Yearlytaxtotal counts the customer's deposits in this branch that have a nonzero
                ' YearlyTax. This subquery has no status filter, so deposits with status 9 are
                ' counted too.
                sbQuery.Append(" ,(select Count(*) as total from depositmaster d,accounts s where d.Acno=s.Acno and d.BranchCode =s.BranchCode and s.CustomerNumber =c.code and s.BranchCode =a.BranchCode and " & GetIsNullForSQL() & "(d.YearlyTax,0) <> 0 ) Yearlytaxtotal ")
                sbQuery.Append("from accounts a inner join depositmaster d  on A.Acno=D.Acno inner join  customer c  on a.CustomerNumber =c.Code ")
                ' The tax-rate pattern is a left join, so a customer with no pattern ending after
                ' dtEndDate still appears, with rate and limit 0. The date is formatted with
                ' SQLDATEFORMAT and usCulture rather than the machine's current culture.
                sbQuery.Append("And a.actype=d.scheme and a.BranchCode=d.BranchCode left outer join ITaxRatePattern i on c.ITCode=i.ITAXno and i.EndingDate	 > '" & dtEndDate.ToString(SQLDATEFORMAT(), usCulture) & "' where  A.status <> 9 And D.status<>9 ")
                sbQuery.Append("and a.actype between " & plngAcType & " and " & plngToAcType)
                sbQuery.Append(" and a.branchcode between " & plngFrBranch & " and " & plngToBranch)

                If (pdblFromAcNo = 0 And pdblToAcNo = 0) Then
                    'Continue to open complete record set
                Else
                    sbQuery.Append(" and a.AcNo between " & pdblFromAcNo & " and " & pdblToAcNo)
                End If
                ' Unlike the undated branch, this filter is always added. An empty pCurrencyCode
                ' is therefore compared as an empty literal rather than skipped.
                sbQuery.Append(" and UPPER(a.currencycode)=" & "'" & pCurrencyCode.ToUpper().Replace("'", "''") & "'")
                sbQuery.Append(" and ProvisionDate <= '" & dtEndDate.ToString(SQLDATEFORMAT(), usCulture) & "'")
                ' Drops a deposit only when ProvisionDate, ProvisionDueDate and MaturityDate are
                ' all equal. For example, all three on the same day removes the row, while a
                ' ProvisionDate equal to the due date but before maturity keeps it.
                sbQuery.Append(" and ProvisionDate is not null and  not ((provisiondate = ProvisionDueDate) and (ProvisiondueDate = MaturityDate ))")
                If pFDIntFreq <> 9 Then
                    sbQuery.Append(" and d.interestfrequency = " & pFDIntFreq)
                End If
                sbQuery.Append(" order by a.acno ")
            End If
            Return OpenDataTable(sbQuery.ToString, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcTypeFordepositFromDayBegin", gModuleName)
        Finally
            ' Finally runs on both success and failure, so the builder is emptied either way; the
            ' query string has already been handed to OpenDataTable.
            If Not sbQuery Is Nothing Then
                sbQuery.Length = 0
                sbQuery = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs a query built by the caller unchanged and names the result TableName. Only error
    ''' wrapping is added here.
    ''' </summary>
    Public Function GetListForNPA(ByVal pQuery As String) As DataTable
        Try
            Return OpenDataTable(pQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForNPA", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists the customer's account numbers and names for accounts with status other than 9 and
    ''' processover = 1, ordered by account number.
    ''' </summary>
    Public Function GetOnlyAcno_NameByCustId(ByVal lngCustID As Integer) As DataTable
        Try
            Return OpenDataTable("select acno,name from accounts where status <> 9 and customernumber=" & lngCustID & " and processover=1 order by acno", TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyAcno_NameByCustId", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists GL accounts of one nature together with a PANLimit column. Two flags give four query
    ''' variants: pIsForPayable adds SocietyMember = 1, and a nonzero ForRemitanceReport removes
    ''' accounts whose number appears in ConstituentBank.AcNo. For the GLPayable and GLReceivalbe
    ''' natures, PANLimit is the PANForCashAmount of the remParam type; for other natures it is 0. A
    ''' missing parameter row also yields 0 because of the outer null wrapper.
    ''' </summary>
    Public Function GetListByGLPLAcNature(ByVal pAcNature As GLPLAccountNatureEnum, Optional ByVal ForRemitanceReport As Int16 = 0, Optional ByVal remParam As RemittanceParam = RemittanceParam.SoldAmount, Optional ByVal pIsForPayable As Boolean = False) As DataTable
        Dim strGLPLQuery As String = ""
        Try
            If pIsForPayable = True Then
                ' If DBType is neither ORACLE nor SQLSERVER, strGLPLQuery keeps its initial empty
                ' value, and that value is what reaches OpenDataTable.
                If (DBType = DataBaseTypeEnum.ORACLE) Then
                    If ForRemitanceReport = 0 Then
                        strGLPLQuery = "Select A.Acno,A.Name,nvl((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select nvl(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0) as PANLimit,A.CurrencyCode " & " From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And NVL(A.Status,0)<>9 And A.ProcessOver=1  and nvl(a.SocietyMember,0) = 1  Order By A.Acno"
                    Else
                        strGLPLQuery = "Select A.Acno,A.Name,nvl((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select nvl(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0) as PANLimit,A.CurrencyCode " & " From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And NVL(A.Status,0)<>9 And A.ProcessOver=1 and A.Acno not in (SElect  AcNo from ConstituentBank ) and nvl(a.SocietyMember,0) = 1   Order By A.Acno"
                    End If
                ElseIf (DBType = DataBaseTypeEnum.SQLSERVER) Then
                    If ForRemitanceReport = 0 Then
                        ' The SQL Server form writes alias = expression and uses IsNull where
                        ' Oracle uses nvl and AS. The filters are the same as in the Oracle text.
                        strGLPLQuery = "Select A.Acno,A.Name,PANLimit=isnull((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select IsNull(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0),A.CurrencyCode From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And IsNull(A.Status,0)<>9 And A.ProcessOver=1 and isnull(a.SocietyMember,0) = 1  Order By A.Acno "
                    Else
                        strGLPLQuery = "Select A.Acno,A.Name,PANLimit=isnull((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select IsNull(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0),A.CurrencyCode From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And IsNull(A.Status,0)<>9 And A.ProcessOver=1 and A.Acno not in (SElect  AcNo from ConstituentBank ) and isnull(a.SocietyMember,0) = 1  Order By A.Acno "
                    End If
                End If
            Else
                If (DBType = DataBaseTypeEnum.ORACLE) Then
                    If ForRemitanceReport = 0 Then
                        strGLPLQuery = "Select A.Acno,A.Name,nvl((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select nvl(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0) as PANLimit,A.CurrencyCode " & " From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And NVL(A.Status,0)<>9 And A.ProcessOver=1  Order By A.Acno"
                    Else
                        strGLPLQuery = "Select A.Acno,A.Name,nvl((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select nvl(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0) as PANLimit,A.CurrencyCode " & " From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And NVL(A.Status,0)<>9 And A.ProcessOver=1 and A.Acno not in (SElect  AcNo from ConstituentBank ) Order By A.Acno"
                    End If
                ElseIf (DBType = DataBaseTypeEnum.SQLSERVER) Then
                    If ForRemitanceReport = 0 Then
                        strGLPLQuery = "Select A.Acno,A.Name,PANLimit=isnull((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select IsNull(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0),A.CurrencyCode From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And IsNull(A.Status,0)<>9 And A.ProcessOver=1 Order By A.Acno"
                    Else
                        strGLPLQuery = "Select A.Acno,A.Name,PANLimit=isnull((Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " or G.AccountNature=" & GLPLAccountNatureEnum.GLReceivalbe & " Then (Select IsNull(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & remParam & ") Else 0 End),0),A.CurrencyCode From Accounts A,GLPL G Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And IsNull(A.Status,0)<>9 And A.ProcessOver=1 and A.Acno not in (SElect  AcNo from ConstituentBank ) Order By A.Acno"
                    End If
                End If
            End If
            Return OpenDataTable(strGLPLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByGLPLAcNature", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists accounts whose account type has the given SubTypeInd, keeping rows with status other
    ''' than 9, authorised = 0 and processover = 1. Unlike the other queries, this one calls
    ''' OpenDataTable without TableName, and its errors are reported under the name
    ''' GetAccountSubTypeInd.
    ''' </summary>
    Public Function GetListBySubTypeInd(ByVal pSubTypeInd As Int16) As DataTable

        Try
            Dim strQuery As String
            ' displaying accounts having particular subtypind in combo
            strQuery = " select a.AcNo,a.Name  from Accounts a,Accounttype at  where a.status<>9 and a.authorised=0 and a.processover=1 and a.actype = at.code and at.SubTypeInd = " & pSubTypeInd
            Return OpenDataTable(strQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountSubTypeInd", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The inner join to RemitParameters without a Type filter drops accounts that have no
    ''' remittance parameters. Distinct lists each account once, whatever its parameter rows. PANLimit is
    ''' the sold-amount cash limit for GLPayable and 0 for other natures.
    ''' </summary>
    Public Function GetListByGLAcNatureWithRemmitance(ByVal pAcNature As GLPLAccountNatureEnum) As DataTable
        Dim strGLPLQuery As String = ""
        Try
            If (DBType = DataBaseTypeEnum.ORACLE) Then
                ' Oracle chooses the limit with decode on AccountNature, and the SQL Server text
                ' does the same with Case When. The scalar subquery has no outer null wrapper, so
                ' a GLPayable account with no SoldAmount row gets NULL rather than 0.
                strGLPLQuery = "Select Distinct A.Acno,A.Name, decode(G.AccountNature," & GLPLAccountNatureEnum.GLPayable & ",(Select Nvl(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & RemittanceParam.SoldAmount & "), 0) as PANLimit,A.CurrencyCode " & " From Accounts A,GLPL G,RemitParameters r Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And NVL(A.Status,0)<>9 And A.ProcessOver=1 and r.AccountCode =g.Acno  Order By A.Acno"
            ElseIf (DBType = DataBaseTypeEnum.SQLSERVER) Then
                strGLPLQuery = "Select Distinct A.Acno,A.Name,PANLimit=Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " Then(Select IsNull(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & RemittanceParam.SoldAmount & ") Else 0 End,A.CurrencyCode From Accounts A,GLPL G,RemitParameters r Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And IsNull(A.Status,0)<>9 And A.ProcessOver=1 and r.AccountCode =g.Acno  Order By A.Acno"
            End If
            Return OpenDataTable(strGLPLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByGLAcNatureWithRemmitance", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the same listing as GetListByGLAcNatureWithRemmitance, minus GL accounts found in
    ''' ConstituentBank.glacno. Note that this tests glacno, whereas GetListByGLPLAcNature tests
    ''' ConstituentBank.AcNo.
    ''' </summary>
    Public Function GetListByGLAcNatureWithRemmitanceForOWNBranch(ByVal pAcNature As GLPLAccountNatureEnum) As DataTable
        Dim strGLPLQuery As String = ""
        Try
            If (DBType = DataBaseTypeEnum.ORACLE) Then
                strGLPLQuery = "Select Distinct A.Acno,A.Name, decode(G.AccountNature," & GLPLAccountNatureEnum.GLPayable & ",(Select Nvl(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & RemittanceParam.SoldAmount & "), 0) as PANLimit,A.CurrencyCode " & " From Accounts A,GLPL G,RemitParameters r Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And NVL(A.Status,0)<>9 And A.ProcessOver=1 and r.AccountCode =g.Acno and g.acno not in(select glacno from ConstituentBank) Order By A.Acno"
            ElseIf (DBType = DataBaseTypeEnum.SQLSERVER) Then
                strGLPLQuery = "Select Distinct A.Acno,A.Name,PANLimit=Case When G.AccountNature=" & GLPLAccountNatureEnum.GLPayable & " Then(Select IsNull(PANForCashAmount,0) From RemitParameters Where AccountCode=G.Acno And Type=" & RemittanceParam.SoldAmount & ") Else 0 End,A.CurrencyCode From Accounts A,GLPL G,RemitParameters r Where G.AccountNature=" & pAcNature & " And A.Acno=G.Acno And A.Authorised=0 And IsNull(A.Status,0)<>9 And A.ProcessOver=1 and r.AccountCode =g.Acno and g.acno not in(select glacno from ConstituentBank)  Order By A.Acno"
            End If
            Return OpenDataTable(strGLPLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByGLAcNatureWithRemmitanceForOWNBranch", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the distinct AcType and BaseType pairs of the customer's accounts with status other
    ''' than 9, optionally limited to the given base types. Each base type is converted to Decimal
    ''' and written with the invariant culture, so the IN list uses '.' as the decimal point. For
    ''' example, the arguments 1 and 2.5 become in (1,2.5). A non-numeric value throws before any
    ''' query runs.
    ''' </summary>
    Public Function GetListofATnBTForCustomer(ByVal pCustomer As Int32, ByVal ParamArray pBaseTypes() As Object) As DataTable
        Dim sbQuery As New StringBuilder
        Dim sbBaseTypes As New StringBuilder
        Dim intIndex As Int16
        Dim intBaseTypeUBound As Int16
        Try
            ' With no base types passed, UBound returns -1, the loop body never runs, and the list
            ' stays empty.
            intBaseTypeUBound = UBound(pBaseTypes)
            For intIndex = 0 To intBaseTypeUBound
                ' The first value is written without a leading comma, which keeps the list
                ' comma-separated.
                If intIndex = 0 Then
                    sbBaseTypes.Append(Convert.ToDecimal(pBaseTypes(intIndex), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
                Else
                    sbBaseTypes.Append("," & Convert.ToDecimal(pBaseTypes(intIndex), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
                End If
            Next

            sbQuery.Append(" Select distinct AcType,BaseType from accounts where status <> 9 and CustomerNumber = " & pCustomer)
            ' The IN clause is added only when at least one base type was written, since an empty
            ' IN list would not be valid SQL.
            If sbBaseTypes.ToString.Trim <> "" Then
                sbQuery.Append(" and BaseType in (" & sbBaseTypes.ToString & ")")
            End If
            Return OpenDataTable(sbQuery.ToString, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListofATnBTForCustomer", gModuleName)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery.Length = 0
                sbQuery = Nothing
            End If
            If Not sbBaseTypes Is Nothing Then
                sbBaseTypes.Length = 0
                sbBaseTypes = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Saves the table's pending changes through UpdateDataTable and returns its result. Errors are
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Public Function UpdateRecordSet(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRecordSet", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists accounts in one branch with ProcessOver 0 or 99, Authorised = 1 and a status other
    ''' than 9. Each row carries the operator's user code and AlphaCode, the customer number and the
    ''' customer type description. blnFromMobile chooses between accounts that have a positive
    ''' AccountOpenFromMobile entry and accounts that have none.
    ''' </summary>
    Public Function GetListToResumeAccount(ByVal pBranchId As Int32, Optional ByVal blnFromMobile As Boolean = False) As DataTable
        Dim sbQuery As New StringBuilder()
        Try
            ' The comma-listed tables are joined through the Where clause. Only
            ' AccountOpenFromMobile uses an outer join, so accounts without a mobile row remain,
            ' and AcNoMobile shows 0 for them.
            sbQuery.Append(" Select A.Acno,A.Name,U.AlphaCode,U.Code,C.Code As CustNo, CT.Description AS CustType,a.CurrencyCode," & GetIsNullForSQL() & "(AB.AcNo,0) as AcNoMobile " & " From Users U ,Customer C ,CustomerTypeControl CT, Accounts A Left Outer Join AccountOpenFromMobile AB on A.AcNo=AB.AcNo ")
            sbQuery.Append(" Where A.Operator=U.Code And (A.ProcessOver=0 or A.ProcessOver=99) And A.Authorised=1 And A.Status<>9 " & " AND C.Code=A.CustomerNumber AND CT.CustomerType=C.CustomerType And A.BranchCode= " & pBranchId)
            If Not blnFromMobile Then
                ' This default path keeps accounts with no mobile row, or with a mobile AcNo of 0.
                sbQuery.Append(" and (AB.AcNo = 0 or AB.AcNo is null) ")
            Else
                ' A mobile row must exist and carry a positive AcNo. Rows whose mobile AcNo is 0
                ' are therefore excluded from both paths' opposite set.
                sbQuery.Append(" and AB.AcNo is not null and ab.AcNo > 0 ")
            End If
            sbQuery.Append(" Order by A.Acno ")
            Return OpenDataTable(sbQuery.ToString, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToResumeAccount", gModuleName)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery.Length = 0
                sbQuery = Nothing
            End If
        End Try
    End Function
End Class
