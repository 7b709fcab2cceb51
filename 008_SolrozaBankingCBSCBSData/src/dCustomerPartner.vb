' Reads and saves partner rows of the partnerentry table for a customer, keyed by PartnerNo rather
' than Auto. GetList orders a customer's partners by PartnerNo, GetRecord reads one partner, and
' InsertUpdateRecord numbers new rows before saving the table.
Option Strict Off
Option Explicit On
Public Class dCustomerPartner
    Inherits DataCommon
    Private Const TableName As String = "partnerentry"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerPartner"


    Public Function GetList(ByVal lgCustNo As Integer, Optional ByRef lgBranchCode As String = "") As DataTable
        Try
            Dim sQuery As String = "select * from partnerentry Where CustomerNo = " & lgCustNo
            ' The branch filter is added only when Val of the text is above 0, so a blank or
            ' non-numeric code lists the customer's partners in all branches.
            If lgBranchCode.Trim <> "" AndAlso Val(lgBranchCode) > 0 Then
                sQuery = sQuery & " And BranchCode=" & Val(lgBranchCode)
            End If

            sQuery = sQuery & " Order By PartnerNo"
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetList", gModuleName, True)

        End Try
    End Function
    Public Function GetRecord(ByVal lgPartnerNo As Integer) As DataTable
        Dim pSQLString As String = ""
        Try
            pSQLString = "select * from partnerentry where PartnerNo=" & lgPartnerNo
            GetRecord = OpenDataTable(pSQLString, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetRecord", gModuleName, True)

        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' PartnerNo is passed as the column to number; added rows get consecutive values
            ' starting from this one, and other rows keep theirs.
            Dim lngNextAutoNo As Integer = GetNextAutoNo(dCustomerPartner.TableName, "PartnerNo")
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("PartnerNo") = lngNextAutoNo
                    lngNextAutoNo = lngNextAutoNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

End Class
