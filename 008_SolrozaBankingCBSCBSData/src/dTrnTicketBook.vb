' Writes a ticket booking row into TrnTicketBook and checks whether a booking with a given unique
' ID is already stored. The insert joins the caller's connection and transaction, while the check
' runs its own query through OpenDataTable. Both methods log errors and then rethrow them.
Imports System.Data.Common

Public Class dTrnTicketBook
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Public UniqueBookID As Double
    Public TrnDate As Date
    Public TDBatchNumber As Integer
    Public ScrollID As Integer
    Public DebitAcNo As Double
    Public CreditAcno As Double
    Public Amount As Decimal
    Public Particulars As String
    Public BookingRefNo As String
    Public CustomerName As String
    Public BookingOpr As String
    Public EntryTime As Date

    Public Function InsertUpdate(ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Boolean
        Try

            Dim strSQL As String = "insert  into TrnTicketBook (UniqueBookID,TrnDate,TDBatchNumber,ScrollID,DebitAcNo,CreditAcno,Amount,Particulars,BookingRefNo,CustomerName,BookingOpr,EntryTime) "
            ' EntryTime is formatted with the same SQL date format as TrnDate. The text fields
            ' have their quotes doubled before they are wrapped in literals.
            strSQL &= "values (" & UniqueBookID & ",'" & _
                                        TrnDate.ToString(SQLDATEFORMAT(False)) & "'," & _
                                        TDBatchNumber & "," & _
                                        ScrollID & "," & _
                                        DebitAcNo & "," & _
                                        CreditAcno & "," & _
                                        Amount & ",'" & _
                                        Replace(Particulars, "'", "''") & "','" & _
                                        Replace(BookingRefNo, "'", "''") & "','" & _
                                        Replace(CustomerName, "'", "''") & "','" & _
                                        Replace(BookingOpr, "'", "''") & "','" & _
                                        EntryTime.ToString(SQLDATEFORMAT(False)) & "' )"

            ExecuteQuery(strSQL, pConnObj, pTransObj)
            Return True
        Catch ex As Exception
            LANVOVEXError(ex, "InsertUpdate", "dtransaction.vbdTrnTicketBook", True)
            Throw
        End Try

    End Function
    Public Function IsTicketAlreadyIssue(ByVal lngUniqueId As Long) As Boolean
        Try
            Dim strsql As String
            Dim Dtab As DataTable
            ' Fetches whole matching rows only to count them. Any row, such as one earlier booking
            ' with the same ID, makes the result True.
            strsql = "Select *from TrnTicketBook where UniqueBookID=" & lngUniqueId
            Dtab = OpenDataTable(strsql, "", True)
            If Dtab.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LANVOVEXError(ex, "IsTicketAlreadyIssue", "dtransaction.vbdTrnTicketBook", True)
            ' Rethrowing after logging means a failed lookup is never reported as an unissued
            ' ticket.
            Throw
        End Try

    End Function
End Class
