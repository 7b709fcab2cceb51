' Reads and saves rows of the DailyDepositControl table through the DataCommon base class. The
' query methods either build a select with a status filter chosen from a GetRecordConditionEnum
' value, or run caller-supplied SQL instead, and pass the text to OpenDataTable. Saving goes
' through UpdateDataTable, and one scalar query reads a single flag. Every failure is rethrown
' after being wrapped by LANVOVEXError with the method name and gModuleName.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports System.Text

Public Class dDailyDepositControl
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region "Declaration"
    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDailyDepositControl"
    ''' <summary>
    ''' Used both for the base select text and as the table name given to OpenDataTable.
    ''' </summary>
    Protected Const TableName As String = "DailyDepositControl"
#End Region

#Region "Constructor"
    Public Sub New()
  
    End Sub
#End Region

    ''' <summary>
    ''' When sQuery is non-blank, it is appended alone, without the base select, so it must be a
    ''' complete statement. A condition other than the three handled leaves strCon empty, which
    ''' means no filter and every row.
    ''' </summary>
    Function GetRecord(ByVal GetCondition As EnumClass.GetRecordConditionEnum, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SQLstr As New Text.StringBuilder
        Dim strCon As String = ""
        Try
            If sQuery.Trim = "" Then
                SQLstr.Append(dbHelper.GetSelectQuery(TableName) & " ")
                If GetCondition = EnumClass.GetRecordConditionEnum.Only_Authorised Then
                    ' Wrapping status in the database's null-replacement function turns a null
                    ' into 0, so only rows with status 1 pass.
                    strCon = " where " & GetIsNullForSQL() & "(status,0) = 1  "
                ElseIf GetCondition = EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                    strCon = " where (status is null  or status  = 0) "
                ElseIf GetCondition = EnumClass.GetRecordConditionEnum.All_Records Then
                    ' Even "all records" drops rows whose status is anything other than null, 0 or
                    ' 1.
                    strCon = " where ( status is null  or status = 1 or status = 0) "
                End If
                SQLstr.Append(strCon)
            Else
                SQLstr.Append(sQuery)
            End If


            ' A dt supplied by the caller is handed through to OpenDataTable together with the
            ' table name.
            GetRecord = OpenDataTable(SQLstr.ToString, dt, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Function GetRecordByCurrencyCode(ByVal pCurrencyCode As String, ByVal GetCondition As EnumClass.GetRecordConditionEnum, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SQLstr As New Text.StringBuilder
        Dim strCon As String = ""
        Try
            If sQuery.Trim = "" Then
               ' Both sides are uppercased so the match ignores case, and each single quote is
               ' doubled so the value stays inside the literal: O'X becomes 'O''X'.
               SQLstr.Append(dbHelper.GetSelectQuery(TableName) & " Where UPPER(CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
                ' Here the authorised filter tests status = 1 directly, so a null status is
                ' excluded because the comparison is not true.
                If GetCondition = EnumClass.GetRecordConditionEnum.Only_Authorised Then
                    strCon = " and status = 1  "
                ElseIf GetCondition = EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                    strCon = " and (status is null  or status  = 0) "
                ElseIf GetCondition = EnumClass.GetRecordConditionEnum.All_Records Then
                    strCon = " and ( status is null  or status = 1 or status = 0) "
                End If
                SQLstr.Append(strCon)
            Else
                SQLstr.Append(sQuery)
            End If


            GetRecordByCurrencyCode = OpenDataTable(SQLstr.ToString, dt, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCurrencyCode", gModuleName, True)
        End Try
    End Function
 
    Function GetRecordByAccountType(ByVal pAcType As Short, ByVal GetCondition As EnumClass.GetRecordConditionEnum, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SQLstr As New Text.StringBuilder
        Dim strCon As String = ""
        Try
            ' Unlike the other lookups, sQuery is not trimmed, so a Nothing or empty string builds
            ' the query but whitespace is treated as caller SQL.
            If IsNothing(sQuery) Or sQuery = "" Then
                ' The Short is concatenated as a number, so 3 yields "Where Actype = 3".
                SQLstr.Append(dbHelper.GetSelectQuery(TableName) & " Where Actype = " & pAcType)
                If GetCondition = EnumClass.GetRecordConditionEnum.Only_Authorised Then
                    strCon = " and status = 1  "
                ElseIf GetCondition = EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                    strCon = " and (status is null  or status  = 0) "
                ElseIf GetCondition = EnumClass.GetRecordConditionEnum.All_Records Then
                    strCon = " and ( status is null  or status = 1 or status = 0) "
                End If
                SQLstr = SQLstr.Append(strCon)
            Else
                SQLstr.Append(sQuery)
            End If

            GetRecordByAccountType = OpenDataTable(SQLstr.ToString, dt, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAccountType", gModuleName, True)
        End Try
    End Function

    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Returns whatever UpdateDataTable reports for the rows in dt.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As Data.DataTable
        Dim List As New Data.DataTable
        Try
            Dim selectList As String = "PLCommissionAc,PenaltyOnPremCl,PremPtyRecPLAc,PremPtyStChg ,Operator,Supervisor "
            ' Needs both IsAuthorised = 1 and status 1, and returns only the fixed column list.
            Dim sqlstr As String = " Select " & selectList & " from DailyDepositControl where IsAuthorised =1 and ( status = 1 ) "
            List = OpenDataTable(sqlstr, List, TableName, True)
            GetList = List
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetUnAuthorisedList() As Data.DataTable
        Dim List As New Data.DataTable
        Try
            Dim selectList As String = "PLCommissionAc,PenaltyOnPremCl,PremPtyRecPLAc,PremPtyStChg,Operator,Supervisor "
            ' Also requires IsAuthorised = 1, so only status separates this list from GetList.
            Dim sqlstr As String = " Select " & selectList & " from DailyDepositControl where IsAuthorised =1 and ( status is null or status = 0 ) "
            List = OpenDataTable(sqlstr, List, TableName, True)
            GetUnAuthorisedList = List
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    Public Function PrematurePaymentWithPenalReq() As Int16
        Try
            Try
                ' There is no where clause, so the flag comes from whichever single value
                ' ExecuteScalar yields for the table.
                Dim INT32 As Object = Me.ExecuteScalar("select " & GetIsNullForSQL() & "(PremWithWithPenal,0) from DailyDepositControl", True)

                ' No row (Nothing) and a null value are both reported as 0.
                If IsNothing(INT32) OrElse IsDBNull(INT32) Then
                    Return 0
                Else
                    ' CShort fails for values outside the Int16 range, and that failure is wrapped
                    ' by the inner catch.
                    Return CShort(INT32)
                End If


            Catch ex As Exception
                Throw LANVOVEXError(ex, "PrematurePaymentWithPenalReq", gModuleName, True)
            Finally
            End Try
        Catch ex As Exception
            ' Rethrows the already wrapped exception unchanged.
            Throw
        End Try

    End Function

End Class
