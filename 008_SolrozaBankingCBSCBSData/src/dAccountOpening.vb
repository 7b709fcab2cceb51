' Data access for the AccountOpening table, built on the DataCommon helpers for queries and
' errors. It reads one record by its Auto number, saves a DataTable with new Auto numbers
' assigned, and lists records for review with their country, state and city names. It also answers
' two lookups: the account type mapped to a base type and currency, and the Auto number recorded
' for a customer.
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS
Public Class dAccountOpening
    Inherits DataCommon
    Const TableName As String = "AccountOpening"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountOpening"
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim pSelectQuery As String = dbHelper.GetSelectQuery(TableName) + " where Auto= " + CStr(pAutoNo)
            GetRecordByAuto = OpenDataTable(pSelectQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim pNextAuto As Integer
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next Auto number is fetched only when the first added row is met, so a
                    ' table with only modified rows never asks for one; with a next number of 100,
                    ' three added rows get 100, 101 and 102.
                    If pNextAuto = 0 Then pNextAuto = GetNextAutoNo(TableName)
                    dr("Auto") = pNextAuto
                    pNextAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Function GetListForReview(ByVal pForAuthorisation As Short) As DataTable
        Try
            Dim pCondition As String
            ' Zero selects records never reviewed, where the status is null or 0, while any other
            ' value selects those with status 1.
            If pForAuthorisation = 0 Then
                pCondition = " where a.ReviewStatus is null or a.ReviewStatus=0"
            Else
                pCondition = " where a.ReviewStatus=1"
            End If
            ' Left outer joins keep each record even when its country, state or city code has no
            ' match, and the name then comes back null; the country name comes from the language
            ' description subquery, joined on Code.
            Dim pQry As String = " Select " + dbHelper.GetFieldNames(TableName, "a") + _
                ",  country.CountryName,States.Name StateName,cities.Name CityName " + _
                " from AccountOpening a " + _
                " Left Outer Join (" + GetSubQueryForLangDesc("country", "Descr", "CountryName", "Code") + ") country on a.CountryCode=country.Code " + _
                " Left Outer Join States on a.StateCode=States.Code " + _
                " Left Outer Join cities on a.CityCode=cities.Code " + _
                pCondition
            GetListForReview = OpenDataTable(pQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReview", gModuleName, True)
        End Try
    End Function
    Function GetAcTypeAccountOpeningMapping(ByVal pBaseType As Short, ByVal pCurrencyCode As String) As Integer
        Try
            Dim pAcType As Object
            ' The currency is trimmed, uppercased and has its single quotes doubled, then compared
            ' with the uppercased column, so " usd " matches a stored "Usd"; appending an empty
            ' string turns Nothing into empty text.
            pAcType = ExecuteScalar("Select AcType From AccountOpeningMapping where BaseType=" + CStr(CInt(pBaseType)) + " and UPPER(CurrencyCode)='" + CStr(pCurrencyCode & "").Trim.ToUpper.Replace("'", "''") + "' ", True)
            ' With no mapping row or a null AcType, the method returns 0.
            If IsNothing(pAcType) OrElse IsDBNull(pAcType) Then
                pAcType = 0
            End If
            GetAcTypeAccountOpeningMapping = CInt(pAcType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTypeAccountOpeningMapping", gModuleName, True)
        End Try
    End Function
    Function CheckOnlineAcOpenInformationExists(ByVal pCustNo As Integer) As Integer
        Try
            ' A customer number of 0 returns 0 without querying, and a missing or null Auto also
            ' yields 0, so 0 means no record.
            If pCustNo = 0 Then Return 0
            Dim pAutoNo As Object
            pAutoNo = ExecuteScalar("Select Auto From AccountOpening where CustNo=" + CStr(pCustNo), True)
            If IsNothing(pAutoNo) OrElse IsDBNull(pAutoNo) Then
                pAutoNo = 0
            End If
            CheckOnlineAcOpenInformationExists = CInt(pAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckOnlineAcOpenInformationExists", gModuleName, True)
        End Try
    End Function
End Class
