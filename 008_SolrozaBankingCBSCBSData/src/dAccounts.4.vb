' Reads account-level data for the banking back office and returns it as rates, DataTables or
' single values. Every method builds its SQL by joining strings together, and the text depends on
' DBType, because Oracle and SQL Server differ in row limiting (rownum versus Top 1), null
' replacement (nvl versus IsNull) and concatenation. The queries run through OpenDataTable or
' ExecuteScalar, which come from DataCommon. GetCurrentInterestRates passes each rate row it
' fetches to SetdRate. The other methods stand alone. None of these methods holds state between
' calls, apart from the DBType and module name members it inherits.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData.Commons
Imports basCommon
Imports basCommon.Commons
Imports basFunctions
Imports basFunctions.Functions
Imports basScheme
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Fills up to five rate outputs, depending on pRateType. Rates_All runs all five lookups, and
    ''' each other enum value runs just one. An output is written only when its query returns a row,
    ''' so on no match the caller's value is left as it was. pBranchId and the Decimal return value
    ''' are not used by the shown code.
    ''' </summary>
    Public Function GetCurrentInterestRates(ByVal pRateType As InterestRateTypeEnum, ByVal pBranchId As Integer, ByVal pWorkingDate As Date, ByVal pAcno As Double, _
                                      ByRef pOutCrRate As Double, ByRef pOutDrRate As Double, ByRef pOutAgClgRate As Double, _
                                      ByRef pOutPenRate As Double, ByRef pOutPenRateInt As Double) As Decimal
        Dim SQL As String
        Dim dRate As Double
        Dim dRate1, dRate2, dRate3, dRate4, dRate5 As Double
        Dim dt As New DataTable
        Try
            ' Every rate starts at zero, so a column that is missing or zero can never produce a
            ' rate.
            dRate = 0
            dRate1 = 0
            dRate2 = 0
            dRate3 = 0
            dRate4 = 0
            dRate5 = 0

            ' The deposit rate comes from the credit rate pattern that AccountMaster.CrPattern
            ' links to the account. Every other rate comes from IntRateMaster rows keyed by Acno
            ' and RateType.
            If pRateType = InterestRateTypeEnum.Rates_All Or pRateType = InterestRateTypeEnum.Rates_Deposit Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Oracle has no Top, so the query is wrapped and cut to a single row with
                    ' rownum<2. Only patterns whose EndingDate is strictly later than the working
                    ' date qualify.
                    SQL = "select * from (" & _
                            "Select  nvl(C.Rate1,0),nvl(C.Rate2,0),nvl(C.Rate3,0),nvl(C.Rate4,0),nvl(C.Rate5,0) " & _
                            "From CreditRatePattern C,Accounts A,AccountMaster A1 " & _
                            "Where C.Code=A1.CrPattern And C.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "' " & _
                            "And A.Acno=A1.Acno And A.Acno=" & pAcno & ") where rownum<2 "
                Else
                    SQL = "Select Top 1 IsNull(C.Rate1,0),IsNull(C.Rate2,0),IsNull(C.Rate3,0),IsNull(C.Rate4,0),IsNull(C.Rate5,0) " & _
                          "From CreditRatePattern C,Accounts A,AccountMaster A1 " & _
                          "Where C.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "' " & _
                          "And A.Acno=A1.Acno  and c.code=a1.crpattern And A.Acno=" & pAcno
                End If
                ' nvl/IsNull turn NULL rate columns into 0 in the query, so assigning an Item to a
                ' Double never meets a DBNull.
                dt = OpenDataTable(SQL, Me.TableName, True)
                If dt.Rows.Count <> 0 Then
                    dRate1 = dt.Rows(0).Item(0)
                    dRate2 = dt.Rows(0).Item(1)
                    dRate3 = dt.Rows(0).Item(2)
                    dRate4 = dt.Rows(0).Item(3)
                    dRate5 = dt.Rows(0).Item(4)
                    ' SetdRate picks the first non-zero rate of the five. If all five are zero, it
                    ' leaves dRate at 0.
                    SetdRate(dRate, dRate1, dRate2, dRate3, dRate4, dRate5)
                    pOutCrRate = dRate
                End If
            End If

            ' The values must be reset here. SetdRate does not touch dRate when all five rates are
            ' zero, so without the reset, the credit rate found above would be written to
            ' pOutDrRate when the interest row holds only zeros.
            dRate = 0
            dRate1 = 0
            dRate2 = 0
            dRate3 = 0
            dRate4 = 0
            dRate5 = 0

            ' RateType 2 fills pOutDrRate. The blocks below use RateType 4 for pOutAgClgRate, 3
            ' for pOutPenRate and 7 for pOutPenRateInt.
            If pRateType = InterestRateTypeEnum.Rates_All Or pRateType = InterestRateTypeEnum.Rates_Interest Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    SQL = "select * from ( Select  nvl(I.Rate1,0),nvl(I.Rate2,0),nvl(I.Rate3,0),nvl(I.Rate4,0),nvl(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 2 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "' ) where rownum < 2 "
                Else
                    SQL = "Select Top 1 IsNull(I.Rate1,0),IsNull(I.Rate2,0),IsNull(I.Rate3,0),IsNull(I.Rate4,0),IsNull(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 2 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "'"
                End If
                dt = OpenDataTable(SQL, Me.TableName, True)
                If dt.Rows.Count <> 0 Then
                    dRate1 = dt.Rows(0).Item(0)
                    dRate2 = dt.Rows(0).Item(1)
                    dRate3 = dt.Rows(0).Item(2)
                    dRate4 = dt.Rows(0).Item(3)
                    dRate5 = dt.Rows(0).Item(4)
                    SetdRate(dRate, dRate1, dRate2, dRate3, dRate4, dRate5)
                    pOutDrRate = dRate
                End If
            End If

            dRate = 0
            dRate1 = 0
            dRate2 = 0
            dRate3 = 0
            dRate4 = 0
            dRate5 = 0

            ' Same steps as the interest block, with RateType 4.
            If pRateType = InterestRateTypeEnum.Rates_All Or pRateType = InterestRateTypeEnum.Rates_AgCLG Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    SQL = "select * from (Select  nvl(I.Rate1,0),nvl(I.Rate2,0),nvl(I.Rate3,0),nvl(I.Rate4,0),nvl(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 4 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "' ) where rownum< 2"
                Else
                    SQL = "Select Top 1 IsNull(I.Rate1,0),IsNull(I.Rate2,0),IsNull(I.Rate3,0),IsNull(I.Rate4,0),IsNull(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 4 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "'"
                End If
                dt = OpenDataTable(SQL, Me.TableName, True)
                If dt.Rows.Count <> 0 Then
                    dRate1 = dt.Rows(0).Item(0)
                    dRate2 = dt.Rows(0).Item(1)
                    dRate3 = dt.Rows(0).Item(2)
                    dRate4 = dt.Rows(0).Item(3)
                    dRate5 = dt.Rows(0).Item(4)
                    SetdRate(dRate, dRate1, dRate2, dRate3, dRate4, dRate5)
                    pOutAgClgRate = dRate
                End If
            End If

            dRate = 0
            dRate1 = 0
            dRate2 = 0
            dRate3 = 0
            dRate4 = 0
            dRate5 = 0

            ' Same steps again, with RateType 3, and the result goes to pOutPenRate.
            If pRateType = InterestRateTypeEnum.Rates_All Or pRateType = InterestRateTypeEnum.Rates_Penal Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    SQL = "select * from (Select  nvl(I.Rate1,0),nvl(I.Rate2,0),nvl(I.Rate3,0),nvl(I.Rate4,0),nvl(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 3 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "' ) where rownum< 2"
                Else
                    SQL = "Select Top 1 IsNull(I.Rate1,0),IsNull(I.Rate2,0),IsNull(I.Rate3,0),IsNull(I.Rate4,0),IsNull(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 3 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "'"
                End If
                dt = OpenDataTable(SQL, Me.TableName, True)
                If dt.Rows.Count <> 0 Then
                    dRate1 = dt.Rows(0).Item(0)
                    dRate2 = dt.Rows(0).Item(1)
                    dRate3 = dt.Rows(0).Item(2)
                    dRate4 = dt.Rows(0).Item(3)
                    dRate5 = dt.Rows(0).Item(4)
                    SetdRate(dRate, dRate1, dRate2, dRate3, dRate4, dRate5)
                    pOutPenRate = dRate
                End If
            End If

            dRate = 0
            dRate1 = 0
            dRate2 = 0
            dRate3 = 0
            dRate4 = 0
            dRate5 = 0

            ' Last lookup: RateType 7 fills pOutPenRateInt.
            If pRateType = InterestRateTypeEnum.Rates_All Or pRateType = InterestRateTypeEnum.Rates_IOCrRate Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    SQL = "select * from (Select  nvl(I.Rate1,0),nvl(I.Rate2,0),nvl(I.Rate3,0),nvl(I.Rate4,0),nvl(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 7 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "' ) where rownum< 2"
                Else
                    SQL = "Select Top 1 IsNull(I.Rate1,0),IsNull(I.Rate2,0),IsNull(I.Rate3,0),IsNull(I.Rate4,0),IsNull(I.Rate5,0) " & _
                            "From IntRateMaster I Where I.Acno=" & pAcno & " And RateType=" & 7 & " And I.EndingDate>'" & GetDateStringForSQL(pWorkingDate, False) & "'"
                End If
                dt = OpenDataTable(SQL, Me.TableName, True)
                If dt.Rows.Count <> 0 Then
                    dRate1 = dt.Rows(0).Item(0)
                    dRate2 = dt.Rows(0).Item(1)
                    dRate3 = dt.Rows(0).Item(2)
                    dRate4 = dt.Rows(0).Item(3)
                    dRate5 = dt.Rows(0).Item(4)
                    SetdRate(dRate, dRate1, dRate2, dRate3, dRate4, dRate5)
                    pOutPenRateInt = dRate
                End If
            End If
        Catch ex As Exception
            ' Every catch rethrows whatever LANVOVEXError builds from the exception, the method name
            ' and gModuleName.
            Throw LANVOVEXError(ex, "GetCurrentInterestRates", Me.gModuleName, True)
        Finally
            ' dt is replaced by each OpenDataTable call, so this cleanup acts on whichever table
            ' was opened last.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Picks the applicable rate from five tiers by priority: Rate1 if it is non-zero, else Rate2,
    ''' and so on down to Rate5. For example, rates 0, 0, 7.5, 8, 0 give 7.5. If all five are zero,
    ''' the function exits without assigning, and dRateAppl keeps its incoming value. The Boolean
    ''' result is never assigned, so it is always False.
    ''' </summary>
    Private Function SetdRate(ByRef dRateAppl As Double, ByRef dRate1 As Double, ByRef dRate2 As Double, ByRef dRate3 As Double, ByRef dRate4 As Double, ByRef dRate5 As Double) As Boolean
        If dRate1 = 0 Then
            If dRate2 = 0 Then
                If dRate3 = 0 Then
                    If dRate4 = 0 Then
                        If dRate5 = 0 Then Exit Function Else dRateAppl = dRate5
                    Else
                        dRateAppl = dRate4
                    End If
                Else
                    dRateAppl = dRate3
                End If
            Else
                dRateAppl = dRate2
            End If
        Else
            dRateAppl = dRate1
        End If
    End Function

#Region "Function GetHOAccount( ByVal pBranchCode As Integer, ByRef lOutHOAccount As Double, ByRef sOutHOAcName As String)"
    ''' <summary>
    ''' Looks up an account number and name and returns them through the ByRef outputs. If no row
    ''' matches, both outputs keep the caller's values.
    ''' </summary>
    Public Function GetHOAccount( _
                                    ByVal pBranchCode As Integer, _
                                    ByRef lOutHOAccount As Double, _
                                    ByRef sOutHOAcName As String _
                                ) As Boolean
        Dim SQL As String
        Dim dt As New DataTable

        Try
            ' Accounts and GLPL are not joined to the Remit tables. The
            ' RemitParameters/RemitBrParameters conditions only decide whether any row comes back
            ' for this branch. The account returned is the lowest Acno among GLPL rows whose
            ' AccountNature is LoanAccount.
            If DBType = DataBaseTypeEnum.ORACLE Then
                SQL = "select * from (Select  A.Acno,A.Name " & _
                       "From Accounts A,GLPL G,RemitParameters R,RemitBrParameters RB " & _
                       "Where R.Type=" & RemitCodeEnum.JVCode & " And R.AccountCode=RB.AccountCode And RB.BranchCode=" & pBranchCode & " " & _
                       "And RB.Type=" & RemitCodeEnum.JVCode & " And A.Acno=G.Acno And G.AccountNature=" & AccountNatureEnum.LoanAccount & " " & _
                       "Order By A.Acno ) where rownum<2"
            Else
                SQL = "Select Top 1 A.Acno,A.Name " & _
                       "From Accounts A,GLPL G,RemitParameters R,RemitBrParameters RB " & _
                       "Where R.Type=" & RemitCodeEnum.JVCode & " And R.AccountCode=RB.AccountCode And RB.BranchCode=" & pBranchCode & " " & _
                       "And RB.Type=" & RemitCodeEnum.JVCode & " And A.Acno=G.Acno And G.AccountNature=" & AccountNatureEnum.LoanAccount & " " & _
                       "Order By A.Acno"
            End If
            dt = OpenDataTable(SQL, Me.TableName, True)
            If dt.Rows.Count <> 0 Then
                ' Val turns the value's text into a number, and it gives 0 if that text does not
                ' start with digits.
                lOutHOAccount = Val(dt.Rows(0).Item(0).ToString)
                sOutHOAcName = dt.Rows(0).Item(1).ToString
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOAccount", Me.gModuleName, True)
        Finally
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function


#End Region

#Region "Public Function GetDataForChqBkPrint(ByVal dblAcNo As Double) As DataTable"
    ''' <summary>
    ''' Returns one row per matching account, with the customer's print name, branch details and
    ''' contact fields for cheque book printing. For a DBType other than SQL Server or Oracle, it
    ''' returns Nothing without running a query.
    ''' </summary>
    Public Function GetDataForChqBkPrint(ByVal dblAcNo As Double) As DataTable
        Dim nBankNature As Int16 = 0
        Dim sSQL As String
        ' getBankNature runs outside the Try, so a failure there reaches the caller without
        ' LANVOVEXError wrapping. The bank nature decides how company and signatory names print.
        nBankNature = getBankNature()

        Try
            If DBType = DataBaseTypeEnum.SQLSERVER Then

                ' GSCO and GSCMFACT put "For," before the name in CompanyName for BaseType 3 or 4,
                ' and JointName is always the customer name. Other natures put the plain name in
                ' CompanyName and "(Authorised Signatory)" in JointName for those base types. For
                ' example, BaseType 3 with name N gives CompanyName "For,N" and JointName "N" in
                ' the first case, and CompanyName "N" with JointName "(Authorised Signatory)" in
                ' the second.
                Select Case nBankNature
                    Case BankNatureEnum.GSCO, BankNatureEnum.GSCMFACT
                        sSQL = " Select case c.BaseType when 1 then '' when 2 then '' when 3 then 'For,' + c.Name when 4 then 'For,' + c.Name else '' end as CompanyName ," & _
                               " c.Name JointName, "
                        ' Each address part goes through isnull(...,''), so one NULL line does not
                        ' turn the whole brAddress concatenation into NULL.
                        sSQL = sSQL & " bm.code brCode,bm.name brName,isnull(bm.address1,'')+' '+isnull(bm.address2,'')+' '+isnull(bm.address3,'') brAddress,bm.city brCity,bm.state brState"
                        sSQL = sSQL & " ,c.resaddress1,c.resaddress2,c.resaddress3,c.cellphone,c.citizenid,c.title,c.emailid "
                        sSQL = sSQL & " from Customer c,Accounts A  inner join branchmaster bm on a.branchcode = bm.code "
                        sSQL &= " Where c.Code = A.CustomerNumber And A.AcNo = " & dblAcNo

                    Case Else
                        sSQL = " Select case c.BaseType when 1 then '' when 2 then '' when 3 then '' + c.Name when 4 then '' + c.Name else '' end as CompanyName ," & _
                               " case c.BaseType when 1 then c.Name when 2 then c.Name when 3 then '(Authorised Signatory)' when 4 then '(Authorised Signatory)' else c.Name end as JointName "
                        sSQL = sSQL & " ,bm.code brCode,bm.name brName,isnull(bm.address1,'')+' '+isnull(bm.address2,'')+' '+isnull(bm.address3,'') brAddress,bm.city brCity,bm.state brState"
                        sSQL = sSQL & " ,c.resaddress1,c.resaddress2,c.resaddress3,c.cellphone,c.citizenid,c.title,c.emailid "
                        sSQL = sSQL & " from Customer c,Accounts A  inner join branchmaster bm on a.branchcode = bm.code " & " Where c.Code = A.CustomerNumber And A.AcNo = " & dblAcNo

                End Select

            ElseIf DBType = DataBaseTypeEnum.ORACLE Then

                ' On Oracle the branches are swapped compared with SQL Server. MEGHALAYA gets the
                ' plain name with no signatory text, and every other nature gets the "For," prefix
                ' plus "(Authorised Signatory)".
                Select Case nBankNature
                    Case BankNatureEnum.MEGHALAYA
                        sSQL = " Select decode(c.BaseType,1,'',2,'',3,'' || c.Name,4,'' || c.Name, '' ) as CompanyName , c.Name as JointName "
                        ' In Oracle, '' is NULL, so nvl(x,'') changes nothing. It is the ||
                        ' operator, which treats NULL as empty text, that keeps brAddress from
                        ' becoming NULL.
                        sSQL &= " ,bm.code brCode,bm.name brName,nvl(bm.address1,'')||' '||nvl(bm.address2,'')||' '||nvl(bm.address3,'') brAddress,bm.city brCity,bm.state brState "
                        sSQL &= " ,c.resaddress1,c.resaddress2,c.resaddress3,c.cellphone,c.citizenid,c.title,c.emailid "
                        sSQL &= " from Customer c,Accounts A  inner join branchmaster bm on a.branchcode = bm.code " & "Where c.Code = A.CustomerNumber And A.AcNo = " & dblAcNo

                    Case Else
                        sSQL = " Select decode(c.BaseType,1,'',2,'',3,'For,' || c.Name,4,'For,' || c.Name, '' ) as CompanyName , decode(c.BaseType,1,c.Name,2,c.Name,3,'(Authorised Signatory)',4,'(Authorised Signatory)',c.Name) as JointName "
                        sSQL &= " ,bm.code brCode,bm.name brName,nvl(bm.address1,'')||' '||nvl(bm.address2,'')||' '||nvl(bm.address3,'') brAddress,bm.city brCity,bm.state brState "
                        sSQL &= " ,c.resaddress1,c.resaddress2,c.resaddress3,c.cellphone,c.citizenid,c.title,c.emailid "
                        sSQL = sSQL & " from Customer c,Accounts A  inner join branchmaster bm on a.branchcode = bm.code Where c.Code = A.CustomerNumber And A.AcNo = " & dblAcNo

                End Select

            Else
                Return Nothing
            End If
            Return OpenDataTable(sSQL, Me.TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForChqBkPrint", Me.gModuleName, True)
        End Try
    End Function
#End Region

#Region "Function GetCustomerAddressListForPartyStmt(...) As DataTable Function revamped 28-10-2005"

    ''' <summary>
    ''' Lists the accounts whose numbers fall in the inclusive range pFromAc..pToAc, with the owning
    ''' customer's title, name, residential address, phones, email and web, ordered by account
    ''' number.
    ''' </summary>
    Public Function GetCustomerAddressListForPartyStmt(ByVal pBranchCode As Integer, _
                                ByVal pFromAc As Double, ByVal pToAc As Double, ByVal pCloseInd As Short, Optional ByVal mIsByFreq As Boolean = False) As DataTable

        Dim SQLString As New Text.StringBuilder()
        Try
            ' GetIsNullForSQL supplies the null-replacement function name for the current
            ' database, so one query string serves both Oracle and SQL Server.
            SQLString.Append("select a.acno,a.customernumber as custno,c.title,c.name," & _
                            GetIsNullForSQL() & "(c.resaddress1,'') resaddress1," & _
                            GetIsNullForSQL() & "(c.resaddress2,'') resaddress2," & _
                            GetIsNullForSQL() & "(c.resaddress3,'') resaddress3," & _
                            GetIsNullForSQL() & "(c.rescity,'') rescity," & _
                            GetIsNullForSQL() & "(c.respin,'') respin,c.resphone1,c.resphone2,c.emailid,c.web from " & _
                            "accounts a,customer c where a.customernumber=c.code and a.acno between " & pFromAc & " and " & pToAc)

            ' Only a pCloseInd of 0 excludes status 9. Any other value keeps those accounts.
            If pCloseInd = 0 Then
                SQLString.Append(" and a.status<>9")
            End If
            ' A branch code of 9999 adds no branch filter, so all branches are included.
            If pBranchCode <> 9999 Then SQLString.Append(" and a.branchcode=" & pBranchCode)
            ' In frequency mode, the list is limited to accounts in TodayStmtPrnAcs with status 0,
            ' and any account with an IOReturn row whose status is not 9 is dropped.
            If (mIsByFreq) Then
                SQLString.Append(" and a.acno in (select acno from TodayStmtPrnAcs where status = 0) and a.acno not in(select Acno from IOReturn where status <> 9) ")
            End If
            SQLString.Append(" order by a.acno")
            Return OpenDataTable(SQLString.ToString, Me.TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerAddressListForPartyStmt", Me.gModuleName, True)
        Finally
            If SQLString IsNot Nothing Then
                SQLString.Length = 0
                SQLString = Nothing
            End If
        End Try
    End Function

#End Region


#Region "Public Function GetAcListForGBLRateChange(...) As DataTable"
    ''' <summary>
    ''' Returns the accounts in the inclusive number range that are not status 9 and whose
    ''' authorised flag is 0 or NULL, ordered by acno.
    ''' </summary>
    Public Function GetAcListForGBLRateChange(ByVal pBranchCode As Integer, _
                                    ByVal pFromAc As Double, ByVal pToAc As Double) As DataTable

        Dim SQL As New Text.StringBuilder()
        Try
            ' The plain status<>9 test also drops rows where status is NULL, because a comparison
            ' with NULL is never true in SQL. The crpattern lists below wrap status in nvl/IsNull
            ' to keep those rows.
            SQL.Append("select acno,actype,basetype,customernumber,name,openingdate from accounts " & _
                        "where status<>9 and (authorised=0 or authorised is null) and acno between " & pFromAc & " and " & pToAc)
            If pBranchCode <> 9999 Then SQL.Append(" and branchcode=" & pBranchCode)
            SQL.Append(" order by acno")
            Return OpenDataTable(SQL.ToString, Me.TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForGBLRateChange", Me.gModuleName, True)
        Finally
            If SQL IsNot Nothing Then
                SQL.Length = 0
                SQL = Nothing
            End If
        End Try

    End Function

#End Region

#Region "User Module Batch Functions added 18/07/2005 New Interest Rate Procedure"

#Region "Function GetAcListForCrPatternGBLChange(...) As DataTable"

    ''' <summary>
    ''' Returns the AccountMaster rows for accounts in the range that are not status 9, with NULL
    ''' status counting as 0, and whose authorised flag is 0 or NULL. The result table is named
    ''' "accountmaster" rather than Me.TableName.
    ''' </summary>
    Public Function GetAcListForCrPatternGBLChange(ByVal pBranchCode As Integer, _
                                   ByVal pFromAc As Double, ByVal pToAc As Double) As DataTable

        Dim SQL As String
        Dim strBrCodeCondition As String = ""
        Try
            ' The branch condition is appended twice, inside the Accounts subquery and again on
            ' AccountMaster, so both tables are filtered on their own branchcode column.
            If pBranchCode <> 9999 Then strBrCodeCondition = " and branchcode=" & pBranchCode
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' The Oracle query returns only acno and crpattern. The SQL Server query below
                ' returns those two columns and then every AccountMaster column again through the
                ' *.
                SQL = "select acno,crpattern from accountmaster where acno in (select acno from accounts where acno between " & pFromAc & " and " & pToAc & " and nvl(status,0)<>9 and (authorised=0 or authorised is null) " & strBrCodeCondition & ")" & strBrCodeCondition & " order by acno"
            Else
                SQL = "select acno,crpattern , *  from accountmaster where acno in (select acno from accounts where acno between " & pFromAc & " and " & pToAc & " and IsNull(status,0)<>9 and (authorised=0 or authorised is null) " & strBrCodeCondition & ")" & strBrCodeCondition & " order by acno"
            End If
            Return OpenDataTable(SQL, "accountmaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForCrPatternGBLChange", Me.gModuleName, True)
        End Try
    End Function
#End Region

#Region "Function GetAcListForCrPatternGBLChange(Category) As DataTable"
    ''' <summary>
    ''' Works like the overload above, but the Accounts subquery is joined to Customer and filtered
    ''' by the category's Staff and SeniorCitizen flags. The branch condition is applied only inside
    ''' the subquery.
    ''' </summary>
    Public Function GetAcListForCrPatternGBLChange(ByVal pBranchCode As Integer, _
                                ByVal pFromAc As Double, ByVal pToAc As Double, ByVal category As Int16) As DataTable

        Dim SQL As String
        Dim CatCaption As String = ""
        Dim strBrCodeCondition As String = ""

        Try
            Select Case category
                Case customercategory.General
                    ' General keeps only customers with neither flag set, and a NULL flag counts
                    ' as 0.
                    CatCaption = " and (" & GetIsNullForSQL() & "(Staff,0)=0 and " & GetIsNullForSQL() & "(seniorCitizen,0)=0) "
                Case customercategory.Staff
                    CatCaption = " and " & GetIsNullForSQL() & "(Staff,0)=1 "
                Case customercategory.SeniorCitizen
                    CatCaption = " and " & GetIsNullForSQL() & "(SeniorCitizen,0)=1 "
                Case customercategory.All
                    ' All keeps customers with either flag set. The third condition, which needs
                    ' both flags, is already covered by the first two.
                    CatCaption = " and ((" & GetIsNullForSQL() & "(SeniorCitizen,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1 and " & GetIsNullForSQL() & "(seniorCitizen,0)=1)) "
                ' WithOutStaffandSC, like any value not listed here, leaves CatCaption empty, so
                ' no category filter is applied.
                Case customercategory.WithOutStaffandSC
            End Select

            If pBranchCode <> 9999 Then strBrCodeCondition = " and a.branchcode=" & pBranchCode

            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Here Oracle returns every AccountMaster column, while SQL Server puts acno and
                ' crpattern first and then adds the * columns.
                SQL = "select * from accountmaster where acno in (select acno from accounts a,Customer c where a.CustomerNumber = C.code " & CatCaption & " and a.acno between " & pFromAc & " and " & pToAc & " and nvl(a.status,0)<>9 and (a.authorised=0 or a.authorised is null) " & strBrCodeCondition & ")" & " order by acno"
            Else
                SQL = "select acno,crpattern , *  from accountmaster where acno in (select acno from accounts a,Customer c where a.CustomerNumber = c.Code " & CatCaption & " and a.acno between " & pFromAc & " and " & pToAc & " and IsNull(a.status,0)<>9 and (a.authorised=0 or a.authorised is null) " & strBrCodeCondition & ")" & " order by acno"
            End If
            Return OpenDataTable(SQL, "accountmaster", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForCrPatternGBLChange", Me.gModuleName, True)
        End Try

    End Function

#End Region

#End Region

#Region "Function GetAcCurrency(...) As String"
    ''' <summary>
    ''' Returns the account's currency code. It returns an empty string when no account row matches
    ''' (ExecuteScalar gives Nothing) or when the column is NULL (DBNull).
    ''' </summary>
    Public Function GetAcCurrency(ByVal pAcno As Double) As String
        Dim vInput As Object = Nothing
        Try
            vInput = ExecuteScalar("select currencycode from accounts where acno=" & pAcno, True)
            If vInput Is Nothing OrElse IsDBNull(vInput) Then vInput = ""
            ' The Object is converted to String by implicit conversion on return.
            Return vInput
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcCurrency", Me.gModuleName, True)
        Finally
            vInput = Nothing
        End Try

    End Function

#End Region

End Class
