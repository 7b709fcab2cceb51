' Builds a Crystal Reports document of returned securities whose ids fall in an inclusive range,
' with a subreport of the documents received against them. The security query runs first and gates
' the rest: an empty result ends the call before the document query or report loading. Each query
' has an Oracle form and a second form that differs only in null handling and string
' concatenation.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReport1
	Inherits clsCommon

	''' <summary>
	''' Returns the report with blnData True when securities match, Nothing with blnData False when
	''' none do, and Nothing with blnData unchanged if report 10121 can't be loaded.
	''' </summary>
	Public Function GetDocumentReturnReport(ByRef blnData As Boolean, ByVal mStartNo As Long, ByVal mEndNo As Long, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalID As Integer) As ReportDocument

        Try

            Dim mSql As String
            ' Oracle uses nvl and || where the other branch uses isnull and +; both join the three
            ' address parts into Add1, keep security status 9 and master status 7, and use
            ' BETWEEN, so a range of 100 to 105 includes both ends.
            If DBType = DataBaseTypeEnum.ORACLE Then
                mSql = "Select Distinct Adv.Acno, Adv.SecurityCode, Adv.SecurityId, " & _
                        " nvl(Adv.Add1,'') || nvl(Adv.Add2,'') " & _
                        " || nvl(Adv.Add3, '') as Add1, A.Acno as LimitAccount ," & _
                        " A.name, Adv.SecurityValue, A.ClosingDate,st.remarks,sm.mortgageno,Adv.name OwnerName " & _
                        " from Accounts A, AdvanceSecurity Adv left outer join securitytrans st on adv.branchcode = st.branchcode and adv.securityid = st.securityid and st.trntype= 3 " & _
                        " left outer join securitymaster sm on adv.securityid = sm.securityid , LimitAccount l" & _
                        " where Adv.Acno = l.Acno and Adv.SecurityCode = l.SecurityCode " & _
                " and A.Acno = Adv.Acno and Adv.SecurityId between " & mStartNo & " And  " & mEndNo & " And adv.Status = 9 and sm.status = 7 "
            Else
                mSql = "Select Distinct Adv.Acno, Adv.SecurityCode, Adv.SecurityId, " & _
                      " isnull(Adv.Add1,'') + isnull(Adv.Add2,'') " & _
                      " + isnull(Adv.Add3, '') as Add1, A.Acno as LimitAccount ," & _
                      " A.name, Adv.SecurityValue, A.ClosingDate,st.remarks,sm.mortgageno,Adv.name OwnerName " & _
                      " from Accounts A, AdvanceSecurity Adv left outer join securitytrans st on adv.branchcode = st.branchcode and adv.securityid = st.securityid and st.trntype= 3 " & _
                      " left outer join securitymaster sm on adv.securityid = sm.securityid , LimitAccount l" & _
                      " where Adv.Acno = l.Acno and Adv.SecurityCode = l.SecurityCode " & _
              " and A.Acno = Adv.Acno and Adv.SecurityId between " & mStartNo & " And  " & mEndNo & " And adv.Status = 9 and sm.status = 7 "
            End If

            Dim dtSecurityData As New DataTable
            dtSecurityData = OpenDataTable(mSql, "", True)

            ' Stopping here lets the caller tell an empty range apart from a report with no rows.
            If dtSecurityData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Document rows are chosen by the same id range, not by the ids found above, and each
            ' keeps its SecurityId.
            If DBType = DataBaseTypeEnum.ORACLE Then
                mSql = "Select A.Acno, " & _
                " nvl(UnitsofMeasure1,'') || nvl(UnitsofMeasure2,'') " & _
                " as Units, DM.Description ,DRM.SecurityId " & _
                " from DocumentReceiveMaster DRM, DocumentMaster DM ," & _
                " AdvanceSecurity A where A.SecurityId = DRM.SecurityID" & _
                " and DRM.DocumentCode = DM.Auto And DRM.SecurityId Between " & mStartNo & " And " & mEndNo
            Else
                mSql = "Select A.Acno, " & _
                        " isnull(UnitsofMeasure1,'') + isnull(UnitsofMeasure2,'') " & _
                        " as Units, DM.Description,DRM.SecurityId " & _
                        " from DocumentReceiveMaster DRM, DocumentMaster DM ," & _
                        " AdvanceSecurity A where A.SecurityId = DRM.SecurityID" & _
                        " and DRM.DocumentCode = DM.Auto And DRM.SecurityId Between " & mStartNo & " And " & mEndNo
            End If

            Dim dtDocumentInformation As DataTable
            dtDocumentInformation = New DataTable
            dtDocumentInformation = OpenDataTable(mSql, "", True)

            Dim objRep As clsCallReport
            objRep = New clsCallReport
            If objRep.GetReport(10121, RptFileTypeEnum.Crpt, True) = False Then
                Return Nothing
            End If

            ' The security rows fill the main report's first table and the document rows fill the
            ' first table of the rptDocRet subreport.
            objRep.m_Report.Database.Tables.Item(0).SetDataSource(dtSecurityData)
            objRep.m_Report.Subreports.Item("rptDocRet").Database.Tables.Item(0).SetDataSource(dtDocumentInformation)

            blnData = True
            Return objRep.m_Report

        Catch ex As Exception
            ' Any failure, including a query error, is wrapped with this method's name and
            ' rethrown, so errors reach the caller as exceptions rather than Nothing.
            Throw LANVOVEXError(ex, "GetDocumentReturnReport", g_modName, True)
        End Try
    End Function

End Class
