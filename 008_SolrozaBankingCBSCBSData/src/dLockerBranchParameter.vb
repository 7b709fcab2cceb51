' Reads and maintains per-branch locker-type parameters in LockerBranchParameter and records rent
' changes in lockerRentHistory, using the inherited query helpers. InsertUpdateRecord consults the
' private IsDuplicate before saving rows that were added. UpdateLockerAccountAndHistory takes its
' history key from dCommon.GetNextAutoNo and its operator from the current web session, then sends
' all its statements in one ExecuteQuery call. Every method rethrows errors through LANVOVEXError
' with gModuleName.
Imports System.Configuration
Imports System.Data.OracleClient
Imports System.Web
Public Class dLockerBranchParameter
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerBranchParameter"
    Protected Const TableName As String = "LockerBranchParameter"

    ''' <summary>
    ''' Returns the parameter rows for one branch and locker type. The type is trimmed, upper-cased
    ''' and quote-doubled, then matched against the upper-cased column. A non-Nothing sQuery
    ''' replaces the generated SQL.
    ''' </summary>
    Public Function GetRecord(ByRef BranchCode As Integer, ByRef LockerType As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String

            If IsNothing(sQuery) Then
                strSQL = "Select " & GetFieldNames(TableName) & " from LockerBranchParameter where Branchcode = " & BranchCode & " And Upper(LockerType)='" & Trim(LockerType).ToUpper.Replace("'", "''") & "'"
            Else
                strSQL = sQuery
            End If

            GetRecord = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecords(ByRef BranchCode As Integer) As DataTable
        Try
            Dim strSQL As String


            strSQL = "Select " & GetFieldNames(TableName) & " from LockerBranchParameter where Branchcode = " & BranchCode


            GetRecords = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Walks the rows in order. An Added row triggers a save only if IsDuplicate finds nothing for
    ''' its branch and type, an Unchanged row is skipped, and any other state triggers a save. Each
    ''' save passes the whole table to UpdateDataTable. The result is whatever the last acting row
    ''' set, so an empty or all-unchanged table returns False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim pBool As Boolean = False
        Try
            For Each drow As DataRow In rs.Rows

                If drow.RowState = DataRowState.Added Then
                    If IsDuplicate(drow.Item("BranchCode"), drow.Item("LockerType").ToString) = False Then
                        pBool = UpdateDataTable(rs, True)
                    Else
                        pBool = False
                    End If
                ElseIf drow.RowState = DataRowState.Unchanged Then
                Else
                    pBool = UpdateDataTable(rs, True)
                End If
            Next
            Return pBool
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' A pTBranchCode of 0 lists the types for pBranchCode alone. Otherwise, if neither code is
    ''' 9999, it lists the distinct types in the inclusive branch range, for example (3,5) covers
    ''' branches 3 to 5. If either code is 9999, as in (3,9999), it lists distinct types across all
    ''' branches.
    ''' </summary>
    Public Function GetList(ByRef pBranchCode As Integer, Optional ByVal pTBranchCode As Int16 = 0) As DataTable
        Try
            Dim strSQL As String
            If pTBranchCode = 0 Then
                strSQL = "Select LockerType from LockerBranchParameter Where BranchCode = " & pBranchCode & " order by LockerType"
            ElseIf pBranchCode <> 9999 And pTBranchCode <> 9999 Then
                strSQL = "Select distinct LockerType from LockerBranchParameter Where BranchCode between  " & pBranchCode & " and " & pTBranchCode & " order by LockerType"
            Else
                strSQL = "Select distinct LockerType from LockerBranchParameter  order by LockerType"
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the database already has any row with this branch and this type, compared
    ''' case-insensitively.
    ''' </summary>
    Private Function IsDuplicate(ByVal pBranchCode As Integer, ByVal pLockerType As String) As Boolean
        Try
            Dim rs As DataTable
            Dim strSQL As String
            strSQL = "Select " & GetFieldNames(TableName) & " from LockerBranchParameter Where BranchCode = " & pBranchCode & " and Upper(LockerType) = '" & pLockerType.ToUpper.Replace("'", "''") & "'"
            rs = OpenDataTable(strSQL, TableName, True)
            If rs.Rows.Count > 0 Then Return True Else Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicate", gModuleName, True)
        End Try
    End Function
    Public Function UpdateLockerAccountAndHistory(ByVal branchCode As Integer, ByVal lockertype As String, ByVal oldRent As Double, ByVal newRent As Double, ByVal oldPeriod As Long, ByVal newPeriod As Int16) As Boolean
        Dim strSQL As New Text.StringBuilder
        Dim mAuto As Long = 0
        Try
            Dim d As New dCommon
            ' The key is fetched before any SQL is built and is written explicitly as Auto.
            mAuto = d.GetNextAutoNo("lockerRentHistory")

            ' Rents are rewritten only for an urban co-operative bank or when the configured
            ' BankShortName matches a fixed name. In that case the rent changes for this type
            ' across all branches, because branchCode is not used in these two updates. The status
            ' sets differ between the tables: locker uses 0, 1, 2 and 7, while lockerAccount uses
            ' 1, 2, 6, 7 and 9. Otherwise only the history row is written.
            If getBankNature() = Enums.EnumClass.BankNatureEnum.UrbanCooperativeBank OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "ZALDEVIA" Then
                strSQL.Append("update locker set rent=" & newRent & " where Upper(lockertype)='" & lockertype.ToUpper.Replace("'", "''") & "' and " & GetIsNullForSQL() & "(status,0) in (0,1,2,7);")
                strSQL.Append("update lockerAccount set lockerrent= " & newRent & " where Upper(LockerType)='" & lockertype.ToUpper.Replace("'", "''") & "' and " & GetIsNullForSQL() & "(status,0) in (1,2,6,7,9);")
            End If

            ' TrnDate comes from the web server's clock through GetDateStringForSQL. The locker
            ' type is stored as given, not upper-cased, with quotes doubled.
            strSQL.Append("insert into lockerRentHistory (Auto,BranchCode,TrnDate,LockerType,OldLockerRent,NewLockerRent,OldPeriod,NewPeriod,Operator) values(" & mAuto & "," & branchCode & ",'" & GetDateStringForSQL(Now, False) & "','" & Replace(lockertype, "'", "''") & "'")
            ' Reads the operator from HttpContext.Current.Session, so this needs a live web
            ' request with a session. Outside one, the failure is caught and rethrown through
            ' LANVOVEXError.
            strSQL.Append("," & oldRent & "," & newRent & "," & oldPeriod & "," & newPeriod & "," & HttpContext.Current.Session("OperatorId") & ")")
            ExecuteQuery(strSQL.ToString, True, 180)
            ' Reached only when the whole semicolon-joined batch ran without an exception.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLockerAccountAndHistory", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns all rent-history rows with no filter, ordered by Auto and then TrnDate.
    ''' </summary>
    Public Function GetLockerHistory() As DataTable
        Dim strSQL As String = ""
        Try
            strSQL = "select Auto,LockerType,TrnDate,OldLockerRent,NewLockerRent from lockerRentHistory Order by Auto,TrnDate "
            Return OpenDataTable(strSQL, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerHistory", gModuleName, True)
        End Try
    End Function



End Class
