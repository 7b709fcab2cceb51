' Builds a Crystal report that ranks the top N customers by one of three measures: summed deposit
' amounts, summed clear balances on base type 4 or 5 accounts, or summed overdue5 amounts from
' loandetails. Results cover one currency and, unless the head-office branch code is passed, one
' branch. GetTopData loads the report template through clsCallReport, runs a grand-total scalar
' query and a ranked grouped query chosen by pReport, then fills in each row's percentage of that
' total before binding the table to the report. The SQL is shaped by DBType: Oracle filters an
' ordered inline view on RowNum, and other databases use TOP. Header text objects are found by
' name, so those names must exist in the template.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDB
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.DBUtilities
Imports BarcodeGenerator
Partial Public Class ClsReportBr1
    Inherits clsCommon


    Function GetTopData(ByRef blnData As Boolean, ByVal pReport As Integer, ByVal pNoOf As Integer, ByVal pCurrencyCode As String, ByVal pBranchCode As Integer, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, ByVal pBranchName As String) As ReportDocument
        Dim Ds As DataTable
        Dim RepTitle As String
        Dim clsCrRep As New clsCallReport
        Dim StrQuery As String
        Dim strBrCode As String
        Dim TotalAmount As Decimal
        Try

            ' The rest of the method uses clsCrRep.m_Report only after GetReport returns True; a
            ' False result makes the function return Nothing.
            If clsCrRep.GetReport(13598, EnumClass.RptFileTypeEnum.PDF, True) Then

                ' Doubling single quotes keeps the currency code inside its quoted SQL literal, so
                ' O'X is sent as O''X.
                pCurrencyCode = Replace(pCurrencyCode, "'", "''")

                ' For the head-office code strBrCode stays Nothing, and concatenating Nothing adds
                ' no text, so every branch is included.
                If pBranchCode <> HOBRANCHCODE Then
                    strBrCode = " And A.BranchCode = " & pBranchCode
                End If
                If pReport = 1 Then
                    ' The grand total uses the same status, currency and branch filters as the
                    ' ranked query, so percentages are shares of that same filtered set. Appending
                    ' "" before Val turns an empty or null scalar into 0.
                    TotalAmount = Val(ExecuteScalar("select sum(D.DepositAmount) as DepAmount from DepositMaster D, Accounts A where A.AcNo = D.AcNo and " & GetIsNullForSQL() & "(D.status,0) <> 9  and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & "", True) & "")
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' RowNum is assigned before ORDER BY at the same query level, so the limit
                        ' is applied outside the sorted inline view; with pNoOf = 10, RowNum < 11
                        ' keeps sorted rows 1 to 10.
                        StrQuery = "select * from (select A.CustomerNumber as Acno, sum(d.DepositAmount) as a1 ,A.Name  from Accounts A, Depositmaster D where A.AcNo = D.AcNo and " & GetIsNullForSQL() & "(d.Status,0) <> 9 and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & " Group By A.CustomerNumber, A.Name order by sum(D.DepositAmount) Desc ) where RowNum < " & (pNoOf + 1)
                    Else
                        ' TOP pNoOf gives the same cut as the Oracle branch.
                        StrQuery = "select top " & (pNoOf) & " A.CustomerNumber as Acno, sum(d.DepositAmount) as a1 ,A.Name  from Accounts A, Depositmaster D where A.AcNo = D.AcNo and " & GetIsNullForSQL() & "(d.Status,0) <> 9 and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & " Group By A.CustomerNumber, A.Name order by sum(D.DepositAmount) Desc "
                    End If

                    Ds = OpenDataTable(StrQuery, "", True)
                    ' The percentage column is added to the returned table here rather than
                    ' computed in SQL, because it needs the separately fetched total.
                    Ds.Columns.Add("peroftotal", GetType(System.Double))
                    For Each row As DataRow In Ds.Rows
                        ' A zero total leaves peroftotal null instead of dividing by zero.
                        ' Example: a1 = 25,000 with a total of 200,000 gives (25,000 / 200,000) *
                        ' 100 = 12.5.
                        If TotalAmount <> 0 Then
                            ' A null a1 is treated as 0, so that row gets 0 percent.
                            row.Item("peroftotal") = ((IIf(IsDBNull(row.Item("a1")), 0, row.Item("a1")) / TotalAmount) * 100)

                        End If
                    Next

                    ' mWorkingDate is placed in the title through its default string conversion.
                    RepTitle = "Top " & pNoOf & " " & "Depositors For Branch : " & pBranchName & " On " & mWorkingDate
                    ' Text3 in page-header section 1 is relabelled for each report type.
                    CType(clsCrRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text3"), TextObject).Text = "Deposits"
                ElseIf pReport = 2 Then
                    ' Borrowers are ranked by ascending summed clear balance, so the lowest sums
                    ' come first.
                    TotalAmount = Val(ExecuteScalar("select sum(AM.ClearBalance) as DepAmount from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9  and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & "", True) & "")
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' The correlated subquery a2 sums the LimitAccount amounts for the row's
                        ' account, counting a null status as 0 and leaving out status 9. A.acno is
                        ' in the GROUP BY, so rows are per account, not per customer.
                        StrQuery = "select * from (select A.CustomerNumber as CustNo, A.Name, sum(AM.ClearBalance) as a1 , " & _
                                   " (Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and " & GetIsNullForSQL() & "(L.status,0) <>9) a2 " & _
                                   " from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9  and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & _
                                   " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.ClearBalance) Asc) where rownum < " & (pNoOf + 1)
                    Else
                        StrQuery = "select Top " & (pNoOf) & " A.CustomerNumber as CustNo, A.Name, sum(AM.ClearBalance) as a1 , " & _
                                    "(Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and " & GetIsNullForSQL() & "(L.status,0) <>9) " & _
                                    " a2 from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9 " & _
                                    " and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.ClearBalance) Asc"
                    End If
                    Ds = OpenDataTable(StrQuery, "", True)
                    Ds.Columns.Add("peroftotal", GetType(System.Double))
                    For Each row As DataRow In Ds.Rows
                        If TotalAmount <> 0 Then
                            row.Item("peroftotal") = ((IIf(IsDBNull(row.Item("a1")), 0, row.Item("a1")) / TotalAmount) * 100)
                        End If
                    Next

                    RepTitle = "Top " & pNoOf & " " & "Borrowers For Branch : " & pBranchName & " On " & mWorkingDate
                    CType(clsCrRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text3"), TextObject).Text = "Borrowings"
                    ' Text12 is set to "Limit" for the borrower and overdue reports; the deposit
                    ' report keeps the template's own text.
                    CType(clsCrRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text12"), TextObject).Text = "Limit"

                ElseIf pReport = 7 Then
                    ' Overdue ranking uses descending summed overdue5, so the largest amounts come
                    ' first, with the same limit sum in a2.
                    TotalAmount = Val(ExecuteScalar("select sum(AM.overdue5) as DepAmount from loandetails AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9  and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "'  " & strBrCode & "", True) & "")
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        StrQuery = "select * from (select A.CustomerNumber as CustNo, A.Name, sum(AM.overdue5) as a1 , " & _
                                    " (Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and " & GetIsNullForSQL() & "(L.status,0) <>9) a2 " & _
                                    " from loandetails AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9  and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & _
                                    " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.overdue5) desc) where rownum < " & (pNoOf + 1)
                    Else
                        StrQuery = "select Top " & (pNoOf) & " A.CustomerNumber as CustNo, A.Name, sum(AM.overdue5) as a1 , " & _
                                    "(Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and " & GetIsNullForSQL() & "(L.status,0) <>9) " & _
                                    " a2 from loandetails AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9 " & _
                                    " and UPPER(A.CurrencyCode) = '" & pCurrencyCode & "' " & strBrCode & " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.overdue5) desc"
                    End If
                    Ds = OpenDataTable(StrQuery, "", True)
                    Ds.Columns.Add("peroftotal", GetType(System.Double))
                    For Each row As DataRow In Ds.Rows
                        If TotalAmount <> 0 Then
                            row.Item("peroftotal") = ((IIf(IsDBNull(row.Item("a1")), 0, row.Item("a1")) / TotalAmount) * 100)
                        End If
                    Next

                    RepTitle = "Top " & pNoOf & " " & "Overdue For Branch : " & pBranchName & " On " & mWorkingDate
                    CType(clsCrRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text3"), TextObject).Text = "OverDue"
                    CType(clsCrRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text12"), TextObject).Text = "Limit"
                End If

                ' The ranked table is bound as the report's first data source; the column names
                ' a1, a2 and peroftotal must match the template's fields.
                clsCrRep.m_Report.Database.Tables(0).SetDataSource(Ds)
                With clsCrRep.m_Report
                    ' The title and the bank name from gStrRepHeader go in page-header section 0,
                    ' separate from the column captions in section 1.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = RepTitle
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                End With
                GetTopData = clsCrRep.m_Report
            Else
                GetTopData = Nothing
            End If
        Catch ex As Exception
            ' Any failure, including a missing report object name, is passed to LANVOVEXError with
            ' the method and module names, and its result is thrown.
            Throw LANVOVEXError(ex, "GetTopData", g_modName, True)
        End Try

    End Function

 
End Class
