' Reads and saves VAT settings for GL/PL accounts held in VATGLPLMaster and gathers transaction
' amounts for them. GetRecord, the list methods and GetRecordsForApply read the master, some
' joined to Accounts for the account name. The date-range methods either sum monthlytransactions
' amounts or match VAT patterns whose effective period covers the given dates. Dates are formatted
' by GetDateStringForSQL and embedded as quoted literals, and errors are rethrown wrapped by
' basGen.LANVOVEXError.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dVATGLPLMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVATGLPLMaster"
    Protected Const TableName As String = "VATGLPLMaster"

    Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord(ByRef pAcno As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryString As String
            ' A supplied sQuery replaces the statement; otherwise the record is looked up by
            ' GLPLAcNo.
            If IsNothing(sQuery) Then
                sQueryString = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where GLPLAcNo = " & pAcno
            Else
                sQueryString = sQuery
            End If
            GetRecord = OpenDataTable(sQueryString, TableName, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListForReport() As DataTable
        Try
            ' GetListForReport and GetListOfAc share the join to Accounts for the account name and
            ' differ only in the third column: the tax pattern number here and Clause there.
            Dim sQueryString As String = "Select a.GlPlAcNo,b.Name,a.taxpatternno from VATGLPLMaster a, Accounts b  where  a.glplacno = b.acno "
            Return OpenDataTable(sQueryString, TableName, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetListForReport", gModuleName, True)
        End Try
    End Function
    Public Function GetListOfAc() As DataTable
        Try
            Dim sQueryString As String = "Select a.GlPlAcNo,b.Name,a.Clause from VATGLPLMaster a, Accounts b  where  a.glplacno = b.acno "
            Return OpenDataTable(sQueryString, TableName, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetListOfAc", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' No key or number is assigned here, so rows are written with whatever values the
            ' caller set.
            Return UpdateDataTable(rs, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sqlText As String


            ' Status 9 rows are left out, and a null status counts as 0, so those rows are kept.
            sqlText = " Select GlPlAcNo,IsTaxApplicable,TaxPatternNo, " &
            " Clause,CertificateNo,ReturnFormNo,AcNoForCredit  " &
            " from VATGLPLMaster where " & GetIsNullForSQL() & "(status,0) <> 9 "


            GetList = OpenDataTable(sqlText, TableName, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetNetAmountInAcBetweenDate(ByVal pGLPLAcNo As Double, ByVal pFromDate As Object, ByVal pToDate As Object) As DataTable
        Try
            Dim strQuery As String
            ' Amounts are summed per account for transactions dated between the two dates
            ' inclusive, limited to accounts present in VATGLPLMaster; both dates must convert
            ' with CDate, or the call fails through the catch.
            strQuery = " Select sum(a.amount),a.AcNo " &
            " from monthlytransactions a, VATGLPLMaster b " &
            " where  a.acno = b.acno and a.trndate between '" & GetDateStringForSQL(CDate(pFromDate), False) & "'  and '" & GetDateStringForSQL(CDate(pToDate), False) & "' group by a.acno "
            Return OpenDataTable(strQuery, TableName, True)

        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetNetAmountInAcBetweenDate", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordsForAcNoAndDate(ByVal pFromAc As Double, ByVal pToAcNo As Double, ByVal pFromDate As Object, ByVal pToDate As Object) As DataTable
        Try
            Dim strQuery As String
            ' A pattern is taken when either the start date or the end date falls inside its
            ' EffectiveFrom to EffectiveTo period, so a pattern effective only in the middle of
            ' the range is not returned; only authorised master rows are kept.
            strQuery = " Select a.*,b.PatternNo,B.Limit,B.Rate " &
            " from VATGLPLMaster a , VATPattern b where a.VATPatternNo = b.PAtternNo " &
            "  and ('" & GetDateStringForSQL(CDate(pFromDate), False) & "' between b.EffectiveFrom and b.EffectiveTo " &
            " or '" & GetDateStringForSQL(CDate(pToDate), False) & "' between b.EffectiveFrom and b.EffectiveTo)" &
            " and a.IsAuthorised = 1 "
            Return OpenDataTable(strQuery, TableName, True)

        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetRecordsForAcNoAndDate", gModuleName, True)
        End Try
    End Function
    Public Function GetAmountForAcNoBetweenDateBrWise(ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strQuery As String
            ' The sum covers account pFromAcNo in the given branch, with CrDr below 4, over the
            ' inclusive date range.
            strQuery = " Select AcNo,sum(amount) from monthlytransactions " &
            " where acno = " & pFromAcNo & " and trnDate between '" & GetDateStringForSQL(CDate(pFromDate), False) & "' " &
            " and '" & GetDateStringForSQL(CDate(pToDate), False) & "'  and acno between " & pFromAcNo & " and " & pToAcNo & " and CrDr < " & 4 &
            " and BranchCode = " & pBranchCode & " group by acno"

            Return OpenDataTable(strQuery, TableName, True)

        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetAmountForAcNoBetweenDateBrWise", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordsForApply() As DataTable
        Try
            Dim sqlQuery As String
            ' Only master rows with a non-zero DrVATAmount are returned.
            sqlQuery = " Select " & dbHelper.GetFieldNames(TableName) & " from VATGLPLMaster where DrVATAmount <> 0"
            Return OpenDataTable(sqlQuery, TableName, True)

        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetRecordsForApply", gModuleName, True)
        End Try
    End Function

End Class
