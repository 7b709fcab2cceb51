' Builds a Crystal report of staff salary rows that are unauthorised and have status below 8,
' filtered by file type and optionally by file name and branch. The report template is loaded
' first, then matching rows are copied into a work table (a session temp table on SQL Server, a
' randomly named table on Oracle). Rows whose account fails the account lookup are marked, and the
' result is joined back to StaffSalary for cheque details. The ByRef flag tells the caller whether
' any rows were found.
#Region "Imports"

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Transactions
Imports System.Data.OracleClient

#End Region

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Public Variables & Objects"

#End Region

#Region "Private Variables & Objects"

    'Report Variables

#End Region

    Public Function GetStaffSalaryUnAuthoTrnList(ByRef blnData As Boolean, ByVal pFileType As Integer, ByVal pBranchCode As Integer, _
    ByVal pFileName As String, ByVal mworkingdate As Date, ByVal userid As String, _
    ByVal terminalid As Integer) As ReportDocument

        Dim strSelect As String
        Dim strTempTableName As String = ""
        Dim objCallReport As New clsCallReport

        Try
            ' If the template cannot be loaded, Nothing is returned and blnData keeps its incoming
            ' value.
            If objCallReport.GetReport(13662, RptFileTypeEnum.Crystal, True) = False Then
                Return Nothing
            End If
            If DBType = DataBaseTypeEnum.SqlServer Then
                strTempTableName = "#salary"
            Else
                ' Randomize seeds Rnd from the timer, and Rnd()*10000000 is rounded by CInt to a
                ' suffix, so 0.1234567 gives tmpSalary_1234567.
                Randomize()
                strTempTableName = "tmpSalary_" & CInt(Rnd() * 10000000).ToString
            End If

            If DBType = DataBaseTypeEnum.Oracle Then

                ' status1 starts as a blank 100-character column so the later update has room to
                ' write its message.
                strSelect = "Create Table " & strTempTableName & " AS Select cast(' ' as varchar2(100)) as status1,trndate,accountno,name,salary,debitacno,auto" & _
                    " from StaffSalary where nvl(Authorised,0) = 0 And nvl(Status,0) < 8 And FileType = " & pFileType

                If pFileName <> "" Then
                    ' Oracle compares file names upper-cased. Doubling quotes keeps the name
                    ' inside the literal.
                    strSelect = strSelect & " And UPPER(FileName) = N'" & pFileName.ToUpper.Replace("'", "''") & "' "
                End If

                ' A branch code of zero means every branch.
                If pBranchCode <> 0 Then
                    strSelect = strSelect & " And BranchCode = '" & pBranchCode & "' "
                End If
            Else
                strSelect = "Select cast(' ' as varchar(100)) as status1,trndate,accountno,name,salary,debitacno,auto" & _
                    " into #salary from StaffSalary" & _
                    " where IsNull(Authorised,0) = 0 And IsNull(Status,0) < 8 And FileType = " & pFileType

                If pFileName <> "" Then
                    strSelect = strSelect & " And FileName = N'" & pFileName.Replace("'", "''") & "' "
                End If

                If pBranchCode <> 0 Then
                    strSelect = strSelect & " And BranchCode = '" & pBranchCode & "' "
                End If
            End If
            ExecuteQuery(strSelect, False, 180)

            ' GetIsNullForSQL supplies the null function for the current database. Rows whose
            ' account number is not among accounts with authorised=0 and status other than 9 get
            ' the text; the rest stay blank.
            strSelect = "Update " & strTempTableName & " Set Status1='Account Not Found' where accountno not in (select acno from accounts where authorised=0 and " & GetIsNullForSQL() & "(status,0)<>9)"
            ExecuteQuery(strSelect, False, 180)

            ' Cheque number and date are not in the work table, so they come from joining
            ' StaffSalary on auto.
            strSelect = "Select a.status1 as status,a.trndate,a.accountno,a.name,a.salary,a.debitacno,a.auto,b.chequenumber,b.chequedate" & _
                " From " & strTempTableName & " a, StaffSalary b where a.auto=b.auto "
            strSelect = strSelect & " Order by a.salary"

            Dim objDataTable As DataTable

            objDataTable = OpenDataTable(strSelect, "", True)

            ' With no rows, the loaded report is closed and disposed before returning.
            If objDataTable.Rows.Count = 0 Then
                blnData = False
                objCallReport.m_Report.Close()
                objCallReport.m_Report.Dispose()
                Return Nothing
            End If
            ' Errors while setting header text are swallowed, so a template lacking one of these
            ' objects still produces the report.
            Try


                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("RepSubTitle"), TextObject).Text = "Staff Salary Unauthorised Transaction List For FileName : " & pFileName & " As On " & mworkingdate.ToString("dd/MM/yyyy")
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("textUserId"), TextObject).Text = userid & " / " & terminalid
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mworkingdate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try
            objCallReport.m_Report.Database.Tables(0).SetDataSource(objDataTable)
            blnData = True
            Return objCallReport.m_Report


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStaffSalaryUnAuthoTrnList", g_modName, True)
        Finally
            ' Only Oracle drops the table, because #salary on SQL Server is session-scoped.
            If DBType = DataBaseTypeEnum.Oracle Then
                DropTableExist(strTempTableName, True)
            End If
        End Try

    End Function

End Class
