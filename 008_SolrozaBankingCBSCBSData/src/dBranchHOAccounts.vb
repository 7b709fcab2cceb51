' Reads and checks the per-branch head-office account settings held in BranchHOAccounts, joined
' where needed to the accounts, glpl and branchmaster tables, for code that posts transactions
' between branches. Every method builds its SQL by string concatenation and runs it through
' OpenDataTable or ExecuteScalar, inherited from DataCommon. Any exception is passed to
' LANVOVEXError together with the method name and gModuleName, and its result is thrown. The
' scalar lookups choose nvl or isnull according to DBType, so a NULL column comes back as 0 on
' either database. The class keeps no state between calls, so the methods may be called in any
' order.
Option Strict Off
Option Explicit On

#Region "Import"
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region
Public Class dBranchHOAccounts
    Inherits DataCommon
    ''' <summary>
    ''' Gives the default select in GetRecord and names each DataTable that OpenDataTable returns
    ''' here, even when the query reads other tables. Some queries spell the table name in lower
    ''' case instead.
    ''' </summary>
    Const TableName = "BranchHOAccounts"
    ''' <summary>
    ''' Identifies this class in every error raised through LANVOVEXError.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchHOAccounts"
    Public Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' Because sQuery is ByRef, a caller can supply its own query. When sQuery is blank, the
    ''' default query is built and also written back into the caller's variable. For branch 12 that
    ''' default is the table's select followed by " where BranchCode=12".
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Short, Optional ByRef sQuery As String = "") As DataTable
        'function for get specified branchhoaccounts as datatable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where BranchCode=" & pBranchCode
            End If

            GetRecord = OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The caller's DataTable is passed straight to UpdateDataTable, and its Boolean is returned
    ''' unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            'insert or update branchhoaccounts datatable to db
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns acno, name and currencycode from accounts for each HO account number mapped to the
    ''' branch. A mapping whose account is missing from accounts drops out of the inner join.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer) As DataTable
        Dim dt As DataTable
        Try
            Dim sQuery As String
            sQuery = "select a.acno,a.name,a.currencycode from accounts a,branchhoaccounts b where a.acno=b.HoAccountNumber" _
                    & " and b.BranchCode=" & pBranchCode
            dt = OpenDataTable(sQuery, TableName, True)
            GetList = dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' An empty DataTable means the branch and account pair is not mapped.
    ''' </summary>
    Public Function GetRecordByBr_Acno(ByVal pBranchCode As Integer, ByVal pAcno As Double) As DataTable
        Dim dt As DataTable
        Dim sQuery As String
        Try
            sQuery = dbHelper.GetSelectQuery("branchhoaccounts") & " where branchcode=" & pBranchCode & " and hoaccountnumber=" & pAcno
            dt = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByBr_Acno", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Matches the currency without regard to case by upper-casing both sides. Single quotes are
    ''' doubled, so an input of O'x is sent as 'O''X'.
    ''' </summary>
    Public Function CheckCurrencyAcExists(ByVal pBranchCode As Integer, ByVal pCurrency As String) As Boolean
        Dim dt As New DataTable
        Try
            Dim sQuery As String
            sQuery = "select count(*) from branchhoaccounts b,accounts a where b.branchcode=" & pBranchCode _
                & " and  b.hoaccountnumber=a.acno and UPPER(a.currencycode)='" & pCurrency.ToUpper.Replace("'", "''") & "'"

            dt = OpenDataTable(sQuery, TableName, True)
            If dt.Rows.Count <> 0 Then
                ' Val turns the count into a number. With no row or a zero count the function
                ' keeps its default value, False.
                If Val(dt.Rows(0).Item(0).ToString) > 0 Then CheckCurrencyAcExists = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCurrencyAcExists", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' When pExclBrCheck is True, only rows for other branches are counted. A branch's own mapping
    ''' of the account then does not make it look taken.
    ''' </summary>
    Public Function CheckAcExists(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pExclBrCheck As Boolean) As Boolean
        Dim dt As New DataTable
        Try
            Dim sQuery As String
            If pExclBrCheck = True Then
                sQuery = "select count(*) from branchhoaccounts where hoaccountnumber=" & pAcno & " and branchcode<>" & pBranchCode
            Else
                sQuery = "select count(*) from branchhoaccounts where hoaccountnumber=" & pAcno
            End If
            dt = OpenDataTable(sQuery, TableName, True)
            If dt.Rows.Count <> 0 Then
                If Val(dt.Rows(0).Item(0).ToString) > 0 Then CheckAcExists = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcExists", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pTrnInd picks which account each branch supplies: 1 takes hoaccountnumber, 2 takes
    ''' ATMHOAcno, 3 takes EBankHOAcno. Any other value sets only the BrHOAcno and HO branch
    ''' outputs. Outputs that are not reached keep whatever the caller passed in.
    ''' </summary>
    Public Function GetBranchHOAccountsForInterBranch(ByVal pTrnInd As Short, ByVal pTrnHostBranch As Integer, _
                              ByVal pAcHostBranch As Integer, ByVal pCurrencyCode As String, _
                              ByRef pOutTrnBrInterBrAcno As Double, ByRef pOutAcBrInterBrAcno As Double, _
                              ByRef pOutTrnBrHOAcno As Double, ByRef pOutAcBrHOAcno As Double, ByRef pOutHOBrCode As Integer) As Boolean
        Dim dt As New DataTable
        Dim dr, dr1 As DataRow
        Dim blnIsIMPREST As Boolean = False
        Try
            Dim sQuery As String
            ' The HO branch code is set only when exactly one head-office branch exists. If none
            ' exists, a single regional office is used instead. If there are several of either,
            ' pOutHOBrCode is left unchanged.
            sQuery = "select code from branchmaster where brtype=" & BranchTypeEnum.HeadOffice
            dt = OpenDataTable(sQuery, "TempBR", True)
            If dt.Rows.Count = 1 Then pOutHOBrCode = dt.Rows(0).Item("Code")
            If dt.Rows.Count = 0 Then
                sQuery = "select code from branchmaster where brtype=" & BranchTypeEnum.RegionalOffice
                dt = OpenDataTable(sQuery, "TempBR", True)
                If dt.Rows.Count = 1 Then pOutHOBrCode = dt.Rows(0).Item("Code")
            End If

            Dim bankNature As BankNatureEnum = getBankNature()
            ' For a WeakerSection bank the query also joins branchmaster and returns imprestglac.
            ' The loop below reads imprestglac only when the bank is WeakerSection, so the other
            ' query never needs that column. In both queries the currency filter applies to the
            ' hoaccountnumber account.
            If bankNature = BankNatureEnum.WeakerSection Then
                sQuery = "select b.branchcode,b.hoaccountnumber,b.ATMHOAcno,b.EBankHOAcno,b.BrHOAcno, br.BrType, br.ParentBranch, b.imprestglac " _
                & "from branchhoaccounts b inner join accounts a on b.hoaccountnumber=a.acno " _
                & "inner join branchmaster br on b.BranchCode = br.Code where b.branchcode in (" & pTrnHostBranch & "," & pAcHostBranch _
                & ") and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            Else
                sQuery = "select b.branchcode,b.hoaccountnumber,ATMHOAcno,EBankHOAcno,BrHOAcno from branchhoaccounts b,accounts a where b.hoaccountnumber=a.acno and b.branchcode in (" _
                & pTrnHostBranch & "," & pAcHostBranch & ") and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If

            dt = OpenDataTable(sQuery, TableName, True)
            If bankNature = BankNatureEnum.WeakerSection Then
                ' blnIsIMPREST becomes True only when the two branches lie on opposite sides of
                ' 5000 and a returned row has a code above 5000. For example, branches 120 and
                ' 5010 fail both same-side tests, and the row for 5010 sets the flag. A code of
                ' exactly 5000 passes neither test, so it also reaches the row scan.
                If (pTrnHostBranch < 5000 And pAcHostBranch < 5000) OrElse (pTrnHostBranch > 5000 And pAcHostBranch > 5000) Then
                    blnIsIMPREST = False
                ElseIf Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each dr In dt.Rows
                        If Not IsDBNull(dr("branchcode")) AndAlso dr("branchcode") > 5000 Then
                            blnIsIMPREST = True
                            Exit For
                        End If
                    Next
                End If
            End If

            ' A branch with no row for this currency leaves its outputs untouched. If the
            ' transaction branch and the account branch are the same, the one row fills both sets
            ' of outputs.
            If Not dt.Rows.Count = 0 Then
                For Each dr In dt.Rows
                    ' With Option Strict Off, this compares the Object column value to the Integer
                    ' by late binding.
                    If dr.Item("BranchCode") = (pTrnHostBranch) Then
                        If pTrnInd = 1 Then
                            pOutTrnBrInterBrAcno = Val(dr.Item("hoaccountnumber") & "")
                            ' In the imprest case a non-null imprestglac replaces the account just
                            ' chosen, whichever pTrnInd was used. A null imprestglac keeps that
                            ' chosen account.
                            If blnIsIMPREST = True And bankNature = BankNatureEnum.WeakerSection Then
                                If Not IsDBNull(dr.Item("imprestglac")) Then
                                    pOutTrnBrInterBrAcno = Val(dr.Item("imprestglac") & "")
                                End If
                            End If
                        End If
                        If pTrnInd = 2 Then
                            pOutTrnBrInterBrAcno = IIf(IsDBNull(dr("ATMHOAcno")), 0, dr("ATMHOAcno"))
                            If blnIsIMPREST = True And bankNature = BankNatureEnum.WeakerSection Then
                                If Not IsDBNull(dr.Item("imprestglac")) Then
                                    pOutTrnBrInterBrAcno = Val(dr.Item("imprestglac") & "")
                                End If
                            End If
                        End If
                        If pTrnInd = 3 Then
                            pOutTrnBrInterBrAcno = IIf(IsDBNull(dr("EBankHOAcno")), 0, dr("EBankHOAcno"))
                            If blnIsIMPREST = True And bankNature = BankNatureEnum.WeakerSection Then
                                If Not IsDBNull(dr.Item("imprestglac")) Then
                                    pOutTrnBrInterBrAcno = Val(dr.Item("imprestglac") & "")
                                End If
                            End If
                        End If
                        'added on 23-oct-2007
                        pOutTrnBrHOAcno = IIf(IsDBNull(dr("BrHOAcno")), 0, dr("BrHOAcno"))
                    End If
                    ' This mirrors the transaction-branch block above for the account-hosting
                    ' branch. A change to one block usually needs the same change in the other.
                    If dr.Item("BranchCode") = (pAcHostBranch) Then
                        If pTrnInd = 1 Then
                            pOutAcBrInterBrAcno = Val(dr.Item("hoaccountnumber") & "")
                            If blnIsIMPREST = True And bankNature = BankNatureEnum.WeakerSection Then
                                If Not IsDBNull(dr.Item("imprestglac")) Then
                                    pOutAcBrInterBrAcno = Val(dr.Item("imprestglac") & "")
                                End If
                            End If

                        End If
                        If pTrnInd = 2 Then
                            pOutAcBrInterBrAcno = IIf(IsDBNull(dr("ATMHOAcno")), 0, dr("ATMHOAcno"))
                            If blnIsIMPREST = True And bankNature = BankNatureEnum.WeakerSection Then
                                If Not IsDBNull(dr.Item("imprestglac")) Then
                                    pOutAcBrInterBrAcno = Val(dr.Item("imprestglac") & "")
                                End If
                            End If
                        End If
                        If pTrnInd = 3 Then
                            pOutAcBrInterBrAcno = IIf(IsDBNull(dr("EBankHOAcno")), 0, dr("EBankHOAcno"))
                            If blnIsIMPREST = True And bankNature = BankNatureEnum.WeakerSection Then
                                If Not IsDBNull(dr.Item("imprestglac")) Then
                                    pOutAcBrInterBrAcno = Val(dr.Item("imprestglac") & "")
                                End If
                            End If
                        End If
                        'added on 23-oct-2007
                        pOutAcBrHOAcno = IIf(IsDBNull(dr("BrHOAcno")), 0, dr("BrHOAcno"))
                    End If
                Next
                ' True means at least one row matched the currency, not that both branches were
                ' found. A caller should check the outputs for zero.
                GetBranchHOAccountsForInterBranch = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchHOAccountsForInterBranch", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike the general method, this joins accounts on EBankHOAcno itself. The currency filter
    ''' therefore checks the e-banking account's own currency.
    ''' </summary>
    Public Function GetBranchHOAccountsForEBankInterBranch(ByVal pTrnHostBranch As Long, _
            ByVal pAcHostBranch As Long, ByVal pCurrencyCode As String, _
            ByRef pOutTrnHostBrHOAc As Double, ByRef pOutAcHostBrHOAc As Double) As Boolean
        Dim dt As DataTable
        Dim sQuery As String
        Dim dr As DataRow
        Try
            sQuery = "select b.branchcode,b.EBankHOAcno from branchhoaccounts b,accounts a where b.EBankHOAcno=a.acno and b.branchcode in (" _
            & pTrnHostBranch & "," & pAcHostBranch & ") and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"

            dt = OpenDataTable(sQuery, TableName, True)
            If dt.Rows.Count > 0 Then
                For Each dr In dt.Rows
                    If dr.Item("BranchCode") = (pTrnHostBranch) Then
                        pOutTrnHostBrHOAc = IIf(IsDBNull(dr("EBankHOAcno")), 0, dr("EBankHOAcno"))
                    End If
                    If dr.Item("BranchCode") = (pAcHostBranch) Then
                        pOutAcHostBrHOAc = IIf(IsDBNull(dr("EBankHOAcno")), 0, dr("EBankHOAcno"))
                    End If
                Next
                ' True means at least one row matched. A branch without a row leaves its output as
                ' passed in.
                GetBranchHOAccountsForEBankInterBranch = True
            Else
                dt = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchHOAccountsForEBankInterBranch", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same pattern as the e-banking lookup, but uses ATMHOAcno for both the join
    ''' and the currency filter.
    ''' </summary>
    Public Function GetBranchHOAccountsForATMInterBranch(ByVal pTrnHostBranch As Long, _
                ByVal pAcHostBranch As Long, ByVal pCurrencyCode As String, _
                ByRef pOutTrnHostBrHOAc As Double, ByRef pOutAcHostBrHOAc As Double) As Boolean
        Dim dt As DataTable
        Dim sQuery As String
        Dim dr As DataRow
        Try
            sQuery = "select b.branchcode,b.ATMHOAcno from branchhoaccounts b,accounts a where b.ATMHOAcno=a.acno and b.branchcode in (" _
            & pTrnHostBranch & "," & pAcHostBranch & ") and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            dt = OpenDataTable(sQuery, TableName, True)
            If dt.Rows.Count > 0 Then
                For Each dr In dt.Rows
                    If dr.Item("BranchCode") = (pTrnHostBranch) Then
                        pOutTrnHostBrHOAc = IIf(IsDBNull(dr("ATMHOAcno")), 0, dr("ATMHOAcno"))
                    End If
                    If dr.Item("BranchCode") = (pAcHostBranch) Then
                        pOutAcHostBrHOAc = IIf(IsDBNull(dr("ATMHOAcno")), 0, dr("ATMHOAcno"))
                    End If
                Next
                GetBranchHOAccountsForATMInterBranch = True
            Else
                dt = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchHOAccountsForATMInterBranch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Makes three independent scalar lookups: BrHOAcno for the host branch, BrHOAcno for the
    ''' destination branch, then the first head-office branch code. Each output becomes 0 when
    ''' ExecuteScalar gives Nothing. With Option Strict Off, the Object result is converted
    ''' implicitly on assignment.
    ''' </summary>
    Public Sub GetBranchHOAccount(ByVal intHostBranch As Integer, _
            ByVal intToBranch As Integer, ByRef dblHostBrHoAcno As Double, _
            ByRef dblToBrHoAcno As Double, ByRef intHoBrcode As Integer)
        Try
            Dim oValue As Object
            Dim sSQL As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "select nvl(brhoacno,0) as  brhoacno from branchhoaccounts where Branchcode = " & intHostBranch
            Else
                sSQL = "select Isnull(brhoacno,0) as  brhoacno from branchhoaccounts where Branchcode = " & intHostBranch
            End If
            oValue = ExecuteScalar(sSQL, True)
            If IsNothing(oValue) Then
                dblHostBrHoAcno = 0
            Else
                dblHostBrHoAcno = oValue
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "select nvl(brhoacno,0) as  brhoacno from branchhoaccounts where Branchcode = " & intToBranch
            Else
                sSQL = "select Isnull(brhoacno,0) as  brhoacno from branchhoaccounts where Branchcode = " & intToBranch
            End If
            oValue = ExecuteScalar(sSQL, True)
            If IsNothing(oValue) Then
                dblToBrHoAcno = 0
            Else
                dblToBrHoAcno = oValue
            End If

            ' Unlike GetBranchHOAccountsForInterBranch, this takes the first head-office row, with
            ' no regional-office fallback and no check for a single row.
            sSQL = "select top 1 code from branchmaster where brtype=" & BranchTypeEnum.HeadOffice
            oValue = ExecuteScalar(sSQL, True)
            If IsNothing(oValue) Then
                intHoBrcode = 0
            Else
                intHoBrcode = oValue
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchHOAccount", gModuleName, True)
        End Try
    End Sub

    Public Function IsAcnoOfHObranch(ByVal dblacno As Double) As Boolean
        Try
            Dim oValue As Object
            Dim sSql As String
            ' gAccountType decides where the owning branch is found. GL and PL numbers are looked
            ' up in glpl through operatedbybranchcode, and every other number in accounts through
            ' branchcode.
            If gAccountType(dblacno) = Enums.EnumClass.AccountTypeEnum.GL Or gAccountType(dblacno) = Enums.EnumClass.AccountTypeEnum.PL Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    sSql = "select Nvl(b.brtype,0) as brtype from glpl g,branchmaster b where g.operatedbybranchcode=b.code and g.acno =  " & dblacno
                Else
                    sSql = "select isnull(b.brtype,0) as brtype from glpl g,branchmaster b where g.operatedbybranchcode=b.code and g.acno =  " & dblacno
                End If
            Else
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    sSql = "select Nvl(b.brtype,0) as brtype from accounts g,branchmaster b where g.branchcode=b.code and g.acno =  " & dblacno
                Else
                    sSql = "select isnull(b.brtype,0) as brtype from accounts g,branchmaster b where g.branchcode=b.code and g.acno =  " & dblacno
                End If
            End If

            oValue = ExecuteScalar(sSql, True)
            If IsNothing(oValue) Then
                IsAcnoOfHObranch = False
            Else
                ' A NULL brtype arrives as 0 and so compares unequal to HeadOffice. An unknown
                ' account gives Nothing, so it is also treated as not a head-office account.
                If CInt(oValue) = BranchTypeEnum.HeadOffice Then
                    IsAcnoOfHObranch = True
                Else
                    IsAcnoOfHObranch = False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAcnoOfHObranch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' An unknown code, or a NULL brtype, comes back as 0 converted to BranchTypeEnum.
    ''' </summary>
    Public Function GetBranchType(ByVal intBranchCode As Integer) As BranchTypeEnum
        Dim oValue As Object
        Dim sSQL As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "select Nvl(brtype,0) as brtype from branchmaster  where code =  " & intBranchCode
            Else
                sSQL = "select isnull(brtype,0) as brtype from branchmaster  where code =  " & intBranchCode
            End If
            oValue = ExecuteScalar(sSQL, True)
            If IsNothing(oValue) Then
                GetBranchType = 0
            Else
                GetBranchType = CType(CInt(oValue), BranchTypeEnum)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchType", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The value goes through CDbl and then CLng, so a stored fraction is rounded to the nearest
    ''' whole number. CLng sends halves to the even neighbour, so 2.5 becomes 2.
    ''' </summary>
    Public Function GetHoAcForinterbranch(ByVal intBranch As Integer) As Long
        Dim sSql As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "select nvl(hoAcForinterbranch,0) as  hoAcForinterbranch from branchhoaccounts where Branchcode = " & intBranch
            Else
                sSql = "select isnull(hoAcForinterbranch,0) as  hoAcForinterbranch from branchhoaccounts where Branchcode = " & intBranch
            End If
            Dim oValue As Object
            oValue = ExecuteScalar(sSql, True)
            ' This is the only scalar lookup here that also checks for DBNull, along with Nothing,
            ' before converting.
            If IsDBNull(oValue) OrElse IsNothing(oValue) Then
                GetHoAcForinterbranch = 0
            Else
                GetHoAcForinterbranch = CLng(CDbl(oValue))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHoAcForinterbranch", gModuleName, True)
        End Try
    End Function

End Class
