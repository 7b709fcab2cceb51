' Builds the profit sharing Crystal report for one branch, either as a detail listing of accounts
' or as a summary that sets four balance sheet groups side by side in two column pairs. A single
' method composes a SQL query from the filters and loads the rows through OpenDataTable. In the
' summary it then reshapes those rows in memory. It loads the report layout through clsCallReport,
' fills the heading text objects and binds a data table. The caller learns whether anything was
' found from the ByRef flag and a Nothing result. Option Strict Off matters here, because DataRow
' values typed as Object are compared with and stored into Short variables without casts.
Option Strict Off
Option Explicit On

Imports System.Data.oracleclient
Imports System.Globalization
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class clsReport4
    Inherits clsCommon

#Region "Discrepancy Report"

#Region "Profit Sharing Report"

    ''' <summary>
    ''' Returns the loaded report, or Nothing. Nothing comes back when the query finds no rows
    ''' (blnData is then False) or when the layout cannot be loaded (blnData keeps the value the
    ''' caller passed). summDet 1 gives the detail report and 2 the summary. Any other value matches
    ''' neither case, yet still sets blnData True and returns c.m_Report without a layout ever being
    ''' requested. profitSharingCode and percentage filter only when above zero. branchCodeText and
    ''' profitSharingText appear only in the title.
    ''' </summary>
    Public Function GetProfitSharingRep(ByRef blnData As Boolean, ByVal summDet As Short, ByVal pBranchcode As Integer, _
                                         ByVal profitSharingCode As Short, ByVal percentage As Decimal, ByVal mTrnDate As Date, _
                                         ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                          ByVal branchCodeText As String, ByVal profitSharingText As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' c loads the report layout through GetReport and then holds it in m_Report, which is the
        ' value this method returns.
        Dim c As New clsCallReport
        Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        Dim l_langId As String = ""
        Dim rsTemp As DataTable
        Dim l_row As DataRow

        Dim l_corpDataTable As DataTable
        Dim l_cooperativeDatatable As DataTable
        Dim l_individualDataTable As DataTable
        Dim l_salaryAreaDataTable As DataTable
        Dim l_reportDataTable As DataTable

        Try
            ' The UI culture name, upper-cased with invariant rules (for example EN-US), is
            ' matched against UPPER(LangID) to pick the localized profit sharing description.
            l_langId = ci.TextInfo.CultureName.ToUpper(CultureInfo.InvariantCulture)

            Select Case summDet


                ' Detail: one row per profit sharing account, with the account name, the localized
                ' description, every profitsharingaccounts column and a computed closingbalance
                ' column.
                Case 1

                    Dim strsql As String = " select ac.name,pm.descr,pa.*  "
                    ' On the working date the live balance is read directly and made positive with
                    ' abs. It comes from clearbalance in glpl when pBranchcode is HOBRANCHCODE,
                    ' and otherwise from closingbalance in this branch's branchglpl row.
                    If mTrnDate = mWorkingDate Then
                        If pBranchcode = HOBRANCHCODE Then
                            strsql += ",abs(bg.clearbalance) closingbalance "
                        Else
                            strsql += ",abs(bg.closingbalance) closingbalance "
                        End If
                    Else
                        ' For an earlier date the balance falls back in three steps: first the
                        ' closingbalance stored in balances for that exact trndate, then the
                        ' openingbalance of the first later trndate, and last the live balance.
                        ' For example, if balances has no row on the chosen day but has one the
                        ' following day, that day's opening balance is shown. The three nested
                        ' isnull calls are closed by the parentheses appended below.
                        strsql += ",(select closingbalance= isnull((select top 1 closingbalance from balances where acno=ac.acno and branchcode=" & pBranchcode & " and trndate='" & GetDateStringForSQL(mTrnDate, False) & "'), " & _
                                  " isnull((select top 1 openingbalance from balances where acno=ac.acno and branchcode=" & pBranchcode & " and trndate>'" & GetDateStringForSQL(mTrnDate, False) & "' order by trndate), "

                        If pBranchcode = HOBRANCHCODE Then
                            strsql += " (isnull(bg.clearbalance,0))))) closingbalance "
                        Else
                            strsql += " (isnull(bg.closingbalance,0))))) closingbalance "
                        End If
                    End If
                    ' The derived table pm joins each EN-US master row to the row with the same
                    ' code in the user's language. isnull keeps the localized Descr and falls back
                    ' to the English one. A code with no EN-US row drops out of the inner join.
                    strsql += " from profitsharingaccounts pa " & _
                                " inner join (SELECT a.Code as Code,isnull(b.Descr,a.Descr) AS Descr FROM profitsharingmst a LEFT OUTER JOIN" & _
                                " profitsharingmst b ON a.Code=b.Code AND UPPER(b.LangID)='" & l_langId & "' WHERE UPPER(a.LangID)='EN-US') pm" & _
                                " on pa.code = pm.code " & _
                                " inner join accounts ac on pa.acno = ac.acno "
                    ' The alias bg points at glpl for HOBRANCHCODE and at branchglpl limited to
                    ' this branch otherwise, so the select clause above and the where clause below
                    ' can both name bg.
                    If pBranchcode = HOBRANCHCODE Then
                        strsql += " inner join glpl bg on pa.acno = bg.acno "
                    Else
                        strsql += " inner join branchglpl bg on pa.acno = bg.acno and bg.branchcode= " & pBranchcode
                    End If

                    ' Accounts are kept only when the live balance is non-zero, and this also
                    ' holds when an earlier trndate was requested.
                    If pBranchcode <> HOBRANCHCODE Then
                        strsql += " where abs(bg.closingbalance) > 0"
                    Else
                        strsql += " where abs(BG.clearbalance) > 0"
                    End If

                    If profitSharingCode > 0 Then
                        strsql += " and pa.code=" & profitSharingCode
                    End If
                    ' Formatting with the invariant culture keeps a dot as the decimal separator
                    ' in the SQL text, whatever the user's culture is.
                    If percentage > 0 Then
                        strsql += " and pa.percentage >=" & percentage.ToString(CultureInfo.InvariantCulture)
                    End If

                    strsql += " order by pa.code "
                    ' Rows come back ordered by profit sharing code. An empty result ends the
                    ' method with blnData False and no report.
                    rsTemp = OpenDataTable(strsql, rsTemp, "", True)
                    If rsTemp.Rows.Count <= 0 Then
                        blnData = False
                        Return Nothing
                    End If
                    '---------------------------------------------------------------------------------
                    If c.GetReport(13539, Enums.EnumClass.RptFileTypeEnum.RPT, True) = True Then
                        ' Layout 13539 serves the detail report, and if GetReport fails the method
                        ' returns Nothing without changing blnData. This inner Try swallows any
                        ' failure while setting the heading text objects, so the data is still
                        ' bound and the report still returned.
                        Try
                            Dim tmpString As String = ""
                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' The title always shows the working date and the branch and centre
                            ' texts. It adds the percentage floor only when one was given, and the
                            ' transaction date only when it differs from the working date. Dates
                            ' use dd/MM/yyyy, while the percentage is converted with the current
                            ' culture.
                            tmpString = "Profit Sharing Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                            tmpString = tmpString & " For Branch Code : " & branchCodeText
                            tmpString = tmpString & " ,Profit Sharing Center : " & profitSharingText
                            If percentage > 0 Then
                                tmpString = tmpString & " , Percentage >= " & percentage & " "
                            End If

                            If mTrnDate <> mWorkingDate Then
                                tmpString = tmpString & " , Trn Date : " & mTrnDate.ToString("dd/MM/yyyy") & "  "
                            End If
                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = tmpString

                            ' Shows user and terminal as user/terminal, and uses the machine's
                            ' current date rather than the working date.
                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                            Exit Try
                        Catch ex As Exception
                            Exit Try
                        End Try
                    Else
                        Return Nothing
                    End If
                    ' The query result is bound unchanged as the report's first table.
                    c.m_Report.Database.Tables.Item(0).SetDataSource(rsTemp)


                ' Summary: the same kind of accounts are grouped by the balance sheet type of
                ' their GL subgroup's group. Later they are collapsed to one line per profit
                ' sharing code within each type.
                Case 2

                    Dim strsql As String = " select bm.balancesheettype,pm.descr,ps.*  "
                    ' Balance selection mirrors the detail case, except that for HOBRANCHCODE the
                    ' live balance comes from the GLPL row G, which is already joined through the
                    ' subgroup.
                    If mTrnDate = mWorkingDate Then
                        If pBranchcode = HOBRANCHCODE Then
                            strsql += ",abs(g.clearbalance) closingbalance "
                        Else
                            strsql += ",abs(bg.closingbalance) closingbalance "
                        End If
                    Else
                        strsql += ",(select closingbalance= isnull((select top 1 closingbalance from balances where acno=ps.acno and branchcode=" & pBranchcode & " and trndate='" & GetDateStringForSQL(mTrnDate, False) & "'), " & _
                                  " isnull((select top 1 openingbalance from balances where acno=ps.acno and branchcode=" & pBranchcode & " and trndate>'" & GetDateStringForSQL(mTrnDate, False) & "' order by trndate), "

                        If pBranchcode = HOBRANCHCODE Then
                            strsql += " (isnull(g.clearbalance,0))))) closingbalance "
                        Else
                            strsql += " (isnull(bg.closingbalance,0))))) closingbalance "
                        End If
                    End If
                    ' Only accounts whose GLPL row belongs to a subgroup of a balance sheet group
                    ' appear, because the group, subgroup and GLPL joins are all inner joins.
                    strsql += " from BalanceSheetGroupMst BM " & _
                                " inner join BalanceSheetSubGroupMst BS on BM.code = BS.groupid " & _
                                " inner join GLPL G on BS.auto = G.subgroupauto " & _
                                " inner join profitsharingaccounts ps on G.acno = ps.acno " & _
                                " inner join (SELECT a.Code as Code,isnull(b.Descr,a.Descr) AS Descr FROM profitsharingmst a LEFT OUTER JOIN" & _
                                " profitsharingmst b ON a.Code=b.Code AND UPPER(b.LangID)='" & l_langId & "' WHERE UPPER(a.LangID)='EN-US') pm" & _
                                " on ps.code = pm.code "
                    ' Outside HOBRANCHCODE, the branch's branchglpl row is joined as bg and
                    ' supplies both the balance and the non-zero filter. For HOBRANCHCODE, G fills
                    ' both roles.
                    If pBranchcode <> HOBRANCHCODE Then
                        strsql += " inner join branchglpl bg on ps.acno = bg.acno and bg.branchcode= " & pBranchcode
                    End If

                    If pBranchcode <> HOBRANCHCODE Then
                        strsql += " where abs(bg.closingbalance) > 0"
                    Else
                        strsql += " where abs(G.clearbalance) > 0"
                    End If
                    If profitSharingCode > 0 Then
                        strsql += " and ps.code=" & profitSharingCode
                    End If
                    If percentage > 0 Then
                        strsql += " and ps.percentage >=" & percentage.ToString(CultureInfo.InvariantCulture)
                    End If
                    ' Ordering by type and then code puts rows of the same code next to each other
                    ' within each type, and the collapsing loops below depend on that.
                    strsql += " order by balancesheettype,ps.code "
                    ' No empty check happens here. An empty result leads to four placeholder rows,
                    ' none of which reach the report table, and the later row count check then
                    ' returns Nothing.
                    rsTemp = OpenDataTable(strsql, rsTemp, "", True)
                    ' Four work tables, one per balance sheet type, share the same columns so that
                    ' the pairing loops can treat them alike.
                    l_corpDataTable = New DataTable()
                    l_cooperativeDatatable = New DataTable()
                    l_individualDataTable = New DataTable()
                    l_salaryAreaDataTable = New DataTable()

                    l_corpDataTable.Columns.Add(New DataColumn("psCode", GetType(Integer)))
                    l_corpDataTable.Columns.Add(New DataColumn("Description", GetType(String)))
                    l_corpDataTable.Columns.Add(New DataColumn("Balance", GetType(Decimal)))
                    l_corpDataTable.Columns.Add(New DataColumn("BalanceSheetType", GetType(Short)))

                    l_cooperativeDatatable.Columns.Add(New DataColumn("pscode", GetType(Integer)))
                    l_cooperativeDatatable.Columns.Add(New DataColumn("Description", GetType(String)))
                    l_cooperativeDatatable.Columns.Add(New DataColumn("Balance", GetType(Decimal)))
                    l_cooperativeDatatable.Columns.Add(New DataColumn("BalanceSheetType", GetType(Short)))

                    l_individualDataTable.Columns.Add(New DataColumn("pscode", GetType(Integer)))
                    l_individualDataTable.Columns.Add(New DataColumn("Description", GetType(String)))
                    l_individualDataTable.Columns.Add(New DataColumn("Balance", GetType(Decimal)))
                    l_individualDataTable.Columns.Add(New DataColumn("BalanceSheetType", GetType(Short)))

                    l_salaryAreaDataTable.Columns.Add(New DataColumn("pscode", GetType(Integer)))
                    l_salaryAreaDataTable.Columns.Add(New DataColumn("Description", GetType(String)))
                    l_salaryAreaDataTable.Columns.Add(New DataColumn("Balance", GetType(Decimal)))
                    l_salaryAreaDataTable.Columns.Add(New DataColumn("BalanceSheetType", GetType(Short)))

                    Dim drArray() As DataRow = Nothing
                    ' Type 2 rows go to the corporate table, type 1 to cooperative, type 4 to
                    ' individual and type 3 to salary area. Any table that gets no rows receives a
                    ' single placeholder with code 0, a blank description and a zero balance.
                    drArray = rsTemp.Select("balancesheettype =2")
                    Dim drCorparateGeneral As DataRow
                    If drArray.Length > 0 Then
                        ' Each matching query row is copied with its code, description, balance
                        ' and type. Rows that share a code are not merged yet.
                        For i As Short = 0 To drArray.Length - 1
                            drCorparateGeneral = l_corpDataTable.NewRow()
                            drCorparateGeneral.Item("psCode") = drArray(i).Item("code")
                            drCorparateGeneral.Item("Description") = drArray(i).Item("descr")
                            drCorparateGeneral.Item("Balance") = drArray(i).Item("closingbalance")
                            drCorparateGeneral.Item("BalanceSheetType") = drArray(i).Item("Balancesheettype")
                            l_corpDataTable.Rows.Add(drCorparateGeneral)
                        Next
                    Else
                        ' The placeholder keeps Rows.Count at least 1. Its code 0 equals the
                        ' starting previous-code value of 0 in the pairing loops, so it never
                        ' produces a report line.
                        drCorparateGeneral = l_corpDataTable.NewRow()
                        drCorparateGeneral.Item("psCode") = 0
                        drCorparateGeneral.Item("Description") = ""
                        drCorparateGeneral.Item("Balance") = 0
                        drCorparateGeneral.Item("BalanceSheetType") = 2
                        l_corpDataTable.Rows.Add(drCorparateGeneral)
                    End If

                    drArray = rsTemp.Select("balancesheettype =1")
                    Dim drCooperative As DataRow
                    If drArray.Length > 0 Then
                        For i As Short = 0 To drArray.Length - 1
                            drCooperative = l_cooperativeDatatable.NewRow()
                            drCooperative.Item("pscode") = drArray(i).Item("code")
                            drCooperative.Item("Description") = drArray(i).Item("descr")
                            drCooperative.Item("Balance") = drArray(i).Item("closingbalance")
                            drCooperative.Item("BalanceSheetType") = drArray(i).Item("Balancesheettype")
                            l_cooperativeDatatable.Rows.Add(drCooperative)
                        Next
                    Else
                        drCooperative = l_cooperativeDatatable.NewRow()
                        drCooperative.Item("pscode") = 0
                        drCooperative.Item("Description") = ""
                        drCooperative.Item("Balance") = 0
                        drCooperative.Item("BalanceSheetType") = 1
                        l_cooperativeDatatable.Rows.Add(drCooperative)
                    End If

                    drArray = rsTemp.Select("balancesheettype =4")
                    Dim drIndividual As DataRow
                    If drArray.Length > 0 Then
                        For i As Short = 0 To drArray.Length - 1
                            drIndividual = l_individualDataTable.NewRow()
                            drIndividual.Item("pscode") = drArray(i).Item("code")
                            drIndividual.Item("Description") = drArray(i).Item("descr")
                            drIndividual.Item("Balance") = drArray(i).Item("closingbalance")
                            drIndividual.Item("BalanceSheetType") = drArray(i).Item("Balancesheettype")
                            l_individualDataTable.Rows.Add(drIndividual)
                        Next
                    Else
                        drIndividual = l_individualDataTable.NewRow()
                        drIndividual.Item("pscode") = 0
                        drIndividual.Item("Description") = ""
                        drIndividual.Item("Balance") = 0
                        drIndividual.Item("BalanceSheetType") = 4

                        l_individualDataTable.Rows.Add(drIndividual)
                    End If

                    drArray = rsTemp.Select("balancesheettype =3")
                    Dim drSalaryArea As DataRow
                    If drArray.Length > 0 Then
                        For i As Short = 0 To drArray.Length - 1
                            drSalaryArea = l_salaryAreaDataTable.NewRow()
                            drSalaryArea.Item("pscode") = drArray(i).Item("code")
                            drSalaryArea.Item("Description") = drArray(i).Item("descr")
                            drSalaryArea.Item("Balance") = drArray(i).Item("closingbalance")
                            drSalaryArea.Item("BalanceSheetType") = drArray(i).Item("Balancesheettype")
                            l_salaryAreaDataTable.Rows.Add(drSalaryArea)
                        Next
                    Else
                        drSalaryArea = l_salaryAreaDataTable.NewRow()
                        drSalaryArea.Item("pscode") = 0
                        drSalaryArea.Item("Description") = ""
                        drSalaryArea.Item("Balance") = 0
                        drSalaryArea.Item("BalanceSheetType") = 3

                        l_salaryAreaDataTable.Rows.Add(drSalaryArea)
                    End If

                    ' These counts include duplicate codes and placeholders, and they only decide
                    ' which group of the pair is written first. Equal counts send control to the
                    ' cooperative-first branch.
                    Dim corpRecordCount As Long = l_corpDataTable.Rows.Count
                    Dim cooperativeRecordCount As Short = l_cooperativeDatatable.Rows.Count
                    Dim l_loopValue As Short = 0
                    ' The report table holds two column sets side by side. SrNo1, Description1 and
                    ' Balance1 carry corporate or individual entries; SrNo2, Description2 and
                    ' Balance2 carry cooperative or salary area entries. TableCode 1 marks the
                    ' corporate/cooperative block and 2 the individual/salary area block.
                    l_reportDataTable = New DataTable()
                    l_reportDataTable.Columns.Add(New DataColumn("TableCode", GetType(Short)))
                    l_reportDataTable.Columns.Add(New DataColumn("SrNo1", GetType(Integer)))
                    l_reportDataTable.Columns.Add(New DataColumn("Description1", GetType(String)))
                    l_reportDataTable.Columns.Add(New DataColumn("Balance1", GetType(Decimal)))
                    l_reportDataTable.Columns.Add(New DataColumn("SrNo2", GetType(Integer)))
                    l_reportDataTable.Columns.Add(New DataColumn("Description2", GetType(String)))
                    l_reportDataTable.Columns.Add(New DataColumn("Balance2", GetType(Decimal)))
                    Dim l_previousRowCode As Short = 0
                    Dim corpCount As Short = 0
                    Dim latestNewRow As DataRow
                    ' Records how the current row was obtained: 2 for an existing row being
                    ' edited, 1 for a new row still to be added.
                    Dim l_rowEndEditStatus As Short = 0
                    ' Ends up as the number of TableCode 1 rows, and the second block uses it as
                    ' its starting row index.
                    Dim corpCoprateCount As Long = 0
                    Dim corpCooperativeCount As Short = 0

                    ' The group with more rows creates report rows first, one new row per distinct
                    ' code.
                    If corpRecordCount > cooperativeRecordCount Then
                        For Each row As DataRow In l_corpDataTable.Rows
                            If l_previousRowCode <> row.Item("psCode") Then
                                corpCount = corpCount + 1
                                l_row = l_reportDataTable.NewRow()
                                l_row.Item("TableCode") = 1
                                l_row.Item("SrNo1") = corpCount
                                l_row.Item("Description1") = row.Item("Description")
                                l_row.Item("Balance1") = l_corpDataTable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                l_reportDataTable.Rows.Add(l_row)
                            End If
                            l_previousRowCode = row.Item("pscode")
                        Next
                        ' Commits the added rows before the second loop edits them in place.
                        l_reportDataTable.AcceptChanges()
                        ' Keeps the first group's distinct count before corpCount is reused for
                        ' the second group.
                        corpCooperativeCount = corpCount
                        corpCount = 0
                        l_previousRowCode = 0

                        ' The other group writes into the right-hand columns of the same rows by
                        ' position, so its n-th distinct code shares a line with the first group's
                        ' n-th code.
                        For Each row As DataRow In l_cooperativeDatatable.Rows
                            If l_previousRowCode <> row.Item("pscode") Then
                                corpCount = corpCount + 1
                                ' When the second group has more distinct codes than the first,
                                ' Rows(corpCount - 1) is past the end and throws. The catch then
                                ' creates a fresh row, which gets only the right-hand columns and
                                ' is appended below.
                                Try
                                    latestNewRow = l_reportDataTable.Rows(corpCount - 1)
                                    l_rowEndEditStatus = 2
                                    latestNewRow.BeginEdit()
                                Catch ex As Exception
                                    latestNewRow = l_reportDataTable.NewRow
                                    l_rowEndEditStatus = 1
                                End Try

                                latestNewRow.Item("TableCode") = 1
                                latestNewRow.Item("SrNo2") = corpCount
                                latestNewRow.Item("Description2") = row.Item("Description")

                                latestNewRow.Item("Balance2") = l_cooperativeDatatable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                ' New rows are added and committed, while existing rows close the
                                ' BeginEdit started in the Try.
                                If l_rowEndEditStatus = 1 Then
                                    l_reportDataTable.Rows.Add(latestNewRow)
                                    l_reportDataTable.AcceptChanges()
                                Else
                                    latestNewRow.EndEdit()
                                End If
                            End If
                            l_previousRowCode = row.Item("pscode")
                        Next
                        ' The block's height is the larger of the two distinct counts. For
                        ' example, 3 corporate codes and 5 cooperative codes give 5 rows.
                        If corpCount > corpCooperativeCount Then
                            corpCoprateCount = corpCount
                        Else
                            corpCoprateCount = corpCooperativeCount
                        End If
                    Else

                        ' Mirror of the branch above with the roles swapped: cooperative codes
                        ' create the rows and corporate codes fill the left-hand columns.
                        For Each row As DataRow In l_cooperativeDatatable.Rows
                            If l_previousRowCode <> row.Item("pscode") Then
                                corpCount = corpCount + 1
                                l_row = l_reportDataTable.NewRow()
                                l_row.Item("TableCode") = 1
                                l_row.Item("SrNo2") = corpCount
                                l_row.Item("Description2") = row.Item("Description")
                                l_row.Item("Balance2") = l_cooperativeDatatable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                l_reportDataTable.Rows.Add(l_row)
                            End If
                            l_previousRowCode = row.Item("pscode")
                        Next
                        l_reportDataTable.AcceptChanges()
                        corpCooperativeCount = corpCount
                        corpCount = 0
                        l_previousRowCode = 0

                        For Each row As DataRow In l_corpDataTable.Rows
                            If l_previousRowCode <> row.Item("psCode") Then
                                corpCount = corpCount + 1
                                Try
                                    latestNewRow = l_reportDataTable.Rows(corpCount - 1)
                                    l_rowEndEditStatus = 2
                                    latestNewRow.BeginEdit()
                                Catch ex As Exception
                                    latestNewRow = l_reportDataTable.NewRow
                                    l_rowEndEditStatus = 1
                                End Try

                                latestNewRow.Item("TableCode") = 1
                                latestNewRow.Item("SrNo1") = corpCount
                                latestNewRow.Item("Description1") = row.Item("Description")
                                latestNewRow.Item("Balance1") = l_corpDataTable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                If l_rowEndEditStatus = 1 Then
                                    l_reportDataTable.Rows.Add(latestNewRow)
                                    l_reportDataTable.AcceptChanges()
                                Else
                                    latestNewRow.EndEdit()
                                End If
                            End If
                            l_previousRowCode = row.Item("psCode")
                        Next

                        If corpCount > corpCooperativeCount Then
                            corpCoprateCount = corpCount
                        Else
                            corpCoprateCount = corpCooperativeCount
                        End If
                    End If

                    l_rowEndEditStatus = 0
                    '----------------------------Secondpart

                    Dim individualRecordCount As Long
                    ' The second block repeats the pairing with individual entries on the left and
                    ' salary area entries on the right. Again, the group with more raw rows
                    ' creates lines first.
                    individualRecordCount = l_individualDataTable.Rows.Count

                    Dim salaryAreaRecordCount As Short = l_salaryAreaDataTable.Rows.Count

                    Dim l_individualRowCount As Short = 0
                    Dim l_previousCode As Short = 0

                    If individualRecordCount > salaryAreaRecordCount Then

                        ' These new rows are appended after all TableCode 1 rows.
                        For Each row As DataRow In l_individualDataTable.Rows
                            If l_previousCode <> row.Item("pscode") Then
                                l_individualRowCount = l_individualRowCount + 1
                                l_row = l_reportDataTable.NewRow()
                                l_row.Item("TableCode") = 2
                                l_row.Item("SrNo1") = l_individualRowCount
                                l_row.Item("Description1") = row.Item("Description")
                                l_row.Item("Balance1") = l_individualDataTable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                l_reportDataTable.Rows.Add(l_row)
                            End If
                            l_previousCode = row.Item("pscode")
                        Next
                        l_reportDataTable.AcceptChanges()

                        l_individualRowCount = 0
                        l_previousCode = 0
                        For Each row As DataRow In l_salaryAreaDataTable.Rows
                            If l_previousCode <> row.Item("pscode") Then
                                l_individualRowCount = l_individualRowCount + 1
                                Try
                                    l_rowEndEditStatus = 2
                                    ' The corpCoprateCount offset skips the first block, so the
                                    ' n-th salary area code lands on the n-th individual line. For
                                    ' example, with 5 TableCode 1 rows, the first salary area code
                                    ' goes to index 5. Past the end, the catch creates a new row
                                    ' as in the first block.
                                    latestNewRow = l_reportDataTable.Rows(corpCoprateCount + l_individualRowCount - 1)
                                    latestNewRow.BeginEdit()
                                Catch ex As Exception
                                    latestNewRow = l_reportDataTable.NewRow
                                    l_rowEndEditStatus = 1
                                End Try
                                latestNewRow.Item("TableCode") = 2
                                latestNewRow.Item("SrNo2") = l_individualRowCount
                                latestNewRow.Item("Description2") = row.Item("Description")
                                latestNewRow.Item("Balance2") = l_salaryAreaDataTable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                If l_rowEndEditStatus = 1 Then
                                    l_reportDataTable.Rows.Add(latestNewRow)
                                    l_reportDataTable.AcceptChanges()
                                Else
                                    latestNewRow.EndEdit()
                                End If
                            End If
                            l_previousCode = row.Item("pscode")
                        Next

                    Else
                        ' Mirror case: salary area codes create the lines and individual codes
                        ' fill the left-hand columns of the same rows.
                        For Each row As DataRow In l_salaryAreaDataTable.Rows
                            If l_previousCode <> row.Item("pscode") Then
                                l_individualRowCount = l_individualRowCount + 1
                                l_row = l_reportDataTable.NewRow()
                                l_row.Item("TableCode") = 2
                                l_row.Item("SrNo2") = l_individualRowCount
                                l_row.Item("Description2") = row.Item("Description")
                                l_row.Item("Balance2") = l_salaryAreaDataTable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                l_reportDataTable.Rows.Add(l_row)
                            End If
                            l_previousCode = row.Item("pscode")
                        Next

                        l_reportDataTable.AcceptChanges()

                        l_individualRowCount = 0
                        l_previousCode = 0
                        For Each row As DataRow In l_individualDataTable.Rows
                            If l_previousCode <> row.Item("pscode") Then
                                l_individualRowCount = l_individualRowCount + 1
                                Try
                                    latestNewRow = l_reportDataTable.Rows(corpCoprateCount + l_individualRowCount - 1)
                                    l_rowEndEditStatus = 2
                                    latestNewRow.BeginEdit()
                                Catch ex As Exception
                                    latestNewRow = l_reportDataTable.NewRow
                                    l_rowEndEditStatus = 1
                                End Try

                                latestNewRow.Item("TableCode") = 2
                                latestNewRow.Item("SrNo1") = l_individualRowCount
                                latestNewRow.Item("Description1") = row.Item("Description")
                                latestNewRow.Item("Balance1") = l_individualDataTable.Compute("sum(balance)", "pscode=" & row.Item("pscode"))
                                If l_rowEndEditStatus = 1 Then
                                    l_reportDataTable.Rows.Add(latestNewRow)
                                    l_reportDataTable.AcceptChanges()
                                Else
                                    latestNewRow.EndEdit()
                                End If
                            End If
                            l_previousCode = row.Item("pscode")
                        Next
                    End If

                    '--------------------------------------------------------------------------------
                    If l_reportDataTable.Rows.Count <= 0 Then
                        ' Reached when every group was empty, since placeholder rows never produce
                        ' lines.
                        blnData = False
                        Return Nothing
                    End If
                    '---------------------------------------------------------------------------------
                    If c.GetReport(13540, Enums.EnumClass.RptFileTypeEnum.RPT, True) = True Then
                        ' Layout 13540 serves the summary. Its heading is filled the same way as
                        ' the detail report's, with a summary title, and failures while filling it
                        ' are ignored.
                        Try
                            Dim tmpString As String = ""
                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            tmpString = "Profit Sharing Summary Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                            tmpString = tmpString & " For Branch Code : " & branchCodeText
                            tmpString = tmpString & " ,Profit Sharing Center : " & profitSharingText
                            If percentage > 0 Then
                                tmpString = tmpString & " , Percentage >= " & percentage & " "
                            End If

                            If mTrnDate <> mWorkingDate Then
                                tmpString = tmpString & " , Trn Date : " & mTrnDate.ToString("dd/MM/yyyy") & "  "
                            End If
                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = tmpString

                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                            DirectCast(c.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                            Exit Try
                        Catch ex As Exception
                            Exit Try
                        End Try
                    Else
                        Return Nothing
                    End If
                    ' The reshaped two-column table, not the raw query rows, is bound as the
                    ' report's first table.
                    c.m_Report.Database.Tables.Item(0).SetDataSource(l_reportDataTable)

            End Select
            ' Reached after either case has bound its data. Failures while building the SQL,
            ' loading data or reshaping rows are handled by the catch below instead.
            blnData = True
            GetProfitSharingRep = c.m_Report
            ' Clears the local references once the report has been assigned as the return value.
            rsTemp = Nothing : c = Nothing
        Catch ex As Exception
            ' Every exception is passed to basGen.LANVOVEXError together with the method name and
            ' g_modName, and the object it returns is thrown.
            Throw basGen.LANVOVEXError(ex, "GetProfitSharingRep", g_modName, True)
        End Try
    End Function

#End Region

#End Region
End Class
