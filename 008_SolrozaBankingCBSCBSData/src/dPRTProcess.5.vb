' Builds SQL text for transaction advices and voucher printing and runs it through the inherited
' OpenDataTable and ExecuteQuery helpers. The two advice lookups each fetch one transaction by
' account number and auto number, together with customer, account type and transaction type
' details. getVoucherPrint builds a large filtered SELECT by appending conditions in a fixed
' order. When UpdateFlg is set, it turns the same filters into an UPDATE that sets PrintVoucher to
' 1. Row-limit syntax depends on DBType, the null-substitution function name comes from
' GetIsNullForSQL, and every error is wrapped by LANVOVEXError and rethrown.
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.BusinessObject

Partial Public Class dPRTProcess
    Inherits clsCommon

    ''' <summary>
    ''' Returns the DailyTransactions row for one account and auto number, joined to its account,
    ''' customer, account type and transaction type. Rows pass only when the type is below 26, the
    ''' transaction status is null or 0, and the account status (null read as 0) is not 9. Past-date
    ''' month tables are not consulted here.
    ''' </summary>
    Public Function GetGeneralAdviceAuto(ByRef StAcno As Double, ByRef auto_Renamed As Integer, ByRef WorkingDate As Object) As DataTable
        Dim SqlST As String

        Try
            SqlST = " select a.branchcode,m.auto,a.acno,c.name," & _
                    "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, " & _
                    "c.resPin,c.office,c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, " & _
                     " c.OffCity, c.OffPin, t.AlphaCode, t.AccountName ,tt.name as tname, " & _
                    " m.Auto, TrnDate, DepositNumber, m.Status, Type, CrDr, a.CurrencyCode, " & _
                    " Amount, Particulars, m.AcType, LedgerNumber, ChequeNumber, ChequeAlpha, " & _
                    " ChequeDate, PassingIndicator, LoanAdjIndicator, VoucherNumber, " & _
                    " VoucherTakenFrom , VoucherType, ScrollID, TokenID, m.AdviceFlag, EntryNode " & _
                    " from accounts a, customer c ,accounttype t,dailytransactions  m,TransactionType tt " & _
                    " Where m.Acno = a.Acno And a.CustomerNumber = c.Code And a.AcType = t.Code  and UPPER(a.currencycode) = UPPER(t.currencycode) " & _
                    " and m.type =tt.code and m.type < 26 and " & GetIsNullForSQL() & "(m.status,0) =0  and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno ="

            ' StAcno is a Double joined straight into the text, so the account number appears in
            ' its default string form, and the auto number follows as the last condition.
            SqlST = SqlST & StAcno & " and auto = " & auto_Renamed

            Return OpenDataTable(SqlST, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralAdviceAuto", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same lookup as GetGeneralAdviceAuto, plus the operator and supervisor alpha codes. The
    ''' account currency and the transaction currency are returned separately as AcCurrency and
    ''' TrCurrency. Region calendar dates are added when mShowSecondDate is set.
    ''' </summary>
    Public Function GetGeneralAdviceAutoNew(ByRef StAcno As Double, ByRef auto_Renamed As Integer, ByRef WorkingDate As Object, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim SqlST As String

        Try
            SqlST = "select a.branchcode,m.auto,a.acno,c.name," & _
                    "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, " & _
                    "c.resPin,c.office,c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, " & _
                     " c.OffCity, c.OffPin, t.AlphaCode, t.AccountName ,tt.name as tname, o.alphacode as opr, s.alphacode as spr, " & _
                    " m.Auto, TrnDate, DepositNumber, m.Status, Type, CrDr, a.CurrencyCode as AcCurrency, " & _
                    " Amount, Particulars, m.AcType, LedgerNumber, ChequeNumber, ChequeAlpha, " & _
                    " ChequeDate, PassingIndicator, LoanAdjIndicator, VoucherNumber, " & _
                    " VoucherTakenFrom , VoucherType, ScrollID, TokenID, m.AdviceFlag, m.EntryNode" & _
                    " , M.currencycode as TrCurrency "

            ' Each region date is a scalar subquery on RegionDateMst keyed by EnglishDate, so a
            ' date with no entry yields null rather than dropping the row.
            If mShowSecondDate Then
                SqlST = SqlST & " , (Select RegionDate From RegionDateMst Where EnglishDate = TrnDate ) as oTrnDate " & _
                " , (Select RegionDate From RegionDateMst Where EnglishDate = ChequeDate ) as oChequeDate "
            Else
                ' Empty-string columns keep the column set identical whether or not second dates
                ' are requested.
                SqlST = SqlST & " , '' as oTrnDate , '' as oChequeDate "
            End If

            ' users o is right outer joined to the transactions and s is left outer joined, so a
            ' transaction with no matching operator or supervisor still returns, with opr or spr
            ' null.
            SqlST = SqlST & " from accounts a, customer c ,accounttype t,users o right outer join dailytransactions  m " & _
                            " on  m.operator = o.code  left outer join users s on m.supervisor = s.code,TransactionType tt " & _
                            " Where m.Acno = a.Acno And a.CustomerNumber = c.Code And a.AcType = t.Code" & _
                            " and UPPER(a.currencycode) = UPPER(t.currencycode)  and m.type =tt.code and m.type < 26 and " & GetIsNullForSQL() & "(m.status,0) =0   " & _
                            " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno =" & StAcno & " and auto = " & auto_Renamed

            Return OpenDataTable(SqlST, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralAdviceAutoNew", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds the voucher-print query from range filters, or, with UpdateFlg, an UPDATE marking the
    ''' same vouchers printed and returning Nothing. Conditions are appended in a fixed order: the
    ''' voucher type, the auto list or range, transaction type and status, date, account status,
    ''' branch scope, account range, entry node, amount, scroll range, type ceiling, reprint,
    ''' system-generated and ICC. Each fragment relies on the one before ending correctly.
    ''' </summary>
    Public Function getVoucherPrint(ByVal Sbrcode As Integer, ByVal EBrcode As Integer, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal sRecno As Double, ByVal Erecno As Double, ByVal sTNo As Short, ByVal eTNo As Integer, ByVal TrTyp As Short, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal StDate As Object, ByVal sysInd As Boolean, ByVal RePrint As Boolean, ByVal WorkingDate As Object, ByVal UpdateFlg As Boolean, Optional ByRef pList As String = "", Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal AcClose As Boolean = False, Optional ByVal pInterBr As Integer = 0, Optional ByVal sScrollNo As Long = 0, Optional ByVal eScrollNo As Long = 0, Optional ByVal ATMVoucher As Integer = 0, Optional ByVal ForAdviceVoucher As Long = 0, Optional ByVal pPO_DD_All As Short = 0, Optional ByVal pOnlyICC As Boolean = False) As DataTable
        Dim SqlST, sTable As String
        Try
            ' A zero upper bound means no limit: it becomes a large ceiling. For example, sTNo=3
            ' with eTNo=0 filters EntryNode between 3 and 99999.
            If eTNo = 0 Then eTNo = 99999
            If Erecno = 0 Then Erecno = 99999
            If EBrcode = 0 Then EBrcode = 99999
            ' With EndAmt 0 the amount filter becomes StAmt to 9999999999999, so only the lower
            ' bound has effect.
            If EndAmt = 0 Then EndAmt = 9999999999999D
            If eScrollNo = 0 Then eScrollNo = 999999999

            sTable = "DailyTransactions"
            ' A StDate earlier than WorkingDate is read from the month table named by
            ' GetTrnMonthTableName; the working date and later use DailyTransactions. sTable
            ' serves as the m table, in the ATM subqueries and as the UPDATE target.
            If CDate(StDate) < CDate(WorkingDate) Then
                sTable = GetTrnMonthTableName(CDate(StDate), True)
            End If

            ' In ATM mode, when m.fundstrf is 1, the account number, name, alpha code and account
            ' name come from another row of sTable. That row must share the TDBatchNumber and
            ' trndate, have transactioncode equal to Sbrcode, and have crdr 3 when m.crdr is 1,
            ' otherwise 6. Rows with fundstrf other than 1 use their own account.
            If ATMVoucher = 1 Then
                ' Row-limited form using rownum = 1 and the null function from GetIsNullForSQL; it
                ' must return the same columns in the same order as the TOP 1 form below.
                If DBType = 2 Then
                    SqlST = " select " & ForAdviceVoucher & " as VoucherAdvice, 0 as autoid, " & _
                        " case when m.fundstrf=1 then (select  dr.acno from " & sTable & " dr " & _
                        " where rownum = 1 and dr.TDBatchNumber = m.TDBatchNumber " & _
                        "And dr.transactioncode = " & _
                        Sbrcode & " and m.authorised=1 and dr.trndate=m.trndate and " & GetIsNullForSQL() & "(m.status,0)=0 " & _
                        "and dr.crdr = case when m.crdr=1 then 3 else 6 end " & _
                        " ) else m.acno end as acno , " & _
                        " case when m.fundstrf=1 then (select  a1.name from " & sTable & " dr,accounts a1 " & _
                        " where rownum =1 and dr.Acno = a1.Acno and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0" & _
                        " And dr.transactioncode = " & _
                        Sbrcode & " and dr.TDBatchNumber = m.TDBatchNumber " & _
                        " and dr.trndate=m.trndate and dr.crdr = case when m.crdr=1 then 3 else 6 end) else a.name end as name, " & _
                        " case when m.fundstrf=1 then (select  t.AlphaCode from " & sTable & " dr,accounts a1,accounttype t " & _
                        " where rownum = 1 and dr.Acno = a1.Acno And a1.AcType = t.Code And UPPER(a1.currencycode) = UPPER(t.currencycode) " & _
                        "And m.authorised = 1 And " & GetIsNullForSQL() & "(m.status, 0) = 0 And dr.transactioncode = " & _
                        Sbrcode & " And dr.TDBatchNumber = m.TDBatchNumber " & _
                        " and dr.trndate=m.trndate and dr.crdr = case when m.crdr=1 then 3 else 6 end)" & _
                        " else t.AlphaCode end as AlphaCode, " & _
                        "case when m.fundstrf=1 then (select  t.accountname from " & sTable & " dr,accounts a1,accounttype t " & _
                        " where rownum =1 and dr.Acno = a1.Acno And a1.AcType = t.Code And UPPER(a1.currencycode) = UPPER(t.currencycode) " & _
                        "And m.authorised = 1 And " & GetIsNullForSQL() & "(m.status, 0) = 0 And dr.transactioncode = " & _
                        Sbrcode & " And dr.TDBatchNumber = m.TDBatchNumber " & _
                        " and dr.trndate=m.trndate and dr.crdr = case when m.crdr=1 then 3 else 6 end)" & _
                        " else t.AccountName end as AccountName,"
                ElseIf DBType = 1 Then
                    ' TOP 1 form of the same four lookups; each subquery picks one matching row
                    ' without an ORDER BY, so which row wins among several matches is unspecified.
                    SqlST = " select " & ForAdviceVoucher & " as VoucherAdvice, 0 as autoid, " & _
                        " case when m.fundstrf=1 then (select top 1 dr.acno from " & sTable & " dr " & _
                        " where dr.TDBatchNumber = m.TDBatchNumber " & _
                        "And dr.transactioncode = " & _
                        Sbrcode & " and m.authorised=1 and dr.trndate=m.trndate and " & GetIsNullForSQL() & "(m.status,0)=0 " & _
                        "and dr.crdr = case when m.crdr=1 then 3 else 6 end) else m.acno end as acno , " & _
                        " case when m.fundstrf=1 then (select top 1 a1.name from " & sTable & " dr,accounts a1 " & _
                        " where dr.Acno = a1.Acno and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0 " & _
                        "And dr.transactioncode = " & _
                        Sbrcode & " and dr.TDBatchNumber = m.TDBatchNumber " & _
                        " and dr.trndate=m.trndate and dr.crdr = case when m.crdr=1 then 3 else 6 end) else a.name end as name, " & _
                        " case when m.fundstrf=1 then (select top 1 t.AlphaCode from " & sTable & " dr,accounts a1,accounttype t " & _
                        " where dr.Acno = a1.Acno And a1.AcType = t.Code And UPPER(a1.currencycode) = UPPER(t.currencycode) " & _
                        "And m.authorised = 1 And " & GetIsNullForSQL() & "(m.status, 0) = 0 And dr.transactioncode = " & _
                        Sbrcode & " And dr.TDBatchNumber = m.TDBatchNumber " & _
                        " and dr.trndate=m.trndate and dr.crdr = case when m.crdr=1 then 3 else 6 end) else t.AlphaCode end as AlphaCode, " & _
                        "case when m.fundstrf=1 then (select top 1 t.accountname from " & sTable & " dr,accounts a1,accounttype t " & _
                        " where dr.Acno = a1.Acno And a1.AcType = t.Code And UPPER(a1.currencycode) = UPPER(t.currencycode) " & _
                        "And m.authorised = 1 And " & GetIsNullForSQL() & "(m.status, 0) = 0 And dr.transactioncode = " & _
                        Sbrcode & " And dr.TDBatchNumber = m.TDBatchNumber " & _
                        " and dr.trndate=m.trndate and dr.crdr = case when m.crdr=1 then 3 else 6 end) else t.AccountName end as AccountName,"
                End If
            Else
                ' For ordinary vouchers, the account and name depend on the TrnDividendDtl join.
                ' With no dividend row (autoid null), the GLAccountNumber of the account's type is
                ' used when that type has SocOrMemType set and basetype is not 1. With a dividend
                ' row, the MemberDividendGLAcNo of the society account's type is used. In both
                ' cases a.Acno and a.Name are the fallbacks.
                If DBType = 2 Then
                    SqlST = " Select " & ForAdviceVoucher & " as VoucherAdvice, trnd.autoid, " & _
     "(case when trnd.autoid is null then  " & GetIsNullForSQL() & "((Select p.GLAccountNumber  " & _
                            " from AccountType p,Accounts l " & _
                            " where rownum < 2 and l.AcType = p.Code and p.basetype <> 1 and l.Acno = a.Acno and l.AcType in (Select Code  " & _
                            " from AccountType where SocOrMemType is not null)),a.Acno) else " & _
                    "NVL((Select p.MemberDividendGLAcNo  " & _
                            " from AccountType p,Accounts l " & _
                            " where rownum < 2 and l.AcType = p.Code  and l.Acno = trnd.SocietyAcNo),a.Acno)  " & _
                                " end ) as acno , ( case when trnd.autoid is null then nvl((SElect o.Name from Accounts o where rownum < 2 and o.AcNo in  ( " & _
                                " Select p.GLAccountNumber from AccountType p,Accounts b where rownum < 2 and b.AcType = p.Code and p.basetype <> 1 and b.Acno =a.acno  " & _
                                 "and b.Actype in (Select Code from AccountType where SocOrMemType is not null) ) ),a.Name) else  " & _
                                "NVL((SElect o.Name from Accounts o where Rownum < 2 and o.AcNo in  ( Select p.MemberDividendGLAcNo " & _
                                " from AccountType p,Accounts b where RowNum < 2 and b.AcType = p.Code and b.Acno =trnd.SocietyAcNo) ),a.Name)   " & _
            "end )as name ,t.AlphaCode, t.AccountName , "
                Else
                    ' Any DBType other than 2 takes this TOP 1 form, which must stay
                    ' column-for-column equal to the rownum form above.
                    SqlST = " Select " & ForAdviceVoucher & " as VoucherAdvice, trnd.autoid, " & _
    "(case when trnd.autoid is null then  " & GetIsNullForSQL() & "((Select Top 1 p.GLAccountNumber  " & _
                           " from AccountType p,Accounts l " & _
                           " where(l.AcType = p.Code and p.basetype <> 1 )  and l.Acno = a.Acno and l.AcType in (Select Code  " & _
                           " from AccountType where SocOrMemType is not null)),a.Acno) else " & _
                   "isnull((Select Top 1 p.MemberDividendGLAcNo  " & _
                           " from AccountType p,Accounts l " & _
                           " where(l.AcType = p.Code) " & _
                           " and l.Acno = trnd.SocietyAcNo),a.Acno)  " & _
                               " end ) as acno , ( case when trnd.autoid is null then isnull((SElect top 1 o.Name from Accounts o where o.AcNo in  ( " & _
                               " Select Top 1 p.GLAccountNumber from AccountType p,Accounts b where b.AcType = p.Code and p.basetype <> 1 and b.Acno =a.acno  " & _
                                "and b.Actype in (Select Code from AccountType where SocOrMemType is not null) ) ),a.Name) else  " & _
                               "isnull((SElect top 1 o.Name from Accounts o where o.AcNo in  ( Select Top 1 p.MemberDividendGLAcNo " & _
                               " from AccountType p,Accounts b where b.AcType = p.Code and b.Acno =trnd.SocietyAcNo) ),a.Name)   " & _
           "end )as name ,t.AlphaCode, t.AccountName , "
                End If

            End If


            ' Columns shared by all modes; tname falls back to 'Supple' when no TransactionType
            ' row matched the left join, and a null Type is returned as 0.
            SqlST = SqlST & " a.branchcode, m.auto,  c.resaddress1, c.resaddress2,  c.resaddress3, C.rescity," & _
                            "c.resPin,c.office,c.OfficeAddress1 , c.OfficeAddress2,  c.OfficeAddress3,c.OffCity, c.OffPin,  " & _
                            "" & GetIsNullForSQL() & " (tt.name,'Supple') as tname,o.alphacode as opr,  s.alphacode as spr,m.Auto, " & _
                            "m.TrnDate,  DepositNumber, m.Status, " & GetIsNullForSQL() & "(Type,0) as Type , CrDr, a.CurrencyCode,  " & _
                            "m.Amount, m.Particulars, m.AcType, LedgerNumber, m.ChequeNumber, m.ChequeAlpha,  m.ChequeDate, " & _
                            "PassingIndicator, LoanAdjIndicator, m.VoucherNumber,  m.VoucherTakenFrom , m.VoucherType, " & _
                            "m.ScrollID, m.TokenID, m.AdviceFlag, m.EntryNode , rd.remmitername,rd.favouring ,rd.instrumentnumber as ddno , " & _
                            "rd.scheduletype,rd.schedulenumber,  lck.lockernumber ," & _
                            " lck.lockertype,lck.lockerrent,lck.duedate "

            ' oDueDate is looked up from the locker due date, which is null when the account has
            ' no lockeraccount row.
            If mShowSecondDate Then
                SqlST = SqlST & " , (Select RegionDate From RegionDateMSt where EnglishDate = m.trndate) as oTrnDate " & _
                " , (Select RegionDate From RegionDateMSt where EnglishDate = m.ChequeDate) as oChequeDate " & _
                " , (Select RegionDate From RegionDateMSt where EnglishDate = lck.duedate) as oDueDate "
            Else
                SqlST = SqlST & ", '' as oTrnDate, '' as oChequeDate, '' as oDueDate "
            End If

            ' tdbatchnumber and valuedate are always appended after the date columns, so column
            ' positions stay the same in both date modes.
            SqlST = SqlST & ", m.tdbatchnumber,m.valuedate "

            ' Advice vouchers add from- and to-branch names: BranchMaster frbr joins on
            ' m.TransactionCode and tobr on m.BranchCode. Both are inner joins, so a transaction
            ' without a matching branch code is dropped.
            If ForAdviceVoucher = 1 Then
                SqlST = SqlST & ", frbr.Name as FromBranchName,tobr.Name as ToBranchName "
                ' users o and s are inner joined here, so a row is returned only when both
                ' operator and supervisor codes exist in users; customer is left joined, so
                ' accounts without a customer still appear.
                SqlST = SqlST & " from accounts a LEFT OUTER JOIN customer c ON a.CustomerNumber=c.Code,accounttype t," & sTable & " m" & _
                                  " LEFT OUTER JOIN trnremitdetails rd ON m.auto=rd.auto and m.acno=rd.acno and m.trndate=rd.trndate" & _
                                  " LEFT OUTER JOIN lockeraccount lck ON m.acno = lck.acno " & _
                                  " Left Outer Join TrnDividendDtl trnd on (m.AcNo = trnd.dracno and m.tdbatchnumber = trnd.TDBatchNumber and M.ScrollID = trnd.ScrollId  )" & _
                                  " left Outer Join TransactionType tt on ( " & GetIsNullForSQL() & "(m.type,0)=tt.code) " & _
                                  "  , BranchMaster frbr , BranchMaster tobr   ,users o,users s " & _
                                  " Where m.TransactionCode = frbr.Code and m.BranchCode = tobr.Code and  m.Acno = a.Acno  And a.AcType = t.Code " & _
                                  " and UPPER(a.currencycode) = UPPER(t.currencycode)  and m.operator = o.code and m.supervisor = s.code and " & _
                                  " m.authorised=1 and "
            Else
                ' Same joins without the branch names; the text ends with "and ", so the next
                ' fragment must supply a complete condition.
                SqlST = SqlST & " from accounts a LEFT OUTER JOIN customer c ON a.CustomerNumber=c.Code,accounttype t," & sTable & " m" & _
                                  " LEFT OUTER JOIN trnremitdetails rd ON m.auto=rd.auto and m.acno=rd.acno and m.trndate=rd.trndate" & _
                                  " LEFT OUTER JOIN lockeraccount lck ON m.acno = lck.acno " & _
                                  " Left Outer Join TrnDividendDtl trnd on (m.AcNo = trnd.dracno and m.tdbatchnumber = trnd.TDBatchNumber and M.ScrollID = trnd.ScrollId  )" & _
                                  " left Outer join  TransactionType tt on (" & GetIsNullForSQL() & "(m.type,0)=tt.code) " & _
                                  " ,users o,users s  Where m.Acno = a.Acno  And a.AcType = t.Code  and UPPER(a.currencycode) = UPPER(t.currencycode) " & _
                                  " and  m.operator = o.code and m.supervisor = s.code and  m.authorised=1 and "
            End If

            ' pPO_DD_All maps 1 to vouchertype 3 and 2 to vouchertype 2; any other value adds no
            ' voucher type filter.
            If pPO_DD_All = 1 Then
                SqlST = SqlST & " m.vouchertype = " & 3 & " and "
            ElseIf pPO_DD_All = 2 Then
                SqlST = SqlST & " m.vouchertype = " & 2 & " and "
            End If

            If pList <> "" Then
                ' Only digits, dots, commas and whitespace are accepted, e.g. "12, 15,20" passes
                ' and "12-15" fails. The exception is raised inside the Try and leaves wrapped by
                ' LANVOVEXError.
                If Not System.Text.RegularExpressions.Regex.IsMatch(pList, "^[0-9.,\s]+$") Then
                    Throw New ArgumentException("Invalid voucher list.", "pList")
                End If

                ' A non-empty pList selects exact auto numbers and takes precedence over the
                ' sRecno–Erecno range.
                SqlST = SqlST & "  m.auto in ( " & pList & ") and "

                ' In update mode the select built so far, including joins, is thrown away and
                ' replaced by an UPDATE on sTable alone, with the voucher type filter re-added. Conditions
                ' added after this point that use a., t. or other aliases must stay off when
                ' UpdateFlg is set, as the a.status and BaseType filters below already do.
                If UpdateFlg Then
                    SqlST = " Update " & sTable & "  set m.PrintVoucher = 1 where  m.authorised=1 and " & _
                            " auto in ( " & pList & ") and "
                    ' Uses the same 1→3, 2→2 mapping as the select.
                    If pPO_DD_All = 1 Or pPO_DD_All = 2 Then SqlST = SqlST & " m.vouchertype = " & IIf(pPO_DD_All = 1, 3, 2) & " and "
                End If

            Else
                ' With an empty pList, the auto range applies; for example, sRecno=5 with Erecno=0
                ' (widened above) selects autos 5 through 99999.
                SqlST = SqlST & "  m.auto between " & sRecno & " and " & Erecno & "  and "

                If UpdateFlg Then
                    SqlST = " Update " & sTable & "  set m.PrintVoucher = 1 where " & _
                            " m.authorised=1 and auto between " & sRecno & " and " & _
                        Erecno & "  and "
                    If pPO_DD_All = 1 Or pPO_DD_All = 2 Then SqlST = SqlST & " m.vouchertype = " & IIf(pPO_DD_All = 1, 3, 2) & " and "
                End If

            End If
            ' Everything appended so far ends in "and ", so this block must add a full condition
            ' with no leading "and"; every later fragment begins with " and".
            If TrTyp > 0 Then
                'here if it s PaymentOrder then show Cancelled 
                If TrTyp = 30 Then
                    SqlST = SqlST & " " & GetIsNullForSQL() & "(m.status,0)=1 and m.Type=2"
                Else
                    SqlST = SqlST & " " & GetIsNullForSQL() & "(m.status,0)=0 and m.type=" & TrTyp
                End If
            ElseIf TrTyp = -1 Then
                ' TrTyp -1 selects status 0 rows with a null Type whose VoucherTakenFrom is 192.
                SqlST = SqlST & " m.status = 0 and m.Type is null  " & _
                    "and m.VoucherTakenFrom  = 192 "
            Else
                ' TrTyp 0, or any negative value other than -1, filters only on status 0; type
                ' limits are added further down.
                SqlST = SqlST & " m.status = 0 "
            End If

            ' The date test is an equality on StDate alone, so one call covers a single day.
            SqlST = SqlST & " and m.trndate ='" & GetDateStringForSQL(CDate(StDate), False) & "'"
            ' The account status filter uses alias a, which the UPDATE does not have, so it is
            ' skipped in update mode; InclClosedAccounts or AcClose also lift it.
            If Not (UpdateFlg Or InclClosedAccounts Or AcClose) Then
                SqlST = SqlST & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If
            ' pInterBr 0 with ATMVoucher other than 1 filters by branchcode range, and also
            ' requires FundsTrf 0 except for advice vouchers. pInterBr 0 with ATMVoucher 1 falls
            ' through to the final Else.
            If pInterBr = 0 And ATMVoucher <> 1 Then
                If ForAdviceVoucher <> 1 Then
                    SqlST = SqlST & " and " & GetIsNullForSQL() & "(m.FundsTrf,0) = 0 " & _
                    "and m.branchcode between " & Sbrcode & " and " & EBrcode
                Else
                    SqlST = SqlST & " and  m.branchcode between " & Sbrcode & " and " & EBrcode
                End If
            ElseIf pInterBr = 1 Then
                ' Inter-branch selections need TransactionCode and BranchCode to differ and
                ' exclude head-office accounts listed in branchhoaccounts. Mode 1 ranges over the
                ' originating TransactionCode; mode 2 ranges over BranchCode.
                SqlST = SqlST & " and  m.transactioncode <> m.branchcode and m.acno not in(select hoaccountnumber from branchhoaccounts) and (( m.TransactionCode between " & Sbrcode & " and " & EBrcode & " ))"
            ElseIf pInterBr = 2 Then
                SqlST = SqlST & " and  m.transactioncode <> m.branchcode and m.acno not in(select hoaccountnumber from branchhoaccounts) and (( m.branchcode between " & Sbrcode & " and " & EBrcode & " ))"
            Else
                ' Any other pInterBr value, or ATM mode with pInterBr 0, requires vouchertakenfrom
                ' 1008 (null read as 0), a TransactionCode range, and BranchCode equal to Sbrcode.
                SqlST = SqlST & " and " & GetIsNullForSQL() & "(m.vouchertakenfrom,0) = 1008 and (( m.TransactionCode between " & Sbrcode & " and " & EBrcode & " )) and m.branchcode = " & Sbrcode
            End If

            ' StAcno 0 means no account filter; EndAcno 0 turns the range into an open lower
            ' bound.
            If StAcno <> 0 Then
                If pInterBr = 0 And ATMVoucher <> 1 Then
                    SqlST = SqlST & " and m.acno " & IIf(EndAcno = 0, ">= " & StAcno, "between " & StAcno & " and " & EndAcno)
                Else
                    ' Outside the plain branch mode, the account number is narrowed to characters
                    ' 5–7 of its string form and compared to AcType. For example, StAcno
                    ' 1001002000123 gives "002", producing "m.AcType >= 002".
                    SqlST = SqlST & " and m.AcType " & IIf(EndAcno = 0, ">= " & Mid(StAcno, 5, 3), "between " & Mid(StAcno, 5, 3) & " and " & Mid(EndAcno, 5, 3))
                End If
            End If

            ' A null EntryNode counts as 0, so such rows pass only when sTNo is 0.
            SqlST = SqlST & " and " & GetIsNullForSQL() & "(m.EntryNode,0) between " & sTNo & " and " & eTNo & _
                " and m.amount between " & StAmt & " and " & EndAmt

            ' Scroll defaults give 0 to 999999999 when both are 0.
            SqlST = SqlST & " and m.scrollid between " & sScrollNo & " and " & eScrollNo


            ' The type ceiling mirrors the TrTyp choice above. When getBankNature() returns 10 and
            ' this is a select, BaseType 6 accounts may have Type up to 26 inclusive, while all
            ' others stay below 26.
            If TrTyp > 0 Then
                If getBankNature() = 10 And UpdateFlg = False Then
                    SqlST = SqlST & " and ((t.BaseType = 6 and m.Type <= 26 ) or (t.BaseType <> 6 and m.Type < 26 ) ) "
                Else
                    SqlST = SqlST & " and m.Type<26 "
                End If
            ElseIf TrTyp = -1 Then
                ' Repeats the TrTyp -1 restriction, this time with a null Type read as 0.
                SqlST = SqlST & " and " & GetIsNullForSQL() & "(m.type,0) = 0  and " & _
                    " m.VoucherTakenFrom  = 192 "
            Else
                If getBankNature() = 10 And UpdateFlg = False Then
                    ' With no type given, a row passes on its Type ceiling, or when Type is 45 or
                    ' 0 (null read as 0). The closing CASE then lets a null-type row through only
                    ' when VoucherTakenFrom is 192, while any typed row yields 192 and passes.
                    SqlST = SqlST & " and (((t.BaseType = 6 and " & GetIsNullForSQL() & "(m.Type,0) <= 26 ) or (t.BaseType <> 6 and " & GetIsNullForSQL() & "(m.Type,0) < 26 )) or " & GetIsNullForSQL() & "(m.type,0) = 45 or " & GetIsNullForSQL() & "(m.type,0) = 0) and (case when m.Type is null then m.VoucherTakenFrom  else 192 end) = 192 "
                Else
                    ' Update mode and other bank natures skip the BaseType test because it needs
                    ' alias t, keeping Type below 26 or equal to 45.
                    SqlST = SqlST & " and (" & GetIsNullForSQL() & "(m.Type,0)<26 or " & GetIsNullForSQL() & "(m.type,0) = 45) "
                End If
            End If
            ' Without RePrint, vouchers already marked by a previous update run (PrintVoucher 1)
            ' are excluded, and null counts as not printed.
            If RePrint = False Then
                SqlST = SqlST & " and " & GetIsNullForSQL() & "(m.PrintVoucher,0) <> 1 "
            End If

            ' The system-generated filter applies only to non-advice vouchers.
            If ForAdviceVoucher <> 1 Then
                If sysInd = True Then
                    SqlST = SqlST & " and m.SystemGenerated = 1 "
                End If
            End If

            If pOnlyICC Then
                SqlST = SqlST + " and m.vouchertakenfrom = " & 111
            End If
            If Not UpdateFlg Then
                ' Select mode orders by account number and passes an empty table name to
                ' OpenDataTable.
                Return OpenDataTable(SqlST & " order by a.acno", "", True)
            Else
                'Update
                SqlST = Replace(SqlST, "m.", " ")
                SqlST = Replace(SqlST, "M.", " ")
                ' Update mode returns Nothing, so callers that pass UpdateFlg must not use the
                ' result.
                Me.ExecuteQuery(SqlST, True, 180)
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getVoucherPrint", gModuleName, True)
        End Try
    End Function

End Class
