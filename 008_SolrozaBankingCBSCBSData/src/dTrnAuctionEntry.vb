' Reads and writes rows of the TrnAuctionEntry table: each method builds a SQL string with the
' argument values inlined, runs it through the inherited OpenDataTable, ExecuteQuery,
' ExecuteScalar or UpdateDataTable helpers, and returns a DataTable, a Boolean existence test or a
' key. Most reads leave out rows whose Status, with null read as 0, equals 9. Several reads also
' filter on the Authorised flag or compare selected amounts with settled amounts. Calls share no
' state beyond the two constants, so they can run in any order. Every method rethrows failures
' through LANVOVEXError with a routine name string and gModuleName.
#Region "Imports"
Imports SolroZa.Banking.CBS.CBSData.Functions
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System
#End Region

Public Class dTrnAuctionEntry
    Inherits DataCommon


#Region " Class Utilities "
    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block so that errors identify this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnAuctionEntry"
    ''' <summary>
    ''' Used as the DataTable name in most reads; the two settlement queries pass an empty name
    ''' instead.
    ''' </summary>
    Protected Const TableName As String = "TrnAuctionEntry"
#End Region

#Region " Get Record "
    Public Function GetRecord(ByVal mAuto As Integer, ByVal mLicNum As String, ByVal mBranchCode As Integer) As DataTable
        Dim mQry As String

        Try
            ' Matches entries by auction number, licence number and branch, and mAuto is compared
            ' with AuctionNumber rather than the Auto column. Quotes in the licence number are
            ' doubled so the value stays inside its SQL literal; for example AB'C becomes 'AB''C'.
            mQry = "Select * from TrnAuctionEntry where AuctionNumber=" & mAuto & _
                    " and LicenseNumber='" & Replace(mLicNum, "'", "''") & "' and BranchCode=" & _
                    mBranchCode & " And  " & GetIsNullForSQL() & _
                    "(Status,0) <> 9 "
            GetRecord = OpenDataTable(mQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Insert/Update Record "
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Writes back the inserts, updates and deletes the caller made in the DataTable.
            ' Because the table is passed ByRef, the helper can hand the caller a replaced table.
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Get Auto No "
    Public Function GetAutoNo() As Integer
        Dim mQry As String
        Dim rs As DataTable
        Try
            ' The next key is one more than the largest Auto in the whole table, across all
            ' branches and statuses. For example, a highest Auto of 41 yields 42. On an empty
            ' table MAX returns null, and the check below turns that into 1.
            mQry = "SELECT MAX(Auto) + 1 FROM  TrnAuctionEntry"
            rs = OpenDataTable(mQry, TableName, True)
            If IsDBNull(rs.Rows(0).Item(0)) Then
                GetAutoNo = 1
                Exit Function
            End If
            GetAutoNo = rs.Rows(0).Item(0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Get List "
    Public Function GetList(ByVal mBranchCode As Integer) As DataTable
        Dim mQry As String
        Try
            ' Returns all entries of the branch except those with Status 9, in no particular
            ' order.
            mQry = "Select * from TrnAuctionEntry where " & GetIsNullForSQL() & "(Status,0)<>9 and BranchCode=" & mBranchCode
            GetList = OpenDataTable(mQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Get Bid List Not Authorized "
    ''' <summary>
    ''' Get comprehensive list of all auctions which are not authorized. For special authorization queue avoids the ones created by other department clerks.
    ''' </summary>
    ''' <param name="mBranchCode">Current branch code.</param>
    ''' <param name="pSpr">Optional Special Authorization Code.</param>
    ''' <returns>Datatable of unauthorized auctions.</returns>
    Public Function GetUnAuthorisedList(ByVal mBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim mQry As String = ""
        Dim rs_branch As New DataTable
        Dim deptid As Integer
        Dim deptmasterobj As New dBranchMaster
        Dim addqryForDeptAuth As String = ""
        Try
            ' The branch record decides whether authorisation is split by user department. If
            ' UserDeptWiseAutho is null or not 1, no department filter is added. Row 0 is read
            ' without a count check, so an unknown branch code raises an error, which is rethrown
            ' below.
            rs_branch = deptmasterobj.GetRecord(mBranchCode, Nothing)
            If Not IsDBNull(rs_branch.Rows(0).Item("UserDeptWiseAutho")) Then
                If rs_branch.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' In department mode the authoriser's department is looked up from pSpr. A
                    ' null department, or no matching user, reads as 0. With the default pSpr of 0
                    ' the lookup uses user code 0.
                    deptid = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If deptid > 0 Then
                        addqryForDeptAuth = " and u.userdeptcode=" & deptid & " "
                    Else
                        ' An authoriser with no department gets an empty table with no columns
                        ' instead of the whole branch queue.
                        Return New DataTable
                    End If
                End If
            End If
            ' The left join keeps entries whose Operator has no Users row, and their AlphaCode
            ' comes back null. An Authorised value of 0 or null both count as pending.
            mQry = "SELECT  a.*, u.AlphaCode  " & _
                    "FROM  TrnAuctionEntry a LEFT OUTER JOIN " & _
                    "Users u ON a.Operator = u.Code " & _
                    "WHERE  (" & GetIsNullForSQL() & _
                   "(a.Status, 0) <> 9) AND (a.Authorised = 0 OR " & _
                    " a.Authorised IS NULL) and a.BranchCode=" & mBranchCode
            ' In department mode, only entries entered by operators from the authoriser's
            ' department remain.
            mQry = mQry & addqryForDeptAuth

            GetUnAuthorisedList = OpenDataTable(mQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Update Null to Selected Amount "
    Public Function UpdateNullSelectedAmount(ByVal pAuctionNum As Integer, ByVal mBranchCode As Integer) As Boolean
        Dim mQry As String = ""
        Try
            ' Clears both selected amounts and both selection flags on every entry of the auction
            ' in the branch, whatever its status or authorisation. The function returns True on
            ' success; failures throw instead of returning False.
            mQry = "UPDATE TrnAuctionEntry SET SelectedAmount1 = 0, SelectedAmount2 = 0,Selected1=0 ,Selected2=0" & _
                   " WHERE AuctionNumber = " & pAuctionNum & " and BranchCode=" & mBranchCode
            ExecuteQuery(mQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateNullSelectedAmount", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Check if unouthorised Records Exist for an Auction Number "
    Public Function checkIfUnAuthoRecExist(ByVal pAuctionNum As Integer, ByVal mBranchCode As Integer) As Boolean
        Dim mQry As String = ""
        Dim rs As New DataTable
        Try

            ' Unlike the pending queue, this requires Status to be 0 (null counted as 0) and not
            ' just different from 9. Only the row count is used, so the joined AlphaCode is never
            ' read.
            mQry = "SELECT  a.*, b.AlphaCode  " & _
                   "FROM  TrnAuctionEntry a LEFT OUTER JOIN " & _
                   "Users b ON a.Operator = b.Code " & _
                    "WHERE   " & GetIsNullForSQL() & _
                   "(a.Status, 0) = 0 AND " & GetIsNullForSQL() & _
                   "(a.Authorised,0) = 0 and a.BranchCode=" & mBranchCode & " and AuctionNumber=" & pAuctionNum
            rs = OpenDataTable(mQry, TableName, True)
            If rs.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkIfUnAuthoRecExist", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Check if bid form Num is already filled for an auction "
    Public Function CheckBidFormNumber(ByVal pBidFormNum As Integer, ByVal pAuctionNum As Integer, ByVal mBranchCode As Integer) As Boolean
        Dim blnCheckBidFormNumber As Boolean = False
        Try
            ' Passing 0 as Auto excludes no entry, so any entry with this form number in the
            ' auction counts, unless its Status is 9.
            blnCheckBidFormNumber = CheckBidFormNumber(pBidFormNum, pAuctionNum, mBranchCode, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkIfUnAuthoRecExist", gModuleName, True)
        End Try
        Return blnCheckBidFormNumber

    End Function

    Public Function CheckBidFormNumber(ByVal pBidFormNum As Integer, ByVal pAuctionNum As Integer, ByVal mBranchCode As Integer, ByVal Auto As Long) As Boolean
        Dim mQry As String = ""
        Dim rs As New DataTable
        Dim blnCheckBidFormNumber As Boolean = False
        Try

            mQry = "SELECT BidFormNumber  " & _
                   "FROM  TrnAuctionEntry " & _
                    "WHERE BidFormNumber =" & pBidFormNum & " AND AuctionNumber = " & pAuctionNum & " and BranchCode=" & mBranchCode & " And  " & GetIsNullForSQL() & _
                   "(Status,0) <> 9 "
            ' A positive Auto leaves that entry out, so an entry being edited is not reported as
            ' using its own form number. An Auto of 0 or less checks all entries.
            If Auto > 0 Then
                mQry += " And Auto <> " & Auto
            End If
            rs = OpenDataTable(mQry, TableName, True)
            If rs.Rows.Count > 0 Then
                blnCheckBidFormNumber = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkIfUnAuthoRecExist", gModuleName, True)
        End Try
        Return blnCheckBidFormNumber
    End Function
#End Region

#Region " Check if settlement is pending "
    Public Function IsSettlementPendingForLicenceNo(ByVal pLicenceNo As String, ByRef dtSettlement As DataTable) As Boolean
        Dim mQry As String = ""
        Dim blnIsSettlementPendingForLicenceNo As Boolean = False
        Try

            ' Both sides are compared in upper case after the argument is trimmed, so 'ab12 '
            ' matches AB12, and no branch filter applies. An entry counts when either selected
            ' amount differs from its settled amount, for example SelectedAmount1 500 against
            ' SettAmount1 300, or when SettAuthorised is 1 even though the amounts agree. Status
            ' is not null-wrapped here, so rows with a null Status are not returned.
            mQry = "SELECT * " & _
                   "FROM TrnAuctionEntry " & _
                    "WHERE UPPER(LicenseNumber)='" & Replace(pLicenceNo.Trim.ToUpper, "'", "''") & "' AND Status <> 9  AND (" & _
                    GetIsNullForSQL() & "(SelectedAmount1,0) <> " & _
                   GetIsNullForSQL() & "(SettAmount1,0) OR " & _
                   GetIsNullForSQL() & "(SelectedAmount2,0) <> " & _
                   GetIsNullForSQL() & "(SettAmount2,0) OR " & _
                   GetIsNullForSQL() & "(SettAuthorised,0)=1)"
            ' The matching rows go back to the caller through dtSettlement, and the Boolean only
            ' says whether any exist.
            dtSettlement = OpenDataTable(mQry, "", True)
            If Not dtSettlement Is Nothing Then
                If dtSettlement.Rows.Count > 0 Then
                    blnIsSettlementPendingForLicenceNo = True
                End If
            End If
            Return blnIsSettlementPendingForLicenceNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSettlementPendingForLicenceNo", gModuleName, True)
        End Try
    End Function
#End Region

#Region "get listing of auction for settlemenr amount  "
    Public Function getListForSettlementAmount(ByVal pOprId As Integer) As DataTable
        Dim strQuery As String

        Try
            ' Selects authorised entries with Status 0 that have at least one selected bid. At
            ' least one selected amount must still differ from its settled amount, and
            ' SettAuthorised must be 0, with null excluded. Each entry is joined to its auction by
            ' number and date, where the auction must be authorised and not status 9, and to its
            ' bidder by licence number.
            strQuery = "select b.auto as bidderNo,t.auto as AuctionAuto," & _
                            "a.Auctionnumber,a.auctiondate ,b.biddername," & _
                            GetIsNullForSQL() & "(t.selectedamount1,0) as selectedamount1," & _
                            GetIsNullForSQL() & "(rate1,0) as rate1," & _
                            GetIsNullForSQL() & "(t.selectedamount2,0) as selectedamount2," & _
                            GetIsNullForSQL() & "(rate2,0) as rate2," & _
                            GetIsNullForSQL() & "(settamount1,0) as settamount1," & _
                            GetIsNullForSQL() & "(settamount2,0) as settamount2 ," & _
                            "a.currencyfrom,a.currencyto,auctiontype,b.licensenumber " & _
                            " from TrnAuctionEntry t,auctionmaster a,biddermaster b,CashierAccounts ca" & _
                            " where  (" & _
                            GetIsNullForSQL() & "(selected1, 0) = 1 Or " & _
                            GetIsNullForSQL() & "(selected2, 0) = 1)  and " & _
                            GetIsNullForSQL() & "(t.authorised,0)=1 and " & _
                            GetIsNullForSQL() & "(t.status,0)=0 and  " & _
                            " (" & _
                            GetIsNullForSQL() & "(selectedamount1,0) <> " & _
                            GetIsNullForSQL() & "(settamount1,0) or " & _
                            GetIsNullForSQL() & "(selectedamount2,0) <> " & _
                            GetIsNullForSQL() & "(settamount2,0))  and settauthorised=0" & _
                            " and a.auctionnumber = t.auctionnumber And " & _
                            " a.auctiondate = t.auctiondate And a.authorised = 1 and " & _
                            GetIsNullForSQL() & "(a.status ,0) <> 9  and b.licensenumber=t.licensenumber "

            ' The cashier's accounts decide which entries appear. For auctiontype 1 the auction's
            ' CurrencyTo must match an account currency; for any other type, with null read as 0,
            ' CurrencyFrom must match. An entry appears once for each matching account row.
            strQuery = strQuery & " and ca.CashierId=" & pOprId
            strQuery = strQuery & " and ((" & GetIsNullForSQL() & "(auctiontype,0)=1  and a.currencyto=ca.CurrencyCode) " & _
                            " OR (" & GetIsNullForSQL() & "(auctiontype,0)<>1 and a.currencyfrom=ca.CurrencyCode)) "


            ' Rows are ordered by auction number and then by auction date.
            strQuery = strQuery & " order by a.auctionnumber,a.auctiondate "

            getListForSettlementAmount = OpenDataTable(strQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListForSettlementAmount", gModuleName, True)
        End Try

    End Function
#End Region

End Class
