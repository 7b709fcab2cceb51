' Reads and updates per-branch account type settings stored in AccountTypeBranchParameters,
' usually joined with AccountType. It returns single parameter rows, lists of account types a
' branch may open under various filters, individual flags, and helpers for account numbers shared
' across currencies. Every method builds a SQL string, switching on DBType where SQL Server and
' Oracle syntax differ. It runs the query through OpenDataTable, ExecuteScalar or ExecuteQuery and
' rethrows any failure through LANVOVEXError together with gModuleName. The opening lists report
' the next account number as LastAccountNumber plus one, and UpdateLastAccountNumber is the method
' here that writes that column back.
Imports System.Data
Imports Solroza.Banking.CBS.CBSFunction
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dAccountTypeBR : Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch so that wrapped errors carry this class's full name.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountTypeBR"
    ''' <summary>
    ''' Used in GetRecord's select and as the name given to several returned DataTables.
    ''' </summary>
    Protected Const TableName As String = "AccountTypeBranchParameters"

    ''' <summary>
    ''' Looks up the parameter row for one account type, branch and currency. The currency match is
    ''' case-insensitive because both sides are upper-cased, and any apostrophe in CurrencyCode is
    ''' doubled so the literal stays closed. The optional dt is passed on to OpenDataTable along
    ''' with TableName.
    ''' </summary>
    Public Function GetRecord(ByVal AccountTypeID As Short, ByVal BranchID As Integer, ByVal CurrencyCode As String, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQLQuery As String
        Try
            strSQLQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & AccountTypeID & " and BranchCode = " & BranchID & " and UPPER(CurrencyCode) = '" & CurrencyCode.ToUpper.Replace("'", "''") & "'"
            GetRecord = OpenDataTable(strSQLQuery, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Writes the caller's table back through UpdateDataTable and returns its Boolean result. Any
    ''' exception is wrapped and rethrown, so a failure never comes back as False from this method.
    ''' </summary>
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = Me.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest ReceiptNumber stored for a branch and account type, optionally
    ''' restricted to one ReceiptAlpha. It returns the stored maximum as it is, without adding one.
    ''' </summary>
    Function GetNextFDRNoForAlpha(ByVal pReceiptAlpha As String, ByVal pBranchCode As Integer, ByVal pAcType As Integer) As Integer
        Try
            Dim strsql As String
            Dim strCondition As String
            Dim rsTemp As DataTable
            strCondition = String.Empty
            strsql = " Select max(ReceiptNumber) " _
                & " from accounttypeBranchParameters " _
                & " where BranchCode = " & pBranchCode & " and Code = " & pAcType
            ' A blank or all-space alpha adds no alpha condition, so the maximum is taken across
            ' every ReceiptAlpha of that type in the branch.
            If pReceiptAlpha.Trim <> "" Then
                strCondition = " And UPPER(ReceiptAlpha) = '" & pReceiptAlpha.ToUpper.Replace("'", "''") & "' "
            End If
            strsql = strsql & strCondition
            rsTemp = Me.OpenDataTable(strsql, "", True)
            ' An aggregate with no matching rows still returns one row holding NULL, so the IsNull
            ' check is the usual route to 0. The row-count check covers an empty table.
            If rsTemp.Rows.Count = 0 Then Return 0
            If rsTemp.Rows(0).IsNull(0) Then Return 0
            Return rsTemp.Rows(0).Item(0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextFDRNoForAlpha", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists account types that can be opened in a branch on a working date, for any currency.
    ''' vWorkingdate is an Object converted with CDate, so a value CDate cannot convert throws and
    ''' is rethrown wrapped. The fourth column is the branch's LastAccountNumber plus one, and NULL
    ''' counts as 0, so it gives 1.
    ''' </summary>
    Public Function GetValidListForAcOpening _
        (ByVal pBranchId As Integer, ByVal vWorkingdate As Object _
        , Optional ByVal dt As DataTable = Nothing, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try
            Dim strsql, strShanAttachCondition As String

            strShanAttachCondition = String.Empty
            ' customerBaseType selects one character position in AllowedCustomerType, and that
            ' character must be 1. For example, 3 becomes substring(AllowedCustomerType,3,1)=1.
            ' Unlike the later overloads, rows whose AllowedCustomerType is NULL fail this test
            ' and drop out. A DBType other than the two handled adds no condition.
            If customerBaseType > 0 Then
                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER
                        strShanAttachCondition &= " and substring(AllowedCustomerType," & customerBaseType & ",1)=1 "
                    Case DataBaseTypeEnum.ORACLE
                        strShanAttachCondition &= " and substr(AllowedCustomerType," & customerBaseType & ",1)=1 "
                End Select
            End If
            strsql = _
                "Select A.Code,A.AlphaCode,A.BaseType," _
                & GetIsNullForSQL() _
                & "(B.LastAccountNumber,0)+1,A.CurrencyCode" _
                & " From AccountType A,AccountTypeBranchParameters B " _
                & " Where '" & CDate(vWorkingdate).ToString(SQLDATEFORMAT()) _
                & "' Between A.StartingFromDate And A.EndingDate" _
                & " And B.Code=A.Code" _
                & " And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode)" _
                & " And B.Live=1 And B.BranchCode=" & pBranchId _
                & " AND " & GetIsNullForSQL() & "(A.SocOrMemType,0)<>2 " _
                & strShanAttachCondition _
                & " Order By A.BaseType,A.Code"
            Return OpenDataTable(strsql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForAcOpening", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same join and date window as the opening list, plus NPAAcType and AccountName. Each extra
    ''' filter is optional: pBaseType of 0 or below, or an empty currency or scheme nature, leaves
    ''' that filter out. The currency and scheme values are upper-cased and have apostrophes
    ''' doubled. Rows come back ordered by base type, then code.
    ''' </summary>
    Public Function GetValidAcTypeListByBaseType(ByVal pBranchID As Long, ByVal vWorkingdate As Object, _
                                                 ByVal pBaseType As Integer, Optional ByVal pCurrencyCode As String = "", Optional ByVal pSchemeNature As String = "") As DataTable
        Dim strSQL As String
        Try
            strSQL = _
               "Select A.Code,A.AlphaCode,A.BaseType," _
               & GetIsNullForSQL() _
               & "(B.LastAccountNumber,0)+1,A.CurrencyCode,A.NPAAcType,A.AccountName" _
               & " From AccountType A,AccountTypeBranchParameters B " _
               & " Where '" & CDate(vWorkingdate).ToString(SQLDATEFORMAT()) _
               & "' Between A.StartingFromDate And A.EndingDate" _
               & " And UPPER(A.CurrencyCode)=UPPER(B.CurrencyCode)" _
               & " And B.Code=A.Code And B.Live=1 And B.BranchCode=" & pBranchID

            If pBaseType > 0 Then
                strSQL = strSQL & " And A.BaseType=" & pBaseType
            End If

            If pCurrencyCode <> "" Then
                strSQL = strSQL & " And UPPER(A.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If

            If pSchemeNature <> "" Then
                strSQL = strSQL & " And UPPER(A.SchemeNature)='" & pSchemeNature.ToUpper.Replace("'", "''") & "'"
            End If

            strSQL = strSQL & " Order By A.BaseType,A.Code"

            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidAcTypeListByBaseType", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Currency-specific opening list. The next-number column is computed across all currency rows
    ''' of the type in the branch, not only the joined row.
    ''' </summary>
    Public Function GetValidListForAcOpening _
        (ByVal pBranchId As Integer, ByVal pWorkingdate As Date _
        , ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try
            Dim strsql, strShanAttachCondition As String

            strShanAttachCondition = String.Empty
            ' When getBankNature returns 10, types flagged in IsBorrowerType or BorrowerActype are
            ' removed. NULL in either column counts as 0, so such rows are kept.
            If getBankNature() = 10 Then
                strShanAttachCondition &= " and " & GetIsNullForSQL() & "(A.IsBorrowerType,0) = 0 and " & GetIsNullForSQL() & "(a.BorrowerActype,0) = 0 "
            End If

            ' Here a NULL AllowedCustomerType means no restriction, so it passes for any
            ' customerBaseType.
            If customerBaseType > 0 Then
                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substring(AllowedCustomerType," & customerBaseType & ",1)=1) "
                    Case DataBaseTypeEnum.ORACLE
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substr(AllowedCustomerType," & customerBaseType & ",1)=1) "
                End Select
            End If
            Dim maxSqlstr As String
            ' Correlated subquery: it takes the largest LastAccountNumber over every currency row
            ' for B.Code in this branch and adds one. For example, rows holding 40 and 55 give 56,
            ' and all-NULL or no rows give 1. This matches UpdateLastAccountNumber, which writes
            ' every currency row of the type at once.
            maxSqlstr = "(select " & GetIsNullForSQL() & "(max(LastAccountNumber),0) + 1 from AccountTypeBranchParameters where code = B.Code and branchcode=" & pBranchId & ")"
            strsql = _
                "Select A.Code,A.AlphaCode,A.BaseType," & maxSqlstr _
                & ",A.CurrencyCode,A.AccountName" _
                & " From AccountType A,AccountTypeBranchParameters B " _
                & " Where '" & pWorkingdate.ToString(SQLDATEFORMAT()) _
                & "' Between A.StartingFromDate And A.EndingDate" _
                & " And B.Code=A.Code" _
                & " And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode)" _
                & " And B.Live=1" _
                & " And B.BranchCode=" & pBranchId _
                & " And UPPER(A.CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'" _
                & " AND " & GetIsNullForSQL() & "(A.SocOrMemType,0)<>2 " _
                & strShanAttachCondition _
                & " Order By A.BaseType,A.Code "
                Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForAcOpening", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Variant of the currency-specific opening list that keeps only types where IsBorrowerType or
    ''' BorrowerActype is non-zero. That is the exact complement of the filter the bank-nature-10
    ''' branch applies in GetValidListForAcOpening.
    ''' </summary>
    Public Function GetValidListForAcOpeningCFA _
        (ByVal pBranchId As Integer, ByVal pWorkingdate As Date,
   ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try
            Dim strsql, strShanAttachCondition As String

            strShanAttachCondition = String.Empty
            If customerBaseType > 0 Then
                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substring(AllowedCustomerType," & customerBaseType & ",1)=1) "
                    Case DataBaseTypeEnum.ORACLE
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substr(AllowedCustomerType," & customerBaseType & ",1)=1) "
                End Select
            End If
            Dim maxSqlstr As String
            maxSqlstr = "(select " & GetIsNullForSQL() & "(max(LastAccountNumber),0) + 1 from AccountTypeBranchParameters where code = B.Code and branchcode=" & pBranchId & ")"
            strsql = _
                "Select A.Code,A.AlphaCode,A.BaseType," & maxSqlstr _
                & ",A.CurrencyCode,A.AccountName" _
                 & " From AccountType A,AccountTypeBranchParameters B " _
                 & " Where '" & pWorkingdate.ToString(SQLDATEFORMAT()) _
                 & "' Between A.StartingFromDate And A.EndingDate" _
                 & " And B.Code=A.Code" _
                 & " And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode)" _
                 & " And B.Live=1" _
                 & " And B.BranchCode=" & pBranchId _
                          & " And UPPER(A.CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'" _
                 & " AND " & GetIsNullForSQL() & "(A.SocOrMemType,0)<>2 and (" & GetIsNullForSQL() & "(A.IsBorrowerType,0) <> 0 or " & GetIsNullForSQL() & "(a.BorrowerActype,0) <> 0) " _
                 & strShanAttachCondition _
                & " Order By A.BaseType,A.Code"
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForAcOpening", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same query shape as the currency-specific opening list, but it keeps only base types 4 and 5
    ''' whose SocOrMemType is 2. The customer-type rule still lets NULL AllowedCustomerType through.
    ''' </summary>
    Public Function GetValidListOfMemAcTypesForAcOpening _
         (ByVal pBranchId As Integer, ByVal pWorkingdate As Date, ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Int16 = 0) As DataTable
        Try
            Dim strsql, strShanAttachCondition As String

            strShanAttachCondition = String.Empty
            If customerBaseType > 0 Then
                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substring(AllowedCustomerType," & customerBaseType & ",1)=1) "
                    Case DataBaseTypeEnum.ORACLE
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substr(AllowedCustomerType," & customerBaseType & ",1)=1) "
                End Select
            End If
            Dim maxSqlstr As String
            maxSqlstr = "(select " & GetIsNullForSQL() & "(max(LastAccountNumber),0) + 1 from AccountTypeBranchParameters where code = B.Code and branchcode=" & pBranchId & ")"
            strsql = _
            "Select A.Code,A.AlphaCode,A.BaseType," & maxSqlstr _
            & ",A.CurrencyCode,A.AccountName" _
            & " From AccountType A,AccountTypeBranchParameters B " _
            & " Where '" & pWorkingdate.ToString(SQLDATEFORMAT()) _
            & "' Between A.StartingFromDate And A.EndingDate" _
            & " And B.Code=A.Code" _
            & " And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode)" _
            & " And B.Live=1" _
            & " And B.BranchCode=" & pBranchId _
            & " And UPPER(A.CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'" _
            & " AND A.BaseType IN(4,5) AND " & GetIsNullForSQL() & "(A.SocOrMemType,0)=2 " _
            & strShanAttachCondition _
            & " Order By A.BaseType,A.Code"
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListOfMemAcTypes", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Opening list for mobile use. It requires IsForMobile to be 1 (NULL counts as 0) and an exact
    ''' base type. It also returns the branch row's DebitInterestRate.
    ''' </summary>
    Public Function GetValidListForAcOpeningByMobileApp(ByVal pBranchId As Integer, ByVal pWorkingdate As Date,
                                                        ByVal pCurrencyCode As String, ByVal pBaseType As Int16) As DataTable
        Try
            Dim strsql As String
            strsql = "Select A.Code,A.AlphaCode,A.AccountName,B.DebitInterestRate " _
            & " From AccountType A,AccountTypeBranchParameters B " _
            & " Where '" & pWorkingdate.ToString(SQLDATEFORMAT()) _
            & "' Between A.StartingFromDate And A.EndingDate" _
            & " And B.Code=A.Code" _
            & " And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode)" _
            & " And B.Live=1" _
            & " And B.BranchCode=" & pBranchId _
                      & IIf(pCurrencyCode.Trim <> "", " And UPPER(A.CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' ", "") _
            & " And " & GetIsNullForSQL() & "(B.IsForMobile,0)=1 " _
            & " And A.BaseType=" & pBaseType _
            & " Order By A.Code"
            Return OpenDataTable(strsql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForAcOpeningByMobileApp", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Mobile list like the one above, with the type's currency in place of the rate. Currency
    ''' stays optional, but the scheme nature comparison is always applied.
    ''' </summary>
    Public Function GetValidListOFTYPEForFDRDByMobileApp(ByVal pBranchId As Integer, ByVal pWorkingdate As Date,
                                                        ByVal pCurrencyCode As String, ByVal pBaseType As Int16, ByVal strSchemeNature As String) As DataTable
        Try
            Dim strsql As String
            strsql = "Select A.Code,A.AlphaCode,A.AccountName,a.currencycode " _
            & " From AccountType A,AccountTypeBranchParameters B " _
            & " Where '" & pWorkingdate.ToString(SQLDATEFORMAT()) _
            & "' Between A.StartingFromDate And A.EndingDate" _
            & " And B.Code=A.Code" _
            & " And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode)" _
            & " And B.Live=1" _
            & " And B.BranchCode=" & pBranchId
            If pCurrencyCode.Trim <> "" Then strsql = strsql & " And UPPER(A.CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' "
            ' strSchemeNature is trimmed and upper-cased before the comparison, so callers can
            ' pass it in any case.
            strsql = strsql & " And " & GetIsNullForSQL() & "(B.IsForMobile,0)=1  And A.BaseType=" & pBaseType _
                    & " and upper(a.schemenature) = '" & strSchemeNature.Trim.ToUpper.Replace("'", "''") & "' Order By A.Code"

            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForAcOpeningByMobileApp", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Stores LastAccountNo for the type in the branch. The WHERE clause names only code and
    ''' branch, so every currency row of that type is set to the same value, which is the value the
    ''' opening lists' MAX subquery then reads.
    ''' </summary>
    Function UpdateLastAccountNumber(ByVal AcType As Integer, ByVal BranchCode As Integer, ByVal pCurrencyCode As String, ByVal LastAccountNo As Long) As Boolean
        Dim blnReturnValue As Boolean = False
        Try
            Dim vQuery As String = String.Format("UPDATE AccountTypeBranchParameters SET LastAccountNumber={0} WHERE Code = {1} AND BranchCode={2}", LastAccountNo, AcType, BranchCode)
            ExecuteQuery(vQuery, True, 180)
            ' Set only after ExecuteQuery returns. A failure throws from the Catch instead, so
            ' this method never returns False.
            blnReturnValue = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLastAccountNumber", gModuleName, True)
        End Try
        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Lists account number and name for accounts whose type is the SocAcType paired in
    ''' MemberControl with pMemAcType, owned by customers of CustomerType 5. Further conditions are
    ''' Authorised = 0, ProcessOver = 1 and Status not 9, with NULL status counting as 0. The
    ''' currency is upper-cased on the parameter side only.
    ''' </summary>
    Function GetSocietyAccounts(ByVal pBranchId As Integer, ByVal pCurrencyCode As String, ByVal pMemAcType As Integer) As DataTable
        Try
            Dim vQuery As String = _
                String.Format("SELECT a.AcNo,a.Name FROM Accounts a,MemberControl m,Customer c WHERE a.AcType=m.SocAcType AND a.CustomerNumber=c.Code AND c.CustomerType=5" _
                    & " AND a.BranchCode={0} AND UPPER(a.CurrencyCode)='{1}' AND m.MemACType={2} AND a.Authorised=0 AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.ProcessOver=1 ", _
                    pBranchId, pCurrencyCode.ToUpper.Replace("'", "''"), pMemAcType)
            Return OpenDataTable(vQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSocietyAccounts", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the smallest acno in finalacno whose value does not appear as the last six
    ''' characters of any account in the branch with the given base type. SubStr(acno,-6) on Oracle
    ''' and right(acno,6) on SQL Server both take the trailing six characters.
    ''' </summary>
    Function GetAvailableAcNoForMultipleCurrency(ByVal pBranchCode As Integer, ByVal pBaseType As Int16) As Integer
        Dim returnValue As Integer
        Dim vObject As Object
        Try
            Dim vSqlStr As String
            If DBType = DataBaseTypeEnum.ORACLE Then
                vSqlStr = "select min(acno) from finalacno where acno not in " &
                   "(select SubStr(acno,-6) from accounts where branchcode=" & pBranchCode & " and basetype=" & pBaseType & " )"
            Else
                vSqlStr = "select min(acno) from finalacno where acno not in " &
                    "(select right(acno,6) from accounts where branchcode=" & pBranchCode & " and basetype=" & pBaseType & " )"
            End If

            vObject = Me.ExecuteScalar(vSqlStr, True)

            ' MIN over no rows gives DBNull, so returnValue keeps its default 0. Callers therefore
            ' see 0 when every number is taken.
            If Not IsDBNull(vObject) Then returnValue = CInt(vObject)

            Return returnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableAcNoForMultipleCurrency", gModuleName, True)
        Finally
            vObject = Nothing
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Finds the customer who already owns an account in this branch and base type ending in the
    ''' same six digits as pAcNo. It returns 0 when the result is DBNull.
    ''' </summary>
    Function GetCustNoForMultipleCurrencyAccount(ByVal pBranchCode As Integer, ByVal pBaseType As Int16, ByVal pAcNo As Long, ByVal blnIsNormalAc As Boolean) As Integer
        Dim returnValue As Integer
        Dim vObject As Object
        Try
            Dim vSqlStr As String
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' pAcNo is cut to its last six digits and padded back to six. For example,
                ' 120000045 gives "000045" via Val and then "000045" again, and 45 gives "45",
                ' then 45, then "000045". This lets a short number match the stored suffix.
                vSqlStr = "select CustomerNumber from Accounts where branchcode=" & pBranchCode & " and basetype=" & pBaseType & " and SubStr(AcNo,-6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "' "
            Else
                vSqlStr = "select CustomerNumber from Accounts where branchcode=" & pBranchCode & " and basetype=" & pBaseType & " and Right(AcNo,6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "' "
            End If

            ' With blnIsNormalAc set, only accounts flagged IsMultiCurrency = 1 count (NULL counts
            ' as 0). Otherwise any account with the suffix qualifies.
            If blnIsNormalAc Then vSqlStr = vSqlStr & " and " & GetIsNullForSQL() & "(IsMultiCurrency,0) = 1"

            vObject = Me.ExecuteScalar(vSqlStr, True)

            If Not IsDBNull(vObject) Then returnValue = CInt(vObject)

            Return returnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAcNoExistForMultipleCurrency", gModuleName, True)
        Finally
            vObject = Nothing
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Offers account types in currencies other than pCurrency that a customer can add under an
    ''' existing account number. Derived table C collects the BorrowerAcType of the types the
    ''' customer holds in pCurrency with the same six-digit suffix. The outer query returns live
    ''' branch types sharing one of those BorrowerAcType values. Types the customer already holds
    ''' under that suffix are left out.
    ''' </summary>
    Function GetValidListForMultipleCurrencyAccount(ByVal pBranchCode As Integer, ByVal pCurrency As String, ByVal pAcNo As Long, ByVal pCustNo As Integer, ByVal pBaseType As Int16) As DataTable
        Try
            Dim vSqlStr As String
            ' The two branches differ only in the suffix function, SubStr(acno,-6) versus
            ' Right(acno,6). The suffix literal is built the same way as in
            ' GetCustNoForMultipleCurrencyAccount.
            If DBType = DataBaseTypeEnum.ORACLE Then
                vSqlStr = "Select A.Code,A.AlphaCode,A.BaseType,A.CurrencyCode,A.AccountName " _
                & " From AccountType A,AccountTypeBranchParameters B, " _
                & " (Select A.BorrowerAcType From AccountType A,AccountTypeBranchParameters B " _
                & " where A.currencycode = '" & pCurrency.Replace("'", "''") & "' " _
                & " And B.Code=A.Code And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode) And B.Live=1 And B.BranchCode=" & pBranchCode & " and basetype=" & pBaseType _
                & " and a.Code in (select actype from accounts where customernumber=" & pCustNo & " and BranchCode=" & pBranchCode & " and basetype=" & pBaseType & " and SubStr(acno,-6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "')) C " _
                & " where A.currencycode <> '" & pCurrency.Replace("'", "''") & "' " _
                & " And B.Code=A.Code And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode) And B.Live=1 And B.BranchCode=" & pBranchCode _
                & " and A.BorrowerAcType = C.BorrowerAcType  and basetype=" & pBaseType _
                & " and a.Code not in (select actype from accounts where customernumber=" & pCustNo & " and BranchCode=" & pBranchCode & " and basetype=" & pBaseType & " and SubStr(acno,-6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "')"
            Else
                vSqlStr = "Select A.Code,A.AlphaCode,A.BaseType,A.CurrencyCode,A.AccountName " _
                & " From AccountType A,AccountTypeBranchParameters B, " _
                & " (Select A.BorrowerAcType From AccountType A,AccountTypeBranchParameters B " _
                & " where A.currencycode = '" & pCurrency.Replace("'", "''") & "' " _
                & " And B.Code=A.Code And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode) And B.Live=1 And B.BranchCode=" & pBranchCode & " and basetype=" & pBaseType _
                & " and a.Code in (select actype from accounts where customernumber=" & pCustNo & " and BranchCode=" & pBranchCode & " and basetype=" & pBaseType & " and Right(acno,6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "')) C " _
                & " where A.currencycode <> '" & pCurrency.Replace("'", "''") & "' " _
                & " And B.Code=A.Code And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode) And B.Live=1 And B.BranchCode=" & pBranchCode _
                & " and A.BorrowerAcType = C.BorrowerAcType  and basetype=" & pBaseType _
                & " and a.Code not in (select actype from accounts where customernumber=" & pCustNo & " and BranchCode=" & pBranchCode & " and basetype=" & pBaseType & " and Right(acno,6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "')"
            End If

            Return OpenDataTable(vSqlStr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForMultipleCurrencyAccount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the last interest provision date and amount for one account type and currency across a
    ''' branch range. BETWEEN includes both intFromBrcode and intToBrcode. Only base types 2 and 3
    ''' qualify, and the results are ordered by branch, then code.
    ''' </summary>
    Public Function GetIntProvisionDtl _
      (ByVal intFromBrcode As Integer, ByVal intToBrcode As Integer _
      , ByVal intcode As Integer, ByVal strcurrency As String) As DataTable
        Try
            Dim strsql As String
            strsql = "select branchcode,ab.Code,Alphacode" _
                & ",SBCAIntLastProvisionDate,SBCAIntProvisionAmt,a.currencycode" _
                & " from AccountTypeBranchParameters ab,accounttype a" _
                & " where ab.code=a.code" _
                & " and ab.currencycode=a.currencycode" _
                & " and basetype in(2,3) " _
                & " and branchcode between " & intFromBrcode _
                & " and " & intToBrcode _
                & " and a.code=" & intcode _
                & " and a.currencycode ='" & strcurrency.Replace("'", "''") _
                & "' order by ab.branchcode,ab.code"

            Return OpenDataTable(strsql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntProvisionDtl", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads the credit interest round-off and minimum interest to pay for one type, branch and
    ''' currency, with NULL read as 0. The ByRef arguments are set only when a row exists and the
    ''' method returns True. On False they keep whatever the caller passed in.
    ''' </summary>
    Public Function GetAcTypeBrvalue(ByVal shtAccountType As Short, _
                                     ByVal intBranchcode As Integer, _
                                     ByVal strCurrencyCode As String, _
                                     ByRef decCreditInterestRoundOff As Decimal, _
                                     ByRef decMinimumInterestToPay As Decimal) As Boolean
        Dim dt As DataTable = Nothing
        Try
            Dim strsql As String
            ' The Oracle query upper-cases both sides of the currency match, while the SQL Server
            ' query compares CurrencyCode directly.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strsql = "select" _
                    & " nvl(CreditInterestRoundOff,0) as CreditInterestRoundOff" _
                    & ",nvl(MinInterestTopay,0) as  MinInterestTopay" _
                    & " from AccountTypeBranchParameters" _
                    & " where code = " & shtAccountType _
                    & " and BranchCode = " & intBranchcode _
                    & " and upper(CurrencyCode) = '" & strCurrencyCode.ToUpper.Replace("'", "''") & "'"
            Else
                strsql = "select" _
                    & " isnull(CreditInterestRoundOff,0) as CreditInterestRoundOff" _
                    & ",isnull(MinInterestTopay,0) as  MinInterestTopay" _
                    & " from AccountTypeBranchParameters" _
                    & " where code = " & shtAccountType _
                    & " and BranchCode = " & intBranchcode _
                    & " and CurrencyCode = '" & strCurrencyCode.Replace("'", "''") & "'"
            End If
            dt = OpenDataTable(strsql, "", True)
            If dt.Rows.Count > 0 Then
                decCreditInterestRoundOff = dt.Rows(0).Item("CreditInterestRoundOff")
                decMinimumInterestToPay = dt.Rows(0).Item("MinInterestTopay")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTypeBrvalue", gModuleName, True)
        Finally
            ' Runs after the values have already been copied into the ByRef arguments, so
            ' disposing the table cannot affect the results.
            If dt IsNot Nothing Then dt.Dispose()
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True for any non-zero PassbookPrintingAllow; for example, 2 also counts as allowed.
    ''' A missing row, NULL or 0 gives False.
    ''' </summary>
    Function IsPassbookPrintingAllow(ByVal pBranchCode As Integer, ByVal pAcType As Integer, pCurrencyCode As String) As Boolean
        Dim vObject As Object
        Dim vQuery As String
        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                vQuery = " select nvl(PassbookPrintingAllow,0) from AccountTypeBranchParameters " _
                    & " where BranchCode =" & pBranchCode _
                    & " and Code=" & pAcType _
                    & " and CurrencyCode ='" & pCurrencyCode.Replace("'", "''") & "'"
            Else
                vQuery = " select isnull(PassbookPrintingAllow,0) from AccountTypeBranchParameters " _
                    & " where BranchCode =" & pBranchCode _
                    & " and Code=" & pAcType _
                    & " and CurrencyCode ='" & pCurrencyCode.Replace("'", "''") & "'"
            End If
            vObject = ExecuteScalar(vQuery, True)
            If IsNothing(vObject) OrElse IsDBNull(vObject) Then
                Return False
            ElseIf CInt(vObject) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsPassbookPrintingAllow", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns ClearNetBalance for the type and branch with no currency filter, and 0 when the row
    ''' is missing or NULL. The Integer from CInt is narrowed to Int16 on return, so a stored value
    ''' outside Int16 range would throw.
    ''' </summary>
    Public Function GetClearNetBal(ByVal mAcType As Int16, ByVal mBranchCode As Integer) As Int16
        Dim vObject As Object
        Dim vQuery As String
        Try
            vQuery = " select " & GetIsNullForSQL() & "(ClearNetBalance,0) as ClearNetBalance from accounttypebranchparameters" _
                   & " where code = " & mAcType & " and BranchCode = " & mBranchCode
            vObject = ExecuteScalar(vQuery, True)
            If IsNothing(vObject) OrElse IsDBNull(vObject) Then vObject = 0
            Return CInt(vObject)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClearNetBal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads ChkFolioForSBInt the same way as GetClearNetBal: the type and branch are matched
    ''' without currency, and a missing or NULL value becomes 0.
    ''' </summary>
    Public Function GetchkFolioEntry(ByVal mAcType As Int16, ByVal mBranchCode As Integer) As Int16
        Dim vObject As Object
        Dim vQuery As String
        Try
            vQuery = " select " & GetIsNullForSQL() & "(ChkFolioForSBInt,0) as ChkFolioForSBInt from accounttypebranchparameters" _
                       & " where code = " & mAcType & " and BranchCode = " & mBranchCode
            vObject = ExecuteScalar(vQuery, True)
            If IsNothing(vObject) OrElse IsDBNull(vObject) Then vObject = 0
            Return CInt(vObject)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetchkFolioEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only a live value of exactly 1 counts as live. A missing row, NULL, 0 or any other number
    ''' gives False, unlike IsPassbookPrintingAllow, which accepts any non-zero value.
    ''' </summary>
    Public Function isAccounttypeLive(ByVal intCode As Integer, ByVal intBranchcode As Integer) As Boolean
        Try
            Dim vObject As Object = Me.ExecuteScalar("select " & GetIsNullForSQL() & "(live,0) from AccountTypeBranchParameters where code =" _
                                                     & intCode & " and branchcode = " & intBranchcode, True)
            If IsNothing(vObject) OrElse IsDBNull(vObject) Then Return False
            If CShort(vObject) = 1 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isAccounttypeLive", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same as the currency-specific GetValidListForAcOpening, including the bank-nature-10
    ''' borrower exclusion and the NULL-tolerant customer-type rule, with an optional security type
    ''' filter added.
    ''' </summary>
    Public Function GetValidListForAcOpeningKDCB(ByVal pBranchId As Integer, ByVal pWorkingdate As Date,
                         ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Int16 = 0, Optional ByVal mSecType As Int16 = 0) As DataTable
        Try
            Dim strsql, strShanAttachCondition As String
            strShanAttachCondition = String.Empty
            If getBankNature() = 10 Then
                strShanAttachCondition &= " and " & GetIsNullForSQL() & "(A.IsBorrowerType,0) = 0 and " & GetIsNullForSQL() & "(a.BorrowerActype,0) = 0 "
            End If
            If customerBaseType > 0 Then
                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substring(AllowedCustomerType," & customerBaseType & ",1)=1) "
                    Case DataBaseTypeEnum.ORACLE
                        strShanAttachCondition &= " and (AllowedCustomerType is null or substr(AllowedCustomerType," & customerBaseType & ",1)=1) "
                End Select
            End If
            ' A non-zero mSecType requires SECURITYTYPE to equal it, with NULL read as 0. The
            ' value 0 means no security filter at all. A DBType other than SQL Server or Oracle
            ' adds no condition here.
            If mSecType <> 0 Then
                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER
                        strShanAttachCondition &= " and isnull(SECURITYTYPE,0) =  " & mSecType
                    Case DataBaseTypeEnum.ORACLE
                        strShanAttachCondition &= " and nvl(SECURITYTYPE,0) =  " & mSecType
                End Select
            End If
            Dim maxSqlstr As String
            maxSqlstr = "(select " & GetIsNullForSQL() & "(max(LastAccountNumber),0) + 1 from AccountTypeBranchParameters where code = B.Code and branchcode=" & pBranchId & ")"
            strsql = "Select A.Code,A.AlphaCode,A.BaseType," & maxSqlstr &
                ",A.CurrencyCode,A.AccountName" _
                & " From AccountType A,AccountTypeBranchParameters B " _
                & " Where '" & pWorkingdate.ToString(SQLDATEFORMAT()) _
                & "' Between A.StartingFromDate And A.EndingDate" _
                & " And B.Code=A.Code" _
                & " And UPPER(B.CurrencyCode)=UPPER(A.CurrencyCode)" _
                & " And B.Live=1" _
                & " And B.BranchCode=" & pBranchId _
                & " And UPPER(A.CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'" _
                & " AND " & GetIsNullForSQL() & "(A.SocOrMemType,0)<>2 " _
                & strShanAttachCondition _
                & " Order By A.BaseType,A.Code "
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForAcOpening", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' True only when ReceivedCPI for the type, branch and currency (matched case-insensitively) is
    ''' exactly 1. A missing row, NULL or any other value gives False.
    ''' </summary>
    Function IsSilentIntApplicable(ByVal AcType As Integer, ByVal BranchCode As Integer, ByVal pCurrencyCode As String) As Boolean
        Try
            Dim vObject As Object
            Dim vQuery As String
            vQuery = "select " & GetIsNullForSQL() & "(ReceivedCPI,0) as  ReceivedCPI from AccountTypeBranchParameters where code = " & AcType & " and BranchCode = " & BranchCode & " and UPPER(CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            vObject = ExecuteScalar(vQuery, True)
            If IsNothing(vObject) OrElse IsDBNull(vObject) Then
                Return False
            ElseIf CShort(vObject) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSilentIntApplicable", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as IsSilentIntApplicable, applied to the LateIntApplicable column.
    ''' </summary>
    Function IsLateIntApplicable(ByVal AcType As Integer, ByVal BranchCode As Integer, ByVal pCurrencyCode As String) As Boolean
        Try
            Dim vObject As Object
            Dim vQuery As String
            vQuery = "select " & GetIsNullForSQL() & "(LateIntApplicable,0) as  LateIntApplicable from AccountTypeBranchParameters where code = " & AcType & " and BranchCode = " & BranchCode & " and UPPER(CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            vObject = ExecuteScalar(vQuery, True)
            If IsNothing(vObject) OrElse IsDBNull(vObject) Then
                Return False
            ElseIf CShort(vObject) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLateIntApplicable", gModuleName, True)
        End Try
    End Function
End Class
