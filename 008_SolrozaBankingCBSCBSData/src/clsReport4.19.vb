' Builds Crystal Reports documents for four banking registers (share transactions of depository
' clients, cash-management pickup points, collection agents and post-dated cheques) and supplies
' an organization lookup table. Each report method follows one sequence: load a template through
' clsCallReport.GetReport, compose a SQL query from the caller's ranges, log it with AddToLog,
' fetch rows with OpenDataTable, then bind the rows to the template's first table and fill the
' page-header text objects. The ByRef blnData flag tells the caller whether rows were found; when
' none are, the method returns Nothing instead of an empty report. Every failure is passed through
' LANVOVEXError and rethrown, so callers see one exception path.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns a share transaction statement for clients of one DPID whose numeric ClientID lies in
    ''' FromClientCode..ToClientCode and whose transactions fall between FromDate and ToDate, both
    ''' ends inclusive. ClientType filters CST.TerminalType, while ClientTypeName appears only in
    ''' the header caption. blnData is set False and Nothing returned when the query finds no rows,
    ''' and True when a report is returned.
    ''' </summary>
    Public Function GetShareTrnStatement(ByRef blnData As Boolean, ByVal ClientType As Integer, ByVal ClientTypeName As String, ByVal DPID As String, ByVal FromClientCode As Double, ByVal ToClientCode As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rptDs As DataTable = New DataTable
        Dim SqlStr As String
        Dim rptObj As clsCallReport = New clsCallReport

        Try
            ' The query is composed only after template 9103 loads, because every later step
            ' writes into rptObj.m_Report.
            If rptObj.GetReport(9103, RptFileTypeEnum.Crystal, True) = True Then
                ' Each detail line joins its header transaction by either TransAuto or BatchId,
                ' together with an equal TrnDate, so a detail can match through its batch alone.
                ' The opening balance comes from ClientStockOpBal for the same script, DP, client
                ' and date, and falls back to 0 when no row exists. DPID is compared upper-cased
                ' on both sides with apostrophes doubled, so ab'c becomes the literal 'AB''C'. The
                ' LangId tests in WHERE drop rows whose category or client type has no EN-US
                ' description, even though those tables are outer-joined.
                SqlStr = "SELECT     DPCM.Auto, DPCM.DPID, DPCM.ClientID, DPCM.ClientType, DPCM.ClientSubType, DPCM.ClientName, DPCM.ActivationDate, DPCM.Category, " & _
                              " DPCM.FatherName, DPCM.ShortName, DPCM.Add1, DPCM.Add2, DPCM.Add3, DPCM.City, DPCM.Pin, DPCM.Gender, DPCM.Phone1, DPCM.Phone2, " & _
                              " DPCM.CellPhone, DPCM.FaxNo, DPCM.EmailID, DPCM.PAN, DPCM.BirthDate, DPCM.SMSAlert, DPCM.OAdd1, DPCM.OAdd2, DPCM.OAdd3, " & _
                              " DPCM.OCity, DPCM.OPin, DPCM.Ophone, DPCM.OFax, DPCM.Occupation, DPCM.IsJoint, DPCM.JointName1, DPCM.JointBirthDate1, " & _
                              " DPCM.JointName2, DPCM.JointBirthDate2, DPCM.IsNominee, DPCM.NomName, DPCM.NomBirthDate, DPCM.NomRelation, DPCM.NAdd1, " & _
                              " DPCM.NAdd2, DPCM.NAdd3, DPCM.NCity, DPCM.NPin, DPCM.POAGiven, DPCM.Password, DPCM.BankActype, DPCM.BankAcNo, DPCM.BankName, " & _
                              " DPCM.BAdd1, DPCM.BAdd2, DPCM.BAdd3, DPCM.BCity, DPCM.BPin, DPCM.MICRCode, DPCM.RBIRefNo, DPCM.RBIApprovalDate, DPCM.SEBIRegNo, " & _
                              " DPCM.Document1, DPCM.Document2, DPCM.Document3, " & GetIsNullForSQL() & "(DPCM.Status,0) as status, DPCM.Authorised, DPCM.EntryOpr, DPCM.EntrySpr, DPCM.EntryNode, " & _
                              " DPCM.EntryDate, DPCM.EntryAuthoNode, DPCM.EntryAuthoDate, DPCM.CorrOpr, DPCM.CorrSpr, DPCM.CorrNode, DPCM.CorrDate, " & _
                              " DPCM.CorrAuthoNode, DPCM.CorrAuthoDate, DPCM.StatusReason, DPCM.ClosingOpr, DPCM.Closingspr, DPCM.ClosingNode, DPCM.ClosingDate, " & _
                              " DPCM.ClosingAuthoNode, DPCM.ClosingAuthoDate, DPCM.StatusChangeDate, clientType.Descr AS ClientTypeName, DPM.DPName, " & _
                              " CT.Descr AS CategoryType, CSTD.Qty, CSTD.ISINNo, CSTD.ScriptCode, CST.TrnDate, " & GetIsNullForSQL() & "(CSOB.Qty,0) as OpeningBal , CST.CRDR, BM.Name AS BranchName, BM.Code ,SSM.CompanyName" & _
                              " FROM         CategoryType CT RIGHT OUTER JOIN " & _
                              " BranchMaster BM INNER JOIN " & _
                              " ClientShareTransDet CSTD inner join ShareScriptMaster SSM on CSTD.Scriptcode=SSM.Scriptcode INNER JOIN " & _
                              " ClientShareTrans CST ON (CSTD.TransAuto = CST.Auto or cstd.BatchId=cst.BatchID)  AND CSTD.TrnDate = CST.TrnDate INNER JOIN " & _
                              " DPClientMaster DPCM ON UPPER(CST.SDPID) = UPPER(DPCM.DPID) AND CST.SClientId = DPCM.ClientID ON BM.Code = CST.BranchCode LEFT OUTER JOIN " & _
                              " ClientStockOpBal CSOB ON CSTD.ScriptCode = CSOB.ScriptCode AND UPPER(CST.SDPID) = UPPER(CSOB.DPID) AND CST.SClientId = CSOB.ClientId AND " & _
                              " CST.TrnDate = CSOB.TrnDate ON CT.Code = DPCM.Category LEFT OUTER JOIN " & _
                              " clientType ON DPCM.ClientType = clientType.Code LEFT OUTER JOIN " & _
                              " DPMaster DPM ON UPPER(DPCM.DPID) = UPPER(DPM.DPID) " & _
                              " WHERE     (UPPER(clientType.LangId) = 'EN-US') AND (UPPER(CT.LangId) = 'EN-US') and " & GetIsNullForSQL() & "(dpcm.status,0)<>9  and CST.TerminalType=" & ClientType & " and UPPER(DPCM.DPID)='" & DPID.ToUpper().Replace("'", "''") & "' and DPCM.ClientID between " & FromClientCode & " and " & ToClientCode & _
                              "  and cst.trndate between '" & GetDateStringForSQL(FromDate, False) + "' and '" + GetDateStringForSQL(ToDate, False) + "' "
            Else
                ' With no template there is nothing to bind, so the failure becomes an exception
                ' handled by the Catch below.
                Throw New Exception("Report template 9103 could not be loaded.")
            End If
            ' The exact query text is logged before it runs, so a failing statement can be traced
            ' afterwards.
            AddToLog("GetShareTrnStatement", SqlStr)
            ' OpenDataTable is given an empty table name here, whereas GetOrg names its table.
            rptDs = OpenDataTable(SqlStr, "", True)
            ' An empty result yields Nothing rather than an empty report; callers must check
            ' blnData before using the return value.
            If rptDs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Only the template's first table receives the data, so the query's column names must
            ' match that table's fields.
            rptObj.m_Report.Database.Tables.Item(0).SetDataSource(rptDs)
            Dim strHeader As CrystalDecisions.CrystalReports.Engine.TextObject
            strHeader = CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject)
            ' The caption joins all filters, and each date is formatted dd-MMM-yyyy under en-US,
            ' so months always print as English three-letter abbreviations whatever the thread
            ' culture.
            strHeader.Text = "Share Transaction Script Report For Terminal Type " & ClientTypeName & " For DPID " & DPID & "From Client ID " & FromClientCode & " To " & ToClientCode & " From Date " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " As On " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            ' text13 receives the shared header held in gStrRepHeader, and text16 below receives
            ' "userid / terminalid", e.g. OPR1 and 3 give "OPR1 / 3".
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            ' Any exception, including the missing-template one above, is wrapped by LANVOVEXError
            ' with the module name and rethrown.
            Throw LANVOVEXError(ex, "GetCommemorativeStockHo", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns OrganizationMaster codes with a display column built as "[code] descr", ordered by
    ''' code, for use as a lookup list.
    ''' </summary>
    Public Function GetOrg() As DataTable
        Dim sqlstr As String
        Try
            ' The concatenation syntax depends on the database: the Oracle branch uses || and
            ' converts the number implicitly, while the other branch uses + and needs an explicit
            ' conversion.
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = "select code,'[' || rtrim(ltrim(code)) || ']' || ' ' || descr as Descr from OrganizationMaster order by code"
            Else
                ' STR right-justifies the number in a ten-character field by default, and LTRIM
                ' removes that padding; code 5 with descr "Head Office" gives "[5] Head Office".
                sqlstr = "select code,'['+rtrim(ltrim(str(code)))+']'+ ' '+ descr as Descr from OrganizationMaster order by code"
            End If
            ' The returned DataTable is named OrganizationMaster.
            GetOrg = OpenDataTable(sqlstr, "OrganizationMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOrg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds the CMS pickup point master report for codes FromCode..ToCode inclusive, keeping
    ''' every point whose status (null read as 0) is not 9, with the city name joined in when its
    ''' code matches. blnData reports whether any rows came back.
    ''' </summary>
    Public Function GetCMSPickupReg(ByRef blnData As Boolean, ByVal FromCode As Integer, ByVal ToCode As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rptDs As DataTable = New DataTable
        Dim SqlStr As String
        Dim rptObj As clsCallReport = New clsCallReport

        Try
            If rptObj.GetReport(9104, RptFileTypeEnum.Crystal, True) = True Then
                ' The LEFT OUTER JOIN keeps a pickup point even when its city code has no entry in
                ' Cities; CityName is then null.
                SqlStr = "SELECT  CPP.Code, CPP.Name, CPP.Add1, CPP.Add2, CPP.Add3, CPP.City, CPP.FromTime, CPP.ToTime, CPP.PickUpCash, CPP.PickUpClg, CPP.PickUpTrf, " & _
                            " CPP.ContactName, CPP.ContactPhone, CPP.ContactMobile, CPP.ContactEmail, CPP.ContactFax, CPP.Operator, CPP.Supervisor, CPP.EntryNode, " & _
                            " CPP.EntryTime, CPP.AuthoTime, CPP.AuthoNode, CPP.Authorised, CPP.Status, CPP.CorrectionOpr, CPP.CorrectionSpr, Cities.Name AS CityName " & _
                            " FROM         CMSPickupPointMst CPP LEFT OUTER JOIN " & _
                            " Cities ON CPP.City = Cities.Code where " & GetIsNullForSQL() & "(cpp.status,0)<>9 and CPP.Code between " & FromCode & " and " & ToCode & " "

                ' The title is written while the template is known to be loaded and before the
                ' query runs, so it is set even when the method later returns Nothing.
                Dim strHeader As CrystalDecisions.CrystalReports.Engine.TextObject
                strHeader = CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject)
                strHeader.Text = "CMS Pickup Point Master Report  From Code: " & FromCode & " To " & ToCode & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If
            AddToLog("GetCMSPickupReg", SqlStr)
            rptDs = OpenDataTable(SqlStr, "", True)
            If rptDs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Binding happens only after the empty check, so this method never hands the template
            ' an empty table.
            rptObj.m_Report.Database.Tables.Item(0).SetDataSource(rptDs)
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrossCurrencyVoucherReg", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the CMS collection agent master report for agent codes FromCode..ToCode inclusive,
    ''' excluding status 9 (null read as 0), with the agent's customer name and residential address
    ''' attached. The blnData and Nothing rules match those of the other report methods.
    ''' </summary>
    Public Function GetCMSAgentPickupReg(ByRef blnData As Boolean, ByVal FromCode As Integer, ByVal ToCode As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rptDs As DataTable = New DataTable
        Dim SqlStr As String
        Dim rptObj As clsCallReport = New clsCallReport

        Try
            If rptObj.GetReport(9105, RptFileTypeEnum.Crystal, True) = True Then
                ' Customer is left-joined, so an agent whose CustomerNumber has no customer still
                ' appears with null name and address; the name is trimmed on both sides in SQL.
                SqlStr = "SELECT     CMSA.CollectionAgentCode, CMSA.CustomerNumber, CMSA.CommissionCreditAcno, CMSA.CommissionCurrency, CMSA.Remark, CMSA.OpenDate, " & _
                          " CMSA.Operator, CMSA.Supervisor, CMSA.EntryNode, CMSA.EntryTime, CMSA.AuthoTime, CMSA.AuthoNode, CMSA.Authorised, CMSA.Status, " & _
                          " CMSA.CorrectionOpr, CMSA.CorrectionSpr, RTRIM(LTRIM(Customer.Name)) AS Name, Customer.ShortName, Customer.ResAddress1, " & _
                          " Customer.ResAddress2, Customer.Sex, Customer.ResAddress3, Customer.ResCity, Customer.ResPin " & _
                          " FROM         CMSCollAgentMst CMSA LEFT OUTER JOIN " & _
                          " Customer ON CMSA.CustomerNumber = Customer.Code where " & GetIsNullForSQL() & "(CMSA.Status,0)<>9 and " & _
                          " CMSA.CollectionAgentCode between " & FromCode & " and " & ToCode & ""

                Dim strHeader As CrystalDecisions.CrystalReports.Engine.TextObject
                strHeader = CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject)
                ' Follows the pickup report's title pattern, e.g. codes 1 and 50 give "CMS
                ' Collection Agent Master Report  From Code: 1 To 50 As on " followed by the
                ' working date.
                strHeader.Text = "CMS Collection Agent Master Report  From Code: " & FromCode & " To " & ToCode & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If
            AddToLog("GetCMSAgentPickupReg", SqlStr)
            rptDs = OpenDataTable(SqlStr, "", True)
            If rptDs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            rptObj.m_Report.Database.Tables.Item(0).SetDataSource(rptDs)
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCMSAgentPickupReg", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the post-dated cheque register for account numbers FromCode..ToCode and transaction
    ''' dates FromDate..ToDate, both ranges inclusive, skipping transactions whose status (null read
    ''' as 0) is 9.
    ''' </summary>
    Public Function GetPDCReg(ByRef blnData As Boolean, ByVal FromCode As Double, ByVal ToCode As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rptDs As DataTable = New DataTable
        Dim SqlStr As String
        Dim rptObj As clsCallReport = New clsCallReport

        Try

            If rptObj.GetReport(9106, RptFileTypeEnum.Crystal, True) = True Then
                ' The RIGHT OUTER JOIN keeps every PDC transaction even when its collection agent
                ' has no customer row. The LEFT JOIN to PDCTransactionDet gives one row per
                ' cheque, so a transaction with three cheques appears three times with the same
                ' header columns and TotalAmount, and a transaction without cheque lines still
                ' yields one row with null detail columns. Clearing branches are matched on both
                ' branch code and bank code.
                SqlStr = " SELECT PDCTransaction.Auto, PDCTransaction.AcNo, PDCTransaction.BranchCode, PDCTransaction.TrnDate, PDCTransaction.TotalAmount, " & _
                           " PDCTransaction.NoOfCheques, PDCTransaction.CollAgentCode, PDCTransaction.TrnType, PDCTransaction.ClgType, PDCTransaction.BankCode, " & _
                           " PDCTransaction.ClgBranch, PDCTransaction.DrawerName, PDCTransaction.Remarks, PDCTransaction.Status, PDCTransaction.Opr, " & _
                           " PDCTransaction.Spr, PDCTransaction.EntryNode, PDCTransaction.EntryTime, PDCTransaction.Authorised, PDCTransactionDet.ChequeNo, " & _
                           " PDCTransactionDet.ChequeDate, PDCTransactionDet.Amount, PDCTransactionDet.Particulars, " & GetIsNullForSQL() & "(PDCTransactionDet.Status,0) AS TrnDetstatus, " & _
                           " PDCTransactionDet.Reason, Customer.Name, Customer.ShortName,Accounts.Name as ACName,clearingbanks.Name as BankName,clearingbranches.Name as BranchName " & _
                           " FROM         Customer INNER JOIN " & _
                           " CMSCollAgentMst CCAM ON Customer.Code = CCAM.CustomerNumber RIGHT OUTER JOIN " & _
                           " PDCTransaction ON CCAM.CollectionAgentCode = PDCTransaction.CollAgentCode LEFT OUTER JOIN " & _
                           " PDCTransactionDet ON PDCTransaction.Auto = PDCTransactionDet.PDCAuto " & _
                           " left outer join Accounts on PDCTransaction.AcNo=accounts.Acno left outer join " & _
                           " clearingbanks on PDCTransaction.Bankcode=clearingbanks.Code left outer join " & _
                           " clearingbranches on PDCTransaction.clgbranch=clearingbranches.Branchcode and PDCTransaction.bankcode=clearingbranches.Bankcode " & _
                           " where " & GetIsNullForSQL() & "(PDCTransaction.status,0)<>9 and PDCTransaction.TrnDate between " & _
                           " '" + GetDateStringForSQL(FromDate, False) & "' and '" + GetDateStringForSQL(ToDate, False) + "' " & _
                           " and PDCTransaction.AcNo between " & FromCode & " and " & ToCode & " "
                Dim strHeader As CrystalDecisions.CrystalReports.Engine.TextObject
                strHeader = CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject)
                ' The caption lists both ranges plus the working date, each date formatted
                ' dd-MMM-yyyy with en-US month names.
                strHeader.Text = "PDC Register From A/C No: " & FromCode & " To " & ToCode & " " & " From Date " & _
                        FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To" & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If
            AddToLog("GetPDCReg", SqlStr)
            rptDs = OpenDataTable(SqlStr, "", True)
            ' The empty-result rule is the same as in the other reports: Nothing is returned and
            ' blnData is False.
            If rptDs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' After binding, the common header fields are filled in the same way as in the other
            ' reports.
            rptObj.m_Report.Database.Tables.Item(0).SetDataSource(rptDs)
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(rptObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            ' Failures are wrapped under the name GetPDCReg before being rethrown.
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try
    End Function

End Class
