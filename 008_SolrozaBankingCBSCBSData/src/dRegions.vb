' Reads and saves region rows from the Regions table and lists regions for selection, along with
' the English relations flagged as usable for a minor. GetRecord and GetRelation build their
' SELECT lists from dbHelper field names. GetList calls a stored procedure on SQL Server and
' inline SQL on Oracle. New regions get their Code from GetNextCodeNo before UpdateDataTable
' writes them.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dRegions : Inherits DataCommon

  Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRegions"
  Private Const TableName As String = "Regions"

  Public Function GetRecord(ByRef RegionID As Int16, _
                            Optional ByRef sQuery As Object = Nothing) As DataTable
    'Purpose: Opens a recordset and returns it
    Dim sSQl As String
    Try

      ' A caller-supplied sQuery replaces the built query entirely, and RegionID is then ignored.
      If IsNothing(sQuery) Then
        sSQl = "Select " & dbHelper.GetFieldNames(TableName) & " from Regions where code = " & RegionID
      Else
        sSQl = sQuery
      End If
      GetRecord = Me.OpenDataTable(sSQl, TableName)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
    End Try
  End Function

  Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
    'this will insert or update a record
    Try
      Dim i As Int16
      For i = 0 To rs.Rows.Count - 1
        ' Only added rows get a new Code, and each added row asks GetNextCodeNo separately.
        ' Modified rows keep the Code they have.
        If rs.Rows(i).RowState = DataRowState.Added Then
          rs.Rows(i).Item("Code") = Me.GetNextCodeNo(TableName)
        End If
      Next
      InsertUpdateRecord = Me.UpdateDataTable(rs)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
    End Try
  End Function


  Public Function GetList(ByRef intListOpt As EnumClass.myListOptions) As DataTable
    Dim rsTemp As New DataTable
    Dim sSQl As String
    Try
      ' For any database type other than SQL Server or Oracle, no query runs and the empty
      ' DataTable made above is returned.
      If Me.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
        rsTemp = RunSPReturnRS("Region_GetList", _
           New Object() {New Object() {"@Option", System.Data.DbType.Int16, 2, intListOpt}})
      ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
        ' The integer list returns codes only, ordered by code. Any other option returns code and
        ' trimmed name, ordered by name.
        If intListOpt = EnumClass.myListOptions.mIntegerList Then
          sSQl = "select Code from Regions order by code"
        Else
          sSQl = "select Code, ltrim(rtrim(Name)) as Name from Regions order by name"
        End If
        rsTemp = Me.OpenDataTable(sSQl, TableName)
      End If
      GetList = rsTemp
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetList", gModuleName, True)
    End Try
  End Function
  Public Function GetRelation() As DataTable
    Dim sSQl As String
    Try

      sSQl = " select " & dbHelper.GetFieldNames("relation") & _
              " from relation " & _
              " where relationwithminor = 1 and UPPER(langid) = 'EN-US'  "
      GetRelation = Me.OpenDataTable(sSQl, TableName)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
    End Try
  End Function
End Class
