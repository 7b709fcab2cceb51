' Adjusts the rows of the trial balance working table named by strTableName after they are built.
' The adjustments shift opening balances for back-value-dated transactions, scale balance columns
' by a currency rate, and move balances with an unexpected sign onto each account's contra
' account. Each method loads the table, or a filtered subset, through OpenDataTable. It then
' either edits rows in memory and saves them, or sends UPDATE statements directly. Failures are
' rethrown through LANVOVEXError tagged with the method name, and every DataTable is cleared and
' disposed in Finally.
Option Explicit On

Imports System.Data.OracleClient
Imports iCBSData
Imports System.Web.HttpContext
Imports System.Web
Imports System.Transactions
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports iCBSData.ADOCommands

Partial Public Class dTrialBalance
    Inherits DataCommon

    ''' <summary>
    ''' Corrects opening balances for transactions posted inside the date range but value-dated back
    ''' to its first day. Passing branch 0 covers all branches.
    ''' </summary>
    Private Sub AdjustValueDating(Optional ByVal pFromTrnDate As Object = Nothing, Optional ByVal pToTrnDate As Object = Nothing, Optional ByVal pBranchCode As Integer = 0)
        Dim rsTrialBal As DataTable = Nothing
        Dim rsTrn As DataTable = Nothing
        Dim strSQL As String
        Dim objTrnRow As DataRow
        Dim objTBRow As DataRow
        Try
            strSQL = "Select * from " & Me.strTableName
            rsTrialBal = OpenDataTable(strSQL, Me.strTableName, False)
            
            ' Picks transactions dated from pFromTrnDate to pToTrnDate whose ValueDate equals the
            ' start date. For example, with a range of the 1st to the 31st, a posting on the 5th
            ' value-dated the 1st is picked. A posting on the 1st value-dated the 1st is excluded
            ' by the next condition.
            strSQL = " Select * from monthlytransactions where trndate between  '" & GetDateStringForSQL(CDate(pFromTrnDate), False) & _
                    "'  and '" & GetDateStringForSQL(CDate(pToTrnDate), False) & "'  and ValueDate = '" & GetDateStringForSQL(CDate(pFromTrnDate), False) & "' "
            strSQL = strSQL & " and TrnDate <> ValueDate "

            If pBranchCode <> 0 Then
                strSQL = strSQL & " and BranchCode = " & pBranchCode
            End If

            rsTrn = OpenDataTable(strSQL, "monthlytransactions", False)
            ' When no transaction matched, the loop is skipped, but the trial balance is still
            ' written back below.
            If Not (rsTrn Is Nothing Or rsTrn.Rows.Count = 0) Then
                For Each objTrnRow In rsTrn.Rows
                    ' Every trial balance row is scanned for each transaction, so any rows sharing
                    ' the same AcNo are all adjusted.
                    For Each objTBRow In rsTrialBal.Rows
                        If objTBRow("AcNo") = objTrnRow("Acno") Then
                            ' A nature value below CREDIT adds the amount to opbal; anything else
                            ' subtracts it. For example, opbal 1000 and amount 500 give 1500 or
                            ' 500.
                            If objTrnRow("CrDr") < Enums.EnumClass.TransactionNatureEnum.CREDIT Then
                                objTBRow("opbal") = objTBRow("opbal") + objTrnRow("Amount")
                            Else
                                objTBRow("opbal") = objTBRow("opbal") - objTrnRow("Amount")
                            End If
                        End If
                    Next objTBRow
                Next objTrnRow
            End If
            UpdateDataTableOpenConn(rsTrialBal)

        Catch objExcep As Exception
            Throw LANVOVEXError(objExcep, "AdjustValueDating", gModuleName, True)
        Finally
            If Not rsTrn Is Nothing Then
                rsTrn.Clear()
                rsTrn.Dispose()
                rsTrn = Nothing
            End If
            If Not rsTrialBal Is Nothing Then
                rsTrialBal.Clear()
                rsTrialBal.Dispose()
                rsTrialBal = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Multiplies the pclg, rbal and opbal columns of every row by pdblCurRate, then returns the
    ''' result of saving the table. For example, a rate of 0.5 turns rbal 200 into 100.
    ''' </summary>
    Private Function AdjustCurrency(ByVal pdblCurRate As Double) As Boolean
        Dim rsTrialBal As DataTable = Nothing

        Dim intCtr As Short
        Dim strSQL As String
        Dim objRow As DataRow

        Try
            strSQL = " Select * from " & Me.strTableName
            rsTrialBal = OpenDataTable(strSQL, Me.strTableName, False)

            For Each objRow In rsTrialBal.Rows
                For intCtr = 0 To rsTrialBal.Columns.Count - 1
                    ' Column names are compared case-insensitively, and all other columns are left
                    ' unchanged.
                    If UCase(rsTrialBal.Columns.Item(intCtr).ColumnName) = UCase("pclg") Or UCase(rsTrialBal.Columns.Item(intCtr).ColumnName) = UCase("rbal") _
                        Or UCase(rsTrialBal.Columns.Item(intCtr).ColumnName) = UCase("opbal") Then
                        objRow(intCtr) = objRow(intCtr) * pdblCurRate
                    End If
                Next intCtr
            Next

            AdjustCurrency = UpdateDataTableOpenConn(rsTrialBal)

        Catch exExcep As Exception
            Throw LANVOVEXError(exExcep, "AdjustCurrency", gModuleName, True)
        Finally
            If Not rsTrialBal Is Nothing Then
                rsTrialBal.Clear()
                rsTrialBal.Dispose()
                rsTrialBal = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' For type-1 accounts with a nonzero contra, a balance on the wrong side is moved to the
    ''' contra. The contra's rbal is set to rbal plus pclg, and the account's own rbal is set to 0.
    ''' For example, rbal -300 and pclg 50 give the contra rbal -250. The contra's previous rbal is
    ''' overwritten, not added to.
    ''' </summary>
    Private Sub CheckContraAccount()
        Dim rsTrialBal As DataTable = Nothing
        Dim lngRetVal As Integer
        Dim strSQL As String
        Dim decnetAmt As Decimal
        Dim objRow As DataRow
        Try
            strSQL = "Select * from " & Me.strTableName & " Where AcType = 1 and " & GetIsNullForSQL() & "(ContraAcno,0) <> 0 Order by Acno"
            rsTrialBal = OpenDataTable(strSQL, Me.strTableName, False)
            ' Nothing to move when no account has a contra.
            If rsTrialBal.Rows.Count = 0 Then Exit Sub

            For Each objRow In rsTrialBal.Rows
                If objRow("Acno") < 9999001050000.0 Then ' Liability type Acno
                    If IIf(IsDBNull(objRow("rbal")), 0, objRow("rbal")) < 0 Then
                        decnetAmt = IIf(IsDBNull(objRow("rbal")), 0, objRow("rbal")) + IIf(IsDBNull(objRow("pclg")), 0, objRow("pclg"))
                        If objRow("ContraAcno") > 0 Then
                            ' Updates run straight against the table, so the rows loaded above
                            ' keep their old values. Later iterations therefore read balances from
                            ' before the loop.
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=" & decnetAmt & " where acno=" & objRow("ContraAcno"), False, 180)
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=0 where acno=" & objRow("Acno"), False, 180)
                        End If
                    End If
                Else
                    ' Accounts at or above the number threshold move positive balances instead of
                    ' negative ones.
                    If IIf(IsDBNull(objRow("rbal")), 0, objRow("rbal")) > 0 Then
                        decnetAmt = IIf(IsDBNull(objRow("rbal")), 0, objRow("rbal")) + IIf(IsDBNull(objRow("pclg")), 0, objRow("pclg"))
                        If objRow("ContraAcno") > 0 Then
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=" & decnetAmt & " where acno=" & objRow("ContraAcno"), False, 180)
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=0 where acno=" & objRow("Acno"), False, 180)
                        End If

                    End If
                End If
            Next

        Catch objExcep As Exception
            Throw LANVOVEXError(objExcep, "CheckContraAccount", gModuleName, True)
        Finally
            If Not rsTrialBal Is Nothing Then
                rsTrialBal.Clear()
                rsTrialBal.Dispose()
                rsTrialBal = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same balance move as CheckContraAccount, except the side is chosen from BalanceSheetType
    ''' instead of an account number range. blnForPL selects type-2 rows instead of type-1 rows.
    ''' </summary>
    Private Sub CheckContraAccountNew(Optional ByVal blnForPL As Boolean = False)
        Dim rsTrialBal As DataTable = Nothing
        Dim lngRetVal As Integer
        Dim strSQL As String
        Dim decnetAmt As Decimal
        Dim objRow As DataRow

        Try
            ' Skipped entirely when the trial balance covers all branches.
            If bTrialBalForAllBranches Then Exit Sub
            If blnForPL Then
                strSQL = "Select * from " & Me.strTableName & " Where AcType = 2 and " & GetIsNullForSQL() & "(ContraAcno,0) <> 0 Order by Acno"
            Else
                strSQL = "Select * from " & Me.strTableName & " Where AcType = 1 and " & GetIsNullForSQL() & "(ContraAcno,0) <> 0 Order by Acno"
            End If

            rsTrialBal = OpenDataTable(strSQL, Me.strTableName, False)
            If rsTrialBal.Rows.Count = 0 Then Exit Sub

            For Each objRow In rsTrialBal.Rows
                ' And binds tighter than OrElse, so this reads as "non-PL with LiabilityOrIncome"
                ' or "PL with AssetOrExpense". Those rows move negative balances, and every other
                ' row moves positive ones. Val turns a blank type into 0.
                If Not blnForPL And Val(objRow("BalanceSheetType").ToString) = EnumClass.GLBalanceSheetType.LiabilityOrIncome OrElse _
                    blnForPL And Val(objRow("BalanceSheetType").ToString) = EnumClass.GLBalanceSheetType.AssetOrExpense Then
                    If IIf(IsDBNull(objRow("rbal")), 0, objRow("rbal")) < 0 Then ' Liability type Acno // for Income-Expenses >0
                        ' rbal needs no DBNull check here, because a null rbal becomes 0 above and
                        ' fails the less-than-zero test.
                        decnetAmt = objRow("rbal") + IIf(IsDBNull(objRow("pclg")), 0, objRow("pclg"))
                        If objRow("ContraAcno") > 0 Then
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=" & decnetAmt & " where acno=" & objRow("ContraAcno"), False, 180)
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=0 where acno=" & objRow("Acno"), False, 180)
                        End If
                    End If
                Else
                   ' The same null handling applies: a null rbal counts as 0 and is never moved.
                   If IIf(IsDBNull(objRow("rbal")), 0, objRow("rbal")) > 0 Then
                        decnetAmt = objRow("rbal") + IIf(IsDBNull(objRow("pclg")), 0, objRow("pclg"))
                        If objRow("ContraAcno") > 0 Then
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=" & decnetAmt & " where acno=" & objRow("ContraAcno"), False, 180)
                            lngRetVal = ExecuteQuery("update " & Me.strTableName & " set rbal=0 where acno=" & objRow("Acno"), False, 180)
                        End If

                    End If
                End If
            Next

        Catch objExcep As Exception
            Throw LANVOVEXError(objExcep, "CheckContraAccountNew", gModuleName, True)
        Finally
            If Not rsTrialBal Is Nothing Then
                rsTrialBal.Clear()
                rsTrialBal.Dispose()
                rsTrialBal = Nothing
            End If
        End Try
    End Sub
End Class
