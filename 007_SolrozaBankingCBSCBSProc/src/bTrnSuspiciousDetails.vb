' Holds one suspicious-transaction record, keyed by transaction date, branch code and Auto, as
' private fields that mirror the columns of a DataTable from dTrnSuspiciousDetails. GetRecord
' loads that table into dtMain and FillProperties copies its first row into the fields.
' InsertRecord and InsertUpdateRecord run FillRecord to copy the fields back into row 0 and then
' pass the whole table to the data layer's InsertRecord. dtMain is the state these methods share,
' so a table must be loaded before anything is saved. Every method catches exceptions and rethrows
' them through LANVOVEXError, tagged with gModuleName.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData.dTrnSuspiciousDetails
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bTrnSuspiciousDetails
    Inherits BusinessCommon

    ''' <summary>
    ''' The module identifier passed to LANVOVEXError in every catch block, together with the name
    ''' of the method that failed.
    ''' </summary>
    Const gModuleName As String = "CBSProc.bTrnSuspiciousDetails"
    Private mvarTrnDate As Date
    Private mvarBranchCode As Integer
    Private mvarAuto As Long
    Private mvarAcno As Double
    Private mvarCrDrInd As Short
    Private mvarAmount As Decimal
    Private mvarSuspiciousCode As Short
    Private mvarStatus As Short
    Private mvarIsExported As Byte
    ''' <summary>
    ''' For the Date fields, the default value #12:00:00 AM# means "not set": FillRecord stores it
    ''' as DBNull, and FillProperties turns DBNull back into it.
    ''' </summary>
    Private mvarExportDate As Date
    Private mvarMarkTime As Date
    ''' <summary>
    ''' For the operator, node, authorisation and isFromtrn fields, zero means "not set" and maps to
    ''' DBNull in the same way as the dates.
    ''' </summary>
    Private mvarMarkOpr As Integer
    Private mvarMarkNode As Integer
    Private mvarUnMarkOpr As Integer
    Private mvarUnMarkNode As Integer
    Private mvarUnMarkTime As Date
    Private mvarAuthorised As Short
    Private mvarSupervisor As Integer
    Private mvarAuthoNode As Integer

    Private mvarisFromtrn As Short
    ''' <summary>
    ''' Set only by GetRecord, to "No Record Found", when the data layer returns no rows. A later
    ''' success does not clear it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' The table last returned by the data layer's GetRecord. FillRecord and FillProperties touch
    ''' only Rows(0), so it needs at least one row; otherwise Rows(0) throws and the error surfaces
    ''' through LANVOVEXError.
    ''' </summary>
    Private dtMain As DataTable

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Auto() As Long
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property


    Public Property CrDrInd() As Short
        Get
            CrDrInd = mvarCrDrInd
        End Get
        Set(ByVal Value As Short)
            mvarCrDrInd = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property SuspiciousCode() As Short
        Get
            SuspiciousCode = mvarSuspiciousCode
        End Get
        Set(ByVal Value As Short)
            mvarSuspiciousCode = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property IsExported() As Byte
        Get
            IsExported = mvarIsExported
        End Get
        Set(ByVal Value As Byte)
            mvarIsExported = Value
        End Set
    End Property

    Public Property ExportDate() As Date
        Get
            ExportDate = mvarExportDate
        End Get
        Set(ByVal Value As Date)
            mvarExportDate = Value
        End Set
    End Property

    Public Property MarkOpr() As Integer
        Get
            MarkOpr = mvarMarkOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMarkOpr = Value
        End Set
    End Property

    Public Property MarkNode() As Integer
        Get
            MarkNode = mvarMarkNode
        End Get
        Set(ByVal Value As Integer)
            mvarMarkNode = Value
        End Set
    End Property

    Public Property MarkTime() As Date
        Get
            MarkTime = mvarMarkTime
        End Get
        Set(ByVal Value As Date)
            mvarMarkTime = Value
        End Set
    End Property

    Public Property UnMarkOpr() As Integer
        Get
            UnMarkOpr = mvarUnMarkOpr
        End Get
        Set(ByVal Value As Integer)
            mvarUnMarkOpr = Value
        End Set
    End Property

    Public Property UnMarkNode() As Integer
        Get
            UnMarkNode = mvarUnMarkNode
        End Get
        Set(ByVal Value As Integer)
            mvarUnMarkNode = Value
        End Set
    End Property

    Public Property UnMarkTime() As Date
        Get
            UnMarkTime = mvarUnMarkTime
        End Get
        Set(ByVal Value As Date)
            mvarUnMarkTime = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property isFromtrn As Short
        Get
            Return mvarisFromtrn
        End Get
        Set(value As Short)
            mvarisFromtrn = value
        End Set
    End Property

    ''' <summary>
    ''' Writes every field into row 0 of dtMain. The first nine are copied as they are. From
    ''' ExportDate on, a zero or default-date value becomes DBNull, so MarkOpr = 0 stores NULL and
    ''' MarkOpr = 15 stores 15.
    ''' </summary>
    Private Function FillRecord() As Boolean
        Try
            With dtMain
                .Rows(0)("TrnDate") = mvarTrnDate
                .Rows(0)("BranchCode") = mvarBranchCode
                .Rows(0)("Auto") = mvarAuto
                .Rows(0)("Acno") = mvarAcno
                .Rows(0)("CrDrInd") = mvarCrDrInd
                .Rows(0)("Amount") = mvarAmount
                .Rows(0)("SuspiciousCode") = mvarSuspiciousCode
                .Rows(0)("Status") = mvarStatus
                .Rows(0)("IsExported") = mvarIsExported
                ' IIf evaluates both branches before choosing one. That is harmless here because
                ' both are plain field reads. A never-set ExportDate equals #12:00:00 AM# and is
                ' stored as DBNull.
                .Rows(0)("ExportDate") = IIf(mvarExportDate = #12:00:00 AM#, DBNull.Value, mvarExportDate)
                .Rows(0)("MarkOpr") = IIf(mvarMarkOpr = 0, DBNull.Value, mvarMarkOpr)
                .Rows(0)("MarkNode") = IIf(mvarMarkNode = 0, DBNull.Value, mvarMarkNode)
                .Rows(0)("MarkTime") = IIf(mvarMarkTime = #12:00:00 AM#, DBNull.Value, mvarMarkTime)
                .Rows(0)("UnMarkOpr") = IIf(mvarUnMarkOpr = 0, DBNull.Value, mvarUnMarkOpr)
                .Rows(0)("UnMarkNode") = IIf(mvarUnMarkNode = 0, DBNull.Value, mvarUnMarkNode)
                .Rows(0)("UnMarkTime") = IIf(mvarUnMarkTime = #12:00:00 AM#, DBNull.Value, mvarUnMarkTime)
                ' An Authorised or isFromtrn value of 0 is stored as NULL, so after a save and
                ' reload a real 0 and "not set" look the same.
                .Rows(0)("Authorised") = IIf(mvarAuthorised = 0, DBNull.Value, mvarAuthorised)
                .Rows(0)("Supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
                .Rows(0)("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                .Rows(0)("isFromtrn") = IIf(mvarisFromtrn = 0, DBNull.Value, mvarisFromtrn)
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The reverse of FillRecord. It reads row 0 of dtMain into the fields and turns DBNull into 0
    ''' or #12:00:00 AM#, so a record saved with unset fields reloads with the same sentinels.
    ''' </summary>
    Private Function FillProperties() As Boolean
        Try
            With dtMain
                ' These six columns have no DBNull check. A NULL in any of them makes the
                ' conversion throw, and the error comes back wrapped by LANVOVEXError.
                mvarTrnDate = .Rows(0)("TrnDate")
                mvarBranchCode = .Rows(0)("BranchCode")
                mvarAuto = .Rows(0)("Auto")
                mvarAcno = .Rows(0)("Acno")
                mvarCrDrInd = .Rows(0)("CrDrInd")
                mvarAmount = .Rows(0)("Amount")
                ' IIf returns Object, and the value is implicitly converted to the field's type. A
                ' stored value outside that type's range, such as above 32767 for a Short, throws
                ' during conversion.
                mvarSuspiciousCode = IIf(IsDBNull(.Rows(0)("SuspiciousCode")), 0, .Rows(0)("SuspiciousCode"))
                mvarStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                mvarIsExported = IIf(IsDBNull(.Rows(0)("IsExported")), 0, .Rows(0)("IsExported"))
                mvarExportDate = IIf(IsDBNull(.Rows(0)("ExportDate")), #12:00:00 AM#, .Rows(0)("ExportDate"))
                mvarMarkOpr = IIf(IsDBNull(.Rows(0)("MarkOpr")), 0, .Rows(0)("MarkOpr"))
                mvarMarkNode = IIf(IsDBNull(.Rows(0)("MarkNode")), 0, .Rows(0)("MarkNode"))
                mvarMarkTime = IIf(IsDBNull(.Rows(0)("MarkTime")), #12:00:00 AM#, .Rows(0)("MarkTime"))
                mvarUnMarkOpr = IIf(IsDBNull(.Rows(0)("UnMarkOpr")), 0, .Rows(0)("UnMarkOpr"))
                mvarUnMarkNode = IIf(IsDBNull(.Rows(0)("UnMarkNode")), 0, .Rows(0)("UnMarkNode"))
                mvarUnMarkTime = IIf(IsDBNull(.Rows(0)("UnMarkTime")), #12:00:00 AM#, .Rows(0)("UnMarkTime"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                mvarSupervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                mvarAuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                mvarisFromtrn = IIf(IsDBNull(.Rows(0)("isFromtrn")), 0, .Rows(0)("isFromtrn"))
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False if no row is found, and dtMain keeps whatever table the data layer returned.
    ''' Data-layer exceptions are rethrown through LANVOVEXError, not returned as False.
    ''' </summary>
    Public Function GetRecord(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pAuto As Long) As Boolean

        ' A new data-layer object is created for each call and released in Finally. Only the
        ' returned table is kept, in dtMain.
        Dim dTrnSuspiciousDetails As New dTrnSuspiciousDetails()
        Try
            dtMain = dTrnSuspiciousDetails.GetRecord(pTrnDate, pBranchCode, pAuto)
            ' A Nothing table and an empty table are both treated as "not found". The fields keep
            ' their earlier values in that case.
            If dtMain Is Nothing OrElse dtMain.Rows.Count = 0 Then
                ErrorStr = "No Record Found"
                Return False
            End If
            ' If the key matches more than one row, only the first row reaches the fields.
            Call FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dTrnSuspiciousDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads a table for the current TrnDate and BranchCode, appends a blank row, writes the fields
    ''' with FillRecord and returns the data layer's insert result.
    ''' </summary>
    Public Function InsertRecord() As Boolean
        Dim dRow As DataRow
        Dim dTrnSuspiciousDetails As New dTrnSuspiciousDetails()
        Try
            ' Nothing passed to the Long parameter becomes 0, so the lookup uses Auto = 0. The
            ' Boolean result is ignored, so execution goes on to NewRow whether or not a row was
            ' found.
            Call GetRecord(TrnDate, BranchCode, Nothing)
            dRow = dtMain.NewRow
            dtMain.Rows.Add(dRow)
            Call FillRecord()
            Return dTrnSuspiciousDetails.InsertRecord(dtMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' In Insert mode it hands off entirely to InsertRecord. In any other mode it writes the fields
    ''' into row 0 of the already-loaded dtMain and sends the table to the data layer's
    ''' InsertRecord. If that returns True, it re-reads the fields from row 0. UpdateMode is ByRef
    ''' but is never assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim ret As Boolean
        Dim dTrnSuspiciousDetails As dTrnSuspiciousDetails
        Try
            dTrnSuspiciousDetails = New dTrnSuspiciousDetails()
            If UpdateMode = DataUpdateEnum.Insert Then Return InsertRecord()
            ' This path relies on an earlier GetRecord having filled dtMain. FillRecord overwrites
            ' that loaded row with the current field values.
            Call FillRecord()
            ret = dTrnSuspiciousDetails.InsertRecord(dtMain)
            dTrnSuspiciousDetails = Nothing
            If ret Then
                Call FillProperties()
            End If
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dTrnSuspiciousDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the key and the new code straight to the data layer. Neither dtMain nor
    ''' mvarSuspiciousCode changes, so a loaded object shows the old code until GetRecord runs
    ''' again.
    ''' </summary>
    Public Function UpdateSuspiciousCode(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pAuto As Long, ByVal pNewSuspiciousCode As Short) As Boolean
        Dim dTrnSuspiciousDetails As New dTrnSuspiciousDetails()
        Try
            Return dTrnSuspiciousDetails.UpdateSuspiciousCode(pTrnDate, pBranchCode, pAuto, pNewSuspiciousCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSuspiciousCode", gModuleName)
        Finally
            dTrnSuspiciousDetails = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table as is; a failure is rethrown through LANVOVEXError, not returned
    ''' as Nothing.
    ''' </summary>
    Function GetSuspAcNos(BranchCode As Integer) As DataTable
        Dim DT As DataTable = Nothing
        Try
            ' Uses a temporary data-layer object and touches no instance state, so it can be
            ' called without loading a record first.
            DT = New dTrnSuspiciousDetails().GetSuspAcNos(BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuspAcNos", gModuleName)
        End Try
        Return DT
    End Function
    ''' <summary>
    ''' Works like GetSuspAcNos and returns the data layer's table for one branch and account, with
    ''' no effect on dtMain or the fields. AcNo is a Long here, while the Acno property is a Double.
    ''' </summary>
    Function GetSuspDetails(BranchCode As Integer, AcNo As Long) As DataTable
        Dim DT As DataTable = Nothing
        Try
            DT = New dTrnSuspiciousDetails().GetSuspDetails(BranchCode, AcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuspDetails", gModuleName)
        End Try
        Return DT
    End Function
End Class
