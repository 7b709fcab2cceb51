' Manages the DisbursementSchedule rows of a loan account, one row per disbursement, numbered by
' DisbNo within the account. InsertUpdateRecord numbers new rows after the account's current
' maximum before saving. The finder methods select rows by remaining, used or unused amounts for
' allotment and its reversal. The first disbursement row (DisbNo 1) also stores the account's
' disbursement option, transfer account and charge details. Most reads skip rows whose Status is
' 9, treating a null Status as 0, with the null function chosen for the database in use.
Imports System.Data
Imports Solroza.Banking.CBS.Enums

Public Class dDisbursementSchedule

    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDisbursementSchedule"

    Protected Const TableName As String = "DisbursementSchedule"


    ''' <summary>
    ''' Returns one disbursement of an account by number, and unlike the list methods it does not
    ''' skip status 9 rows. A non-blank sQuery replaces the query.
    ''' </summary>
    Public Function GetRecord(ByRef dblAcNo As Double, ByRef iDisbursementNo As Int16,
                                        Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sQry As String
            If sQuery.Trim = "" Then
                sQry = dbHelper.GetSelectQuery(TableName) & " where Acno = " & dblAcNo & " and DisbNo = " & iDisbursementNo
            Else
                sQry = sQuery
            End If
            GetRecord = OpenDataTable(sQry, dt, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim iDisbNo As Integer
        Try
            ' An empty table returns the default False without touching the database.
            If dt.Rows.Count = 0 Then
                Exit Function
            End If
            ' Reading a current field of a deleted row throws, so a deleted first row gives its
            ' account from the original version.
            If Not dt.Rows(0).RowState = System.Data.DataRowState.Deleted Then
                    ' The number base is taken from the first row's account only, so every row is
                    ' expected to belong to the same account.
                    iDisbNo = getnextDisbNo(dt.Rows(0)("AcNo"))
            Else
                    iDisbNo = getnextDisbNo(dt.Rows(0)("AcNo", DataRowVersion.Original))
            End If
            ' Added rows are numbered in table order, and existing rows keep their numbers. For
            ' example, if the account already has DisbNo 1 and 2, the next number is 3 and two new
            ' rows become 3 and 4.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("DisbNo") = iDisbNo
                    iDisbNo += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList(ByVal AcNo As Long) As DataTable
        Try
            Dim sQuery As String
            ' Columns are listed explicitly instead of using the generated select, and cancelled
            ' rows (status 9) are left out.
            sQuery = "SELECT acno,disbno,disbdate,disbamount,actualdate,actualamount,operator,supervisor,authorised,status,branchcode " &
                  "FROM DisbursementSchedule where acno =" & AcNo &
                  " and " & GetIsNullForSQL() & "(status,0)<>9" &
                  " Order By DisbNo"
            GetList = OpenDataTable(sQuery, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function


    Public Function RemoveContents(ByVal AcNo As Long) As Boolean
        Dim dt As New DataTable
        Try
            Dim sQuery As String
            ' Hard delete of every schedule row for the account, including those other methods
            ' hide by status 9.
            sQuery = "delete from DisbursementSchedule where acno = " & AcNo
            ExecuteQuery(sQuery)
            RemoveContents = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "RemoveContents", gModuleName)
        End Try

    End Function

    Private Function getnextDisbNo(ByVal dblAcNo As Double) As Int16
        Dim dt As New DataTable
        Try
            Dim strQuery As String
            ' MAX over no rows gives NULL, whose text is empty, so an account with no schedule
            ' starts at 1. Rows with status 9 still count, so their numbers are not reused. The
            ' result must fit a 16-bit integer or CShort throws.
            strQuery = "select max(disbno)+1 from disbursementschedule where  acno=" & dblAcNo
            dt = OpenDataTable(strQuery, dt, TableName)
            If dt.Rows.Count <> 0 Then getnextDisbNo = CShort(IIf(dt.Rows(0).Item(0).ToString = "", 1, dt.Rows(0).Item(0)))
            dt = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "getnextDisbNo", gModuleName)
        End Try
    End Function
    Public Function GetRecordsForLoanDisbAllotment(ByVal dblAcNo As Double, ByVal vrWorkingDate As Date, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sQuery As String
            ' Both branches build the same filter: scheduled amount not yet fully paid out, due on
            ' or before the working date, oldest first. For example, DisbAmount 1000 with
            ' ActualAmount 400 leaves 600 and is returned, while 1000 against 1000 is not. Only
            ' the null function and the date formatting differ by database.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And nvl(Status,0)<>9 And nvl(DisbAmount,0)-nvl(ActualAmount,0)>0" & _
                         " And DisbDate <= '" & GetDateStringForSQL(vrWorkingDate) & "' Order by DisbNo"
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And IsNull(Status,0)<>9 And IsNull(DisbAmount,0)-IsNull(ActualAmount,0)>0" & _
                         " And DisbDate <= '" & vrWorkingDate.ToString(SQLDATEFORMAT) & "' Order by DisbNo"

            End If
            GetRecordsForLoanDisbAllotment = OpenDataTable(sQuery, dt, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordsForLoanDisbAllotment", gModuleName)
        End Try
    End Function

    Public Function GetRecordsForUsedAmtUpdation(ByVal dblAcNo As Double, ByVal vrWorkingDate As Date, _
                                                Optional ByRef vForReverseEffect As Object = Nothing, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sQuery As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And " & GetIsNullForSQL() & "(Status,0)<>9 And DisbDate<='" & GetDateStringForSQL(vrWorkingDate) & "'"
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And " & GetIsNullForSQL() & "(Status,0)<>9 And DisbDate<='" & vrWorkingDate.ToString(SQLDATEFORMAT) & "'"

            End If
            ' Any non-Nothing vForReverseEffect, whatever its value, switches to reversal order:
            ' rows with some UsedAmount, latest DisbNo first, so usage is unwound from the newest
            ' disbursement back. Otherwise, rows with paid-out amount not yet used are returned
            ' oldest first. For example, ActualAmount 600 with UsedAmount 200 leaves 400 and
            ' qualifies.
            If IsNothing(vForReverseEffect) = True Then
                sQuery = sQuery & " And " & GetIsNullForSQL() & "(ActualAmount,0)-" & GetIsNullForSQL() & "(UsedAmount,0)>0 Order By DisbNo"
            Else
                sQuery = sQuery & " And UsedAmount>0 Order By DisbNo Desc"
            End If
            GetRecordsForUsedAmtUpdation = OpenDataTable(sQuery, dt, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordsForUsedAmtUpdation", gModuleName)
        End Try
    End Function
    Public Function GetRecForDisbReversalEffects(ByVal dblAcNo As Long, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sQuery As String
            ' Selects disbursements already paid out but with no usage recorded, newest first, so
            ' a reversal reaches the latest unused disbursement before earlier ones.
            sQuery = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And " & GetIsNullForSQL() & "(Status,0)<>9" &
                     " And (UsedAmount Is Null Or UsedAmount=0) And ActualAmount>0 Order By DisbNo Desc"
            GetRecForDisbReversalEffects = OpenDataTable(sQuery, dt, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecForDisbReversalEffects", gModuleName)
        End Try
    End Function

    Public Function MarkDisbAuthorised(ByVal pAcno As Double, ByVal pSpr As Integer) As Integer

        Try
            Dim sQuery As String

            ' Sets the supervisor on every schedule row of the account, not just pending ones; the
            ' Authorised column is left as is.
            sQuery = "update DisbursementSchedule set Supervisor=" & pSpr & " where acno = " & pAcno
            MarkDisbAuthorised = ExecuteQuery(sQuery)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "MarkDisbAuthorised", gModuleName)
        End Try
    End Function

    Public Function UpdateDisbOptionAndTrfAcNo(ByVal pAcNo As Long, ByVal pDisbOption As Int16, ByVal pDisbAcNo As Long _
                                                , ByVal PattArrApprChg1 As String, ByVal PattArrApprChg2 As String, ByVal cApprChg As Decimal _
                                                , ByVal PattArrRiskFundAmt1 As String, ByVal PattArrRiskFundAmt2 As String _
                                                , ByVal cRiskFundAmt As Decimal, ByVal pServiceTaxInfo As String) As Boolean

        ' updates the Transfer A/c No and Disb Option in First Disb record
        Try
            Dim sQuery As String

            ' Only the DisbNo 1 row is written, so it must already exist; with no such row the
            ' update changes nothing. Single quotes in the text values are doubled before quoting,
            ' while numbers are concatenated as they are.
            sQuery = "update DisbursementSchedule set DisbOption=" & pDisbOption & ",TrfAcNo=" & pDisbAcNo _
            & ", ApprChgPattern='" & Replace(PattArrApprChg1, "'", "''") & "',ApprChgSubPattern='" & Replace(PattArrApprChg2, "'", "''") & "',ApprChg=" & cApprChg _
            & ", RiskFundPattern='" & Replace(PattArrRiskFundAmt1, "'", "''") & "',RiskFundSubPattern='" & Replace(PattArrRiskFundAmt2, "'", "''") & "',RiskFundAmt=" & cRiskFundAmt _
            & ", ServiceTaxInfo='" & Replace(pServiceTaxInfo, "'", "''") & "' where acno = " & pAcNo & " and DisbNo=1"
            UpdateDisbOptionAndTrfAcNo = ExecuteQuery(sQuery)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "UpdateDisbOptionAndTrfAcNo", gModuleName)
        End Try
    End Function

    Public Function GetDisbOptionAndTrfAcNo(ByVal pAcNo As Long, ByRef pDisbOption As Int16, ByRef pDisbAcNo As Long _
                                            , ByRef PattArrApprChg1 As String, ByRef PattArrApprChg2 As String, ByRef cApprChg As Decimal _
                                            , ByRef PattArrRiskFundAmt1 As String, ByRef PattArrRiskFundAmt2 As String _
                                            , ByRef cRiskFundAmt As Decimal, ByRef ServiceTaxInfo As String) As Boolean

        Try
            Dim dt As DataTable
            Dim strQuery As String
            strQuery = "Select DisbOption, TrfAcNo,ApprChgPattern,ApprChgSubPattern,ApprChg, RiskFundPattern,RiskFundSubPattern,RiskFundAmt,ServiceTaxInfo from DisbursementSchedule where Acno = " & pAcNo & " and DisbNo=1"
            dt = OpenDataTable(strQuery)
            ' Val on the column text turns null or non-numeric values into 0. A missing DisbNo 1
            ' row resets every output to 0 or an empty string, so callers cannot tell a missing
            ' row from an empty one by these values alone.
            If dt.Rows.Count > 0 Then
                pDisbOption = CShort(Val(dt.Rows(0).Item("DisbOption").ToString))
                pDisbAcNo = CLng(Val(dt.Rows(0).Item("TrfAcNo").ToString))
                PattArrApprChg1 = dt.Rows(0).Item("ApprChgPattern").ToString
                PattArrApprChg2 = dt.Rows(0).Item("ApprChgSubPattern").ToString
                cApprChg = CDec(Val(dt.Rows(0).Item("ApprChg").ToString))
                PattArrRiskFundAmt1 = dt.Rows(0).Item("RiskFundPattern").ToString
                PattArrRiskFundAmt2 = dt.Rows(0).Item("RiskFundSubPattern").ToString
                cRiskFundAmt = CDec(Val(dt.Rows(0).Item("RiskFundAmt").ToString))
                ServiceTaxInfo = dt.Rows(0).Item("ServiceTaxInfo").ToString
            Else
                pDisbOption = 0
                pDisbAcNo = 0
                PattArrApprChg1 = ""
                PattArrApprChg2 = ""
                cApprChg = 0
                PattArrRiskFundAmt1 = ""
                PattArrRiskFundAmt2 = ""
                cRiskFundAmt = 0
                ServiceTaxInfo = ""
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetDisbOptionAndTrfAcNo", gModuleName)
        End Try

    End Function


End Class
