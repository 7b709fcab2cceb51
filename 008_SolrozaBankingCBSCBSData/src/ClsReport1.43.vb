' Builds a Crystal Reports document that lists loan securities and, for each one, which of its
' mapped documents have been received. The method first runs a security query into mDt. That query
' is chosen by range or mortgage mode and by database type. If it returns no rows, the method
' stops and returns Nothing. Otherwise it runs a matching document query into mdtDocument, loads
' one of two report layouts through clsCallReport, binds both tables to the main report and its
' sub-reports, and returns the layout's ReportDocument. In mortgage mode, a usedamount pre-check
' decides which security table both later queries read, so that check must run before either of
' them is built.
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReport1
    Inherits clsCommon


    ''' <summary>
    ''' Builds the document-receipt report. With MortgageWise False, it covers the securities of
    ''' accounts mStartAcNo to mEndAcNo inclusive. With MortgageWise True, it covers only the
    ''' securities of MortGageNo, and the range is not used. blnData is True when a report is
    ''' returned and False when no securities match.
    ''' </summary>
    Public Function GetDocumentReceiveReport(ByRef blnData As Boolean, ByVal mStartAcNo As Double, _
                                                    ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, _
                                                    ByVal mBranchCode As Integer, ByVal UserID As String, _
                                                    ByVal TerminalID As Integer, ByVal MortGageNo As Integer, _
                                                    Optional ByVal MortgageWise As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Try
            ' Security rows. They feed table 0 of the main report and, in mortgage mode, the
            ' name-detail sub-report as well.
            Dim mDt As DataTable
            ' Document rows with their received flag, bound only to the rptDocRec sub-report.
            Dim mdtDocument As DataTable
            Dim objReport As clsCallReport
            Dim mSQLString As String
            ' Set only in mortgage mode by the usedamount pre-check. In range mode it stays False
            ' and is never read, because every use sits inside the MortgageWise branches.
            Dim SecChqNonChq As Boolean
            ' Each database type gets its own SQL text. The column aliases must stay identical
            ' across the branches, because the report binds to them by name.
            If Not MortgageWise Then
                ' The Mysql value selects the text written with nvl and ||. Any other DBType
                ' value, Oracle included, takes the branch below written with isnull and +. Amount
                ' is the LimitAccount amount, shown as 0 where no limit row joins.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Mysql Then

                    ' Both ends of the account range are written into the SQL text, and BETWEEN
                    ' includes both ends.
                    mSQLString = "Select Adv.SecurityId, Adv.Acno, Adv.SecurityValue," _
                        & "nvl(la.Amount,0) as Amount, Adv.Name , nvl(Adv.Add1,'') || " _
                        & " nvl(Adv.Add2,'') || nvl(Adv.Add3,'') as Add1, Adv.RevenueSurveyNo, Adv.FinalPlotNo, " _
                        & " Adv.NorthBoundry, Adv.EastBoundry, Adv.WestBoundry, Adv.SouthBoundry, Adv.CarpetAres, " _
                        & " C.Name as CustomerName, nvl(C.ResAddress1,'') || nvl(C.ResAddress2,'') || " _
                        & " nvl(C.ResAddress3,'') as ResAddress1, C.ResCity, C.ResPin, C.ResPhone1,Adv.CitySurveyNo " _
                        & ",adv.valuationamount, adv.insurableamount" _
                        & " from " _
                        & " AdvanceSecurity Adv" _
                        & " Left Outer Join Accounts A on A.Acno = Adv.Acno" _
                        & " Left Outer Join " _
                        & " Customer C on A.CustomerNumber = C.Code " _
                        & " LEFT OUTER JOIN " _
                        & " LimitAccount LA ON Adv.Branchcode = LA.Branchcode AND Adv.Acno = LA.AcNo " _
                        & " where Adv.Status <> 9 and Adv.Acno Between " & mStartAcNo & " And " & mEndAcNo & " And A.Status <> 9 and " & GetIsNullForSQL() & "(LA.TodAtInt,0)= 0 and " _
                        & " " & GetIsNullForSQL() & "(LA.Status,0) <> 9  "
                Else
                    ' In both branches, A.Status is tested in the WHERE clause, so a security
                    ' whose account has no Accounts row yields a null status, fails the <> 9 test
                    ' and is dropped. The LimitAccount tests wrap their columns in the null
                    ' function, so a security with no limit row passes them. For example, a limit
                    ' row with TodAtInt 1 removes its security, while a missing limit row counts
                    ' as TodAtInt 0 and keeps it.
                    mSQLString = "Select Adv.SecurityId, Adv.Acno, Adv.SecurityValue," _
                    & "isnull(la.Amount,0) as Amount, Adv.Name , isnull(Adv.Add1,'') + " _
                    & " isnull(Adv.Add2,'') + isnull(Adv.Add3,'') as Add1, Adv.RevenueSurveyNo, Adv.FinalPlotNo, " _
                    & " Adv.NorthBoundry, Adv.EastBoundry, Adv.WestBoundry, Adv.SouthBoundry, Adv.CarpetAres, " _
                    & " C.Name as CustomerName, isnull(C.ResAddress1,'') + isnull(C.ResAddress2,'') + " _
                    & " isnull(C.ResAddress3,'') as ResAddress1, C.ResCity, C.ResPin, C.ResPhone1,Adv.CitySurveyNo " _
                    & ",adv.valuationamount, adv.insurableamount" _
                    & " from " _
                    & " AdvanceSecurity Adv" _
                    & " Left Outer Join Accounts A on A.Acno = Adv.Acno" _
                    & " Left Outer Join " _
                    & " Customer C on A.CustomerNumber = C.Code " _
                    & " LEFT OUTER JOIN " _
                    & " LimitAccount AS LA ON Adv.Branchcode = LA.Branchcode AND Adv.Acno = LA.AcNo " _
                    & " where Adv.Status <> 9 and Adv.Acno Between " & mStartAcNo & " And " & mEndAcNo & " And A.Status <> 9 and " & GetIsNullForSQL() & "(LA.TodAtInt,0)= 0 and " _
                    & " " & GetIsNullForSQL() & "(LA.Status,0) <> 9 "
                End If
            Else
                mDt = New DataTable
                ' The mortgage number is written into the SQL text. This check uses the null
                ' function of the configured database type.
                mSQLString = " select mortgageno  from SecurityMaster where  mortgageno = " & MortGageNo & " and status = 0 and authorised = 1 "
                ' Any security with an authorised, active transaction of trntype 3 is left out.
                ' The same filter is repeated on every mortgage-wise security query, so the
                ' pre-check and the report rows agree.
                mSQLString = mSQLString & " and securityid not in (select Securityid from securityTrans where trntype=3 and authorised=1 and status=0)"
                ' A row comes back only when the mortgage has active, authorised securities whose
                ' usedamount totals zero; a null usedamount counts as zero. No row means either
                ' some amount is used or no qualifying security exists, and both cases take the
                ' account-based queries below.
                mSQLString = mSQLString & " group by mortgageno  having sum(" & GetIsNullForSQL() & "(usedamount,0)) = 0 "
                ' Example: a mortgage whose two qualifying securities have usedamount NULL and 0
                ' sums to 0 and returns one row, so the AdvanceSecurityMaster query runs. If one
                ' of them had usedamount 5000, the sum is 5000, no row comes back, and the
                ' AdvanceSecurity queries run.
                mDt = OpenDataTable(mSQLString, , True)
                ' The flag is read again by the mortgage-wise document query, which joins the same
                ' table the security query reads, so the security rows and the document rows come
                ' from one source.
                If mDt.Rows.Count > 0 Then
                    SecChqNonChq = False
                Else
                    SecChqNonChq = True
                End If

                ' Every branch below assigns the whole string rather than appending to it, so the
                ' pre-check text never carries into the security query.
                mSQLString = String.Empty

                ' True reads the securities through AdvanceSecurity with their accounts and
                ' limits. False reads them from AdvanceSecurityMaster, where no account or limit
                ' figures are joined.
                If SecChqNonChq = True Then
                    ' For MySQL, the mortgage's securities are reached through their accounts.
                    ' SecurityData gives each account that holds any security of this mortgage,
                    ' and then every AdvanceSecurity row on those accounts is reported, so other
                    ' securities on such an account also appear. ClearBalance comes from
                    ' accountmaster, joined by account number.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Mysql Then

                        ' The mortgage number is selected as a constant column, so every row
                        ' carries it for the report's grouping and headings.
                        mSQLString = "Select " & MortGageNo & "  as MortGageNo , am.ClearBalance,Adv.AdvocateName,Adv.ValuationDate,Adv.ValuerName,Adv.TitleDate,Adv.SecurityId, Adv.Acno, Adv.SecurityValue," _
                                        & "nvl(la.Amount,0) as Amount,  Adv.Name , nvl(Adv.Add1,'') || nvl(Adv.Add2,'') || nvl(Adv.Add3,'') as Add1, Adv.RevenueSurveyNo, Adv.FinalPlotNo, " _
                                        & " Adv.NorthBoundry, Adv.EastBoundry, Adv.WestBoundry, Adv.SouthBoundry, Adv.CarpetAres, " _
                                        & " C.Name as CustomerName, nvl(C.ResAddress1,'') || nvl(C.ResAddress2,'') || nvl(C.ResAddress3,'') as ResAddress1, C.ResCity, C.ResPin, C.ResPhone1,Adv.CitySurveyNo " _
                                        & ",adv.valuationamount, adv.insurableamount " _
                                        & " from " _
                                        & " AdvanceSecurity Adv " _
                                        & " Left Outer Join Accounts A on A.Acno = Adv.Acno  " _
                                        & " Left Outer Join " _
                                        & " Customer C on A.CustomerNumber = C.Code   " _
                                        & " left outer join accountmaster am on A.Acno = Am.Acno " _
                                        & " LEFT OUTER JOIN " _
                                        & " LimitAccount LA ON Adv.Branchcode = LA.Branchcode AND Adv.Acno = LA.AcNo  " _
                                        & " where Adv.Status <> 9 and Adv.Acno in (select distinct  acno from SecurityData where SecurityId in (select securityid from SecurityMaster where MortgageNo = " & MortGageNo & " )) And A.Status <> 9 and " & GetIsNullForSQL() & "(LA.TodAtInt,0)= 0 and " _
                                        & " " & GetIsNullForSQL() & "(LA.Status,0) <> 9 "
                        ' This repeats the trntype 3 exclusion from the pre-check, so securities
                        ' in that state do not appear on the report.
                        mSQLString = mSQLString & " and Adv.securityid not in (select Securityid from securityTrans where trntype=3 and authorised=1 and status=0)"
                    Else
                        ' This branch selects securities directly by securityid from
                        ' securitymaster for the mortgage. The mortgageno > 0 test means a
                        ' MortGageNo of 0 or below yields no rows, and blnData ends False. The
                        ' a.branchcode = am.branchcode test sits in WHERE, so it keeps only rows
                        ' whose accountmaster entry is in the account's branch and also drops rows
                        ' with no accountmaster match.
                        mSQLString = "Select " & MortGageNo & "  as MortGageNo , am.ClearBalance,Adv.AdvocateName,Adv.ValuationDate,Adv.ValuerName,Adv.TitleDate,Adv.SecurityId, Adv.Acno, Adv.SecurityValue," _
                        & "isnull(la.Amount,0) as Amount,  Adv.Name , isnull(Adv.Add1,'') + " _
                        & " isnull(Adv.Add2,'') + isnull(Adv.Add3,'') as Add1, Adv.RevenueSurveyNo, Adv.FinalPlotNo, " _
                        & " Adv.NorthBoundry, Adv.EastBoundry, Adv.WestBoundry, Adv.SouthBoundry, Adv.CarpetAres, " _
                        & " C.Name as CustomerName, isnull(C.ResAddress1,'') + isnull(C.ResAddress2,'') + " _
                        & " isnull(C.ResAddress3,'') as ResAddress1, C.ResCity, C.ResPin, C.ResPhone1,Adv.CitySurveyNo " _
                        & ",adv.valuationamount, adv.insurableamount " _
                        & " from " _
                        & " AdvanceSecurity Adv " _
                        & " Left Outer Join Accounts A on A.Acno = Adv.Acno " _
                        & " Left Outer Join " _
                        & " Customer C on A.CustomerNumber = C.Code " _
                        & " left outer join accountmaster am on A.Acno = Am.Acno " _
                        & " LEFT OUTER JOIN " _
                        & " LimitAccount AS LA ON Adv.Branchcode = LA.Branchcode AND Adv.Acno = LA.AcNo  " _
                        & " where Adv.Status <> 9 And A.Status <> 9 and " & GetIsNullForSQL() & "(LA.TodAtInt,0)= 0 and " _
                        & " " & GetIsNullForSQL() & "(LA.Status,0) <> 9  and adv.securityid in (select Securityid from securitymaster where MortgageNo = " & MortGageNo & " and mortgageno > 0 ) and a.branchcode = am.branchcode  "
                        mSQLString = mSQLString & " and Adv.securityid not in (select Securityid from securityTrans where trntype=3 and authorised=1 and status=0)"
                    End If
                Else
                    ' Nothing draws on this mortgage, so ClearBalance and Amount are fixed at 0.
                    ' The customer is reached through securitymaster.CustomerNo instead of through
                    ' an account.
                    Dim mConcat As String = If(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, " || ", " + ")
                    ' The comma joins act as inner joins. A security is listed only if
                    ' securitymaster has its row and that row's CustomerNo matches a customer
                    ' code. Adv.Status is wrapped in the null function, so a null status counts as
                    ' 0 and passes the <> 9 test. mConcat is || for Oracle and + for every other
                    ' type, and it joins the three address parts of Add1 and ResAddress1.
                    mSQLString = "Select " & MortGageNo & "  as MortGageNo , 0 as ClearBalance,Adv.AdvocateName,Adv.ValuationDate,Adv.ValuerName,Adv.TitleDate,Adv.SecurityId, Adv.Acno, Adv.SecurityValue," _
                    & "0 as Amount,  Adv.Name , " & GetIsNullForSQL() & "(Adv.Add1,'')" & mConcat _
                    & " " & GetIsNullForSQL() & "(Adv.Add2,'')" & mConcat & GetIsNullForSQL() & "(Adv.Add3,'') as Add1, Adv.RevenueSurveyNo, Adv.FinalPlotNo, " _
                    & " Adv.NorthBoundry, Adv.EastBoundry, Adv.WestBoundry, Adv.SouthBoundry, Adv.CarpetAres, " _
                    & " C.Name as CustomerName, " & GetIsNullForSQL() & "(C.ResAddress1,'')" & mConcat _
                    & GetIsNullForSQL() & "(C.ResAddress2,'')" & mConcat _
                    & " " & GetIsNullForSQL() & "(C.ResAddress3,'') as ResAddress1, C.ResCity, C.ResPin, C.ResPhone1,Adv.CitySurveyNo " _
                    & ",adv.valuationamount, adv.insurableamount " _
                    & " from " _
                    & " AdvanceSecurityMaster Adv,securitymaster s ,customer c  where " & GetIsNullForSQL() & "(Adv.Status,0) <> 9  and s.securityid = adv.securityid and s.CustomerNo = C.Code  and adv.securityid in (select Securityid from securitymaster where MortgageNo = " & MortGageNo & " ) "
            ' The trntype 3 exclusion is appended here too, matching the pre-check that chose this
            ' branch.
            mSQLString = mSQLString & " and Adv.securityid not in (select Securityid from securityTrans where trntype=3 and authorised=1 and status=0)"
                End If

            End If

            ' The security query runs once, whichever branch built it. A database error here is
            ' caught below and rethrown, so no report is built.
            mDt = New DataTable
            mDt = OpenDataTable(mSQLString, , True)

            ' With no security rows, the document query and the report load are skipped. blnData
            ' gets False, because 0 converts to False, and the caller gets Nothing.
            If mDt.Rows.Count = 0 Then
                blnData = 0
                GetDocumentReceiveReport = Nothing
                Exit Function
            End If
            
            ' The document query follows the same MortgageWise choice as the security query. Range
            ' mode returns rows keyed by Acno, and mortgage mode returns rows keyed by securityid.
            If Not MortgageWise Then
                ' In every document query, derived table a turns each DocumentMasterMapping row
                ' into one row per listed document. M.Auto IN over the twenty DocumentNId columns,
                ' with null slots turned into 0, pairs the mapping's SecurityNature with each
                ' DocumentMaster row it names. Joining a to documentReceivemaster d on security
                ' nature then lists, for every nature that has a received-document row in scope,
                ' all documents mapped to that nature.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Mysql Then

                    ' The two halves of the union are joined by UNION ALL, so they are not
                    ' de-duplicated against each other. The first half matches received documents
                    ' by account number and security nature. The second half matches them by
                    ' security id through AdvanceSecurity and reports the owning security's
                    ' account.
                    mSQLString = "Select distinct a.Auto, A.Description, A.SecurityNature, D.Acno , " _
                        & "(Select nvl(UnitsofMeasure1 ,'') || nvl(UnitsofMeasure2,'') from documentReceivemaster dr" _
                        & " where dr.acno = d.acno and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature ) as Units," _
                        & " Case When nvl ((Select dr.DocumentCode from documentReceivemaster dr" _
                        & " where dr.acno = d.acno and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature),0) = 0" _
                        & " then 'N' else 'Y'  end as DocRec" _
                        & " from" _
                        & " documentReceivemaster d ,(Select M.Auto, D.SecurityNature, M.Description " _
                        & " from DocumentMasterMapping D, DocumentMaster M where " _
                        & " M.Auto in (nvl(Document1Id,0), " _
                        & " nvl(Document2Id,0), nvl(Document3Id,0), nvl(Document4Id,0), nvl(Document5Id,0), nvl(Document6Id,0), nvl(Document7Id,0), nvl(Document8Id,0) , nvl(Document9Id,0) , " _
                        & " nvl(Document10Id,0),nvl(Document11Id,0),nvl(Document12Id,0), nvl(Document13Id,0) , " _
                        & " nvl(Document14Id,0) , nvl(Document15Id,0), nvl(Document16Id,0), nvl(Document17Id,0), " _
                        & " nvl(Document18Id,0) , nvl(Document19Id,0) , nvl(Document20Id,0) )) a where " _
                        & " d.sECURITYNATURE = a.SecurityNature And D.Acno between " & mStartAcNo & " And " & mEndAcNo
                    ' DocRec worked case: if documentReceivemaster holds a row with this security
                    ' id and documentcode 7, the subquery returns 7, which is not 0, so the flag
                    ' is 'Y'. With no such row, the subquery gives NULL, the null function turns
                    ' it into 0, and the flag is 'N'. Units joins the two unit-of-measure texts of
                    ' the matching row, with missing parts as empty strings. Rows whose securityid
                    ' is null or 0 never count in this half.
                    mSQLString = mSQLString & " Union All Select distinct a.Auto, A.Description, A.SecurityNature, s.Acno , " _
                        & "(Select nvl(UnitsofMeasure1 ,'') || nvl(UnitsofMeasure2,'') " _
                        & " from documentReceivemaster dr" _
                        & " where dr.securityid = d.securityid and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature and nvl(dr.securityid,0) <> 0) as Units, " _
                        & " Case When nvl ((Select dr.DocumentCode from documentReceivemaster dr" _
                        & " where dr.documentcode= A.Auto and dr.securityid = d.securityid and nvl(dr.securityid,0) <> 0),0) = 0 " _
                        & " then 'N' else 'Y'  end as DocRec" _
                        & " from" _
                        & " documentReceivemaster d , (Select M.Auto, D.SecurityNature, M.Description " _
                        & " from DocumentMasterMapping D, " _
                        & " DocumentMaster M where " _
                        & " M.Auto in (nvl(Document1Id,0), " _
                        & " nvl(Document2Id,0), nvl(Document3Id,0), nvl(Document4Id,0), " _
                        & " nvl(Document5Id,0), nvl(Document6Id,0), nvl(Document7Id,0), nvl(Document8Id,0) , nvl(Document9Id,0) ,  " _
                        & " nvl(Document10Id,0),nvl(Document11Id,0),nvl(Document12Id,0), nvl(Document13Id,0) , " _
                        & " nvl(Document14Id,0) , " _
                        & " nvl(Document15Id,0), nvl(Document16Id,0), nvl(Document17Id,0), " _
                        & " nvl(Document18Id,0) , nvl(Document19Id,0) , nvl(Document20Id,0) )) a " _
                        & " ,advancesecurity  s where " _
                        & " d.sECURITYNATURE = a.SecurityNature and d.securityid =s.securityid and s.acno Between " & mStartAcNo & " And " & mEndAcNo
                    ' Order By applies to the whole union, so the sub-report receives the document
                    ' rows grouped by account number.
                    mSQLString = mSQLString & " Order By Acno"
                Else

                    ' A received row with a null securityid can still feed the first half through
                    ' its Acno. The second half needs d.securityid to equal an advancesecurity
                    ' securityid, and a comparison with null is never true, so such rows reach the
                    ' second half only if they match in that way.
                    mSQLString = "Select distinct a.Auto, A.Description, A.SecurityNature, D.Acno , " _
                        & "(Select isnull(UnitsofMeasure1 ,'') + isnull(UnitsofMeasure2,'') from documentReceivemaster dr" _
                        & " where dr.acno = d.acno and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature ) as Units," _
                        & " Case When isnull ((Select dr.DocumentCode from documentReceivemaster dr" _
                        & " where dr.acno = d.acno and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature),0) = 0" _
                        & " then 'N' else 'Y'  end as DocRec" _
                        & " from" _
                        & " documentReceivemaster d ,(Select M.Auto, D.SecurityNature, M.Description " _
                        & " from DocumentMasterMapping D, DocumentMaster M where " _
                        & " M.Auto in (isnull(Document1Id,0), " _
                        & " isnull(Document2Id,0), isnull(Document3Id,0), isnull(Document4Id,0), isnull(Document5Id,0), isnull(Document6Id,0), isnull(Document7Id,0), isnull(Document8Id,0) , isnull(Document9Id,0) , " _
                        & " isnull(Document10Id,0),isnull(Document11Id,0),isnull(Document12Id,0), isnull(Document13Id,0) , " _
                        & " isnull(Document14Id,0) , isnull(Document15Id,0), isnull(Document16Id,0), isnull(Document17Id,0), " _
                        & " isnull(Document18Id,0) , isnull(Document19Id,0) , isnull(Document20Id,0) )) a where " _
                        & " d.sECURITYNATURE = a.SecurityNature And D.Acno between " & mStartAcNo & " And " & mEndAcNo
                    ' In this second half, the DocRec subquery does not test security nature,
                    ' while the Units subquery does. So a document code received for the security
                    ' under any nature counts as received, but its units are shown only when the
                    ' nature matches as well.
                    mSQLString = mSQLString & " Union All Select distinct a.Auto, A.Description, A.SecurityNature, s.Acno , " _
                        & "(Select isnull(UnitsofMeasure1 ,'') + isnull(UnitsofMeasure2,'') " _
                        & " from documentReceivemaster dr" _
                        & " where dr.securityid = d.securityid and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature and isnull(dr.securityid,0) <> 0) as Units, " _
                        & " Case When isnull ((Select dr.DocumentCode from documentReceivemaster dr" _
                        & " where dr.documentcode= A.Auto and dr.securityid = d.securityid and isnull(dr.securityid,0) <> 0),0) = 0 " _
                        & " then 'N' else 'Y'  end as DocRec" _
                        & " from" _
                        & " documentReceivemaster d , (Select M.Auto, D.SecurityNature, M.Description " _
                        & " from DocumentMasterMapping D, " _
                        & " DocumentMaster M where " _
                        & " M.Auto in (isnull(Document1Id,0), " _
                        & " isnull(Document2Id,0), isnull(Document3Id,0), isnull(Document4Id,0), " _
                        & " isnull(Document5Id,0), isnull(Document6Id,0), isnull(Document7Id,0), isnull(Document8Id,0) , isnull(Document9Id,0) ,  " _
                        & " isnull(Document10Id,0),isnull(Document11Id,0),isnull(Document12Id,0), isnull(Document13Id,0) , " _
                        & " isnull(Document14Id,0) , " _
                        & " isnull(Document15Id,0), isnull(Document16Id,0), isnull(Document17Id,0), " _
                        & " isnull(Document18Id,0) , isnull(Document19Id,0) , isnull(Document20Id,0) )) a " _
                        & " ,advancesecurity  s where " _
                        & " d.sECURITYNATURE = a.SecurityNature and d.securityid =s.securityid and s.acno Between " & mStartAcNo & " And " & mEndAcNo
                    mSQLString = mSQLString & " Order By d.Acno"
                End If
            Else
                ' First half of the mortgage-wise query. Accounts come from SecurityData rows with
                ' Status <> 9 whose security belongs to the mortgage. Each received row on those
                ' accounts is listed under d.securityid, the security id stored on that received
                ' row.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Mysql Then

                    ' This query returns securityid as its first column instead of Acno.
                    ' Sub-report 10156 links on it, so the column list must stay the same in both
                    ' halves.
                    mSQLString = "Select distinct d.securityid, a.Auto, A.Description, A.SecurityNature, " _
                    & "(Select nvl(UnitsofMeasure1 ,'') || nvl(UnitsofMeasure2,'') from documentReceivemaster dr" _
                    & " where dr.acno = d.acno and " _
                    & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature ) as Units," _
                    & " Case When nvl ((Select dr.DocumentCode from documentReceivemaster dr" _
                    & " where dr.acno = d.acno and " _
                    & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature),0) = 0" _
                    & " then 'N' else 'Y'  end as DocRec" _
                    & " from" _
                    & " documentReceivemaster d ,(Select M.Auto, D.SecurityNature, M.Description " _
                    & " from DocumentMasterMapping D, DocumentMaster M where " _
                    & " M.Auto in (nvl(Document1Id,0), " _
                    & " nvl(Document2Id,0), nvl(Document3Id,0), nvl(Document4Id,0), nvl(Document5Id,0), nvl(Document6Id,0), nvl(Document7Id,0), nvl(Document8Id,0) , nvl(Document9Id,0) , " _
                    & " nvl(Document10Id,0),nvl(Document11Id,0),nvl(Document12Id,0), nvl(Document13Id,0) , " _
                    & " nvl(Document14Id,0) , nvl(Document15Id,0), nvl(Document16Id,0), nvl(Document17Id,0), " _
                    & " nvl(Document18Id,0) , nvl(Document19Id,0) , nvl(Document20Id,0) )) a where " _
                    & " d.sECURITYNATURE = a.SecurityNature And D.Acno in (select distinct acno from SecurityData where Status<>9 and SecurityId in (select securityid from SecurityMaster where mortgageno = " & MortGageNo & " ))"
                    ' Second half. Received rows are tied through s to the table picked by
                    ' SecChqNonChq and then to SecurityMaster, keeping only securities of this
                    ' mortgage. The IIf changes just the table name, so the rest of the join text
                    ' is the same for both sources. m.securityid equals d.securityid through this
                    ' chain of joins.
                    mSQLString = mSQLString & " Union All Select distinct   m.securityid, a.Auto, A.Description, A.SecurityNature, " _
                        & " (Select nvl(UnitsofMeasure1 ,'') || nvl(UnitsofMeasure2,'') " _
                        & " from documentReceivemaster dr" _
                        & " where dr.securityid = d.securityid and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature and nvl(dr.securityid,0) <> 0 ) as Units, " _
                        & " Case When nvl ((Select dr.DocumentCode from documentReceivemaster dr" _
                        & " where dr.documentcode= A.Auto and dr.securityid = d.securityid and nvl(dr.securityid,0) <> 0 ),0) = 0 " _
                        & " then 'N' else 'Y'  end as DocRec" _
                        & " from" _
                        & " documentReceivemaster d , (Select M.Auto, D.SecurityNature, M.Description " _
                        & " from DocumentMasterMapping D, " _
                        & " DocumentMaster M where " _
                        & " M.Auto in (nvl(Document1Id,0), " _
                        & " nvl(Document2Id,0), nvl(Document3Id,0), nvl(Document4Id,0), " _
                        & " nvl(Document5Id,0), nvl(Document6Id,0), nvl(Document7Id,0), nvl(Document8Id,0) , nvl(Document9Id,0) ,  " _
                        & " nvl(Document10Id,0),nvl(Document11Id,0),nvl(Document12Id,0), nvl(Document13Id,0) , " _
                        & " nvl(Document14Id,0) , " _
                        & " nvl(Document15Id,0), nvl(Document16Id,0), nvl(Document17Id,0), " _
                        & " nvl(Document18Id,0) , nvl(Document19Id,0) , nvl(Document20Id,0) )) a " _
                        & " , " & IIf(SecChqNonChq, " advancesecurity ", " AdvanceSecurityMaster ") & "  s ,SecurityMAster m where " _
                        & " d.sECURITYNATURE = a.SecurityNature and d.securityid =s.securityid and m.securityid = s.securityid and m.mortgageno = " & MortGageNo & " "
                Else

                    ' In this first half, Units and DocRec are looked up by account, security
                    ' nature and document code, not by security id.
                    mSQLString = "Select distinct d.securityid, a.Auto, A.Description, A.SecurityNature, " _
                    & "(Select isnull(UnitsofMeasure1 ,'') + isnull(UnitsofMeasure2,'') from documentReceivemaster dr" _
                    & " where dr.acno = d.acno and " _
                    & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature ) as Units," _
                    & " Case When isnull ((Select dr.DocumentCode from documentReceivemaster dr" _
                    & " where dr.acno = d.acno and " _
                    & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature),0) = 0" _
                    & " then 'N' else 'Y'  end as DocRec" _
                    & " from" _
                    & " documentReceivemaster d ,(Select M.Auto, D.SecurityNature, M.Description " _
                    & " from DocumentMasterMapping D, DocumentMaster M where " _
                    & " M.Auto in (isnull(Document1Id,0), " _
                    & " isnull(Document2Id,0), isnull(Document3Id,0), isnull(Document4Id,0), isnull(Document5Id,0), isnull(Document6Id,0), isnull(Document7Id,0), isnull(Document8Id,0) , isnull(Document9Id,0) , " _
                    & " isnull(Document10Id,0),isnull(Document11Id,0),isnull(Document12Id,0), isnull(Document13Id,0) , " _
                    & " isnull(Document14Id,0) , isnull(Document15Id,0), isnull(Document16Id,0), isnull(Document17Id,0), " _
                    & " isnull(Document18Id,0) , isnull(Document19Id,0) , isnull(Document20Id,0) )) a where " _
                    & " d.sECURITYNATURE = a.SecurityNature And D.Acno in (select distinct acno from SecurityData where Status<>9 and SecurityId in (select securityid from SecurityMaster where mortgageno = " & MortGageNo & " ))"
                    mSQLString = mSQLString & " Union All Select distinct   m.securityid, a.Auto, A.Description, A.SecurityNature, " _
                        & " (Select isnull(UnitsofMeasure1 ,'') + isnull(UnitsofMeasure2,'') " _
                        & " from documentReceivemaster dr" _
                        & " where dr.securityid = d.securityid and " _
                        & " dr.documentcode= A.Auto and dr.securitynature = d.Securitynature and isnull(dr.securityid,0) <> 0 ) as Units, " _
                        & " Case When isnull ((Select dr.DocumentCode from documentReceivemaster dr" _
                        & " where dr.documentcode= A.Auto and dr.securityid = d.securityid and isnull(dr.securityid,0) <> 0 ),0) = 0 " _
                        & " then 'N' else 'Y'  end as DocRec" _
                        & " from" _
                        & " documentReceivemaster d , (Select M.Auto, D.SecurityNature, M.Description " _
                        & " from DocumentMasterMapping D, " _
                        & " DocumentMaster M where " _
                        & " M.Auto in (isnull(Document1Id,0), " _
                        & " isnull(Document2Id,0), isnull(Document3Id,0), isnull(Document4Id,0), " _
                        & " isnull(Document5Id,0), isnull(Document6Id,0), isnull(Document7Id,0), isnull(Document8Id,0) , isnull(Document9Id,0) ,  " _
                        & " isnull(Document10Id,0),isnull(Document11Id,0),isnull(Document12Id,0), isnull(Document13Id,0) , " _
                        & " isnull(Document14Id,0) , " _
                        & " isnull(Document15Id,0), isnull(Document16Id,0), isnull(Document17Id,0), " _
                        & " isnull(Document18Id,0) , isnull(Document19Id,0) , isnull(Document20Id,0) )) a " _
                        & " , " & IIf(SecChqNonChq, " advancesecurity ", " AdvanceSecurityMaster ") & "  s ,SecurityMAster m where " _
                        & " d.sECURITYNATURE = a.SecurityNature and d.securityid =s.securityid and m.securityid = s.securityid and m.mortgageno = " & MortGageNo & " "
                End If
        End If
            ' Document rows are loaded only after the security query has returned at least one
            ' row.
            mdtDocument = New DataTable
            ' The document query runs only here, after its text is complete. An empty result is
            ' not checked, so the sub-report then gets an empty table.
            mdtDocument = OpenDataTable(mSQLString, , True)

            ' GetReport loads a layout by number into m_Report and reports success as a Boolean.
            ' Range mode uses 10120 and mortgage mode uses 10156.
            objReport = New clsCallReport()
            If Not MortgageWise Then
                ' If the report layout cannot be loaded, Nothing is returned and blnData keeps
                ' whatever value the caller passed in.
                If objReport.GetReport(10120, Enums.EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    ' Table 0 of the main report and of sub-report "rptDocRec" are bound to these
                    ' tables. The .rpt files must define their fields with the same names as the
                    ' query column aliases.
                    objReport.m_Report.Database.Tables(0).SetDataSource(mDt)
                    objReport.m_Report.Subreports("rptDocRec").Database.Tables(0).SetDataSource(mdtDocument)
                Else
                    Return Nothing
                End If
            Else
                ' The mortgage layout's sub-reports are looked up by exact name, rptDocRec and
                ' RptDocNameDetail.rpt. Renaming a sub-report inside the .rpt file therefore needs
                ' the same change in these strings.
                If objReport.GetReport(10156, Enums.EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    objReport.m_Report.Database.Tables(0).SetDataSource(mDt)
                    objReport.m_Report.Subreports("rptDocRec").Database.Tables(0).SetDataSource(mdtDocument)
                    ' The name-detail sub-report is bound to the same security rows as the main
                    ' report, not to the document rows.
                    objReport.m_Report.Subreports("RptDocNameDetail.rpt").Database.Tables(0).SetDataSource(mDt)
                Else
                    Return Nothing
                End If
            End If

            ' True is returned through the ByRef flag only after both data sources are bound.
            blnData = 1
            ' The caller receives the ReportDocument held by objReport, with the main report and
            ' its sub-reports already bound to the two tables.
            Return objReport.m_Report
        Catch ex As Exception
            ' Every failure, including database errors from the queries, is rethrown wrapped with
            ' the method name and g_modName. No partial report reaches the caller.
            Throw LANVOVEXError(ex, "GetDocumentReceiveReport", g_modName, True)
        End Try
    End Function
End Class
