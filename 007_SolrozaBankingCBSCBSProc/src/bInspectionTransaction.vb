Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Holds one inspection entry in its properties and keeps the DataTable it was loaded from.
''' Loading, changing and saving must therefore happen on the same instance and in that order.
''' </summary>
Public Class bInspectionTransaction
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name so that wrapped exceptions show where they came
    ''' from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInspectionTransaction"

    'local variable(s) to hold property value(s)
    Private mvarAuto As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarLimitNo As Short 'local copy
    Private mvarSecurityCrLineNo As Short 'local copy
    ''' <summary>
    ''' The date fields are Object so they can hold DBNull read from the table as well as a date.
    ''' </summary>
    Private mvarInspectionDate As Object 'local copy
    Private mvarDoneBy As String 'local copy
    Private mvarRemark1 As String 'local copy
    Private mvarRemark2 As String 'local copy
    Private mvarRemark3 As String 'local copy
    Private mvarNextDueDate As Object 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarEntryDate As Object 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthoriseDate As Object 'local copy
    Private mvarStatusInd As Short 'local copy
    Private mvarAuthorised As Short 'local copy
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarIsThirdParty As Byte
    Private mvarAuditFirm As String
    Private mvarFirmAppointmentdate As Object
    Private mvarAuditby As String

    Private mvarStatus As Byte  'local copy
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Auto
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Auto = 5
            mvarAuto = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Acno
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Acno = 5
            mvarAcno = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BranchCode
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BranchCode = 5
            mvarBranchCode = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CustNo
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CustNo = 5
            mvarCustNo = Value
        End Set
    End Property

    Public Property SecurityCrLineNo() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SecurityCrLineNo
            SecurityCrLineNo = mvarSecurityCrLineNo
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SecurityCrLineNo = 5
            mvarSecurityCrLineNo = Value
        End Set
    End Property

    Public Property DoneBy() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.DoneBy
            DoneBy = mvarDoneBy
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DoneBy = 5
            mvarDoneBy = Value
        End Set
    End Property

    Public Property Remark1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Remark1
            Remark1 = mvarRemark1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Remark1 = 5
            mvarRemark1 = Value
        End Set
    End Property

    Public Property Remark2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Remark2
            Remark2 = mvarRemark2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Remark2 = 5
            mvarRemark2 = Value
        End Set
    End Property

    Public Property Remark3() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Remark3
            Remark3 = mvarRemark3
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Remark3 = 5
            mvarRemark3 = Value
        End Set
    End Property


    Public Property NextDueDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.NextDueDate
            NextDueDate = mvarNextDueDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NextDueDate = 5
            mvarNextDueDate = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Operator
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Operator = 5
            mvarOperator = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.EntryDate
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.EntryDate = 5
            mvarEntryDate = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Supervisor
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Supervisor = 5
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoriseDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AuthoriseDate
            AuthoriseDate = mvarAuthoriseDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AuthoriseDate = 5
            mvarAuthoriseDate = Value
        End Set
    End Property

    Public Property StatusInd() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.StatusInd
            StatusInd = mvarStatusInd
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.StatusInd = 5
            mvarStatusInd = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Authorised
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Authorised = 5
            mvarAuthorised = Value
        End Set
    End Property

    Public Property InspectionDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.InspectionDate
            InspectionDate = mvarInspectionDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.InspectionDate = 5
            mvarInspectionDate = Value
        End Set
    End Property

    Public Property LimitNo() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LimitNo
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LimitNo = 5
            mvarLimitNo = Value
        End Set
    End Property

    Public Property IsThirdParty() As Byte
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.IsThirdParty
            IsThirdParty = mvarIsThirdParty
        End Get
        Set(ByVal Value As Byte)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.IsThirdParty = 5
            mvarIsThirdParty = Value
        End Set
    End Property

    Public Property AuditFirm() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AuditFirm
            AuditFirm = mvarAuditFirm
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AuditFirm = 5
            mvarAuditFirm = Value
        End Set
    End Property


    Public Property Auditby() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Auditby
            Auditby = mvarAuditby
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Auditby = 5
            mvarAuditby = Value
        End Set
    End Property
    Public Property FirmAppointmentdate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FirmAppointmentdate
            FirmAppointmentdate = mvarFirmAppointmentdate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FirmAppointmentdate = 5
            mvarFirmAppointmentdate = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object but stored as Byte. The getter returns a boxed Byte. The setter accepts only
    ''' what CByte converts within 0 to 255, so 256 or non-numeric text throws, and Nothing becomes
    ''' 0.
    ''' </summary>
    Public Property Status() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Status
            Status = mvarStatus
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Status = Form1
            mvarStatus = CByte(Value)
        End Set
    End Property


    ''' <summary>
    ''' Reads only the first row. NULL number and string columns become 0 or "". The date columns
    ''' keep DBNull, and InspectionDate and FirmAppointmentdate are copied raw, so any Object date
    ''' may hold DBNull after a load.
    ''' </summary>
    Private Sub FillProperties()

        Try

            ' IIf evaluates both arms and returns Object. With Option Strict Off the value is
            ' converted on assignment to the property's type, so a value too large for Short or
            ' Byte throws here and is wrapped as a FillProperties error.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            CustNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")), 0, rsMain.Rows(0).Item("CustNo"))
            InspectionDate = rsMain.Rows(0).Item("InspectionDate")
            LimitNo = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNo")), 0, rsMain.Rows(0).Item("LimitNo"))
            SecurityCrLineNo = IIf(IsDBNull(rsMain.Rows(0).Item("SecurityCrLineNo")), 0, rsMain.Rows(0).Item("SecurityCrLineNo"))
            DoneBy = IIf(IsDBNull(rsMain.Rows(0).Item("DoneBy")), "", rsMain.Rows(0).Item("DoneBy"))
            Remark1 = IIf(IsDBNull(rsMain.Rows(0).Item("Remark1")), "", rsMain.Rows(0).Item("Remark1"))
            Remark2 = IIf(IsDBNull(rsMain.Rows(0).Item("Remark2")), "", rsMain.Rows(0).Item("Remark2"))
            Remark3 = IIf(IsDBNull(rsMain.Rows(0).Item("Remark3")), "", rsMain.Rows(0).Item("Remark3"))

            NextDueDate = IIf(IsDBNull(rsMain.Rows(0).Item("NextDueDate")), System.DBNull.Value, rsMain.Rows(0).Item("NextDueDate"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            EntryDate = IIf(IsDBNull(rsMain.Rows(0).Item("EntryDate")), System.DBNull.Value, rsMain.Rows(0).Item("EntryDate"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            AuthoriseDate = IIf(IsDBNull(rsMain.Rows(0).Item("AuthoriseDate")), System.DBNull.Value, rsMain.Rows(0).Item("AuthoriseDate"))
            StatusInd = IIf(IsDBNull(rsMain.Rows(0).Item("StatusInd")), 0, rsMain.Rows(0).Item("StatusInd"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            IsThirdParty = IIf(IsDBNull(rsMain.Rows(0).Item("IsThirdParty")), 0, rsMain.Rows(0).Item("IsThirdParty"))
            AuditFirm = IIf(IsDBNull(rsMain.Rows(0).Item("AuditFirm")), "", rsMain.Rows(0).Item("AuditFirm"))
            Auditby = IIf(IsDBNull(rsMain.Rows(0).Item("Auditby")), "", rsMain.Rows(0).Item("Auditby"))

            FirmAppointmentdate = rsMain.Rows(0).Item("FirmAppointmentdate")
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try

    End Sub

    Private Sub FillRs()

        Try

            ' Only the first row is ever written, and Auto is never written back.
            dr = rsMain.Rows(0)
            ' Zero numbers go out as NULL, so a stored 0 in these columns is read back as 0 by
            ' FillProperties but saved again as NULL.
            dr.Item("Acno") = IIf(Me.Acno = 0, System.DBNull.Value, Me.Acno)
            dr.Item("BranchCode") = IIf(Me.BranchCode = 0, System.DBNull.Value, Me.BranchCode)
            dr.Item("CustNo") = IIf(Me.CustNo = 0, System.DBNull.Value, Me.CustNo)
            ' The date fields may hold Nothing or DBNull, and both reach the column as NULL. Any
            ' other value is passed through unchecked.
            dr.Item("InspectionDate") = IIf(IsNothing(Me.InspectionDate), System.DBNull.Value, Me.InspectionDate)
            ' LimitNo, IsThirdParty, AuditFirm, Auditby and Status are written as they stand, so
            ' zero is kept as 0 rather than turned into NULL.
            dr.Item("LimitNo") = Me.LimitNo
            dr.Item("SecurityCrLineNo") = IIf(Me.SecurityCrLineNo = 0, System.DBNull.Value, Me.SecurityCrLineNo)
            ' In Visual Basic, Nothing = "" is True, so both an unset and an empty string are
            ' saved as NULL.
            dr.Item("DoneBy") = IIf(Me.DoneBy = "", System.DBNull.Value, Me.DoneBy)
            dr.Item("Remark1") = IIf(Me.Remark1 = "", System.DBNull.Value, Me.Remark1)
            dr.Item("Remark2") = IIf(Me.Remark2 = "", System.DBNull.Value, Me.Remark2)
            dr.Item("Remark3") = IIf(Me.Remark3 = "", System.DBNull.Value, Me.Remark3)
            dr.Item("NextDueDate") = IIf(IsNothing(Me.NextDueDate), System.DBNull.Value, Me.NextDueDate)
            dr.Item("Operator") = IIf(Me.Operator_Renamed = 0, System.DBNull.Value, Me.Operator_Renamed)
            dr.Item("EntryDate") = IIf(IsNothing(Me.EntryDate), System.DBNull.Value, Me.EntryDate)
            dr.Item("Supervisor") = IIf(Me.Supervisor = 0, System.DBNull.Value, Me.Supervisor)
            dr.Item("AuthoriseDate") = IIf(IsNothing(Me.AuthoriseDate), System.DBNull.Value, Me.AuthoriseDate)
            dr.Item("StatusInd") = IIf(Me.StatusInd = 0, System.DBNull.Value, Me.StatusInd)
            dr.Item("Authorised") = IIf(Me.Authorised = 0, System.DBNull.Value, Me.Authorised)
            dr.Item("IsThirdParty") = Me.IsThirdParty
            dr.Item("AuditFirm") = Me.AuditFirm
            dr.Item("Auditby") = Me.Auditby
            dr.Item("Status") = Me.Status
            dr.Item("FirmAppointmentdate") = IIf(IsNothing(Me.FirmAppointmentdate), System.DBNull.Value, Me.FirmAppointmentdate)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True and fills the properties only when a row is found. Otherwise it returns False,
    ''' leaves the properties unchanged, and rsMain holds the empty result. Each call replaces
    ''' rsMain, dropping any unsaved changes to the previous table.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer) As Boolean

        Dim objData As CBSData.dInspectionTransaction
        Try

            objData = New CBSData.dInspectionTransaction
            rsMain = objData.GetRecord(lngAuto, Nothing)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objData As CBSData.dInspectionTransaction
        Try
            objData = New CBSData.dInspectionTransaction
            Dim mWorkingDate As Object
            Dim blnReturn As Boolean
            ' The working date is looked up for the current BranchCode, so BranchCode must be set
            ' before this call in either mode.
            mWorkingDate = FetchWorkingDate(BranchCode)
            ' Update mode writes into row 0 of the table left by the last GetRecord, so a
            ' successful GetRecord must come first. After a failed one the table is empty and
            ' FillRs throws. If no table was ever loaded, even update mode takes the insert path
            ' and adds a new row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Loads an empty table that has the column layout. This relies on no entry having
                ' Auto 0. If one existed, FillProperties would overwrite every property the caller
                ' set, before FillRs copies them out.
                Call GetRecord(0)
                ' Set after GetRecord(0) so that an insert always stamps the branch working date,
                ' replacing any EntryDate the caller set.
                EntryDate = mWorkingDate
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' FillRs writes into Rows(0), so the new row is the target only because the table from
            ' GetRecord(0) is empty.
            FillRs()
            blnReturn = objData.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = blnReturn

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table as is and does not touch the entry loaded in this instance.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal dblAcNo As Double) As DataTable
        Dim objData As CBSData.dInspectionTransaction
        Try
            objData = New CBSData.dInspectionTransaction
            Dim lrsList As DataTable
            lrsList = objData.GetListForAuthorisation(dblAcNo)
            GetListForAuthorisation = lrsList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        Finally
            objData = Nothing

        End Try
    End Function

    Public Function PassReject(ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal intPassReject As TransactionPassRejectEnum) As Boolean
        Try

            ' Returns False without changing any field when no entry has this Auto. Past this
            ' check the result is always True.
            Dim blnReturn As Boolean = Me.GetRecord(lngAuto)
            If Not blnReturn Then
                PassReject = False
                Exit Function
            End If
            Dim mWorkingDate As Object
            ' BranchCode now comes from the loaded entry, because GetRecord has just overwritten
            ' whatever the caller set.
            mWorkingDate = FetchWorkingDate(Me.BranchCode)

            ' Approval and rejection both mark the entry authorised with the working date and
            ' supervisor. Only a rejection changes StatusInd, to 9; a pass leaves it as loaded.
            ' Nothing is saved here. The caller must follow with InsertUpdateRecord in update
            ' mode, which reuses the table this GetRecord loaded.
            Me.Authorised = 1
            Me.AuthoriseDate = mWorkingDate
            Me.Supervisor = iSpr

            If intPassReject = TransactionPassRejectEnum.Pass Then
                Me.blnPass = True
            Else
                Me.blnReject = True
                Me.StatusInd = 9
            End If

            PassReject = blnReturn

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' This and the two checks below act only through the data layer. They neither read nor change
    ''' the properties or the loaded table of this instance.
    ''' </summary>
    Public Sub DeleteExistingInspTrn(ByVal mWorkingdate As Object, ByVal mAcno As Double, ByVal mLimitNo As Integer)
        Try
            Dim objdataInspTran As New CBSData.dInspectionTransaction
            objdataInspTran.DeleteExistingInspTrn(mWorkingdate, mAcno, mLimitNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteExistingInspTrn", g_modName)
        End Try
    End Sub
    Public Function GetInspectionStatus(ByVal mWorkingdate As Object, ByVal pAcNo As Double) As Boolean
        Try
            Dim objdataInspTran As New CBSData.dInspectionTransaction
            Return objdataInspTran.GetInspectionStatus(mWorkingdate, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInspectionStatus", g_modName)
        End Try
    End Function

    Public Function CheckValuationDateExpire(ByVal mWorkingdate As Object, ByVal pAcNo As Double) As Boolean
        Try
            Dim objdataInspTran As New CBSData.dInspectionTransaction
            Return objdataInspTran.CheckValuationDateExpire(mWorkingdate, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckValuationDateExpire", g_modName)
        End Try
    End Function
End Class
