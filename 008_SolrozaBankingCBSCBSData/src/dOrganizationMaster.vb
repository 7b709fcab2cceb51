' Reads, lists and saves OrganizationMaster rows and finds the organization that a department
' belongs to. New rows get consecutive codes starting from GetNextCodeNo for this table, which
' GetNextOrgCode also returns on its own. GetOrganizationFromDepartment goes through
' DepartmentMaster's OrgCode and returns the code, the description or both, depending on the
' requested enum value.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums

Public Class dOrganizationMaster
    Inherits DataCommon

    Private Const TableName As String = "OrganizationMaster"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOrganizationMaster"

    Public Function GetRecord(ByVal Code As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try

            ' sQuery is ByVal here, so the built query stays local; a non-blank value is run as
            ' given and Code is ignored.
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from OrganizationMaster where code = " & Code
            End If

            Return OpenDataTable(sQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

	Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

		Dim pNextCode As Long
		Try
			' The next code is read once; added rows then take it and the following values in row
			' order, so a start of 12 gives 12 and 13 for two added rows, while other rows keep
			' their codes.
			pNextCode = Me.GetNextCodeNo(TableName)

			Dim dr As DataRow
			For Each dr In dt.Rows
				If dr.RowState = DataRowState.Added Then
					dr("Code") = pNextCode
					pNextCode = pNextCode + 1
				End If
			Next

			Return UpdateDataTable(dt)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function
    Public Function GetNextOrgCode() As Integer
        Try
            Return GetNextCodeNo(TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextOrgCode", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim pTable As DataTable
            Dim lQuery As String
            lQuery = "select " & dbHelper.GetFieldNames(TableName) & " from OrganizationMaster"
            pTable = OpenDataTable(lQuery, TableName)
            Return pTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetOrganizationFromDepartment(ByVal Type As EnumClass.Organization, ByVal DeptCode As Long) As String
        Try
            Dim sQuery As String
            ' Null Code and Descr are replaced in SQL by 0 and an empty string before they reach
            ' ToString.
            sQuery = "SElect  " & GetIsNullForSQL() & "(Code,0) as Code ," & GetIsNullForSQL() & "(Descr,'') as Descr from OrganizationMaster " & _
                     " where Code in (select OrgCode " & _
                     "From DepartmentMaster where code = " & DeptCode & " )"

            Dim pTable As New DataTable
            pTable = OpenDataTable(sQuery)
            ' No matching department or organization gives an empty string; with several matches
            ' only the first row is used.
            If pTable.Rows.Count <> 0 Then
                If Type = EnumClass.Organization.Code Then
                    Return pTable.Rows(0).Item("Code").ToString()
                ElseIf Type = EnumClass.Organization.Description Then
                    Return pTable.Rows(0).Item("Descr").ToString()
                Else
                    ' Any other enum value returns code and description joined by '|', for example
                    ' "3|Head Office".
                    Return pTable.Rows(0).Item("Code").ToString() + "|" + pTable.Rows(0).Item("Descr").ToString
                End If
            Else
                Return ""
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOrganizationFromDepartment", gModuleName)
        End Try
    End Function
End Class
