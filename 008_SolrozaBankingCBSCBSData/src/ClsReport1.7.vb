' Builds a Crystal signature-and-photo report for a range of customer codes (Accust 0) or account
' numbers (Accust 1). GetSignature turns the flags into a SQL filter and a title phrase. It fills
' a uniquely named work table with one statement that creates the table and several inserts that
' append to it. It then reads the table back sorted and binds it to the report template loaded
' through clsCallReport. Customers of basetype 1, 2 or 5 are checked against customersignatures,
' and basetype 3, 4 or 6 are checked per account through signatories and signatures, while Finally
' clears blnUseSignServer and disposes of the work table on every path.
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumResourceStrings


Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class ClsReport1
    Inherits clsCommon


    'strings which are used in all types of report


    Public Function GetSignature(ByRef blnDataChk As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal HvSign As Boolean, ByVal WoSign As Boolean, ByVal HvPhoto As Boolean, ByVal WoPhoto As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, ByVal Accust As Integer, Optional ByVal PBrGroup As Integer = 0, Optional ByVal mstBrCode As Integer = 0, Optional ByVal mEndBrCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mSqlQuery As String = ""
        Dim mObjReport As New clsCallReport
        Dim dt As New DataTable
        Dim mWhereQ As String = ""
        Dim rptHead As String = ""
        Dim TableSignature As String = ""
        ' mBrCodeQry filters account rows by a.branchcode and mCusBrCodeQry filters customer rows
        ' by ctt.branchcode; each query uses the one that matches its main alias.
        Dim mBrCodeQry, mCusBrCodeQry As String
        Try
            mWhereQ = ""
            ' The sign filter is replaced, not appended, so if both HvSign and WoSign are True the
            ' WoSign condition is kept; photo conditions are then appended to it. Example: HvSign
            ' and HvPhoto give mWhereQ " and cu.sign is not Null  and cu.Photo is Not Null " and
            ' rptHead " Having Signature & Having Photo ".
            If HvSign = True Then
                mWhereQ = " and cu.sign is not Null "
                rptHead = " Having Signature "
            End If
            If WoSign = True Then
                mWhereQ = " and cu.sign is  Null "
                rptHead = " Without Signature "
            End If
            If HvPhoto = True Then
                mWhereQ = mWhereQ & " and cu.Photo is Not Null "
                If rptHead <> "" Then
                    rptHead = rptHead & "& Having Photo "
                Else
                    rptHead = rptHead & "Having Photo "
                End If

            End If
            If WoPhoto = True Then
                mWhereQ = mWhereQ & " and  cu.Photo is Null "
                If rptHead <> "" Then
                    rptHead = rptHead & "& Without Photo "
                Else
                    rptHead = rptHead & "Without Photo "
                End If
            End If
            ' Outside the head office only the caller's own branch is listed. The head office uses
            ' the mstBrCode to mEndBrCode range, which becomes "between 0 and 0" when both
            ' optional arguments are left at 0.
            If mBranchCode <> HOBRANCHCODE Then
                mBrCodeQry = "  and a.branchcode = " & mBranchCode
                mCusBrCodeQry = "  and ctt.branchcode = " & mBranchCode
            Else
                mBrCodeQry = "  and a.branchcode between " & mstBrCode & " and " & mEndBrCode
                mCusBrCodeQry = "  and ctt.branchcode between " & mstBrCode & " and " & mEndBrCode
            End If
            ' An inverted range returns Nothing before anything is built, leaving blnDataChk as
            ' the caller passed it; Finally still runs.
            If mStartAcNo > mEndAcNo Then Return Nothing
            ' The clock makes the name unique per call, e.g. 2:05:09.37 PM gives
            ' "tmpSign14050937PM". On SQL Server the # prefix makes it a session temp table,
            ' visible only on the connection that created it, so every statement and the final
            ' read must share that connection until Finally closes it.
            Select Case DBType
                Case DataBaseTypeEnum.ORACLE
                    TableSignature = "tmpSign" & Now.ToString("HHmmssfftt")
                Case DataBaseTypeEnum.SQLSERVER
                    TableSignature = "#tmpSign" & Now.ToString("HHmmssfftt")
            End Select

            ' Everything below runs only when the report template loads; otherwise Nothing is
            ' returned and blnDataChk is left untouched.
            If mObjReport.GetReport(42, RptFileTypeEnum.Crystal, True) = True Then
                ' Accust 0 applies the range to customer codes. Customer-level rows are tagged
                ' 'CUSTOMER'/'CUS' and use the customer code as acno, while account-level rows
                ' keep their real account number.
                If Accust = 0 Then
                    mSqlQuery = ""
                    Select Case DBType
                        Case DataBaseTypeEnum.ORACLE
                            mSqlQuery = "Create Table " & TableSignature & " as "
                    End Select
                    ' This first statement creates the work table and fixes its columns:
                    ' branchcode, acno, name, photo, sign, alphacode, currencyCode. Oracle
                    ' prefixes CREATE TABLE ... AS and SQL Server adds SELECT ... INTO. Every
                    ' later INSERT supplies values by position, so any column added or reordered
                    ' here must be matched in all of them. Rows with status 9 are left out, and a
                    ' null status counts as 0.
                    mSqlQuery = mSqlQuery & " select ctt.branchcode,cast(ctt.code as numeric(15)) as  acno ,ctt.name,case when cu.Photo is null then 'No' else 'Yes' end as photo,case  when cu.sign is null then 'No' else 'Yes' end as sign,'CUSTOMER' as Alphacode,'CUS' as currencyCode  " _
               & IIf(DBType = DataBaseTypeEnum.SQLSERVER, " into " & TableSignature & " ", " ") _
               & " from customer  ctt " _
               & " inner join customersignatures cu on ctt.code =cu.custno and  " & GetIsNullForSQL() & "(cu.status,0) <> 9 " _
               & " where  ctt.code between " & mStartAcNo & " and " & mEndAcNo & " and " & GetIsNullForSQL() & "(ctt.status,0) <> 9  " _
               & " " & mWhereQ & " and ctt.basetype in (1,2,5) " & mCusBrCodeQry & " "

                    ' The second argument to ExecuteQuery differs by database and stays the same
                    ' for every statement in this method.
                    Select Case DBType
                        Case DataBaseTypeEnum.ORACLE
                            ExecuteQuery(mSqlQuery, True, 180)
                        Case DataBaseTypeEnum.SQLSERVER
                            ExecuteQuery(mSqlQuery, False, 180)
                    End Select

                    ' Only when neither "having" flag is set are customers with no active
                    ' customersignatures row added as 'No'/'No'. These inserts ignore mWhereQ, so
                    ' such customers also appear under WoSign or WoPhoto.
                    If HvSign = False And HvPhoto = False Then
                        mSqlQuery = " Insert Into " & TableSignature & " select ctt.branchcode,ctt.code as  acno ,ctt.name,'No' as photo,'No' as sign,'CUSTOMER' as Alphacode,'CUS' as currencyCode  from customer  ctt " _
               & " where  ctt.code between " & mStartAcNo & " and " & mEndAcNo & "  and ctt.basetype in (1,2,5) and " & GetIsNullForSQL() & "(ctt.status,0) <> 9  " & mCusBrCodeQry & "  and ctt.code not in (select custno from customersignatures cu where " & GetIsNullForSQL() & "(cu.status,0) <> 9 ) "
                        Select Case DBType
                            Case DataBaseTypeEnum.ORACLE
                                ExecuteQuery(mSqlQuery, True, 180)
                            Case DataBaseTypeEnum.SQLSERVER
                                ExecuteQuery(mSqlQuery, False, 180)
                        End Select
                    End If

                    ' Account-level pass for basetype 3, 4 or 6 customers, giving one row per
                    ' matching signatory signature, so an account with two signatories can appear
                    ' twice. The range still tests the customer code here, and the branch filter
                    ' uses the account's branch.
                    mSqlQuery = " Insert Into " & TableSignature & " select a.branchcode,a.acno,ctt.name,case when cu.Photo is null then 'No' else 'Yes' end as photo,case  when cu.sign is null then 'No' else 'Yes' end as sign ,act.alphacode,act.CurrencyCode  from accounts a " _
               & " inner join customer ctt on a.customernumber = ctt.code " _
               & " inner join signatories sg on a.acno = sg.acno and " & GetIsNullForSQL() & "(sg.status,0) <> 9 " _
               & " inner join signatures cu on sg.acno=cu.acno and sg.auto = cu.signatoriesno  and " & GetIsNullForSQL() & "(cu.status,0) <> 9 " _
               & " inner join accounttype act on a.actype =act.code  and a.currencycode =act.currencycode " _
               & " where ctt.basetype in (3,4,6) and  ctt.code between " & mStartAcNo & " and " & mEndAcNo & "  and " & GetIsNullForSQL() & "(a.status,0) <> 9   " & mWhereQ & "  " & mBrCodeQry & "  "
                    Select Case DBType
                        Case DataBaseTypeEnum.ORACLE
                            ExecuteQuery(mSqlQuery, True, 180)
                        Case DataBaseTypeEnum.SQLSERVER
                            ExecuteQuery(mSqlQuery, False, 180)
                    End Select

                    ' Adds accounts of those customers that have no active signatures row, again
                    ' only when no "having" flag is set.
                    If HvSign = False And HvPhoto = False Then
                        mSqlQuery = " Insert Into " & TableSignature & " select a.branchcode,a.acno,ctt.name,'No' as photo,'No' as sign ,act.alphacode,act.CurrencyCode  from accounts a " _
                   & " inner join customer ctt on a.customernumber = ctt.code " _
                   & " inner join accounttype act on a.actype = act.code  and a.currencycode =act.currencycode " _
                   & " where ctt.basetype in (3,4,6) and  ctt.code between " & mStartAcNo & " and " & mEndAcNo & "  and a.acno not in (select acno from signatures where acno is not null and " & GetIsNullForSQL() & "(status,0) <> 9 ) and " & GetIsNullForSQL() & "(a.status,0) <> 9  " & mBrCodeQry
                        Select Case DBType
                            Case DataBaseTypeEnum.ORACLE
                                ExecuteQuery(mSqlQuery, True, 180)
                            Case DataBaseTypeEnum.SQLSERVER
                                ExecuteQuery(mSqlQuery, False, 180)
                        End Select
                    End If

                ElseIf Accust = 1 Then
                    ' Accust 1 repeats the same four steps with the range applied to account
                    ' numbers. Basetype 1, 2 or 5 customers then produce one row per account, each
                    ' showing the customer's own signature and photo status.
                    mSqlQuery = ""
                    Select Case DBType
                        Case DataBaseTypeEnum.ORACLE
                            mSqlQuery = "Create Table " & TableSignature & " as "
                    End Select
                    mSqlQuery = mSqlQuery & " select ctt.branchcode,cast(ab.acno as numeric(15)) as  acno ,ctt.name,case when cu.Photo is null then 'No' else 'Yes' end as photo,case  when cu.sign is null then 'No' else 'Yes' end as sign,at.alphacode as Alphacode,at.currencycode as currencyCode  " _
               & IIf(DBType = DataBaseTypeEnum.SQLSERVER, " into " & TableSignature & " ", " ")

                    ' accounttype is joined on basetype as well here, unlike the account-level
                    ' queries further down.
                    mSqlQuery = mSqlQuery & " from accounts ab inner join customer  ctt on ab.customernumber = ctt.code  and ab.AcNo between " & mStartAcNo & " and " & mEndAcNo & " and " & GetIsNullForSQL() & "(ab.status,0) <> 9 " _
               & " inner join accounttype at on ab.basetype = at.basetype and ab.actype = at.code and ab.currencycode = at.currencycode " _
               & " inner join customersignatures cu on ctt.code =cu.custno and  " & GetIsNullForSQL() & "(cu.status,0) <> 9 " _
               & " where ctt.code = ab.customernumber and " & GetIsNullForSQL() & "(ctt.status,0) <> 9   " & mWhereQ & " and ctt.basetype in (1,2,5) " & mCusBrCodeQry & "  "
                    Select Case DBType
                        Case DataBaseTypeEnum.ORACLE
                            ExecuteQuery(mSqlQuery, True, 180)
                        Case DataBaseTypeEnum.SQLSERVER
                            ExecuteQuery(mSqlQuery, False, 180)
                    End Select

                    ' Accounts whose customer has no active customersignatures row are added as
                    ' 'No'/'No', filtered by the customer's branch.
                    If HvSign = False And HvPhoto = False Then
                        mSqlQuery = " Insert Into " & TableSignature & " select ctt.branchcode,ab.acno as  acno ,ctt.name,'No' as photo,'No' as sign,at.alphacode as Alphacode,at.currencycode as currencyCode "
                        mSqlQuery = mSqlQuery & " from Accounts ab inner join customer ctt on ab.customernumber = ctt.code and ab.AcNo between " & mStartAcNo & " and " & mEndAcNo & " and " & GetIsNullForSQL() & "(ab.status,0) <> 9 " _
                   & " inner join accounttype at on ab.basetype = at.basetype and ab.actype = at.code and ab.currencycode = at.currencycode " _
                   & " where ctt.code = ab.customernumber and ctt.basetype in (1,2,5) and " & GetIsNullForSQL() & "(ctt.status,0) <> 9  " & mCusBrCodeQry & "  and ctt.code not in (select custno from customersignatures cu where " & GetIsNullForSQL() & "(cu.status,0) <> 9 ) "
                        Select Case DBType
                            Case DataBaseTypeEnum.ORACLE
                                ExecuteQuery(mSqlQuery, True, 180)
                            Case DataBaseTypeEnum.SQLSERVER
                                ExecuteQuery(mSqlQuery, False, 180)
                        End Select
                    End If

                    ' Same account-level signatory pass as for Accust 0, except the range now
                    ' tests a.acno.
                    mSqlQuery = " Insert Into " & TableSignature & " select a.branchcode,a.acno,c.name,case when cu.Photo is null then 'No' else 'Yes' end as photo,case  when cu.sign is null then 'No' else 'Yes' end as sign ,act.alphacode,act.CurrencyCode  from accounts a " _
               & " inner join customer c on a.customernumber = c.code " _
               & " inner join signatories sg on a.acno = sg.acno and " & GetIsNullForSQL() & "(sg.status,0) <> 9 " _
               & " inner join signatures cu on sg.acno=cu.acno and sg.auto = cu.signatoriesno  and " & GetIsNullForSQL() & "(cu.status,0) <> 9 " _
               & " inner join accounttype act on a.actype =act.code  and a.currencycode =act.currencycode " _
               & " where c.basetype in (3,4,6) and  a.acno between " & mStartAcNo & " and " & mEndAcNo & "  and " & GetIsNullForSQL() & "(a.status,0) <> 9   " & mWhereQ & "  " & mBrCodeQry & "  "

                    Select Case DBType
                        Case DataBaseTypeEnum.ORACLE
                            ExecuteQuery(mSqlQuery, True, 180)
                        Case DataBaseTypeEnum.SQLSERVER
                            ExecuteQuery(mSqlQuery, False, 180)
                    End Select

                    ' Adds accounts in range without any active signatures row, only when no
                    ' "having" flag is set.
                    If HvSign = False And HvPhoto = False Then
                        mSqlQuery = " Insert Into " & TableSignature & " select a.branchcode,a.acno,c.name,'No' as photo,'No' as sign ,act.alphacode,act.CurrencyCode  from accounts a " _
                   & " inner join customer c on a.customernumber = c.code " _
                   & " inner join accounttype act on a.actype = act.code  and a.currencycode =act.currencycode " _
                   & " where c.basetype in (3,4,6) and  a.acno between " & mStartAcNo & " and " & mEndAcNo & "  and a.acno not in (select acno from signatures where acno is not null and " & GetIsNullForSQL() & "(status,0) <> 9 ) and " & GetIsNullForSQL() & "(a.status,0) <> 9  " & mBrCodeQry

                        Select Case DBType
                            Case DataBaseTypeEnum.ORACLE
                                ExecuteQuery(mSqlQuery, True, 180)
                            Case DataBaseTypeEnum.SQLSERVER
                                ExecuteQuery(mSqlQuery, False, 180)
                        End Select
                    End If

                End If

                ' Shared flag set just for the read of the work table and cleared in Finally on
                ' every path.
                blnUseSignServer = True
                ' Rows are ordered by acno, then alphacode and currencyCode, so customer and
                ' account rows with the same number sit together.
                dt = OpenDataTable("Select * from " & TableSignature & " order by acno ,alphacode,currencyCode ", "", True)
                ' Only the last statement built is logged, not the earlier create or inserts.
                AddToLog("GetSignature", mSqlQuery)
                ' An empty result reports False through blnDataChk and returns Nothing; Finally
                ' still drops or closes the work table.
                If dt.Rows.Count <= 0 Then
                    blnDataChk = False
                    Return Nothing

                End If


                ' Any error while setting the data source or layout is discarded here. The report
                ' is still returned, blnDataChk still becomes True, and whatever settings were
                ' applied before the error remain.
                Try
                    mObjReport.m_Report.Database.Tables(0).SetDataSource(dt)
                    ' The Text1 column label and the title wording follow Accust. Example: Accust
                    ' 1 with range 100 to 200 and HvSign gives "Signature Report  Having Signature
                    ' For The A/c From : 100 To 200".
                    If Accust = 1 Then
                        CType(mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = "A/c No"
                        CType(mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtTitle"), TextObject).Text = "Signature Report " & rptHead & " For The A/c From : " & mStartAcNo & " To " & mEndAcNo
                    Else
                        CType(mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = "Cust No"
                        CType(mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtTitle"), TextObject).Text = "Signature Report " & rptHead & " For The Customer From : " & mStartAcNo & " To " & mEndAcNo
                    End If
                    ' The header shows gStrRepHeader and "UserID / TerminalId".
                    CType(mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                    CType(mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), TextObject).Text = UserID & " / " & TerminalId
                    ' Only PBrGroup 1 shows the group area 2 header and footer; every other value,
                    ' including the default 0, hides them.
                    If PBrGroup = 1 Then
                        mObjReport.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                        mObjReport.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                    Else
                        mObjReport.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                        mObjReport.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                    End If

                    ' These three blocks run in order and later ones override earlier ones. A sign
                    ' flag alone shows only the signature column, and a photo flag alone shows
                    ' only the photo column. Mixed flags such as HvSign with WoPhoto end with the
                    ' photo column only, because the second block wins. HvSign with HvPhoto, or
                    ' WoSign with WoPhoto, reach the third block and show both. With no flag set,
                    ' the template's own settings stay as they are.
                    If HvSign = True Or WoSign = True Then
                        mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblSignature").ObjectFormat.EnableSuppress = False
                        mObjReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("sign1").ObjectFormat.EnableSuppress = False
                        mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblPhoto").ObjectFormat.EnableSuppress = True
                        mObjReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("photo1").ObjectFormat.EnableSuppress = True
                    End If
                    If HvPhoto = True Or WoPhoto = True Then
                        mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblSignature").ObjectFormat.EnableSuppress = True
                        mObjReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("sign1").ObjectFormat.EnableSuppress = True
                        mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblPhoto").ObjectFormat.EnableSuppress = False
                        mObjReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("photo1").ObjectFormat.EnableSuppress = False
                    End If

                    If (HvSign And HvPhoto) Or (WoSign And WoPhoto) Then
                        mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblSignature").ObjectFormat.EnableSuppress = False
                        mObjReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("sign1").ObjectFormat.EnableSuppress = False
                        mObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblPhoto").ObjectFormat.EnableSuppress = False
                        mObjReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("photo1").ObjectFormat.EnableSuppress = False
                    End If

                Catch ex As Exception

                End Try

                ' Reached even if the layout step above failed silently.
                blnDataChk = True
            Else
                Return Nothing
            End If
            ' The caller receives the report document held by mObjReport. The data was already
            ' copied into dt, so the report no longer needs the work table.
            Return mObjReport.m_Report
        Catch ex As Exception
            ' Errors from any step are wrapped by LANVOVEXError with the method and module names
            ' and rethrown.
            Throw LANVOVEXError(ex, "GetSignature", g_modName, True)
        Finally
            blnUseSignServer = False
            ' Oracle's work table is a real table and is dropped explicitly. On SQL Server the #
            ' table is tied to the session, which closing the connection ends.
            Select Case DBType
                Case DataBaseTypeEnum.ORACLE
                    DropTableExist(TableSignature, True)
                Case DataBaseTypeEnum.SQLSERVER
                    cnClose()
            End Select


        End Try

    End Function

End Class
