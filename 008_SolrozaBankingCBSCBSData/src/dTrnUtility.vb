' Builds the staging SQL and result tables for the CIB reports, and reads and saves single
' TrnUtility rows. Each CIB report method first gets a source for historical transactions. Most
' use CreateTempViewForCIB; the savings cash-deposit report uses CreateUnionForTrn. The method
' then builds SQL text in a StringBuilder, stages intermediate results in temporary tables, and
' returns a DataTable through OpenDataTable. Staging statements branch on DBType: Oracle uses
' CREATE TABLE ... AS SELECT with plain names, while SQL Server uses SELECT ... INTO with '#'
' session tables. Temporary names carry a timestamp suffix. Each method's Finally block drops them
' or closes the connection.
Imports System.Text
Imports System

''' <summary>
''' Data access for TrnUtility records and the CIB reports. Every public method that catches
''' rethrows through LANVOVEXError with its own name and gModuleName.
''' </summary>
Public Class dTrnUtility
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnUtility"
    ''' <summary>
    ''' TableName supplies both the column list, through dbHelper.GetFieldNames, and the name given
    ''' to the DataTable that GetRecord returns.
    ''' </summary>
    Protected Const TableName As String = "TrnUtility"

#Region " Methods called  on Form Load "

#End Region

    ''' <summary>
    ''' Reads one TrnUtility row keyed by Auto, TrnDate and BranchCode, or runs a query the caller
    ''' supplies instead.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, _
                      ByVal pBranchCode As Integer, _
                      Optional ByRef sQuery As Object = Nothing) As DataTable

        Dim mQry As String
        Try
            ' When sQuery is Nothing the query is built from the three key values. pTrnDate goes
            ' through GetDateStringForSQL and is quoted; the numeric keys are inserted unquoted.
            If (IsNothing(sQuery)) Then
                mQry = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnUtility Where Auto=" & pAutoNo & " And TrnDate='" & _
                    GetDateStringForSQL(pTrnDate) & "' And BranchCode=" & pBranchCode

            Else
                ' A supplied sQuery replaces the key filter entirely, so the key arguments are
                ' then ignored. It is converted with CStr and run as given.
                mQry = CStr(sQuery)

            End If
            Return OpenDataTable(mQry, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Saves the rows of rs through UpdateDataTable and returns its result unchanged. A failure is
    ''' rewrapped with this method's name.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised remittance transactions (VoucherType 2 or 3) joined to their
    ''' trnremitdetails row on Auto, TrnDate and BranchCode. There is one row per transaction and no
    ''' grouping, so iAmount is compared with each transaction's own Amount.
    ''' </summary>
    Public Function GetDataForCIB_DDBC(ByVal pWorkingDate As Date, _
                                            ByVal pFromDate As Date, _
                                            ByVal pToDate As Date, _
                                                ByVal pFromBranch As Integer, _
                                                ByVal pToBranch As Integer, _
                                                Optional ByRef iAmount As Decimal = 0) As DataTable
        Dim mSQL As New Text.StringBuilder

        Dim mTempViewName As String
        ' The names for the staging view and table are built from the current time down to the
        ' second. CreateTempViewForCIB creates these objects only when the range spans more than
        ' one month, but the Finally block tries to drop them in every case.
        Dim mCIBViewName As String = "tmpCIBTrnView" & Now.ToString("ddMMyyyyHHmmss")
        Dim mCIBTableName As String = "tmpCIBTable" & Now.ToString("ddMMyyyyHHmmss")

        Try

            ' mTempViewName is filled ByRef. It becomes Dailytransactions when both dates equal
            ' the working date, the single month table when the range lies in one month, and
            ' otherwise the staging table. This call must come before the SQL is assembled,
            ' because the second UNION branch reads from that name.
            CreateTempViewForCIB(pFromDate, _
                                    pToDate, _
                                    pWorkingDate, mTempViewName, mCIBViewName, mCIBTableName)

            mSQL.Append(" select t.auto,t.TrnDate,t.AcNo,t.Amount,t.CurrencyCode,t.vouchertype,tr.SubTrCode,tr.InstrumentAlpha,tr.InstrumentNumber,tr.RemmiterName,tr.DDPANNo,t.Particulars")
            mSQL.Append(" from Dailytransactions t, trnremitdetails tr ")
            mSQL.Append(" where t.Auto=tr.Auto and t.TrnDate=tr.TrnDate and t.BranchCode=tr.BranchCode ")
            mSQL.Append(" and t.Status=0 and t.Authorised=1 and t.vouchertype <> 1038 ")
            mSQL.Append(" and (t.VoucherType=2 or t.VoucherType=3) ")
            ' A row counts when CrDr is 1. It also counts when CrDr is 3 and its TDBatchNumber on
            ' the same TrnDate contains a CrDr 1 row; the correlated subquery looks for that batch
            ' partner.
            mSQL.Append(" and ( t.crdr=1 or (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from Dailytransactions t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 ))) ")
            mSQL.Append(" and t.type<26 ")
            mSQL.Append(" and t.Trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' ")
            ' Rows posted to teller GL accounts listed in CashierAccounts are left out. The IS NOT
            ' NULL test matters because a single null in a NOT IN list would make the condition
            ' reject every row.
            mSQL.Append(" and t.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno  is not null) ")
            ' iAmount is appended as a number through implicit string conversion. With the default
            ' 0, every non-negative amount passes.
            mSQL.Append(" and t.Amount >= " & iAmount)
            ' The historical source is read only when the whole range ends on or before the
            ' working date. A range extending past it queries Dailytransactions alone.
            If (pToDate <= pWorkingDate) Then
                mSQL.Append(" Union All ")
                mSQL.Append(" select t.auto,t.TrnDate,t.AcNo,t.Amount,t.CurrencyCode,t.vouchertype,tr.SubTrCode,tr.InstrumentAlpha,tr.InstrumentNumber,tr.RemmiterName,tr.DDPANNo,t.Particulars")
                mSQL.Append(" from " & mTempViewName & " t, trnremitdetails tr ")
                mSQL.Append(" where t.Auto=tr.Auto and t.TrnDate=tr.TrnDate and t.BranchCode=tr.BranchCode ")
                mSQL.Append(" and t.Status=0 and t.Authorised=1 and t.vouchertype <> 1038 ")
                mSQL.Append(" and (t.VoucherType=2 or t.VoucherType=3) ")
                mSQL.Append(" and ( t.crdr=1 or (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from " & mTempViewName & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 ))) ")
                mSQL.Append(" and t.type<26 ")
                mSQL.Append(" and t.Trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' ")
                ' Limiting this branch to dates before pWorkingDate keeps working-date rows out of
                ' it; those come from Dailytransactions in the first branch. When both bounds
                ' equal the working date, this branch reads Dailytransactions itself and this
                ' condition leaves it empty.
                mSQL.Append(" and t.Trndate < '" & GetDateStringForSQL(pWorkingDate) & "' ")
                mSQL.Append(" and t.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno  is not null) ")
                mSQL.Append(" and t.Amount >= " & iAmount)

            End If

            ' The ORDER BY applies to the combined UNION ALL result, so rows from both sources
            ' come back interleaved by date and then Auto.
            mSQL.Append(" order by t.trndate,t.auto")
            Return OpenDataTable(mSQL.ToString)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForCIB_DDBC", gModuleName)
        Finally
            ' Cleanup errors are swallowed so that a failed drop cannot replace the returned table
            ' or an exception that is already propagating.
            Try
                DropView(mCIBViewName, True)
                DropTableExist(mCIBTableName)
            Catch ex As Exception

            End Try
            If Not (mSQL Is Nothing) Then
                mSQL.Remove(0, mSQL.Length)
                mSQL.Length = 0
                mSQL = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Finds, per account and per day, the total of cash-pattern credits on accounts whose base
    ''' type is neither 1 nor 6. It keeps the days whose total reaches iAmount and returns them with
    ''' account and customer details. The work is staged in three temporary tables: raw rows, daily
    ''' totals, and the enriched final set.
    ''' </summary>
    Public Function GetDataForCIB_Party(ByVal pWorkingDate As Date, _
                                            ByVal pFromDate As Date, _
                                            ByVal pToDate As Date, _
                                                ByVal pFromBranch As Integer, _
                                                ByVal pToBranch As Integer, _
                                            ByVal pFromAcno As Long, _
                                            ByVal pToAcNo As Long, _
                                                Optional ByVal iAccountType As String = "", _
                                                Optional ByVal iAmount As Decimal = 0, _
                                                Optional ByVal pFromAcType As Integer = 0, _
                                                Optional ByVal pToAcType As Integer = 0) As DataTable
        Dim mSQL As New Text.StringBuilder
        Dim mFinalTable As String
        Dim mTempTable1 As String
        Dim mTempTable2 As String
        Dim mTempViewName As String
        Dim mCIBViewName As String
        Dim mCIBTableName As String
        Try

            ' On SQL Server the staging table gets a '#' prefix, which makes it a session-local
            ' temporary table. On Oracle it is an ordinary table that has to be dropped by name.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mCIBViewName = "tmpCIBTrnView" & Now.ToString("ddMMyyyyHHmmss")
                mCIBTableName = "tmpCIBTable" & Now.ToString("ddMMyyyyHHmmss")

            Else
                mCIBViewName = "tmpCIBTrnView" & Now.ToString("ddMMyyyyHHmmss")
                mCIBTableName = "#tmpCIBTable" & Now.ToString("ddMMyyyyHHmmss")

            End If

            CreateTempViewForCIB(pFromDate, _
                                    pToDate, _
                                    pWorkingDate, mTempViewName, mCIBViewName, mCIBTableName)

            ' Later staging names use a finer timestamp format that reaches hundredths of a
            ' second, with their own prefixes.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mTempTable1 = "tmpCIB1" & Now.ToString("ddMMyyHHmmssff")
            Else
                mTempTable1 = "#tmpCIB1" & Now.ToString("ddMMyyHHmmssff")
            End If

            ' One SELECT serves both dialects. Oracle wraps it as CREATE TABLE name AS SELECT,
            ' while SQL Server places INTO name between the column list and FROM. Either way the
            ' table is created from the query's columns.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL.Append(" Create Table " & mTempTable1 & " as ")
            End If

            mSQL.Append(" select t.auto,t.TrnDate,t.AcNo,t.Amount,t.CurrencyCode ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into " & mTempTable1 & " ")
            End If
            mSQL.Append(" from Dailytransactions t, accounts a ")
            mSQL.Append(" where t.Acno = a.acno and t.branchcode=a.branchcode and t.auto > 0 ")
            mSQL.Append(" and t.Status=0 and t.Authorised=1 and t.vouchertype <> 1038 ")
            ' This is the same cash-credit rule as the remittance report: CrDr 1, or CrDr 3 when
            ' the same batch and date also holds a CrDr 1 row.
            mSQL.Append(" and ( t.crdr=1 or (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from Dailytransactions t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 ))) ")
            mSQL.Append(" and t.type<26 ")
            mSQL.Append(" and t.Trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' ")
            mSQL.Append(" and t.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno  is not null) ")
            ' Base type 6 accounts are the ones GetDataForCIB_TD reports, so they are excluded
            ' here together with base type 1.
            mSQL.Append(" and a.basetype <> 1 and a.basetype <> 6")

            ' The same historical-source rule as GetDataForCIB_DDBC applies: the second branch is
            ' added only when pToDate is not after pWorkingDate, and it is restricted to dates
            ' before the working date.
            If (pToDate <= pWorkingDate) Then

                mSQL.Append(" Union All ")
                mSQL.Append(" select t.auto,t.TrnDate,t.AcNo,t.Amount,t.CurrencyCode from " & mTempViewName & " t, accounts a  ")
                mSQL.Append(" where t.Acno = a.acno and t.branchcode=a.branchcode and t.auto > 0 ")
                mSQL.Append(" and t.Status=0 and t.Authorised=1 and t.vouchertype <> 1038 ")
                mSQL.Append(" and ( t.crdr=1 or (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from " & mTempViewName & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 ))) ")
                mSQL.Append(" and t.type<26 ")
                mSQL.Append(" and t.Trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' ")
                mSQL.Append(" and t.Trndate < '" & GetDateStringForSQL(pWorkingDate) & "' ")
                mSQL.Append(" and t.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno  is not null) ")
                mSQL.Append(" and a.basetype <> 1 and a.basetype <> 6")

            End If

            ' Oracle statements pass True and 180 to ExecuteQuery, while SQL Server statements use
            ' its defaults. The same split repeats for every staging step below.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If

            mSQL.Remove(0, mSQL.Length)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mTempTable2 = "tmpCIB2" & Now.ToString("ddMMyyHHmmssff")
            Else
                mTempTable2 = "#tmpCIB2" & Now.ToString("ddMMyyHHmmssff")
            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL.Append(" Create Table " & mTempTable2 & " as ")
            End If
            ' Collapses the raw rows to one per account and date, with Amount as the day's sum and
            ' Auto as the smallest Auto. For example, credits of 30000 and 25000 to one account on
            ' one day become a single row of 55000. That row is kept when iAmount is 50000 and
            ' dropped when it is 60000.
            mSQL.Append("select t.AcNo,t.TrnDate,MIN(t.Auto) as Auto,SUM(t.Amount) as Amount ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into " & mTempTable2 & " ")
            End If
            mSQL.Append(" from " & mTempTable1 & " t ")
            mSQL.Append(" group by t.Acno,TrnDate ")
            mSQL.Append(" having SUM(Amount) >= " & iAmount)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If

            mSQL.Remove(0, mSQL.Length)

            ' Indexes on TrnDate and AcNo back the final join. Their names are derived from the
            ' table name, so each run gets distinct index names.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery("Create Index IX1_" & mTempTable2 & " on " & mTempTable2 & "(TrnDate)", True, 180)
                ExecuteQuery("Create Index IX2_" & mTempTable2 & " on " & mTempTable2 & "(AcNo)", True, 180)
            Else
                ExecuteQuery("Create Index IX1_" & mTempTable2 & " on " & mTempTable2 & "(TrnDate)")
                ExecuteQuery("Create Index IX2_" & mTempTable2 & " on " & mTempTable2 & "(AcNo)")

            End If

            mSQL.Remove(0, mSQL.Length)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mFinalTable = "tmpCIBFinal" & Now.ToString("ddMMyyHHmmssff")
                mSQL.Append(" Create Table " & mFinalTable & " as ")
            Else
                mFinalTable = "#tmpCIBFinal" & Now.ToString("ddMMyyHHmmssff")

            End If

            ' CASE turns base type codes into labels, and any other code yields null.
            ' NoOfJointNames counts the account's joint-name rows whose Status is not 9.
            mSQL.Append("select t.acno,t.auto,t.amount,t.trndate,case a.basetype when 2 then 'Saving' when 3 then 'Current' when 4 then 'Advance' when 5 then 'Loan' when 11 then 'Locker' when 12 then 'BankGuarantee' end as AcNature, ")
            mSQL.Append(" a.openingdate,(select count(*) from Jointnames j where j.Acno=a.Acno and j.Status<>9) as NoOfJointNames,")
            mSQL.Append(" a.name,case c.BaseType when 1 then 'Individual' when 2 then 'NRI' when 3 then 'Corporate' when 4 then 'Trust' when 5 then 'High Net Worth' when 6 then 'Society' end as CustNature,")
            mSQL.Append(" c.PAN,c.BirthDate,c.FatherName,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity, c.ResCityCode ,c.DistrictCode,")
            mSQL.Append(" c.StateCode,c.ResPin,DI.Descr DistrictName, ST.Name StateName,CI.name as CityName,A.CustomerNumber as CustNo ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into  " & mFinalTable & " ")
            End If
            mSQL.Append(" from " & mTempTable2 & " t,Accounts a ")
            ' Each outer join carries 1 = 2, so it never matches, and every customer, city,
            ' district and state column is created null. The final table still gets those columns
            ' and CustNo, which the UPDATE below uses to fill them.
            mSQL.Append(" left outer join  customer c  on c.code =a.customernumber and 1 =2 ")

            mSQL.Append(" Left Outer Join Cities CI On C.ResCityCode = CI.Code  and 1 =2 ")
            mSQL.Append(" Left Outer Join District DI On CI.RefDISTCode = DI.Code And DI.LangId = 'en-GB'  and 1 =2 ")
            mSQL.Append(" Left Outer Join States ST On CI.State = ST.Code  and 1 =2 ")

            mSQL.Append(" where t.Acno=a.Acno ")
            ' The account filters are exclusive. A non-empty iAccountType restricts by the AcType
            ' list and ignores the number range. Otherwise the number range applies only when both
            ' bounds are non-zero, and the AcType range is added only inside that branch, again
            ' only when both of its bounds are non-zero.
            If Not iAccountType = "" Then
                mSQL.Append(" And A.AcType In (" & GetSafeAcTypeList(iAccountType) & ")")
            ElseIf (pFromAcno <> 0 And pToAcNo <> 0) Then
                mSQL.Append(" And A.Acno between " & pFromAcno & " and " & pToAcNo)
                If (pFromAcType <> 0 And pToAcType <> 0) Then
                    mSQL.Append(" And A.AcType between " & pFromAcType & " and " & pToAcType)
                End If
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If

            mSQL.Remove(0, mSQL.Length)

            ' Fills the customer and location columns by matching CustNo to customer.code. The
            ' outer joins keep a row whose city, district or state is missing and leave those
            ' names null. Rows with no matching customer keep their null columns.
            mSQL.Append(" update t set t.custnature = case c.BaseType when 1 then 'Individual' when 2 then 'NRI' when 3 then 'Corporate' when 4 then 'Trust' when 5 then 'High Net Worth' when 6 then 'Society' end, ")
            mSQL.Append(" t.pan=c.pan,t.birthdate = c.birthdate,t.FatherName= c.FatherName,t.ResAddress1=c.ResAddress1,t.ResAddress2 =c.ResAddress2,t.ResAddress3= c.ResAddress3,t.ResCity=c.ResCity, t.ResCityCode=c.ResCityCode , ")
            mSQL.Append(" t.DistrictCode=c.DistrictCode, t.StateCode=c.StateCode,t.ResPin=c.ResPin,t.DistrictName = DI.Descr , t.StateName =ST.Name ,t.CityName = CI.name ")
            mSQL.Append(" from " & mFinalTable & " t,customer c ")

            mSQL.Append(" Left Outer Join Cities CI On C.ResCityCode = CI.Code  ")
            mSQL.Append(" Left Outer Join District DI On CI.RefDISTCode = DI.Code And DI.LangId = 'en-GB'  ")
            mSQL.Append(" Left Outer Join States ST On CI.State = ST.Code  ")

            mSQL.Append(" where t.custno=c.code ")

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If
            mSQL.Remove(0, mSQL.Length)


            ' Reads the enriched table back, one row per qualifying account-day, ordered by date
            ' and Auto.
            mSQL.Append(" select * from " & mFinalTable & " Order by trndate,auto ")
            Return OpenDataTable(mSQL.ToString)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForCIB_Party", gModuleName)
        Finally
            ' On Oracle the staging tables are dropped by name. On SQL Server cnClose is called
            ' instead, and the '#' tables belong to the session rather than being dropped here.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(mTempTable1)
                DropTableExist(mTempTable2)
            Else
                cnClose()
            End If
            Try
                DropView(mCIBViewName, True)
                DropTableExist(mCIBTableName)
            Catch ex As Exception

            End Try
            If Not (mSQL Is Nothing) Then
                mSQL.Remove(0, mSQL.Length)
                mSQL.Length = 0
                mSQL = Nothing
            End If


        End Try

    End Function

    ''' <summary>
    ''' Reports term-deposit accounts (base type 6). Each transaction is classified by payment mode,
    ''' and days whose per-account total reaches iAmount are found. Every transaction of those days
    ''' is then returned with deposit and customer details.
    ''' </summary>
    Public Function GetDataForCIB_TD(ByVal pWorkingDate As Date, _
                                            ByVal pFromDate As Date, _
                                            ByVal pToDate As Date, _
                                                ByVal pFromBranch As Integer, _
                                                ByVal pToBranch As Integer, _
                                            ByVal pFromAcno As Long, _
                                            ByVal pToAcNo As Long, _
                                                Optional ByVal iAccountType As String = "", _
                                            Optional ByVal iAmount As Decimal = 0, _
                                            Optional ByVal pIndividualDep As Byte = 0) As DataTable
        Dim mSQL As New Text.StringBuilder

        Dim mTempTable1 As String
        Dim mTempTable2 As String
        Dim mTempViewName As String
        Dim mCIBViewName As String
        Dim mCIBTableName As String
        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mCIBViewName = "tmpCIBTrnView" & Now.ToString("ddMMyyyyHHmmss")
                mCIBTableName = "tmpCIBTable" & Now.ToString("ddMMyyyyHHmmss")

            Else
                mCIBViewName = "tmpCIBTrnView" & Now.ToString("ddMMyyyyHHmmss")
                mCIBTableName = "#tmpCIBTable" & Now.ToString("ddMMyyyyHHmmss")

            End If

            CreateTempViewForCIB(pFromDate, _
                                    pToDate, _
                                    pWorkingDate, mTempViewName, mCIBViewName, mCIBTableName)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mTempTable1 = "tmpCIB1" & Now.ToString("ddMMyyHHmmssff")
            Else
                mTempTable1 = "#tmpCIB1" & Now.ToString("ddMMyyHHmmssff")
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL.Append(" Create Table " & mTempTable1 & " as ")
            End If
            mSQL.Append(" select t.auto,t.TrnDate,t.AcNo,t.DepositNumber,t.Amount,t.CurrencyCode, ")
            ' The CASE tests run in order: VoucherType 78 gives Re-Investment, the batch-checked
            ' cash pattern gives Cash Deposit, and anything else gives Transfer. A VoucherType 78
            ' row is therefore Re-Investment even when it also matches the cash pattern.
            mSQL.Append(" case when t.vouchertype=78 then 'Re-Investment' ")
            mSQL.Append("      when ( t.crdr=1 or (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from Dailytransactions t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 ))) then 'Cash Deposit' ")
            mSQL.Append("      else 'Transfer' end PaymentMode ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into " & mTempTable1 & " ")
            End If
            mSQL.Append(" from Dailytransactions t, accounts a ")
            mSQL.Append(" where t.Acno = a.acno and t.branchcode=a.branchcode and t.auto > 0 ")
            mSQL.Append(" and t.Status=0 and t.Authorised=1 and t.vouchertype <> 1038 ")
            ' Unlike the party report, every CrDr value below 4 is kept, so transfers count toward
            ' the daily totals. The cash pattern only sets the label here.
            mSQL.Append(" and t.crdr < 4")
            mSQL.Append(" and t.type<26 ")
            mSQL.Append(" and t.Trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' ")
            mSQL.Append(" and t.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno  is not null) ")
            mSQL.Append(" and a.basetype=6")

            If (pToDate <= pWorkingDate) Then

                mSQL.Append(" Union All ")
                mSQL.Append(" select t.auto,t.TrnDate,t.AcNo,t.DepositNumber,t.Amount,t.CurrencyCode, ")
                mSQL.Append(" case when t.vouchertype=78 then 'Re-Investment' ")
                mSQL.Append("      when ( t.crdr=1 or (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from " & mTempViewName & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 ))) then 'Cash Deposit' ")
                mSQL.Append("      else 'Transfer' end PaymentMode ")
                mSQL.Append(" from " & mTempViewName & " t, accounts a  ")
                mSQL.Append(" where t.Acno = a.acno and t.branchcode=a.branchcode and t.auto > 0 ")
                mSQL.Append(" and t.Status=0 and t.Authorised=1 and t.vouchertype <> 1038 ")
                mSQL.Append(" and t.crdr < 4")
                mSQL.Append(" and t.type<26 ")
                mSQL.Append(" and t.Trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' ")
                mSQL.Append(" and t.Trndate < '" & GetDateStringForSQL(pWorkingDate) & "' ")
                mSQL.Append(" and t.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno  is not null) ")
                mSQL.Append(" and a.basetype=6")

            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If

            mSQL.Remove(0, mSQL.Length)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mTempTable2 = "tmpCIB2" & Now.ToString("ddMMyyHHmmssff")
            Else
                mTempTable2 = "#tmpCIB2" & Now.ToString("ddMMyyHHmmssff")
            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL.Append(" Create Table " & mTempTable2 & " as ")
            End If
            ' MIN over the labels picks alphabetically: Cash Deposit sorts before Re-Investment,
            ' which sorts before Transfer. A day with one cash row and one transfer row therefore
            ' gets Cash Deposit.
            mSQL.Append("select t.AcNo,t.TrnDate,MIN(t.Auto) as Auto,SUM(t.Amount) as Amount,Min(PaymentMode) as PaymentMode ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into " & mTempTable2 & " ")
            End If
            mSQL.Append(" from " & mTempTable1 & " t ")
            mSQL.Append(" group by t.Acno,TrnDate ")
            mSQL.Append(" having SUM(Amount) >= " & iAmount)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If
            mSQL.Remove(0, mSQL.Length)
            ' Indexes on both staging tables support the joins from raw rows to daily totals and
            ' to depositmaster by DepositNumber.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery("Create Index IX1_" & mTempTable1 & " on " & mTempTable1 & "(TrnDate)")
                ExecuteQuery("Create Index IX2_" & mTempTable1 & " on " & mTempTable1 & "(AcNo)")
                ExecuteQuery("Create Index IX3_" & mTempTable1 & " on " & mTempTable1 & "(DepositNumber)")
                ExecuteQuery("Create Index IX1_" & mTempTable2 & " on " & mTempTable2 & "(TrnDate)", True, 180)
                ExecuteQuery("Create Index IX2_" & mTempTable2 & " on " & mTempTable2 & "(AcNo)", True, 180)
            Else
                ExecuteQuery("Create Index IX1_" & mTempTable1 & " on " & mTempTable1 & "(TrnDate)")
                ExecuteQuery("Create Index IX2_" & mTempTable1 & " on " & mTempTable1 & "(AcNo)")
                ExecuteQuery("Create Index IX3_" & mTempTable1 & " on " & mTempTable1 & "(DepositNumber)")
                ExecuteQuery("Create Index IX1_" & mTempTable2 & " on " & mTempTable2 & "(TrnDate)")
                ExecuteQuery("Create Index IX2_" & mTempTable2 & " on " & mTempTable2 & "(AcNo)")

            End If


            ' Joining t1 to t2 on AcNo and TrnDate returns every raw transaction of a qualifying
            ' day, not the daily sum. PaymentMode comes from t1, so it is each row's own label
            ' rather than the aggregated one.
            mSQL.Append("select t1.acno,t1.auto,t1.amount,t1.trndate,case a.basetype when 2 then 'Saving' when 3 then 'Current' when 4 then 'Advance' when 5 then 'Loan' when 11 then 'Locker' when 12 then 'BankGuarantee' end as AcNature, ")
            mSQL.Append(" t1.PaymentMode,d.maturitydate,d.interestrate,")
            ' Joint names are counted per deposit here, matching both AcNo and DepositNumber.
            mSQL.Append(" a.openingdate,(select count(*) from Jointnames j where j.Acno=a.Acno and j.depositnumber=d.depositnumber and j.Status<>9) as NoOfJointNames,")
            mSQL.Append(" a.name,case c.BaseType when 1 then 'Individual' when 2 then 'NRI' when 3 then 'Corporate' when 4 then 'Trust' when 5 then 'High Net Worth' when 6 then 'Society' end as CustNature,")
            mSQL.Append(" c.PAN,c.BirthDate,c.FatherName,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity, c.ResCityCode ,c.DistrictCode,")
            mSQL.Append(" c.StateCode,c.ResPin,DI.Descr DistrictName, ST.Name StateName,CI.name as CityName ")
            mSQL.Append(" from " & mTempTable1 & " t1," & mTempTable2 & " t2, Accounts a,depositmaster d, customer c ")
            mSQL.Append(" Left Outer Join Cities CI On C.ResCityCode = CI.Code")
            mSQL.Append(" Left Outer Join District DI On CI.RefDISTCode = DI.Code And DI.LangId = 'en-GB'")
            mSQL.Append(" Left Outer Join States ST On CI.State = ST.Code")
            ' depositmaster and customer are inner-joined, so a transaction without a matching
            ' deposit or customer is left out.
            mSQL.Append(" where t1.Acno=t2.Acno and t1.TrnDate=t2.trndate and t1.DepositNumber=d.DepositNumber ")
            mSQL.Append(" and t1.Acno=a.Acno and a.CustomerNumber=c.code and a.acno=d.acno ")
            If Not iAccountType = "" Then
                mSQL.Append(" And A.AcType In (" & GetSafeAcTypeList(iAccountType) & ")")
            ElseIf (pFromAcno <> 0 And pToAcNo <> 0) Then
                mSQL.Append(" And A.Acno between " & pFromAcno & " and " & pToAcNo)
            End If
            ' With pIndividualDep = 1, each returned transaction must itself reach iAmount, in
            ' addition to its day's total doing so. With any other value, small transactions of a
            ' qualifying day are included.
            If (pIndividualDep = 1) Then
                mSQL.Append(" and t1.amount >=" & iAmount)
            End If
            mSQL.Append(" Order by t1.trndate,t1.auto")

            Return OpenDataTable(mSQL.ToString)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForCIB_TD", gModuleName)
        Finally
            ' Here both staging tables are dropped on every database. The party and savings
            ' reports drop theirs only on Oracle.
            DropTableExist(mTempTable1)
            DropTableExist(mTempTable2)

            Try
                DropView(mCIBViewName, True)
                DropTableExist(mCIBTableName)
            Catch ex As Exception

            End Try
            If Not (mSQL Is Nothing) Then
                mSQL.Remove(0, mSQL.Length)
                mSQL.Length = 0
                mSQL = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Chooses or builds the source of historical transactions for pFDate to pTDate and returns its
    ''' name in Tablename. The caller supplies the view and table names and drops them afterwards.
    ''' </summary>
    Public Function CreateTempViewForCIB(ByVal pFDate As Object, ByVal pTDate As Object, ByVal WorkingDate As Date, ByRef Tablename As String, ByVal tmpView As String, ByVal tmpTable As String) As Boolean
        Dim mEndTranche() As String
        Dim mFromTranche() As String
        Dim mStrDate As String
        Dim mCase As Integer
        Dim mWorkingFromTranche() As String

        Dim mStartYear As String, mEndYear As String, mWorkingYear As String
        Dim mStartMonth As String, mEndMonth As String, mWorkingMonth As String
        Dim mQuery As String, strTranTable As String

        Dim sBaldate As DateTime
        Dim mSQL As String = String.Empty
        Dim mSql1 As String = String.Empty
        Dim ssql2 As String = String.Empty

        Try

            ' When both bounds equal the working date, no staging is needed, and the method jumps
            ' to its end with Dailytransactions as the source.
            If (pFDate = WorkingDate And pTDate = WorkingDate) Then
                Tablename = "Dailytransactions"
                mCase = 1
                GoTo EndFunction
            End If

            ' GetMonYearForDate returns the year and month separated by '|'. Element 0 is the year
            ' and element 1 the month; these are what decide whether the range stays within one
            ' month.
            mStrDate = GetMonYearForDate(pFDate)
            mFromTranche = Split(mStrDate, "|")
            mStartYear = mFromTranche(0)
            mStartMonth = mFromTranche(1)

            mStrDate = GetMonYearForDate(pTDate)
            mEndTranche = Split(mStrDate, "|")
            mEndYear = mEndTranche(0)
            mEndMonth = mEndTranche(1)

            mStrDate = GetMonYearForDate(WorkingDate)
            mWorkingFromTranche = Split(mStrDate, "|")
            mWorkingYear = mEndTranche(0)
            mWorkingMonth = mEndTranche(1)

            ' A range inside one calendar month reads that month's table directly through
            ' GetTrnMonthTableName, and nothing is created.
            If (mStartMonth = mEndMonth And mStartYear = mEndYear) Then
                Tablename = GetTrnMonthTableName(pFDate, True)
            Else

                ' Objects left over under the same names are removed first. Errors are ignored
                ' because they may not exist.
                Try
                    DropTableExist(tmpTable)
                    DropView(tmpView, True)

                Catch ex As Exception

                End Try

                strTranTable = ""

                ' Iteration starts on the first day of pFDate's month, so that month is included
                ' even when pFDate falls mid-month.
                sBaldate = DateSerial(CDate(pFDate).Year, CDate(pFDate).Month, 1)

                Dim strb As New StringBuilder

                ' On SQL Server, SELECT INTO with 1=2 creates tmpTable empty but with these
                ' columns, so the inserts in the loop have a target. On Oracle the table is
                ' created after the loop from the view.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                    ExecuteQuery("Select auto,TrnDate,AcNo,Amount,Type,CurrencyCode,branchcode,Status,Authorised,vouchertype,crdr,tdbatchnumber,DepositNumber,Vouchertakenfrom,Particulars,Actype into " & tmpTable & "  from Dailytransactions where 1=2 ")
                End If
                ' The loop runs once per month. For a range from the middle of one month to a day
                ' early in the second month after, it runs for the first day of each of the three
                ' months. It stops when the next first day passes pTDate.
                While (sBaldate <= CDate(pTDate))

                    ' Month tables are named TRN followed by the abbreviated month name and the
                    ' year.
                    strTranTable = "TRN" & MonthName(sBaldate.Month, True) & sBaldate.Year & " "
                    ' Segments are joined with UNION rather than UNION ALL, so the view drops
                    ' duplicate rows across segments.
                    strb.Append(" select auto,TrnDate,AcNo,Amount,Type,CurrencyCode,branchcode,Status,Authorised,vouchertype,crdr,tdbatchnumber,DepositNumber,Vouchertakenfrom,Particulars,AcType from ")
                    strb.Append(strTranTable)
                    strb.Append("  where auto > 0  and status = 0 and authorised=1 and type<26 and crdr <=3 ")
                    strb.Append(" union ")
                    ' Each month's rows are copied into tmpTable with the view's filters plus
                    ' TrnDate on or after that month's first day. There is no upper bound, so days
                    ' past pTDate in the last month are copied too; the caller's BETWEEN on
                    ' TrnDate removes them.
                    mQuery = "insert into " & tmpTable & " select auto,TrnDate,AcNo,Amount,Type,CurrencyCode,branchcode,Status,Authorised,vouchertype,crdr,tdbatchnumber,DepositNumber,Vouchertakenfrom,Particulars,AcType from " & strTranTable & " where auto > 0  and status = 0 and authorised=1 and type<26 and crdr <=3 and trndate >='" & GetDateStringForSQL(sBaldate) & "'"
                    ExecuteQuery(mQuery, False, 240)
                    sBaldate = DateAdd(DateInterval.Month, 1, sBaldate)
                End While

                ' When the range ends on the working date, Dailytransactions is added as one more
                ' segment, and its rows from the working date onward are copied.
                If pTDate = WorkingDate Then
                    strb.Append(" select auto,TrnDate,AcNo,Amount,Type,CurrencyCode,branchcode,Status,Authorised,vouchertype,crdr,tdbatchnumber,DepositNumber,Vouchertakenfrom,Particulars,AcType from Dailytransactions ")
                    strb.Append("  where auto > 0  and status = 0 and authorised=1 and type<26 and crdr <=3  ")
                    strb.Append(" union ")
                    mQuery = "insert into " & tmpTable & " select auto,TrnDate,AcNo,Amount,Type,CurrencyCode,branchcode,Status,Authorised,vouchertype,crdr,tdbatchnumber,DepositNumber,Vouchertakenfrom,Particulars,AcType from Dailytransactions " & " where auto > 0  and status = 0 and authorised=1 and type<26 and crdr <=3 and trndate >='" & GetDateStringForSQL(WorkingDate) & "'"
                    ExecuteQuery(mQuery, False, 240)

                End If

                mSQL = strb.ToString
                ' Each segment ends with " union ", and dropping the last 6 characters removes
                ' the trailing "union ". When nothing was appended (pFDate after pTDate and
                ' pTDate not the working date), the string is empty and Substring throws;
                ' LANVOVEXError wraps the exception.
                mSQL = mSQL.Substring(0, mSQL.Length - 6)

                ' Oracle materialises tmpTable from the view. SQL Server already filled the table
                ' in the loop, so it only creates the view and adds three indexes to the table.
                Select Case DBType
                    Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                        ExecuteQuery("Create View " & tmpView & " as " & mSQL, True, 180)
                        ExecuteQuery("Create table " & tmpTable & " as select * from " & tmpView & " ", True, 180)

                    Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                        ExecuteQuery("Create View " & tmpView & " as " & mSQL, , 180)

                        ExecuteQuery(" create index ix_" & tmpTable & "_CIB_trndate on " & tmpTable & " (trndate)", , 180)
                        ExecuteQuery(" create index ix_" & tmpTable & "_Acno on " & tmpTable & " (Acno)", , 180)
                        ExecuteQuery(" create index ix_" & tmpTable & "_type on " & tmpTable & " (Type,status)  ", , 180)
                End Select

                ' In the multi-month case callers read tmpTable, not the view.
                Tablename = tmpTable

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateTempViewForCIB", gModuleName)
        Finally
        End Try
EndFunction:
    End Function

    ''' <summary>
    ''' Reports savings accounts (account-type base type 2) whose cash-pattern credits over the
    ''' whole period, not per day, total at least iAmount. For those accounts it lists each such
    ''' credit plus rows matching a fixed set of posting codes.
    ''' </summary>
    Public Function GetDataForSBCashDep_Party(ByVal pWorkingDate As Date, _
                                                ByVal pFromDate As Date, _
                                                ByVal pToDate As Date, _
                                                ByVal pFromBranch As Integer, _
                                                ByVal pToBranch As Integer, _
                                                ByVal pFromAcno As Long, _
                                                ByVal pToAcNo As Long, _
                                                Optional ByVal iAccountType As String = "", _
                                                Optional ByVal iAmount As Decimal = 0) As DataTable


        Dim mSQL As New Text.StringBuilder
        Dim mTempTable1 As String
        Dim mTempTable2 As String
        Dim mTempMain1 As String
        ' The view name is built from the time down to the second. CreateUnionForTrn builds the
        ' view over every existing monthly table in the range.
        Dim mCIBTrnView As String = "tmpCIBTrnView" & Now.ToString("ddMMyyyyHHmmss")

        Try

            ' Only the monthly tables feed this report; unlike the CIB reports, no
            ' Dailytransactions segment is added.
            CreateUnionForTrn(pFromDate, _
                                     pToDate, mCIBTrnView)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mTempMain1 = "tmpMain1" & Now.ToString("ddMMyyHHmmssff")
            Else
                mTempMain1 = "#tmpMain1" & Now.ToString("ddMMyyHHmmssff")
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL.Append(" Create Table " & mTempMain1 & " as ")
            End If

            ' mTempMain1 holds authorised savings rows with CrDr below 4 for the date and account
            ' range. The account range is always applied, so with both bounds at 0 only account
            ' number 0 would match.
            mSQL.Append(" select m.*  ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into " & mTempMain1 & " ")
            End If
            mSQL.Append(" from " & mCIBTrnView & "  m ,accounttype t ")
            mSQL.Append(" where m.actype =t.code and t.basetype =2 and  status = 0  and Authorised = 1 and trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'  and m.acno between " & pFromAcno & " and " & pToAcNo & "")
            mSQL.Append(" and m.crdr < 4 ")

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 360)
            Else
                ExecuteQuery(mSQL.ToString, , 360)
            End If
            mSQL.Remove(0, mSQL.Length)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mTempTable1 = "tmpCIB1" & Now.ToString("ddMMyyHHmmssff")
            Else
                mTempTable1 = "#tmpCIB1" & Now.ToString("ddMMyyHHmmssff")
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL.Append(" Create Table " & mTempTable1 & " as ")
            End If

            ' Totals each account over the whole period rather than per day. For example, three
            ' cash deposits of 20000 on different days give 60000 and pass an iAmount of 50000,
            ' even though no single day does.
            mSQL.Append(" select acno,sum(amount) as Amount  ")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into " & mTempTable1 & " ")
            End If
            mSQL.Append(" from " & mTempMain1 & "  m ,accounttype t ")
            mSQL.Append(" where m.actype =t.code and t.basetype =2 and  status = 0  and trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'  and m.acno between " & pFromAcno & " and " & pToAcNo & "")
            ' The batch partner check runs against mTempMain1 itself, so a CrDr 3 row counts only
            ' if the CrDr 1 row of its batch is also in the copied set.
            mSQL.Append(" and ( m.crdr=1 or (m.crdr=3 and m.tdbatchnumber in (select t1.TDBatchNumber from " & mTempMain1 & "  t1 where t1.status = 0 and t1.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'  and m.TDBatchNumber=t1.TDBatchNumber and m.trndate=t1.trndate and t1.CrDr = 1 )))  ")
            mSQL.Append(" group by acno  having sum(amount) >= " & iAmount)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 360)
            Else
                ExecuteQuery(mSQL.ToString, , 360)
            End If
            mSQL.Remove(0, mSQL.Length)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mTempTable2 = "tmpCIB2" & Now.ToString("ddMMyyHHmmssff")
            Else
                mTempTable2 = "#tmpCIB2" & Now.ToString("ddMMyyHHmmssff")
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL.Append(" Create Table " & mTempTable2 & " as ")
            End If

            ' Lists each cash-pattern credit of the qualifying accounts, read again from the view.
            ' The address is one comma-joined string, with missing parts as empty strings and a
            ' missing pin as '0'. TrnDate is copied twice so that TrnDateNew stays filled for the
            ' rows inserted later with a null TrnDate.
            mSQL.Append(" select a.name,c.FatherName,c.BirthDate,a.acno,c.MemberNo,c.PAN,")
            mSQL.Append(GetIsNullForSQL() & "(c.ResAddress1,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResAddress2,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResAddress3,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResCity,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResPin,'0') as ResAddress,m.amount,m.trndate, m.trnDate as TrnDateNew ")

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                mSQL.Append(" into " & mTempTable2 & " ")
            End If
            mSQL.Append(" from " & mCIBTrnView & "  m,accounts a,customer c ")
            mSQL.Append(" where m.acno=a.acno and a.customernumber = c.code and m.status =0  and m.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'  and m.acno in(select acno from " & mTempTable1 & ") ")
            mSQL.Append(" and ( m.crdr=1 or (m.crdr=3 and m.tdbatchnumber in (select t1.TDBatchNumber from " & mCIBTrnView & "  t1 where t1.status = 0 and t1.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' and m.TDBatchNumber=t1.TDBatchNumber and m.trndate=t1.trndate and t1.CrDr = 1 ))) ")

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 360)
            Else
                ExecuteQuery(mSQL.ToString, , 360)
            End If

            mSQL.Remove(0, mSQL.Length)
            ' TrnDate is made nullable because the rows inserted below put null into it.
            mSQL.Append("alter table " & mTempTable2 & " alter column trndate datetime null")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If
            mSQL.Remove(0, mSQL.Length)
            ' IntrestAmt and IntPaidDate are added after the SELECT INTO, so they come last and
            ' line up with the positional INSERT below.
            mSQL.Append("alter table " & mTempTable2 & " add IntrestAmt money null, IntPaidDate datetime null")
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 180)
            Else
                ExecuteQuery(mSQL.ToString)
            End If
            mSQL.Remove(0, mSQL.Length)
            ' These rows land with Amount 0.00 and TrnDate null. Their amount goes into
            ' IntrestAmt, and their date into TrnDateNew and IntPaidDate.
            mSQL.Append("insert into " & mTempTable2 & " ")
            mSQL.Append(" select a.name,c.FatherName,c.BirthDate,a.acno,c.MemberNo,c.PAN,")
            mSQL.Append(GetIsNullForSQL() & "(c.ResAddress1,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResAddress2,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResAddress3,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResCity,'') + ',' + ")
            mSQL.Append(GetIsNullForSQL() & "(c.ResPin,'0') as ResAddress,0.00,null ,trndate, amount, trndate")
            mSQL.Append(" from " & mCIBTrnView & "  m,accounts a,customer c where m.acno=a.acno and a.customernumber = c.code and m.status =0  and m.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'  and m.acno in(select acno from " & mTempTable1 & ") ")
            ' Only rows with CrDr 3, Type 21, VoucherType 1010 and VoucherTakenFrom 201 on
            ' accounts in mTempTable1 are added. They are not tested against iAmount themselves.
            mSQL.Append(" and m.crdr = 3 and m.type = 21 and m.Vouchertype = 1010 and m.vouchertakenfrom  = 201 ")

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mSQL.ToString, True, 360)
            Else
                ExecuteQuery(mSQL.ToString, , 360)
            End If
            mSQL.Remove(0, mSQL.Length)
            ' Sorting by TrnDateNew interleaves both kinds of row within each account in date
            ' order.
            mSQL.Append(" select * from " & mTempTable2 & " order by acno,TrnDateNew")
            Return OpenDataTable(mSQL.ToString)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForSBCashDep_Party", gModuleName)

        Finally
            ' As in the party report, Oracle staging tables are dropped by name and SQL Server
            ' calls cnClose. The view and mTempMain1 are then dropped, with errors swallowed.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(mTempTable1)
                DropTableExist(mTempTable2)
            Else
                cnClose()
            End If
            Try
                DropView(mCIBTrnView, True)
                DropTableExist(mTempMain1)
            Catch ex As Exception

            End Try
            If Not (mSQL Is Nothing) Then
                mSQL.Remove(0, mSQL.Length)
                mSQL.Length = 0
                mSQL = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Recreates a view that UNION ALLs every monthly Trn table existing for the months from
    ''' mFromDate to mToDate, keeping rows with CrDr below 4 and Status 0. It returns True when at
    ''' least one table was found and the view was created, and False with no view created
    ''' otherwise.
    ''' </summary>
    Public Function CreateUnionForTrn(ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mViewName As String) As Boolean
        Dim mSQL As String
        Dim mTableName As String
        Dim Tables As Boolean
        Dim DtTr As System.Data.DataTable = New DataTable
        Dim objloan As dLoanDetails = New dLoanDetails


        ' The old view is dropped first so that CREATE VIEW does not collide with an object left
        ' from an earlier run under the same name.
        DropView(mViewName, True)
        mSQL = "create view  " & mViewName & " as "

        ' The view has no date filter of its own; callers restrict TrnDate themselves.
        While mFromDate <= mToDate
            mTableName = "Trn" & MonthName(CDate(mFromDate).Month, True) & CDate(mFromDate).Year

            If Not DtTr Is Nothing Then
                DtTr.Rows.Clear()
                DtTr.Clear()
                DtTr = Nothing
            End If


            ' A month whose table is missing is skipped silently, so gaps in history shrink the
            ' view instead of failing it.
            If CheckTableExists(mTableName) = True Then
                ' The first included table is detected by the capital 'Select' appended below.
                ' Later tables use lowercase 'union all select', so the test stays true once any
                ' table is in. Position 0 never matches, because the text starts with 'create
                ' view'.
                If mSQL.IndexOf("Select") > 0 Then
                    mSQL = mSQL & " union all select * from  " & mTableName & " where crdr <4 and Status = 0 "
                Else
                    mSQL = mSQL & " Select * from  " & mTableName & " where crdr <4 and Status = 0 "
                End If
                Tables = True
            End If
            ' After the first pass the date is reset to the first of the next month, so the
            ' comparison with mToDate works on first-of-month dates. For example, a start on the
            ' 31st still advances one whole month per pass.
            mFromDate = DateAdd(DateInterval.Month, 1, New Date(mFromDate.Year, mFromDate.Month, 1))
        End While
        ' The view is created only when at least one month table exists; otherwise mSQL holds just
        ' the CREATE VIEW header and is not run.
        If Tables = True Then
            CreateUnionForTrn = True
            ExecuteQuery(mSQL, True, 180)
        Else
            CreateUnionForTrn = False
        End If
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated account-type list from integers only. For example, " 12, 7"
    ''' becomes "12,7", while "12,x" or a trailing comma throws ArgumentException before any SQL is
    ''' built.
    ''' </summary>
    Private Function GetSafeAcTypeList(ByVal pAcTypeList As String) As String
        Dim mParts() As String = pAcTypeList.Split(","c)
        Dim mValue As Long
        For mIndex As Integer = 0 To mParts.Length - 1
            ' Each piece is trimmed before parsing, so spaces around commas are accepted, but an
            ' empty piece fails to parse.
            If Not Long.TryParse(mParts(mIndex).Trim, mValue) Then
                Throw New ArgumentException("Invalid account type list.")
            End If
            ' Writing back the parsed value means the SQL receives Long.ToString output, not the
            ' caller's text.
            mParts(mIndex) = mValue.ToString
        Next
        Return String.Join(",", mParts)
    End Function
End Class
