' Stores and reads the BCTT parameter rows, which hold a limit, a tax percentage and a payable
' account for each branch, account type and customer base type. It also uses those rows to work
' out the charge on a transaction amount. GetRecord and GetList read rows, InsertUpdateRecord
' numbers new rows and saves them, and DeleteRecord removes one row by Auto. GetBCCTCharges first
' looks for the account's authorised pending transactions and falls back to a lookup of the
' parameters alone. GetBCTTTrans lists recorded BCTT transactions with customer details for
' reports. Every method rethrows errors through LANVOVEXError, tagged with gModuleName.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Reflection
Imports Solroza.Banking.CBS.Enums

Public Class dBCTTParameters
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBCTTParameters" ' Const for holding the Module Name
    Protected Const TableName As String = "BCTTParameters"

#Region "Public Methods"
    Public Function GetRecord(ByVal iAuto As Integer, _
                              Optional ByRef sQuery As String = Nothing, _
                              Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim l_sSQL As String

            ' A null or blank sQuery builds a select by Auto; any other text is run as the whole
            ' query, and iAuto is ignored.
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                l_sSQL = dbHelper.GetSelectQuery(TableName) + " where auto = " & iAuto
            Else
                l_sSQL = sQuery
            End If

            Return OpenDataTable(l_sSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim l_lgAuto As Integer
            Dim myRow As DataRow

            ' Only rows in the Added state get Auto numbers, in consecutive order from
            ' GetNextAutoNo; modified and deleted rows keep their own. If the next number is 120
            ' and two rows were added, they get 120 and 121.
            l_lgAuto = GetNextAutoNo(TableName)
            For Each myRow In dt.Rows
                If myRow.RowState = DataRowState.Added Then
                    myRow.Item("auto") = l_lgAuto
                    l_lgAuto = l_lgAuto + 1
                End If
            Next
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetBCCTCharges(ByVal iAcno As Double, ByVal iDepositNumber As Integer, ByVal iTrnAmount As Decimal, _
                                   ByRef oPayableAcno As Double, ByRef AmountForTax As Decimal, ByRef TaxApplicable As Single) As Decimal

        Dim oAccountDetails As DataTable
        Dim oDefault As DataTable

        Try
            Dim retvalue As Decimal = 0
            Dim sSql As String
            Dim DataExists As Boolean = False

            Dim iLimit As Decimal
            Dim iAccountTotalAmount As Decimal
            Dim iTax As Single

            ' The ByRef outputs are reset first, so a caller sees zeros when no parameter row
            ' matches or the amount stays under the limit.
            oPayableAcno = 0
            AmountForTax = 0
            TaxApplicable = 0

            ' Both queries are the same except for the null function (nvl for Oracle, isnull
            ' otherwise). The subquery sums the account's authorised daily transactions with null
            ' or zero status and type below 26 that are crdr 4 or qualifying crdr 6 fund
            ' transfers. It joins them to the parameter row matched on branch, account type and
            ' customer base type, and leaves out accounts with basetype 2. When no transactions
            ' qualify, the grouped subquery returns no row.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "select b.limit, b.tax, b.payableacno, d.amount " & _
                       "from (select acno, nvl(sum(amount),0) as Amount " & _
                       "from dailytransactions where nvl(status,0) = 0 and authorised = 1 and type < 26 and (crdr = 4 " & _
                       "or (crdr = 6 and fundstrf = 1 and transactioncode <> branchcode and vouchertakenfrom <> 21)) " & _
                       " and acno = " & iAcno & " group by acno) d, accounts a, accountmaster am, customer c, bcttparameters b " & _
                       " Where d.Acno = a.Acno And a.Acno = am.Acno And a.CustomerNumber = c.Code " & _
                       "And b.AccountType = a.AcType And b.BranchCode = a.BranchCode And b.CustomerBaseType = c.basetype and a.basetype <> 2 and a.acno = " & iAcno
            Else
                sSql = "select b.limit, b.tax, b.payableacno, d.amount " & _
                       "from (select acno, isnull(sum(amount),0) as Amount " & _
                       "from dailytransactions where isnull(status,0) = 0 and authorised = 1 and type < 26 and (crdr = 4 " & _
                       "or (crdr = 6 and fundstrf = 1 and transactioncode <> branchcode and vouchertakenfrom <> 21)) " & _
                       " and acno = " & iAcno & " group by acno) d, accounts a, accountmaster am, customer c, bcttparameters b " & _
                       " Where d.Acno = a.Acno And a.Acno = am.Acno And a.CustomerNumber = c.Code " & _
                       "And b.AccountType = a.AcType And b.BranchCode = a.BranchCode And b.CustomerBaseType = c.basetype and a.basetype <> 2 and a.acno = " & iAcno
            End If

            oAccountDetails = OpenDataTable(sSql)
            ' Only the first returned row is used. Null columns are read as 0.
            If Not oAccountDetails Is Nothing AndAlso oAccountDetails.Rows.Count <> 0 Then
                DataExists = True
                iLimit = IIf(IsDBNull(oAccountDetails.Rows(0)("limit")), 0, oAccountDetails.Rows(0)("limit"))
                iAccountTotalAmount = IIf(IsDBNull(oAccountDetails.Rows(0)("amount")), 0, oAccountDetails.Rows(0)("amount"))
                iTax = IIf(IsDBNull(oAccountDetails.Rows(0)("tax")), 0, oAccountDetails.Rows(0)("tax"))
                oPayableAcno = IIf(IsDBNull(oAccountDetails.Rows(0)("payableacno")), 0, oAccountDetails.Rows(0)("payableacno"))

                ' Example with limit 50000 and tax 2: a pending total of 45000 plus 4000 is 49000,
                ' which is under the limit, so the charge is 0.
                If (iAccountTotalAmount + iTrnAmount) < iLimit Then
                    retvalue = 0
                Else
                    ' With the total already at or over the limit, only the new amount is taxed,
                    ' so 60000 pending plus 10000 gives 10000 * 2 / 100 = 200.00. Otherwise the
                    ' combined amount is taxed, so 45000 pending plus 10000 gives 55000 * 2 / 100
                    ' = 1100.00.
                    If iAccountTotalAmount >= iLimit Then
                        ' The product is worked out in Decimal before it is rounded to 2 places.
                        retvalue = iTrnAmount * CDec(iTax) / 100
                        AmountForTax = iTrnAmount
                        TaxApplicable = iTax
                    Else
                        AmountForTax = iAccountTotalAmount + iTrnAmount
                        TaxApplicable = iTax
                        retvalue = AmountForTax * CDec(iTax) / 100
                    End If
                    retvalue = Math.Round(retvalue, 2)
                End If
            End If

            ' This fallback runs when the first query returns nothing, either because no
            ' transactions qualify or because no parameter row matches. Only the new amount is
            ' compared with the limit. With limit 50000, tax 2 and an amount of 60000, the charge
            ' is 1200.00. Below the limit the charge is 0 and AmountForTax and TaxApplicable stay
            ' 0, though oPayableAcno is still filled.
            If Not DataExists Then
                sSql = "select b.limit, b.tax, b.payableacno " & _
                        "from accounts a, accountmaster am, customer c, bcttparameters b " & _
                        "where a.acno = am.acno and a.customernumber = c.code " & _
                        "and b.accounttype = a.actype and b.branchcode = a.branchcode " & _
                        "and b.customerbasetype = c.basetype and a.basetype <> 2 " & _
                        "and a.acno = " & iAcno

                oDefault = OpenDataTable(sSql)
                If Not oDefault Is Nothing AndAlso oDefault.Rows.Count <> 0 Then
                    iLimit = IIf(IsDBNull(oDefault.Rows(0)("limit")), 0, oDefault.Rows(0)("limit"))
                    iTax = IIf(IsDBNull(oDefault.Rows(0)("tax")), 0, oDefault.Rows(0)("tax"))
                    oPayableAcno = IIf(IsDBNull(oDefault.Rows(0)("payableacno")), 0, oDefault.Rows(0)("payableacno"))
                    If iTrnAmount >= iLimit Then
                        AmountForTax = iTrnAmount
                        TaxApplicable = iTax
                        retvalue = iTrnAmount * CDec(iTax) / 100
                        retvalue = Math.Round(retvalue, 2)
                    End If

                End If

            End If

            ' The charge is 0 when neither query finds a parameter row for the account.
            Return retvalue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBCCTCharges", gModuleName)
        Finally
            oAccountDetails = Nothing
            oDefault = Nothing
        End Try
    End Function

    Public Function GetList(Optional ByVal BranchCode As Integer = 0, Optional ByVal AcType As Integer = 0) As DataTable
        Try
            Dim sQuery As String
            ' A zero argument means no filter on that column. GetList(3, 0) adds "where branchcode
            ' = 3". A negative value does not match the first three tests, so it falls to the last
            ' branch and filters on both columns.
            If BranchCode = 0 And AcType = 0 Then
                sQuery = dbHelper.GetSelectQuery(TableName)
            ElseIf BranchCode > 0 And AcType = 0 Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where branchcode = " & BranchCode
            ElseIf BranchCode = 0 And AcType > 0 Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where accounttype = " & AcType
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " where branchcode = " & BranchCode & " and accounttype = " & AcType
            End If

            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pAuto As Long) As Boolean
        Try
            ' True is returned whenever ExecuteQuery does not throw, even if no row had that Auto.
            ExecuteQuery("Delete from BCTTParameters where Auto = " & pAuto)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

    Public Function GetBCTTTrans(ByVal StDate As Object, _
                                 ByVal Endate As Object, ByVal mBranchCode As Long, ByVal WorkingDate As Object) As DataTable
        Try
            Dim sQuery As String
            ' Joins each BCTT transaction to its customer through the account. The rows are
            ' filtered by branch and an inclusive range on TrnDate, using quoted date strings, and
            ' ordered by date.
            sQuery = " select  C.Name , C.ResAddress1 ,C.ResAddress2 ,C.ResAddress3 ,B.Acno ,b.depositnumber, " & _
                     " b.TrnDate , C.PAN, b.Amount, b.TaxAmount, b.TaxPercent " & _
                     " from BCTTTransactions B,Customer C , Accounts A " & _
                     " where A.CustomerNumber = C.Code " & _
                     " and  a.acno = b.acno And b.BranchCode = " & mBranchCode & _
                         "  and B.Trndate between '" & GetDateStringForSQL(StDate) & _
                         "' and '" & GetDateStringForSQL(Endate) & "' " & _
                         " Order By B.Trndate"

            Return OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBCTTTrans", gModuleName)
        End Try
    End Function

#End Region

End Class
