' Reads and writes outgoing RTGS and NEFT transfer rows in rtgsouttransactions, using the query
' and update helpers inherited from DataCommon. GetDataTableForInsert supplies an empty table with
' the right columns, and InsertUpdateRecord saves it, giving a new row a per-branch reference
' number from GetNextReferenceNumber. The other queries pick rows for each later stage by their
' Status, Authorised, Approved, Returned, Prevrefno and messagecreated columns: awaiting
' authorisation, awaiting approval, ready for message creation, returnable, returned and resent.
' Further methods read settings from RTGSParameter, RTGSChargesPattern, RTGSHolidayMaster and
' BranchMaster, and check cheque numbers and a currency's outgoing account. Where Oracle syntax
' differs, the SQL text is built per DBType, and every query method rethrows failures through
' LANVOVEXError with its own method name.
Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Data layer for the outgoing RTGS transaction table; it holds no state of its own beyond the
''' inherited connection settings such as DBType.
''' </summary>
Public Class dRTGSOutTransactions
   Inherits DataCommon
    ''' <summary>
    ''' Module label passed to LANVOVEXError with each method name when a failure is rethrown.
    ''' </summary>
    Private Const gModuleName As String = "CBSData.dRTGSBankMaster"
    Public Sub New()
        MyBase.New()
    End Sub
#Region "   Public Methods"
    ''' <summary>
    ''' The always-false condition returns no rows but the full column set, so a caller can add a
    ''' new row and hand the table to InsertUpdateRecord.
    ''' </summary>
    Public Function GetDataTableForInsert() As DataTable
        'retrieves a data table  for inserting
        Try
            Dim sql As String
            sql = "select * from rtgsouttransactions where 1=2"
            Return OpenDataTable(sql, "RTGSOutTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableForInsert", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Because branchrefno is numbered per branch, the pair of branch code and reference number
    ''' identifies one transfer.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBranchRefNo As Long) As DataTable
        'retrieves data from the table for a particular branchcode and branchrefno
        Try
            Dim sql As String
            sql = "select * from rtgsouttransactions where branchcode=" & pBranchCode & " and branchrefno=" & pBranchRefNo
            Return OpenDataTable(sql, "RTGSOutTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Like GetRecord, but it also adds the debit account name, the reference account name and a
    ''' bank description for display.
    ''' </summary>
    Public Function GetRecordForDisplay(ByVal pBranchCode As Integer, ByVal pBranchRefNo As Long) As DataTable
        'retrieves data from the table for a particular branchcode and branchrefno
        Try
            Dim sql As String
            ' The reference account is joined with a left outer join, so its name falls back to an
            ' empty string when RefAcNo has no matching account.
            sql = "select r.*,a.name as dracname," & GetIsNullForSQL() & "(ar.name,'') as RefAcName,"

            ' Oracle concatenates strings with || and the other database with +, so the six bank
            ' master fields are joined with '|' in either syntax; with empty fallbacks, a missing
            ' address gives, for example, "BankA|BranchB||CityC|DistrictD|StateE".
            If DBType = DataBaseTypeEnum.ORACLE Then
                sql &= " " & GetIsNullForSQL() & "(rm.bankname,'')||'|'||" & GetIsNullForSQL() & "(rm.branchname,'')||'|'||" & GetIsNullForSQL() & "(rm.bankaddr,'')||'|'||" & GetIsNullForSQL() & "(rm.centre,'')||'|'||" & GetIsNullForSQL() & "(rm.district,'')||'|'||" & GetIsNullForSQL() & "(rm.state,'') as bankname "
            Else
                sql &= " " & GetIsNullForSQL() & "(rm.bankname,'')+'|'+" & GetIsNullForSQL() & "(rm.branchname,'')+'|'+" & GetIsNullForSQL() & "(rm.bankaddr,'')+'|'+" & GetIsNullForSQL() & "(rm.centre,'')+'|'+" & GetIsNullForSQL() & "(rm.district,'')+'|'+" & GetIsNullForSQL() & "(rm.state,'') as bankname "

            End If
            ' The inner joins mean that no row comes back if the debit account or the receiving
            ' bank code has no master record, even when the transfer exists.
            sql &= " from rtgsouttransactions r  inner join accounts a on r.dracno=a.acno  inner join rtgsbankmaster rm on r.recbankcode=rm.bankcode  left outer join accounts ar on r.RefAcNo=ar.acno  where r.branchcode=" & pBranchCode & " and r.branchrefno=" & pBranchRefNo
            Return OpenDataTable(sql, "RTGSOutTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDisplay", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Numbers run per branch: the first transfer of a branch gets branch code × 10,000,000 + 1,
    ''' and after that each one gets the current maximum plus one.
    ''' </summary>
    Public Function GetNextReferenceNumber(ByVal pBranchCode As Integer) As Long
        'gets the next reference number for a given branch
        Try
            Dim strSql As String
            Dim dblCurrent As Long
            ' With no rows for the branch, max returns null and the fallback turns it into 0,
            ' which selects the first-number case below.
            strSql = "select " & GetIsNullForSQL() & "(max(branchrefno),0) from rtgsouttransactions where branchcode=" & pBranchCode
            dblCurrent = CLng(ExecuteScalar(strSql, True))
            ' For example, branch 12 with no transfers yet gets 120000001; if the highest stored
            ' number is 120000057, the next is 120000058.
            If dblCurrent = 0 Then
                Return (pBranchCode * 10000000L + 1L)
            Else
                Return dblCurrent + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextReferenceNumber", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only the first row is checked: a newly added row with a missing, null or zero BranchRefNo is
    ''' numbered before saving, while modified rows keep their number.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        'inserts or updates the record as the case may be
        Try
            If dt.Rows(0).RowState = DataRowState.Added Then
                ' IIf maps a DBNull reference number to 0, so the null case and the zero case both
                ' lead to a new number.
                If dt.Rows(0).Item("BranchRefNo") Is Nothing OrElse IIf(IsDBNull(dt.Rows(0).Item("BranchRefNo")), 0, dt.Rows(0).Item("BranchRefNo")) = 0 Then
                    dt.Rows(0).Item("BranchRefNo") = GetNextReferenceNumber(dt.Rows(0).Item("BranchCode"))
                End If
            End If
            ' The row gets its number before UpdateDataTable runs, so the saved row already
            ' carries the reference and the caller's table, passed by reference, shows it too.
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the outgoing RTGS account configured on the given currency and, unless pCheckCurrency
    ''' is False, requires that account's own currency to match; on success the account number and
    ''' trimmed name go out through the ByRef arguments.
    ''' </summary>
    Public Function IsValidRTGSOutAcno(ByVal pCompareCurrencyCode As String, ByRef poutRTGSAcno As Double, ByRef poutRTGSAcName As String _
                                    , ByRef pErrMsg As String, Optional ByVal pCheckCurrency As Boolean = True) As Boolean
        Dim dtCommitData As DataTable = Nothing
        Dim strSql As String
        Try
            ' The currency code is compared in upper case, and single quotes are doubled so that
            ' the value stays inside its SQL literal.
            strSql = "select a.acno,a.name,a.currencycode from currency c,accounts a " & _
                    " where a.acno=c.rtgsoutacno and UPPER(c.code)='" & Replace(pCompareCurrencyCode.ToUpper, "'", "''") & "'"
            dtCommitData = OpenDataTable(strSql, "RTGSCheck", True)
            ' No row means the currency does not exist or its rtgsoutacno points to no account;
            ' the caller gets False and a message, not an exception.
            If dtCommitData Is Nothing OrElse dtCommitData.Rows.Count = 0 Then
                pErrMsg = "RTGS OutGoing A/c Number Not Set In Currency"
                Return False
            End If
            Dim pCurrCode As String
            ' A null account currency becomes an empty string, so when checking is on it can never
            ' equal a non-empty requested code.
            pCurrCode = IIf(IsDBNull(dtCommitData.Rows(0).Item("currencycode")), "", dtCommitData.Rows(0).Item("currencycode"))
            pCurrCode = pCurrCode.Trim.ToUpper
            pCompareCurrencyCode = pCompareCurrencyCode.Trim.ToUpper
            'If checkcurrency Is true
            'then if currencycode and pcomparecurrencycode are not same
            ' pErrMsg setting the Errormsg and wil return false
            If pCheckCurrency Then
                ' Both sides are trimmed and upper-cased first, so " usd" and "USD" count as the
                ' same; an outgoing account held in another currency fails here.
                If pCurrCode <> pCompareCurrencyCode Then
                    pErrMsg = "RTGS Out Going A/c Currency(" & pCurrCode & "  Must Be Same As " & pCompareCurrencyCode & ")"
                    Return False
                End If
            End If
            poutRTGSAcno = dtCommitData.Rows(0).Item("Acno")
            poutRTGSAcName = dtCommitData.Rows(0).Item("Name").ToString.Trim
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidRTGSOutAcno", gModuleName, True)
        Finally
            ' The lookup table is only used inside this method, so it is cleared and disposed on
            ' every path, including the early returns.
            If dtCommitData IsNot Nothing Then
                dtCommitData.Clear()
                dtCommitData.Dispose()
                dtCommitData = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Get Data From RTGSOutTransactions Table Based On trndate and branchcode
    ''' </summary>
    ''' <param name="pTrnDate"></param>
    ''' <param name="pBranchCode"></param>
    ''' <returns>DataTable</returns>
    Public Function GetListForAuthoirsation(ByVal pTrnDate As DateTime, ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        ' Lists the branch's transfers that are not yet authorised and not cancelled; when the
        ' branch has department-wise authorisation, it shows only entries made by users in the
        ' same department as user pSpr.
        Dim dt As New DataTable
        Dim pDept As Integer
        Dim strAddSql As String = ""
        Dim objBM As New dBranchMaster
        Dim pStrSQL As String

        Try
            ' Loads the branch master row; the code reads Rows(0) without a check, so the branch
            ' must exist.
            dt = objBM.GetRecord(pBranchCode, Nothing)
            If IsDBNull(dt.Rows(0)("UserDeptWiseAutho")) = False AndAlso dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                ' A missing user or a null department both come out as 0, which returns the empty
                ' table below, so a user without a department sees nothing.
                pDept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If pDept > 0 Then
                    strAddSql = " and u.userdeptcode=" & pDept & " "
                Else
                    ' The Finally block still disposes the branch master table on this path; the
                    ' empty table returned here is a separate object.
                    Return New DataTable
                End If

            End If
            ' Status and authorised flags may be null or 0 on a new entry, so both cases count as
            ' pending; rows are joined to their entering operator to show that user's alphacode.
            pStrSQL = "select r.branchrefno,r.trndate,a.acno,a.name,r.transamount,r.chequeno,r.chequedate," & _
                 " r.recbankcode, rm.bankname, r.benfacno, u.alphacode " & _
                 " from accounts a,rtgsouttransactions r,users u,rtgsbankmaster rm " & _
                 " where r.branchcode = " & pBranchCode & _
                 " And (r.status = 0 Or r.status Is null) And (r.authorised = 0 Or r.authorised Is null) " & _
                 " And r.recbankcode = rm.bankcode " & _
                 " And a.acno = r.dracno" & _
                 " And r.entryopr = u.code " & strAddSql & _
                 " order by r.branchrefno"
            Return OpenDataTable(pStrSQL, "AuthoList", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        Finally
            ' Only the branch master table is disposed here; the returned list is a new table from
            ' OpenDataTable and stays with the caller.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            objBM = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Selects authorised transfers with status 0 that have no message created yet; RTGS keeps
    ''' messagetype 1, NEFT keeps messagetype 2, and any other enum value applies no type filter.
    ''' </summary>
    Public Function GetRecordsForMessages(ByVal MessageType As RTGSMessageType) As DataTable
        Try
            Dim strSQL As String
            ' The column list comes from dbHelper.GetFieldNames, not from *, so the result has
            ' that helper's column set for the table.
            strSQL = "SELECT " & dbHelper.GetFieldNames("RTGSouttransactions") & " FROM RTGSouttransactions WHERE status = 0 and authorised = 1 and " & GetIsNullForSQL() & "(messagecreated,0) = 0"
            If MessageType = RTGSMessageType.RTGS Then
                strSQL = strSQL & " and " & GetIsNullForSQL() & "(messagetype,0) = 1 "
            ElseIf MessageType = RTGSMessageType.NEFT Then
                strSQL = strSQL & " and " & GetIsNullForSQL() & "(messagetype,0) = 2 "
            End If
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForMessages", gModuleName, True)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' A 13-character number is matched exactly; any other length is treated as a short form and
    ''' matched against the last nine digits of BranchRefNo, zero-padded on the left.
    ''' </summary>
    Public Function GetBranchRefNo(ByVal pBranchReNo As Double) As DataTable
        Try
            Dim Sql As String
            ' Str puts a leading space before a positive number, so Trim is needed before the
            ' length is counted; for example, 123 becomes "123" (length 3) and matches stored
            ' numbers ending in 000000123.
            If Len(Trim(Str(pBranchReNo))) <> 13 Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Both branches pad the value to nine digits and compare it with the
                    ' right-most nine characters of the stored number, using each database's own
                    ' string functions.
                    Sql = " select * from rtgsouttransactions where substr(BranchRefNo,-9) = lpad(trim(cast(" & pBranchReNo & " as char(9))),9,'0')"
                Else
                    Sql = " select * from rtgsouttransactions where right(BranchRefNo,9) = Right('000000000' + rtrim(ltrim(convert(char(9)," & pBranchReNo & "))),9)"
                End If
            Else
                Sql = " select * from rtgsouttransactions where BranchRefNo = " & pBranchReNo
            End If

            Return OpenDataTable(Sql, "RTGSOutTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchRefNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Covers all branches: transfers authorised but not yet approved, with null flags counted as 0
    ''' and status 0 only.
    ''' </summary>
    Public Function GetUnApprovedTransactions() As DataTable
        Try
            Dim strSQL As String
            ' The left outer join keeps a transfer even when its debit account has no record, in
            ' which case Name comes back null.
            strSQL = "select R.drAcno,A.Name,R.ChequeNo,R.ChequeDate,R.TransAmount,R.RecBankCode,R.BenfAcno,R.BranchRefNo,R.BranchCode" & _
                     " from RTGSOutTransactions R left outer join  Accounts A on R.drAcno=A.Acno" & _
                     " where " & GetIsNullForSQL() & "(R.Authorised, 0) = 1 And " & GetIsNullForSQL() & "(R.Approved, 0) = 0 And " & GetIsNullForSQL() & "(R.Status, 0) = 0"
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnApprovedTransactions", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The default #12:00:00 AM# acts as "no date" and an empty RefNo as "no reference"; the four
    ''' branches add a date filter, a reference filter, both, or neither.
    ''' </summary>
    Public Function GetReturnList(Optional trnDate As Date = #12:00:00 AM#, Optional ByVal RefNo As String = "") As DataTable
        Dim strSql As String
        Try

            ' Every branch lists only rows not yet returned (no Returned flag, reason or return
            ' date), with status 0 and an authorising operator set.
            If trnDate <> #12:00:00 AM# And RefNo <> "" Then
                ' BranchRefNo is compared as a quoted string with quotes doubled, while the date
                ' is formatted by GetDateStringForSQL as a string literal.
                strSql = "SElect BranchCode,BranchRefNo,Trndate ,DRAcNo as  AcNo , ChequeNo,ChequeDate," & _
                  "TransAmount ,RecBankCode as ReceiverBankCode, " & _
                  " BenfAcNo as ReceiverBankAcNo ,ChargeCode" & _
                  "  from rtgsouttransactions  where   " & GetIsNullForSQL() & "(Returned, 0) = 0  and " & GetIsNullForSQL() & "(RetReason ,'') = ''  and RetDate is null and " & GetIsNullForSQL() & "(Status ,0) = 0 and Trndate = '" & GetDateStringForSQL(trnDate, False) & "' and BranchRefNo = '" & Replace(RefNo, "'", "''") & "' and " & GetIsNullForSQL() & "(AuthoOPr,0) <> 0 Order by Trndate "
            ElseIf trnDate = #12:00:00 AM# And RefNo <> "" Then
                strSql = "SElect BranchCode,BranchRefNo,Trndate ,DRAcNo as  AcNo , ChequeNo,ChequeDate," & _
                "TransAmount ,RecBankCode as ReceiverBankCode, " & _
                " BenfAcNo as ReceiverBankAcNo ,ChargeCode" & _
                "  from rtgsouttransactions  where   " & GetIsNullForSQL() & "(Returned, 0) = 0  and " & GetIsNullForSQL() & "(RetReason ,'') = ''  and RetDate is null and " & GetIsNullForSQL() & "(Status ,0) = 0  and BranchRefNo = '" & Replace(RefNo, "'", "''") & "' and " & GetIsNullForSQL() & "(AuthoOPr,0) <> 0 Order by Trndate "
            ElseIf trnDate <> #12:00:00 AM# And RefNo = "" Then
                strSql = "SElect BranchCode,BranchRefNo,Trndate ,DRAcNo as  AcNo , ChequeNo,ChequeDate," & _
                "TransAmount ,RecBankCode as ReceiverBankCode, " & _
                " BenfAcNo as ReceiverBankAcNo ,ChargeCode" & _
                "  from rtgsouttransactions  where   " & GetIsNullForSQL() & "(Returned, 0) = 0  and " & GetIsNullForSQL() & "(RetReason ,'') = ''  and RetDate is null and " & GetIsNullForSQL() & "(Status ,0) = 0 and Trndate = '" & GetDateStringForSQL(trnDate, False) & "' and " & GetIsNullForSQL() & "(AuthoOPr,0) <> 0  Order by Trndate "
            Else
                strSql = "SElect BranchCode,BranchRefNo,Trndate ,DRAcNo as  AcNo , ChequeNo,ChequeDate," & _
               "TransAmount ,RecBankCode as ReceiverBankCode, " & _
               " BenfAcNo as ReceiverBankAcNo ,ChargeCode" & _
               "  from rtgsouttransactions  where   " & GetIsNullForSQL() & "(Returned, 0) = 0  and " & GetIsNullForSQL() & "(RetReason ,'') = ''  and RetDate is null and " & GetIsNullForSQL() & "(Status ,0) = 0 and " & GetIsNullForSQL() & "(AuthoOPr,0) <> 0 Order by Trndate "

            End If


            Return OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReturnList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the branch's returned transfers: Returned flag 1, a non-empty return reason and status
    ''' 2, each with the entering operator's alphacode, in transaction date order.
    ''' </summary>
    Public Function GetRecordReturnAuthorisedRecord(ByVal BranchCode As Long) As DataTable
        Try
            Dim Sql As String
            Sql = "SElect a.BranchRefNo,a.BranchCode,a.Trndate ,a.DRAcNo as  AcNo , a.ChequeNo,a.ChequeDate," & _
               "a.TransAmount ,a.RecBankCode as ReceiverBankCode, " & _
               " a.BenfAcNo as ReceiverBankAcNo ,a.ChargeCode , b.alphacode" & _
               "  from rtgsouttransactions a,users b " & _
               " where a.entryopr = b.Code and   " & _
               GetIsNullForSQL() & "(a.Returned, 0) = 1  and " & GetIsNullForSQL() & "(a.RetReason ,'') <> ''   and " & GetIsNullForSQL() & "(a.Status ,0) = 2 and " & _
               "a.BranchCode = " & BranchCode & " " & _
               " Order by a.Trndate "
            Return OpenDataTable(Sql, "CashierAccounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAuthorisedRecord", gModuleName, True)
        End Try


    End Function
    ''' <summary>
    ''' Lists the branch's transfers with status 4 that point back to an earlier reference through a
    ''' non-zero Prevrefno, in transaction date order.
    ''' </summary>
    Public Function GetRecordResendAuthorisedRecord(ByVal BranchCode As Long) As DataTable
        Try
            Dim Sql As String

            Sql = "SElect a.BranchRefNo,a.BranchCode,a.Trndate ,a.DRAcNo as  AcNo , a.ChequeNo,a.ChequeDate," & _
              "a.TransAmount ,a.RecBankCode as ReceiverBankCode, " & _
              " a.BenfAcNo as ReceiverBankAcNo ,a.ChargeCode , b.alphacode" & _
              "  from rtgsouttransactions a,users b " & _
              " where a.entryopr = b.Code    and " & _
                 GetIsNullForSQL() & "(a.Status ,0) = 4 and " & _
              "a.BranchCode = " & BranchCode & _
              " and  " & GetIsNullForSQL() & "(a.Prevrefno ,0) <> 0 " & _
              " Order by a.Trndate "
            Return OpenDataTable(Sql, "CashierAccounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAuthorisedRecord", gModuleName, True)
        End Try


    End Function
    ''' <summary>
    ''' Builds a drop-down list of active message reasons headed by a 'Select' entry with code '0';
    ''' pType 1 also leaves out reason code 2.
    ''' </summary>
    Public Function GetRemarkData(Optional ByVal pType As Integer = 0) As DataTable

        Try
            Dim strSql As String
            If pType = 1 Then
                ' The placeholder query gives one 'Select' row per MessageReason row, and UNION
                ' removes the duplicates so only one is left; with an empty MessageReason table no
                ' placeholder appears.
                strSql = "select * from ( " & _
            " select '0' codeno ,'Select' as Reason from MessageReason where 1 = 1 " & _
            " union " & _
            " Select CodeNo,Reason from MessageReason where codeNo <> 2 and status = 1 ) " & _
            " tabl order by codeno"
                Return OpenDataTable(strSql, "MessageReason", True)
            End If
            strSql = "select * from ( " & _
          " select '0' codeno ,'Select' as Reason from MessageReason where 1 = 1 " & _
          " union " & _
          " Select CodeNo,Reason from MessageReason where status = 1 ) " & _
          " tabl order by codeno"
            Return OpenDataTable(strSql, "MessageReason", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRemarkData", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Reads the other-customer GL account from the RTGS parameters; a null, missing or non-numeric
    ''' value becomes 0.
    ''' </summary>
    Public Function GetOtherCustGLACNo() As Long
        Try
            Dim pOtherCustGLACNo As Object
            Dim strSql As String
            Dim pacno As Long
            strSql = "Select OtherCustGLAcNo from RTGSParameter where Status <> 9"
            pOtherCustGLACNo = ExecuteScalar(strSql, True)

            ' IsNumeric is False for Nothing and DBNull, so an empty parameter table also gives 0
            ' and no conversion error.
            pacno = IIf(Not IsNumeric(pOtherCustGLACNo), 0, pOtherCustGLACNo)
            Return pacno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBankBrName", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetOtherCustGLACNo: a non-numeric or missing RTGSMinLimit gives 0.
    ''' </summary>
    Public Function GetRTGSMinimumAmount() As Double
        Try
            Dim pRTGSMinimumAmount As Object
            Dim pAmount As Double
            Dim strSql As String
            strSql = "Select RTGSMinLimit from RTGSParameter where Status <> 9"
            pRTGSMinimumAmount = ExecuteScalar(strSql, True)

            pAmount = IIf(Not IsNumeric(pRTGSMinimumAmount), 0, pRTGSMinimumAmount)
            Return pAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSMinimumAmount", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one row per active RTGSParameter record, adding branch, holiday and charge details
    ''' as scalar subqueries, so the caller gets every setting in one call.
    ''' </summary>
    Public Function GetRTGSParameter(ByVal pBranchCode As Integer, ByVal pWorkingDate As Object) As DataTable

        Dim strSql As String
        Try
            ' ClassIIIExpDate is returned only from the date that lies ClassIIIExpRemDays before
            ' expiry onwards; with 15 reminder days, the working date must be at least expiry
            ' minus 15 days, or the column is null.
            strSql = "SELECT (SELECT ClassIIIExpDate FROM branchmaster where code = " & pBranchCode & "  and '" & GetDateStringForSQL(pWorkingDate, False) & "' >=  (select ClassIIIExpDate - " & _
                   "(SELECT " & GetIsNullForSQL() & "(ClassIIIExpRemDays,0)  FROM RTGSParameter where Status = 0)  from BranchMaster where code = " & pBranchCode & ")) as ClassIIIExpDate, " & _
                   "RTGSMinLimit,OtherCustGLAcNo,AllowRTGS,AllowNEFT,UpperTimeLimit, " & _
                   " (Select HolidayDate from RTGSHolidayMaster where status  = 0 and  HolidayDate  = '" & GetDateStringForSQL(pWorkingDate, False) & "') as HolidayDate, " & _
                   " (Select RTGSType from RTGSHolidayMaster where status  = 0 and  HolidayDate  = '" & GetDateStringForSQL(pWorkingDate, False) & "') as HolidayType, " & _
                   " (SELECT case " & GetIsNullForSQL() & "(ChargeCode,'') when '' then '' else "
            ' Here the charge number comes before the code, as "number^code", the reverse of the
            ' order GetChargesPattern builds.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSql = strSql & " cast(ChargesNo as varchar) +'^'+ ChargeCode End As ChargesPattern "
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                strSql = strSql & " cast(ChargesNo as varchar) ||'^'|| ChargeCode End As ChargesPattern "
            End If


            ' The current hour of the application server's clock picks the charge slot; totime - 1
            ' makes the end hour exclusive, so hour 14 matches a slot from 10 to 15 but not one
            ' ending at 14.
            strSql = strSql & " FROM RTGSChargesPattern where status = 0 and " & Now.Hour & " between fromtime and totime-1) as ChargesPattern, " & _
                    "(SELECT " & GetIsNullForSQL() & "(RTGSType,0) as RTGSType FROM BranchMaster  where Code  = " & pBranchCode & ") as RTGSType," & _
                    " (SELECT " & GetIsNullForSQL() & "(BICCode,0) as BICCode FROM BranchMaster  where Code  = " & pBranchCode & ") as BICCode,RTGSTime,NEFTTime,AllowRTGSOnHoliday,AllowRTGSOverTimeLimit,AllowNEFTOnHoliday,AllowNEFTOverTimeLimit  FROM rtgsparameter where status  = 0"

            Return OpenDataTable(strSql, "RTGSParameter", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckClassIIIExpDate", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the branch's RTGSType, with a null or non-numeric value, or a missing branch, giving
    ''' 0.
    ''' </summary>
    Public Function GetRTGSType(ByVal pBranchCode As Integer) As Integer
        Dim strSql As String
        Dim pRTGSType As Object
        Try
            strSql = "SELECT " & GetIsNullForSQL() & "(RTGSType,0) as RTGSType FROM BranchMaster where Code  = " & pBranchCode & ""
            pRTGSType = ExecuteScalar(strSql, True)

            Return IIf(Not IsNumeric(pRTGSType), 0, pRTGSType)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSType", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Puts the charge pattern for the current hour, as "code^number", into pChargesPattern; it
    ''' returns True only for a non-empty result, and otherwise reaches End Function and returns the
    ''' Boolean default, False.
    ''' </summary>
    Public Function GetChargesPattern(ByRef pChargesPattern As Object) As Boolean
        Dim Sql As String

        Try

            ' IIf picks the concatenation operator for the database, as in the other
            ' Oracle-specific SQL in this class.
            Sql = "SELECT case " & GetIsNullForSQL() & "(ChargeCode,'') when '' then ''  else ChargeCode " & IIf(DBType = DataBaseTypeEnum.ORACLE, "||'^'||", "+'^'+") & "cast(ChargesNo as varchar) End As ChargesPattern " & _
                  " FROM RTGSChargesPattern where status = 0 and " & Now.Hour & " between fromtime and totime-1"
            pChargesPattern = ExecuteScalar(Sql, True)
            If Not pChargesPattern Is Nothing AndAlso pChargesPattern.ToString.Trim <> "" Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesPattern", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' True when an active RTGSHolidayMaster row on the working date has a positive Auto value; no
    ''' row or a non-positive value falls through to False.
    ''' </summary>
    Public Function CheckRTGSHoliday(ByRef pWorkingDate As Object) As Boolean

        Try
            Dim Sql As String
            Dim pAuto As Object
            Sql = "SELECT Auto FROM RTGSHolidayMaster where status  = 0 and HolidayDate  = '" & GetDateStringForSQL(pWorkingDate, False) & "'"
            pAuto = ExecuteScalar(Sql, True)
            If Not pAuto Is Nothing AndAlso Val(pAuto) > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRTGSHoliday", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns False when another cheque-based transfer (Type 1) that is not marked with status 9
    ''' already uses this cheque number on the same debit account; a non-zero BranchRefNo leaves
    ''' that transfer out, so editing a transfer does not clash with itself.
    ''' </summary>
    Public Function ValidateChequeNumber(ByRef pAcNo As Long, ByVal pChequeNo As String, Optional ByVal BranchRefNo As Long = 0) As Boolean
        Dim pCheckCount As Object
        Dim strSql As String
        Try
            ' The cheque number is parsed with the invariant culture, so " 00123 " becomes 123 and
            ' matches a stored numeric 123; text that is not a number throws and is rethrown
            ' through LANVOVEXError.
            Dim decChequeNo As Decimal = Decimal.Parse(pChequeNo, System.Globalization.NumberStyles.AllowLeadingWhite Or System.Globalization.NumberStyles.AllowTrailingWhite Or System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture)
            strSql = "SELECT count(BranchRefNo) FROM RTGSOutTransactions  where Type = 1 and dracno = " & pAcNo & " and chequeno  = " & decChequeNo.ToString(System.Globalization.CultureInfo.InvariantCulture) & "   and Status <> 9 "
            If BranchRefNo > 0 Then
                strSql = strSql & " and BranchRefNo <> " & BranchRefNo
            End If
            pCheckCount = ExecuteScalar(strSql, True)
            ' A positive count means the cheque is already in use; Val turns the scalar into a
            ' number before the comparison.
            If Not pCheckCount Is Nothing AndAlso Val(pCheckCount) > 0 Then
                Return False
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateChequeNumber", gModuleName, True)
        End Try


    End Function

    ''' <summary>
    ''' Marks every transfer for the given debit account, daily scroll id and value date with status
    ''' 9, the status that ValidateChequeNumber ignores, and returns ExecuteQuery's result.
    ''' </summary>
    Public Function MARKRTGSDELTrn(ByVal pAcNo As Double, ByVal pScrollid As Integer, ByVal pTrnDate As DateTime) As Integer

        Dim strSql As String
        Try
            strSql = "update rtgsouttransactions set status = 9 where dracno =" & pAcNo & "  and dailyscrollid = " & pScrollid & " and valuedate = '" & GetDateStringForSQL(pTrnDate, False) & "'"
            Return ExecuteQuery(strSql, True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateChequeNumber", gModuleName, True)
        End Try


    End Function

#End Region

End Class
