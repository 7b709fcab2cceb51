' Holds one CTS transaction record as a set of typed properties and moves it to and from a
' single-row DataTable kept in rsMain. GetRecordByAuto asks the data layer for the row with a
' given Auto key and, when one comes back, FillProperties copies its columns into the backing
' fields. InsertUpdateRecord runs the other way: it makes sure rsMain has a row, FillRs writes the
' fields into that row, the data layer saves the table, and FillProperties reloads the fields from
' the same row. Every failure is rethrown through LANVOVEXError, tagged with the method name and
' gModuleName.
Imports Solroza.Banking.CBS

Public Class bCTSTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name so wrapped errors show where they arose.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCTSTransactions"

    Public ErrorStr As String

    ''' <summary>
    ''' Kinds of clearing file, numbered from 1. FillProperties yields 0 for a null CTSFileType
    ''' column and FillRs stores 0 back as null, so 0 means no type has been set.
    ''' </summary>
    Public Enum eCTSFileType As Short
        DebitClg = 1
        DebitClgReturn = 2
        CreditClg = 3
        CreditClgReturn = 4
    End Enum

    ''' <summary>
    ''' Backing fields for the properties below. FillRs writes a zero number or an empty string as
    ''' DBNull, and FillProperties turns DBNull back into 0 or "". A genuine zero, for example an
    ''' Amount of 0, is therefore saved as null and reads back as 0, so zero and unset cannot be
    ''' told apart after a round trip. Date fields instead pass through GetDateForDB and
    ''' GetDateFromDB.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBatchId As Integer
    Private mvarFileID As Integer
    Private mvarCreationDate As Date
    Private mvarBranchCode As Integer
    Private mvarWorkingdate As Date
    Private mvarCTSFileType As eCTSFileType
    Private mvarItemSeqNum As Long
    Private mvarBOFDRouttNo As Long
    Private mvarBOFDBusDate As Date
    Private mvarDepositorAcNo As Long
    Private mvarChequeNo As Integer
    Private mvarPayorBankRoutNo As Long
    Private mvarTransCode As Short
    Private mvarAmount As Decimal
    Private mvarCLGDate As Date
    Private mvarDraweeAcNo As Long
    Private mvarNumOfImageViews As Short
    Private mvarIFSC As String
    Private mvarReturnReason As Integer
    Private mvarOpr As Integer
    Private mvarEntrytime As Date
    Private mvarStatus As Short
    Private mvarEntryNode As Integer
    Private mvarFileName As String
    Private mvarIsProcessed As Short
    Private mvarProcessBy As Integer
    Private mvarProcessTime As Date
    Private mvarProcessNode As Integer
    Private mvarRefAuto As Integer
    Private mvarRefBranchCode As Integer
    Private mvarRefDate As Date
    Private mvarRemarks As String

    ''' <summary>
    ''' Each property is a plain get/set over its mvar field with no checks. A value reaches the
    ''' table only when InsertUpdateRecord calls FillRs.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal value As Integer)
            mvarBatchId = value
        End Set
    End Property

    Public Property FileID() As Integer
        Get
            FileID = mvarFileID
        End Get
        Set(ByVal value As Integer)
            mvarFileID = value
        End Set
    End Property

    Public Property CreationDate() As Date
        Get
            CreationDate = mvarCreationDate
        End Get
        Set(ByVal value As Date)
            mvarCreationDate = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Workingdate() As Date
        Get
            Workingdate = mvarWorkingdate
        End Get
        Set(ByVal value As Date)
            mvarWorkingdate = value
        End Set
    End Property

    Public Property CTSFileType() As eCTSFileType
        Get
            CTSFileType = mvarCTSFileType
        End Get
        Set(ByVal value As eCTSFileType)
            mvarCTSFileType = value
        End Set
    End Property

    Public Property ItemSeqNum() As Long
        Get
            ItemSeqNum = mvarItemSeqNum
        End Get
        Set(ByVal value As Long)
            mvarItemSeqNum = value
        End Set
    End Property

    Public Property BOFDRouttNo() As Long
        Get
            BOFDRouttNo = mvarBOFDRouttNo
        End Get
        Set(ByVal value As Long)
            mvarBOFDRouttNo = value
        End Set
    End Property

    Public Property BOFDBusDate() As Date
        Get
            BOFDBusDate = mvarBOFDBusDate
        End Get
        Set(ByVal value As Date)
            mvarBOFDBusDate = value
        End Set
    End Property

    Public Property DepositorAcNo() As Long
        Get
            DepositorAcNo = mvarDepositorAcNo
        End Get
        Set(ByVal value As Long)
            mvarDepositorAcNo = value
        End Set
    End Property

    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(ByVal value As Integer)
            mvarChequeNo = value
        End Set
    End Property

    Public Property PayorBankRoutNo() As Long
        Get
            PayorBankRoutNo = mvarPayorBankRoutNo
        End Get
        Set(ByVal value As Long)
            mvarPayorBankRoutNo = value
        End Set
    End Property

    Public Property TransCode() As Short
        Get
            TransCode = mvarTransCode
        End Get
        Set(ByVal value As Short)
            mvarTransCode = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property CLGDate() As Date
        Get
            CLGDate = mvarCLGDate
        End Get
        Set(ByVal value As Date)
            mvarCLGDate = value
        End Set
    End Property

    Public Property DraweeAcNo() As Long
        Get
            DraweeAcNo = mvarDraweeAcNo
        End Get
        Set(ByVal value As Long)
            mvarDraweeAcNo = value
        End Set
    End Property

    Public Property NumOfImageViews() As Short
        Get
            NumOfImageViews = mvarNumOfImageViews
        End Get
        Set(ByVal value As Short)
            mvarNumOfImageViews = value
        End Set
    End Property

    Public Property IFSC() As String
        Get
            IFSC = mvarIFSC
        End Get
        Set(ByVal value As String)
            mvarIFSC = value
        End Set
    End Property

    Public Property ReturnReason() As Integer
        Get
            ReturnReason = mvarReturnReason
        End Get
        Set(ByVal value As Integer)
            mvarReturnReason = value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As Integer)
            mvarOpr = value
        End Set
    End Property

    Public Property Entrytime() As Date
        Get
            Entrytime = mvarEntrytime
        End Get
        Set(ByVal value As Date)
            mvarEntrytime = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal value As String)
            mvarFileName = value
        End Set
    End Property

    Public Property IsProcessed() As Short
        Get
            IsProcessed = mvarIsProcessed
        End Get
        Set(ByVal value As Short)
            mvarIsProcessed = value
        End Set
    End Property

    Public Property ProcessBy() As Integer
        Get
            ProcessBy = mvarProcessBy
        End Get
        Set(ByVal value As Integer)
            mvarProcessBy = value
        End Set
    End Property

    Public Property ProcessTime() As Date
        Get
            ProcessTime = mvarProcessTime
        End Get
        Set(ByVal value As Date)
            mvarProcessTime = value
        End Set
    End Property

    Public Property ProcessNode() As Integer
        Get
            ProcessNode = mvarProcessNode
        End Get
        Set(ByVal value As Integer)
            mvarProcessNode = value
        End Set
    End Property

    Public Property RefAuto() As Integer
        Get
            RefAuto = mvarRefAuto
        End Get
        Set(ByVal value As Integer)
            mvarRefAuto = value
        End Set
    End Property

    Public Property RefBranchCode() As Integer
        Get
            RefBranchCode = mvarRefBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarRefBranchCode = value
        End Set
    End Property

    Public Property RefDate() As Date
        Get
            RefDate = mvarRefDate
        End Get
        Set(ByVal value As Date)
            mvarRefDate = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property


    ''' <summary>
    ''' The record's single-row table. It is Nothing until GetRecordByAuto or InsertUpdateRecord
    ''' sets it. FillProperties and FillRs both act only on its first row, so the table must hold a
    ''' row before either of them runs.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Copies row 0 of rsMain into every backing field. Null numbers become 0, null strings become
    ''' "", and dates take whatever GetDateFromDB returns. A column name that the table lacks
    ''' throws, and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim mTb As DataTable

        Try
            mTb = rsMain
            ' Only the first row of rsMain is read, so the table must hold at least one row. With
            ' none, Rows(0) throws and the error is wrapped by LANVOVEXError. IIf evaluates both
            ' branches, but that is harmless here because reading a null column does not throw.
            ' The DBNull value is never converted because the 0 branch is chosen.
            mvarAuto = IIf(IsDBNull(mTb.Rows(0)("Auto")), 0, mTb.Rows(0)("Auto"))
            mvarBatchId = IIf(IsDBNull(mTb.Rows(0)("BatchId")), 0, mTb.Rows(0)("BatchId"))
            mvarFileID = IIf(IsDBNull(mTb.Rows(0)("FileID")), 0, mTb.Rows(0)("FileID"))
            mvarCreationDate = GetDateFromDB(mTb.Rows(0)("CreationDate"))
            mvarBranchCode = IIf(IsDBNull(mTb.Rows(0)("BranchCode")), 0, mTb.Rows(0)("BranchCode"))
            mvarWorkingdate = GetDateFromDB(mTb.Rows(0)("WorkingDate"))
            ' No range check is made here, so a stored number outside 1 to 4 ends up in the enum
            ' field as it is.
            mvarCTSFileType = IIf(IsDBNull(mTb.Rows(0)("CTSFileType")), 0, mTb.Rows(0)("CTSFileType"))
            mvarItemSeqNum = IIf(IsDBNull(mTb.Rows(0)("ItemSeqNum")), 0, mTb.Rows(0)("ItemSeqNum"))
            mvarBOFDRouttNo = IIf(IsDBNull(mTb.Rows(0)("BOFDRouttNo")), 0, mTb.Rows(0)("BOFDRouttNo"))
            mvarBOFDBusDate = GetDateFromDB(mTb.Rows(0)("BOFDBusDate"))
            mvarDepositorAcNo = IIf(IsDBNull(mTb.Rows(0)("DepositorAcNo")), 0, mTb.Rows(0)("DepositorAcNo"))
            mvarChequeNo = IIf(IsDBNull(mTb.Rows(0)("ChequeNo")), 0, mTb.Rows(0)("ChequeNo"))
            mvarPayorBankRoutNo = IIf(IsDBNull(mTb.Rows(0)("PayorBankRoutNo")), 0, mTb.Rows(0)("PayorBankRoutNo"))
            mvarTransCode = IIf(IsDBNull(mTb.Rows(0)("TransCode")), 0, mTb.Rows(0)("TransCode"))
            mvarAmount = IIf(IsDBNull(mTb.Rows(0)("Amount")), 0, mTb.Rows(0)("Amount"))
            mvarCLGDate = GetDateFromDB(mTb.Rows(0)("CLGDate"))
            mvarDraweeAcNo = IIf(IsDBNull(mTb.Rows(0)("DraweeAcNo")), 0, mTb.Rows(0)("DraweeAcNo"))
            mvarNumOfImageViews = IIf(IsDBNull(mTb.Rows(0)("NumOfImageViews")), 0, mTb.Rows(0)("NumOfImageViews"))
            mvarIFSC = IIf(IsDBNull(mTb.Rows(0)("IFSC")), "", mTb.Rows(0)("IFSC"))
            mvarReturnReason = IIf(IsDBNull(mTb.Rows(0)("ReturnReason")), 0, mTb.Rows(0)("ReturnReason"))
            mvarOpr = IIf(IsDBNull(mTb.Rows(0)("Opr")), 0, mTb.Rows(0)("Opr"))
            mvarEntrytime = GetDateFromDB(mTb.Rows(0)("Entrytime"))
            mvarStatus = IIf(IsDBNull(mTb.Rows(0)("Status")), 0, mTb.Rows(0)("Status"))
            mvarEntryNode = IIf(IsDBNull(mTb.Rows(0)("EntryNode")), 0, mTb.Rows(0)("EntryNode"))
            mvarFileName = IIf(IsDBNull(mTb.Rows(0)("FileName")), "", mTb.Rows(0)("FileName"))
            mvarIsProcessed = IIf(IsDBNull(mTb.Rows(0)("IsProcessed")), 0, mTb.Rows(0)("IsProcessed"))
            mvarProcessBy = IIf(IsDBNull(mTb.Rows(0)("ProcessBy")), 0, mTb.Rows(0)("ProcessBy"))
            mvarProcessTime = GetDateFromDB(mTb.Rows(0)("ProcessTime"))
            mvarProcessNode = IIf(IsDBNull(mTb.Rows(0)("ProcessNode")), 0, mTb.Rows(0)("ProcessNode"))
            mvarRefAuto = IIf(IsDBNull(mTb.Rows(0)("RefAuto")), 0, mTb.Rows(0)("RefAuto"))
            mvarRefBranchCode = IIf(IsDBNull(mTb.Rows(0)("RefBranchCode")), 0, mTb.Rows(0)("RefBranchCode"))
            mvarRefDate = GetDateFromDB(mTb.Rows(0)("RefDate"))
            mvarRemarks = IIf(IsDBNull(mTb.Rows(0)("Remarks")), "", mTb.Rows(0)("Remarks"))
        Catch ex As Exception
            ' Fields are assigned one after another, so when a later column fails, the fields read
            ' before it have already been overwritten.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: writes each field into row 0 of rsMain and sends 0 and "" as
    ''' DBNull, so unset values become nulls in the row. It changes only the in-memory row; nothing
    ''' is saved until db.InsertUpdateRecord runs.
    ''' </summary>
    Private Sub FillRs()
        Dim mTb As DataTable

        Try
            mTb = rsMain
            mTb.Rows(0)("Auto") = IIf(mvarAuto = 0, DBNull.Value, mvarAuto)
            mTb.Rows(0)("BatchId") = IIf(mvarBatchId = 0, DBNull.Value, mvarBatchId)
            mTb.Rows(0)("FileID") = IIf(mvarFileID = 0, DBNull.Value, mvarFileID)
            mTb.Rows(0)("CreationDate") = GetDateForDB(mvarCreationDate)
            mTb.Rows(0)("BranchCode") = IIf(mvarBranchCode = 0, DBNull.Value, mvarBranchCode)
            ' This name differs in case from the WorkingDate read in FillProperties. DataTable
            ' column lookup falls back to a case-insensitive match, so both names reach the same
            ' column as long as no two columns differ only by case.
            mTb.Rows(0)("Workingdate") = GetDateForDB(mvarWorkingdate)
            mTb.Rows(0)("CTSFileType") = IIf(mvarCTSFileType = 0, DBNull.Value, mvarCTSFileType)
            mTb.Rows(0)("ItemSeqNum") = IIf(mvarItemSeqNum = 0, DBNull.Value, mvarItemSeqNum)
            mTb.Rows(0)("BOFDRouttNo") = IIf(mvarBOFDRouttNo = 0, DBNull.Value, mvarBOFDRouttNo)
            mTb.Rows(0)("BOFDBusDate") = GetDateForDB(mvarBOFDBusDate)
            mTb.Rows(0)("DepositorAcNo") = IIf(mvarDepositorAcNo = 0, DBNull.Value, mvarDepositorAcNo)
            mTb.Rows(0)("ChequeNo") = IIf(mvarChequeNo = 0, DBNull.Value, mvarChequeNo)
            mTb.Rows(0)("PayorBankRoutNo") = IIf(mvarPayorBankRoutNo = 0, DBNull.Value, mvarPayorBankRoutNo)
            mTb.Rows(0)("TransCode") = IIf(mvarTransCode = 0, DBNull.Value, mvarTransCode)
            mTb.Rows(0)("Amount") = IIf(mvarAmount = 0, DBNull.Value, mvarAmount)
            mTb.Rows(0)("CLGDate") = GetDateForDB(mvarCLGDate)
            mTb.Rows(0)("DraweeAcNo") = IIf(mvarDraweeAcNo = 0, DBNull.Value, mvarDraweeAcNo)
            mTb.Rows(0)("NumOfImageViews") = IIf(mvarNumOfImageViews = 0, DBNull.Value, mvarNumOfImageViews)
            mTb.Rows(0)("IFSC") = IIf(mvarIFSC = "", DBNull.Value, mvarIFSC)
            mTb.Rows(0)("ReturnReason") = IIf(mvarReturnReason = 0, DBNull.Value, mvarReturnReason)
            mTb.Rows(0)("Opr") = IIf(mvarOpr = 0, DBNull.Value, mvarOpr)
            mTb.Rows(0)("Entrytime") = GetDateForDB(mvarEntrytime)
            mTb.Rows(0)("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
            mTb.Rows(0)("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
            mTb.Rows(0)("FileName") = IIf(mvarFileName = "", DBNull.Value, mvarFileName)
            mTb.Rows(0)("IsProcessed") = IIf(mvarIsProcessed = 0, DBNull.Value, mvarIsProcessed)
            mTb.Rows(0)("ProcessBy") = IIf(mvarProcessBy = 0, DBNull.Value, mvarProcessBy)
            mTb.Rows(0)("ProcessTime") = GetDateForDB(mvarProcessTime)
            mTb.Rows(0)("ProcessNode") = IIf(mvarProcessNode = 0, DBNull.Value, mvarProcessNode)
            mTb.Rows(0)("RefAuto") = IIf(mvarRefAuto = 0, DBNull.Value, mvarRefAuto)
            mTb.Rows(0)("RefBranchCode") = IIf(mvarRefBranchCode = 0, DBNull.Value, mvarRefBranchCode)
            mTb.Rows(0)("RefDate") = GetDateForDB(mvarRefDate)
            mTb.Rows(0)("Remarks") = IIf(mvarRemarks = "", DBNull.Value, mvarRemarks)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record whose Auto equals pAutoNo. rsMain is replaced by whatever table the data
    ''' layer returns, even when that table is empty. After a False result the properties therefore
    ''' keep their old values, but rsMain has no row.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
        Dim mRetValue As Boolean = False
        Dim db As CBSData.dCTSTransactions

        Try
            db = New CBSData.dCTSTransactions
            rsMain = db.GetRecordByAuto(pAutoNo)

            ' The fields are refreshed only when at least one row came back. If there are several
            ' rows, only the first is used.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                mRetValue = True
            End If

            Return mRetValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values. In Insert mode, or when nothing has been loaded yet, it
    ''' starts from a fresh row. In any other mode it overwrites row 0 of the table left by the last
    ''' GetRecordByAuto, which must have returned True; otherwise FillRs fails on Rows(0). The
    ''' result is whatever the data layer's InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim db As CBSData.dCTSTransactions
        Dim retvalue As Boolean

        Try
            db = New CBSData.dCTSTransactions

            If (rsMain Is Nothing) OrElse UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Fetching key -1 sets rsMain to the data layer's table for that key. The row
                ' added next takes its columns from that table, so FillRs can address them by
                ' name.
                Call GetRecordByAuto(-1)
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            ' Order matters here. FillRs must run after the row exists and before the save.
            ' FillProperties runs after the save so the properties show whatever the data layer
            ' left in the row.
            FillRs()
            ' FillProperties still runs when the save returns False, and that False result is
            ' passed back to the caller unchanged.
            retvalue = db.InsertUpdateRecord(rsMain)
            FillProperties()
            Return retvalue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer whether pFileId is already in use. It neither reads nor changes rsMain
    ''' or the properties, so it can run before any record is loaded.
    ''' </summary>
    Public Function IsFileIdDuplicate(ByVal pFileId As Integer) As Boolean
        Try
            Dim db As New CBSData.dCTSTransactions

            Return db.IsFileIdDuplicate(pFileId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFileIdDuplicate", gModuleName)
        End Try
    End Function

End Class
