' Validates accounts and loads account and customer data for transaction entry and for party
' statements, and builds statement rows with a running balance. IsValidAccountForAcInfoTrn reads
' the account row and, unless BaseType is 1, the customer row through dAccountsTrn; it copies
' their values into the public fields and gathers errors and warnings into strError and
' WarningMsg. GetAccountRecordForPartyStmt returns the statement header values through ByRef
' parameters. GetListForPartyStatement passes the PartyStmtTrnType field to the data layer, then
' prefixes each row's Particulars and adds the running balance and, on request, operator and
' supervisor codes. Callers set blnCredit and PartyStmtTrnType before the call that reads them.
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bAccountsTrn
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError when an exception is wrapped and rethrown.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountsTrn"

    ''' <summary>
    ''' Error and warning texts are appended with a "|" separator and are never cleared by these
    ''' methods, so text from earlier calls on the same instance stays unless the caller resets it.
    ''' </summary>
    Public strError As String = String.Empty
    Public WarningMsg As String = String.Empty

    ''' <summary>
    ''' Set by the caller before IsValidAccountForAcInfoTrn. When True, an insolvent customer is not
    ''' rejected and an NPA customer gives a warning instead of an error.
    ''' </summary>
    Public blnCredit As Boolean

    ''' <summary>
    ''' Filled from the account row by IsValidAccountForAcInfoTrn. If a later call finds no account,
    ''' these keep the previous account's values.
    ''' </summary>
    Public enumBasetype As EnumClass.BaseTypeEnum
    Public shtActype As Short
    Public strAlphaCode As String
    Public intCustNo As Integer
    Public dblAcno As Double
    Public strName As String
    Public bytStatus As Byte
    Public bytIsInactive As Byte
    Public strCurrencyCode As String
    Public bytAllowAccessFromOtherBr As Byte
    Public bytIsMof As Byte
    Public bytIsVip As Byte
    ''' <summary>
    ''' Customer fields are filled only when the account's BaseType is not 1, so for such accounts
    ''' they keep earlier values.
    ''' </summary>
    Public enumCustBasetype As EnumClass.CustomerTypesEnum
    Public strResPhone1 As String
    Public bytIsPEP As Byte
    ''' <summary>
    ''' Copied onto the dAccountsTrn object before GetListForPartyStatement queries it, so it must
    ''' be set before that call.
    ''' </summary>
    Public PartyStmtTrnType As Short

    ''' <summary>
    ''' Returns False when any check fails, but it does not stop at the first failure: most checks
    ''' only append a message and carry on, so one call can report several reasons. It exits early
    ''' only when the account or the customer row is missing.
    ''' </summary>
    Public Function IsValidAccountForAcInfoTrn(ByVal dblAcno As Double) As Boolean
        Dim objAccTrn As dAccountsTrn
        Dim tblValid As DataTable
        Dim tblCustomer As DataTable
        Dim IsVal As Boolean
        Dim lngKey As Long
        Dim blnIsValNoUnsigAllowed As Boolean

        Dim objUnsigTrn As bCustomerSignatures

        Try
            IsVal = True

            objAccTrn = New dAccountsTrn
            ' Only row 0 of the result is read; any further rows are ignored.
            tblValid = objAccTrn.IsValidAccountForTrn(dblAcno)

            If tblValid.Rows.Count = 0 Then
                strError = strError & "Account Number Not Found"
                IsVal = False
                Exit Try
            End If

            ' Val parses the leading number of each column's text, so these casts take a numeric
            ' prefix rather than throwing on non-numeric text.
            enumBasetype = CType(Val(tblValid.Rows(0).Item("BaseType").ToString), EnumClass.BaseTypeEnum)
            shtActype = CType(Val(tblValid.Rows(0).Item("actype").ToString), Short)
            strAlphaCode = tblValid.Rows(0).Item("AlphaCode").ToString
            intCustNo = CType(Val(tblValid.Rows(0).Item("customernumber").ToString), Integer)
            ' The parameter has the same name as the field, so Me is needed to store the value
            ' read from the row.
            Me.dblAcno = CType(Val(tblValid.Rows(0).Item("acno").ToString), Double)
            strName = tblValid.Rows(0).Item("name").ToString
            bytStatus = CType(Val(tblValid.Rows(0).Item("status").ToString), Byte)
            bytIsInactive = CType(Val(tblValid.Rows(0).Item("IsInActive").ToString), Byte)
            strCurrencyCode = CType(tblValid.Rows(0).Item("Currencycode").ToString, String)
            bytAllowAccessFromOtherBr = CByte(Val(tblValid.Rows(0).Item("AllowAccessFromOtherBranch")).ToString)
            bytIsMof = CByte(Val(tblValid.Rows(0).Item("IsMOF")).ToString)

            ' A closed account always fails. The IsInActive flag only decides which of the two
            ' messages is added.
            Select Case CInt(Val(tblValid.Rows(0).Item("Status").ToString))
                Case EnumClass.ACTypeStatus.Deleted   'null acno & deleted
                    strError = strError & GetBusinessMessage(BusinessResource.AccountResource, "Msg0046") & "|"
                    IsVal = False
                Case EnumClass.ACTypeStatus.Closed   ' deleted Non null acno
                    If Val(tblValid.Rows(0).Item("IsInActive").ToString) = 1 Then
                        strError = strError & GetBusinessMessage(BusinessResource.AccountResource, "Msg0047") & "|"
                    Else
                        strError = strError & GetBusinessMessage(BusinessResource.AccountResource, "Msg0048") & "|"
                    End If
                    IsVal = False
            End Select

            ' Any nonzero Authorised value marks the record as pending, and the account is
            ' rejected.
            If Val(tblValid.Rows(0).Item("Authorised").ToString) <> 0 Then
                strError = strError & GetBusinessMessage(BusinessResource.AccountResource, "Msg0049") & "|"
                IsVal = False
            End If

            ' Precedence in VB makes this read "ProcessOver is 0 and BaseType is not
            ' LoanAccounts", so loan accounts skip the ProcessOver check.
            If Val(tblValid.Rows(0).Item("ProcessOver").ToString) = 0 And (Not (Val(tblValid.Rows(0).Item("BaseType").ToString)) = EnumClass.BaseTypeEnum.LoanAccounts) Then
                IsVal = False
                strError = strError & GetBusinessMessage(BusinessResource.AccountResource, "Msg0050") & "|"
            End If


            ' Customer checks, the VIP/PEP/phone fields and the signature check all run only for
            ' base types other than 1.
            If CInt(Val(tblValid.Rows(0).Item("BaseType").ToString)) <> 1 Then
                tblCustomer = objAccTrn.IsvalidCustomerForTrn(CInt(Val(tblValid.Rows(0).Item("customernumber").ToString)))
                If tblCustomer.Rows.Count = 0 Then
                    strError = strError & "Customer Not Found"
                    IsVal = False
                    Exit Try
                End If

                bytIsVip = CType(Val(tblCustomer.Rows(0).Item("VIP").ToString), Byte)
                bytIsPEP = CType(Val(tblCustomer.Rows(0).Item("PEP").ToString), Byte)
                enumCustBasetype = CType(Val(tblCustomer.Rows(0).Item("CustBaseType").ToString), EnumClass.CustomerTypesEnum)
                strResPhone1 = tblCustomer.Rows(0).Item("ResPhone1").ToString

                If Val(tblCustomer.Rows(0).Item("death").ToString) = 1 Then
                    strError = strError & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0027") & "|"
                    IsVal = False
                End If

                ' An insolvent customer blocks only debits (blnCredit False). On a credit this
                ' check is skipped silently, while the NPA check below still warns.
                If Not blnCredit And Val(tblCustomer.Rows(0).Item("INSOLVENT").ToString) = 1 Then
                    strError = strError & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0028") & "|"
                    IsVal = False
                End If

                If Val(tblCustomer.Rows(0).Item("ISNPA").ToString) = 1 Then
                    If Not blnCredit Then
                        strError = strError & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0029") & "|"
                        IsVal = False
                    Else
                        WarningMsg = WarningMsg & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0029") & "|"
                    End If

                End If

                If Val(tblCustomer.Rows(0).Item("CustStatus").ToString) = 1 Then
                    strError = strError & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0030") & "|"
                    IsVal = False
                End If

                If Val(tblCustomer.Rows(0).Item("AUTHORISED").ToString) <> 0 Then
                    strError = strError & GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0031") & "|"
                    IsVal = False
                End If

                ' For customer base types 1, 2 or 5 the photo/signature lookup is keyed by
                ' customer number with the flag False. All other types are keyed by account number
                ' with the flag True.
                If (enumCustBasetype = 1 Or enumCustBasetype = 2 Or enumCustBasetype = 5) Then
                    lngKey = Val(tblValid.Rows(0).Item("customernumber").ToString)
                    blnIsValNoUnsigAllowed = False
                Else
                    lngKey = Val(tblValid.Rows(0).Item("acno").ToString)
                    blnIsValNoUnsigAllowed = True
                End If

                objUnsigTrn = New bCustomerSignatures
                ' An unauthorised photo or signature only adds a warning. It never changes the
                ' returned result.
                If objUnsigTrn.IsPhotoSignUnAuthorised(lngKey, blnIsValNoUnsigAllowed) Then
                    WarningMsg = WarningMsg & GetBusinessMessage(BusinessResource.TransResource, "Trn0623") & "|"
                End If

            End If

        Catch ex As Exception
            ' Any exception, including a missing column, is wrapped with the method and module
            ' name and rethrown, so IsVal is returned only on normal completion.
            Throw LANVOVEXError(ex, "IsValidAccountForAcInfoTrn", gModuleName)
        End Try
        Return IsVal
    End Function

    ''' <summary>
    ''' Returns True only when the account row exists and ProcessOver is set and nonzero. On failure
    ''' it sets pstrError and returns False, and most ByRef outputs are left as the caller passed
    ''' them.
    ''' </summary>
    Public Function GetAccountRecordForPartyStmt(ByVal pAcNo As Double, ByRef pCustomerNumber As Integer, ByRef pAlphaCode As String, ByRef pCurrencyCode As String, ByRef pBaseType As Integer, ByRef pBranchCode As Integer, ByRef pAllowAccessFromOtherBranch As Boolean, ByRef pStatementDate As Object, ByRef pCustEmailID As String, ByRef pCustTitle As String, ByRef pBranchName As String, ByRef pBranchEmail As String, ByRef pBranchPhone1 As String, ByRef pBranchPhone2 As String, ByRef AcName As String, ByRef pOpeningBalance As Decimal, ByRef pOpeningDate As Object, ByRef pstrError As String, ByRef pSchemeNature As String, ByRef pBalanceVisibleLevel As String, ByRef pBalanceHideForOtherBranch As Short) As Boolean

        Dim tblAccounts As DataTable = Nothing
        Dim ObjdAccountstrn As dAccountsTrn
        Dim AcBaseType As Byte = 0
        Dim blnIsValid As Boolean = False
        Dim dRw As DataRow

        Try

            ' pstrError and pSchemeNature are cleared up front so a failing call does not return
            ' stale text in them.
            pstrError = ""
            pSchemeNature = ""

            ObjdAccountstrn = New dAccountsTrn
            tblAccounts = ObjdAccountstrn.GetAccountRecordForPartyStmt(pAcNo)

            If IsNothing(tblAccounts) OrElse tblAccounts.Rows.Count = 0 Then
                pstrError = "Account not found"
                Exit Try
            End If

            dRw = tblAccounts.Rows(0)

            ' IsNull is tested first because OrElse short-circuits, so the comparison with 0 never
            ' sees a DBNull value.
            If dRw.IsNull("ProcessOver") OrElse dRw.Item("ProcessOver") = 0 Then
                pstrError = "Account not fully opened"
                Exit Try
            End If

            pCustomerNumber = Val(dRw.Item("customernumber").ToString)
            pAlphaCode = dRw.Item("alphacode").ToString
            pCurrencyCode = dRw.Item("Currencycode").ToString
            pBaseType = Val(dRw.Item("BaseType").ToString)
            pBranchCode = Val(dRw.Item("BranchCode").ToString)

            ' Any nonzero value maps to True. For example, 2 gives True and 0 gives False.
            pAllowAccessFromOtherBranch = IIf(Val(dRw.Item("AllowAccessFromOtherBranch").ToString) = 0, False, True)

            ' The bank nature from getBankNature decides whether the statement starts from the
            ' opening date or from the stored statement date.
            AcBaseType = CByte(getBankNature())

            ' A plain-vanilla bank with BaseType 1, or a NonCBS bank with BaseType 4 or 5, uses
            ' openingdate. All other combinations use StatementDate. A null date in either case
            ' gives Nothing.
            If (AcBaseType = EnumClass.BankNatureEnum.enmPlainVanila AndAlso Val(dRw.Item("BaseType").ToString) = 1) OrElse (AcBaseType = EnumClass.BankNatureEnum.enmNonCBS AndAlso (Val(dRw.Item("BaseType").ToString) = 5 OrElse Val(dRw.Item("BaseType").ToString) = 4)) Then
                If dRw.IsNull("openingdate") Then
                    pStatementDate = Nothing
                Else
                    pStatementDate = dRw.Item("openingdate")
                End If
            Else
                If dRw.IsNull("StatementDate") Then
                    pStatementDate = Nothing
                Else
                    pStatementDate = dRw.Item("StatementDate")
                End If
            End If

            pCustEmailID = dRw.Item("CustEmailID").ToString
            pCustTitle = dRw.Item("CustTitle").ToString

            pBranchName = dRw.Item("BranchName").ToString
            pBranchEmail = dRw.Item("BranchEmail").ToString
            pBranchPhone1 = dRw.Item("BranchPhone1").ToString
            pBranchPhone2 = dRw.Item("BranchPhone2").ToString

            AcName = dRw.Item("AcName").ToString

            ' Null columns are given defaults here: balance 0, dates Nothing, scheme nature "",
            ' visible level "0" and hide flag 0. Callers therefore get usable values instead of
            ' DBNull.
            If dRw.IsNull("OpeningBalance") Then
                pOpeningBalance = 0
            Else
                pOpeningBalance = CType(dRw.Item("OpeningBalance"), Decimal)
            End If

            If dRw.IsNull("OpeningDate") Then
                pOpeningDate = Nothing
            Else
                pOpeningDate = dRw.Item("OpeningDate")
            End If

            If dRw.IsNull("SchemeNature") Then
                pSchemeNature = ""
            Else
                pSchemeNature = CType(dRw.Item("SchemeNature"), String)
            End If

            If dRw.IsNull("BalanceVisibleLevel") Then
                pBalanceVisibleLevel = "0"
            Else
                pBalanceVisibleLevel = CType(dRw.Item("BalanceVisibleLevel"), String)
            End If

            If dRw.IsNull("BalanceHideForOtherBranch") Then
                pBalanceHideForOtherBranch = 0
            Else
                pBalanceHideForOtherBranch = CType(dRw.Item("BalanceHideForOtherBranch"), Short)
            End If

            blnIsValid = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountRecordForPartyStmt", gModuleName)
        Finally
            ' The table is cleared and disposed on every exit path. All needed values have already
            ' been copied into the ByRef parameters by then.
            ObjdAccountstrn = Nothing
            If tblAccounts IsNot Nothing Then
                tblAccounts.Clear() : tblAccounts.Dispose() : tblAccounts = Nothing
            End If
        End Try
        Return blnIsValid
    End Function

    ''' <summary>
    ''' Returns the rows from the data layer with Particulars rewritten and, when rows exist, a
    ''' runtimebalance column filled in table order. crRetOpeningBal is passed ByRef to the data
    ''' call, and its value after that call seeds the running balance.
    ''' </summary>
    Public Function GetListForPartyStatement(ByVal iBranchId As Integer, ByVal dblAcNo As Double, ByVal OptionId As Short, ByRef crRetOpeningBal As Decimal, Optional ByRef FromDate As System.Object = Nothing, Optional ByRef ToDate As System.Object = Nothing, Optional ByVal PWantTrnTypr As Integer = 0, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal TerminalId As Integer = 0, Optional ByVal intBaseType As Integer = 0, Optional ByVal StatementDate As System.Object = Nothing, Optional ByVal OpeningDate As System.Object = Nothing, Optional ByVal OpeningBalance As Decimal = 0, Optional ByVal pSkipIntrestVchForRD As Boolean = False, Optional ByVal mVarFullParticular As Boolean = False, Optional ByVal depositNo As Short = 0, Optional ByVal blnOprSpr As Boolean = False) As DataTable

        Dim ObjdAccountstrn As New dAccountsTrn
        Dim TableWithoutCalcBal As New DataTable
        Dim runningbalance As Decimal
        Dim oTblFilter As DataTable
        Dim oTblRow As DataRow
        Dim sTrnType As Short
        Dim bankNature As Byte
        Dim oDV As DataView = Nothing
        Dim dtUsers As DataTable = Nothing

        Try
            ObjdAccountstrn = New dAccountsTrn

            bankNature = CByte(getBankNature())
            ' The data object reads PartyStmtTrnType during the query, so it is copied over before
            ' GetListForPartyStatement is called.
            ObjdAccountstrn.PartyStmtTrnType = PartyStmtTrnType

            TableWithoutCalcBal = ObjdAccountstrn.GetListForPartyStatement(iBranchId, dblAcNo, OptionId, crRetOpeningBal, FromDate, ToDate, PWantTrnTypr, mShowSecondDate, mBankNature, pNotDispIntProVch, TerminalId, intBaseType, StatementDate, OpeningDate, OpeningBalance, pSkipIntrestVchForRD, depositNo)
            runningbalance = crRetOpeningBal

            If Not TableWithoutCalcBal Is Nothing Then
                If TableWithoutCalcBal.Rows.Count = 0 Then
                    oTblFilter = TableWithoutCalcBal
                    Exit Try

                Else

                    If blnOprSpr Then
                        Dim objUsr As New Solroza.Banking.CBS.CBSData.dUsers
                        ' The user list is loaded once and searched through a DataView for each
                        ' row, which avoids a query per row. The two code columns are added only
                        ' if the data layer did not return them.
                        dtUsers = objUsr.GetList(EnumClass.spOrder.Code, True, True, Nothing, "")
                        oDV = dtUsers.DefaultView()

                        If Not TableWithoutCalcBal.Columns.Contains("OprAlpha") Then
                            TableWithoutCalcBal.Columns.Add("OprAlpha", GetType(String))
                        End If
                        If Not TableWithoutCalcBal.Columns.Contains("SprAlpha") Then
                            TableWithoutCalcBal.Columns.Add("SprAlpha", GetType(String))
                        End If
                    End If

                    For Each oTblRow In TableWithoutCalcBal.Rows
                        ' IIf evaluates both branches, but only the chosen value is kept, so a
                        ' null ttype becomes 0.
                        sTrnType = VB.IIf(IsDBNull(oTblRow("ttype")), 0, oTblRow("ttype"))

                        ' A crdr below 4 adds the amount and any other crdr subtracts it. For
                        ' example, opening 1000, then a crdr 1 row of 200 gives 1200, then a crdr
                        ' 5 row of 50 gives 1150.
                        If (oTblRow("crdr") < 4) Then
                            If mVarFullParticular Then
                                If PWantTrnTypr = 1 Then
                                    oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars")
                                Else
                                    oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & oTblRow("Particulars")
                                End If
                            Else
                                If PWantTrnTypr = 1 Then
                                    ' Without mVarFullParticular the combined text is cut to 100
                                    ' characters by Left. With PWantTrnTypr 1, the TrnType text
                                    ' and a space go between the prefix and the original
                                    ' Particulars.
                                    oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars"), 100)
                                Else
                                    oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & oTblRow("Particulars"), 100)
                                End If
                            End If

                            ' For ttype 26 on the crdr-below-4 side, only basetype 6 adds the
                            ' amount. Every other base type repeats the previous balance.
                            If sTrnType = 26 Then
                                If oTblRow("basetype") = 6 Then
                                    oTblRow("runtimebalance") = runningbalance + oTblRow("Amount")
                                Else
                                    oTblRow("runtimebalance") = runningbalance
                                End If

                            Else
                                oTblRow("runtimebalance") = runningbalance + oTblRow("Amount")
                            End If
                        Else
                            If mVarFullParticular Then
                                If PWantTrnTypr = 1 Then
                                    oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars")
                                Else
                                    oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & oTblRow("Particulars")
                                End If
                            Else
                                If PWantTrnTypr = 1 Then
                                    oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars"), 100)
                                Else
                                    oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & oTblRow("Particulars"), 100)
                                End If
                            End If

                            ' For ttype 26 on the other side, basetype 6 subtracts, and so does
                            ' basetype 5 when the bank nature is NonCBS. Otherwise the balance is
                            ' carried unchanged.
                            If sTrnType = 26 Then
                                If oTblRow("basetype") = 6 Then
                                    oTblRow("runtimebalance") = runningbalance - oTblRow("Amount")
                                ElseIf oTblRow("basetype") = 5 AndAlso bankNature = EnumClass.BankNatureEnum.enmNonCBS Then
                                    oTblRow("runtimebalance") = runningbalance - oTblRow("Amount")
                                Else
                                    oTblRow("runtimebalance") = runningbalance
                                End If
                            Else
                                oTblRow("runtimebalance") = runningbalance - oTblRow("Amount")
                            End If
                        End If

                        ' The stored value becomes the base for the next row, so the result
                        ' depends on the row order returned by the data layer.
                        runningbalance = oTblRow("runtimebalance")

                        ' Each row resets the view's RowFilter to look up the numeric operator
                        ' code, then the supervisor code. When no user matches, the column is left
                        ' as it was.
                        If blnOprSpr Then
                            ' OPR LINE
                            oDV.RowFilter = "Code=" & Val(oTblRow("Operator").ToString)
                            If oDV.Count > 0 Then
                                oTblRow("OprAlpha") = oDV(0)("AlphaCode")
                            End If
                            ' SPR LINE
                            oDV.RowFilter = "Code=" & Val(oTblRow("Supervisor").ToString)
                            If oDV.Count > 0 Then
                                oTblRow("SprAlpha") = oDV(0)("AlphaCode")
                            End If
                        End If
                    Next

                    ' The rows were changed in place, so the same table is returned.
                    oTblFilter = TableWithoutCalcBal
                    Exit Try
                End If

            Else
                ' This path handles a table of Nothing from the data layer. It only rewrites
                ' Particulars and does not compute any balance.
                If (PWantTrnTypr = 1) Then
                    If Not TableWithoutCalcBal Is Nothing Then
                        If TableWithoutCalcBal.Rows.Count <> 0 Then
                            For Each oTblRow In TableWithoutCalcBal.Rows
                                If mVarFullParticular Then
                                    If oTblRow("crdr") < 4 Then
                                        oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars")
                                    ElseIf oTblRow("crdr") > 3 Then
                                        oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars")
                                    End If
                                Else
                                    If oTblRow("crdr") < 4 Then
                                        oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars"), 100)
                                    ElseIf oTblRow("crdr") > 3 Then
                                        oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & VB.IIf(IsDBNull(oTblRow("TrnType")), "", oTblRow("TrnType")) & " " & oTblRow("Particulars"), 100)
                                    End If
                                End If
                            Next

                        End If
                    End If
                Else
                    If Not TableWithoutCalcBal Is Nothing Then
                        If TableWithoutCalcBal.Rows.Count <> 0 Then
                            For Each oTblRow In TableWithoutCalcBal.Rows
                                If (mVarFullParticular) Then
                                    If oTblRow("crdr") < 4 Then
                                        oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & oTblRow("Particulars")
                                    ElseIf oTblRow("crdr") > 3 Then
                                        oTblRow("Particulars") = GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & oTblRow("Particulars")
                                    End If
                                Else
                                    If oTblRow("crdr") < 4 Then
                                        oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0254") & oTblRow("Particulars"), 100)
                                    ElseIf oTblRow("crdr") > 3 Then
                                        oTblRow("Particulars") = Left(GetBusinessMessage(BusinessResource.TransResource, "Trn0255") & oTblRow("Particulars"), 100)
                                    End If
                                End If

                            Next
                        End If

                    End If
                End If
            End If

            ' When the data layer returns Nothing, Nothing is returned to the caller.
            oTblFilter = TableWithoutCalcBal

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPartyStatement", gModuleName)
        Finally
            ObjdAccountstrn = Nothing
            ' Clearing this local does not affect oTblFilter, which still refers to the same
            ' table. Only the user lookup table and its view are disposed.
            TableWithoutCalcBal = Nothing
            If dtUsers IsNot Nothing Then
                dtUsers.Rows.Clear() : dtUsers.Clear() : dtUsers.Dispose() : dtUsers = Nothing
            End If
            If oDV IsNot Nothing Then
                oDV.Dispose() : oDV = Nothing
            End If
        End Try
        Return oTblFilter

    End Function

End Class
