' Reads and writes the card transaction rows imported under each CardTrnHeaderFile header, and
' moves them through posting and reconciliation. Every method builds one SQL string and runs it
' through the inherited OpenDataTable, ExecuteScalar, ExecuteQuery or UpdateDataTable, and
' rethrows any failure through LANVOVEXError tagged with the method name. Posting is driven by
' Status: the posting lists read only rows whose Status is null or 0, MarkRecordAsInvalid moves
' one row to 2, and RejectRecords moves a header's remaining pending rows to 9. Reconciliation
' uses IsProcessed instead: GetListOfFilesForReconciliation and GetDataForReconciliation pick
' unprocessed rows and their candidate TrnAudit matches, and UpdateReconciliationData then stamps
' both tables in one transaction.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Public Class dCardTrnDetailFile
    Inherits DataCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCardTrnDetailFile"
    Const TableName As String = "CardTrnDetailFile"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable

        Dim dt As DataTable = Nothing
        Dim dsql As String

        Try
            dsql = dbHelper.GetSelectQuery(TableName) & " WHERE AutoNo = " & pAutoNo
            dt = Me.OpenDataTable(dsql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Dim blnSaved As Boolean = False

        Try
            ' 1. Insertion
            blnSaved = UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnSaved
    End Function

    Public Function GetList(ByVal pHeaderAutoNo As Integer) As DataTable

        Dim dt As DataTable = Nothing
        Dim dsql As String

        Try
            ' Returns every detail row of the header in AutoNo order, whatever its Status, so
            ' invalid and rejected rows are included.
            dsql = dbHelper.GetSelectQuery(TableName) & " WHERE HeaderAutoNo = " & pHeaderAutoNo & " ORDER BY AutoNo"
            dt = Me.OpenDataTable(dsql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function GetListForVoucherPosting(ByVal pHeaderAutoNo As Integer) As DataTable

        Dim dt As DataTable = Nothing
        Dim dsql As String

        Try
            ' The header is joined through the where clause, so a detail row without a header is
            ' dropped, while the two left joins keep rows whose TransactionType or card number has
            ' no match, leaving t.AcNo or cardsacno null. The header's TrnDate is renamed
            ' HeaderTrnDate because the detail table has its own TrnDate column. Only rows with
            ' Status null or 0 come back, so rows marked invalid or rejected never reach posting.
            dsql = "Select " & dbHelper.GetFieldNames(TableName, "c") & ",t.Code,t.Description,t.AcNo,cd.acno as cardsacno, ch.FileName,ch.EntryOpr,ch.EntryTime,ch.EntryNode,ch.TrnDate as HeaderTrnDate  " & _
                "From CardTrnHeaderFile ch, CardTrnDetailFile c  " & _
                "Left outer Join  CardTrnTypes t ON c.TransactionType = t.Code  " & _
                "Left Outer join  CustomerCards cd on c.cardnumber=cd.cardnumber  " & _
                "where ch.AutoNo=c.HeaderAutoNo  and  c.HeaderAutoNo = " & pHeaderAutoNo & " and " & GetIsNullForSQL() & "(c.Status,0)=0 ORDER BY c.AutoNo"
            dt = Me.OpenDataTable(dsql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForVoucherPosting", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function GetListOfFiles() As DataTable

        Dim dt As DataTable = Nothing
        Dim dSql As String

        Try
            ' Distinct collapses the one row per pending detail row that the join yields, so a
            ' header appears once if at least one of its detail rows has Status null or 0, and
            ' headers whose rows are all marked are left out.
            dSql = "Select Distinct " & dbHelper.GetFieldNames("CardTrnHeaderFile", "H") & " From CardTrnHeaderFile H, CardTrnDetailFile C where H.AutoNo=C.HeaderAutoNo and " & GetIsNullForSQL() & "(c.Status,0)=0 ORDER BY H.AutoNo"
            dt = Me.OpenDataTable(dSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListOfFiles", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function CheckFileStatus(ByVal pFileName As String) As Boolean

        Dim ob As Object
        Dim dsql As String

        ' TO Check of file of the same name is already posted
        Try
            ' Quotes are doubled before the compare. The compare is trimmed and upper-cased,
            ' so names differing only in case or outer spaces count as already imported.
            pFileName = Replace(pFileName, "'", "''", , , CompareMethod.Binary)
            dsql = "Select count(FileName) from CardTrnHeaderFile where UPPER(FileName) = '" & pFileName.Trim().ToUpper() & "'"
            ob = ExecuteScalar(dsql, True)
            ' A null scalar or a count of 0 falls through to False; any other count, such as 1 for
            ' a single earlier header, returns True.
            If Not IsDBNull(ob) Then
                If ob <> 0 Then
                    Return True
                End If
            End If
            Return False
        Catch excp As Exception
            Throw LANVOVEXError(excp, "CheckFileStatus", gModuleName, True)
        End Try
    End Function

    Public Function MarkRecordAsInvalid(ByVal pCardTrnAuto As Integer, ByVal pRemarks As String, ByVal pTrnDate As Date, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean

        Dim dsql As String

        Try
            ' Quotes and semicolons are stripped rather than doubled, so a remark such as can't;
            ' retry is stored as cant retry.
            pRemarks = (pRemarks & "").Trim().Replace("'", "").Replace(";", "")
            ' AuthorisedTime is built from the local clock with en-US formatting, giving day,
            ' English month abbreviation, four-digit year and 24-hour time whatever the machine's
            ' culture, while TrnDate comes from GetDateStringForSQL.
            dsql = "Update CardTrnDetailFile Set Status=2, TrnDate='" & Me.GetDateStringForSQL(pTrnDate, False) & _
                "', Supervisor=" & pSpr & ",AuthoNode=" & pAuthoNode & ",AuthorisedTime='" & Now().ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss", New System.Globalization.CultureInfo("en-US")) & "' "
            ' Remarks is only overwritten when the cleaned text is non-empty, and then only its
            ' first 200 characters are stored.
            If (pRemarks & "").Trim() <> "" Then
                dsql = dsql & ",Remarks='" & Left(pRemarks, 200) & "'"
            End If
            dsql = dsql & " Where AutoNo=" & pCardTrnAuto
            ExecuteQuery(dsql, True, 180)
            ' The outcome of ExecuteQuery is not inspected, so True comes back whenever no
            ' exception occurs, even when no row has that AutoNo.
            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "MarkRecordAsInvalid", gModuleName, True)
        End Try
    End Function
    Public Function RejectRecords(ByVal pHdrAuto As Integer, ByVal pRemarks As String, ByVal pTrnDate As Date, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean

        Dim dsql As String

        Try
            pRemarks = (pRemarks & "").Trim().Replace("'", "").Replace(";", "")
            dsql = "Update CardTrnDetailFile Set Status=9, TrnDate='" & Me.GetDateStringForSQL(pTrnDate, False) & _
                "', Supervisor=" & pSpr & ",AuthoNode=" & pAuthoNode & ",AuthorisedTime='" & Now().ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss", New System.Globalization.CultureInfo("en-US")) & "' "
            If (pRemarks & "").Trim() <> "" Then
                dsql = dsql & ",Remarks='" & Left(pRemarks, 200) & "'"
            End If
            ' Only rows of the header still pending are set to 9; a row already moved to 2 by
            ' MarkRecordAsInvalid keeps that status.
            dsql = dsql & " Where " & GetIsNullForSQL() & "(Status,0)=0 and HeaderAutoNo=" & pHdrAuto
            ExecuteQuery(dsql, True, 180)
            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "RejectRecords", gModuleName, True)
        End Try
    End Function

    Public Function GetAccountGroups(ByVal pHeaderAutoNo As Integer) As DataTable

        Dim dt As DataTable
        Dim dSql As String

        Try
            ' Three grouped selects over the header's pending rows are unioned: indicator 2 rows
            ' summed negated per card account and CounterBankAccount, indicator 1 rows summed per
            ' the same keys, and indicator 2 rows summed again per transaction type account, which
            ' fills both columns. For example, indicator 2 rows of 100 and 50 on card account A,
            ' counter account C and type account T give (A, C, -150) and (T, T, 150). An unknown
            ' card number yields a null acno. Sorting on AcNoAmt ascending puts negative totals
            ' first.
            dSql = "Select cd.acno, c.CounterBankAccount, Sum(-c.AccountingAmount) AcNoAmt " & _
                " From CardTrnDetailFile C left outer join CustomerCards cd on c.CardNumber=cd.cardnumber " & _
                " where c.HeaderAutoNo = " & pHeaderAutoNo & " and " & GetIsNullForSQL() & "(c.Status,0)=0 and DB_Cr_Indicator = 2 " & _
                " group by cd.acno,c.CounterBankAccount " & _
                " Union " & _
                " Select cd.acno, c.CounterBankAccount, Sum(c.AccountingAmount) AcNoAmt " & _
                " From CardTrnDetailFile C left outer join CustomerCards cd on c.CardNumber=cd.cardnumber " & _
                " where c.HeaderAutoNo = " & pHeaderAutoNo & " and " & GetIsNullForSQL() & "(c.Status,0)=0 and DB_Cr_Indicator = 1 " & _
                " group by cd.acno,c.CounterBankAccount " & _
                " Union " & _
                " Select t.AcNo, t.AcNo, SUM(c.AccountingAmount) as AcNoAmt " & _
                " From CardTrnDetailFile C, CardTrnTypes t where c.TransactionType=t.code and c.HeaderAutoNo = " & pHeaderAutoNo & " and " & GetIsNullForSQL() & "(c.Status,0)=0 and DB_Cr_Indicator = 2 " & _
                " group by t.AcNo " & _
                " Order by AcNoAmt,CounterBankAccount"
            dt = Me.OpenDataTable(dSql, TableName, True)
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetAccountGroups", gModuleName, True)
        End Try
    End Function

    Public Function GetDataForReconciliation(ByVal pFileHeaderNo As Integer) As DataTable
        Dim dt As DataTable
        Dim dSql As String
        Try
            ' Each unprocessed detail row is left-joined to TrnAudit rows with the same
            ' authorization number, card number and amount whose trndate and TransactionDate match
            ' once both are cast to char(11), or whose BusinessDate equals TransactionDate.
            ' Unmatched rows carry null TrnAudit columns, and a row matching several audit rows
            ' appears once per match.
            dSql = "select " & dbHelper.GetFieldNames(TableName, "c") & ", " & dbHelper.GetFieldNames("TrnAudit", "t") & " from CardTrnDetailFile  c Left Outer Join TrnAudit t " & _
                " On t.AuditSrNo=c.AuthorizationNo and t.CardNo=c.CardNumber  and (cast(t.trndate as char(11)) = cast(c.TransactionDate as char(11)) OR " & _
                " t.BusinessDate =c.TransactionDate)  and t.amount=c.AccountingAmount" & _
                " Where c.HeaderAutoNo=" & pFileHeaderNo & " and " & GetIsNullForSQL() & "(c.IsProcessed,0)=0  Order by C.AutoNo"
            dt = Me.OpenDataTable(dSql, "", True)
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetDataForReconciliation", gModuleName, True)
        End Try
    End Function
    Public Function GetListByAuthorisationNumber(ByVal pAuthorizationNo As Integer) As DataTable
        Dim dt As DataTable
        Dim dSql As String

        Try
            ' Returns every TrnAudit row with that serial number, without the card, date or amount
            ' conditions used in GetDataForReconciliation.
            dSql = "select " & dbHelper.GetFieldNames("TrnAudit", "t") & " from TrnAudit t  where t.AuditSrNo=" & pAuthorizationNo
            dt = Me.OpenDataTable(dSql, "", True)
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListByAuthorisationNumber", gModuleName, True)
        End Try
    End Function

    Public Function GetListOfFilesForReconciliation() As DataTable
        Dim dt As DataTable
        Dim dSql As String

        Try
            ' Only headers with FileCategory 1 that still have a detail row with IsProcessed null
            ' or 0 are listed, once each.
            dSql = "Select Distinct H.AutoNo,H.FileName From CardTrnHeaderFile H, CardTrnDetailFile C where H.AutoNo=C.HeaderAutoNo and H.FileCategory=1 and " & GetIsNullForSQL() & "(c.IsProcessed,0)=0 ORDER BY H.AutoNo"
            dt = Me.OpenDataTable(dSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListOfFilesForReconciliation", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function UpdateReconciliationData(ByVal pCardAuto As Integer, ByVal pAuditAuto As Integer, _
                         ByVal pWorkingdate As Date, ByVal pOpr As Integer, ByVal pNode As Integer, _
                         ByVal pRemarks As String) As Boolean

        Dim dsql As String
        Dim tran As Common.DbTransaction = Nothing
        Dim blnReturn As Boolean = False
        Dim cn As Common.DbConnection = Nothing

        Try
            ' Both updates share this connection and transaction, so the detail row and its audit
            ' row are marked together or not at all.
            cn = Me.cnOpenSP()
            tran = cn.BeginTransaction
            dsql = "Update CardTrnDetailFile set AuditAuto=" & pAuditAuto & ",IsProcessed=1,ProcessDate='" & GetDateStringForSQL(pWorkingdate, False) & _
                "'  , ProcessBy=" & pOpr & ",ProcessTime='" & Now().ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss", New System.Globalization.CultureInfo("en-US")) & _
                "'  , ProcessNode=" & pNode
            ' Unlike the Status updates, quotes in the remark are doubled and kept here, and no
            ' length limit is applied.
            If pRemarks.Trim() <> "" Then
                dsql = dsql & " , Remarks='" & pRemarks.Trim().Replace("'", "''") & "' "
            End If
            dsql = dsql & " where AutoNo=" & pCardAuto
            Me.ExecuteQuery(dsql, cn, tran)

            ' A pAuditAuto of 0 or less marks the detail row processed without a match and leaves
            ' TrnAudit alone.
            If pAuditAuto > 0 Then
                dsql = "Update TrnAudit set CardTrnFileAuto=" & pCardAuto & " where Auto=" & pAuditAuto
                Me.ExecuteQuery(dsql, cn, tran)
            End If
            blnReturn = True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "UpdateReconciliationData", gModuleName, True)
        Finally
            ' Finally runs before the exception rethrown in Catch leaves the method, so a failure
            ' is rolled back first; an error from Rollback itself is swallowed so it cannot
            ' replace the original one.
            If blnReturn Then
                If tran IsNot Nothing Then tran.Commit()
            Else
                If tran IsNot Nothing Then
                    Try
                        tran.Rollback()
                    Catch ex As Exception
                    End Try
                End If
            End If
            If tran IsNot Nothing Then
                tran.Dispose()
                tran = Nothing
            End If
            If cn IsNot Nothing Then
                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
                cn = Nothing
            End If
        End Try
        Return blnReturn
    End Function


    Public Function GetCreditCardStatementForParty(ByRef blnData As Boolean, ByVal mFTrndate As Date, ByVal mTTrndate As Date, ByVal mFAcNo As Double, ByVal mTAcNo As Double) As DataTable
        Dim dt As DataTable
        Dim dSql As String
        Dim objCall As New clsCallReport
        Dim strSql As String = String.Empty
        Try
            'all credit card trans with respect of dates
            dSql = " Select C.CounterBankAccount As AcNo, C.RecordDate, C.TransactionDate, C.AuthorizationNo, " & _
                " C.MerchantName, C.MerchantCity, CC.Description As MerchantCountry, CC1.Description As TransactionCurrency, CC2.Description As TransactionTypeDesc, " & _
                " C.TransactionAmount, C.AccountingAmount, " & _
                "Case C.DB_Cr_Indicator When 1 Then 'Credit' When 2 Then 'Debit' End CreditDebit,  " & _
                " Case When C.DB_Cr_Indicator = 1 Then C.AccountingAmount Else 0 End CrAmount, " & _
                "Case When C.DB_Cr_Indicator = 2 Then C.AccountingAmount Else 0 End  DrAmount, " & _
                " C.MerchantCountry As MerchantCountryCode, C.TransactionCurrency As TransactionCurrencyCode, C.TransactionType As TransactionTypeCode " & _
                " From CardTrnHeaderFile H, Accounts A, CardTrnDetailFile C " & _
                " Left Outer Join CustomerCardTables CC On C.MerchantCountry = CC.Code And CC.TableCode = 2 " & _
                " Left Outer Join CustomerCardTables CC1 On C.TransactionCurrency = CC1.Code And CC1.TableCode = 12 " & _
                " Left Outer Join CustomerCardTables CC2 On C.TransactionType = CC2.Code And CC2.TableCode = 13 " & _
                " Where C.HeaderAutoNo = H.AutoNo " & _
                " And A.AcNo = C.CounterBankAccount " & _
                " And A.AcType in (311,312,313) " & _
                " And " & GetIsNullForSQL() & "(H.FileCategory,0) = 0 And " & _
                GetIsNullForSQL() & "(C.Status,0) = 1 " & _
                " And C.CounterBankAccount Between " & mFAcNo & " And " & mTAcNo & _
                " And C.TransactionDate Between '" & GetDateStringForSQL(mFTrndate, False) & "' " & _
                " and '" & GetDateStringForSQL(mTTrndate, False) & "' "
            ' Rows are kept only when Status is 1, the header's FileCategory is null or 0,
            ' CounterBankAccount is an Accounts row of AcType 311, 312 or 313, and both account
            ' number and TransactionDate lie within the inclusive ranges. CrAmount and DrAmount
            ' split AccountingAmount by indicator: an indicator 1 row of 40 gives CrAmount 40 and
            ' DrAmount 0, and an indicator other than 1 or 2 gives null CreditDebit and zero in
            ' both. Each CustomerCardTables lookup uses its own TableCode, and an unmatched code
            ' leaves its description null.
            dt = OpenDataTable(dSql, "", True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetCustomerCardTransactionList", gModuleName, True)
        End Try
        Return dt
    End Function
    Public Function GetCreditCardMessage(ByVal iWorkingDate As Date) As DataTable
        Dim dt As DataTable
        Dim strSql As String
        Try
            ' Oracle has no TOP, so the ordered subquery is cut with rownum < 2; both branches
            ' return at most the one message with the latest EffectiveDate on or before the
            ' working date, ignoring rows with status 9.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "Select * from ( Select EffectiveDaTe, Message " & _
                        " From CardStatementMessages " & _
                        " Where EffectiveDate <= '" & GetDateStringForSQL(iWorkingDate, False) & "' and status <> 9" & _
                        " Order By EffectiveDaTe Desc ) where rownum < 2"
            Else
                strSql = " Select Top 1 EffectiveDaTe, Message " & _
                         " From CardStatementMessages " & _
                         " Where EffectiveDate <= '" & GetDateStringForSQL(iWorkingDate, False) & "' and status <> 9" & _
                         " Order By EffectiveDaTe Desc "
            End If
            dt = OpenDataTable(strSql, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardTransactionList", gModuleName, True)
        End Try
        Return dt
    End Function
End Class
