' Builds a Crystal report of delivery-channel activation changes for a customer range, with two
' ways to get the data. When reportFor is 4, it reads statement-by-email records; for 1, 2, 3 and
' 5, it reads the change history of one customer flag column. Each path first copies the filtered
' rows into a uniquely named work table, then runs a select against it. That select also applies
' the branch, date, account-range and mark filters. The resulting rows are bound to the report and
' the header text objects are filled in. In the Finally block, Oracle work tables are dropped, and
' on SQL Server the connection is closed so its # tables go with the session.
#Region " Imports "
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math
Imports System.Text
Imports System.Configuration.ConfigurationManager

Imports System.Transactions
Imports VB = Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

#End Region


#Region " clsReport3 "
Partial Public Class clsReport3
    Inherits clsCommon
#Region "Property Class"

#End Region

#Region " Function(s) "
    ''' <summary>
    ''' Returns the filled report, or Nothing in two cases: blndata is set False when the query
    ''' finds no rows, and if GetReport fails, blndata is left untouched. mUnMark selects the mark
    ''' state: 0 means marked (NewValue 1), 1 means unmarked (NewValue 0), and 2 means both. The
    ''' account range is used only when both of its bounds are positive.
    ''' </summary>
    Public Function GetDeliveryChannelActivationReport(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, ByVal mFDate As Date, ByVal mTdate As Date, ByVal mUnMark As Short, ByVal mRepTitle As String, Optional ByVal reportFor As Short = 0, Optional ByVal mlngStAcNo As Long = 0, Optional ByVal mlngEnAcNo As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objReport As New clsCallReport
        Dim m_Report As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oChange As dChangeHistory

        Dim strSQL As New StringBuilder()
        Dim mStrField As String = String.Empty
        ' Holds the null-coalescing function name for the current database, so the same query text
        ' can be used on both Oracle and SQL Server.
        Dim isnullStr As String = GetIsNullForSQL()
        ' Starts as an empty string because the Finally block passes this name to DropTableExist
        ' even when the Try block failed before a table name was built.
        Dim TbChangeHistory As String = ""
        Dim TbCustHistory As String
        Dim mBnkNature As Short

        Dim mLngCellNo1 As Integer, mLngCellNo2 As Integer, mLngCellProvider1 As Integer, mLngCellProvider2 As Integer
        Dim mLngTableCode As Integer

        ' Read before the Try block, so a failure here is not wrapped by LANVOVEXError and skips
        ' the cleanup in Finally.
        mBnkNature = getBankNature()

        Try
            ' When the report template cannot be loaded, the whole body is skipped and the
            ' function returns its default value, Nothing.
            If objReport.GetReport(13448, EnumClass.RptFileTypeEnum.Excel, True) Then
                ' Value 4 reads statementbyemail and its history table; every other reportFor
                ' value reads the generic changehistory table.
                If reportFor = 4 Then 'ENObForEmail

                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.ORACLE
                            ' The name is made from the 12-hour clock time down to hundredths, a
                            ' random 0-999 and the terminal id. For example, 10:15:30.42 with Rnd
                            ' 0.5 and terminal 7 gives STMBYEMAIL101530425007.
                            TbChangeHistory = "STMBYEMAIL" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & terminalid
                            ' On Oracle, CREATE TABLE AS makes a permanent table, which is why
                            ' Finally has to remove it explicitly.
                            strSQL.Append("create table " & TbChangeHistory & " as select s.* from statementbyemail s left outer join HistoryofStatementByEmail hs on s.acno  = hs.acno where ")
                            ' Picks the date column to range-filter: the statement record's entry
                            ' date (ON), the history transaction date (OFF), or either of them
                            ' (Both).
                            Select Case mUnMark
                                Case 0 ' ON
                                    strSQL.Append(" (s.entrydate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')  ")
                                Case 1 ' OFF
                                    strSQL.Append(" (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') ")
                                Case 2 ' Both
                                    strSQL.Append(" ((s.entrydate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') or  ")
                                    strSQL.Append(" (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')) ")
                            End Select
                            ' A zero on either bound means no account restriction, so both bounds
                            ' must be set for the range to apply.
                            If mlngEnAcNo > 0 AndAlso mlngStAcNo > 0 Then
                                strSQL.Append(" and s.acno between " & mlngStAcNo & " and " & mlngEnAcNo)
                            End If
                            ExecuteQuery(strSQL.ToString, True, 180)
                        Case EnumClass.DataBaseTypeEnum.SQLSERVER
                            ' The leading # makes this a SQL Server temporary table tied to the
                            ' current session.
                            TbChangeHistory = "#STMBYEMAIL" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & terminalid
                            strSQL.Append("select s.* into " & TbChangeHistory & " from statementbyemail s left outer join HistoryofStatementByEmail hs on s.acno  = hs.acno where ")
                            Select Case mUnMark
                                Case 0 ' ON
                                    ' Converting with style 101 gives mm/dd/yyyy text, which drops
                                    ' the time of day from entrydate before the comparison.
                                    strSQL.Append(" (convert(varchar(12),s.entrydate,101) between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')  ")
                                Case 1 ' OFF
                                    strSQL.Append(" (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') ")
                                Case 2 ' Both
                                    strSQL.Append(" ((convert(varchar(12),s.entrydate,101) between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') or  ")
                                    strSQL.Append(" (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')) ")
                            End Select
                            If mlngEnAcNo > 0 AndAlso mlngStAcNo > 0 Then
                                strSQL.Append(" and s.acno between " & mlngStAcNo & " and " & mlngEnAcNo)
                            End If
                            ExecuteQuery(strSQL.ToString, False, 180)
                    End Select



                    ' Clears the builder so the work-table statement does not end up in front of
                    ' the report select.
                    strSQL.Length = 0
                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.SQLSERVER
                            ' The column list copies the change-history layout, with zero and
                            ' empty placeholders, so one report template serves both paths.
                            ' NewValue is worked out as follows: hs.disabled 0 gives 0, 9 gives 1,
                            ' and otherwise s.status 0 gives 1 and 9 gives 0. For example, with no
                            ' history row and status 0, NewValue is '1'. A frequency code outside
                            ' 0-4 gives a null frequency.
                            strSQL.Append(" select distinct c.branchcode,C.Code,C.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, " & isnullStr & "(hs.trndate,s.entrydate) corrdate,0 BatchId, 0 TableCode,0 FieldCode,   cast(" & isnullStr & "(hs.disabled,0)  as varchar) OldValue,cast(" & isnullStr & "(case hs.disabled when 0 then 0 when 9 then 1 else (case s.status when 0 then 1 when 9 then 0 end) end,s.status) as varchar) NewValue  ,'' OldDesc,'' NewDesc,s.Oprator,s.spr,s.entryNode," & isnullStr & "(hs.trndate,s.entrydate) CorrsysDate,   '' OldProv1,'' OldProvD1,'' NewProv1,'' NewProvD1,   '' OldProv2,'' OldProvD2,'' NewProv2,'' NewProvD2,  '' OldCell1,''  OldCellD1,'' NewCell1,'' NewCellD1,  '' OldCell2,''  OldCellD2,'' NewCell2,'' NewCellD2 ,s.acno,case " & GetIsNullForSQL() & "(s.frequency,0) when 0 then 'Not Set' when 1 then 'Daily' when 2 then 'Weekly' when 3 then 'Monthly' when 4 then 'Quarterly' end frequency,s.emailid ")

                        Case EnumClass.DataBaseTypeEnum.ORACLE
                            ' Same as the SQL Server select, except that Oracle needs an explicit
                            ' varchar(12) length in the casts.
                            strSQL.Append(" select distinct c.branchcode,C.Code,C.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, " & isnullStr & "(hs.trndate,s.entrydate) corrdate,0 BatchId, 0 TableCode,0 FieldCode,   cast(" & isnullStr & "(hs.disabled,0)  as varchar(12)) OldValue,cast(" & isnullStr & "(case hs.disabled when 0 then 0 when 9 then 1 else (case s.status when 0 then 1 when 9 then 0 end) end,s.status) as varchar(12)) NewValue  ,'' OldDesc,'' NewDesc,s.Oprator,s.spr,s.entryNode," & isnullStr & "(hs.trndate,s.entrydate) CorrsysDate,   '' OldProv1,'' OldProvD1,'' NewProv1,'' NewProvD1,   '' OldProv2,'' OldProvD2,'' NewProv2,'' NewProvD2,  '' OldCell1,''  OldCellD1,'' NewCell1,'' NewCellD1,  '' OldCell2,''  OldCellD2,'' NewCell2,'' NewCellD2 ,s.acno,case " & GetIsNullForSQL() & "(s.frequency,0) when 0 then 'Not Set' when 1 then 'Daily' when 2 then 'Weekly' when 3 then 'Monthly' when 4 then 'Quarterly' end frequency,s.emailid ")
                    End Select

                    ' Drops accounts and customers whose status is 9. The history table is joined
                    ' again here because the work table holds only statementbyemail columns, and
                    ' hs values are needed for the dates and the old/new values.
                    strSQL.Append(" from " & TbChangeHistory & " s  inner join accounts a on s.acno = a.acno and " & isnullStr & "(a.status,0) <> 9  inner join customer c on a.customernumber = c.code and " & isnullStr & "(c.status,0) <> 9   left outer join users u1 on s.oprator = u1.code  left outer join users u2 on  s.spr = u2.code  left outer join HistoryofStatementByEmail hs on s.acno  = hs.acno ")

                    ' The customer number range is always applied and includes both ends.
                    strSQL.Append(" where  c.code between " & mlngStCustNo & " and " & mlngEnCustNo)

                    ' The date filter is repeated because hs is joined again against the full
                    ' history table, so a work-table row can pair with history rows from outside
                    ' the period.
                    Select Case DBType

                        Case EnumClass.DataBaseTypeEnum.SQLSERVER
                            Select Case mUnMark
                                Case 0 ' ON
                                    strSQL.Append(" and (convert(varchar(12),s.entrydate,101) between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')  ")
                                Case 1 ' OFF
                                    strSQL.Append(" and (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') ")
                                Case 2 ' Both
                                    strSQL.Append(" and ((convert(varchar(12),s.entrydate,101) between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') or  ")
                                    strSQL.Append(" (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')) ")
                            End Select
                        Case EnumClass.DataBaseTypeEnum.ORACLE
                            Select Case mUnMark
                                Case 0 ' ON
                                    strSQL.Append(" and (s.entrydate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')  ")
                                Case 1 ' OFF
                                    strSQL.Append(" and (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') ")
                                Case 2 ' Both
                                    strSQL.Append(" and ((s.entrydate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "') or  ")
                                    strSQL.Append(" (hs.trndate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "')) ")
                            End Select
                    End Select

                    ' Same rule as the work-table filter: both account bounds must be positive for
                    ' the range to apply.
                    If mlngEnAcNo > 0 AndAlso mlngStAcNo > 0 Then
                        strSQL.Append(" and s.acno between " & mlngStAcNo & " and " & mlngEnAcNo)
                    End If

                    Select Case DBType

                        Case EnumClass.DataBaseTypeEnum.SQLSERVER
                            ' Head office may scan a range of branches; any other branch sees only
                            ' itself. The branch is taken from the first four characters of the
                            ' account number, so account 1002000123 counts as branch 1002.
                            If mBranchCode = HOBRANCHCODE Then
                                strSQL.Append(" and substring(CAST(S.acno AS VARCHAR),1,4) between " & mlngStBranch & " and " & mlngEnBranch)
                            Else
                                strSQL.Append(" and substring(CAST(S.acno AS VARCHAR),1,4) = " & mBranchCode)
                            End If

                        Case EnumClass.DataBaseTypeEnum.ORACLE
                            If mBranchCode = HOBRANCHCODE Then
                                strSQL.Append(" and substr(CAST(S.acno AS VARCHAR(13)),1,4) between " & mlngStBranch & " and " & mlngEnBranch)
                            Else
                                strSQL.Append(" and substr(CAST(S.acno AS VARCHAR(13)),1,4) = " & mBranchCode)
                            End If

                    End Select
                    ' These conditions match the NewValue worked out in the select. Unmarked (1)
                    ' keeps rows whose derived value is 0: either there is no history and status
                    ' is 9, or disabled is 0. Marked (0) keeps rows whose derived value is 1.
                    If mUnMark = 1 Then 'if unmark then change field value not equal to 1
                        strSQL.Append(" and ((hs.disabled is null and " & isnullStr & "(s.status,0)=9) OR hs.disabled=0) ")
                    ElseIf mUnMark = 0 Then 'if unmark then change field value equal to 1
                        strSQL.Append(" and ((hs.disabled is null and " & isnullStr & "(s.status,0)=0) OR hs.disabled=9) ")
                    ElseIf mUnMark = 2 Then 'All
                    End If

                    ' Orders by the effective change date: the history date when present,
                    ' otherwise the entry date.
                    strSQL.Append(" order by " & isnullStr & "(hs.trndate,s.entrydate) ")

                Else
                    ' Maps the report type to the CUSTOMER column whose change history is
                    ' reported. Any other value leaves mStrField empty.
                    Select Case reportFor
                        Case 1
                            mStrField = "WAPALLOWED"
                        Case 2
                            mStrField = "EBANKALLOWED"
                        Case 3
                            mStrField = "RATALLOWED"
                        Case 5
                            mStrField = "EMAILALLOWED"
                    End Select

                    ' These table and field codes are used only by the WAP query further down, to
                    ' join the cell-provider and cell-number changes.
                    oChange = New dChangeHistory
                    mLngTableCode = oChange.GetTableCode("CUSTOMER")
                    mLngCellProvider1 = oChange.GetFieldCode("CUSTOMER", "CELLPROVIDER1")
                    mLngCellProvider2 = oChange.GetFieldCode("CUSTOMER", "CELLPROVIDER2")
                    mLngCellNo1 = oChange.GetFieldCode("CUSTOMER", "CELLNO1")
                    mLngCellNo2 = oChange.GetFieldCode("CUSTOMER", "CELLNO2")
                    oChange = Nothing

                    Dim nwCHFieldCode As Short, nwCHTableCode As Short
                    nwCHFieldCode = 0
                    nwCHTableCode = 0

                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.ORACLE

                            ' On Oracle, rownum <= 1 takes the first matching row, playing the
                            ' part of SQL Server's top 1.
                            nwCHTableCode = ExecuteScalar("select tablenumber from tableandfieldnames where lower(tablename)='customer' and rownum <=1 ", True)
                            nwCHFieldCode = ExecuteScalar("select fieldnumber from tableandfieldnames where lower(tablename)='customer' and upper(fieldname)='" & mStrField & "'  and rownum <=1 ", True)

                            ' Uses the same unique naming scheme as the statement work table, so
                            ' concurrent terminals do not collide.
                            TbChangeHistory = "ChangeHist" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & terminalid
                            strSQL.Append("create table " & TbChangeHistory & " as select h.* from changehistory h where ")

                            ' Limits the copy to changes of the chosen CUSTOMER field. In these
                            ' rows h.acno holds the customer code, which is why it is compared
                            ' with the customer range and later joined to c.code.
                            strSQL.Append(" h.tablecode =" & nwCHTableCode & " and h.fieldcode =" & nwCHFieldCode & " and ")

                            If mBranchCode = HOBRANCHCODE Then
                                strSQL.Append(" h.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
                            Else
                                strSQL.Append(" h.branchcode = " & mBranchCode)
                            End If

                            strSQL.Append(" and nvl(h.acno, 0) <> 0 and h.corrdate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "'  and h.acno between " & mlngStCustNo & " and " & mlngEnCustNo)

                            ' NewValue is compared as text: '1' for marked, and '0' or null for
                            ' unmarked.
                            If mUnMark = 1 Then 'if unmark then change field value not equal to 1
                                strSQL.Append(" and (h.NewValue is null or h.NewValue='0')")
                            ElseIf mUnMark = 0 Then 'if unmark then change field value equal to 1
                                strSQL.Append(" and h.NewValue='1'")
                            ElseIf mUnMark = 2 Then 'All
                            End If

                            ExecuteQuery(strSQL.ToString, True, 180)

                        Case EnumClass.DataBaseTypeEnum.SQLSERVER

                            nwCHTableCode = ExecuteScalar("select top 1 tablenumber from tableandfieldnames where lower(tablename)='customer'", True)
                            nwCHFieldCode = ExecuteScalar("select top 1 fieldnumber from tableandfieldnames where lower(tablename)='customer' and upper(fieldname)='" & mStrField & "'", True)


                            ' On SQL Server this is a session temporary table, so no drop is
                            ' issued for it in Finally.
                            TbChangeHistory = "#ChangeHist" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & terminalid
                            strSQL.Append("select h.* into " & TbChangeHistory & " from changehistory h where ")

                            strSQL.Append(" h.tablecode =" & nwCHTableCode & " and h.fieldcode =" & nwCHFieldCode & " and ")

                            If mBranchCode = HOBRANCHCODE Then
                                strSQL.Append(" h.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
                            Else
                                strSQL.Append(" h.branchcode = " & mBranchCode)
                            End If

                            strSQL.Append(" and IsNull(h.acno, 0) <> 0  and h.corrdate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "'  and h.acno between " & mlngStCustNo & " and " & mlngEnCustNo)

                            If mUnMark = 1 Then 'if unmark then change field value not equal to 1
                                strSQL.Append(" and (h.NewValue is null or h.NewValue='0')")
                            ElseIf mUnMark = 0 Then 'if unmark then change field value equal to 1
                                strSQL.Append(" and h.NewValue='1'")
                            ElseIf mUnMark = 2 Then 'All
                            End If

                            ExecuteQuery(strSQL.ToString, False, 180)

                            ' Copies the whole CUSTOMER change history so the WAP query can join
                            ' provider and cell-number changes. This table is created only on SQL
                            ' Server.
                            TbCustHistory = "#tmpCustHist" & Now.ToString("ddmmhhmmss")
                            ExecuteQuery("select * into " & TbCustHistory & " from changehistory where TableCode = " & mLngTableCode, False, 180)
                    End Select

                    ' Clears the builder before the report select is written.
                    strSQL.Length = 0

                    Select Case reportFor

                        Case 1 ' WAPAllowed

                            Select Case mBnkNature

                                ' For ExportImportBank, a simpler query shows the customer's
                                ' current CellNo1. It also filters the mark state on the
                                ' customer's current wapallowed value, in addition to the history
                                ' value.
                                Case BankNatureEnum.ExportImportBank 'Following Query If Bank Nature is Trade Finance

                                    strSQL.Append(" select distinct c.branchcode,c.Code,c.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, h.corrdate,h.BatchId, h.TableCode,h.FieldCode,  h.OldValue,h.OldDesc,h.NewValue,h.NewDesc,h.Operator,h.Supervisor,h.Node,h.CorrsysDate,  '' OldProv1,'' OldProvD1,'' NewProv1,'' NewProvD1,  '' OldProv2,'' OldProvD2,'' NewProv2,'' NewProvD2,  C.CellNo1 OldCell1,''  OldCellD1,'' NewCell1,'' NewCellD1,  '' OldCell2,''  OldCellD2,'' NewCell2,'' NewCellD2,C.CellPhone,C.CellNo1   from " & TbChangeHistory & " h  left outer join users u1 on h.operator = u1.code left outer join users u2 on  h.supervisor = u2.code    , Customer c  ")
                                    ' When a customer has several accounts in the range, each
                                    ' match repeats the row; distinct then folds identical rows
                                    ' together.
                                    If mlngEnAcNo > 0 AndAlso mlngStAcNo > 0 Then
                                        strSQL.Append(" inner join accounts act on c.code = act.customernumber and act.acno between " & mlngStAcNo & " and " & mlngEnAcNo)
                                    End If
                                    strSQL.Append(" WHERE h.Authorised=1 and h.acno=c.code ")

                                    If mUnMark = 1 Then 'if unmark then change field value not equal to 1
                                        strSQL.Append("  and isnull(c.wapallowed,0)=0")
                                    ElseIf mUnMark = 0 Then 'if unmark then change field value equal to 1
                                        strSQL.Append("  and isnull(c.wapallowed,0)=1")
                                    ElseIf mUnMark = 2 Then 'All
                                    End If

                                    ' Keeps only the latest entry (highest auto) per customer,
                                    ' field and new value. For example, if customer 500 was set to
                                    ' 1 at auto 11 and again at 17, only 17 stays; a change to 0
                                    ' at auto 20 also stays because its NewValue differs.
                                    strSQL.Append(" and " & GetIsNullForSQL() & "(h.auto,0) = (select " & GetIsNullForSQL() & "(max(auto),0) from " & TbChangeHistory & " h2 where h2.TABLECODE=h.TABLECODE  and h2.FIELDCODE=h.FIELDCODE and h2.acno=h.acno and h2.Newvalue=h.NewValue ) ")

                                Case Else
                                    ' Joins four copies of the customer history, each matched on
                                    ' date, customer, branch and batch. This shows provider and
                                    ' cell-number changes made in the same batch as the WAP
                                    ' change. This branch does not apply the latest-entry filter.
                                    strSQL.Append(" select distinct c.branchcode,c.Code,c.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, h.corrdate,h.BatchId, h.TableCode,h.FieldCode,  h.OldValue,h.OldDesc,h.NewValue,h.NewDesc,h.Operator,h.Supervisor,h.Node,h.CorrsysDate,  h2.OldValue as OldProv1,h2.OldDesc as OldProvD1,h2.NewValue as NewProv1,h2.NewDesc as NewProvD1,  h3.OldValue as OldProv2,h3.OldDesc as OldProvD2,h3.NewValue as NewProv2,h3.NewDesc as NewProvD2,  h4.OldValue as OldCell1,h4.OldDesc as OldCellD1,h4.NewValue as NewCell1,h4.NewDesc as NewCellD1,  h5.OldValue as OldCell2,h5.OldDesc as OldCellD2,h5.NewValue as NewCell2,h5.NewDesc as NewCellD2,C.CellPhone  from " & TbChangeHistory & " h  left outer join " & TbCustHistory & " h2 on h.CorrDate=h2.CorrDate and h.Acno=h2.Acno and h.BranchCode=h2.BranchCode and h.BatchId=h2.BatchId and h2.TableCode = " & mLngTableCode & " and h2.FieldCode = " & mLngCellProvider1 & " left outer join " & TbCustHistory & "  h3 on h.CorrDate=h3.CorrDate and h.Acno=h3.Acno and h.BranchCode=h3.BranchCode and h.BatchId=h3.BatchId and h3.TableCode = " & mLngTableCode & "  and h3.FieldCode = " & mLngCellProvider2 & " left outer join " & TbCustHistory & "  h4 on h.CorrDate=h4.CorrDate and h.Acno=h4.Acno and h.BranchCode=h4.BranchCode and h.BatchId=h4.BatchId and h4.TableCode = " & mLngTableCode & "  and h4.FieldCode = " & mLngCellNo1 & " left outer join " & TbCustHistory & "  h5 on h.CorrDate=h5.CorrDate and h.Acno=h5.Acno and h.BranchCode=h5.BranchCode and h.BatchId=h5.BatchId and h5.TableCode = " & mLngTableCode & "  and h5.FieldCode = " & mLngCellNo2 & " left outer join users u1 on h.operator = u1.code left outer join users u2 on  h.supervisor = u2.code    ,TABLEANDFIELDNAMES t, Customer c   WHERE h.TABLECODE=t.TABLENUMBER   AND h.FIELDCODE=t.FIELDNUMBER    and h.Authorised=1 and h.acno=c.code  and upper(t.tablename)='CUSTOMER' and upper(t.FieldName) = 'WAPALLOWED' ")

                            End Select

                        ' E-banking, RAT and email flags share one query, which adds the
                        ' customer's email id.
                        Case 2 To 3, 5
                            strSQL.Append(" select distinct c.branchcode,c.Code,c.Name, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha, h.corrdate,h.BatchId, h.TableCode,h.FieldCode,  h.OldValue,h.OldDesc,h.NewValue,h.NewDesc,h.Operator,h.Supervisor,h.Node,h.CorrsysDate,  '' OldProv1,'' OldProvD1,'' NewProv1,'' NewProvD1,  '' OldProv2,'' OldProvD2,'' NewProv2,'' NewProvD2,  '' OldCell1,''  OldCellD1,'' NewCell1,'' NewCellD1,  '' OldCell2,''  OldCellD2,'' NewCell2,'' NewCellD2,c.EmailId  from " & TbChangeHistory & " h   left outer join users u1 on h.operator = u1.code left outer join users u2 on  h.supervisor = u2.code    , Customer c  ")
                            If mlngEnAcNo > 0 AndAlso mlngStAcNo > 0 Then
                                strSQL.Append(" inner join accounts act on c.code = act.customernumber and act.acno between " & mlngStAcNo & " and " & mlngEnAcNo)
                            End If
                            strSQL.Append(" WHERE h.Authorised=1 and h.acno=c.code ")

                            ' Same latest-entry rule as the ExportImportBank WAP query: one row
                            ' per customer and new value.
                            strSQL.Append(" and " & GetIsNullForSQL() & "(h.auto,0) = (select " & GetIsNullForSQL() & "(max(auto),0) from " & TbChangeHistory & " h2 where h2.TABLECODE=h.TABLECODE  and h2.FIELDCODE=h.FIELDCODE and h2.acno=h.acno and h2.Newvalue=h.NewValue ) ")

                    End Select

                    ' Added after each case's WHERE clause, so it extends that clause with the
                    ' period, a non-zero customer code and the customer range.
                    strSQL.Append(" and h.corrdate between '" & GetDateStringForSQL(mFDate, False) & "'  and '" & GetDateStringForSQL(mTdate, False) & "'  And " & GetIsNullForSQL() & "(h.acno, 0) <> 0  and h.acno between " & mlngStCustNo & " and " & mlngEnCustNo)

                    ' Here the branch filter is on the customer's home branch, not on the account
                    ' number prefix.
                    If mBranchCode = HOBRANCHCODE Then
                        strSQL.Append(" and c.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
                    Else
                        strSQL.Append(" and c.branchcode = " & mBranchCode)
                    End If

                    ' Filters the history NewValue again on the final select. It matches the
                    ' filter used when the work table was built.
                    If mUnMark = 1 Then 'if unmark then change field value not equal to 1
                        strSQL.Append(" and (h.NewValue is null or h.NewValue='0')")
                    ElseIf mUnMark = 0 Then 'if unmark then change field value equal to 1
                        strSQL.Append(" and h.NewValue='1'")
                    ElseIf mUnMark = 2 Then 'All
                    End If

                    ' Orders chronologically, then by batch, so changes made in one batch stay
                    ' together.
                    strSQL.Append(" order by h.corrdate, h.batchid ")

                End If

                ' The same data table serves both paths. AddToLog records the executed SQL under
                ' the name GetMobileActivationReport.
                Dim dt As DataTable = OpenDataTable(strSQL.ToString(), "", True)
                AddToLog("GetMobileActivationReport", strSQL.ToString())

                ' With no rows, the caller gets Nothing and blndata False; the Finally cleanup
                ' still runs.
                If dt.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                ' Binds the result to the first table of the loaded template. Its columns must
                ' match the select list built above.
                m_Report = objReport.m_Report
                m_Report.Database.Tables(0).SetDataSource(dt)

                ' Errors while setting header objects and formulas are swallowed, so a template
                ' that lacks one of them still produces a report.
                Try
                    CType(m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = mRepTitle

                    ' The date comes from the working date passed in, while the time is the
                    ' current clock time.
                    CType(m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & userid & " / " & terminalid

                    ' These formula fields let the template change its labels by report type and
                    ' mark mode.
                    m_Report.DataDefinition.FormulaFields.Item("ReportFor").Text = reportFor
                    m_Report.DataDefinition.FormulaFields.Item("MarkUnMark").Text = mUnMark

                Catch ex As Exception
                End Try
                blndata = True
                GetDeliveryChannelActivationReport = m_Report
            End If
        Catch Ex As Exception
            ' Any other failure is wrapped with the method and module names and rethrown; the
            ' Finally block still runs.
            Throw LANVOVEXError(Ex, "GetDeliveryChannelActivationReport", g_modName, True)
        Finally
            ' Oracle work tables are permanent, so the table name is passed to DropTableExist. On
            ' SQL Server, the # tables belong to the session, so the connection is closed instead.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.ORACLE
                    DropTableExist(TbChangeHistory, True)
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    cnClose()
            End Select
        End Try
    End Function
#End Region

End Class
#End Region
