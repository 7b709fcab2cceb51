' Builds a Crystal Reports document of loan accounts filtered by purpose and account type, with
' balance and overdue taken from SQL. Each row's Advance is then filled from a per-account lookup
' over the date range. A private helper turns comma-separated code lists into quoted SQL IN lists.
' Title, branch header and user text are set before the table is bound as the report's data
' source.
Partial Public Class clsSociety
    Inherits clsCommon

    Public Function GetDCBPurposeWiseReport(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mSummary As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal PurposeCode As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsRP As New clsCallReport
        Dim dt As New DataTable
        Dim grdData As New DataTable
        Dim mStr As String
        Dim i As Integer
        Try

            ' Overdue is received minus due over principle, interest and charges, so receipts of
            ' 500 against dues of 700 give -200. Advance starts at 0 so the loop below has a
            ' column to overwrite. Status 9 accounts are excluded.
            mStr = " select distinct  d.acno as AccountNo,d.acno,d.name as PName,b.code as Code, 0 Advance,  " & _
                    " b.descr as Descr,c.code as AcCode,c.accountname,c.alphacode,am.clearbalance as Balance,  " & _
                    " (l.Recprinciple+l.RecInterest+l.RecCharges)-(l.dueprinciple+l.DueInterest+l.dueCharges) AS Overdue  " & _
                    " from accounttype c,accounts d,AccountMaster AM,purpose b,AccountCodes Ac,loandetails l  " & _
                    " Where c.code = d.AcType And b.code = ac.Purpose And d.acno = l.acno  and D.Acno=am.Acno and  ac.acno = d.acno  " & _
                    " and ac.purpose in (" & ToSqlInList(PurposeCode) & ") and c.code in (" & ToSqlInList(mAcType) & ")  and d.status<>9 order by d.acno "

            dt = OpenDataTable(mStr, "", True)

            If dt.Rows.Count > 0 Then
                For i = 0 To dt.Rows.Count - 1
                    ' Only the first returned row's advance is used; an account with no rows keeps
                    ' Advance at 0.
                    grdData = GetAdvanceReconvery(CLng(dt.Rows(i).Item("Acno")), mFromDate, mToDate, 1)
                    If grdData.Rows.Count > 0 Then
                        dt.Rows(i).Item("Advance") = grdData.Rows(0).Item("advance")
                    End If
                Next
            End If

            CType(clsRP.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "MR No.13x : Statement Showing the Advances in respect of Medium Term Loans  - " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " "

            CType(clsRP.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(clsRP.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID  : " + mUserId + " / " & mTerminalId
            clsRP.m_Report.Database.Tables(0).SetDataSource(dt)
            GetDCBPurposeWiseReport = clsRP.m_Report
            ' Set even when no rows were found. On any exception the error is wrapped and
            ' rethrown, so blnData is not set.
            blnData = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBPurposeWiseReport", g_modName, True)
        End Try
    End Function

    Private Function ToSqlInList(ByVal mList As String) As String
        Dim mItems As New System.Collections.Generic.List(Of String)
        ' Items are trimmed, one pair of outer quotes is stripped and inner quotes are doubled.
        ' For example, "A, 'B',C'D" becomes 'A','B','C''D', and an empty list yields ''.
        For Each mItem As String In mList.Split(","c)
            Dim mValue As String = mItem.Trim()
            If mValue.Length >= 2 AndAlso mValue.StartsWith("'") AndAlso mValue.EndsWith("'") Then
                mValue = mValue.Substring(1, mValue.Length - 2)
            End If
            mItems.Add("'" & mValue.Replace("'", "''") & "'")
        Next
        Return String.Join(",", mItems.ToArray())
    End Function

End Class
