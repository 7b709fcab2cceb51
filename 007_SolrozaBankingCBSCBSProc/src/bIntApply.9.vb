' Splits an account's interest across several other accounts by percentage, posting a journal
' entry for each part, and copies computed interest figures into the interest-applied details
' table. fDistributeIntInMultiAc selects accounts flagged for interest to other accounts. It asks
' fGetIntAplAc where each account's interest goes, and that method calls fGetMultipleIntAplAc to
' build an "account^percent|" string. Each posting fills the shared vnDT fields and then calls
' sSaveDailyTrn. fTrsfDataToIntAppliedDetails reads whatever table rsAcMst last held, and
' fDistributeIntInMultiAc replaces that table.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bIntApply
    Inherits BusinessCommon

    '=============================================================================--
    Private Function fDistributeIntInMultiAc(Optional ByVal mIncludePenal As Short = 0) As Object
        '=============================================================================--
        Dim vChkDr As Boolean
        ' vsIsMultiAc and vRetMultiAcNo are set ByRef by fGetIntAplAc; vsRetIsMultiAc and vStr
        ' receive the second lookup made inside the split.
        Dim vsIsMultiAc As Boolean, vRetMultiAcNo As String
        Dim vsRetIsMultiAc As Boolean
        Dim vnNetCr As Double
        Dim vnIntCalAmt As Double, vnTotIntPct As Double
        Dim vnItem As Object, vnSubItem As Object
        Dim tmpArr As Object
        Dim vPartArr As Object
        Dim vStr As String
        Dim vsRetDrCr As Byte
        Dim arIntPaidAc(0) As Object
        Dim arIntCalPct(0) As Object
        Dim vnIntPayAcNo As Double
        Dim vnIntRate As Double

        Try


            vsRetIsMultiAc = False
            vnIntPayAcNo = 0
            vnNetCr = 0
            vnIntRate = 0
            vsRetDrCr = 0
            tmpArr = 0
            vPartArr = 0
            vStr = ""
            vnTotIntPct = 0
            vRetMultiAcNo = ""

            ' The Oracle query also joins the interest-applied details for ApplyDate, so
            ' CrInterest, DrInterest and PenalInterest come from that table. The other query reads
            ' them from AccountMaster itself.
            If objDInt.DBType = DataBaseTypeEnum.ORACLE Then
                ' ApplyDate is written as day, abbreviated month and four-digit year, and the
                ' month abbreviation follows the current culture.
                vSql = " Select a.interestindcr,interestinddr,i.* from AccountMaster a, accounts b,intapplieddetails i where b.status <> 9 and  b.branchcode  between " & fSqlNum(txtFromBr) & " and " & fSqlNum(txtToBr) & " and a.acno = b.acno  and b.acno between " & fSqlNum(txtFromAcNo) & " and " & fSqlNum(txtToAcNo) & " and a.acno = i.acno and i.intapplydate = '" & CDate(ApplyDate).ToString("dd-MMM-yyyy") & "'   and (isnull(a.IntCrToOtherAc,0)=1  or isnull(a.IntDrToOtherAc,0)=1) "
            Else
                vSql = " Select a.* from AccountMaster a, accounts b where b.status <> 9 and  b.branchcode  between " & fSqlNum(txtFromBr) & " and " & fSqlNum(txtToBr) & " and a.acno = b.acno  and b.acno between " & fSqlNum(txtFromAcNo) & " and " & fSqlNum(txtToAcNo)
                vSql &= "  and (isnull(a.IntCrToOtherAc,0)=1  or isnull(a.IntDrToOtherAc,0)=1) "
            End If

            ' rsAcMst is shared with fTrsfDataToIntAppliedDetails, so this assignment changes what
            ' that method copies.
            rsAcMst = objDInt.GetRecordSet(vSql)
            For Each drAcMst In rsAcMst.Rows
                ' A positive credit amount takes the credit path even if debit interest also
                ' exists. Debit is handled only when CrInterest is null, zero or negative.
                If Not IsDBNull(drAcMst("CrInterest")) AndAlso drAcMst("CrInterest") > 0 Then
                    If Val(drAcMst("InterestIndCr") & "") = 0 Or Val(drAcMst("InterestIndCr") & "") = 1 Then
                        ' The credit path only sets vChkDr and the amount, and posts nothing.
                        ' vsIsMultiAc is not assigned in this branch.
                        If vsIsMultiAc = True Then
                            vChkDr = False
                            vnIntCalAmt = drAcMst("CrInterest")
                        End If
                    End If
                Else
                    ' Example: DrInterest 100 and PenalInterest 20 with penal included gives 120.
                    ' Without penal the amount is 100.
                    vnIntCalAmt = Val(drAcMst("DrInterest") & "")
                    If mIncludePenal = 1 Or ChkApplyPnlInt = 1 Then
                        vnIntCalAmt = vnIntCalAmt + Val(drAcMst("PenalInterest") & "")
                    End If
                    If vnIntCalAmt > 0 Then
                        ' Only indicator values 0 and 1 are distributed; any other indicator skips
                        ' the account.
                        If Val(drAcMst("InterestIndDr") & "") = 0 Or Val(drAcMst("InterestIndDr") & "") = 1 Then
                            ' When the account's own-account debit flag is off and its
                            ' other-account flag is on, vsIsMultiAc becomes True and the returned
                            ' number is 0.
                            vnIntPayAcNo = Me.fGetIntAplAc(drAcMst("AcNo"), InterestRateTypeEnum.DebitInterestRate, vsIsMultiAc, vRetMultiAcNo)
                            If vsIsMultiAc = True Then
                                vChkDr = True
                                If mIncludePenal = 1 Or ChkApplyPnlInt = 1 Then
                                    vnIntCalAmt = Val(drAcMst("DrInterest") & "") + Val(drAcMst("PenalInterest") & "")
                                End If
                                With rsAcMst

                                    If vChkDr = False Then
                                        ' vChkDr was just set True, so the debit lookup runs. The
                                        ' split comes back in vStr as "account^percent|" pairs.
                                        vnIntRate = fGetIntAplAc(drAcMst("AcNo"), InterestRateTypeEnum.CreditInterestRate, vsRetIsMultiAc, vStr)
                                    Else
                                        vnIntRate = fGetIntAplAc(drAcMst("AcNo"), InterestRateTypeEnum.DebitInterestRate, vsRetIsMultiAc, vStr)

                                    End If

                                    ' If no split rows exist, the whole amount goes at 100 percent
                                    ' to the number returned by fGetIntAplAc. That value is held
                                    ' in vnIntRate even though it is an account number.
                                    If Trim(vStr) = "" Then
                                        ReDim arIntPaidAc(1)
                                        ReDim arIntCalPct(1)
                                        arIntPaidAc(0) = vnIntRate
                                        arIntCalPct(0) = 100
                                    Else
                                        tmpArr = Split(vStr, "|")
                                        ' The trailing "|" leaves an empty last element, so UBound
                                        ' minus one entries hold real pairs. Example:
                                        ' "5001^60|5002^40|" gives three elements with UBound 2,
                                        ' so the arrays run from 0 to 1.
                                        ReDim arIntPaidAc(UBound(tmpArr) - 1)
                                        ReDim arIntCalPct(UBound(tmpArr) - 1)
                                        For vnItem = 0 To UBound(tmpArr) - 1
                                            vPartArr = Split(tmpArr(vnItem), "^")
                                            arIntPaidAc(vnItem) = vPartArr(0)
                                            arIntCalPct(vnItem) = vPartArr(1)
                                        Next
                                    End If



                                End With

                                '========================--
                                vnTotIntPct = 0
                                ' These loops are bounded by tmpArr, not by the arrays. Example:
                                ' 120 split 60/40 gives 72 + 48, a total of 120.
                                For vnItem = 0 To UBound(tmpArr) - 1
                                    vnTotIntPct = vnTotIntPct + vnIntCalAmt * arIntCalPct(vnItem) / 100
                                Next
                                '=======================================
                                For vnItem = 0 To UBound(tmpArr) - 1
                                    vnNetCr = vnIntCalAmt * arIntCalPct(vnItem) / 100
                                    For vnSubItem = 1 To 2
                                        ' Only the first pass of the first entry posts the full
                                        ' total against the source account, and it does so as
                                        ' Credit in both branches. Every other pass posts that
                                        ' entry's share to its payer account.
                                        If vnSubItem = 1 And vnItem = 0 Then
                                            If vChkDr = True Then
                                                vsDTParticular = " Cr. to multiple Ac  "
                                                vnDTCrDr = EnumClass.TransactionNatureEnum.Credit
                                                vnDTAcNo = drAcMst("AcNo")
                                            Else
                                                vnDTCrDr = EnumClass.TransactionNatureEnum.Credit
                                                vnDTAcNo = drAcMst("AcNo")
                                                vsDTParticular = " Dr. to multiple Ac  "
                                            End If
                                            vnDTAmount = vnTotIntPct
                                        Else
                                            If vChkDr = True Then
                                                vnDTCrDr = EnumClass.TransactionNatureEnum.Debit
                                                vnDTAcNo = arIntPaidAc(vnItem)
                                                vsDTParticular = " Dr. -  multiple Ac  "
                                            Else
                                                vnDTCrDr = EnumClass.TransactionNatureEnum.Credit
                                                vnDTAcNo = arIntPaidAc(vnItem)
                                                vsDTParticular = " Cr. -  multiple Ac  "
                                            End If
                                            vnDTAmount = vnNetCr
                                        End If
                                        ' Every posting is an interest voucher of type AutoJV in
                                        ' the source account's branch. The shared vnDT fields are
                                        ' filled before each sSaveDailyTrn call.
                                        vnDTVchType = VoucherTypesEnum.Interest
                                        vnDTTrnType = TransactionTypeEnum.AutoJV
                                        vnDTBrCode = drAcMst("BranchCode")
                                        sSaveDailyTrn()
                                    Next vnSubItem
                                Next vnItem
                            End If

                        End If
                    End If

                End If
            Next drAcMst

            ' Postings happen through sSaveDailyTrn, so the return value carries nothing.
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fDistributeIntInMultiAc", g_modName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' CDec throws on non-numeric input, so only numbers reach the SQL text. Invariant formatting
    ''' keeps "." as the decimal separator under any locale; for example, 1500.5 becomes "1500.5".
    ''' </summary>
    Private Function fSqlNum(ByVal pValue As Object) As String
        Return CDec(pValue).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Returns the account that receives the interest. For a split, it returns 0 (the Double
    ''' default) and passes the split string back through pRetMultiAcNo.
    ''' </summary>
    Private Function fGetIntAplAc(ByVal pAcno As Double, ByVal pIntType As InterestRateTypeEnum, ByRef pRetIsMultipleAc As Boolean, ByRef pRetMultiAcNo As String) As Double
        '=====================================================================
        Dim mbAcMst As bAccountMaster
        Try
            mbAcMst = New bAccountMaster
            With mbAcMst
                ' If the account master record is not found, the method returns 0 and reports no
                ' split.
                If .GetRecord(pAcno, True) = True Then
                    If pIntType = InterestRateTypeEnum.CreditInterestRate Then
                        ' The own-account flag is checked first, so it wins when both flags are 1.
                        ' With neither flag set, the interest stays on the account itself.
                        If .IntCrToOwnAc = 1 Then
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        ElseIf .IntCrToOtherAc = 1 Then
                            pRetIsMultipleAc = True
                            pRetMultiAcNo = Me.fGetMultipleIntAplAc(pAcno, pIntType)
                        Else
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        End If
                    Else
                        ' The debit side mirrors the credit side, using the Dr flags instead.
                        If mbAcMst.IntDrToOwnAc = 1 Then
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        ElseIf .IntDrToOtherAc = 1 Then
                            pRetIsMultipleAc = True
                            pRetMultiAcNo = Me.fGetMultipleIntAplAc(pAcno, pIntType)
                        Else
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        End If
                    End If
                Else
                    fGetIntAplAc = 0
                    pRetIsMultipleAc = False
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntAplAc", g_modName)
        Finally
            ' The Finally block releases the account master object on both the success path and
            ' the failure path.
            mbAcMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Turns the pay-details rows for the account and interest type into "account^percent|" pairs,
    ''' or returns an empty string when no rows exist.
    ''' </summary>
    Private Function fGetMultipleIntAplAc(ByVal pAcNo As Double, ByVal pIntType As InterestRateTypeEnum) As String
        '=====================================================================
        Dim rsTemp As DataTable
        Dim retStr As String
        Try
            With mvarIntPayDtls
                rsTemp = .GetList(pAcNo, pIntType)
                ' Going by the splits below, each row is expected with fields joined by "^" and
                ' rows ending in "|"; a trailing "|" is added when any text exists.
                retStr = GetStrings(rsTemp, "^", "|")
                If retStr.Length > 0 Then
                    retStr = retStr + "|"
                End If

            End With
            Dim I As Object, S As Object
            Dim vStr As Object
            Dim arAc(), arPct()
            If Trim(retStr) = "" Then
                Return ""
            End If
            vStr = Split(retStr, "|")
            If UBound(vStr) = 0 Then
                ReDim arAc(1)
                ReDim arPct(1)
            Else
                ReDim arAc(UBound(vStr) - 1)
                ReDim arPct(UBound(vStr) - 1)
            End If
            retStr = ""
            ' The last element after the final "|" is empty and is skipped.
            For I = 0 To UBound(vStr) - 1
                Dim tmpArr As Object
                tmpArr = Split(vStr(I), "^")
                ' Because the loop stops one short of the last field, field 7 is only read when a
                ' row has at least nine fields. Example: "a^b^c^d^5001^f^g^60^h" yields
                ' "5001^60|".
                For S = 0 To UBound(tmpArr) - 1
                    If S = 4 Then
                        ' Field 4 is taken as the account and field 7 as the percentage. The "|"
                        ' is added only after the percentage, so a row without field 7 leaves its
                        ' account joined to the next one.
                        retStr = retStr & tmpArr(S)
                        arAc(I) = tmpArr(S)
                    ElseIf S = 7 Then
                        retStr = retStr & "^" & tmpArr(S)
                        arPct(I) = tmpArr(S)
                        retStr = retStr & "|"
                    End If
                Next
            Next
            ' The arAc and arPct arrays are filled, but only the string is returned.
            Return retStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetMultipleIntAplAc", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies each loaded account row into a new row of rsIntAppDtl, stamping ApplyDate on every
    ''' row. Rows are only added to the in-memory table here.
    ''' </summary>
    Private Sub fTrsfDataToIntAppliedDetails()
        '============================================--
        Dim drNew As DataRow
        Try
            For Each drAcMst In rsAcMst.Rows
                With rsIntAppDtl
                    drNew = .NewRow
                    drNew("AcNo") = drAcMst("AcNo")
                    ' The interest dates are copied as they are, including DBNull.
                    drNew("IntFromDate") = drAcMst("IntFromDate")
                    drNew("IntToDate") = drAcMst("IntToDate")
                    drNew("IntApplyDate") = ApplyDate
                    ' Null amounts and indicators become 0. Some columns take different names
                    ' here, such as AccumulatedInt, which is stored as accuminterest.
                    drNew("CrInterest") = IIf(IsDBNull(drAcMst("CrInterest")) = True, 0, drAcMst("CrInterest"))
                    drNew("DrInterest") = IIf(IsDBNull(drAcMst("DrInterest")) = True, 0, drAcMst("DrInterest"))
                    drNew("PenalInterest") = IIf(IsDBNull(drAcMst("PenalInterest")) = True, 0, drAcMst("PenalInterest"))
                    drNew("FLDSIQInterest") = IIf(IsDBNull(drAcMst("FLDSIQInterest")) = True, 0, drAcMst("FLDSIQInterest"))
                    drNew("accuminterest") = IIf(IsDBNull(drAcMst("AccumulatedInt")) = True, 0, drAcMst("AccumulatedInt"))
                    drNew("ind7interest") = IIf(IsDBNull(drAcMst("InterestInd7")) = True, 0, drAcMst("InterestInd7"))
                    drNew("crinterestind") = IIf(IsDBNull(drAcMst("InterestIndCr")) = True, 0, drAcMst("InterestIndCr"))
                    drNew("drinterestind") = IIf(IsDBNull(drAcMst("InterestIndDr")) = True, 0, drAcMst("InterestIndDr"))
                    drNew("penalinterestind") = IIf(IsDBNull(drAcMst("InterestIndPenal")) = True, 0, drAcMst("InterestIndPenal"))
                    drNew("BranchCode") = IIf(IsDBNull(drAcMst("BranchCode")) = True, 0, drAcMst("BranchCode"))
                    drNew("AgClgInterest") = IIf(IsDBNull(drAcMst("AgClgInterest")) = True, 0, drAcMst("AgClgInterest"))
                    drNew("TaxOnDrInt") = IIf(IsDBNull(drAcMst("TaxOnDrInt")) = True, 0, drAcMst("TaxOnDrInt"))
                    drNew("TaxOnCrInt") = IIf(IsDBNull(drAcMst("TaxOnCrInt")) = True, 0, drAcMst("TaxOnCrInt"))
                    ' The loop uses the shared drAcMst field as its variable, so that field is
                    ' left pointing at the last row copied.
                    .Rows.Add(drNew)
                End With
            Next drAcMst
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fTrsfDataToIntAppliedDetails", g_modName)
        Finally
            drNew = Nothing
        End Try
    End Sub
End Class
