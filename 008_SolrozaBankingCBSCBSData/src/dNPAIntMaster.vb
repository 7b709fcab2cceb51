' Provides data access for four NPA tables: NPAIntMaster, NPAParameter, NPAProvisionMaster and
' NPAReasion. Each class inherits DataCommon. Its GetRecord either builds a select for one key or
' runs a caller-supplied query through OpenDataTable, and the other lookups are built as custom
' queries passed through GetRecord. Saving goes through InsertUpdateRecord, which hands the
' caller's DataTable to UpdateDataTable. Errors are wrapped by LANVOVEXError with the method and
' module names and rethrown; the one exception is dNPAProvisionMaster.GetAutoNo, which returns 0
' instead.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports System.Math
Public Class dNPAIntMaster
    Inherits DataCommon


#Region " Constants "


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNPAIntMaster"
    Protected Const TableName As String = "NPAIntMaster"


#End Region

#Region "Functions"

    ''' <summary>
    ''' When sQuery is supplied it is run as-is and PrimKey is ignored, so callers can pass any
    ''' value for the key.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSql As String

            If IsNothing(sQuery) Then
                strSql = "Select " & dbHelper.GetFieldNames(TableName) & " from NPAIntMaster where auto = " & PrimKey
            Else
                strSql = sQuery
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' New rows get their auto key here, before saving, so inserted rows reach UpdateDataTable with
    ''' a key already set.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            'Auto no was not generated for cash txn
            ' and also was not updated.
            Dim nextAutoNo As Double
            nextAutoNo = Me.GetNextAutoNo(TableName)

            ' Only rows in the Added state are numbered, in table order, and modified rows keep
            ' their key. For example, if GetNextAutoNo gives 50 and there are three new rows, they
            ' get 50, 51 and 52.
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("auto") = nextAutoNo
                    nextAutoNo = nextAutoNo + 1
                End If
            Next

            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the account's rows that still have a positive netamount, with the earliest applydate
    ''' first.
    ''' </summary>
    Public Function GetNPAIntReceiveOnMaster(ByRef AcNo As Double) As DataTable
        Try
            Dim strSql As String

            strSql = "select " & dbHelper.GetFieldNames(TableName) & " from NPAIntMaster where netamount  > 0 and acno =" & AcNo & _
                    "  order by applydate"
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPAIntReceiveOnMaster", gModuleName, True)
        End Try
    End Function
#End Region


End Class

Public Class dNPAParameter
    Inherits DataCommon
#Region " Constants "

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNPAParameter"
    Protected Const TableName As String = "NPAParameter"


#End Region


#Region "Functions"

    ''' <summary>
    ''' A nonzero PrimKey takes precedence over NpCode. Both branches keep only rows whose STATUS is
    ''' 1, and COALESCE treats a null status as 0, so such rows are excluded. If both keys are 0,
    ''' the query looks for code = 0.
    ''' </summary>
    Public Function GetRecord(Optional ByRef PrimKey As Short = 0, Optional ByRef NpCode As Short = 0, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSql As String

            If IsNothing(sQuery) Then
                If PrimKey <> 0 Then
                    strSql = "Select " & dbHelper.GetFieldNames(TableName) & " from NPAParameter where COALESCE(STATUS,0) =1 AND auto  = " & PrimKey
                Else
                    strSql = "Select " & dbHelper.GetFieldNames(TableName) & " from NPAParameter where COALESCE(STATUS,0) =1 AND code  = " & NpCode
                End If

            Else
                strSql = sQuery
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The query is passed as sQuery and used verbatim, so GetRecord adds no status filter of its
    ''' own; the status = 1 condition must be written here.
    ''' </summary>
    Public Function GetNpaTypeList() As DataTable
        Try
            Dim strSql As String

            strSql = "select auto,code ,classification,operator from NPAParameter where  status = 1 order by code "
            Return Me.GetRecord(, , strSql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNpaTypeList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The next code is the highest code among active rows plus one, so inactive rows do not block
    ''' reuse of their codes. For example, a max of 7 gives 8, and no active rows gives a null max
    ''' and so returns 1.
    ''' </summary>
    Public Function GetNewCode() As Short
        Dim rsTemp As DataTable
        Dim strSql As String

        Try

            strSql = "Select max(Code) as maxCode from NPAParameter where status =1"

            ' The key 1 is ignored because sQuery is given.
            rsTemp = Me.GetRecord(1, sQuery:=strSql)
            ' An aggregate query without GROUP BY returns one row, so in practice the result comes
            ' from the other branch.
            If rsTemp.Rows.Count <= 0 Then
                GetNewCode = 0
            Else
                GetNewCode = IIf(IsDBNull(rsTemp.Rows(0)("MaxCode")), 0, rsTemp.Rows(0)("MaxCode")) + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewCode", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Unlike GetNewCode, the max is taken over all rows regardless of status, so the result is 1
    ''' for an empty table and otherwise one more than the highest auto.
    ''' </summary>
    Public Function getNextAuto() As Integer
        Dim rsTemp As DataTable
        Dim strsql As String
        Try
            strsql = "select max(auto) as Maxno from NPAParameter "
            rsTemp = GetRecord(1, sQuery:=strsql)

            If rsTemp.Rows.Count > 0 Then

                getNextAuto = IIf(IsDBNull(rsTemp.Rows(0)("maxno")), 0, rsTemp.Rows(0)("maxno")) + 1
            Else
                getNextAuto = 0


            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", gModuleName, True)
        End Try
    End Function
#End Region


End Class

Public Class dNPAProvisionMaster
    Inherits DataCommon
#Region " Constants "


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNPAProvisionMaster"
    Protected Const TableName As String = "NPAProvisionMaster"


#End Region

#Region "Functions"

    Public Function GetRecord(ByRef PrimKey As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSql As String

            If IsNothing(sQuery) Then
                strSql = "Select " & dbHelper.GetFieldNames(TableName) & " from NPAProvisionMaster where auto = " & PrimKey
            Else
                strSql = sQuery
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the auto key of the provision row for one account, calculation date and NPA nature.
    ''' The result is 0 when no row matches or when any error occurs, because the error is swallowed
    ''' here instead of rethrown.
    ''' </summary>
    Public Function GetAutoNo(ByRef WorkingDate As Date, ByRef AcNo As Double, ByRef ProNature As Short) As Integer
        Dim rsTemp As DataTable
        Dim str1 As String
        Try

            ' The date is written into the SQL text as a dd-MMM-yyyy literal.
            str1 = "select auto from NPAProvisionMaster where acno =" & AcNo & " and dateofcalculation ='" & Format(WorkingDate, "dd-MMM-yyyy") & "' and npaNature =" & ProNature

            ' str1 goes positionally into sQuery, so the key 1 is ignored.
            rsTemp = Me.GetRecord(1, str1)
            If rsTemp.Rows.Count > 0 Then
                GetAutoNo = IIf(IsDBNull(rsTemp.Rows(0)("auto")), 0, rsTemp.Rows(0)("auto"))
            Else
                GetAutoNo = 0
            End If
        Catch ex As Exception
            GetAutoNo = 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the auto of the account's most recent provision for the given nature, ordered by
    ''' dateofcalculation, or 0 if there is none.
    ''' </summary>
    Public Function getPrevProvisionAuto(ByRef AcNo As Double, ByRef NpaNature As Short) As Integer
        Dim rsTemp As DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                rsTemp = GetRecord(1, "select top 1 " & dbHelper.GetFieldNames(TableName) & " from NPAProvisionMaster where acno =" & AcNo & " and npanature =" & NpaNature & " order by dateofcalculation desc ")
            Else
                ' In Oracle, ROWNUM is assigned before ORDER BY at the same query level, so the
                ' ordering happens in the inner query and RowNum<2 then keeps only the latest row.
                rsTemp = GetRecord(1, "select * from (select " & dbHelper.GetFieldNames(TableName) & " from NPAProvisionMaster where acno =" & AcNo & " and npanature =" & NpaNature & " order by dateofcalculation desc) where RowNum<2 ")
            End If
            If rsTemp.Rows.Count > 0 Then

                getPrevProvisionAuto = IIf(IsDBNull(rsTemp.Rows(0)("auto")), 0, rsTemp.Rows(0)("auto"))
            Else
                getPrevProvisionAuto = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getPrevProvisionAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as dNPAParameter.getNextAuto: max over all rows plus one, and 1 for an empty
    ''' table.
    ''' </summary>
    Public Function getNextAuto() As Integer
        Dim rsTemp As DataTable
        Dim strsql As String
        Try
            strsql = "select max(auto) as Maxno from NPAProvisionMaster "
            rsTemp = GetRecord(1, strsql)

            If rsTemp.Rows.Count > 0 Then

                getNextAuto = IIf(IsDBNull(rsTemp.Rows(0)("maxno")), 0, rsTemp.Rows(0)("maxno")) + 1
            Else
                getNextAuto = 0


            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", gModuleName, True)
        End Try
    End Function

#End Region


End Class

Public Class dNPAReasion
    Inherits DataCommon
#Region " Constants "


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNPAReasion"
    Protected Const TableName As String = "NPAReasion"


#End Region

#Region "Functions"

    ''' <summary>
    ''' This table is keyed by code rather than auto.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSql As String

            If IsNothing(sQuery) Then
                strSql = "Select " & dbHelper.GetFieldNames(TableName) & " from NPAReasion where code = " & PrimKey
            Else
                strSql = sQuery
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' No key is assigned here, so new rows must already carry their code.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region


End Class
