' Holds one customer's additional-information record as properties and moves it to and from a
' one-row DataTable that the data-layer class dCustAdditonalInfo reads and saves. GetRecord loads
' the table into rsMain and copies row 0 into the fields. InsertUpdateRecord takes one of two
' paths. For an update it first compares the still-unchanged row 0 with the properties to write
' change-history entries, then copies the properties into row 0 and hands the table over. For an
' insert it builds a fresh table with one blank row and writes no history.
' ReverseCustAdditionalInfo replays history rows by reloading each record and writing back the
' recorded old value.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports Functions.CheckDatas

Public Class bCustAdditionalInfo
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that errors raised in this class are tagged with its name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustAdditionalInfo"

    ''' <summary>
    ''' Shared by every method: row 0 holds the last loaded or saved values, and the properties act
    ''' as the edit buffer. It starts as an empty table with no rows, so an update or FillProperties
    ''' call before GetRecord has filled it finds no row 0 and fails through LANVOVEXError.
    ''' </summary>
    Dim rsMain As DataTable = New DataTable
    ''' <summary>
    ''' Written by FillRs and compared by no history check. RecordChanges also uses it as the
    ''' customer code to look up the branch and as the record key passed to every history entry.
    ''' </summary>
    Private mvarCode As Integer
    Private mvarFatherName As String
    Private mvarPlaceOfBrith As String
    Private mvarEmployerName As String
    Private mvarEmployerPosition As String
    Private mvarEmployerAdd1 As String
    Private mvarEmployerAdd2 As String
    Private mvarEmployerAdd3 As String
    Private mvarEmployerContactNo As String
    ''' <summary>
    ''' Int16 flag. RecordChanges reports 0 as "No" and any other value as "Yes", and FillProperties
    ''' turns a null column into 0. DocReceOfArticleifIncor and BoardResoluAuthoOpenOfAc follow the
    ''' same convention.
    ''' </summary>
    Private mvarRelatedtoBankStaff As Int16
    Private mvarStaffName As String
    Private mvarPanNoChangeTinNo As String
    Private mvarPrniciplePlaceOfOper As String
    Private mvarDocReceOfArticleifIncor As Int16
    Private mvarNatureOfBusiness As String
    Private mvarOwnerOfBusiness As String
    Private mvarOwnerShipType As String
    Private mvarBoardResoluAuthoOpenOfAc As Int16
    Private mvarLetterofRefeNoofMini As String
    Private mvarAuthoAgencyType As String
    ''' <summary>
    ''' Declared without a type, so it holds an Object. It is always filled and written through
    ''' GetDateForDB, never with an IsDBNull test like the other fields.
    ''' </summary>
    Private mvarAuthoAgencyDate
    Private mvarAuthoAgencyNo As String
    Private mvarIBAN As String
    Private mvarTanNo As String
    ''' <summary>
    ''' Backs the NationalTinNo property and the "NationalTinNo" column despite the doubled suffix
    ''' in its own name.
    ''' </summary>
    Private mvarNationalTinNoNo As String
    Private mvarContactMobileno As String
    ''' <summary>
    ''' Setting Code does not reload anything. RecordChanges reads it to find the customer's branch,
    ''' so it must name an existing customer before an update.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property FatherName() As String
        Get
            FatherName = mvarFatherName
        End Get
        Set(ByVal Value As String)
            mvarFatherName = Value
        End Set
    End Property
    Public Property IBAN() As String
        Get
            IBAN = mvarIBAN
        End Get
        Set(ByVal Value As String)
            mvarIBAN = Value
        End Set
    End Property

    Public Property PlaceOfBrith() As String
        Get
            PlaceOfBrith = mvarPlaceOfBrith
        End Get
        Set(ByVal Value As String)
            mvarPlaceOfBrith = Value
        End Set
    End Property

    Public Property EmployerName() As String
        Get
            EmployerName = mvarEmployerName
        End Get
        Set(ByVal Value As String)
            mvarEmployerName = Value
        End Set
    End Property

    Public Property EmployerPosition() As String
        Get
            EmployerPosition = mvarEmployerPosition
        End Get
        Set(ByVal Value As String)
            mvarEmployerPosition = Value
        End Set
    End Property

    Public Property EmployerAdd1() As String
        Get
            EmployerAdd1 = mvarEmployerAdd1
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd1 = Value
        End Set
    End Property

    Public Property EmployerAdd2() As String
        Get
            EmployerAdd2 = mvarEmployerAdd2
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd2 = Value
        End Set
    End Property

    Public Property EmployerAdd3() As String
        Get
            EmployerAdd3 = mvarEmployerAdd3
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd3 = Value
        End Set
    End Property

    Public Property EmployerContactNo() As String
        Get
            EmployerContactNo = mvarEmployerContactNo
        End Get
        Set(ByVal Value As String)
            mvarEmployerContactNo = Value
        End Set
    End Property

    Public Property RelatedtoBankStaff() As Int16
        Get
            RelatedtoBankStaff = mvarRelatedtoBankStaff
        End Get
        Set(ByVal Value As Int16)
            mvarRelatedtoBankStaff = Value
        End Set
    End Property

    Public Property StaffName() As String
        Get
            StaffName = mvarStaffName
        End Get
        Set(ByVal Value As String)
            mvarStaffName = Value
        End Set
    End Property

    Public Property PanNoChangeTinNo() As String
        Get
            PanNoChangeTinNo = mvarPanNoChangeTinNo
        End Get
        Set(ByVal Value As String)
            mvarPanNoChangeTinNo = Value
        End Set
    End Property

    Public Property PrniciplePlaceOfOper() As String
        Get
            PrniciplePlaceOfOper = mvarPrniciplePlaceOfOper
        End Get
        Set(ByVal Value As String)
            mvarPrniciplePlaceOfOper = Value
        End Set
    End Property

    Public Property DocReceOfArticleifIncor() As Int16
        Get
            DocReceOfArticleifIncor = mvarDocReceOfArticleifIncor
        End Get
        Set(ByVal Value As Int16)
            mvarDocReceOfArticleifIncor = Value
        End Set
    End Property

    Public Property NatureOfBusiness() As String
        Get
            NatureOfBusiness = mvarNatureOfBusiness
        End Get
        Set(ByVal Value As String)
            mvarNatureOfBusiness = Value
        End Set
    End Property

    Public Property OwnerOfBusiness() As String
        Get
            OwnerOfBusiness = mvarOwnerOfBusiness
        End Get
        Set(ByVal Value As String)
            mvarOwnerOfBusiness = Value
        End Set
    End Property

    Public Property OwnerShipType() As String
        Get
            OwnerShipType = mvarOwnerShipType
        End Get
        Set(ByVal Value As String)
            mvarOwnerShipType = Value
        End Set
    End Property

    Public Property BoardResoluAuthoOpenOfAc() As Int16
        Get
            BoardResoluAuthoOpenOfAc = mvarBoardResoluAuthoOpenOfAc
        End Get
        Set(ByVal Value As Int16)
            mvarBoardResoluAuthoOpenOfAc = Value
        End Set
    End Property

    Public Property LetterofRefeNoofMini() As String
        Get
            LetterofRefeNoofMini = mvarLetterofRefeNoofMini
        End Get
        Set(ByVal Value As String)
            mvarLetterofRefeNoofMini = Value
        End Set
    End Property

    Public Property AuthoAgencyType() As String
        Get
            AuthoAgencyType = mvarAuthoAgencyType
        End Get
        Set(ByVal Value As String)
            mvarAuthoAgencyType = Value
        End Set
    End Property

    ''' <summary>
    ''' Untyped, so it accepts and returns an Object. RecordChanges compares its raw value against
    ''' the stored column without passing it through GetDateForDB.
    ''' </summary>
    Public Property AuthoAgencyDate()
        Get
            AuthoAgencyDate = mvarAuthoAgencyDate
        End Get
        Set(ByVal Value)
            mvarAuthoAgencyDate = Value
        End Set
    End Property

    Public Property AuthoAgencyNo() As String
        Get
            AuthoAgencyNo = mvarAuthoAgencyNo
        End Get
        Set(ByVal Value As String)
            mvarAuthoAgencyNo = Value
        End Set
    End Property

    Public Property TanNo() As String
        Get
            TanNo = mvarTanNo
        End Get
        Set(ByVal Value As String)
            mvarTanNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mvarNationalTinNoNo. The name mismatch with its backing field matters only
    ''' when searching the code.
    ''' </summary>
    Public Property NationalTinNo() As String
        Get
            NationalTinNo = mvarNationalTinNoNo
        End Get
        Set(ByVal Value As String)
            mvarNationalTinNoNo = Value
        End Set
    End Property
    Public Property ContactMobileno() As String
        Get
            ContactMobileno = mvarContactMobileno
        End Get
        Set(ByVal Value As String)
            mvarContactMobileno = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the fields. Null text columns become "" and null numeric or flag
    ''' columns become 0. The table must have at least one row and every column named here;
    ''' otherwise the error is rethrown through LANVOVEXError. The callers run this only after a row
    ''' count check or a successful save.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' lrsMain is only a second reference to the same table as rsMain, so writes through it
            ' change rsMain. Setting it to Nothing at the end leaves rsMain untouched.
            Dim lrsMain As DataTable
            lrsMain = rsMain
            ' IIf evaluates both branches, which is harmless here because reading a null column
            ' returns DBNull rather than throwing. The Object result is converted to the field
            ' type at run time, so a value that cannot convert raises an error that the Catch
            ' rethrows.
            mvarCode = IIf(IsDBNull(lrsMain.Rows(0)("code")), 0, lrsMain.Rows(0)("code"))
            mvarFatherName = IIf(IsDBNull(lrsMain.Rows(0)("FatherName")), "", lrsMain.Rows(0)("FatherName"))
            mvarIBAN = IIf(IsDBNull(lrsMain.Rows(0)("IBAN")), "", lrsMain.Rows(0)("IBAN"))
            mvarPlaceOfBrith = IIf(IsDBNull(lrsMain.Rows(0)("PlaceOfBrith")), "", lrsMain.Rows(0)("PlaceOfBrith"))
            mvarEmployerName = IIf(IsDBNull(lrsMain.Rows(0)("EmployerName")), "", lrsMain.Rows(0)("EmployerName"))
            mvarEmployerPosition = IIf(IsDBNull(lrsMain.Rows(0)("EmployerPosition")), "", lrsMain.Rows(0)("EmployerPosition"))
            mvarEmployerAdd1 = IIf(IsDBNull(lrsMain.Rows(0)("EmployerAdd1")), "", lrsMain.Rows(0)("EmployerAdd1"))
            mvarEmployerAdd2 = IIf(IsDBNull(lrsMain.Rows(0)("EmployerAdd2")), "", lrsMain.Rows(0)("EmployerAdd2"))
            mvarEmployerAdd3 = IIf(IsDBNull(lrsMain.Rows(0)("EmployerAdd3")), "", lrsMain.Rows(0)("EmployerAdd3"))
            mvarEmployerContactNo = IIf(IsDBNull(lrsMain.Rows(0)("EmployerContactNo")), "", lrsMain.Rows(0)("EmployerContactNo"))
            ' A null flag column becomes 0, which RecordChanges later treats the same way when it
            ' reads the stored value.
            mvarRelatedtoBankStaff = IIf(IsDBNull(lrsMain.Rows(0)("RelatedtoBankStaff")), 0, lrsMain.Rows(0)("RelatedtoBankStaff"))
            mvarStaffName = IIf(IsDBNull(lrsMain.Rows(0)("StaffName")), "", lrsMain.Rows(0)("StaffName"))
            mvarPanNoChangeTinNo = IIf(IsDBNull(lrsMain.Rows(0)("PanNoChangeTinNo")), "", lrsMain.Rows(0)("PanNoChangeTinNo"))
            mvarPrniciplePlaceOfOper = IIf(IsDBNull(lrsMain.Rows(0)("PrniciplePlaceOfOper")), "", lrsMain.Rows(0)("PrniciplePlaceOfOper"))
            mvarDocReceOfArticleifIncor = IIf(IsDBNull(lrsMain.Rows(0)("DocReceOfArticleifIncor")), 0, lrsMain.Rows(0)("DocReceOfArticleifIncor"))
            mvarNatureOfBusiness = IIf(IsDBNull(lrsMain.Rows(0)("NatureOfBusiness")), "", lrsMain.Rows(0)("NatureOfBusiness"))
            mvarOwnerOfBusiness = IIf(IsDBNull(lrsMain.Rows(0)("OwnerOfBusiness")), "", lrsMain.Rows(0)("OwnerOfBusiness"))
            mvarOwnerShipType = IIf(IsDBNull(lrsMain.Rows(0)("OwnerShipType")), "", lrsMain.Rows(0)("OwnerShipType"))
            mvarBoardResoluAuthoOpenOfAc = IIf(IsDBNull(lrsMain.Rows(0)("BoardResoluAuthoOpenOfAc")), 0, lrsMain.Rows(0)("BoardResoluAuthoOpenOfAc"))
            mvarLetterofRefeNoofMini = IIf(IsDBNull(lrsMain.Rows(0)("LetterofRefeNoofMini")), "", lrsMain.Rows(0)("LetterofRefeNoofMini"))
            mvarAuthoAgencyType = IIf(IsDBNull(lrsMain.Rows(0)("AuthoAgencyType")), "", lrsMain.Rows(0)("AuthoAgencyType"))
            ' The date is the one field converted by GetDateForDB instead of an IsDBNull test.
            ' FillRs applies the same call on the way back, so both directions share that
            ' conversion.
            mvarAuthoAgencyDate = GetDateForDB(lrsMain.Rows(0)("AuthoAgencyDate"))
            mvarAuthoAgencyNo = IIf(IsDBNull(lrsMain.Rows(0)("AuthoAgencyNo")), "", lrsMain.Rows(0)("AuthoAgencyNo"))
            mvarTanNo = IIf(IsDBNull(lrsMain.Rows(0)("TanNo")), "", lrsMain.Rows(0)("TanNo"))
            mvarNationalTinNoNo = IIf(IsDBNull(lrsMain.Rows(0)("NationalTinNo")), "", lrsMain.Rows(0)("NationalTinNo"))
            mvarContactMobileno = IIf(IsDBNull(lrsMain.Rows(0)("ContactMobileno")), "", lrsMain.Rows(0)("ContactMobileno"))
            lrsMain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: copies every field into row 0 of rsMain, which must already exist.
    ''' InsertUpdateRecord provides it either by an earlier GetRecord or by adding a blank row. A
    ''' text field read as "" from a null column is written back as "", so saving through here
    ''' stores an empty string rather than a null for those columns.
    ''' </summary>
    Private Sub FillRs()
        Try
            Dim lrsMain As DataTable
            lrsMain = rsMain
            ' The column is addressed as "Code" here and as "code" in FillProperties. DataTable
            ' column lookup by name falls back to a case-insensitive match, so both reach the same
            ' column.
            lrsMain.Rows(0)("Code") = mvarCode
            lrsMain.Rows(0)("FatherName") = mvarFatherName
            lrsMain.Rows(0)("IBAN") = mvarIBAN
            lrsMain.Rows(0)("PlaceOfBrith") = mvarPlaceOfBrith
            lrsMain.Rows(0)("EmployerName") = mvarEmployerName
            lrsMain.Rows(0)("EmployerPosition") = mvarEmployerPosition
            lrsMain.Rows(0)("EmployerAdd1") = mvarEmployerAdd1
            lrsMain.Rows(0)("EmployerAdd2") = mvarEmployerAdd2
            lrsMain.Rows(0)("EmployerAdd3") = mvarEmployerAdd3
            lrsMain.Rows(0)("EmployerContactNo") = mvarEmployerContactNo
            lrsMain.Rows(0)("RelatedtoBankStaff") = mvarRelatedtoBankStaff
            lrsMain.Rows(0)("StaffName") = mvarStaffName
            lrsMain.Rows(0)("PanNoChangeTinNo") = mvarPanNoChangeTinNo
            lrsMain.Rows(0)("PrniciplePlaceOfOper") = mvarPrniciplePlaceOfOper
            lrsMain.Rows(0)("DocReceOfArticleifIncor") = mvarDocReceOfArticleifIncor
            lrsMain.Rows(0)("NatureOfBusiness") = mvarNatureOfBusiness
            lrsMain.Rows(0)("OwnerOfBusiness") = mvarOwnerOfBusiness
            lrsMain.Rows(0)("OwnerShipType") = mvarOwnerShipType
            lrsMain.Rows(0)("BoardResoluAuthoOpenOfAc") = mvarBoardResoluAuthoOpenOfAc
            lrsMain.Rows(0)("LetterofRefeNoofMini") = mvarLetterofRefeNoofMini
            lrsMain.Rows(0)("AuthoAgencyType") = mvarAuthoAgencyType
            ' Runs only after RecordChanges has read the old date from this cell, because this
            ' assignment overwrites the value that the history comparison needs.
            lrsMain.Rows(0)("AuthoAgencyDate") = GetDateForDB(mvarAuthoAgencyDate)
            lrsMain.Rows(0)("AuthoAgencyNo") = mvarAuthoAgencyNo
            lrsMain.Rows(0)("TanNo") = mvarTanNo
            lrsMain.Rows(0)("NationalTinNo") = mvarNationalTinNoNo
            lrsMain.Rows(0)("ContactMobileno") = mvarContactMobileno
            lrsMain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. In that case row 0 is copied
    ''' into the fields. With no row the fields keep their previous values and the result stays
    ''' False.
    ''' </summary>
    Public Function GetRecord(ByVal CustomerCode As Integer) As Boolean
        GetRecord = False

        Dim lobjCustAdditonalInfo As dCustAdditonalInfo

        Try
            lobjCustAdditonalInfo = New dCustAdditonalInfo

            ' rsMain is replaced whether or not a row comes back, so after a miss it holds the
            ' empty result and an update on this instance has no row 0 to work with.
            rsMain = lobjCustAdditonalInfo.GetRecord(CustomerCode, "")

            ' FillProperties reads Rows(0), so this count check is what keeps a missing customer
            ' from raising an index error.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lobjCustAdditonalInfo = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Saves the properties and returns the data layer's Boolean result. UpdateMode is passed ByRef
    ''' but nothing here assigns it. On Update, rsMain must still hold the record loaded by
    ''' GetRecord, because RecordChanges compares against it before FillRs overwrites it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim lobjCustAdditonalInfo As dCustAdditonalInfo

        Try
            lobjCustAdditonalInfo = New dCustAdditonalInfo

            ' Insert always discards the current table. Update reuses it, and a new table is made
            ' only if rsMain is Nothing, which field initialisation alone never leaves it as.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Replaces rsMain with the data layer's result for customer code 0. This supplies
                ' the table's columns so that the new row accepts every name FillRs writes. If
                ' that lookup does return a row, FillProperties copies it over the fields first.
                GetRecord(0)
                ' Appends an empty row so FillRs has a row 0 to write into. When the lookup
                ' returned nothing, this new row is the table's only row.
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            ' History is written before FillRs on purpose: row 0 still holds the stored values,
            ' and the properties hold the new ones. The Boolean that RecordChanges returns is not
            ' used here, so a save goes ahead whether or not any field changed.
            If UpdateMode = DataUpdateEnum.Update Then RecordChanges(UpdateMode)

            FillRs()

            ' The whole table, including any extra columns the data layer returned, is handed
            ' over. Only the columns FillRs sets reflect the properties.
            InsertUpdateRecord = lobjCustAdditonalInfo.InsertUpdateRecord(rsMain)
            lobjCustAdditonalInfo = Nothing

            ' After a successful save, row 0 is copied back into the fields, so the properties
            ' show whatever row 0 holds once the data layer has finished with the table.
            If InsertUpdateRecord Then
                FillProperties()
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lobjCustAdditonalInfo = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Writes one change-history entry per changed field, all under a single batch number, and
    ''' returns True if at least one entry was written. It must run before FillRs, because row 0 of
    ''' rsMain stands for the old values and the properties for the new. All entries share the same
    ''' branch, working date, operator and record code arguments.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim lobjChangeHistory As New bChangeHistory

        Dim lobjCustomer As New bCustomer
        Dim llngRunningCode As Integer
        Dim lobjRunningNumbers As bRunningNumbers
        Dim ldtmWorkingDate
        Dim lstrTable As String

        Try
            RecordChanges = False

            ' An insert has no stored values to compare, so it returns True at once and does not
            ' touch the customer, the working date or the running number.
            If UpdateMode = DataUpdateEnum.Insert Then
                RecordChanges = True : Exit Function
            End If

            ' Loads the customer by this record's Code only to get BranchCode and CorrectionOpr,
            ' which every AddChanges call below uses.
            lobjCustomer.GetRecord(Code)

            ' The working date is looked up for the customer's branch and is stamped on every
            ' entry of this batch.
            ldtmWorkingDate = FetchWorkingDate(lobjCustomer.BranchCode)

            If lobjChangeHistory Is Nothing Then lobjChangeHistory = New bChangeHistory

            lobjRunningNumbers = New bRunningNumbers
            ' One number is drawn per call, before any comparison. A call that finds no changes
            ' still uses up a batch number.
            llngRunningCode = lobjRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            ' Only the fields checked below produce history. Code is written by FillRs but is
            ' never compared here, so a change to it is saved without a history entry.
            With rsMain
                lstrTable = "custadditionalinfo"
                Dim LRelatedtoBankStaff As Int16 = 0
                Dim LDocReceOfArticleifIncor As Int16 = 0
                Dim LBoardResoluAuthoOpenOfAc As Int16 = 0
                ' The stored date is taken raw from the cell, not through GetDateForDB, and
                ' RAuthoAgencyDate below is the raw property. The three date blocks compare these
                ' two raw values.
                Dim LAuthoAgencyDate = .Rows(0)("AuthoAgencyDate")
                Dim RAuthoAgencyDate

                ' Null stored flags count as 0, so a null column and a property of 0 are equal and
                ' produce no entry. For example, a null column against a property of 1 gives 0 <>
                ' 1, which writes "Old ... Value:No" and "New ... Value:Yes".
                If Not IsDBNull(.Rows(0)("RelatedtoBankStaff")) Then LRelatedtoBankStaff = CShort(.Rows(0)("RelatedtoBankStaff"))
                If Not IsDBNull(.Rows(0)("DocReceOfArticleifIncor")) Then LDocReceOfArticleifIncor = CShort(.Rows(0)("DocReceOfArticleifIncor"))
                If Not IsDBNull(.Rows(0)("BoardResoluAuthoOpenOfAc")) Then LBoardResoluAuthoOpenOfAc = CShort(.Rows(0)("BoardResoluAuthoOpenOfAc"))
                RAuthoAgencyDate = AuthoAgencyDate

                ' Each text check treats a null stored value as "" before comparing. A null column
                ' against an empty property is therefore not a change, while a null column against
                ' "ABC" writes an entry with old value "" and new value "ABC".
                If IIf(IsDBNull(.Rows(0)("FatherName")), "", .Rows(0)("FatherName")) <> FatherName Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "FatherName", IIf(IsDBNull(.Rows(0)("FatherName")), "", .Rows(0)("FatherName")), "Old  FatherName:" & IIf(IsDBNull(.Rows(0)("FatherName")), "", .Rows(0)("FatherName")), FatherName, "New  FatherName:" & FatherName, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("IBAN")), "", .Rows(0)("IBAN")) <> IBAN Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "IBAN", IIf(IsDBNull(.Rows(0)("IBAN")), "", .Rows(0)("IBAN")), "Old  IBAN:" & IIf(IsDBNull(.Rows(0)("IBAN")), "", .Rows(0)("IBAN")), IBAN, "New  IBAN:" & IBAN, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("PlaceOfBrith")), "", .Rows(0)("PlaceOfBrith")) <> PlaceOfBrith Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "PlaceOfBrith", IIf(IsDBNull(.Rows(0)("PlaceOfBrith")), "", .Rows(0)("PlaceOfBrith")), "Old  PlaceOfBrith:" & IIf(IsDBNull(.Rows(0)("PlaceOfBrith")), "", .Rows(0)("PlaceOfBrith")), PlaceOfBrith, "New  PlaceOfBrith:" & PlaceOfBrith, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("EmployerName")), "", .Rows(0)("EmployerName")) <> EmployerName Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "EmployerName", IIf(IsDBNull(.Rows(0)("EmployerName")), "", .Rows(0)("EmployerName")), "Old  EmployerName:" & IIf(IsDBNull(.Rows(0)("EmployerName")), "", .Rows(0)("EmployerName")), EmployerName, "New  EmployerName:" & EmployerName, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("EmployerPosition")), "", .Rows(0)("EmployerPosition")) <> EmployerPosition Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "EmployerPosition", IIf(IsDBNull(.Rows(0)("EmployerPosition")), "", .Rows(0)("EmployerPosition")), "Old  EmployerPosition:" & IIf(IsDBNull(.Rows(0)("EmployerPosition")), "", .Rows(0)("EmployerPosition")), EmployerPosition, "New  EmployerPosition:" & EmployerPosition, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("EmployerAdd1")), "", .Rows(0)("EmployerAdd1")) <> EmployerAdd1 Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "EmployerAdd1", IIf(IsDBNull(.Rows(0)("EmployerAdd1")), "", .Rows(0)("EmployerAdd1")), "Old  EmployerAdd1:" & IIf(IsDBNull(.Rows(0)("EmployerAdd1")), "", .Rows(0)("EmployerAdd1")), EmployerAdd1, "New  EmployerAdd1:" & EmployerAdd1, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("EmployerAdd2")), "", .Rows(0)("EmployerAdd2")) <> EmployerAdd2 Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "EmployerAdd2", IIf(IsDBNull(.Rows(0)("EmployerAdd2")), "", .Rows(0)("EmployerAdd2")), "Old  EmployerAdd2:" & IIf(IsDBNull(.Rows(0)("EmployerAdd2")), "", .Rows(0)("EmployerAdd2")), EmployerAdd2, "New  EmployerAdd2:" & EmployerAdd2, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("EmployerAdd3")), "", .Rows(0)("EmployerAdd3")) <> EmployerAdd3 Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "EmployerAdd3", IIf(IsDBNull(.Rows(0)("EmployerAdd3")), "", .Rows(0)("EmployerAdd3")), "Old  EmployerAdd3:" & IIf(IsDBNull(.Rows(0)("EmployerAdd3")), "", .Rows(0)("EmployerAdd3")), EmployerAdd3, "New  EmployerAdd3:" & EmployerAdd3, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("EmployerContactNo")), "", .Rows(0)("EmployerContactNo")) <> EmployerContactNo Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "EmployerContactNo", IIf(IsDBNull(.Rows(0)("EmployerContactNo")), "", .Rows(0)("EmployerContactNo")), "Old  EmployerContactNo:" & IIf(IsDBNull(.Rows(0)("EmployerContactNo")), "", .Rows(0)("EmployerContactNo")), EmployerContactNo, "New  EmployerContactNo:" & EmployerContactNo, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If LRelatedtoBankStaff <> RelatedtoBankStaff Then
                    ' The old value passed is the raw cell, which can be DBNull, while the
                    ' description text uses the 0-based Yes/No reading of it.
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "RelatedtoBankStaff", .Rows(0)("RelatedtoBankStaff"), "Old RelatedtoBankStaff Value:" & IIf(LRelatedtoBankStaff = 0, "No", "Yes"), RelatedtoBankStaff, "New RelatedtoBankStaff Value:" & IIf(RelatedtoBankStaff = 0, "No", "Yes"), Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("StaffName")), "", .Rows(0)("StaffName")) <> StaffName Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "StaffName", IIf(IsDBNull(.Rows(0)("StaffName")), "", .Rows(0)("StaffName")), "Old  StaffName:" & IIf(IsDBNull(.Rows(0)("StaffName")), "", .Rows(0)("StaffName")), StaffName, "New  StaffName:" & StaffName, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("PanNoChangeTinNo")), "", .Rows(0)("PanNoChangeTinNo")) <> PanNoChangeTinNo Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "PanNoChangeTinNo", IIf(IsDBNull(.Rows(0)("PanNoChangeTinNo")), "", .Rows(0)("PanNoChangeTinNo")), "Old  PanNoChangeTinNo:" & IIf(IsDBNull(.Rows(0)("PanNoChangeTinNo")), "", .Rows(0)("PanNoChangeTinNo")), PanNoChangeTinNo, "New  PanNoChangeTinNo:" & PanNoChangeTinNo, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("TanNo")), "", .Rows(0)("TanNo")) <> TanNo Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "TanNo", IIf(IsDBNull(.Rows(0)("TanNo")), "", .Rows(0)("TanNo")), "Old  TanNo:" & IIf(IsDBNull(.Rows(0)("TanNo")), "", .Rows(0)("TanNo")), TanNo, "New  TanNo:" & TanNo, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("NationalTinNo")), "", .Rows(0)("NationalTinNo")) <> NationalTinNo Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "NationalTinNo", IIf(IsDBNull(.Rows(0)("NationalTinNo")), "", .Rows(0)("NationalTinNo")), "Old  NationalTinNo:" & IIf(IsDBNull(.Rows(0)("NationalTinNo")), "", .Rows(0)("NationalTinNo")), NationalTinNo, "New  NationalTinNo:" & NationalTinNo, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("PrniciplePlaceOfOper")), "", .Rows(0)("PrniciplePlaceOfOper")) <> PrniciplePlaceOfOper Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "PrniciplePlaceOfOper", IIf(IsDBNull(.Rows(0)("PrniciplePlaceOfOper")), "", .Rows(0)("PrniciplePlaceOfOper")), "Old  PrniciplePlaceOfOper:" & IIf(IsDBNull(.Rows(0)("PrniciplePlaceOfOper")), "", .Rows(0)("PrniciplePlaceOfOper")), PrniciplePlaceOfOper, "New  PrniciplePlaceOfOper:" & PrniciplePlaceOfOper, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If LDocReceOfArticleifIncor <> DocReceOfArticleifIncor Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "DocReceOfArticleifIncor", .Rows(0)("DocReceOfArticleifIncor"), "Old DocReceOfArticleifIncor Value:" & IIf(LDocReceOfArticleifIncor = 0, "No", "Yes"), DocReceOfArticleifIncor, "New DocReceOfArticleifIncor Value:" & IIf(DocReceOfArticleifIncor = 0, "No", "Yes"), Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("NatureOfBusiness")), "", .Rows(0)("NatureOfBusiness")) <> NatureOfBusiness Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "NatureOfBusiness", IIf(IsDBNull(.Rows(0)("NatureOfBusiness")), "", .Rows(0)("NatureOfBusiness")), "Old  NatureOfBusiness:" & IIf(IsDBNull(.Rows(0)("NatureOfBusiness")), "", .Rows(0)("NatureOfBusiness")), NatureOfBusiness, "New  NatureOfBusiness:" & NatureOfBusiness, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("OwnerOfBusiness")), "", .Rows(0)("OwnerOfBusiness")) <> OwnerOfBusiness Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "OwnerOfBusiness", IIf(IsDBNull(.Rows(0)("OwnerOfBusiness")), "", .Rows(0)("OwnerOfBusiness")), "Old  OwnerOfBusiness:" & IIf(IsDBNull(.Rows(0)("OwnerOfBusiness")), "", .Rows(0)("OwnerOfBusiness")), OwnerOfBusiness, "New  OwnerOfBusiness:" & OwnerOfBusiness, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("OwnerShipType")), "", .Rows(0)("OwnerShipType")) <> OwnerShipType Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "OwnerShipType", IIf(IsDBNull(.Rows(0)("OwnerShipType")), "", .Rows(0)("OwnerShipType")), "Old  OwnerShipType:" & IIf(IsDBNull(.Rows(0)("OwnerShipType")), "", .Rows(0)("OwnerShipType")), OwnerShipType, "New  OwnerShipType:" & OwnerShipType, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If LBoardResoluAuthoOpenOfAc <> BoardResoluAuthoOpenOfAc Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "BoardResoluAuthoOpenOfAc", .Rows(0)("BoardResoluAuthoOpenOfAc"), "Old BoardResoluAuthoOpenOfAc Value:" & IIf(LBoardResoluAuthoOpenOfAc = 0, "No", "Yes"), BoardResoluAuthoOpenOfAc, "New BoardResoluAuthoOpenOfAc Value:" & IIf(BoardResoluAuthoOpenOfAc = 0, "No", "Yes"), Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("LetterofRefeNoofMini")), "", .Rows(0)("LetterofRefeNoofMini")) <> LetterofRefeNoofMini Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "LetterofRefeNoofMini", IIf(IsDBNull(.Rows(0)("LetterofRefeNoofMini")), "", .Rows(0)("LetterofRefeNoofMini")), "Old  LetterofRefeNoofMini:" & IIf(IsDBNull(.Rows(0)("LetterofRefeNoofMini")), "", .Rows(0)("LetterofRefeNoofMini")), LetterofRefeNoofMini, "New  LetterofRefeNoofMini:" & LetterofRefeNoofMini, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("AuthoAgencyType")), "", .Rows(0)("AuthoAgencyType")) <> AuthoAgencyType Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "AuthoAgencyType", IIf(IsDBNull(.Rows(0)("AuthoAgencyType")), "", .Rows(0)("AuthoAgencyType")), "Old  AuthoAgencyType:" & IIf(IsDBNull(.Rows(0)("AuthoAgencyType")), "", .Rows(0)("AuthoAgencyType")), AuthoAgencyType, "New  AuthoAgencyType:" & AuthoAgencyType, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' The date has three cases, and each case exits through only one block, because
                ' the empty side is replaced by "" only inside the block that handles it. Here the
                ' stored date is empty and the new one is set, so the old side becomes "" in both
                ' the value and the message.
                If IsDateNull(LAuthoAgencyDate) AndAlso Not IsDateNull(RAuthoAgencyDate) Then
                    LAuthoAgencyDate = ""
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "AuthoAgencyDate", LAuthoAgencyDate, "Old AuthoAgencyDate:" & LAuthoAgencyDate, RAuthoAgencyDate, "New AuthoAgencyDate:" & RAuthoAgencyDate, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' The stored date is set and the new one is empty. The new side is written as ""
                ' so the entry reads as a date being cleared.
                If Not IsDateNull(LAuthoAgencyDate) AndAlso IsDateNull(RAuthoAgencyDate) Then
                    RAuthoAgencyDate = ""
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "AuthoAgencyDate", LAuthoAgencyDate, "Old AuthoAgencyDate:" & LAuthoAgencyDate, RAuthoAgencyDate, "New AuthoAgencyDate:" & RAuthoAgencyDate, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' Both dates are set, and an entry is written only when the raw values differ.
                ' When both are empty, none of the three blocks writes anything.
                If Not IsDateNull(LAuthoAgencyDate) AndAlso Not IsDateNull(RAuthoAgencyDate) Then
                    If LAuthoAgencyDate <> RAuthoAgencyDate Then
                        lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "AuthoAgencyDate", LAuthoAgencyDate, "Old AuthoAgencyDate:" & LAuthoAgencyDate, RAuthoAgencyDate, "New AuthoAgencyDate:" & RAuthoAgencyDate, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                        RecordChanges = True
                    End If
                End If
                If IIf(IsDBNull(.Rows(0)("AuthoAgencyNo")), "", .Rows(0)("AuthoAgencyNo")) <> AuthoAgencyNo Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "AuthoAgencyNo", IIf(IsDBNull(.Rows(0)("AuthoAgencyNo")), "", .Rows(0)("AuthoAgencyNo")), "Old  AuthoAgencyNo:" & IIf(IsDBNull(.Rows(0)("AuthoAgencyNo")), "", .Rows(0)("AuthoAgencyNo")), AuthoAgencyNo, "New  AuthoAgencyNo:" & AuthoAgencyNo, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' The description here says "Contact Mobile No" with spaces, while the field name
                ' passed stays "ContactMobileno".
                If IIf(IsDBNull(.Rows(0)("ContactMobileno")), "", .Rows(0)("ContactMobileno")) <> ContactMobileno Then
                    lobjChangeHistory.AddChanges(lobjCustomer.BranchCode, llngRunningCode, lstrTable, "ContactMobileno", IIf(IsDBNull(.Rows(0)("ContactMobileno")), "", .Rows(0)("ContactMobileno")), "Old  Contact Mobile No:" & IIf(IsDBNull(.Rows(0)("ContactMobileno")), "", .Rows(0)("ContactMobileno")), ContactMobileno, "New  Contact Mobile No:" & ContactMobileno, Code, 0, ldtmWorkingDate, lobjCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
            End With

            ' On success, the Finally only drops the local references. The history entries have
            ' already been handed to bChangeHistory through AddChanges.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            lobjRunningNumbers = Nothing
            lobjChangeHistory = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replays change-history rows onto the stored records. Each row names a record by FirstCode
    ''' and a column by FieldCode. Every row gets its own load and save, so several rows for the
    ''' same customer are applied one after another, each on a freshly loaded record. It writes
    ''' straight into rsMain and saves through the data layer, so it never calls RecordChanges and
    ''' writes no new history.
    ''' </summary>
    Public Function ReverseCustAdditionalInfo(ByRef rsHist As DataTable) As Boolean

        Dim lintCount As Int16
        Dim lobjCustAdditonalInfo As dCustAdditonalInfo

        Try
            lobjCustAdditonalInfo = New dCustAdditonalInfo

            ' The result starts as True. An empty history table, or rows that match no column,
            ' still return True. It becomes False when the data layer reports a failed save.
            ReverseCustAdditionalInfo = True

            If rsHist.Rows.Count > 0 Then
                For Each lrsRow As System.Data.DataRow In rsHist.Rows
                    ' GetRecord replaces rsMain and, when found, the properties. A FirstCode with
                    ' no stored record is skipped without changing the result.
                    If GetRecord(lrsRow.Item("FirstCode")) Then
                        ' FieldCode is matched against the column's position in the table the data
                        ' layer returns, not its name, so the mapping depends on that column
                        ' order.
                        For lintCount = 0 To rsMain.Columns.Count - 1
                            If lrsRow.Item("FieldCode") = lintCount Then
                                ' Appending "" turns a DBNull OldValue into "" before Trim and
                                ' UCase, so the comparison never fails on a null. The marker text
                                ' is matched without regard to case or surrounding spaces.
                                If UCase(Trim(lrsRow.Item("OldValue") & "")) = "NEW RECORD" Then
                                    ' For the marker, the matched column is left alone and the
                                    ' "Status" column of the record is set to 9 instead. The table
                                    ' must therefore have a Status column.
                                    rsMain.Rows(0)("Status") = 9
                                Else
                                    ' Any other old value is written as-is into the column at that
                                    ' position, including DBNull.
                                    rsMain.Rows(0)(lintCount) = lrsRow.Item("OldValue")
                                End If
                                ' The save goes straight to the data layer, and the properties are
                                ' not refreshed afterwards. They still show the values loaded
                                ' before this change. One failed save makes the overall result
                                ' False, but later rows are still processed.
                                If Not lobjCustAdditonalInfo.InsertUpdateRecord(rsMain) Then ReverseCustAdditionalInfo = False
                                ' Only one column can match a given FieldCode, so the column loop
                                ' stops after the first match and its save.
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseCustAdditionalInfo", gModuleName)
        Finally
            lobjCustAdditonalInfo = Nothing
        End Try
    End Function

End Class
