' Builds Crystal Reports documents for a range of account numbers: a register of received
' documents, and an annual return whose rows are worked out account by account. Each public method
' queries the accounts between the two numbers. It binds the result, or a table built from it, to
' the first table of a template loaded through clsCallReport.GetReport, then fills the bank, user
' and title text objects. It sets blnData to True only when it returns a report, and returns
' Nothing otherwise. The private helpers each run one aggregate query for a single account and
' return a scalar. The annual return calls them inside its row loop, so every account adds several
' database round trips. Every method wraps any exception with LANVOVEXError and rethrows it.
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsVELTAZOReport
    Inherits clsCommon
    Public Function GetDCBDocumentRegister(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mCallReport As New clsCallReport
        Dim mDT As New DataTable
        Dim mStr As String
        Try
            ' Both branches build the same query and differ only in outer-join syntax: Oracle's
            ' (+) and the older *= form. Either way an account whose Accountcodes purpose has no
            ' Purpose match is still listed, with PurposeName null.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mStr = "SELECT D.Acno AS DAcno,A.Acno AS Acn, B.AlphaCode,RTRIM(LTRIM(A.Name)) AS Name,DT.Descr, Ac.Purpose,P.Descr As PurposeName, " & _
                    "D.* FROM DocumentReceiveMaster D,Accounts A,  AccountType B,Purpose P, " & _
                    "DocumentTypeMaster DT , Accountcodes ac WHERE A.Acno=D.Acno  AND D.DocumentCode=DT.Code " & _
                    "And ac.acno = a.acno and Ac.Purpose = P.Code(+) " & _
                    "AND A.AcType=B.Code  AND D.Acno BETWEEN " & mFromAcno & " AND " & mToAcno & " ORDER BY D.Acno"
            Else
                mStr = "SELECT D.Acno AS DAcno,A.Acno AS Acn, B.AlphaCode,RTRIM(LTRIM(A.Name)) AS Name,DT.Descr, Ac.Purpose,P.Descr As PurposeName, " & _
                   "D.* FROM DocumentReceiveMaster D,Accounts A,  AccountType B,Purpose P, " & _
                   "DocumentTypeMaster DT , Accountcodes ac WHERE A.Acno=D.Acno  AND D.DocumentCode=DT.Code " & _
                   "And ac.acno = a.acno and Ac.Purpose *= P.Code " & _
                   "AND A.AcType=B.Code  AND D.Acno BETWEEN " & mFromAcno & " AND " & mToAcno & " ORDER BY D.Acno"
            End If
            mDT = OpenDataTable(mStr, "", True)
            ' With no matching documents the method returns Nothing and blnData keeps the value
            ' the caller passed in.
            If mDT.Rows.Count <= 0 Then Return Nothing
            ' If the template cannot be loaded, the If is skipped and the function ends without a
            ' Return, so the caller also gets Nothing.
            If mCallReport.GetReport(11080, EnumClass.RptFileTypeEnum.RPT_Crystal, True) = True Then
                mCallReport.m_Report.Database.Tables(0).SetDataSource(mDT)
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The user line joins the user id and terminal number with " / ", for example
                ' "ADMIN / 3".
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Document Register As On " & mWorkingDate.ToString("dd/MM/yyyy")
                blnData = True
                Return mCallReport.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBDocumentRegister", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' One report row is produced per account between mFromAcno and mToAcno whose AccountMaster
    ''' npacode equals mNpaCode and whose authorised flag is 0. mForDate fixes the cut-off for
    ''' charges and the outstanding balance, while mWorkingDate is used for the limit lookup and the
    ''' title.
    ''' </summary>
    Public Function GetDCBAnnualReturnProtestedBill(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mNpaCode As Integer, ByVal mForDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mCallReport As New clsCallReport
        Dim mCrtmp, mDT1 As DataRow
        Dim mDT, mCrtbl As DataTable
        Dim mQuery As String
        Dim mLimit As Object
        Dim clsLimit As dLimit
        Dim cls As dBalances
        Try
            ' The report template binds to these exact column names, so renaming or retyping a
            ' column changes what the report can show.
            mCrtbl = New DataTable
            mCrtbl.Columns.Add(New DataColumn("Acno", GetType(Long)))
            mCrtbl.Columns.Add(New DataColumn("Acnor2", GetType(String)))
            mCrtbl.Columns.Add(New DataColumn("YrOfDbt3", GetType(Integer)))
            mCrtbl.Columns.Add(New DataColumn("Name", GetType(String)))
            mCrtbl.Columns.Add(New DataColumn("YrAndAmt5", GetType(String)))
            mCrtbl.Columns.Add(New DataColumn("Activities6", GetType(Integer)))
            mCrtbl.Columns.Add(New DataColumn("AmtTransfer7", GetType(Integer)))
            mCrtbl.Columns.Add(New DataColumn("OtherCharges8", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("Recoveries9", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("Insurance10", GetType(String)))
            mCrtbl.Columns.Add(New DataColumn("MktValue11", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("ColleSecurity12", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("MktColleSecurity13", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("DtAmtOfDICGC14", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("AmtClaimSatlled15", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("DtSuit16", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("Outstanding17", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("SecByTangible18", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("SecByDICGC19", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("UnSecured20", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("AmtInINCA21", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("AdjustedInLoan22", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("SecuredLoan23", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("Provision24", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("TotalProvision25", GetType(Double)))
            mCrtbl.Columns.Add(New DataColumn("Remarks26", GetType(String)))
            ' The correlated subquery yields the latest insurance date per account, or null when
            ' it has none. CollateralReq is wrapped in the null function from GetIsNullForSQL, so
            ' CollSecurity is never null.
            mQuery = "Select " & GetIsNullForSQL() & "(t.CollateralReq,0) as CollSecurity,t.loantype,t.alphacode,a.Acno as acnor,a.*,t.alphacode   , " & _
                     "(Select Max(InsuranceDate) from InsuranceMaster where acno = a.acno) as insuranceDate  from Accounts a,accounttype t , AccountMaster am" & _
                     " where a.actype = t.code And a.acno = am.acno  and a.acno between " & mFromAcno & " and " & mToAcno & " and a.authorised = 0 and am.npacode = " & mNpaCode & " order by a.acno"
            mDT = New DataTable
            mDT = OpenDataTable(mQuery, mDT, "", True)
            If mDT.Rows.Count > 0 Then
                cls = New dBalances
                clsLimit = New dLimit
                For Each mDT1 In mDT.Rows
                    mCrtmp = mCrtbl.NewRow
                    mCrtmp("Acno") = mDT1("Acno")
                    mCrtmp("Acnor2") = mDT1("AlphaCode") & "-" & mDT1("acnor")
                    mCrtmp("YrOfDbt3") = 0
                    mCrtmp("Name") = mDT1("Name")
                    ' The limit details come back as one string. When it is not empty, the second
                    ' ^-separated field is appended to the open date, so "a^50000" gives
                    ' "opendate/50000".
                    mQuery = clsLimit.GetLimitDetailsList(mDT1("Acno"), mBranchId, mWorkingDate).ToString
                    If mQuery <> "" Then
                        mLimit = Split(mQuery, "^")
                        mCrtmp("YrAndAmt5") = mDT1("Opendate") & "/" & mLimit(1).ToString
                    Else
                        mCrtmp("YrAndAmt5") = mDT1("Opendate")
                    End If
                    mCrtmp("Activities6") = mDT1("Purpose")
                    mCrtmp("AmtTransfer7") = 0
                    mCrtmp("OtherCharges8") = GetOtherCharges(mDT1("Acno"), mForDate)
                    mCrtmp("Recoveries9") = 0
                    mCrtmp("Insurance10") = mDT1("InsuranceDate")
                    ' LoanType is passed as the security base code, with 0 used when it is null.
                    ' mForPrimary True sums only the securities whose base code equals it.
                    mCrtmp("MktValue11") = Val(GetPrimarySecurity(mDT1("Acno"), IIf(IsDBNull(mDT1("LoanType")) = True, 0, mDT1("LoanType")), True))
                    mCrtmp("ColleSecurity12") = Val(mDT1("CollSecurity"))
                    ' The collateral value is looked up only when CollSecurity is 1. Any other
                    ' value leaves column 13 at 0.
                    If Val(mDT1("CollSecurity")) = 1 Then
                        ' mForPrimary False sums the securities whose base code differs from the
                        ' loan type, so primary and collateral amounts never overlap.
                        mCrtmp("MktColleSecurity13") = GetPrimarySecurity(mDT1("Acno"), IIf(IsDBNull(mDT1("LoanType")) = True, 0, mDT1("LoanType")), False)
                    Else
                        mCrtmp("MktColleSecurity13") = 0
                    End If
                    mCrtmp("DtAmtOfDICGC14") = 0
                    mCrtmp("AmtClaimSatlled15") = 0
                    mCrtmp("DtSuit16") = 0
                    ' The outstanding amount is the account's closing balance at mForDate for the
                    ' given branch, as computed by dBalances.
                    mCrtmp("Outstanding17") = cls.GetClosingBalForTheGivenDate(mDT1("Acno"), mForDate, mBranchId)
                    ' Tangible security is primary plus collateral value, for example 8000 + 2000
                    ' = 10000.
                    mCrtmp("SecByTangible18") = Val(mCrtmp("MktValue11")) + Val(mCrtmp("MktColleSecurity13"))
                    mCrtmp("SecByDICGC19") = 0
                    mCrtmp("UnSecured20") = 0
                    mCrtmp("AmtInINCA21") = 0
                    ' UnSecured20 and AmtInINCA21 are both set to 0 just above, so this is always
                    ' 0 - 0 = 0.
                    mCrtmp("AdjustedInLoan22") = Val(mCrtmp("UnSecured20")) - Val(mCrtmp("AmtInINCA21"))
                    ' With both of those terms at 0, SecuredLoan23 equals SecByTangible18, for
                    ' example 10000 - (0 - 0) = 10000.
                    mCrtmp("SecuredLoan23") = Val(mCrtmp("SecByTangible18")) - (Val(mCrtmp("AmtInINCA21")) - Val(mCrtmp("UnSecured20")))
                    ' Provision is 20 percent of the secured amount, so 10000 gives 2000, and the
                    ' total below becomes 0 + 2000 = 2000.
                    mCrtmp("Provision24") = Val(Val(mCrtmp("SecuredLoan23")) * 20 / 100)
                    mCrtmp("TotalProvision25") = Val(mCrtmp("AdjustedInLoan22")) + Val(mCrtmp("Provision24"))
                    mCrtmp("Remarks26") = ""
                    mCrtbl.Rows.Add(mCrtmp)
                Next
                If mCrtbl.Rows.Count <= 0 Then Return Nothing
                ' The NPA code alone selects the template: 6 loads report 11094 and every other
                ' code loads 11081. Both get the same data table and header texts.
                If mNpaCode = 6 Then
                    If mCallReport.GetReport(11094, EnumClass.RptFileTypeEnum.RPT_Crystal, True) = True Then
                        mCallReport.m_Report.Database.Tables(0).SetDataSource(mCrtbl)
                        CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                        CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Annual Return of Protested Bills As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        blnData = True
                        Return mCallReport.m_Report
                    End If
                Else
                    If mCallReport.GetReport(11081, EnumClass.RptFileTypeEnum.RPT_Crystal, True) = True Then
                        mCallReport.m_Report.Database.Tables(0).SetDataSource(mCrtbl)
                        CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                        CType(mCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Annual Return of Protested Bills As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        blnData = True
                        Return mCallReport.m_Report
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBAnnualReturnProtestedBill", g_modName, True)
        Finally
            ' The helper objects are cleared on every exit path, whether a report is returned,
            ' Nothing is returned, or an error is rethrown.
            cls = Nothing
            clsLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The query filters on field number 99 and status 1. Because it is an aggregate without GROUP
    ''' BY, it always returns exactly one row. The null function turns an empty sum into 0, so
    ''' Rows(0) is safe and the result is 0 when the account has no matching securities.
    ''' </summary>
    Private Function GetPrimarySecurity(ByVal mAcno As Long, ByVal mPrimarySecurityCode As Integer, Optional ByVal mForPrimary As Boolean = False) As Double
        Dim mDt As DataTable
        Dim mQuery As String
        Try
            mDt = New DataTable
            If mForPrimary = True Then
                mQuery = "Select " & GetIsNullForSQL() & "(Sum(ValueN),0) as Amount from securitydata where fieldnumber = 99 and status = 1 and SecurityBaseCode = " & mPrimarySecurityCode & " and Acno = " & mAcno
            Else
                mQuery = "Select " & GetIsNullForSQL() & "(Sum(ValueN),0) as Amount from securitydata where fieldnumber = 99 and status = 1 and SecurityBaseCode <> " & mPrimarySecurityCode & " and Acno = " & mAcno
            End If
            mDt = OpenDataTable(mQuery, mDt, "", True)
            ' The Amount value is converted to Double on return.
            Return mDt.Rows(0)("Amount")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrimarySecurity", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sums the authorised, status-0 monthly transactions of the listed types, dated on or before
    ''' mTrnDate, for one account.
    ''' </summary>
    Private Function GetOtherCharges(ByVal mAcno As Long, ByVal mTrnDate As Date) As Double
        Dim mDt As DataTable
        Dim mQuery As String
        Try
            mDt = New DataTable
            ' The date is inserted as a quoted literal formatted by GetDateStringForSQL, so the
            ' comparison relies on that helper's format matching the database.
            mQuery = "select acno, " & GetIsNullForSQL() & "(sum(amount),0) as Amount from monthlytransactions where trndate <= '" & GetDateStringForSQL(mTrnDate, False) & "' and  " & _
                    "acno = " & mAcno & " and Type in (15,16,17,20) and status =0 and authorised = 1 group by acno"
            mDt = OpenDataTable(mQuery, mDt, "", True)
            ' Because the query groups by acno, an account with no matching rows yields no row at
            ' all rather than a null sum, so the count check supplies 0.
            If mDt.Rows.Count > 0 Then
                Return mDt.Rows(0)("Amount")
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOtherCharges", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Works like GetOtherCharges, but with no type filter, it sums every authorised, status-0
    ''' transaction with crdr below 4 up to mTrnDate.
    ''' </summary>
    Private Function GetTotalCreditAmount(ByVal mAcno As Long, ByVal mTrnDate As Date) As Double
        Dim mDt As DataTable
        Dim mQuery As String
        Try
            mDt = New DataTable
            mQuery = "select acno, " & GetIsNullForSQL() & "(sum(amount),0) as Amount from monthlytransactions where crdr < 4 and trndate <= '" & GetDateStringForSQL(mTrnDate, False) & "' and  " & _
                    "acno = " & mAcno & " and status =0 and authorised = 1 group by acno"
            ' The GROUP BY means no qualifying transactions gives zero rows, handled below by
            ' returning 0.
            mDt = OpenDataTable(mQuery, mDt, "", True)
            If mDt.Rows.Count > 0 Then
                Return mDt.Rows(0)("Amount")
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalCreditAmount", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns Object so that "no such transaction" can be reported as DBNull.Value instead of a
    ''' date.
    ''' </summary>
    Private Function GetLastCreditTrnDate(ByVal mAcno As Long) As Object
        Dim mDt As DataTable
        Dim mQuery As String
        Try
            mDt = New DataTable
            ' MAX without GROUP BY always returns one row, holding null when the account has no
            ' qualifying transaction. That row is mapped to DBNull below, and the else branch is
            ' reached only if no row comes back.
            mQuery = "select Max(TrnDate) as TrnDate from monthlytransactions where crdr < 4 and " & _
                    "acno = " & mAcno & " and status =0 and authorised = 1"
            mDt = OpenDataTable(mQuery, mDt, "", True)
            If mDt.Rows.Count > 0 Then
                If IsDBNull(mDt.Rows(0)("TrnDate")) = True Then Return DBNull.Value Else Return mDt.Rows(0)("TrnDate")
            Else
                Return DBNull.Value
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastCreditTrnDate", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Totals the Provision column over the account's status-0 rows in NpaProvisionMaster. No rows
    ''' gives 0, since the GROUP BY then returns nothing.
    ''' </summary>
    Private Function GetProvisionAmount(ByVal mAcno As Long) As Double
        Dim mDt As DataTable
        Dim mQuery As String
        Try
            mDt = New DataTable
            mQuery = "select acno, " & GetIsNullForSQL() & "(sum(Provision),0) as Amount from NpaProvisionMaster where acno = " & mAcno & " and status =0 group by acno"
            mDt = OpenDataTable(mQuery, mDt, "", True)
            If mDt.Rows.Count > 0 Then
                Return mDt.Rows(0)("Amount")
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProvisionAmount", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as a string, with a database null turned into an
    ''' empty string.
    ''' </summary>
    Private Function GetSingleValue(ByVal mQuery As String) As String
        Dim mDt As DataTable
        Try
            mDt = New DataTable
            mDt = OpenDataTable(mQuery, mDt, "", True)
            ' When the query returns no rows, the If is skipped and the function ends without a
            ' Return, so the caller receives Nothing rather than an empty string.
            If mDt.Rows.Count > 0 Then
                If IsDBNull(mDt.Rows(0)(0)) = True Then Return "" Else Return mDt.Rows(0)(0)
            End If
        Catch ex As Exception
            ' The error is tagged with the name GetLastCreditTrnDate, so a log entry under that
            ' name may come from either this method or GetLastCreditTrnDate.
            Throw LANVOVEXError(ex, "GetLastCreditTrnDate", g_modName, True)
        End Try
    End Function
End Class
