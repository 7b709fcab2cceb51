' Clones an existing account into sibling accounts, one per account-type and currency pair, and
' reads account data for ATM, multi-currency and NPA-code listings. SaveAccountInMultipleCurrency
' reads the source account's records through several data classes and builds new rows carrying
' derived account numbers. It writes every table with UpdateDataTable on one connection and one
' transaction, committing only when every write succeeds. The query functions build SQL text from
' their arguments, return the result of OpenDataTable, and rethrow any error wrapped by
' LANVOVEXError.
Imports cSQLMgr

Partial Public Class dAccounts
    Inherits DataCommon

#Region " Constants "
#End Region

    ''' <summary>
    ''' pAcTypeString holds "type^currency" entries separated by "|". Each loop stops at UBound - 1,
    ''' so the piece after the last "|" is ignored and the string must end with "|". For example,
    ''' "12^USD|15^EUR|" yields two new accounts. Every new AcNo is the first 4 characters of the
    ''' source AcNo, then the type padded to 3 digits, then the last 6 digits of pAcNo. For source
    ''' 1001005123456 and type 12, that gives "1001" &amp; "012" &amp; "123456" = 1001012123456.
    ''' </summary>
    Public Function SaveAccountInMultipleCurrency(ByVal pAcTypeString As String, ByVal pAcNo As Long) As Boolean
        Dim cn As Data.Common.DbConnection = Nothing
        Dim tr As Data.Common.DbTransaction = Nothing
        Dim blnResult As Boolean
        Dim dtb As DataTable
        Dim shCtr As Short
        Dim dr As DataRow
        Dim iVal As Integer
        Dim sCurrCode As String
        Dim str As String()
        Dim shCounter As Short
        Dim astr As String()
        Dim dIntOpeningDate As Date
        Dim IntRateMaster As dIntRateMaster
        Dim JointNames As dJointNames
        Dim Nominees As dNominees
        Dim PowerOfAttorney As dPowerOfAttorney
        Dim Remarks As dRemarks
        Dim Signatories As dSignatories
        Dim shCtr1 As Short
        Dim shCtr2 As Short
        Dim shCtr3 As Short
        Dim shCtr4 As Short
        Dim shctr5 As Short
        Dim dtbTemp As DataTable
        Dim lAutoJA As Long
        Dim drr As DataRow
        Dim lAutoNA As Long
        Dim shCtr8 As Short
        Dim DrNA As DataRow
        Dim DrRa As DataRow
        Dim lAutoInt As Long
        Dim shCtr9 As Short
        Dim drInt As DataRow
        Dim shCtr10 As Short
        Dim lAutoSig As Long
        Dim drSig As DataRow
        Dim lAUtoP As Long
        Dim drP As DataRow

        Try
            cn = cnOpenSP()
            tr = cn.BeginTransaction
            ' GetRecord receives neither cn nor tr. If it returns no rows, Rows(0) throws, and the
            ' Catch/Finally path rolls back with nothing written.
            dtb = (New dAccounts).GetRecord(pAcNo, "")
            astr = Split(pAcTypeString, "|")
            dIntOpeningDate = dtb.Rows(0)("openingtime")

            'Accounts
            For shCtr = 0 To UBound(astr) - 1
                str = Split(astr(shCtr), "^")
                ' Val yields 0 for a non-numeric type, which becomes "000" in the account number.
                ' An entry without "^" makes str(1) throw, which aborts the whole save.
                iVal = Val("" & str(0) & "")
                sCurrCode = ("" & str(1) & "").ToUpper.Trim
                dr = dtb.NewRow
                dr("AcNo") = Left(dtb.Rows(0)("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                dr("AcType") = iVal
                dr("CurrencyCode") = sCurrCode
                ' Every other column, openingtime included, is copied from the source row.
                ' openingtime is then replaced below, so the new row differs only in AcNo, AcType,
                ' CurrencyCode and openingtime.
                For shCounter = 0 To dtb.Columns.Count - 1
                    If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" And _
                        Not dtb.Columns(shCounter).ColumnName.ToUpper = "CURRENCYCODE" And _
                        Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACTYPE" Then
                        dr(shCounter) = dtb.Rows(0).Item(shCounter)
                    End If
                Next
                ' Spins, pumping window messages, until the clock moves past the previous opening
                ' time. Each new account therefore gets an openingtime different from both the
                ' source account and the account created just before it.
                Do While dIntOpeningDate = Now
                    System.Windows.Forms.Application.DoEvents()
                Loop
                dr("openingtime") = Now
                dtb.Rows.Add(dr)
                dIntOpeningDate = dr("openingtime")
            Next
            ' The first write sets blnResult, and every later write is joined with AndAlso. Once
            ' any write returns False, the remaining UpdateDataTable calls are skipped and the
            ' Finally block rolls back.
            blnResult = UpdateDataTable(dtb, True, cn, tr)

            'AccountCodes
            Dim AccountCodes As dAccountcodes = New dAccountcodes
            ' AccountCodes rows copy every column except AcNo. Type and currency parsed from the
            ' entry do not change these rows, and the section is skipped when the source has no
            ' rows.
            dtb = AccountCodes.GetRecord(pAcNo, "", Nothing)
            astr = Split(pAcTypeString, "|")
            If Not dtb Is Nothing AndAlso dtb.Rows.Count > 0 Then
                For shCtr1 = 0 To UBound(astr) - 1
                    str = Split(astr(shCtr1), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    dr = dtb.NewRow
                    ' New rows are appended after row 0, so Rows(0) stays the source row in every
                    ' iteration.
                    dr("AcNo") = Left(dtb.Rows(0)("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                    For shCounter = 0 To dtb.Columns.Count - 1
                        If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" Then
                            dr(shCounter) = dtb.Rows(0).Item(shCounter)
                        End If
                    Next
                    dtb.Rows.Add(dr)
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If

            'AcccountMaster
            Dim AcccountMaster As dAccountMaster = New dAccountMaster
            ' AccountMaster follows the same pattern as AccountCodes. The source row's values,
            ' balances included, are copied under each new AcNo.
            dtb = AcccountMaster.GetRecord(pAcNo, "")
            astr = Split(pAcTypeString, "|")
            If Not dtb Is Nothing AndAlso dtb.Rows.Count > 0 Then
                For shCtr2 = 0 To UBound(astr) - 1
                    str = Split(astr(shCtr2), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    dr = dtb.NewRow
                    dr("AcNo") = Left(dtb.Rows(0)("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                    For shCounter = 0 To dtb.Columns.Count - 1
                        If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" Then
                            dr(shCounter) = dtb.Rows(0).Item(shCounter)
                        End If
                    Next
                    dtb.Rows.Add(dr)
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If

            JointNames = New dJointNames
            ' This table is the target that receives the new rows. The source account's joint-name
            ' rows come from GetListOfAllFieldsForAccount below.
            dtb = JointNames.GetRecord(-1, -1, Nothing)
            dtbTemp = JointNames.GetListOfAllFieldsForAccount(pAcNo)
            If Not dtbTemp Is Nothing AndAlso dtbTemp.Rows.Count > 0 Then
                astr = Split(pAcTypeString, "|")
                ' The Auto counter is fetched once, from the first source row's BranchCode. It
                ' then rises by one for every copied row across all types. For example, 2 types ×
                ' 3 joint names starting at 50 use 50 through 55.
                lAutoJA = JointNames.GetNextJointAuto(dtbTemp.Rows(0)("BranchCode"))
                For shCtr3 = 0 To UBound(astr) - 1
                    str = Split(astr(shCtr3), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    For Each drr In dtbTemp.Rows
                        dr = dtb.NewRow
                        dr("AcNo") = Left(drr("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                        dr("Auto") = lAutoJA
                        For shCounter = 0 To dtb.Columns.Count - 1
                            If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" And _
                                Not dtb.Columns(shCounter).ColumnName.ToUpper = "AUTO" Then
                                ' Columns are copied by position, so the target table and the
                                ' source list must share the same column order.
                                dr(shCounter) = drr(shCounter)
                            End If
                        Next
                        dtb.Rows.Add(dr)
                        lAutoJA = lAutoJA + 1
                    Next
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If

            'NomineeDetail
            Nominees = New dNominees
            dtb = Nominees.GetRecord(-1, -1, Nothing)
            dtbTemp = Nominees.GetListOfAllFieldsForAccount(pAcNo)
            If Not dtbTemp Is Nothing AndAlso dtbTemp.Rows.Count > 0 Then
                astr = Split(pAcTypeString, "|")
                ' Nominees use the same scheme as joint names: one starting Auto from the first
                ' row's branch, incremented for each row of each type.
                lAutoNA = Nominees.GetNextNomineeAuto(dtbTemp.Rows(0)("BranchCode"))
                For shCtr8 = 0 To UBound(astr) - 1
                    str = Split(astr(shCtr8), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    For Each DrNA In dtbTemp.Rows
                        dr = dtb.NewRow
                        dr("AcNo") = Left(DrNA("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                        dr("Auto") = lAutoNA
                        For shCounter = 0 To dtb.Columns.Count - 1
                            If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" And _
                                Not dtb.Columns(shCounter).ColumnName.ToUpper = "AUTO" Then
                                dr(shCounter) = DrNA(shCounter)
                            End If
                        Next
                        dtb.Rows.Add(dr)
                        lAutoNA = lAutoNA + 1
                    Next
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If

            'Remarks

            Remarks = New dRemarks
            dtb = Remarks.GetRecord(-1, -1, Nothing)
            dtbTemp = Remarks.GetListOfAllFieldsForAccount(pAcNo)
            If Not dtbTemp Is Nothing AndAlso dtbTemp.Rows.Count > 0 Then
                astr = Split(pAcTypeString, "|")
                For shctr5 = 0 To UBound(astr) - 1
                    str = Split(astr(shctr5), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    For Each DrRa In dtbTemp.Rows
                        dr = dtb.NewRow
                        dr("AcNo") = Left(DrRa("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                        ' Only on Oracle is Auto taken from a sequence, once per copied row. On
                        ' other database types Auto is not set here, and the copy loop also skips
                        ' it.
                        If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                            dr("Auto") = GetNextSequenceValue("SEQ_Remarks")
                        End If
                        For shCounter = 0 To dtb.Columns.Count - 1
                            If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" And _
                                Not dtb.Columns(shCounter).ColumnName.ToUpper = "AUTO" Then
                                dr(shCounter) = DrRa(shCounter)
                            End If
                        Next
                        dtb.Rows.Add(dr)
                    Next
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If

            'iNTRATE mASTER
            IntRateMaster = New dIntRateMaster
            ' GetList(-1) supplies the target table, and GetList(pAcNo) supplies the source
            ' account's interest-rate rows.
            dtb = IntRateMaster.GetList(-1)
            dtbTemp = IntRateMaster.GetList(pAcNo)
            If Not dtbTemp Is Nothing AndAlso dtbTemp.Rows.Count > 0 Then
                astr = Split(pAcTypeString, "|")
                ' The Auto numbers come from GetNextAutoNo for "IntRateMaster" and are incremented
                ' per copied row. Unlike the other sections, no branch code is passed.
                lAutoInt = IntRateMaster.GetNextAutoNo("IntRateMaster")
                For shCtr9 = 0 To UBound(astr) - 1
                    str = Split(astr(shCtr9), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    For Each drInt In dtbTemp.Rows
                        dr = dtb.NewRow
                        dr("AcNo") = Left(drInt("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                        dr("Auto") = lAutoInt
                        For shCounter = 0 To dtb.Columns.Count - 1
                            If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" And _
                                Not dtb.Columns(shCounter).ColumnName.ToUpper = "AUTO" Then
                                dr(shCounter) = drInt(shCounter)
                            End If
                        Next
                        dtb.Rows.Add(dr)
                        lAutoInt = lAutoInt + 1
                    Next
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If

            ' SIGNATORY
            Signatories = New dSignatories
            dtb = Signatories.GetRecord(-1, -1, Nothing)
            dtbTemp = Signatories.GetListOfAllFieldsForAccount(pAcNo)
            If Not dtbTemp Is Nothing AndAlso dtbTemp.Rows.Count > 0 Then
                astr = Split(pAcTypeString, "|")
                ' Signatories start from the first source row's BranchCode and count up per copied
                ' row, as joint names and nominees do.
                lAutoSig = Signatories.GetNextSignatoriesAuto(dtbTemp.Rows(0)("BranchCode"))
                For shCtr10 = 0 To UBound(astr) - 1
                    str = Split(astr(shCtr10), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    For Each drSig In dtbTemp.Rows
                        dr = dtb.NewRow
                        dr("AcNo") = Left(drSig("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                        dr("Auto") = lAutoSig
                        For shCounter = 0 To dtb.Columns.Count - 1
                            If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" And _
                                Not dtb.Columns(shCounter).ColumnName.ToUpper = "AUTO" Then
                                dr(shCounter) = drSig(shCounter)
                            End If
                        Next
                        dtb.Rows.Add(dr)
                        lAutoSig = lAutoSig + 1
                    Next
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If

            ' Power Of Attorney
            PowerOfAttorney = New dPowerOfAttorney
            dtb = PowerOfAttorney.GetRecord(-1, -1, Nothing)
            dtbTemp = PowerOfAttorney.GetListOfAllFieldsForAccount(pAcNo)
            If Not dtbTemp Is Nothing AndAlso dtbTemp.Rows.Count > 0 Then
                astr = Split(pAcTypeString, "|")
                ' Power-of-attorney rows follow the same numbering scheme. This is the last table
                ' written before the transaction is settled.
                lAUtoP = PowerOfAttorney.GetNextPowerOFAttAuto(dtbTemp.Rows(0)("BranchCode"))
                For shCtr4 = 0 To UBound(astr) - 1
                    str = Split(astr(shCtr4), "^")
                    iVal = Val("" & str(0) & "")
                    sCurrCode = ("" & str(1) & "").ToUpper.Trim
                    For Each drP In dtbTemp.Rows
                        dr = dtb.NewRow
                        dr("AcNo") = Left(drP("AcNo"), 4) & iVal.ToString("000") & Right(pAcNo, 6)
                        dr("Auto") = lAUtoP
                        For shCounter = 0 To dtb.Columns.Count - 1
                            If Not dtb.Columns(shCounter).ColumnName.ToUpper = "ACNO" And _
                                Not dtb.Columns(shCounter).ColumnName.ToUpper = "AUTO" Then
                                dr(shCounter) = drP(shCounter)
                            End If
                        Next
                        dtb.Rows.Add(dr)
                        lAUtoP = lAUtoP + 1
                    Next
                Next
                blnResult = blnResult AndAlso UpdateDataTable(dtb, True, cn, tr)
            End If
        Catch
            ' The flag is cleared before rethrowing, so Finally rolls back any partial writes and
            ' the caller still receives the original exception.
            blnResult = False
            Throw
        Finally
            ' blnResult starts False, so when no update ran the transaction is rolled back.
            ' Otherwise the combined result of all UpdateDataTable calls decides between commit
            ' and rollback.
            If blnResult Then
                If Not tr Is Nothing Then tr.Commit()
            Else
                If Not tr Is Nothing Then
                    ' A failing rollback is swallowed, so connection cleanup still runs and the
                    ' first exception, if any, is what propagates.
                    Try
                        tr.Rollback()
                    Catch ex As Exception
                    End Try
                End If
            End If
            If Not tr Is Nothing Then
                tr.Dispose()
                tr = Nothing
            End If

            If Not cn Is Nothing Then
                ' The connection was opened by cnOpenSP here and is always closed and disposed on
                ' the way out, whether the save succeeded or not.
                If cn.State <> ConnectionState.Closed Then cn.Close()
                cn.Dispose()
                cn = Nothing
            End If
        End Try
        ' This is reached only when no exception was thrown. False then means some UpdateDataTable
        ' call reported failure, and the transaction was rolled back.
        Return blnResult
    End Function

    ''' <summary>
    ''' With iCardNo = 0 the row is looked up by iAcNo. Otherwise it is found through CustomerCards
    ''' by card number, and iAcNo is ignored. In both cases AccountMaster is left-joined, so a
    ''' missing master row gives a null ClearBalance.
    ''' </summary>
    Public Function GetAccountDetailForATMDetail(ByVal iAcNo As Double, ByVal iCardNo As Long) As DataTable
        Try
            Dim str As String
            If iCardNo = 0 Then
                ' Both values are concatenated directly into the SQL text rather than passed as
                ' parameters.
                str = " Select A.AcNo, A.Name, AM.ClearBalance " & _
                        " From Accounts A " & _
                        " Left Outer Join AccountMaster AM On A.AcNo = AM.AcNo " & _
                        " Where A.AcNo = " & iAcNo & " order by A.AcNo "
            Else
                str = " Select A.AcNo, A.Name, AM.ClearBalance " & _
                                " From Accounts A " & _
                                "Inner Join CustomerCards cd on A.AcNo = cd.acno and cd.CardNumber = " & iCardNo & "  Left Outer Join AccountMaster AM On A.AcNo = AM.AcNo " & _
                                " order by A.AcNo "
            End If
            GetAccountDetailForATMDetail = OpenDataTable(str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the multi-currency siblings of pAcNo. These are accounts sharing its customer, opening
    ''' date, base type, branch and last six digits, with IsMultiCurrency = 1, processover = 1,
    ''' Authorised equal to shAuthoreValue, and Status other than 9.
    ''' </summary>
    Public Function GetMultiCurrencyAccountList(ByVal pCustNo As Long, _
                                                ByVal pAcNo As Long, _
                                                ByVal pBaseType As Short, _
                                                ByVal shAuthoreValue As Short) As DataTable
        Try
            Dim strSQL As String

            ' Oracle's SubStr(x,-6) and Right(x,6) on other databases both take the last six
            ' characters. The two branches differ only in that function.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = "select A.AcNo,A.Name,AT.AlphaCode,A.CurrencyCode,A.Authorised,A.BaseType,A.OpeningDate,A.OpeningTime " & _
                            " From Accounts A, AccountType AT, Accounts A1 " & _
                            " where A.AcType=AT.Code and A.CurrencyCode=AT.CurrencyCode " & _
                            " And A.CustomerNumber=A1.CustomerNumber and A1.openingdate=A.openingdate " & _
                            " and A.basetype=A1.BaseType and A.branchcode=A1.branchcode And A1.AcNo=" & pAcNo & _
                            " And A.CustomerNumber=" & pCustNo & _
                            " and A.basetype=" & pBaseType & _
                            " and A.IsMultiCurrency = 1 and a.processover=1 " & _
                            " and A.Authorised=" & shAuthoreValue & _
                            " and SubStr(a.acno,-6)=Substr(a1.acno,-6) and SubStr(A.AcNo,-6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "' " & _
                            " and A.Status<>9 "
            Else
                ' AccountType is joined on both code and currency. An account whose type/currency
                ' pair has no AccountType row is therefore left out.
                strSQL = "select A.AcNo,A.Name,AT.AlphaCode,A.CurrencyCode,A.Authorised,A.BaseType,A.OpeningDate,A.OpeningTime " & _
                            " From Accounts A, AccountType AT, Accounts A1 " & _
                            " where A.AcType=AT.Code and A.CurrencyCode=AT.CurrencyCode " & _
                            " And A.CustomerNumber=A1.CustomerNumber and A1.openingdate=A.openingdate " & _
                            " and A.basetype=A1.BaseType and A.branchcode=A1.branchcode And A1.AcNo=" & pAcNo & _
                            " And A.CustomerNumber=" & pCustNo & _
                            " and A.basetype=" & pBaseType & _
                            " and A.IsMultiCurrency = 1 and a.processover=1 " & _
                            " and A.Authorised=" & shAuthoreValue & _
                            " and Right(a.acno,6)=Right(a1.acno,6) and Right(A.AcNo,6)='" & Val(Right(pAcNo, 6)).ToString("000000") & "' " & _
                            " and A.Status<>9 "
            End If
            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMultiCurrencyAccountList", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists each account of the customer with BaseType 4 or 5 together with its NPACode. The inner
    ''' join drops accounts that have no AccountMaster row.
    ''' </summary>
    Public Function GetCustACNPACodeList(ByVal custNo As Integer) As DataTable
        Try
            Dim str As String
            ' Unlike GetCustACNPACodeListNew, this query applies no status or processover filter.
            str = "select A.ACNo,A.Name,NPACode,a.currencycode,status" & _
                  " from Accounts A,AccountMaster AM" & _
                  " where A.Acno = AM.ACno and A.Customernumber=" & custNo & _
                  " and A.Basetype between 4 and 5 "

            Return OpenDataTable(str, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustACNPACodeList", gModuleName, True)
        End Try
    End Function
    ' To fetch NPA codes of Loan Account
    Public Function GetCustACNPACodeListNew(ByVal custNo As Integer) As DataTable
        Try
            ' GetIsNullForSQL supplies the database's null-replacement function name in front of
            ' "(status ,0)". A null status therefore counts as 0 and is kept. A null processover
            ' also counts as 0, so the account is excluded unless processover is 1.
            Return OpenDataTable("select A.ACNo,A.Name,NPACode,a.currencycode,status" & _
                  " from Accounts A,AccountMaster AM" & _
                  " where A.Acno = AM.ACno and A.Customernumber=" & custNo & _
                  " and A.Basetype between 4 and 5 and  " & GetIsNullForSQL & _
                  "(status ,0) <>  9 and " & GetIsNullForSQL & _
                  "(processover,0)=  1", "", True)

        Catch ex As Exception
            ' Failures are reported under the same function name as GetCustACNPACodeList.
            Throw LANVOVEXError(ex, "GetCustACNPACodeList", gModuleName, True)
        End Try
    End Function

End Class
