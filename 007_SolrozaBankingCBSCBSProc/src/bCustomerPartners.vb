' Passes customer partner requests straight to dCustomerPartner and rethrows any error through
' LANVOVEXError with the method and class name. GetList uses the branch overload only when
' lgBranchCode is supplied. GetRecord keeps the table it gets in rsMain as well as returning it,
' and InsertUpdateRecord hands the caller's table to the data layer unchanged.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Public Class bCustomerPartners
    Inherits BusinessCommon
    Private rsMain As DataTable
    Public Function GetList(ByVal lgCustNo As Int32, Optional ByRef lgBranchCode As Object = Nothing) As DataTable
        Dim dPartners As dCustomerPartner
        Try
            dPartners = New dCustomerPartner
            If IsNothing(lgBranchCode) Then
                Return (dPartners.GetList(lgCustNo))
            Else
                Return (dPartners.GetList(lgCustNo, lgBranchCode))
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetList", "bCustomerPartners"))
        Finally
            dPartners = Nothing
        End Try
    End Function

    Public Function GetRecord(ByVal AutoNo As Integer) As DataTable
        Dim dPartners As dCustomerPartner
        Try
            dPartners = New dCustomerPartner
            ' The same table object is stored and returned, so changes the caller makes to it are
            ' also seen through rsMain.
            rsMain = dPartners.GetRecord(AutoNo)
            Return rsMain
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", "bCustomerPartners"))
        Finally
            dPartners = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim dPartners As New dCustomerPartner
        Try
            Return dPartners.InsertUpdateRecord(dt)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", "bCustomerPartners"))
        Finally
            dPartners = Nothing
        End Try
    End Function
End Class
