' Builds a printable Crystal Reports voucher for one CFA transfer batch on one branch and date. It
' composes a database-specific SQL query that joins CFATransactions to the day's or the month's
' transaction table and runs it through OpenDataTable. The ByRef blnData flag tells the caller
' whether any row came back. From the first row it looks up account names and picks a report ID
' from the advice, interest, borrower and CRDR flags. It then loads that report, fills header text
' and formula fields, and binds the same table to the main report and its borrower subreport; any
' failure is rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports System.Math
Imports Solroza.Banking.CBS.CBSData.clsCommon
Imports Solroza.General

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Variable Declaration"

#End Region
#Region "Public functions/procedures"



    ''' <summary>
    ''' When no rows match, blnData is set to False and the result is Nothing. When GetReport fails,
    ''' blnData keeps the caller's value and the result is also Nothing. mCredit only matters when
    ''' mIsBorrower is set: 0 sorts by m.crdr ascending, and any other value sorts descending.
    ''' mTrnAuto narrows only the non-Oracle query for an interest advice.
    ''' </summary>
    Public Function GetCFAVoucherPrint(ByRef blnData As Boolean, ByVal mTDBatchNo As Integer, ByVal mTrnDate As Date, ByVal mAdvicePrint As Boolean, _
    ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "", _
    Optional ByVal mIsBorrower As Boolean = False, Optional ByVal mCredit As Short = 2, Optional ByVal mForInterest As Boolean = False, Optional ByVal mTrnAuto As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rstData As New DataTable
        Dim rptObj As New clsCallReport
        Dim strSql, AmtInWord, AcName, mBorroName, mCurName As String
        Dim mAcTypeStr As String
        ' Assigned only on the non-borrower path, so it stays 0 for borrower vouchers.
        Dim mBorroGLAcNo As Double

        AmtInWord = String.Empty
        AcName = String.Empty
        mBorroName = String.Empty
        mCurName = String.Empty
        mAcTypeStr = String.Empty

        Try

            strSql = String.Empty
            ' Oracle has no TOP, so the query is wrapped as Select * From (...) Where RowNum<=1.
            ' SubStr/Instr replace Substring/charindex here. This branch ignores mForInterest and
            ' mTrnAuto and applies no isborrowertype filter.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                If mIsBorrower Then
                    ' FieldAcType is the OldAcNo text before its first hyphen, so "SB-123" gives
                    ' "SB". For borrower vouchers it is taken from the borrower account, otherwise
                    ' from the CFA account.
                    mAcTypeStr = " (SElect  SubStr(p.OldAcNo,1,Instr(p.OldAcNo,'-')-1)   from AccountMapping p   where p.acno = c.BorrowerAcNo)"
                Else
                    mAcTypeStr = " (SElect  SubStr(p.OldAcNo,1,Instr(p.OldAcNo,'-')-1)   from AccountMapping p   where p.acno = c.acno ) "
                End If

                ' Rate1 is the earliest-starting ratetype 2 rate whose period covers mTrnDate, or
                ' 0 if none. When mTrnDate equals the working date, DailyTransactions is read;
                ' otherwise the monthly table is. AcName uses characters 5 to 7 of the borrower
                ' account number as an account type code, so 1001205000012 gives 205. Only rows
                ' with m.status = 0 count.
                strSql = "Select * From (Select " & IIf(mIsBorrower, 1, 0) & " as VouType, at.glaccountnumber, " & GetIsNullForSQL() & "(c.Acno,0) as CFAAcno, " & _
                    "" & GetIsNullForSQL() & "(c.BorrowerAcNo,0) as BorrowerAcNo ,c.CurrentAcNo,c.RBIAcNo, cu.resaddress1, cu.resaddress2, " & _
                    "cu.resaddress3, cu.resCity, cu.respin, '" & mworkingdate & "' as WorkingDate, at.alphacode," & _
                    "at.accountName,a.Name " & " ," & GetIsNullForSQL() & "((Select * From (Select rate1 from intratemaster " & _
                    "where acno = m.acno and branchcode = c.branchcode and ratetype = 2 and startingdate <='" & GetDateStringForSQL(mTrnDate, False) & "' " & _
                    "and endingdate >='" & GetDateStringForSQL(mTrnDate, False) & "' order by startingdate) Where RowNum<=1),0) as Rate1 " & _
                    " ,m.acno," & GetIsNullForSQL() & "(c.IsBorrowingTrn,0) as IsBorrowingTrn ," & _
                    " c.CRDR as CFACrdr,m.crdr as mCRDR,m.Auto, m.ValueDate as AsOnDate,m.TrnDate as TransaferDate,m.Amount, " & _
                    " m.Particulars " & " ,(select AccountName from accounttype where code = cast(SUBSTR(cast(c.BorrowerAcNo as varchar(15)),5,3) as numeric)) as AcName " & _
                    " ," & GetIsNullForSQL() & "(( SElect * From (Select  rate1 from intratemaster " & _
                    "where acno = c.BorrowerAcNo and branchcode = c.branchcode and Auto > 0 and ratetype = 2 and startingdate <='" & GetDateStringForSQL(mTrnDate, False) & "' " & _
                    "and endingdate >='" & GetDateStringForSQL(mTrnDate, False) & "' order by startingdate)Where RowNum<=1),0) as BorroRate1 ,c.LetterNo,c.LetterDate , " & _
                    "  " & mAcTypeStr & "  as FieldAcType  " & _
                    " from CFATransactions c, " & IIf(mTrnDate = mworkingdate, "DailyTransactions ", " " & GetTrnMonthTableName(mTrnDate, True) & "  ") & " m ,accounts a, " & _
                    " accounttype at , Customer cu " & " where a.customernumber = cu.code and c.TDBatchNumber = m.TDBatchNumber and m.TrnDate = c.TrnDate and " & _
                    " m.actype = at.code and m.acno = a.acno and m.status = 0  " & _
                    " and c.TDBatchNumber = " & mTDBatchNo & " and m.TrnDate = '" & GetDateStringForSQL(mTrnDate, False) & "' and c.BranchCode = " & _
                    mbranchcode & " " & IIf(mIsBorrower, IIf(mCredit = 0, " order by m.crdr ", " order by m.crdr desc "), "") & " ) Where RowNum<=1 "

            Else
                ' And binds tighter than Or, so this branch runs unless mForInterest is True and
                ' mAdvicePrint is False. Only an interest voucher falls through to the plain
                ' transaction query.
                If mForInterest = False Or mForInterest = True And mAdvicePrint = True Then
                    ' Same FieldAcType rule as the Oracle branch, written with Substring and
                    ' charindex.
                    If mIsBorrower Then
                        mAcTypeStr = " (SElect  Substring(p.OldAcNo,1,charindex('-',p.OldAcNo)-1)   from AccountMapping p   where p.acno = c.BorrowerAcNo)"
                    Else
                        mAcTypeStr = " (SElect  Substring(p.OldAcNo,1,charindex('-',p.OldAcNo)-1)   from AccountMapping p   where p.acno = c.acno ) "
                    End If
                    ' TOP 1 keeps a single row. For an interest advice with a nonzero mTrnAuto,
                    ' the row is pinned to c.dailyauto = mTrnAuto and m.auto = c.dailyauto.
                    ' Non-borrower vouchers add isborrowertype = 0 instead of an ORDER BY, so
                    ' which row TOP 1 returns is not fixed by the query.
                    strSql = "Select top 1 " & IIf(mIsBorrower, 1, 0) & " as VouType, at.glaccountnumber, " & GetIsNullForSQL() & "(c.Acno,0) as CFAAcno, " & _
                       "" & GetIsNullForSQL() & "(c.BorrowerAcNo,0) as BorrowerAcNo ,c.CurrentAcNo,c.RBIAcNo, cu.resaddress1, cu.resaddress2, " & _
                       "cu.resaddress3, cu.resCity, cu.respin, '" & mworkingdate & "' as WorkingDate, at.alphacode," & _
                       "at.accountName,a.Name " & " ," & GetIsNullForSQL() & "((Select top 1 rate1 from intratemaster " & _
                       "where acno = m.acno and branchcode = c.branchcode and ratetype = 2 and startingdate <='" & GetDateStringForSQL(mTrnDate, False) & "' " & _
                   "and endingdate >='" & GetDateStringForSQL(mTrnDate, False) & "' order by startingdate),0) as Rate1 " & _
                       " ,m.acno,ISNULL(c.IsBorrowingTrn,0) as IsBorrowingTrn ," & _
                       " c.CRDR as CFACrdr,m.crdr as mCRDR,m.Auto, m.ValueDate as AsOnDate,m.TrnDate as TransaferDate,m.Amount, " & _
                       " m.Particulars " & " ,(select AccountName from accounttype where code = cast(substring(cast(c.BorrowerAcNo as varchar),5,3) as numeric)) as AcName " & _
                       " ," & GetIsNullForSQL() & "((Select top 1 rate1 from intratemaster " & _
                       "where acno = c.BorrowerAcNo and branchcode = c.branchcode and Auto > 0  and ratetype = 2 and startingdate <='" & GetDateStringForSQL(mTrnDate, False) & "' " & _
                   "and endingdate >='" & GetDateStringForSQL(mTrnDate, False) & "' order by startingdate),0) as BorroRate1 ,c.LetterNo,c.LetterDate , " & _
                       "  " & mAcTypeStr & "  as FieldAcType  " & _
                       " from CFATransactions c, " & IIf(mTrnDate = mworkingdate, "DailyTransactions ", " " & GetTrnMonthTableName(mTrnDate, True) & "  ") & " m ,accounts a, " & _
                       " accounttype at , Customer cu " & " where  a.customernumber = cu.code and c.TDBatchNumber = m.TDBatchNumber and m.TrnDate = c.TrnDate and " & _
                       " m.actype = at.code and m.acno = a.acno  and m.status = 0  " & _
                       " and c.TDBatchNumber = " & mTDBatchNo & " and m.TrnDate = '" & GetDateStringForSQL(mTrnDate, False) & "' and c.BranchCode = " & _
                       mbranchcode & " " & IIf(mTrnAuto <> 0 And mForInterest = True And mAdvicePrint = True, " and c.dailyauto = " & mTrnAuto & " and m.auto =c.dailyauto ", "") & " " & _
                    IIf(mIsBorrower, IIf(mCredit = 0, " order by m.crdr ", " order by m.crdr desc "), " and isborrowertype = 0 ") & " "
                Else
                    ' The left join keeps transaction rows that have no CFA record, with null c columns.
                    ' Borrower account types show their GL account number in place of acno.
                    strSql = " select 0 as Voutype," & _
                    "t.glaccountnumber,c.Acno as cfaacno,c.borroweracno,c.currentacno,c.rbiacno," & _
                    "'" & GetDateStringForSQL(mTrnDate, False) & "' as Workingdate,t.alphacode,t.accountname,a.name, " & _
                    " " & GetIsNullForSQL() & "((Select top 1 rate1 from intratemaster where acno = m.acno and branchcode = m.branchcode and ratetype = 2  " & _
                    vbTab & "and startingdate <='" & GetDateStringForSQL(mTrnDate, False) & "' and endingdate >='" & GetDateStringForSQL(mTrnDate, False) & "' order by startingdate),0) as Rate1, " & _
                    "case when " & GetIsNullForSQL() & "(t.borroweractype,0) <> 0 then t.glaccountnumber when " & GetIsNullForSQL() & "(t.isborrowertype,0) = 1 then t.glaccountnumber else m.acno end as acno, " & _
                    " " & GetIsNullForSQL() & "(c.IsBorrowingTrn,0) as IsBorrowingTrn ,c.crdr as cfacrdr,m.Crdr as mCrdr,m.auto,m.ValueDate as AsOnDate,m.trndate as transferdate,m.amount,m.particulars, " & _
                      " (SElect  Substring(p.OldAcNo,1,charindex('-',p.OldAcNo)-1)   from AccountMapping p    where p.acno = m.acno )   as FieldAcType    " & _
                   "from " & If(mTrnDate = mworkingdate, "dailytransactions", GetTrnMonthTableName(mTrnDate, True)) & " m left outer join cfatransactions c on c.tdbatchnumber = m.tdbatchnumber and m.trndate = c.trndate" & _
                    " and c.dailyauto=m.auto " & _
                    " ,accounttype t ,accounts a " & _
                    "where a.acno =m.acno and  m.actype = t.code And m.tdbatchnumber = " & mTDBatchNo & " " & _
                    "And m.trndate = '" & GetDateStringForSQL(mTrnDate, False) & "' and m.BranchCode = " & mbranchcode & " " & _
                    "order by m.Auto "

                End If

            End If
            ' Every branch produces a query with the same column names that the report fields and
            ' the lookups below read, such as Amount, CFACrdr, RBIAcNo and borrowerAcNo.
            rstData = OpenDataTable(strSql, "", True)
            ' The query text is logged only after OpenDataTable returns, so a query that throws is
            ' not logged here.
            AddToLog("GetCFAVoucherPrint", strSql)
            ' Exit Function leaves the return value unset, so the caller receives Nothing.
            If rstData.Rows.Count() = 0 Then
                blnData = False : Exit Function
            End If

            ' Every name lookup reads only the first row; null account numbers are passed as 0.
            Dim objClsAcTypes As New dAccounts()
            If mIsBorrower Then
                ' For borrower vouchers the first name comes from RBIAcNo, and mCurName stays
                ' empty.
                mBorroName = objClsAcTypes.GetOnlyAcName(IIf(IsDBNull(rstData.Rows(0)!RBIAcNo), 0, rstData.Rows(0)!RBIAcNo), False)
            Else
                mBorroName = objClsAcTypes.GetOnlyAcName(IIf(IsDBNull(rstData.Rows(0)!cfaacno), 0, rstData.Rows(0)!cfaacno), False)

                mCurName = objClsAcTypes.GetOnlyAcName(IIf(IsDBNull(rstData.Rows(0)!rbiacno), 0, rstData.Rows(0)!rbiacno), False)
                ' Concatenating with "" turns a DBNull into an empty string, and Val then gives 0.
                mBorroGLAcNo = GetGLAccountnumber(gAccountType(Val(rstData.Rows(0)!borrowerAcNo & "")))

            End If


            ' Both voucher kinds take AcName from the borrower account.
            AcName = objClsAcTypes.GetOnlyAcName(IIf(IsDBNull(rstData.Rows(0)!borrowerAcNo), 0, rstData.Rows(0)!borrowerAcNo), False)

            ' An advice always uses 10239, and a non-advice interest voucher uses 13429. Otherwise
            ' the choice depends on CFACrdr and mIsBorrower: for example, CFACrdr 6 with
            ' mIsBorrower True gives 13348. The interest check comes first, so a null cfacrdr from
            ' the left-join query is never compared.
            Dim mRptID As Integer
            If mAdvicePrint = False Then
                If mForInterest Then
                    mRptID = 13429
                Else
                    If rstData.Rows(0)!CFACrDR = 6 Then
                        If mIsBorrower Then
                            mRptID = 13348
                        Else
                            mRptID = 10237
                        End If
                    Else
                        If mIsBorrower Then
                            mRptID = 13356
                        Else
                            mRptID = 10238
                        End If
                    End If
                End If
            Else
                mRptID = 10239
            End If
            ' If the report cannot be loaded, nothing below runs and no error is raised.
            If rptObj.GetReport(mRptID, Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then
                Dim objClsFuncs As New clsFunctions
                ' Only the first row's Amount is converted, in English, with the currency code
                ' placed before the words.
                AmtInWord = objClsFuncs.AmountToWords(rstData.Rows(0)!Amount, 0, 0, clsFunctions.AmountToWordFormatTypeEnum.DispCurrCode, "", "", clsFunctions.CurrCodePosEnum.Before, True, "en")

                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
                ' The single quotes make the formula a Crystal string literal.
                rptObj.m_Report.DataDefinition.FormulaFields("AmountInWord").Text = "'" & AmtInWord & "'"
                ' Any exception while setting RepTitle or txtBnkName1, for example an object
                ' missing from the chosen layout, is ignored so the report is still produced.
                Try
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepSubTitle

                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName1"), TextObject).Text = gStrRepHeader
                Catch ex As Exception
                End Try
                ' If rptBorroVoucher cannot be bound, the outer catch also skips the main report's
                ' mCurName and mBorroName formulas below it.
                Try
                    rptObj.m_Report.Subreports("rptBorroVoucher").Database.Tables(0).SetDataSource(rstData)
                    If mIsBorrower = False Then
                        Try
                            ' Replace doubles single quotes so a name such as Bank's becomes
                            ' 'Bank''s' and the formula stays a valid literal.
                            rptObj.m_Report.Subreports(0).DataDefinition.FormulaFields("mBorroName").Text = " '" & Replace(AcName, "'", "''") & "' "


                            rptObj.m_Report.Subreports(0).DataDefinition.FormulaFields("mCurName").Text = " '" & Replace(mCurName, "'", "''") & "' "
                            ' The Double is converted to formula text implicitly under Option
                            ' Strict Off. This and the two formulas above go to the first
                            ' subreport by index.
                            rptObj.m_Report.Subreports(0).DataDefinition.FormulaFields("BorrGLAcNO").Text = mBorroGLAcNo
                        Catch ex As Exception
                        End Try
                    End If
                    ' The main report's mCurName receives mBorroName: the RBIAcNo name for
                    ' borrowers, otherwise the cfaacno name. Its mBorroName receives the borrower
                    ' account's name.
                    rptObj.m_Report.DataDefinition.FormulaFields("mCurName").Text = " '" & Replace(mBorroName, "'", "''") & "' "
                    rptObj.m_Report.DataDefinition.FormulaFields("mBorroName").Text = " '" & Replace(AcName, "'", "''") & "' "
                Catch ex As Exception
                End Try


                ' The main report gets the same table as the subreport, bound after the
                ' subreport's formulas are set.
                rptObj.m_Report.Database.Tables(0).SetDataSource(rstData)
                ' The advice layout gets mIsForInt as the string '0' or '1'; a failure to set it
                ' is ignored.
                If mAdvicePrint = True Then
                    Try
                        If mForInterest = False Then
                            rptObj.m_Report.DataDefinition.FormulaFields("mIsForInt").Text = "'0'"
                        Else
                            rptObj.m_Report.DataDefinition.FormulaFields("mIsForInt").Text = "'1'"
                        End If
                    Catch ex As Exception
                    End Try
                End If
                ' blnData becomes True only after the report is fully bound, just before it is
                ' returned.
                blnData = True
                GetCFAVoucherPrint = rptObj.m_Report
            Else
            End If
        Catch ex As Exception
            ' The error is wrapped with the method name and g_modName before being rethrown.
            Throw (LANVOVEXError(ex, "GetCFAVoucherPrint", g_modName, True))
        End Try
    End Function


#End Region
End Class
