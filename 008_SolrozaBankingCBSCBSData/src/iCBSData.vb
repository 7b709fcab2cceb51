Imports VB = Microsoft.VisualBasic

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dbHelper


''' <summary>
''' Reads and saves loan rebate parameters, remittance payorder accounts and account names.
''' </summary>
Public Class dLoanRebatParameter
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanRebatParameter"
    Const TableName As String = "LoanRebatePara"

    Public Function GetPayorderAC(ByVal RemitType As RemittanceParam) As DataTable
        Try
            Dim strSql As String = ""
            ' The type column is matched against the RemitType passed in.
            strSql = "select description,accountcode from RemitParameters where type=" & RemitType
            GetPayorderAC = OpenDataTable(strSql, "RemitParameters")
        Catch Ex As Exception
            ' Errors are wrapped with the method and module name before going up to the
            ' business layer.
            Throw LANVOVEXError(Ex, "GetPayorderAC", gModuleName) ' Raise Exception to business Layer
        End Try
    End Function

    Public Function GetList(Optional ByVal acType As Integer = 0) As DataTable
        Try
            Dim strSql As String
            strSql = "SELECT code,InstPaidDay, MinInst, CalculateOn, RebatePer, CalculateOnCloseAc, PayorderAc,RebatePLAcNo as RebatePLAcNo,RebateRecGLAcno FROM LoanRebatePara"
            ' The default acType of 0 filters on Code = 0; it does not return all rows.
            strSql = strSql & " where Code=" & acType
            GetList = OpenDataTable(strSql, TableName)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetList", gModuleName) ' Raise Exception to business Layer
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable, ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            ' Inserts, updates and deletes follow each row's RowState in the table passed in.
            Return UpdateDataTable(rs)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName) ' Raise Exception to business Layer
        End Try
    End Function
    Public Function GetOnlyAccName(ByVal dblAcNo As Double) As String
        Dim rs As New DataTable
        Try
            ' Only accounts with actype 2 and basetype 1 are looked up.
            Dim strSql As String = "select name from accounts where acno=" & dblAcNo & " And  actype = 2 and basetype=1"
            rs = OpenDataTable(strSql, "accounts")
            ' When no account matches, an empty string is returned rather than an error.
            If rs.Rows.Count <> 0 Then
                GetOnlyAccName = rs.Rows(0).Item("Name").ToString
            Else
                GetOnlyAccName = ""
            End If
        Catch Ex As Exception
            rs = Nothing
            Throw LANVOVEXError(Ex, "GetOnlyAcName", gModuleName)
        End Try
    End Function
End Class

''' <summary>
''' Reads, saves and deletes loan reference records and loan pre-closure parameters.
''' </summary>
Public Class dLoanReference
    Inherits DataCommon
    Const TableName As String = "LOANREFERENCE"
    'Declarations
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanReference"

    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal iAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        '=========================================================================
        ' Function    : GetRecord
        ' Description : This function will return the record based on the branch code and auto number
        ' Parameters  : Branch code, Auto number
        ' Returns     : Recordset containing the resultset.This will never be nothing
        ' Date: 19 Sep 2002

        '=========================================================================
        GetRecord = Nothing
        Try

            ' Both branch code and auto must match; an empty table means no such record.
            Dim csql As String = "select " & GetFieldNames(TableName) & " from LOANREFERENCE where branchcode=" & pBranchCode & " and auto = " & iAutoNo
            GetRecord = OpenDataTable(csql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)    ' Raise Exception to business Layer
        End Try
    End Function
    Public Function GetRecordAcno(ByVal pAcno As Double) As DataTable
        '=========================================================================
        ' Function    : GetRecordAcno
        ' Description : This function will return the record based on the Accno
        ' Parameters  : Acno
        ' Returns     : Recordset containing the resultset.This will never be nothing
        ' Date: 19 Sep 2002

        '=========================================================================
        GetRecordAcno = Nothing
        Try

            Dim csql As String = "select " & GetFieldNames(TableName) & " from LOANREFERENCE where Acno = " & pAcno & " "

            GetRecordAcno = OpenDataTable(csql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAcno", gModuleName)    ' Raise Exception to business Layer
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As System.Data.DataTable) As Boolean
        '=========================================================================
        ' Function    : InsertUpdateRecord
        ' Description : This function will update/insert DATA
        ' Parameters  : Updated RECORDEST
        ' Returns     : True or False
        ' Date: 19 Sep 2002
        '=========================================================================
        InsertUpdateRecord = False
        Try
            Dim ilen As Long
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    ' Auto is fetched once, at the first Added row, and later Added rows count
                    ' up from it. If GetNextAutoNo returns 41, three new rows get 41, 42 and
                    ' 43. Rows that are not Added keep their Auto.
                    If ilen = 0 Then
                        ilen = GetNextAutoNo(TableName, "Auto")
                    End If

                    ' This must happen before UpdateDataTable so that inserted rows carry
                    ' their Auto value.
                    row("Auto") = ilen
                    ilen = ilen + 1

                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)    ' Raise Exception to business Layer
        End Try
    End Function

    Public Function GetList(ByVal AcnoID As Double) As DataTable
        '=========================================================================
        ' Function    : GetList
        ' Description : This function returns the Ac wise list of Recordset containing the All the Records of LOANREFERENCE
        ' Parameters  : Acno
        ' Returns     : Recordset
        ' Date: 28 Aug 2002


        '=========================================================================
        GetList = Nothing

        Try
            ' Rows with Status 9 are left out. A null Status counts as 0, so those rows are
            ' still listed. Rows come back in Auto order, which is the order
            ' InsertUpdateRecord numbered them.
            Dim csql As String = "SELECT " & GetFieldNames(TableName) & " FROM LOANREFERENCE WHERE  Acno = " & AcnoID & "  and " & GetIsNullForSQL() & "(Status,0) <> 9 Order by Auto "
            GetList = OpenDataTable(csql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)    ' Raise Exception to business Layer
        End Try
    End Function

    Public Function RemoveContents(ByVal AcnoID As Double) As Boolean
        '=========================================================================
        ' Function    : RemoveContents
        ' Description : Remove the  contents from the table
        ' Parameters  : Auto number of the record
        ' Returns     : True or false
        ' Date        : 28 Aug 2002
        '=========================================================================

        Dim rs As New DataTable
        Try
            ' The value is matched against Auto, not Acno, so one reference record is removed,
            ' whatever the parameter name says.
            Dim csql As String = "delete from LOANREFERENCE where Auto = " & AcnoID & " "
            ExecuteQuery(csql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName) ' Raise Exception to business Layer
        End Try
    End Function

    Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        '=========================================================================
        ' Function    :  DeleteRecord
        ' Description : This function will delete the record
        ' Parameters  : Branch code, Auto number
        ' Returns     : True or False
        ' Date        : 06 Jan
        '=========================================================================

        Try
            ' Both branch code and auto must match; if no row matches, nothing is deleted and
            ' True is still returned.
            Dim csql As String = "delete from LOANREFERENCE where branchcode=" & pBranchCode & " and auto=" & lgAuto
            ExecuteQuery(csql)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)    ' Raise Exception to business Layer
        End Try
    End Function
    Function GetLoanPreCloserPara(ByVal acType As Integer, ByVal currencyCode As String, ByVal fromMonth As Integer) As DataTable
        Dim dtTable As DataTable
        Dim strQ As String = ""
        Try
            ' Single quotes in currencyCode are doubled so the value stays one SQL string
            ' literal.
            strQ = "select * from loanprecloserpara where actype=" & acType & " and currencycode='" & Replace(currencyCode, "'", "''") & "' "
            ' A fromMonth of zero or less adds no month filter, so every row for the type and
            ' currency comes back.
            If fromMonth > 0 Then
                strQ = strQ & " and frommonth=" & fromMonth
            End If
            dtTable = OpenDataTable(strQ)
            Return dtTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanPreCloserPara", gModuleName)
        End Try
    End Function
    Function InsertUpdateLoanPreCloserPara(ByVal dt As DataTable) As Boolean
        Try
            ' Unlike LoanReference, no auto numbers are assigned here; rows are saved as the
            ' table holds them.
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateLoanPreCloserPara", gModuleName)
        End Try
    End Function
    Function DeleteLoanPreCloserPara(ByVal acType As Integer, ByVal currencyCode As String) As Boolean
        Dim strQ As String = ""
        Try
            ' This removes every fromMonth row for the account type and currency, not just
            ' one.
            strQ = "delete from loanprecloserpara where actype="
            strQ = strQ & acType & " and currencycode='" & Replace(currencyCode, "'", "''") & "' "
            Return ExecuteQuery(strQ)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteLoanPreCloserPara", gModuleName)
        End Try
    End Function


End Class
