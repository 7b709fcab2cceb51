' Builds the data sets behind several banking reports and notices: ICC advice rows matched to
' their vouchers, security data for maturing securities, accounts with documents still not
' received, overdue accounts for notices, and a check on account types. Each method assembles one
' SQL string from its arguments, choosing Oracle or SQL Server syntax from the inherited DBType
' where the dialects differ. The string goes to OpenDataTable, and any exception is rethrown
' through LANVOVEXError with the method's name and gModuleName. The methods share no state beyond
' the inherited helpers, so they can be called in any order.
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic

Imports Solroza.Banking.CBS.Enums
Imports Functions

Partial Public Class dPRTProcess
    Inherits clsCommon
    ''' <summary>
    ''' Returns the authorised ICC receipts for one receive date, limited to a batch or ICC number
    ''' range. Each row carries the ICC and receipt columns, the drawee account name when the drawee
    ''' is on the own branch, and the cheque number of the matching voucher, or 0 when none matches.
    ''' </summary>
    Public Function GetDataForICCAdvice(ByVal mAdviceDate As Object, ByVal mStartBatchNo As Integer, ByVal mEndBatchNo As Integer, ByVal mIsFromDaily As Boolean, Optional ByVal iBatchICC As Short = 0) As DataTable
        Try
            Dim sqlString As String = ""
            Dim SqlStr As String = ""
            Dim mTableName As String
            ' Daily runs read Dailytransactions. Otherwise the month table for the advice date
            ' comes from GetTrnMonthTableName, so the voucher join searches the period that holds
            ' that date.
            If mIsFromDaily = True Then
                mTableName = "Dailytransactions"
            Else
                mTableName = GetTrnMonthTableName(CDate(mAdviceDate), True)
            End If

            ' The two numbers are a batch range unless iBatchICC is 2, which makes them an ICC
            ' number range. For example, iBatchICC = 2 with 100 and 105 gives " b.ICCNo Between
            ' 100 And 105", and both ends are inclusive.
            If iBatchICC = 1 Then
                SqlStr = " b.BatchNo Between " & CStr(mStartBatchNo) & " And " & CStr(mEndBatchNo)
            ElseIf iBatchICC = 2 Then
                SqlStr = " b.ICCNo Between " & CStr(mStartBatchNo) & " And " & CStr(mEndBatchNo)
            Else
                SqlStr = " b.BatchNo Between " & CStr(mStartBatchNo) & " And " & CStr(mEndBatchNo)
            End If
            ' Oracle form: NVL, instr, substr, length and varchar2 stand in for the SQL Server
            ' functions in the other branch.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' A voucher matches when it posts to the receipt's GL account as voucher type 2 on
                ' the receive date, with status 0 and authorised. Its particulars must also name
                ' the ICC: the text after the first ':' is trimmed, and the ICC number must equal
                ' either its first word or the whole remainder. For example, "ICC: 123 abc" leaves
                ' "123 abc", whose first word "123" matches ICC 123. With no ':' the search
                ' returns 0, so the whole particulars text is used.
                sqlString = "Select case when draweeonownbranch =1 then (select name from accounts where acno = a.accountnumber) else '' end debitBankName,NVL(d.chequenumber,0) as InstrumentNumber , " &
                         "a.*, b.* " &
                         "from icc a, iccreceive b  " &
                         " left outer join " & mTableName & " d on b.glaccount = d.acno and vouchertype = 2  " &
                         " and ((cast(iccno as varchar2(20))= substr(ltrim(rtrim(substr(d.particulars, instr(d.particulars,':') + 1,  " &
                         " length(d.particulars)))),1,instr(ltrim(rtrim(substr(d.particulars, instr(d.particulars,':')+1,  " &
                         " length(d.particulars)))),' ')-1) or cast(iccno as varchar(20))= ltrim(rtrim(substr(d.particulars, instr( " &
                         " d.particulars,':')+1, length(d.particulars)))))) and trndate = receivedate " &
                         "and d.status = 0  " &
                         " and authorised = 1 where a.iccnumber=b.iccno  " &
                         " and a.iccyear=b.billyear and a.icctype=b.billtype  " &
                         " and b.receivedate='" & GetDateStringForSQL(CDate(mAdviceDate), False) & "' And  " & SqlStr & " and b.receiveauthorised=1 order by b.batchno " &
                        " "
            Else
                ' SQL Server form of the same query, using isnull, charindex, substring and len.
                sqlString = "Select case when draweeonownbranch =1 then (select name from accounts where acno = a.accountnumber) else '' end debitBankName,isnull(d.chequenumber,0) as InstrumentNumber , " &
                         "a.*, b.* " &
                         "from icc a, iccreceive b  " &
                         " left outer join " & mTableName & " d on b.glaccount = d.acno and vouchertype = 2  " &
                         " and ((cast(iccno as varchar(20))= substring(ltrim(rtrim(substring(d.particulars, charindex(':',d.particulars) + 1,  " &
                         " len(d.particulars)))),1,charindex(' ',ltrim(rtrim(substring(d.particulars, charindex(':',d.particulars)+1,  " &
                         " len(d.particulars)))))) or cast(iccno as varchar(20))= ltrim(rtrim(substring(d.particulars, charindex(':', " &
                         " d.particulars)+1, len(d.particulars)))))) and trndate = receivedate " &
                         "and d.status = 0  " &
                         " and authorised = 1 where a.iccnumber=b.iccno  " &
                         " and a.iccyear=b.billyear and a.icctype=b.billtype  " &
                         " and b.receivedate='" & GetDateStringForSQL(CDate(mAdviceDate), False) & "' And  " & SqlStr & " and b.receiveauthorised=1 order by b.batchno" &
                        " "
            End If

            ' The result is assigned to the function name, so the table from OpenDataTable is
            ' returned as is, empty or not.
            GetDataForICCAdvice = OpenDataTable(sqlString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetDataForICCAdvice", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns security data rows whose account's customer code falls in the given range and whose
    ''' ValueD falls between the two dates. Deleted rows (status 9) are left out. If no rows come
    ''' back, the method returns Nothing.
    ''' </summary>
    Public Function GetKVPLICMatureData(ByVal SNCode As String, ByVal fromCustNo As Double, _
                                    ByVal ToCustNo As Double, Optional ByVal FromDate As Date = Nothing, _
                                    Optional ByVal ToDate As Date = Nothing) As DataTable
        Dim NotNullString As String = ""
        Dim sqlString As String = ""
        Dim dt As DataTable = Nothing
        Try
            ' SNCode is a String compared with numbers, so VB converts it before comparing. "1"
            ' keeps only field 7 and "2" only field 10; any other code adds no field filter and
            ' returns every field of each security.
            If SNCode = 1 Then
                NotNullString = " and sd.FieldNumber=7"
            End If
            If SNCode = 2 Then
                NotNullString = " and sd.FieldNumber=10"
            End If
            ' Null customer numbers and codes are read as 0 on both sides of the join. Dates that
            ' are left out take Date's default value and are still written into the BETWEEN. The
            ' customer numbers are put into the text exactly as the Doubles format.
            sqlString = "select sd.* from securityData sd ,Accounts a ,Customer c where " & GetIsNullForSQL() & "(a.CustomerNumber,0) = " & GetIsNullForSQL() & "(c.Code,0) and " & GetIsNullForSQL() & "  (sd.status,0) <> 9 " & NotNullString & " and c.Code between " & fromCustNo & " and " & ToCustNo & " and SD.ValueD between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and sd.acno = a.acno and " & GetIsNullForSQL() & " (a.status,0) <>9 Order By SD.acno"
            dt = OpenDataTable(sqlString, "SecurityData", True)
            ' An empty result returns Nothing instead of an empty table, so callers must test for
            ' Nothing before reading rows.
            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return Nothing
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKVPLICMatureData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every security field row for one account and serial number. Each row also carries
    ''' the account name, the customer number, a single combined residential address, the city and
    ''' both phones. Deleted securities, accounts and customers (status 9) are left out.
    ''' </summary>
    Public Function getKVPLICMatureACData(ByVal acno As Long, ByVal SeriaLNo As Long) As DataTable
        Dim SqlStr As String = ""
        Try

            ' Oracle joins the three address lines with ||; the nulls become '' first, so a
            ' missing line drops out instead of nulling the whole address. The lines are joined
            ' with no separator.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SqlStr = " select A.Acno,A.Name,A.Customernumber," & GetIsNullForSQL() & "(C.ResAddress1,'') || '' || " & GetIsNullForSQL() & "(C.ResAddress2,'') || " & GetIsNullForSQL() & "(C.ResAddress3,'') Address, C.ResCity,ResPhone1,ResPhone2 ,FieldNumber,Caption,ValueV,ValueN,ValueD " & _
                    " from securitydata SD,accounts a,Customer C  where SD.Acno = A.Acno and A.Customernumber = C.Code and " & _
                    " SD.Acno=" & acno & " and serialnumber=" & SeriaLNo & " and " & GetIsNullForSQL() & "(SD.status,0) <> 9 and " & GetIsNullForSQL() & "(A.status,0) <> 9 and " & GetIsNullForSQL() & "(C.status,0) <> 9 "
            Else
                ' SQL Server form with + concatenation. The isnull wrapping matters here because
                ' one null operand would turn the whole Address null.
                SqlStr = " select A.Acno,A.Name,A.Customernumber," & GetIsNullForSQL() & "(C.ResAddress1,'') + '' + " & GetIsNullForSQL() & "(C.ResAddress2,'')+ + " & GetIsNullForSQL() & "(C.ResAddress3,'') Address, C.ResCity,ResPhone1,ResPhone2 ,FieldNumber,Caption,ValueV,ValueN,ValueD " & _
                    " from securitydata SD,accounts a,Customer C  where SD.Acno = A.Acno and A.Customernumber = C.Code and " & _
                    " SD.Acno=" & acno & " and serialnumber=" & SeriaLNo & " and " & GetIsNullForSQL() & "(SD.status,0) <> 9 and " & GetIsNullForSQL() & "(A.status,0) <> 9 and " & GetIsNullForSQL() & "(C.status,0) <> 9 "

            End If
            ' Unlike GetKVPLICMatureData, an empty result comes back as an empty table, not
            ' Nothing.
            Return OpenDataTable(SqlStr, "", True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "getKVPLICMatureACData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists, for accounts in the given range, each required document whose receipt is not recorded
    ''' (DocRec = 'N'). Each row carries the account, its type and currency, the operator and
    ''' supervisor codes, and the customer's address.
    ''' </summary>
    Public Function getCustoDocNotReceived(ByVal mStAcNo As Long, ByVal mEnAcNo As Long) As DataTable
        Dim mSqlString As String = ""
        Try
            ' Part one covers accounts that already have rows in documentReceivemaster. The inner
            ' derived table expands each DocumentMasterMapping row's 20 document id columns (null
            ' read as 0) into the DocumentMaster entries required for a security nature. Each
            ' receive row is paired with the documents for its nature and marked 'Y' when a
            ' receipt exists for that account, document and nature, else 'N'. Only 'N' rows from
            ' live accounts survive the outer filter.
            mSqlString = "select a.acno, c.name,b.description, d.alphacode as opr, e.alphacode as spr,at.AlphaCode,at.CurrencyCode, " & _
                         " a.LimitNo,a.SecurityNature  , a.Docrec,ResAddress1,ResAddress2,ResAddress3,ResCity,ResPin from" & _
                         " (Select distinct a.Auto as DocumentCode, " & _
                         " A.Description, " & _
                         " d.LimitNo, d.SecurityNature , D.Acno , " & _
                         " Case When " & GetIsNullForSQL() & "((Select distinct dr.DocumentCode from documentReceivemaster " & _
                         " dr where dr.acno = d.acno and dr.documentcode= A.Auto and dr.securitynature = d.Securitynature),0) = 0 then 'N' else 'Y' " & _
                         " end as DocRec from documentReceivemaster d ,(Select M.Auto, D.SecurityNature, M.Description " & _
                         " from DocumentMasterMapping D, DocumentMaster M where " & _
                         " M.Auto in (" & GetIsNullForSQL() & "(Document1Id,0), " & _
                         " " & GetIsNullForSQL() & "(Document2Id,0), " & GetIsNullForSQL() & "(Document3Id,0)," & _
                         " " & GetIsNullForSQL() & "(Document4Id,0), " & GetIsNullForSQL() & "(Document5Id,0), " & _
                         " " & GetIsNullForSQL() & "(Document6Id,0), " & GetIsNullForSQL() & "(Document7Id,0)," & _
                         " " & GetIsNullForSQL() & "(Document8Id,0) , " & GetIsNullForSQL() & "(Document9Id,0) , " & _
                         " " & GetIsNullForSQL() & "(Document10Id,0)," & GetIsNullForSQL() & "(Document11Id,0)," & _
                         GetIsNullForSQL() & "(Document12Id,0), " & GetIsNullForSQL() & "(Document13Id,0) , " & _
                         " " & GetIsNullForSQL() & "(Document14Id,0) , " & GetIsNullForSQL() & "(Document15Id,0)," & _
                         " " & GetIsNullForSQL() & "(Document16Id,0), " & GetIsNullForSQL() & "(Document17Id,0), " & _
                         " " & GetIsNullForSQL() & "(Document18Id,0) , " & GetIsNullForSQL() & "(Document19Id,0) ," & _
                         " " & GetIsNullForSQL() & "(Document20Id,0) )) a" & _
                         " where d.sECURITYNATURE =  a.SecurityNature" & _
                         " And D.Acno between " & mStAcNo & " And " & mEnAcNo & ") a,documentmaster b,accounts c, " & _
                         " users d, users e,AccountType at,Customer CM" & _
                         " Where a.documentcode = b.Auto" & _
                         " And a.acno = c.acno" & _
                         " And at.code = c.Actype " & _
                         " And at.CurrencyCode = c.CurrencyCode" & _
                         " and c.operator = d.code" & _
                         " and c.supervisor = e.code" & _
                         " and c.customernumber = cm.code" & _
                         " and a.Docrec = 'N'" & _
                         " and a.acno between " & mStAcNo & " and " & mEnAcNo & _
                         " and " & GetIsNullForSQL() & "(c.status,0) <> 9  "
            ' Part two covers accounts with no documentReceivemaster row at all. It takes the
            ' required documents from the security codes of the account's live limitaccount rows,
            ' and reports LimitNo as 0. Any account whose securities map to no document drops out,
            ' because the WHERE still requires a.documentcode = b.Auto. Union All keeps
            ' duplicates, so the two parts are not merged.
            mSqlString = mSqlString & _
                         " Union All select a.acno, c.name,b.description, d.alphacode as opr, e.alphacode as spr,at.AlphaCode,at.CurrencyCode, " & _
                         " 0  as LimitNo,a.SecurityNature  , a.Docrec,ResAddress1,ResAddress2,ResAddress3,ResCity,ResPin  " & _
                         " from accounts c " & _
                         " left outer join " & _
                         " (Select distinct a.Auto as DocumentCode, " & _
                         " A.Description,a.SecurityNature, ac.Acno ,   " & _
                         " Case When " & GetIsNullForSQL() & "((Select distinct dr.DocumentCode from documentReceivemaster  " & _
                         " dr where dr.acno = ac.acno and dr.documentcode= A.Auto and dr.securitynature = a.Securitynature),0) = 0 then 'N' else 'Y'   " & _
                         " end as DocRec from accounts ac  " & _
                         " left outer join " & _
                         " (Select M.Auto, D.SecurityNature, M.Description " & _
                         " from DocumentMasterMapping D, DocumentMaster M   " & _
                         " where " & _
                         " M.Auto in (" & GetIsNullForSQL() & "(Document1Id,0), " & _
                         " " & GetIsNullForSQL() & "(Document2Id,0), " & GetIsNullForSQL() & "(Document3Id,0),  " & _
                         " " & GetIsNullForSQL() & "(Document4Id,0), " & GetIsNullForSQL() & "(Document5Id,0), " & _
                         " " & GetIsNullForSQL() & "(Document6Id,0), " & GetIsNullForSQL() & "(Document7Id,0),  " & _
                         " " & GetIsNullForSQL() & "(Document8Id,0) , " & GetIsNullForSQL() & "(Document9Id,0) ," & _
                         " " & GetIsNullForSQL() & "(Document10Id,0)," & GetIsNullForSQL() & "(Document11Id,0), " & _
                         " " & GetIsNullForSQL() & "(Document12Id,0), " & GetIsNullForSQL() & "(Document13Id,0) ," & _
                         " " & GetIsNullForSQL() & "(Document14Id,0) , " & GetIsNullForSQL() & "(Document15Id,0),  " & _
                         " " & GetIsNullForSQL() & "(Document16Id,0), " & GetIsNullForSQL() & "(Document17Id,0)," & _
                         " " & GetIsNullForSQL() & "(Document18Id,0) , " & GetIsNullForSQL() & "(Document19Id,0) ,  " & _
                         " " & GetIsNullForSQL() & "(Document20Id,0) )) a on a.SecurityNature " & _
                         " in (select securitycode from limitaccount where acno = ac.Acno and " & GetIsNullForSQL() & "(status,0)<>9)" & _
                         " where ac.Acno between " & mStAcNo & " and " & mEnAcNo & " and " & GetIsNullForSQL() & "(ac.Status,0) <> 9" & _
                         " and ac.Acno not in (select acno from documentReceivemaster where acno between" & _
                         "  " & mStAcNo & " and " & mEnAcNo & " ) )" & _
                         " a on a.acno = c.acno , documentmaster b,users d, users e,AccountType at,Customer CM " & _
                         " Where a.documentcode = b.Auto" & _
                         " And at.code = c.Actype" & _
                         " And at.CurrencyCode = c.CurrencyCode " & _
                         " and c.operator = d.code and c.supervisor = e.code" & _
                         " and c.customernumber = cm.code" & _
                         " and a.Docrec = 'N'  " & _
                         " and c.acno between " & mStAcNo & " and " & mEnAcNo & " " & _
                         " and " & GetIsNullForSQL() & "(c.status,0) <> 9 "
            ' The sort is on the union's acno column: Oracle orders by the plain name, SQL Server
            ' by the name qualified as in the first select.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mSqlString = mSqlString & " order by acno "
            Else
                mSqlString = mSqlString & " order by a.acno "
            End If

            getCustoDocNotReceived = OpenDataTable(mSqlString, "", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "getCustoDocNotReceived", gModuleName, True)
        End Try


    End Function

    ''' <summary>
    ''' Returns accounts in the given range whose npacode marks them for notice, with the borrower's
    ''' and every surety's name and address. Base type 5 reads loan details; other base types
    ''' aggregate limit accounts. Returns Nothing when nothing matches.
    ''' </summary>
    Public Function GETNpaAccountForNotice(ByVal fromACNo As Double, ByVal ToAcNo As Double, ByVal mBaseType As Short, ByVal mWorkingDate As Date, Optional ByVal FromDate As Date = Nothing, _
                                 Optional ByVal ToDate As Date = Nothing, Optional ByVal fromHealthCode As Integer = 0, _
                                 Optional ByVal toHealthCode As Integer = 0, Optional ByVal mWithSuitAcList As Boolean = True, Optional ByVal bankNature As EnumClass.BankNatureEnum = EnumClass.BankNatureEnum.Generic) As DataTable
        Dim SqlStr As String = ""
        Dim str As String = ""
        Dim dt As DataTable = Nothing
        Dim WhereStr As String = ""
        Dim WhereStr1 As String = ""

        Try
            ' Without the suit list, Accountcodes is left-joined and accounts with Health 6 are
            ' dropped. A missing Accountcodes row reads as 0 and is kept. WhereStr holds a join
            ' clause and WhereStr1 the matching condition.
            If Not mWithSuitAcList Then
                WhereStr = " left outer join Accountcodes AC on A.AcNo = AC.acno "

                WhereStr1 = " and " & GetIsNullForSQL() & "(AC.Health,0) <> 6 "
            End If

            ' Base type 5 is answered from loandetails and the repayment schedule. Any other
            ' mBaseType goes to the limit-account branch, which uses the value in its own filter.
            If mBaseType = 5 Then
                ' Only SQL Server and Oracle build the localName column; any other DBType leaves
                ' str empty and the column out.
                Select Case DBType
                    Case EnumClass.DataBaseTypeEnum.SqlServer
                        str = " ,isnull(cm.firstnamelocal,'') + ' ' + isnull(middlenamelocal,'') + ' ' + " & _
                                " isnull(lastnamelocal,'') localName "
                    Case EnumClass.DataBaseTypeEnum.Oracle
                        str = " ,nvl(cm.firstnamelocal,'') || ' ' || nvl(middlenamelocal,'') || ' ' || " & _
                                " nvl(lastnamelocal,'') localName "
                End Select

                ' OverDue comes from the loan's Overdue5 column. SanctionDate is the earliest
                ' sanction date among the account's non-deleted limit accounts.
                SqlStr = "select at.alphacode,at.code, c.code,A.acno,A.name,l.Principle,L.Overdue5 as OverDue, c.ResAddress1, c.ResAddress2, c.ResAddress3, c.ResCity, c.ResPin , " & _
                         "sa.acno as SAcno,sa.SuretyCode ,cs.Code as SCcode, cs.Name as SuretyName ,cs.ResAddress1 as SuretyAdd1,cs.ResAddress2 as SuretyAdd2,cs.ResAddress3 as SuretyAdd3 , " & _
                         " am.ClearBalance,am.InterestInd7,am.PenalInterestInd7, " & _
                         " cs.ResPin as SuretyResPin,cs.ResCity  as SuretyResCity, " & _
                         " (select MIN(sanctiondate) from LimitAccount where Acno = l.Acno and " & GetIsNullForSQL() & "(Status ,0) <>9 ) as SanctionDate "
                SqlStr = SqlStr & str

                ' Each surety of the loan produces its own row, so an account repeats once per
                ' surety, and once per disbursement schedule row. With no surety the surety
                ' columns are null. The schedule row picked is the one whose SerialNo equals
                ' Dueinstalment. InstallmentNo is paidinstalment + 1: for example, 4 paid gives
                ' installment 5.
                SqlStr = SqlStr & " ,DS.DisbDate,a.branchcode,l.firstinstdate" & _
                         ",l.instalmentamount,(l.paidinstalment+1) InstallmentNo,LS.InstalmentDate DueInstDate " & _
                         " from accounts a " & _
                         " inner join Customer c on a.CustomerNumber = c.Code " & _
                         " inner join customernames cm on c.code = cm.code " & _
                         " inner join accounttype  at on a.actype=at.code  " & _
                         " inner join accountmaster am on a.acno = am.acno " & _
                         " inner join loandetails L on a.Acno = l.Acno " & _
                         " left outer join SuretyAccount sa on Sa.auto > 0 and sa.Acno = l.Acno and " & GetIsNullForSQL() & "(sa.status,0) <> 9 " & _
                         " left outer join SuretyMaster s on s.auto = sa.SuretyCode  " & _
                         " left outer join customer cs on cs.code = s.CustNo " & _
                         WhereStr & _
                         " left outer join DisbursementSchedule DS on a.acno = DS.acno " & _
                         " left outer join LoanRepaymentsSchedule LS on a.acno = LS.acno and LS.SerialNo = L.Dueinstalment " & _
                         " where a.BaseType = 5 " & _
                         "And a.BranchCode = l.BranchCode And a.BranchCode = am.BranchCode " & _
                         " and " & GetIsNullForSQL() & "(a.Status,0) <> 9 and A.acno  between " & fromACNo & " and " & ToAcNo & WhereStr1

                ' For a cooperative society, only npacode 2 qualifies; for any other bank, every
                ' npacode above 1 does. For example, an account with npacode 3 is listed for a
                ' generic bank but not for a society.
                If getBankNature() = EnumClass.BankNatureEnum.CoopSociety Then
                    SqlStr = SqlStr & " And am.npacode = 2  "
                Else
                    SqlStr = SqlStr & " And am.npacode > 1  "
                End If

                SqlStr = SqlStr & "   order by a.acno "
            Else

                ' The la derived table sums, per account, the Amount of its limitaccount rows with
                ' limitnumber > 0 into limit. It also takes the earliest sanction and document
                ' renewal dates. Accounts without such rows still appear, with null limit columns.
                SqlStr = "select at.alphacode,at.code, c.code,a.acno,a.name,la.limit,la.overdue,la.SanctionDate,la.Docrenewaldate,  c.ResAddress1," & _
                         "c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin, " & _
                         " sa.acno as SAcno,sa.SuretyCode ,cs.Code as SCcode, cs.Name as SuretyName ,cs.ResAddress1 as SuretyAdd1," & _
                         "cs.ResAddress2 as SuretyAdd2,cs.ResAddress3 as SuretyAdd3 , " & _
                         " am.ClearBalance,am.InterestInd7,am.PenalInterestInd7,  cs.ResPin as SuretyResPin,cs.ResCity  as SuretyResCity " & _
                         " from accounts a" & _
                         "         left outer join (select l.acno,sum(l.Amount) as limit, MIN(l.sanctiondate) SanctionDate,min(DocRenewaldate) Docrenewaldate, " & _
                         " case "

                ' When the earliest renewal date is on or before the working date, the whole
                ' summed clear balance counts as overdue. Oracle gets the gap in days by
                ' subtracting dates; SQL Server uses DATEDIFF in days from the working date to the
                ' renewal date.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    SqlStr = SqlStr & "when  min(L.RenewalDate) - to_date('" & GetDateStringForSQL(mWorkingDate, False) & "')  <= 0 then  " & _
                                      " sum(am.clearbalance) " & _
                                      " when  min(L.RenewalDate) - to_date('" & GetDateStringForSQL(mWorkingDate, False) & "')  > 0 then  "
                Else
                    SqlStr = SqlStr & "when  DATEDIFF(DAY,'" & GetDateStringForSQL(mWorkingDate, False) & "',min(L.RenewalDate))  <= 0 then  " & _
                                      " sum(am.clearbalance) " & _
                                      " when  DATEDIFF(DAY,'" & GetDateStringForSQL(mWorkingDate, False) & "',min(L.RenewalDate))  > 0 then  "
                End If

                ' Before renewal, overdue is only the part of the balance above drawing power. For
                ' example, drawing power 100000 against a balance of -120000 gives 100000 - 120000
                ' = -20000, which is below zero, so overdue is 20000. A balance within the drawing
                ' power gives 0.
                SqlStr = SqlStr & "         case " & _
                                  "              when (sum(l.DrawingPower) - sum(abs(am.clearbalance))) < 0 then " & _
                                  "                 -(sum(l.DrawingPower) - sum(abs(am.clearbalance))) " & _
                                  "        else " & _
                                  "                0 " & _
                                  "        End " & _
                                  " else " & _
                                  "         0 " & _
                                  " end as overdue from limitaccount l  " & _
                                  " inner join AccountMaster am  on l.AcNo = am.Acno" & _
                                  " where l.Branchcode = am.branchcode and l.limitnumber > 0 " & _
                                  " group by l.acno ) la on a.acno = la.acno " & _
                                  " left outer join SuretyAccount sa on sa.Auto > 0 and sa.Acno = la.Acno and " & GetIsNullForSQL() & "(sa.status,0) <> 9 " & _
                                  " left outer join SuretyMaster s on s.auto = sa.SuretyCode  " & _
                                  " left outer join customer cs on cs.code = s.CustNo " & _
                                  " inner join Customer c on a.CustomerNumber = c.Code " & _
                                  " inner join accounttype  at on a.actype=at.code  " & _
                                  WhereStr & " ,AccountMaster am " & _
                                  " where a.Acno = am.Acno And am.npacode > 1  " & _
                                  " and a.BranchCode = am.BranchCode  and " & GetIsNullForSQL() & "(a.Status,0) <> 9  " & _
                                  " and a.BaseType = " & mBaseType & " and a.Acno between " & fromACNo & " and  " & ToAcNo & WhereStr1 & " order by a.acno  "

            End If

            ' Both branches end here; an empty result returns Nothing, as in GetKVPLICMatureData.
            dt = OpenDataTable(SqlStr, "AccountMaster", True)

            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return Nothing
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GETNpaAccountForNotice", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' True when at least one AccountType row has this GL account number and a non-zero
    ''' SocOrMemType, so callers can tell society or member account types. A null GL number is read
    ''' as 0, so an AcCode of 0 also matches types with no GL account.
    ''' </summary>
    Public Function GetAccountTypeisSoc(ByVal AcCode As Long) As Boolean
        Dim dt As DataTable = Nothing
        Dim SqlStr As String = ""
        Try
            SqlStr = " SElect * from AccountType where ( " & GetIsNullForSQL() & "(GLAccountNumber,0) = " & AcCode & " )  and " & GetIsNullForSQL() & "(SocOrMemType,0) <> 0 "
            dt = OpenDataTable(SqlStr, "AccountType", True)
            If dt.Rows.Count <> 0 Then Return True Else Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountTypeisSoc", gModuleName, True)
        End Try
    End Function


End Class
