' GetParaList runs whatever SQL text the caller passes, names the result table ControlPara, and
' rethrows failures through LANVOVEXError. strErr only stores and returns a string held in the
' private strError field.
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Public Class dControlPara
    Inherits DataCommon

    Private Const TableName As String = "ControlPara"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dControlPara"
    Private strError As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property strErr() As String
        Get
            Return strError
        End Get

        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property

    Public Function GetParaList(ByVal strSQL As String) As DataTable
        Try
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetParaList", gModuleName, True)
        End Try
    End Function

End Class
