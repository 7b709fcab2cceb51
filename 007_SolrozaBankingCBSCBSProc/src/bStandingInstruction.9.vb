' Puts earlier field values back from history rows. Each row names a record by FirstCode, a column
' position by FieldCode and the value to restore, and each restored column is saved through
' dCustomerNames at once.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports iCBSData.Transactions
Imports Solroza.Banking.CBS.CBSData


Partial Public Class bStandingInstruction
    Inherits BusinessCommon


    Public Function ReverseDetails(ByRef rsHist As DataTable) As Boolean
        Dim i As Short
        Dim dCustomers As dCustomerNames

        Try
            dCustomers = New dCustomerNames

            ' The result stays True even when no row matches; a failure only shows up as a thrown
            ' error.
            ReverseDetails = True
            If rsHist.Rows.Count > 0 Then
                For Each hpRow As DataRow In rsHist.Rows
                    If GetRecord(CInt(hpRow("FirstCode"))) Then
                        For i = 0 To rsMain.Columns.Count - 1
                            ' FieldCode is matched against the column's position, not its name.
                            If hpRow("FieldCode") = i Then
                                rsMain.Rows(0)(i) = hpRow("OldValue")
                                dCustomers.InsertUpdateRecord(rsMain)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseDetails", gModuleName)
        Finally
            dCustomers = Nothing
        End Try
    End Function
End Class
