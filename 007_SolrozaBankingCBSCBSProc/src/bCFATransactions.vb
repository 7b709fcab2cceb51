' Keeps one transaction record as properties and moves it between those properties and row 0 of
' the DataTable rsMain, which is read and saved through dCFATransactions. GetRecord loads rsMain
' and copies its first row into the properties with FillProperties. InsertUpdateRecord does the
' reverse: it copies the properties into the row with FillRs, hands the whole table to the data
' layer, and then reads the row back. Because rsMain is kept between calls, an update writes into
' the row that the last successful GetRecord loaded. The remaining public methods pass their
' arguments to dCFATransactions and return its result, wrapping any exception with LANVOVEXError.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions

''' <summary>
''' Each instance works on one record at a time through the shared rsMain table, so one object
''' should not be used for two records at once.
''' </summary>
Public Class bCFATransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so a wrapped error names this class as its source.
    ''' </summary>
    Private Const gmodulename As String = "Solroza.Banking.CBS.CBSProc.bCFATransactions"

#Region " Public Variables "
    ''' <summary>
    ''' The backing fields hold the record's column values between a load and a save. FillProperties
    ''' and FillRs map them to columns of the same names.
    ''' </summary>
    Private mvarTrnAuto As Integer
    ''' <summary>
    ''' Declared as Object rather than Date so it can hold DBNull.Value. FillProperties stores
    ''' DBNull.Value for a null date, and FillRs writes it back unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarBorrowerAcNo As Double
    Private mvarRBIAcNo As Double
    Private mvarCurrentAcNo As Double
    Private mvarTrnAmount As Decimal
    Private mvarCRDR As Short
    Private mvarParticulars As String
    Private mvarChqNo As Integer
    ''' <summary>
    ''' Declared as Object so a missing cheque date can travel as DBNull.Value in both directions,
    ''' like TrnDate and LetterDate.
    ''' </summary>
    Private mvarChqDate As Object
    Private mvarDrawalNo As String
    Private mvarDemandNoteNo As String
    Private mvarIsBorrowingTrn As Short
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarEntryNode As Short
    Private mvarOpr As Integer
    Private mvarSpr As Integer
    Private mvarAuthonode As Short
    Private mvarDailyAuto As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarRepayGenerete As Short
    Private mvarBalanceInstAmt As Decimal
    Private mvarTrnType As Short
    Private mvarLetterno As String
    Private mvarLetterDate As Object


    Property TrnAuto() As Integer
        Get
            TrnAuto = mvarTrnAuto
        End Get
        Set(ByVal Value As Integer)
            mvarTrnAuto = Value
        End Set
    End Property
    Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property
    Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Property BorrowerAcNo() As Double
        Get
            BorrowerAcNo = mvarBorrowerAcNo
        End Get
        Set(ByVal Value As Double)
            mvarBorrowerAcNo = Value
        End Set
    End Property
    Property RBIAcNo() As Double
        Get
            RBIAcNo = mvarRBIAcNo
        End Get
        Set(ByVal Value As Double)
            mvarRBIAcNo = Value
        End Set
    End Property
    Property CurrentAcNo() As Double
        Get
            CurrentAcNo = mvarCurrentAcNo
        End Get
        Set(ByVal Value As Double)
            mvarCurrentAcNo = Value
        End Set
    End Property
    Property TrnAmount() As Decimal
        Get
            TrnAmount = mvarTrnAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnAmount = Value
        End Set
    End Property
    Property CRDR() As Short
        Get
            CRDR = mvarCRDR
        End Get
        Set(ByVal Value As Short)
            mvarCRDR = Value
        End Set
    End Property
    Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property
    Property ChqNo() As Integer
        Get
            ChqNo = mvarChqNo
        End Get
        Set(ByVal Value As Integer)
            mvarChqNo = Value
        End Set
    End Property
    Property ChqDate() As Object
        Get
            ChqDate = mvarChqDate
        End Get
        Set(ByVal Value As Object)
            mvarChqDate = Value
        End Set
    End Property
    Property DrawalNo() As String
        Get
            DrawalNo = mvarDrawalNo
        End Get
        Set(ByVal Value As String)
            mvarDrawalNo = Value
        End Set
    End Property
    Property DemandNoteNo() As String
        Get
            DemandNoteNo = mvarDemandNoteNo
        End Get
        Set(ByVal Value As String)
            mvarDemandNoteNo = Value
        End Set
    End Property
    Property IsBorrowingTrn() As Short
        Get
            IsBorrowingTrn = mvarIsBorrowingTrn
        End Get
        Set(ByVal Value As Short)
            mvarIsBorrowingTrn = Value
        End Set
    End Property
    Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property
    Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property
    Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Integer)
            mvarSpr = Value
        End Set
    End Property
    Property Authonode() As Short
        Get
            Authonode = mvarAuthonode
        End Get
        Set(ByVal Value As Short)
            mvarAuthonode = Value
        End Set
    End Property
    Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property
    Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property
    Property RepayGenerete() As Short
        Get
            RepayGenerete = mvarRepayGenerete
        End Get
        Set(ByVal Value As Short)
            mvarRepayGenerete = Value
        End Set
    End Property
    Property BalanceInstAmt() As Decimal
        Get
            BalanceInstAmt = mvarBalanceInstAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarBalanceInstAmt = Value
        End Set
    End Property
    Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Short)
            mvarTrnType = Value
        End Set
    End Property
    Property Letterno() As String
        Get
            Letterno = mvarLetterno
        End Get
        Set(ByVal Value As String)
            mvarLetterno = Value
        End Set
    End Property
    Property LetterDate() As Object
        Get
            LetterDate = mvarLetterDate
        End Get
        Set(ByVal Value As Object)
            mvarLetterDate = Value
        End Set
    End Property
#End Region

    Private message As String
    ''' <summary>
    ''' Holds the table that GetRecord last loaded, or an empty table created for an insert. Both
    ''' fill routines read or write only Rows(0), so any further rows are ignored.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Copies row 0 into the properties and turns each DBNull into a default: 0 for numbers, "" for
    ''' strings, and DBNull.Value for the three date fields. IIf returns Object, so each value is
    ''' converted to the property's type by late binding. For example, a null CRDR becomes 0 and a
    ''' stored 2 becomes the Short 2. If rsMain has no rows, reading Rows(0) throws, and the
    ''' exception is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                TrnAuto = IIf(IsDBNull(.Rows(0).Item("TrnAuto")), 0, .Rows(0).Item("TrnAuto"))
                ' A null date stays DBNull.Value rather than becoming a default date, so FillRs
                ' can write it back as null.
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), System.DBNull.Value, .Rows(0).Item("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                BorrowerAcNo = IIf(IsDBNull(.Rows(0).Item("BorrowerAcNo")), 0, .Rows(0).Item("BorrowerAcNo"))
                RBIAcNo = IIf(IsDBNull(.Rows(0).Item("RBIAcNo")), 0, .Rows(0).Item("RBIAcNo"))
                CurrentAcNo = IIf(IsDBNull(.Rows(0).Item("CurrentAcNo")), 0, .Rows(0).Item("CurrentAcNo"))
                TrnAmount = IIf(IsDBNull(.Rows(0).Item("TrnAmount")), 0, .Rows(0).Item("TrnAmount"))
                CRDR = IIf(IsDBNull(.Rows(0).Item("CRDR")), 0, .Rows(0).Item("CRDR"))
                Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                ChqNo = IIf(IsDBNull(.Rows(0).Item("ChqNo")), 0, .Rows(0).Item("ChqNo"))
                ChqDate = IIf(IsDBNull(.Rows(0).Item("ChqDate")), System.DBNull.Value, .Rows(0).Item("ChqDate"))
                DrawalNo = IIf(IsDBNull(.Rows(0).Item("DrawalNo")), "", .Rows(0).Item("DrawalNo"))
                DemandNoteNo = IIf(IsDBNull(.Rows(0).Item("DemandNoteNo")), "", .Rows(0).Item("DemandNoteNo"))
                IsBorrowingTrn = IIf(IsDBNull(.Rows(0).Item("IsBorrowingTrn")), 0, .Rows(0).Item("IsBorrowingTrn"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Spr = IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr"))
                Authonode = IIf(IsDBNull(.Rows(0).Item("Authonode")), 0, .Rows(0).Item("Authonode"))
                DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
                TDBatchNumber = IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, .Rows(0).Item("TDBatchNumber"))
                RepayGenerete = IIf(IsDBNull(.Rows(0).Item("RepayGenerete")), 0, .Rows(0).Item("RepayGenerete"))
                BalanceInstAmt = IIf(IsDBNull(.Rows(0).Item("BalanceInstAmt")), 0, .Rows(0).Item("BalanceInstAmt"))
                TrnType = IIf(IsDBNull(.Rows(0).Item("TrnType")), 0, .Rows(0).Item("TrnType"))
                Letterno = IIf(IsDBNull(.Rows(0).Item("Letterno")), "", .Rows(0).Item("Letterno"))
                LetterDate = IIf(IsDBNull(.Rows(0).Item("LetterDate")), System.DBNull.Value, .Rows(0).Item("LetterDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gmodulename)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties. For most columns, a zero number or an empty string is
    ''' written as DBNull, so a value of 0 read from a null column goes back as null. AcNo, ChqNo,
    ''' the status and operator flags, and the dates are written exactly as they are, so a 0 in
    ''' those columns is stored as 0 and not as null.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' A new record carries TrnAuto 0, so its key column is sent as DBNull rather than
                ' 0.
                .Rows(0).Item("TrnAuto") = IIf(TrnAuto = 0, System.DBNull.Value, TrnAuto)
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("AcNo") = AcNo
                .Rows(0).Item("BorrowerAcNo") = IIf(BorrowerAcNo = 0, System.DBNull.Value, BorrowerAcNo)
                .Rows(0).Item("RBIAcNo") = IIf(RBIAcNo = 0, System.DBNull.Value, RBIAcNo)
                .Rows(0).Item("CurrentAcNo") = IIf(CurrentAcNo = 0, System.DBNull.Value, CurrentAcNo)
                ' A TrnAmount of 0 is stored as null. When the row is read back it becomes 0
                ' again, so the property round-trips, but the column itself never holds 0.
                .Rows(0).Item("TrnAmount") = IIf(TrnAmount = 0, System.DBNull.Value, TrnAmount)
                .Rows(0).Item("CRDR") = IIf(CRDR = 0, System.DBNull.Value, CRDR)
                .Rows(0).Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
                ' ChqNo is written without the zero-to-null mapping, so a record with no cheque
                ' stores 0 here.
                .Rows(0).Item("ChqNo") = ChqNo
                .Rows(0).Item("ChqDate") = ChqDate
                .Rows(0).Item("DrawalNo") = IIf(DrawalNo = "", System.DBNull.Value, DrawalNo)
                .Rows(0).Item("DemandNoteNo") = IIf(DemandNoteNo = "", System.DBNull.Value, DemandNoteNo)
                ' These flag and operator columns keep 0 as 0 because they are assigned directly
                ' without IIf.
                .Rows(0).Item("IsBorrowingTrn") = IsBorrowingTrn
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("EntryNode") = EntryNode
                .Rows(0).Item("Opr") = Opr
                .Rows(0).Item("Spr") = Spr
                .Rows(0).Item("Authonode") = Authonode
                .Rows(0).Item("DailyAuto") = IIf(DailyAuto = 0, System.DBNull.Value, DailyAuto)
                .Rows(0).Item("TDBatchNumber") = IIf(TDBatchNumber = 0, System.DBNull.Value, TDBatchNumber)
                .Rows(0).Item("RepayGenerete") = IIf(RepayGenerete = 0, System.DBNull.Value, RepayGenerete)
                .Rows(0).Item("BalanceInstAmt") = IIf(BalanceInstAmt = 0, System.DBNull.Value, BalanceInstAmt)
                .Rows(0).Item("TrnType") = IIf(TrnType = 0, System.DBNull.Value, TrnType)
                .Rows(0).Item("Letterno") = IIf(Letterno = "", System.DBNull.Value, Letterno)
                .Rows(0).Item("LetterDate") = LetterDate
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gmodulename)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and loads the properties when the data layer returns at least one row. Only the
    ''' first row is used. When no row comes back, it returns False and leaves the properties as
    ''' they were, but rsMain is still replaced by the empty result. The condition string is passed
    ''' empty, and the key goes on by reference.
    ''' </summary>
    Public Function GetRecord(ByRef mTrnAuto As Integer) As Boolean
        Try
            message = ""
            Dim dCFATransactions As dCFATransactions
            Dim pCondtion As String = ""
            dCFATransactions = New dCFATransactions
            rsMain = dCFATransactions.GetRecord(mTrnAuto, pCondtion)
            ' An empty result skips FillProperties, which would otherwise throw on Rows(0).
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gmodulename)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. Update mode requires an earlier GetRecord that returned True,
    ''' because FillRs writes to the first row of rsMain and fails when there is none. The error is
    ''' then rethrown through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dCFATransactions As dCFATransactions
        Dim m As Boolean
        Dim nRow As DataRow
        message = ""
        Try
            dCFATransactions = New dCFATransactions
            ' Guarantees a table object exists before either mode touches rsMain. In update mode,
            ' a fresh empty table here means FillRs finds no Rows(0).
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Called for its effect on rsMain: the table returned for key 0 supplies the
                ' columns that NewRow needs, and its Boolean result is ignored. An insert relies
                ' on this lookup returning no row. In that case the row added next is row 0, which
                ' is the row FillRs fills.
                Call GetRecord(0)
                nRow = rsMain.NewRow
                rsMain.Rows.Add(nRow)
            End If
            ' In insert mode this fills the newly added row. In update mode it overwrites the
            ' loaded row with the current property values.
            FillRs()
            ' The table, not just the values, goes to the data layer, so the row's state and
            ' contents decide what is saved. The data layer's Boolean result becomes this method's
            ' return value.
            m = (dCFATransactions.InsertUpdateRecord(rsMain))
            ' Reads row 0 back after the save, so the properties reflect the row as it now stands.
            ' Columns that FillRs turned into DBNull come back as 0 or "", and any value the data
            ' layer put into the row also appears in the properties.
            FillProperties()
            dCFATransactions = Nothing
            Return m
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gmodulename)
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer number, account type and working date straight to the data layer and
    ''' returns its table. pRsResult starts as Nothing, and the catch always rethrows, so the return
    ''' line is reached only after a successful call.
    ''' </summary>
    Public Function GetAcNoListByCustNoAndAcType(ByVal pCustNo As Integer, ByVal pAcType As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim pRsResult As DataTable = Nothing
        Try
            Dim mObjectBCustomerProduct As New dCFATransactions
            pRsResult = mObjectBCustomerProduct.GetAcNoListByCustNoAndAcType(pCustNo, pAcType, pWorkingDate)
            mObjectBCustomerProduct = Nothing
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcNoListByCustNoAndAcType", gmodulename)
        End Try
        Return pRsResult
    End Function
    ''' <summary>
    ''' Sends the SQL text unchanged to the data layer and returns the Integer it reports. No
    ''' statement checking is done here.
    ''' </summary>
    Public Function ExecuteSQL(ByVal mstrSql As String) As Integer
        Try
            Dim mObjectBCustomerProduct As New dCFATransactions
            Return mObjectBCustomerProduct.ExecuteSQl(mstrSql)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "ExecuteSQL", gmodulename)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the given working date. An exception is rethrown wrapped,
    ''' never swallowed, so the result is either a table from the data layer or an error.
    ''' </summary>
    Public Function GetCFARePaymentList(ByVal workingDate As Date) As DataTable
        Dim pRsResult As DataTable = Nothing

        Try
            Dim mObjectBCustomerProduct As New dCFATransactions
            pRsResult = mObjectBCustomerProduct.GetCFARePaymentList(workingDate)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCFARePaymentList", gmodulename)
        End Try
        Return pRsResult
    End Function

    ''' <summary>
    ''' Works the same way as GetCFARePaymentList, but asks the data layer for the list used when
    ''' deleting, for the given working date.
    ''' </summary>
    Public Function GetCFARePaymentListForDeletion(ByVal workingDate As Date) As DataTable
        Dim pRsResult As DataTable = Nothing

        Try
            Dim mObjectBCustomerProduct As New dCFATransactions
            pRsResult = mObjectBCustomerProduct.GetCFARePaymentListForDeletion(workingDate)
        Catch Ex As Exception
            ' Errors from this method are wrapped under the name GetCFARePaymentListForUpdate, so
            ' that is the label that appears in the wrapped error.
            Throw LANVOVEXError(Ex, "GetCFARePaymentListForUpdate", gmodulename)
        End Try
        Return pRsResult
    End Function

    ''' <summary>
    ''' Returns the string the data layer gives for the account number. The Finally block runs after
    ''' the return value has been computed, so clearing the local variable does not affect what is
    ''' returned.
    ''' </summary>
    Public Function GetOldAcNo(ByVal pAcno As Double) As String

        Dim mobjCFATransaction As dCFATransactions
        Try

            mobjCFATransaction = New dCFATransactions

            Return mobjCFATransaction.GetOldAcNo(pAcno)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOldAcNo", gmodulename)
        Finally
            mobjCFATransaction = Nothing
        End Try

    End Function

End Class
