' Builds and runs the SQL for printing vouchers from a transaction table, either returning the
' printable rows or marking them as printed. getSIVoucherPrint first builds one filter fragment
' from the caller's ranges and switches, and keeps a copy of it for the update path. For the
' select, it wraps that fragment in a derived table of distinct (tdbatchnumber, scrollid) pairs.
' Every row of a matching batch is therefore returned, subject to the joins, with account,
' customer, remittance, locker and operator details. BuildNumericInList checks the caller's
' comma-separated record list before it is placed in either statement.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Globalization

Partial Public Class dPRTProcess
 Inherits clsCommon

 ''' <summary>
 ''' Returns the voucher rows when UpdateFlg is False. When UpdateFlg is True it instead sets
 ''' PrintVoucher = 1 on the filtered authorised rows, and the function result stays Nothing because
 ''' it is never assigned on that path.
 ''' </summary>
 Public Function getSIVoucherPrint(ByVal Sbrcode As Integer, ByVal EBrcode As Integer, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal sRecno As Double, ByVal Erecno As Double, ByVal sTNo As Short, ByVal eTNo As Integer, ByVal TrTyp As Short, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal StDate As Object, ByVal sysInd As Boolean, ByVal RePrint As Boolean, ByVal WorkingDate As Object, ByVal UpdateFlg As Boolean, Optional ByRef pList As String = "", Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal AcClose As Boolean = False, Optional ByVal pInterBr As Integer = 0, Optional ByVal sScrollNo As Long = 0, Optional ByVal eScrollNo As Long = 0, Optional ByVal ATMVoucher As Integer = 0, Optional ByVal ForAdviceVoucher As Long = 0, Optional ByVal pPO_DD_All As Short = 0) As DataTable
   Try
     Dim query As String
     Dim TableName As String
     query = ""

     ' A zero upper bound means no upper limit, so it is widened to a large value; for example
     ' Erecno 0 with sRecno 150 becomes auto between 150 and 99999.
     If eTNo = 0 Then eTNo = 99999
     If Erecno = 0 Then Erecno = 99999
     If EBrcode = 0 Then EBrcode = 99999
     If EndAmt = 0 Then EndAmt = 9999999999999
     If eScrollNo = 0 Then eScrollNo = 999999999

     ' Dates earlier than the working date are read from the table named by GetTrnMonthTableName
     ' for StDate; the working date itself uses DailyTransactions.
     TableName = "DailyTransactions"
     If CDate(StDate) < CDate(WorkingDate) Then
       TableName = GetTrnMonthTableName(CDate(StDate), True)
     End If

     ' Only the values 1 and 2 narrow the voucher type (to 3 and 2 respectively); any other value
     ' adds no voucher type condition.
     If pPO_DD_All = 1 Then
       query = query & " m.vouchertype = " & 3 & " and "
     ElseIf pPO_DD_All = 2 Then
       query = query & " m.vouchertype = " & 2 & " and "
     End If

     If pList <> "" Then
       ' The list goes through BuildNumericInList, so a non-numeric entry raises an error before
       ' any SQL is built.
       Dim autoList As String = BuildNumericInList(pList)
       query = query & "  m.auto in ( " & autoList & ") and "
       If UpdateFlg Then
         query = " Update " & TableName & "  set m.PrintVoucher = 1 where  m.authorised=1 and  auto in ( " & autoList & ") and "
       End If
     Else
       query = query & "  m.auto between " & sRecno & " and " & Erecno & "  and "
       If UpdateFlg Then
         query = " Update " & TableName & "  set m.PrintVoucher = 1 where  m.authorised=1 and auto between " & sRecno & " and " & Erecno & "  and "
       End If
     End If
     ' Restores the voucher type condition that the UPDATE header overwrote, using the same 1→3,
     ' 2→2 mapping.
     If UpdateFlg And (pPO_DD_All = 1 Or pPO_DD_All = 2) Then query = query & " m.vouchertype = " & IIf(pPO_DD_All = 1, 3, 2) & " and "

     If TrTyp > 0 Then
       ' Type 30 is a special case: it selects rows with status 1 and Type 2 instead of matching
       ' Type 30 itself.
       If TrTyp = 30 Then
         query = query & " " & GetIsNullForSQL() & "(m.status,0)=1 and m.Type=2"
       Else
         query = query & " " & GetIsNullForSQL() & "(m.status,0)=0 and m.type=" & TrTyp
       End If
     ElseIf TrTyp = -1 Then
       ' With TrTyp -1, rows that have a Type always pass the CASE test, while rows with a null
       ' Type pass only when VoucherTakenFrom is 192.
       query = query & " m.status = 0 and (case when m.Type is null then m.VoucherTakenFrom " & _
               " else 192 end) = 192 "
     Else
       query = query & " m.status = 0 "
     End If

     ' Only a single transaction date is matched; StDate is both the date filter and the value
     ' that picks the table.
     query = query & " and m.trndate ='" & GetDateStringForSQL(CDate(StDate), False) & "'"
     ' The branch range applies to BranchCode for ordinary rows and to TransactionCode for
     ' funds-transfer rows, so an inter-branch entry is picked up by the branch that started it.
     If pInterBr = 0 And ATMVoucher <> 1 Then
       If ForAdviceVoucher <> 1 Then
         query = query & " and ((" & GetIsNullForSQL() & "(m.FundsTrf,0) = 0 and m.branchcode between " & Sbrcode & " and " & EBrcode
         query = query & ") or (" & GetIsNullForSQL() & "(m.FundsTrf,0) = 1 and m.TransactionCode between " & Sbrcode & " and " & EBrcode & " ))"
       Else
         query = query & " and  m.branchcode between " & Sbrcode & " and " & EBrcode
       End If
     ElseIf pInterBr = 1 Then
       ' Inter-branch mode keeps only funds-transfer rows, filtered by their originating
       ' TransactionCode.
       query = query & " and " & GetIsNullForSQL() & "(m.FundsTrf,0) = 1 and (( m.TransactionCode between " & Sbrcode & " and " & EBrcode & " ))"
     Else
       ' This branch is reached for any pInterBr other than 0 or 1, and also when pInterBr is 0
       ' and ATMVoucher is 1.
       query = query & " and " & GetIsNullForSQL() & "(m.vouchertakenfrom,0) = 1008 and (( m.TransactionCode between " _
           & Sbrcode & " and " & EBrcode & " )) and m.branchcode = " & Sbrcode
     End If

     ' A zero StAcno means no account filter; a zero EndAcno leaves the range open-ended upward.
     If Not StAcno = 0 Then
       If pInterBr = 0 And ATMVoucher <> 1 Then
         If EndAcno = 0 Then
           query = query & " and m.acno >= " & StAcno
         Else
           query = query & " and m.acno between " & StAcno & " and " & EndAcno
         End If
       Else
         If EndAcno = 0 Then
           ' Outside the plain branch mode the account number is used only for characters 5 to 7
           ' of its text, matched against AcType; for example 101200512345 gives "005".
           query = query & " and m.AcType >= " & Mid(CStr(StAcno), 5, 3)
         Else
           query = query & " and m.AcType between " & Mid(CStr(StAcno), 5, 3) & " and " & Mid(CStr(EndAcno), 5, 3)
         End If
       End If
     End If
     ' Null EntryNode counts as 0, so with the default sTNo 0 such rows still fall inside the
     ' range.
     query = query & " and " & GetIsNullForSQL() & "(m.EntryNode,0) between " & sTNo & " and " & eTNo & " and m.amount between " & StAmt & " and " & EndAmt

     ' With both scroll bounds left at 0, the range becomes 0 to 999999999.
     query = query & " and m.scrollid between " & sScrollNo & " and " & eScrollNo

     ' This limits which Type values may appear, together with the TrTyp condition added earlier.
     If TrTyp > 0 Then
       query = query & " and m.Type<26 "
       'When Voucher Type is "CASH" and LV40(Inward Schedule),it also taking as CASH.-12.2.2015
     ElseIf TrTyp = -1 Then
       ' Clearing mode also lets through Type 45 and rows whose Type is null or 0, but null-Type
       ' rows still need VoucherTakenFrom 192.
       query = query & " and (" & GetIsNullForSQL() & "(m.Type,0)<26 or " & GetIsNullForSQL() & "(m.type,0) = 45 or " & _
                      GetIsNullForSQL() & "(m.type,0) = 0) and (case when m.Type is null then m.VoucherTakenFrom " & _
               " else 192 end) = 192 "
       'When Voucher Type is "CLEARING" to take Inward Schedule(Type 45) also.-12.2.2015
     Else
       query = query & " and (" & GetIsNullForSQL() & "(m.Type,0)<26 or " & GetIsNullForSQL() & "(m.type,0) = 45) "
     End If

     ' Without RePrint, vouchers already flagged as printed are excluded; a null flag counts as
     ' not printed.
     If Not RePrint Then
       query = query & " and " & GetIsNullForSQL() & "(m.PrintVoucher,0) <> 1 "
     End If
     ' The system-generated restriction is not applied to advice vouchers even when sysInd is set.
     If ForAdviceVoucher <> 1 Then
       If sysInd = True Then
         query = query & " and m.SystemGenerated = 1 "
       End If
     End If
     ' Snapshot of the filter before it is embedded in the select, so the update can reuse exactly
     ' the same conditions.
     Dim updateQuery As String = query
     Dim selectStmt As String = ""
     ' Both variants resolve acno and name the same way; Oracle uses ROWNUM < 2 and NVL where the
     ' other database uses TOP 1 and isnull.
     If DBType = DataBaseTypeEnum.Oracle Then
       selectStmt = " Select " & ForAdviceVoucher & " as VoucherAdvice, trnd.autoid, (case when trnd.autoid is null then  " & _
                     GetIsNullForSQL() & "((Select p.GLAccountNumber " & _
                     "  from AccountType p,Accounts l " & _
                     " where rownum < 2 and l.AcType = p.Code " & _
                     " and l.Acno = a.Acno and l.AcType in (Select Code " & _
                     "  from AccountType where SocOrMemType is not null)),a.Acno) " & _
                     "else NVL((Select p.MemberDividendGLAcNo " & _
                     "  from AccountType p,Accounts l" & _
                     " where rownum < 2 and l.AcType = p.Code" & _
                     " and l.Acno = trnd.SocietyAcNo),a.Acno)  " & _
                     " end ) as acno , ( case when trnd.autoid is null then " & _
                     "NVL((SElect o.Name from Accounts o where RowNum < 2 and o.AcNo in " & _
                     " (  Select p.GLAccountNumber from AccountType p,Accounts b where " & _
                     "RowNum < 2 and b.AcType = p.Code" & _
                     " and b.Acno =a.acno  and b.Actype in (Select Code from AccountType " & _
                     "where SocOrMemType is not null)) ),a.Name)  else" & _
                     " NVL((SElect o.Name from Accounts o where RowNum < 2 and o.AcNo in " & _
                     " ( Select p.MemberDividendGLAcNo  from AccountType p,Accounts b " & _
                     "where RowNum < 2 and b.AcType = p.Code" & _
                     " and b.Acno =trnd.SocietyAcNo ) ),a.Name)  " & _
                     " end )as name ,t.AlphaCode, t.AccountName , "
     Else
       ' With no dividend detail row, a society or member account type is shown through its GL
       ' account number and that account's name. With a dividend row, the society account's
       ' MemberDividendGLAcNo is used. Both fall back to the row's own account number and name.
       selectStmt = " Select " & ForAdviceVoucher & " as VoucherAdvice, trnd.autoid, (case when trnd.autoid is null then  " & _
                     GetIsNullForSQL() & "((Select Top 1 p.GLAccountNumber " & _
                     "  from AccountType p,Accounts l " & _
                     " where(l.AcType = p.Code) " & _
                     " and l.Acno = a.Acno and l.AcType in (Select Code " & _
                     "  from AccountType where SocOrMemType is not null)),a.Acno) " & _
                     "else isnull((Select Top 1 p.MemberDividendGLAcNo " & _
                     "  from AccountType p,Accounts l" & _
                     " where(l.AcType = p.Code) " & _
                     " and l.Acno = trnd.SocietyAcNo),a.Acno)  " & _
                     " end ) as acno , ( case when trnd.autoid is null then " & _
                     "isnull((SElect top 1 o.Name from Accounts o where o.AcNo in " & _
                     " (  Select Top 1 p.GLAccountNumber from AccountType p,Accounts b where " & _
                     "b.AcType = p.Code" & _
                     " and b.Acno =a.acno  and b.Actype in (Select Code from AccountType " & _
                     "where SocOrMemType is not null)) ),a.Name)  else" & _
                     " isnull((SElect top 1 o.Name from Accounts o where o.AcNo in " & _
                     " ( Select Top 1 p.MemberDividendGLAcNo  from AccountType p,Accounts b " & _
                     "where b.AcType = p.Code" & _
                     " and b.Acno =trnd.SocietyAcNo ) ),a.Name)  " & _
                     " end )as name ,t.AlphaCode, t.AccountName , "
     End If
     'Added TransactionType Name and Operator and Supervisor Alpha code - 12.2.2016
     selectStmt = selectStmt & " a.branchcode, m.auto,  c.resaddress1, c.resaddress2, " & _
                               " c.resaddress3, C.rescity,c.resPin,c.office,c.OfficeAddress1 , c.OfficeAddress2, " & _
                               " c.OfficeAddress3,c.OffCity, c.OffPin, tt.name as tname," & _
                               "o.alphacode as opr, " & _
                               " s.alphacode as spr,m.Auto, m.TrnDate, " & _
                               " DepositNumber, m.Status, Type, CrDr, a.CurrencyCode, " & _
                               " m.Amount, m.Particulars, m.AcType, LedgerNumber, " & _
                               "m.ChequeNumber, m.ChequeAlpha, " & _
                               " m.ChequeDate, PassingIndicator, LoanAdjIndicator, " & _
                               "m.VoucherNumber,  m.VoucherTakenFrom , " & _
                               "m.VoucherType, m.ScrollID, m.TokenID, m.AdviceFlag, " & _
                               "m.EntryNode , rd.remmitername,rd.favouring ,rd.instrumentnumber as ddno , " & _
                               "rd.scheduletype,rd.schedulenumber, " & _
                               " lck.lockernumber , lck.lockertype,lck.lockerrent,lck.duedate "
     ' Both branches return the three o* columns, so the result has the same columns whether or
     ' not regional dates are looked up.
     If mShowSecondDate Then
       selectStmt = selectStmt & " , (Select RegionDate From RegionDateMSt where EnglishDate = m.trndate) as oTrnDate " & _
                     " , (Select RegionDate From RegionDateMSt where EnglishDate = m.ChequeDate) as oChequeDate " & _
                     " , (Select RegionDate From RegionDateMSt where EnglishDate = lck.duedate) as oDueDate "
     Else
       selectStmt = selectStmt & ", '' as oTrnDate, '' as oChequeDate, '' as oDueDate "
     End If
     selectStmt = selectStmt & ", m.tdbatchnumber,m.valuedate "

     'To get the transaction branchname for inter branch - 11.4.2016
     If ForAdviceVoucher = 1 Then
       ' Advice vouchers add the originating and receiving branch names. These are inner joins on
       ' TransactionCode and BranchCode, so a row whose code is missing from BranchMaster is
       ' dropped.
       selectStmt = selectStmt & ", frbr.Name as FromBranchName,tobr.Name as ToBranchName "
       query = selectStmt & " from accounts a LEFT OUTER JOIN customer c ON a.CustomerNumber=c.Code,accounttype t," & TableName & _
               " m LEFT OUTER JOIN trnremitdetails rd ON m.auto=rd.auto and m.acno=rd.acno and " & _
               "m.trndate=rd.trndate LEFT OUTER JOIN lockeraccount lck ON m.acno = lck.acno " & _
               " Left Outer Join TrnDividendDtl trnd on (m.AcNo = trnd.dracno and m.tdbatchnumber = trnd.TDBatchNumber and M.ScrollID = trnd.ScrollId  )" & _
               "  , BranchMaster frbr , BranchMaster tobr, " & _
               "  (select distinct tdbatchnumber,scrollid from " & TableName & _
               " m where m.authorised=1 and m.vouchertakenfrom=26 and " & query & _
               ") tmp ,TransactionType tt,users o,users s " & _
               " Where m.TransactionCode = frbr.Code and m.BranchCode = tobr.Code and " & _
               " m.Acno = a.Acno  And a.AcType = t.Code " & _
               " and UPPER(a.currencycode) = UPPER(t.currencycode) " & _
               " and m.type=tt.code and m.operator = o.code and m.supervisor = s.code and " & _
               " m.tdbatchnumber = tmp.tdbatchnumber and m.scrollid = tmp.scrollid and a.branchcode <> 9999 "
     Else
       ' The tmp subquery applies all the filters only to authorised rows with VoucherTakenFrom
       ' 26. The outer query then returns every row sharing a matched batch and scroll, including
       ' the other legs of that transaction.
       query = selectStmt & " from accounts a LEFT OUTER JOIN customer c ON a.CustomerNumber=c.Code,accounttype t," & TableName & _
               " m LEFT OUTER JOIN trnremitdetails rd ON m.auto=rd.auto and m.acno=rd.acno and " & _
               "m.trndate=rd.trndate LEFT OUTER JOIN lockeraccount lck ON m.acno = lck.acno " & _
               " Left Outer Join TrnDividendDtl trnd on (m.AcNo = trnd.dracno and m.tdbatchnumber = trnd.TDBatchNumber and M.ScrollID = trnd.ScrollId  )," & _
               "  (select distinct tdbatchnumber,scrollid from " & TableName & _
               " m where m.authorised=1 and m.vouchertakenfrom=26 and " & query & _
               ") tmp  ,TransactionType tt,users o,users s Where m.Acno = a.Acno  And a.AcType = t.Code " & _
               " and UPPER(a.currencycode) = UPPER(t.currencycode) " & _
               " and m.type=tt.code and m.operator = o.code and m.supervisor = s.code and " & _
               " m.tdbatchnumber = tmp.tdbatchnumber and m.scrollid = tmp.scrollid and a.branchcode <> 9999 "
     End If

     ' Rows on accounts with status 9 are left out unless InclClosedAccounts or AcClose asks for
     ' them; null status counts as 0 and stays in.
     If Not UpdateFlg Then
       'If status is 9 then do not print voucher unless closed accounts are included.
       If Not InclClosedAccounts AndAlso Not AcClose Then
         query = query & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
       End If
     End If

     If UpdateFlg = False Then
       ' Ordering by batch and scroll keeps the legs of each transaction together.
       getSIVoucherPrint = OpenDataTable(query & " order by m.tdbatchnumber,m.scrollid", "", True)
     Else
       ' The UPDATE has no alias m, so the prefix is stripped from the saved filter; Replace
       ' compares case-sensitively here, which is why both "m." and "M." are replaced.
       query = Replace(updateQuery, "m.", " ")
       query = Replace(query, "M.", " ")
       ExecuteQuery(query, True, 180)
     End If
   Catch ex As Exception
     ' Every failure is rethrown through LANVOVEXError with the method and module name.
     Throw LANVOVEXError(ex, "getSIVoucherPrint", gModuleName, True)
   End Try
 End Function

 ''' <summary>
 ''' Splits on commas, parses each part as a Decimal with the invariant culture, and rejoins the
 ''' parts; for example " 12, 7" becomes "12,7".
 ''' </summary>
 Private Shared Function BuildNumericInList(ByVal values As String) As String
   Dim parts As String() = values.Split(","c)
   Dim result As New System.Text.StringBuilder()
   For Each part As String In parts
     Dim number As Decimal
     ' Any part that does not parse, including an empty part from "1,,2" or a trailing comma,
     ' raises ArgumentException for the whole list.
     If Not Decimal.TryParse(part.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
       Throw New ArgumentException("Invalid voucher number list.", "pList")
     End If
     If result.Length > 0 Then result.Append(",")
     ' Invariant formatting keeps a period as the decimal separator whatever the current culture
     ' is.
     result.Append(number.ToString(CultureInfo.InvariantCulture))
   Next
   Return result.ToString()
 End Function

End Class
