' Reads and updates ECSRBIINVALIDTRANS rows. GetListToValidateEntry lists status 0 rows for a
' date, an optional branch and a transaction code. MarkEntryValidByAutoList then sets status 9 on
' the chosen rows by their auto values, which keeps them out of that list on later calls.
Option Strict Off
Option Explicit On
Imports System.Globalization
Public Class dECSRBIINVALIDTRANS : Inherits DataCommon
#Region "Class Data Members"
    Private Const TableName As String = "ECSRBIINVALIDTRANS"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dECSRBIINVALIDTRANS"
#End Region

#Region "Class Methods"
    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName)
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim mflag As Boolean = False
        Try
            mflag = UpdateDataTable(dt)

        Catch Ex As Exception
            mflag = False
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try


        Return mflag
    End Function
    ''' <summary>
    ''' The select fills EntryGenerated, ReasonCode and ReturnCharge with the constant 0 and
    ''' InvalidAcno with an empty string, instead of reading them from the table.
    ''' </summary>
    Public Function GetListToValidateEntry(ByVal pTransDate As Date, ByVal pBranchid As Integer, ByVal EcsTrnCode As Int16) As DataTable
        Dim sQuery As String
        Try
            sQuery = " select e.Auto,e.ECSFileAuto,e.ECSTransDate,e.ECSTransCode,e.ECSTransAmount,e.LedgerNo,e.DestAcHolder,e.DestAcType," & _
            "e.DestAcno as destacno, " & _
            " e.DestSortCode,e.UserNumber,e.UserName,e.UserDebit," & _
            " e.ItemSeqNo,e.CheckSum,e.UserShortName,e.Status,e.Authorised," & _
            "  e.Operator,e.Supervisor,0 as EntryGenerated,0 as " & _
            " ReasonCode,e.Reason,'' as InvalidAcno, e.BranchCode,0 as ReturnCharge" & _
            " from ecsrbiinvalidtrans e "

            ' Rows with a null status count as 0, through the null-replacement function.
            sQuery = sQuery & " Where " & GetIsNullForSQL() & "(e.status,0) = 0 and e.ECStransdate = '" & GetDateStringForSQL(pTransDate, False) & "' "

            ' Branch 9999 skips the branch filter and returns rows for every branch.
            If pBranchid <> 9999 Then
                sQuery = sQuery & " and e.branchcode = " & pBranchid
            End If
            sQuery = sQuery & " and e.ECSTransCode = " & EcsTrnCode
            Return OpenDataTable(sQuery, "", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListToValidateEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Each comma-separated entry is parsed as an invariant decimal and written back in invariant
    ''' form, so "12, 15" becomes "12,15". Any entry that is not a number, including an empty list,
    ''' throws before the update runs. True is returned even when no row matched.
    ''' </summary>
    Public Function MarkEntryValidByAutoList(ByVal pAutoList As String) As Boolean
        Dim sQuery As String
        Try
            Dim autoParts As String() = pAutoList.Split(","c)
            For i As Integer = 0 To autoParts.Length - 1
                autoParts(i) = Decimal.Parse(autoParts(i).Trim, NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
            Next
            sQuery = "update ecsrbiinvalidtrans set status=9 where auto in (" & String.Join(",", autoParts) & ") "
            ExecuteQuery(sQuery, True, 180)
            Return True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "MarkEntryValidByAutoList", gModuleName, True)
        End Try

    End Function
#End Region

End Class
