' Builds the row sets behind the banking pick lists and lookups: tokens, clearing and constituent
' banks, branches, users, customers, credit lines, GL accounts, pay orders, vaults, inter-branch
' entries and a long tail of small masters. Each public function concatenates its filters into SQL
' text and hands it to the inherited OpenDataTable or ExecuteScalar, then returns a DataTable or a
' single description string. Base-class helpers supply the provider-specific pieces:
' GetIsNullForSQL for the null-replacement function, GetDateStringForSQL for quoted dates and
' GetTrnMonthTableName for monthly transaction tables. Only a few methods chain. The AcNo
' credit-line variants resolve a customer and then call the CustNo variants, GetScheduleType feeds
' GetSchType, and GetRegionDateXML wraps GetRegionDateList.
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions
Imports System.Globalization
Imports System.Threading

''' <summary>
''' Supplies lookup tables for selection screens. Every method assembles one SQL string and runs it
''' through the inherited OpenDataTable or ExecuteScalar. Where the dialects differ, the text
''' branches on DBType. The Oracle text uses nvl, || and substr with plain aliases; the other uses
''' isnull, + and right with double-quoted aliases containing spaces. A caller reading columns by
''' name therefore sees different names on each database. Two failure styles coexist: some methods
''' log through LANVOVEXError and return an empty table or Nothing, while others throw LANVOVEXError's
''' result.
''' </summary>
Public Class dPickList
    Inherits DataCommon
    ''' <summary>
    ''' Module name passed to every LANVOVEXError call so that logged errors point back to this class.
    ''' </summary>
    Const gModuleName As String = "dPickList"


    ''' <summary>
    ''' Runs caller-supplied SQL text unchanged. Unlike most list methods, it returns Nothing
    ''' instead of an empty table when the query fails, after logging under the label GetRecord.
    ''' Callers must test the result for Nothing before reading Rows.
    ''' </summary>
    Public Function GetData(ByVal sQuery As String) As DataTable
        Try
            'do query in picklist and return datatable
            GetData = OpenDataTable(sQuery)
        Catch ex As Exception
            LANVOVEXError(ex, "GetRecord", gModuleName)
            GetData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the tokens of one branch whose Status is exactly 0. A row with a null Status fails the
    ''' equality and is left out, which is where this differs from GetAllTokenList. The table is
    ''' created before the Try, so a failed query returns it empty after logging.
    ''' </summary>
    Public Function GetTokenList(ByVal BranchID As Integer) As DataTable
        Dim dt As DataTable = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select tokenNo,description " & _
            " from tokenmaster where Status = 0 and branchcode=" & BranchID

            OpenDataTable(sQuery, dt)

        Catch ex As Exception
            LANVOVEXError(ex, "GetTokenList", gModuleName)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Wider token list for a branch: every token whose Status, with null read as 0, is anything
    ''' but 9. For example, Status null, 0 or 3 is returned and Status 9 is not. Errors are logged
    ''' under the GetTokenList label, and the empty table from entry is returned.
    ''' </summary>
    Public Function GetAllTokenList(ByVal BranchID As Integer) As DataTable
        Dim dt As DataTable = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select tokenNo,description " & _
            " from tokenmaster where " & GetIsNullForSQL() & "(Status,0) <> 9 and branchcode=" & BranchID
            OpenDataTable(sQuery, dt)

        Catch ex As Exception
            LANVOVEXError(ex, "GetTokenList", gModuleName)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Joins the daily transactions to the token master on token number and branch. It lists tokens
    ''' attached to authorised entries with cashierauto 0, denominationflag 0, status 0 or null, and
    ''' a type other than 18. No distinct is applied, so a token repeats once per qualifying
    ''' transaction row. Assigning a new table to the function name first means a logged failure
    ''' leaves the caller an empty table rather than Nothing.
    ''' </summary>
    Public Function GetTokenForCashWithDrawal(ByVal BranchID As Integer) As DataTable
        GetTokenForCashWithDrawal = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select tokenid,b.description" & _
                     " from dailytransactions a,tokenmaster b" & _
                     " where cashierauto=0 and denominationflag=0 and type <>18 and " & GetIsNullForSQL() & "(a.status,0)=0 and authorised=1 and a.branchcode=" & BranchID & _
                     "and tokenid is not null and  a.tokenid=b.TokenNo and a.branchcode=b.branchcode"
            OpenDataTable(sQuery, GetTokenForCashWithDrawal)

        Catch ex As Exception
            LANVOVEXError(ex, "GetTokenForCashWithDrawal", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same join and filters as GetTokenForCashWithDrawal, but restricted to type 18 entries. It
    ''' selects distinct rows, so a token shared by several type 18 transactions appears once.
    ''' </summary>
    Public Function GetTokenForMultipleCashWithDrawal(ByVal BranchID As Integer) As DataTable
        GetTokenForMultipleCashWithDrawal = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select distinct tokenid,b.description" & _
                     " from dailytransactions a,tokenmaster b" & _
                     " where cashierauto=0 and denominationflag=0 and type = 18 and " & GetIsNullForSQL() & "(a.status,0)=0 and authorised=1 and a.branchcode=" & BranchID & _
                     "and tokenid is not null and  a.tokenid=b.TokenNo and a.branchcode=b.branchcode"
            OpenDataTable(sQuery, GetTokenForMultipleCashWithDrawal)

        Catch ex As Exception
            LANVOVEXError(ex, "GetTokenForMultipleCashWithDrawal", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Clearing banks of one city as code and name pairs. The integer city code is placed directly
    ''' into the text, so it needs no quoting, and an unknown city simply yields zero rows.
    ''' </summary>
    Public Function GetClearingBankList(ByVal CityCode As Integer) As DataTable
        GetClearingBankList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select code,name from  clearingbanks where CityCode=" & CityCode
            OpenDataTable(sQuery, GetClearingBankList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetClearingBankList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Clearing branches for a bank within one city. Both the bank code and the city code must
    ''' match, so the same bank code in another city contributes nothing.
    ''' </summary>
    Public Function GetClearingBranchList(ByVal Bankcode As Integer, ByVal CityCode As Integer) As DataTable
        GetClearingBranchList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select code,name from ClearingBranches where Bankcode = " & Bankcode & " And CityCode=" & CityCode

            OpenDataTable(sQuery, GetClearingBranchList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetClearingBranchList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Unfiltered list of constituent banks. This overload and the one taking pIsMASIMAS share a
    ''' name, so callers choose between them by passing the flag or leaving it out.
    ''' </summary>
    Public Function GetConstituentBankList() As DataTable
        GetConstituentBankList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select BankCode,Name from ConstituentBank"
            OpenDataTable(sQuery, GetConstituentBankList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetConstituentBankList", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Chooses the filter from the flag. With 0, the query keeps rows whose IsMas is 0 or null,
    ''' because null is first replaced by 0. With any other value it needs an exact IsMas match, so
    ''' rows with a null IsMas never appear; for example, 1 returns only IsMas = 1 banks.
    ''' </summary>
    Public Function GetConstituentBankList(ByVal pIsMASIMAS As Int16) As DataTable
        GetConstituentBankList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If pIsMASIMAS = 0 Then
                sQuery = "Select BankCode,Name from ConstituentBank where " & GetIsNullForSQL() & "(IsMas,0) = 0 "
            Else
                sQuery = "Select BankCode,Name from ConstituentBank where IsMas = " & pIsMASIMAS
            End If

            OpenDataTable(sQuery, GetConstituentBankList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetConstituentBankList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns banks whose AcNo, with null read as 0, equals the argument. Passing 0 therefore also
    ''' returns banks with no account number recorded.
    ''' </summary>
    Public Function GetConstituentBankListWithAcNo(ByVal AcNo As Long) As DataTable
        GetConstituentBankListWithAcNo = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select BankCode,Name from ConstituentBank WHERE " & GetIsNullForSQL() & "(AcNo,0)=" & AcNo
            OpenDataTable(sQuery, GetConstituentBankListWithAcNo)
        Catch ex As Exception
            LANVOVEXError(ex, "GetConstituentBankListWithAcNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Branches of one constituent bank, keyed by the parent's CBCode. A code with no branches
    ''' yields an empty table, not an error.
    ''' </summary>
    Public Function GetConstituentBranchList(ByVal CBCode As Integer) As DataTable
        GetConstituentBranchList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select CBrCode,Name from ConstituentBranch where CBCode=" & CBCode
            OpenDataTable(sQuery, GetConstituentBranchList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetConstituentBranchList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The optional bounds select one of three query shapes. With both at 0 there is no where
    ''' clause and every branch returns. With only fromBrCode set, say 5, the query becomes where
    ''' code = 5. With both set, say 5 and 9, it becomes an inclusive between 5 and 9. A toBrCode
    ''' alone, such as 0 and 9, adds no filter at all. Because between needs the lower bound first,
    ''' 9 and 5 matches nothing.
    ''' </summary>
    Public Function GetBranchList(Optional ByVal fromBrCode As Integer = 0, Optional ByVal toBrCode As Integer = 0) As DataTable
        GetBranchList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select code,Name from BranchMaster"
            If fromBrCode <> 0 AndAlso toBrCode = 0 Then
                sQuery = sQuery & " where code = " & fromBrCode
            End If
            If fromBrCode <> 0 AndAlso toBrCode <> 0 Then
                sQuery = sQuery & " where code between " & fromBrCode & " and " & toBrCode
            End If

            OpenDataTable(sQuery, GetBranchList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetBranchList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Produces the schedule type codes for a remittance type. If the bank parameter
    ''' IsScheduleAsperMaster is 1, the master-table answer from dRemitParameters is returned
    ''' directly. Otherwise the remittance parameters for RmType and AcNo are read. CreditSchNo is
    ''' taken when intCRDR is 1 and DebitSchNo for any other value, and GetSchType splits the string
    ''' into one row per two-character code. If no parameter row exists, the table from GetRecord is
    ''' passed back unchanged, with its own columns.
    ''' </summary>
    Public Function GetScheduleType(ByVal RmType As Integer, ByVal AcNo As Double, ByVal intCRDR As Integer) As DataTable
        GetScheduleType = New DataTable
        Dim dRem As New dRemitParameters

        Dim dPrm As dBankParameters
        Try
            dPrm = New dBankParameters
            ' Reading this flag creates a dBankParameters instance on each call. The early Return
            ' still runs the Finally block, which clears both references.
            If dPrm.IsScheduleAsperMaster = 1 Then
                Return dRem.GetRecordScheduletypeMst(RmType, intCRDR)
            End If

            ' The function's own result variable is reused as scratch space. It first holds the
            ' parameter row and is then replaced by the split codes. A Nothing from GetRecord
            ' skips both checks and reaches the caller as Nothing.
            GetScheduleType = dRem.GetRecord(RmType, AcNo)
            dRem = Nothing
            If GetScheduleType IsNot Nothing Then
                If GetScheduleType.Rows.Count > 0 Then
                    If intCRDR = 1 Then
                        GetScheduleType = GetSchType(GetScheduleType.Rows(0)("CreditSchNo").ToString)
                    Else
                        GetScheduleType = GetSchType(GetScheduleType.Rows(0)("DebitSchNo").ToString)
                    End If
                End If
            End If

        Catch ex As Exception
            ' After logging, the caller receives whatever the result variable held when the error
            ' happened. That is the empty table from entry, or the parameter table if the failure
            ' came after GetRecord.
            LANVOVEXError(ex, "GetScheduleType", gModuleName)
        Finally
            dPrm = Nothing
            dRem = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Always asks dRemitParameters for the master-based schedule list, without the bank parameter
    ''' check that GetScheduleType makes. An exception is logged and the function then ends with no
    ''' value assigned, so the caller receives Nothing.
    ''' </summary>
    Public Function GetScheduleTypeAsPerMst(ByVal RmType As Integer, ByVal intCRDR As Integer) As DataTable
        Dim dRem As New dRemitParameters

        Try
            Return dRem.GetRecordScheduletypeMst(RmType, intCRDR)
        Catch ex As Exception
            LANVOVEXError(ex, "GetScheduleTypeAsPerMst", gModuleName)
        Finally
            dRem = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Splits a packed schedule string into two-character pieces, one row each, in a single column
    ''' named Schedule Type. For the text AABBCC, the loop visits positions 1, 3 and 5 and adds AA,
    ''' BB and CC. An odd length leaves a final one-character row, because Mid returns whatever
    ''' remains. An empty string produces a table with the column but no rows.
    ''' </summary>
    Private Function GetSchType(ByVal strSchTyp As String) As DataTable
        Dim dt As New DataTable
        Dim r As DataRow

        dt.Columns.Add(New DataColumn("Schedule Type"))
        For i As Integer = 1 To Len(strSchTyp) Step 2
            r = dt.NewRow
            r(0) = Mid(strSchTyp, i, 2)
            dt.Rows.Add(r)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Users of a branch who are authorised, whose indicator is not 99, and who are not disabled; a
    ''' null disabled flag counts as enabled. AlphaCode is aliased to Name so a pick screen can show
    ''' it beside the numeric code.
    ''' </summary>
    Public Function GetAuthoList(ByVal BranchCode As Integer) As DataTable
        GetAuthoList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select code ,AlphaCode as Name from Users where authorised=1 and indicator<>99  and (disabled is null or disabled=0) and branchcode=" & BranchCode
            OpenDataTable(sQuery, GetAuthoList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetAuthoList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Oracle returns the columns as BankName and BranchName, and the other provider returns Bank
    ''' Name and Branch Name. Any caller reading them by name must handle both spellings. Errors are
    ''' logged under the GetAuthoList label.
    ''' </summary>
    Public Function GetBankList() As DataTable
        GetBankList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "Select code ,BankName as BankName,BranchName as BranchName from BankMaster"
            Else
                sQuery = "Select code ,BankName as ""Bank Name"",BranchName as ""Branch Name"" from BankMaster"
            End If
            OpenDataTable(sQuery, GetBankList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetAuthoList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Customers whose minor flag is not 1. A null minor value fails the comparison, so such
    ''' customers are left out as well.
    ''' </summary>
    Public Function GetCustomerList() As DataTable
        GetCustomerList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select Code,Name from Customer where minor <> 1"
            OpenDataTable(sQuery, GetCustomerList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCustomerList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Customer pick list with a readable type. The CASE maps five BaseTypeEnum values to labels,
    ''' and enum members enter the SQL as their numeric values. Any other base type has no ELSE
    ''' branch and shows a null CustomerType. Only rows with authorised = 0 whose status, with null
    ''' read as 0, is not 9 are listed.
    ''' </summary>
    Public Function GetCustomerPickList() As DataTable
        GetCustomerPickList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle's || treats a null title as empty, so the name still appears, with a
                ' leading space. In the other branch, + concatenates, and under the usual
                ' null-concatenation setting a null title makes the whole name null.
                sQuery = " select Code,title || ' ' || Name as name," & _
                         "case when basetype = " & BaseTypeEnum.IndividualCC & " then 'Individual' " & _
                         "  when basetype = " & BaseTypeEnum.NRICC & " then 'NRI' " & _
                         " when basetype = " & BaseTypeEnum.TrustCC & " then 'Trust' " & _
                         "  when basetype = " & BaseTypeEnum.CorporateHouseCC & " then 'Corporate House' " & _
                         " when basetype = " & BaseTypeEnum.HighNetworthIndCC & " then 'High Networth Individual'   " & _
                         "end as CustomerType from Customer where nvl(status,0) <> 9 and authorised = 0 "
            Else
                sQuery = " select Code,title + ' ' + Name as name," & _
                         "case when basetype = " & BaseTypeEnum.IndividualCC & " then 'Individual' " & _
                         "  when basetype = " & BaseTypeEnum.NRICC & " then 'NRI' " & _
                         " when basetype = " & BaseTypeEnum.TrustCC & " then 'Trust' " & _
                         "  when basetype = " & BaseTypeEnum.CorporateHouseCC & " then 'Corporate House' " & _
                         " when basetype = " & BaseTypeEnum.HighNetworthIndCC & " then 'High Networth Individual'   " & _
                         "end as CustomerType from Customer where isnull(status,0) <> 9 and authorised = 0 "
            End If
            OpenDataTable(sQuery, GetCustomerPickList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCustomerList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Bank credit lines that still have headroom. AvailableAmount is Amount minus UsedAmount, with
    ''' a null used amount read as 0, and only lines above 0 are listed, lowest Auto first. For
    ''' example, Amount 1000 with UsedAmount null gives 1000 and is shown; Amount 1000 with
    ''' UsedAmount 1000 gives 0 and is dropped. The purpose, scheme and industry bounds come back
    ''' with nulls turned to 0. Failures are logged with an empty method label.
    ''' </summary>
    Public Function GetBankCrLine() As DataTable
        GetBankCrLine = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "select auto as BankCreditLineNo,title,StartDate,EndDate," & _
                      "Amount -nvl(UsedAmount,0) as AvailableAmount, Remarks as Description," & _
                      "nvl(Purpose1From,0)as Purpose1From,nvl(Purpose2From,0)as Purpose2From,nvl(Purpose3From,0) as Purpose3From," & _
                      "nvl(Purpose1To,0) as Purpose1To,nvl(Purpose2To,0) as Purpose2To,nvl(Purpose3To,0) as Purpose3To," & _
                      " nvl(Scheme1From,0)as Scheme1From,nvl(Scheme2From,0)as Scheme2From,nvl(Scheme3From,0)as Scheme3From," & _
                      "nvl(Scheme1To,0)as Scheme1To,nvl(Scheme2To,0)as Scheme2To,nvl(Scheme3To,0)as Scheme3To," & _
                      " nvl(Industry1From,0)as Industry1From,nvl(Industry2From,0)as Industry2From,nvl(Industry3From,0)as Industry3From," & _
                      "nvl(Industry1To,0)as Industry1To,nvl(Industry2To,0)as Industry2To,nvl(Industry3To,0)as Industry3To,currencyCode" & _
                      " from BankCreditLine" & _
                      " where (Amount -nvl(UsedAmount,0))  > 0 order by Auto asc"
            Else
                sQuery = "select auto as BankCreditLineNo,title,StartDate,EndDate," & _
                     "Amount -isNull(UsedAmount,0) as AvailableAmount, Remarks as Description," & _
                     "isNull(Purpose1From,0)as Purpose1From,isNull(Purpose2From,0)as Purpose2From,isNull(Purpose3From,0) as Purpose3From," & _
                     "isNull(Purpose1To,0) as Purpose1To,isNull(Purpose2To,0) as Purpose2To,isNull(Purpose3To,0) as Purpose3To," & _
                     " isNull(Scheme1From,0)as Scheme1From,isNull(Scheme2From,0)as Scheme2From,isNull(Scheme3From,0)as Scheme3From," & _
                     "isnULL(Scheme1To,0)as Scheme1To,isNull(Scheme2To,0)as Scheme2To,isNull(Scheme3To,0)as Scheme3To," & _
                     " isNull(Industry1From,0)as Industry1From,isNull(Industry2From,0)as Industry2From,isNull(Industry3From,0)as Industry3From," & _
                     "isNull(Industry1To,0)as Industry1To,isNull(Industry2To,0)as Industry2To,isNull(Industry3To,0)as Industry3To,currencyCode" & _
                     " from BankCreditLine" & _
                     " where (Amount -isNull(UsedAmount,0))  > 0 order by Auto asc"
            End If
            OpenDataTable(sQuery, GetBankCrLine)
        Catch ex As Exception
            LANVOVEXError(ex, "", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Union of three purpose code ranges read from the customer's credit line row. Each bound
    ''' comes from a scalar subquery on CustNo and CrLineNo, so that pair must match at most one
    ''' row. A null or missing bound makes its comparison unknown, and that range adds nothing.
    ''' UNION also removes duplicates, so with ranges 1 to 5 and 3 to 8, each code from 1 to 8
    ''' appears once.
    ''' </summary>
    Public Function GetCustomerPurposeList(ByVal pCustId As Long, ByVal pCrLineNo As Long) As DataTable
        GetCustomerPurposeList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select code,Descr from Purpose where code >=(select Purpose1From From customercreditline where CustNo= " & pCustId & " and CrLineNo = " & pCrLineNo & ") and code  <=(select Purpose1To From customercreditline where CustNo= " & pCustId & " and CrLineNo = " & pCrLineNo & ") Union " & _
                     " select code,Descr from Purpose where code >=(select Purpose2From From customercreditline where CustNo= " & pCustId & " and CrLineNo = " & pCrLineNo & ") and code  <=(select Purpose2To From customercreditline where CustNo= " & pCustId & " and CrLineNo = " & pCrLineNo & ") Union " & _
                     " select code,Descr from Purpose where code >=(select Purpose3From From customercreditline where CustNo= " & pCustId & " and CrLineNo = " & pCrLineNo & ") and code  <=(select Purpose3To From customercreditline where CustNo= " & pCustId & " and CrLineNo = " & pCrLineNo & ")"

            OpenDataTable(sQuery, GetCustomerPurposeList)
        Catch ex As Exception
            LANVOVEXError(ex, "", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same three-range union as GetCustomerPurposeList, but the bounds come from the bank credit
    ''' line whose Auto is 1, whatever other lines exist. If that row is absent, every range is
    ''' empty and the table has no rows.
    ''' </summary>
    Public Function GetPurposeList() As DataTable
        GetPurposeList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select code,Descr from Purpose where code >=(select Purpose1From From BankCreditLine   where Auto= 1) and code  <=(select Purpose1To From BankCreditLine  where Auto= 1) Union " & _
                     " select code,Descr from Purpose where code >=(select Purpose2From From BankCreditLine   where Auto= 1) and code  <=(select Purpose2To From BankCreditLine   where Auto= 1) Union " & _
                     " select code,Descr from Purpose where code >=(select Purpose3From From BankCreditLine  where Auto= 1) and code  <=(select Purpose3To From BankCreditLine   where Auto= 1)"
            OpenDataTable(sQuery, GetPurposeList)
        Catch ex As Exception
            LANVOVEXError(ex, "", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Industry codes that fall in any of the three Industry ranges of bank credit line Auto 1. The
    ''' logic matches GetPurposeList, applied to the Industry bound columns.
    ''' </summary>
    Public Function GetIndustryList() As DataTable
        GetIndustryList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select code,Descr from Industry where code >=(select Industry1From From BankCreditLine  where Auto= 1) and code <=(select Industry1To From BankCreditLine  where Auto= 1) Union " & _
                     " select code,Descr from Industry where code >=(select Industry2From From BankCreditLine  where Auto= 1) and code  <=(select Industry2To From BankCreditLine  where Auto= 1) Union " & _
                     " select code,Descr from Industry where code >=(select Industry3From From BankCreditLine  where Auto= 1) and code  <=(select Industry3To From BankCreditLine  where Auto= 1)"
            OpenDataTable(sQuery, GetIndustryList)
        Catch ex As Exception
            LANVOVEXError(ex, "", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Scheme codes that fall in any of the three Scheme ranges of bank credit line Auto 1, built
    ''' the same way as GetPurposeList and GetIndustryList.
    ''' </summary>
    Public Function GetSchemeList() As DataTable
        GetSchemeList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select code,Descr from Scheme where code >=(select Scheme1From From BankCreditLine  where Auto= 1) and code  <=(select Scheme1To From BankCreditLine  where Auto= 1) Union " & _
                     " select code,Descr from Scheme where code >=(select Scheme2From From BankCreditLine  where Auto= 1) and code  <=(select Scheme2To From BankCreditLine  where Auto= 1) Union " & _
                     " select code,Descr from Scheme where code >=(select Scheme3From From BankCreditLine  where Auto= 1) and code  <=(select Scheme3To From BankCreditLine  where Auto= 1)"
            OpenDataTable(sQuery, GetSchemeList)
        Catch ex As Exception
            LANVOVEXError(ex, "", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Deposits of one account that are not in status 9. A null receipt number is replaced by an
    ''' empty string, so the ReceiptNumber column never carries null to the screen.
    ''' </summary>
    Public Function GetDepositePickList(ByVal AcNo As Double) As DataTable
        GetDepositePickList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select DepositNumber,DepositAmount," & GetIsNullForSQL() & "(receiptNumber,'') as ReceiptNumber from  DepositMaster where " & GetIsNullForSQL() & "(status,0) <> 9 and AcNo = " & AcNo
            OpenDataTable(sQuery, GetDepositePickList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetDepositePickList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Cheque numbers recorded for one account. There is no status filter, so every stored row for
    ''' the account appears. Errors are logged under the GetDepositePickList label.
    ''' </summary>
    Public Function GetChequeBook(ByVal AcNo As Double) As DataTable
        GetChequeBook = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select  ChequeNumber from chequeBook where Acno = " & AcNo & ""
            OpenDataTable(sQuery, GetChequeBook)
        Catch ex As Exception
            LANVOVEXError(ex, "GetDepositePickList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' All third-party products with code, short name and description columns, with no filter or
    ''' ordering. Errors are logged under the GetDepositePickList label.
    ''' </summary>
    Public Function GetThirdPartyProductList() As DataTable
        GetThirdPartyProductList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select Code,ShortName,Descriptioin from ThirdPartyProductMaster"
            OpenDataTable(sQuery, GetThirdPartyProductList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetDepositePickList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Transport masters not in status 9. Only the alias of the name column differs between
    ''' providers: TransportName on Oracle and Transport Name elsewhere.
    ''' </summary>
    Public Function GetTransportMaterList() As DataTable
        GetTransportMaterList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT Code,TransportName AS TransportName FROM TransportMaster " & _
                         "WHERE  " & GetIsNullForSQL() & "(Status,0) <> 9"
            Else
                sQuery = "SELECT Code,TransportName AS ""Transport Name"" FROM TransportMaster " & _
                         "WHERE  " & GetIsNullForSQL() & "(Status,0) <> 9"
            End If

            OpenDataTable(sQuery, GetTransportMaterList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetTransportMaterList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Security credit line numbers of one customer with Authorised 0 and status, null read as 0,
    ''' other than 9. They are sorted so the pick list reads in ascending line order.
    ''' </summary>
    Public Function GetCustomerSecurityLineList(ByVal CustNo As Long) As DataTable
        GetCustomerSecurityLineList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT SecurityCrLineNo FROM CustomerSecurityMaster " & _
                     "WHERE Authorised=0 AND " & GetIsNullForSQL() & "(Status,0) <> 9 AND CustNo=" & CustNo & " ORDER BY SecurityCrLineNo"
            OpenDataTable(sQuery, GetCustomerSecurityLineList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCustomerSecurityLineList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Favouring names of a branch. Cheque requests add InstrumentType 2 or 9, and demand drafts
    ''' add 1 or 9, so rows stored with 9 appear for both. Any other instrument type adds no type
    ''' filter and returns every active favouring name of the branch. CInt narrows the Int64
    ''' argument, and a value beyond Integer range raises an overflow that is logged.
    ''' </summary>
    Public Function GetInstrumentFavouringList(ByVal InstrumentType As Int64, ByVal BranchCode As Integer) As DataTable
        GetInstrumentFavouringList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT Favouring FROM InstrumentFavouring " & _
                     "WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 AND BranchCode=" & BranchCode
            Select Case CInt(InstrumentType)
                Case InstrumentTypeEnum.Cheque
                    sQuery += " AND (InstrumentType=2 OR InstrumentType=9)"
                Case InstrumentTypeEnum.DemandDrafts
                    sQuery += " AND (InstrumentType=1 OR InstrumentType=9)"
            End Select
            OpenDataTable(sQuery, GetInstrumentFavouringList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetInstrumentFavouringList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Drafts issued from an account that are still payable at the remitting branch. The row must
    ''' be a DD sub-transaction on the given date at the issue branch, and it must be printed. Its
    ''' InstrumentStatus, with null read as 0, must lie outside 1, 2, 4 and 6. The two NOT EXISTS
    ''' checks drop any draft already present in ddpaid or ddpaidunauthorised for the remitting
    ''' branch, comparing the alpha series without regard to case.
    ''' </summary>
    Public Function GetDraftPaymentList(ByVal AcNo As Double, ByVal IssueBranchCode As Integer, ByVal IssueDate As Date, ByVal RemitBranchCode As Integer) As DataTable
        Dim sQuery As String = String.Empty
        GetDraftPaymentList = New DataTable
        Try
            sQuery = " SELECT InstrumentNumber ,InstrumentAlpha ,Favouring " & _
                     " FROM TrnRemitDetails A " & _
                     " WHERE AcNo = " & AcNo & _
                     " AND TrnDate='" & GetDateStringForSQL(IssueDate) & "' " & _
                     "AND BranchCode=" & IssueBranchCode & _
                     " AND RemBranchCode=" & RemitBranchCode & _
                     " AND UPPER(SubTrCode)='DD'  " & _
                     "AND " & GetIsNullForSQL() & "(PrintStatus,0)=1  And " & GetIsNullForSQL() & "(InstrumentStatus,0) Not in (1,2,4,6) " & _
                     " AND NOT EXISTS(SELECT * FROM ddpaid WHERE UPPER(alphacode)=UPPER(A.InstrumentAlpha) AND instrumentnumber=A.InstrumentNumber AND BranchCode=A.RemBranchCode) " & _
                     " AND NOT EXISTS(SELECT * FROM ddpaidunauthorised WHERE UPPER(instrumentalpha)=UPPER(A.InstrumentAlpha) AND instrumentnumber=A.InstrumentNumber AND BranchCode=A.RemBranchCode) "

            OpenDataTable(sQuery, GetDraftPaymentList)
        Catch ex As Exception
            ' From here on, most methods throw the exception LANVOVEXError returns. Failures reach the
            ' caller instead of producing an empty table.
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Remittance parameter accounts of type 1. GetMTAccounts and GetTTAccounts run the same query
    ''' for types 2 and 3. All three throw on error, logged under the GetDraftPaymentList label.
    ''' </summary>
    Public Function GetDDAccounts() As DataTable
        GetDDAccounts = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select Accountcode, Description From RemitParameters where type=1"
            OpenDataTable(sQuery, GetDDAccounts)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Type 2 counterpart of GetDDAccounts. The account code and description come straight from
    ''' RemitParameters.
    ''' </summary>
    Public Function GetMTAccounts() As DataTable
        GetMTAccounts = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select Accountcode, Description From RemitParameters where type=2"
            OpenDataTable(sQuery, GetMTAccounts)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Type 3 counterpart of GetDDAccounts, with the same columns and error handling.
    ''' </summary>
    Public Function GetTTAccounts() As DataTable
        GetTTAccounts = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select Accountcode, Description From RemitParameters where type=3"
            OpenDataTable(sQuery, GetTTAccounts)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' GL accounts of one nature: Accounts rows with authorised 0 and basetype 1, joined to glpl on
    ''' acno. The enum argument is written into the SQL as its number, and results are sorted by
    ''' name for display.
    ''' </summary>
    Public Function GetGLAccounts(ByVal glAcNature As GLPLAccountNatureEnum) As DataTable
        GetGLAccounts = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " SELECT a.acno,a.name " & _
                     " FROM Accounts a, glpl g " & _
                     " WHERE  a.authorised=0" & _
                     " AND a.basetype=1" & _
                     " AND a.acno=g.acno " & _
                     " AND g.accountnature=" & glAcNature & _
                     " ORDER BY a.name "
            OpenDataTable(sQuery, GetGLAccounts)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function
    ' GL entry accounts picklist
    Public Function GetGLEntryAccounts(ByVal actype As String, ByVal currcode As String) As DataTable
        ' Lists accounts whose glpl nature is up to 10, exactly 32, or 35 and above. The first
        ' column is the last six characters of acno and has no alias, so the provider picks its
        ' column name. An actype of "1" or "2" adds that type filter; any other text, including an
        ' empty string, keeps all types. The currency test is case-insensitive with single quotes
        ' doubled, so "usd" matches USD. A Nothing currcode fails at ToUpper, and the error is
        ' thrown.
        GetGLEntryAccounts = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "select substr(acno,-6),name" & _
                          " from accounts where acno in (select acno from glpl where accountnature <= 10 or accountnature =32 or accountnature >= 35) and basetype=1 and nvl(status,0) <> 9 "
            Else
                sQuery = "select right(acno,6),name" & _
                          " from accounts where acno in (select acno from glpl where accountnature <= 10 or accountnature =32 or accountnature >= 35) and basetype=1 and IsNull(status,0) <> 9"
            End If
            If actype = "1" Then
                sQuery += " and actype =1 "
            ElseIf actype = "2" Then
                sQuery += " and actype =2 "
            End If
            sQuery += " and UPPER(currencycode) = '" & Replace(currcode.ToUpper, "'", "''") & "'"

            OpenDataTable(sQuery, GetGLEntryAccounts)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function
    ' Pointer accounts linked with office accounts
    Public Function GetPointerEntryAccounts(ByVal actype As String, ByVal currcode As String) As DataTable
        ' Same shape and actype and currency handling as GetGLEntryAccounts, but the glpl subquery
        ' keeps natures 11 through 22, both ends included.
        GetPointerEntryAccounts = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "select substr(acno,-6),name" &
                          " from accounts where acno in (select acno from glpl where accountnature between 11 and 22) and basetype=1 and nvl(status,0) <> 9"
            Else
                sQuery = "select right(acno,6),name" &
                          " from accounts where acno in (select acno from glpl where accountnature between 11 and 22) and basetype=1 and IsNull(status,0) <> 9"
            End If
            If actype = "1" Then
                sQuery += " and actype =1 "
            ElseIf actype = "2" Then
                sQuery += " and actype =2 "
            End If
            sQuery += " and UPPER(currencycode) = '" & Replace(currcode.ToUpper, "'", "''") & "'"
            OpenDataTable(sQuery, GetPointerEntryAccounts)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function
    ' Pwd Gateway Account in Cashier Entry
    Public Function GetPwdGatewayAcs(ByVal actype As String, ByVal currcode As String) As DataTable
        ' Same shape again, with natures 23 through 35. An account of nature 35 also passes the
        ' at-least-35 test of GetGLEntryAccounts, so it shows in both lists.
        GetPwdGatewayAcs = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "select substr(acno,-6),name" &
                          " from accounts where acno in (select acno from glpl where accountnature between 23 and 35) and basetype=1 and nvl(status,0) <> 9"
            Else
                sQuery = "select right(acno,6),name" &
                          " from accounts where acno in (select acno from glpl where accountnature between 23 and 35) and basetype=1 and IsNull(status,0) <> 9"
            End If
            If actype = "1" Then
                sQuery += " and actype =1 "
            ElseIf actype = "2" Then
                sQuery += " and actype =2 "
            End If
            sQuery += " and UPPER(currencycode) = '" & Replace(currcode.ToUpper, "'", "''") & "'"
            OpenDataTable(sQuery, GetPwdGatewayAcs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDraftPaymentList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Customers whose customertype is neither the trust nor the corporate house enum value. A null
    ''' customertype fails NOT IN, so such customers are left out.
    ''' </summary>
    Public Function GetCustFamilyRep() As DataTable
        GetCustFamilyRep = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select Code , Name from customer where  customertype not in (" & BaseTypeEnum.TrustCC & "," & BaseTypeEnum.CorporateHouseCC & ")"
            OpenDataTable(sQuery, GetCustFamilyRep)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustFamilyRep", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Guardian candidates: customers of type 1, not in status 9, not minor, with isNpa 0, and
    ''' absent from BlackListedCustomers. Nulls in status, Minor or isNpa fail these plain
    ''' comparisons, so those customers are excluded.
    ''' </summary>
    Public Function GuardianCode() As DataTable
        GuardianCode = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " SELECT Code, Name " & _
                     " FROM Customer " & _
                     " WHERE Customertype = 1 AND status<> 9 " & _
                     " AND Minor = 0 AND isNpa = 0 " & _
                     " And Code NOT IN (SELECT CustomerNumber From BlackListedCustomers) "
            OpenDataTable(sQuery, GuardianCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GuardianCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Tokens on type 18 entries with crdr 4 for one branch and date, with denominationflag 0 and
    ''' status 0 or null. The ISNULL to an empty string folds a null token id and an empty one into
    ''' the same test, so both are skipped. The list is ordered by token id. This method logs and
    ''' does not throw, so callers see an empty table on failure.
    ''' </summary>
    Public Function GetTokenListForMultipleCashWithdraw(ByVal BranchCode As Integer, ByVal TrnDate As Date) As DataTable
        GetTokenListForMultipleCashWithdraw = New DataTable
        Dim sQuery As String
        Try
            sQuery = String.Empty
            sQuery = " select tokenid " & _
                     " from dailytransactions " & _
                     " where denominationflag=0 and " & GetIsNullForSQL() & "(status,0)=0 and crdr=4 and type=18 " & _
                     " and branchcode=" & BranchCode & " and trndate='" & GetDateStringForSQL(TrnDate) & "' and " & GetIsNullForSQL() & "(tokenid,'') <> ''" & _
                     " order by tokenid "
            OpenDataTable(sQuery, GetTokenListForMultipleCashWithdraw)
        Catch ex As Exception
            LANVOVEXError(ex, "GetTokenListForMultipleCashWithdraw", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Two-step lookup. The BillsControl row for IccIbcType supplies a BaseType. A value of 7
    ''' selects ICC numbers for the year and branch that are not cancelled, and 8 selects IBC bill
    ''' details. A missing control row, or any other BaseType, returns the empty table made at
    ''' entry, which has no columns.
    ''' </summary>
    Public Function GetIccIbcRemittanceBill(ByVal BranchCode As Integer, ByVal IccIbcType As Integer, ByVal Year As Integer) As DataTable
        GetIccIbcRemittanceBill = New DataTable
        Try
            Dim sQuery As String = String.Empty
            Dim dtBills As DataTable
            Dim BaseType As Integer
            sQuery = "SELECT " & dbHelper.GetFieldNames("BillsControl") & " FROM BillsControl WHERE Code = " & IccIbcType
            dtBills = New DataTable
            OpenDataTable(sQuery, dtBills)
            ' dtBills is disposed on each exit path before the second query, so the control table
            ' does not outlive the read of BaseType.
            If IsNothing(dtBills) OrElse dtBills.Rows.Count = 0 Then
                If dtBills IsNot Nothing Then
                    dtBills.Dispose()
                End If
                Return GetIccIbcRemittanceBill
            End If
            ' BaseType is read from the first row only, through late binding. A null value here
            ' fails the conversion to Integer and is thrown as an error.
            BaseType = dtBills.Rows(0)("BaseType")
            dtBills.Dispose()
            dtBills = Nothing
            If BaseType = 7 Then
                sQuery = "SELECT ICCNumber FROM ICC WHERE ICCtype = " & IccIbcType & " AND ICCYear = " & Year & _
                         " And BranchCode = " & BranchCode & " AND " & GetIsNullForSQL() & "(IsChqCanceled,0) <> 1 "
            ElseIf BaseType = 8 Then
                ' The IS NOT NULL test excludes IBC rows with no status, which replacing null by 0
                ' alone would have let through the not-9 test.
                sQuery = "SELECT ibcnumber,BranchCode,IBCYear,ibcdate,partyname,recamount FROM IBC " & _
                         " WHERE IBCtype = " & IccIbcType & _
                         " AND IBCYear = " & Year & _
                         " AND BranchCode = " & BranchCode & _
                         " AND (Status IS NOT NULL AND " & GetIsNullForSQL() & "(Status,0) <> 9) "

            Else
                Return GetIccIbcRemittanceBill
            End If
            OpenDataTable(sQuery, GetIccIbcRemittanceBill)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIccIbcRemittanceBill", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Buyers registered for one branch, as code and name, with no status filter. Errors are thrown
    ''' rather than logged.
    ''' </summary>
    Public Function GetBuyerMaster(ByVal BranchCode As Integer) As DataTable
        GetBuyerMaster = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " SELECT Code,BuyerName FROM BuyerMaster WHERE BranchCode = " & BranchCode
            OpenDataTable(sQuery, GetBuyerMaster)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBuyerMaster", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Users of a branch, with AlphaCode shown as Code. A shUserType of 1 keeps users whose
    ''' UserType, with null read as 0, is nonzero; 2 keeps those where it is 0, including null. A
    ''' value of 0, or any other value, adds no filter. The name column is UserName on Oracle and
    ''' User Name elsewhere.
    ''' </summary>
    Public Function GetBranchUsers(ByVal BranchCode As Integer, Optional ByVal shUserType As Short = 0) As DataTable
        GetBranchUsers = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " SELECT AlphaCode AS Code,Name AS UserName FROM Users WHERE BranchCode=" & BranchCode
            Else
                sQuery = " SELECT AlphaCode AS Code,Name AS ""User Name"" FROM Users WHERE BranchCode=" & BranchCode
            End If
            If shUserType <> 0 Then
                If shUserType = 1 Then
                    sQuery = sQuery & " and " & GetIsNullForSQL() & "(UserType,0) <> 0 "
                ElseIf shUserType = 2 Then
                    sQuery = sQuery & " and " & GetIsNullForSQL() & "(UserType,0) = 0 "
                End If
            End If
            OpenDataTable(sQuery, GetBranchUsers)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchUsers", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the account's customer first and hands that number to
    ''' GetCustomerCreditLineNoByCustNo. Only a DBNull scalar is skipped, leaving the empty table
    ''' from entry. Any other scalar goes through CLng, so CustomerNumber must hold a number.
    ''' </summary>
    Public Function GetCustomerCreditLineNoByAcNo(ByVal AcNo As Double) As DataTable
        GetCustomerCreditLineNoByAcNo = New DataTable
        Try
            Dim sQuery As String = String.Empty
            Dim CustomerID As Object
            sQuery = "SELECT CustomerNumber FROM Accounts WHERE AcNo=" & AcNo
            CustomerID = ExecuteScalar(sQuery)
            If Not IsDBNull(CustomerID) Then
                GetCustomerCreditLineNoByAcNo = GetCustomerCreditLineNoByCustNo(CLng(CustomerID))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCreditLineNoByAcNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Credit lines of a customer whose GuaranteeMode is 0 or null. AvailableAmount is computed in
    ''' SQL as Amount minus UsedAmount with no null replacement, so a null UsedAmount gives a null
    ''' figure. Amount 5000 and UsedAmount 1200 give 3800. The three computed column names differ
    ''' between providers.
    ''' </summary>
    Public Function GetCustomerCreditLineNoByCustNo(ByVal CustomerNo As Long) As DataTable
        GetCustomerCreditLineNoByCustNo = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT CrLineNo AS LineNo,Amount,UsedAmount as UsedAmount,(Amount-UsedAmount) AS AvailableAmount" & _
                         " FROM CustomerCreditLine WHERE CustNo=" & CustomerNo & " AND " & GetIsNullForSQL() & "(GuaranteeMode,0)=0 ORDER BY CrLineNo "
            Else
                sQuery = "SELECT CrLineNo AS ""Line No"",Amount,UsedAmount as ""Used Amount"",(Amount-UsedAmount) AS ""Available Amount""" & _
                        " FROM CustomerCreditLine WHERE CustNo=" & CustomerNo & " AND " & GetIsNullForSQL() & "(GuaranteeMode,0)=0 ORDER BY CrLineNo"
            End If
            OpenDataTable(sQuery, GetCustomerCreditLineNoByCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCreditLineNoByCustNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Guarantee counterpart of GetCustomerCreditLineNoByAcNo. It does the same customer lookup,
    ''' then calls GetCustomerCreditLineForGuaranteeByCustNo, with the same DBNull handling.
    ''' </summary>
    Public Function GetCustomerCreditLineForGuaranteeByAcNo(ByVal AcNo As Double) As DataTable
        GetCustomerCreditLineForGuaranteeByAcNo = New DataTable
        Try
            Dim sQuery As String = String.Empty
            Dim CustomerID As Object
            sQuery = "SELECT CustomerNumber FROM Accounts WHERE AcNo=" & AcNo
            CustomerID = ExecuteScalar(sQuery)
            If Not IsDBNull(CustomerID) Then
                GetCustomerCreditLineForGuaranteeByAcNo = GetCustomerCreditLineForGuaranteeByCustNo(CLng(CustomerID))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCreditLineForGuaranteeByAcNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Credit lines with GuaranteeMode 1. Available is NonFundAmount minus UsedNonFundAmt; for
    ''' example, 2000 minus 500 gives 1500. Unlike the fund-based list, no total Amount column is
    ''' returned.
    ''' </summary>
    Public Function GetCustomerCreditLineForGuaranteeByCustNo(ByVal CustomerNo As Long) As DataTable
        GetCustomerCreditLineForGuaranteeByCustNo = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT CrLineNo AS LineNo,UsedNonFundAmt as UsedAmount,(NonFundAmount-UsedNonFundAmt) AS AvailableAmount" & _
                        " FROM CustomerCreditLine WHERE CustNo=" & CustomerNo & " AND " & GetIsNullForSQL() & "(GuaranteeMode,0)=1 ORDER BY CrLineNo "
            Else
                sQuery = "SELECT CrLineNo AS ""Line No"",UsedNonFundAmt as ""Used Amount"",(NonFundAmount-UsedNonFundAmt) AS ""Available Amount""" & _
                        " FROM CustomerCreditLine WHERE CustNo=" & CustomerNo & " AND " & GetIsNullForSQL() & "(GuaranteeMode,0)=1 ORDER BY CrLineNo"
            End If

            OpenDataTable(sQuery, GetCustomerCreditLineForGuaranteeByCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCreditLineForGuaranteeByCustNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Takes the generic statistics list for limit nature from dStatistics and renames its first
    ''' two columns to Code and Description. The returned table must have at least two columns;
    ''' fewer raise an index error, which is thrown.
    ''' </summary>
    Public Function GetLimitNature() As DataTable
        GetLimitNature = New DataTable
        Try
            Dim dStat As New dStatistics
            Dim m1 As myListOptions = myListOptions.Statics
            Dim m2 As iEnumClass.spStatictics = iEnumClass.spStatictics.LimitNature
            GetLimitNature = dStat.GetList(m1, m2)

            GetLimitNature.Columns(0).ColumnName = "Code"
            GetLimitNature.Columns(1).ColumnName = "Description"
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitNature", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Takes one of three routes. With mActype 0, it renames the dStatistics security nature list,
    ''' as GetLimitNature does. With an account type and a language id, each en-US row b is
    ''' left-joined to the same code in that language, and the translated description wins when
    ''' present. The type's securitytype of 0 admits every code; otherwise only the matching code
    ''' passes. With an account type and no language id, codes whose basecode is in the type's
    ''' SecurityType are listed.
    ''' </summary>
    Public Function GetSecurityNature(Optional ByVal mActype As Integer = 0, Optional ByVal mLangId As String = "") As DataTable
        GetSecurityNature = New DataTable
        Try
            If mActype = 0 Then
                Dim dStat As New dStatistics
                Dim m1 As myListOptions = myListOptions.Statics
                Dim m2 As iEnumClass.spStatictics = iEnumClass.spStatictics.SecurityNature
                GetSecurityNature = dStat.GetList(m1, m2)

                GetSecurityNature.Columns(0).ColumnName = "Code"
                GetSecurityNature.Columns(1).ColumnName = "Description"
            Else
                Dim sQuery As String = String.Empty
                If mLangId <> "" Then
                    sQuery = "select Distinct b.Code," & GetIsNullForSQL() & "(c.descr,b.descr)  as Description " & _
                               " from securitynature b left outer join securitynature c on b.code=c.code " & _
                               "  and UPPER(c.langid)='" & Replace(mLangId.Trim.ToUpper, "'", "''") & "' " & _
                               " ,accounttype t where  t.code = " & mActype & " and (t.securitytype = 0 or t.securitytype = b.code) " & _
                               " and UPPER(b.langid) = 'EN-US' order by b.Code "
                Else
                    sQuery = "select Distinct Code,Descr  as Description from securitynature where basecode in (select SecurityType from accounttype where code = " & mActype & " ) order by Code"
                End If
                OpenDataTable(sQuery, GetSecurityNature)
                ' Renaming after the load gives both providers the same Code and Description
                ' column names for the two SQL routes.
                GetSecurityNature.Columns(0).ColumnName = "Code"
                GetSecurityNature.Columns(1).ColumnName = "Description"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityNature", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Guarantee numbers issued on one account, excluding status 9 with null read as 0. The column
    ''' alias is GuaranteeNo on Oracle and Guarantee No elsewhere.
    ''' </summary>
    Public Function GetGuaranteeLineNo(ByVal AcNo As Double) As DataTable
        GetGuaranteeLineNo = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT GuaranteeNo AS GuaranteeNo" & _
                        " FROM GuaranteeIssue WHERE AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0)<>9  ORDER BY GuaranteeNo"
            Else
                sQuery = "SELECT GuaranteeNo AS ""Guarantee No""" & _
                        " FROM GuaranteeIssue WHERE AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0)<>9  ORDER BY GuaranteeNo"
            End If
            OpenDataTable(sQuery, GetGuaranteeLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGuaranteeLineNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Accounts of base types 2 to 5 that also have an Accountmaster row and a status, with null
    ''' read as 0, other than 9. The result carries name, customer, currency and type for the caller
    ''' to choose from.
    ''' </summary>
    Public Function GetCreditMaturityAc() As DataTable
        GetCreditMaturityAc = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select A.Acno ,A.Name,A.CustomerNumber,A.CurrencyCode,A.Actype,A.Basetype" & _
                " from Accounts A,Accountmaster Am where Basetype in (2,3,4,5) and " & GetIsNullForSQL() & "(status,0) <> 9 and A.acno = am.acno"
            OpenDataTable(sQuery, GetCreditMaturityAc)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditMaturityAc", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Limits set on one account, excluding status 9, ordered by limit number. Every column gets a
    ''' spaced alias outside Oracle, so callers reading by name must allow for both forms.
    ''' </summary>
    Public Function GetAccountLimitNo(ByVal AcNo As Long) As DataTable
        GetAccountLimitNo = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT LimitNumber AS LimitNo,Amount AS LimitAmount,RenewalDate AS RenewalDate, StockValue as StockValue" & _
                        " FROM LimitAccount WHERE AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9 ORDER BY LimitNumber "
            Else
                sQuery = "SELECT LimitNumber AS ""Limit No"",Amount AS ""Limit Amount"",RenewalDate AS ""Renewal Date""" & _
                 " ,StockValue as ""Stock Value""  FROM LimitAccount WHERE AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9" & _
                " ORDER BY LimitNumber"
            End If
            OpenDataTable(sQuery, GetAccountLimitNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountLimitNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Security natures tied to one limit of an account. The current thread's UI culture name, such
    ''' as en-US, is passed to GetSubQueryForLang to choose the language rows. The IN subquery keeps
    ''' only the SecurityCode values recorded on LimitAccount for that AcNo and LimitNumber.
    ''' </summary>
    Public Function GetAccountSecurityNature(ByVal AcNo As Long, ByVal LimitNo As Integer) As DataTable
        GetAccountSecurityNature = New DataTable
        'Code for translation
        Dim mLangId As String
        Dim TMLocale As Globalization.CultureInfo
        Try
            mLangId = ""
            TMLocale = Thread.CurrentThread.CurrentUICulture
            mLangId = TMLocale.TextInfo.CultureName
            TMLocale = Nothing
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " SELECT SecurityNature.Code AS SecurityNature, SecurityNature.descr AS Description " & _
                         " FROM " & GetSubQueryForLang("SecurityNature", mLangId) & _
                         " WHERE SecurityNature.Code IN(SELECT SecurityCode FROM LimitAccount" & _
                         " WHERE AcNo=" & AcNo & " AND LimitNumber=" & LimitNo & ") ORDER BY SecurityNature.Code "
            Else
                sQuery = " SELECT SecurityNature.Code AS ""Security Nature"", SecurityNature.descr AS ""Description"" " & _
                         " FROM " & GetSubQueryForLang("SecurityNature", mLangId) & _
                         " WHERE SecurityNature.Code IN(SELECT SecurityCode FROM LimitAccount" & _
                         " WHERE AcNo=" & AcNo & " AND LimitNumber=" & LimitNo & ") ORDER BY SecurityNature.Code "
            End If
            OpenDataTable(sQuery, GetAccountSecurityNature)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountSecurityNature", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Guarantee limit numbers of an account with Authorised equal to 1. A null Authorised is read
    ''' as 0 and excluded. Errors are thrown under the GetAccountLimitNo label.
    ''' </summary>
    Public Function GetGuaranteeLimit(ByVal AcNo As Long) As DataTable
        GetGuaranteeLimit = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT LimitNo as LimitNumber" & _
                         " FROM GuaranteeLimit WHERE AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Authorised,0)=1 ORDER BY LimitNo "
            Else
                sQuery = "SELECT LimitNo as ""Limit Number""" & _
                        " FROM GuaranteeLimit WHERE AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Authorised,0)=1 ORDER BY LimitNo"
            End If
            OpenDataTable(sQuery, GetGuaranteeLimit)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountLimitNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Standing instructions of a branch with Authorised 0, showing the debit account as AcNo
    ''' alongside the code and amount.
    ''' </summary>
    Public Function GetStandingInstruction(ByVal BranchCode As Integer) As DataTable
        GetStandingInstruction = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT Code,DebitAcNo as AcNo,Amount as Amount FROM StandingInstruction WHERE Authorised = 0 AND BranchCode = " & BranchCode
            OpenDataTable(sQuery, GetStandingInstruction)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStandingInstruction", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the description of one limit nature code, or an empty string when the scalar is
    ''' DBNull. The Object result is assigned to the String return through implicit conversion. The
    ''' four methods that follow use the same pattern on SecurityNature, Industry, Scheme and
    ''' Purpose.
    ''' </summary>
    Public Function GetLimitNatureName(ByVal intLimitNatureNo As Integer) As String
        GetLimitNatureName = String.Empty
        Try
            Dim sQuery As String = String.Empty
            Dim ObjLimitNatureName As Object
            sQuery = "select Descr from LimitNature  where code=" & intLimitNatureNo
            ObjLimitNatureName = ExecuteScalar(sQuery)
            If Not IsDBNull(ObjLimitNatureName) Then
                GetLimitNatureName = ObjLimitNatureName
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitNatureName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Description of one security nature code, or an empty string for a DBNull scalar. No language
    ''' filter is applied, unlike GetAccountSecurityNature.
    ''' </summary>
    Public Function GetSecurityNatureName(ByVal intSecurityNatureNo As Integer) As String
        GetSecurityNatureName = String.Empty
        Try
            Dim sQuery As String = String.Empty
            Dim ObjSeNatureName As Object
            sQuery = "select Descr from SecurityNature  where code=" & intSecurityNatureNo
            ObjSeNatureName = ExecuteScalar(sQuery)
            If Not IsDBNull(ObjSeNatureName) Then
                GetSecurityNatureName = ObjSeNatureName
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityNatureName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Description of one industry code, or an empty string for a DBNull scalar. Errors are thrown.
    ''' </summary>
    Public Function GetIndustryName(ByVal intIndustryNo As Integer) As String
        GetIndustryName = String.Empty
        Try
            Dim sQuery As String = String.Empty
            Dim ObjIndustryName As Object
            sQuery = "select Descr from Industry where code=" & intIndustryNo
            ObjIndustryName = ExecuteScalar(sQuery)
            If Not IsDBNull(ObjIndustryName) Then
                GetIndustryName = ObjIndustryName
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndustryName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Description of one scheme code, or an empty string for a DBNull scalar. Errors are thrown.
    ''' </summary>
    Public Function GetSchemeName(ByVal intSchemeNo As Integer) As String
        GetSchemeName = String.Empty
        Try
            Dim sQuery As String = String.Empty
            Dim ObjSchemeName As Object
            sQuery = "select Descr from Scheme where code=" & intSchemeNo
            ObjSchemeName = ExecuteScalar(sQuery)
            If Not IsDBNull(ObjSchemeName) Then
                GetSchemeName = ObjSchemeName
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchemeName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Description of one purpose code, or an empty string for a DBNull scalar. Errors are thrown.
    ''' </summary>
    Public Function GetPurposeName(ByVal intPurposeNo As Integer) As String
        GetPurposeName = String.Empty
        Try
            Dim sQuery As String = String.Empty
            Dim ObjPurposeName As Object
            sQuery = "select Descr from Purpose where code=" & intPurposeNo
            ObjPurposeName = ExecuteScalar(sQuery)
            If Not IsDBNull(ObjPurposeName) Then
                GetPurposeName = ObjPurposeName
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPurposeName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pay orders issued from an account at a branch on one date, with an instrument number other
    ''' than 0 or null and a status of 0 or null. The result starts as Nothing and is replaced by
    ''' OpenDataTable's return, so no table is allocated up front. GetPOListForDuplicate,
    ''' GetPOListForStopPayment and GetPOListForReversal build the identical query.
    ''' </summary>
    Public Function GetPOListForCancellation(ByVal BranchCode As Integer, ByVal AcNo As Long, ByVal TrnDate As Date) As DataTable
        GetPOListForCancellation = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT InstrumentNumber,Amount FROM PayorderTransactions WHERE " & GetIsNullForSQL() & "(InstrumentNumber,0) <> 0 AND " & _
                     " BranchCode=" & BranchCode & " AND AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0)=0 AND TrnDate='" & GetDateStringForSQL(TrnDate) & "'"
            GetPOListForCancellation = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPOListForCancellation", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same pay order query as GetPOListForCancellation, kept under its own name for the
    ''' duplicate-issue screen. Errors are thrown.
    ''' </summary>
    Public Function GetPOListForDuplicate(ByVal BranchCode As Integer, ByVal AcNo As Long, ByVal TrnDate As Date) As DataTable
        GetPOListForDuplicate = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT InstrumentNumber,Amount FROM PayorderTransactions WHERE " & GetIsNullForSQL() & "(InstrumentNumber,0) <> 0 AND " & _
                     "BranchCode=" & BranchCode & " AND AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0)=0 AND TrnDate='" & GetDateStringForSQL(TrnDate) & "'"
            GetPOListForDuplicate = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPOListForDuplicate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pay orders with amount, alpha series, particulars and favouring. When IsDateNull does not
    ''' flag TrnDate, the query filters to that exact date, as the sibling lists do. Otherwise the
    ''' window runs from six months before the bank working date up to that date, inclusive.
    ''' Instruments already in PayOrderReleaseMarking for the same date and branch are skipped, and
    ''' rows are sorted by date, then number.
    ''' </summary>
    Public Function GetPOListForRevalidate(ByVal BranchCode As Integer, ByVal AcNo As Long, ByVal TrnDate As Date) As DataTable
        GetPOListForRevalidate = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT InstrumentNumber,Amount,AlphaSeries,AccountParticular,Favouring FROM PayorderTransactions WHERE " & GetIsNullForSQL() & "(InstrumentNumber,0) <> 0 AND " & _
                     "BranchCode=" & BranchCode & " AND AcNo=" & AcNo

            If Not IsDateNull(TrnDate) Then
                sQuery = sQuery & " AND " & GetIsNullForSQL() & "(Status,0)=0 AND TrnDate='" & GetDateStringForSQL(TrnDate) & "'"
            Else
                ' The ByVal parameter is overwritten here, which changes only the local copy.
                ' AddMonths keeps the day of month where it can and clamps it to the end of a
                ' shorter month.
                TrnDate = getBankWorkingDate()
                sQuery = sQuery & "  AND " & GetIsNullForSQL() & "(Status,0)=0 AND TrnDate between '" & GetDateStringForSQL(TrnDate.AddMonths(-6)) & "' and '" & GetDateStringForSQL(TrnDate) & "' " & _
                        " and InstrumentNumber not in (select InstrumentNumber from PayOrderReleaseMarking m where m.trndate=PayorderTransactions.TrnDate and m.branchcode=PayorderTransactions.BranchCode) " & _
                         " order by TrnDate,InstrumentNumber"
            End If

            GetPOListForRevalidate = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPOListForRevalidate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same pay order query as GetPOListForCancellation, used for stop payment. Errors are thrown.
    ''' </summary>
    Public Function GetPOListForStopPayment(ByVal BranchCode As Integer, ByVal AcNo As Long, ByVal TrnDate As Date) As DataTable
        GetPOListForStopPayment = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT InstrumentNumber,Amount FROM PayorderTransactions WHERE " & GetIsNullForSQL() & "(InstrumentNumber,0) <> 0 AND " & _
                     "BranchCode=" & BranchCode & " AND AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0)=0 AND TrnDate='" & GetDateStringForSQL(TrnDate) & "'"
            GetPOListForStopPayment = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPOListForStopPayment", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Locker types configured for a branch whose LockerWithAlpha equals the argument; the Double
    ''' is written into the SQL as digits. Errors are logged under the GetPOListForStopPayment
    ''' label.
    ''' </summary>
    Public Function GetLockerType(ByVal BranchCode As Integer, ByVal PWithAlpha As Double) As DataTable
        GetLockerType = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select LockerType,BranchCode from lockerBranchParameter where BranchCode  = " & BranchCode & " and LockerWithAlpha = " & PWithAlpha
            GetLockerType = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPOListForStopPayment", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same pay order query as GetPOListForCancellation, used for reversal. Errors are thrown.
    ''' </summary>
    Public Function GetPOListForReversal(ByVal BranchCode As Integer, ByVal AcNo As Long, ByVal TrnDate As Date) As DataTable
        GetPOListForReversal = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT InstrumentNumber,Amount FROM PayorderTransactions WHERE " & GetIsNullForSQL() & "(InstrumentNumber,0) <> 0 AND " & _
                     "BranchCode=" & BranchCode & " AND AcNo=" & AcNo & " AND " & GetIsNullForSQL() & "(Status,0)=0 AND TrnDate='" & GetDateStringForSQL(TrnDate) & "'"
            GetPOListForReversal = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPOListForReversal", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' All daily transaction rows of a branch for one date, using the column list that
    ''' dbHelper.GetSelectQuery produces. They are loaded into a table named CheckSameTrn. Every
    ''' error path throws, so the function only returns normally once OpenDataTable has returned.
    ''' </summary>
    Public Function GetAutoNo(ByVal pBrCode As Integer, ByVal pWorDate As Date) As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery("dailytransactions") & " where branchcode = " & pBrCode & " and trndate = '" & GetDateStringForSQL(pWorDate) & "' "
            GetAutoNo = OpenDataTable(sQuery, "CheckSameTrn")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Capital bidder rows with their account names. The empty table created first is discarded
    ''' when OpenDataTable's result is assigned.
    ''' </summary>
    Public Function getBidderAcno() As DataTable
        getBidderAcno = New DataTable
        Try
            Dim sQuery As String = "select C.Acno,A.Name,C.Auto from CapitalBidderMst C,Accounts A where c.acno = a.acno "
            getBidderAcno = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getBidderAcno", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of the account joined to its type, but only when the type's SubTypeInd
    ''' is 5 and the currency matches without regard to case. An empty table therefore tells the
    ''' caller that the account does not meet those conditions.
    ''' </summary>
    Public Function GetAccountSubTypeInd(ByVal pAcno As Double, ByVal PCurrency As String) As DataTable
        GetAccountSubTypeInd = New DataTable
        Try
            Dim sQuery As String = " select *  from Accounts a,Accounttype at " & _
                                   " where a.actype = at.code and at.SubTypeInd = 5 and UPPER(a.CurrencyCode) = '" & Replace(PCurrency.ToUpper, "'", "''") & "' and a.acno =  " & pAcno
            Return OpenDataTable(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountSubTypeInd", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Cash position per branch and currency. The opening balance is the negated balance of the GL
    ''' account of account type 1. Receipts sum crdr 1 rows and payments sum crdr 4 rows, counting
    ''' only types 1 to 25 that are authorised, have status 0 and are not voucher type 1038. The
    ''' outer select derives ClosingBal as Opening plus Receipt minus Payments, and ExcessBal as the
    ''' amount above BranchLimit. With Opening 100, Receipt 50 and Payments 30, ClosingBal is 120; a
    ''' limit of 100 gives ExcessBal 20, and a limit of 150 gives 0.
    ''' </summary>
    Public Function GetCahMangmentView(ByVal AllBr As Integer, ByVal pFBr As Integer, ByVal pToBr As Integer, ByRef pCurrency As String, Optional ByVal pDate As Date = Nothing) As DataTable
        Dim blnTrnDateSupplied As Boolean
        Dim pBr As String
        Dim pCur As String
        Dim strFrom As String
        Dim strQ As String
        Dim GetMonth As String = ""

        Try
            ''@ Decide Branch Code
            If AllBr <> 1 Then
                ' Any AllBr other than 1 restricts the query to the inclusive branch range pFBr to
                ' pToBr. With 1, pBr stays Nothing and concatenates as an empty string, so every
                ' branch is covered.
                pBr = " and b.Code between  " & pFBr & " and " & pToBr & "  "
            End If
            If Not AllBr = 1 And pCurrency = "ALL" Then
                pBr = "and  b.Code between  " & pFBr & " and " & pToBr & " "
            End If

            ''@ Decide Currency
            If pCurrency <> "ALL" Then
                ' The word ALL is matched case-sensitively, so only exactly ALL skips the currency
                ' filter. Any other text becomes an upper-cased, quote-doubled currency code.
                ' pCurrency is ByRef but is only read.
                pCur = " and UPPER(cy.code) = '" & Replace(pCurrency.ToUpper, "'", "''") & "'"
            End If

            ''@ Add where  if Branch code or Currecy Code is Supplied
            If pBr Is Nothing And pCur Is Nothing Then

            Else
                strFrom = "Where"
            End If

            ' A supplied date earlier than the bank working date switches every source to history.
            ' The opening balance then comes from Balances on that date, and receipts, payments
            ' and the driving rows come from the month table named Trn plus GetMonthName's value
            ' and the year. A later date, or one IsDateNull flags, keeps the DailyTransactions and
            ' branchglpl sources.
            If Not IsDateNull(pDate) Then
                If pDate < getBankWorkingDate() Then
                    blnTrnDateSupplied = True
                    GetMonth = "Trn" & GetMonthName(pDate.Month, True) & pDate.Year
                End If
            End If

            ''@Final Query
            strQ = " Select Code, Name, Teller, OpeningBal, Receipt, Payments, (OpeningBal+Receipt-Payments) ClosingBal, BranchLimit, " & _
                    " Case When OpeningBal+Receipt-Payments - BranchLimit > 0 Then OpeningBal+Receipt-Payments - BranchLimit " & _
                    " Else 0 End ExcessBal, CurrencyCode From ( select distinct b.code, " & _
                    " b.Name, 0 Teller, " & _
                    "  (select " & GetIsNullForSQL() & "(Sum(bg.openingbalance),0)*-1 from " & IIf(Not blnTrnDateSupplied, "branchglpl bg where ", "Balances bg where bg.trndate='" & GetDateStringForSQL(pDate) & "' and ") & " bg.acno = " & _
                    " (select glaccountnumber from accounttype where code=1 and CurrencyCode = dt.CurrencyCode and bg.BranchCode = dt.branchCode and currencyCode = cy.code  )) as OpeningBal, " & _
                    " (select " & GetIsNullForSQL() & "(sum(d.CurrencyAmount),0) as totalreceipt from " & IIf(blnTrnDateSupplied, GetMonth & " d where d.trndate='" & GetDateStringForSQL(pDate) & "' and ", "DailyTransactions d where ") & " d.crdr=1 and " & _
                    GetIsNullForSQL() & "(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.authorised=1 " & _
                    " and d.Currencyamount<>0 and d.CurrencyCode = dt.CurrencyCode and d.branchCode = dt.branchCode) Receipt , " & _
                    " (select " & GetIsNullForSQL() & "(sum(d.CurrencyAmount),0) as totalpayment from " & IIf(blnTrnDateSupplied, GetMonth & " d where d.trndate='" & GetDateStringForSQL(pDate) & "' and ", "DailyTransactions d where ") & " d.crdr=4  " & _
                    " and " & GetIsNullForSQL() & "(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.authorised=1 " & _
                    " and d.Currencyamount<>0 and d.CurrencyCode = dt.CurrencyCode and d.branchCode = dt.branchCode ) Payments , " & _
                    " BCL.MaxCashLimit As BranchLimit, 0 ExcessBal, cy.code as Currencycode  " & _
                    " from " & IIf(blnTrnDateSupplied, GetMonth, "DailyTransactions") & " dt ,BranchMaster b ,currency cy, branchcashlimit BCL " & _
                    " Where dt.branchCode= b.code  " & IIf(blnTrnDateSupplied, " and dt.TrnDate='" & GetDateStringForSQL(pDate) & "'", "") & " and  cy.code =  dt.CurrencyCode  " & _
                    " And b.Code = BCL.BranchCode " & _
                    " And b.CurrencyCode = BCL.CurrencyCode " & _
                    " " & pBr & " " & pCur & " ) a order by code "

            ' The branch and currency filters land inside the derived table, so the outer select
            ' only computes the closing and excess figures and orders by branch code.
            Return OpenDataTable(strQ)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCahMangmentView", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Per-teller cash figures for one branch. Each user is mapped through CashierAccounts to a
    ''' teller GL account. Receipt sums type 1, crdr 4 rows on that account and Payments sums the
    ''' crdr 1 rows, both authorised with status 0. Opening and closing balances are summed from
    ''' Cashier for the same user and branch. A currency other than ALL adds the same upper-cased
    ''' code test to the outer query, the transaction subqueries and the cashier subqueries.
    ''' </summary>
    Public Function GetCahMangmentTell(ByVal pFBr As Integer, ByRef pCurrency As String) As DataTable
        Dim pCur As String = Nothing
        Dim pCurAll As String = Nothing
        Dim pCurTrn As String = Nothing
        Dim strQ As String
        Try
            If pCurrency <> "ALL" Then
                pCurAll = "and UPPER(a.CurrencyCode) = '" & Replace(pCurrency.ToUpper, "'", "''") & "'"
                pCurTrn = "and UPPER(d.CurrencyCode) = '" & Replace(pCurrency.ToUpper, "'", "''") & "'"
                pCur = "and UPPER(c.CurrencyCode) = '" & Replace(pCurrency.ToUpper, "'", "''") & "'"
            End If
            ' Oracle compares currency codes upper-cased inside the subqueries, while the other
            ' branch compares them as stored. The other branch also uses the name = expression
            ' column syntax, which is why the text is written out twice.
            If DBType = DataBaseTypeEnum.Oracle Then
                strQ = " select distinct ca.TELLERGLAcno,a.name ,u.code, " & _
                       "  (select nvl(sum(d.Amount),0) as Receipt from  Dailytransactions d where type  = 1 " & _
                       " and crdr = 4 and Status = 0 and Authorised = 1 and d.BranchCode = u.BranchCode " & _
                       " and d.acno = a.acno and UPPER(d.currencycode) = UPPER(a.currencyCode) " & pCurTrn & "  ) Receipt, " & _
                       "   (select nvl(sum(d.Amount),0) as Payments from  Dailytransactions d  where type  = 1   " & _
                       " and crdr = 1 and Status = 0   and Authorised = 1  and d.BranchCode = u.BranchCode " & _
                       " and UPPER(d.currencycode) = UPPER(a.currencyCode) " & pCurTrn & " and d.acno = a.acno ) Payments, " & _
                       "  (select nvl(sum(c.OpeningBalance),0) from Cashier  c, CashierAccounts ca" & _
                       " where ca.CashierId=u.code and ca.TellerGLAcNo=a.acno and c.BranchCode = u.BranchCode  " & _
                       " and C.code = u.code " & vbTab & pCur & "  ) OpeningBal, " & _
                       "  (select nvl(sum(c.ClosingBalance),0) from Cashier  c, CashierAccounts ca" & _
                       " where ca.CashierId=u.code and ca.TellerGLAcNo=a.acno and c.BranchCode = u.BranchCode  " & _
                       " and C.code = u.code " & pCur & "  ) ClosingBal " & _
                       " from users u ,Accounts a, CashierAccounts ca where ca.TELLERGLAcno = a.acno and ca.CashierId=u.code and u.branchcode = " & pFBr & "  " & pCurAll & " "
            Else
                strQ = " select distinct ca.TELLERGLAcno,a.name ,u.code, " & _
                       "  Receipt = (select   IsNull(sum(d.Amount),0) as Receipt from  Dailytransactions d where type  = 1 " & _
                       " and crdr = 4 and Status = 0 and Authorised = 1 and d.BranchCode = u.BranchCode " & _
                       " and d.acno = a.acno and d.currencycode = a.currencyCode " & pCurTrn & "  )," & _
                       "   Payments = (select    IsNull(sum(d.Amount),0) as Payments from  Dailytransactions d  where type  = 1   " & _
                       " and crdr = 1 and Status = 0   and Authorised = 1  and d.BranchCode = u.BranchCode " & _
                       " and d.currencycode = a.currencyCode " & pCurTrn & " and d.acno = a.acno )," & _
                       "  OpeningBal = (select  IsNull(sum(c.OpeningBalance),0) from Cashier  c, CashierAccounts ca" & _
                       " where ca.CashierId=u.code and ca.TellerGLAcNo=a.acno and c.BranchCode = u.BranchCode  " & _
                       " and C.code = u.code " & vbTab & pCur & "  )," & _
                       "      ClosingBal = (select  IsNull(sum(c.ClosingBalance),0) from Cashier  c, CashierAccounts ca" & _
                       " where ca.CashierId=u.code and ca.TellerGLAcNo=a.acno and c.BranchCode = u.BranchCode  " & _
                       " and C.code = u.code " & pCur & "  )   " & _
                       " from users u ,Accounts a, CashierAccounts ca where ca.TELLERGLAcno = a.acno and ca.CashierId=u.code and u.branchcode = " & pFBr & "  " & pCurAll & " "
            End If

            Return OpenDataTable(strQ)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCahMangmentTell", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Currency and account number of each head office account registered for one branch in
    ''' BranchHOAccounts.
    ''' </summary>
    Public Function GetInterBrCur(ByVal pBranchCode As Integer) As DataTable
        GetInterBrCur = New DataTable
        Try
            Dim sQuery As String = " select a.currencycode, a.acno " & _
                                   " from accounts a " & _
                                   " Where acno in (select HOAccountNumber from BranchHOAccounts where BranchCode = " & pBranchCode & ") "
            Return OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBrCur", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' PDate acts as a switch. A value of 0 reads branchglpl rows where either balance is nonzero;
    ''' any other value reads Balances rows with a nonzero closing balance. A BranchCode of 0 keeps
    ''' every branch, and any other value adds a branch filter.
    ''' </summary>
    Public Function GetInterBrBalance(ByVal pAcno As Double, ByVal PDate As Integer, Optional ByVal BranchCode As Double = 0) As DataTable
        Dim sQuery As String = ""
        Dim mBranchCode As String = ""
        GetInterBrBalance = New DataTable
        Try
            If BranchCode <> 0 Then
                mBranchCode &= " and branchcode = " & BranchCode
            End If
            If PDate = 0 Then
                sQuery = " select closingbalance, branchcode from branchglpl where acno = " & pAcno & " and (openingbalance<>0 or closingbalance <> 0) " & mBranchCode
            Else
                sQuery = " select closingbalance, branchcode from Balances where ClosingBalance <> 0 and Acno = " & pAcno & " " & mBranchCode
            End If

            Return OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBrBalance", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Inter-branch entries from DailyTransactions, in two halves joined by UNION ALL. One half
    ''' takes rows where the branch is the TransactionCode, the other rows where it is the
    ''' BranchCode. Each half requires the two codes to differ and excludes head office accounts and
    ''' voucher source 1038. Credit takes Amount when crdr is below 4 and Debit takes it when crdr
    ''' is above 3, with 0 otherwise. A crdr 1 row of 500 gives Credit 500 and Debit 0, and a crdr 4
    ''' row gives the reverse.
    ''' </summary>
    Public Function GetInterBr(ByVal pBrCode As Integer) As DataTable
        GetInterBr = New DataTable
        Try
            Dim sQuery As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "select BranchCode,TransactionCode, Acno,Particulars,TDBatchNumber,auto as Recno ,VoucherType,crdr,scrollid, nvl(case " & _
                         " when crdr < 4 then Amount end,0) Credit ,  nvl(case " & _
                         " when crdr > 3 then Amount end,0) Debit  from Dailytransactions  where VoucherTakenFrom <> 1038 " & _
                         "and acno  not  in ( select  HOAccountNumber from BranchHOAccounts) " & _
                         " and TransactionCode <> branchCode and TransactionCode = " & pBrCode & " " & _
                         " union all " & _
                         " select BranchCode,TransactionCode, Acno,Particulars,TDBatchNumber,auto as Recno ,VoucherType,crdr,scrollid, " & _
                         " nvl(case  when crdr < 4 then Amount end,0) Credit, " & _
                         " nvl(case  when crdr > 3 then Amount end,0) Debit  " & _
                         " from  Dailytransactions   where VoucherTakenFrom <> 1038 and acno  not  in ( select  HOAccountNumber from BranchHOAccounts) " & _
                         " and TransactionCode <> branchCode and BranchCode = " & pBrCode & " "
            Else
                ' The same two halves in the other dialect, using isnull and the name = expression
                ' column syntax.
                sQuery = "select BranchCode,TransactionCode, Acno,Particulars,TDBatchNumber,auto as Recno ,VoucherType,crdr,scrollid, Credit = isnull(case " & _
                        " when crdr < 4 then Amount end,0) ,  Debit = isnull(case " & _
                        " when crdr > 3 then Amount end,0) " & vbTab & "  from Dailytransactions  where VoucherTakenFrom <> 1038 " & _
                        "and acno  not  in ( select  HOAccountNumber from BranchHOAccounts) " & _
                        " and TransactionCode <> branchCode and TransactionCode = " & pBrCode & " " & _
                        " union all " & _
                        " select BranchCode,TransactionCode, Acno,Particulars,TDBatchNumber,auto as Recno ,VoucherType,crdr,scrollid, " & _
                        " Credit = isnull(case  when crdr < 4 then Amount end,0) , " & _
                        " Debit = isnull(case  when crdr > 3 then Amount end,0) " & vbTab & " " & _
                        " from  Dailytransactions   where VoucherTakenFrom <> 1038 and acno  not  in ( select  HOAccountNumber from BranchHOAccounts) " & _
                        " and TransactionCode <> branchCode and BranchCode = " & pBrCode & " "
            End If
            GetInterBr = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBr", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Surety rows with authorised 0, joined to the customer for name and member number. A
    ''' BranchCode of 0 means every branch; any other value adds a BranchCode filter.
    ''' </summary>
    Public Function GetSuretyList(ByVal BranchCode As Integer) As DataTable
        GetSuretyList = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "Select Auto,CustNo,Customer.Name,Amount,Customer.MemberNo from SuretyMaster,Customer " & _
                    " WHERE SuretyMaster.CustNo=Customer.Code And SuretyMaster.authorised=0 "
            If BranchCode <> 0 Then
                sQuery = sQuery & " And BranchCode=" & BranchCode
            End If
            GetSuretyList = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuretyList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Parameterless overload. It delegates with branch code 0, which leaves out the branch filter.
    ''' </summary>
    Public Function GetSuretyList() As DataTable
        GetSuretyList = Nothing
        Try
            GetSuretyList = GetSuretyList(0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuretyList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' All RTGS bank master rows ordered by bank code. Outside Oracle, each column gets a quoted
    ''' alias, several with spaces, so column names differ by provider.
    ''' </summary>
    Public Function GetRTGSBankList() As DataTable
        GetRTGSBankList = Nothing
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " SELECT BankCode AS BankCode,BankName AS BankName,BranchName AS BranchName,BankAddr AS Address,Centre AS Centre, District AS District, State AS State,Contact1 AS Contact1,Contact2 AS Contact2,Contact3 AS Contact3" & _
                         " FROM RTGSBANKMASTER" & _
                         " ORDER BY BankCode "
            Else
                sQuery = "SELECT BankCode AS ""Bank Code"",BankName AS ""Bank Name"",BranchName AS ""Branch Name"",BankAddr AS ""Address"",Centre AS ""Centre"", District AS ""District"", State AS ""State"",Contact1 AS ""Contact1"",Contact2 AS ""Contact2"",Contact3 AS ""Contact3""" & _
                         " FROM RTGSBANKMASTER" & _
                         " ORDER BY BankCode"
            End If
            GetRTGSBankList = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSBankList", gModuleName)
        End Try
    End Function
    ' Gets cashier voucher deposit details
    Public Function GetCashierVoucherDepostit(ByVal pAutoNo As Integer) As DataTable
        ' Single cashier voucher credit row, looked up by auto number in the live
        ' DailyTransactions. The row must have VoucherTakenFrom 13, VoucherType 1 and crdr below
        ' 4.
        GetCashierVoucherDepostit = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = dbHelper.GetSelectQuery("Dailytransactions") & " where VoucherTakenFrom = 13 and VoucherType = 1 and  crdr < 4 and auto = " & pAutoNo
            GetCashierVoucherDepostit = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierVoucherDepostit", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Dated variant. It reads the month table that GetTrnMonthTableName picks for pTrnDate, and
    ''' returns Nothing at once when IsDateNull flags the date. GLAutoNo is the Auto of the matching
    ''' GL leg: same date and batch, crdr 1, FundsTrf 1, voucher type other than 1038, same amount,
    ''' and branch equal to the voucher's TransactionCode. Because it is a scalar subquery, at most
    ''' one such leg may match.
    ''' </summary>
    Public Function GetCashierVoucherDepostit(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As DataTable
        GetCashierVoucherDepostit = Nothing
        Try
            Dim sQuery As String = String.Empty
            If IsDateNull(pTrnDate) Then
                Return Nothing
            End If
            sQuery = " SELECT d.*, " & _
                     " (SELECT Auto From " & GetTrnMonthTableName(pTrnDate) & " p WHERE p.TrnDate=d.TrnDate AND p.TDBatchNumber=d.TDBatchNumber " & _
                     "AND p.CrDr=1 AND p.FundsTrf=1 AND p.VoucherType <> 1038 and p.amount = d.amount and p.branchcode = d.TransactionCode) GLAutoNo " & _
                     " FROM " & GetTrnMonthTableName(pTrnDate) & " d WHERE d.VoucherTakenFrom = 13 AND d.VoucherType = 1 AND d.crdr < 4 " & _
                     " AND d.auto = " & pAutoNo & " AND d.TrnDate='" & GetDateStringForSQL(pTrnDate) & "' AND d.BranchCode=" & pBranchCode
            GetCashierVoucherDepostit = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierVoucherDepostit", gModuleName)
        End Try
    End Function

    ' Gets cashier voucher withdrawal details
    Public Function GetCashierVoucherWith(ByVal pAutoNo As Integer) As DataTable
        ' Single cashier voucher debit row, looked up by auto number in the live
        ' DailyTransactions, with crdr above 3.
        GetCashierVoucherWith = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = dbHelper.GetSelectQuery("Dailytransactions") & " where VoucherTakenFrom = 13 and VoucherType = 1 and  crdr > 3 and auto = " & pAutoNo
            GetCashierVoucherWith = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierVoucherWith", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Withdrawal counterpart of the dated deposit lookup. The GL leg is matched on date, batch,
    ''' crdr 4, FundsTrf 1 and voucher type alone, with no amount or branch test, so the batch must
    ''' hold at most one such leg.
    ''' </summary>
    Public Function GetCashierVoucherWith(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As DataTable
        GetCashierVoucherWith = Nothing
        Try
            Dim sQuery As String = String.Empty
            If IsDateNull(pTrnDate) Then
                Return Nothing
            End If
            sQuery = " SELECT d.*, " & _
                     " (SELECT Auto From " & GetTrnMonthTableName(pTrnDate) & " p WHERE p.TrnDate=d.TrnDate AND p.TDBatchNumber=d.TDBatchNumber " & _
                     " AND p.CrDr=4 AND p.FundsTrf=1 AND p.VoucherType <> 1038 ) GLAutoNo " & _
                     " FROM " & GetTrnMonthTableName(pTrnDate) & " d WHERE d.VoucherTakenFrom = 13 AND d.VoucherType = 1 AND " & _
                     " d.crdr > 3 AND d.auto = " & pAutoNo & " AND d.TrnDate='" & GetDateStringForSQL(pTrnDate) & "' AND d.BranchCode=" & pBranchCode
            GetCashierVoucherWith = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierVoucherWith", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Change history of an account between two correction dates, for table codes 218 and 235. The
    ''' rows are limited to old limit amount, old drawing power and new rate entries. NewDesc is cut
    ''' at its first colon, so rows of one kind sort together. Date columns are returned raw unless
    ''' both mShowSecondDate and mBankNature are true. In that case each is replaced by its
    ''' RegionDateMst equivalent through a correlated lookup.
    ''' </summary>
    Public Function GetPartyStaChangeHis(ByVal pStaDate As Date, ByVal pEndDate As Date, ByVal pAcno As Double, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False) As DataTable
        GetPartyStaChangeHis = Nothing
        Dim sQuery As String = String.Empty
        Dim strColumn1 As String
        Dim strColumn2 As String

        Try
            If mShowSecondDate Then
                If mBankNature Then
                    strColumn1 = "  (Select RegionDate from RegionDateMst where Englishdate = CorrDate) as CorrDate "
                    strColumn2 = "  (Select RegionDate from RegionDateMst where Englishdate = EffectiveDate) as EffectiveDate "
                Else
                    strColumn1 = "  CorrDate  "
                    strColumn2 = "  EffectiveDate  "
                End If
            Else
                strColumn1 = "  CorrDate  "
                strColumn2 = "  EffectiveDate  "
            End If
            'limit amt we get in two rows, one with new value and one with old value. so we are removing those entries starting with 'old'
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle upper-cases the descriptions before the LIKE tests. The other branch uses
                ' mixed-case patterns and formats dates with SQLDATEFORMAT rather than
                ' GetDateStringForSQL, so its matching follows the column collation.
                sQuery = " select Acno ," & strColumn1 & " , SUBSTR(NewDesc ,0, INSTR(NewDesc,':')) as NewDesc, OldValue,NewValue, " & strColumn2 & _
                        " from ChangeHistory " & _
                        " where CorrDate between '" & GetDateStringForSQL(pStaDate) & "' and  '" & GetDateStringForSQL(pEndDate) & "' and TableCode  in (218,235)  " & _
                        " and acno = " & pAcno & _
                        " AND (UPPER(OldDesc) LIKE '%OLD LIMIT AMT%' OR UPPER(OldDesc) LIKE '%OLD DRAWINGPOWER%' or UPPER(NewDesc) like '%NEW RATE%' )" & _
                        " order by acno ,NewDesc ,TableCode "
            Else
                sQuery = " select Acno ," & strColumn1 & " , SUBSTRING(NewDesc ,0, CHARINDEX(':', NewDesc)) as NewDesc, " & _
                        " OldValue,NewValue, " & strColumn2 & " " & _
                        " from ChangeHistory  " & _
                        " where CorrDate between '" & pStaDate.ToString(SQLDATEFORMAT) & "' and  '" & pEndDate.ToString(SQLDATEFORMAT) & "' and TableCode  in (218,235)  " & _
                        " and acno = " & pAcno & _
                        "  AND (OldDesc LIKE '%Old Limit Amt%' OR OldDesc LIKE '%Old DrawingPower%' or NewDesc like '%New Rate%'  )" & _
                        " order by acno ,NewDesc ,TableCode"
            End If

            GetPartyStaChangeHis = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRTGSBankList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' All OCC bank master rows, code and name, ordered by bank code. Errors are thrown.
    ''' </summary>
    Public Function GetOCCBankList() As DataTable
        GetOCCBankList = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT BankCode,BankName" & _
                     " FROM OCCBankMaster" & _
                     " ORDER BY BankCode"
            GetOCCBankList = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOCCBankList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Every row of RegionDateMst, ordered by English date. This is the source that
    ''' GetRegionDateXML serialises.
    ''' </summary>
    Public Function GetRegionDateList() As DataTable
        GetRegionDateList = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT EnglishDate,RegionDate" & _
                     " FROM RegionDateMst" & _
                     " ORDER BY EnglishDate"
            GetRegionDateList = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRegionDateList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Serialises the whole region date table as XML text. An empty or Nothing table yields
    ''' String.Empty rather than a document with an empty root. The source table is disposed once
    ''' the text is built.
    ''' </summary>
    Public Function GetRegionDateXML() As String
        GetRegionDateXML = String.Empty
        Try
            Dim dtRegionDate As DataTable = GetRegionDateList()
            If Not dtRegionDate Is Nothing AndAlso dtRegionDate.Rows.Count > 0 Then
                Dim strBuild As New Text.StringBuilder
                strBuild.AppendLine("<?xml version=""1.0""?>")
                strBuild.AppendLine("<Date>")
                For Each dr As DataRow In dtRegionDate.Rows
                    ' Each entry becomes an element named N plus the English date formatted as
                    ' ddMMyyyy under en-US, so the eight digits do not depend on the thread
                    ' culture. The N prefix keeps the element name from starting with a digit,
                    ' which XML does not allow. The trimmed region date is the element's content.
                    strBuild.AppendLine(vbTab & String.Format("<N{0}>{1}</N{0}>", CDate(dr("EnglishDate")).ToString("ddMMyyyy", New System.Globalization.CultureInfo("en-US")).Trim(), dr("RegionDate").ToString().Trim()))
                Next
                strBuild.AppendLine("</Date>")
                GetRegionDateXML = strBuild.ToString
                strBuild = Nothing
            End If
            If Not dtRegionDate Is Nothing Then
                dtRegionDate.Dispose()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRegionDateXML", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A pBrokerType of 0 or less lists all brokers; a positive value keeps one broker type. The
    ''' inner join to Accounts drops brokers whose BrokerAcNo has no account row.
    ''' </summary>
    Public Function GetBrokerList(ByVal pBrokerType As Int16) As DataTable
        GetBrokerList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select B.Code, B.Descr, B.BrokerAcNo, B.BrokerType, A.Name from BrokerMaster B, Accounts A where b.BrokerAcNo = A.AcNo "
            If pBrokerType > 0 Then
                sQuery &= " And B.BrokerType = " & pBrokerType
            End If
            OpenDataTable(sQuery, GetBrokerList)

        Catch ex As Exception
            LANVOVEXError(ex, "GetBrokerList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A blank or whitespace currency lists every bond control; otherwise the currency match
    ''' ignores case. A Nothing pCurrency fails at Trim and is only logged, so an empty table comes
    ''' back.
    ''' </summary>
    Public Function GetBondControlList(ByVal pCurrency As String) As DataTable
        GetBondControlList = New DataTable
        Try
            Dim sQuery As String = String.Empty

            sQuery = "select Code, Description from BondControl "
            If pCurrency.Trim <> "" Then
                sQuery &= " where UPPER(Currency) = '" & Replace(pCurrency.ToUpper, "'", "''") & "' "
            End If
            sQuery &= " order by code"
            OpenDataTable(sQuery, GetBondControlList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetBondControlList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' PPO control codes with DA and medical allowance, excluding status 9, ordered by code.
    ''' </summary>
    Public Function GetPPOControlList() As DataTable
        GetPPOControlList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT Code, Description,DA,MedicalAllownce FROM PPOControl" & _
                     " WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 ORDER BY Code"
            OpenDataTable(sQuery, GetPPOControlList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetPPOControlList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A SellPurc of 0 lists authorised, active scripts, optionally of one ShareNature when
    ''' pScriptType is not empty. Any other SellPurc lists only scripts in which the customer holds
    ''' a positive balance, and pScriptType is ignored. This overload and the one taking mExchange
    ''' share a name but differ in parameter count.
    ''' </summary>
    Public Function GetShareScriptList(ByVal SellPurc As Short, ByVal CustomerCode As Integer, Optional ByVal pScriptType As String = "") As DataTable
        GetShareScriptList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If SellPurc = 0 Then
                sQuery = "SELECT ScriptCode,CompanyName FROM SharescriptMaster" & _
                         " WHERE " & GetIsNullForSQL() & "(Authorised,0)=1 AND " & GetIsNullForSQL() & "(Status,0) <> 9 " & IIf(pScriptType = "", "", " And ShareNature = '" & Replace(pScriptType, "'", "''") & "'") & " ORDER BY ScriptCode"
            Else
                sQuery = "SELECT s.ScriptCode,s.CompanyName FROM CustScriptBalanceMst c,SharescriptMaster s" & _
                         " WHERE c.ScriptCode=s.ScriptCode AND c.CustomerCode=" & CustomerCode & " AND c.Balance > 0" & _
                         " AND " & GetIsNullForSQL() & "(s.Authorised,0)=1 AND " & GetIsNullForSQL() & "(s.Status,0) <> 9 ORDER BY s.ScriptCode"
            End If
            OpenDataTable(sQuery, GetShareScriptList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetShareScriptList", gModuleName)
        End Try
    End Function
    ' Commemorative code list
    Public Function GetCommemoCode() As DataTable
        ' Commemorative codes whose status is exactly 0. A null status fails the equality and is
        ' left out.
        GetCommemoCode = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select Code,Description from CommemoRativeMst where status = 0 "
            OpenDataTable(sQuery, GetCommemoCode)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCommemoCode", gModuleName)
        End Try
    End Function
    Public Function GetDPLIST(ByVal mDPType As Int16) As DataTable
        ' Depository participants of one DP type, ordered by DPID.
        GetDPLIST = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select DPID,DPName from dpmaster where dptype = " & mDPType & " order by DPID"
            OpenDataTable(sQuery, GetDPLIST)
        Catch ex As Exception
            LANVOVEXError(ex, "GetDPLIST", gModuleName)
        End Try
    End Function
    Public Function GetDPClientList(ByVal mDPId As String) As DataTable
        ' Authorised, active clients of one depository participant. The DP id is trimmed and
        ' compared upper-cased, so stray spaces or letter case in the argument do not matter.
        GetDPClientList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select ClientId,ClientName from dpclientmaster where authorised = 1 and " & GetIsNullForSQL() & "(status,0) <> 9 " & _
                     "and UPPER(dpid)='" & Replace(mDPId.Trim.ToUpper, "'", "''") & "' order by ClientId"
            OpenDataTable(sQuery, GetDPClientList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetDPClientList", gModuleName)
        End Try
    End Function
    Public Function GetShareScriptList(ByVal mExchange As Int16) As DataTable
        ' Authorised, active share scripts listed on one exchange, ordered by script code.
        GetShareScriptList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select ScriptCode,CompanyName from ShareScriptMaster where authorised = 1 and " & GetIsNullForSQL() & "(status,0) <> 9 and stockexchg=" & mExchange & " order by ScriptCode"
            OpenDataTable(sQuery, GetShareScriptList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetShareScriptList", gModuleName)
        End Try
    End Function
    Public Function GetCMSCollectionAgentsList() As DataTable
        ' Authorised, active collection agents with their customer names. Only the agent code
        ' alias differs between providers.
        GetCMSCollectionAgentsList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT a.CollectionAgentCode AS AgentCode,c.Name FROM CMSCollAgentMst a, Customer c" & _
                         " WHERE a.CustomerNumber=c.Code AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND " & _
                         GetIsNullForSQL() & "(a.Authorised,0)=1 ORDER BY a.CollectionAgentCode "
            Else
                sQuery = "SELECT a.CollectionAgentCode AS ""Agent Code"",c.Name FROM CMSCollAgentMst a, Customer c" & _
                         " WHERE a.CustomerNumber=c.Code AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND " & _
                         GetIsNullForSQL() & "(a.Authorised,0)=1 ORDER BY a.CollectionAgentCode "
            End If

            OpenDataTable(sQuery, GetCMSCollectionAgentsList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCMSCollectionAgentsList", gModuleName)
        End Try
    End Function

    Public Function GetCMSList() As DataTable
        ' Every CMS pick-up point as code and name, with no status filter, unlike
        ' GetCMSPickUpPoints.
        GetCMSList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select Code,Name from cmspickuppointmst order by code"

            OpenDataTable(sQuery, GetCMSList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCMSList", gModuleName)
        End Try
    End Function
    Public Function GetCMSPickUpPoints() As DataTable
        ' The left outer join to Cities keeps pick-up points whose city code has no match, with a
        ' null City. Status 9 rows are excluded.
        GetCMSPickUpPoints = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " SELECT a.Code AS Code,a.Name AS Name,a.Add1 AS Add1,a.Add2 AS Add2,a.Add3 AS Add3,b.Name AS City,a.ContactName AS ContactPerson,a.ContactPhone AS ContactPhone,a.ContactMobile AS ContactMobile " & _
                         " FROM CMSPickUpPointMst a  LEFT OUTER JOIN Cities b ON  a.City=b.Code" & _
                         " WHERE " & GetIsNullForSQL() & "(a.Status,0) <> 9 ORDER BY a.Code "
            Else
                sQuery = " SELECT a.Code AS Code,a.Name AS Name,a.Add1 AS Add1,a.Add2 AS Add2,a.Add3 AS Add3,b.Name AS City,a.ContactName AS ""Contact Person"",a.ContactPhone AS ""Contact Phone"",a.ContactMobile AS ""Contact Mobile"" " & _
                         " FROM CMSPickUpPointMst a  LEFT OUTER JOIN Cities b ON  a.City=b.Code" & _
                         " WHERE " & GetIsNullForSQL() & "(a.Status,0) <> 9 ORDER BY a.Code "
            End If
            OpenDataTable(sQuery, GetCMSPickUpPoints)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCMSPickUpPoints", gModuleName)
        End Try
    End Function
    Public Function GetGlPlBalanceSheetAc() As DataTable
        ' GL accounts flagged with BalanceSheetType 1, whose account is not in status 9 and has
        ' Authorised 0 or null.
        GetGlPlBalanceSheetAc = New DataTable
        Dim sQuery As String
        Dim strGlPl As String = "GLPL"
        Try

            sQuery = " select g.acno,a.name from glpl g ,Accounts a where g.acno = a.acno  " & _
                      " and " & GetIsNullForSQL() & "(g.BalanceSheetType,0) = 1 and a.status <> 9 and " & _
                      GetIsNullForSQL() & "(a.Authorised,0) = 0 "
            OpenDataTable(sQuery, GetGlPlBalanceSheetAc)
        Catch ex As Exception
            LANVOVEXError(ex, "GetGlPlBalanceSheetAc", gModuleName)
        End Try
    End Function
    Public Function GetListForVaultTransfer(ByVal pCurrencyCode As String) As DataTable
        ' Vaults in one currency, excluding VaultBaseType 6 and status 9, with branch, GL account
        ' and en-US type description. Base types 1 to 5 get labels from the CASE; any other value
        ' shows a null label. The result starts as Nothing and errors are thrown.
        GetListForVaultTransfer = Nothing
        Try
            Dim sQuery As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " SELECT a.Code AS VaultCode,a.VaultType,d.Description AS VaultTypeDesc, " & _
                         " CASE a.VaultBaseType WHEN 1 THEN 'InCirculation' WHEN 2 THEN 'Storage' WHEN 3 THEN 'NewNotes' WHEN 4 THEN 'Destruction' WHEN 5 THEN 'FederalReserve' END AS VaultBaseType, " & _
                         " a.BranchCode AS BranchCode,b.Name AS BranchName,a.GLAcNo AS GLAcNo,c.Name AS GLAccountName " & _
                         " FROM VaultMaster a,BranchMaster b, Accounts c,VaultType d " & _
                         " WHERE a.BranchCode=b.Code AND a.GLAcNo=c.AcNo AND UPPER(a.CurrencyCode)='" & Replace(pCurrencyCode.ToUpper, "'", "''") & "' " & _
                         " AND a.VaultType=d.VaultType AND UPPER(d.LangID)='EN-US'  AND " & GetIsNullForSQL() & "(a.Status,0)<>9" & _
                         " AND a.VaultBaseType <> 6 ORDER BY a.BranchCode "
            Else
                sQuery = " SELECT a.Code AS ""Vault Code"",a.VaultType,d.Description AS ""VaultType Desc"", " & _
                         " CASE a.VaultBaseType WHEN 1 THEN 'InCirculation' WHEN 2 THEN 'Storage' WHEN 3 THEN 'NewNotes' WHEN 4 THEN 'Destruction' WHEN 5 THEN 'FederalReserve' END AS ""Vault Base Type"", " & _
                         " a.BranchCode AS ""Branch Code"",b.Name AS ""Branch Name"",a.GLAcNo AS ""GL AcNo"",c.Name AS ""GL Account Name"" " & _
                         " FROM VaultMaster a,BranchMaster b, Accounts c,VaultType d " & _
                         " WHERE a.BranchCode=b.Code AND a.GLAcNo=c.AcNo AND UPPER(a.CurrencyCode)='" & Replace(pCurrencyCode.ToUpper, "'", "''") & "' " & _
                         " AND a.VaultType=d.VaultType AND UPPER(d.LangID)='EN-US'  AND " & GetIsNullForSQL() & "(a.Status,0)<>9" & _
                         " AND a.VaultBaseType <> 6 ORDER BY a.BranchCode "
            End If
            GetListForVaultTransfer = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForVaultTransfer", gModuleName)
        End Try
    End Function
    Public Function GetHotKeys(ByVal pUserID As Integer) As DataTable
        ' Every hot key with its module. The left join attaches the user's own assignment when one
        ' exists, and its ModuleCode replaces the default. Keys are matched without regard to
        ' case.
        GetHotKeys = Nothing
        Try
            Dim sQuery As String
            sQuery = "SELECT a.HotKey,a.Descr," & GetIsNullForSQL() & "(b.ModuleCode,a.ModuleCode) AS ModuleCode" & _
                     " FROM HotKey a LEFT OUTER JOIN HotKeyUser b ON UPPER(a.HotKey)=UPPER(b.HotKey) AND b.UserID=" & pUserID & _
                     " ORDER BY a.HotKey"
            GetHotKeys = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHotKeys", gModuleName)
        End Try
    End Function
    Public Function GetIMFCodeNameOnlyLeaf() As DataTable
        ' IMF codes whose brlf flag is L, compared upper-cased so a lower-case flag also
        ' qualifies.
        GetIMFCodeNameOnlyLeaf = Nothing
        Try
            Dim sQuery As String = " select Code,Descr  from imfcodemaster where UPPER(brlf) = 'L'  "
            GetIMFCodeNameOnlyLeaf = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIMFCodeNameOnlyLeaf", gModuleName)
        End Try
    End Function
    Public Function GetSecurityIdList(ByVal mBaseCode As Int16) As DataTable
        ' Securities of one base code with headroom: securityAmount minus usedamount, nulls read
        ' as 0, must be above 0. The security must be authorised and have a status, with null read
        ' as 0, below 7. An amount of 800 with 300 used lists Amount 500.
        GetSecurityIdList = Nothing
        Try
            Dim sQuery As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " Select SecurityId,nvl(securityAmount,0)-nvl(usedamount,0) as Amount " & _
                         " from securitymaster " & _
                         " where securitybasecode = " & mBaseCode & "  and nvl(securityAmount,0)-nvl(usedamount,0)>0" & _
                         " and nvl(status,0) < 7 and nvl(authorised,0) = 1"
            Else
                sQuery = " Select SecurityId,isnull(securityAmount,0)-isnull(usedamount,0) as Amount " & _
                         " from securitymaster " & _
                         " where securitybasecode = " & mBaseCode & "  and isnull(securityAmount,0)-isnull(usedamount,0)>0" & _
                         " and isnull(status,0) < 7 and isnull(authorised,0) = 1"
            End If
            GetSecurityIdList = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityId", gModuleName)
        End Try
    End Function

    Public Function GetCapitalNotesAuto() As DataTable
        ' Distinct auto numbers of capital note issues with status 2 and isExpired 1 that have at
        ' least one bid record, because the join needs a match.
        GetCapitalNotesAuto = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select Distinct  c.Auto   From CapitalNoteIssue c, CapitalNoteBidRec cb " & _
                     " where c.Auto = cb.CapNoteAuto and c.status = 2 and c.isExpired = 1 "
            OpenDataTable(sQuery, GetCapitalNotesAuto)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCapitalNotesAuto", gModuleName)
        End Try
    End Function

    Public Function GetCPCSAcList() As DataTable
        ' CPCS account mappings, with Accounts joined twice to name both the CPCS account and the
        ' current account. Status 9 mappings are excluded.
        GetCPCSAcList = New DataTable
        Try
            Dim sQuery As String = " SELECT a.CPCSAcNo,b.Name AS CPCSAcName,a.CurrentAcNo,c.Name AS CurrentAcName" & _
                                   " FROM CPCSAccountsMapping a,Accounts b,Accounts c" & _
                                   " WHERE a.CPCSAcNo=b.AcNo AND a.CurrentAcNo=c.AcNo AND " & GetIsNullForSQL() & "(a.Status,0) <> 9" & _
                                   " ORDER BY a.CPCSAcNo "
            OpenDataTable(sQuery, GetCPCSAcList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCPCSAcList", gModuleName)
        End Try
    End Function

    Public Function GetGLACList(ByVal currenycode As String) As DataTable
        ' GL accounts of nature 41 in one currency, with the currency compared upper-cased.
        GetGLACList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select  G.ACno,a.Name  from GLPL G,accounts a " & _
                      " where G.acno = a.acno  and G.AccountNature=41 and UPPER(A.currencycode)='" & Replace(currenycode.ToUpper, "'", "''") & "'"
            OpenDataTable(sQuery, GetGLACList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetGLACList", gModuleName)
        End Try
    End Function
    ' For IBIT receiving
    Public Function GetGLACListCurrencywise(ByVal currencycode As Integer) As DataTable
        ' GL accounts of account type 1 whose currency's numeric code matches, resolved through
        ' the currency table and sorted by account number.
        GetGLACListCurrencywise = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select  G.ACno,a.Name,c.Numcode  from GLPL G,accounts a ,currency c " & _
                      " where G.acno = a.acno and a.currencycode=c.code  and C.NumCode=" & currencycode & " and  a.actype=1 order by g.acno"
            OpenDataTable(sQuery, GetGLACListCurrencywise)
        Catch ex As Exception
            LANVOVEXError(ex, "GetGLACListCurrencywise", gModuleName)
        End Try
    End Function

    Public Function GetACList() As DataTable
        ' GL accounts of nature 5 with their names, across all currencies.
        GetACList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = " select  G.ACno,a.Name  from GLPL G,accounts a  " & _
                      " where G.acno = a.acno  and G.AccountNature=5 "
            OpenDataTable(sQuery, GetACList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetACList", gModuleName)
        End Try
    End Function

    Public Function GetUserList() As DataTable
        ' Every user, ordered by AlphaCode, with UserName or User Name as the name alias depending
        ' on the provider. Errors are thrown under the GetBranchUsers label.
        GetUserList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT AlphaCode AS Code,Name AS UserName FROM Users ORDER BY AlphaCode"
            Else
                sQuery = "SELECT AlphaCode AS Code,Name AS ""User Name"" FROM Users ORDER BY AlphaCode"
            End If
            OpenDataTable(sQuery, GetUserList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchUsers", gModuleName)
        End Try
    End Function

    Public Function GetConstituentUserList(ByVal Constituent As Int16) As DataTable
        ' Lists every constituent user ordered by UserID. Only the name alias differs between
        ' providers.
        GetConstituentUserList = New DataTable
        Try
            Dim sQuery As String = String.Empty

            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT UserID AS Code,Name AS UserName FROM ConstituentUsers ORDER BY UserID "
            Else
                sQuery = "SELECT UserID AS Code,Name AS ""User Name"" FROM ConstituentUsers ORDER BY UserID "
            End If


            OpenDataTable(sQuery, GetConstituentUserList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchUsers", gModuleName)
        End Try
    End Function
    ' Function Added for the frmApplicationIncome
    Public Function GetRegiondate(ByVal pDate As Object) As DataTable
        ' Region date matching one English date. The date is quoted by GetDateStringForSQL, so the
        ' comparison follows that helper's format.
        GetRegiondate = New DataTable
        Try
            Dim sQuery As String = " Select RegionDate from RegionDateMst where Englishdate = '" & GetDateStringForSQL(pDate) & "' "
            OpenDataTable(sQuery, GetRegiondate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRegiondate", gModuleName)
        End Try
    End Function

    Public Function GetEmployeeList(ByVal pAcNo As Long) As DataTable
        ' Employees of another bank registered against an account, authorised and not in status 9.
        ' They are loaded into a table named EmpList.
        GetEmployeeList = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT EmpCode,EmpName,Designation,Limit" & _
                     " FROM OtherBankEMPMaster" & _
                     " WHERE AcNo=" & pAcNo & _
                     " AND " & GetIsNullForSQL() & "(Status,0) <> 9 AND " & GetIsNullForSQL() & "(Authorised,0)=1 ORDER BY EmpCode "
            GetEmployeeList = OpenDataTable(sQuery, "EmpList")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmployeeList", gModuleName)
        End Try
    End Function

    Public Function GetEmployeeListForSignView(ByVal pAcNo As Long) As DataTable
        ' Narrows GetEmployeeList to employees who have an authorised signature row, not in status
        ' 9, carrying a photo or a sign. The employee code is matched without regard to case.
        GetEmployeeListForSignView = Nothing
        Try
            Dim sQuery As String = String.Empty
            sQuery = "SELECT O.EmpCode,O.EmpName,O.Designation,O.Limit" & _
                     " FROM OtherBankEMPMaster O, Signatures S " & _
                     " WHERE UPPER(O.EmpCode)=UPPER(S.EmpCode) and O.AcNo=S.AcNo and S.Authorised=1 and (S.Status is null or S.Status<>9) and (S.Photo is not null or S.Sign Is Not Null) and O.AcNo=" & pAcNo & _
                     " AND " & GetIsNullForSQL() & "(O.Status,0) <> 9 AND " & GetIsNullForSQL() & "(O.Authorised,0)=1 ORDER BY O.EmpCode "
            GetEmployeeListForSignView = OpenDataTable(sQuery, "EmpList")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmployeeList", gModuleName)
        End Try
    End Function

    Public Function GetSecurityMaster() As DataTable
        ' Securities with status 0 or null and the customer's name as Description. No initial
        ' value is set, so a logged error returns Nothing.
        Dim strQ As String = String.Empty

        Try
            strQ = "select SM.SecurityId, c.Name as Description from SecurityMaster SM, Customer c where c.Code = sm.CustomerNo and " & GetIsNullForSQL() & "(sm.status,0)  = 0 "
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetSecurityMaster", gModuleName)
        End Try
    End Function


    Public Function GetSecurityMasterCorrList() As DataTable
        ' Authorised, active securities with no used amount, since null is read as 0. This is the
        ' set offered for correction.
        Dim sqlQuery As String = String.Empty
        GetSecurityMasterCorrList = Nothing
        Try
            sqlQuery = " SELECT s.SecurityId,s.CustomerNo,c.Name,s.SecurityBaseCode,s.SecurityAmount " & _
                        " FROM SecurityMaster s,Customer c WHERE  c.Code = s.CustomerNo AND " & GetIsNullForSQL() & "(s.Authorised,0) = 1 AND  " & _
                        GetIsNullForSQL() & "(s.Status,0) <> 9  AND " & GetIsNullForSQL() & "(s.UsedAmount,0) = 0 ORDER BY s.SecurityId "
            GetSecurityMasterCorrList = OpenDataTable(sqlQuery)
        Catch ex As Exception
            LANVOVEXError(ex, "GetSecurityMasterCorrList", gModuleName)
        End Try
    End Function
    Public Function GetSecurityAdvocateName() As DataTable
        ' Distinct non-null values of field 18 for security base code 25.
        GetSecurityAdvocateName = New DataTable
        Dim strQ As String
        Try
            strQ = "select Distinct(Valuev) From SecurityData where SecurityBaseCode = 25 and FieldNumber = 18 and Valuev is not null "
            OpenDataTable(strQ, GetSecurityAdvocateName)
        Catch ex As Exception
            LANVOVEXError(ex, "GetSecurityAdvocateName", gModuleName)
        End Try
    End Function
    Public Function GetSecurityValuerName() As DataTable
        ' Distinct non-null values of field 21 for security base code 25, built the same way as
        ' GetSecurityAdvocateName.
        GetSecurityValuerName = New DataTable
        Dim sqlQuery As String
        Try
            sqlQuery = " select Distinct(Valuev) from SecurityData where SecurityBaseCode = 25  and FieldNumber = 21  and Valuev is not null "
            OpenDataTable(sqlQuery, GetSecurityValuerName)
        Catch ex As Exception
            LANVOVEXError(ex, "GetSecurityValuerName", gModuleName)
        End Try
    End Function
    Public Function GetControllingBranchList(Optional ByVal pControllingGroup As Int16 = -99) As DataTable
        ' The default of -99, and any value up to 0, lists every controlling branch with status 0.
        ' A positive group adds a group filter, with null read as 0.
        GetControllingBranchList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            sQuery = "select c.BranchCode,c.BranchName,a.name as BankName from controllingbranchmaster c,Accounts a where c.acno=a.acno and c.Status = 0 "
            If pControllingGroup > 0 Then
                sQuery &= " and " & GetIsNullForSQL() & "(c.ControllingGroup,0) = " & pControllingGroup
            End If
            OpenDataTable(sQuery, GetControllingBranchList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetControllingBranchList", gModuleName)
        End Try
    End Function

    Public Function GetLcMasterList() As DataTable
        ' Letters of credit on accounts of base type 3 or 4 with remaining value. Remaining is
        ' RemAmount minus UseAmount, nulls read as 0, and must exceed 0; 500 and 200 give 300.
        ' Only authorised, status 0 rows with ModuleId 0 or null qualify.
        GetLcMasterList = New DataTable
        Dim strQ As String
        Try
            strQ = " select l.lcno,l.lcdate,l.acno,a.Name  as AccountName,l.amount,  (" & GetIsNullForSQL() & "(RemAmount,0) - " & GetIsNullForSQL() & "(UseAmount,0)) as RemAmount " & _
            " from lcmaster l  inner join accounts a on l.acno = a.acno and a.basetype in (3,4) " & _
            " left outer join accountmaster am on am.acno = a.acno  " & _
            " where " & GetIsNullForSQL() & "(L.ModuleId,0) = " & 0 & " and " & GetIsNullForSQL() & "(l.Status,0) = 0 " & _
            " and l.Authorised = 1 " & _
            " and (" & GetIsNullForSQL() & "(RemAmount,0) - " & GetIsNullForSQL() & "(UseAmount,0)) > 0 "
            OpenDataTable(strQ, GetLcMasterList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetLcMasterList", gModuleName)
        End Try
    End Function

    Public Function GetLoanSrNoList(ByVal pLoanStartDigits As Long) As DataTable
        GetLoanSrNoList = Nothing
        Dim sqlQuery As String = String.Empty

        Try
            ' Left(a.acno,10) is compared with the digits of pLoanStartDigits as text. For
            ' example, acno 1234567890123 matches pLoanStartDigits 1234567890, and its SrNo is
            ' 123, the last three characters.
            sqlQuery = " SELECT Right(a.AcNo,3) as SrNo,c.Code as CustNo,c.Name,l.Principle,l.InstalmentAmount,l.NextInstDate,l.NumberOfInst,l.DueInstalment,l.LoanMaturityDate " & _
                        " FROM LoanDetails l,Customer c, Accounts a WHERE Left(a.acno,10)='" & pLoanStartDigits & "' and l.acno = a.acno and a.customernumber=c.code " & _
                        " AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 ORDER BY a.acno "
            GetLoanSrNoList = OpenDataTable(sqlQuery)
        Catch ex As Exception
            LANVOVEXError(ex, "GetSecurityMasterCorrList", gModuleName)
        End Try
    End Function

    Public Function GetLoanResolutionList() As DataTable
        GetLoanResolutionList = Nothing
        Dim sqlQuery As String = String.Empty
        Try
            ' Society resolutions excluding status 9, with date and description. A logged failure
            ' returns Nothing.
            sqlQuery = " Select Code,ResolutionDate,Description from SocietyResolutionMst where " & GetIsNullForSQL() & "(status,0) <> 9 "
            GetLoanResolutionList = OpenDataTable(sqlQuery)
        Catch ex As Exception
            LANVOVEXError(ex, "GetSecurityMasterCorrList", gModuleName)
        End Try
    End Function

    Public Function GetParaentAppllicationForCards(ByVal pBranchCode As Integer, ByVal pCardCategory As Short) As DataTable
        Dim sqlQuery As String = String.Empty

        Try
            ' Parent card applications: client level above 0, production status 100, and a
            ' matching category with null read as 0, in request order. CardNumber shows the new
            ' card number when set, else the original. No initial value is set, so a logged
            ' failure returns Nothing.
            sqlQuery = " Select CR.ContractReference, CR.CustNo, CR.AcNo, A.Name, " & GetIsNullForSQL() & "(CR.NewCardNumber,CR.CardNumber) as CardNumber, CR.RecordDate, CR.EmbossLine1, CR.BirthPlace, CR.ClientLimit " & _
                        " from Accounts a, CustomerCardRequest CR where CR.Acno=A.Acno " & _
                        " and CR.ClientLevel > 0 and CR.CardProdStatus = " & 100 & " and " & GetIsNullForSQL() & "(CR.CardCategory,0)=" & pCardCategory & " Order by CR.Auto"

            GetParaentAppllicationForCards = OpenDataTable(sqlQuery)
        Catch ex As Exception
            LANVOVEXError(ex, "GetParaentAppllicationForCards", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Function to fetch InterBranch Data
    ''' </summary>
    ''' <param name="pBrCode">BranchCode</param>
    ''' <param name="TranTaken">TransactionTaken: 1=TransactionCode;  2=BranchCode</param>
    ''' <param name="ack">Acknowlegement: 1=Not Approved Transactions;  2=All Transactions</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetInterBrData(ByVal pBrCode As Integer, ByVal TranTaken As Int16, ByVal ack As Int16, Optional ByVal workingDate As Date = Nothing) As DataTable
        ' TranTaken 1 selects rows whose TransactionCode is the branch, and 2 selects rows whose
        ' BranchCode is the branch. Both leave out head office and BrHO accounts, voucher source
        ' 1038, and entries where the two codes agree. Credit and Debit split Amount by crdr, as
        ' in GetInterBr. An ack of 1 drops rows whose Auto is already in InterBranchApproved.
        GetInterBrData = Nothing

        Try
            Dim sQuery As String

            Select Case TranTaken
                Case 1
                    sQuery = " select BranchCode,Auto,trnDate,TransactionCode, Acno,Particulars,TDBatchNumber,auto as Recno ,VoucherType,crdr,scrollid, " & GetIsNullForSQL() & "(case " & _
                         " when crdr < 4 then Amount end,0) As Credit, " & _
                         " " & GetIsNullForSQL() & "(case  when crdr > 3 then Amount end,0) As Debit " & _
                         " from Dailytransactions  where VoucherTakenFrom <> 1038  " & _
                         "and acno  not  in (select HOAccountNumber from BranchHOAccounts) " & _
                         "and acno  not  in ( select BrHOAcno from BranchHOAccounts where BrHOAcno is not null) " & _
                         " and TransactionCode <> branchCode and TransactionCode = " & pBrCode & " "

                Case 2
                    sQuery = " select BranchCode,Auto,trnDate,TransactionCode, Acno,Particulars,TDBatchNumber,auto as Recno ,VoucherType,crdr,scrollid, " & _
                            " " & GetIsNullForSQL() & "(case  when crdr < 4 then Amount end,0) As Credit , " & _
                            " " & GetIsNullForSQL() & "(case  when crdr > 3 then Amount end,0) As Debit " & _
                            " from  Dailytransactions  where VoucherTakenFrom <> 1038 and acno  not  in ( select  HOAccountNumber from BranchHOAccounts) " & _
                            " and acno  not  in ( select BrHOAcno from BranchHOAccounts where BrHOAcno is not null) " & _
                            " and TransactionCode <> branchCode and BranchCode = " & pBrCode & " "

            End Select
            If ack = 1 Then
                sQuery &= " and Auto not in (select DailyAuto From InterBranchApproved)"
                ' A Date left at its default compares equal to Nothing, so the date filter is
                ' added only when the caller passes a real date.
                If workingDate <> Nothing Then
                    sQuery &= " and trnDate ='" & GetDateStringForSQL(workingDate) & "'"
                End If

            End If

            GetInterBrData = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBrData", gModuleName)
        End Try
    End Function

    Public Function GetCityForLocation() As DataTable
        GetCityForLocation = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Every city as code and name. The Return skips the Nothing assigned above, and a
            ' logged failure returns Nothing.
            strQ = " Select Code, Name From Cities "
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCityForLocation", gModuleName)
        End Try
    End Function
    Public Function GetCFAAccountList(ByVal mBranchCode As Integer, ByVal mAcType As Short, ByVal mIsBorrower As Boolean) As DataTable
        ' Accounts of base type 5 at one branch with the given type code, excluding status 9.
        ' mIsBorrower picks between isborrowertype 1 and a nonzero BorrowerAcType. OldAcno keeps
        ' the mapped old number up to its first hyphen, so AB-77 gives AB.
        GetCFAAccountList = Nothing
        Dim strQ As String = String.Empty
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                strQ = " Select a.acno,a.name,at.AlphaCode, substr(acm.OldAcno,1,Instr(acm.OldAcno,'-') - 1) as OldAcno " & _
                         " from accounttype at,accounts a  " & _
                         " left outer join AccountMapping acm on acm.Acno = a.Acno " & _
                         " where(at.Code = a.actype And a.branchcode = " & mBranchCode & _
                         " And at.BaseType = a.BaseType And a.BaseType = 5) " & _
                         " and a.status <> 9 and at.code = " & mAcType & _
                         " and " & IIf(mIsBorrower, " " & GetIsNullForSQL() & "(isborrowertype,0) = 1 ", " " & GetIsNullForSQL() & "(BorrowerAcTYpe,0) <> 0 ") & _
                         " order by a.acno "
            Else
                strQ = " Select a.acno,a.name,at.AlphaCode, substring(acm.OldAcno,1,charindex('-',acm.OldAcno) - 1) as OldAcno " & _
                         " from accounttype at,accounts a  " & _
                         " left outer join AccountMapping acm on acm.Acno = a.Acno " & _
                         " where(at.Code = a.actype And a.branchcode = " & mBranchCode & _
                         " And at.BaseType = a.BaseType And a.BaseType = 5) " & _
                         " and a.status <> 9 and at.code = " & mAcType & _
                         " and " & IIf(mIsBorrower, " " & GetIsNullForSQL() & "(isborrowertype,0) = 1 ", " " & GetIsNullForSQL() & "(BorrowerAcTYpe,0) <> 0 ") & _
                         " order by a.acno "
            End If

            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCityForLocation", gModuleName)
        End Try
    End Function
    Public Function GetDrawerName() As DataTable
        GetDrawerName = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Distinct drawee names from IBC, skipping null and empty values, since both become an
            ' empty string before the test.
            strQ = " Select distinct DraweeName as DrawerName from ibc where  " & GetIsNullForSQL() & "(DraweeName,'') <> '' "
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCityForLocation", gModuleName)
        End Try
    End Function
    Public Function GetAcceptorName() As DataTable
        GetAcceptorName = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Distinct acceptor names from IBC, with null and empty values skipped in the same
            ' way.
            strQ = " SElect distinct AcceptorName as AcceptorName from ibc where  " & GetIsNullForSQL() & "(AcceptorName,'') <> '' "
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetCityForLocation", gModuleName)
        End Try
    End Function

    Public Function GetAutoNoByDate(ByVal pBrCode As Integer, ByVal pDate As Date) As DataTable
        Try
            ' All columns of the month table that GetTrnMonthTableName picks for pDate, for one
            ' branch and that date. They are loaded into a table named CheckSameTrn, like
            ' GetAutoNo does for the live table.
            Dim sQuery As String = " select * from " & GetTrnMonthTableName(pDate) & " where branchcode = " & pBrCode & " and trndate = '" & GetDateStringForSQL(pDate) & "' "
            GetAutoNoByDate = OpenDataTable(sQuery, "CheckSameTrn")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNoByDate", gModuleName)
        End Try
    End Function

    Public Function GetBranchListForBudget(ByVal BudgetId As Integer) As DataTable
        GetBranchListForBudget = Nothing
        Dim strSQL As String = String.Empty

        Try
            ' Branches that take part in one budget, with active, authorised detail rows. The left
            ' outer join gives null code and name for a detail whose branch has no master row.
            strSQL = "select B.code,b.Name from BudgetDetails d left outer join branchmaster b on d.branchcode=b.code where d.budgetid=" & BudgetId & " and " & GetIsNullForSQL() & "(d.status,0) <> 9 and " & GetIsNullForSQL() & "(d.authorised,0)=1"

            GetBranchListForBudget = OpenDataTable(strSQL)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchListForBudget", gModuleName)
        End Try
    End Function

    Public Function GetCustomerGroupList() As DataTable
        GetCustomerGroupList = Nothing
        Try
            ' All customer group master rows, with the select text supplied by
            ' dbHelper.GetSelectQuery. Errors are thrown.
            Dim sQuery As String = dbHelper.GetSelectQuery("CustomerGroupMaster")
            GetCustomerGroupList = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerGroupList", gModuleName)
        End Try
    End Function

    Public Function GetAcNoListByCustomerID(ByVal lngCustID As Long) As DataTable
        GetAcNoListByCustomerID = Nothing
        ' Accounts of one customer with authorised 0 and status, null read as 0, other than 9.
        ' They are loaded into a table named Accounts.
        Dim sqlQuery As String = "Select AcNo, Name,CustomerNumber, AcType, BaseType from Accounts where " & GetIsNullForSQL() & "(status,0) <> 9 and authorised=0 "
        Try
            sqlQuery &= " and CustomerNumber=" & lngCustID
            GetAcNoListByCustomerID = OpenDataTable(sqlQuery, "Accounts")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcNoListByCustomerID", gModuleName)
        End Try
    End Function

    Public Function GetMasBankList(ByVal pIsForMas As Int16) As DataTable
        GetMasBankList = New DataTable
        Try
            Dim sQuery As String = String.Empty
            ' Constituent banks with a given IsMas value. Name is aliased as BankName and City as
            ' BranchName, so the columns line up with GetBankList's Oracle names.
            sQuery = "Select Bankcode as Code ,Name as BankName,City as BranchName from constituentbank where ismas = " & pIsForMas
            OpenDataTable(sQuery, GetMasBankList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetMasBankList", gModuleName)
        End Try
    End Function


    Public Function GetGoldSecurityValuerName() As DataTable
        GetGoldSecurityValuerName = New DataTable
        Dim sqlQuery As String
        Try
            ' Distinct non-null values of field 98 for security base code 2, built the same way as
            ' the other SecurityData name lists.
            sqlQuery = " select Distinct(Valuev) from SecurityData where SecurityBaseCode = 2  and FieldNumber = 98 and Valuev is not null "
            OpenDataTable(sqlQuery, GetGoldSecurityValuerName)
        Catch ex As Exception
            LANVOVEXError(ex, "GetGoldSecurityValuerName", gModuleName)
        End Try
    End Function
    Public Function GetIBCDrawerName() As DataTable
        GetIBCDrawerName = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Drawer entries from DrawerAcceptorMaster, those with DrawerAcceptor 1.
            ' GetIBCAcceptorName reads the same table with 2.
            strQ = " Select Code, Name as DrawerName From DrawerAcceptorMaster Where DrawerAcceptor = 1 "
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetIBCDrawerName", gModuleName)
        End Try
    End Function
    Public Function GetIBCAcceptorName() As DataTable
        GetIBCAcceptorName = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Acceptor entries from DrawerAcceptorMaster, those with DrawerAcceptor 2.
            strQ = " Select Code, Name as AcceptorName From DrawerAcceptorMaster Where DrawerAcceptor = 2 "
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetIBCAcceptorName", gModuleName)
        End Try
    End Function
    Public Function GETIBITREspondingList(ByVal mBrCode As Integer, ByVal mRespCRDR As Short, ByVal mIBITCode As Integer) As DataTable
        GETIBITREspondingList = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Authorised IBIT entries in status 1 or 2 for a referring branch, matching the given
            ' indicator and IBIT code.
            strQ = " select IBITNO,Year,Amount,Favouring from ibit where status in (1,2) and ind = " & mRespCRDR & "  and authorised = 1 and refbranch = " & mBrCode & " and ibitcode = " & mIBITCode
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GETIBITREspondingList", gModuleName)
        End Try
    End Function
    Public Function GetVendorList() As DataTable
        GetVendorList = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Active vendors with their own-bank account. The left join keeps vendors whose
            ' SelfBankAcNo has no account row, with a null AcName.
            strQ = " Select v.Code,v.SelfBankAcNo AcNo,a.Name AcName,v.OtherBankAcNo,v.OtherBankAcDetail,v.Name as VendorName,v.VendorCity,v.Phone1,v.Phone2,v.ContactPerson " & _
                   " from VendorMaster v left outer join Accounts a on v.SelfBankAcNo=a.acno where (v.status is null or v.status<>9)"
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetVendorList", gModuleName)
        End Try
    End Function
    Public Function GetTCBeneficiaryList() As DataTable
        GetTCBeneficiaryList = Nothing
        Dim strQ As String = String.Empty
        Try
            ' TC beneficiaries whose status is null or anything but 9, with name parts, addresses
            ' and phone numbers.
            strQ = " select code, Title,FirstName,MiddleName,LastName,ResAddress1,ResAddress2,ResAddress3,ResCity,ResPhone1,ResPhone2,OffPhone1,OffPhone2,CellPhone " & _
                    " from TCBeneficiaryMaster  where (status is null or status<>9)"
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetTCBeneficiaryList", gModuleName)
        End Try
    End Function
    Public Function GetEmployerList() As DataTable
        GetEmployerList = Nothing
        Dim strQ As String = String.Empty
        Try
            ' Every employer with a city name. The left join keeps employers whose city code has
            ' no match, with a null City.
            strQ = " Select e.Code,e.EmployerName,EmployerAdd1,e.EmployerAdd2,e.EmployerAdd3,c.Name as City " & _
                    " from EmployerMaster e left outer join cities c on e.EmployerCity=c.code"
            Return OpenDataTable(strQ)
        Catch ex As Exception
            LANVOVEXError(ex, "GetEmployerList", gModuleName)
        End Try
    End Function

    Public Function GetTerminalList() As DataTable
        Try
            ' Every terminal with its node address and attached flag. Errors are thrown, so a
            ' normal return always carries OpenDataTable's result.
            Dim sQuery As String = "Select Code,NodeAddress,Attached From Terminals"
            GetTerminalList = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTerminalList", gModuleName)
        End Try
    End Function

    Public Function GetDepositoryCustomer() As DataTable
        GetDepositoryCustomer = New DataTable
        Dim strCustomer As String
        Try
            ' Authorised, active depository clients as customer number and client name. The rows
            ' are ordered by ClientId even though that column is not selected.
            strCustomer = " select Custno,ClientName from dpclientmaster where authorised = 1 and " & GetIsNullForSQL() & "(status,0) <> 9 order by ClientId"
            OpenDataTable(strCustomer, GetDepositoryCustomer)
        Catch ex As Exception
            LANVOVEXError(ex, "GetDepositoryCustomer", gModuleName)
        End Try
    End Function

    Public Function GetPortfolioCustomer() As DataTable
        GetPortfolioCustomer = New DataTable
        Dim strQ As String
        Try
            ' Authorised portfolio master customers with their names, ordered by customer number.
            strQ = " select a.Custno, b.Name  from PMmaster a, customer b where a.custno = b.code and a.authorised = 1 order by a.custno"
            OpenDataTable(strQ, GetPortfolioCustomer)
        Catch ex As Exception
            LANVOVEXError(ex, "GetPortfolioCustomer", gModuleName)
        End Try
    End Function
    Public Function GetFundSupportersList() As DataTable
        GetFundSupportersList = New DataTable
        Dim strQ As String
        Try
            ' Every fund supporter as code and description, with no filter. A logged failure
            ' returns the empty table made at entry.
            strQ = " select Code, Descr from FundSupporter"
            OpenDataTable(strQ, GetFundSupportersList)
        Catch ex As Exception
            LANVOVEXError(ex, "GetFundSupportersList", gModuleName)
        End Try
    End Function
End Class
