' Queries the Cities table together with its Regions, States, Country and District lookups, and
' saves city rows. Most reads build SQL by concatenation and pass it to OpenDataTable or
' ExecuteScalar. GetList switches to the City_GetList stored procedure when the database is not
' SQL Server. InsertUpdateRecord takes the first new Code from GetAutoNo and numbers further added
' rows upward from it.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports LANVOVEX = Solroza.Banking.CBS
Public Class dCities
    Inherits DataCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCities"
    Const TableName As String = "Cities"
    Public Function GetRecord(ByRef CitiesID As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim cmd As String
            ' With no sQuery the city is fetched by code. Otherwise sQuery is converted to a
            ' string and run as given, and CitiesID is ignored.
            If IsNothing(sQuery) Then
                cmd = GetSelectQuery(TableName) & " where code = " & CType(CitiesID, Integer)
            Else
                cmd = CStr(sQuery)
            End If
            Return OpenDataTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetSearchList(ByRef StateID As Short, ByRef CityID As Short, ByRef CityName As String) As DataTable
        Try
            ' Both joins are outer, so cities without a region or state still match the name
            ' filter. Single quotes in CityName are doubled, and an empty name gives '%%', which
            ' matches every non-null name.
            Dim qrystring As String = "SELECT States.Name AS StateName, Regions.Name AS RegionName, Cities.Code ," & _
                " Cities.Name AS CityName,  Cities.NodalBranchCode AS BranchCode," & _
                " Regions.Code AS RegionCode,States.Code AS StateCode  FROM Cities LEFT OUTER JOIN" & _
                " Regions ON Cities.Region = Regions.Code LEFT OUTER JOIN  States ON Cities.State = States.Code" & _
                " WHERE (UPPER(Cities.Name) LIKE '%" & CityName.ToUpper.Replace("'", "''") & "%')"
            ' Zero for StateID or CityID means no filter on that column. A nonzero StateID also
            ' drops cities whose state did not join, since States.Code is then NULL.
            If StateID <> 0 Then
                qrystring = qrystring + " AND States.Code=" & CType(StateID, Integer)
            End If
            If CityID <> 0 Then
                qrystring = qrystring + " AND Cities.Code=" & CType(CityID, Integer)
            End If
            Return OpenDataTable(qrystring, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSearchList", gModuleName)
        End Try

    End Function
    Public Function GetCityByState(ByRef StateID As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim cmd As String
            If IsNothing(sQuery) Then
                ' Returns every city whose State column equals StateID; a supplied sQuery replaces
                ' this lookup.
                cmd = GetSelectQuery(TableName) & " where State = " & CType(StateID, Integer)
            Else
                cmd = CStr(sQuery)
            End If
            Return OpenDataTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityByState", gModuleName)
        End Try
    End Function
    Public Function GetCityGridList(ByRef CityID As Short) As DataTable
        Dim qrystring As String
        Try
            ' Uses the same joins as GetSearchList but returns a single city, without the region
            ' and state codes.
            qrystring = "SELECT  States.Name as StateName, Regions.Name as RegionName, Cities.Code, Cities.Name as CityName, Cities.NodalBranchCode as BranchCode" & _
                " FROM  Cities LEFT OUTER JOIN Regions ON Cities.Region = Regions.Code LEFT OUTER JOIN States ON Cities.State = States.Code" & _
                " where  Cities.Code=" & CType(CityID, Integer)
            Return OpenDataTable(qrystring, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityGridList", gModuleName)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim nxt As Double
        Dim dr As DataRow
        Try
            ' GetAutoNo gives MAX(code)+1, and each Added row takes the next value. With a highest
            ' code of 57, two new cities get 58 and 59.
            nxt = GetAutoNo()
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = nxt
                    nxt = nxt + 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Dim strsql As String
        Try
            ' GetIsNullForSQL supplies the provider's null-replacement function, so an empty table
            ' yields 0+1 = 1 instead of NULL.
            strsql = " select " & GetIsNullForSQL() & "(max(code),0)+1 as code from Cities "
            Return CType(ExecuteScalar(strsql), Integer)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function
    Public Function GetList(ByRef intListOpt As Enums.EnumClass.myListOptions) As DataTable
        Dim cmd As String
        Dim DT As DataTable
        Try
            ' Only SQL Server builds its query inline. Oracle and every other database type call
            ' the City_GetList procedure, passing the list option as a TinyInt parameter.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                DT = RunSPReturnRS("City_GetList", New Object() {New Object() {"@Option", OleDb.OleDbType.TinyInt, 2, intListOpt}})
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' byCode returns codes only, in code order. Any other option returns the code with
                ' a trimmed name, sorted by name.
                If intListOpt = Enums.EnumClass.myListOptions.byCode Then 'sql
                    cmd = "select Code from Cities order by code"
                Else
                    cmd = "select Code, ltrim(rtrim(Name)) as Name from Cities order by name"
                End If
                DT = OpenDataTable(cmd, TableName)
            Else
                DT = RunSPReturnRS("City_GetList", New Object() {New Object() {"@Option", OleDb.OleDbType.TinyInt, 2, intListOpt}})
            End If
            Return DT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetCityListValues(ByVal pCityCode As Short) As DataTable
        Dim cmd As String
        Try
            ' District is a left join limited to English rows, so a city without a district keeps
            ' a null DistrictName. The comma joins to states and country drop cities that lack
            ' either. The SQL Server branch upper-cases the country LangId before comparing; the
            ' other branch compares it to 'En-Us' as stored.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then

                cmd = " select  c.code ,c.Name ,s.Name  as StateName,s.code as statecode , c.PinCode,c.StdCode,co.Descr as countryname, d.Descr as DistrictName, co.Code as CountryCode," & _
                      " co.NameLocal as CountryNameLocal, s.NameLocal as StateNameLocal, c.NameLocal as CityNameLocal " & _
                      " from cities c Left Outer Join District d on c.RefDistCode=d.code and UPPER(d.LangId) = 'EN-US', states s ,country co   where(c.state = s.code And s.countryCode = co.code and UPPER(co.LangId) = 'EN-US') "
            Else
                cmd = " select  c.code ,c.Name ,s.Name  as StateName,s.code as statecode , c.PinCode,c.StdCode,co.Descr as countryname, d.Descr as DistrictName, co.Code as CountryCode," & _
                      " co.NameLocal as CountryNameLocal, s.NameLocal as StateNameLocal, c.NameLocal as CityNameLocal " & _
                      " from cities c Left Outer Join District d on c.RefDistCode=d.code and UPPER(d.LangId) = 'EN-US', states s ,country co   where(c.state = s.code And s.countryCode = co.code and co.LangId  = 'En-Us' ) "
            End If
            ' A positive code limits the result to that city. Zero or a negative code returns all
            ' cities. Both are ordered by code.
            If pCityCode > 0 Then
                cmd = cmd + " and c.Code=" & pCityCode & " Order By c.Code "
            Else
                cmd = cmd + " Order By c.Code "
            End If
            Return OpenDataTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListValues", gModuleName)
        End Try
    End Function

    Public Function GetStateName(ByVal cityid As Integer) As String
        Dim h As Object
        Try
            h = ExecuteScalar("Select S.Name From Cities C inner join States S on S.Code=C.State and  C.code= " & cityid)
            ' No matching city, or a null state name, gives an empty string rather than Nothing.
            If Not IsNothing(h) AndAlso Not IsDBNull(h) Then
                Return CStr(h & "")
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStateName", gModuleName)
        Finally

        End Try
    End Function

    Public Function GetStateNameByCityName(ByVal cityName As String) As String
        Dim h As Object
        Try
            ' Matches the exact city name after doubling single quotes, and returns an empty
            ' string when nothing is found.
            h = ExecuteScalar("Select S.Name From Cities C inner join States S on S.Code=C.State and  C.Name= '" & Replace(cityName, "'", "''") & "'")
            If Not IsNothing(h) AndAlso Not IsDBNull(h) Then
                Return CStr(h & "")
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStateName", gModuleName)
        Finally

        End Try
    End Function
    Public Function GetCityListByNodalBranchList(ByVal pNodalBranch As Integer) As DataTable
        Dim strSQL As String
        Dim dt As New DataTable
        Try
            strSQL = "Select Code From Cities Where NodalBranchCode=" & pNodalBranch
            dt = OpenDataTable(strSQL, TableName)
            ' An empty result returns Nothing instead of an empty table, so callers must test for
            ' Nothing. Clearing dt in Finally does not affect the table already returned.
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListByNodalBranchList", gModuleName)
        Finally
            dt = Nothing
        End Try
    End Function

    Public Function GetCityListByOptions(ByVal pFromCityCode As Short, ByVal pToCityCode As Short) As DataTable
        Dim cmd As String
        Try
            cmd = "select code,name from Cities"
            ' Only a positive from-code filters. With a to-code of zero it selects that one city.
            ' With a positive to-code it selects the inclusive BETWEEN range, which is empty if
            ' from exceeds to. Any other combination returns every city.
            If pFromCityCode > 0 And pToCityCode = 0 Then
                cmd = cmd & " where code=" & pFromCityCode
            End If
            If pFromCityCode > 0 And pToCityCode > 0 Then
                cmd = cmd & " where code between " & pFromCityCode & " and " & pToCityCode
            End If
            Return OpenDataTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListByOptions", gModuleName)
        End Try
    End Function

    Public Function GetCityListByZone(ByRef pZoneId As Short) As DataTable
        Dim strsql As String
        Try
            ' Zero returns all cities. Any other zone joins through Regions, so cities without a
            ' matching region are left out.
            If pZoneId = 0 Then
                strsql = "SELECT c.Code,c.Name from Cities c"
            Else

                strsql = "SELECT c.Code,c.Name from Cities c, Regions r where c.Region=r.code and r.Zone=" & pZoneId
            End If

            Return OpenDataTable(strsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListByZone", gModuleName)
        End Try
    End Function
End Class
