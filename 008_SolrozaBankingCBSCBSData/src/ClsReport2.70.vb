' Builds two Crystal Reports that list customers whose know-your-customer data or supporting
' documents are incomplete. Both methods follow the same pattern: load a report template through
' clsCallReport, gather rows with SQL against the customer tables, set the page-header text
' objects, and bind a DataTable as the report's first table. GetPendingKYCDocumentsReport takes
' its mandatory-field rules from CustomerKYCPara and works out a per-customer list of missing
' fields in memory. GetPendingDocumentCategoryReport does its work in a session temp table of
' counts and requirement flags, which is dropped in Finally. Each method returns Nothing on an
' early exit and sets blnData to tell the caller whether rows were bound.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Functions
Imports LanvovexCKBarcode128

Partial Public Class ClsReport2 : Inherits clsCommon

#Region "OfficeRecruitment"

    ''' <summary>
    ''' Returns the report with one row per unauthorised, non-status-9 customer of the given base
    ''' type, branch, code range and open-date range who has at least one mandatory KYC field null.
    ''' Each row gets a MissingList column naming the fields found empty.
    ''' </summary>
    Public Function GetPendingKYCDocumentsReport(ByRef blnData As Boolean, ByVal fromcustno As Integer, ByVal TocustnoNo As Integer, ByVal pCustBaseType As Int16, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer, ByVal RepSubTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCR As New clsCallReport
        Dim oDt, oDt2, oDt3, oDt4, oDt5 As DataTable
        Dim strCustomerFlds, strCustomer2Flds, strCustomer3Flds, strCustomer4Flds As New Text.StringBuilder
        Dim strTmpFlds As New System.Text.StringBuilder
        Dim strSQL As String

        Try

            ' Mandatory fields for this base type, with a display description: the CustomerKYCPara
            ' override if not null, otherwise the TableAndFieldNames description. Both later
            ' passes read this table, and the per-row lookups match on TableName and FieldName in
            ' it.
            oDt = OpenDataTable("select c.TableCode,C.FieldCode,t.TableName,t.FieldName," & GetIsNullForSQL() & "(c.FieldDescr,t.FieldDescription) as FieldDescription from CustomerKYCPara c,  TableAndFieldNames  t where c.TableCode=t.TableNumber and c.FieldCode=t.FieldNumber and c.Mandatary=1 and c.CustBaseType=" & pCustBaseType & " order by t.tablenumber,t.FieldNumber", "", True)

            ' No mandatory fields configured means nothing to report: the function returns Nothing
            ' and blnData keeps the caller's value.
            If oDt.Rows.Count = 0 Then Exit Function
            ' Builds an OR chain such as "Customer.X is null or KYCDETAILS.Y is null" across the
            ' three tables joined below, so a customer is picked if any one mandatory field is
            ' null.
            For Each oRow As DataRow In oDt.Rows

                Select Case oRow.Item("TableName").ToString.ToUpper
                    Case "CUSTOMER", "KYCDETAILS", "CUSTADDITIONALINFO"
                        If strCustomerFlds.Length = 0 Then
                            strCustomerFlds.Append(oRow.Item("TableName").ToString & "." & oRow.Item("FieldName") & " is null ")
                        Else
                            strCustomerFlds.Append(" or " & oRow.Item("TableName").ToString & "." & oRow.Item("FieldName") & " is null ")
                        End If
                End Select

            Next

            ' KYCDETAILS and CUSTADDITIONALINFO are left-joined on code. A customer with no row
            ' there sees those columns as null, which satisfies the "is null" test.
            strSQL = " select customer.Name,customer.ResAddress1,customer.Resaddress2,customer.ResAddress3,customer.ResCity,customer.code,customer.basetype " &
                     " from customer left outer join KYCDETAILS on customer.code=KYCDETAILS.code " &
                     " left outer join CUSTADDITIONALINFO on customer.code=CUSTADDITIONALINFO.code " &
                     " where customer.branchcode=" & mbranchcode & " and customer.status <> 9 and customer.authorised=0" &
                     " and customer.basetype=" & pCustBaseType & " and customer.code between " & fromcustno & " and " & TocustnoNo &
                     " and customer.opendate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "

            ' If the mandatory fields all live in other tables, the chain is empty and every
            ' customer in range is selected. Blank-but-not-null values do not trigger selection
            ' here; they are still listed in MissingList when the customer is selected for another
            ' field.
            If strCustomerFlds.ToString.Length <> 0 Then
                strSQL = strSQL & " and (" & strCustomerFlds.ToString & ") "
            End If
            oDt2 = OpenDataTable(strSQL, "", True)

            ' Loads report template 13549. If loading fails, the function returns Nothing without
            ' querying further.
            If objCR.GetReport(13549, EnumClass.RptFileTypeEnum.Crystal, True) = False Then Exit Function

            AddToLog("GetPendingKYCDocumentsReport", strSQL)
            If oDt2.Rows.Count = 0 Then
                blnData = False
                Exit Function
            Else

                ' Second pass over the mandatory fields, splitting them into one comma-terminated
                ' column list per table for the per-customer lookups below.
                For Each oRow As DataRow In oDt.Rows
                    Select Case oRow.Item("TableName").ToString.ToUpper
                        Case "CUSTOMER"
                            strCustomer2Flds.Append(oRow.Item("FieldName").ToString & ",")
                        Case "KYCDETAILS"
                            strCustomer3Flds.Append(oRow.Item("FieldName").ToString & ",")
                        Case "CUSTADDITIONALINFO"
                            strCustomer4Flds.Append(oRow.Item("FieldName").ToString & ",")
                    End Select
                Next


                ' Each MissingList value is a comma-separated list of field descriptions. Example:
                ' if Customer has mandatory fields A and B and only B is blank for a customer, the
                ' value is B's description.
                oDt2.Columns.Add("MissingList", GetType(System.String))
                For Each oRow As DataRow In oDt2.Rows
                    ' Clears the builder so each customer's list starts empty.
                    strTmpFlds.Length = 0

                    If strCustomer2Flds.ToString.Length > 0 Then
                        ' Re-reads this customer's Customer row, selecting only the mandatory
                        ' columns. The trailing comma is trimmed off the column list first.
                        oDt3 = OpenDataTable("Select " & strCustomer2Flds.ToString.TrimEnd(","c) & " From Customer where code=" & oRow.Item("code"), "", True)
                        If oDt3.Rows.Count > 0 Then
                            For Each oCol As DataColumn In oDt3.Columns
                                ' A field counts as missing when it is DBNull or when its text
                                ' trims to "". Both cases map back to the description through oDt.
                                If IsDBNull(oDt3.Rows(0).Item(oCol.ColumnName)) OrElse oDt3.Rows(0).Item(oCol.ColumnName).ToString.Trim = "" Then
                                    Dim drs() As DataRow
                                    drs = oDt.Select("TableName='Customer' and FieldName='" & oCol.ColumnName & "'")
                                    strTmpFlds.Append(drs(0).Item("FieldDescription").ToString.Trim & ",")
                                End If
                            Next
                        End If
                    End If
                    If strCustomer3Flds.ToString.Length > 0 Then
                        ' Unlike the Customer check, the loop here also runs when KYCDETAILS has
                        ' no row for the code. The DataTable still carries the selected columns,
                        ' so every mandatory KYCDETAILS field is then reported missing.
                        oDt4 = OpenDataTable("Select " & strCustomer3Flds.ToString.TrimEnd(","c) & " From KYCDETAILS where code=" & oRow.Item("code"), "", True)
                        For Each oCol As DataColumn In oDt4.Columns
                            If oDt4.Rows.Count = 0 OrElse IsDBNull(oDt4.Rows(0).Item(oCol.ColumnName)) OrElse oDt4.Rows(0).Item(oCol.ColumnName).ToString.Trim = "" Then
                                Dim drs() As DataRow
                                drs = oDt.Select("TableName='KYCDETAILS' and FieldName='" & oCol.ColumnName & "'")
                                strTmpFlds.Append(drs(0).Item("FieldDescription").ToString.Trim & ",")
                            End If
                        Next

                    End If

                    If strCustomer4Flds.ToString.Length > 0 Then
                        ' The same handling as KYCDETAILS applies here, including a missing
                        ' CUSTADDITIONALINFO row marking all of its mandatory fields.
                        oDt5 = OpenDataTable("Select " & strCustomer4Flds.ToString.TrimEnd(","c) & " From CUSTADDITIONALINFO where code=" & oRow.Item("code"), "", True)
                        For Each oCol As DataColumn In oDt5.Columns
                            If oDt5.Rows.Count = 0 OrElse IsDBNull(oDt5.Rows(0).Item(oCol.ColumnName)) OrElse oDt5.Rows(0).Item(oCol.ColumnName).ToString.Trim = "" Then
                                Dim drs() As DataRow
                                drs = oDt.Select("TableName='CUSTADDITIONALINFO' and FieldName='" & oCol.ColumnName & "'")
                                strTmpFlds.Append(drs(0).Item("FieldDescription").ToString.Trim & ",")
                            End If
                        Next

                    End If


                    ' Drops the final separator, so a customer with nothing blank among these
                    ' columns gets an empty string.
                    oRow.Item("MissingList") = strTmpFlds.ToString.TrimEnd(","c)
                Next


                ' text13 receives the inherited gStrRepHeader, and text16 receives "user /
                ' terminal".
                CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Me.gStrRepHeader
                CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

                ' The sub-title is set in its own Try. A template without a RepSubTitle object
                ' still renders, and the error is ignored.
                Try
                    CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
                Catch ex As Exception
                End Try

                ' The enriched customer table, with its MissingList column, becomes the report's
                ' first data source.
                objCR.m_Report.Database.Tables(0).SetDataSource(oDt2)
                blnData = True
            End If

            Return objCR.m_Report


        Catch ex As Exception

            ' Any failure is wrapped by LANVOVEXError with this method's name and g_modName, and
            ' the result is thrown.
            Throw LANVOVEXError(ex, "GetPendingKYCDocumentsReport", g_modName, True)

        End Try

    End Function

    ''' <summary>
    ''' Returns the report listing customers who lack at least one required document in the
    ''' categories named by pDocCategory. pDocCategory must be comma-wrapped, e.g. ",1,5,", because
    ''' it is tested with Contains(",n,").
    ''' </summary>
    Public Function GetPendingDocumentCategoryReport(ByRef blnData As Boolean, ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, ByVal pCustBaseType As Int16, ByVal pCustFromDate As Date, ByVal pCustToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer, ByVal RepSubTitle As String, ByVal pDocCategory As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCR As New clsCallReport
        Dim oDt1 As DataTable
        Dim strTempCustomerTable As String = ""
        Dim strSQL, strDetName As String
        ' The CustomerTypeList test shared by the five "...ProofReq=1" updates below.
        Const cTypeListCond As String = " and (m.CustomerTypeList is null or m.CustomerTypeList = cast(c.customertype as varchar) or (m.CustomerTypeList like cast(c.customertype as varchar) + ',%') or (m.CustomerTypeList like '%,'+cast(c.customertype as varchar)+',%') or (m.CustomerTypeList like '%,'+cast(c.customertype as varchar)+'')) "

        Try

            If objCR.GetReport(13577, EnumClass.RptFileTypeEnum.Crystal, True) = False Then Exit Function
            ' The "#" prefix makes a SQL Server session-local temp table. Its name carries the
            ' time down to hundredths of a second.
            strTempCustomerTable = "#tmpCust" & Now.ToString("ddMMyyHHmmssttff")

            ' Copies qualifying customers into the temp table. OpenDate falls back to the
            ' customer's earliest account OpeningDate. Example: a customer with a null OpenDate
            ' whose first account opened inside the range is included, and that account date
            ' becomes its OpenDate.
            strSQL = "select  " & GetIsNullForSQL() & "(cu.OpenDate,(select min(OpeningDate) OpenDate " &
                    "from accounts where CustomerNumber=cu.Code)) OpenDate,cu.BranchCode,cu.code,cu.name,cu.CustomerType,cu.BaseType,cu.Country,cu.Death " &
                    " into " & strTempCustomerTable & " from Customer cu where " &
                    " (cu.OpenDate between '" & GetDateStringForSQL(pCustFromDate, False) & "' and '" & GetDateStringForSQL(pCustToDate, False) & "'  " &
                    " OR (cu.OpenDate is null and (select min(OpeningDate) from accounts where CustomerNumber=cu.Code) " &
                    "between '" & GetDateStringForSQL(pCustFromDate, False) & "' and '" & GetDateStringForSQL(pCustToDate, False) & "')) " &
                    " and cu.Code between " & pFromCustNo & " and " & pToCustNo & " and cu.Status<>9 "

            ' A base type of 0 or less applies no base-type filter.
            If pCustBaseType > 0 Then
                strSQL = strSQL & " and cu.basetype=" & pCustBaseType
            End If

            ' The head-office branch sees customers of every branch; any other branch only its
            ' own.
            If mbranchcode <> HOBRANCHCODE Then
                strSQL = strSQL & " and cu.BranchCode=" & mbranchcode
            End If
            ExecuteQuery(strSQL, False, 180)

            ' The added count and requirement columns start NULL for every customer. The updates
            ' below fill only matching customers, so later filters wrap counts in a null check and
            ' test Req=1 exactly.
            ExecuteQuery("Alter table " & strTempCustomerTable & " add IdentityProof tinyint", False, 180)
            ExecuteQuery("Alter table " & strTempCustomerTable & " add IdentityProofReq tinyint", False, 180)

            ExecuteQuery("Alter table " & strTempCustomerTable & " add AddressProof tinyint", False, 180)
            ExecuteQuery("Alter table " & strTempCustomerTable & " add AddressProofReq tinyint", False, 180)

            ExecuteQuery("Alter table " & strTempCustomerTable & " add DeathProof tinyint", False, 180)
            ExecuteQuery("Alter table " & strTempCustomerTable & " add DeathProofReq tinyint", False, 180)

            ExecuteQuery("Alter table " & strTempCustomerTable & " add KYCProof tinyint", False, 180)
            ExecuteQuery("Alter table " & strTempCustomerTable & " add KYCProofReq tinyint", False, 180)

            ExecuteQuery("Alter table " & strTempCustomerTable & " add GovtProof tinyint", False, 180)
            ExecuteQuery("Alter table " & strTempCustomerTable & " add GovtProofReq tinyint", False, 180)

            ' Counts each customer's received documents that are status 0 and authorised, against
            ' active document masters of category 1 or 3. Category 3 documents also count toward
            ' AddressProof below. Customers with no such document keep NULL.
            ExecuteQuery("update c set IdentityProof=ab.totCount from " & strTempCustomerTable & " c,  (select s.custid,COUNT(*) totCount " & _
            "from CustomerDocReceived s, CustomerDocument m " & _
            " where isnull(m.status,0) = 0 " & _
            " and (m.DocumentCategory=1 or m.DocumentCategory=3)" & _
            " and s.code=m.code and isnull(s.Status,0)=0 and isnull(s.Authorised,0)=1" & _
            " group by s.CustId) ab where c.code=ab.CustId ", False, 180)

            ExecuteQuery("update c set AddressProof=ab.totCount from " & strTempCustomerTable & " c,  (select s.custid,COUNT(*) totCount " & _
            "from CustomerDocReceived s, CustomerDocument m " & _
            " where isnull(m.status,0) = 0 " & _
            " and (m.DocumentCategory=2 or m.DocumentCategory=3)" & _
            " and s.code=m.code and isnull(s.Status,0)=0 and isnull(s.Authorised,0)=1" & _
            " group by s.CustId) ab where c.code=ab.CustId ", False, 180)

            ' Categories 4, 5 and 6 are counted the same way into DeathProof, KYCProof and
            ' GovtProof, one category each.
            ExecuteQuery("update c set DeathProof=ab.totCount from " & strTempCustomerTable & " c,  (select s.custid,COUNT(*) totCount " & _
            "from CustomerDocReceived s, CustomerDocument m " & _
            " where isnull(m.status,0) = 0 " & _
            " and m.DocumentCategory=4" & _
            " and s.code=m.code and isnull(s.Status,0)=0 and isnull(s.Authorised,0)=1" & _
            " group by s.CustId) ab where c.code=ab.CustId ", False, 180)

            ExecuteQuery("update c set KYCProof=ab.totCount from " & strTempCustomerTable & " c,  (select s.custid,COUNT(*) totCount " & _
            "from CustomerDocReceived s, CustomerDocument m " & _
            " where isnull(m.status,0) = 0 " & _
            " and m.DocumentCategory=5" & _
            " and s.code=m.code and isnull(s.Status,0)=0 and isnull(s.Authorised,0)=1" & _
            " group by s.CustId) ab where c.code=ab.CustId ", False, 180)

            ExecuteQuery("update c set GovtProof=ab.totCount from " & strTempCustomerTable & " c,  (select s.custid,COUNT(*) totCount " & _
           "from CustomerDocReceived s, CustomerDocument m " & _
           " where isnull(m.status,0) = 0 " & _
           " and m.DocumentCategory=6" & _
           " and s.code=m.code and isnull(s.Status,0)=0 and isnull(s.Authorised,0)=1" & _
           " group by s.CustId) ab where c.code=ab.CustId ", False, 180)

            'Address proof, KYC proof & Govt Prrof
            ExecuteQuery("update c set IdentityProofReq=1 from " & strTempCustomerTable & " c, CustomerDocument  m where ((c.basetype=1 " & _
                        " and m.Individual=1) or (c.basetype=2 " & _
                            " and m.NonResidentCitizen=1) or (c.basetype=3 " & _
                            " and m.BusinessHouse=1) or (c.basetype=4 " & _
                            " and m.Trust=1) or (c.basetype=5 " & _
                            " and m.HighNetWorthIndividual=1) or (c.basetype=6 " & _
                            " and m.Society=1))" & _
                        " and (c.country is null or m.Country=c.country)" & _
                        " and (m.DocumentCategory=1 or m.DocumentCategory=3)" & _
                        cTypeListCond, False, 180)

            ExecuteQuery("update c set AddressProofReq=1 from " & strTempCustomerTable & " c, CustomerDocument  m where ((c.basetype=1 " & _
                       " and m.Individual=1) or (c.basetype=2 " & _
                           " and m.NonResidentCitizen=1) or (c.basetype=3 " & _
                           " and m.BusinessHouse=1) or (c.basetype=4 " & _
                           " and m.Trust=1) or (c.basetype=5 " & _
                           " and m.HighNetWorthIndividual=1) or (c.basetype=6 " & _
                           " and m.Society=1))" & _
                       " and (c.country is null or m.Country=c.country)" & _
                       " and (m.DocumentCategory=2 or m.DocumentCategory=3)" & _
                       cTypeListCond, False, 180)

            ' DeathProofReq is set like the others, but the filter below only reports it for
            ' customers with Death=1.
            ExecuteQuery("update c set DeathProofReq=1 from " & strTempCustomerTable & " c, CustomerDocument  m where ((c.basetype=1 " & _
                          " and m.Individual=1) or (c.basetype=2 " & _
                              " and m.NonResidentCitizen=1) or (c.basetype=3 " & _
                              " and m.BusinessHouse=1) or (c.basetype=4 " & _
                              " and m.Trust=1) or (c.basetype=5 " & _
                              " and m.HighNetWorthIndividual=1) or (c.basetype=6 " & _
                              " and m.Society=1))" & _
                          " and (c.country is null or m.Country=c.country)" & _
                          " and m.DocumentCategory=4" & _
                          cTypeListCond, False, 180)


            ExecuteQuery("update c set KYCProofReq=1 from " & strTempCustomerTable & " c, CustomerDocument  m where ((c.basetype=1 " & _
                    " and m.Individual=1) or (c.basetype=2 " & _
                        " and m.NonResidentCitizen=1) or (c.basetype=3 " & _
                        " and m.BusinessHouse=1) or (c.basetype=4 " & _
                        " and m.Trust=1) or (c.basetype=5 " & _
                        " and m.HighNetWorthIndividual=1) or (c.basetype=6 " & _
                        " and m.Society=1))" & _
                    " and (c.country is null or m.Country=c.country)" & _
                    " and m.DocumentCategory=5" & _
                    cTypeListCond, False, 180)

            ExecuteQuery("update c set GovtProofReq=1 from " & strTempCustomerTable & " c, CustomerDocument  m where ((c.basetype=1 " & _
                        " and m.Individual=1) or (c.basetype=2 " & _
                            " and m.NonResidentCitizen=1) or (c.basetype=3 " & _
                            " and m.BusinessHouse=1) or (c.basetype=4 " & _
                            " and m.Trust=1) or (c.basetype=5 " & _
                            " and m.HighNetWorthIndividual=1) or (c.basetype=6 " & _
                            " and m.Society=1))" & _
                        " and (c.country is null or m.Country=c.country)" & _
                        " and m.DocumentCategory=6" & _
                        cTypeListCond, False, 180)

            ' The inner join to CustomerTypeControl keeps only customers whose CustomerType has a
            ' control row, and adds its Description to each row.
            strSQL = "Select d.*,c.Description from " & strTempCustomerTable & " d, CustomerTypeControl c where d.CustomerType=c.CustomerType "

            If pDocCategory.ToString.Contains(",1,") = True Then
                ' strDetName starts as Nothing, which VB string comparison treats as equal to "".
                ' The first selected category therefore opens the extra "((" group, and each later
                ' category adds an Or branch.
                If strDetName = "" Then
                    strDetName = " and ((" & GetIsNullForSQL() & "(d.IdentityProof,0)=0 and d.IdentityProofReq=1) "
                Else
                    strDetName += " Or (" & GetIsNullForSQL() & "(d.IdentityProof,0)=0 and d.IdentityProofReq=1) "
                End If
            End If

            If pDocCategory.ToString.Contains(",2,") = True Then
                If strDetName = "" Then
                    strDetName = " and ((" & GetIsNullForSQL() & "(d.AddressProof,0)=0 and d.AddressProofReq=1) "
                Else
                    strDetName += " Or (" & GetIsNullForSQL() & "(d.AddressProof,0)=0 and d.AddressProofReq=1) "
                End If
            End If

            ' Example: ",1,4," yields " and ((isnull(IdentityProof,0)=0 and IdentityProofReq=1) Or
            ' (isnull(DeathProof,0)=0 and DeathProofReq=1 and Death=1) )".
            If pDocCategory.ToString.Contains(",4,") = True Then
                If strDetName = "" Then
                    strDetName = " and ((" & GetIsNullForSQL() & "(d.DeathProof,0)=0 and d.DeathProofReq=1 and d.Death=1) "
                Else
                    strDetName += " Or (" & GetIsNullForSQL() & "(d.DeathProof,0)=0 and d.DeathProofReq=1 and d.Death=1) "
                End If
            End If
            If pDocCategory.ToString.Contains(",5,") = True Then
                If strDetName = "" Then
                    strDetName = " and ((" & GetIsNullForSQL() & "(d.KYCProof,0)=0 and d.KYCProofReq=1) "
                Else
                    strDetName += " Or (" & GetIsNullForSQL() & "(d.KYCProof,0)=0 and d.KYCProofReq=1) "
                End If
            End If

            If pDocCategory.ToString.Contains(",6,") = True Then
                If strDetName = "" Then
                    strDetName = " and ((" & GetIsNullForSQL() & "(d.GovtProof,0)=0 and d.GovtProofReq=1) "
                Else
                    strDetName += " Or (" & GetIsNullForSQL() & "(d.GovtProof,0)=0 and d.GovtProofReq=1) "
                End If
            End If

            ' Closes the group only if something was opened. If no known category is named, no
            ' document filter applies and every customer in the temp table is listed.
            If strDetName <> "" Then
                strDetName += ")"
            End If
            strSQL = strSQL & strDetName

            strSQL = strSQL & " order by d.code"

            oDt1 = OpenDataTable(strSQL, "", True)
            ' With no rows, the function returns Nothing with blnData False, and Finally still
            ' cleans up.
            If oDt1.Rows.Count = 0 Then
                blnData = False : Exit Function
            End If


            ' All three header objects share one Try. If text13 or text16 is absent, the later
            ' assignments are skipped silently.
            Try
                CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Me.gStrRepHeader
                CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try

            ' Binds the result and returns the report, setting blnData True only on this path.
            objCR.m_Report.Database.Tables(0).SetDataSource(oDt1)
            blnData = True : GetPendingDocumentCategoryReport = objCR.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingDocumentCategoryReport", g_modName, True)
        Finally
            cnClose()
            DropTableExist(strTempCustomerTable, True)
        End Try

    End Function

#End Region


End Class
