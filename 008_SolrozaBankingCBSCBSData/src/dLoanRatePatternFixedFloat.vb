''' <summary>
''' Maintains fixed/floating loan rate patterns and finds loans that are due for a rate change.
''' Patterns can be listed, read by code or by month, and marked deleted with status 9. New patterns
''' get Code and auto values from GetNextAutoNo on the Code column. getListforRateChange joins
''' accounts to their pattern and loan details. It keeps loans whose first installment date plus one
''' of the pattern's month offsets lands on the working date. Failures are rethrown through
''' LANVOVEXError.
''' </summary>
Public Class dLoanRatePatternFixedFloat
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.ddLoanRatePatternFixedFloat"
    Protected Const TableName = "LoanRatePatternFixedFloat"

    Public Function GetListByMonth(ByVal intMonth As Integer) As DataTable
        Try

            ' Returns every pattern whose month column equals intMonth. Status is not filtered, so
            ' rows marked 9 are included.
            Dim sQuery As String = "select *from LoanRatePatternFixedFloat where month =" & intMonth

            Return OpenDataTable(sQuery, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByMonth", gModuleName, True)
        End Try

    End Function

    Public Function GetRecord(ByVal intcode As Integer) As DataTable
        Try

            Dim sQuery As String = "select * from LoanRatePatternFixedFloat where code =" & intcode

            Return OpenDataTable(sQuery, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns all loandetails and pattern columns for ratetype 3 loans on accounts with status
    ''' other than 9 and authorised 0, linked through accountmaster's pattern code. A loan matches
    ''' when the working date equals ld.firstinstdate moved forward by any of fl.upto1 to fl.upto10
    ''' months. Example: a first installment on 15 March with upto1 = 12 matches a working date of
    ''' 15 March a year later. The dateadd(m, ...) form is SQL Server syntax.
    ''' </summary>
    Public Function getListforRateChange(ByVal dtWorkingDate As Date) As DataTable
        Try
            Dim sQuery As String
            sQuery = "select ld.*, fl.* from accounts a inner join  accountmaster am  on a.acno =am.acno and a.status <> 9 and a.authorised=0 " & _
                     "inner join LoanRatePatternFixedFloat fl on am.fixedflaotpatterncode" & vbTab & "  =fl.code "
            sQuery = sQuery & " inner join loandetails  ld on ld.acno =am.acno and "
            sQuery = sQuery & " ratetype = 3 and ('" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto1, ld.firstinstdate) or  '" & GetDateStringForSQL(dtWorkingDate, False) & _
                     "' = dateadd(m,fl.upto2, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto2, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto3, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto4, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto5, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto6, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto7, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto8, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto9, ld.firstinstdate) "
            sQuery = sQuery & " or  '" & GetDateStringForSQL(dtWorkingDate, False) & "' = dateadd(m,fl.upto10, ld.firstinstdate)) "


            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforRateChange", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bFunRetVal As Boolean = False
        Try
            Dim iNewCode As Long
            ' The table gets the name LoanRatePatternFixedFloat before UpdateDataTable receives
            ' it, whatever name the caller gave it.
            dt.TableName = "LoanRatePatternFixedFloat"
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' GetNextAutoNo is called only when the first added row is reached, so a table
                    ' with no new rows never calls it. Later added rows count on from that number.
                    ' Example: a next code of 7 and two added rows give Code and auto 7, then 8
                    ' and 8.
                    If iNewCode = 0 Then
                        iNewCode = GetNextAutoNo("LoanRatePatternFixedFloat", "Code")
                    End If
                    dr("Code") = iNewCode
                    dr("auto") = iNewCode
                    iNewCode = iNewCode + 1
                End If
            Next
            bFunRetVal = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return bFunRetVal
    End Function

    ''' <summary>
    ''' Lists every pattern ordered by Code, including rows that DeleteRecord has marked with status
    ''' 9.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql As String = String.Format("SELECT * FROM {0} ORDER BY Code", TableName)
            dt = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' The row stays in the table with status 9, so GetList, GetRecord and GetListByMonth still
    ''' return it. Returns True whenever the update does not throw.
    ''' </summary>
    Public Function DeleteRecord(ByVal pCode As Integer) As Boolean
        Try

            Dim sQuery As String = "update LoanRatePatternFixedFloat set status = 9 where Code = " & pCode & " "

            ExecuteQuery(sQuery, True, 180)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gets the next Code from the same GetNextAutoNo source that InsertUpdateRecord numbers new
    ''' rows from.
    ''' </summary>
    Public Function GetNextLoanFixedRateAuto() As Integer
        Try
            Return GetNextAutoNo("LoanRatePatternFixedFloat", "Code")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextLoanFixedRateAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query as GetList, with the table name written out instead of taken from
    ''' TableName.
    ''' </summary>
    Public Function GetLoanFixedRateList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSql As String = String.Format("SELECT * FROM LoanRatePatternFixedFloat ORDER BY Code")
            dt = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanFixedRateList", gModuleName, True)
        End Try
        Return dt
    End Function


End Class
