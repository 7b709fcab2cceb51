' Builds a user-master report for bank users as a Crystal Reports document, choosing among several
' listings (valid, deleted, disabled, level change, transfer, inactive, all, or password changes)
' from pwdcheck and sel. GetUserCreationRpt composes one SQL string in the SQL Server or Oracle
' dialect according to DBType, then appends shared filters for user level, branch range, single
' branch and status. It runs the query through OpenDataTable and binds the rows to the template
' loaded by clsCallReport. It then sets header texts and a ReportType formula. The ByRef blndata
' flag tells the caller whether a filled report came back.
#Region "Imports"

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData.Functions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web
Imports System.Transactions
#End Region

Partial Public Class ClsReportHO
    Inherits clsCommon

#Region "User Creation Report "

    ''' <summary>
    ''' Returns the loaded report, or Nothing with blndata = False when the query finds no rows or
    ''' the template does not load. frmuserid..touserid and frmdate..todate are inclusive Between
    ''' ranges; which date column they test depends on sel. The optional branch and level arguments
    ''' default to 0, which leaves their filter out. When an exception is wrapped and thrown,
    ''' blndata keeps whatever value the caller passed in.
    ''' </summary>
    Function GetUserCreationRpt(ByRef blndata As Boolean, ByVal pwdcheck As Boolean, ByVal frmuserid As Integer, ByVal touserid As Integer, ByVal frmdate As Date, ByVal todate As Date, ByVal sel As Integer, _
                                ByVal pblBankName As String, ByVal pblbranchname As String, ByVal pblcityname As String, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date, Optional ByVal frmbrcode As Integer = 0, Optional ByVal tobrcode As Integer = 0, Optional ByVal branchid As Integer = 0, Optional ByVal fromUserLevel As Integer = 0, Optional ByVal toUserLevel As Integer = 0) As ReportDocument

        Dim objrep As New clsCallReport
        ' Holds the query result, which becomes the report's data source; the Finally block clears
        ' and disposes it on every exit path.
        Dim dtrep As New DataTable
        Dim ssql As String = ""
        ' The level filter is built once and appended after the dialect-specific text in every
        ' non-password branch. It stays empty when either bound is 0 or negative.
        Dim sLevelSql As String = ""
        Try
            ' When pwdcheck is True, the password-history query in the Else branch is built
            ' instead, and sLevelSql is never appended there.
            If Not pwdcheck Then 'not for PassWord change user 
                If fromUserLevel > 0 AndAlso toUserLevel > 0 Then
                    ' Both bounds must be positive, for example fromUserLevel 2 and toUserLevel 5
                    ' give " and u.passinglevel between 2 and 5". A single bound such as 2 and 0
                    ' adds nothing.
                    sLevelSql = " and u.passinglevel between " & fromUserLevel & " and " & toUserLevel
                End If

                ' sel 4 lists level changes: each ChangeHistory row whose CorrDate falls in the
                ' range is joined to its user. The second LevelDesc subquery p1 turns the new
                ' level code into text, giving NewValue such as "3-" followed by that level's
                ' name.
                If sel = 4 Then

                    ' The SQL Server text joins strings with convert and +, while the Oracle text
                    ' uses cast and ||. Both produce the same column names, so the same report
                    ' template binds to either result.
                    If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

                        ' The users table appears three times: u is the reported user, U1 the
                        ' creator and U2 the authoriser. These are inner joins, so a user whose
                        ' CreatedBy or AuthorisedBy code has no users row is left out. The CASE
                        ' maps indicator 9 to Deleted, 0 to Active and anything else to Unknown.
                        ssql = " Select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                                & " (convert(varchar(50),u.passinglevel) +'-' + convert(varchar(50),p.name)) as passinglevel, u.creationdate, u.indicator," _
                                & "u.disabled, U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy," _
                                & " (convert(varchar(50),CH.NewValue) +'-' + convert(varchar(50),p1.name)) as NewValue " _
                                    & " ,Case u.indicator when 9 then 'Deleted' " _
                                    & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                    & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                    & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                                & " from users u, ChangeHistory CH, Users U1, Users U2, " _
                                & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p, " _
                                & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p1 " _
                                & " where " _
                                & "CH.CorrDate Between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'" _
                                & " and u.code between " & frmuserid & " and " & touserid & "" _
                                & " and u.passinglevel = p.code " _
                                & " and CH.NewValue = p1.code " _
                                & " And CH.Acno = U.Code " _
                                & " And U.CreatedBy = U1.Code And U.AuthorisedBy = U2.Code " _
                                & " And CH.TableCode = 175 And CH.FieldCode = 18 "  ''--TblCode 175 for Users and fied code is nothing but Level Code the Newvalue hold new level Code And oldvalue hold Old level Code
                        ' The WHERE clause is already open here, so every later fragment starts
                        ' with " and".
                        ssql = ssql & sLevelSql
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                        ssql = " select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                              & " (cast(u.passinglevel as varchar2(50)) || '-' || cast(p.name as varchar2(50))) as passinglevel," _
                              & "u.creationdate, u.indicator,u.disabled , U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy," _
                              & " (cast(CH.NewValue as varchar2(50)) || '-' || cast(p1.name as varchar2(50))) as NewValue " _
                                  & " ,Case u.indicator when 9 then 'Deleted' " _
                                  & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                  & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                  & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                              & " from users u, ChangeHistory CH, Users U1, Users U2, " _
                              & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p, " _
                              & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p1 " _
                              & " where " _
                              & "CH.CorrDate between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'" _
                              & " and u.code between " & frmuserid & " and " & touserid & "" _
                              & " and u.passinglevel = p.code " _
                              & " and CH.NewValue = p1.code " _
                              & " And CH.Acno = U.Code " _
                              & " And U.CreatedBy = U1.Code And U.AuthorisedBy = U2.Code " _
                              & " And CH.TableCode = 175 And CH.FieldCode = 18 "  ''--TblCode 175 for Users and fied code is nothing but Level Code the Newvalue hold new level Code And oldvalue hold Old level Code

                        ssql = ssql & sLevelSql
                    End If
                    ' The range applies only when both branch codes are nonzero; frmbrcode 3 with
                    ' tobrcode 0 adds no branch range.
                    If Not (frmbrcode = 0) And Not (tobrcode = 0) Then
                        ssql = ssql & " and u.branchcode between " & frmbrcode & " and " & tobrcode
                    End If
                    ' GetIsNullForSQL supplies the dialect's null-replacing function, so a null
                    ' indicator or disabled value counts as 0. Only active, enabled, authorised
                    ' users remain.
                    ssql = ssql & " and  " & GetIsNullForSQL() & "(u.indicator,0) = 0 and " & GetIsNullForSQL() & "(u.disabled,0)=0 and u.authorised = 1 "

                    ' A nonzero branchid adds an exact-branch test on top of any range, so both
                    ' must hold. For example, range 1..10 with branchid 4 keeps branch 4 only.
                    If branchid <> Nothing AndAlso branchid <> 0 Then
                        ssql &= " and u.branchcode = " & branchid
                    End If

                    ' ORDER BY must be the last fragment appended, because any filter added after
                    ' it would fall outside the WHERE clause.
                    ssql &= " order by u.branchcode "
                ElseIf sel = 5 Then
                    If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

                        ssql = " Select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                                 & " (convert(varchar(50),u.passinglevel) +'-' + convert(varchar(50),p.name)) as passinglevel," _
                                 & " u.creationdate, u.indicator,u.disabled, U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy," _
                                 & " UT.ToBranchCode As NewValue , UT.BranchCode As OldValue,ut.trfdate " _
                                 & " ,Case u.indicator when 9 then 'Deleted' " _
                                 & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                 & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                 & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                                 & " from users u, UserTransferMst UT, Users U1, Users U2, " _
                                 & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p " _
                                 & " where " _
                                 & "UT.TrfDate Between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'" _
                                 & " and u.code between " & frmuserid & " and " & touserid & "" _
                                 & " and u.passinglevel = p.code " _
                                 & " And U.Code = UT.UserCode " _
                                 & " And UT.TrfOpr = U1.Code And UT.TrfSpr = U2.Code "
                        ssql = ssql & sLevelSql
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                        ' Unlike the SQL Server text, this selects only NewValue from the transfer
                        ' row, without OldValue or trfdate.
                        ssql = " select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                                 & " (cast(u.passinglevel as varchar2(50)) || '-' || cast(p.name as varchar2(50))) as passinglevel," _
                                 & "u.creationdate, u.indicator, u.disabled, U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy," _
                                 & " UT.ToBranchCode As NewValue " _
                                 & " ,Case u.indicator when 9 then 'Deleted' " _
                                 & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                 & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                 & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                                 & " from users u, UserTransferMst UT, Users U1, Users U2, " _
                                 & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p " _
                                 & " where " _
                                 & "UT.TrfDate between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'" _
                                 & " and u.code between " & frmuserid & " and " & touserid & "" _
                                 & " and u.passinglevel = p.code " _
                                 & " And U.Code = UT.UserCode " _
                                 & " And UT.TrfOpr = U1.Code And UT.TrfSpr = U2.Code "
                        ssql = ssql & sLevelSql
                    End If
                    If Not (frmbrcode = 0) And Not (tobrcode = 0) Then
                        ssql = ssql & " and u.branchcode between " & frmbrcode & " and " & tobrcode
                    End If
                    ssql = ssql & " and  " & GetIsNullForSQL() & "(u.indicator,0) = 0 and " & GetIsNullForSQL() & "(u.disabled,0)=0 and u.authorised = 1 "

                    If branchid <> Nothing AndAlso branchid <> 0 Then
                        ssql &= " and u.branchcode = " & branchid
                    End If

                    ssql &= " order by u.branchcode"

                ElseIf sel = 3 Then

                    ' sel 3 lists disabled users through an inner join on UsersDisableHistory by
                    ' Alphacode, so a user with several history rows in the range appears once per
                    ' row. The EntryDate range is added after the branch filter.
                    If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

                        ssql = " Select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                               & " (convert(varchar(50),u.passinglevel) +'-' + convert(varchar(50),p.name)) as passinglevel, u.creationdate, u.indicator," _
                               & "u.disabled, U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy, '' As NewValue " _
                                   & " ,Case u.indicator when 9 then 'Deleted' " _
                                   & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                   & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                   & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                               & " from users u inner join UsersDisableHistory UD on u.Alphacode = UD.Alphacode, users U1, " _
                               & " users U2, " _
                               & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p " _
                               & " where " _
                               & " u.code between " & frmuserid & " and " & touserid & "" _
                               & " and u.passinglevel = p.code " _
                               & " And U.CreatedBy = U1.Code " _
                               & " And U.AuthorisedBy = U2.Code "
                        ssql = ssql & sLevelSql
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ssql = " select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                               & " (cast(u.passinglevel as varchar2(50)) || '-' || cast(p.name as varchar2(50))) as passinglevel," _
                               & "u.creationdate, u.indicator,u.disabled , U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy , '' As NewValue " _
                                   & " ,Case u.indicator when 9 then 'Deleted' " _
                                   & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                   & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                   & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                                & " from users u inner join UsersDisableHistory UD on u.Alphacode = UD.Alphacode, users U1, " _
                                  & " users U2, " _
                                  & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p " _
                                  & " where " _
                                  & " u.code between " & frmuserid & " and " & touserid & "" _
                                  & " and u.passinglevel = p.code " _
                                  & " And U.CreatedBy = U1.Code " _
                                  & " And U.AuthorisedBy = U2.Code "
                        ssql = ssql & sLevelSql
                    End If
                    If Not (frmbrcode = 0) And Not (tobrcode = 0) Then
                        ssql = ssql & " and u.branchcode between " & frmbrcode & " and " & tobrcode
                    End If
                    ' The date range for this listing tests the disable-history entry date, not
                    ' any column of users.
                    ssql = ssql & " and UD.EntryDate Between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'"
                    ' Unlike sel 4 and 5, this requires disabled = 1 while keeping the indicator
                    ' and authorised tests.
                    ssql = ssql & " and u.disabled =1 and " & GetIsNullForSQL() & "(u.indicator,0)=0 and u.authorised = 1"


                    If branchid <> Nothing AndAlso branchid <> 0 Then
                        ssql &= " and u.branchcode = " & branchid
                    End If

                    ssql &= " order by u.branchcode"

                Else

                    ' This branch serves sel 1, 2 and 6 and any other value, and adds duedate and
                    ' inactivedate to the columns. For a value such as 0, no date or status filter
                    ' is added, so every user in the code range is listed.
                    If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

                        ssql = " Select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                                & " (convert(varchar(50),u.passinglevel) +'-' + convert(varchar(50),p.name)) as passinglevel, u.creationdate, u.indicator," _
                                & "u.disabled, U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy," _
                                & " '' As NewValue,u.duedate ,u.inactivedate  " _
                                    & " ,Case u.indicator when 9 then 'Deleted' " _
                                    & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                    & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                    & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                                & " from users u, users U1, " _
                                & " users U2, " _
                                & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p " _
                                & " where " _
                                & " u.code between " & frmuserid & " and " & touserid & "" _
                                & " and u.passinglevel = p.code " _
                                & " And U.CreatedBy = U1.Code " _
                                & " And U.AuthorisedBy = U2.Code "
                        ssql = ssql & sLevelSql
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ssql = " select u.BranchCode,u.code, u.Alphacode as initials, u.Name, u.Designation,u.IdentityNumber," _
                            & " (cast(u.passinglevel as varchar2(50)) || '-' || cast(p.name as varchar2(50))) as passinglevel," _
                            & "u.creationdate, u.indicator,u.disabled , U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy , '' As NewValue," _
                            & "u.duedate ,u.inactivedate  " _
                                & " ,Case u.indicator when 9 then 'Deleted' " _
                                & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                            & " from users u, users U1, " _
                            & " users U2, " _
                            & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") p " _
                            & " where " _
                            & " u.code between " & frmuserid & " and " & touserid & "" _
                            & " and u.passinglevel = p.code " _
                            & " And U.CreatedBy = U1.Code " _
                            & " And U.AuthorisedBy = U2.Code "

                        ssql = ssql & sLevelSql
                    End If
                    If Not (frmbrcode = 0) And Not (tobrcode = 0) Then
                        ssql = ssql & " and u.branchcode between " & frmbrcode & " and " & tobrcode
                    End If

                    If sel = 1 Then
                        ' sel 1 filters on CreationDate: users created in the range who are still
                        ' active, enabled and authorised.
                        ssql = ssql & " and U.CreationDate Between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'"
                        ssql = ssql & " and  " & GetIsNullForSQL() & "(u.indicator,0) = 0 and " & GetIsNullForSQL() & "(u.disabled,0)=0 and u.authorised = 1"

                    ElseIf sel = 2 Then
                        If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                            ' Style 101 drops the time part of ModificationDate and the text
                            ' is turned back into a datetime, so on SQL Server this Between
                            ' compares dates, while the Oracle line below compares the column itself.
                            ssql = ssql & " and convert(datetime,convert(nvarchar(12),U.ModificationDate,101),101) Between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'"
                        ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ' On Oracle, a ModificationDate carrying a time of day later than the
                            ' todate value falls outside this Between; the SQL Server line above
                            ' compares dates only.
                            ssql = ssql & " and U.ModificationDate Between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'"
                        End If
                        ' Indicator 9 is what the CASE column shows as Deleted. No disabled or
                        ' authorised test is added for this listing.
                        ssql = ssql & " and u.indicator = 9"
                    ElseIf sel = 6 Then
                        ' sel 6 keeps only users with an inactivedate and adds no date-range or
                        ' status filter, so frmdate and todate do not affect it.
                        ssql = ssql & " and u.inactivedate is not null "
                    End If
                    If branchid <> Nothing AndAlso branchid <> 0 Then
                        ssql &= " and u.branchcode = " & branchid
                    End If

                    ssql &= " order by u.branchcode"
                End If
            Else
                ' The password listing first narrows users by code range and modificationdate in a
                ' derived table, then joins passwordhistory by alphacode = userid. DISTINCT
                ' collapses several history rows for one user into one line. ModificationDate is
                ' aliased as CreationDate so it lands in the same report field.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

                    ssql = " select distinct u.BranchCode,u.code, u.AlphaCode as initials," _
                    & "u.Name,u.Designation, " _
                    & " u.IdentityNumber,(convert(varchar(50),u.passinglevel) + '-' + convert(varchar(50),pl.name)) as passinglevel," _
                               & " u.ModificationDate as CreationDate, u.indicator, u.disabled, U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy " _
                               & " , '' As NewValue " _
                                & " ,Case u.indicator when 9 then 'Deleted' " _
                                & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                                & " from (" & dbHelper.GetSelectQuery("users") & " where code between " & frmuserid & " and " & touserid & "" _
                                & " and modificationdate between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'" _
                                & ") u, passwordhistory p,  " _
                                & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") pl ,users U1, " _
                                & " users U2  " _
                                & " where u.alphacode = p.userid and u.passinglevel = pl.code " _
                                & " And U.CreatedBy = U1.Code " _
                                & " And U.AuthorisedBy = U2.Code "

                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ssql = " select distinct u.BranchCode,u.code, u.AlphaCode as initials," _
                                   & "u.Name,u.Designation, " _
                                    & " u.IdentityNumber,(cast(u.passinglevel as varchar2(50)) || '-' || cast(pl.name as varchar2(50))) as passinglevel," _
                                   & " u.ModificationDate as CreationDate, u.indicator, u.disabled, U1.AlphaCode As CreatedBy, U2.Alphacode As AuthoriseBy " _
                                   & " , '' As NewValue " _
                                    & " ,Case u.indicator when 9 then 'Deleted' " _
                                    & " when 0 then 'Active' else 'Unknown' end IndicatorDescr," _
                                    & "Case u.Multiplelogin when 1 then 'YES' ELSE 'NO' END MULTIPLELOGIN," _
                                    & "case u.disabled when 1 then 'disabled' else 'Enabled' end StatusDescr " _
                                    & " from (" & dbHelper.GetSelectQuery("users") & " where code between " & frmuserid & " and " & touserid & "" _
                                    & " and modificationdate between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'" _
                                    & ") u, passwordhistory p, " _
                                    & " (" & GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") & ") pl ,users U1, " _
                                    & " users U2 " _
                                    & " where u.alphacode = p.userid and u.passinglevel = pl.code " _
                                    & " And U.CreatedBy = U1.Code " _
                                    & " And U.AuthorisedBy = U2.Code "

                End If
                ' The branch range is added here on the same terms as in the other listings, after
                ' the derived-table filters.
                If Not (frmbrcode = 0) And Not (tobrcode = 0) Then
                    ssql = ssql & " and u.branchcode between " & frmbrcode & " and " & tobrcode
                End If

                ' Status filters mirror the non-password listings for sel 1, 2 and 3; any other
                ' sel adds no status test here.
                If sel = 1 Then
                    ssql = ssql & " and  " & GetIsNullForSQL() & "(u.indicator,0) = 0 and " & GetIsNullForSQL() & "(u.disabled,0)=0 and u.authorised = 1"
                ElseIf sel = 2 Then
                    ssql = ssql & " and u.indicator = 9 "
                ElseIf sel = 3 Then
                    ssql = ssql & " and u.disabled =1 and  " & GetIsNullForSQL() & "(u.indicator,0)=0 and u.authorised = 1"
                End If

                ' The exact-branch test again narrows on top of any range.
                If branchid <> Nothing AndAlso branchid <> 0 Then
                    ssql &= " and u.branchcode = " & branchid
                End If

                ssql &= " order by u.branchcode"
            End If

            ' The SQL text is logged before it runs, so the logged statement is also there when
            ' execution fails.
            AddToLog("GetUserCreationRpt", ssql)
            dtrep = OpenDataTable(ssql, dtrep, "", True)

            ' With no rows, the function returns Nothing immediately; the Finally block still
            ' disposes dtrep and the caller must check blndata or the Nothing result.
            If dtrep.Rows.Count <= 0 Then blndata = False : Return Nothing

            ' If the report template cannot be loaded, blndata is False and Nothing is
            ' returned.
            If objrep.GetReport(9061, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                ' The query's column names must match the fields of the template's first table;
                ' the dialect branches keep the same aliases for this reason.
                objrep.m_Report.Database.Tables(0).SetDataSource(dtrep)

                ' Any failure while setting header objects or the formula is caught here and stops
                ' the remaining header assignments. The report is still returned with its data
                ' bound.
                Try
                    ' The title follows sel; sel 6 and any unlisted value fall to "(All)".
                    ' workingdate is appended using the default date-to-string conversion.
                    If sel = 1 Then
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "User Master Report (Valid) As On Date :" & workingdate
                    ElseIf sel = 2 Then
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "User Master Report (Deleted) As On Date :" & workingdate
                    ElseIf sel = 3 Then
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "User Master Report (Disabled) As On Date :" & workingdate
                    ElseIf sel = 4 Then
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "User Master Report (Level Change) As On Date :" & workingdate
                    ElseIf sel = 5 Then
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "User Master Report (User Transfer) As On Date :" & workingdate
                    Else
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "User Master Report (All) As On Date :" & workingdate
                    End If

                    ' Bank and branch names are joined with a comma, for example "Bank,Branch".
                    CType(objrep.m_Report.ReportDefinition.ReportObjects("txtBrname"), TextObject).Text = pblBankName & "," & pblbranchname
                    ' Shows the caller's user and terminal, for example "User ID/ Terminal Id
                    ' :ABC/7".
                    CType(objrep.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID/ Terminal Id :" & userid & "/" & terminalid


                    ' The integer sel is converted to formula text, for example 4 becomes "4", so
                    ' the template can branch on the report kind.
                    objrep.m_Report.DataDefinition.FormulaFields("ReportType").Text = sel


                Catch ex As Exception
                End Try

            Else
                blndata = False : Return Nothing
            End If

            ' blndata is set True only here, after data binding succeeded and the header block
            ' finished or was skipped.
            blndata = True

            ' The ReportDocument held by clsCallReport is returned; setting objrep to Nothing
            ' later only drops the local reference.
            Return objrep.m_Report
        Catch ex As Exception
            ' Errors are wrapped with the method name and g_modName by basGen.LANVOVEXError and
            ' rethrown; blndata is not changed on this path.
            Throw basGen.LANVOVEXError(ex, "GetUserCreationRpt", g_modName, True)
        Finally
            ' Runs on every exit, including the early Return Nothing paths, so dtrep is cleared
            ' and disposed whether or not a report was produced.
            If Not dtrep Is Nothing Then
                dtrep.Clear()
                dtrep.Dispose()
                dtrep = Nothing
            End If
            If Not objrep Is Nothing Then
                objrep = Nothing
            End If
        End Try
    End Function

#End Region


End Class
