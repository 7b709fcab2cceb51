' Builds the "Nominal Share Register" Crystal Report for customers holding base type 4 or 5
' accounts, either directly or through surety links. The rows come from SQL that joins accounts,
' surety records, customers, account types and branches, and the filters change with the selection
' mode, status, dates and branch. In customer mode with status 9 or 1, a per-terminal temporary
' table is filled first and then narrowed to one date per customer. Every other case uses a single
' query. The resulting DataTable is bound to the report loaded by clsCallReport, and the
' page-header text objects are filled in.
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums


Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report with its data bound, or Nothing in two cases: when report
    ''' definition 9137 is missing (strErr is set) or when the query returns no rows (blnData is set
    ''' to False). iAccountCustomer = 2 selects by customer-number range; other values select by
    ''' account-number and account-type range.
    ''' </summary>
    Public Function GetNominalShareReg(ByRef blnData As Boolean, ByVal Branchid As Integer, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBranchName As String, ByVal ToBranchName As String, ByVal FromAcType As Integer, ByVal ToAcType As Integer, ByVal FromAcTypeNm As String, ByVal ToACtypeName As String, ByVal fromacno As Double, ByVal toacno As Double, ByVal acStatus As Integer, ByVal acstatusNM As String, ByVal sharetype As Integer, ByVal Sharetypenm As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal pFromOpenDate As Object, ByVal pToOpenDate As Object, Optional ByRef strErr As String = "", Optional ByVal iAccountCustomer As Short = 1, Optional ByVal sCustomerNo As Long = 0, Optional ByVal eCustomerNo As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Starts as Nothing and grows into the filter description shown in the header; VB string
        ' concatenation treats Nothing as an empty string.
        Dim mstrParameter As String
        ' Passed to the report's Customer formula; only the single-query path assigns it, so in
        ' the temporary-table path it stays 0.
        Dim mintAcctType As Short
        Dim sSql As String
        Dim sWhere As String
        Dim rsData As New DataTable
        Dim objCallRpt As New clsCallReport
        Dim mstrModuleName As String = ""
        ' Left unassigned on the single-query path, yet the Finally block still passes it to
        ' DropTableExist.
        Dim TmptableName As String
        Const mstrMethodName As String = "GetNominalShareReg"

        Try
            ' GetReport loads definition 9137 into objCallRpt.m_Report; everything after this
            ' point relies on that loaded report.
            If objCallRpt.GetReport(9137, ENUMClass.RptFileTypeEnum.CrystalReport, True) = True Then
                ' Only customer-range selection with status 9 or 1 takes the two-stage
                ' temporary-table route; all other combinations fall to the single query in the
                ' Else branch.
                If iAccountCustomer = 2 And (acStatus = 9 Or acStatus = 1) Then

                    If acStatus = 9 Then

                        ' On Oracle, a named table suffixed with the terminal id is dropped first
                        ' so a leftover from an earlier run cannot collide. Elsewhere, the
                        ' #-prefixed name makes SQL Server create a session-local temporary table
                        ' through SELECT INTO.
                        If DBType = ENUMClass.DataBaseTypeEnum.ORACLE Then
                            TmptableName = "tmpNominalShare" & terminalid
                            DropTableExist(TmptableName, True)
                        Else
                            TmptableName = "#tmpNominalShare" & terminalid
                        End If

                        ' The UNION ALL has two arms. The first reaches accounts through
                        ' suretymaster/suretyaccount for surety customers in the range. It labels
                        ' a row Nominal when the surety customer code is non-zero and differs from
                        ' the account's CustomerNumber, and Borrower otherwise. The second arm
                        ' lists the customer's own accounts as Own. When sharetype is not 3, the
                        ' member-type test sits in the LEFT JOIN's ON clause, so a mismatching
                        ' customer gives NULL columns rather than a dropped row; the MemberType
                        ' filter added later removes such rows. The trailing "where" means every
                        ' clause appended afterwards must begin with a bare predicate.
                        sSql = "select a.* into " & TmptableName & "  from (" & _
                                " SELECT C.IsMember,A.OpeningDate,  A.BranchCode, A.Acno, A.Actype,A.BaseType, a.CustomerNumber, A.Name,   " & _
                                " A.Status, A.OpeningBalance, A.ClosingDate,ISNULL(C.Name, c1.Name) AS CustName, " & _
                                " ISNULL(C.Code, c1.code) as Code,ISNULL(C.TotalValueOfShares, C1.TotalValueOfShares) AS TotalValueOfShares, " & _
                                "ISNULL(C.NoofShares, 0) AS NoofShares, ISNULL(C.Membertype, c1.MemberType) AS MemberType,(select sum(Amount) from LimitAccount where acno = a.acno and ISNULL(status,0) <> 9 and   ISNULL(todatint,0)=0) as LimitAmount,  " & _
                                " AT.AlphaCode AS ACTypeName, BM.Name AS BranchName, 1001   as LoginBranch,  1 as AcStatusType  ,c.MemberNo,Case When C.Code <> A.CustomerNumber And IsNull(C.Code,0) <> 0 Then 'Nominal' Else 'Borrower' End As MemberTypeDesc   " & _
                                " from suretymaster  sm left outer join customer c  on sm.custno = c.code  " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C.Membertype, 0)=" & sharetype & "  ", "") & " " & _
                                " left outer join  suretyaccount s  on sm.Auto = s.suretycode and sm.branchcode = s.branchcode  " & _
                                " left outer join  accounts a on s.acno = a.acno  " & _
                                " left outer join customer c1  on a.CustomerNumber = c1.code and a.BranchCode = c1.branchcode  " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C1.Membertype, 0)=" & sharetype & "  ", "") & ",  " & _
                                 " accounttype at,BranchMAster bm  where at.code = a.actype and at.currencycode = a.currencycode    " & _
                                 " and bm.code = a.branchcode and sm.custno Between " & sCustomerNo & " and " & eCustomerNo & " " & _
                                 " and a.basetype in(4,5) and  ISNULL (A.Status,0)=9  " & _
                                 " union all " & _
                                 " SELECT C1.IsMember,A.OpeningDate,  A.BranchCode, A.Acno, A.Actype, A.BaseType, A.CustomerNumber, A.Name,  " & _
                                 " A.Status, A.OpeningBalance, A.ClosingDate,c1.Name AS CustName,  " & _
                                 " c1.code as Code,C1.TotalValueOfShares AS TotalValueOfShares,ISNULL(C1.NoofShares, 0) AS NoofShares,ISNULL( c1.MemberType,0) AS MemberType,(select sum(Amount) from LimitAccount where acno = a.acno and ISNULL(status,0) <> 9 and   ISNULL(todatint,0)=0) as LimitAmount,  " & _
                                 " AT.AlphaCode AS ACTypeName, BM.Name AS BranchName, 1001   as LoginBranch,  1 as AcStatusType  ,c1.MemberNo,'Own' As MemberTypeDesc   " & _
                                 " from accounts a left outer join customer c1  on a.CustomerNumber = c1.code and a.BranchCode = c1.branchcode  " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C1.Membertype, 0)=" & sharetype & "  ", "") & " ,   " & _
                                 " accounttype at,BranchMAster bm   where at.code = a.actype and at.currencycode = a.currencycode    " & _
                                 " and bm.code = a.branchcode   and a.customernumber Between " & sCustomerNo & " and " & eCustomerNo & " " & _
                                 " and a.basetype in(4,5)   and  ISNULL (A.Status,0)=9 ) a where "
                        ' For this status, the date pair bounds ClosingDate, not OpeningDate. The
                        ' trailing "and" leads into the account-count predicate below.
                        If Not pFromOpenDate Is Nothing And Not pToOpenDate Is Nothing Then
                            sSql = sSql & " a.ClosingDate BETWEEN '" & GetDateStringForSQL(CDate(pFromOpenDate), False) & "' AND '" & GetDateStringForSQL(CDate(pToOpenDate), False) & "'  and  "
                            mstrParameter = mstrParameter & " From Closing Date " & CDate(pFromOpenDate).ToString("dd-MMM-yyyy", usCulture) & " To " & CDate(pToOpenDate).ToString("dd-MMM-yyyy", usCulture)
                        End If
                        ' Sums two counts for the customer code: its own base type 4/5 accounts
                        ' whose status is not 9, and its surety-linked accounts whose status is
                        ' not 9. A row survives only when the sum is 0. For example, a customer
                        ' with one own account at status 9 and one surety account at status 1 sums
                        ' to 1 and is excluded.
                        sSql = sSql & " (select  sum(a.Noac) from (select count(*) as NoAc from accounts a2 where a2.CustomerNumber = a.code and a2.status <> 9  and a2.basetype in (4,5)   union all  select count(*) as NoAc  from suretymaster sm,suretyaccount sa,accounts a1     where sa.suretycode = sm.auto  And sm.branchcode = sa.branchcode And sa.acno = a1.acno  and sm.CustNo = a.code and a1.status <> 9 ) a )= 0  "

                        ' A user outside the head-office branch is limited to their own branch. At
                        ' head office, the From/To branch range applies. Either way, the matching
                        ' wording goes into the header text.
                        If Branchid <> HOBRANCHCODE Then
                            sSql = sSql & " and a.branchcode= " & Branchid & " "
                            mstrParameter = mstrParameter & " For Branch " & Branchid & " " & gBranchName
                        Else
                            sSql = sSql & " and a.branchcode between  " & FromBranchCode & " and " & ToBranchCode & " "
                            mstrParameter = mstrParameter & " From Branch " & FromBranchCode & " " & FromBranchName & " To " & ToBranchCode & " " & ToBranchName
                        End If

                        ' Removes rows whose member type is NULL or 0, including rows whose
                        ' customer join was blanked by the share-type condition.
                        sSql = sSql & "  And (ISNULL(a.MemberType ,0))<>0  "

                        If DBType = ENUMClass.DataBaseTypeEnum.ORACLE Then
                            ExecuteQuery(sSql, True, 180)
                        Else
                            ExecuteQuery(sSql, False, 180)
                        End If

                        ' Keeps, for each customer code, the rows whose ClosingDate equals that
                        ' code's latest ClosingDate. For example, a code with rows closed in
                        ' January and March returns only the March row. Rows sharing the same
                        ' latest date all appear.
                        sSql = "select * from " & TmptableName & "  t,(select code,max(closingdate) as Closedate from " & TmptableName & "  group by code) b where t.code =b.code and t.closingdate =b.closedate "
                    ElseIf acStatus = 1 Then
                        If DBType = ENUMClass.DataBaseTypeEnum.ORACLE Then
                            TmptableName = "tmpNominalShare" & terminalid
                            DropTableExist(TmptableName, True)
                        Else
                            TmptableName = "#tmpNominalShare" & terminalid
                        End If

                        ' Uses the same two arms as the status 9 query, but the surety arm is
                        ' labelled Surety. Each arm accepts accounts at status 1, or at status 9
                        ' with a ClosingDate after pToOpenDate. For example, with an end date of
                        ' 31-Mar, an account at status 9 closed on 10-Apr is still included.
                        sSql = "select a.* into " & TmptableName & "  from (" & _
                                " SELECT C.IsMember,A.OpeningDate,  A.BranchCode, A.Acno, A.Actype,A.BaseType, a.CustomerNumber, A.Name,   " & _
                                " A.Status, A.OpeningBalance, A.ClosingDate,ISNULL(C.Name, c1.Name) AS CustName, " & _
                                " ISNULL(C.Code, c1.code) as Code,ISNULL(C.TotalValueOfShares, C1.TotalValueOfShares) AS TotalValueOfShares, " & _
                                "ISNULL(C.NoofShares, 0) AS NoofShares, ISNULL(C.Membertype, c1.MemberType) AS MemberType,(select sum(Amount) from LimitAccount where acno = a.acno and ISNULL(status,0) <> 9 and   ISNULL(todatint,0)=0) as LimitAmount,  " & _
                                " AT.AlphaCode AS ACTypeName, BM.Name AS BranchName, 1001   as LoginBranch,  1 as AcStatusType  ,c.MemberNo,'Surety'  As MemberTypeDesc " & _
                                " from suretymaster  sm left outer join customer c  on sm.CustNo = c.code  " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C.Membertype, 0)=" & sharetype & "  ", "") & " " & _
                                " left outer join  suretyaccount s  on sm.auto = s.suretycode and sm.branchcode = s.branchcode  " & _
                                " left outer join  accounts a on s.acno = a.acno  " & _
                                " left outer join customer c1  on a.CustomerNumber = c1.code and a.BranchCode = c1.branchcode  " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C1.Membertype, 0)=" & sharetype & "  ", "") & ",  " & _
                                " accounttype at,BranchMAster bm  where at.code = a.actype and at.currencycode = a.currencycode    " & _
                                " and bm.code = a.branchcode and sm.custno Between " & sCustomerNo & " and " & eCustomerNo & " " & _
                                " and a.basetype in(4,5) and  (ISNULL(A.Status,0)= 1 or (a.status = 9 and a.closingdate >'" & GetDateStringForSQL(CDate(pToOpenDate), False) & "')) " & _
                                " union all " & _
                                 " SELECT C1.IsMember,A.OpeningDate,  A.BranchCode, A.Acno, A.Actype, A.BaseType, A.CustomerNumber, A.Name,  " & _
                                 " A.Status, A.OpeningBalance, A.ClosingDate,c1.Name AS CustName,  " & _
                                 " c1.code as Code,C1.TotalValueOfShares AS TotalValueOfShares,ISNULL(C1.NoofShares, 0) AS NoofShares,ISNULL( c1.MemberType,0) AS MemberType,(select sum(Amount) from LimitAccount where acno = a.acno and ISNULL(status,0) <> 9 and   ISNULL(todatint,0)=0) as LimitAmount,  " & _
                                 " AT.AlphaCode AS ACTypeName, BM.Name AS BranchName, 1001   as LoginBranch,  1 as AcStatusType  ,c1.MemberNo,'Own' As MemberTypeDesc   " & _
                                 " from accounts a left outer join customer c1  on a.CustomerNumber = c1.code and a.BranchCode = c1.branchcode  " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C1.Membertype, 0)=" & sharetype & "  ", "") & " ,   " & _
                                 " accounttype at,BranchMAster bm   where at.code = a.actype and at.currencycode = a.currencycode    " & _
                                 " and bm.code = a.branchcode   and a.customernumber Between " & sCustomerNo & " and " & eCustomerNo & " " & _
                                 " and a.basetype in(4,5)   and  (ISNULL(A.Status,0)= 1 or (a.status = 9 and a.closingdate >'" & GetDateStringForSQL(CDate(pToOpenDate), False) & "')) " & _
                                 ") a where "

                        ' For this status, the date pair bounds OpeningDate.
                        If Not pFromOpenDate Is Nothing And Not pToOpenDate Is Nothing Then
                            sSql = sSql & " a.openingdate BETWEEN '" & GetDateStringForSQL(CDate(pFromOpenDate), False) & "' AND '" & GetDateStringForSQL(CDate(pToOpenDate), False) & "'  and  "
                            mstrParameter = mstrParameter & " From Opening Date " & CDate(pFromOpenDate).ToString("dd-MMM-yyyy", usCulture) & " To " & CDate(pToOpenDate).ToString("dd-MMM-yyyy", usCulture)
                        End If

                        ' Builds the union of the customer's own base type 4/5 accounts and
                        ' surety-linked accounts that pass the same status-or-later-closing test.
                        ' A row is kept only when its account number equals the single account
                        ' that TOP 1 returns from that union.
                        sSql = sSql & "  a.acno in((select  top 1 a.acno from (select a2.acno as acno from accounts a2 where a2.CustomerNumber = a.code and (a2.status <> 9  or (a2.status = 9 and a2.closingdate >'" & GetDateStringForSQL(CDate(pToOpenDate), False) & "')) and a2.basetype in (4,5)  union all  select a1.acno as acno from suretymaster sm,suretyaccount sa,accounts a1 where sa.suretycode = sm.auto  And sm.branchcode = sa.branchcode And sa.acno = a1.acno  and sm.CustNo = a.code and (a1.status <> 9 or (a1.status = 9 and a1.closingdate >'" & GetDateStringForSQL(CDate(pToOpenDate), False) & "')) ) a)) "

                        If Branchid <> HOBRANCHCODE Then
                            sSql = sSql & " and a.branchcode= " & Branchid & " "
                            mstrParameter = mstrParameter & " For Branch " & Branchid & " " & gBranchName
                        Else
                            sSql = sSql & " and a.branchcode between  " & FromBranchCode & " and " & ToBranchCode & " "
                            mstrParameter = mstrParameter & " From Branch " & FromBranchCode & " " & FromBranchName & " To " & ToBranchCode & " " & ToBranchName
                        End If
                        sSql = sSql & "  And (ISNULL(a.MemberType ,0))<>0  "

                        If DBType = ENUMClass.DataBaseTypeEnum.ORACLE Then
                            ExecuteQuery(sSql, True, 180)
                        Else
                            ExecuteQuery(sSql, False, 180)
                        End If

                        ' Keeps, for each customer code, the rows whose OpeningDate equals that
                        ' code's latest OpeningDate.
                        sSql = "select * from " & TmptableName & "  t,(select code,max(openingdate) as openingdate from " & TmptableName & "  group by code) b where t.code =b.code and t.openingdate =b.openingdate "
                    End If
                Else

                    ' Single-query path. It starts from accounts, so every account in range yields
                    ' a row, with the surety and customer joins optional. The share-type test
                    ' again sits in the join conditions. LoginBranch here carries Branchid. Both
                    ' raw member types are also selected so the final filter can test either one.
                    sSql = " SELECT c1.Membertype,c.Membertype,C.IsMember,A.OpeningDate,  A.BranchCode, A.Acno, A.Actype,   A.BaseType, A.CustomerNumber, A.Name,  " & _
                          " A.OpeningDate, A.Status, A.OpeningBalance, A.ClosingDate,    " & GetIsNullForSQL() & "(C.Name, c1.Name) AS CustName, " & _
                          GetIsNullForSQL() & "(C.Code, c1.code) as Code,  " & _
                          " " & GetIsNullForSQL() & "(C.TotalValueOfShares, C1.TotalValueOfShares) AS TotalValueOfShares,  " & _
                          GetIsNullForSQL() & "(C.NoofShares, 0) AS NoofShares,   " & _
                          " " & GetIsNullForSQL() & "(C.Membertype, c1.MemberType) AS MemberType,   " & _
                          " (select sum(Amount) from LimitAccount where acno = a.acno and " & GetIsNullForSQL() & "(status,0) <> 9 and  " & _
                          " " & GetIsNullForSQL() & "(todatint,0)=0) as LimitAmount, AT.AlphaCode AS ACTypeName, BM.Name AS BranchName, " & Branchid & "  " & _
                          " as LoginBranch,  1 as AcStatusType  ,c.MemberNo, " & _
                          " Case When C.Code <> A.CustomerNumber And IsNull(C.Code,0) <> 0 Then 'Nominal' Else 'Borrower' End As MemberTypeDesc " & _
                          " from accounts a " & _
                          " left outer join suretyaccount s on s.acno = a.acno  " & _
                          " left outer join suretymaster sm on (s.suretycode = sm.auto)  and sm.branchcode = s.branchcode   " & _
                          " left outer join customer c  on sm.custno = c.code " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C.Membertype, 0)=" & sharetype & "  ", "") & " " & _
                          " left outer join customer c1  on a.CustomerNumber = c1.code and a.BranchCode = c1.branchcode " & IIf(sharetype <> 3, " and " & GetIsNullForSQL() & "(C1.Membertype, 0)=" & sharetype & "  ", "") & " , " & _
                          " accounttype at,BranchMAster bm   " & _
                          " where at.code = a.actype and at.currencycode = a.currencycode  " & _
                          " and bm.code = a.branchcode  "

                    ' Value 1, and any value other than 2, filters by account-number and
                    ' account-type ranges. Value 2 filters by the customer-number range and base
                    ' types 4 and 5.
                    If iAccountCustomer = 1 Then
                        sSql = sSql & " and a.acno between " & fromacno & " and " & toacno & " "
                        sSql = sSql & " and a.actype between " & FromAcType & " and " & ToAcType & " "
                        mintAcctType = 1
                    ElseIf iAccountCustomer = 2 Then
                        sSql = sSql & " and A.CustomerNumber Between " & sCustomerNo & " and " & eCustomerNo & " "
                        sSql = sSql & " and a.basetype in(4,5) "
                        mintAcctType = 2
                    Else
                        sSql = sSql & " and a.acno between " & fromacno & " and " & toacno & " "
                        sSql = sSql & " and a.actype between " & FromAcType & " and " & ToAcType & " "
                        mintAcctType = 1

                    End If

                    ' acStatus 2 adds no status filter. acStatus 9 requires status exactly 9. Any
                    ' other value accepts that status, or status 9 with a ClosingDate after
                    ' pFromOpenDate. For example, acStatus 1 with a start date of 1-Apr keeps an
                    ' account at status 9 closed on 15-Apr.
                    If acStatus <> 2 Then
                        sWhere = sSql & "  and "
                        sSql = sWhere & IIf(acStatus = 9, " " & GetIsNullForSQL() & " (A.Status,0)=" & acStatus & "", " (a.status = " & acStatus & " or (a.closingdate > '" & GetDateStringForSQL(CDate(pFromOpenDate), False) & "' and a.status = 9)) ")
                    End If

                    ' Date filtering applies only when both dates are supplied.
                    If Not pFromOpenDate Is Nothing And Not pToOpenDate Is Nothing Then
                        ' For status 1, the account must also open on the earliest opening date
                        ' among the surety customer's linked accounts or the holder's own base
                        ' type 4/5 accounts whose status is not 9.
                        If acStatus = 1 Then
                            sSql = sSql & " and a.Openingdate BETWEEN '" & GetDateStringForSQL(CDate(pFromOpenDate), False) & "' AND '" & GetDateStringForSQL(CDate(pToOpenDate), False) & "'"
                            sSql = sSql & " and a.OpeningDate  in ((select min(a1.openingdate) as openingdate    from suretymaster sm,suretyaccount sa,accounts a1   where   (sa.suretycode = sm.auto)  and sm.branchcode = sa.branchcode  and sa.acno = a1.acno   and sm.CustNo = c.code)  union all  (select min(a2.openingdate) as openingdate from accounts a2 where a2.CustomerNumber = a.CustomerNumber and a2.status <> 9  and a2.basetype in (4,5) )) "
                            mstrParameter = mstrParameter & " From Opening Date " & CDate(pFromOpenDate).ToString("dd-MMM-yyyy", usCulture) & " To " & CDate(pToOpenDate).ToString("dd-MMM-yyyy", usCulture)
                        ElseIf acStatus = 9 Then
                            sSql = sSql & " and " & GetIsNullForSQL() & "(a.status,0) = 9 and a.ClosingDate BETWEEN '" & GetDateStringForSQL(CDate(pFromOpenDate), False) & "' AND '" & GetDateStringForSQL(CDate(pToOpenDate), False) & "'"
                            sSql = sSql & " and (select  sum(a.Noac) from (select count(*) as NoAc from accounts a2 where a2.CustomerNumber = c1.code and a2.status <>9  and a2.basetype in (4,5)  union all  select count(*) as NoAc  from suretymaster sm,suretyaccount sa,accounts a1   where   (sa.suretycode = sm.auto)  and sm.branchcode = sa.branchcode  and sa.acno = a1.acno   and sm.CustNo = c.code and a1.status <>9 ) a )= 0 "
                            mstrParameter = mstrParameter & " From Closing Date " & CDate(pFromOpenDate).ToString("dd-MMM-yyyy", usCulture) & " To " & CDate(pToOpenDate).ToString("dd-MMM-yyyy", usCulture)
                        Else
                            mstrParameter = mstrParameter & " From Opening Date " & CDate(pFromOpenDate).ToString("dd-MMM-yyyy", usCulture) & " To " & CDate(pToOpenDate).ToString("dd-MMM-yyyy", usCulture)
                        End If

                    End If

                    If Branchid <> HOBRANCHCODE Then
                        sSql = sSql & " and a.branchcode= " & Branchid & " "
                        mstrParameter = mstrParameter & " For Branch " & Branchid & " " & gBranchName
                    Else
                        sSql = sSql & " and a.branchcode between  " & FromBranchCode & " and " & ToBranchCode & " "
                        mstrParameter = mstrParameter & " From Branch " & FromBranchCode & " " & FromBranchName & " To " & ToBranchCode & " " & ToBranchName
                    End If
                    ' A row survives when either the surety customer or the account holder has a
                    ' non-zero member type.
                    sSql = sSql & " And (" & GetIsNullForSQL() & "(C.MemberType ,0)<>0 Or " & GetIsNullForSQL() & "(C1.MemberType ,0)<>0 )"

                End If
                ' Fills the header text object Text14 in PageHeaderArea1 with the accumulated
                ' filter description, plus the account-type, account-number, status and share-type
                ' labels and the working date.
                Dim obj As CrystalDecisions.CrystalReports.Engine.TextObject = objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                obj.Text = "Nominal Share Register " & mstrParameter & " From A/C Type " & FromAcType & " " & FromAcTypeNm & " To " & ToAcType & " " & ToACtypeName & " From A/C No " & fromacno & " To " & toacno & "   For  " & acstatusNM & "  For  " & Sharetypenm & " As On Date " & mworkingdate
            Else
                ' Returns Nothing without touching blnData; the caller tells this case apart
                ' through strErr.
                strErr = "Report File record does not exists. Code: " & 9137
                Return Nothing
            End If

            ' Logs the final SQL under the method name before running it.
            AddToLog(mstrMethodName, sSql)
            rsData = OpenDataTable(sSql, "", True)
            ' An empty result sets blnData to False and returns Nothing; the Finally block still
            ' drops the temporary table.
            If rsData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Binds the DataTable to the report's first table, so the selected column names must
            ' match the fields that table expects.
            objCallRpt.m_Report.Database.Tables(0).SetDataSource(rsData)
            ' These header and formula assignments run in their own Try with an empty Catch, so a
            ' layout without text13, text16 or the Customer formula still returns a populated
            ' report.
            Try
                CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                ' The formula receives a quoted string literal, for example '2' for customer-range
                ' selection or '0' on the temporary-table path.
                objCallRpt.m_Report.DataDefinition.FormulaFields("Customer").Text = "'" & mintAcctType & "'"

            Catch ex As Exception

            End Try
            blnData = True

            Return objCallRpt.m_Report
        Catch ex As Exception
            ' Wraps any failure through LANVOVEXError with the method and module names and
            ' rethrows the result.
            Throw LANVOVEXError(ex, mstrMethodName, g_modName, True)
        Finally
            ' Runs on every exit, including success. This is possible because the rows were
            ' already copied into rsData before the table is dropped.
            DropTableExist(TmptableName, True)
        End Try

    End Function

End Class
