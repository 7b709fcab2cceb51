' Reads and writes SecurityMaster rows, and the securitydata rows that hang off them, through the
' DataCommon helpers OpenDataTable, UpdateDataTable, ExecuteQuery and ExecuteScalar. Lookups build
' their SELECT text by concatenating the numeric keys, or run a query the caller supplies instead.
' Writes pass a caller-edited DataTable to UpdateDataTable. GetNextSecurityID derives a new id
' from the current maximum, and after a master change UpdateSecurityDataForSecirityMaster copies
' field values from SecurityMastDet into securitydata. Every method rethrows failures wrapped by
' LANVOVEXError with its own method name and the module name.
Option Strict Off
Option Explicit On 
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports System.Text
Imports System.Transactions

Public Class dSecurityMaster : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityMaster"
    Protected Const TableName As String = "SecurityMaster"

    ''' <summary>
    ''' Returns all columns for the row that matches customer, base code and security id. A
    ''' non-Nothing sQuery replaces the built statement entirely, so the three keys are then
    ''' ignored. Unlike GetRecordBySecurityId, rows are not filtered by status.
    ''' </summary>
    Public Function GetRecord(ByVal CustNo As Integer, ByVal SecBaseCode As Short, ByVal SecurityId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        'Function for retriving Security master detials for the given parameters
        Dim sCondition As String
        Dim sSQLSt As String
        Try

            If Not IsNothing(sQuery) Then
                sSQLSt = sQuery
            Else
                sCondition = " CustomerNo=" & CustNo & " and SecurityBaseCode=" & SecBaseCode & " and  SecurityId =" & SecurityId
                sSQLSt = "select * from SecurityMaster where " & sCondition
            End If
            GetRecord = OpenDataTable(sSQLSt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        'The function is used  for inserting a record into the SecurityMaster table and updates for Modification, deletion and authorization
        ' dt contains SecurityMaster table  primary key  and the updated fields
        Try
            ' Inserts, modifications and deletions all go through UpdateDataTable according to
            ' each row's RowState. No key is assigned here, so any SecurityId on an added row
            ' comes from the caller, for example from GetNextSecurityID.
            InsertUpdateRecord = UpdateDataTable(dt)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetNextSecurityID() As Integer
        'This function return next security id for Security Master
        Dim sSQLSt As String
        Dim rsTemp As DataTable
        rsTemp = New DataTable
        Try
            ' The function named by GetIsNullForSQL turns the MAX of an empty table into 0, so the
            ' first id is 1. With a current maximum of 41 the result is 42.
            sSQLSt = "Select  " & GetIsNullForSQL() & "(Max(SecurityId),0) As SecurityId From SecurityMaster"
            rsTemp = OpenDataTable(sSQLSt, TableName, True)
            ' Covers a NULL that still comes back from the database. Either way, an empty table
            ' yields 1.
            If rsTemp.Rows(0).IsNull(0) Then
                GetNextSecurityID = 1
            Else
                GetNextSecurityID = rsTemp.Rows(0).Item("SecurityId") + 1
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSecurityID", gModuleName, True)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    Public Function GetUnauthorisedRecord() As DataTable
        Dim sSQLSt As String
        Try
            ' Lists securities awaiting authorisation: authorised is NULL or 0, and status is not
            ' 1 (a NULL status counts as 0 and is kept). The inner joins drop any security whose
            ' customer or entry operator has no matching row, and Opr carries the operator's
            ' Alphacode.
            sSQLSt = "select CustomerNo,c.Name,SecurityBaseCode,SecurityId,SecurityAmount,u.Alphacode as Opr " & _
                " from securitymaster s,customer c,users u  " & _
                " where(c.code = s.customerno And u.code = s.entryopr) " & _
                " and   " & GetIsNullForSQL() & " (s.authorised,0) = 0 and  " & GetIsNullForSQL() & "(s.status,0) <> 1 "
            GetUnauthorisedRecord = OpenDataTable(sSQLSt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordBySecurityId(ByVal SecBaseCode As Short, ByVal SecurityId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sCondition As String
        Dim sSQLSt As String
        Try
            If Not IsNothing(sQuery) Then
                sSQLSt = sQuery
            Else
                ' Only rows whose status is not 9 are returned. Unlike GetRecord, the customer
                ' number is not part of the key.
                sCondition = " SecurityBaseCode=" & SecBaseCode & " and  SecurityId =" & SecurityId & " and status <> 9 "
                sSQLSt = "select * from SecurityMaster where " & sCondition
            End If
            GetRecordBySecurityId = OpenDataTable(sSQLSt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function UpdateSecurityDataForSecirityMaster(ByVal pSecurityId As Integer, ByVal pSecurityBaseCode As Integer) As Boolean
        'This function is used to update securitydata table after security master modification 
        Dim sSQLSt As StringBuilder
        Try
            sSQLSt = New StringBuilder()
            ' Oracle has no UPDATE ... FROM join, so this branch sets the three values through a
            ' correlated subquery per row, and the EXISTS clause stops rows that lack a matching
            ' SecurityMastDet field from being set to NULL. The other branch uses the join form
            ' directly. In both branches, rows with field number 99 or status 9 are left
            ' unchanged.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQLSt.Append(" update securitydata sd set (ValueV, ValueN, ValueD) = " & _
                        " (Select " & _
                        " det.ValueV, det.ValueN, det.ValueD" & _
                        " from " & _
                        "  SecurityMastDet det " & _
                        " where sd.SecurityId=det.SecurityId and sd.SecurityBaseCode=det.SecurityBaseCode " & _
                        " and sd.FieldNumber=det.FieldNumber" & _
                        " and sd.FieldNumber<>99 and sd.status<>9) " & _
                        " where sd.FieldNumber<>99 and sd.status<>9 and sd.SecurityId=" & pSecurityId & _
                        " and sd.SecurityBaseCode=" & pSecurityBaseCode & _
                        " and exists (select 1 from SecurityMastDet det2 where det2.SecurityId=sd.SecurityId and det2.SecurityBaseCode=sd.SecurityBaseCode and det2.FieldNumber=sd.FieldNumber) " & _
                        " and sd.SecurityId in " & _
                        " (Select " & _
                        " sd1.securityid" & _
                        " from  securitydata sd1, SecurityMastDet det1  where sd1.SecurityId=det1.SecurityId and sd1.SecurityBaseCode=det1.SecurityBaseCode  " & _
                        " and sd1.FieldNumber=det1.FieldNumber  and sd1.FieldNumber<>99 and sd1.status<>9 and sd1.SecurityId=" & pSecurityId & _
                        " and sd1.SecurityBaseCode=" & pSecurityBaseCode & _
                        ") ")
            Else
                sSQLSt.Append("update sd set sd.ValueV=det.ValueV, sd.ValueN=det.ValueN, sd.ValueD=det.ValueD from  securitydata sd, SecurityMastDet det " & _
                    " where sd.SecurityId = det.SecurityId And sd.SecurityBaseCode = det.SecurityBaseCode " & _
                    " and sd.FieldNumber=det.FieldNumber  " & _
                    " and sd.FieldNumber<>99 and sd.status<>9 and sd.SecurityId=" & pSecurityId & " and sd.SecurityBaseCode=" & pSecurityBaseCode)
            End If
            ' The method returns True whenever ExecuteQuery completes without throwing, regardless
            ' of how many rows it touched.
            ExecuteQuery(sSQLSt.ToString, True, 180)

            UpdateSecurityDataForSecirityMaster = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSecurityDataForSecirityMaster", gModuleName, True)
        Finally
            sSQLSt.Length = 0
            sSQLSt = Nothing
        End Try
    End Function

    Public Function IsSecurityIdReferenceExists(ByVal pSecurityId As Integer) As Boolean
        'This function is used to check security id is exists in securitydata.if exists return true else false
        Dim oCount As Object
        Try
            ' Counts securitydata rows for the id across every base code and status. CBool maps
            ' any nonzero count to True, and a NULL or missing scalar becomes 0 and so False.
            oCount = ExecuteScalar("Select Count(*) from securitydata where securityid=" & pSecurityId, True)
            If IsNothing(oCount) OrElse IsDBNull(oCount) Then oCount = 0
            IsSecurityIdReferenceExists = CBool(oCount)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSecurityIdReferenceExists", gModuleName, True)
        Finally
            oCount = Nothing
        End Try
    End Function
    Public Function CheckSecurityUsed(ByVal pSecurityId As Integer) As Boolean
        ' this function checks wether the security in the limit is free or not
        Dim oCount As Object
        Dim SqlStr As String
        Try
            ' Counts securitydata rows for this id that have status 9 and field number 99 and that
            ' join to a limitaccount row on account and limit number whose authorised value is 2
            ' or 5. The result is True when at least one such row exists.
            SqlStr = "select count(*) from securitydata s,limitaccount l where s.acno=l.acno and s.limitnumber =l.limitnumber and securityid = " & pSecurityId & _
                    " and s.status = 9  and s.fieldnumber = 99 and (l.authorised=2 or l.authorised=5)  "
            oCount = ExecuteScalar(SqlStr, True)
            If IsNothing(oCount) OrElse IsDBNull(oCount) Then oCount = 0
            If oCount > 0 Then
                CheckSecurityUsed = True
                Exit Function
            Else
                CheckSecurityUsed = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckSecurityUsed", gModuleName, True)
        End Try
    End Function
End Class
