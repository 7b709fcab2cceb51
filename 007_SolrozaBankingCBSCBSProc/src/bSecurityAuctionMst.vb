' Loads, holds and saves one security auction master record, keeping each column in a private
' field exposed through a plain property. GetRecord and GetRecordByDailyAuto ask
' dSecurityAuctionMst for a DataTable and keep it in RsMain. When that table has rows, they copy
' row 0 into the fields through FillProperties. InsertUpdateRecord runs the reverse path: it makes
' sure RsMain exists, adds a blank row for an insert, copies the fields into row 0 through FillRs
' and hands the whole table back to dSecurityAuctionMst. RsMain is the state these methods share,
' so an update expects an earlier load on the same instance, while an insert can start on a fresh
' one.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions.clsFunctions

''' <summary>
''' Holds no connection of its own. Each load or save creates a new dSecurityAuctionMst for that one
''' call, and every failure is wrapped by LANVOVEXError with the method name and rethrown.
''' </summary>
Public Class bSecurityAuctionMst
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed as the module name to LANVOVEXError in every error handler of this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityAuctionMst"


    ''' <summary>
    ''' Holds the table last returned by the data layer, or the one prepared in InsertUpdateRecord,
    ''' and only row 0 is ever read or written. It stays Nothing until a load or save. The code
    ''' refers to it as RsMain, which is this same field because VB names are case-insensitive.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Holds the key that GetRecord passes to the data layer. FillRs writes it back unchanged,
    ''' including 0.
    ''' </summary>
    Private mvarAutoNo As Integer

    Private mvarBranchCode As Integer

    Private mvarAuctionDate As Date

    Private mvarAcNo As Long

    Private mvarSecurityValue As Decimal

    Private mvarLoanAmount As Decimal

    Private mvarOutstandingBalance As Decimal

    Private mvarEntryDate As Date

    Private mvarEntryOpr As Integer

    Private mvarEntryNode As Integer

    Private mvarEntryTime As Date

    ''' <summary>
    ''' Both values are Short flags copied to and from the row unchanged. This class never
    ''' interprets their values.
    ''' </summary>
    Private mvarAuthorised As Short

    Private mvarStatus As Short

    Private mvarAuthoDate As Date

    Private mvarAuthoOpr As Integer

    Private mvarAuthoNode As Integer

    Private mvarAuthoTime As Date

    Private mvarCancelDate As Date

    Private mvarCancelOpr As Integer

    Private mvarCancelNode As Integer

    Private mvarCancelTime As Date

    Private mvarCancelRemarks As String

    Private mvarCancelAuthDate As Date

    Private mvarCancelAuthOpr As Integer

    Private mvarCancelAuthNode As Integer

    Private mvarCancelAuthTime As Date

    Private mvarSettleDate As Date

    Private mvarSettleOpr As Integer

    Private mvarSettleNode As Integer

    Private mvarSettleTime As Date

    Private mvarSettlementAmt As Decimal

    Private mvarSettleAuthDate As Date

    Private mvarSettleAuthOpr As Integer

    Private mvarSettleAuthNode As Integer

    Private mvarSettleAuthTime As Date

    ''' <summary>
    ''' Together with the branch and a transaction date, this value locates a record in
    ''' GetRecordByDailyAuto. FillRs writes it even when it is 0.
    ''' </summary>
    Private mvarDailyAuto As Integer

    ''' <summary>
    ''' Each property below only stores or returns its field, with no checks. A change reaches the
    ''' database only when InsertUpdateRecord copies it into RsMain through FillRs.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(value As Integer)
            mvarAutoNo = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property AuctionDate() As Date
        Get
            AuctionDate = mvarAuctionDate
        End Get
        Set(value As Date)
            mvarAuctionDate = value
        End Set
    End Property

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(value As Long)
            mvarAcNo = value
        End Set
    End Property

    Public Property SecurityValue() As Decimal
        Get
            SecurityValue = mvarSecurityValue
        End Get
        Set(value As Decimal)
            mvarSecurityValue = value
        End Set
    End Property
    Public Property LoanAmount() As Decimal
        Get
            LoanAmount = mvarLoanAmount
        End Get
        Set(value As Decimal)
            mvarLoanAmount = value
        End Set
    End Property

    Public Property OutstandingBalance() As Decimal
        Get
            OutstandingBalance = mvarOutstandingBalance
        End Get
        Set(value As Decimal)
            mvarOutstandingBalance = value
        End Set
    End Property

    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(value As Date)
            mvarEntryDate = value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(value As Integer)
            mvarEntryOpr = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(value As Date)
            mvarEntryTime = value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property AuthoDate() As Date
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(value As Date)
            mvarAuthoDate = value
        End Set
    End Property

    Public Property AuthoOpr() As Integer
        Get
            AuthoOpr = mvarAuthoOpr
        End Get
        Set(value As Integer)
            mvarAuthoOpr = value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(value As Integer)
            mvarAuthoNode = value
        End Set
    End Property

    Public Property AuthoTime() As Date
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(value As Date)
            mvarAuthoTime = value
        End Set
    End Property

    Public Property CancelDate() As Date
        Get
            CancelDate = mvarCancelDate
        End Get
        Set(value As Date)
            mvarCancelDate = value
        End Set
    End Property

    Public Property CancelOpr() As Integer
        Get
            CancelOpr = mvarCancelOpr
        End Get
        Set(value As Integer)
            mvarCancelOpr = value
        End Set
    End Property

    Public Property CancelNode() As Integer
        Get
            CancelNode = mvarCancelNode
        End Get
        Set(value As Integer)
            mvarCancelNode = value
        End Set
    End Property

    Public Property CancelTime() As Date
        Get
            CancelTime = mvarCancelTime
        End Get
        Set(value As Date)
            mvarCancelTime = value
        End Set
    End Property

    Public Property CancelRemarks() As String
        Get
            CancelRemarks = mvarCancelRemarks
        End Get
        Set(value As String)
            mvarCancelRemarks = value
        End Set
    End Property

    Public Property CancelAuthDate() As Date
        Get
            CancelAuthDate = mvarCancelAuthDate
        End Get
        Set(value As Date)
            mvarCancelAuthDate = value
        End Set
    End Property

    Public Property CancelAuthOpr() As Integer
        Get
            CancelAuthOpr = mvarCancelAuthOpr
        End Get
        Set(value As Integer)
            mvarCancelAuthOpr = value
        End Set
    End Property

    Public Property CancelAuthNode() As Integer
        Get
            CancelAuthNode = mvarCancelAuthNode
        End Get
        Set(value As Integer)
            mvarCancelAuthNode = value
        End Set
    End Property

    Public Property CancelAuthTime() As Date
        Get
            CancelAuthTime = mvarCancelAuthTime
        End Get
        Set(value As Date)
            mvarCancelAuthTime = value
        End Set
    End Property

    Public Property SettleDate() As Date
        Get
            SettleDate = mvarSettleDate
        End Get
        Set(value As Date)
            mvarSettleDate = value
        End Set
    End Property


    Public Property SettleOpr() As Integer
        Get
            SettleOpr = mvarSettleOpr
        End Get
        Set(value As Integer)
            mvarSettleOpr = value
        End Set
    End Property


    Public Property SettleNode() As Integer
        Get
            SettleNode = mvarSettleNode
        End Get
        Set(value As Integer)
            mvarSettleNode = value
        End Set
    End Property


    Public Property SettleTime() As Date
        Get
            SettleTime = mvarSettleTime
        End Get
        Set(value As Date)
            mvarSettleTime = value
        End Set
    End Property

    Public Property SettlementAmt() As Decimal
        Get
            SettlementAmt = mvarSettlementAmt
        End Get
        Set(value As Decimal)
            mvarSettlementAmt = value
        End Set
    End Property


    Public Property SettleAuthDate() As Date
        Get
            SettleAuthDate = mvarSettleAuthDate
        End Get
        Set(value As Date)
            mvarSettleAuthDate = value
        End Set
    End Property

    Public Property SettleAuthOpr() As Integer
        Get
            SettleAuthOpr = mvarSettleAuthOpr
        End Get
        Set(value As Integer)
            mvarSettleAuthOpr = value
        End Set
    End Property

    Public Property SettleAuthNode() As Integer
        Get
            SettleAuthNode = mvarSettleAuthNode
        End Get
        Set(value As Integer)
            mvarSettleAuthNode = value
        End Set
    End Property


    Public Property SettleAuthTime() As Date
        Get
            SettleAuthTime = mvarSettleAuthTime
        End Get
        Set(value As Date)
            mvarSettleAuthTime = value
        End Set
    End Property


    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(value As Integer)
            mvarDailyAuto = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of RsMain into the fields. A DBNull becomes 0 for numeric columns and "" for
    ''' CancelRemarks, and every date column is passed through GetDateFromDB. Both loaders check the
    ''' row count first, because an empty table would fail at Rows(0).
    ''' </summary>
    Private Sub FillProperties()
        Try
            With RsMain
                ' IIf evaluates both arms, but reading a DBNull cell does not throw. Its Object
                ' result is converted to the field's type on assignment, so a DBNull AutoNo
                ' becomes 0 and a stored 42 stays 42.
                mvarAutoNo = IIf(IsDBNull(.Rows(0)("AutoNo")), 0, .Rows(0)("AutoNo"))
                mvarBranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                mvarAuctionDate = GetDateFromDB(.Rows(0)("AuctionDate"))
                mvarAcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
                mvarSecurityValue = IIf(IsDBNull(.Rows(0)("SecurityValue")), 0, .Rows(0)("SecurityValue"))
                mvarLoanAmount = IIf(IsDBNull(.Rows(0)("LoanAmount")), 0, .Rows(0)("LoanAmount"))
                mvarOutstandingBalance = IIf(IsDBNull(.Rows(0)("OutstandingBalance")), 0, .Rows(0)("OutstandingBalance"))
                mvarEntryDate = GetDateFromDB(.Rows(0)("EntryDate"))
                mvarEntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr"))
                mvarEntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                mvarEntryTime = GetDateFromDB(.Rows(0)("EntryTime"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                mvarStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                mvarAuthoDate = GetDateFromDB(.Rows(0)("AuthoDate"))
                mvarAuthoOpr = IIf(IsDBNull(.Rows(0)("AuthoOpr")), 0, .Rows(0)("AuthoOpr"))
                mvarAuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                mvarAuthoTime = GetDateFromDB(.Rows(0)("AuthoTime"))
                mvarCancelDate = GetDateFromDB(.Rows(0)("CancelDate"))
                mvarCancelOpr = IIf(IsDBNull(.Rows(0)("CancelOpr")), 0, .Rows(0)("CancelOpr"))
                mvarCancelNode = IIf(IsDBNull(.Rows(0)("CancelNode")), 0, .Rows(0)("CancelNode"))
                mvarCancelTime = GetDateFromDB(.Rows(0)("CancelTime"))
                ' A null remark becomes an empty string here, and FillRs turns it back into DBNull
                ' on save.
                mvarCancelRemarks = IIf(IsDBNull(.Rows(0)("CancelRemarks")), "", .Rows(0)("CancelRemarks"))
                mvarCancelAuthDate = GetDateFromDB(.Rows(0)("CancelAuthDate"))
                mvarCancelAuthOpr = IIf(IsDBNull(.Rows(0)("CancelAuthOpr")), 0, .Rows(0)("CancelAuthOpr"))
                mvarCancelAuthNode = IIf(IsDBNull(.Rows(0)("CancelAuthNode")), 0, .Rows(0)("CancelAuthNode"))
                mvarCancelAuthTime = GetDateFromDB(.Rows(0)("CancelAuthTime"))
                mvarSettleDate = GetDateFromDB(.Rows(0)("SettleDate"))
                mvarSettleOpr = IIf(IsDBNull(.Rows(0)("SettleOpr")), 0, .Rows(0)("SettleOpr"))
                mvarSettleNode = IIf(IsDBNull(.Rows(0)("SettleNode")), 0, .Rows(0)("SettleNode"))
                mvarSettleTime = GetDateFromDB(.Rows(0)("SettleTime"))
                mvarSettlementAmt = IIf(IsDBNull(.Rows(0)("SettlementAmt")), 0, .Rows(0)("SettlementAmt"))
                mvarSettleAuthDate = GetDateFromDB(.Rows(0)("SettleAuthDate"))
                mvarSettleAuthOpr = IIf(IsDBNull(.Rows(0)("SettleAuthOpr")), 0, .Rows(0)("SettleAuthOpr"))
                mvarSettleAuthNode = IIf(IsDBNull(.Rows(0)("SettleAuthNode")), 0, .Rows(0)("SettleAuthNode"))
                mvarSettleAuthTime = GetDateFromDB(.Rows(0)("SettleAuthTime"))
                mvarDailyAuto = IIf(IsDBNull(.Rows(0)("DailyAuto")), 0, .Rows(0)("DailyAuto"))
            End With
        Catch objException As Exception
            Throw LANVOVEXError(objException, "FillProperties", gModuleName)
        End Try
    End Sub 'FillProperties

    ''' <summary>
    ''' Writes every field into row 0 of RsMain. The table must already hold a row, or the
    ''' indexing fails and the error goes through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        ' The mapping is not symmetric with FillProperties. Only the authorisation, cancellation
        ' and settlement operator and node numbers, SettlementAmt and CancelRemarks turn their
        ' empty value back into DBNull. So a null AuthoOpr read as 0 is saved as null again, while
        ' a null LoanAmount read as 0 is saved as 0.
        Try
            With RsMain
                .Rows(0)("AutoNo") = mvarAutoNo
                .Rows(0)("BranchCode") = mvarBranchCode
                ' Every date column goes through GetDateForDB, the counterpart of the
                ' GetDateFromDB used when loading.
                .Rows(0)("AuctionDate") = GetDateForDB(mvarAuctionDate)
                .Rows(0)("AcNo") = mvarAcNo
                .Rows(0)("SecurityValue") = mvarSecurityValue
                .Rows(0)("LoanAmount") = mvarLoanAmount
                .Rows(0)("OutstandingBalance") = mvarOutstandingBalance
                .Rows(0)("EntryDate") = GetDateForDB(mvarEntryDate)
                .Rows(0)("EntryOpr") = mvarEntryOpr
                .Rows(0)("EntryNode") = mvarEntryNode
                .Rows(0)("EntryTime") = GetDateForDB(mvarEntryTime)
                .Rows(0)("Authorised") = mvarAuthorised
                .Rows(0)("Status") = mvarStatus
                .Rows(0)("AuthoDate") = GetDateForDB(mvarAuthoDate)
                ' For example, an AuthoOpr of 0 stores DBNull and 17 stores 17, so 0 can never be
                ' saved as an actual operator number in these columns.
                .Rows(0)("AuthoOpr") = IIf(mvarAuthoOpr = 0, DBNull.Value, mvarAuthoOpr)
                .Rows(0)("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                .Rows(0)("AuthoTime") = GetDateForDB(mvarAuthoTime)
                .Rows(0)("CancelDate") = GetDateForDB(mvarCancelDate)
                .Rows(0)("CancelOpr") = IIf(mvarCancelOpr = 0, DBNull.Value, mvarCancelOpr)
                .Rows(0)("CancelNode") = IIf(mvarCancelNode = 0, DBNull.Value, mvarCancelNode)
                .Rows(0)("CancelTime") = GetDateForDB(mvarCancelTime)
                ' In VB a Nothing string also compares equal to "", so a remark that was never set
                ' is stored as DBNull as well.
                .Rows(0)("CancelRemarks") = IIf(mvarCancelRemarks = "", DBNull.Value, mvarCancelRemarks)
                .Rows(0)("CancelAuthDate") = GetDateForDB(mvarCancelAuthDate)
                .Rows(0)("CancelAuthOpr") = IIf(mvarCancelAuthOpr = 0, DBNull.Value, mvarCancelAuthOpr)
                .Rows(0)("CancelAuthNode") = IIf(mvarCancelAuthNode = 0, DBNull.Value, mvarCancelAuthNode)
                .Rows(0)("CancelAuthTime") = GetDateForDB(mvarCancelAuthTime)
                .Rows(0)("SettleDate") = GetDateForDB(mvarSettleDate)
                .Rows(0)("SettleOpr") = IIf(mvarSettleOpr = 0, DBNull.Value, mvarSettleOpr)
                .Rows(0)("SettleNode") = IIf(mvarSettleNode = 0, DBNull.Value, mvarSettleNode)
                .Rows(0)("SettleTime") = GetDateForDB(mvarSettleTime)
                ' A settlement amount of exactly 0 is saved as null, while 1500.00 is saved as
                ' 1500.00.
                .Rows(0)("SettlementAmt") = IIf(mvarSettlementAmt = 0, DBNull.Value, mvarSettlementAmt)
                .Rows(0)("SettleAuthDate") = GetDateForDB(mvarSettleAuthDate)
                .Rows(0)("SettleAuthOpr") = IIf(mvarSettleAuthOpr = 0, DBNull.Value, mvarSettleAuthOpr)
                ' Reads through the SettleAuthNode property instead of the field. The getter
                ' returns mvarSettleAuthNode, so the stored value is the same.
                .Rows(0)("SettleAuthNode") = IIf(SettleAuthNode = 0, DBNull.Value, SettleAuthNode)
                .Rows(0)("SettleAuthTime") = GetDateForDB(mvarSettleAuthTime)
                ' Unlike the operator and node columns, DailyAuto is written as is, so 0 stays 0.
                .Rows(0)("DailyAuto") = mvarDailyAuto

            End With
        Catch objException As Exception
            Throw LANVOVEXError(objException, "FillRs", gModuleName)
        End Try
    End Sub 'FillRs

    ''' <summary>
    ''' Loads the record with key pAutoNo into RsMain and the properties. It returns True only when
    ''' a row came back. With no row it returns the default False, RsMain holds the empty table and
    ''' the properties keep whatever values they had before.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Try

            Dim objDSecurityAuctionMst As New dSecurityAuctionMst
            ' The returned table replaces any table loaded earlier, so a later update writes into
            ' this result.
            RsMain = objDSecurityAuctionMst.GetRecord(pAutoNo)

            ' This guard is needed because FillProperties reads Rows(0) without checking.
            If RsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

            objDSecurityAuctionMst = Nothing

        Catch objException As Exception
            Throw LANVOVEXError(objException, "GetRecord", gModuleName)
        End Try
    End Function 'GetRecord

    ''' <summary>
    ''' Saves the current property values. For Insert, a new row is added and filled. For any other
    ''' mode, row 0 of the table loaded earlier is overwritten, so an update needs a prior GetRecord
    ''' or GetRecordByDailyAuto on this instance. The result is whatever the data layer's
    ''' InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objDSecurityAuctionMst As dSecurityAuctionMst

        Try
            objDSecurityAuctionMst = New dSecurityAuctionMst
            ' On an instance that has never loaded, GetRecord(0) replaces the new empty table with
            ' the one the data layer returns for key 0. FillRs indexes columns by name, so the
            ' table it writes into must carry those columns.
            If RsMain Is Nothing Then
                RsMain = New DataTable
                GetRecord(0)
            End If

            ' NewRow only builds a row shaped like the table, and Rows.Add is what places it. On
            ' an empty table it lands at index 0, which is where FillRs writes.
            If UpdateMode = DataUpdateEnum.Insert Then RsMain.Rows.Add(RsMain.NewRow())

            ' This copy must follow the row step, since FillRs needs a row 0 to exist.
            FillRs()

            ' The whole table goes to the data layer in one call, including the row added above
            ' and the values FillRs just set.
            InsertUpdateRecord = objDSecurityAuctionMst.InsertUpdateRecord(RsMain)
            objDSecurityAuctionMst = Nothing

        Catch objException As Exception
            Throw LANVOVEXError(objException, "InsertUpdateRecord", gModuleName)
        Finally
            ' Clears the reference on both the success and the error path.
            objDSecurityAuctionMst = Nothing
        End Try
    End Function 'InsertUpdateRecord

    ''' <summary>
    ''' Follows the same load path as GetRecord, but finds the record by branch, daily number and
    ''' transaction date. If several rows come back, only the first is copied into the properties.
    ''' On no match it returns False and leaves the properties unchanged.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pBranchCode As Integer, ByVal pDailyAuto As Integer, ByVal pTrnDate As Date) As Boolean
        Try
            Dim objDSecurityAuctionMst As New dSecurityAuctionMst
            RsMain = objDSecurityAuctionMst.GetRecordByDailyAuto(pBranchCode, pDailyAuto, pTrnDate)

            ' FillProperties reads Rows(0) unconditionally, so an empty result must skip it here
            ' as well.
            If RsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByDailyAuto = True
            End If
            objDSecurityAuctionMst = Nothing
        Catch objException As Exception
            Throw LANVOVEXError(objException, "GetRecordByDailyAuto", gModuleName)
        End Try
    End Function

End Class
