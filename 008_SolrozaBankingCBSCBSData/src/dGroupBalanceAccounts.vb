' Maintains GroupBalanceAccounts, the list of accounts grouped by an ApplyBy letter, and reports
' their balances. GetRecord and GetList read the list, InsertUpdateRecord saves rows as given, and
' DeleteRecord removes rows for a validated list of account numbers. GetRsToDisplayReport chooses
' one of five balance queries. It first reads the first bankparameters row to decide whether the
' live glpl table or the branch and history tables apply. It then branches on whether the balance
' date is the working date and on database type.
Option Explicit On


#Region " Imports "

Imports Solroza.Banking.CBS.Enums

#End Region

#Region " dProductRate "

Public Class dGroupBalanceAccounts : Inherits DataCommon

#Region " Data Members "

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGroupBalanceAccounts"
    Protected Const TableName As String = "GroupBalanceAccounts"

#End Region

#Region " Function GetRecord "

    ''' <summary>
    ''' A non-blank sQuery replaces the built query entirely, and pAcno and pType are then ignored.
    ''' ApplyBy is compared in upper case, so a pType of "b" matches "B". dt is passed on to
    ''' OpenDataTable.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pType As String, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sSelect As String

        Try
            If sQuery.Trim = "" Then
                sSelect = dbHelper.GetSelectQuery(TableName) & _
                          " where acno = " & pAcno & _
                          " and  UPPER(ApplyBy) = '" & pType.ToUpper.Replace("'", "''") & "'"
            Else
                sSelect = sQuery
            End If

            Return OpenDataTable(sSelect, dt, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function
#End Region

#Region " InsertUpdateData "

    ''' <summary>
    ''' No key is assigned here, so added rows must already carry their acno and other required
    ''' fields.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

#End Region

#Region "GetList"
    Public Function GetList() As DataTable

        Try
            Dim sSelect As String
            ' value is returned as an empty text column alongside each grouped account and its
            ' branch.
            sSelect = "select a.acno,a.name,g.applyby, '' as value,g.BranchCode from accounts a,groupbalanceaccounts g where a.acno=g.acno order by a.acno"
            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        End Try

    End Function
#End Region

#Region " GetRsToDiaplayReport "
    ''' <summary>
    ''' pBrCode 9999 means all branches, and its default of 0 filters to branch code 0. pType
    ''' selects the ApplyBy group.
    ''' </summary>
    Public Function GetRsToDisplayReport(ByVal pBalDate As Date, Optional ByVal pBrCode As Integer = 0, Optional ByVal pWorkingDate As Date = #12:00:00 AM#, Optional ByVal pType As Integer = 0) As DataTable
        Dim strQuery As String
        Dim bUseBSDBInGBA As Boolean
        Dim sAcType As String
        Dim dtTmp As New DataTable

        Try
            ' Starts True, so the branch and history tables are used unless the check below
            ' switches to glpl.
            bUseBSDBInGBA = True
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "select workingdate,systemlock from bankparameters where rownum < 2"
            Else
                strQuery = "select top 1 workingdate,systemlock from bankparameters"

            End If
            dtTmp = OpenDataTable(strQuery)

            ' With no bankparameters row, the flag stays True.
            If dtTmp.Rows.Count = 0 Then
            Else
                ' Only when pBalDate equals the stored working date and SystemLock is not 1 does
                ' the report read glpl. For example, a working date equal to pBalDate with
                ' SystemLock 0 uses glpl, while SystemLock 1 keeps the branch tables.
                If pBalDate = CDate(dtTmp.Rows(0).Item("WorkingDate")) Then
                    If dtTmp.Rows(0).Item("SystemLock") = 1 Then
                        'do nothing
                    Else
                        bUseBSDBInGBA = False
                    End If
                End If
            End If

            Select Case pType
                Case 1 'OnlyBanks
                    sAcType = " and UPPER(g.applyby)  = 'B'"
                Case 2
                    sAcType = " and UPPER(g.applyby)  = 'I'"
                Case 3
                    sAcType = " and UPPER(g.applyby)  = 'C'"
            End Select

            If bUseBSDBInGBA Then

                ' pWorkingDate defaults to a midnight date literal, so this branch is taken only
                ' when the caller passes a date equal to pBalDate.
                If pBalDate = pWorkingDate Then

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                        strQuery = " select a.acno,a.name,g.applyby,b.closingbalance ,am.ClearBalance,am.PendingClg from accounts a,groupbalanceaccounts g," & _
                                    " BranchGLPL b left Outer join AccountMaster am on b.acno = am.acno" & _
                                   " where a.acno=g.acno and a.acno=b.acno and g.acno=b.acno "

                        If pBrCode <> 9999 Then
                            strQuery = strQuery & " and  b.branchcode=" & pBrCode
                        End If
                        strQuery = strQuery & " " & sAcType & " order by g.applyby,a.acno "
                    Else
                        ' For the account that is the GL account of AccountType code 1 in the
                        ' account's own currency, the balance is rebuilt for pBalDate. It is the
                        ' opening balance minus authorised CrDr 1 amounts plus authorised CrDr 4
                        ' amounts, counting only status 0 and type below 26 in the same branch and
                        ' currency. For example, 1000 − 200 + 50 = 850. Every other account uses
                        ' BranchGLPL closingbalance. The Oracle branch above applies no such
                        ' special case and does not return currency columns.
                        strQuery = " select a.acno,a.name,g.applyby,  " & _
                                   "case when a.acno = (SELECT GLAccountNumber From AccountType Where Code=1 and currencycode =a.currencycode)  " & _
                                   " then (select ClBal from (SELECT m.Openingbalance - IsNull((SELECT Sum(CurrencyAmount) " & _
                                   "From DailyTransactions " & _
                                   " Where  TrnDate = '" & pBalDate.ToString(SQLDATEFORMAT) & "' and IsNull(Status,0)=0 " & _
                                   "And CrDr=1  And Type<26 And Authorised=1 and BranchCode =  b.branchcode " & _
                                   "and currencycode = a.currencycode), 0) " & _
                                   " +   IsNull((SELECT Sum(CurrencyAmount) From dailyTransactions  Where  " & _
                                   "TrnDate = '" & pBalDate.ToString(SQLDATEFORMAT) & "' And IsNull(Status,0)=0  " & _
                                   "And CrDr=4 And Type<26 And Authorised=1 " & _
                                   "and BranchCode = b.branchcode " & _
                                   "and currencycode = a.currencycode ), 0) " & _
                                   " as ClBal  From branchglpl M Where Acno=a.acno and branchcode = b.branchcode) a) " & _
                                   " else b.closingbalance" & _
                                   " end  as ClosingBalance,  am.ClearBalance,am.PendingClg,b.BranchCode," & _
                                   " A.CurrencyCode, C.NotRate " & _
                                   " from accounts a,groupbalanceaccounts g, Currency C," & _
                                   " BranchGLPL b left Outer join AccountMaster am" & _
                                   " on b.acno = am.acno " & _
                                   " where a.acno=g.acno" & _
                                   " and a.acno=b.acno" & _
                                   " and g.acno=b.acno" & _
                                   " And C.Code = A.CurrencyCode "
                        ' 9999 skips the branch filter. Any other value, including the default 0,
                        ' restricts BranchGLPL rows to that branch.
                        If pBrCode <> 9999 Then
                            strQuery = strQuery & " and  b.branchcode=" & pBrCode
                        End If
                        strQuery = strQuery & " " & sAcType & " order by g.applyby,a.acno "
                    End If

                Else
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                        ' For a past or other date, the closing balance is taken from the first
                        ' source that has a value. That is the balances row dated pBalDate, then
                        ' the opening balance of the earliest later balances row, then the
                        ' account's openingbalance, then 0. DISTINCT collapses the repeats caused
                        ' by joining every balances row of the account. The inner join to
                        ' CurrencyHistory drops accounts with no rate dated pBalDate.
                        strQuery = " select distinct a.acno,a.name,g.applyby,nvl((select closingbalance from balances b where b.acno=a.acno and  b.trndate='" & GetDateStringForSQL(pBalDate) & "' and b.branchcode=a.branchcode and rownum < 2), nvl((select * from (select openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(pBalDate) & "' and b.branchcode=a.branchcode and b.acno = a.acno order by b.trndate) where rownum < 2),  nvl(a.openingbalance,0))) as closingbalance ,am.ClearBalance,am.PendingClg," & _
                                     " A.CurrencyCode, C.NotRate " & _
                                     " from balances b,accounts a," & _
                                     " CurrencyHistory C, groupbalanceaccounts g left Outer Join AccountMaster am" & _
                                     " on g.acno = am.acno " & _
                                     " where a.acno=g.acno" & _
                                     " and a.acno=b.acno  " & _
                                     " and a.acno = g.acno " & _
                                     " And C.Code = A.CurrencyCode And C.ApplCableRateDate = '" & GetDateStringForSQL(pBalDate) & "'"
                        If pBrCode <> 9999 Then
                            strQuery = strQuery & " and  b.branchcode=" & pBrCode
                        End If
                        strQuery = strQuery & " " & sAcType & " order by g.applyby,a.acno "

                    Else
                        ' Same fallback chain as the Oracle query. Here CurrencyHistory is
                        ' outer-joined, so accounts without a rate for pBalDate stay in the result
                        ' with a NULL NotRate. This version also returns g.BranchCode.
                        strQuery = " select distinct a.acno,a.name,g.applyby,isnull((select top 1 closingbalance from balances b where b.acno=a.acno and  b.trndate='" & GetDateStringForSQL(pBalDate) & "' and b.branchcode=a.branchcode), isnull((select top 1 openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(pBalDate) & "' and b.branchcode=a.branchcode and b.acno = a.acno order by b.trndate),  isnull(a.openingbalance,0))) as closingbalance ,am.ClearBalance,am.PendingClg,g.BranchCode," & _
                                     " A.CurrencyCode, C.NotRate " & _
                                     " from balances b,accounts a" & _
                                     " left Outer Join " & _
                                     " CurrencyHistory C on C.Code = A.CurrencyCode" & _
                                     " And C.ApplCableRateDate = '" & GetDateStringForSQL(pBalDate) & "' ,groupbalanceaccounts g left Outer Join AccountMaster am" & _
                                     " on g.acno = am.acno  where a.acno=g.acno and a.acno=b.acno  " & _
                                     " and a.acno = g.acno "
                        If pBrCode <> 9999 Then
                            strQuery = strQuery & " and  b.branchcode=" & pBrCode
                        End If
                        strQuery = strQuery & " " & sAcType & " order by g.applyby,a.acno "
                    End If
                End If
            Else
                ' In the glpl case, clearbalance is reported as closingbalance. pBrCode is not
                ' applied here, so all branches are returned.
                strQuery = "select a.acno,a.name,g.applyby,b.clearbalance as closingbalance ,am.ClearBalance,am.PendingClg,g.BranchCode from accounts a,groupbalanceaccounts g, glpl b " & _
                                  " left Outer join AccountMaster am on b.acno = am.acno" & _
                                  " where a.acno=g.acno and a.acno=b.acno and g.acno=b.acno " & sAcType & " order by g.applyby,a.acno"
            End If
            dtTmp = Nothing
            Return OpenDataTable(strQuery)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsToDisplayReport", gModuleName)
        End Try
    End Function
#End Region

#Region " Function DeleteRecord "

    ''' <summary>
    ''' Rows are physically deleted for every account number in pAcNo after ToAcNoList has parsed
    ''' and normalised the list.
    ''' </summary>
    Public Function DeleteRecord(ByVal pAcNo As String) As Boolean

        Dim dbGroupBalance As New dGroupBalanceAccounts

        Try
            Dim sSelect As String

            sSelect = "delete from groupbalanceaccounts where acno in (" & ToAcNoList(pAcNo) & ")"
            ExecuteQuery(sSelect)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Splits on commas, trims spaces and single quotes from each part, and rewrites it as an
    ''' invariant-culture number. For example, "'101', 102" becomes "101,102". An empty part, such
    ''' as one left by a trailing comma, or any non-numeric text raises ArgumentException, so
    ''' nothing is deleted or updated.
    ''' </summary>
    Private Shared Function ToAcNoList(ByVal pAcNo As String) As String
        Dim parts() As String = pAcNo.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            Dim nAcNo As Decimal
            If Not Decimal.TryParse(parts(i).Trim().Trim("'"c), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, nAcNo) Then
                Throw New ArgumentException("Invalid account number list.", "pAcNo")
            End If
            parts(i) = nAcNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

#End Region


End Class

#End Region
