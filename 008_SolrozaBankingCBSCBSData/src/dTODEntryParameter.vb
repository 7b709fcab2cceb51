' Reads and saves TOD entry parameters by account type. It also manages LimitApproval rows, which
' move through status 1 on insert, 2 on pass and 9 on reject, keyed by account number and limit
' number. GetLimitApprovalStatus reads the current status back and returns 0 when no row exists.
' GetLimitDocRenewalDate summarises renewal dates across an account's limits.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSSource

Public Class dTODEntryParameter
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTODEntryParameter"
    Const TableName As String = "TODEntryParameter"
    ''' <summary>
    ''' AcType defaults to 0 and is concatenated into the filter. A non-Oracle caller can supply
    ''' sQuery to replace the query entirely.
    ''' </summary>
    Public Function GetRecord(Optional ByVal AcType As Short = 0, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Try
            Dim strSql As String
            If IsNothing(sQuery) Then
                strSql = " SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TODEntryParameter WHERE ACTYPE = " & AcType
            Else
                strSql = sQuery
            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = dbHelper.GetSelectQuery(TableName) & " WHERE ACTYPE = " & AcType
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' On Oracle, one value from SEQ_TODENTRYPARAMETER goes into AutoNo of the first row only, and
    ''' any further rows are not numbered here. Under Option Strict Off, a nonzero Rows.Count acts
    ''' as True. On other databases AutoNo is left as it is before the save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Dim NextNo As Long = 0
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                If rs.Rows.Count Then
                    NextNo = GetNextSequenceValue("SEQ_TODENTRYPARAMETER")
                    rs.Rows(0)("AutoNo") = NextNo
                End If
            End If
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns a single row holding the latest renewaldate and the latest docrenewaldate among the
    ''' account's limits with a status other than 9. The two maxima may come from different limits.
    ''' </summary>
    Public Function GetLimitDocRenewalDate(ByVal pAcno As Double) As System.Data.DataTable
        Try
            Dim strSQL As String
            strSQL = " select max(renewaldate) as renewaldate,max(docrenewaldate) docrenewaldate from limitaccount where acno =" & pAcno & " and status <> 9 "
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitDocRenewalDate", gModuleName, True)
        End Try



    End Function


    ''' <summary>
    ''' Inserts a row with Status 1, stamped with the database server's current time through sysdate
    ''' or getdate(). The amount is concatenated using its default string form, and the currency
    ''' code has single quotes doubled.
    ''' </summary>
    Public Function AddInApproval(ByVal pAcNo As Long, ByVal pLimitNo As Short, ByVal pAmount As Decimal, ByVal pCurrencyCode As String, ByVal pOpr As Integer, ByVal pNode As Integer) As Boolean
        Try
            Dim strsql As String
            strsql = "insert into LimitApproval (AcNo,LimitNumber,Amount,CurrencyCode,EntryOpr,EntryNode,EntryDatetime,Status) " & _
                      " values (" & pAcNo & "," & pLimitNo & "," & pAmount & ",'" & Replace(pCurrencyCode, "'", "''") & "'," & " " & pOpr & "," & pNode & _
                      IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE, ",sysdate", ",getdate()") & ",1)"

            ExecuteQuery(strsql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddInApproval", gModuleName, True)
        End Try


    End Function

    ''' <summary>
    ''' With no matching row, or a null status, the method returns 0. When several rows match, the
    ''' status comes from whichever row the scalar query returns first.
    ''' </summary>
    Public Function GetLimitApprovalStatus(ByVal pAcNo As Long, ByVal pLimitNo As Short) As Short

        Try
            Dim strSQL As String
            Dim objMax As Object

            strSQL = " select Status from LimitApproval where acno=" & pAcNo & " and limitnumber=" & pLimitNo
            objMax = ExecuteScalar(strSQL, True)

            If IsNothing(objMax) OrElse IsDBNull(objMax) Then
                objMax = 0
            End If

            Return CShort(objMax)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitApprovalStatus", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets Status to 2 on every LimitApproval row for this account and limit number. It returns
    ''' True even when no row matched.
    ''' </summary>
    Public Function passLimitApproval(ByVal pAcNo As Long, ByVal pLimitNo As Short) As Boolean
        Try
            Dim strSQL As String


            strSQL = " update LimitApproval set Status=2 " & _
                     " where acno=" & pAcNo & " and limitnumber=" & pLimitNo

            ExecuteQuery(strSQL, True, 180)


            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "passLimitApproval", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets Status to 9 on every matching row for this account and limit number.
    ''' GetLimitApprovalStatus will report 9 afterwards.
    ''' </summary>
    Public Function RejectLimitApproval(ByVal pAcNo As Long, ByVal pLimitNo As Short) As Boolean
        Try
            Dim strSQL As String


            strSQL = " update LimitApproval set Status=9 " & _
                     " where acno=" & pAcNo & " and limitnumber=" & pLimitNo

            ExecuteQuery(strSQL, True, 180)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectLimitApproval", gModuleName, True)
        End Try
    End Function

End Class
