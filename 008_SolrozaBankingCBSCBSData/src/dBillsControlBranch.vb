' Reads and saves BillsControlBranch rows, keyed by branch code and the BillsControl Code, and
' keeps a per-branch running number for each bill type in lastrunningno.
' GetRecForBaseAndCallingCode first resolves a BaseType and CallingCode to a Code in BillsControl,
' then loads the branch row for that Code. SetNextOCCOBCNumber combines GetRecord and
' GetNextOCCOBCNumber, computing max(lastrunningno) + 1 and writing it back. fGetOCCOBCNumber only
' computes that value.
Imports System.Data
Imports System.Transactions
Imports System.data.oracleClient
Imports Solroza.Banking.CBS.Enums

Public Class dBillsControlBranch
    Inherits DataCommon

    Private Const TableName As String = "BillsControlBranch"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBillsControlBranch"
    ''' <summary>
    ''' This is the table GetRecForBaseAndCallingCode reads to turn a BaseType and CallingCode into
    ''' a Code.
    ''' </summary>
    Private Const vcBillsCtrlTable As String = "BillsControl"

    ''' <summary>
    ''' Loads the row for one branch and bill Code. A blank ByRef sQuery comes back holding the
    ''' generated SQL, and a non-blank one is run as given.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillsType As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName) & " where branchcode = " & pBranchCode & " and code = " & pBillsType
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecForBaseAndCallingCode(ByVal pBaseType As Int16, _
                    ByVal pCallingCode As String, ByVal pBranchCode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Dim dtBase As New DataTable
        Try
            ''Get code based on BaseType and CallingCode 
            Dim vcStrQuery As String = GetSelectQuery(vcBillsCtrlTable) & " where BaseType = " & pBaseType & " and UPPER(CallingCode) = '" & pCallingCode.ToUpper.Replace("'", "''") & "'"
            dtBase = OpenDataTable(vcStrQuery, TableName, True)
            ' Returns Nothing, not an empty table, when no BillsControl row matches or its first
            ' column is NULL, so callers must check for Nothing. This check runs before any
            ' supplied sQuery is used.
            If dtBase.Rows.Count = 0 Then
                Return Nothing
            End If
            If dtBase.Rows(0).IsNull(0) = True Then
                Return Nothing
            End If
            ' The first column of the first matching row is taken as the bill Code for the branch
            ' lookup.
            Dim vcCode As Object = dtBase.Rows(0)(0)

            If sQuery.Trim = "" Then
                vcStrQuery = GetSelectQuery(TableName) & " where BranchCode = " & pBranchCode & " and Code = " & vcCode
            Else
                vcStrQuery = sQuery
            End If
            Return OpenDataTable(vcStrQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForBaseAndCallingCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the next running number without storing it, so two calls in a row give the same
    ''' value.
    ''' </summary>
    Public Function fGetOCCOBCNumber(ByVal pBranchCode As Int32, ByVal pBillsType As Int32) As Integer
        Try
            Return GetNextOCCOBCNumber(TableName, pBranchCode, pBillsType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetOCCOBCNumber", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reserves the next running number: for a branch whose highest lastrunningno is 41, it writes
    ''' 42 into lastrunningno, saves the row and returns 42. It returns 0 when the save reports
    ''' failure. It also returns 0 when no branch row exists, because the function then ends without
    ''' a Return.
    ''' </summary>
    Public Function SetNextOCCOBCNumber(ByRef pBranchCode As Int32, ByRef pBillsType As Int32) As Integer
        Dim dt As New DataTable
        Dim vcNextNo As Int32
        Dim vcQuery As String
        Try
            vcQuery = GetSelectQuery(TableName) & " where branchcode = " & _
                                "'" & pBranchCode & "'" & " And   code = " & pBillsType
            dt = GetRecord(pBranchCode, pBillsType)
            vcNextNo = GetNextOCCOBCNumber(TableName, pBranchCode, pBillsType)
            If dt.Rows.Count <> 0 Then
                dt.Rows(0)("lastrunningno") = vcNextNo
                If UpdateDataTable(dt) Then
                    Return vcNextNo
                Else
                    Return 0
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetNextOCCOBCNumber", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Computes max(lastrunningno) + 1 over the rows of pTableName for the branch and bill Code. It
    ''' returns 1 when MAX is NULL, which covers both no matching row and a NULL lastrunningno. An
    ''' aggregate without group by always yields one row, so Rows(0) exists.
    ''' </summary>
    Public Function GetNextOCCOBCNumber(ByRef pTableName As String, ByRef pBranchCode As Int32, ByRef pBillsType As Int32) As Integer
        Dim dtTemp As New DataTable
        Dim vcStrQuery As String
        Try
            vcStrQuery = " Select max(lastrunningno) as NewValue from " & pTableName & " where branchcode = " & _
                                "'" & pBranchCode & "'" & " And   code = " & pBillsType
            dtTemp = OpenDataTable(vcStrQuery, TableName, True)
            If dtTemp.Rows(0).IsNull(0) = True Then
                Return 1
            Else
                Return dtTemp.Rows(0)("NewValue") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextOCCOBCNumber", gModuleName, True)
        End Try
    End Function
End Class
