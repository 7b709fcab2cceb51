Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for InspectionTransaction, the inspections of advance accounts and their limits,
''' keyed by Auto. StatusInd 9 marks a rejected entry; Authorised 1 a passed or rejected one.
''' </summary>
Public Class dInspectionTransaction
    Inherits DataCommon

    Private Const TableName As String = "InspectionTransaction"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInspectionTransaction"

    ''' <summary>
    ''' Status value of an inspection whose finding is negative (the plainest reading: 1 positive,
    ''' 2 negative).
    ''' </summary>
    Private Const NegativeInspection As Short = 2
    ''' <summary>
    ''' SecurityData field that holds the next valuation date of a security.
    ''' </summary>
    Private Const ValuationDateField As Short = 97

    ''' <summary>
    ''' A non-blank sQuery is run exactly as given; otherwise the entry with this Auto is read.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery IsNot Nothing AndAlso sQuery.Trim <> "" Then Return OpenDataTable(sQuery, TableName)
            Dim cmd As DbCommand = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE Auto=@Auto")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Auto", System.Data.DbType.Int32, lngAuto))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            dt.TableName = TableName
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Entries of the account still waiting to be passed or rejected.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal dblAcNo As Double) As DataTable
        Try
            Dim cmd As DbCommand = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE Acno=@Acno AND " & _
                                                  GetIsNullForSQL() & "(Authorised,0)=0 AND " & GetIsNullForSQL() & "(StatusInd,0)<>9 ORDER BY Auto")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Acno", System.Data.DbType.Double, dblAcNo))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Removes the entries of this account and limit made on the given working date, so that a new
    ''' entry of the same day replaces them.
    ''' </summary>
    Public Sub DeleteExistingInspTrn(ByVal mWorkingdate As Object, ByVal mAcno As Double, ByVal mLimitNo As Integer)
        Try
            Dim cmd As DbCommand = GetDataCommand("DELETE FROM " & TableName & " WHERE Acno=@Acno AND LimitNo=@LimitNo AND EntryDate=@EntryDate")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Acno", System.Data.DbType.Double, mAcno))
            cmd.Parameters.Add(GetDBParameter(cmd, "@LimitNo", System.Data.DbType.Int32, mLimitNo))
            cmd.Parameters.Add(GetDBParameter(cmd, "@EntryDate", System.Data.DbType.DateTime, CDate(mWorkingdate)))
            ExecuteCommand(cmd, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteExistingInspTrn", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' True when an authorised, not rejected inspection up to the working date of any account of
    ''' the customer found a negative status. The business class passes the customer number in pAcNo.
    ''' </summary>
    Public Function GetInspectionStatus(ByVal mWorkingdate As Object, ByVal pAcNo As Double) As Boolean
        Try
            Dim cmd As DbCommand = GetDataCommand("SELECT COUNT(*) FROM " & TableName & " WHERE CustNo=@CustNo AND Status=@Negative AND Authorised=1 AND " & _
                                                  GetIsNullForSQL() & "(StatusInd,0)<>9 AND InspectionDate<=@WorkingDate")
            cmd.Parameters.Add(GetDBParameter(cmd, "@CustNo", System.Data.DbType.Double, pAcNo))
            cmd.Parameters.Add(GetDBParameter(cmd, "@Negative", System.Data.DbType.Int16, NegativeInspection))
            cmd.Parameters.Add(GetDBParameter(cmd, "@WorkingDate", System.Data.DbType.DateTime, CDate(mWorkingdate)))
            Return CountOf(cmd) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInspectionStatus", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' True when a live security of the account has its valuation date on or before the working
    ''' date, i.e. its valuation is due.
    ''' </summary>
    Public Function CheckValuationDateExpire(ByVal mWorkingdate As Object, ByVal pAcNo As Double) As Boolean
        Try
            Dim cmd As DbCommand = GetDataCommand("SELECT COUNT(*) FROM SecurityData WHERE Acno=@Acno AND FieldNumber=@Field AND ValueD<=@WorkingDate AND " & _
                                                  GetIsNullForSQL() & "(Status,0)<>9")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Acno", System.Data.DbType.Double, pAcNo))
            cmd.Parameters.Add(GetDBParameter(cmd, "@Field", System.Data.DbType.Int16, ValuationDateField))
            cmd.Parameters.Add(GetDBParameter(cmd, "@WorkingDate", System.Data.DbType.DateTime, CDate(mWorkingdate)))
            Return CountOf(cmd) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckValuationDateExpire", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Live limits of the branch and account ranges (both ends included) that the inspection
    ''' schedule is generated for, with their inspection frequency, last inspection and sanction date.
    ''' </summary>
    Public Function GetInspectionGenerateRecord(ByVal pFBranchCode As Integer, ByVal pTBranchCode As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double) As DataTable
        Try
            Dim cmd As DbCommand = GetDataCommand("SELECT Acno,BranchCode,LimitNumber,CustCrLineNo,InspFreq,InspDate,SanctionDate FROM LimitAccount" & _
                                                  " WHERE BranchCode BETWEEN @FBranch AND @TBranch AND Acno BETWEEN @FAcno AND @TAcno AND " & _
                                                  GetIsNullForSQL() & "(Status,0)<>9 ORDER BY BranchCode,Acno,LimitNumber")
            cmd.Parameters.Add(GetDBParameter(cmd, "@FBranch", System.Data.DbType.Int32, pFBranchCode))
            cmd.Parameters.Add(GetDBParameter(cmd, "@TBranch", System.Data.DbType.Int32, pTBranchCode))
            cmd.Parameters.Add(GetDBParameter(cmd, "@FAcno", System.Data.DbType.Double, pFAcno))
            cmd.Parameters.Add(GetDBParameter(cmd, "@TAcno", System.Data.DbType.Double, pTAcno))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInspectionGenerateRecord", gModuleName)
        End Try
    End Function

    Private Function CountOf(ByVal cmd As DbCommand) As Integer
        Try
            Dim o As Object = cmd.ExecuteScalar()
            If o Is Nothing OrElse IsDBNull(o) Then Return 0
            Return CInt(o)
        Finally
            cnClose()
        End Try
    End Function

End Class
