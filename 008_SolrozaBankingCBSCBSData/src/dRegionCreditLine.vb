' Reads and saves RegionCreditLine rows that tie a bank credit line number to a region. It also
' lists these rows with region names for authorisation, and looks up a country code through the
' regions, zones and states tables.
Imports System.Transactions
Public Class dRegionCreditLine
    Inherits DataCommon

#Region "Declaration"

    Const TableName As String = "RegionCreditLine"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRegionCreditLine"

#End Region
#Region "Public Methods"

    ''' <summary>
    ''' lgCustCrLineNo is matched against BankCrLineNo. A blank sQuery is replaced by the built
    ''' query and handed back through the ByRef argument.
    ''' </summary>
    Public Function GetRecord(ByVal lgCustCrLineNo As Integer, ByVal lgRegionCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where BankCrLineNo=" & lgCustCrLineNo & " and RegionCode=" & lgRegionCode
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    'Function to Get Unauthorised Records

    Public Function GetUnAuthorisedList(ByVal lngBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim sQuery As String
        Dim sWhereClause As String = ""
        Try
            ' Joins to Regions for the region name and returns rows whose authorised flag is
            ' nonzero and whose status is not 9.
            sQuery = "select RegionCode,a.name as Regionname,BankCrlineNo,Amount from RegionCreditLine r,Regions a where r.Regioncode " & _
                     "=a.code and r.authorised <> 0 and r.status <> 9 "

            Return OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    Public Function GetCountryCode(ByVal pRegionCode As Short) As Short
        'Indent Level : 2
        'Note : This function gets the CountryCode of the CApitalCity state so that State Level queries can be restricted to the National level
        'Arguments : CountryCode (To be returned)
        'Created On : Fri, Mar 25 2005

        Dim lngCountryCode As Object

        Try
            Dim ssql As String
            ' Walks from regions to zones to states. Region code 1 gives its zone, the zone gives
            ' refstatecode, and that state's countrycode is returned. Codes are null-wrapped to 0.
            ssql = "select " & GetIsNullForSQL() & "(countrycode,0) " & _
                    " from states where " & GetIsNullForSQL() & "(code,0) in" & _
                    "(select " & GetIsNullForSQL() & "(refstatecode,0) from zones where " & GetIsNullForSQL() & "(code,0) in (select " & _
                    GetIsNullForSQL() & "(zone,0) from regions where code=1))"

            lngCountryCode = ExecuteScalar(ssql, True)
            ' A missing row or a null value returns Nothing, which becomes 0 in a Short function,
            ' so callers see it the same as a country code of 0.
            If IsNothing(lngCountryCode) OrElse IsDBNull(lngCountryCode) Then
                Return Nothing
            Else
                Return CType(lngCountryCode, Short)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName, True)
        End Try
    End Function

#End Region

End Class
