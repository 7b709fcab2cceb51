' Records margin-percentage changes on issued guarantees and carries each change through
' supervisor approval. A change row with Status and Authorised both null or 0 is pending. The
' Acno/GuaranteeNo GetRecord overload and GetUnAuthorisedList find pending rows, and PassRecord or
' RejectGuaranteeMargin close them. Passed rows (Authorised 1, Status not 9) form the history,
' while rejected rows get Status 9. UpdateGuaranteeMargin writes the margin into GuaranteeIssue
' itself, separately from the change table.
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dGuaranteeMarginChange
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGuaranteeMarginChange"
    Protected Const TableName As String = "GuaranteeMarginChange"
    ''' <summary>
    ''' Fetches by Auto only while Status is null or 0, so a rejected change (Status 9) returns no
    ''' rows. A non-blank sQuery replaces the query entirely.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strQuery As String
        Try
            If sQuery.Trim = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & "  where Auto = " & pAuto & " and " & GetIsNullForSQL() & "(Status,0) = 0"
            Else
                strQuery = sQuery
            End If
            Return (OpenDataTable(strQuery, dt, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Finds the pending change for an account and guarantee. Both Authorised and Status must be
    ''' null or 0, so passed and rejected changes are excluded.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pGntNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strQuery As String
        Try
            If sQuery.Trim = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " where Acno = " & pAcno & " and GuaranteeNo = " & pGntNo & " and " & GetIsNullForSQL() & "(Authorised,0) = 0  and " & GetIsNullForSQL() & "(Status,0) = 0"
            Else
                strQuery = sQuery
            End If
            Return (OpenDataTable(strQuery, dt, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Only on Oracle, and only when the first row is in the Added state, is Auto taken from
    ''' SEQ_GUARANTEEMARGINCHANGE before saving. On other database types, Auto stays as set on the
    ''' row. An empty table skips numbering but still goes to UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lAuto As Long = 0
        Try
            If dt.Rows.Count <> 0 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    If dt.Rows(0).RowState = DataRowState.Added Then
                        lAuto = GetNextSequenceValue("SEQ_GUARANTEEMARGINCHANGE")
                        dt.Rows(0)("Auto") = lAuto
                    End If
                End If
            End If
            Return (UpdateDataTable(dt))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer) As DataTable
        Dim strQuery As String = ""
        Try
            strQuery = "Select GuaranteeNo,AcNo,Amount,OldMargin,NewMargin from GuaranteeMarginChange  where " _
                        & GetIsNullForSQL() & "(Authorised,0) = 0  and " _
                        & GetIsNullForSQL() & "(Status,0) = 0 and BranchCode=" & pBranchCode
            Return (OpenDataTable(strQuery, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Sets Authorised to 1 along with the supervisor, node, RefAcNo and the server clock (sysdate
    ''' on Oracle, getdate() elsewhere). The guard requires Authorised and status to be null or 0,
    ''' so on an already passed or rejected change it updates nothing yet still returns True.
    ''' </summary>
    Public Function PassRecord(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer, ByVal pSupervisorDate As Object,
                              ByVal pIntroducerAcNo As Long, ByVal pAuthoNode As Integer) As Boolean
        Try
            Dim strQuery As String = "Update GuaranteeMarginChange set Authorised = 1 ,Supervisor = " & pSupervisor _
                                     & ",AuthoNode=" & pAuthoNode & " ,SupervisorDateTime = " _
                                     & IIf(DBType = DataBaseTypeEnum.Oracle, "sysdate", " getdate() ") & ", " _
                                     & " RefAcNo = " & pIntroducerAcNo & "" _
                                     & " where Acno = " & pAcno & " and GuaranteeNo = " & pGuaranteeNo & " " _
                                     & " and " & GetIsNullForSQL() & "(Authorised,0) = 0 " _
                                     & " and " & GetIsNullForSQL() & "(status,0) = 0 "
            ExecuteQuery(strQuery)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reads the guarantee's reference account into pIntroducerAcNo, and the MarginAcNo of the
    ''' GuaranteeCtrl row matching its voucher type into pMarginPLAcNo. A non-numeric value, DBNull
    ''' included, becomes 0. If no guarantee matches, both outputs are 0 and the method returns
    ''' False. The Finally block disposes the table on every path.
    ''' </summary>
    Public Function GetGuaranteeMarginAc(pAcNo As Long, pGuaranteeNo As Integer, ByRef pIntroducerAcNo As Long, _
                                         ByRef pMarginPLAcNo As Long) As Boolean
        Dim dt As New DataTable
        Try
            Dim strQuery As String = "SELECT gc.MarginAcNo as ChargesReceivableAcno," _
                                     & "Referenceacno as BGReferebceAcNo FROM GuaranteeIssue gi " _
                                     & " inner join GuaranteeCtrl gc on gi.vouchertype = gc.GuaranteeType " _
                                     & " where gi.AcNo = " & pAcNo & " and gi.GuaranteeNo = " & pGuaranteeNo
            dt = OpenDataTable(strQuery, "")
            If ((Not dt Is Nothing) AndAlso dt.Rows.Count > 0) Then
                pIntroducerAcNo = IIf(Not IsNumeric(dt.Rows(0).Item("BGReferebceAcNo")), 0, dt.Rows(0).Item("BGReferebceAcNo"))
                pMarginPLAcNo = IIf(Not IsNumeric(dt.Rows(0).Item("ChargesReceivableAcno")), 0, dt.Rows(0).Item("ChargesReceivableAcno"))
                Return True
            Else
                pIntroducerAcNo = 0
                pMarginPLAcNo = 0
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGuaranteeMarginAc", gModuleName)
        Finally
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Sets Status 9 and Authorised 1 together. Status 9 hides the row from the history and from
    ''' the Auto lookup, and Authorised 1 takes it off the pending list. The guard is the same as
    ''' PassRecord's, so a second call changes no rows.
    ''' </summary>
    Public Function RejectGuaranteeMargin(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer _
          , ByVal pSupvervisorDate As Object, ByVal pAuthoNode As Integer) As Boolean
        Dim strQuery As String = ""
        Try
            strQuery = "Update GuaranteeMarginChange set Status = 9 , Authorised = 1 , AuthoNode=" & pAuthoNode & " ,Supervisor = " & pSupervisor _
                        & " , SupervisorDateTime = " & IIf(DBType = DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & " " _
                        & " where " & GetIsNullForSQL() & "(status,0)  = 0  and " & GetIsNullForSQL() & "(Authorised,0) = 0 " _
                        & " and AcNo = " & pAcno & " and GuaranteeNo = " & pGuaranteeNo & ""
            ExecuteQuery(strQuery)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectGuaranteeMargin", gModuleName)
        End Try
    End Function
    Public Function UpdateGuaranteeMargin(pAcno As Double, pGntNo As Integer, pMargin As Double, pMarginAmount As Double) As Boolean
        Dim strQuery As String = ""
        Try
            ' Overwrites MarginPct and MarginAmt on every GuaranteeIssue row matching AcNo and
            ' GuaranteeNo, without checking the state of any change row.
            strQuery = "Update GuaranteeIssue set MarginPct = " & pMargin & ",MarginAmt = " & pMarginAmount & "  where AcNo = " & pAcno & " and GuaranteeNo = " & pGntNo & ""
            ExecuteQuery(strQuery)
            Return (True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateGuaranteeMargin", gModuleName)
        End Try
    End Function
    Public Function GetGuaranteeMarginHistory(pAcno As Double, pGuaranteeNo As Integer) As DataTable
        Dim strQuery As String = ""
        Try
            ' Returns approved, non-rejected changes for one guarantee with the operator and
            ' supervisor short codes. The left joins keep a change whose user code matches no
            ' Users row, leaving Opr or Spr null.
            strQuery = "Select " & dbHelper.GetFieldNames(TableName, "MG") & ", U1.AlphaCode as Opr, U2.AlphaCode as Spr " _
                & " from GuaranteeMarginChange MG Left Outer Join Users U1 on MG.Operator=U1.Code Left Outer Join Users U2 on MG.Supervisor=U2.Code " _
                & " where " & GetIsNullForSQL() & "(MG.status,0)<>9  and " & GetIsNullForSQL() & "(MG.Authorised,0) = 1 " _
                & " and MG.AcNo = " & pAcno & " and MG.GuaranteeNo = " & pGuaranteeNo & ""
            Return (OpenDataTable(strQuery, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGuaranteeMarginHistory", gModuleName)
        End Try
    End Function
End Class
