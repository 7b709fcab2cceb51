' Holds one print-template record as properties over private fields, loads it through dPRTDetails,
' saves it back and logs edits, and also builds two report queries. GetRecord or GetPRTDetails
' puts the fetched table in rsMain, and FillProperties copies its first row into the properties.
' InsertUpdateRecord then either adds a blank row for an insert or calls RecordChanges, which
' compares the loaded row with the properties and writes a bChangeHistory entry for each field
' that differs. FillRs next copies the properties into the row, the data layer saves it, and
' FillProperties reloads. getPrtList and RsGovtPRT only build SQL and never touch rsMain.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSProc.bAccountCodes
''' <summary>
''' Keeps one print template (letter, alert, advice or voucher), saves it, and logs each changed
''' field to the change history.
''' </summary>
Public Class bPrtDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Every catch block in this class passes this name to LANVOVEXError, together with the
    ''' method's own name, so a wrapped error carries both.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPrtDetails"

    ''' <summary>
    ''' Read from the Code column on every load, but FillRs leaves that column out, so a value set
    ''' here is not saved through this class.
    ''' </summary>
    Private mvarCode As Integer
    ''' <summary>
    ''' Backing fields, one per stored column. FillProperties, FillRs and RecordChanges each name
    ''' the same columns, so a new column must be added to all three. Otherwise it is not loaded,
    ''' saved or logged.
    ''' </summary>
    Private mvarPrtType As Short
    Private mvarPrtName As String
    Private mvarDescription As String
    Private mvarForwardMonth As Short
    Private mvarForwardDays As Short
    Private mvarBackStartMonth As Short
    Private mvarBackStartDays As Short
    Private mvarBackEndMonth As Short
    Private mvarBackEndDays As Short
    Private mvarBranchGrade As Short
    Private mvarPrintWhen As String
    Private mvarSavingAc As Short
    Private mvarCurrentAc As Short
    Private mvarAdvanceAc As Short
    Private mvarLoanAc As Short
    Private mvarFixedAc As Short
    Private mvarLocker As Short
    Private mvarObc As Short
    Private mvarIbc As Short
    Private mvarOcc As Short
    Private mvarIcc As Short
    Private mvarBGLC As Short
    ''' <summary>
    ''' The two range bounds are handled independently. Each is saved as NULL when 0 and compared on
    ''' its own in RecordChanges, and nothing in this class relates one bound to the other.
    ''' </summary>
    Private mvarAmountStartRange As Decimal
    Private mvarAmountEndRange As Decimal
    ''' <summary>
    ''' An empty Remark is stored as NULL. A Remark made only of spaces is not empty, so it is saved
    ''' and compared as it stands.
    ''' </summary>
    Private mvarRemark As String
    ''' <summary>
    ''' Not read from or written to the stored row; it is only passed into change-history entries as
    ''' the operator.
    ''' </summary>
    Public Operator_Renamed As Integer

    ''' <summary>
    ''' The change-history entries use the value set here, but the saved row does not. Example: load
    ''' code 12 and set Code to 13. The row passed to the data layer still holds 12, the entries
    ''' carry 13, and the FillProperties call after the save puts Code back to 12.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the prttype column and used by getPrtList as a filter. 0 stands for no type and
    ''' means all types there.
    ''' </summary>
    Public Enum PrtTyp
        pLetters = 1
        pAlerts = 2
        pAdvice = 3
        pVoucher = 4
    End Enum

    ''' <summary>
    ''' Chooses which crdr values RsGovtPRT keeps. gvtBoth applies no crdr filter.
    ''' </summary>
    Public Enum mGovtRptType
        gvtReceive = 1
        gvtPayment = 2
        gvtBoth = 3
    End Enum

    ''' <summary>
    ''' RsGovtPRT builds a query only for gvtScroll and gvtSummary.
    ''' </summary>
    Public Enum mGovtReportOptions
        gvtScroll = 1
        gvtSummary = 2
        gvtAscii = 3
    End Enum

    ''' <summary>
    ''' Held as a Short rather than as PrtTyp, so any number is accepted and stored. The enum values
    ''' 1 to 4 matter only where getPrtList filters on them.
    ''' </summary>
    Public Property PrtType() As Short
        Get
            PrtType = mvarPrtType
        End Get
        Set(ByVal value As Short)
            mvarPrtType = value
        End Set
    End Property

    Public Property PrtName() As String
        Get
            PrtName = mvarPrtName
        End Get
        Set(ByVal value As String)
            mvarPrtName = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    ''' <summary>
    ''' ForwardMonth, ForwardDays and the four BackStart and BackEnd values are stored and compared
    ''' as plain numbers. This class does no date arithmetic with them and sets no limit on them
    ''' beyond the Short range.
    ''' </summary>
    Public Property ForwardMonth() As Short
        Get
            ForwardMonth = mvarForwardMonth
        End Get
        Set(ByVal value As Short)
            mvarForwardMonth = value
        End Set
    End Property

    Public Property ForwardDays() As Short
        Get
            ForwardDays = mvarForwardDays
        End Get
        Set(ByVal value As Short)
            mvarForwardDays = value
        End Set
    End Property

    Public Property BackStartMonth() As Short
        Get
            BackStartMonth = mvarBackStartMonth
        End Get
        Set(ByVal value As Short)
            mvarBackStartMonth = value
        End Set
    End Property

    Public Property BackStartDays() As Short
        Get
            BackStartDays = mvarBackStartDays
        End Get
        Set(ByVal value As Short)
            mvarBackStartDays = value
        End Set
    End Property

    Public Property BackEndMonth() As Short
        Get
            BackEndMonth = mvarBackEndMonth
        End Get
        Set(ByVal value As Short)
            mvarBackEndMonth = value
        End Set
    End Property

    Public Property BackEndDays() As Short
        Get
            BackEndDays = mvarBackEndDays
        End Get
        Set(ByVal value As Short)
            mvarBackEndDays = value
        End Set
    End Property

    Public Property BranchGrade() As Short
        Get
            BranchGrade = mvarBranchGrade
        End Get
        Set(ByVal value As Short)
            mvarBranchGrade = value
        End Set
    End Property

    Public Property PrintWhen() As String
        Get
            PrintWhen = mvarPrintWhen
        End Get
        Set(ByVal value As String)
            mvarPrintWhen = value
        End Set
    End Property

    ''' <summary>
    ''' SavingAc through BGLC are Short values that are not checked against any list. A 7 set here
    ''' is saved as 7 and is logged as a change if the stored value differs.
    ''' </summary>
    Public Property SavingAc() As Short
        Get
            SavingAc = mvarSavingAc
        End Get
        Set(ByVal value As Short)
            mvarSavingAc = value
        End Set
    End Property

    Public Property CurrentAc() As Short
        Get
            CurrentAc = mvarCurrentAc
        End Get
        Set(ByVal value As Short)
            mvarCurrentAc = value
        End Set
    End Property

    Public Property AdvanceAc() As Short
        Get
            AdvanceAc = mvarAdvanceAc
        End Get
        Set(ByVal value As Short)
            mvarAdvanceAc = value
        End Set
    End Property

    Public Property LoanAc() As Short
        Get
            LoanAc = mvarLoanAc
        End Get
        Set(ByVal value As Short)
            mvarLoanAc = value
        End Set
    End Property

    Public Property FixedAc() As Short
        Get
            FixedAc = mvarFixedAc
        End Get
        Set(ByVal value As Short)
            mvarFixedAc = value
        End Set
    End Property

    Public Property Locker() As Short
        Get
            Locker = mvarLocker
        End Get
        Set(ByVal value As Short)
            mvarLocker = value
        End Set
    End Property

    Public Property Obc() As Short
        Get
            Obc = mvarObc
        End Get
        Set(ByVal value As Short)
            mvarObc = value
        End Set
    End Property

    Public Property Ibc() As Short
        Get
            Ibc = mvarIbc
        End Get
        Set(ByVal value As Short)
            mvarIbc = value
        End Set
    End Property

    Public Property Occ() As Short
        Get
            Occ = mvarOcc
        End Get
        Set(ByVal value As Short)
            mvarOcc = value
        End Set
    End Property

    Public Property Icc() As Short
        Get
            Icc = mvarIcc
        End Get
        Set(ByVal value As Short)
            mvarIcc = value
        End Set
    End Property

    Public Property BGLC() As Short
        Get
            BGLC = mvarBGLC
        End Get
        Set(ByVal value As Short)
            mvarBGLC = value
        End Set
    End Property

    Public Property AmountStartRange() As Decimal
        Get
            AmountStartRange = mvarAmountStartRange
        End Get
        Set(ByVal value As Decimal)
            mvarAmountStartRange = value
        End Set
    End Property

    Public Property AmountEndRange() As Decimal
        Get
            AmountEndRange = mvarAmountEndRange
        End Get
        Set(ByVal value As Decimal)
            mvarAmountEndRange = value
        End Set
    End Property

    Public Property Remark() As String
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal value As String)
            mvarRemark = value
        End Set
    End Property

    ''' <summary>
    ''' State shared by GetRecord, GetPRTDetails, InsertUpdateRecord, FillProperties, FillRs and
    ''' RecordChanges. It stays Nothing until a load or an insert sets it, and each of those methods
    ''' works only on Rows(0).
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Points at the row FillRs writes. InsertUpdateRecord sets it to the new row on an insert, and
    ''' FillRs sets it again to Rows(0) before writing.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Copies the first row of rsMain into the properties through their setters. It runs after
    ''' every successful load and again after every save, so the properties always show the values
    ''' as the row holds them.
    ''' </summary>
    Private Sub FillProperties()
        Const conMethodName As String = "FillProperties"

        Try
            ' Needs at least one row in rsMain and reads only the first one. A NULL column becomes
            ' 0 or "". A stored number outside the Short range makes CType throw, and the error is
            ' rethrown through LANVOVEXError.
            Code = CType(IIf(IsDBNull(rsMain.Rows(0)("Code")), 0, rsMain.Rows(0)("Code")), Integer)
            PrtType = CType(IIf(IsDBNull(rsMain.Rows(0)("PrtType")), 0, rsMain.Rows(0)("PrtType")), Short)
            PrtName = CType(IIf(IsDBNull(rsMain.Rows(0)("PrtName")), "", rsMain.Rows(0)("PrtName")), String)
            Description = CType(IIf(IsDBNull(rsMain.Rows(0)("Description")), "", rsMain.Rows(0)("Description")), String)
            ForwardMonth = CType(IIf(IsDBNull(rsMain.Rows(0)("ForwardMonth")), 0, rsMain.Rows(0)("ForwardMonth")), Short)
            ForwardDays = CType(IIf(IsDBNull(rsMain.Rows(0)("ForwardDays")), 0, rsMain.Rows(0)("ForwardDays")), Short)
            BackStartMonth = CType(IIf(IsDBNull(rsMain.Rows(0)("BackStartMonth")), 0, rsMain.Rows(0)("BackStartMonth")), Short)
            BackStartDays = CType(IIf(IsDBNull(rsMain.Rows(0)("BackStartDays")), 0, rsMain.Rows(0)("BackStartDays")), Short)
            BackEndMonth = CType(IIf(IsDBNull(rsMain.Rows(0)("BackEndMonth")), 0, rsMain.Rows(0)("BackEndMonth")), Short)
            BackEndDays = CType(IIf(IsDBNull(rsMain.Rows(0)("BackEndDays")), 0, rsMain.Rows(0)("BackEndDays")), Short)
            BranchGrade = CType(IIf(IsDBNull(rsMain.Rows(0)("BranchGrade")), 0, rsMain.Rows(0)("BranchGrade")), Short)
            PrintWhen = CType(IIf(IsDBNull(rsMain.Rows(0)("PrintWhen")), "", rsMain.Rows(0)("PrintWhen")), String)
            SavingAc = CType(IIf(IsDBNull(rsMain.Rows(0)("SavingAc")), 0, rsMain.Rows(0)("SavingAc")), Short)
            CurrentAc = CType(IIf(IsDBNull(rsMain.Rows(0)("CurrentAc")), 0, rsMain.Rows(0)("CurrentAc")), Short)
            AdvanceAc = CType(IIf(IsDBNull(rsMain.Rows(0)("AdvanceAc")), 0, rsMain.Rows(0)("AdvanceAc")), Short)
            LoanAc = CType(IIf(IsDBNull(rsMain.Rows(0)("LoanAc")), 0, rsMain.Rows(0)("LoanAc")), Short)
            FixedAc = CType(IIf(IsDBNull(rsMain.Rows(0)("FixedAc")), 0, rsMain.Rows(0)("FixedAc")), Short)
            Locker = CType(IIf(IsDBNull(rsMain.Rows(0)("Locker")), 0, rsMain.Rows(0)("Locker")), Short)
            Obc = CType(IIf(IsDBNull(rsMain.Rows(0)("Obc")), 0, rsMain.Rows(0)("Obc")), Short)
            Ibc = CType(IIf(IsDBNull(rsMain.Rows(0)("Ibc")), 0, rsMain.Rows(0)("Ibc")), Short)
            Occ = CType(IIf(IsDBNull(rsMain.Rows(0)("Occ")), 0, rsMain.Rows(0)("Occ")), Short)
            Icc = CType(IIf(IsDBNull(rsMain.Rows(0)("Icc")), 0, rsMain.Rows(0)("Icc")), Short)
            BGLC = CType(IIf(IsDBNull(rsMain.Rows(0)("BGLC")), 0, rsMain.Rows(0)("BGLC")), Short)
            ' The 0 default is an Integer, and CType widens it, so a NULL range bound reads back
            ' as the Decimal 0.
            AmountStartRange = CType(IIf(IsDBNull(rsMain.Rows(0)("AmountStartRange")), 0, rsMain.Rows(0)("AmountStartRange")), Decimal)
            AmountEndRange = CType(IIf(IsDBNull(rsMain.Rows(0)("AmountEndRange")), 0, rsMain.Rows(0)("AmountEndRange")), Decimal)
            Remark = CType(IIf(IsDBNull(rsMain.Rows(0)("Remark")), "", rsMain.Rows(0)("Remark")), String)

        Catch ex As Exception
            Throw LANVOVEXError(ex, conMethodName, g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Copies the properties into the first row of rsMain. That row is what InsertUpdateRecord
    ''' passes to the data layer, so any property not written here is not saved.
    ''' </summary>
    Private Sub FillRs()
        Const conMethodName As String = "FillRs"

        Try
            ' Writes into the first row only. Code is not written here, so the row keeps whatever
            ' key it already has.
            dr = rsMain.Rows(0)
            ' Zero numbers and empty strings are stored as NULL. FillProperties reads NULL back as
            ' 0 or "", so after a save a field set to 0 and a field left unset look the same.
            dr("PrtType") = IIf(PrtType = 0, DBNull.Value, PrtType)
            dr("PrtName") = IIf(PrtName = "", DBNull.Value, PrtName)
            dr("Description") = IIf(Description = "", DBNull.Value, Description)
            dr("ForwardMonth") = IIf(ForwardMonth = 0, DBNull.Value, ForwardMonth)
            dr("ForwardDays") = IIf(ForwardDays = 0, DBNull.Value, ForwardDays)
            dr("BackStartMonth") = IIf(BackStartMonth = 0, DBNull.Value, BackStartMonth)
            dr("BackStartDays") = IIf(BackStartDays = 0, DBNull.Value, BackStartDays)
            dr("BackEndMonth") = IIf(BackEndMonth = 0, DBNull.Value, BackEndMonth)
            dr("BackEndDays") = IIf(BackEndDays = 0, DBNull.Value, BackEndDays)
            dr("BranchGrade") = IIf(BranchGrade = 0, DBNull.Value, BranchGrade)
            dr("PrintWhen") = IIf(PrintWhen = "", DBNull.Value, PrintWhen)
            dr("SavingAc") = IIf(SavingAc = 0, DBNull.Value, SavingAc)
            dr("CurrentAc") = IIf(CurrentAc = 0, DBNull.Value, CurrentAc)
            dr("AdvanceAc") = IIf(AdvanceAc = 0, DBNull.Value, AdvanceAc)
            dr("LoanAc") = IIf(LoanAc = 0, DBNull.Value, LoanAc)
            dr("FixedAc") = IIf(FixedAc = 0, DBNull.Value, FixedAc)
            dr("Locker") = IIf(Locker = 0, DBNull.Value, Locker)
            dr("Obc") = IIf(Obc = 0, DBNull.Value, Obc)
            dr("Ibc") = IIf(Ibc = 0, DBNull.Value, Ibc)
            dr("Occ") = IIf(Occ = 0, DBNull.Value, Occ)
            dr("Icc") = IIf(Icc = 0, DBNull.Value, Icc)
            dr("BGLC") = IIf(BGLC = 0, DBNull.Value, BGLC)
            ' Example: AmountStartRange 0 and AmountEndRange 5000 are written as NULL and 5000.
            ' After the save, FillProperties reads them back as 0 and 5000.
            dr("AmountStartRange") = IIf(AmountStartRange = 0, DBNull.Value, AmountStartRange)
            dr("AmountEndRange") = IIf(AmountEndRange = 0, DBNull.Value, AmountEndRange)
            dr("Remark") = IIf(Remark = "", DBNull.Value, Remark)

        Catch ex As Exception
            Throw LANVOVEXError(ex, conMethodName, g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns False when no row matches; the properties are then left as they were. On success,
    ''' rsMain keeps the fetched table so that InsertUpdateRecord can update the same row.
    ''' </summary>
    Public Function GetRecord(ByVal lgCode As Integer) As Boolean
        Const conMethodName As String = "GetRecord"

        Dim dataLayer As dPRTDetails

        Try
            dataLayer = New dPRTDetails
            ' Rows.Count is read straight after this call, so a Nothing result would raise a
            ' NullReferenceException. That exception leaves through the catch block below.
            rsMain = dataLayer.GetRecord(lgCode)

            ' rsMain is replaced by the fetched table even when it is empty, so a failed lookup
            ' drops any record loaded before. A later InsertUpdateRecord in update mode needs a
            ' row to be present in rsMain.
            If rsMain.Rows.Count = 0 Then
            Else
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, conMethodName, g_modName)
        Finally
            dataLayer = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads the record the same way GetRecord does and keeps it in rsMain for a later update.
    ''' </summary>
    Public Function GetPRTDetails(ByVal lgCode As Integer) As DataTable
        Const conMethodName As String = "GetRecord"

        Dim dataLayer As dPRTDetails

        Try
            dataLayer = New dPRTDetails
            rsMain = dataLayer.GetRecord(lgCode)

            ' The caller receives the very DataTable held in rsMain, not a copy. Changes made to
            ' it are therefore seen by a later InsertUpdateRecord. Unlike GetRecord, an empty
            ' result is returned as an empty table, so the caller must check Rows.Count.
            GetPRTDetails = rsMain
            If rsMain.Rows.Count <> 0 Then
                FillProperties()

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, conMethodName, g_modName)
        Finally
            dataLayer = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves the properties as a new row or over the loaded row, depending on UpdateMode and on
    ''' whether a record is loaded, and returns the data layer's result. UpdateMode is only read
    ''' here, never assigned. History is written only on the update path, because the insert path
    ''' has no old row to compare.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Const conMethodName As String = "InsertUpdateRecord"

        Dim dataLayer As dPRTDetails

        Try

            dataLayer = New dPRTDetails

            ' An update called with no record loaded first is saved as a new row. For an insert,
            ' GetRecord(0) only supplies an empty table with the right columns. This relies on
            ' code 0 returning no rows; if it returned one, FillProperties would overwrite the
            ' values the caller set.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                'Call the function which creates an empty recordset with no records
                'In case of Insertion, the recordset will be created by this call
                GetRecord(0)
                'Add a new record to the recordset - for update, the recordset and the 
                'record to be updated is fetched in GetRecord
                dr = rsMain.NewRow
                ' FillRs writes Rows(0). On an insert that is this new row only because the table
                ' from GetRecord(0) is empty. FillRs does not set Code, so the new row's Code is
                ' not set by this class.
                rsMain.Rows.Add(dr)
            Else
                ' Runs before FillRs on purpose: the row still holds the values last read from the
                ' database, so comparing it with the properties gives old against new. If FillRs
                ' ran first, the row would already equal the properties and no change would be
                ' logged.
                RecordChanges()
            End If

            ' On an update this overwrites the loaded row in place. RecordChanges has already
            ' taken its old values from that row.
            FillRs()

            ' The data layer's Boolean is returned as is. The reload below runs whether it is True
            ' or False.
            InsertUpdateRecord = dataLayer.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the saved row, so they match the stored form. For
            ' example, a Remark of "" was stored as NULL and reads back as "".
            FillProperties()

            'Free the variables
            dataLayer = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, conMethodName, g_modName)
        Finally
            dataLayer = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Writes one change-history entry for each field whose stored value differs from its property,
    ''' and all entries share one batch number. It reads rsMain and the properties but changes
    ''' neither. Code is not compared, so a changed Code is never logged.
    ''' </summary>
    Private Sub RecordChanges()
        Dim NeedToUpdate As Boolean
        Dim bClass As bChangeHistory
        Dim mUser As Short
        ' Holds whatever FetchWorkingDate returns. It is passed unchanged as the date of each
        ' entry.
        Dim DtTime As Object
        ' The running number is narrowed with CInt. A value beyond the Integer range raises an
        ' OverflowException, which leaves through the catch block below before any entry is
        ' written.
        Dim mAuto As Integer
        Const mModName As String = "RecordChanges"
        Dim mPrtType As Short
        Dim mPrtName As String
        Dim mDescription As String
        Dim mFwdM As Short
        Dim mFwdD As Short
        Dim mBkS_M As Short
        Dim mBkS_D As Short
        Dim mBkE_M As Short
        Dim mBkE_D As Short
        Dim mBrGrade As Short
        Dim mPW As String
        Dim mSaving As Short
        Dim mCurrnT As Short
        Dim mAdvance As Short
        Dim mLoan As Short
        Dim mFixed As Short
        Dim mLkr As Short
        Dim mObc As Short
        Dim mIbc As Short
        Dim mOcc As Short
        Dim mIcc As Short
        Dim mBGLC As Short
        Dim mAStart As Decimal
        Dim mAEnd As Decimal
        Dim mRem As String
        Dim mModuleID As Short


        Try
            ' The same module id is used both for the working date and for every change-history
            ' entry written below.
            mModuleID = 9999
            ' mUser is fixed at 1 and reaches every AddChanges call as Val(CStr(1)), which is the
            ' Double 1. The operator goes separately as Operator_Renamed.
            mUser = 1
            ' Fetched once per save, so every entry from the same edit carries the same date.
            DtTime = FetchWorkingDate(mModuleID)

            Dim runno As New bRunningNumbers
            ' One running number is taken per save, even when no field has changed. Every history
            ' entry from this save shares it, which groups them as one edit.
            mAuto = CInt(runno.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))

            With rsMain

                ' Old values use the same NULL-to-default rule as FillProperties. A field going
                ' from NULL to 0 or "" therefore counts as unchanged and is not logged.
                mPrtType = CType(IIf(IsDBNull(rsMain.Rows(0)("PrtType")), 0, rsMain.Rows(0)("PrtType")), Short)
                mPrtName = CType(IIf(IsDBNull(rsMain.Rows(0)("PrtName")), "", rsMain.Rows(0)("PrtName")), String)
                mDescription = CType(IIf(IsDBNull(rsMain.Rows(0)("Description")), "", rsMain.Rows(0)("Description")), String)
                mFwdM = CType(IIf(IsDBNull(rsMain.Rows(0)("ForwardMonth")), 0, rsMain.Rows(0)("ForwardMonth")), Short)
                mFwdD = CType(IIf(IsDBNull(rsMain.Rows(0)("ForwardDays")), 0, rsMain.Rows(0)("ForwardDays")), Short)
                mBkS_M = CType(IIf(IsDBNull(rsMain.Rows(0)("BackStartMonth")), 0, rsMain.Rows(0)("BackStartMonth")), Short)
                mBkS_D = CType(IIf(IsDBNull(rsMain.Rows(0)("BackStartDays")), 0, rsMain.Rows(0)("BackStartDays")), Short)
                mBkE_M = CType(IIf(IsDBNull(rsMain.Rows(0)("BackEndMonth")), 0, rsMain.Rows(0)("BackEndMonth")), Short)
                mBkE_D = CType(IIf(IsDBNull(rsMain.Rows(0)("BackEndDays")), 0, rsMain.Rows(0)("BackEndDays")), Short)
                mBrGrade = CType(IIf(IsDBNull(rsMain.Rows(0)("BranchGrade")), 0, rsMain.Rows(0)("BranchGrade")), Short)
                mPW = CType(IIf(IsDBNull(rsMain.Rows(0)("PrintWhen")), "", rsMain.Rows(0)("PrintWhen")), String)
                mSaving = CType(IIf(IsDBNull(rsMain.Rows(0)("SavingAc")), 0, rsMain.Rows(0)("SavingAc")), Short)
                mCurrnT = CType(IIf(IsDBNull(rsMain.Rows(0)("CurrentAc")), 0, rsMain.Rows(0)("CurrentAc")), Short)
                mAdvance = CType(IIf(IsDBNull(rsMain.Rows(0)("AdvanceAc")), 0, rsMain.Rows(0)("AdvanceAc")), Short)
                mLoan = CType(IIf(IsDBNull(rsMain.Rows(0)("LoanAc")), 0, rsMain.Rows(0)("LoanAc")), Short)
                mFixed = CType(IIf(IsDBNull(rsMain.Rows(0)("FixedAc")), 0, rsMain.Rows(0)("FixedAc")), Short)
                mLkr = CType(IIf(IsDBNull(rsMain.Rows(0)("Locker")), 0, rsMain.Rows(0)("Locker")), Short)
                mObc = CType(IIf(IsDBNull(rsMain.Rows(0)("Obc")), 0, rsMain.Rows(0)("Obc")), Short)
                mIbc = CType(IIf(IsDBNull(rsMain.Rows(0)("Ibc")), 0, rsMain.Rows(0)("Ibc")), Short)
                mOcc = CType(IIf(IsDBNull(rsMain.Rows(0)("Occ")), 0, rsMain.Rows(0)("Occ")), Short)
                mIcc = CType(IIf(IsDBNull(rsMain.Rows(0)("Icc")), 0, rsMain.Rows(0)("Icc")), Short)
                mBGLC = CType(IIf(IsDBNull(rsMain.Rows(0)("BGLC")), 0, rsMain.Rows(0)("BGLC")), Short)
                mAStart = CType(IIf(IsDBNull(rsMain.Rows(0)("AmountStartRange")), 0, rsMain.Rows(0)("AmountStartRange")), Decimal)
                mAEnd = CType(IIf(IsDBNull(rsMain.Rows(0)("AmountEndRange")), 0, rsMain.Rows(0)("AmountEndRange")), Decimal)
                mRem = CType(IIf(IsDBNull(rsMain.Rows(0)("Remark")), "", rsMain.Rows(0)("Remark")), String)

                ' A single bChangeHistory instance receives every AddChanges call for this save,
                ' from zero calls when nothing differs up to one per compared field.
                bClass = New bChangeHistory

                'Check To See If THe Code Has Changed
                If mPrtType <> Me.PrtType Then
                    NeedToUpdate = True
                    ' Each entry passes the table name, the column name, the old value and a
                    ' labelled old text, the new value and a labelled new text, the shared date,
                    ' Operator_Renamed and mvarCode. The other arguments are the same constants, 0
                    ' or DBNull.Value, in every entry.
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "PrtType", CStr(mPrtType), "Old PrtType: " & CStr(mPrtType), _
                        CStr(Me.PrtType), "New PrtType: " & CStr(Me.PrtType), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mPrtName <> Me.PrtName Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "PrtName", mPrtName, "Old PrtName: " & mPrtName, _
                        CStr(Me.PrtName), "New PrtName: " & CStr(Me.PrtName), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mDescription <> Me.Description Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "Description", mDescription, "Old Description: " & mDescription, _
                        CStr(Me.Description), "New Description: " & CStr(Me.Description), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                ' Example: a stored NULL ForwardMonth reads as 0. With ForwardMonth now set to 2,
                ' one entry is written with the texts "Old ForwardMonth: 0" and "New ForwardMonth:
                ' 2".
                If mFwdM <> Me.ForwardMonth Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "ForwardMonth", CStr(mFwdM), "Old ForwardMonth: " & CStr(mFwdM), _
                        CStr(Me.ForwardMonth), "New ForwardMonth: " & CStr(Me.ForwardMonth), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mFwdD <> Me.ForwardDays Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "ForwardDays", CStr(mFwdD), "Old ForwardDays: " & CStr(mFwdD), _
                        CStr(Me.ForwardDays), "New ForwardDays: " & CStr(Me.ForwardDays), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mBkS_M <> Me.BackStartMonth Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "BackStartMonth", CStr(mBkS_M), "Old BackStartMonth: " & CStr(mBkS_M), _
                        CStr(Me.BackStartMonth), "New BackStartMonth: " & CStr(Me.BackStartMonth), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mBkS_D <> Me.BackStartDays Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "BackStartDays", CStr(mBkS_D), "Old BackStartDays: " & CStr(mBkS_D), _
                        CStr(Me.BackStartDays), "New BackStartDays: " & CStr(Me.BackStartDays), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mBkE_M <> Me.BackEndMonth Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "BackEndMonth", CStr(mBkE_M), "Old BackEndMonth: " & CStr(mBkE_M), _
                        CStr(Me.BackEndMonth), "New BackEndMonth: " & CStr(Me.BackEndMonth), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mBkE_D <> Me.BackEndDays Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "BackEndDays", CStr(mBkE_D), "Old BackEndDays: " & CStr(mBkE_D), _
                        CStr(Me.BackEndDays), "New BackEndDays: " & CStr(Me.BackEndDays), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                ' Example: a stored grade of 2 and a BranchGrade of 2 write nothing. Changing
                ' BranchGrade to 3 writes old "2" and new "3" under the same batch number as any
                ' other change in this save.
                If mBrGrade <> Me.BranchGrade Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "BranchGrade", CStr(mBrGrade), "Old BranchGrade: " & CStr(mBrGrade), _
                        CStr(Me.BranchGrade), "New BranchGrade: " & CStr(Me.BranchGrade), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                ' String comparison with <> is case-sensitive by default, so a change in letter
                ' case alone is logged.
                If mPW <> Me.PrintWhen Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "PrintWhen", mPW, "Old PrintWhen: " & mPW, _
                        CStr(Me.PrintWhen), "New PrintWhen: " & CStr(Me.PrintWhen), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mSaving <> Me.SavingAc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "SavingAc", CStr(mSaving), "Old SavingAc: " & CStr(mSaving), _
                        CStr(Me.SavingAc), "New SavingAc: " & CStr(Me.SavingAc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mCurrnT <> Me.CurrentAc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "CurrentAc", CStr(mCurrnT), "Old CurrentAc: " & CStr(mCurrnT), _
                        CStr(Me.CurrentAc), "New CurrentAc: " & CStr(Me.CurrentAc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mAdvance <> Me.AdvanceAc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "AdvanceAc", CStr(mAdvance), "Old AdvanceAc: " & CStr(mAdvance), _
                        CStr(Me.AdvanceAc), "New AdvanceAc: " & CStr(Me.AdvanceAc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mLoan <> Me.LoanAc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "LoanAc", CStr(mLoan), "Old LoanAc: " & CStr(mLoan), _
                        CStr(Me.LoanAc), "New LoanAc: " & CStr(Me.LoanAc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If


                If mFixed <> Me.FixedAc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "FixedAc", CStr(mFixed), "Old FixedAc: " & CStr(mFixed), _
                        CStr(Me.FixedAc), "New FixedAc: " & CStr(Me.FixedAc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mLkr <> Me.Locker Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "Locker", CStr(mLkr), "Old Locker: " & CStr(mLkr), _
                        CStr(Me.Locker), "New Locker: " & CStr(Me.Locker), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mObc <> Me.Obc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "Obc", CStr(mObc), "Old Obc: " & CStr(mObc), _
                        CStr(Me.Obc), "New Obc: " & CStr(Me.Obc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mIbc <> Me.Ibc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "Ibc", CStr(mIbc), "Old Ibc: " & CStr(mIbc), _
                        CStr(Me.Ibc), "New Ibc: " & CStr(Me.Ibc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mOcc <> Me.Occ Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "Occ", CStr(mOcc), "Old Occ: " & CStr(mOcc), _
                        CStr(Me.Occ), "New Occ: " & CStr(Me.Occ), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mIcc <> Me.Icc Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "Icc", CStr(mIcc), "Old Icc: " & CStr(mIcc), _
                        CStr(Me.Icc), "New Icc: " & CStr(Me.Icc), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mBGLC <> Me.BGLC Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "BGLC", CStr(mBGLC), "Old BGLC: " & CStr(mBGLC), _
                        CStr(Me.BGLC), "New BGLC: " & CStr(Me.BGLC), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                ' Decimal equality ignores trailing zeros, so a stored 100.00 and a property of
                ' 100 count as equal and no entry is written. A change to 150 logs the two values
                ' as CStr renders them.
                If mAStart <> Me.AmountStartRange Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "AmountStartRange", CStr(mAStart), "Old AmountStartRange: " & CStr(mAStart), _
                        CStr(Me.AmountStartRange), "New AmountStartRange: " & CStr(Me.AmountStartRange), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                If mAEnd <> Me.AmountEndRange Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "AmountEndRange", CStr(mAEnd), "Old AmountEndRange: " & CStr(mAEnd), _
                        CStr(Me.AmountEndRange), "New AmountEndRange: " & CStr(Me.AmountEndRange), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

                ' Example: a stored NULL Remark reads as "". Setting Remark to " " counts as a
                ' change and is logged with an empty old value.
                If mRem <> Me.Remark Then
                    NeedToUpdate = True
                    bClass.AddChanges(mModuleID, mAuto, "PRTDetails", _
                        "Remark", mRem, "Old Remark: " & mRem, _
                        CStr(Me.Remark), "New Remark: " & CStr(Me.Remark), _
                        0, 0, DtTime, Me.Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(CStr(mUser)))
                End If

            End With 'With Rsmain

        Catch ex As Exception
            ' This method names itself through mModName rather than conMethodName, but the
            ' wrapping is the same as elsewhere.
            Throw LANVOVEXError(ex, mModName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' PrtType 0, the default, lists templates of every type. Any other value filters on prttype.
    ''' Returns Nothing instead of an empty table when nothing matches, so callers must check for
    ''' Nothing.
    ''' </summary>
    Function getPrtList(Optional ByRef PrtType As PrtTyp = 0) As DataTable
        Const conMethodName As String = "getPrtList"
        Dim da As dPRTDetails
        Dim dt As DataTable
        Dim qry As String

        Try

            da = New dPRTDetails
            dt = New DataTable

            ' CStr on the enum gives its number. For example, pAdvice produces "where prttype =
            ' 3", and pLetters produces "where prttype = 1".
            If PrtType = 0 Then
                qry = "select code,prtname,description from prtdetails order by code"
            Else
                qry = "select code,prtname,description from prtdetails where prttype = " & CStr(PrtType) & " order by code"
            End If

            ' This call replaces the empty table created above. The code and query are passed to
            ' the data layer, and its result decides what is returned.
            dt = da.GetRecord(0, qry)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conMethodName, g_modName)
        Finally
            ' Clearing the locals here does not affect the table already returned, because the
            ' Return value is taken before Finally runs.
            da = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one SQL string for a government-transactions report for a single branch, date and GL
    ''' account, and returns whatever GetRecordsetByQuery gives for it. myType chooses receipts,
    ''' payments or both, and mRep chooses the scroll or summary shape.
    ''' </summary>
    Function RsGovtPRT(ByVal myDate As Object, ByVal mWorkingDt As Object, _
                    ByVal myGHead As Short, ByVal myGSHead As Short, ByVal myType As mGovtRptType, _
                    ByVal mBranchID As Integer, ByVal mRep As mGovtReportOptions, ByVal MAcno As Double) As DataTable

        Const conMethodName As String = "RsGovtPRT"

        Dim mSql As String
        Dim mTable As String
        Dim rsTrans As dPRTDetails

        Try
            mSql = ""
            ' Reading the working date uses the daily tables; any other date uses
            ' Monthlytransactions. mTable is used only by the summary query.
            If myDate = mWorkingDt Then
                mTable = "Dailytransactions"
            Else
                mTable = "Monthlytransactions"
            End If
            ' rsTrans formats SQL pieces (the null-replacing function name and the date text) and
            ' also runs the finished query at the end.
            rsTrans = New dPRTDetails

            ' The scroll joins government heads, subheads and trnGovernment to each transaction on
            ' GL account, auto and branch. Only rows with status 0, authorised 1 and type below 26
            ' are kept.
            If mRep = mGovtReportOptions.gvtScroll Then
                ' The three CASE columns split Amount by type pairs: 1 or 4 go to cash, 2 or 5 to
                ' Clearing, and 3 or 6 to Transfer. A row with type 7 still appears, with its
                ' Amount, but with NULL in all three columns.
                mSql = "select b.GLacno,b.code as SubCode,c.code as HeadCode, b.descr as SubHeadDesc, " & _
                       " c.discription as Head,d.PartyName as Partyname, " & _
                       " d.refdescr,e.Amount,e.VoucherNumber, " & _
                       " case when e.type in(1,4) then " & rsTrans.GetIsNullForSQL & "(e.amount,0) end cash, " & _
                       " case when e.type in (2,5) then " & rsTrans.GetIsNullForSQL & "(e.amount,0) end Clearing, " & _
                       " case when e.type in (3,6) then " & rsTrans.GetIsNullForSQL & "(e.amount,0) end Transfer, " & _
                       " e.trndate, e.particulars,d.RefNo," & _
                       " AC.CurrencyCode " & _
                       " from  governmentsubhead b,Governmenthead c,trnGovernment d, Accounts AC,"
                ' following condition checks for DailyTransaction or Monthly table
                If myDate = mWorkingDt Then
                    mSql += " dailytransactions e "
                Else
                    mSql += " Monthlytransactions e "
                End If
                ' The scroll formats the date through GetDateStringForSQL, while the summary uses
                ' CDate with SQLDATEFORMAT. The two must produce text the database reads as the
                ' same date.
                mSql = mSql & " Where AC.AcNo = e.AcNo and b.HeadCode = c.Code And b.GLAcNo = d.Acno And b.GLAcNo = e.Acno " & _
                       " and d.auto=e.auto and d.branchcode=e.branchcode " & _
                       " and e.status=0 and e.authorised=1 and e.type<26 " & _
                       " and e.trndate='" & rsTrans.GetDateStringForSQL(myDate, False) & "'"

                ' crdr below 4 is treated as a receipt and crdr above 3 as a payment. gvtBoth
                ' applies no crdr filter, so both kinds are returned.
                If myType = mGovtRptType.gvtReceive Then
                    ' Every branch of this choice adds the mBranchID filter, so all three report
                    ' types stay limited to one branch.
                    mSql = mSql & " and e.crdr<4 and e.branchcode=" & mBranchID & ""
                ElseIf myType = mGovtRptType.gvtPayment Then
                    mSql = mSql & " and e.crdr>3 and e.branchcode=" & mBranchID & ""
                Else
                    mSql = mSql & " and e.branchcode=" & mBranchID & ""
                End If

                ' Narrows the scroll to one GL account, one subhead and one head. All three are
                ' numbers concatenated straight into the SQL text.
                mSql = mSql & " and b.Glacno=" & MAcno & " And  b.Code=" & myGSHead & "  And c.Code =" & myGHead & ""
                ' On the working date only, a second half repeats the first against
                ' Clearingtransactions, and Union All keeps every row from both halves.
                If myDate = mWorkingDt Then
                    ' The second SELECT has the same column list in the same order, which Union
                    ' All needs. Any column added to one half must be added to the other.
                    mSql += " Union All "

                    mSql = mSql & "select b.GLacno,b.code as SubCode,c.code as HeadCode, b.descr as SubHeadDesc, " & _
                           " c.discription as Head,d.PartyName as Partyname, " & _
                           " d.refdescr,e.Amount,e.VoucherNumber, " & _
                           " case when e.type in(1,4) then " & rsTrans.GetIsNullForSQL & "(e.amount,0) end cash, " & _
                           " case when e.type in (2,5) then " & rsTrans.GetIsNullForSQL & "(e.amount,0) end Clearing, " & _
                           " case when e.type in (3,6) then " & rsTrans.GetIsNullForSQL & "(e.amount,0) end Transfer, " & _
                           " e.trndate, e.particulars,d.RefNo," & _
                           " AC.CurrencyCode " & _
                           " from governmentsubhead b,Governmenthead c,trnGovernment d, Accounts AC, "
                    mSql += " Clearingtransactions e "

                    mSql = mSql & " Where AC.AcNo = e.AcNo and b.HeadCode = c.Code And b.GLAcNo = d.Acno And b.GLAcNo = e.Acno " & _
                           " and d.auto=e.auto and d.branchcode=e.branchcode " & _
                           " and e.status=0 and e.authorised=1 and e.type<26 " & _
                           " and e.trndate='" & rsTrans.GetDateStringForSQL(myDate, False) & "'"

                    ' The receipt and payment split is repeated here so both halves apply the same
                    ' crdr rule. Change both places together.
                    If myType = mGovtRptType.gvtReceive Then
                        mSql = mSql & " and e.crdr<4 and e.branchcode=" & mBranchID & ""
                    ElseIf myType = mGovtRptType.gvtPayment Then
                        mSql = mSql & " and e.crdr>3 and e.branchcode=" & mBranchID & ""
                    Else
                        mSql = mSql & " and e.branchcode=" & mBranchID & ""
                    End If

                    mSql = mSql & " and b.Glacno=" & MAcno & " And  b.Code=" & myGSHead & "  And c.Code =" & myGHead
                End If

            ElseIf mRep = mGovtReportOptions.gvtSummary Then   ' for summary 

                ' The Receipt and Payment subqueries filter only on MAcno, mBranchID, crdr,
                ' status, authorised, type and trndate. Every returned row therefore carries the same two
                ' totals. The IsNull wrapper turns "no matching rows" into 0.
                mSql = "select distinct c.code as HeadCode,c.descr as Head,b.code as subhead,b.descr as SubHeadDesc, " & _
                       " " & rsTrans.GetIsNullForSQL & "((select sum(amount) from " & mTable & " where " & _
                       "auto in  (select auto from trngovernment where acno=" & MAcno & ") " & _
                       " and crdr<4 and status=0 and authorised=1 and branchcode = " & mBranchID & _
                       " and type<26 and trndate='" & CDate(myDate).ToString(SQLDATEFORMAT(False)) & "'),0) Receipt, " & _
                       " " & rsTrans.GetIsNullForSQL & "((select sum(amount) from " & mTable & " where " & _
                       "auto in  (select auto from trngovernment where acno=" & MAcno & ") " & _
                       " and crdr>3 and status=0 and authorised=1 and branchcode = " & mBranchID & _
                       " and type<26 and trndate='" & CDate(myDate).ToString(SQLDATEFORMAT(False)) & "'),0) Payment, AC.CurrencyCode" & _
                       " from governmentHead c,governmentsubhead b,trngovernment e, Accounts AC " & _
                       " Where AC.AcNo = e.AcNo and e.SubHead = b.Code And e.Head = c.Code And c.Code = b.HeadCode " & _
                       " and e.acno=" & MAcno & " and e.subhead=" & myGSHead & " and e.branchcode=" & mBranchID & _
                       " and e.trndate='" & CDate(myDate).ToString(SQLDATEFORMAT(False)) & "'"

            ElseIf mRep = mGovtReportOptions.gvtAscii Then

            End If
            ' For any mode other than gvtScroll or gvtSummary, mSql is still "" when it is passed
            ' here.
            Return rsTrans.GetRecordsetByQuery(mSql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, conMethodName, g_modName)
        Finally
            rsTrans = Nothing

        End Try
    End Function

End Class 'bPrtDetails
