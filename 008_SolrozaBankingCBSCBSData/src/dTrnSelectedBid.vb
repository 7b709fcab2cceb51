' Reads and writes TrnSelectedBid rows and lists authorised, active auctions and their bids at two
' stages, receive and payment. GetRecord and the daily-auto lookups fetch rows by key, while
' InsertUpdateRecord numbers newly added rows through GetAutoNo before passing the table to
' UpdateDataTable. The receive queries pick bids whose IsReceive is 0. The payment queries pick
' bids whose IsReceive is 2 and IsPayment is 0, so a bid reaches payment lists only once its
' IsReceive value is 2. AuctionType 1 and 2 swap which currency and which amount each stage uses.
#Region "Imports"

Option Strict On

Imports System
Imports System.Data
Imports System.Data.OleDb

#End Region

Public Class dTrnSelectedBid : Inherits DataCommon

#Region "Constant Declaration"

    ''' <summary>
    ''' Passed to LANVOVEXError by every method so wrapped exceptions identify this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnSelectedBid"
    ''' <summary>
    ''' Used for the column list from dbHelper.GetFieldNames and as the name of returned tables; the
    ''' SQL text names the table literally, so both must change together.
    ''' </summary>
    Protected Const TableName As String = "TrnSelectedBid"

#End Region

#Region "Methods"

    Public Function GetRecord(ByVal mAuto As Long) As DataTable

        Dim sSql As String

        Try

            ' Auto is numeric and goes into the SQL unquoted; an Auto with no row yields an empty
            ' table.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TrnSelectedBid WHERE Auto=" & mAuto

            Return (OpenDataTable(sSql, TableName, True))

        Catch Exp As Exception
            ' Errors are never swallowed: the result of LANVOVEXError is thrown, so callers see an
            ' exception rather than Nothing.
            Throw LANVOVEXError(Exp, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByVal rs As DataTable) As Boolean

        Dim dRow As DataRow
        Dim AutoNo As Long

        Try
            AutoNo = 0
            ' Only Added rows get a new Auto; modified or deleted rows keep theirs, and when no
            ' row is added GetAutoNo is never queried.
            For Each dRow In rs.Rows
                If dRow.RowState = DataRowState.Added Then
                    ' One database query for the first new row, then local increments. With
                    ' MAX(Auto)=41 and three added rows, they get 42, 43 and 44.
                    If AutoNo = 0 Then AutoNo = GetAutoNo() Else AutoNo += 1
                    dRow("Auto") = AutoNo
                End If
            Next

            Return (UpdateDataTable(rs, True))

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetAutoNo() As Integer

        Dim sSql As String
        Dim rs As DataTable

        Try

            ' MAX over an empty table is NULL, so the +1 result is NULL too, handled below.
            sSql = "SELECT MAX(Auto) + 1 FROM  TrnSelectedBid"
            rs = OpenDataTable(sSql, TableName, True)
            ' An empty table starts numbering at 1.
            If IsDBNull(rs.Rows(0).Item(0)) Then
                Return (1)
            Else
                Return (CInt(rs.Rows(0).Item(0)))
            End If

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAutoNo", gModuleName, True)
        End Try

    End Function

    Public Function GetAuctionsForReceive(ByVal sCurrency As String, ByVal BranchCode As Integer) As DataTable

        Dim sSql As String
        GetAuctionsForReceive = Nothing
        Try
            sSql = ""
            ' Currency reports CurrencyFrom for type 1 ('Buy') and CurrencyTo for type 2 ('Sell').
            ' AuctionTypeDesc is NULL for any other type.
            sSql = "SELECT a.*,CASE WHEN a.AuctionType=1 THEN a.CurrencyFrom WHEN a.AuctionType=2 THEN a.CurrencyTo END As Currency,CASE WHEN a.AuctionType=1 THEN 'Buy' WHEN a.AuctionType=2 THEN 'Sell' END As AuctionTypeDesc "
            sSql = sSql & " FROM AuctionMaster a "
            sSql = sSql & " WHERE " & GetIsNullForSQL & "(a.Authorised,0)=1 AND " & GetIsNullForSQL & "(a.Status,0)=1 AND a.BranchCode=" & BranchCode

            ' The currency is upper-cased and its quotes doubled, and the columns are upper-cased
            ' too, so matching ignores case.
            sSql = sSql & " AND ((a.AuctionType=1 AND UPPER(CurrencyFrom)='" & sCurrency.ToUpper.Replace("'", "''") & "') " & _
            "OR (a.AuctionType=2 AND UPPER(CurrencyTo)='" & sCurrency.ToUpper.Replace("'", "''") & "')) "
            sSql = sSql & " AND a.AuctionNumber IN( "
            ' An auction is listed when at least one of its bids still has IsReceive 0 (NULL
            ' counts as 0).
            sSql = sSql & " SELECT DISTINCT AuctionNumber FROM TrnSelectedBid " & _
            "WHERE " & GetIsNullForSQL() & "(IsReceive,0)=0 "
            sSql = sSql & " ) "

            GetAuctionsForReceive = OpenDataTable(sSql, "", True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAuctionsForReceive", gModuleName, True)
        End Try

    End Function

    Public Function GetAuctionsForPayment(ByVal sCurrency As String, ByVal BranchCode As Integer) As DataTable

        Dim sSql As String
        GetAuctionsForPayment = Nothing
        Try

            sSql = String.Empty
            ' Mirror of GetAuctionsForReceive: type 2 now reports CurrencyFrom and type 1
            ' CurrencyTo, while the Buy/Sell labels stay the same.
            sSql = "SELECT a.*,CASE WHEN a.AuctionType=2 THEN a.CurrencyFrom WHEN a.AuctionType=1 THEN a.CurrencyTo END As Currency,CASE WHEN a.AuctionType=1 THEN 'Buy' WHEN a.AuctionType=2 THEN 'Sell' END As AuctionTypeDesc "
            sSql = sSql & " FROM AuctionMaster a "
            sSql = sSql & " WHERE " & GetIsNullForSQL & "(a.Authorised,0)=1 AND " & GetIsNullForSQL & "(a.Status,0)=1 AND a.BranchCode=" & BranchCode

            sSql = sSql & " AND ((a.AuctionType=2 AND UPPER(CurrencyFrom)='" & sCurrency.ToUpper.Replace("'", "''") & "') " & _
            "OR (a.AuctionType=1 AND UPPER(CurrencyTo)='" & sCurrency.ToUpper.Replace("'", "''") & "')) "
            sSql = sSql & " AND a.AuctionNumber IN( "
            ' An auction qualifies when at least one of its bids has IsReceive 2 and IsPayment 0.
            sSql = sSql & " SELECT DISTINCT AuctionNumber FROM TrnSelectedBid " & _
                      "WHERE " & GetIsNullForSQL() & "(IsReceive,0)=2 AND " & GetIsNullForSQL() & "(IsPayment,0)=0 "
            sSql = sSql & " ) "

            GetAuctionsForPayment = OpenDataTable(sSql, "", True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAuctionsForPayment", gModuleName, True)
        End Try

    End Function

    Public Function GetAuctionBidsForReceive(ByVal AuctionNo As Long) As DataTable

        Dim sSql As String
        GetAuctionBidsForReceive = Nothing
        Try
            sSql = ""
            ' For receive, a type 1 bid totals its Amount and a type 2 bid totals Amount times
            ' Rate. With Amount 100 and Rate 1.5, type 2 gives 150.
            sSql = " SELECT a.Auto,a.AuctionNumber,b.BidderName as BidderName,a.LicenseNumber,a.BidFormNumber,a.Amount,a.Rate," & _
            "CASE WHEN c.AuctionType=1 THEN a.Amount " & _
            "WHEN c.AuctionType=2 THEN (a.Amount * a.Rate) " & _
            "END AS TotalAmount "
            ' The outer join keeps bids with no BidderMaster match, whose BidderName is NULL.
            ' AuctionMaster is joined through the WHERE clause, so bids without an auction are
            ' dropped.
            sSql = sSql & " FROM TrnSelectedBid a LEFT OUTER JOIN BidderMaster b ON a.LicenseNumber=b.LicenseNumber,AuctionMaster c "
            sSql = sSql & " WHERE a.AuctionNumber=c.AuctionNumber AND " & GetIsNullForSQL & "(a.IsReceive,0)=0 AND c.AuctionNumber=" & AuctionNo
            ' Sorts on the BidderMaster column, so unmatched bids, with a NULL key, group
            ' together.
            sSql = sSql & " ORDER BY b.LicenseNumber "

            GetAuctionBidsForReceive = OpenDataTable(sSql, "", True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAuctionBidsForReceive", gModuleName, True)
        End Try

    End Function

    Public Function GetAuctionBidsForPayment(ByVal AuctionNo As Long) As DataTable

        Dim sSql As String
        GetAuctionBidsForPayment = Nothing
        Try
            sSql = ""
            ' Reversed from receive: type 2 totals Amount and type 1 totals Amount times Rate, so
            ' the same 100 at 1.5 gives 150 for type 1 here.
            sSql = " SELECT a.Auto,a.AuctionNumber,b.BidderName as BidderName,a.LicenseNumber,a.BidFormNumber,a.Amount,a.Rate," & _
            "CASE WHEN c.AuctionType=2 THEN a.Amount " & _
            "WHEN c.AuctionType=1 THEN (a.Amount * a.Rate) " & _
            "END AS TotalAmount "
            sSql = sSql & " FROM TrnSelectedBid a LEFT OUTER JOIN BidderMaster b ON a.LicenseNumber=b.LicenseNumber,AuctionMaster c "
            ' Same stage filter as GetAuctionsForPayment, applied per bid.
            sSql = sSql & " WHERE a.AuctionNumber=c.AuctionNumber AND " & GetIsNullForSQL & "(a.IsReceive,0)=2 AND " & GetIsNullForSQL & "(a.IsPayment,0)=0 AND c.AuctionNumber=" & AuctionNo
            sSql = sSql & " ORDER BY b.LicenseNumber "

            GetAuctionBidsForPayment = OpenDataTable(sSql, "", True)

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAuctionBidsForPayment", gModuleName, True)
        End Try

    End Function

    Public Function GetRecordByReceiveDailyAuto(ByVal ReceiveDailyAuto As Long, ByVal BranchCode As Integer, ByVal ReceiveDate As Date) As DataTable

        Dim sSql As String

        Try
            ' The date is formatted with SQLDATEFORMAT(False) and quoted. A row matches only when
            ' ReceiveDailyAuto, BranchCode and ReceiveDate all agree.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TrnSelectedBid a " & _
                "WHERE a.ReceiveDailyAuto=" & ReceiveDailyAuto & " AND a.BranchCode=" & BranchCode & " AND a.ReceiveDate='" & ReceiveDate.ToString(SQLDATEFORMAT(False)) & "'"

            Return (OpenDataTable(sSql, TableName, True))

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetRecordByReceiveDailyAuto", gModuleName, True)
        End Try

    End Function

    Public Function GetRecordByPaymentDailyAuto(ByVal PaymentDailyAuto As Long, ByVal BranchCode As Integer, ByVal PaymentDate As Date) As DataTable

        Dim sSql As String

        Try
            ' Same lookup as GetRecordByReceiveDailyAuto, keyed on the payment columns instead.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TrnSelectedBid a " & _
                "WHERE a.PaymentDailyAuto=" & PaymentDailyAuto & " AND a.BranchCode=" & BranchCode & " AND a.PaymentDate='" & PaymentDate.ToString(SQLDATEFORMAT(False)) & "'"

            Return (OpenDataTable(sSql, TableName, True))

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetRecordByPaymentDailyAuto", gModuleName, True)
        End Try

    End Function

#End Region

End Class
