' Reads and saves TRNGOVERNMENT rows keyed by Auto, TrnDate and BranchCode, and numbers challans
' per account, date and branch as the highest existing ChallanNo plus one.
Imports System.Data

Public Class dTrnGovernment
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnGovernment"
    Protected Const TableName As String = "TRNGOVERNMENT"

#Region "GetRecord"
    ''' <summary>
    ''' A blank or whitespace-only sQuery is replaced by the key query and handed back through
    ''' ByRef; other text is run as given.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TRNGOVERNMENT " & _
                "Where Auto=" & pAutoNo & " And TrnDate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' And BranchCode=" & pBranchCode
            Else
                sQuery = sQuery
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "InsertUpdateRecord"
    ''' <summary>
    ''' Saves the table as it stands; no key or number is assigned here, so rows must arrive
    ''' complete.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "GetNextChallanNo"
    ''' <summary>
    ''' With no challan for that account, date and branch, MAX is null, so is NULL+1, and the result
    ''' is 1; existing challans 3 and 7 give 8.
    ''' </summary>
    Public Function GetNextChallanNo(ByVal pAcno As Double, ByVal pTrnDate As Object, ByVal pBranchId As Integer) As Integer
        Try
            Dim sCriteria As String = ""
            sCriteria = "Select MAX(ChallanNo)+ 1 as NewValue From TRNGOVERNMENT Where Acno=" & pAcno & " And TrnDate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' And BranchCode=" & pBranchId
            Dim rsOpen As DataTable = OpenDataTable(sCriteria, TableName, True)
            If rsOpen.Rows.Count <> 0 Then
                Return CInt(IIf(IsDBNull(rsOpen.Rows(0)(0)), 1, rsOpen.Rows(0)(0)))
            End If
            rsOpen = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextChallanNo", gModuleName, True)
        End Try
    End Function
#End Region


End Class
