' Maintains fixed/floating rate patterns in the DepositRatePatternFixedFloat table and finds the
' loan accounts whose rate is due to change on a given working day. Reads build SQL from integer
' keys and return DataTables through OpenDataTable. Saves number new rows from GetNextAutoNo
' before handing the table to UpdateDataTable, and deletion is a status change.
' getListforRateChange ties the pattern's month offsets to each loan's first instalment date.
Option Strict On
Option Explicit On

Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Common

Public Class dDepositRatePatternFixedFloat

    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDepositRatePatternFixedFloat"

    ''' <summary>
    ''' Carries a leading d that the physical table name lacks. It is used only as the name given to
    ''' loaded tables, while queries and saves spell the table out in full.
    ''' </summary>
    Protected Const TableName As String = "dDepositRatePatternFixedFloat"


    Public Function GetListByMonth(ByVal intMonth As Integer) As DataTable

        Try
            Dim sQuery As String = "select *from DepositRatePatternFixedFloat where month =" + CStr(intMonth)
            GetListByMonth = OpenDataTable(sQuery)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListByMonth", gModuleName)
        End Try

    End Function
    Public Function GetRecord(ByVal intcode As Integer) As DataTable

        Try
            Dim sQuery As String = "select * from DepositRatePatternFixedFloat where code =" + CStr(intcode)
            GetRecord = OpenDataTable(sQuery)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function getListforRateChange(ByVal dtWorkingDate As Date) As DataTable

        Try
            Dim sQuery As String
            ' Picks accounts with status other than 9 and authorised 0 whose master record points
            ' to a pattern, joined to their loan details with ratetype 3.
            sQuery = "select ld.*, fl.* from accounts a inner join  accountmaster am  on a.acno =am.acno and a.status <> 9 and a.authorised=0 inner join DepositRatePatternFixedFloat fl on am.fixedflaotpatterncode" & vbTab & "  =fl.code "
            sQuery = sQuery + " inner join loandetails  ld on ld.acno =am.acno and "
            ' A loan matches when the working date equals its first instalment date shifted by any
            ' of the pattern's upto1 to upto10 month counts. For example, with upto3 = 12 it is
            ' returned exactly twelve months after the first instalment. The test is exact
            ' equality, so the loan appears only on that very day.
            sQuery = sQuery + " ratetype = 3 and ('" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto1, ld.firstinstdate) or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto2, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto2, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto3, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto4, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto5, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto6, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto7, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto8, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto9, ld.firstinstdate) "
            sQuery = sQuery + " or  '" & GetDateStringForSQL(dtWorkingDate) & "' = dateadd(m,fl.upto10, ld.firstinstdate)) "


            getListforRateChange = OpenDataTable(sQuery)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "getListforRateChange", gModuleName)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim lngNextAutoNo As Long
        Dim dr As DataRow


        Try
            ' Renamed before saving so the table carries the physical table name even when it was
            ' loaded under the TableName constant.
            dt.TableName = "DepositRatePatternFixedFloat"

            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then

                    ' The next number is fetched once, on the first added row, and then
                    ' incremented locally. For instance, if GetNextAutoNo returns 15 and three
                    ' rows are added, they get 15, 16 and 17 in both Code and auto. Modified and
                    ' deleted rows keep their codes.
                    If lngNextAutoNo = 0 Then
                        lngNextAutoNo = GetNextAutoNo("DepositRatePatternFixedFloat", "Code")
                    End If

                    dr("Code") = lngNextAutoNo
                    dr("auto") = lngNextAutoNo
                    lngNextAutoNo += 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt, True)


        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList() As DataTable

        Try
            Dim sQuery As String
            GetList = Nothing

            sQuery = String.Format("SELECT * FROM {0} ORDER BY Code", "DepositRatePatternFixedFloat")
            GetList = OpenDataTable(sQuery, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try

    End Function


    'Delete The Record 
    Public Function DeleteRecord(ByVal pCode As Integer) As Boolean

        Try
            Dim sQuery As String
            ' Soft delete: the row stays and is marked status 9. GetList and GetLoanFixedRateList
            ' do not filter on status, so it still appears there.
            sQuery = "update DepositRatePatternFixedFloat set status = 9 where Code = " & pCode & " "

            ExecuteQuery(sQuery)
            DeleteRecord = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "DeleteRecord", gModuleName)
        End Try

    End Function

    Public Function GetNextLoanFixedRateAuto() As Integer
        Try
            GetNextLoanFixedRateAuto = GetNextAutoNo("DepositRatePatternFixedFloat", "Code")
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetNextLoanFixedRateAuto", gModuleName)
        End Try

    End Function

    Public Function GetLoanFixedRateList() As DataTable

        Try
            Dim sQuery As String
            GetLoanFixedRateList = Nothing

            sQuery = String.Format("SELECT * FROM DepositRatePatternFixedFloat ORDER BY Code")
            GetLoanFixedRateList = OpenDataTable(sQuery, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetLoanFixedRateList", gModuleName)
        End Try

    End Function


End Class
