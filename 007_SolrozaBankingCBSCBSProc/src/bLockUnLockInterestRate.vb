' Business object for one interest-rate lock/unlock record of an account, holding its columns as
' properties and moving them to and from a one-row DataTable. The GetRecord functions ask the data
' layer for a table, and FillProperties copies its first row into the fields. InsertUpdateRecord
' goes the other way through FillRs and hands the table back to the data layer. PassRejectLock and
' PassRejectUnLock build on both: they load by Auto, check the record, change the authorisation
' fields and save as an update. rsMain is shared by all these steps, so an update writes over
' whichever record was loaded last.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bLockUnLockInterestRate

    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLockUnLockInterestRate"

    ''' <summary>
    ''' Set to a message by the PassReject functions when they return False for a business reason,
    ''' and cleared at their start; exceptions are rethrown rather than reported here.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Table last returned by the data layer; Rows(0) is the record mirrored by the properties, and
    ''' it stays Nothing until a load or an insert runs.
    ''' </summary>
    Private rsMain As DataTable


#Region "Property Local Variables"

    Private mvarAuto As Integer
    Private mvarAcNo As Long
    Private mvarRemarks As String
    Private mvarLockDate As Date
    Private mvarUnLockDate As Date
    Private mvarLockSupervisor As Integer
    Private mvarUnLockSupervisor As Integer
    Private mvarLockOperator As Integer
    Private mvarUnLockOperator As Integer
    Private mvarStatus As Integer
    Private mvarAuthorised As Integer

#End Region
#Region "Properties"

    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property AcNo() As Long
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property LockDate() As Date
        Get
            Return mvarLockDate
        End Get
        Set(ByVal Value As Date)
            mvarLockDate = Value
        End Set
    End Property
    Public Property UnLockDate() As Date
        Get
            Return mvarUnLockDate
        End Get
        Set(ByVal Value As Date)
            mvarUnLockDate = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    Public Property LockOperator() As Integer
        Get
            Return mvarLockOperator
        End Get
        Set(ByVal Value As Integer)
            mvarLockOperator = Value
        End Set
    End Property
    Public Property UnLockOperator() As Integer
        Get
            Return mvarUnLockOperator
        End Get
        Set(ByVal Value As Integer)
            mvarUnLockOperator = Value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
    Public Property Authorised() As Integer
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property LockSupervisor() As Integer
        Get
            Return mvarLockSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarLockSupervisor = Value
        End Set
    End Property
    Public Property UnLockSupervisor() As Integer
        Get
            Return mvarUnLockSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarUnLockSupervisor = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the fields, turning DBNull into 0 or an empty string so
    ''' callers never see DBNull; dates go through GetDateFromDB. It reads Rows(0) unconditionally,
    ''' which is why every caller checks Rows.Count first.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                mvarAcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                mvarLockDate = GetDateFromDB(.Rows(0).Item("LockDate"))
                mvarUnLockDate = GetDateFromDB(.Rows(0).Item("UnLockDate"))
                mvarRemarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                mvarLockOperator = IIf(IsDBNull(.Rows(0).Item("LockOperator")), 0, .Rows(0).Item("LockOperator"))
                mvarUnLockOperator = IIf(IsDBNull(.Rows(0).Item("UnLockOperator")), 0, .Rows(0).Item("UnLockOperator"))
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                mvarLockSupervisor = IIf(IsDBNull(.Rows(0).Item("LockSupervisor")), 0, .Rows(0).Item("LockSupervisor"))
                mvarUnLockSupervisor = IIf(IsDBNull(.Rows(0).Item("UnLockSupervisor")), 0, .Rows(0).Item("UnLockSupervisor"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties, writing the fields into Rows(0). Zero ids and an empty Remarks
    ''' are stored as DBNull, which FillProperties turns back into 0 and "", so a round trip keeps
    ''' the values (LockOperator 0 becomes NULL, then 0 again). Status and Authorised are always
    ''' written as numbers, so 0 stays 0 instead of becoming null.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0).Item("Auto") = mvarAuto
                .Rows(0).Item("AcNo") = mvarAcNo
                .Rows(0).Item("LockDate") = GetDateForDB(mvarLockDate)
                .Rows(0).Item("UnLockDate") = GetDateForDB(mvarUnLockDate)
                .Rows(0).Item("Remarks") = IIf(mvarRemarks = "", DBNull.Value, mvarRemarks)
                .Rows(0).Item("LockOperator") = IIf(mvarLockOperator = 0, DBNull.Value, mvarLockOperator)
                .Rows(0).Item("UnLockOperator") = IIf(mvarUnLockOperator = 0, DBNull.Value, mvarUnLockOperator)
                .Rows(0).Item("Status") = IIf(mvarStatus = 0, 0, mvarStatus)
                .Rows(0).Item("Authorised") = IIf(mvarAuthorised = 0, 0, mvarAuthorised)
                .Rows(0).Item("LockSupervisor") = IIf(mvarLockSupervisor = 0, DBNull.Value, mvarLockSupervisor)
                .Rows(0).Item("UnLockSupervisor") = IIf(mvarUnLockSupervisor = 0, DBNull.Value, mvarUnLockSupervisor)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record with the given Auto into rsMain and the properties; when the data layer
    ''' finds no row, it returns False and leaves the properties unchanged.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean

        GetRecordByAuto = False
        Dim objDb As CBSData.dLockUnLockInterestRate
        Try

            objDb = New CBSData.dLockUnLockInterestRate
            rsMain = objDb.GetRecordByAuto(pAutoNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            objDb = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves the properties through the data layer; UpdateMode is only read here. For Update with
    ''' rsMain already loaded, the loaded row is overwritten in place, so a Get function must have
    ''' loaded the intended record first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim blnFound As Boolean
        Dim objDb As CBSData.dLockUnLockInterestRate

        Try

            objDb = New CBSData.dLockUnLockInterestRate
            ' For Insert, or when nothing has been loaded yet, rsMain becomes the table the data
            ' layer returns for Auto 0, and an empty row is added so FillRs has a Rows(0) to write
            ' into.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecordByAuto(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()

            blnFound = objDb.InsertUpdateRecord(rsMain)

            ' Re-reads Rows(0) after the save so the properties match whatever the row holds once
            ' the data layer has finished with it.
            FillProperties()
            Return blnFound

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objDb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as the one-argument overload, but passes lockUnLock on to the data layer as an extra
    ''' filter; on a match only the first row reaches the properties.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal pAcNo As Long, ByVal lockUnLock As Int16) As Boolean

        GetRecordByAcNo = False
        Dim objDb As CBSData.dLockUnLockInterestRate
        Try

            objDb = New CBSData.dLockUnLockInterestRate
            rsMain = objDb.GetRecordByAcNo(pAcNo, lockUnLock)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAcNo = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
        Finally
            objDb = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads the account's record with no lock/unlock filter; if the data layer returns several
    ''' rows, only the first fills the properties.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal pAcNo As Long) As Boolean

        GetRecordByAcNo = False
        Dim objDb As CBSData.dLockUnLockInterestRate
        Try

            objDb = New CBSData.dLockUnLockInterestRate
            rsMain = objDb.GetRecordByAcNo(pAcNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAcNo = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
        Finally
            objDb = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Like the two-argument GetRecordByAcNo, but uses the data layer's lookup for entries awaiting
    ''' authorisation; the first returned row fills the properties.
    ''' </summary>
    Public Function GetRecordByAcNoForAutho(ByVal pAcNo As Long, ByVal lockUnLock As Int16) As Boolean

        GetRecordByAcNoForAutho = False
        Dim objDb As CBSData.dLockUnLockInterestRate
        Try

            objDb = New CBSData.dLockUnLockInterestRate
            rsMain = objDb.GetRecordByAcNoForAutho(pAcNo, lockUnLock)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAcNoForAutho = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
        Finally
            objDb = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Authorises or rejects a lock entry. Both outcomes set Authorised = 1 and record pSpr as
    ''' LockSupervisor, so the entry cannot be decided again, and a reject also sets Status to 9.
    ''' Business failures return False with ErrorStr set, while data errors are rethrown.
    ''' </summary>
    Public Function PassRejectLock(ByVal pPassReject As TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer) As Boolean
        Try
            ErrorStr = ""
            If GetRecordByAuto(pAutoNo) = False Then
                ErrorStr = "Record Not Found for Authorisation"
                Return False
            End If
            ' Guard against a second decision: once either Pass or Reject has saved Authorised =
            ' 1, any later call stops here.
            If Authorised = 1 Then
                ErrorStr = "Record is Already Authorised"
                Return False
            End If
            If pPassReject = TransactionPassRejectEnum.Pass Then
                ' Maker-checker rule: the supervisor passing the entry may not be the operator who
                ' entered it. A reject skips this check.
                If LockOperator = pSpr Then
                    ErrorStr = "Entry Operator and Authorision operator can not be same"
                    Return False
                End If
                Authorised = 1
                LockSupervisor = pSpr
                ' Update mode reuses the row that GetRecordByAuto just loaded, so only that record
                ' changes.
                Return InsertUpdateRecord(DataUpdateEnum.Update)
            Else

                Authorised = 1
                LockSupervisor = pSpr
                Status = 9
                Return InsertUpdateRecord(DataUpdateEnum.Update)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectLock", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Mirror of PassRejectLock for unlock entries, checked against UnLockOperator and recorded in
    ''' UnLockSupervisor. Here Pass sets Status to 9, Reject sets it to 0, and both set Authorised =
    ''' 1. Example: an entry by operator 12 passed with pSpr 12 returns False; with pSpr 15 it saves
    ''' Status 9 and UnLockSupervisor 15.
    ''' </summary>
    Public Function PassRejectUnLock(ByVal pPassReject As TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer) As Boolean
        Try
            ErrorStr = ""
            If GetRecordByAuto(pAutoNo) = False Then
                ErrorStr = "Record Not Found for Authorisation"
                Return False
            End If
            If Authorised = 1 Then
                ErrorStr = "Record is Already Authorised"
                Return False
            End If
            If pPassReject = TransactionPassRejectEnum.Pass Then
                If UnLockOperator = pSpr Then
                    ErrorStr = "Entry Operator and Authorision operator can not be same"
                    Return False
                End If
                Authorised = 1
                Status = 9
                UnLockSupervisor = pSpr
                Return InsertUpdateRecord(DataUpdateEnum.Update)
            Else
                Authorised = 1
                UnLockSupervisor = pSpr
                Status = 0
                Return InsertUpdateRecord(DataUpdateEnum.Update)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectUnLock", gModuleName)
        End Try
    End Function
    'If lockUnLock is 0 then it will show the list of interest rate locking for angent
    'If lockUnLock is 1 then it will show the list of interest rate UnLocking for angent
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer, ByVal lockUnLock As Int16) As DataTable
        ' Passes the branch and lockUnLock straight to the data layer and returns its table;
        ' rsMain and the properties are left untouched.
        Try

            Dim objDb As New CBSData.dLockUnLockInterestRate
            Return objDb.GetListForAuthorisation(pBranchCode, lockUnLock)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function


End Class
