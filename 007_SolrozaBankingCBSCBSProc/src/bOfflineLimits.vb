' Loads, edits and saves one offline-limit row per account number. GetRecord loads the data-layer
' table into rsMain and copies its first row into the properties. InsertUpdateRecord copies the
' properties back into that row and hands the table to dOffLineLimits. On an update, RecordChanges
' reads the row's stored values before FillRs overwrites them, and logs each changed limit field
' to change history. The expected call order is GetRecord, then set properties, then
' InsertUpdateRecord.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Public Class bOfflineLimits
    Inherits BusinessCommon
    Const g_modName = "Solroza.Banking.CBS.CBSProc.bOfflineLimits"
    Private mvarAcno As Double
    Private mvarBranchLimit As Decimal
    Private mvarBankLimit As Decimal
    Private mvarSanctionDate As Object
    Private mvarSanctionMode As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Holds the table from the last GetRecord; FillProperties, FillRs, RecordChanges and
    ''' InsertUpdateRecord all act on its first row.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property BranchLimit() As Decimal
        Get
            BranchLimit = mvarBranchLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarBranchLimit = Value
        End Set
    End Property

    Public Property BankLimit() As Decimal
        Get
            BankLimit = mvarBankLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarBankLimit = Value
        End Set
    End Property

    Public Property SanctionDate() As Object
        Get
            SanctionDate = mvarSanctionDate
        End Get
        Set(ByVal Value As Object)
            mvarSanctionDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The enum is held in a Short field, so it converts on each get and set.
    ''' </summary>
    Public Property SanctionMode() As EnumClass.OfflineLimitSanctionModeEnum
        Get
            SanctionMode = mvarSanctionMode
        End Get
        Set(ByVal Value As EnumClass.OfflineLimitSanctionModeEnum)
            mvarSanctionMode = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only Rows(0), so the table needs at least one row or the wrapped exception is thrown.
    ''' DBNull becomes 0 for every column except SanctionDate, which keeps DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            BranchLimit = IIf(IsDBNull(rsMain.Rows(0)("BranchLimit")), 0, rsMain.Rows(0)("BranchLimit"))
            BankLimit = IIf(IsDBNull(rsMain.Rows(0)("BankLimit")), 0, rsMain.Rows(0)("BankLimit"))
            SanctionDate = IIf(IsDBNull(rsMain.Rows(0)("SanctionDate")), DBNull.Value, rsMain.Rows(0)("SanctionDate"))
            SanctionMode = IIf(IsDBNull(rsMain.Rows(0)("SanctionMode")), 0, rsMain.Rows(0)("SanctionMode"))
            OperatorID = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' This is the reverse of FillProperties: a zero limit, mode, operator or supervisor is stored
    ''' as DBNull, so a saved 0 reads back as 0 and a limit can never be stored as 0 itself. Acno
    ''' and Authorised are written unchanged, and a SanctionDate that IsDateNull reports as null is
    ''' written as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("Acno") = Acno
            dr("BranchLimit") = IIf(BranchLimit = 0, DBNull.Value, BranchLimit)
            dr("BankLimit") = IIf(BankLimit = 0, DBNull.Value, BankLimit)
            dr("SanctionDate") = IIf(IsDateNull(SanctionDate) = False, SanctionDate, DBNull.Value)
            dr("SanctionMode") = IIf(SanctionMode = 0, DBNull.Value, SanctionMode)
            dr("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' The local rsMain shadows the field; Me.rsMain is the field. Me.rsMain is replaced even when
    ''' the table is empty, but then the properties keep their old values and the result stays
    ''' False.
    ''' </summary>
    Public Function GetRecord(ByRef iAcno As Double) As Boolean
        Dim rsMain As dOffLineLimits
        Try
            rsMain = New dOffLineLimits
            Me.rsMain = rsMain.GetRecord(iAcno)
            If Me.rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            rsMain = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim rsMain As dOffLineLimits
        Try
            rsMain = New dOffLineLimits
            ' Insert mode, or no prior GetRecord, reloads the table for account 0 and appends a
            ' new row. FillRs always writes to Rows(0), so the appended row is the one filled only
            ' when that table comes back empty.
            If Me.rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                Me.rsMain.Rows.Add(Me.rsMain.NewRow())
            Else : RecordChanges()
            End If
            FillRs()
            ' The result is whatever the data layer's InsertUpdateRecord reports.
            InsertUpdateRecord = rsMain.InsertUpdateRecord(Me.rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            rsMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only BranchLimit, BankLimit, SanctionDate and SanctionMode are compared; changes to
    ''' OperatorID, Supervisor or Authorised produce no history entry. Every entry records mvarAcno
    ''' and mvarOperator.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim mBookDate As Object
            Dim bChanged As Boolean
            Dim NewVoucherNumber As Integer
            mBookDate = FetchWorkingDate(9999)
            Dim mChangeHistory As New bChangeHistory
            Dim mvarOBranchLimit As Decimal
            Dim mvarOBankLimit As Decimal
            Dim mvarOSanctionDate As Object
            Dim mvarOSanctionMode As Short
            ' The batch number is drawn once per call and shared by all entries, even when no
            ' field differs.
            NewVoucherNumber = (New bRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            With Me.rsMain
                ' DBNull is read as 0, as FillProperties does, so a stored DBNull and a property
                ' of 0 compare equal. If BranchLimit is DBNull and the property is 5000, one entry
                ' is logged with "Old BranchLimit: 0" and "New BranchLimit : 5000".
                mvarOBranchLimit = IIf(IsDBNull(.Rows(0)("BranchLimit")), 0, .Rows(0)("BranchLimit"))
                mvarOBankLimit = IIf(IsDBNull(.Rows(0)("BankLimit")), 0, .Rows(0)("BankLimit"))
                ' Kept raw because it may be DBNull; it is normalised below.
                mvarOSanctionDate = .Rows(0)("SanctionDate")
                mvarOSanctionMode = IIf(IsDBNull(.Rows(0)("SanctionMode")), 0, .Rows(0)("SanctionMode"))
            End With

            If mvarOBranchLimit <> mvarBranchLimit Then
                mChangeHistory.AddChanges(9999, _
                                          NewVoucherNumber, _
                                          "OffLineLimits", _
                                          "BranchLimit", _
                                          mvarOBranchLimit, "Old BranchLimit: " & mvarOBranchLimit, mvarBranchLimit, "New BranchLimit : " & mvarBranchLimit, _
                                          mvarAcno, 0, _
                                          mBookDate, mvarOperator, 0, 0, 0, _
                                          DBNull.Value, mvarAcno, 0, Nothing, Nothing)
                bChanged = True
            End If

            If mvarOBankLimit <> mvarBankLimit Then
                mChangeHistory.AddChanges(9999, _
                                          NewVoucherNumber, _
                                          "OffLineLimits", "BankLimit", _
                                          mvarOBankLimit, "Old BankLimit: " & mvarOBankLimit, mvarBankLimit, "New BankLimit : " & mvarBankLimit, _
                                          mvarAcno, 0, _
                                          mBookDate, mvarOperator, 0, 0, 0, _
                                          DBNull.Value, mvarAcno, 0, Nothing, Nothing)
                bChanged = True
            End If
            Dim mvarSanctionDateLoc As Object
            ' Any non-date value, such as DBNull or Nothing, on either side becomes Date.MinValue
            ' so that CDate can compare the two. When both dates are missing, no entry is logged.
            If IsDate(mvarSanctionDate) = False Then
                mvarSanctionDateLoc = Date.MinValue
            Else
                mvarSanctionDateLoc = mvarSanctionDate
            End If

            If IsDate(mvarOSanctionDate) = False Then
                mvarOSanctionDate = Date.MinValue
            End If

            If CDate(mvarOSanctionDate) <> CDate(mvarSanctionDateLoc) Then
                ' Once the dates are known to differ, Date.MinValue is turned into an empty
                ' string, so a missing date shows as "Old SanctionDate: " with nothing after it.
                If IsDateNull(mvarOSanctionDate) OrElse mvarOSanctionDate = Date.MinValue Then mvarOSanctionDate = ""
                If IsDateNull(mvarSanctionDateLoc) OrElse mvarSanctionDateLoc = Date.MinValue Then mvarSanctionDateLoc = ""

                mChangeHistory.AddChanges(9999, _
                                          NewVoucherNumber, _
                                          "OffLineLimits", "SanctionDate", _
                                          mvarOSanctionDate, "Old SanctionDate: " & mvarOSanctionDate, mvarSanctionDateLoc, "New SanctionDate : " & mvarSanctionDateLoc, _
                                          mvarAcno, 0, _
                                          mBookDate, mvarOperator, 0, 0, 0, _
                                          DBNull.Value, mvarAcno, 0, Nothing, Nothing)
                bChanged = True
            End If

            ' Both sides are Shorts, with a stored DBNull already read as 0, so clearing a mode to
            ' 0 while the stored value is DBNull is not logged.
            If mvarOSanctionMode <> mvarSanctionMode Then
                mChangeHistory.AddChanges(9999, _
                                          NewVoucherNumber, _
                                          "OffLineLimits", "SanctionMode", _
                                          mvarOSanctionMode, "Old SanctionMode: " & mvarOSanctionMode, mvarSanctionMode, "New SanctionMode : " & mvarSanctionMode, _
                                          mvarAcno, 0, _
                                          mBookDate, mvarOperator, 0, 0, 0, _
                                          DBNull.Value, mvarAcno, 0, Nothing, Nothing)
                bChanged = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
