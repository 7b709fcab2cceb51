' Reads, lists and saves insurance type rows, each scoped by a company code. InsertUpdateRecord
' gets one starting code from the shared helper and numbers every added row consecutively from it.
' The shared update routine then saves the table. GetRecord and GetList build their queries by
' string concatenation, and errors are rethrown wrapped by LANVOVEXError with the method and
' module name.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dInsuranceType
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInsuranceType"
    Protected Const TableName As String = "InsuranceType"

    ''' <summary>
    ''' Fetches one type by code and company; if sQuery is given, that text is run as is instead.
    ''' </summary>
    Public Function GetRecord(ByVal intCode As Integer, ByVal intCompanyCode As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Dim ds As DataTable
        Dim sFullQuery As String

        Try
            If IsNothing(sQuery) = True Then
                sFullQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & intCode & " and CompCode=" & intCompanyCode
            Else
                sFullQuery = CStr(sQuery)
            End If
            ds = OpenDataTable(sFullQuery, TableName, True)
            Return (ds)
        Catch ex As System.Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dblNextCodeNo As Double
        Dim i As DataRow

        Try
            ' The starting code is fetched once per call, even when no row was added. With a
            ' starting value of 7 and three added rows, those rows get 7, 8 and 9, while modified
            ' rows keep their codes.
            dblNextCodeNo = GetNextCodeNo(TableName)
            For Each i In rs.Rows
                If i.RowState = DataRowState.Added Then
                    i.Item("Code") = dblNextCodeNo
                    dblNextCodeNo = dblNextCodeNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
            Exit Function
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetList(ByVal intCompanyCode As Integer, ByVal intListOpt As myListOptions) As DataTable
        Try
            Dim strQuery As String

            ' The Oracle and SQL Server branches build the same text. Any other database type
            ' returns Nothing instead of a table, so callers must handle that case.
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' welranixCodes returns only codes in code order. Every other option returns
                ' trimmed Code and Name sorted by name.
                If intListOpt = myListOptions.welranixCodes Then
                    strQuery = "select Code from InsuranceType where compCode= " & intCompanyCode & "  order by code"
                    Return (OpenDataTable(strQuery, TableName, True))
                Else
                    strQuery = "select ltrim(rtrim(Code)) as Code, ltrim(rtrim(Name)) as Name from  InsuranceType where compCode= " & intCompanyCode & "  order by  name"
                    Return (OpenDataTable(strQuery, TableName, True))
                End If
            ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                If intListOpt = myListOptions.welranixCodes Then
                    strQuery = "select Code from InsuranceType where compCode= " & intCompanyCode & "  order by code"
                    Return (OpenDataTable(strQuery, TableName, True))
                Else
                    strQuery = "select ltrim(rtrim(Code)) as Code, ltrim(rtrim(Name)) as Name from  InsuranceType where compCode= " & intCompanyCode & "  order by  name"
                    Return (OpenDataTable(strQuery, TableName, True))
                End If
            Else
                Return Nothing
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function


    Public Sub New()
        MyBase.New()
    End Sub
End Class
