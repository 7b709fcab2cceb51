Imports System.Web
Imports System.Data
Imports Solroza.Banking.CBS.CBSData.basDBLib
Imports Solroza.Banking.CBS.Enums


Public Class dActionSubcode
    Inherits DataCommon

    Private Const TableName As String = "ActionSubcode"
    ''' <summary>
    ''' Passed to LANVOVEXError with each method name; keep both matching the class and method names
    ''' when renaming.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dActionSubcode"

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This method will get record from ActionSubcode table
    ''' </summary>
    ''' <param name="pActionCode"></param>
    ''' <param name="pActionSubCode"></param>
    ''' <param name="sQuery"></param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------
    Public Function GetRecord(ByRef pActionCode As Short, ByVal pActionSubCode As Short, Optional ByRef sQuery As String = "") As DataTable
        Dim dt As New DataTable
        Try

            ' A caller-supplied query runs as given and ignores both codes. A blank one is built
            ' here and passed back through the ByRef sQuery, so the caller sees the SQL that ran.
            If sQuery.Trim = "" Then
                sQuery = "Select * from ActionSubcode where Actioncode = " & pActionCode & " and subcode = " & pActionSubCode
            End If
            dt = OpenDataTable(sQuery, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This method will insert/update record into ActionSubcode table
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The whole table is handed on and its result returned unchanged.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This method will get all records from ActionSubcode table
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------
    Public Function GetList() As DataTable
        Try
            Dim str As String

            ' Rows come grouped by action code, in subcode order within each group.
            str = " Select * from ActionSubcode order by Actioncode,subcode "

            Return OpenDataTable(str, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)

        End Try
    End Function
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This method will get the next number for an action code from ActionSubcode table
    ''' </summary>
    ''' <param name="pCode"></param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------
    Public Function AutoNo(ByVal pCode As Short) As Integer
        Try
            Dim dt As New DataTable
            Dim sQuery As String

            ' Proposes the highest Code stored for this action code plus one, e.g. a highest Code
            ' of 7 gives 8.
            sQuery = "Select max(Code)+1 from ActionSubcode where actioncode = " & pCode
            dt = OpenDataTable(sQuery, TableName, True)
            ' Only the first column of the first row is read, and Val turns the result into a
            ' Double before CInt converts it.
            If IsDBNull(dt.Rows(0).Item(0)) Then Return 1
            Return CInt(Val(dt.Rows(0).Item(0)))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This method will get records of an action code from ActionSubcode table
    ''' </summary>
    ''' <param name="pActionCode"></param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------
    Public Function GetListByActionCode(ByVal pActionCode As Short) As DataTable
        Try

            Dim str As String
            ' No ORDER BY here, so unlike GetList the row order is not fixed by the query.
            str = " Select * from ActionSubcode  where Actioncode =" & pActionCode

            Return OpenDataTable(str, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByActionCode", gModuleName, True)

        End Try
    End Function
End Class
