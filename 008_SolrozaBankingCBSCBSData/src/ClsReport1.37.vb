' Builds a customer check list as a Crystal Reports ReportDocument, working in one of two modes
' chosen by the licence and passport expiry flags. When either flag is 1, it produces an expiry
' register: customers joined to their accounts, filtered by expiry date and optionally combined
' with a UNION. Otherwise it produces the full customer detail list, with joined lookup
' descriptions, optional region dates and section visibility switches. In both modes the SQL text
' is assembled from the parameters, logged and run through OpenDataTable. An empty result sets
' blnData to False and returns Nothing; otherwise the rows are bound to the report's first table
' and the header texts are filled in. The method reads the shared settings DBType, HOBRANCHCODE
' and gStrRepHeader but never changes them.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Functions
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Data.SqlClient

Partial Public Class ClsReport1
    Inherits clsCommon


#Region "Added for customertypewise check list"

    ''' <summary>
    ''' Returns the loaded report with its data bound, or Nothing when no template is loaded or no
    ''' rows match. blnData is set to True or False only on the paths that reach a query; when
    ''' GetReport fails it is left as the caller passed it. A zero or empty optional argument turns
    ''' its filter off: annualIncome 0, gender 0, intLifeStylecode 0, custBaseType 0, and open dates
    ''' left at Date.MinValue.
    ''' </summary>
    Public Function GetCustCheckList(ByRef blnData As Boolean, ByVal mWorkingDate As Date, ByVal mList As Boolean, _
    ByVal mContactDetails As Short, ByVal mOtherDetails As Short, _
    ByVal mOWDetails As Short, ByVal mPGDetails As Short, _
    ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, _
    Optional ByVal mStCustCode As String = "", _
    Optional ByVal mEnCustCode As String = "", _
    Optional ByVal mStPName As String = "", _
    Optional ByVal mEnPName As String = "", Optional ByVal mShowSecondDate As Boolean = False, _
    Optional ByVal BankNature As Long = 0, _
    Optional ByVal gender As Short = 0, Optional ByVal annualIncome As Decimal = 0, Optional ByVal showLicenseExpiry As Short = 0, Optional ByVal licenseExpiryDate As Date = Nothing, Optional ByVal showPassportExpiry As Short = 0, Optional ByVal PassportExpiryDate As Date = Nothing, _
    Optional ByVal showVisaExpiry As Short = 0, Optional ByVal VisaExpiryDate As Date = Nothing, Optional ByVal intLifeStylecode As Integer = 0, Optional ByVal custBaseType As Short = 0, Optional ByVal fromOpenDate As Date = Nothing, Optional ByVal toOpenDate As Date = Nothing) As ReportDocument

        ' Holds the complete statement for whichever mode runs; the Finally block sets it to
        ' Nothing, and that also happens on the early Exit Function paths.
        Dim sStrSql As New System.Text.StringBuilder
        ' Filter fragments for the expiry mode, each starting with " and ", so the same text can
        ' be appended after the fixed WHERE conditions of every SELECT in the UNION and both
        ' halves filter alike.
        Dim StrSqlTable As New System.Text.StringBuilder
        Dim mobjReports As New clsCallReport
        Dim mdtSource As New DataTable
        Dim mClsSqlServer As New clsSqlServer
        ' Only filled from the current culture in the detail branch; the expiry branch passes it
        ' to GetSubQueryForLang as initialised.
        Dim langId As String = ""

        Dim sSQL As String

        Dim sIssuePlac As String = ""
        Dim sIssuePlacPass As String = ""
        Dim lang_id As String

        ' Appended to the report title; it stays empty in the expiry branch because only the
        ' detail branch fills it.
        Dim mSecondDateStr As String = ""
        Dim splitStr As String = ""
        Dim strLicenceExpiryDate As String = ""
        Try
            ' Mode switch: a 1 in either the licence or the passport flag selects the expiry
            ' register; the visa flag plays no part in this choice.
            If showLicenseExpiry = 1 Or showPassportExpiry = 1 Then

                ' Loads the expiry register template into mobjReports.m_Report; if loading fails
                ' the method returns Nothing before any query runs.
                If mobjReports.GetReport(13399, RptFileTypeEnum.RPT, True) Then

                    ' Non-head-office branches see only their own customers; the head office code
                    ' adds no branch filter.
                    If mBranchCode <> HOBRANCHCODE Then
                        StrSqlTable.Append(" and c.branchcode = " & mBranchCode)
                    End If

                    ' Both arms of this branch append identical text, so the range filter does not
                    ' depend on the branch.
                    If mBranchCode <> HOBRANCHCODE Then
                        If mList Then
                            ' Val turns each code bound into a number, so "100" and "250" give
                            ' "c.code between 100 and 250"; text that does not start with digits
                            ' becomes 0.
                            StrSqlTable.Append(" and c.code between " & Val(mStCustCode) & " and " & Val(mEnCustCode))
                        Else
                            ' Doubling single quotes keeps a name such as O'Neil inside the
                            ' literal as 'O''Neil'; the range is compared as text, so it follows
                            ' the database collation.
                            StrSqlTable.Append(" and c.name between '" & Replace(mStPName, "'", "''") & "' and '" & Replace(mEnPName, "'", "''") & "'")
                        End If
                    Else
                        If mList Then
                            StrSqlTable.Append(" and c.code between " & Val(mStCustCode) & " and " & Val(mEnCustCode))
                        Else
                            StrSqlTable.Append(" and c.name between '" & Replace(mStPName, "'", "''") & "' and '" & Replace(mEnPName, "'", "''") & "'")
                        End If
                    End If

                    ' For searching on Annual Income
                    If annualIncome = 0 Then
                    Else
                        ' Annual income is matched exactly, not as a minimum; 0 means no income
                        ' filter.
                        StrSqlTable.Append(" and c.AnnualIncome=" & annualIncome)
                    End If

                    ' Gender only narrows the passport-only register; when the licence flag is
                    ' set, gender is ignored.
                    If showLicenseExpiry = 0 AndAlso showPassportExpiry = 1 Then
                        Select Case gender
                            Case 0
                            Case 1
                                StrSqlTable.Append(" and c.sex='M' ")
                            Case 2
                                StrSqlTable.Append(" and c.sex='F' ")
                        End Select
                    End If

                    If intLifeStylecode > 0 Then
                        StrSqlTable.Append(" and c.lifestyle= " & intLifeStylecode)
                    End If

                    ' These cast expressions are used only in the UNION case, so that both halves
                    ' return the issue place column in the same nvarchar type for the database in
                    ' use.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        sIssuePlac = "cast(c.PlaceIncorporated as nvarchar2(100))"
                        sIssuePlacPass = "cast(c.PassportIssuePlace as nvarchar2(100))"
                    Else
                        sIssuePlac = "cast(c.PlaceIncorporated as nvarchar(100))"
                        sIssuePlacPass = "cast(c.PassportIssuePlace as nvarchar(100))"
                    End If

                    ' With both flags set, licence rows (basetype 3, AnniversaryDate as expiry)
                    ' and passport rows (basetype 1, PassportexpiryDate as expiry) are stacked by
                    ' UNION under the shared column names, and UNION also removes duplicate rows.
                    If showLicenseExpiry = 1 AndAlso showPassportExpiry = 1 Then
                        sStrSql.Append(" SELECT c.Code code,c.Name name,c.AnniversaryDate as ExpiryDate,a.Acno," & _
                            sIssuePlac & " IssuePlace,a.Status,accountstatus.descr,c.cellphone FROm Customer c ")
                        sStrSql.Append(" inner join accounts a on c.Code = a.CustomerNumber ")
                        sStrSql.Append(" LEFT OUTER JOIN " & GetSubQueryForLang("accountstatus", langId) & " ON a.Status= accountstatus.code ")
                        sStrSql.Append(" where c.Status  <> 9 and a.status <>9 ")
                        ' "<=" takes in every date up to the given one, so dates that have already
                        ' passed are listed as well as those falling due by that date.
                        sStrSql.Append(" and c.AnniversaryDate <= '" & GetDateStringForSQL(licenseExpiryDate, False) & "' ")
                        sStrSql.Append(" and c.basetype=3 ")
                        sStrSql.Append(StrSqlTable.ToString)

                        ' StrSqlTable was already appended to the first SELECT, so appending it
                        ' again after the second SELECT's conditions gives both halves the same
                        ' filters.
                        sStrSql.Append(" union ")

                        sStrSql.Append(" SELECT c.Code code,c.Name name,c.PassportexpiryDate as ExpiryDate,a.Acno, " & _
                            sIssuePlacPass & " IssuePlace,a.Status,accountstatus.descr,c.cellphone FROm Customer c ")
                        sStrSql.Append(" inner join accounts a on c.Code = a.CustomerNumber ")
                        sStrSql.Append(" LEFT OUTER JOIN " & GetSubQueryForLang("accountstatus", langId) & " ON a.Status= accountstatus.code ")
                        sStrSql.Append(" where c.Status  <> 9 and a.status <>9 ")
                        sStrSql.Append(" and c.PassportexpiryDate <= '" & GetDateStringForSQL(PassportExpiryDate, False) & "' ")
                        sStrSql.Append(" and c.basetype=1 ")
                        ' splitStr becomes the expiry column heading and strLicenceExpiryDate the
                        ' start of the title; each expiry case sets its own pair.
                        splitStr = "License/Passport Exp Date"
                        strLicenceExpiryDate = "Customer Business License/Passport Expiry"
                        sStrSql.Append(StrSqlTable.ToString)

                    ElseIf showLicenseExpiry = 1 Then
                        ' Licence-only case: the issue place is read without a cast because no
                        ' UNION has to match column types.
                        sStrSql.Append(" SELECT c.Code code,c.Name name,c.AnniversaryDate as ExpiryDate,a.Acno,c.PlaceIncorporated IssuePlace,a.Status,accountstatus.descr,c.cellphone FROm Customer c ")
                        sStrSql.Append(" inner join accounts a on c.Code = a.CustomerNumber ")
                        sStrSql.Append(" LEFT OUTER JOIN " & GetSubQueryForLang("accountstatus", langId) & " ON a.Status= accountstatus.code ")
                        sStrSql.Append(" where c.Status  <> 9 and a.status <>9 ")
                        sStrSql.Append(" and c.AnniversaryDate <= '" & GetDateStringForSQL(licenseExpiryDate, False) & "' ")
                        sStrSql.Append(" and c.basetype=3 ")
                        sStrSql.Append(StrSqlTable.ToString)
                        splitStr = "License Exp Date"
                        strLicenceExpiryDate = "Customer Business License"

                    ElseIf showPassportExpiry = 1 Then

                        ' Passport-only case: it mirrors the licence case but uses basetype 1 and
                        ' the passport date and place columns.
                        sStrSql.Append(" SELECT c.Code code,c.Name name,c.PassportexpiryDate as ExpiryDate,a.Acno,c.PassportIssuePlace IssuePlace,a.Status,accountstatus.descr,c.cellphone FROm Customer c ")
                        sStrSql.Append(" inner join accounts a on c.Code = a.CustomerNumber ")
                        sStrSql.Append(" LEFT OUTER JOIN " & GetSubQueryForLang("accountstatus", langId) & " ON a.Status= accountstatus.code ")
                        sStrSql.Append(" where c.Status  <> 9 and a.status <>9 ")
                        sStrSql.Append(" and c.PassportexpiryDate <= '" & GetDateStringForSQL(PassportExpiryDate, False) & "' ")
                        sStrSql.Append(" and c.basetype=1 ")
                        sStrSql.Append(StrSqlTable.ToString)
                        splitStr = "Passport Exp Date"
                        strLicenceExpiryDate = "Customer Passport Expiry"

                    End If


                    ' Orders by the output aliases code or name; these aliases work after a UNION
                    ' as well as after a single SELECT.
                    If mList Then
                        sStrSql.Append(" order by code")
                    Else
                        sStrSql.Append(" order by name")
                    End If

                    ' The full statement is logged before it runs, so the exact SQL for a given
                    ' set of parameters can be recovered from the log.
                    AddToLog("GetCustCheckList", sStrSql.ToString)

                    mdtSource = OpenDataTable(sStrSql.ToString, "", True)

                    ' No rows means no report: the caller gets Nothing and blnData False, and the
                    ' header texts below are never set.
                    If mdtSource.Rows.Count <= 0 Then
                        blnData = False
                        GetCustCheckList = Nothing
                        Exit Function
                    End If

                    ' Binds the rows to the report's first table, so the template's fields must
                    ' match the selected column aliases.
                    mobjReports.m_Report.Database.Tables(0).SetDataSource(mdtSource)

                    ' Any failure while setting these text objects is swallowed, so a template
                    ' without one of these names still returns with its data bound.
                    Try
                        CType(mobjReports.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        ' Example: a working date of 5 March gives "Customer Passport Expiry
                        ' Register As On Date  05/03/..." with the year appended.
                        CType(mobjReports.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = strLicenceExpiryDate & " Register As On Date  " & mWorkingDate.ToString("dd/MM/yyyy") & mSecondDateStr & " "
                        ' Uses the machine's current date and time, not mWorkingDate; the detail
                        ' branch prints the working date instead.
                        CType(mobjReports.m_Report.ReportDefinition.ReportObjects("txtWorkingDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(mobjReports.m_Report.ReportDefinition.ReportObjects("txtuserId"), TextObject).Text = "User Id : " & UserID & "\" & TerminalId
                        CType(mobjReports.m_Report.ReportDefinition.ReportObjects("txtExpiryDate"), TextObject).Text = splitStr
                    Catch ex As Exception

                    End Try
                    blnData = True
                Else
                    Return Nothing
                End If
                Return mobjReports.m_Report

            Else
                ' Detail mode: loads the detail template; if that fails, Nothing is returned.
                If mobjReports.GetReport(1, RptFileTypeEnum.RPT, True) Then

                    ' The region form of the working date is added to the title in brackets only
                    ' when the second date is requested.
                    If mShowSecondDate Then
                        mSecondDateStr = "( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " )"
                    End If

                    Dim CurrCult As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                    ' The culture name, for example "en-US", decides which language rows the
                    ' lookup joins below pick.
                    langId = CurrCult.TextInfo.CultureName

                    ' A culture other than EN-US is trimmed, upper-cased and quoted, so "fr-FR"
                    ' becomes 'FR-FR' for comparison with upper(langid).
                    If Not langId.ToUpper.Trim = "EN-US" Then
                        lang_id = "'" & langId.ToString.Trim.ToUpper & "'"
                        sSQL = " and upper(b.langid) =" & lang_id.ToUpper & _
                        " and upper(c.langid) =" & lang_id.ToUpper & _
                        " and upper(d.langid) =" & lang_id.ToUpper & _
                        " and upper(e.langid) =" & lang_id.ToUpper & _
                        " and upper(i.langid) =" & lang_id.ToUpper

                    Else
                        lang_id = "'EN-US'"
                        sSQL = " and upper(b.langid) =" & lang_id & _
                        " and upper(c.langid) = " & lang_id & _
                        " and upper(d.langid) =" & lang_id & _
                        " and upper(e.langid) =" & lang_id & _
                        " and upper(i.langid) =" & lang_id
                    End If


                    sStrSql.Append(" select a.BussinessRegType,a.DateOfRegistration as InCorporationDate,")
                    sStrSql.Append(" a.FirmBranch,a.StaxRegistration as ServiceTaxRegNo,a.ExciseTaxRegistration as ExciseTaxRegNo, ")
                    sStrSql.Append(" a.ExRBICode as ExportCode,a.ImRBICOde as ImportCode,a.ExpImpCode as ExportImportCode, a.code,a.branchcode,a.title,a.name,a.shortname,a.birthdate,a.anniversarydate, ")
                    sStrSql.Append(" a.sex,a.resaddress1,a.resaddress2,a.resaddress3,a.rescity,a.respin,a.resphone1,a.basetype as customertype, ")
                    sStrSql.Append(" a.resphone2,a.resfax,a.office,a.designation,a.officeaddress1, ")
                    sStrSql.Append(" a.officeaddress2,a.officeaddress3,a.offcity,a.offpin,a.offphone1, ")

                    ' BankNature is inserted as a literal into nested CASE expressions, so the
                    ' label is picked inside SQL. For example, BankNature 11 with membertype 4
                    ' gives 'Trust/Cooperative Society', and any other BankNature gives 'Trust'. A
                    ' membertype outside 1 to 6 matches no WHEN and yields NULL.
                    sStrSql.Append(" a.offphone2,a.offfax,a.web,(case when a.membertype = 1 then 'Individual' when a.membertype = 2 then 'Non Resident Citizen'  when a.membertype = 3 then 'Business House'  " & _
                                     " when a.membertype = 4  then ( case " & BankNature & " when 11 then 'Trust/Cooperative Society' else 'Trust' end )  when a.membertype = 5  then  'High Net Worth Individual' when a.membertype = 6 then " & _
                                     "  ( case " & BankNature & " when 11 then 'Agriculture Society' else 'Society' end )    end) as membertype ,a.groupno,a.pan,a.bsrcode,a.limit, ")
                    sStrSql.Append(" a.category,a.country,a.classification,a.occupation,a.minor,a.staff,a.itcode, ")
                    sStrSql.Append(" a.joint,a.passportnumber,a.passportissueplace,a.contactperson,a.VisaNo,a.VisaIsuueDate,a.VisaExpiryDate,  ")
                    ' A null vip is treated as 0 and shown as 'No'; values other than 0 and 1
                    ' yield NULL.
                    sStrSql.Append(" a.contactaddress1,a.contactaddress2,a.contactaddress3,a.contactcity,a.contactpin,a.contactphoneno,(case  " & GetIsNullForSQL() & "(a.vip,0) when 0 then 'No' when 1 then 'Yes' end)  as Vip , ")
                    sStrSql.Append(" a.Operator,a.Supervisor,b.descr as cat, c.descr as class, d.descr as county, ")
                    sStrSql.Append(" e.descr as occup, i.descr as itdesc, i.rate, a.emailid,a.passportissuedate,a.passportexpirydate,op.AlphaCode as OPR ,sp.AlphaCode as SPR ")
                    sStrSql.Append(" ,adi.fathername, adi.placeofbrith ,adi.employername ,adi.employerposition,adi.employeradd1, adi.employeradd2 ")
                    sStrSql.Append(" ,adi.employeradd3 ,adi.employercontactno, adi.RelatedtoBankStaff, adi.StaffName , adi.PanNoChangeTinNo,")
                    sStrSql.Append(" adi.PrniciplePlaceOfOper, adi.DocReceOfArticleifIncor, adi.NatureOfBusiness, adi.OwnerOfBusiness, adi.OwnerShipType, ")
                    sStrSql.Append(" adi.BoardResoluAuthoOpenOfAc, adi.LetterofRefeNoofMini, adi.AuthoAgencyType, adi.AuthoAgencyDate, adi.AuthoAgencyNo ,adi.TanNo,adi.PanNoChangeTinNo as LocalTinNo ")
                    sStrSql.Append(" , adi.NationalTinNo,adi.PrniciplePlaceOfOper as PrinciplePlaceOfOperation, ")
                    sStrSql.Append(" adi.NatureOfBusiness,adi.OwnerOfBusiness,adi.OwnerShipType,adi.LicenseIssueDate,adi.LicenseExpiryDate,adi.LicenseIssueAuthority,adi.LicenseIssuePlace, ")
                    sStrSql.Append(" adi.LetterOfRefeNoOfMini,adi.AuthoAgencytype as AuthorizingAgencyType , ")
                    sStrSql.Append(" adi.AuthoAgencyDate,a.CitizenId TazkiraNo,a.CitizenIdIssuePlace TazkiraNoIssuePlace,a.CitizenIdIssueDate TazkiraNoIsuueDate,a.CitizenIdIssueExpireDate TazkiraNoExpDate,a.LicenceNo,a.cellphone ")

                    ' On SQL Server only, all remarks for a customer are joined with commas using
                    ' FOR XML PATH, and STUFF removes the leading comma: remarks A and B give
                    ' ",A,B" and then "A,B". Other databases get no remarks column.
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        sStrSql.Append(" ,(select stuff((select ',' + isnull(remarks,'') from Customerremarks c1 where c1.custno = a.code for xml  path('')),1,1,'')) remarks ")
                    End If

                    'Show the second date in Customer Check List
                    If mShowSecondDate Then
                        ' Excel output never receives the three region date columns. Other outputs
                        ' always receive them, either looked up from RegionDateMst or as empty
                        ' strings, so the template's fields stay bound in both cases.
                        If Not mobjReports.mByteReportType = ReportTypeEnum.EXcel Then
                            sStrSql.Append(" , (Select regionDate From RegionDateMst where EnglishDate = a.birthdate) as obirthdate ")
                            sStrSql.Append(" , (Select regionDate From RegionDateMst where EnglishDate = a.passportissuedate) as opassportissuedate ")
                            sStrSql.Append(" , (Select regionDate From RegionDateMst where EnglishDate = a.passportexpirydate) as opassportexpirydate ")
                        End If

                    Else
                        If Not mobjReports.mByteReportType = ReportTypeEnum.EXcel Then
                            sStrSql.Append(" , '' as obirthdate , '' as opassportissuedate , '' as opassportexpirydate ")
                        End If
                    End If

                    ' Left outer joins keep customers whose supervisor or operator code has no
                    ' matching user; OPR and SPR are then null.
                    sStrSql.Append(" from customer a left outer join users sp on a.supervisor = sp.code   left outer join users op on a.Operator =op.code  ")

                    ' Added to bring all the Category ,Classification ,Country,Occupation and IT Desc with respact to Region
                    sStrSql.Append(" LEFT OUTER JOIN category b ON a.category=b.code and upper(b.langid) =" & lang_id & " ")

                    ' The language condition sits in the ON clause rather than in WHERE, so a
                    ' customer without a description row in the chosen language still appears,
                    ' with a null description.
                    sStrSql.Append(" LEFT OUTER JOIN classification c ON a.classification=c.code and upper(c.langid) =" & lang_id & " ")

                    sStrSql.Append(" LEFT OUTER JOIN country d ON a.country=d.code and upper(d.langid) =" & lang_id & " ")

                    sStrSql.Append(" LEFT OUTER JOIN occupation e ON a.occupation=e.code and upper(e.langid) =" & lang_id & " ")

                    sStrSql.Append(" LEFT OUTER JOIN incometax i ON a.itcode=i.code and upper(i.langid) =" & lang_id & " ")

                    ' Additional info is optional per customer; customers without a row get nulls
                    ' in every adi column.
                    sStrSql.Append(" LEFT OUTER JOIN custadditionalinfo adi ON a.code=adi.code ")
                    ' The text after WHERE must begin without "and" in the head-office case, which
                    ' is why the range filters below are written twice with different prefixes.
                    sStrSql.Append(" Where ")

                    ' For a normal branch the WHERE clause opens with the branch condition, and
                    ' the range filter then follows with " and ".
                    If mBranchCode <> HOBRANCHCODE Then
                        sStrSql.Append("  a.branchcode = " & mBranchCode)
                    End If

                    If mBranchCode <> HOBRANCHCODE Then

                        If mList Then
                            sStrSql.Append(" and a.code between " & Val(mStCustCode) & " and " & Val(mEnCustCode))
                        Else
                            sStrSql.Append(" and a.name between '" & Replace(mStPName, "'", "''") & "' and '" & Replace(mEnPName, "'", "''") & "'")
                        End If
                    Else
                        ' At the head office there is no branch condition, so the range filter is
                        ' written without a leading "and" and becomes the first WHERE condition.
                        If mList Then
                            sStrSql.Append(" a.code between " & Val(mStCustCode) & " and " & Val(mEnCustCode))
                        Else
                            sStrSql.Append(" a.name between '" & Replace(mStPName, "'", "''") & "' and '" & Replace(mEnPName, "'", "''") & "'")
                        End If
                    End If


                    ' This basetype filter can be combined with the basetype conditions added by
                    ' the licence and visa filters below.
                    If custBaseType > 0 Then

                        sStrSql.Append(" and a.basetype=" & custBaseType)
                    End If

                    ' An unset Date equals Date.MinValue, so the open date range applies only when
                    ' both ends are given; the ends are inclusive because BETWEEN is used.
                    If fromOpenDate > Date.MinValue AndAlso toOpenDate > Date.MinValue Then
                        sStrSql.Append(" and a.opendate between '" & GetDateStringForSQL(fromOpenDate, False) & "' and '" & GetDateStringForSQL(toOpenDate, False) & "'")
                    End If

                    If annualIncome = 0 Then
                    Else
                        sStrSql.Append(" and a.AnnualIncome=" & annualIncome)
                    End If

                    ' Only one of these three filters applies, tried in order. A licence date
                    ' matches AnniversaryDate exactly, for basetype 3. Otherwise a visa date keeps
                    ' basetype 2 customers whose visa expires on or before it. Only when neither
                    ' is given does gender narrow the list.
                    If showLicenseExpiry = 1 AndAlso Not IsNothing(licenseExpiryDate) AndAlso licenseExpiryDate > Date.MinValue Then
                        sStrSql.Append(" and a.basetype=3 and a.AnniversaryDate='" & GetDateStringForSQL(licenseExpiryDate, False) & "'")
                    ElseIf showVisaExpiry = 1 AndAlso Not IsNothing(VisaExpiryDate) AndAlso VisaExpiryDate > Date.MinValue Then
                        sStrSql.Append(" and a.basetype=2 and a.VisaExpiryDate<='" & GetDateStringForSQL(VisaExpiryDate, False) & "'")
                    Else
                        Select Case gender
                            Case 0
                            Case 1
                                sStrSql.Append(" and a.sex='M' ")
                            Case 2
                                sStrSql.Append(" and a.sex='F' ")
                        End Select
                    End If
                    If intLifeStylecode > 0 Then
                        sStrSql.Append(" and a.lifestyle= " & intLifeStylecode)
                    End If
                    ' The order follows the chosen range type: code order for a code range, name
                    ' order for a name range.
                    If mList Then
                        sStrSql.Append(" order by a.code")
                    Else
                        sStrSql.Append(" order by a.name")
                    End If

                    AddToLog("GetCustCheckList", sStrSql.ToString)

                    mdtSource = OpenDataTable(sStrSql.ToString, "", True)

                    ' As in the expiry branch, an empty result returns Nothing with blnData False,
                    ' before any formula or section is touched.
                    If mdtSource.Rows.Count <= 0 Then
                        blnData = False
                        GetCustCheckList = Nothing
                        Exit Function
                    End If

                    mobjReports.m_Report.Database.Tables(0).SetDataSource(mdtSource)

                    Dim dt As DataTable
                    ' Reads the bank-level switch that decides whether the template shows
                    ' additional customer information.
                    dt = OpenDataTable(" select custaditionalinfo from bankparameters ", dt, "", True)

                    ' Everything in this block shares one Catch. If bankparameters returns no row,
                    ' the lookup on the first row throws, and the formula and date visibility
                    ' settings that follow are skipped too.
                    Try

                        ' Pass the additional info parameter
                        If dt.Rows(0).Item("custaditionalinfo") = 1 Then
                            ' A stored value of 1 passes 1 to the BankPara formula; any other
                            ' value passes 0.
                            mobjReports.m_Report.DataDefinition.FormulaFields.Item("BankPara").Text = 1
                        Else
                            mobjReports.m_Report.DataDefinition.FormulaFields.Item("BankPara").Text = 0
                        End If

                        ' The fixed values 1 and 3 are the same numbers the queries above use for
                        ' basetype.
                        mobjReports.m_Report.DataDefinition.FormulaFields.Item("IndCust").Text = 1
                        mobjReports.m_Report.DataDefinition.FormulaFields.Item("BussCust").Text = 3

                        'Show the second date in Customer Check List
                        If mShowSecondDate Then
                            ' The region date objects exist in the query only for non-Excel
                            ' output, so their visibility is set only then: shown when the second
                            ' date is requested, hidden otherwise.
                            If Not mobjReports.mByteReportType = ReportTypeEnum.EXcel Then

                                mobjReports.m_Report.ReportDefinition.Sections("Section6").ReportObjects("obirthdate1").ObjectFormat.EnableSuppress = False
                                mobjReports.m_Report.ReportDefinition.Sections("Section8").ReportObjects("opassportissuedate1").ObjectFormat.EnableSuppress = False

                                mobjReports.m_Report.ReportDefinition.Sections("Section8").ReportObjects("opassportexpirydate1").ObjectFormat.EnableSuppress = False

                            End If
                        Else
                            If Not mobjReports.mByteReportType = ReportTypeEnum.EXcel Then
                                mobjReports.m_Report.ReportDefinition.Sections("Section6").ReportObjects("obirthdate1").ObjectFormat.EnableSuppress = True
                                mobjReports.m_Report.ReportDefinition.Sections("Section8").ReportObjects("opassportissuedate1").ObjectFormat.EnableSuppress = True
                                mobjReports.m_Report.ReportDefinition.Sections("Section8").ReportObjects("opassportexpirydate1").ObjectFormat.EnableSuppress = True

                            End If
                        End If

                    Catch ex As Exception

                    End Try

                    '*********************************************************************
                    ' The Following section is to remove the entirely the Section if the
                    ' Para is passed from clsCustCkeckList

                    If mContactDetails = 1 Then
                        ' Each of the four section flags works the same way: 1 shows the section,
                        ' 0 hides it, and any other value leaves the template's own setting. The
                        ' flags map to sections by index: contact details 6, other details 4,
                        ' mOWDetails 5 and mPGDetails 3.
                        mobjReports.m_Report.ReportDefinition.Sections.Item(6).SectionFormat.EnableSuppress = False
                    Else
                        If mContactDetails = 0 Then
                            mobjReports.m_Report.ReportDefinition.Sections.Item(6).SectionFormat.EnableSuppress = True
                        End If
                    End If

                    If mOtherDetails = 1 Then
                        mobjReports.m_Report.ReportDefinition.Sections.Item(4).SectionFormat.EnableSuppress = False
                    Else
                        If mOtherDetails = 0 Then
                            mobjReports.m_Report.ReportDefinition.Sections.Item(4).SectionFormat.EnableSuppress = True
                        End If
                    End If

                    If mOWDetails = 1 Then
                        mobjReports.m_Report.ReportDefinition.Sections.Item(5).SectionFormat.EnableSuppress = False
                    Else
                        If mOWDetails = 0 Then

                            mobjReports.m_Report.ReportDefinition.Sections.Item(5).SectionFormat.EnableSuppress = True

                        End If
                    End If

                    If mPGDetails = 1 Then
                        mobjReports.m_Report.ReportDefinition.Sections.Item(3).SectionFormat.EnableSuppress = False
                    Else
                        If mPGDetails = 0 Then
                            mobjReports.m_Report.ReportDefinition.Sections.Item(3).SectionFormat.EnableSuppress = True
                        End If
                    End If

                    'Impliment the Datefield in customer check list
                    Try


                        ' These objects are found by area name and the first section within it; a
                        ' missing one is ignored by the surrounding Catch.
                        CType(mobjReports.m_Report.ReportDefinition.Areas.Item("Area2").Sections(0).ReportObjects("text14"), TextObject).Text = gStrRepHeader
                        CType(mobjReports.m_Report.ReportDefinition.Areas.Item("Area2").Sections(0).ReportObjects("Text15"), TextObject).Text = "customer check list details As On Date  " & mWorkingDate.ToString("dd/MM/yyyy") & mSecondDateStr & " "
                        CType(mobjReports.m_Report.ReportDefinition.Areas.Item("Area2").Sections(0).ReportObjects("text17"), TextObject).Text = "User id : " & UserID & " / " & TerminalId
                        ' Unlike the expiry branch, the printed system date here is the working
                        ' date in dd/MMM/yyyy form, with only the time taken from the clock.
                        CType(mobjReports.m_Report.ReportDefinition.Areas.Item("Area3").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                    ' blnData is set to True only after the data is bound, whether or not the
                    ' formula and text settings succeeded.
                    blnData = True
                Else
                    Return Nothing
                End If
                Return mobjReports.m_Report

            End If

        Catch ex As Exception
            ' Any other exception is wrapped by LANVOVEXError with the function and module names, then
            ' rethrown.
            Throw LANVOVEXError(ex, "GetCustCheckList", g_modName, True)
        Finally
            ' Runs on every exit path, including the early Exit Function paths taken when no rows
            ' are found.
            sStrSql = Nothing
        End Try
    End Function
#End Region

End Class
