' Reads and saves buyer limits, held per branch, account and buyer code and numbered by a limit
' number, and lists those still waiting for authorisation. GetNextLimitNo supplies new limit
' numbers, and GetAcLimitList returns the authorised, live limits. UpdateBuyerLimit recalculates a
' limit's unused amount in place. Rows with status 9 are left out of the unauthorised list and the
' account list. Queries are built as SQL text, using GetIsNullForSQL for the database's null
' function and separate join syntax for SQL Server and Oracle.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class dBuyerLimit
    Inherits DataCommon
    Private Const TableName As String = "BuyerLimit"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBuyerLimit"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' This uses the same ByRef sQuery pattern: a blank value builds the key query and hands it
    ''' back. The limit number is always in the filter, so leaving pLimitNo at 0 matches only rows
    ''' stored with limit 0.
    ''' </summary>
    Public Function GetRecord(ByRef pBranchCode As Integer, ByRef pAcno As Double, ByRef pBuyerCode As Short, Optional ByVal pLimitNo As Short = 0, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where Branchcode = " & pBranchCode & " AND Acno = " & pAcno & " and BuyerCode = " & pBuyerCode
                sQuery = sQuery & " and limitno=" & pLimitNo
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try

            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetUnAuthorisedList(ByVal lngBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sqlstr As String = ""
        Dim dtAuth As New DataTable
        Dim odbranch As New dBranchMaster
        Dim userWisewhere As String = ""

        Dim iDeptCode As Integer
        Try
            dtAuth = odbranch.GetRecord(lngBranchId, Nothing)
            Dim dtRateList As DataTable
            ' The branch row is read first, so the branch must exist. When it has
            ' UserDeptWiseAutho = 1, the list is narrowed to entries whose operator is in the same
            ' department as user pSpr. A user with no department, where null is read as 0, gets an
            ' empty DataTable with no columns.
            If Not IsDBNull(dtAuth.Rows(0)("UserDeptWiseAutho")) Then
                If dtAuth.Rows(0)("UserDeptWiseAutho") = 1 Then
                    iDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If iDeptCode > 0 Then
                        userWisewhere = " and u.userdeptcode=" & iDeptCode & " "
                    Else
                        Return New DataTable

                    End If

                End If
            End If
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                ' Unauthorised means IsAuthorised is 0 or null. The outer join to Users supplies
                ' the operator's AlphaCode; Oracle writes the same join with (+).
                sqlstr = "Select a.AcNo,a.BuyerCode,a.BuyerLimit,a.TotalLimit,u.AlphaCode,a.limitNo  from BuyerLimit a left outer join Users u on a.Operator = u.Code " & _
                                                     " where (a.IsAuthorised= 0 or a.IsAuthorised is Null) and " & GetIsNullForSQL() & "(a.Status,0)<>9  and a.BranchCode =" & lngBranchId & userWisewhere & " Order By a.AcNo"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlstr = " Select a.AcNo,a.BuyerCode,a.BuyerLimit,a.TotalLimit,u.AlphaCode,a.limitNo from BuyerLimit a , Users u where " & _
                        " a.Operator = u.Code(+) and (a.IsAuthorised= 0 or a.IsAuthorised is Null) and nvl(a.Status,0)<>9  and a.BranchCode =" & lngBranchId & userWisewhere & " Order By a.AcNo"
            End If
            dtRateList = OpenDataTable(sqlstr, TableName, True)
            Return dtRateList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByRef intListOpt As EnumClass.myListOptions) As DataTable
        Dim dt As DataTable
        Dim ssql As String = ""
        Dim dtRecord As New DataTable
        Try

            ' Both list options run the same query, ordered by BuyerCode.
            Select Case intListOpt
                Case EnumClass.myListOptions.omlCode
                    ssql = "Select BuyerCode, Acno from BuyerLimit order by BuyerCode"
                Case EnumClass.myListOptions.omlDescription
                    ssql = "Select BuyerCode,Acno from BuyerLimit order by BuyerCode"
            End Select
            dt = OpenDataTable(ssql, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetNextLimitNo(ByVal branchcode As Integer, ByVal acno As Long, ByVal buyerCode As Integer) As Integer
        Dim pLimitno As Integer
        Try
            ' The next number is the highest existing limit number for this branch, account and
            ' buyer plus one, with null read as 0. No limits gives 1, and limits 1 and 2 give 3.
            pLimitno = ExecuteScalar("select " & GetIsNullForSQL() & "(max(Limitno),0) from BuyerLimit where branchcode=" & branchcode & " and acno=" & acno & " and BuyerCode=" & buyerCode, True)
            pLimitno = pLimitno + 1
            Return pLimitno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAcLimitList(ByVal branchCode As Integer, ByVal acNo As Long, ByVal buyerCode As Short) As DataTable
        Dim dt As DataTable
        Dim ssql As String = ""
        Try
            ssql = dbHelper.GetSelectQuery(TableName) & " where Branchcode = " & branchCode & " AND Acno = " & acNo & " and BuyerCode = " & buyerCode
            ' Only authorised limits that are not in status 9 are listed.
            ssql = ssql & " and isAuthorised= 1 " & " and " & GetIsNullForSQL() & "(Status,0)<>9"
            dt = OpenDataTable(ssql, "", True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcLimitList", gModuleName, True)
        End Try

    End Function
    Public Function ValidateLcDetails(ByVal lcNo As String, ByVal lcDate As Date) As Boolean
        Dim limitNo As Short = 0
        Try

            ' Quotes in lcNo are doubled before going into the SQL text. A matched row with
            ' Limitno above 0 makes the result True.
            limitNo = ExecuteScalar("select " & GetIsNullForSQL() & "(Limitno,0) from BuyerLimit where lcNo='" & Replace(lcNo, "'", "''") & "' and lcdate='" & GetDateStringForSQL(lcDate, False) & "'", True)
            If limitNo > 0 Then Return True Else Return False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateLcDetails", gModuleName, True)
        End Try
    End Function
    Public Function UpdateBuyerLimit(ByVal branchCode As Integer, ByVal acno As Long, ByVal buyerCode As Short, ByVal limitNo As Short, ByVal sanctionAmt As Decimal) As Boolean
        Dim ssql As String = ""
        Try
            ' For lctype 1, the unused limit becomes lcamount minus (current unused limit plus
            ' sanctionAmt): lcamount 1000, unused 200 and sanction 300 give 500. For lctype 2 it
            ' is set to 0. For any other lctype the CASE has no ELSE and gives NULL.
            ssql = "update BuyerLimit set unusedlimit= case lctype when 1 then " & GetIsNullForSQL() & "(lcamount,0)-(" & GetIsNullForSQL() & "(unusedlimit,0)+" & sanctionAmt & ")  when 2 then 0 end where Branchcode = " & branchCode & " AND Acno = " & acno & " and BuyerCode = " & buyerCode & " and limitno=" & limitNo
            Return ExecuteQuery(ssql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBuyerLimit", gModuleName, True)
        End Try
    End Function
End Class
