' Two business classes each hold one database row as properties and move it between a DataTable
' and those properties. GetRecord loads a table through the matching data class, and
' FillProperties copies the first row into the properties. InsertUpdateRecord copies the
' properties back into that row through FillRs and hands the table to the data class to save.
' rsMain carries the row between these calls: insert mode builds a fresh row, while update mode
' edits the row left by an earlier GetRecord. Option Strict Off lets the Object results of IIf and
' DataRow items be assigned to typed properties with implicit conversion.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Keeps one row as properties. Date fields are typed Object so they can hold DBNull.Value as well
''' as a date, while numeric and text fields fall back to 0 or "".
''' </summary>
Public Class bSimpleInterestMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped errors name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSimpleInterestMaster"


    Dim mvarAuto As Integer
    Dim mvarAcno As System.Int32
    Dim mvarIntApplyDate As System.Object
    Dim mvarIntNature As System.Int16
    Dim mvarAmount As System.Decimal
    Dim mvarEffDate As System.Object
    Dim mvarAmountRec As System.Decimal
    Dim mvarLastDtRec As System.Object
    Dim mvarReveseAmount As System.Decimal
    Dim mvarReveseDate As System.Object
    Dim mvarWaiveAmount As System.Decimal
    Dim mvarWaiveDate As System.Object
    Dim mvarNetAmount As System.Decimal
    Dim mvarParticular As System.String
    Dim mvarStatus As System.Int16
    Dim mvarNpaDate As System.Object
    Dim mvarNpastatus As System.Int32

    ''' <summary>
    ''' Holds the table from the last GetRecord or insert, so update mode depends on it still
    ''' holding the loaded row.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Shared by FillProperties, FillRs and InsertUpdateRecord, and each of them points it at
    ''' Rows(0) before use.
    ''' </summary>
    Dim dr As DataRow


    Public Property Acno() As System.Int32
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As System.Int32)
            mvarAcno = Value
        End Set
    End Property

    Public Property IntApplyDate() As Object
        Get
            IntApplyDate = mvarIntApplyDate
        End Get
        Set(ByVal Value As Object)
            mvarIntApplyDate = Value
        End Set
    End Property


    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property


    Public Property IntNature() As System.Int16
        Get
            IntNature = mvarIntNature
        End Get
        Set(ByVal Value As System.Int16)
            mvarIntNature = Value
        End Set
    End Property

    Public Property Amount() As System.Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As System.Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property EffDate() As Object
        Get
            EffDate = mvarEffDate
        End Get
        Set(ByVal Value As Object)
            mvarEffDate = Value
        End Set
    End Property

    Public Property AmountRec() As System.Decimal
        Get
            AmountRec = mvarAmountRec
        End Get
        Set(ByVal Value As System.Decimal)
            mvarAmountRec = Value
        End Set
    End Property

    Public Property LastDtRec() As Object
        Get
            LastDtRec = mvarLastDtRec
        End Get
        Set(ByVal Value As Object)
            mvarLastDtRec = Value
        End Set
    End Property

    Public Property ReveseAmount() As System.Decimal
        Get
            ReveseAmount = mvarReveseAmount
        End Get
        Set(ByVal Value As System.Decimal)
            mvarReveseAmount = Value
        End Set
    End Property

    Public Property ReveseDate() As Object
        Get
            ReveseDate = mvarReveseDate
        End Get
        Set(ByVal Value As Object)
            mvarReveseDate = Value
        End Set
    End Property

    Public Property WaiveAmount() As System.Decimal
        Get
            WaiveAmount = mvarWaiveAmount
        End Get
        Set(ByVal Value As System.Decimal)
            mvarWaiveAmount = Value
        End Set
    End Property

    Public Property WaiveDate() As Object
        Get
            WaiveDate = mvarWaiveDate
        End Get
        Set(ByVal Value As Object)
            mvarWaiveDate = Value
        End Set
    End Property

    Public Property NetAmount() As System.Decimal
        Get
            NetAmount = mvarNetAmount
        End Get
        Set(ByVal Value As System.Decimal)
            mvarNetAmount = Value
        End Set
    End Property

    Public Property Particular() As System.String
        Get
            Particular = mvarParticular
        End Get
        Set(ByVal Value As System.String)
            mvarParticular = Value
        End Set
    End Property

    Public Property Status() As System.Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As System.Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property NpaDate() As Object
        Get
            NpaDate = mvarNpaDate
        End Get
        Set(ByVal Value As Object)
            mvarNpaDate = Value
        End Set
    End Property

    Public Property Npastatus() As System.Int32
        Get
            Npastatus = mvarNpastatus
        End Get
        Set(ByVal Value As System.Int32)
            mvarNpastatus = Value
        End Set
    End Property


    Private Sub FillProperties()
        Try
            ' Only the first row is used. An empty table fails here and the error is wrapped by
            ' LANVOVEXError.
            dr = rsMain.Rows(0)
            ' IIf evaluates both branches, so the column is read even when it is null. The Object
            ' result is converted to the property type on assignment; for example, a null Auto
            ' becomes 0.
            Auto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            ' Date columns keep DBNull.Value instead of a default date, so callers must test
            ' IsDBNull before treating these properties as dates.
            IntApplyDate = IIf(IsDBNull(dr("IntApplyDate")), System.DBNull.Value, dr("IntApplyDate"))
            IntNature = IIf(IsDBNull(dr("IntNature")), 0, dr("IntNature"))
            Amount = IIf(IsDBNull(dr("Amount")), 0, dr("Amount"))
            EffDate = IIf(IsDBNull(dr("EffDate")), System.DBNull.Value, dr("EffDate"))
            AmountRec = IIf(IsDBNull(dr("AmountRec")), 0, dr("AmountRec"))
            LastDtRec = IIf(IsDBNull(dr("LastDtRec")), System.DBNull.Value, dr("LastDtRec"))
            ReveseAmount = IIf(IsDBNull(dr("ReveseAmount")), 0, dr("ReveseAmount"))
            ReveseDate = IIf(IsDBNull(dr("ReveseDate")), System.DBNull.Value, dr("ReveseDate"))
            WaiveAmount = IIf(IsDBNull(dr("WaiveAmount")), 0, dr("WaiveAmount"))
            WaiveDate = IIf(IsDBNull(dr("WaiveDate")), System.DBNull.Value, dr("WaiveDate"))
            NetAmount = IIf(IsDBNull(dr("NetAmount")), 0, dr("NetAmount"))
            Particular = IIf(IsDBNull(dr("Particular")), "", dr("Particular"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            NpaDate = IIf(IsDBNull(dr("NpaDate")), System.DBNull.Value, dr("NpaDate"))
            Npastatus = IIf(IsDBNull(dr("Npastatus")), 0, dr("Npastatus"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' Auto is copied as is, so unlike the other numeric fields a 0 key is written as 0.
            dr("Auto") = Auto
            ' A zero in any numeric field other than Auto, or an empty Particular, is saved as NULL rather than 0,
            ' and FillProperties reads NULL back as 0 or "". Round trips therefore keep the
            ' values, but a stored 0 never reaches the table.
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            ' Dates are copied unchanged, so a DBNull.Value read by FillProperties goes back as
            ' NULL.
            dr("IntApplyDate") = IntApplyDate
            dr("IntNature") = IIf(IntNature = 0, DBNull.Value, IntNature)
            dr("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            dr("EffDate") = EffDate
            dr("AmountRec") = IIf(AmountRec = 0, DBNull.Value, AmountRec)
            dr("LastDtRec") = LastDtRec
            dr("ReveseAmount") = IIf(ReveseAmount = 0, DBNull.Value, ReveseAmount)
            dr("ReveseDate") = ReveseDate
            dr("WaiveAmount") = IIf(WaiveAmount = 0, DBNull.Value, WaiveAmount)
            dr("WaiveDate") = WaiveDate
            dr("NetAmount") = IIf(NetAmount = 0, DBNull.Value, NetAmount)
            dr("Particular") = IIf(Particular = "", DBNull.Value, Particular)
            dr("Status") = IIf(Status = 0, DBNull.Value, Status)
            dr("NpaDate") = NpaDate
            dr("Npastatus") = IIf(Npastatus = 0, DBNull.Value, Npastatus)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row comes back. On an empty result the function falls through to
    ''' the default False, rsMain is replaced by the empty table, and the properties keep their
    ''' earlier values. Because PrimKey is Int16, keys above 32767 cannot be passed in.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Int16) As Boolean
        Try
            Dim objData As New dSimpleInterestMaster
            ' Nothing goes in the second argument here, whereas getNextAuto passes its query text
            ' in that position.
            rsMain = objData.GetRecord(PrimKey, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the largest auto in npaintmaster. For example, a maximum of 41 gives
    ''' 42.
    ''' </summary>
    Public Function getNextAuto() As Integer
        Dim msql As String
        Dim mMaxNO As Integer
        Dim objData As dSimpleInterestMaster
        Try
            msql = "select max(auto) as Maxno from npaintmaster "
            mMaxNO = 0
            objData = New dSimpleInterestMaster
            Dim rsTmp As DataTable = objData.GetRecord(1, msql)

            If rsTmp.Rows.Count <> 0 Then
                ' The +1 is applied to the IIf result, so a NULL maximum, as an aggregate gives on
                ' an empty table, yields 0 + 1 = 1.
                mMaxNO = IIf(IsDBNull(rsTmp.Rows(0).Item("maxno")), 0, rsTmp.Rows(0).Item("maxno")) + 1
            Else
                ' Reached only when the data class returns no row at all, giving 0 rather than 1.
                mMaxNO = 0
            End If
            Return mMaxNO
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", gModuleName)
        Finally
            objData = Nothing
            msql = ""
        End Try
    End Function

    ''' <summary>
    ''' In insert mode, or when nothing is loaded yet, a new single row is built. Otherwise Rows(0)
    ''' of the table from an earlier GetRecord is edited, and if that table is empty the access
    ''' fails and the error is wrapped. The result is whatever the data class's save returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dSimpleInterestMaster
        Try
            objData = New dSimpleInterestMaster
            'Updating Main table
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain through the data class so the new row gets that table's columns.
                ' Any row that comes back is cleared, so only the added row is saved.
                rsMain = objData.GetRecord(Auto, Nothing)
                rsMain.Clear()
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)

            Else
                ' Update mode needs a prior successful GetRecord on this instance.
                dr = rsMain.Rows(0)
            End If

            ' FillRs copies Auto unchanged, so an inserted row carries whatever key Auto holds,
            ' such as a value from getNextAuto.
            FillRs()
            ' rsMain keeps the saved row afterwards, so a later call in update mode edits that
            ' same row.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class

''' <summary>
''' Holds one record keyed by Code. Unlike bSimpleInterestMaster, a failed lookup sets ErrorStr and
''' returns False instead of returning quietly.
''' </summary>
Public Class bsocietyResolution
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bsocietyResolution"

    Dim rsMain As DataTable
    ''' <summary>
    ''' Set only by GetRecord when no row is found, and never cleared here, so it can still hold an
    ''' old message after a later success.
    ''' </summary>
    Public ErrorStr As String

    Dim mvarCode As String 'local copy
    Dim mvarRemarks As String 'local copy
    Dim mvarDescription As String
    Dim mvarBranchCode As Integer 'local copy
    Dim mvarStatus As Integer 'local copy
    Dim mvarEntryDate As Object 'local copy
    Dim mvarResolutionDate As Object 'local copy
    Dim mvarEntryOpr As Integer


    ''' <summary>
    ''' Created once per instance and reused by every call, whereas bSimpleInterestMaster creates a
    ''' new data object in each method.
    ''' </summary>
    Private _objData As New dSocietyResolution
    Private ReadOnly Property objData() As dSocietyResolution
        Get
            objData = _objData
        End Get
    End Property

    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
            mvarCode = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property
    Public Property ResolutionDate() As Object
        Get
            ResolutionDate = mvarResolutionDate
        End Get
        Set(ByVal Value As Object)
            mvarResolutionDate = Value
        End Set
    End Property

    Private Sub FillProperties()
        ' When nothing is loaded, the properties keep their previous values.
        If Not rsMain Is Nothing Then
            Dim dr As DataRow
            ' This line is outside the Try, so an empty table raises an error that LANVOVEXError does
            ' not wrap.
            dr = rsMain.Rows(0)
            Try
                Code = IIf(IsDBNull(dr("Code")), "", dr("Code"))
                Description = IIf(IsDBNull(dr("Description")), "", dr("Description"))
                Remarks = IIf(IsDBNull(dr("Remarks")), "", dr("Remarks"))
                Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
                ' The EntryDateTime column maps to EntryDate. Both dates pass through GetDateForDB
                ' when read and again when written.
                EntryDate = GetDateForDB(dr("EntryDateTime"))
                ResolutionDate = GetDateForDB(dr("ResolutionDate"))
                ' The Operator column maps to EntryOpr.
                EntryOpr = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))

            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)

            End Try
        End If

    End Sub


    Private Sub FillRs()
        Try
            Dim dr As DataRow = rsMain.Rows(0)
            ' An empty Code, a Status of 0 and an EntryOpr of 0 are saved as NULL, and
            ' FillProperties reads them back as "" or 0.
            dr("Code") = IIf(Code = "", DBNull.Value, Code)
            ' A String is never DBNull, so this test leaves the value unchanged. Description and
            ' Remarks are written as held, and an empty string stays empty rather than becoming
            ' NULL.
            dr("Description") = IIf(IsDBNull(Description), "", Description)
            dr("Remarks") = IIf(IsDBNull(Remarks), "", Remarks)
            dr("Status") = IIf(Status = 0, DBNull.Value, Status)
            dr("EntryDateTime") = GetDateForDB(EntryDate)
            dr("ResolutionDate") = GetDateForDB(ResolutionDate)
            dr("Operator") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' When the data class returns Nothing or no rows, ErrorStr is set to the Trn0551 message from
    ''' TransResource and False is returned. A found row is copied into the properties.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String) As Boolean
        Try
            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            Else
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            ' A new DataTable has no columns or rows. In update mode without a prior GetRecord,
            ' the Rows(0) access in FillRs fails and the error is wrapped.
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' The 0 is converted to the String "0" under Option Strict Off. This replaces
                ' rsMain with the data class's table for that code, which supplies the columns for
                ' the appended row. The lookup's result is not checked, and when no row matches it
                ' still sets ErrorStr.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
                ' Resetting Status to 0 means FillRs stores NULL for a new record.
                Status = 0
            End If

            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord = True Then
                ' After a successful save, the properties are reloaded from Rows(0), so their
                ' values pass again through GetDateForDB and the null-to-default rules.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
