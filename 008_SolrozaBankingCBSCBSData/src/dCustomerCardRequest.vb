' Data access for card requests held in the CustomerCardRequest table. It reads single requests,
' builds lists for authorisation and card-file generation, checks for pending requests and
' existing cards, and saves requests. Every query is built as SQL text using inherited DataCommon
' helpers: GetIsNullForSQL supplies the database's null-replacement function and
' GetDateStringForSQL formats dates. Results come back through OpenDataTable or ExecuteScalar, and
' writes go through UpdateDataTable. InsertUpdateRecord numbers new rows before saving, and
' UpdateReqRespCards saves request, response and card tables in one transaction. Every method
' rethrows any exception wrapped by LANVOVEXError with its own name and gModuleName.
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Public Class dCustomerCardRequest
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block so wrapped errors identify this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData." & "dCustomerCardRequest"
    ''' <summary>
    ''' Used as the source table for dbHelper select queries, as the key for GetNextAutoNo and as
    ''' the name given to most returned DataTables.
    ''' </summary>
    Const TableName As String = "CustomerCardRequest"

    Public Function GetRecord(ByVal pAuto As Integer) As DataTable

        Try
            ' The select comes from dbHelper for the whole table, so the result holds every column
            ' of the request; an Auto with no match gives an empty table.
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto

            Return (OpenDataTable(strSql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Finds the live request for a card: authorised, not yet linked to a response (a null
    ''' ResponseAuto counts as 0) and with Status other than 9 (null counts as 0, so it passes).
    ''' </summary>
    Public Function GetRecordForCardStatusChange(ByVal pCardNo As Decimal) As DataTable

        Try
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " where CardNumber = " & pCardNo & " and " & GetIsNullForSQL() & "(ResponseAuto,0)=0  " & _
                "and Authorised=1 and " & GetIsNullForSQL() & "(Status,0)<>9"
            Return (OpenDataTable(strSql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForCardStatusChange", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the request that a response row points back to through ResponseAuto.
    ''' </summary>
    Public Function GetRecordByResponseAuto(ByVal pRespAuto As Integer) As DataTable

        Try

            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " where ResponseAuto= " & pRespAuto

            Return (OpenDataTable(strSql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByResponseAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves inserts and edits in one UpdateDataTable call; the table is passed ByRef and new rows
    ''' come back carrying their assigned numbers.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            For Each dr As DataRow In dt.Rows
                ' Only rows in Added state get a number, so modified rows keep their existing Auto
                ' and ContractReference.
                If dr.RowState = DataRowState.Added Then
                    dr!Auto = GetNextAutoNo(TableName)
                    ' ContractReference mirrors Auto, so a new request numbered 57 gets
                    ' ContractReference 57; IsParentApplicationExist relies on this when it
                    ' matches a parent id against ContractReference.
                    dr!ContractReference = dr!Auto
                End If
            Next

            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists requests in one branch that are not yet authorised (null Authorised counts as 0). The
    ''' left join to Users keeps requests whose Operator has no matching user; Operator then shows
    ''' as null.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer, ByVal blnForNewCard As Boolean) As DataTable

        Try
            Dim sql As String = "Select C.Auto,C.CustNo,C.AcNo,C.RecordDate,C.EmbossLine1,C.EmbossLine2, " & _
                "C.ClientLimit,C.LimitCurrency, C.CardProdStatus, U.AlphaCode as Operator  From  CustomerCardRequest C Left Outer Join Users U on C.Operator=U.Code " & _
                "where " & GetIsNullForSQL() & "(C.Authorised,0) <> 1 and C.BranchCode=" & pBranchCode
            ' blnForNewCard True keeps only requests at the final production stage, and False
            ' keeps every other stage, so the two calls split the branch's pending list with no
            ' overlap except null CardProdStatus rows, which match neither.
            If blnForNewCard Then
                sql = sql & " And C.CardProdStatus=" & EnumClass.CardProdStatusEnum.cpsFinalStage
            Else
                sql = sql & " And C.CardProdStatus<>" & EnumClass.CardProdStatusEnum.cpsFinalStage
            End If
            Return (OpenDataTable(sql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Builds the wide row set for card-file generation: request, customer, names, account,
    ''' currency, branch and address columns. No return type is declared, so the DataTable comes
    ''' back as Object.
    ''' </summary>
    Public Function GetListForFileGenerate(ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, _
                                           ByVal pFromReqNo As Integer, ByVal pToReqNo As Integer, ByVal pCardCategory As Short, _
                                           Optional ByVal pFromBranch As Integer = 0, Optional ByVal pToBranch As Integer = 0, Optional ByVal pSwichType As Short = -1)

        Try
            ' BranchMaster is joined by a comma and tied to the customer in the where clause,
            ' while the other tables use explicit joins. The left joins keep a request even when
            ' its account, currency, name, city or state row is missing.
            Dim strSql As String = "Select C.CustNo,C.RecordDate,C.InstitutionNumber,CN.LastName," & _
                       "CN.FirstName,CN.FirstName as BirthName, CN.MiddleName as FatherName,CU.Name as CustName,B.Name as BranchName, C.EmbossLine1,C.EmbossLine2, " & _
                       " CU.Title, CU.Marital, CU.ResPhone1, CU.OffPhone1, CU.ResFax, CU.OffFax, " & _
                       " C.IDNumber,CU.PassportNumber,CU.LicenceNo,C.BirthPlace," & _
                       " CU.BirthDate,CU.Country,CU.ResCity, C.ClientLanguage,CU.Country as Nationality,C.EmploymentStatus, CU.BranchCode, CU.Title " & _
                       IIf(Me.DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE, "||", "+") & "' ' " & _
                        IIf(Me.DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE, "||", "+") & " CU.Name as Adr1, CU.ResAddress1 as Adr2, CU.ResAddress2 as Adr3, " & _
                       " States.Name as Adr4,CU.ResAddress3 as Adr5, CU.ResPin as PostCode," & _
                       " CU.ResCity as ClientCity, CU.EmailID,C.ServiceContactID,C.ConditionSet,C.ClientLimit,C.LimitCurrency," & _
                       " C.AcNo, C.SettlementMethod, C.ClientLevel, C.BillingLevel, C.ParentApllNumber," & _
                       " C.ContractReference, C.InstitutionAccountOfficer,C.ProviderAccountOfficer," & _
                       " C.CardNumber, C.ExpiryDate, C.Auto, Ac.BaseType,Ac.AcType, " & _
                       " C.MotherMaidenName,C.ResidentStatus,C.CompanyName,C.Occupation,C.TimeWithEmployer,C.Income,C.DateOfApplication,C.Memo,C.OtherAdr1,C.OtherAdr2,C.OtherAdr3,C.OtherAdr4,C.OtherAdr5,C.OtherPostCode,C.OtherClientCity,C.OtherEmail,cy.NumCode,cu.Sex,cu.OfficeAddress1,cu.OfficeAddress2,cu.OfficeAddress3,cu.OffCity,cu.OffPin,CU.BaseType as CustBaseType,cu.RegistrationDate as IncorpDate,cu.DateOfRegistration,cu.cellphone,cu.cellno1,c.NewCardNumber,c.NewEmbossName,c.NewExpiryDate,c.cardprodstatus,CU.AadharNumber,c.AcNo2,c.AcNo3,c.AcNo4,c.AcNo5,c.AcNo6 " & _
                       " From BranchMaster B, Customer CU Inner Join CustomerCardRequest C on CU.Code = C.CustNo " & _
                       " Left Outer Join Accounts Ac on C.AcNo=Ac.AcNo Left Outer Join Currency cy on Ac.CurrencyCode=cy.Code " & _
                       " Left Outer Join CustomerNames CN on CU.Code=CN.Code " & _
                         " Left Outer Join Cities on CU.ResCityCode=Cities.Code Left Outer Join States on Cities.state = States.code " & _
                       " where CU.BranchCode=B.Code and " & _
                           GetIsNullForSQL() & "(CU.Authorised,0) = 0 And " & _
                           GetIsNullForSQL() & "(C.Authorised,0) = 1 and " & _
                           GetIsNullForSQL() & "(C.Status,0) <> 9 " & _
                           " and C.CustNo between " & pFromCustNo & " and " & pToCustNo & _
                           " and C.RecordDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & _
                           " and C.Auto between " & pFromReqNo & " and " & pToReqNo & " and " & GetIsNullForSQL() & "(C.CardCategory,0) = " & pCardCategory & _
                           IIf(getBankNature() = 11, " ", " And C.CardProdStatus=" & EnumClass.CardProdStatusEnum.cpsFinalStage) & _
                           " And " & GetIsNullForSQL() & "(C.responseauto,0) = 0 "
            ' Branch code 9999 turns off the single-branch filter. It is then replaced by a branch
            ' range only when both optional bounds are positive; otherwise all branches are
            ' included.
            If pBranchCode <> 9999 Then
                strSql = strSql & " And C.BranchCode=" & pBranchCode
            Else
                If pFromBranch > 0 And pToBranch > 0 Then
                    strSql = strSql & " And C.BranchCode Between " & pFromBranch & " and " & pToBranch
                End If

            End If
            ' The default of -1 adds no settlement filter. A value of 1 keeps SettlementMethod 1,
            ' and any other value keeps every other method, with null counted as 0.
            If pSwichType <> -1 Then
                If pSwichType = 1 Then
                    strSql = strSql & " And C.SettlementMethod = 1"
                Else
                    strSql = strSql & " And " & GetIsNullForSQL() & "(C.SettlementMethod,0) <> 1"
                End If
            End If
            ' Ordering by Auto returns requests in the order they were numbered by
            ' InsertUpdateRecord.
            strSql = strSql & " Order By C.Auto"

            GetListForFileGenerate = OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForFileGenerate", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists authorised requests for the status-change file. It has the same customer, date,
    ''' request-number, category and branch filters as GetListForFileGenerate but a narrower column
    ''' set, and no response or settlement filter.
    ''' </summary>
    Public Function GetListForStatusChangeFile(ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, _
                                               ByVal pFromReqNo As Integer, ByVal pToReqNo As Integer, ByVal pCardCategory As Short, _
                                               Optional ByVal pFromBranch As Integer = 0, Optional ByVal pToBranch As Integer = 0) As DataTable

        Try
            Dim strSql As String = "Select C.CustNo,C.RecordDate,C.InstitutionNumber,C.ExpiryDate,C.EmbossLine1, C.CardNumber, " & _
                                    "C.NewCardNumber,C.NewExpiryDate, " & _
                                    " C.Charge,C.CardProdStatus,C.NewEmbossName," & _
                                    "CU.ResCity, CU.BranchCode, CU.ResAddress1 as Adr2, CU.ResAddress2 as Adr3  ,CU.Name as CustName,C.CustNo," & _
                                     "CU.ResAddress3 as Adr5, CU.ResPin as PostCode,C.AcNo,cu.OfficeAddress1,cu.OfficeAddress2,cu.OfficeAddress3,cu.OffCity,cu.OffPin,Ac.AcType,CU.AadharNumber " & _
                                    " From  CustomerCardRequest C Left Outer Join Accounts Ac on C.AcNo=Ac.AcNo, Customer CU " & _
                                    " where CU.Code = C.CustNo and " & GetIsNullForSQL() & "(C.Authorised,0) = 1 and " & GetIsNullForSQL() & "(C.Status,0) <> 9 " & _
                                    " and C.CustNo between " & pFromCustNo & " and " & pToCustNo & _
                                    " and C.RecordDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & _
                                    " and C.Auto between " & pFromReqNo & " and " & pToReqNo & " and " & GetIsNullForSQL() & "(C.CardCategory,0) = " & pCardCategory & " "

            ' The stage filter depends on the BankShortName app setting. Appending "" turns a
            ' missing setting into an empty string before ToUpper. One named bank keeps only
            ' single-stage requests; every other bank keeps all stages except the final one.
            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "VALVATIA" Then
                strSql = strSql & " And C.CardProdStatus=" & EnumClass.CardProdStatusEnum.cpsSingleStage
            Else
                strSql = strSql & " And C.CardProdStatus<>" & EnumClass.CardProdStatusEnum.cpsFinalStage
            End If
            ' Same branch rule as the file-generation lists: 9999 means all branches, narrowed to
            ' a range only when both optional bounds are positive.
            If pBranchCode <> 9999 Then
                strSql = strSql & " And C.BranchCode=" & pBranchCode
            Else
                If pFromBranch > 0 And pToBranch > 0 Then
                    strSql = strSql & " And C.BranchCode Between " & pFromBranch & " and " & pToBranch
                End If

            End If

            Return (OpenDataTable(strSql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForStatusChangeFile", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Reads every row of CustomerCardTables with no filter; the result is still named after the
    ''' request table.
    ''' </summary>
    Public Function GetTableFieldList() As DataTable
        Try
            Dim sql As String = "Select TableCode, TableName, Code, Description, CBSTableName, CBSFieldName, CBSTableCode" & _
                                    " From CustomerCardTables"

            Return (OpenDataTable(sql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableFieldList", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns True when a request for the card, or for the customer and account, is still in
    ''' progress. Two counts are run in turn, and the second runs only when the first finds nothing.
    ''' </summary>
    Public Function IsRequestPending(ByVal pCustNo As Integer, ByVal pAcNo As Long, ByVal pCardNo As Decimal) As Boolean

        Try
            Dim intCount As Integer
            Dim strSQL As String
            ' A positive card number takes priority; otherwise the search uses customer number
            ' plus account.
            If pCardNo > 0 Then
                ' Counts requests with CardProdStatus 100 that are either unauthorised, or
                ' authorised with Status not 9 and no response yet.
                strSQL = "Select Count(*) From CustomerCardRequest where CardNumber=" & pCardNo & " and (" & _
                         GetIsNullForSQL() & "(Authorised,0)=0 or (Authorised=1 and " & _
                         GetIsNullForSQL() & "(status,0)<>9 and " & _
                         GetIsNullForSQL() & "(ResponseAuto,0)=0)) and " & GetIsNullForSQL() & "(cardprodstatus,0) =100 "
                intCount = ExecuteScalar(strSQL, True)
                If intCount = 0 Then

                    ' Second check: an authorised request already linked to a response still
                    ' counts as pending while that response row is unauthorised.
                    strSQL = "Select Count(*) from CustomerCardRequest creq, CustomerCardResponse cresp " & _
                                " where cresp.auto=creq.ResponseAuto and creq.CardNumber=" & pCardNo & " and " & _
                                GetIsNullForSQL() & "(cresp.Authorised,0)=0"
                    intCount = ExecuteScalar(strSQL, True)
                End If
            Else
                ' The account may sit in any of the six account columns AcNo to AcNo6, so each is
                ' compared with pAcNo.
                strSQL = "Select Count(*) From CustomerCardRequest where CustNo=" & pCustNo & " and (AcNo=" & pAcNo & " or AcNo2=" & pAcNo & " or AcNo3=" & pAcNo & " or AcNo4=" & pAcNo & " or AcNo5=" & pAcNo & " or AcNo6=" & pAcNo & ") and (" & _
                         GetIsNullForSQL() & "(Authorised,0)=0 or (Authorised=1 and " & _
                         GetIsNullForSQL() & "(status,0)<>9 and " & _
                         GetIsNullForSQL() & "(ResponseAuto,0)=0)) and " & GetIsNullForSQL() & "(cardprodstatus,0) =100 "
                intCount = ExecuteScalar(strSQL, True)
                If intCount = 0 Then

                    strSQL = "Select Count(*) from CustomerCardRequest creq, CustomerCardResponse cresp " & _
                                " where cresp.auto=creq.ResponseAuto and creq.CustNo=" & pCustNo & _
                                " and (creq.AcNo=" & pAcNo & " or creq.AcNo2=" & pAcNo & " or creq.AcNo3=" & pAcNo & " or creq.AcNo4=" & pAcNo & " or creq.AcNo5=" & pAcNo & " or creq.AcNo6=" & pAcNo & ")  and " & _
                                GetIsNullForSQL() & "(cresp.Authorised,0)=0"
                    intCount = ExecuteScalar(strSQL, True)
                End If
            End If
            ' intCount holds whichever count ran last, which is the response check when the first
            ' count was zero.
            Return IIf(intCount > 0, True, False)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRequestPending", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks for an unauthorised request on the card whose CardProdStatus is null or not 100. When
    ''' one exists, its status is passed back through the ByRef argument, with null read as 0.
    ''' </summary>
    Public Function IsStatusChangeRequestPending(ByVal pCardNumber As Decimal, Optional ByRef pRefCardProdStatus As Short = 0) As Boolean

        Try

            Dim strSql As String = "Select " & GetIsNullForSQL() & "(CardProdStatus,0) from CustomerCardRequest" & _
                        " where " & GetIsNullForSQL() & "(Authorised,0) <> 1 and " & _
                        "CardNumber=" & pCardNumber & _
                        " and (cardprodstatus is null or cardprodstatus<>100)"
            Dim dt As DataTable = OpenDataTable(strSql, "", True)
            If dt.Rows.Count = 0 Then
                Return False
            Else
                ' Only the first row's value is passed back; the query has no ORDER BY, so with
                ' several matches the row chosen is up to the database.
                pRefCardProdStatus = dt.Rows(0).Item(0)
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsStatusChangeRequestPending", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Reads a card number from CustomerCards, skipping cards whose CardProdStatus is 2, 3 or 4.
    ''' When nothing is found, the function ends without Return and so yields 0.
    ''' </summary>
    Public Function GetExistingCardNumber(ByVal pCustNo As Integer, ByVal pAcNo As Long, ByVal pCardNo As Decimal) As Decimal

        Try

            Dim strSQL As String
            strSQL = "Select CardNumber From CustomerCards where CardProdStatus not in (2,3,4)"
            ' The filter depends on which arguments are positive. If all three are positive, card,
            ' customer and account must all match. If only the card is positive, the card alone
            ' decides; for example, customer 0, account 5, card 7 matches on card 7 only. If the
            ' card is not positive, customer and account are used.
            If pCustNo > 0 And pAcNo > 0 And pCardNo > 0 Then
                strSQL = strSQL & " and CardNumber=" & pCardNo & " and custno=" & pCustNo & " and AcNo=" & pAcNo
            ElseIf pCardNo > 0 Then
                strSQL = strSQL & " and CardNumber=" & pCardNo
            Else
                strSQL = strSQL & " and custno=" & pCustNo & " and AcNo=" & pAcNo
            End If
            Dim objResult As Object = ExecuteScalar(strSQL, True)
            ' ExecuteScalar returns the first column of the first row; both Nothing and DBNull are
            ' treated as not found.
            If Not objResult Is Nothing AndAlso Not IsDBNull(objResult) Then Return objResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExistingCardNumber", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' A primary card is taken as one with no parent application (ParentApllNumber null or 0). Max
    ''' picks the highest such card number among cards not in status 2, 3 or 4, and a customer with
    ''' none gets 0.
    ''' </summary>
    Public Function GetExistingPrimaryCardNumberForCustomer(ByVal pCustNo As Integer) As Decimal

        Try

            Dim strSQL As String
            strSQL = "Select max(CardNumber) From CustomerCards where custno=" & pCustNo & "  and (ParentApllNumber is null or ParentApllNumber=0) " & _
                   " and CardProdStatus not in (2,3,4)"

            Dim objResult As Object = ExecuteScalar(strSQL, True)
            If Not objResult Is Nothing AndAlso Not IsDBNull(objResult) Then Return objResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExistingPrimaryCardNumberForCustomer", gModuleName, True)
        End Try
    End Function


    Public Function IsParentApplicationExist(ByVal pParentAppId As Long) As Boolean

        Try
            Dim intCount As Integer
            ' pParentAppId is compared as quoted text with ContractReference, which
            ' InsertUpdateRecord fills with the request's Auto number. Only requests at the final
            ' production stage count.
            Dim strSQL As String = "Select Count(*) From CustomerCardRequest where ContractReference='" & pParentAppId & "' and CardProdStatus = " & EnumClass.CardProdStatusEnum.cpsFinalStage
            intCount = ExecuteScalar(strSQL, True)

            If Not IsDBNull(intCount) And intCount > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsParentApplicationExist", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Matches only the primary AcNo column, unlike IsRequestPending, which also checks AcNo2 to
    ''' AcNo6. Columns come from dbHelper with the alias C.
    ''' </summary>
    Public Function GetListByAcNo(ByVal pAcNo As Long) As DataTable

        Try
            Dim strSql As String = "Select " & dbHelper.GetFieldNames(TableName, "C") & " From CustomerCardRequest C " & _
                     " where c.AcNo=" & pAcNo
            Return (OpenDataTable(strSql, "", True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcNo", gModuleName, True)
        End Try
    End Function

    
    ''' <summary>
    ''' Takes the last seven digits of each CardNumber, read as text, and returns the highest plus
    ''' one. For example, a highest card ending 0000123 gives 124. With no rows, max is null, the
    ''' concatenation with "" gives an empty string, Val reads 0, and the result is 1.
    ''' </summary>
    Public Function GetNextCardNumber() As Decimal
        Try
            Dim objResult As Object = ExecuteScalar("select max(cast(right(cast(CardNumber as varchar),7) as int)) from customercardrequest", True)
            Return Val(objResult & "") + 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCardNumber", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same filters as GetListForFileGenerate, except there is no customer-authorised condition and
    ''' no settlement filter, and the final-stage filter always applies. It returns only the
    ''' request's own columns, and the inner join to Customer keeps just requests whose customer
    ''' exists.
    ''' </summary>
    Public Function GetListAllFieldsFileGenerate(ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, _
                                          ByVal pFromReqNo As Integer, ByVal pToReqNo As Integer, ByVal pCardCategory As Short, _
                                          Optional ByVal pFromBranch As Integer = 0, Optional ByVal pToBranch As Integer = 0)

        Try
            Dim strSql As String = "Select " & dbHelper.GetFieldNames(TableName, "C") & " From Customer CU Inner Join CustomerCardRequest C on CU.Code = C.CustNo  Left Outer Join Accounts Ac on C.AcNo=Ac.AcNo Left Outer Join CustomerNames CN on CU.Code=CN.Code  Left Outer Join Cities on CU.ResCityCode=Cities.Code Left Outer Join States on Cities.state = States.code  where " & GetIsNullForSQL() & "(C.Authorised,0) = 1 and " & GetIsNullForSQL() & "(C.Status,0) <> 9 " & _
                                   " and C.CustNo between " & pFromCustNo & " and " & pToCustNo & _
                                   " and C.RecordDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & _
                                   " and C.Auto between " & pFromReqNo & " and " & pToReqNo & " and " & GetIsNullForSQL() & "(C.CardCategory,0) = " & pCardCategory & _
                                   " And C.CardProdStatus=" & EnumClass.CardProdStatusEnum.cpsFinalStage & _
                                   " And " & GetIsNullForSQL() & "(C.responseauto,0) = 0 "
            
            ' Branch selection follows the same 9999 rule as the other file lists.
            If pBranchCode <> 9999 Then
                strSql = strSql & " And C.BranchCode=" & pBranchCode
            Else
                If pFromBranch > 0 And pToBranch > 0 Then
                    strSql = strSql & " And C.BranchCode Between " & pFromBranch & " and " & pToBranch
                End If

            End If
            
            strSql = strSql & " Order By C.Auto"

            GetListAllFieldsFileGenerate = OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAllFieldsFileGenerate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves the request, response and card tables in one transaction, in that order, so either all
    ''' three are written or, on error, the transaction is rolled back.
    ''' </summary>
    Public Function UpdateReqRespCards(ByRef dtRequest As DataTable, ByRef dtResp As DataTable, ByRef dtCards As DataTable) As Boolean

        Dim blnError As Boolean
        Dim cnDBCS As Common.DbConnection
        Dim trB As Common.DbTransaction

        Try
            cnDBCS = cnOpenSP()
            ' If the connection did not open, the method returns False and nothing is written.
            If cnDBCS.State <> ConnectionState.Open Then Return False
            trB = cnDBCS.BeginTransaction
            ' blnError is set only after BeginTransaction succeeds, so a failure while opening the
            ' connection skips the rollback attempt.
            blnError = True

            UpdateDataTable(dtRequest, True, cnDBCS, trB)
            UpdateDataTable(dtResp, True, cnDBCS, trB)
            UpdateDataTable(dtCards, True, cnDBCS, trB)
            trB.Commit()
            ' Cleared after commit, so a later failure does not try to roll back a committed
            ' transaction.
            blnError = False
            Return True

        Catch ex As Exception
            If blnError Then
                Try
                    ' Any error from Rollback is swallowed so that the original exception is the
                    ' one rethrown.
                    trB.Rollback()
                Catch eR As Exception
                End Try
            End If
            Throw LANVOVEXError(ex, "UpdateReqRespCards", gModuleName, True)
        Finally
            ' The connection is closed on every path, including the early False return and a
            ' rethrown error.
            If Not IsNothing(cnDBCS) AndAlso cnDBCS.State = ConnectionState.Open Then
                cnDBCS.Close()
            End If

            cnDBCS = Nothing
            trB = Nothing
        End Try

    End Function

End Class
