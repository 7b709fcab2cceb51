' Data access for client share transactions. dClientShareTrans handles header rows in
' ClientShareTrans, and dClientShareTransDet handles their detail lines in ClientShareTransDet.
' Headers get consecutive Auto numbers on save, while detail rows are saved exactly as the caller
' filled them. GetTransactionStatement joins header and detail on BatchId, and ShareScriptMaster
' on ScriptCode, to list authorised movements per client. GetNextBatchNo supplies the next BatchId
' for whatever table is passed in, opening balances go to ClientStockOpBal, and
' MarkStockFromPhysicalToDemat moves a header from status 2 to 0.
Imports System.Transactions

Public Class dClientShareTrans
    Inherits DataCommon
    Const TableName As String = "ClientShareTrans"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClientShareTrans"


    Public Function GetRecord(ByVal pAuto As Integer, ByVal mTrnDate As Object, Optional ByVal strSQL As String = "") As DataTable
        Try
            Dim sSql As String
            If Not IsNothing(strSQL) AndAlso strSQL <> "" Then
                sSql = strSQL
            Else
                ' TrnDate is always part of the filter here, so a row is found only when both Auto
                ' and the date match.
                sSql = GetSelectQuery(TableName) & " where Auto = " & pAuto & " and TrnDate ='" & GetDateStringForSQL(mTrnDate, False) & "'"
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nAuto As Integer
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    If nAuto = 0 Then
                        ' The number is fetched once, for the first added row, and later added
                        ' rows continue from it, for example 7, 8, 9.
                        nAuto = GetNextAutoNo(TableName)
                    End If
                    row("Auto") = nAuto
                    nAuto = nAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetNextBatchNo(ByVal TableName As String) As Integer
        Dim dtResult As New DataTable
        Try
            ' The TableName parameter hides the class constant, so the maximum is read from
            ' whichever table the caller names. A null maximum becomes 0, so an empty table yields
            ' 1 and a highest BatchId of 120 yields 121.
            Dim strsql As String = "Select " & GetIsNullForSQL() & "(Max(BatchId),0) As BatchNo From " & TableName
            dtResult = OpenDataTable(strsql, TableName, True)
            ' The null wrapper already turns a null maximum into 0; this branch returns 1 if a
            ' null still comes back.
            If dtResult.Rows(0).IsNull(0) Then
                Return 1
            Else
                Return dtResult.Rows(0)("BatchNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchNo", gModuleName, True)
        Finally
            dtResult = Nothing
        End Try
    End Function

    Public Function UpdateOpeningBalance(ByVal mDpId As String, _
                                         ByVal mClientId As Double, _
                                         ByVal mTrnDate As Object, _
                                         ByVal ScriptCode As String, _
                                         ByVal mQty As Integer) As Boolean
        Dim dtResult As New DataTable
        Try
            ' Dpid and ScriptCode are compared trimmed and upper-cased, so ' ab1 ' matches a
            ' stored 'AB1'.
            Dim strSQL As String = GetSelectQuery("ClientStockOpBal") & " where UPPER(Dpid)='" & mDpId.Trim.ToUpper.Replace("'", "''") & "' and ClientId = " & _
                        mClientId & " and TrnDate='" & GetDateStringForSQL(mTrnDate, False) & _
                        "' and UPPER(ScriptCode) ='" & ScriptCode.Trim.ToUpper.Replace("'", "''") & "'"
            dtResult = OpenDataTable(strSQL, TableName, True)
            ' An opening balance is written only when none exists for this DPID, client, date and
            ' script. An existing row keeps its Qty, and the method returns True either way.
            If dtResult.Rows.Count <= 0 Then
                strSQL = "insert into ClientStockOpBal (Dpid,ClientId,TrnDate,ScriptCode,Qty) values('" & _
                    mDpId.Trim.ToUpper.Replace("'", "''") & "'," & mClientId & ",'" & GetDateStringForSQL(mTrnDate, False) & "','" & ScriptCode.Trim.ToUpper.Replace("'", "''") & "'," & _
                    mQty & ")"
                ExecuteQuery(strSQL, True, 180)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchNo", gModuleName, True)
        Finally
            dtResult = Nothing
        End Try
    End Function

    Public Function MarkStockFromPhysicalToDemat(ByVal mAuto As Integer, _
                                                 ByVal mDPId As String, _
                                                 ByVal mClientId As Double) As Boolean

        Dim strsql As String
        Try
            ' Only a row with status 2 for this Auto, DPID and client moves to 0. A null status
            ' counts as 0 and is left alone. True is returned even when no row matched.
            strsql = "update clientShareTrans " & _
                        " set Status = 0 " & _
                        "where " & GetIsNullForSQL() & _
                        "(status,0) = 2 and UPPER(sdpid)='" & mDPId.Trim.ToUpper.Replace("'", "''") & "' and sclientid =" & mClientId & _
                        " and Auto = " & mAuto
            ExecuteQuery(strsql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStockFromPhysicalToDemat", gModuleName, True)
        End Try
    End Function
    ''TRANSACTION STATEMENT
    Public Function GetTransactionStatement(ByVal pClientId As Double, _
                                           ByVal pISINNo As String, _
                                           ByVal pFromDate As Date, _
                                           ByVal pToDate As Date, _
                                           ByVal pTop As Short) As DataTable
        Dim strSQL As String = ""
        Dim strNext As String = ""
        Try
            If DBTYPE = 1 Then 'SQL

                ' SQL Server limits the rows with TOP in the select list. A pTop of 0 or less
                ' returns every row.
                If pTop > 0 Then
                    strSQL = "Select Top " & pTop & " "
                Else
                    strSQL = " Select "
                End If

                ' RefNo joins batch and line as BatchID/SrNo, for example 120/3. A CrDr of 2 fills
                ' Debit and a CrDr of 1 fills Crdit, with the other column set to 0. Only
                ' authorised rows whose status is not 9 are listed.
                strSQL = strSQL & "C.TrnDate,D.ISINNo,S.CompanyName, " & _
                        "cast(D.BatchID as varchar)+'/'+cast(D.SrNo as varchar) as RefNo, " & _
                        "'--' as CounterParty, " & _
                        "Debit = case when C.CrDr=2 then D.Qty else 0 end, " & _
                        "Crdit = case when C.CrDr=1 then D.Qty else 0 end, " & _
                        "C.Particulars " & _
                        "from ClientShareTrans C, ClientShareTransDet D, ShareScriptMaster S " & _
                         "where C.Authorised=1 and C.Status<>9 and C.BatchId = D.BatchId And D.ScriptCode = S.ScriptCode " & _
                        "And C.SClientId=" & pClientId

            Else 'ORACLE
                If pTop > 0 Then
                    ' Oracle applies rownum before ORDER BY in the same query, so the ordered
                    ' statement is wrapped and rownum is filtered outside it. strNext closes the
                    ' wrapper after the order clause.
                    strSQL = "select * from (select "
                    strNext = ") where rownum <= " & pTop
                Else
                    strSQL = " Select "
                    strNext = ""
                End If

                strSQL = strSQL & "C.TrnDate,D.ISINNo,S.CompanyName, " & _
                        "to_char(D.BatchID) || '/' || to_char(D.SrNo) as RefNo, " & _
                        "'--' as CounterParty, " & _
                        "case when C.CrDr=2 then D.Qty else 0 end as Debit, " & _
                        "case when C.CrDr=1 then D.Qty else 0 end as Crdit, " & _
                        "C.Particulars from ClientShareTrans C, ClientShareTransDet D, ShareScriptMaster S " & _
                         "where C.Authorised=1 and C.Status<>9 and C.BatchId = D.BatchId And D.ScriptCode = S.ScriptCode " & _
                        "And C.SClientId=" & pClientId
            End If

            ' The ISIN filter is case-insensitive and is applied only for a non-blank pISINNo. The
            ' date range applies only when IsDateNull reports neither bound empty, and BETWEEN
            ' includes both end dates.
            If pISINNo.Trim <> "" Then strSQL = strSQL & " And UPPER(D.ISINNo)='" & pISINNo.ToUpper.Replace("'", "''") & "' "
            If Not IsDateNull(pFromDate) AndAlso Not IsDateNull(pToDate) Then strSQL = strSQL & " and C.TrnDate between '" & GetDateStringForSQL(pFromDate, False) & _
                                  "' and '" & GetDateStringForSQL(pToDate, False) & "' "

            ' The newest batch and line come first, so with pTop the statement shows the latest
            ' movements.
            strSQL = strSQL & "order by D.BatchId Desc,D.SrNo Desc "
            strSQL = strSQL & strNext
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransactionStatement", gModuleName, True)
        End Try
    End Function


End Class

'********************************End of Class CLIENTSHARETRANS********************************************

Public Class dClientShareTransDet
    Inherits DataCommon
    Const TableName As String = "ClientShareTransDet"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClientShareTransDet"

    Public Function GetRecord(ByVal pAuto As Integer, ByVal mTrnDate As Object, Optional ByVal strSQL As String = "") As DataTable
        Try
            Dim sSql As String
            If Not IsNothing(strSQL) AndAlso strSQL <> "" Then
                sSql = strSQL
            Else
                ' Detail lines of one header are found by TransAuto plus TrnDate and returned in
                ' SrNo order.
                sSql = GetSelectQuery(TableName) & " where TransAuto = " & pAuto & " and TrnDate ='" & GetDateStringForSQL(mTrnDate, False) & "' order by SrNo"
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' No key numbering is done here, so detail rows are saved with whatever key values the
            ' caller set.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class

'********************************End of Class CLIENTSHARETRANSDet********************************************
