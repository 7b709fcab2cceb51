' Reads and saves TrnTellerReversals rows and lists teller cash entries that can still be
' reversed. GetListForReversals leaves out cashier entries already recorded in TrnTellerReversals,
' so a saved reversal removes its entry from later lists.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Public Class dTrnTellerReversals
    Inherits DataCommon

    Private Const gModuleName As String = "dTrnTellerReversals"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim strSQL As String = "select * from trntellerreversals where auto=" & pAutoNo
            Return OpenDataTable(strSQL, "TrnTellerReversals", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Only the first row is checked: a new one gets its auto from GetNextAutoNo before
            ' saving. An empty table makes Rows(0) throw, and that error comes back wrapped.
            If dt.Rows(0).RowState = DataRowState.Added Then
                dt.Rows(0)("auto") = GetNextAutoNo("TrnTellerReversals")
            End If
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListForReversals(ByVal pBranchCode As Short, ByVal pTrnDate As Date, ByVal pTellerID As Integer) As DataTable
        Try
            Dim sSQL As String
            ' Picks authorised daily transactions with crdr 6, cashieroption 13 and status null or
            ' 0, joined to the teller's cashier entry by auto, branch and date. Entries flagged
            ' reversed or already in TrnTellerReversals for that date and branch are excluded.
            sSQL = "select c.auto as cshauto,d.amount,d.auto as dlyauto,d.trndate,d.scrollid,c.cashiernumber as fcshr,u.alphacode as fcshralpha, c.currencycode " & _
                    " from dailytransactions d,cashiertransactions c, users u " & _
                    " where(d.branchcode = " & pBranchCode & " And d.crdr = 6 And d.cashieroption = 13 And " & GetIsNullForSQL() & "(d.status,0) = 0 " & _
                    "And d.authorised = 1)  and c.dailyauto=d.auto and d.branchcode=c.branchcode and d.trndate=c.trndate  and c.cashierid=" & pTellerID & _
                    " and c.cashiernumber=u.code " & _
                    " and (c.isreversed is null or c.isreversed=0) and c.auto not in(" & _
                    "SELECT CashierAuto FROM TrnTellerReversals WHERE TrnDate=c.TrnDate and BranchCode=c.BranchCode)"
            Return OpenDataTable(sSQL, "TrnTellerReversals", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReversals", gModuleName, True)
        End Try
    End Function

End Class
