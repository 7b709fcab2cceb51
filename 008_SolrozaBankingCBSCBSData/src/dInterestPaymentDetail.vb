' Reads and writes the rows of the InterestPaymentDetail table, which split a deposit's interest
' or maturity payout among pay-to accounts by percentage. Each query is built as a string from the
' caller's values and run through OpenDataTable or ExecuteQuery, both inherited from DataCommon.
' Every failure is rethrown wrapped by LANVOVEXError with the method name and gModuleName. New
' rows take their Auto key from GetNextAutoNo and are numbered upward in a loop before
' UpdateDataTable saves them. CopyDistributionDetails uses this to clone one deposit's rows under
' another deposit number.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class dInterestPaymentDetail
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch so that a wrapped error names this class as its
    ''' source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInterestPaymentDetail"

    ''' <summary>
    ''' Used as the SELECT source for dbHelper.GetSelectQuery and as the name of every DataTable
    ''' returned. Some queries spell the table name out instead.
    ''' </summary>
    Protected Const TableName As String = "InterestPaymentDetail"

    '---------------------------------------------------------------------------
    '   Lists all the records of InterestPaymentDetail Table
    '   and returns DataTable
    '---------------------------------------------------------------------------
    Function GetRecord(ByVal AcNo As Double, ByVal SerialNumber As Short, Optional ByRef sQuery As Object = Nothing, Optional ByRef pIsForMat As Boolean = False, Optional ByRef pIsforMatValue As Byte = 0) As DataTable
        Dim strSQL As String

        Try
            ' A caller-supplied sQuery replaces the built statement completely, and the AcNo,
            ' SerialNumber and IntMat arguments are then ignored. With AcNo 1001, SerialNumber 3
            ' and pIsForMat True with value 1, the built filter is "where Acno = 1001 and
            ' depositnumber = 3 and IntMat= 1".
            If IsNothing(sQuery) Then
                If pIsForMat Then
                    strSQL = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AcNo & " and depositnumber = " & CInt(SerialNumber) & " and IntMat= " & pIsforMatValue
                Else
                    strSQL = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AcNo & " and depositnumber = " & CInt(SerialNumber)
                End If
            Else
                strSQL = sQuery
            End If

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function


    '--------------------------------------------------------------------------
    '   This function is used for inserting and updating the record in the
    '   the database. In the DataTable rs all the record fetched are deleted
    '   Same applies to the records inserted and updated in the DataTable.
    '   Records can be retrived by Rows properly of grid
    '--------------------------------------------------------------------------
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lngAuto As Long
            ' GetNextAutoNo is read once, and each added row then takes the next value. If it
            ' returns 51 and three rows are Added, they get 51, 52 and 53. Modified and deleted
            ' rows keep their existing Auto.
            lngAuto = GetNextAutoNo(TableName)
            Dim dmrow As DataRow

            '  If a New Record is added in the datatable the Field "Auto"
            '  will contain the Auto no of the record which the control(i.e the Grid) can identify

            For Each dmrow In rs.Rows
                If dmrow.RowState = DataRowState.Added Then     'New Record 
                    dmrow("Auto") = lngAuto
                    lngAuto = lngAuto + 1  'Next Auto number
                End If
            Next
            ' UpdateDataTable persists all pending row changes in one call, so the Auto values
            ' must be set before this point.
            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    '-----------------------------------------------------------------------------
    'Using the Auto number getting the record for the grid
    '-----------------------------------------------------------------------------
    Function GetRecordByAuto(ByVal lngAuto As Integer) As DataTable
        Dim strSQL As String
        Try
            ' Auto identifies a single row, so the result normally has at most one row.
            strSQL = dbHelper.GetSelectQuery(TableName) & " where auto=" & lngAuto
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    '-----------------------------------------------------------------------------
    'To get the DataTable in a Order
    '-----------------------------------------------------------------------------
    Function GetList(ByVal dblAcNo As Double, ByVal intCrDr As InterestRateTypeEnum) As DataTable
        Try
            Dim strSQL As String
            ' Selects only the grid columns for one account and one debit/credit indicator. Rows
            ' whose Status is 9 are left out, with a null Status treated as 0 through the
            ' database's null function from GetIsNullForSQL. The rows are ordered by Auto, which
            ' is insertion order when Auto values are assigned upward as in InsertUpdateRecord.
            strSQL = "select auto,branchcode,acno,depositnumber,paytoacno,paytoname,crdrind,percentage,status from InterestPaymentDetail where acno=" & dblAcNo _
                    & " and crdrind=" & intCrDr & " and " & GetIsNullForSQL() & "(status,0)<>9 order by auto"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    '------------------------------------------------------------------------------------
    'Function to rext records according to the PKs of this table(i.e Acno,Depositnumber)
    '------------------------------------------------------------------------------------
    Public Function GetRecordByPrimaryKeys(ByVal dblAcNo As Double, ByVal intDepositNo As Short, ByVal dblPayToAcno As Double, _
                                           ByVal intCrDrInd As InterestRateTypeEnum) As DataTable
        Try
            Dim strsql As String
            ' Filters on four columns: account, deposit number, pay-to account and indicator.
            ' Unlike GetList, it applies no Status filter, so rows with Status 9 are returned too.
            strsql = dbHelper.GetSelectQuery(TableName) & " where acno=" & dblAcNo & " and depositnumber=" & intDepositNo _
                    & " and paytoacno=" & dblPayToAcno & " and crdrind=" & intCrDrInd

            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByPrimaryKeys", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Copies the active distribution rows of one deposit onto pToDepositNo in up to two batches.
    ''' The first batch holds the IntMat = 1 rows and runs when pblnForInterest is set. The second
    ''' holds the other rows and runs when pblnForMaturity is set. The result is the last
    ''' UpdateDataTable outcome. It stays False when neither flag is set or no source rows exist.
    ''' </summary>
    Public Function CopyDistributionDetails(ByVal pFromAcNo As Double, ByVal pFromDepositNo As Short, ByVal pToAcNo As Double, ByVal pToDepositNo As Short, ByVal pblnForInterest As Boolean, ByVal pblnForMaturity As Boolean) As Boolean
        Dim rsOriginal As DataTable
        Dim rs As DataTable
        Try

            Dim strSQL As String
            Dim dmrow As DataRow
            Dim dmrowOriginal As DataRow
            Dim i As Integer
            Dim lngAuto As Integer
            lngAuto = GetNextAutoNo(TableName)

            If pblnForInterest Then
                ' Status 9 rows are skipped, with null treated as 0. Only IntMat = 1 rows belong
                ' to this batch.
                strSQL = dbHelper.GetSelectQuery(TableName) & " where AcNo = " & pFromAcNo & " and DepositNumber = " & pFromDepositNo & " and " & GetIsNullForSQL() & "(Status,0) <> 9  and IntMat = 1 "
                rsOriginal = OpenDataTable(strSQL, TableName, True)

                ' The condition 1 = 2 matches no row, so this opens an empty table with the real
                ' column schema for building new rows.
                strSQL = dbHelper.GetSelectQuery(TableName) & " where 1= 2"
                If Not rsOriginal Is Nothing Then
                    If rsOriginal.Rows.Count > 0 Then
                        rs = OpenDataTable(strSQL, TableName, True)
                        For i = 0 To rsOriginal.Rows.Count - 1
                            With rsOriginal
                                dmrow = rs.NewRow
                                dmrow("BranchCode") = .Rows(i)("BranchCode")
                                dmrow("AcNo") = .Rows(i)("AcNo")
                                ' DepositNumber is replaced by pToDepositNo. Every other column is
                                ' carried over from the source row, and Auto is assigned fresh.
                                dmrow("DepositNumber") = pToDepositNo
                                dmrow("PayToAcno") = .Rows(i)("PayToAcno")
                                dmrow("PayToName") = .Rows(i)("PayToName")
                                dmrow("SubBank") = .Rows(i)("SubBank")
                                dmrow("RemitBranchCode") = .Rows(i)("RemitBranchCode")
                                dmrow("SubTrnCode") = .Rows(i)("SubTrnCode")
                                dmrow("ScheduleType") = .Rows(i)("ScheduleType")
                                dmrow("CommissionType") = .Rows(i)("CommissionType")
                                dmrow("ExchangeType") = .Rows(i)("ExchangeType")
                                dmrow("AuthoSign1") = .Rows(i)("AuthoSign1")
                                dmrow("AuthoSign2") = .Rows(i)("AuthoSign2")
                                dmrow("CrDrInd") = .Rows(i)("CrDrInd")
                                dmrow("Percentage") = .Rows(i)("Percentage")
                                dmrow("auto") = lngAuto
                                dmrow("Status") = .Rows(i)("Status")
                                dmrow("intmat") = .Rows(i)("intmat")
                                rs.Rows.Add(dmrow)
                                lngAuto = lngAuto + 1
                            End With
                        Next

                        CopyDistributionDetails = UpdateDataTable(rs, True)
                        ' A failed save leaves the Try block at once, so the maturity batch is not
                        ' attempted and False is returned.
                        If Not CopyDistributionDetails Then Exit Try
                    End If
                End If
            End If

            rsOriginal = Nothing
            rs = Nothing

            ' A new starting number is fetched after the interest batch has been saved, rather
            ' than continuing the local counter.
            lngAuto = GetNextAutoNo(TableName)

            If pblnForMaturity Then
                ' This is the complement of the interest filter: any IntMat other than 1 falls
                ' into this batch, including 0.
                strSQL = dbHelper.GetSelectQuery(TableName) & " where AcNo = " & pFromAcNo & " and DepositNumber = " & pFromDepositNo & " and " & GetIsNullForSQL() & "(Status,0) <> 9  and IntMat <> 1 "
                rsOriginal = OpenDataTable(strSQL, TableName, True)

                strSQL = dbHelper.GetSelectQuery(TableName) & " where 1= 2"
                ' Leaving here keeps whatever result the interest batch set.
                If rsOriginal Is Nothing Then Exit Try

                If rsOriginal.Rows.Count > 0 Then
                    rs = OpenDataTable(strSQL, TableName, True)
                    For i = 0 To rsOriginal.Rows.Count - 1
                        With rsOriginal
                            dmrow = rs.NewRow
                            dmrow("BranchCode") = .Rows(i)("BranchCode")
                            dmrow("AcNo") = .Rows(i)("AcNo")
                            dmrow("DepositNumber") = pToDepositNo
                            dmrow("PayToAcno") = .Rows(i)("PayToAcno")
                            dmrow("PayToName") = .Rows(i)("PayToName")
                            dmrow("SubBank") = .Rows(i)("SubBank")
                            dmrow("RemitBranchCode") = .Rows(i)("RemitBranchCode")
                            dmrow("SubTrnCode") = .Rows(i)("SubTrnCode")
                            dmrow("ScheduleType") = .Rows(i)("ScheduleType")
                            dmrow("CommissionType") = .Rows(i)("CommissionType")
                            dmrow("ExchangeType") = .Rows(i)("ExchangeType")
                            dmrow("AuthoSign1") = .Rows(i)("AuthoSign1")
                            dmrow("AuthoSign2") = .Rows(i)("AuthoSign2")
                            dmrow("CrDrInd") = .Rows(i)("CrDrInd")
                            dmrow("Percentage") = .Rows(i)("Percentage")
                            dmrow("auto") = lngAuto
                            dmrow("Status") = .Rows(i)("Status")
                            dmrow("intmat") = .Rows(i)("intmat")
                        End With

                        ' Adding the row inside the loop, after the With block, gives the same
                        ' one-row-per-source-row result as the interest batch.
                        rs.Rows.Add(dmrow)
                        lngAuto = lngAuto + 1
                    Next

                    CopyDistributionDetails = UpdateDataTable(rs, True)
                    If Not CopyDistributionDetails Then Exit Try
                End If
            End If

            Return CopyDistributionDetails
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CopyDistributionDetails", gModuleName, True)
        Finally
            rsOriginal = Nothing
            rs = Nothing
        End Try
    End Function


    '-----------------------------------------------------------------------------
    'This function is used to get the PayTo Ac  and PayToAc Pen for either Int or Mat or Both from DepositDistribution
    '-----------------------------------------------------------------------------
    Public Function FetchIntMatPayAcNoPct(ByVal pdblAcNo As Double, ByRef plngDepositNo As Integer, ByVal pGetIntDetails As Boolean, ByVal pGetMatDetails As Boolean) As DataTable
        Try
            Dim strSQL As String
            strSQL = " Select PayToAcNo,Percentage,IntMat,Branchcode,AcNo,DepositNumber,CrDrInd,Status,auto,paytoname from InterestPaymentDetail where AcNo = " _
                    & pdblAcNo & " and DepositNumber = " & plngDepositNo & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            If pGetIntDetails Then
                strSQL = strSQL & " and ( IntMat = " & 0   '  IntMat field is 1 for Interest Calculation and 0 for Matuarity calculation
            End If
            If pGetMatDetails Then
                If pGetIntDetails Then
                    strSQL = strSQL & " or IntMat = " & 1
                Else
                    strSQL = strSQL & " and ( IntMat = " & 1
                End If
            End If
            strSQL = strSQL & " ) "

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FetchIntMatPayAcNoPct", gModuleName, True)
        End Try
    End Function

    Public Function GetLastDepNobyAcNo(ByVal pdblAcNo As Double) As DataTable
        Try

            Dim strSQL As String

            ' The database type decides the null function and the string concatenation operator:
            ' nvl and || on Oracle, isnull and + otherwise. Both forms yield the same single text
            ' column.
            If DBType = DataBaseTypeEnum.Oracle Then

                ' Each row comes back as one string of pay-to account, percentage and name joined
                ' by ^. For example, account 1002 at 40 percent becomes "1002^40^" followed by the
                ' name. Rows paying to the account itself are excluded. The descending
                ' DepositNumber order puts the highest deposit number's rows first.
                strSQL = " select  Cast(nvl(payToacno,0) as varchar(15)) || '^' || Cast(nvl(Percentage,0) as varchar(15)) || '^' || nvl(PayToName,' ') " _
                  & " from InterestPaymentDetail where acno = " & pdblAcNo & " and payToacno <> " & pdblAcNo & _
                  "  order by DepositNumber desc "
            Else

                strSQL = " select  Cast(isnull(payToacno,0) as varchar(15)) + '^' + Cast(isnull(Percentage,0) as varchar(15)) + '^' + isnull(PayToName,' ') " _
                  & " from InterestPaymentDetail where acno = " & pdblAcNo & " and payToacno <> " & pdblAcNo & _
                  "  order by DepositNumber desc "
            End If


            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastDepNobyAcNo", gModuleName, True)

        End Try


    End Function
    Public Function FetchIntMatPayAcNoPctForLienAc(ByVal pdblAcNo As Double, ByRef plngDepositNo As Integer) As DataTable
        Try
            Dim strSQL As String
            ' Builds rows shaped like FetchIntMatPayAcNoPct's output from the lien table, joined
            ' to accounts for the pay-to name. Percentage is fixed at 100.00, and IntMat and
            ' CrDrInd are fixed at 1. Only liens whose indicator is not 9 and whose IntFromLien is
            ' 1 are included, with nulls treated as 0.
            strSQL = "select lienforaccount as PayToAcNo,100.00 as Percentage,1 as IntMat,l.Branchcode,l.AcNo,l.DepositNumber,1 as CrDrInd" _
                     & ",indicator as Status,auto,a.name as paytoname from lien l,accounts a " _
                     & " where l.lienforaccount = a.acno and l.acno = " & pdblAcNo & "  and l.depositnumber = " & plngDepositNo _
                     & " and " & GetIsNullForSQL() & "(indicator,0) <> 9 and " & GetIsNullForSQL() & "(IntFromLien,0) = 1"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FetchIntMatPayAcNoPctForLienAc", gModuleName, True)
        End Try
    End Function

    Function UpdateStatus(ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pStatus As Short) As DataTable


        Try

            Dim strSQL As String
            ' Sets the same Status on every row of the given account and deposit, whatever their
            ' IntMat or CrDrInd. A status of 9 would hide those rows from the queries above that
            ' skip Status 9.
            strSQL = "Update InterestPaymentDetail set Status=" & pStatus & " where Acno = " & pAcNo & " and depositnumber = " & CInt(pDepositNo)
            ' The second and third arguments, True and 180, are passed to ExecuteQuery as given.
            ExecuteQuery(strSQL, True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatus", gModuleName, True)
        End Try


    End Function

End Class
