Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.Utilities

Public Class dStatistics : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStatistics"
    Public Function GetRecord(ByVal StatCode As EnumClass.spStatictics, ByVal Code As Short, Optional ByRef sQuery As Object = Nothing, Optional ByVal langId As String = "") As DataTable
        Try

            Dim TblName As String, sQry As String
            If IsNothing(sQuery) = True Then
                If StatCode = EnumClass.spStatictics.StateMaster Or StatCode = EnumClass.spStatictics.RejectReasonMaster OrElse
                    StatCode = EnumClass.spStatictics.IBBillPayCompany OrElse StatCode = EnumClass.spStatictics.IBFeesPayInstitution OrElse
                    StatCode = EnumClass.spStatictics.IBInsuranceCompany OrElse StatCode = EnumClass.spStatictics.IBPilgrim OrElse
                    StatCode = EnumClass.spStatictics.LoanGuarantee OrElse StatCode = EnumClass.spStatictics.PatternMaster OrElse
                    StatCode = EnumClass.spStatictics.IBCConditions OrElse
                    StatCode = EnumClass.spStatictics.Designation OrElse StatCode = EnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = EnumClass.spStatictics.ClassificationMst OrElse StatCode = EnumClass.spStatictics.Gender OrElse
                    StatCode = EnumClass.spStatictics.MaritalStatus OrElse StatCode = EnumClass.spStatictics.FateStatus OrElse
                    StatCode = EnumClass.spStatictics.SocialStatus OrElse StatCode = EnumClass.spStatictics.Residency OrElse
                    StatCode = EnumClass.spStatictics.Employment OrElse StatCode = EnumClass.spStatictics.EducationLevel OrElse
                    StatCode = EnumClass.spStatictics.PostalCodes OrElse StatCode = EnumClass.spStatictics.LegalForm OrElse
                    StatCode = EnumClass.spStatictics.BusinessStatus OrElse StatCode = EnumClass.spStatictics.IndustrySector OrElse
                    StatCode = EnumClass.spStatictics.NegativeStatus OrElse StatCode = EnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = EnumClass.spStatictics.TransferStatus OrElse StatCode = EnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = EnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = EnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = EnumClass.spStatictics.CollateralType OrElse StatCode = EnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = EnumClass.spStatictics.PhaseOfContract OrElse StatCode = EnumClass.spStatictics.ContractStatus OrElse
                    StatCode = EnumClass.spStatictics.CIBILRelation OrElse StatCode = EnumClass.spStatictics.CIBILCurrency OrElse
                    StatCode = EnumClass.spStatictics.FundSupporter Then
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & IIf(langId = "", "", " and 1 = 1")
                ElseIf StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE ChargesNo = " & CInt(Code) & IIf(langId = "", "", " and 1 = 1")
                Else
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & IIf(langId = "", "", " and upper(LangId)='" + langId.Trim().ToUpper().Replace("'", "''") + "'")
                End If
            Else
                sQry = CStr(sQuery)
            End If
            TblName = TableName(StatCode)
            GetRecord = OpenDataTable(sQry, TblName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef StatCode As EnumClass.spStatictics, ByRef rs As DataTable, ByVal pEnUS As Integer, ByVal pCode As Integer) As Boolean
        Try
            Dim mCode As Double, mRow As DataRow
            If pEnUS = 0 AndAlso pCode = 0 Then
                If rs.Columns.Contains("LangId") Then
                    If GetRecordLang(StatCode, 0, "EN-US").Rows.Count = 0 Then
                        If StatCode = EnumClass.spStatictics.FDRatePattern Then
                            mCode = GetAutoNo(StatCode, True)
                        ElseIf StatCode = EnumClass.spStatictics.StateMaster Then
                            mCode = GetAutoNo(StatCode, True)
                        Else
                            mCode = GetAutoNo(StatCode, True)
                        End If
                        For Each mRow In rs.Rows
                            If mRow.RowState = DataRowState.Added Then
                                If StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                                    mRow("ChargesNo") = mCode
                                    mRow("Auto") = mCode
                                Else
                                    mRow("Code") = mCode
                                End If
                                mCode = mCode + 1
                            End If
                        Next
                        GoTo savedata
                    End If
                End If


            End If
            Select Case StatCode
                Case EnumClass.spStatictics.Category, EnumClass.spStatictics.Vehicle, EnumClass.spStatictics.Education, EnumClass.spStatictics.IBBillPayCompany, EnumClass.spStatictics.IBFeesPayInstitution, EnumClass.spStatictics.IBPilgrim, EnumClass.spStatictics.IBInsuranceCompany, EnumClass.spStatictics.LoanGuarantee
                    mCode = GetAutoNo(StatCode, True)
                    For Each mRow In rs.Rows
                        If mRow.RowState = DataRowState.Added AndAlso mRow.Table.Columns.Contains("Code") Then
                            mRow("Code") = mCode
                        End If
                        mCode = mCode + 1
                    Next
                Case EnumClass.spStatictics.FDRatePattern, EnumClass.spStatictics.SecurityNature, EnumClass.spStatictics.Religion, EnumClass.spStatictics.Caste, EnumClass.spStatictics.SourceOfFund, EnumClass.spStatictics.AcPurpose, EnumClass.spStatictics.TransferReason, EnumClass.spStatictics.AccountClosingReason, EnumClass.spStatictics.ProfitSharing, EnumClass.spStatictics.KPIFactor, EnumClass.spStatictics.LifeStyle, EnumClass.spStatictics.RatioAnalysis, EnumClass.spStatictics.PatternMaster, EnumClass.spStatictics.IBCConditions
                    If pEnUS = 0 AndAlso pCode = 0 Then
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                mRow("Code") = mCode
                            End If
                        Next
                    Else
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                mRow("Code") = pCode
                            End If
                        Next
                    End If
                Case Else
                    If pEnUS = 1 Then
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                mRow("Code") = pCode
                            End If
                        Next
                    Else
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                If pCode = 0 Then
                                    mRow("Code") = GetAutoNo(StatCode, True)
                                Else
                                    mRow("Code") = pCode
                                End If
                            End If
                        Next
                    End If
            End Select
savedata:
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByRef pListOption As EnumClass.myListOptions, ByRef StatCode As EnumClass.spStatictics, Optional ByVal criteria As String = "") As DataTable
        Try
            Dim sQry As String = ""
            Dim strJoinPart As String = String.Empty
            Dim strOrderBy As String = String.Empty
            Dim langid As String = "en-US"
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName

            If pListOption = EnumClass.myListOptions.LO_ForEditing Then

                If StatCode = EnumClass.spStatictics.StateMaster Or StatCode = EnumClass.spStatictics.DirectorMaster Then
                    If criteria = "" Then
                        sQry = "SELECT Code FROM " & TableName(StatCode)
                    Else
                        sQry = "SELECT Code FROM " & TableName(StatCode) + " WHERE 1=1 " + criteria
                    End If

                ElseIf StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                    sQry = "SELECT ChargesNo FROM " & TableName(StatCode) & " WHERE 1=1 "

                ElseIf StatCode = EnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = "SELECT EmployeeCode as Code FROM " & TableName(StatCode) & " WHERE 1=1 "

                ElseIf StatCode = EnumClass.spStatictics.RejectReasonMaster Or StatCode = EnumClass.spStatictics.Designation OrElse
                    StatCode = EnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = EnumClass.spStatictics.ClassificationMst OrElse StatCode = EnumClass.spStatictics.Gender OrElse
                    StatCode = EnumClass.spStatictics.MaritalStatus OrElse StatCode = EnumClass.spStatictics.FateStatus OrElse
                    StatCode = EnumClass.spStatictics.SocialStatus OrElse StatCode = EnumClass.spStatictics.Residency OrElse
                    StatCode = EnumClass.spStatictics.Employment OrElse StatCode = EnumClass.spStatictics.EducationLevel OrElse
                    StatCode = EnumClass.spStatictics.PostalCodes OrElse StatCode = EnumClass.spStatictics.LegalForm OrElse
                    StatCode = EnumClass.spStatictics.BusinessStatus OrElse StatCode = EnumClass.spStatictics.IndustrySector OrElse
                    StatCode = EnumClass.spStatictics.NegativeStatus OrElse StatCode = EnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = EnumClass.spStatictics.TransferStatus OrElse StatCode = EnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = EnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = EnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = EnumClass.spStatictics.CollateralType OrElse StatCode = EnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = EnumClass.spStatictics.PhaseOfContract OrElse StatCode = EnumClass.spStatictics.ContractStatus OrElse
                    StatCode = EnumClass.spStatictics.CIBILRelation OrElse StatCode = EnumClass.spStatictics.CIBILCurrency OrElse
                    StatCode = EnumClass.spStatictics.FundSupporter OrElse StatCode = EnumClass.spStatictics.UtilServiceType Then
                    sQry = "SELECT  Code FROM " & TableName(StatCode) & " WHERE 1=1 "
                Else
                    sQry = "SELECT Code FROM " & TableName(StatCode) & " WHERE UPPER(LangID)='EN-US' " & criteria
                End If

                If StatCode = EnumClass.spStatictics.AccountType Then
                    sQry = sQry & " AND Basetype<>1  " ' for not to show forex account type
                End If

                If StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                    sQry = sQry & " ORDER BY ChargesNo "
                ElseIf StatCode = EnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = sQry & " ORDER BY EmployeeCode "
                Else
                    sQry = sQry & " ORDER BY Code "
                End If
                GetList = OpenDataTable(sQry, "", True)

            ElseIf pListOption = EnumClass.myListOptions.LO_ForPrinting Then

                If StatCode = EnumClass.spStatictics.StateMaster Or StatCode = EnumClass.spStatictics.DirectorMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.Name,a.Name) AS descr "
                    Else
                        strJoinPart = "a.code,ISNULL(b.Name,a.Name) AS descr "
                    End If
                ElseIf StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.ChargesNo Code,NVL(a.Charges,'') AS Descr "
                    Else
                        strJoinPart = "a.ChargesNo Code,ISNULL(a.Charges,'') AS Descr "
                    End If
                ElseIf StatCode = EnumClass.spStatictics.AccountRecoverMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.EmployeeCode as Code,NVL(a.EmployeeName,'') AS descr "
                    Else
                        strJoinPart = "a.EmployeeCode as Code,ISNULL(a.EmployeeName,'') AS descr "
                    End If
                ElseIf StatCode = EnumClass.spStatictics.TransferReason Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.Code,NVL(a.descr,'') AS descr "
                    Else
                        strJoinPart = "a.Code as Code,ISNULL(a.descr,'') AS descr "
                    End If
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.descr,a.descr) AS descr "
                    Else
                        strJoinPart = "a.code,ISNULL(b.descr,a.descr) AS descr "
                    End If
                End If

                If StatCode = EnumClass.spStatictics.AccountType Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.accountname,a.accountname) AS accountname "
                    Else
                        strJoinPart = "a.code,ISNULL(b.accountname,a.accountname) AS accountname "
                    End If
                End If

                If StatCode = EnumClass.spStatictics.RejectionPMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.description,a.description) AS description"
                    Else
                        strJoinPart = "a.code,ISNULL(b.description,a.description) AS description"
                    End If
                End If

                If StatCode = EnumClass.spStatictics.BranchMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.name,a.name) AS name "
                    Else
                        strJoinPart = "a.code,ISNULL(b.name,a.name) AS name "
                    End If
                End If

                If StatCode = EnumClass.spStatictics.OperationType Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.Code,NVL(b.descr,a.descr) AS descr ,NVL(a.Joint,0) As Jt,NVL(a.Minor,0) As Minr"
                    Else
                        strJoinPart = "a.Code,ISNULL(b.descr,a.descr) AS descr ,IsNull(a.Joint,0) As Jt,IsNull(a.Minor,0) As Minr"
                    End If
                End If
                If StatCode = EnumClass.spStatictics.FDRatePattern Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.Code,NVL(b.descr,a.descr) AS descr ,a.Applicable,a.Monthly,a.Quarterly,a.HalfYearly,a.Yearly,a.Onmaturity,a.Staff,a.SeniorCitizen,a.intind "
                    Else
                        strJoinPart = "a.Code,ISNULL(b.descr,a.descr) AS descr ,a.Applicable,a.Monthly,a.Quarterly,a.HalfYearly,a.Yearly,a.Onmaturity,a.Staff,a.SeniorCitizen,a.intind "
                    End If
                End If
                If StatCode = EnumClass.spStatictics.CountryMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.Code,NVL(b.descr,a.descr) AS descr,a.CurrencyCode,a.LangId,NVL(b.Nationality,a.Nationality) AS Nationality,a.NameLocal"
                    Else
                        strJoinPart = "a.Code,ISNULL(b.descr,a.descr) AS descr,a.CurrencyCode,a.LangId,IsNull(b.Nationality,a.Nationality) AS Nationality,a.NameLocal"
                    End If

                End If

                If StatCode = EnumClass.spStatictics.StateMaster Then
                    sQry = "SELECT " & strJoinPart & " FROM " & TableName(StatCode) &
                            " a LEFT OUTER JOIN " & TableName(StatCode) & " b ON a.Code=b.Code "
                    If criteria <> "" Then
                        sQry = sQry & " WHERE 1=1 " & criteria
                    Else
                        sQry = sQry
                    End If
                ElseIf StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                    sQry = "Select " & strJoinPart & " FROM " & TableName(StatCode) & " a "
                ElseIf StatCode = EnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = "Select a.code,a.descr FROM " & TableName(StatCode) & " a "

                ElseIf StatCode = EnumClass.spStatictics.Designation OrElse StatCode = EnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = EnumClass.spStatictics.ClassificationMst OrElse StatCode = EnumClass.spStatictics.Gender OrElse
                    StatCode = EnumClass.spStatictics.MaritalStatus OrElse StatCode = EnumClass.spStatictics.FateStatus OrElse
                    StatCode = EnumClass.spStatictics.SocialStatus OrElse StatCode = EnumClass.spStatictics.Residency OrElse
                    StatCode = EnumClass.spStatictics.Employment OrElse StatCode = EnumClass.spStatictics.EducationLevel OrElse
                    StatCode = EnumClass.spStatictics.PostalCodes OrElse StatCode = EnumClass.spStatictics.LegalForm OrElse
                    StatCode = EnumClass.spStatictics.BusinessStatus OrElse StatCode = EnumClass.spStatictics.IndustrySector OrElse
                    StatCode = EnumClass.spStatictics.NegativeStatus OrElse StatCode = EnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = EnumClass.spStatictics.TransferStatus OrElse StatCode = EnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = EnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = EnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = EnumClass.spStatictics.CollateralType OrElse StatCode = EnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = EnumClass.spStatictics.PhaseOfContract OrElse StatCode = EnumClass.spStatictics.ContractStatus OrElse
                    StatCode = EnumClass.spStatictics.CIBILRelation OrElse StatCode = EnumClass.spStatictics.CIBILCurrency Then
                    sQry = "Select a.code,a.descr FROM " & TableName(StatCode) & " a "

                ElseIf StatCode = EnumClass.spStatictics.RejectReasonMaster OrElse StatCode = EnumClass.spStatictics.FundSupporter Then
                    sQry = "Select " & strJoinPart & " FROM " & TableName(StatCode) &
                           " a "
                ElseIf StatCode = EnumClass.spStatictics.TransferReason Then
                    sQry = "Select " & strJoinPart & " FROM " & TableName(StatCode) &
                           " a "
                Else
                    sQry = "SELECT " & strJoinPart & " FROM " & TableName(StatCode) &
                             " a LEFT OUTER JOIN " & TableName(StatCode) & " b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "' "
                    sQry = sQry & " WHERE UPPER(a.LangID)='EN-US' " & criteria
                End If

                If StatCode = EnumClass.spStatictics.AccountType Then
                    sQry = sQry & " AND a.Basetype<>1  " ' for not to show forex account type
                End If

                If StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                    sQry = sQry & " ORDER BY a.ChargesNo "
                ElseIf StatCode = EnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = sQry & " ORDER BY a.EmployeeCode "
                Else
                    sQry = sQry & " ORDER BY a.Code "
                End If

                GetList = OpenDataTable(sQry, "", True)

            ElseIf pListOption = EnumClass.myListOptions.LO_ForCombo Then

                If StatCode = EnumClass.spStatictics.AccountType Then
                    strOrderBy = " AND Basetype<>1  " ' for not to show forex account type
                End If
                If StatCode = EnumClass.spStatictics.StateMaster OrElse StatCode = EnumClass.spStatictics.PatternMaster OrElse
                    StatCode = EnumClass.spStatictics.IBCConditions Then
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  1 =1 " & criteria
                Else
                    If StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                        sQry = "Select Auto,ChargesNo Code,Charges Descr,PLACNo,Opr,EntryTime,Status from " & TableName(StatCode)
                        GetList = OpenDataTable(sQry, "", True)
                        Exit Function
                    End If
                    If StatCode = EnumClass.spStatictics.AccountRecoverMaster OrElse StatCode = EnumClass.spStatictics.RejectReasonMaster OrElse
                        StatCode = EnumClass.spStatictics.IBBillPayCompany OrElse StatCode = EnumClass.spStatictics.IBFeesPayInstitution OrElse
                        StatCode = EnumClass.spStatictics.IBInsuranceCompany OrElse StatCode = EnumClass.spStatictics.IBPilgrim OrElse
                        StatCode = EnumClass.spStatictics.LoanGuarantee OrElse
                        StatCode = EnumClass.spStatictics.Designation OrElse StatCode = EnumClass.spStatictics.RoleOfCustomer OrElse
                        StatCode = EnumClass.spStatictics.ClassificationMst OrElse StatCode = EnumClass.spStatictics.Gender OrElse
                        StatCode = EnumClass.spStatictics.MaritalStatus OrElse StatCode = EnumClass.spStatictics.FateStatus OrElse
                        StatCode = EnumClass.spStatictics.SocialStatus OrElse StatCode = EnumClass.spStatictics.Residency OrElse
                        StatCode = EnumClass.spStatictics.Employment OrElse StatCode = EnumClass.spStatictics.EducationLevel OrElse
                        StatCode = EnumClass.spStatictics.PostalCodes OrElse StatCode = EnumClass.spStatictics.LegalForm OrElse
                        StatCode = EnumClass.spStatictics.BusinessStatus OrElse StatCode = EnumClass.spStatictics.IndustrySector OrElse
                        StatCode = EnumClass.spStatictics.NegativeStatus OrElse StatCode = EnumClass.spStatictics.NoOfEmployees OrElse
                        StatCode = EnumClass.spStatictics.TransferStatus OrElse StatCode = EnumClass.spStatictics.TypeOfContract OrElse
                        StatCode = EnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = EnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                        StatCode = EnumClass.spStatictics.CollateralType OrElse StatCode = EnumClass.spStatictics.NegativeStatusOfContract OrElse
                        StatCode = EnumClass.spStatictics.PhaseOfContract OrElse StatCode = EnumClass.spStatictics.ContractStatus OrElse
                        StatCode = EnumClass.spStatictics.CIBILRelation OrElse StatCode = EnumClass.spStatictics.CIBILCurrency OrElse
                        StatCode = EnumClass.spStatictics.FundSupporter OrElse StatCode = EnumClass.spStatictics.UtilServiceType Then
                        sQry = dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  1 = 1 "
                    Else
                        sQry = dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE UPPER(LangID)='" & langid.ToUpper & "' " & criteria
                    End If
                End If
                sQry = sQry & strOrderBy
                sQry = sQry & " UNION "

                If StatCode = EnumClass.spStatictics.StateMaster Or StatCode = EnumClass.spStatictics.RejectReasonMaster OrElse
                    StatCode = EnumClass.spStatictics.IBBillPayCompany OrElse StatCode = EnumClass.spStatictics.IBFeesPayInstitution OrElse
                    StatCode = EnumClass.spStatictics.IBInsuranceCompany OrElse StatCode = EnumClass.spStatictics.IBPilgrim OrElse
                    StatCode = EnumClass.spStatictics.LoanGuarantee OrElse StatCode = EnumClass.spStatictics.PatternMaster OrElse
                    StatCode = EnumClass.spStatictics.IBCConditions OrElse
                    StatCode = EnumClass.spStatictics.Designation OrElse StatCode = EnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = EnumClass.spStatictics.ClassificationMst OrElse StatCode = EnumClass.spStatictics.Gender OrElse
                    StatCode = EnumClass.spStatictics.MaritalStatus OrElse StatCode = EnumClass.spStatictics.FateStatus OrElse
                    StatCode = EnumClass.spStatictics.SocialStatus OrElse StatCode = EnumClass.spStatictics.Residency OrElse
                    StatCode = EnumClass.spStatictics.Employment OrElse StatCode = EnumClass.spStatictics.EducationLevel OrElse
                    StatCode = EnumClass.spStatictics.PostalCodes OrElse StatCode = EnumClass.spStatictics.LegalForm OrElse
                    StatCode = EnumClass.spStatictics.BusinessStatus OrElse StatCode = EnumClass.spStatictics.IndustrySector OrElse
                    StatCode = EnumClass.spStatictics.NegativeStatus OrElse StatCode = EnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = EnumClass.spStatictics.TransferStatus OrElse StatCode = EnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = EnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = EnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = EnumClass.spStatictics.CollateralType OrElse StatCode = EnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = EnumClass.spStatictics.PhaseOfContract OrElse StatCode = EnumClass.spStatictics.ContractStatus OrElse
                    StatCode = EnumClass.spStatictics.CIBILRelation OrElse StatCode = EnumClass.spStatictics.CIBILCurrency OrElse
                    StatCode = EnumClass.spStatictics.FundSupporter OrElse StatCode = EnumClass.spStatictics.UtilServiceType Then
                    sQry = sQry & dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  Code NOT IN(SELECT Code FROM " & TableName(StatCode) & " ) " & criteria
                ElseIf StatCode = EnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = sQry & dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  EmployeeCode NOT IN(SELECT EmployeeCode FROM " & TableName(StatCode) & " ) "
                Else
                    sQry = sQry & dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE UPPER(LangID)='EN-US' AND Code NOT IN(SELECT Code FROM " & TableName(StatCode) & " WHERE UPPER(LangID)='" & langid.ToUpper & "') " & criteria
                End If
                sQry = sQry & strOrderBy

                If StatCode = EnumClass.spStatictics.AccountRecoverMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                        sQry = sQry & " ORDER BY EmployeeCode "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        sQry = " SElect tab.* from (" & sQry & ") tab ORDER BY tab.EmployeeCode "
                    End If
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                        sQry = sQry & " ORDER BY Code "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        sQry = " SElect tab.* from (" & sQry & ") tab ORDER BY tab.Code "
                    End If
                End If

                GetList = OpenDataTable(sQry, "", True)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Default Public ReadOnly Property TableName(ByVal StatCode As EnumClass.spStatictics) As String
        Get
            Select Case StatCode
                Case EnumClass.spStatictics.BranchMaster
                    Return "BranchMaster"
                Case EnumClass.spStatictics.AccountType
                    Return "AccountType"
                Case EnumClass.spStatictics.AccountStatus
                    Return "AccountStatus"
                Case EnumClass.spStatictics.Authority
                    Return "Authority"
                Case EnumClass.spStatictics.Category
                    Return "Category"
                Case EnumClass.spStatictics.Classification
                    Return "Classification"
                Case EnumClass.spStatictics.Constitution
                    Return "Constitution"
                Case EnumClass.spStatictics.CountryMaster
                    Return "Country"
                Case EnumClass.spStatictics.AgentCode
                    Return "AgentCode"
                Case EnumClass.spStatictics.FreezingInd
                    Return "FreezingInd"
                Case EnumClass.spStatictics.GovtGuarantee
                    Return "GovtGuarantee"
                Case EnumClass.spStatictics.Health
                    Return "Health"
                Case EnumClass.spStatictics.IncomeTax
                    Return "IncomeTax"
                Case EnumClass.spStatictics.Industry
                    Return "Industry"
                Case EnumClass.spStatictics.Location
                    Return "Location"
                Case EnumClass.spStatictics.MRTP
                    Return "MRTP"
                Case EnumClass.spStatictics.Occupation
                    Return "Occupation"
                Case EnumClass.spStatictics.PassingIndicator
                    Return "PassingIndicator"
                Case EnumClass.spStatictics.Sector
                    Return "Sector"
                Case EnumClass.spStatictics.Purpose
                    Return "Purpose"
                Case EnumClass.spStatictics.ReFinance
                    Return "ReFinance"
                Case EnumClass.spStatictics.SCC
                    Return "SCC"
                Case EnumClass.spStatictics.SccClassification
                    Return "SccClassification"
                Case EnumClass.spStatictics.Segment
                    Return "Segment"
                Case EnumClass.spStatictics.SSI
                    Return "SSI"
                Case EnumClass.spStatictics.TwentyPoint
                    Return "TwentyPoint"
                Case EnumClass.spStatictics.OperationType
                    Return "OperationMode"
                Case EnumClass.spStatictics.Dishonour
                    Return "Dishonour"
                Case EnumClass.spStatictics.FDRatePattern
                    Return "FDRatePattern"
                Case EnumClass.spStatictics.DepositSource
                    Return "DepositSource"
                Case EnumClass.spStatictics.NPA
                    Return "NPA"
                Case EnumClass.spStatictics.RemarkTypes
                    Return "RemarkTypes"
                Case EnumClass.spStatictics.LimitNature
                    Return "LimitNature"
                Case EnumClass.spStatictics.SecurityNature
                    Return "SecurityNature"
                Case EnumClass.spStatictics.CreditInterestIndicator
                    Return "CreditInterestIndicator"
                Case EnumClass.spStatictics.DebitInterestIndicator
                    Return "DebitInterestIndicator"
                Case EnumClass.spStatictics.PenalInterestIndicator
                    Return "PenalInterestIndicator"
                Case EnumClass.spStatictics.NRICode
                    Return "NRICode"
                Case EnumClass.spStatictics.Relation
                    Return "Relation"
                Case EnumClass.spStatictics.RiskFactor
                    Return "RiskFactor"
                Case EnumClass.spStatictics.InsuranceCompanyMaster
                    Return "InsuranceCompanyMaster"
                Case EnumClass.spStatictics.DocumentTypeMaster
                    Return "DocumentTypeMaster"
                Case EnumClass.spStatictics.ActivityCode
                    Return "ActivityCode"
                Case EnumClass.spStatictics.GradeMaster
                    Return "GradeMaster"
                Case EnumClass.spStatictics.AdequacyCapitalMaster
                    Return "AdequacyCapitalMaster"
                Case EnumClass.spStatictics.InspectionStatus
                    Return "InspectionStatus"
                Case EnumClass.spStatictics.UtilServiceType
                    Return "UtilServiceType"
                Case EnumClass.spStatictics.CounterGuarantee
                    Return "CounterGuarantee"
                Case EnumClass.spStatictics.RejectionPMaster
                    Return "RejectCode"
                Case EnumClass.spStatictics.Area
                    Return "Area"
                Case EnumClass.spStatictics.Scheme
                    Return "Scheme"
                Case EnumClass.spStatictics.FDRatePatternMaster
                    Return "FDRatePattern"
                Case EnumClass.spStatictics.CardType
                    Return "CardType"
                Case EnumClass.spStatictics.StockExchange
                    Return "StockExchange"
                Case EnumClass.spStatictics.Religion
                    Return "Religion"
                Case EnumClass.spStatictics.Caste
                    Return "Caste"
                Case EnumClass.spStatictics.Education
                    Return "education"
                Case EnumClass.spStatictics.House
                    Return "house"
                Case EnumClass.spStatictics.SalariedGrade
                    Return "salariedgrade"
                Case EnumClass.spStatictics.Vehicle
                    Return "vehicle"
                Case EnumClass.spStatictics.SuspiciousTypes
                    Return "SuspiciousTypes"
                Case EnumClass.spStatictics.ClassificationCode
                    Return "LevelDesc"
                Case EnumClass.spStatictics.ExternalLocation
                    Return "ExternalLocation"
                Case EnumClass.spStatictics.LoanNature
                    Return "LoanNature"
                Case EnumClass.spStatictics.LoanSector
                    Return "LoanSector"
                Case EnumClass.spStatictics.LoanTerm
                    Return "LoanTerm"
                Case EnumClass.spStatictics.LoanScheme
                    Return "LoanScheme"
                Case EnumClass.spStatictics.LoanCategory
                    Return "LoanCategory"
                Case EnumClass.spStatictics.LoanClassification
                    Return "LoanClassification"
                Case EnumClass.spStatictics.CustStatus
                    Return "CustStatus"
                Case EnumClass.spStatictics.LegalStatus
                    Return "legalStatus"
                Case EnumClass.spStatictics.Division
                    Return "Division"
                Case EnumClass.spStatictics.Period
                    Return "Period"
                Case EnumClass.spStatictics.SubSector
                    Return "SubSector"
                Case EnumClass.spStatictics.SubPurpose
                    Return "SubPurpose"
                Case EnumClass.spStatictics.TrnPurpose
                    Return "TrnPurpose"
                Case EnumClass.spStatictics.InvestorType
                    Return "InvestorType"
                Case EnumClass.spStatictics.ScriptTransaction
                    Return "ScriptTransaction"
                Case EnumClass.spStatictics.ShareSecurityNature
                    Return "ShareSecurityNature"
                Case EnumClass.spStatictics.ClientType
                    Return "ClientType"
                Case EnumClass.spStatictics.ClientSubType
                    Return "ClientSubType"
                Case EnumClass.spStatictics.CategoryType
                    Return "CategoryType"
                Case EnumClass.spStatictics.CourierType
                    Return "CourierType"
                Case EnumClass.spStatictics.GoldItemType
                    Return "GoldItemType"
                Case EnumClass.spStatictics.BullionType
                    Return "BullionTypeMst"
                Case EnumClass.spStatictics.Supplier
                    Return "Supplier"
                Case EnumClass.spStatictics.RegistrationType
                    Return "RegistrationType"
                Case EnumClass.spStatictics.ReturnReason
                    Return "returnreason"
                Case EnumClass.spStatictics.StateMaster
                    Return "InsuranceType"
                Case EnumClass.spStatictics.DirectorMaster
                    Return "DirectorMaster"
                Case EnumClass.spStatictics.DirectChargesMaster
                    Return "DirectChargesMst"
                Case EnumClass.spStatictics.AccountRecoverMaster
                    Return "AccountRecoveryMst"
                Case EnumClass.spStatictics.RejectReasonMaster
                    Return "RejectReasonMaster"
                Case EnumClass.spStatictics.SourceOfFund
                    Return "sourceoffund"
                Case EnumClass.spStatictics.AcPurpose
                    Return "AcPurpose"
                Case EnumClass.spStatictics.TransferReason
                    Return "EmployedIn"
                Case EnumClass.spStatictics.ReferedBy
                    Return "Referedby"
                Case EnumClass.spStatictics.IBBillPayCompany
                    Return "IBBillPayCompanyMaster"
                Case EnumClass.spStatictics.IBFeesPayInstitution
                    Return "IBFeesPayInstituteMaster"
                Case EnumClass.spStatictics.IBPilgrim
                    Return "IBPilgrimMaster"
                Case EnumClass.spStatictics.IBInsuranceCompany
                    Return "IBInsuranceCompanyMaster"
                Case EnumClass.spStatictics.AccountClosingReason
                    Return "Acclosereason"
                Case EnumClass.spStatictics.LoanGuarantee
                    Return "LoanGuaranteeMast"
                Case EnumClass.spStatictics.ProfitSharing
                    Return "ProfitSharingMst"
                Case EnumClass.spStatictics.KPIFactor
                    Return "KPIFactorMst"
                Case EnumClass.spStatictics.LifeStyle
                    Return "LifeStyle"
                Case EnumClass.spStatictics.RatioAnalysis
                    Return "RatioAnalysis"
                Case EnumClass.spStatictics.PatternMaster
                    Return "PatternMaster"
                Case EnumClass.spStatictics.QuestionMastGroup
                    Return "QuestionMastGroup"
                Case EnumClass.spStatictics.IBCConditions
                    Return "IBCConditions"
                Case EnumClass.spStatictics.DirRelation
                    Return "DirRelation"
                Case EnumClass.spStatictics.MFMaster
                    Return "MFMaster"
                Case EnumClass.spStatictics.DPServiceProvider
                    Return "DPServiceProvider"
                Case EnumClass.spStatictics.Designation
                    Return "Designation"
                Case EnumClass.spStatictics.RoleOfCustomer
                    Return "RoleOfCustomerMst"
                Case EnumClass.spStatictics.ClassificationMst
                    Return "ClassificationMst"
                Case EnumClass.spStatictics.Gender
                    Return "GenderMst"
                Case EnumClass.spStatictics.MaritalStatus
                    Return "MaritalStatusMst"
                Case EnumClass.spStatictics.FateStatus
                    Return "FateStatusMst"
                Case EnumClass.spStatictics.SocialStatus
                    Return "SocialStatusMst"
                Case EnumClass.spStatictics.Residency
                    Return "ResidencyMst"
                Case EnumClass.spStatictics.Employment
                    Return "EmploymentMst"
                Case EnumClass.spStatictics.EducationLevel
                    Return "EducationLevelMst"
                Case EnumClass.spStatictics.PostalCodes
                    Return "PostalCodesMst"
                Case EnumClass.spStatictics.LegalForm
                    Return "LegalFormMst"
                Case EnumClass.spStatictics.BusinessStatus
                    Return "BusinessStatusMst"
                Case EnumClass.spStatictics.IndustrySector
                    Return "IndustrySectorMst"
                Case EnumClass.spStatictics.NegativeStatus
                    Return "NegativeStatusMst"
                Case EnumClass.spStatictics.NoOfEmployees
                    Return "NoOfEmployeesMst"
                Case EnumClass.spStatictics.TransferStatus
                    Return "TransferStatusMst"
                Case EnumClass.spStatictics.TypeOfContract
                    Return "TypeOfContractMst"
                Case EnumClass.spStatictics.PurposeOfFinancing
                    Return "PurposeOfFinancingMst"
                Case EnumClass.spStatictics.TypeOfPaymentPeriod
                    Return "TypeOfPaymentPeriodMst"
                Case EnumClass.spStatictics.CollateralType
                    Return "CollateralTypeMst"
                Case EnumClass.spStatictics.NegativeStatusOfContract
                    Return "NegativeStatusOfContractMst"
                Case EnumClass.spStatictics.PhaseOfContract
                    Return "PhaseOfContractMst"
                Case EnumClass.spStatictics.ContractStatus
                    Return "ContractStatusMst"
                Case EnumClass.spStatictics.CIBILRelation
                    Return "CIBILRelationMst"
                Case EnumClass.spStatictics.CIBILCurrency
                    Return "CIBILCurrencyMst"
                Case EnumClass.spStatictics.FundSupporter
                    Return "FundSupporter"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    Public Function GetCasteReligionList(ByVal pReligionCode As Short) As DataTable
        Dim langid As String = ""
        Dim rTable As DataTable
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            Dim strsql As String = "Select Caste.Code,Caste.CDescr as Descr,Religion.Code as RCode,Religion.Descr as RDescr From ( " & GetSubQueryForLangDesc("Caste", "Descr", "CDescr", "Code") & " ) Caste, " & GetSubQueryForLang("Religion", langid) & " Where Caste.ReligionCode=Religion.Code"
            If pReligionCode > 0 Then
                strsql = strsql & " And Religion.Code=" & CInt(pReligionCode)
            End If
            strsql = strsql & " Order By Caste.Code"
            Return OpenDataTable(strsql, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCasteReligionList", gModuleName, True)
        Finally
            rTable = Nothing
        End Try
    End Function
    Public Function GetAutoNo(ByVal StatCode As EnumClass.spStatictics, Optional ByVal pSkipLangId As Boolean = False) As Integer
        Dim rTable As New DataTable, strSql As String = "", tblName As String = Me.TableName(StatCode)
        Dim langid As String = "", VDate As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            If pSkipLangId = True Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    If StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                        strSql = " select nvl(max(ChargesNo),0)+1 as code from " & tblName
                    ElseIf StatCode = EnumClass.spStatictics.ClassificationCode Then
                        strSql = " select nvl(max(code),0)+1 as code from " & tblName & " where Code < 100 "
                    Else
                        strSql = " select nvl(max(code),0)+1 as code from " & tblName
                    End If
                Else
                    If StatCode = EnumClass.spStatictics.DirectChargesMaster Then
                        strSql = " select isnull(max(ChargesNo),0)+1 as code from " & tblName
                    ElseIf StatCode = EnumClass.spStatictics.ClassificationCode Then
                        strSql = " select isnull(max(code),0)+1 as code from " & tblName & " where Code < 100 "
                    Else
                        strSql = " select isnull(max(code),0)+1 as code from " & tblName
                    End If
                End If
            Else
                If StatCode = EnumClass.spStatictics.ClassificationCode Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strSql = " select nvl(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "' and code < 100 "
                    Else
                        strSql = " select isnull(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "' and code < 100 "
                    End If
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strSql = " select nvl(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "'"
                Else
                    strSql = " select isnull(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "'"
                End If
            End If
            rTable = OpenDataTable(strSql, tblName, True)
            GetAutoNo = CInt(Val(rTable.Rows(0).Item("code")))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        Finally
            rTable = Nothing
        End Try
    End Function
    Public Function GetFdRatePattern(ByVal pApplication As Integer, Optional ByVal pIsStaff As Boolean = False, Optional ByVal pIsSrCtzn As Boolean = False) As DataTable
        Dim sQry As String = "", rsTable As New DataTable, langid As String = ""
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            sQry = " SELECT a.Code,a.Descr,a.Applicable FROM FDRatePattern a LEFT OUTER JOIN FDRatePattern b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "'  WHERE UPPER(a.LangID)='EN-US' and a.Applicable  in (0," & pApplication & ")"
            If pIsStaff = True And pIsSrCtzn = False Then
                sQry = sQry & " and a.Staff = 1 and " & GetIsNullForSQL() & "(a.seniorcitizen,0) = 0 "
            ElseIf pIsSrCtzn = True And pIsStaff = False Then
                sQry = sQry & " and a.seniorcitizen = 1 and " & GetIsNullForSQL() & "(a.Staff,0)=0 "
            ElseIf pIsStaff = True And pIsSrCtzn = True Then
                sQry = sQry & " and ( a.Staff = 1 or a.seniorcitizen = 1 )"
            End If
            rsTable = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetFdRatePattern", gModuleName, True)
        End Try
        Return (rsTable)
    End Function

    Public Function GetFdRatePatternFreqWise(ByVal pApplication As Integer, Optional ByVal Freq As Short = 0, Optional ByVal pIsStaff As Boolean = False, Optional ByVal pIsSrCtzn As Boolean = False, Optional ByVal pIntInd As Short = 0) As DataTable
        Dim sQry As String, rsTable As DataTable
        Try
            Dim langid As String = "", tblName As String = String.Empty

            Try
                langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName

                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    tblName = "#tmpStats"
                Else
                    Randomize()
                    tblName = "tmpStats_" + CInt(Rnd() * 10000000).ToString
                End If

                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    sQry = "select * into " & tblName & " from  " & TableName(EnumClass.spStatictics.FDRatePatternMaster) & "  where UPPER(langid) = 'EN-US' and Applicable  in (0," & pApplication & ")"

                    If Freq = 1 Then
                        sQry = sQry & " and Monthly=1"
                    ElseIf Freq = 2 Then
                        sQry = sQry & " and Quarterly=1"
                    ElseIf Freq = 3 Then
                        sQry = sQry & " and HalfYearly=1"
                    ElseIf Freq = 4 Then
                        sQry = sQry & " and Yearly=1"
                    ElseIf Freq = 5 Then
                        sQry = sQry & " and Onmaturity=1"
                    End If
                    If pIntInd <> 0 Then
                        sQry = sQry & " and isnull(Intind,0) in (" & CInt(pIntInd) & ",0) "
                    End If

                    If pIsStaff = True And pIsSrCtzn = False Then
                        sQry = sQry & " and Staff = 1 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    ElseIf pIsSrCtzn = True And pIsStaff = False Then
                        sQry = sQry & " and seniorcitizen = 1 and " & GetIsNullForSQL() & "(Staff,0)=0 "
                    ElseIf pIsStaff = True And pIsSrCtzn = True Then
                        sQry = sQry & " and ( Staff = 1 or seniorcitizen = 1 )"
                        'if both staff and seniorcitizen is undone then show both general and staff rate
                    ElseIf pIsStaff = False And pIsSrCtzn = False And getBankNature() = 11 Then
                        sQry = sQry & " and " & GetIsNullForSQL() & "(staff,0) = 0 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    End If
                    ExecuteQuery(sQry, False, 180)

                    'if langid is not en-us then update decription & langid from langid file
                    If langid.Trim.ToUpper <> "EN-US" Then
                        sQry = "update " & tblName & " set descr = f2.descr, langid = f2.langid from " &
                              tblName & " f1, " & TableName(EnumClass.spStatictics.FDRatePatternMaster) & " f2" &
                              " where UPPER(f2.langid) = '" & langid.ToUpper & "' and f1.code = f2.code"
                        ExecuteQuery(sQry, False, 180)
                    End If
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sQry = "CREATE TABLE " & tblName & " AS SELECT * From  " & TableName(EnumClass.spStatictics.FDRatePatternMaster) & "  where UPPER(langid) = 'EN-US' and Applicable  in (0," & pApplication & ")"

                    If Freq = 1 Then
                        sQry = sQry & " and Monthly=1"
                    ElseIf Freq = 2 Then
                        sQry = sQry & " and Quarterly=1"
                    ElseIf Freq = 3 Then
                        sQry = sQry & " and HalfYearly=1"
                    ElseIf Freq = 4 Then
                        sQry = sQry & " and Yearly=1"
                    ElseIf Freq = 5 Then
                        sQry = sQry & " and Onmaturity=1"
                    End If

                    If pIsStaff = True And pIsSrCtzn = False Then
                        sQry = sQry & " and Staff = 1 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    ElseIf pIsSrCtzn = True And pIsStaff = False Then
                        sQry = sQry & " and seniorcitizen = 1 and " & GetIsNullForSQL() & "(Staff,0)=0 "
                    ElseIf pIsStaff = True And pIsSrCtzn = True Then
                        sQry = sQry & " and ( Staff = 1 or seniorcitizen = 1 )"
                    ElseIf pIsStaff = False And pIsSrCtzn = False And getBankNature() = 11 Then
                        sQry = sQry & " and " & GetIsNullForSQL() & "(staff,0) = 0 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    End If
                    ExecuteQuery(sQry, False, 180)

                    'if langid is not en-us then update decription & langid from langid file
                    If langid.Trim.ToUpper <> "EN-US" Then
                        sQry = "update " & tblName & " f1 set (f1.descr,f1.langid) = (select f2.descr ,f2.langid from " & TableName(EnumClass.spStatictics.FDRatePatternMaster) & " f2" &
                                " where UPPER(f2.langid) = '" & langid.ToUpper & "' and f1.code = f2.code)" &
                                "  where f1.code in (select f2.code from " & TableName(EnumClass.spStatictics.FDRatePatternMaster) & " f2 where  UPPER(f2.langid) = '" & langid.ToUpper & "')"
                        ExecuteQuery(sQry, False, 180)
                    End If
                End If

            Catch ex As Exception

            End Try

            'select of the actual table content
            Dim stmpTable As String, sQuery As String, SortOrdBy As String
            stmpTable = "m.code,m.descr,m.Applicable"
            SortOrdBy = "Order by m.Code"

            sQry = "Select " & stmpTable & " From " & tblName & " m"
            sQuery = sQry & " " & SortOrdBy
            rsTable = OpenDataTable(sQuery, "", True)
            DropTableExist(tblName, True)
            Return rsTable
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetFdRatePatternFreqWise", gModuleName, True)
        End Try
    End Function
    Public Function GetNewName(ByVal StatCode As EnumClass.spStatictics, ByVal code As Integer) As DataTable

        Try
            Dim sQuery As String
            If StatCode = EnumClass.spStatictics.RejectReasonMaster Or StatCode = EnumClass.spStatictics.Designation OrElse
                StatCode = EnumClass.spStatictics.RoleOfCustomer OrElse
                StatCode = EnumClass.spStatictics.ClassificationMst OrElse StatCode = EnumClass.spStatictics.Gender OrElse
                StatCode = EnumClass.spStatictics.MaritalStatus OrElse StatCode = EnumClass.spStatictics.FateStatus OrElse
                StatCode = EnumClass.spStatictics.SocialStatus OrElse StatCode = EnumClass.spStatictics.Residency OrElse
                StatCode = EnumClass.spStatictics.Employment OrElse StatCode = EnumClass.spStatictics.EducationLevel OrElse
                StatCode = EnumClass.spStatictics.PostalCodes OrElse StatCode = EnumClass.spStatictics.LegalForm OrElse
                StatCode = EnumClass.spStatictics.BusinessStatus OrElse StatCode = EnumClass.spStatictics.IndustrySector OrElse
                StatCode = EnumClass.spStatictics.NegativeStatus OrElse StatCode = EnumClass.spStatictics.NoOfEmployees OrElse
                StatCode = EnumClass.spStatictics.TransferStatus OrElse StatCode = EnumClass.spStatictics.TypeOfContract OrElse
                StatCode = EnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = EnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                StatCode = EnumClass.spStatictics.CollateralType OrElse StatCode = EnumClass.spStatictics.NegativeStatusOfContract OrElse
                StatCode = EnumClass.spStatictics.PhaseOfContract OrElse StatCode = EnumClass.spStatictics.ContractStatus OrElse
                StatCode = EnumClass.spStatictics.CIBILRelation OrElse StatCode = EnumClass.spStatictics.CIBILCurrency OrElse
                StatCode = EnumClass.spStatictics.FundSupporter Then
                sQuery = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE  Code = " & code
            Else
                sQuery = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE UPPER(LangID) = 'EN-US'  AND Code = " & code
            End If
            GetNewName = OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNewName", gModuleName, True)
        End Try

    End Function
    Public Function GetRecordLang(ByVal StatCode As EnumClass.spStatictics, ByVal Code As Short, ByRef plang As String) As DataTable


        Try

            Dim TblName As String, sQry As String

            Select Case StatCode

                Case EnumClass.spStatictics.StateMaster, EnumClass.spStatictics.RejectReasonMaster, EnumClass.spStatictics.IBBillPayCompany,
                    EnumClass.spStatictics.IBFeesPayInstitution, EnumClass.spStatictics.IBPilgrim, EnumClass.spStatictics.IBInsuranceCompany,
                    EnumClass.spStatictics.LoanGuarantee, EnumClass.spStatictics.PatternMaster,
                    EnumClass.spStatictics.Designation, EnumClass.spStatictics.RoleOfCustomer, EnumClass.spStatictics.ClassificationMst,
                    EnumClass.spStatictics.Gender, EnumClass.spStatictics.MaritalStatus, EnumClass.spStatictics.FateStatus,
                    EnumClass.spStatictics.SocialStatus, EnumClass.spStatictics.Residency, EnumClass.spStatictics.Employment,
                    EnumClass.spStatictics.EducationLevel, EnumClass.spStatictics.PostalCodes, EnumClass.spStatictics.LegalForm,
                    EnumClass.spStatictics.BusinessStatus, EnumClass.spStatictics.IndustrySector, EnumClass.spStatictics.NegativeStatus,
                    EnumClass.spStatictics.NoOfEmployees, EnumClass.spStatictics.TransferStatus, EnumClass.spStatictics.TypeOfContract,
                    EnumClass.spStatictics.PurposeOfFinancing, EnumClass.spStatictics.TypeOfPaymentPeriod, EnumClass.spStatictics.CollateralType,
                    EnumClass.spStatictics.NegativeStatusOfContract, EnumClass.spStatictics.PhaseOfContract, EnumClass.spStatictics.ContractStatus,
                    EnumClass.spStatictics.CIBILRelation, EnumClass.spStatictics.CIBILCurrency, EnumClass.spStatictics.FundSupporter

                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " "

                Case Else

                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = 'EN-US'"

            End Select
            TblName = TableName(StatCode)
            GetRecordLang = OpenDataTable(sQry, TblName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordLang", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordEnUS(ByVal StatCode As EnumClass.spStatictics, ByVal Code As Short) As DataTable
        Try

            Dim sQry As String

            Select Case StatCode

                Case EnumClass.spStatictics.StateMaster, EnumClass.spStatictics.RejectReasonMaster, EnumClass.spStatictics.IBBillPayCompany,
                    EnumClass.spStatictics.IBFeesPayInstitution, EnumClass.spStatictics.IBPilgrim, EnumClass.spStatictics.IBInsuranceCompany,
                    EnumClass.spStatictics.LoanGuarantee, EnumClass.spStatictics.PatternMaster, EnumClass.spStatictics.IBCConditions,
                    EnumClass.spStatictics.Designation, EnumClass.spStatictics.RoleOfCustomer, EnumClass.spStatictics.ClassificationMst,
                    EnumClass.spStatictics.Gender, EnumClass.spStatictics.MaritalStatus, EnumClass.spStatictics.FateStatus,
                    EnumClass.spStatictics.SocialStatus, EnumClass.spStatictics.Residency, EnumClass.spStatictics.Employment,
                    EnumClass.spStatictics.EducationLevel, EnumClass.spStatictics.PostalCodes, EnumClass.spStatictics.LegalForm,
                    EnumClass.spStatictics.BusinessStatus, EnumClass.spStatictics.IndustrySector, EnumClass.spStatictics.NegativeStatus,
                    EnumClass.spStatictics.NoOfEmployees, EnumClass.spStatictics.TransferStatus, EnumClass.spStatictics.TypeOfContract,
                    EnumClass.spStatictics.PurposeOfFinancing, EnumClass.spStatictics.TypeOfPaymentPeriod, EnumClass.spStatictics.CollateralType,
                    EnumClass.spStatictics.NegativeStatusOfContract, EnumClass.spStatictics.PhaseOfContract, EnumClass.spStatictics.ContractStatus,
                    EnumClass.spStatictics.CIBILRelation, EnumClass.spStatictics.CIBILCurrency, EnumClass.spStatictics.FundSupporter
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " "
                Case Else
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = 'EN-US'"

            End Select
            GetRecordEnUS = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordEnUS", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordNotEnUS(ByVal StatCode As EnumClass.spStatictics, ByVal Code As Short) As DataTable
        Try

            Dim sQry As String
            Select Case StatCode
                Case EnumClass.spStatictics.StateMaster, EnumClass.spStatictics.RejectReasonMaster, EnumClass.spStatictics.IBBillPayCompany,
                    EnumClass.spStatictics.IBFeesPayInstitution, EnumClass.spStatictics.IBPilgrim, EnumClass.spStatictics.IBInsuranceCompany,
                    EnumClass.spStatictics.LoanGuarantee,
                    EnumClass.spStatictics.Designation, EnumClass.spStatictics.RoleOfCustomer, EnumClass.spStatictics.ClassificationMst,
                    EnumClass.spStatictics.Gender, EnumClass.spStatictics.MaritalStatus, EnumClass.spStatictics.FateStatus,
                    EnumClass.spStatictics.SocialStatus, EnumClass.spStatictics.Residency, EnumClass.spStatictics.Employment,
                    EnumClass.spStatictics.EducationLevel, EnumClass.spStatictics.PostalCodes, EnumClass.spStatictics.LegalForm,
                    EnumClass.spStatictics.BusinessStatus, EnumClass.spStatictics.IndustrySector, EnumClass.spStatictics.NegativeStatus,
                    EnumClass.spStatictics.NoOfEmployees, EnumClass.spStatictics.TransferStatus, EnumClass.spStatictics.TypeOfContract,
                    EnumClass.spStatictics.PurposeOfFinancing, EnumClass.spStatictics.TypeOfPaymentPeriod, EnumClass.spStatictics.CollateralType,
                    EnumClass.spStatictics.NegativeStatusOfContract, EnumClass.spStatictics.PhaseOfContract, EnumClass.spStatictics.ContractStatus,
                    EnumClass.spStatictics.CIBILRelation, EnumClass.spStatictics.CIBILCurrency, EnumClass.spStatictics.FundSupporter
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " "
                Case Else
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = 'EN-US'"
            End Select
            GetRecordNotEnUS = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordNotEnUS", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordLangid(ByVal StatCode As EnumClass.spStatictics, ByVal Code As Short, ByRef PDescr As String, ByRef pLangid As String) As DataTable
        Dim sqry As String
        Try
            If StatCode = EnumClass.spStatictics.StateMaster Then
                sqry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND " _
                + " Name = '" & Replace(PDescr, "'", "''") & "'"
            Else
                sqry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = '" _
                + pLangid.ToUpper.Replace("'", "''") & "' AND Descr = '" & Replace(PDescr, "'", "''") & "'"
            End If
            GetRecordLangid = OpenDataTable(sqry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordLangid", gModuleName, True)
        End Try
    End Function
    Public Function GetSubPurposeList(ByVal PurposeCode As Short, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(langid) Then
                langid = "en-US"
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM SubPurpose a LEFT OUTER JOIN SubPurpose b ON a.Code=b.Code AND UPPER(b.LangID)='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" INNER JOIN Purpose c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= NVL(c.StartCode,0) AND a.Code <= NVL(c.EndCode,0) ", PurposeCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            Else
                sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM SubPurpose a LEFT OUTER JOIN SubPurpose b ON a.Code=b.Code AND b.LangID='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" INNER JOIN Purpose c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= ISNULL(c.StartCode,0) AND a.Code <= ISNULL(c.EndCode,0) ", PurposeCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            End If
            GetSubPurposeList = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubPurposeList", gModuleName, True)
        End Try
    End Function
    Public Function GetSubSectorList(ByVal SectorCode As Short, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(langid) Then
                langid = "EN-US"
            End If
            langid = langid.Trim.ToUpper
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM SubSector a LEFT OUTER JOIN SubSector b ON a.Code=b.Code AND UPPER(b.LangID)='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" INNER JOIN Sector c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= NVL(c.StartCode,0) AND a.Code <= NVL(c.EndCode,0) ", SectorCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            Else
                sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM SubSector a LEFT OUTER JOIN SubSector b ON a.Code=b.Code AND b.LangID='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" INNER JOIN Sector c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= ISNULL(c.StartCode,0) AND a.Code <= ISNULL(c.EndCode,0) ", SectorCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='en-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            End If
            GetSubSectorList = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubSectorList", gModuleName, True)
        End Try
    End Function
    Public Function GetSubClientList(ByVal ClientID As Integer, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(langid) Then
                langid = "EN-US"
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM ClientSubType a LEFT OUTER JOIN ClientSubType b ON a.Code=b.Code AND UPPER(b.LangID)='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' AND a.ClientType={0} ORDER BY {1}", ClientID, IIf(OrderBy = 0, "Code", "Descr"))
            Else
                sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM ClientSubType a LEFT OUTER JOIN ClientSubType b ON a.Code=b.Code AND b.LangID='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' AND a.ClientType={0} ORDER BY {1}", ClientID, IIf(OrderBy = 0, "Code", "Descr"))
            End If
            GetSubClientList = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubClientList", gModuleName, True)
        End Try
    End Function
    Public Function GetSectorByMrtp(ByVal Mrtp As Integer, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(langid) Then
                langid = "EN-US"
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                If Mrtp = 0 Then
                    sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "'  ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                Else
                    sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "' AND nvl(a.MrtpCode,0)={0} ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                End If
            Else
                If Mrtp = 0 Then
                    sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "' ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                Else
                    sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "' AND Isnull(a.MrtpCode,0)={0} ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                End If
            End If
            GetSectorByMrtp = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSectorByMrtp", gModuleName, True)
        End Try
    End Function
    Public Function GetReferedByList(ByVal code As Short) As DataTable
        Dim strSelect As String = "", strSqlStr As String = ""
        Dim langid As String = ""
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSelect = "a.code,NVL(b.descr,a.descr) AS descr "
            Else
                strSelect = "a.code,ISNULL(b.descr,a.descr) AS descr "
            End If
            strSqlStr = "SELECT " & strSelect & " FROM Referedby a LEFT OUTER JOIN Referedby b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "' "
            strSqlStr = strSqlStr & " WHERE UPPER(a.LangID)='EN-US' "
            If code > 0 Then
                strSqlStr = strSqlStr & " and a.Code=" & CInt(code)
            End If
            strSqlStr = strSqlStr & " ORDER BY a.Code "
            GetReferedByList = OpenDataTable(strSqlStr, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetReferedByList", gModuleName, True)
        End Try
    End Function
    Public Function GetInComeTax(ByVal memberType As Short, Optional ByVal pFormType As String = "") As DataTable
        Dim strSelect As String = "", strSqlStr As String = ""
        Dim langid As String = ""
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSelect = "a.code,NVL(b.descr,a.descr) AS descr "
            Else
                strSelect = "a.code,ISNULL(b.descr,a.descr) AS descr "
            End If
            strSqlStr = "SELECT " & strSelect & " FROM incometax a LEFT OUTER JOIN incometax b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "' "
            strSqlStr = strSqlStr & " WHERE UPPER(a.LangID)='EN-US' and " & GetIsNullForSQL() & "(a.Member,0) in ("
            If memberType = 0 Then
                strSqlStr = strSqlStr & " 0) "
            Else
                strSqlStr = strSqlStr & CInt(memberType) & ",3) "
            End If
            If pFormType.Trim <> "" Then
                strSqlStr = strSqlStr & pFormType.Trim
            End If
            strSqlStr = strSqlStr & " ORDER BY a.Code "
            GetInComeTax = OpenDataTable(strSqlStr, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetInComeTax", gModuleName, True)
        End Try
    End Function
    Public Function GetSecurityNature(ByVal pBaseCode As Short) As Short
        Dim lstrSQlStr As String, lobjAccess_data As Object
        Try
            lstrSQlStr = "select min(code) as Code from securitynature where basecode = 6"
            lobjAccess_data = ExecuteScalar(lstrSQlStr, True)
            If IsNothing(lobjAccess_data) Then
                GetSecurityNature = 0
            Else
                GetSecurityNature = CShort(lobjAccess_data)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSecurityNature", gModuleName, True)
        Finally
            lobjAccess_data = Nothing
        End Try
    End Function
    Public Function getRiskLevelandPoints(ByVal intcode As Integer, ByVal EnumTableNumber As EnumClass.spStatictics, ByRef intRiskType As Integer) As Integer

        Dim strQuery As String, dt As New DataTable

        Try

            strQuery = "select " & GetIsNullForSQL() & "(RiskType,0) as  RiskType," & GetIsNullForSQL() & "(RiskScore,0) as RiskScore " &
            "from  " & TableName(EnumTableNumber) & " where code = " & intcode

            dt = OpenDataTable(strQuery, "", True)

            If dt.Rows.Count > 0 Then
                intRiskType = CInt(dt.Rows(0).Item("RiskType"))
                Return CInt(dt.Rows(0).Item("RiskScore"))
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getRiskLevelandPoints", gModuleName, True)
        End Try

    End Function
End Class
