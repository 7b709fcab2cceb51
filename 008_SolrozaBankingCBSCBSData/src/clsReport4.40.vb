' Builds the loan master register as a Crystal report. It first loads the report layout. It then
' runs one query for the qualifying loan accounts and several queries for per-account detail:
' securities, sureties, loan references and document receipt. Security fields are first copied
' into a scratch table, with one row per field. Three queries then turn chosen field numbers into
' columns, one query per security base code. Each result is bound to a named subreport and the
' page-header text is filled in. The scratch table is dropped in the Finally block on every exit
' once its name has been set.
Imports Solroza.Banking.CBS.GenFunctions
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Returns the filled report with blnData True, or Nothing with blnData False when no account
    ''' qualifies. pFDate and PTDate must convert to DateTime; any other value throws, and the error
    ''' is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetLaonMasterReg(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFDate As Object, ByVal PTDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Const PROC_NAME As String = "GetLaonMasterReg"
        ' Both strIntoNum and TmpsecQue are left as Nothing, and only one of them is set below,
        ' depending on the database type. Concatenating Nothing yields an empty string, so only
        ' the chosen clause appears in VuSecurityQry.
        Dim strIntoNum As String
        Dim strQuery As String
        Dim dtData As New DataTable
        Dim dtdeposit As New DataTable
        Dim dtLoan As New DataTable
        Dim dtGold As New DataTable
        Dim dtJoint As New DataTable
        Dim dtDoc As New DataTable
        Dim dtIntLoanRef As New DataTable
        ' clsReport holds the loaded report in m_Report. Every subreport binding and text change
        ' below goes through that object, and it is the value returned.
        Dim clsReport As New clsCallReport
        Dim TmpsecQue As String
        ' This starts as an empty string so that Finally can tell whether a scratch table was ever
        ' named. If GetReport fails or an error occurs before naming, nothing is dropped.
        Dim SelTmpTable As String = ""
        Dim VuSecurityQry As String
        Try
            ' If the report cannot be loaded, no query runs and dtData stays the empty table
            ' created above. The row check further down then returns Nothing with blnData False,
            ' the same result as when no account matches.
            If clsReport.GetReport(9184, EnumClass.RptFileTypeEnum.Crystal, True) Then
                strQuery = "  " & _
                   "select Distinct  " & _
                   " a.baseType BaseType, a.acno,a.Name,at.AlphaCode,at.AccountName,a.AcType,c.code,c.ResAddRess1,c.ResAddRess2,c.ResAddRess3,c.ResCity,c.ResPin,  " & _
                   " cl.Descr as Classification,s.Descr as segment,ps.Descr as PrioritySector,si.Descr as SSi,  " & _
                   " h.Descr as Health,sn.Descr as SecurityCode,ln.Descr as LimitNature,  " & _
                   " l.Sanctiondate,l.Sanctiondate, "
                ' Oracle has no TOP, so each correlated subquery is limited to one row with
                ' RowNum. Which row comes back is not fixed because there is no ORDER BY. The
                ' column aliases come after the subquery here, while the other branch uses the
                ' "alias =" form.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery = strQuery & " " & _
                           " (Select ActualDate from DisbursementSchedule where acno = a.acno and rownum <=1) as ActualDate,  " & _
                           " ld.LoanMaturityDate,  " & _
                           " (Select remarks from Remarks where acno = a.acno and RowNum <= 1) as Remarks  " & _
                           " ,l.Amount ,l.DrawingPower,ld.InstalmentAmount,ld.FirstInstDate,  " & _
                           " (Select Rate1 from IntRateMaster where acno = a.acno and RateType = 2 and RowNum <=1) as IntRate ,  " & _
                           " (Select Rate1 from IntRateMaster where acno = a.acno and RateType = 3 and RowNum <=1) as PenRate "
                Else
                    ' These are the same four single-value lookups as the Oracle branch, written
                    ' with TOP 1 and "alias =" syntax. Columns added to one branch must also be
                    ' added to the other, or the main table's columns will differ by database.
                    strQuery = strQuery & " " & _
                           " ActualDate =(Select Top 1 ActualDate from DisbursementSchedule where acno = a.acno  ),  " & _
                           " ld.LoanMaturityDate,  " & _
                           " Remarks  = (Select  Top 1 remarks from Remarks where acno = a.acno )  " & _
                           " ,l.Amount ,l.DrawingPower,ld.InstalmentAmount,ld.FirstInstDate,  " & _
                           " IntRate = (Select Top 1 Rate1 from IntRateMaster where acno = a.acno and RateType = 2 ),  " & _
                           " PenRate = (Select Top 1 Rate1 from IntRateMaster where acno = a.acno and RateType = 3 ) "
                End If
                ' Each ANSI join binds to the table just before it in the comma list (c, then Ac,
                ' then l), so its ON clause can only use that table. Reordering the FROM
                ' list breaks them. Only accounts with base type 4 or 5, a status other than 9 and
                ' Authorised null or 0 are kept, and all three ranges are inclusive. The join to
                ' DisbursementSchedule repeats an account once per schedule row, and the DISTINCT
                ' above folds those repeats back into one.
                strQuery = strQuery & " " & _
               " ,ld.InstallmentType,Id.Descr as Industry,m.Descr as MRPT  , C.ResPhone1,C.ResPhone2   from Accounts a,Customer c " & _
               " left outer join ( " & GetSubQueryForLangDesc("Classification", "Descr", "Descr1", "Code") & ") cl On c.Classification = cl.Code  " & _
               " ,AccountCodes Ac " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("MRTP", "Descr", "Descr1", "Code") & ") m On ac.MRTP = m.Code " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("Industry", "Descr", "Descr1", "Code") & ") id On ac.Industry = Id.Code " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("Refinance", "Descr", "Descr1", "Code") & ") s On ac.Refinance = s.code " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("Sector", "Descr", "Descr1", "Code") & ") ps On ac.PrioritySector = ps.code " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("Scc", "Descr", "Descr1", "Code") & ") si On ac.Scc = si.code " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("Health", "Descr", "Descr1", "Code") & ") h On Ac.Health = h.code,  " & _
               " LimitAccount l " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("SecurityNature", "Descr", "Descr1", "Code") & ") sn On l.SecurityCode = sn.code " & _
               " left Outer Join ( " & GetSubQueryForLangDesc("LimitNature", "Descr", "Descr1", "Code") & ") ln On l.LimitNature = ln.code  " & _
               " left outer join DisbursementSchedule d on l.acno = d.acno" & _
               " left Outer Join LoanDetails ld     on l.acno = ld.acno,AccountType at    " & _
               "  where " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(a.Authorised,0) = 0" & _
               " and a.baseType in (4,5)  " & _
               " and a.customerNumber = c.code  " & _
               " and a.acno = ac.acno and ac.acno = l.acno    " & _
               " and " & GetIsNullForSQL() & "(l.TodatInt,0) <>1 and " & GetIsNullForSQL() & "(l.status,0) <> 9   " & _
               " and at.code = a.actype " & _
               "  and a.actype between " & pFAcType & "  and  " & pTAcType & "   and a.acno  between " & pFAcno & " and " & pTAcno & "  " & _
               " and a.OpeningDate between '" & CType(pFDate, DateTime).ToString(SQLDATEFORMAT(False)) & "' and '" & CType(PTDate, DateTime).ToString(SQLDATEFORMAT(False)) & "'   " & _
               " Order  by a.Acno "
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The name joins the 12-hour clock time, a value from 0 to 999 and the
                    ' terminal id. For example, 02:15:30 with Rnd giving 0.4567 on terminal 12
                    ' produces TempLoanMst02153045612. On Oracle this is a real table, so the
                    ' varied name makes a clash between concurrent runs unlikely.
                    SelTmpTable = "TempLoanMst" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    ' Any leftover table with the same name is removed first, because Create Table
                    ' ... AS would fail if the name already existed.
                    DropTableExist(SelTmpTable, True)
                    TmpsecQue = " Create Table " & SelTmpTable & " AS "
                Else
                    ' The leading # makes this a temporary table, created below by SELECT ...
                    ' INTO.
                    SelTmpTable = "#TempLoanMst" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    strIntoNum = " Into " & SelTmpTable & " "
                End If
                ' Copies every securitydata row with a nonzero, non-null status for accounts in
                ' the account-number and opening-date ranges. There is one row per field number,
                ' with its value in valueN, valueV or valueD. No account-type filter is applied
                ' here; the three security queries below apply it. On Oracle TmpsecQue turns this
                ' into Create Table ... AS. Elsewhere strIntoNum adds INTO just before FROM.
                VuSecurityQry = " " & _
                       TmpsecQue & _
                       " select a.SecurityBaseCode, a.acno as Acno,ac.Name ,a.SerialNumber, a.LimitNumber,a.Securitycode ,  a.status as astatus,ac.status,ac.Authorised,ac.actype, ac.OpeningDate,a.valueN, a.valueV,a.valueD,a.fieldnumber  " & _
                       strIntoNum & _
                       " from securitydata a,Accounts ac Where  " & GetIsNullForSQL() & "(a.status,0) <> 0  " & _
                       " and a.acno = ac.acno  " & _
                       " and ac.acno  between " & pFAcno & " and " & pTAcno & "     " & _
                       " and ac.OpeningDate between '" & GetDateStringForSQL(CType(pFDate, DateTime), False) & "' and '" & GetDateStringForSQL(CType(PTDate, DateTime), False) & "'    " & _
                       " Order  by Acno  "
                ' This must run before the three security queries are opened, because they all
                ' read SelTmpTable.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(VuSecurityQry, True, 180)
                Else
                    ExecuteQuery(VuSecurityQry, False, 180)
                End If
                Dim SecurityGoldQuery As String
                ' Security rows with base code 6 become dtdeposit, which is bound to the
                ' LoanAgainstFD subreport. The outer select reads one temp row per field, but
                ' fieldnumber is not among its columns. Every field row of a security therefore
                ' yields the same values, and DISTINCT collapses them into one row per acno,
                ' SerialNumber and LimitNumber. Each scalar subquery must find at most one
                ' matching row, or the database raises an error. Name comes from Accounts only
                ' when a field-1 row exists, and is '' otherwise.
                SecurityGoldQuery = " select distinct a.SecurityBaseCode, a.acno as Acno, " & GetIsNullForSQL() & " ((Select acc.Name From " & SelTmpTable & " s,Accounts  acc where s.SerialNumber = a.SerialNumber  and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 1 and s.acno =acc.acno ),'') as Name ,  " & _
                  " a.SerialNumber, a.LimitNumber,a.Securitycode,   " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber  and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 1 ),'') as VAcNo , " & _
                  " " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 2 ),'') as  DepositNumber ,  " & _
                  " " & GetIsNullForSQL() & " ((Select valueV From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 3 ),'') as  ReceiptNumber ,  " & _
                  " " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 8 ),'') as  IntRate ,  " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 4 ),'') as DepositAmt , " & _
                  " " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 6 ),'') as  MaturityDate  ,'' as PostOffName,0 as Registration " & _
                  " from " & SelTmpTable & " a,Accounts ac Where  " & GetIsNullForSQL() & "(a.status,0) <> 0   and a.acno = ac.acno  " & _
                  " and " & GetIsNullForSQL() & "(ac.status,0) <> 9 and " & GetIsNullForSQL() & "(ac.Authorised,0) = 0   and ac.actype between " & pFAcType & "  and  " & pTAcType & "    and ac.acno  between " & pFAcno & " and " & pTAcno & "   " & _
                  " and ac.OpeningDate between '" & GetDateStringForSQL(CType(pFDate, DateTime), False) & "' and '" & GetDateStringForSQL(CType(PTDate, DateTime), False) & "'   and a.SecurityBaseCode = 6" & _
                  " Order  by Acno  "
                Dim SecurityDepositQuery As String
                ' Security rows with base code 3 become dtLoan, which is bound to LoanAgLoan. The
                ' same DISTINCT pivot is used, but the field numbers differ from the base-code-6
                ' query. For example, DepositNumber is field 3 here but field 2 there, and
                ' MaturityDate is read from valueD. Change a field number only to match how that
                ' base code stores its fields.
                SecurityDepositQuery = " select distinct a.SecurityBaseCode, a.acno as Acno,ac.Name ,a.SerialNumber, a.LimitNumber,a.Securitycode,   " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber  and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 0 ),'') as VAcNo , " & _
                   " " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 3 ),'') as  DepositNumber ,  " & _
                   " " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 9 ),'') as  IntRate ,  " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 4 ),'') as DepositAmt , " & _
                   " " & GetIsNullForSQL() & " ((Select valueD From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 7 ),'') as  MaturityDate  ," & _
                   " " & GetIsNullForSQL() & " ((Select valueV From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 11 ),'') as  PostOffName  ," & _
                   " " & GetIsNullForSQL() & " ((Select valueV From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 12 ),'') as  Registration , " & _
                   " " & GetIsNullForSQL() & " ((Select valueV From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 13 ),'') as  StartCertiNo , " & _
                   " " & GetIsNullForSQL() & " ((Select valueV From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 14 ),'') as  EndCertiNo   " & _
                  " from " & SelTmpTable & " a,Accounts ac Where  " & GetIsNullForSQL() & "(a.status,0) <> 0   and a.acno = ac.acno  " & _
                  " and " & GetIsNullForSQL() & "(ac.status,0) <> 9 and " & GetIsNullForSQL() & "(ac.Authorised,0) = 0   and ac.actype between " & pFAcType & "  and  " & pTAcType & "  " & _
                  " and ac.acno  between " & pFAcno & " and " & pTAcno & "     " & _
                  " and ac.OpeningDate between '" & GetDateStringForSQL(CType(pFDate, DateTime), False) & "' and '" & GetDateStringForSQL(CType(PTDate, DateTime), False) & "'   and a.SecurityBaseCode = 3" & _
                  " Order  by Acno "
                Dim SecurityVehicalQuery As String
                ' Security rows with base code 2 become dtGold, which is bound to LoanAgainstGOLD.
                ' Fields 1, 4, 6, 7 and 8 are all read from valueN. The outer filters on account
                ' status, authorisation, type, number and opening date repeat those of the other
                ' two security queries.
                SecurityVehicalQuery = " select distinct a.SecurityBaseCode, a.acno as Acno,ac.Name ,a.SerialNumber, a.LimitNumber,a.Securitycode,   " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber  and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 1 ),'') as BooleanType ,  " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 4 ),'') as  ItemName ,  " & _
                   " " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber  and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 6 ),'') as  GrossWeight ,  " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 7 ),'') as NetWeight ,  " & GetIsNullForSQL() & " ((Select valueN From " & SelTmpTable & " s where s.SerialNumber = a.SerialNumber   and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 8 ),'') as  MarketValue   " & _
                  " from " & SelTmpTable & " a,Accounts ac Where  " & GetIsNullForSQL() & "(a.status,0) <> 0   and a.acno = ac.acno  " & _
                  " and " & GetIsNullForSQL() & "(ac.status,0) <> 9 and " & GetIsNullForSQL() & "(ac.Authorised,0) = 0   and ac.actype between " & pFAcType & "  and  " & pTAcType & " " & _
                  " and ac.acno  between " & pFAcno & " and " & pTAcno & "   " & _
                  " and ac.OpeningDate between '" & GetDateStringForSQL(CType(pFDate, DateTime), False) & "' and '" & GetDateStringForSQL(CType(PTDate, DateTime), False) & "' and a.SecurityBaseCode= 2  " & _
                  " Order  by Acno "
                Dim SurityJointQuery As String
                ' The IN subquery is correlated with su through "su.acno = acno". A surety master
                ' row therefore pairs with an account only if some SuretyAccount row with status
                ' other than 9 links them, and that account must be within the account-number
                ' range. DISTINCT removes repeats when several su rows share an account. Only the
                ' account-number range limits this set.
                SurityJointQuery = " select  Distinct su.Acno,s.Auto,c.Code,c.Name,C.ResAddress1,C.ResAddress2,C.ResAddress3,c.ResPin,ResCity     from SuretyMaster s,Customer c,SuretyAccount  su  " & _
                   " where s.auto in (select  SuretyCode from SuretyAccount where Acno between " & pFAcno & " and " & pTAcno & " and su.acno = acno and status <> 9)  " & _
                   " and s.custNo = c.code  and  s.status <> 9 and su.status <> 9 order by acno "
                ' Every loan reference in the account-number range is returned, with no status,
                ' type or date filter.
                Dim strRefQuery As String = " select  Acno,RefName,Phone from LoanReference where acno between " & pFAcno & " and " & pTAcno
                ''For New table to Show Document Receive Status.
                Dim strDocQuery As String
                ' This first half lists the documents required for a security nature. The 20
                ' DocumentNId columns of the mapping, with nulls read as 0, name which
                ' DocumentMaster entries apply, and only those with CustBankDocument = 1 are kept.
                ' DocRec is Y when at least one received row matches the account, document and
                ' security nature, and N when none does. Units joins the two measure fields with
                ' || on Oracle and + otherwise.
                strDocQuery = "Select distinct a.Auto, A.Description, A.SecurityNature, D.Acno , " & GetIsNullForSQL() & "(UnitsofMeasure1,'') " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "|| ", "+ ") & GetIsNullForSQL() & "(UnitsofMeasure2,'') as Units, " & _
                   " Case When " & GetIsNullForSQL() & " ((Select count(dr.DocumentCode) from documentReceivemaster dr where dr.acno = d.acno and dr.documentcode= A.Auto and dr.securitynature = d.Securitynature),0) = 0 then 'N' else 'Y' " & _
                   " end as DocRec from documentReceivemaster d ,(Select M.Auto, D.SecurityNature, M.Description ,m.CustBankDocument " & _
                   " from DocumentMasterMapping D, DocumentMaster M where  M.Auto in (" & _
                   GetIsNullForSQL() & "(Document1Id,0), " & _
                   " " & GetIsNullForSQL() & "(Document2Id,0), " & _
                   GetIsNullForSQL() & "(Document3Id,0), " & _
                   GetIsNullForSQL() & "(Document4Id,0), " & _
                   GetIsNullForSQL() & "(Document5Id,0)," & _
                   " " & GetIsNullForSQL() & "(Document6Id,0), " & _
                   GetIsNullForSQL() & "(Document7Id,0), " & _
                   GetIsNullForSQL() & "(Document8Id,0) , " & _
                   GetIsNullForSQL() & "(Document9Id,0) , " & _
                   " " & GetIsNullForSQL() & "(Document10Id,0)," & _
                   GetIsNullForSQL() & "(Document11Id,0)," & _
                   GetIsNullForSQL() & "(Document12Id,0), " & _
                   GetIsNullForSQL() & "(Document13Id,0) , " & _
                   " " & GetIsNullForSQL() & "(Document14Id,0) , " & _
                   GetIsNullForSQL() & "(Document15Id,0), " & _
                   GetIsNullForSQL() & "(Document16Id,0), " & _
                   GetIsNullForSQL() & "(Document17Id,0), " & _
                   " " & GetIsNullForSQL() & "(Document18Id,0) , " & _
                   GetIsNullForSQL() & "(Document19Id,0) , " & _
                   GetIsNullForSQL() & "(Document20Id,0) )) a " & _
                   " where a.CustBankDocument = 1 and  " & _
                   " d.sECURITYNATURE = a.SecurityNature And D.Acno between " & pFAcno & " and " & pTAcno

                ' The second half reaches accounts through advancesecurity by securityid, taking
                ' Acno from that table. DocRec matches received rows on securityid rather than
                ' security nature. UNION ALL keeps rows found by both halves, while DISTINCT only
                ' removes repeats within each half.
                strDocQuery = strDocQuery & " Union All" & _
                  " Select distinct a.Auto, A.Description, A.SecurityNature, s.Acno , " & GetIsNullForSQL() & "(UnitsofMeasure1 ,'') " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "|| ", "+ ") & GetIsNullForSQL() & "(UnitsofMeasure2,'') as Units, " & _
                  " Case When " & GetIsNullForSQL() & "((Select count(dr.DocumentCode) from documentReceivemaster dr where dr.acno = d.acno and dr.documentcode= A.Auto and dr.securityid = d.securityid),0) = 0 then 'N' else 'Y' " & _
                  " end as DocRec from documentReceivemaster d ," & _
                  " (Select M.Auto, D.SecurityNature, M.Description  ,m.CustBankDocument " & _
                  "  from DocumentMasterMapping D, DocumentMaster M where  M.Auto in (" & _
                  GetIsNullForSQL() & "(Document1Id,0),  " & _
                  " " & GetIsNullForSQL() & "(Document2Id,0), " & _
                  GetIsNullForSQL() & "(Document3Id,0), " & _
                  GetIsNullForSQL() & "(Document4Id,0), " & _
                  GetIsNullForSQL() & "(Document5Id,0), " & _
                  " " & GetIsNullForSQL() & "(Document6Id,0), " & _
                  GetIsNullForSQL() & "(Document7Id,0), " & _
                  GetIsNullForSQL() & "(Document8Id,0) , " & _
                  GetIsNullForSQL() & "(Document9Id,0) ,  " & _
                  " " & GetIsNullForSQL() & "(Document10Id,0)," & _
                  GetIsNullForSQL() & "(Document11Id,0)," & _
                  GetIsNullForSQL() & "(Document12Id,0), " & _
                  GetIsNullForSQL() & "(Document13Id,0) , " & _
                  " " & GetIsNullForSQL() & "(Document14Id,0) , " & _
                  GetIsNullForSQL() & "(Document15Id,0), " & _
                  GetIsNullForSQL() & "(Document16Id,0), " & _
                  GetIsNullForSQL() & "(Document17Id,0),  " & _
                  " " & GetIsNullForSQL() & "(Document18Id,0) , " & _
                  GetIsNullForSQL() & "(Document19Id,0) , " & _
                  GetIsNullForSQL() & "(Document20Id,0) )) a ," & _
                  " advancesecurity  s where  a.CustBankDocument = 1 and  d.sECURITYNATURE = a.SecurityNature and d.securityid =s.securityid" & _
                  " and s.acno Between " & pFAcno & " and " & pTAcno

                ' This ORDER BY comes after the UNION ALL, so it sorts the combined result.
                strDocQuery = strDocQuery & " Order By Acno"
                ' Every query that reads SelTmpTable is opened here. The Finally block drops the
                ' table only after these DataTables are filled, so the returned report does not
                ' depend on the table.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    dtData = OpenDataTable(strQuery, "", True)
                    dtdeposit = OpenDataTable(SecurityGoldQuery, "", True)
                    dtLoan = OpenDataTable(SecurityDepositQuery, "", True)
                    dtGold = OpenDataTable(SecurityVehicalQuery, "", True)
                    dtJoint = OpenDataTable(SurityJointQuery, "", True)
                    dtDoc = OpenDataTable(strDocQuery, "", True)
                    dtIntLoanRef = OpenDataTable(strRefQuery, "", True)
                Else
                    ' In this branch the temp-table queries run before the main query, the reverse
                    ' of the Oracle order. The main query here is also the only call passing True.
                    dtdeposit = OpenDataTable(SecurityGoldQuery, "", False)
                    dtLoan = OpenDataTable(SecurityDepositQuery, "", False)
                    dtGold = OpenDataTable(SecurityVehicalQuery, "", False)
                    dtJoint = OpenDataTable(SurityJointQuery, "", False)
                    dtDoc = OpenDataTable(strDocQuery, "", False)
                    dtIntLoanRef = OpenDataTable(strRefQuery, "", False)
                    dtData = OpenDataTable(strQuery, "", True)
                End If
            End If
            ' The main query is logged even when the report failed to load. In that case strQuery
            ' was never assigned.
            AddToLog(PROC_NAME, strQuery)
            ' The no-data check uses only the main account set. If no account qualifies, the
            ' detail tables are discarded even when they hold rows.
            If dtData.Rows.Count = 0 Then
                blnData = False
                GetLaonMasterReg = Nothing
                Exit Function
            End If
            ' Each detail table is bound to the first table of its subreport by name. A name that
            ' does not exist in the loaded layout throws, and the error passes through the Catch
            ' block.
            clsReport.m_Report.Subreports("LoanAgainstFD").Database.Tables.Item(0).SetDataSource(dtdeposit)
            clsReport.m_Report.Subreports("LoanAgLoan").Database.Tables.Item(0).SetDataSource(dtLoan)
            clsReport.m_Report.Subreports("LoanAgainstGOLD").Database.Tables.Item(0).SetDataSource(dtGold)
            clsReport.m_Report.Subreports("LoanJointName").Database.Tables.Item(0).SetDataSource(dtJoint)
            clsReport.m_Report.Subreports("DocmentRec").Database.Tables.Item(0).SetDataSource(dtDoc)
            clsReport.m_Report.Subreports("IntLoanRef").Database.Tables.Item(0).SetDataSource(dtIntLoanRef)
            ' The three page-header text objects are found by their names in the layout: the title
            ' with the working date, the global report header, and the user and terminal id.
            CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Master Report As On Date " & mworkingdate
            CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            ' The main report is bound last, after its subreports and header text have been set.
            clsReport.m_Report.Database.Tables(0).SetDataSource(dtData)
            blnData = True
            Return clsReport.m_Report

        Catch ex As Exception
            ' Every failure, including a failed date cast or a query error, is wrapped by
            ' LANVOVEXError with this procedure's name and rethrown. Finally still drops the
            ' scratch table first.
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            ' This runs on the normal return, on the early no-data exit and after an exception, so
            ' the scratch table never outlives the call once it has been named.
            If SelTmpTable.Trim <> "" Then
                DropTableExist(SelTmpTable, True)
            End If
        End Try

    End Function


End Class
