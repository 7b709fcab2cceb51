' Reads and saves AuctionMaster rows, lists auctions at different workflow stages, and moves
' selected bids into TrnSelectedBid, building SQL text that differs between SQL Server and Oracle.
' The listing methods filter AuctionMaster by Status, Authorised and branch. Three of them first
' read the branch's UserDeptWiseAutho flag through dBranchMaster and, when it is 1, keep only rows
' whose joined user is in the department of the user code passed as pSpr. Bid handling works on
' TrnAuctionEntry, where each entry holds two bid slots. GetCutoff ranks those slots against a
' cutoff rate, RejectSelectedBids clears their selection, and InsertIntoTrnSelectedBids copies the
' slots still flagged as selected. Every method rethrows failures through LANVOVEXError, tagged
' with a method name and gModuleName.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Data access for AuctionMaster, built on DataCommon, which supplies OpenDataTable, ExecuteQuery,
''' ExecuteScalar, DBType and the SQL helpers used below.
''' </summary>
Public Class dAuctionMst
    Inherits DataCommon

    ''' <summary>
    ''' Module tag passed to LANVOVEXError in every error handler of this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAuctionMst"
    ''' <summary>
    ''' Used both by GetSelectQuery to build the column list and as the name OpenDataTable gives the
    ''' returned table.
    ''' </summary>
    Protected Const TableName As String = "AuctionMaster"

    ''' <summary>
    ''' An auction is identified by the pair of AuctionNumber and BranchCode, so both values go into
    ''' the filter.
    ''' </summary>
    Public Function GetRecord(ByVal mAuto As Integer, ByVal mBranchCode As Integer) As DataTable
        Dim SQL As String
        Try
            SQL = GetSelectQuery(TableName) & " where AuctionNumber=" & mAuto & " and BranchCode=" & mBranchCode
            ' An unknown number/branch pair returns an empty table rather than raising an error
            ' here.
            GetRecord = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The table is passed as is to UpdateDataTable, which decides how its added or changed rows
    ''' are written back.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Dim mRS As DataTable
        Dim SQL As String
        Try
            ' MAX over an empty table is NULL, which the branch below maps to 1. Otherwise the
            ' result is one past the highest number; with a highest number of 41 it returns 42.
            ' The query has no branch filter, so numbers run across all branches.
            SQL = "SELECT MAX(AuctionNumber) + 1 FROM " & " AuctionMaster"
            mRS = OpenDataTable(SQL, TableName, True)
            If IsDBNull(mRS.Rows(0).Item(0)) Then
                GetAutoNo = 1
            Else
                GetAutoNo = CInt(mRS.Rows(0).Item(0))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns open (Status null or 0) and authorised (Authorised = 1) auctions of one branch.
    ''' GetIsNullForSQL supplies the null-handling function name that is placed directly before
    ''' "(Status,0)".
    ''' </summary>
    Public Function GetList(ByVal mBranchCode As Integer) As DataTable
        Dim SQL As String
        Try
            SQL = GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & " (Status,0)=0 " & _
                    "and Authorised=1 and BranchCode=" & mBranchCode
            GetList = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' New Date equals Nothing, the default Date value, so the overload below skips its date filter
    ''' and returns the branch's open, authorised auctions for every date.
    ''' </summary>
    Public Function GetListForBidEntry(ByVal mBranchCode As Integer) As DataTable
        GetListForBidEntry = Nothing
        Try
            GetListForBidEntry = GetListForBidEntry(mBranchCode, New Date)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBidEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists open, authorised auctions for bid entry and adds AuctionTypeDesc, which maps type 1 to
    ''' Buying and 2 to Selling; any other type gives NULL. Both database branches apply the same
    ''' filters.
    ''' </summary>
    Public Function GetListForBidEntry(ByVal mBranchCode As Integer, ByVal AuctionDate As Date) As DataTable
        Dim SQL As String
        GetListForBidEntry = Nothing
        Try
            If Me.DBType = DataBaseTypeEnum.SQLServer Then
                SQL = "SELECT " & _
                            " CASE a.AuctionType WHEN '1' THEN 'Buying' WHEN '2' THEN 'Selling' END as AuctionTypeDesc," & _
                            " a.*" & _
                            " FROM " & _
                            " AuctionMaster a" & _
                            " WHERE" & _
                            " ISNULL(a.Status, 0) = 0" & _
                            " AND" & _
                            " ISNULL(a.Authorised,0) = 1 and a.BranchCode=" & mBranchCode
            ElseIf Me.DBType = DataBaseTypeEnum.Oracle Then
                SQL = " select " & _
                                " decode(a.AuctionType,1,'Buying',2,'Selling')as AuctionTypeDesc," & _
                                " a.*" & _
                                " FROM " & _
                                " AuctionMaster a" & _
                                " WHERE" & _
                                " nvl(a.Status, 0) = 0 " & _
                                " AND" & _
                                " nvl(a.Authorised,0) = 1 and a.BranchCode=" & mBranchCode
            End If

            ' Only a real date adds the filter. The value is written as text in dd/MMM/yyyy form,
            ' and because no culture is passed, the month abbreviation follows the current
            ' culture.
            If AuctionDate <> Nothing Then
                SQL &= " AND a.AuctionDate='" & AuctionDate.ToString("dd/MMM/yyyy") & "'"
            End If

            'Execute Query
            GetListForBidEntry = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBidEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists open auctions that await authorisation in two states. Rows with Authorised 0 are
    ''' joined to Users through Operator, and rows with Authorised 2 through CorrOpr, so AlphaCode
    ''' names a different user in each half of the union.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal mBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim SQL As String = ""
        Dim str As String = ""
        Dim pObjBranchMaster As New dBranchMaster
        Dim Dtable As New DataTable
        Dim intUserDeptCode As Integer
        Try
            ' Precondition: the branch must exist. Rows(0) is read without a count check, so a
            ' missing branch raises an error through LANVOVEXError.
            With pObjBranchMaster
                Dtable = .GetRecord(mBranchCode, Nothing)
            End With
            ' A null UserDeptWiseAutho, or any value other than 1, leaves the department filter
            ' empty, so every matching row of the branch is listed.
            If Not IsDBNull(Dtable.Rows(0).Item("UserDeptWiseAutho")) Then
                If Dtable.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' pSpr defaults to 0. The null check inside the query turns a null department
                    ' into 0, and that value sends control to the early return below.
                    intUserDeptCode = CInt(Me.ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If intUserDeptCode > 0 Then
                        ' The filter tests the joined user's department. Once it is applied,
                        ' auctions with no matching user row are dropped even though the join is
                        ' an outer join. For example, a department code of 5 keeps only rows whose
                        ' joined user has userdeptcode 5.
                        str = " and u.userdeptcode=" & intUserDeptCode & " "
                    Else
                        ' A user without a department gets an empty table with no columns instead
                        ' of an unfiltered list.
                        Return (New DataTable())
                    End If
                End If
            End If

            If Me.DBType = DataBaseTypeEnum.SQLServer Then
                ' The department filter is appended to each half of the union separately, because
                ' each half joins Users through a different column.
                SQL = "SELECT " & _
                            " AuctionType = CASE a.AuctionType WHEN '1' THEN 'Buying' WHEN '2' THEN 'Selling' END," & _
                            " a.*," & _
                            " u.AlphaCode " & _
                            " FROM " & _
                            " AuctionMaster a LEFT OUTER JOIN Users u ON a.Operator = u.Code" & _
                            " WHERE" & _
                            " ISNULL(a.Status, 0) = 0" & _
                            " AND" & _
                            " ISNULL(a.Authorised,0) = 0 and a.BranchCode=" & mBranchCode & str
                SQL = SQL & " UNION ALL" & _
                            " SELECT " & _
                            " AuctionType = CASE a.AuctionType WHEN '1' THEN 'Buying' WHEN '2' THEN 'Selling' END," & _
                            " a.*," & _
                            " u.AlphaCode " & _
                            " FROM " & _
                            " AuctionMaster a LEFT OUTER JOIN Users u ON a.CorrOpr = u.Code" & _
                            " WHERE" & _
                            " ISNULL(a.Status, 0) = 0" & _
                            " AND" & _
                            " ISNULL(a.Authorised,0) = 2 and a.BranchCode=" & mBranchCode & str
            ElseIf Me.DBType = DataBaseTypeEnum.Oracle Then
                SQL = "SELECT " & _
                            " decode(a.AuctionType,1,'Buying',2,'Selling')as AuctionType," & _
                            " a.*," & _
                            " u.AlphaCode " & _
                            " FROM " & _
                            " AuctionMaster a LEFT OUTER JOIN Users u ON a.Operator = u.Code" & _
                            " WHERE" & _
                            " nvl(a.Status, 0) = 0" & _
                            " AND" & _
                            " nvl(a.Authorised,0) = 0 and a.BranchCode=" & mBranchCode & str
                ' UNION removes duplicate rows, whereas the SQL Server branch uses UNION ALL and
                ' keeps them. Rows from the two halves differ in Authorised, so only duplicates
                ' within one half are affected.
                SQL = SQL & " UNION " & _
                              "SELECT " & _
                            " decode(a.AuctionType,1,'Buying',2,'Selling')as AuctionType," & _
                            " a.*," & _
                            " u.AlphaCode " & _
                            " FROM " & _
                            " AuctionMaster a LEFT OUTER JOIN Users u ON a.CorrOpr = u.Code" & _
                            " WHERE" & _
                            " nvl(a.Status, 0) = 0" & _
                            " AND" & _
                            " nvl(a.Authorised,0) = 2 and a.BranchCode=" & mBranchCode & str
            End If

            'Execute Query
            GetUnAuthorisedList = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists auctions with Status 1 that are not yet authorised, joined to the user recorded in
    ''' BidSelectionOpr. The department check follows the same rules as in GetUnAuthorisedList.
    ''' </summary>
    Public Function GetUnAuthorisedListOfBidderSelection(ByVal mBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim SQL As String = ""
        Dim str As String = ""
        Dim pObjBranchMaster As New dBranchMaster
        Dim Dtable As New DataTable
        Dim intUserDeptCode As Integer
        Try
            With pObjBranchMaster
                Dtable = .GetRecord(mBranchCode, Nothing)
            End With
            If Not IsDBNull(Dtable.Rows(0).Item("UserDeptWiseAutho")) Then
                If Dtable.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    intUserDeptCode = CInt(Me.ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If intUserDeptCode > 0 Then
                        str = " and u.userdeptcode=" & intUserDeptCode & " "
                    Else
                        Return (New DataTable())
                    End If
                End If
            End If

            If Me.DBType = DataBaseTypeEnum.SQLServer Then
                SQL = " SELECT " & _
                                " AuctionType = CASE a.AuctionType WHEN '1' THEN 'Buying' WHEN '2' THEN 'Selling' END," & _
                                " a.*," & _
                                " u.AlphaCode " & _
                                " FROM  " & _
                                " AuctionMaster a LEFT OUTER JOIN Users u ON a.BidSelectionOpr = u.Code" & _
                                " WHERE" & _
                                " ISNULL(a.Status, 0) = 1" & _
                                " AND ISNULL(a.Authorised,0)=0 AND a.BranchCode=" & mBranchCode
            ElseIf Me.DBType = DataBaseTypeEnum.Oracle Then
                SQL = " SELECT " & _
                                " decode(a.AuctionType,1,'Buying',2,'Selling')as AuctionType," & _
                                " a.*," & _
                                " u.AlphaCode " & _
                                " FROM " & _
                                " AuctionMaster a LEFT OUTER JOIN Users u ON a.BidSelectionOpr = u.Code" & _
                                " WHERE" & _
                                " nvl(a.Status, 0) = 1" & _
                                " AND nvl(a.Authorised,0)=0 AND a.BranchCode=" & mBranchCode
            End If
            ' Appended after the database branch is chosen. The filter is the last condition, so a
            ' single append serves both query texts.
            SQL &= str

            'Execute Query
            GetUnAuthorisedListOfBidderSelection = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListOfBidderSelection", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Each TrnAuctionEntry row carries two bids. The inner UNION turns them into one row per slot,
    ''' tagged No '1' or '2'. The outer query keeps slots of one auction whose rate reaches the
    ''' cutoff and orders them highest rate first. Example: an entry with Rate1 7.5 and Rate2 6.8
    ''' against a cutoff of 7.0 returns only its slot-1 row.
    ''' </summary>
    Public Function GetCutoff(ByVal mCustoffrate As Decimal, ByVal mAuctionNo As Integer) As DataTable
        Dim SQL As String = ""
        Try
            ' Only open (Status 0) and authorised entries take part. The No column keeps the two
            ' slots of one entry distinct, so UNION merges neither of them even when amount and
            ' rate are equal.
            SQL = "SELECT " & _
                        " * FROM " & _
                        "  (" & _
                        "SELECT " & _
                                "   '1' AS No," & _
                                " a.Auto," & _
                                " a.LicenseNumber," & _
                                " a.AuctionDate," & _
                                " a.AuctionNumber," & _
                                " a.Amount1 AS Amount," & _
                                " a.Rate1 AS Rate," & _
                                "a.SelectedAmount1 as SelectedAmt," & _
                                " BidderMaster.BidderName " & _
                         " FROM" & _
                                " TrnAuctionEntry a INNER JOIN " & _
                                "  BidderMaster ON a.LicenseNumber = BidderMaster.LicenseNumber" & _
                         " Where " & GetIsNullForSQL() & "(a.Status,0)=0 " & _
                         " And " & GetIsNullForSQL() & "(a.Authorised,0)=1 " & _
                        "UNION " & _
                            "SELECT " & _
                                " '2' AS No," & _
                                " a.Auto," & _
                                " a.LicenseNumber," & _
                                " a.AuctionDate," & _
                                " a.AuctionNumber," & _
                                " a.Amount2 AS Amount," & _
                                " a.Rate2 AS Rate," & _
                                "a.SelectedAmount2 as SelectedAmt," & _
                                " BidderMaster.BidderName " & _
                          " FROM TrnAuctionEntry a INNER JOIN" & _
                                " BidderMaster ON a.LicenseNumber = BidderMaster.LicenseNumber" & _
                          " Where " & GetIsNullForSQL() & "(a.Status,0)=0 " & _
                          " And " & GetIsNullForSQL() & "(a.Authorised,0)=1) AuctionEntry  WHERE Rate >= " & mCustoffrate & " and AuctionNumber=" & mAuctionNo & " ORDER BY Rate DESC"
            ' Callers read SelectedAmt alongside Amount and Rate, so each slot's selected amount
            ' travels with its bid.
            GetCutoff = OpenDataTable(SQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListOfBidderSelection", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Clears the selection flags and selected amounts of both bid slots for every entry of the
    ''' auction, except entries with Status 9. Entries whose Status is null count as 0 and are
    ''' cleared too.
    ''' </summary>
    Public Function RejectSelectedBids(ByVal AuctionNo As Long) As Boolean
        Dim SQL As String
        RejectSelectedBids = False
        Try

            SQL = "UPDATE TrnAuctionEntry" & _
                        " SET Selected1=0,SelectedAmount1=0,Selected2=0,SelectedAmount2=0" & _
                    " WHERE AuctionNumber=" & AuctionNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9"
            ' Flags are cleared here, so InsertIntoTrnSelectedBids, which reads Selected1 and
            ' Selected2, finds nothing for this auction if it runs after this call.
            ExecuteQuery(SQL, True, 180)

            ' True is set only after ExecuteQuery returns; a failure leaves through the Catch
            ' block instead.
            RejectSelectedBids = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Copies every selected bid slot of an open, authorised entry into TrnSelectedBid as its own
    ''' row, carrying the slot's selected amount and rate. Slot 1 uses Selected1, SelectedAmount1
    ''' and Rate1; slot 2 uses the matching 2 columns.
    ''' </summary>
    Public Function InsertIntoTrnSelectedBids(ByVal AuctionNumber As Long) As Boolean
        Dim SQL As String
        Dim TrnAuctionEntryDTable, TrnSelectedBidDTable As DataTable
        Dim oTrnSelectedBid As dTrnSelectedBid
        Dim TSBDR, TAEDR As DataRow
        InsertIntoTrnSelectedBids = False
        Try
            SQL = ""
            SQL = "SELECT " & _
                            "BranchCode,AuctionDate,AuctionNumber,LicenseNumber,BidFormNumber,SelectedAmount1 AS Amount,Rate1 AS Rate "
            SQL = SQL & " FROM TrnAuctionEntry" & _
                  " WHERE AuctionNumber=" & AuctionNumber & " AND " & GetIsNullForSQL() & "(Selected1,0)=1 AND " & GetIsNullForSQL() & "(Status,0)=0 AND " & GetIsNullForSQL() & "(Authorised,0)=1  "
            ' UNION ALL keeps identical rows. An entry whose two selected bids have the same amount,
            ' rate and other copied fields yields two rows.
            SQL = SQL & " UNION ALL "
            SQL = SQL & " SELECT " & _
                            "BranchCode,AuctionDate,AuctionNumber,LicenseNumber,BidFormNumber,SelectedAmount2 AS Amount,Rate2 AS Rate  "
            SQL = SQL & " FROM TrnAuctionEntry" & _
                   " WHERE AuctionNumber=" & AuctionNumber & " AND " & GetIsNullForSQL() & "(Selected2,0)=1 AND " & GetIsNullForSQL() & "(Status,0)=0 AND " & GetIsNullForSQL() & "(Authorised,0)=1  "

            TrnAuctionEntryDTable = OpenDataTable(SQL, "", True)
            ' No selected slots is treated as success, and TrnSelectedBid is left untouched.
            If TrnAuctionEntryDTable.Rows.Count = 0 Then
                InsertIntoTrnSelectedBids = True
                Exit Function
            End If

            ' WHERE 1=2 returns no rows, only the TrnSelectedBid column layout, so the rows added
            ' below are all new rows for the save.
            TrnSelectedBidDTable = OpenDataTable(GetSelectQuery("TrnSelectedBid") & " WHERE 1=2", "TrnSelectedBid", True)
            ' One new row per selected slot. An entry with both slots selected therefore yields
            ' two TrnSelectedBid rows with the same LicenseNumber and BidFormNumber.
            For Each TAEDR In TrnAuctionEntryDTable.Rows
                TSBDR = TrnSelectedBidDTable.NewRow
                TSBDR.Item("BranchCode") = TAEDR.Item("BranchCode")
                TSBDR.Item("AuctionDate") = TAEDR.Item("AuctionDate")
                TSBDR.Item("AuctionNumber") = TAEDR.Item("AuctionNumber")
                TSBDR.Item("LicenseNumber") = TAEDR.Item("LicenseNumber")
                TSBDR.Item("BidFormNumber") = TAEDR.Item("BidFormNumber")
                TSBDR.Item("Amount") = TAEDR.Item("Amount")
                TSBDR.Item("Rate") = TAEDR.Item("Rate")
                TrnSelectedBidDTable.Rows.Add(TSBDR)
            Next

            oTrnSelectedBid = New dTrnSelectedBid
            ' The function's result is whatever dTrnSelectedBid.InsertUpdateRecord reports for the
            ' batch of new rows.
            InsertIntoTrnSelectedBids = oTrnSelectedBid.InsertUpdateRecord(TrnSelectedBidDTable)
            oTrnSelectedBid = Nothing
            ' The tables are disposed only on the success path; when an exception is thrown, the
            ' Catch block rethrows without disposing them.
            TrnAuctionEntryDTable.Dispose()
            TrnAuctionEntryDTable = Nothing
            TrnSelectedBidDTable.Dispose()
            TrnSelectedBidDTable = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoTrnSelectedBids", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists open, authorised auctions of a branch for editing, with the operator's AlphaCode. It
    ''' uses the same filters as GetList plus the department check shared with GetUnAuthorisedList.
    ''' </summary>
    Public Function GetListForEdit(ByVal mBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim SQL As String = ""
        Dim pObjBranchMaster As New dBranchMaster
        Dim str As String = ""
        Dim Dtable As New DataTable
        Dim intUserDeptCode As Integer
        Try
            With pObjBranchMaster
                Dtable = .GetRecord(mBranchCode, Nothing)
            End With
            ' Same department rule as the other lists: the filter applies only when the branch
            ' flag is 1, and a user without a department gets an empty table with no columns.
            If Not IsDBNull(Dtable.Rows(0).Item("UserDeptWiseAutho")) Then
                If Dtable.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    intUserDeptCode = CInt(Me.ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If intUserDeptCode > 0 Then
                        str = " and u.userdeptcode=" & intUserDeptCode & " "
                    Else
                        Return (New DataTable())
                    End If
                End If
            End If

            If Me.DBType = DataBaseTypeEnum.SQLServer Then
                ' In this branch the CASE result is named AuctionType while a.* also carries the
                ' stored AuctionType column, so the result holds both the description and the raw
                ' code under the same name.
                SQL = "SELECT " & _
                    " AuctionType = CASE a.AuctionType WHEN '1' THEN 'Buying' WHEN '2' THEN 'Selling' END," & _
                            " a.*," & _
                            " u.AlphaCode " & _
                            " FROM " & _
                            " AuctionMaster a LEFT OUTER JOIN Users u ON a.Operator = u.Code" & _
                            " WHERE" & _
                            " ISNULL(a.Status, 0) = 0" & _
                            " AND" & _
                            " ISNULL(a.Authorised,0) = 1 and a.BranchCode=" & mBranchCode & str

            ElseIf Me.DBType = DataBaseTypeEnum.Oracle Then
                ' decode compares AuctionType with the numbers 1 and 2 and returns NULL for any
                ' other value, matching the SQL Server CASE.
                SQL = "SELECT " & _
                         " decode(a.AuctionType,1,'Buying',2,'Selling')as AuctionType," & _
                            " a.*," & _
                               " u.AlphaCode " & _
                            " FROM " & _
                            " AuctionMaster a LEFT OUTER JOIN Users u ON a.Operator = u.Code" & _
                            " WHERE" & _
                   " nvl(a.Status, 0) = 0" & _
                   " AND" & _
                   " nvl(a.Authorised,0) = 1 and a.BranchCode=" & mBranchCode & str
            End If

            'Execute Query
            GetListForEdit = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForEdit", gModuleName, True)
        End Try
    End Function

End Class
