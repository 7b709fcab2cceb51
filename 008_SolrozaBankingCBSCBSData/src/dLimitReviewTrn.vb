' Reads and stores limit review rows for an account. GetRecord loads one row by its Auto key, or
' runs a caller-supplied query instead. InsertUpdateRecord numbers newly added rows before it
' saves the table. GetReviewTrn joins pending reviews to their limit accounts and works out each
' next review date, with separate SQL for Oracle and for other databases.
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSSource

Public Class dLimitReviewTrn
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLimitReviewTrn"
    Protected Const TableName As String = "LimitReviewTrn"
    ''' <summary>
    ''' If sQuery is supplied, it is used as-is and lngAuto is ignored. Otherwise the table's
    ''' standard select is filtered on the auto column.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Dim strSQL As String

        Try
            If IsNothing(sQuery) Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where auto=" & lngAuto
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only rows in the Added state get keys, and they are numbered in row order from
    ''' GetNextAutoNo. For example, a start value of 101 and three added rows give 101, 102 and 103.
    ''' Modified rows keep their existing Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Dim lngNextno As Long
        Dim pRow As DataRow

        Try
            lngNextno = GetNextAutoNo(TableName)
            For Each pRow In rs.Rows
                If pRow.RowState = DataRowState.Added Then
                    pRow("Auto") = lngNextno
                    lngNextno = lngNextno + 1
                End If
            Next

            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns review rows whose Reveiewdate is still null and whose due date is on or before
    ''' pPDate. Each row is matched to the account's limit by LimitNo, skipping limits with a
    ''' nonzero Authorised or TodAtInt flag and limits with status 9. Rows come back in due-date
    ''' order.
    ''' </summary>
    Public Function GetReviewTrn(ByVal pPDate As Object, ByVal pAcno As Double) As System.Data.DataTable
        Dim strsql As String
        Try

            ' Both branches add ReviewFreq, or 0 when it is null, to the due date as days. Oracle
            ' uses date plus number and the other branch uses dateadd(d, ...). For example, a due
            ' date of 1 March with ReviewFreq 90 gives a NextReviewDate of 30 May.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strsql = "select i.Auto, l.Limitnumber,L.Amount as LimitAmount,L.ReviewFreq,L.ReviewDate,i.duedate , " & _
                       " i.duedate+" & GetIsNullForSQL() & "(l.ReviewFreq,0) as NextReviewDate from limitreviewtrn i,LimitAccount l  " & _
                        " where(i.Reveiewdate Is Null And l.acno = i.acno And nvl(l.Authorised, 0) = 0 And nvl(l.status, 0) <> 9) " & _
                         " and i.DueDate <= '" & GetDateStringForSQL(pPDate, False) & "' and i.acno = " & pAcno & "  and  nvl(l.TodAtInt,0) = 0 and " & _
                        " i.LimitNo = l.LimitNumber   order by i.duedate "

            Else
                strsql = "select i.Auto, l.Limitnumber,L.Amount as LimitAmount,L.ReviewFreq,L.ReviewDate,i.duedate , " & _
                     " dateadd(d," & GetIsNullForSQL() & "(l.ReviewFreq,0),i.duedate) as NextReviewDate from limitreviewtrn i,LimitAccount l  " & _
                      " where(i.Reveiewdate Is Null And l.acno = i.acno And isnull(l.Authorised, 0) = 0 And isnull(l.status, 0) <> 9) " & _
                       " and i.DueDate <= '" & GetDateStringForSQL(pPDate, False) & "' and i.acno = " & pAcno & "  and  isnull(l.TodAtInt,0) = 0 and " & _
                      " i.LimitNo = l.LimitNumber   order by i.duedate "

            End If
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReviewTrn", gModuleName, True)
        End Try

    End Function

End Class
