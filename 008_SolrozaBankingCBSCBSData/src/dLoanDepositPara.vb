''' <summary>
''' Reads and saves deduction parameter rows that link a loan account type to a deposit account
''' type, and adjusts loan balances in bulk. Lookups build SQL text from their arguments and pass it
''' to OpenDataTable from DataCommon. Saves pass the caller's edited DataTable to UpdateDataTable.
''' UpdateLoanAcForIntAdjust runs two UPDATE statements in a fixed order, with separate Oracle and
''' SQL Server spellings chosen by DBType. Every method rethrows any failure as the exception that
''' LANVOVEXError builds, tagged with the method name and gModuleName.
''' </summary>
Public Class dLoanDepositPara
    Inherits DataCommon

    Private Const TableName = "LoanDepositPara"
    Private Const gModuleName = "Solroza.Banking.CBS.CBSData.dLoanDepositPara"

    Public Function GetRecordbyAuto(ByVal pAuto As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql = "SELECT * FROM  LoanDepositPara WHERE Auto = " & pAuto
            dt = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordbyAuto", gModuleName, True)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' A row is returned only when its DeductionType, LoanActype and DepositAcType all equal the
    ''' three arguments.
    ''' </summary>
    Public Function GetRecordbyAcType(ByVal pDedtype As Short, ByVal pLoanActype As Short, ByVal pDepActype As Short) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql = "SELECT * FROM  LoanDepositPara WHERE DeductionType = " & pDedtype & " and LoanActype =" & pLoanActype & " and DepositAcType = " & pDepActype
            dt = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordbyAcType", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                End If
            Next
            ' Nothing here assigns an Auto value, so added rows are saved with whatever Auto the
            ' caller put in them. The Boolean from UpdateDataTable is returned unchanged.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' This reads CAMSAccountMaster, not LoanDepositPara. The base SELECT comes from
    ''' dbHelper.GetSelectQuery and " Where AcNo=" is appended to it, so that query has to end
    ''' without a WHERE clause of its own.
    ''' </summary>
    Public Function GetCAMSAccountMasterRecordByCBSAcNo(ByVal pCBSAcNo As Long) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql = dbHelper.GetSelectQuery("CAMSAccountMaster") & " Where AcNo=" & pCBSAcNo
            dt = OpenDataTable(sSql, "CAMSAccountMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCAMSAccountMasterRecordByCBSAcNo", gModuleName, True)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Moves money from received principal to received interest on loans that are overpaid on
    ''' principal and underpaid on interest. It only touches loans with installment type 0, account
    ''' status other than 9, account types with IsPrincipleAdjToInt = 1 and account masters with
    ''' interestinddr = 0, with nulls counted as 0 throughout.
    ''' </summary>
    Public Sub UpdateLoanAcForIntAdjust()
        Try
            Dim sSql As String
            ' The Oracle form picks accounts through an IN subquery, and the SQL Server form uses
            ' UPDATE ... FROM with inner joins. Both pairs use the same filters and arithmetic.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then


                ' The first pass handles rows whose principal excess is larger than the interest
                ' shortfall, and moves the whole shortfall across. Example: dueprinciple 1000,
                ' recprinciple 1500, dueinterest 200 and recinterest 50 give an excess of 500 and
                ' a shortfall of 150, so recinterest becomes 200 and recprinciple 1350.
                sSql = " update loandetails  l set recinterest =  nvl(recinterest,0) + (nvl(l.dueinterest,0) - nvl(l.recinterest,0))  " & _
                 ",recprinciple = nvl(recprinciple,0) - (nvl(l.dueinterest,0) - nvl(l.recinterest,0))   where nvl(installmenttype,0)=0  and" & _
                 " nvl(l.recprinciple,0) >  nvl(l.dueprinciple,0)    and nvl(l.dueinterest,0) > nvl(l.recinterest,0) and " & _
                 " (nvl(l.recprinciple,0) - nvl(l.dueprinciple,0) ) >(nvl(l.dueinterest,0) - nvl(l.recinterest,0))  " & _
                 "and l.acno in(select a.acno  from accounts a,accountmaster am, accounttype at where a.acno =am.acno and  nvl(a.status,0) <> 9  " & _
                 "and a.actype= at.code and a.currencycode= at.currencycode  and nvl(at.IsPrincipleAdjToInt,0) =1 and nvl(am.interestinddr,0) =0)  "
                ExecuteQuery(sSql, True, 3 * 60)


                ' The second pass handles rows whose excess is smaller than the shortfall, and
                ' moves the whole excess across. Example: an excess of 100 against a shortfall of
                ' 150 (recinterest 50) leaves recinterest at 150 and recprinciple equal to
                ' dueprinciple. Rows settled by the first pass now have recinterest equal to
                ' dueinterest, so they fail this filter and are not moved twice. A row whose
                ' excess exactly equals its shortfall matches neither pass.
                sSql = " update loandetails l set recinterest =  nvl(recinterest,0) + (nvl(l.recprinciple,0) - nvl(l.dueprinciple,0))  " & _
                       ",recprinciple = nvl(recprinciple,0) - (nvl(l.recprinciple,0) - nvl(l.dueprinciple,0))  " & _
                       "where(nvl(installmenttype, 0) = 0 And nvl(l.recprinciple, 0) > nvl(l.dueprinciple, 0) And nvl(l.dueinterest, 0) > nvl(l.recinterest, 0) And  (nvl(l.recprinciple, 0) - nvl(l.dueprinciple, 0)) < (nvl(l.dueinterest, 0) - nvl(l.recinterest, 0)))  " & _
                       "and l.acno in(select a.acno  from accounts a,accountmaster am, accounttype at where a.acno =am.acno and  nvl(a.status,0) <> 9  " & _
                       "and a.actype= at.code and a.currencycode= at.currencycode and nvl(at.IsPrincipleAdjToInt,0) =1 and nvl(am.interestinddr,0) =0)   "
                ExecuteQuery(sSql, True, 3 * 60)
            Else

                sSql = " update loandetails set recinterest =  isnull(recinterest,0) + (isnull(l.dueinterest,0) - isnull(l.recinterest,0))  " & _
                    ",recprinciple = isnull(recprinciple,0) - (isnull(l.dueinterest,0) - isnull(l.recinterest,0))  " & _
                    "from loandetails l inner join accounts a on l.acno =a.acno " & _
                    "inner join accounttype at on a.actype=at.code and a.currencycode =at.currencycode   " & _
                    "inner join accountmaster am on a.acno =am.acno where   " & _
                    "isnull(installmenttype,0)=0  and isnull(a.status,0) <> 9 and isnull(l.recprinciple,0) >  isnull(l.dueprinciple,0)   and isnull(l.dueinterest,0) > isnull(l.recinterest,0) and  (isnull(l.recprinciple,0) - isnull(l.dueprinciple,0) ) >(isnull(l.dueinterest,0) - isnull(l.recinterest,0)) and isnull(at.IsPrincipleAdjToInt,0) =1  " & _
                    " and isnull(am.interestinddr,0) =0 "
                ExecuteQuery(sSql, True, 3 * 60)


                sSql = " update loandetails set recinterest =  isnull(recinterest,0) + (isnull(l.recprinciple,0) - isnull(l.dueprinciple,0))  " & _
                           ",recprinciple = isnull(recprinciple,0) - (isnull(l.recprinciple,0) - isnull(l.dueprinciple,0))  " & _
                       "from loandetails l inner join accounts a on l.acno =a.acno " & _
                       "inner join accounttype at on a.actype=at.code and a.currencycode =at.currencycode    " & _
                       "inner join accountmaster am on a.acno =am.acno  " & _
                       "where   isnull(installmenttype,0) = 0 And isnull(a.status,0) <> 9 And isnull(l.recprinciple, 0) > isnull(l.dueprinciple, 0)  And isnull(l.dueinterest, 0) > isnull(l.recinterest, 0) and  (isnull(l.recprinciple,0) - isnull(l.dueprinciple,0) ) <(isnull(l.dueinterest,0) - isnull(l.recinterest,0)) and isnull(at.IsPrincipleAdjToInt,0) =1   " & _
                       " and isnull(am.interestinddr,0) =0  "
                ExecuteQuery(sSql, True, 3 * 60)

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanAcForIntAdjust", gModuleName, True)
        End Try

    End Sub

    ''' <summary>
    ''' Counts the account's rows in loanrepaymentsschedule whose instalmentdate is on or before
    ''' pStartDate, so an installment dated on the start date itself is counted. The date is sent as
    ''' text formatted with SQLDATEFORMAT(False).
    ''' </summary>
    Public Function GetDueNoofInstallment(ByVal PAcno As Double, ByVal pStartDate As Date) As Integer
        Try
            Dim sQuery As String
            Dim obj As Object
            sQuery = "select count(*) as NumberofInstallment from loanrepaymentsschedule where instalmentdate <= '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "' and acno = " & PAcno
            obj = ExecuteScalar(sQuery, True)
            ' A Nothing scalar is turned into 0. COUNT(*) itself yields 0, not NULL, when no row
            ' matches.
            If obj IsNot Nothing Then
                Return CInt(obj)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDueNoofInstallment", gModuleName, True)
        End Try
    End Function

End Class
