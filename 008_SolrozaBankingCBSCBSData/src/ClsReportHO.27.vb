' Builds Crystal Reports documents for the lottery, interest-paid, interest-distribution and
' Western Union transaction listings, plus a few string and logging helpers. Each report method
' follows the same path: fetch or query a DataTable, return Nothing with the ByRef blnData set
' False when it is empty, load a report template through clsCallReport.GetReport, bind the rows to
' the template's first table, then fill header text objects. Any exception is passed to
' LANVOVEXError with the method name and g_modName, and what that returns is thrown.
' GetIntDistribution reshapes its rows through the table built by InitNewSchdTable before binding.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Configuration
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text
Imports System.IO
Imports System.Web
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Returns the lottery report for the given date, branch, account-type and ticket filters, or
    ''' Nothing with blnData False when dLotteryGeneration finds no rows.
    ''' </summary>
    Public Function GetLotteryReport(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromBrCode As Long, ByVal pToBrCode As Long, ByVal pAcType As Integer, ByVal pTicketNumber As Long, ByRef blnData As Boolean) As ReportDocument
        Dim objData As New DataTable
        Dim objLotteryGeneration As New dLotteryGeneration
        Dim objReportCall As New clsCallReport
        Try
            ' All filtering is done inside GetRsToPrintReport; this method only checks the row
            ' count and binds the result.
            objData = objLotteryGeneration.GetRsToPrintReport(pFromDate, pToDate, pFromBrCode, pToBrCode, pAcType, pTicketNumber)

            If objData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The rows are bound to the first table only after GetReport returns True for template
            ' 10062; blnData becomes True whenever rows were found.
            If objReportCall.GetReport(10062, RptFileTypeEnum.BIN, True) = True Then
                objReportCall.m_Report.Database.Tables(0).SetDataSource(objData)
                With objReportCall.m_Report.ReportDefinition
                End With
            End If
            blnData = True
            Return objReportCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLotteryReport", g_modName, True)
        Finally
            ' The local DataTable is cleared and disposed on every exit path, including the early
            ' Nothing return and the rethrow.
            If objData IsNot Nothing Then
                objData.Clear()
                objData.Dispose()
                objData = Nothing
            End If

            objReportCall = Nothing
            objLotteryGeneration = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Num spaces for a positive Num and an empty string for zero or a negative value,
    ''' since Space would throw on a negative count.
    ''' </summary>
    Public Function GetSpace(ByVal Num As Integer) As String
        Try
            If Num > 0 Then
                GetSpace = Space(Num)
            Else
                GetSpace = ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSpace", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the character length of Abc's string form as a String, relying on Option Strict Off
    ''' to convert the Integer from Len.
    ''' </summary>
    Public Function FindLen(ByVal Abc As Object) As String
        Try
            ' Appending an empty string turns a Nothing result from CStr into "", so a Nothing
            ' argument yields "0".
            FindLen = Len(CStr(Abc) & "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSpace", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Appends one entry per call to ClsReportHo.log, but only while MQuery equals "Query";
    ''' otherwise it does nothing.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)

        If MQuery = "Query" Then
            ' FreeFile supplies an unused VB file number so the FileOpen/FileClose pair does not
            ' clash with other open files.
            Dim fileHandle As Short = FreeFile()
            Dim strFilePath As String
            ' The folder comes from the QueryType app setting mapped through Server.MapPath, so
            ' this needs a live HttpContext; the folder is created on first use.
            strFilePath = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
            If Directory.Exists(strFilePath) Then
            Else
                Directory.CreateDirectory(strFilePath)
            End If
            ' Open file for output.  
            FileOpen(fileHandle, strFilePath & "\ClsReportHo.log", OpenMode.Append)
            ' Each entry is a dashed separator, the current timestamp, the function name and the
            ' query text, each on its own line.
            PrintLine(fileHandle, "--------" & vbCrLf & Now & vbCrLf & pFunctionName & vbCrLf & pQuery)
            ' Close file.
            FileClose(fileHandle)
        End If
    End Sub

#Region "CBS Interest Paid"

    ''' <summary>
    ''' Returns the interest-paid report for an account range and branch range, choosing between two
    ''' data sources and templates by SbCa, and sets blnData False when there are no rows or the
    ''' template fails to load.
    ''' </summary>
    Public Function GetInterestBrWise(ByRef blnData As Boolean, ByVal UserId As String, ByVal TerminalId As Integer, ByVal SbCa As Boolean, ByVal startBranch As Integer, ByVal EndBranch As Integer, ByVal RepDate As Date, ByVal StartAcno As Double, ByVal EndAcno As Double, Optional ByVal mSelNpa As Byte = 11, Optional ByVal mToDate As Object = Nothing) As ReportDocument

        Dim objData As New DataTable
        Dim rptErrors As String = ""
        Dim objDTRep As New DataTable
        Dim objRsMulti As New clsCallReport
        Dim ACCDBINT As dIntAdvice
        Try
            ACCDBINT = New dIntAdvice()
            ACCDBINT.StartBranch = startBranch
            ACCDBINT.EndBranch = EndBranch
            ACCDBINT.StartDate = RepDate
            ' When mToDate is omitted the range collapses to the single day RepDate, so StartDate
            ' and EndDate are equal.
            If Not IsNothing(mToDate) Then
                ACCDBINT.EndDate = CDate(mToDate)
            Else
                ACCDBINT.EndDate = RepDate
            End If

            ACCDBINT.StartAcNo = StartAcno
            ACCDBINT.EndAcno = EndAcno

            ' True reads fGetSBCAIntPaidDetails into template 10014; False reads
            ' fGetCCODLNIntPaidDetails with mSelNpa into template 10015.
            If SbCa = True Then
                objData = ACCDBINT.fGetSBCAIntPaidDetails()
                ' An empty result returns before any template is loaded, so no report object is
                ' built for nothing.
                If objData.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If
                If objRsMulti.GetReport(10014, RptFileTypeEnum.BIN, True) = True Then
                    objRsMulti.m_Report.Database.Tables(0).SetDataSource(objData)
                    ' Any failure while setting the header text objects is swallowed, so a
                    ' template lacking one of these named objects still returns a bound report.
                    Try
                        ' The title ends with " As On Date" and RepDate when mToDate is Nothing,
                        ' or " for date between" RepDate and mToDate when it was supplied; Trim
                        ' turns the Double account numbers into text.
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Credit / Debit Interest Effected in Party A/c " & _
                                                   Trim(StartAcno) & " To " & Trim(EndAcno) & "" & _
                                                    IIf(IsNothing(mToDate), " As On Date " & RepDate, " for date between " & RepDate & " and " & mToDate)
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), TextObject).Text = "System Date " & Now.Date
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = UserId & "/" & TerminalId
                    Catch ex As Exception

                    End Try
                    blnData = True
                Else
                    blnData = False
                    Return Nothing
                End If
            Else
                ' mSelNpa is passed through unchanged to the data call; this branch never uses
                ' mToDate apart from the EndDate set above.
                objData = ACCDBINT.fGetCCODLNIntPaidDetails(mSelNpa)

                If objData.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If

                If objRsMulti.GetReport(10015, RptFileTypeEnum.BIN, True) = True Then
                    objRsMulti.m_Report.Database.Tables(0).SetDataSource(objData)
                    Try
                        ' Unlike the SbCa branch, this title always says " As On Date " with
                        ' RepDate, even when an end date was given.
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Credit / Debit Interest Effected in Party A/c " & Trim(StartAcno) & " To " & Trim(EndAcno) & " As On Date " & RepDate
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), TextObject).Text = "System Date " & Now.Date
                        CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = UserId & "/" & TerminalId
                    Catch ex As Exception

                    End Try
                    blnData = True
                Else
                    blnData = False
                    Return Nothing
                End If
            End If
            ' Reached only after one branch set blnData True and bound its data.
            Return objRsMulti.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestBrWise", g_modName, True)
        Finally
            If objData IsNot Nothing Then
                objData.Clear()
                objData.Dispose()
                objData = Nothing
            End If
            ACCDBINT = Nothing
            objRsMulti = Nothing
            If objDTRep IsNot Nothing Then
                objDTRep.Clear()
                objDTRep.Dispose()
                objDTRep = Nothing
            End If
        End Try
    End Function

#End Region

#Region "Interest Distribution"

    ''' <summary>
    ''' Returns the interest distribution report, merging consecutive rows with the same FromAcNo
    ''' into one output row holding up to four ToAcNo/ToAmt pairs.
    ''' </summary>
    Public Function GetIntDistribution(ByRef blnData As Boolean, ByVal UserId As String, ByVal TerminalId As Integer, ByVal startBranch As Integer, ByVal EndBranch As Integer, ByVal RepDate As Date, ByVal EndDate As Date, ByVal StartAcno As Double, ByVal EndAcno As Double) As ReportDocument

        Dim objData As New DataTable
        Dim objDataSchd As New DataTable
        Dim rptErrors As String = ""
        Dim objDTRep As New DataTable
        Dim objRsMulti As New clsCallReport
        Dim rsDscd As DataTable
        Dim mACCOUNT As Double
        Dim J As Long
        Dim objrs As DataRow
        Dim ACCDBINT As dIntAdvice
        Try
            ACCDBINT = New dIntAdvice()
            ACCDBINT.StartBranch = startBranch
            ACCDBINT.EndBranch = EndBranch
            ACCDBINT.StartDate = RepDate
            ACCDBINT.EndDate = EndDate
            ACCDBINT.StartAcNo = StartAcno
            ACCDBINT.EndAcno = EndAcno
            ' Each source row carries one From account with one To account and amount; the loop
            ' below folds runs of these into the wider NewSchd shape.
            objData = ACCDBINT.fGetIntDistribution()
            If objData.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            If objRsMulti.GetReport(10016, RptFileTypeEnum.BIN, True) = True Then
                ' The template is loaded first, and the reshaped table is built only when it
                ' loads.
                rsDscd = InitNewSchdTable()
                ' J is advanced inside the loop to look ahead at following rows, then stepped back
                ' by one so that Next lands on the first row not yet consumed.
                For J = 0 To objData.Rows.Count - 1
                    objrs = rsDscd.NewRow
                    ' mACCOUNT holds the group's account; FromAmt, TrnDate and both CrDr values
                    ' are taken from the first row of the run only.
                    mACCOUNT = CDbl(objData.Rows(J).Item("FromAcNo"))
                    objrs.Item("FromAcNo") = objData.Rows(J).Item("FromAcNo")
                    objrs.Item("FromAmt") = objData.Rows(J).Item("FromAmt")
                    objrs.Item("TrnDate") = objData.Rows(J).Item("TrnDate")
                    objrs.Item("FromCrDr") = objData.Rows(J).Item("FromCrDr")
                    objrs.Item("ToCrDr") = objData.Rows(J).Item("ToCrDr")
                    objrs.Item("ToAcNo1") = objData.Rows(J).Item("ToAcNo")
                    objrs.Item("ToAmt1") = objData.Rows(J).Item("ToAmt")
                    ' Each look-ahead that runs past the last row adds the pending output row and
                    ' leaves the loop, so a run at the end of the data is not lost.
                    J = J + 1
                    If J > objData.Rows.Count - 1 Then rsDscd.Rows.Add(objrs) : Exit For
                    ' Only adjacent rows are compared, so rows for one account are merged only
                    ' when the source returns them next to each other.
                    If mACCOUNT = CDbl(objData.Rows(J).Item("FromAcNo")) Then
                        objrs.Item("ToAcNo2") = objData.Rows(J).Item("ToAcNo")
                        objrs.Item("ToAmt2") = objData.Rows(J).Item("ToAmt")
                        J = J + 1
                        If J > objData.Rows.Count - 1 Then rsDscd.Rows.Add(objrs) : Exit For
                        If mACCOUNT = CDbl(objData.Rows(J).Item("FromAcNo")) Then
                            objrs.Item("ToAcNo3") = objData.Rows(J).Item("ToAcNo")
                            objrs.Item("ToAmt3") = objData.Rows(J).Item("ToAmt")
                            J = J + 1
                            If J > objData.Rows.Count - 1 Then rsDscd.Rows.Add(objrs) : Exit For
                            If mACCOUNT = CDbl(objData.Rows(J).Item("FromAcNo")) Then
                                objrs.Item("ToAcNo4") = objData.Rows(J).Item("ToAcNo")
                                objrs.Item("ToAmt4") = objData.Rows(J).Item("ToAmt")
                                J = J + 1
                                If J > objData.Rows.Count - 1 Then rsDscd.Rows.Add(objrs) : Exit For
                                ' After a fourth match the row is added even if more rows share
                                ' the account; the fifth such row then starts a new output row.
                                rsDscd.Rows.Add(objrs)
                            Else
                                rsDscd.Rows.Add(objrs)
                            End If
                        Else
                            rsDscd.Rows.Add(objrs)
                        End If
                    Else
                        rsDscd.Rows.Add(objrs)
                    End If
                    ' Example with rows A, A, B: J=0 fills slot 1 from row 0, slot 2 from row 1,
                    ' sees B at J=2 and adds the row; J drops to 1, Next makes it 2, and B becomes
                    ' a new row that hits the end and exits.
                    J = J - 1
                Next

                ' The reshaped table, not the raw query result, is what the template receives.
                objRsMulti.m_Report.Database.Tables(0).SetDataSource(rsDscd)
                Try
                    CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = "Interest Distribution List As On Date " & RepDate
                    CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                    CType(objRsMulti.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                blnData = True
            Else
                blnData = False
                Return Nothing
            End If
            Return objRsMulti.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntDistribution", g_modName, True)
        Finally
            If rsDscd IsNot Nothing Then
                rsDscd.Clear()
                rsDscd.Dispose()
                rsDscd = Nothing
            End If
            ACCDBINT = Nothing
            If objData IsNot Nothing Then
                objData.Clear()
                objData.Dispose()
                objData = Nothing
            End If
            If objDataSchd IsNot Nothing Then
                objDataSchd.Clear()
                objDataSchd.Dispose()
                objDataSchd = Nothing
            End If
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns the Western Union transaction report by building SQL over westernuniontrn joined to
    ''' the transaction, account, branch and user tables, filtered by the given ranges, currency and
    ''' CrDr choice.
    ''' </summary>
    Public Function GetWesternUnionReport(ByRef blnData As Boolean, ByVal pBranchId As Integer, ByVal UserId As Integer, ByVal TerminalId As Integer, ByVal pWorkingDate As Date, ByVal startBranch As Integer, ByVal EndBranch As Integer, ByVal pCurrency As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal StartAcno As Long, ByVal EndAcno As Long, ByVal startIssueBranch As Integer, ByVal EndIssueBranch As Integer, ByVal intCrDr As Integer, ByVal pGroupCurrency As Int16, ByVal pGroupBranch As Int16, ByVal pGroupCreditDebit As Int16, ByVal pGroupDate As Int16) As ReportDocument
        Dim objRsMulti As New clsCallReport
        Dim objData As DataTable
        Dim dbSQLString As New StringBuilder
        Dim strMonthSuffix As String = ""
        Try

            ' The query is built and run only after template 13497 loads; otherwise blnData is
            ' False and Nothing is returned.
            If objRsMulti.GetReport(13497, RptFileTypeEnum.BIN, True) = True Then
                ' Only rows with Status 0 and Authorised 1 are listed; the two outer joins keep
                ' transactions whose operator or supervisor has no Users row.
                dbSQLString.Append(" select d.auto,d.acno,a.name as acName, w.BranchCode,B1.Name as BrName,d.trndate,d.currencycode,d.currencyamount, " & _
                    " w.MCTNNo,w.BenfName,w.RemmiterName,d.Particulars, w.VoucherBrCode,B2.Name as VoucherBrName,u1.AlphaCode as OprAlpha,u2.AlphaCode as SprAlpha,d.transactioncode,d.crdr,w.IDDocType,w.IDRefNo " & _
                    " from westernuniontrn w, BranchMaster b1, BranchMaster b2,Accounts a, dailytransactions d " & _
                    " Left outer join Users u1 on d.Operator=u1.Code " & _
                    " Left outer join Users u2 on d.Supervisor = u2.Code " & _
                    " where a.acno=d.acno and w.RefDailyAuto=d.auto and w.TrnDate=d.TrnDate and w.BranchCode=d.TransactionCode " & _
                    " and d.Status=0 and d.Authorised=1 " & _
                    " and w.branchcode=b1.code and w.VoucherBrCode=b2.code")

                ' The branch range filters on d.TransactionCode, which the join above also equates
                ' with w.BranchCode.
                dbSQLString.Append(" and d.TransactionCode between " & startBranch & " and " & EndBranch)


                ' A blank, Nothing or "ALL" (any case) currency adds no filter; otherwise the code
                ' is compared in upper case with single quotes doubled.
                If (Not (String.Concat(pCurrency, "").Trim() = "")) And (Not (String.Concat(pCurrency, "").Trim().ToUpper() = "ALL")) Then
                    dbSQLString.Append(" and UPPER(d.CurrencyCode) = '" & String.Concat(pCurrency, "").Trim().ToUpper().Replace("'", "''") & "' ")
                End If


                ' Both bounds are inclusive and formatted by GetDateStringForSQL before being
                ' quoted into the text.
                dbSQLString.Append(" and d.TrnDate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' ")
                dbSQLString.Append(" and d.AcNo between " & StartAcno & " and " & EndAcno)
                dbSQLString.Append(" and w.VoucherBrCode between " & startIssueBranch & " and " & EndIssueBranch)

                ' intCrDr 1 leaves CrDr unfiltered, 2 keeps values below 4, 3 keeps values above
                ' 3, and any other value also adds no filter.
                If intCrDr <> 1 Then
                    If intCrDr = 2 Then
                        dbSQLString.Append(" and d.CrDr < 4")
                    ElseIf intCrDr = 3 Then
                        dbSQLString.Append(" and d.CrDr > 3")
                    End If
                End If

                ' A start date before the working date also needs older transactions: a range
                ' within one month and year reads the table named by GetTrnMonthTableName, while
                ' one that spans months reads MonthlyTransactions.
                If StartDate < pWorkingDate Then
                    If StartDate.Month = EndDate.Month And StartDate.Year = EndDate.Year Then
                        strMonthSuffix = GetTrnMonthTableName(StartDate, True)
                    Else
                        strMonthSuffix = "MonthlyTransactions"
                    End If
                    ' The whole query built so far, filters included, is repeated with every
                    ' occurrence of "dailytransactions" swapped for that table, so both halves
                    ' apply identical conditions.
                    dbSQLString.Append(" Union All " & dbSQLString.ToString.Replace("dailytransactions", strMonthSuffix))
                    ' After a UNION ALL the ORDER BY must use the result column names, so the d.
                    ' prefixes are dropped here but kept in the single-query case.
                    dbSQLString.Append(" Order by transactioncode,trndate,auto")
                Else
                    dbSQLString.Append(" Order by d.transactioncode,d.trndate,d.auto")
                End If
                ' Zero rows, in either the single or the unioned query, return Nothing with
                ' blnData False.
                objData = OpenDataTable(dbSQLString.ToString, "", True)
                If objData.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If
                objRsMulti.m_Report.Database.Tables(0).SetDataSource(objData)
                Try
                    ' The four grouping flags are written into the template's formula fields as
                    ' text; failures here and in the header objects are ignored.
                    objRsMulti.m_Report.DataDefinition.FormulaFields("GroupCurrency").Text = pGroupCurrency
                    objRsMulti.m_Report.DataDefinition.FormulaFields("GroupBr").Text = pGroupBranch
                    objRsMulti.m_Report.DataDefinition.FormulaFields("GroupCrDr").Text = pGroupCreditDebit
                    objRsMulti.m_Report.DataDefinition.FormulaFields("GroupDate").Text = pGroupDate
                    CType(objRsMulti.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(objRsMulti.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Western Union Transaction Report For date " & StartDate.ToString("dd/MMM/yyyy", usCulture) & " to " & EndDate.ToString("dd/MMM/yyyy", usCulture) & ", A/c No " & StartAcno & " to " & EndAcno
                    CType(objRsMulti.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objRsMulti.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserId & " / " & TerminalId
                Catch ex As Exception
                End Try

                blnData = True

            Else
                blnData = False
                Return Nothing
            End If
            Return objRsMulti.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetWesternUnionReport", g_modName, True)
        Finally
            ' The StringBuilder is emptied and released on every exit; the result table is only
            ' dereferenced because the report keeps using it.
            If dbSQLString IsNot Nothing Then
                dbSQLString.Remove(0, dbSQLString.Length)
                dbSQLString.Length = 0
                dbSQLString = Nothing
            End If
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the empty NewSchd table that GetIntDistribution fills; its column names must match
    ''' the keys written there, or the Item lookups fail.
    ''' </summary>
    Private Function InitNewSchdTable() As DataTable

        Dim objTable As New DataTable("NewSchd")
        Dim cloumn As New DataColumn
        cloumn = New DataColumn("FromAcNo", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("FromAmt", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("TrnDate", GetType(System.DateTime))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("FromCrDr", GetType(System.Int32))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToCrDr", GetType(System.Int32))
        objTable.Columns.Add(cloumn)

        ' Four numbered ToAcNo/ToAmt pairs set the limit of four destination accounts per output
        ' row; slots a group does not reach stay DBNull.
        cloumn = New DataColumn("ToAcNo1", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToAmt1", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToAcNo2", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToAmt2", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToAcNo3", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToAmt3", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToAcNo4", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        cloumn = New DataColumn("ToAmt4", GetType(System.Double))
        objTable.Columns.Add(cloumn)

        Return objTable

    End Function

End Class
