''' <summary>
''' Reads and saves NPA account records in iNPAAcMaster and reads current records from
''' iNPAProjectedAcMaster. A record counts as current when its status is 1 or 2 (null counts as 0)
''' and isreversed is 0 or null. The normal save assigns an Auto key to a newly added first row
''' through GetNextAutoNo. The projection save writes rows unchanged.
''' </summary>
Public Class diNPAAcMaster
    Inherits DataCommon
#Region "Declarations"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.diNPAAcMaster"
#End Region

#Region "Methods"
    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                ' A supplied sQuery replaces the whole query, so pAutoNo is then ignored.
                sSQL = dbHelper.GetSelectQuery("iNPAAcMaster") & " where Auto= " & pAutoNo
            Else
                sSQL = sQuery
            End If
            GetRecord = OpenDataTable(sSQL, "iNPAAcMaster")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            ' Only the first row is checked. If it is newly added it takes its Auto from
            ' GetNextAutoNo, and any further rows are saved with whatever Auto they already hold.
            ' The table must have at least one row, or Rows(0) throws.
            If rs.Rows(0).RowState = DataRowState.Added Then
                rs.Rows(0).Item("Auto") = GetNextAutoNo("iNPAAcMaster")
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Get the Current NPA Ac Details
    ''' </summary>
    Public Function GetCurrentNPAAcDetails(ByVal pAcno As Double) As DataTable
        Try
            Dim sSQL As String
            ' GetIsNullForSQL supplies the database's null-replacement function, so a null status
            ' becomes 0 and is excluded; a null isreversed counts as not reversed.
            sSQL = dbHelper.GetSelectQuery("iNPAAcMaster") & " Where Acno=" & pAcno & " and (" & GetIsNullForSQL & "(status,0)=1 or " & GetIsNullForSQL & "(status,0)=2) and (isreversed=0 or isreversed is null)"
            GetCurrentNPAAcDetails = OpenDataTable(sSQL, "iNPAAcMaster")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentNPAAcDetails", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecordForProjection(ByRef rs As DataTable) As Boolean

        Try
            ' No Auto value is assigned here, so new rows must already carry their key before this
            ' save.
            InsertUpdateRecordForProjection = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecordForProjection", gModuleName)
        End Try
    End Function

    Public Function GetCurrentNPAAcDetailsForProjection(ByVal pAcno As Double) As DataTable
        Try
            Dim sSQL As String
            ' Uses the same current-record filter as GetCurrentNPAAcDetails, but with an explicit
            ' column list from the projected table.
            sSQL = "Select Auto,Branchcode,Acno,DateofCal,EffDate,NpaCode,NpaReasion1,NpaReasion2,NpaReasion3,NpaReasion4,NpaReasion5" & _
                        ",NpaReasion6,NpaReasion7,NpaReasion8,NpaReasion9,NpaReasion10,NormalDate,Status,Operator,Supervisor,IsReversed" & _
                        ",npasubcode,DocRenewalPrd ,LmtRenewalPrd ,OverDueInstallmentPrd,OverDueInterestPrd ,OverDueInstallmentPrd,OverDueInterestPrd" & _
                        ",ExcessDPPrd,StockRenPrd,DueInterestChgRecPrd,OverdueAmt,Projecteddate,NoofOverDueInstalment,SanctionLimit,DrawingPower,OverdueInterest,OverduePenal,MinAmtToRecover" & _
                        " from iNPAProjectedAcMaster " & _
                        " Where Acno=" & pAcno & " and (" & GetIsNullForSQL & "(status,0)=1 or " & GetIsNullForSQL & "(status,0)=2) and (isreversed=0 or isreversed is null)"
            GetCurrentNPAAcDetailsForProjection = OpenDataTable(sSQL, "iNPAProjectedAcMaster")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentNPAAcDetails", gModuleName)
        End Try
    End Function
#End Region

End Class
