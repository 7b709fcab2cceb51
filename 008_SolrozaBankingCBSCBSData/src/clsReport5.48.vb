' Builds the bank-wise credit clearing scroll as a Crystal Reports document. It loads a report
' template, runs a stored procedure with the caller's filters, binds the first result set as the
' report's rows, and turns the later result sets into fixed-width text summaries. The title is
' built from the booking mode, clearing type, working date, account range, terminal and clearing
' condition, then written into named text objects along with the summaries. On success the caller
' gets the open ReportDocument; on an early exit or an exception the Finally block closes and
' disposes it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Transactions
Imports System.Web.HttpContext
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded ReportDocument, or Nothing when the template, the result set or any
    ''' needed summary table is missing. blndata is set to True only just before a successful
    ''' return, so callers can tell an empty report from a filled one.
    ''' </summary>
    Public Function GetBankWiseClgScroll_SP( _
        ByRef blndata As Boolean, _
        ByVal Fromuser As Integer, _
        ByVal touser As Integer, _
        ByVal Fusernm As String, _
        ByVal Tousernm As String, _
        ByVal TrnType As Integer, _
        ByVal DeptStatus As Integer, _
        ByVal DeptSelection As Integer, _
        ByVal DeptVal As Integer, _
        ByVal DeptName As String, _
        ByVal pFromCurrency As String, _
        ByVal pToCurrency As String, _
        ByVal mSacno As Double, _
        ByVal mEacno As Double, _
        ByVal mSAmt As Double, _
        ByVal mEAmt As Double, _
        ByVal mClgTypeCond As String, _
        ByVal mintClgType As Int16, _
        ByVal mMonthly As Boolean, _
        ByVal BookingCreditNormal As Int16, _
        ByVal mWorkingDate As Date, _
        ByVal mBranchCode As Integer, ByRef mDateStr As String, _
        ByVal mAccountwise As Int16, _
        ByVal mSRec As Double, _
        ByVal mERec As Double, _
        ByVal mSDate As Date, _
        ByVal mEDate As Date, _
        ByVal mAcWise As Boolean, _
        ByVal mTypWise As Boolean, _
        ByVal mBnkWise As Boolean, _
        ByVal mSelType As String, _
        ByVal mTerminal As Short, _
        ByVal mDetail As Short, _
        ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal pDayEB As Int32 = 0 _
    ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mStrRepName As String
        Dim mMaxLength As Int16
        Dim dsrd As DataSet
        Dim dttrans As DataTable
        Dim dttransDummy As DataTable
        Dim dr As DataRow
        Dim ctr As Integer
        Dim i As Int16
        Dim mcnt As Int16
        Dim objRepprt As clsCallReport
        ' Thirty slots, indexes 0 to 29, are filled in the order the stored procedure parameters
        ' are listed, with the return-value slot last.
        Dim SqlParams(29) As SqlParameter
        Dim StrHead As String
        Dim StrSummary As String
        Dim StrSummaryB As String 'Bank wise
        Dim StrSummaryA As String 'Account wise
        Dim StrSummaryT As String 'Transaction wise
        Dim STrWise As String
        Dim mStrLen As String
        Dim ASubtotVoucher As Decimal
        Dim BSubtotNo As Integer
        Dim MaxLen As Int16
        Dim ClgCType As String
        Dim mtempStr As String

        StrSummaryB = ""
        StrSummaryA = ""
        StrSummaryT = ""

        Try
            blndata = False
            objRepprt = New clsCallReport
            ' Template 77 is loaded into objRepprt.m_Report. If that fails, Nothing is returned
            ' before any database work is done.
            If Not objRepprt.GetReport(77, EnumClass.RptFileTypeEnum.crptFile, True) Then
                GetBankWiseClgScroll_SP = Nothing
                Exit Function
            End If

            SqlParams(0) = GetDBParameterWithoutCMD("@FromUser", System.Data.DbType.Int32, Fromuser, ParameterDirection.Input)
            SqlParams(1) = GetDBParameterWithoutCMD("@ToUser", System.Data.DbType.Int32, touser, ParameterDirection.Input)
            SqlParams(2) = GetDBParameterWithoutCMD("@TrnType", System.Data.DbType.Int32, TrnType, ParameterDirection.Input)
            SqlParams(3) = GetDBParameterWithoutCMD("@DeptStatus", System.Data.DbType.Int32, DeptStatus, ParameterDirection.Input)
            SqlParams(4) = GetDBParameterWithoutCMD("@DeptSelection", System.Data.DbType.Int32, DeptSelection, ParameterDirection.Input)
            SqlParams(5) = GetDBParameterWithoutCMD("@DeptVal", System.Data.DbType.Int32, DeptVal, ParameterDirection.Input)
            SqlParams(6) = GetDBParameterWithoutCMD("@pFromCurrency", System.Data.DbType.String, pFromCurrency, ParameterDirection.Input)
            SqlParams(7) = GetDBParameterWithoutCMD("@pToCurrency", System.Data.DbType.String, pToCurrency, ParameterDirection.Input)
            ' Account numbers arrive as Double but are sent as Int64, and the amount bounds on the
            ' next lines are sent as Currency.
            SqlParams(8) = GetDBParameterWithoutCMD("@mSacno", System.Data.DbType.Int64, mSacno, ParameterDirection.Input)
            SqlParams(9) = GetDBParameterWithoutCMD("@mEacno", System.Data.DbType.Int64, mEacno, ParameterDirection.Input)
            SqlParams(10) = GetDBParameterWithoutCMD("@mSAmt", System.Data.DbType.Currency, mSAmt, ParameterDirection.Input)
            SqlParams(11) = GetDBParameterWithoutCMD("@mEAmt", System.Data.DbType.Currency, mEAmt, ParameterDirection.Input)
            SqlParams(12) = GetDBParameterWithoutCMD("@mClgTypeCond", System.Data.DbType.String, mClgTypeCond, ParameterDirection.Input)
            SqlParams(13) = GetDBParameterWithoutCMD("@mMonthly", System.Data.DbType.Boolean, mMonthly, ParameterDirection.Input)
            SqlParams(14) = GetDBParameterWithoutCMD("@BookingCreditNormal", System.Data.DbType.Int32, BookingCreditNormal, ParameterDirection.Input)
            SqlParams(15) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.Date, mWorkingDate, ParameterDirection.Input)
            SqlParams(16) = GetDBParameterWithoutCMD("@mBranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
            SqlParams(17) = GetDBParameterWithoutCMD("@mAccountwise", System.Data.DbType.Int16, mAccountwise, ParameterDirection.Input)
            SqlParams(18) = GetDBParameterWithoutCMD("@mSRec", System.Data.DbType.Int64, mSRec, ParameterDirection.Input)
            SqlParams(19) = GetDBParameterWithoutCMD("@mERec", System.Data.DbType.Int64, mERec, ParameterDirection.Input)
            SqlParams(20) = GetDBParameterWithoutCMD("@mSDate", System.Data.DbType.Date, mSDate, ParameterDirection.Input)
            SqlParams(21) = GetDBParameterWithoutCMD("@mEDate", System.Data.DbType.Date, mEDate, ParameterDirection.Input)
            SqlParams(22) = GetDBParameterWithoutCMD("@mAcWise", System.Data.DbType.Boolean, mAcWise, ParameterDirection.Input)
            SqlParams(23) = GetDBParameterWithoutCMD("@mTypWise", System.Data.DbType.Boolean, mTypWise, ParameterDirection.Input)
            SqlParams(24) = GetDBParameterWithoutCMD("@mBnkWise", System.Data.DbType.Boolean, mBnkWise, ParameterDirection.Input)

            ' A blank or Nothing selection type becomes 0. Any other text must convert to an
            ' integer, or the cast throws and the outer Catch rethrows it.
            If (mSelType & "").Trim() = "" Then
                SqlParams(25) = GetDBParameterWithoutCMD("@mSelType", System.Data.DbType.Int16, 0, ParameterDirection.Input)
            Else
                SqlParams(25) = GetDBParameterWithoutCMD("@mSelType", System.Data.DbType.Int16, CType(mSelType.Trim(), Integer), ParameterDirection.Input)
            End If

            SqlParams(26) = GetDBParameterWithoutCMD("@mTerminal", System.Data.DbType.Int32, mTerminal, ParameterDirection.Input)
            SqlParams(27) = GetDBParameterWithoutCMD("@mDetail", System.Data.DbType.Int16, mDetail, ParameterDirection.Input)
            SqlParams(28) = GetDBParameterWithoutCMD("@pDayEB", System.Data.DbType.Int32, pDayEB, ParameterDirection.Input)
            SqlParams(29) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
            ' Result set 0 holds the detail rows for the report body. Sets 1 and up hold the
            ' summaries read by the loop further down.
            dsrd = OpenDataSetWithStoredProc("lanvovex_REPGetBankWiseClgScroll", SqlParams, 0)

            ' Returning here leaves blndata False, so the Finally block still closes and disposes
            ' the loaded report.
            If IsNothing(dsrd) OrElse dsrd.Tables.Count = 0 Then
                GetBankWiseClgScroll_SP = Nothing
                Exit Function
            End If

            dttrans = dsrd.Tables(0)
            ' A detail set with no rows gives Nothing rather than an empty report.
            If dttrans.Rows.Count = 0 Then
                GetBankWiseClgScroll_SP = Nothing
                Exit Function
            End If

            objRepprt.m_Report.Database.Tables(0).SetDataSource(dttrans)

            STrWise = " " & mClgTypeCond & " "

            mStrRepName = "Credit Clearing BankWise "

            ' Values 3, 1 and 2 each add a label; any other value adds no suffix.
            If BookingCreditNormal = 3 Then
                mStrRepName = mStrRepName & " (Clearing) "
            ElseIf BookingCreditNormal = 1 Then
                mStrRepName = mStrRepName & " (Booking) "
            ElseIf BookingCreditNormal = 2 Then
                mStrRepName = mStrRepName & " (Normal) "
            End If

            ' Clearing types 1 to 6 name the clearing; any other value leaves that part of the
            ' title blank.
            Select Case mintClgType
                Case 1
                    mStrRepName = mStrRepName & "Normal Clearing"
                Case 2
                    mStrRepName = mStrRepName & "Second Clearing"
                Case 3
                    mStrRepName = mStrRepName & "High Value Clearing"
                Case 4
                    mStrRepName = mStrRepName & "Instrument Clearing"
                Case 5
                    mStrRepName = mStrRepName & "Special Clearing"
                Case 6
                    mStrRepName = mStrRepName & "Return Clearing"
            End Select
            ' With mSacno 100 and mEacno 500, the title gains "For Account Between 100 And 500"
            ' after the formatted working date.
            mStrRepName = mStrRepName & " As on " & GetDateStringForSQL(mWorkingDate, False) & " For Account Between " & mSacno & " And " & mEacno

            If mMonthly Then 'Monthly Check
                mStrRepName = mStrRepName & " And Date in : " & mDateStr
            End If
            ' A terminal equal to HOBRANCHCODE is shown as all terminals; any other value is
            ' printed as the terminal number.
            If mTerminal = HOBRANCHCODE Then
                mStrRepName = mStrRepName & ", For All Terminals"
            Else
                mStrRepName = mStrRepName & ", For Terminal No: " & mTerminal
            End If

            ' STrWise wraps the condition in spaces, so it is never empty and the clearing-type
            ' label is always added. For example, a condition of "(3)" trims to "(3)" and appends
            ' "High Value"; any other text gives "ALl".
            If STrWise <> "" Then
                If STrWise.ToString.Trim = "(1)" Then
                    ClgCType = "Normal"
                ElseIf STrWise.ToString.Trim = "(2)" Then
                    ClgCType = "Second Clearing"
                ElseIf STrWise.ToString.Trim = "(3)" Then
                    ClgCType = "High Value"
                ElseIf STrWise.ToString.Trim = "(4)" Then
                    ClgCType = "Instrument"
                ElseIf STrWise.ToString.Trim = "(5)" Then
                    ClgCType = "Special"
                ElseIf STrWise.ToString.Trim = "(6)" Then
                    ClgCType = "Return"
                Else
                    ClgCType = "ALl"
                End If

                mStrRepName = mStrRepName & " Clearing Type: " & ClgCType
            End If

            'Account wise Or  Transaction Wise Or Both
            mMaxLength = 0
            mcnt = 0
            If mAcWise = True Then
                mMaxLength = 1
                mcnt = 1
            End If
            If mTypWise = True Then
                If mMaxLength = 0 Then
                    mMaxLength = 2
                End If
                mcnt = 2
            End If
            If mMaxLength = 0 Then
                mMaxLength = 3
            End If
            ' By this point mcnt is 3 whatever the flags were, and the loop below relies on that
            ' value.
            mcnt = 3
            If mDetail = 1 Then
                mMaxLength = 3
                mcnt = 3
            End If
            ctr = 1
            ' Each pass reads the next summary table through ctr, whatever the value of i. With
            ' bank-wise off, the second pass jumps i to mcnt (3). That skips the transaction
            ' section, so table 2 is shown as the bank section and the loop ends after two passes.
            For i = 1 To 3 '1 = Account wise summary / 2 = Transaction wise summary / 3 = Bank wise summary
                StrSummary = ""
                If i = 2 And mBnkWise = False Then
                    i = mcnt
                End If
                If i = 1 Then
                    StrSummary = "A/c Wise Summary :" & vbCrLf & New String("-", 18) & vbCrLf
                ElseIf i = 2 Then
                    StrSummary = "Transaction Wise Summary :" & vbCrLf & New String("-", 26) & vbCrLf
                Else
                    StrSummary = "Bank Wise Summary :" & vbCrLf & New String("-", 18) & vbCrLf
                End If

                ' A result set missing for the current pass becomes Nothing, so the check below
                ' aborts the whole report.
                If dsrd.Tables.Count > ctr Then
                    dttransDummy = dsrd.Tables(ctr)
                Else
                    dttransDummy = Nothing
                End If
                ctr = ctr + 1

                ' One missing or empty summary table is enough to return Nothing, even though the
                ' detail data was already bound.
                If IsNothing(dttransDummy) OrElse dttransDummy.Rows.Count = 0 Then
                    GetBankWiseClgScroll_SP = Nothing
                    Exit Function
                End If

                With dttransDummy
                    For Each dr In dttransDummy.Rows
                        ' The 57-column layout fits names of at most 42 characters; a longer
                        ' name gets no padding. For
                        ' example, a 30-character name gives mStrLen 45, so 12 spaces follow and
                        ' the currency code starts at column 57.
                        mStrLen = Len(If(IsDBNull(dr.Item(1)), "", Trim(dr.Item(1)))) + 15
                        StrHead = Trim(IIf(IsDBNull(dr.Item(1)), "", dr.Item(1))) & New String(" ", Math.Max(0, 57 - mStrLen)) & dr.Item("currencycode")
                        StrHead = StrHead & "               " & dr.Item(2) & New String(" ", 5)
                        ' Column 0 is the amount, formatted with two decimals. For example, 1234.5
                        ' becomes "1234.50", and the line below right-aligns it in a 15-character
                        ' field.
                        mtempStr = VB6.Format(dr.Item(0), "#0.00")
                        If i = 1 Then
                            mStrLen = Len(Trim(dr.Item(1) & "")) + 5
                            ' Account section: column 1 is cut or padded to five characters,
                            ' column 2 is put in parentheses and padded to 44 characters, and
                            ' column 3 is right-aligned in six.
                            StrHead = Left(Trim(dr.Item(1) & "") & "   ", 5) & "(" & Trim(dr.Item(2)) & ")" & Space(Math.Max(0, 44 - Len(Trim(dr.Item(2)))))
                            StrHead = StrHead & Space(6 - Len(dr.Item(3))) & dr.Item(3)
                        ElseIf i = 2 Then
                            mStrLen = Len(Trim(dr.Item(1) & "")) + 15
                            ' Transaction section: the name is padded so the count field starts at
                            ' column 52, the count is right-aligned in six characters, and the
                            ' currency code follows directly.
                            StrHead = Trim(dr.Item(1) & "") & New String(" ", Math.Max(0, 66 - mStrLen)) & Space(6 - Len(dr.Item(2))) & dr.Item(2) & dr.Item("currencycode")
                        Else
                            ' Bank section: this reuses mStrLen from the padding comment above, so
                            ' padding is 51 minus the name length. A 20-character name gets 31
                            ' spaces. The count is right-aligned in six characters, then padded
                            ' again before the currency code.
                            StrHead = Trim(dr.Item(1) & "") & New String(" ", Math.Max(0, 66 - mStrLen)) & Space(6 - Len(dr.Item(2))) & dr.Item(2) & Space(6 - Len(dr.Item(2))) & dr.Item("currencycode")
                        End If

                        ' Each summary line is the built heading, one space, and the right-aligned
                        ' amount, ended with a CRLF.
                        StrSummary = StrSummary & StrHead & " " & Space(15 - Len(mtempStr)) & mtempStr & vbCrLf
                        If MaxLen = 0 Then
                            MaxLen = Len(StrHead)
                        Else
                            If MaxLen < Len(StrHead) Then
                                MaxLen = Len(StrHead)
                            End If
                        End If
                        ASubtotVoucher = ASubtotVoucher + dr.Item(0)
                        If i = 1 Then
                            ' The account section takes its count from column 3; the other
                            ' sections take it from column 2.
                            BSubtotNo = BSubtotNo + Val(dr.Item(3))
                        Else
                            BSubtotNo = BSubtotNo + Val(dr.Item(2))
                        End If
                    Next
                End With
                ' An 81-dash rule closes every section, and both running totals are reset for the
                ' next pass.
                StrSummary = StrSummary & New String("-", 81) & vbCrLf
                ASubtotVoucher = 0
                BSubtotNo = 0

                ' The finished section is stored by its final i, so a skipped transaction section
                ' leaves StrSummaryT empty. It then adds only an extra blank line to the combined
                ' text.
                If i = 1 Then
                    StrSummaryA = StrSummary
                ElseIf i = 2 Then
                    StrSummaryT = StrSummary
                Else
                    StrSummaryB = StrSummary
                    StrSummary = ""
                End If
            Next
            ' Sections are joined in account, transaction, bank order, with a blank line between
            ' each.
            StrSummary = StrSummaryA & vbCrLf & StrSummaryT & vbCrLf & StrSummaryB
            ' An exception inside this block, such as a text object or formula field name the
            ' template lacks, is swallowed and skips the remaining assignments. The report is
            ' still returned.
            Try
                CType(objRepprt.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                CType(objRepprt.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mStrRepName
                CType(objRepprt.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "/" & TerminalId

                ' Both formula fields receive the same combined summary text.
                objRepprt.m_Report.DataDefinition.FormulaFields("BankSummary").Text = GetLineBreak(StrSummary)
                objRepprt.m_Report.DataDefinition.FormulaFields("SummaryAc").Text = GetLineBreak(StrSummary)
            Catch ex As Exception

            End Try

            objRepprt.m_Report.Database.Tables(0).SetDataSource(dttrans)

            ' Setting blndata before returning is what stops the Finally block from closing the
            ' report handed to the caller.
            blndata = True
            GetBankWiseClgScroll_SP = objRepprt.m_Report
        Catch ex As Exception
            ' The exception is passed to LANVOVEXError along with the method and module names, and
            ' whatever it returns is thrown.
            Throw LANVOVEXError(ex, "GetBankWiseClgScroll_SP", g_modName, True)
        Finally
            ' The report is disposed only when blndata is False, which covers every Nothing return
            ' and every exception. On success the caller owns it.
            If Not blndata AndAlso Not IsNothing(objRepprt) AndAlso Not IsNothing(objRepprt.m_Report) Then
                objRepprt.m_Report.Close()
                objRepprt.m_Report.Dispose()
            End If
            ' The detail table and the last summary table read are cleared and disposed on every
            ' exit path.
            If Not IsNothing(dttrans) Then
                dttrans.Clear()
                dttrans.Dispose()
                dttrans = Nothing
            End If
            If Not IsNothing(dttransDummy) Then
                dttransDummy.Clear()
                dttransDummy.Dispose()
                dttransDummy = Nothing
            End If
        End Try

    End Function

End Class
