' Builds a Crystal Reports document that lists customers opened at one branch within a date range,
' with a Y/N flag for each of twenty document codes and an optional document-detail subreport. The
' template is loaded through clsCallReport first, then a legend of document codes is built and
' filter fragments are assembled from the customer-type, status and received-state arguments. On
' SQL Server two work tables are created with SELECT INTO, read back into DataTables, and the
' d1..d20 flags are filled in memory; on Oracle a single query computes the flags with correlated
' subqueries. The customer table feeds the main report and the document table feeds the
' DocumentDetails subreport, while the Finally block drops the work tables and releases both
' DataTables on every exit.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Partial Public Class ClsReportHO
    Inherits clsCommon
   
#Region "Start--- Report - ForeignExchange "
''' <summary>
''' Returns the filled report and sets BlnData to True, or returns Nothing with BlnData False when
''' no customer row matches. If the template cannot be loaded, it returns Nothing and leaves BlnData
''' as the caller passed it. custDocRec selects the received filter (1, 2 or 3). docDetails = 1
''' shows the detail sections. The two expiry dates are used only on SQL Server, only when
''' custDocRec is 1, and only when both are set.
''' </summary>
Public Function getCustomerDocumentReceived(ByRef BlnData As Boolean, ByVal CustType As Short, _
                                            ByVal status As Char, ByVal frmDate As Date, _
                                            ByVal toDate As Date, ByVal frmCust As Integer, ByVal toCUst As Integer, _
                                            ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, _
                                            ByVal workingdate As Date, ByVal mCityCode As Integer, Optional ByVal custDocRec As SByte = 0, Optional ByVal docDetails As SByte = 0, _
                                            Optional ByVal docExpTofromDate As Date = Nothing, Optional ByVal docExpTotoDate As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Declared outside the Try so that the Finally block can clear and dispose them on every
        ' path, including the early exits.
        Dim rsCustMaster As New System.Data.DataTable, rsCustDocReceived As New System.Data.DataTable
        Dim strCustType As String
        Dim strCustStatus As String
        Dim strCustDocReceived As String
        Dim frmDocRecd As Integer = 2
        Try
            Dim strSql As String = ""
            Dim strDocsAvailable As String = ""
            Dim strTempSql As String
            ' Twenty slots match the fixed d1..d20 columns, so the legend always has exactly
            ' twenty entries, whatever the number of rows in customerdocument.
            Dim mMaxRow As Short = 20
            Dim mRowcount As Short
            Dim rsDocDetail As New System.Data.DataTable
            Dim sqlStr As String
            Dim dRow As DataRow

            ' The UI culture name is used as the LangId filter in the country-name subquery of the
            ' SQL Server document work table.
            Dim cultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            Dim ScultureName As String = cultureInfo.TextInfo.CultureName
            Dim obj As New clsCallReport
            ' GetReport loads the template into obj.m_Report, which every later step writes into.
            ' A Return inside the Try still runs the Finally block.
            If Not obj.GetReport(1009, , True) Then Return Nothing
            ' The rows are ordered by code so that row index k can be compared with code k+1 in
            ' the loop below.
            rsDocDetail = OpenDataTable(dbHelper.GetSelectQuery("customerdocument") + " order by code", "", True)
            ' The legend is built by position, not by lookup. Row k must hold code k+1 to be
            ' printed as "code-name"; otherwise slot k+1 is written as NA. For example, with codes
            ' 1, 2 and 4: slots 1 and 2 get names, slot 3 finds code 4 and writes "3-NA", and slot
            ' 4 is past the last row and writes "4-NA". Code 4's name is therefore never printed
            ' once a gap occurs.
            For mRowcount = 0 To mMaxRow - 1
                If mRowcount <= rsDocDetail.Rows.Count - 1 Then
                    If mRowcount + 1 = rsDocDetail.Rows(mRowcount)("code") Then
                        strDocsAvailable = CStr(strDocsAvailable & rsDocDetail.Rows(mRowcount)("code") & "-" & _
                            rsDocDetail.Rows(mRowcount)("DocumentName") & " | ")
                    Else
                        strDocsAvailable = strDocsAvailable & CStr(mRowcount + 1) & "-" & "NA" & " | "
                    End If
                Else
                    strDocsAvailable = strDocsAvailable & CStr(mRowcount + 1) & "-" & "NA" & " | "
                End If
            Next

            ' Each customer type adds one flag test on alias a, which is customerdocument in both
            ' database paths. This restricts which document kinds count, not which customers are
            ' listed. Any other value leaves strCustType as Nothing, and & joins it as an empty
            ' string, so no type filter is applied.
            If CustType = 1 Then
                strCustType = " and a.individual = 1 "
            ElseIf CustType = 2 Then
                strCustType = " and a.nonresidentcitizen = 1 "
            ElseIf CustType = 5 Then
                strCustType = " and a.highnetworthindividual = 1 "
            ElseIf CustType = 3 Then
                strCustType = " and a.businesshouse = 1 "
            ElseIf CustType = 4 Then
                strCustType = " and a.trust = 1 "
            ElseIf CustType = 6 Then
                strCustType = " and a.Society = 1 "
            End If

            ' strCustCondn filters the SQL Server customer work table. strAcCondn filters the SQL
            ' Server document work table and stays empty unless custDocRec is 1 or 2.
            Dim strCustCondn As String = ""
            Dim strAcCondn As String = ""
            ' Each status produces the same text twice: strCustStatus for the Oracle outer query
            ' and strCustCondn for the SQL Server customer work table. "A" and "O" produce
            ' identical filters that exclude NPA, deceased and blacklisted customers. D, N and B
            ' keep only the matching flag set to 1. Any other status value adds no status filter.
            If status = "A" Then
                strCustStatus = " and  " + GetIsNullForSQL() + "(isnpa,0) <> 1 and " + _
                        "" + GetIsNullForSQL() + "(death,0) <> 1 and " + _
                        "" + GetIsNullForSQL() + "(isblacklisted,0) <> 1 "
                strCustCondn = " and  " + GetIsNullForSQL() + "(isnpa,0) <> 1 and " + _
                        "" + GetIsNullForSQL() + "(death,0) <> 1 and " + _
                        "" + GetIsNullForSQL() + "(isblacklisted,0) <> 1 "
            ElseIf status = "O" Then
                strCustStatus = " and  " + GetIsNullForSQL() + "(isnpa,0) <> 1 and " + _
                        "" + GetIsNullForSQL() + "(death,0) <> 1 and  " + _
                        "" + GetIsNullForSQL() + "(isblacklisted,0) <> 1 "
                strCustCondn = " and  " + GetIsNullForSQL() + "(isnpa,0) <> 1 and " + _
                        "" + GetIsNullForSQL() + "(death,0) <> 1 and  " + _
                        "" + GetIsNullForSQL() + "(isblacklisted,0) <> 1 "
            ElseIf status = "D" Then
                strCustStatus = " and  " + GetIsNullForSQL() + "(death, 0 ) = 1 "
                strCustCondn = " and  " + GetIsNullForSQL() + "(death, 0 ) = 1 "
            ElseIf status = "N" Then
                strCustStatus = " and   " + GetIsNullForSQL() + "(isnpa, 0 ) = 1 "
                strCustCondn = " and   " + GetIsNullForSQL() + "(isnpa, 0 ) = 1 "
            ElseIf status = "B" Then
                strCustStatus = " and " + GetIsNullForSQL() + "(isblacklisted, 0 ) = 1 "
                strCustCondn = " and " + GetIsNullForSQL() + "(isblacklisted, 0 ) = 1 "
            End If

            ' The values are reset so that a custDocRec outside 1–3 leaves the report-title
            ' fragment and the read-back query empty.
            strCustDocReceived = ""
            sqlStr = ""
            ' On SQL Server, custDocRec decides two things: which document rows go into
            ' DocumentReceiveMain (through strAcCondn) and how customers are read back (through
            ' sqlStr). Case 1 inner-joins, so only customers with at least one received row
            ' remain. Case 2 keeps customers with no row in DocumentReceiveMain; because that
            ' table holds only rows with a non-zero indicator, a customer whose rows are all 0 or
            ' NULL counts as unreceived. Case 3 reads every customer.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                Select Case custDocRec
                    Case 1
                        strCustStatus = strCustStatus & " and " & GetIsNullForSQL() & "(b.receivedind,0)=1  "
                        strAcCondn = " and " & GetIsNullForSQL() & "(b.receivedind,0)=1  "
                        strCustDocReceived = "Received"
                        frmDocRecd = 0
                        sqlStr = "Select distinct a.* from CustomerMasterForCheckList a inner join DocumentReceiveMain b on a.custno = b.custid"
                    Case 2
                        strCustStatus = strCustStatus & " and " & GetIsNullForSQL() & "(b.receivedind,0)<>0 "
                        strAcCondn = " and " & GetIsNullForSQL() & "(b.receivedind,0)<>0 "
                        strCustDocReceived = "UnReceived"
                        frmDocRecd = 1
                        sqlStr = "Select * from CustomerMasterForCheckList where custno not in (select custid from DocumentReceiveMain)"
                    Case 3
                        strCustDocReceived = "Received/UnReceived"
                        frmDocRecd = 2
                        sqlStr = "Select * from CustomerMasterForCheckList "
                End Select
            Else
                ' On other databases, only strCustStatus gains the received filter. It tests cdr,
                ' the customerdocreceived table left-joined in the Oracle outer query, so case 2
                ' keeps customers whose joined row has indicator 0 or no row at all.
                Select Case custDocRec
                    Case 1
                        strCustStatus = strCustStatus & " and " & GetIsNullForSQL() & "(cdr.receivedind,0)=1  "
                        strCustDocReceived = "Received"
                    Case 2
                        strCustStatus = strCustStatus & " and " & GetIsNullForSQL() & "(cdr.receivedind,0)=0 "
                        strCustDocReceived = "UnReceived"
                    Case 3
                        strCustDocReceived = "Received/UnReceived"
                        sqlStr = "Select * from CustomerMasterForCheckList "
                End Select
            End If

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' SELECT INTO fails on SQL Server when the target table already exists, so
                ' leftovers from an earlier run are dropped first.
                DropTableExist("CustomerMasterForCheckList", True)
                DropTableExist("DocumentReceiveMain", True)

                strTempSql = ""
                ' The empty-string columns for receivedind, receiveddate and d1..d20 reserve slots
                ' in the work table. The loop below overwrites them in memory after the table is
                ' read back.
                strTempSql = "SElect c.code as custno,c.name ,c.isnpa ,c.death , c.isblacklisted , '' as receivedind, '' as receiveddate ,'' as d1,'' as d2, '' as d3, '' as d4, '' as d5, '' as d6, '' as d7, '' as d8, '' as d9, '' as d10, '' as d11, '' as d12, '' as d13, '' as d14, '' as d15, '' as d16, '' as d17, '' as d18, '' as d19, '' as d20 "
                ' FOR XML PATH('') joins the customer's account numbers, each prefixed with a
                ' comma, and STUFF removes the first character. Accounts 101 and 205 give
                ' ",101,205" and then "101,205". Accounts with status 9 are left out, and the cast
                ' to varchar(1000) cuts longer lists.
                strTempSql = strTempSql & " ,(select stuff((cast((select ',' + cast(acno as varchar(1000)) from accounts where customernumber=c.code and status <> 9 for xml PATH ('')) as varchar(1000))),1,1,'') ) acno "
                ' BETWEEN makes both open-date bounds inclusive. mBranchCode is parsed as a Long
                ' with the invariant culture, so "007" is written as 7, and a non-numeric code
                ' throws before any SQL is sent. Only rows with authorised 0 (or NULL) and status
                ' other than 9 are taken.
                strTempSql = strTempSql & " into  CustomerMasterForCheckList  from " _
                & " customer c where  c.OpenDate between '" & GetDateStringForSQL(frmDate, False) & "'" _
                & " and '" & GetDateStringForSQL(toDate, False) & "'" _
                & " and c.BranchCode = " & Long.Parse(mBranchCode, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                " and  isnull(c.status,0) <> 9 And isnull(c.authorised,0) = 0 " + strCustCondn
                ' The customer-number range applies only when both bounds are positive. A zero or
                ' negative value in either bound lists every customer in the date range.
                If frmCust > 0 AndAlso toCUst > 0 Then
                    strTempSql = strTempSql & " and c.code between " & frmCust & " and " & toCUst
                End If
                ExecuteQuery(strTempSql, True, 180)

                ' One row is produced per received-document record, joined to customerdocument by
                ' code. strCustType narrows the document kinds and strAcCondn narrows the received
                ' indicator. The country derived table is outer-joined on the city and UI
                ' language, so it does not drop document rows.
                strTempSql = "Select a.code, b.receivedind, b.receiveddate ,b.custid,a.documentname," & _
                    "b.documentnumber,documentIssueAuthority,DocumentIssuePlace,DocumentIssueDate,DocumentExpiryDate" & _
                    " into DocumentReceiveMain " & _
                    " from  customerdocreceived b,customerdocument a" & _
                    " left outer join  (select co.Descr as countryname,co.code from cities c, states s ,country co   where c.state = s.code And s.countryCode = co.code " & _
                    " and c.Code = " & mCityCode & _
                     " and  LangId='" + ScultureName + "') as cont on a.country = cont.code where  a.code = b.code " & strCustType & strAcCondn
                ' The same customer-number range is applied to b.custid so that the document table
                ' covers only the customers listed in the report.
                If frmCust > 0 AndAlso toCUst > 0 Then
                    strTempSql = strTempSql & " and b.custid between " & frmCust & " and " & toCUst
                End If
                ' Comparing a Date with Nothing compares it with Date.MinValue. The expiry filter
                ' is therefore added only when both expiry dates were supplied and only in
                ' received mode.
                If custDocRec = 1 Then
                    If docExpTofromDate > Nothing AndAlso docExpTotoDate > Nothing Then
                        strTempSql = strTempSql & " and b.documentexpirydate between '" & GetDateStringForSQL(docExpTofromDate, False) & "'" & " and '" & GetDateStringForSQL(docExpTotoDate, False) & "'"
                    End If
                End If
                ExecuteQuery(strTempSql, True, 180)

                rsCustMaster = New DataTable
                rsCustDocReceived = New DataTable
                ' The read-back query chosen by custDocRec decides which customers appear. Every
                ' document row of the run is loaded separately for the flag lookups and the
                ' subreport.
                rsCustMaster = OpenDataTable(sqlStr, rsCustMaster, "", True)
                rsCustDocReceived = OpenDataTable("SElect * from DocumentReceiveMain ", rsCustDocReceived, "", True)
                ' Each customer is checked in memory: once for the received indicator and date,
                ' then once per code from 1 to 20 for its dN flag, using DataTable.Select filters
                ' built from custno.
                Dim rsTemp() As DataRow
                Dim i As Integer
                Dim bval1 As Boolean = False
                Dim bval2 As Boolean = False
                For i = 0 To rsCustMaster.Rows.Count - 1
                    bval1 = False
                    bval2 = False
                    ' The indicator and date are copied from the first matching document row only,
                    ' so a customer with several document rows shows one of them. DataTable.Select
                    ' does not define which one.
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & "")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("receivedind") = rsTemp(0)("receivedind")
                        rsCustMaster.Rows(i)("receiveddate") = rsTemp(0)("receiveddate")
                        rsCustMaster.Rows(i).EndEdit()
                    End If
                    ' Column dN mirrors document code N. A customer with rows for codes 2 and 7
                    ' ends with d2 and d7 set to "Y" and the other eighteen columns set to "N".
                    ' Legend slot N and column dN therefore describe the same code.
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 1 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d1") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d1") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If

                    ' The same Select-then-set pattern repeats for each code up to 20. To add a
                    ' code, both the work-table placeholder column and a block here are needed.
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 2 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d2") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d2") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 3 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d3") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d3") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True


                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 4 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d4") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d4") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 5 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d5") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d5") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 6 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d6") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d6") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 7 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d7") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d7") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 8 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d8") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d8") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 9 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d9") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d9") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 10 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d10") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d10") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 11 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d11") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d11") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 12 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d12") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d12") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 13 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d13") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d13") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True

                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 14 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d14") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d14") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 15 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d15") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d15") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 16 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d16") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d16") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 17 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d17") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d17") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 18 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d18") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d18") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 19 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d19") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d19") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If
                    ' Code 20 is the last flag column. Document rows with a higher code get no
                    ' column, but they still reach the detail subreport through the document
                    ' table.
                    rsTemp = rsCustDocReceived.Select(" custid = " & rsCustMaster.Rows(i)("custno") & " and code = 20 ")
                    If rsTemp.Length > 0 Then
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d20") = "Y"
                        rsCustMaster.Rows(i).EndEdit()
                        bval1 = True
                    Else
                        rsCustMaster.Rows(i).BeginEdit()
                        rsCustMaster.Rows(i)("d20") = "N"
                        rsCustMaster.Rows(i).EndEdit()
                        bval2 = True
                    End If

                Next i
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' Each dN column is a correlated subquery that returns at most one 'y' (rownum <
                ' 2); nvl turns no row into 'n'. The cont derived table limits documents to the
                ' country of mCityCode. The outer left join can yield one row per received record,
                ' and DISTINCT merges only rows that are fully identical, so differing receivedind
                ' or receiveddate values stay as separate rows. This path requires status 0,
                ' whereas the SQL Server path excludes status 9.
                strSql = _
                " select distinct c.code as custno,c.name ,c.isnpa ,c.death , c.isblacklisted , " & _
                " cdr.receivedind, cdr.receiveddate, " & _
                " nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 1 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d1" & _
                " ,  nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 2 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d2" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 3 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d3" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 4 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d4" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 5 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d5" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 6 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d6" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 7 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d7" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 8 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d8" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 9 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d9" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 10 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d10" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 11 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d11" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 12 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d12" & _
                ",  nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 13 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d13" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 14 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d14" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 15 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d15" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 16 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d16" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 17 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d17" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 18 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d18" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 19 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d19" & _
                ", nvl((select  'y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 20 and b.custid = c.code " & strCustType & " and rownum <2),'n') as d20 " & _
                "  from customer c  left outer join customerdocreceived  cdr on c.code = cdr.custid ,  " & _
                " (select co.descr as countryname,co.code from cities c, states s ,country co  " & _
                " where  c.state = s.code and s.countrycode = co.code  and c.code = " & mCityCode & " ) cont" & _
                "   where c.OpenDate between '" & GetDateStringForSQL(frmDate, False) & "'" _
                & " and '" & GetDateStringForSQL(toDate, False) & "'" _
                & " and nvl(c.status,0) = 0 and nvl(c.authorised,0) = 0 " + strCustStatus
                ' The customer-number range is applied only when both bounds are positive, as on
                ' the SQL Server path.
                If frmCust > 0 AndAlso toCUst > 0 Then
                    strSql = strSql & " and c.code between " & frmCust & " and " & toCUst
                End If
            End If
            ' The twenty-slot legend built at the start is written into the DocDescr text object
            ' for both database types.
            CType(obj.m_Report.ReportDefinition.ReportObjects("DocDescr"), TextObject).Text = strDocsAvailable
            ' This condition is true only for Oracle. The query text here replaces the text built
            ' above, so the uppercase Y/N flags and the empty acno column (which matches the SQL
            ' Server column set) are what the report receives.
            If DBType <> DataBaseTypeEnum.SQLSERVER AndAlso DBType = DataBaseTypeEnum.Oracle Then
                strSql = _
                " select distinct c.code as custno,c.name ,c.isnpa ,c.death , c.isblacklisted , " & _
                " cdr.receivedind, cdr.receiveddate, " & _
                " nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 1 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d1" & _
                " ,  nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 2 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d2" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 3 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d3" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 4 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d4" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 5 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d5" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 6 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d6" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 7 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d7" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 8 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d8" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 9 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d9" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 10 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d10" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 11 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d11" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 12 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d12" & _
                ",  nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 13 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d13" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 14 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d14" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 15 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d15" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 16 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d16" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 17 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d17" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 18 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d18" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 19 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d19" & _
                ", nvl((select  'Y' from customerdocument a , customerdocreceived b" & _
                " where a.code = b.code and a.country = cont.code and a.code = 20 and b.custid = c.code " & strCustType & " and rownum <2),'N') as d20,'' acno " & _
                "   from customer c  left outer join customerdocreceived  cdr on c.code = cdr.custid ,  " & _
                " (select co.Descr as countryname,co.code from cities c, states s ,country co  " & _
                " where c.state = s.code And s.countryCode = co.code  and c.Code = " & mCityCode & " ) cont" & _
                "   where c.OpenDate between '" & GetDateStringForSQL(frmDate, False) & "'" _
                & " and '" & GetDateStringForSQL(toDate, False) & "'" _
                & " and nvl(c.status,0) = 0 And nvl(c.authorised,0) = 0 " + strCustStatus
                If frmCust > 0 AndAlso toCUst > 0 Then
                    strSql = strSql & " and c.code between " & frmCust & " and " & toCUst
                End If
            End If
            ' On SQL Server strSql is still empty at this point, because the work-table statements
            ' were built in strTempSql.
            AddToLog("getCustomerDocumentReceived", strSql)
            ' SQL Server reuses the customer table filled in memory. Every other type runs strSql.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                rsDocDetail = rsCustMaster
            Else
                rsDocDetail = OpenDataTable(strSql, "", True)
            End If
            ' When no rows match, BlnData is set to False and Nothing is returned. The Finally
            ' block still drops the work tables.
            If rsDocDetail.Rows.Count <= 0 Then
                BlnData = False
                getCustomerDocumentReceived = Nothing
                Exit Function
            Else
                obj.m_Report.Database.Tables(0).SetDataSource(rsDocDetail)
                ' The title wording follows the received mode chosen earlier and mentions the
                ' customer range only when both bounds are positive. In the "dd/MMM/yyyy" format,
                ' "/" is replaced by the current culture's date separator and MMM gives that
                ' culture's abbreviated month name.
                If frmCust > 0 AndAlso toCUst > 0 Then
                    strCustDocReceived = "Customer Document " + strCustDocReceived + " Register for Customer No between " + CStr(frmCust) + " and " + CStr(toCUst) + " AND Open Date between " + frmDate.ToString("dd/MMM/yyyy") + " and " + toDate.ToString("dd/MMM/yyyy") + " for City " + CStr(mCityCode)
                Else
                    strCustDocReceived = "Customer Document " + strCustDocReceived + " Register for Open Date between " + frmDate.ToString("dd/MMM/yyyy") + " and " + toDate.ToString("dd/MMM/yyyy") + " for City " + CStr(mCityCode)
                End If

                ' Any exception in the header objects or the subreport setup ends this block
                ' silently and skips its remaining steps. The report is still returned with data
                ' and BlnData set to True.
                Try
                    ' TimeOfDay carries the date part 0001-01-01, and CStr prints only the time
                    ' for such a value, so the label shows today's date followed by the current
                    ' time.
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = Today.ToString("dd/MM/yyyy") + " " + CStr(TimeOfDay)
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id :- " + userid + "/" + CStr(terminalid)
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strCustDocReceived + " As On Date : - " + workingdate.ToString("dd/MMM/yyyy")

                    ' When the template has no DocumentDetails subreport, the empty branch skips
                    ' all subreport setup, including the section suppression below.
                    If IsNothing(obj.m_Report.Subreports("DocumentDetails")) Then
                    Else
                        ' A placeholder row gives the subreport at least one row. It needs a
                        ' CustId column, which is added when the table was not loaded from
                        ' DocumentReceiveMain on the ACCESS path.
                        If IsNothing(rsCustDocReceived) OrElse rsCustDocReceived.Rows.Count <= 0 Then
                            If Not rsCustDocReceived.Columns.Contains("CustId") Then
                                rsCustDocReceived.Columns.Add("CustId", GetType(Integer))
                            End If
                            dRow = rsCustDocReceived.NewRow
                            dRow("CustId") = 0
                            rsCustDocReceived.Rows.Add(dRow)
                        End If
                        ' The whole document table of this run is handed to the subreport, not a
                        ' per-customer slice.
                        obj.m_Report.Subreports("DocumentDetails").Database.Tables(0).SetDataSource(rsCustDocReceived)
                        ' docDetails = 1 shows the detail section and its page header and
                        ' suppresses the detail section when it is blank. Any other value
                        ' suppresses both sections.
                        If docDetails = 1 Then
                            obj.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                            obj.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppressIfBlank = True
                            obj.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False
                        Else
                            obj.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                            obj.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                        End If
                    End If

                Catch ex As Exception
                End Try
            End If
            ' This is reached only after data has been bound. The report object is returned with
            ' any header or subreport values that were set before an error inside the inner block.
            BlnData = True
            getCustomerDocumentReceived = obj.m_Report
            Exit Function
        Catch ex As Exception
            ' Any failure outside the inner header block is wrapped with the method and module
            ' name and rethrown. The Finally block still runs before the exception leaves.
            Throw LANVOVEXError(ex, "getCustomerDocumentReceived", g_modName, True)
        Finally
            ' This runs on every exit: the early Return, the no-data exit, success and exceptions.
            ' It also runs on Oracle, where this method created no work tables.
            DropTableExist("CustomerMasterForCheckList", True)
            DropTableExist("DocumentReceiveMain", True)

            ' Both DataTables are cleared and disposed here, after they were passed to
            ' SetDataSource above.
            If Not rsCustMaster Is Nothing Then
                rsCustMaster.Clear()
                rsCustMaster.Dispose()
                rsCustMaster = Nothing
            End If
            If Not rsCustDocReceived Is Nothing Then
                rsCustDocReceived.Clear()
                rsCustDocReceived.Dispose()
                rsCustDocReceived = Nothing
            End If
        End Try

    End Function
#End Region
End Class
