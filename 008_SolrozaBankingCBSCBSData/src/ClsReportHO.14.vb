' Formats one savings product's parameter row as fixed-width text lines and appends each line to a
' DataTable through StringToRs. The output opens with a boxed header holding the alpha code and
' description. Titled sections follow, each underlined with dashes, whose lines pair labels with
' values padded or cut to set widths so the columns line up. Null columns become blanks or "0.00",
' and 1/other flags print as YES/NO. The caller supplies the row and owns the table, which grows
' by one row per call to StringToRs.
Imports Solroza.Banking.CFBS.Functions
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Appends the report lines for one savings product to rs through StringToRs, in print order.
    ''' Any exception is rethrown through LANVOVEXError, so the function either returns True or throws;
    ''' it never returns False.
    ''' </summary>
    Public Function getSaving(ByRef rsPara As DataRow, ByRef rs As DataTable) As Boolean
        Dim strLine As String
        Dim intOpCode As Integer
        Dim blnFlgData As Boolean
        ' Stays Nothing when DefStmtFreq is null or not one of the codes 1 to 7; Nothing
        ' concatenates as an empty string, so the frequency column is then left blank.
        Dim strFreq As String
        Try
            ' Only the normal path sets a result: True is assigned after the last line is
            ' appended, and any failure leaves through the rethrow in the Catch.
            getSaving = False

            With rsPara
                intOpCode = 0
                ' Pads the alpha code to 10 columns so the description label starts at the same
                ' place for each product; for example "SB01" (4 characters) gets 6 spaces.
                strLine = "Alpha Code : " & rsPara("AlphaCode") & GetSpace(10 - FindLen(rsPara("AlphaCode"))) & " Description : " & rsPara("AccountName") & ""
                ' Turns a run of FindLen(strLine) from GetSpace into dashes, so the rule above and
                ' below the header is exactly as wide as the header text.
                StringToRs(rs, Replace(GetSpace(FindLen(strLine)), " ", "-"))
                StringToRs(rs, strLine)
                StringToRs(rs, Replace(GetSpace(FindLen(strLine)), " ", "-"))
                StringToRs(rs, "")
                intOpCode = 2
                strLine = "Main / Period / Interest"
                StringToRs(rs, strLine)
                StringToRs(rs, Replace(GetSpace(FindLen(strLine)), " ", "-"))
                intOpCode = 5
                ' Left(... & GetSpace(15), 15) pads a GL number to 15 columns and cuts a longer
                ' one to its first 15 characters; a null column contributes an empty string.
                strLine = "Contra GL A/c No : " & Left(IIf(IsDBNull(rsPara("ContraGLAccount")), "", rsPara("ContraGLAccount") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)

                ' Dates are padded or cut to 10 characters, so a value whose text is longer than
                ' 10 keeps only its first 10.
                strLine = "A/c Type / Scheme Starting Date : " & Left(IIf(IsDBNull(rsPara("StartingFromDate")), "", rsPara("StartingFromDate")) & GetSpace(10), 10) & GetSpace(5) & "Ending Date : " & Left(IIf(IsDBNull(rsPara("EndingDate")), "", rsPara("EndingDate")) & GetSpace(10), 10)
                blnFlgData = StringToRs(rs, strLine)


                ' Right(GetSpace(5) & value, 5) right-aligns the count in 5 columns; for example 2
                ' becomes four spaces then "2", and a longer value keeps its last 5 characters.
                strLine = "No Of Joint Names : " & Right(GetSpace(5) & IIf(IsDBNull(rsPara("NoOfJointNames")), "", rsPara("NoOfJointNames")), 5)
                blnFlgData = StringToRs(rs, strLine)

                ' The live flag is a fixed "NO" and reads no column of the row.
                strLine = "A/c Type Scheme Live : NO "
                blnFlgData = StringToRs(rs, strLine)

                ' Each of the four periods is right-aligned in 3 columns with 5 spaces between
                ' groups; a period of 90 prints as " 90".
                strLine = "New A/c Period : " & Right(GetSpace(3) & IIf(IsDBNull(rsPara("NewAccountPeriod")), "", rsPara("NewAccountPeriod")), 3) & GetSpace(5) & "InOperative Period : " & Right(GetSpace(3) & IIf(IsDBNull(rsPara("InoperativePeriod")), "", rsPara("InoperativePeriod")), 3) & GetSpace(5) & "Dormat A/c Period : " & Right(GetSpace(3) & IIf(IsDBNull(rsPara("DormentPeriod")), "", rsPara("DormentPeriod")), 3) & GetSpace(5) & "A/c Close Period : " & Right(GetSpace(3) & IIf(IsDBNull(rsPara("AcountClosingPeriod")), "", rsPara("AcountClosingPeriod")), 3)
                blnFlgData = StringToRs(rs, strLine)

                blnFlgData = StringToRs(rs, "")



                intOpCode = 2
                strLine = "Account No (A)"
                StringToRs(rs, strLine)
                StringToRs(rs, Replace(GetSpace(FindLen(strLine)), " ", "-"))
                intOpCode = 5
                strLine = "A/c Type Total Updation GL A/c No : " & Left(IIf(IsDBNull(rsPara("GLAccountNumber")), "", rsPara("GLAccountNumber") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)

                ' The GetSpace gaps between the two fields on each line differ from line to line
                ' so the second label of each pair falls in a common column when both values are
                ' present.
                strLine = "Interest Paid PL A/c No : " & Left(IIf(IsDBNull(rsPara("InterestPaidAccount")), "", rsPara("InterestPaidAccount") & GetSpace(15)), 15) & GetSpace(23) & "Interest Received PL A/c No : " & Left(IIf(IsDBNull(rsPara("InterestReceivedAccount")), "", rsPara("InterestReceivedAccount") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)

                strLine = "Aga. Clearing Interest Received PL A/c No : " & Left(IIf(IsDBNull(rsPara("AgainstClgInterestAccount")), "", rsPara("AgainstClgInterestAccount") & GetSpace(15)), 15) & GetSpace(5) & "Penal Interest Received PL A/c No : " & Left(IIf(IsDBNull(rsPara("PenalInterestAccount")), "", rsPara("PenalInterestAccount") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)

                strLine = "Charges Received PL A/c No : " & Left(IIf(IsDBNull(rsPara("ChargeReceivedAccount")), "", rsPara("ChargeReceivedAccount") & GetSpace(15)), 15) & GetSpace(20) & "A/c Closing Changes PL A/c No : " & Left(IIf(IsDBNull(rsPara("AccountClosingChargesAccount")), "", rsPara("AccountClosingChargesAccount") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)

                blnFlgData = StringToRs(rs, "")


                intOpCode = 2
                strLine = "Account No (B)"
                StringToRs(rs, strLine)
                StringToRs(rs, Replace(GetSpace(FindLen(strLine)), " ", "-"))
                intOpCode = 5
                strLine = "StopPay Charges PL A/c No : " & Left(IIf(IsDBNull(rsPara("StoppayChargesAccount")), "", rsPara("StoppayChargesAccount") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)

                strLine = "ChequeBook Charges PL A/c No : " & Left(IIf(IsDBNull(rsPara("ChequeIssuedChargesAccount")), "", rsPara("ChequeIssuedChargesAccount") & GetSpace(15)), 15) & GetSpace(18) & "Statement Print Charges PL A/c No : " & Left(IIf(IsDBNull(rsPara("StatementChargeAccount")), "", rsPara("StatementChargeAccount") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)

                strLine = "Ag. Clg. Overdrawn Charges PL A/c No : " & Left(IIf(IsDBNull(rsPara("AgClgOverDrawnChargesAccount")), "", rsPara("AgClgOverDrawnChargesAccount") & GetSpace(15)), 15) & GetSpace(10) & "Tax Receivable GL A/c No : " & Left(IIf(IsDBNull(rsPara("TaxOnDrIntGLAc")), "", rsPara("TaxOnDrIntGLAc") & GetSpace(15)), 15)
                blnFlgData = StringToRs(rs, strLine)


                ' Prints both labels with 15 blank columns after each and reads no value from the
                ' row.
                strLine = "Passbook Issue Charges Recd. PL A/c : " & GetSpace(15) & GetSpace(11) & "Contra Interest Receivable GL A/c : " & GetSpace(15)
                blnFlgData = StringToRs(rs, strLine)

                blnFlgData = StringToRs(rs, "")

                intOpCode = 2
                ' The 5 leading spaces count toward FindLen, so the underline on the next line is
                ' 5 dashes longer than the title text.
                strLine = GetSpace(5) & "Charges / Statement / Trans."
                StringToRs(rs, strLine)
                StringToRs(rs, Replace(GetSpace(FindLen(strLine)), " ", "-"))
                intOpCode = 5

                ' The three optional parts below share one line; when the closing-charges column
                ' is null the line begins with the 5 spaces that precede the statement type.
                strLine = ""
                If Not IsDBNull(rsPara("ChargesCalculationAtAcClosing")) Then
                    ' Only 1 prints YES; any other non-null value prints "NO ", padded to three
                    ' characters so it is as wide as "YES".
                    strLine = "Charges Calculation At A/c Closing : " & IIf(rsPara("ChargesCalculationAtAcClosing") = 1, "YES", "NO ")
                End If

                If Not IsDBNull(rsPara("DefStmtType")) Then
                    ' A statement type of 2 prints "Pass Book "; any other non-null value prints
                    ' "Statement ", and either is padded to 15 columns.
                    strLine = strLine & GetSpace(5) & "Statement Type : " & Left(IIf(rsPara("DefStmtType") = 2, "Pass Book ", "Statement ") & GetSpace(15), 15)
                End If


                If Not IsDBNull(rsPara("StatementAllowed")) Then
                    strLine = strLine & " Statement Allowed : " & IIf(rsPara("StatementAllowed") = 1, "YES", "NO ")
                End If
                blnFlgData = StringToRs(rs, strLine)

                strLine = ""
                If Not IsDBNull(rsPara("CustodyCharges")) Then
                    strLine = "Custody Charges : " & IIf(rsPara("CustodyCharges") = 1, "YES", "NO ")
                End If


                If Not IsDBNull(rsPara("DefStmtFreq")) Then
                    ' Maps the stored frequency code to its name; for example 4 gives "Monthly",
                    ' which is padded to 15 columns on the line below.
                    Select Case rsPara("DefStmtFreq")
                        Case 1 'E_Daily
                            strFreq = "Daily"
                        Case 3 'E_Fortnightly
                            strFreq = "Fortnightly"
                        Case 6 'E_HalfYearly
                            strFreq = "HalfYearly"
                        Case 4 'E_Monthly
                            strFreq = "Monthly"
                        Case 5 'E_Quarterly
                            strFreq = "Quarterly"
                        Case 2 'E_Weekly
                            strFreq = "Weekly"
                        Case 7 'E_Yearly
                            strFreq = "Yearly"
                    End Select
                End If
                ' The 24-space gap and the frequency label are added even when custody charges are
                ' null, so the frequency column is always printed.
                strLine = strLine & GetSpace(24) & "Statement Frequency : " & Left(strFreq & GetSpace(15), 15)

                If Not IsDBNull(rsPara("PassbookAllowed")) Then
                    strLine = strLine & GetSpace(5) & "Passbook Allowed : " & IIf(rsPara("PassbookAllowed") = 1, "YES", "NO ")
                End If
                blnFlgData = StringToRs(rs, strLine)

                blnFlgData = StringToRs(rs, "")


                intOpCode = 2
                strLine = "Transactions "
                StringToRs(rs, strLine)
                StringToRs(rs, Replace(GetSpace(FindLen(strLine)), " ", "-"))
                intOpCode = 5
                ' A null credit limit prints "0.00" right-aligned in 15 columns; the debit limit
                ' has no padding, so Right only cuts it to its last 15 characters and a null
                ' prints nothing.
                strLine = "Credit Cash/Transaction Limit : " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("CrCashTrnsLimit")), "0.00", rsPara("CrCashTrnsLimit")), 15) & GetSpace(15) & "Debit Cash/Transaction Limit : " & Right(IIf(IsDBNull(rsPara("DrCashTrnsLimit")), "", rsPara("DrCashTrnsLimit")), 15)
                blnFlgData = StringToRs(rs, strLine)

                strLine = "Credit Other Limit : " & Right(IIf(IsDBNull(rsPara("CrOtherLimit")), "", rsPara("CrOtherLimit")), 15) & GetSpace(26) & "Debit Other Limit : " & Right(IIf(IsDBNull(rsPara("DrOtherLimit")), "", rsPara("DrOtherLimit")), 15)
                blnFlgData = StringToRs(rs, strLine)

                strLine = ""
                If Not IsDBNull(rsPara("FirstEntryCashAllowed")) Then
                    strLine = "First Entry Cash Allow : " & IIf(rsPara("FirstEntryCashAllowed") = 1, "YES", "NO ")
                End If
                ' The minimum amount defaults to "0.00" and is right-aligned in 15 columns; for
                ' example 500 becomes 12 spaces then "500".
                strLine = strLine & GetSpace(34) & "Min. First Entry Cash Amount : " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("MinFirstEntryCashAmt")), "0.00", rsPara("MinFirstEntryCashAmt")), 15)
                blnFlgData = StringToRs(rs, strLine)


                strLine = ""
                If Not IsDBNull(rsPara("FirstEntryClgAllowed")) Then
                    strLine = "First Entrty Clearing Allow : " & IIf(rsPara("FirstEntryClgAllowed") = 1, "YES", "NO ")
                End If
                ' The gap before the amount label is one space shorter than on the cash line
                ' because this flag label is one character longer, so both amount labels stay in
                ' the same column.
                strLine = strLine & GetSpace(29) & "Min. First Entry Clearing Amount : " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("MinFirstEntryClgAmt")), "0.00", rsPara("MinFirstEntryClgAmt")), 15)
                blnFlgData = StringToRs(rs, strLine)


                strLine = ""
                If Not IsDBNull(rsPara("FirstEntryTrfAllowed")) Then
                    strLine = "First Entry Transfer Allow : " & IIf(rsPara("FirstEntryTrfAllowed") = 1, "YES", "NO ")
                End If
                strLine = strLine & GetSpace(30) & "Min. First Entry Transfer Amount : " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("MinFirstEntryTrfAmt")), "0.00", rsPara("MinFirstEntryTrfAmt")), 15)
                blnFlgData = StringToRs(rs, strLine)

                ' Unlike the entry amounts, null day-end balances print as blanks, not "0.00", but
                ' still fill their 15 right-aligned columns.
                strLine = "Day End Minimum Balance : " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("DayEndMinBal")), "", rsPara("DayEndMinBal")), 15) & GetSpace(21) & "Day End Maximum Balance : " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("DayEndMaxBal")), "", rsPara("DayEndMaxBal")), 15)
                blnFlgData = StringToRs(rs, strLine)


                ' The extra spaces after the branch label's colon make it as long as the day-end
                ' labels, so its value sits under theirs.
                strLine = "Off Line Branch Limit :   " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("OffLineBranchLimit")), "0.00", rsPara("OffLineBranchLimit")), 15) & GetSpace(21) & "Off Line Bank Limit : " & Right(GetSpace(15) & IIf(IsDBNull(rsPara("OffLineBankLimit")), "0.00", rsPara("OffLineBankLimit")), 15)
                blnFlgData = StringToRs(rs, strLine)

                ' A blank row closes the report for this product, matching the blank row after
                ' every other section.
                blnFlgData = StringToRs(rs, "")
            End With
            getSaving = True

        Catch ex As Exception
            ' Wraps any failure with this function's name and the module name before rethrowing
            ' it, so the caller sees where the report broke.
            Throw LANVOVEXError(ex, "getSaving", g_modName, True)
        End Try
    End Function
End Class
