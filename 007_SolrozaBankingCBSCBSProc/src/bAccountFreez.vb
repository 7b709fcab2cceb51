' Loads, saves and authorises account freeze and unfreeze records, holding one record at a time in
' rsMain and mirroring its columns in the mvar fields. A lookup by Auto or AcNo asks the
' dAccountFreez data class for a table. When that table has rows, FillProperties copies the first
' row into the fields. A save copies the fields back with FillRs, hands the table to the data
' class, then reloads the fields. The two PassReject methods handle the authorisation step: they
' load the record by Auto, check its status and authorisation flag, stamp the supervisor details
' and save, and a passed request also updates the account's freeze details. Business-rule failures
' come back as False with a message in ErrorStr, while exceptions are rethrown through
' LANVOVEXError with the method and module names.
Imports Solroza.Banking.CBS.Enums

Public Class bAccountFreez
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError by every handler here, so a wrapped exception carries
    ''' this class's full name next to the method name.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountFreez"

    ''' <summary>
    ''' Message for the last business-rule failure. Only the two PassReject methods set it: they
    ''' clear it on entry and fill it before each non-exception False return.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Each mvar field mirrors the rsMain column of the same name. FillProperties and FillRs are
    ''' the only places that move values between the two.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarAcNo As Long
    Private mvarFreezingInd As Integer
    Private mvarFreezingAmount As Decimal
    Private mvarFreezDate As Date
    Private mvarFreezReason As String
    Private mvarFreezOperator As Integer
    Private mvarFreezEntryNode As Integer
    Private mvarFreezEntrytime As Date
    Private mvarStatus As Integer
    Private mvarFreezAuthorised As Integer
    Private mvarFreezSupervisor As Integer
    Private mvarFreezAuthoNode As Integer
    Private mvarFreezAuthorisetime As Date
    Private mvarUnFreezDate As Date
    Private mvarUnFreezReason As String
    Private mvarUnFreezOperator As Integer
    Private mvarUnFreezEntryNode As Integer
    Private mvarUnFreezEntrytime As Date
    Private mvarUnFreezAuthorised As Integer
    Private mvarUnFreezSupervisor As Integer
    Private mvarUnFreezAuthoNode As Integer
    Private mvarUnFreezAuthorisetime As Date

    Private mvarFreezbranchcode As Integer
    Private mvarUnFreezbranchcode As Integer

    ''' <summary>
    ''' Current record table shared by all methods. It stays Nothing until a lookup or save, and
    ''' FillProperties and FillRs work on Rows(0) only, so any further rows in it are ignored.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' The value GetRecordByAuto, PassRejectFreez and PassRejectUnFreez use to fetch the record.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property FreezingInd() As Integer
        Get
            FreezingInd = mvarFreezingInd
        End Get
        Set(ByVal Value As Integer)
            mvarFreezingInd = Value
        End Set
    End Property

    Public Property FreezingAmount() As Decimal
        Get
            FreezingAmount = mvarFreezingAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarFreezingAmount = Value
        End Set
    End Property

    Public Property FreezDate() As Date
        Get
            FreezDate = mvarFreezDate
        End Get
        Set(ByVal Value As Date)
            mvarFreezDate = Value
        End Set
    End Property

    Public Property FreezReason() As String
        Get
            FreezReason = mvarFreezReason
        End Get
        Set(ByVal Value As String)
            mvarFreezReason = Value
        End Set
    End Property

    Public Property FreezOperator() As Integer
        Get
            FreezOperator = mvarFreezOperator
        End Get
        Set(ByVal Value As Integer)
            mvarFreezOperator = Value
        End Set
    End Property

    Public Property FreezEntryNode() As Integer
        Get
            FreezEntryNode = mvarFreezEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarFreezEntryNode = Value
        End Set
    End Property

    Public Property FreezEntrytime() As Date
        Get
            FreezEntrytime = mvarFreezEntrytime
        End Get
        Set(ByVal Value As Date)
            mvarFreezEntrytime = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds an AcFreezEnum value. The PassReject methods compare it with FreezeAc or UnFreeze, and
    ''' on rejection set it to FreezRejected or UNFreezRejected.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Compared with UserAuthoEnum.Authorised to block a second authorisation. Both the pass and
    ''' the reject branch of PassRejectFreez set it to 1.
    ''' </summary>
    Public Property FreezAuthorised() As Integer
        Get
            FreezAuthorised = mvarFreezAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarFreezAuthorised = Value
        End Set
    End Property

    Public Property FreezSupervisor() As Integer
        Get
            FreezSupervisor = mvarFreezSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarFreezSupervisor = Value
        End Set
    End Property

    Public Property FreezAuthoNode() As Integer
        Get
            FreezAuthoNode = mvarFreezAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarFreezAuthoNode = Value
        End Set
    End Property

    Public Property FreezAuthorisetime() As Date
        Get
            FreezAuthorisetime = mvarFreezAuthorisetime
        End Get
        Set(ByVal Value As Date)
            mvarFreezAuthorisetime = Value
        End Set
    End Property

    Public Property UnFreezDate() As Date
        Get
            UnFreezDate = mvarUnFreezDate
        End Get
        Set(ByVal Value As Date)
            mvarUnFreezDate = Value
        End Set
    End Property

    Public Property UnFreezReason() As String
        Get
            UnFreezReason = mvarUnFreezReason
        End Get
        Set(ByVal Value As String)
            mvarUnFreezReason = Value
        End Set
    End Property

    Public Property UnFreezOperator() As Integer
        Get
            UnFreezOperator = mvarUnFreezOperator
        End Get
        Set(ByVal Value As Integer)
            mvarUnFreezOperator = Value
        End Set
    End Property

    Public Property UnFreezEntryNode() As Integer
        Get
            UnFreezEntryNode = mvarUnFreezEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarUnFreezEntryNode = Value
        End Set
    End Property

    Public Property UnFreezEntrytime() As Date
        Get
            UnFreezEntrytime = mvarUnFreezEntrytime
        End Get
        Set(ByVal Value As Date)
            mvarUnFreezEntrytime = Value
        End Set
    End Property

    Public Property UnFreezAuthorised() As Integer
        Get
            UnFreezAuthorised = mvarUnFreezAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarUnFreezAuthorised = Value
        End Set
    End Property

    Public Property UnFreezSupervisor() As Integer
        Get
            UnFreezSupervisor = mvarUnFreezSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarUnFreezSupervisor = Value
        End Set
    End Property

    Public Property UnFreezAuthoNode() As Integer
        Get
            UnFreezAuthoNode = mvarUnFreezAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarUnFreezAuthoNode = Value
        End Set
    End Property

    Public Property UnFreezAuthorisetime() As Date
        Get
            UnFreezAuthorisetime = mvarUnFreezAuthorisetime
        End Get
        Set(ByVal Value As Date)
            mvarUnFreezAuthorisetime = Value
        End Set
    End Property

    Public Property Freezbranchcode() As Integer
        Get
            Freezbranchcode = mvarFreezbranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarFreezbranchcode = Value
        End Set
    End Property


    Public Property UnFreezbranchcode() As Integer
        Get
            UnFreezbranchcode = mvarUnFreezbranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarUnFreezbranchcode = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the fields, turning DBNull into 0 for numbers and an empty
    ''' string for text, while date columns go through GetDateFromDB. It needs at least one row;
    ''' with none, Rows(0) throws and the error is rethrown through LANVOVEXError, which is why the
    ''' lookups check Rows.Count first. IIf evaluates both branches, which does no harm here because
    ''' reading a DBNull column value does not fail.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' A NULL Auto or AcNo becomes 0 here, and FillRs writes that 0 back as 0 rather
                ' than as NULL.
                mvarAuto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                mvarAcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
                mvarFreezingInd = IIf(IsDBNull(.Rows(0)("FreezingInd")), 0, .Rows(0)("FreezingInd"))
                mvarFreezingAmount = IIf(IsDBNull(.Rows(0)("FreezingAmount")), 0, .Rows(0)("FreezingAmount"))
                mvarFreezDate = GetDateFromDB(.Rows(0)("FreezDate"))
                mvarFreezReason = IIf(IsDBNull(.Rows(0)("FreezReason")), "", .Rows(0)("FreezReason"))
                mvarFreezOperator = IIf(IsDBNull(.Rows(0)("FreezOperator")), 0, .Rows(0)("FreezOperator"))
                mvarFreezEntryNode = IIf(IsDBNull(.Rows(0)("FreezEntryNode")), 0, .Rows(0)("FreezEntryNode"))
                mvarFreezEntrytime = GetDateFromDB(.Rows(0)("FreezEntrytime"))
                mvarStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                mvarFreezAuthorised = IIf(IsDBNull(.Rows(0)("FreezAuthorised")), 0, .Rows(0)("FreezAuthorised"))
                mvarFreezSupervisor = IIf(IsDBNull(.Rows(0)("FreezSupervisor")), 0, .Rows(0)("FreezSupervisor"))
                mvarFreezAuthoNode = IIf(IsDBNull(.Rows(0)("FreezAuthoNode")), 0, .Rows(0)("FreezAuthoNode"))
                mvarFreezAuthorisetime = GetDateFromDB(.Rows(0)("FreezAuthorisetime"))
                mvarUnFreezDate = GetDateFromDB(.Rows(0)("UnFreezDate"))
                mvarUnFreezReason = IIf(IsDBNull(.Rows(0)("UnFreezReason")), "", .Rows(0)("UnFreezReason"))
                mvarUnFreezOperator = IIf(IsDBNull(.Rows(0)("UnFreezOperator")), 0, .Rows(0)("UnFreezOperator"))
                mvarUnFreezEntryNode = IIf(IsDBNull(.Rows(0)("UnFreezEntryNode")), 0, .Rows(0)("UnFreezEntryNode"))
                mvarUnFreezEntrytime = GetDateFromDB(.Rows(0)("UnFreezEntrytime"))
                mvarUnFreezAuthorised = IIf(IsDBNull(.Rows(0)("UnFreezAuthorised")), 0, .Rows(0)("UnFreezAuthorised"))
                mvarUnFreezSupervisor = IIf(IsDBNull(.Rows(0)("UnFreezSupervisor")), 0, .Rows(0)("UnFreezSupervisor"))
                mvarUnFreezAuthoNode = IIf(IsDBNull(.Rows(0)("UnFreezAuthoNode")), 0, .Rows(0)("UnFreezAuthoNode"))
                mvarUnFreezAuthorisetime = GetDateFromDB(.Rows(0)("UnFreezAuthorisetime"))
                mvarFreezbranchcode = IIf(IsDBNull(.Rows(0)("Freezbranchcode")), 0, .Rows(0)("Freezbranchcode"))
                mvarUnFreezbranchcode = IIf(IsDBNull(.Rows(0)("UnFreezbranchcode")), 0, .Rows(0)("UnFreezbranchcode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fields into Rows(0) of rsMain, the reverse of FillProperties. Most numeric and
    ''' text fields are stored as DBNull when they hold 0 or an empty string: a FreezingAmount of 0
    ''' is saved as NULL and reads back as 0. Auto, AcNo, Status, the two Authorised flags and the
    ''' two branch codes are written as they are, even when 0.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0)("Auto") = mvarAuto
                .Rows(0)("AcNo") = mvarAcNo
                .Rows(0)("FreezingInd") = IIf(mvarFreezingInd = 0, DBNull.Value, mvarFreezingInd)
                .Rows(0)("FreezingAmount") = IIf(mvarFreezingAmount = 0, DBNull.Value, mvarFreezingAmount)
                .Rows(0)("FreezDate") = GetDateForDB(mvarFreezDate)
                .Rows(0)("FreezReason") = IIf(mvarFreezReason = "", DBNull.Value, mvarFreezReason)
                .Rows(0)("FreezOperator") = IIf(mvarFreezOperator = 0, DBNull.Value, mvarFreezOperator)
                .Rows(0)("FreezEntryNode") = IIf(mvarFreezEntryNode = 0, DBNull.Value, mvarFreezEntryNode)
                .Rows(0)("FreezEntrytime") = GetDateForDB(mvarFreezEntrytime)
                .Rows(0)("Status") = mvarStatus
                .Rows(0)("FreezAuthorised") = mvarFreezAuthorised
                .Rows(0)("FreezSupervisor") = IIf(mvarFreezSupervisor = 0, DBNull.Value, mvarFreezSupervisor)
                .Rows(0)("FreezAuthoNode") = IIf(mvarFreezAuthoNode = 0, DBNull.Value, mvarFreezAuthoNode)
                .Rows(0)("FreezAuthorisetime") = GetDateForDB(mvarFreezAuthorisetime)
                .Rows(0)("UnFreezDate") = GetDateForDB(mvarUnFreezDate)
                .Rows(0)("UnFreezReason") = IIf(mvarUnFreezReason = "", DBNull.Value, mvarUnFreezReason)
                .Rows(0)("UnFreezOperator") = IIf(mvarUnFreezOperator = 0, DBNull.Value, mvarUnFreezOperator)
                .Rows(0)("UnFreezEntryNode") = IIf(mvarUnFreezEntryNode = 0, DBNull.Value, mvarUnFreezEntryNode)
                .Rows(0)("UnFreezEntrytime") = GetDateForDB(mvarUnFreezEntrytime)
                .Rows(0)("UnFreezAuthorised") = mvarUnFreezAuthorised
                .Rows(0)("UnFreezSupervisor") = IIf(mvarUnFreezSupervisor = 0, DBNull.Value, mvarUnFreezSupervisor)
                .Rows(0)("UnFreezAuthoNode") = IIf(mvarUnFreezAuthoNode = 0, DBNull.Value, mvarUnFreezAuthoNode)
                .Rows(0)("UnFreezAuthorisetime") = GetDateForDB(mvarUnFreezAuthorisetime)
                ' Reads the property rather than the field, which returns the same
                ' mvarFreezbranchcode value.
                .Rows(0)("Freezbranchcode") = Freezbranchcode
                .Rows(0)("UnFreezbranchcode") = mvarUnFreezbranchcode
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the record with Auto equal to pAutoNo into rsMain and fills the fields from its
    ''' first row. Returns True only when at least one row came back. On False the fields keep their
    ''' earlier values, but rsMain now holds the returned table with no rows.
    ''' </summary>
    Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
        Dim rsTmp As Solroza.Banking.CBS.CBSData.dAccountFreez
        GetRecordByAuto = False
        Try
            rsTmp = New Solroza.Banking.CBS.CBSData.dAccountFreez
            rsMain = rsTmp.GetRecordByAuto(pAutoNo)
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            ' Drops the data object whether the fetch succeeded or threw; rsMain keeps the table
            ' it returned.
            rsTmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the fields through the data class and returns its result. In Insert mode, or when
    ''' nothing has been loaded yet, it first builds a table with one new row. In Update mode it
    ''' writes over Rows(0) of the table from the last lookup, so a GetRecordBy call must come
    ''' before an update of an existing record. UpdateMode is ByRef but is not changed here.
    ''' </summary>
    Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsTmp As Solroza.Banking.CBS.CBSData.dAccountFreez
        Dim chk As Boolean
        Try
            rsTmp = New Solroza.Banking.CBS.CBSData.dAccountFreez

            If rsMain Is Nothing OrElse UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Replaces rsMain with the table the data class returns for Auto 0, so the row
                ' added next has that table's columns for FillRs to fill.
                Call GetRecordByAuto(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            Call FillRs()

            chk = rsTmp.InsertUpdateRecord(rsMain)
            ' Reloads the fields from rsMain after the save, so they show whatever values the data
            ' class left in the row.
            Call FillProperties()
            InsertUpdateRecord = chk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsTmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecordByAuto but looks the record up by account number. When several rows
    ''' come back, only the first is loaded.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal pAcNo As Long) As Boolean
        Dim rsTmp As Solroza.Banking.CBS.CBSData.dAccountFreez
        GetRecordByAcNo = False
        Try
            rsTmp = New Solroza.Banking.CBS.CBSData.dAccountFreez
            rsMain = rsTmp.GetRecordByAcNo(pAcNo)
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecordByAcNo = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
        Finally
            rsTmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes or rejects a pending freeze request given by pAutoNo, with pSpr as supervisor and
    ''' pAuthoNode as node. Checks run in order: the record must exist, its Status must be FreezeAc,
    ''' and it must not already be authorised. Any failure sets ErrorStr and returns False without
    ''' saving. Otherwise the result is the save result.
    ''' </summary>
    Public Function PassRejectFreez(ByVal pPassReject As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dAccountFreez
        Dim chk As Boolean
        Try
            ErrorStr = ""

            ' The lookup also replaces rsMain and the fields, so everything after it works on the
            ' freshly read record, and the save below updates that same row.
            If Not GetRecordByAuto(pAutoNo) Then
                ErrorStr = "Record Not Found for Authorisation"
                Return False
            End If

            'Check Status as Freeze
            If Status <> Solroza.Banking.CBS.Enums.EnumClass.AcFreezEnum.FreezeAc Then
                ErrorStr = "Account is not Marked as Freezed"
                Return False
            End If

            If FreezAuthorised = Solroza.Banking.CBS.Enums.EnumClass.UserAuthoEnum.Authorised Then
                ErrorStr = "Record is Already Authorised"
                Return False
            End If

            If pPassReject = EnumClass.TransactionPassRejectEnum.Pass Then

                ' Entry operator and supervisor must differ for a pass. For example, FreezOperator
                ' 12 with pSpr 12 returns False and nothing is saved.
                If FreezOperator = pSpr Then
                    ErrorStr = "Entry Operator and Authorision operator can not be same"
                    Return False
                End If
                ' Stamps the supervisor, node and current time on the request, then saves it as an
                ' update of the row just loaded.
                FreezAuthorised = 1
                FreezSupervisor = pSpr
                FreezAuthoNode = pAuthoNode
                FreezAuthorisetime = Now
                chk = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                ' The account's own freeze details change only after the request row is saved. The
                ' call passes the stored indicator and amount, the account's base type from
                ' gBaseType, the supervisor, the node and the original entry operator. chk
                ' reflects only the request save.
                If chk Then
                    rsTemp = New Solroza.Banking.CBS.CBSData.dAccountFreez
                    rsTemp.UpdateAccountFeezDetails(AcNo, FreezingInd, FreezingAmount, CShort(gBaseType(AcNo)), False, False, pSpr, pAuthoNode, FreezOperator)
                End If

            Else

                ' A rejection also sets the authorised flag and stamps the supervisor, but it
                ' changes Status to FreezRejected and leaves the account details untouched. No
                ' operator check applies, so the entry operator may reject their own request. With
                ' the new status, any later call fails the FreezeAc check, so a rejected request
                ' cannot be passed afterwards.
                FreezAuthorised = 1
                FreezSupervisor = pSpr
                FreezAuthoNode = pAuthoNode
                FreezAuthorisetime = Now
                Status = Solroza.Banking.CBS.Enums.EnumClass.AcFreezEnum.FreezRejected
                chk = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            End If

            PassRejectFreez = chk: Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectFreez", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as PassRejectFreez for an unfreeze request: Status must be UnFreeze,
    ''' UnFreezAuthorised must not be Authorised, and the UnFreez columns are the ones stamped.
    ''' </summary>
    Public Function PassRejectUnFreez(ByVal pPassReject As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dAccountFreez
        Dim chk As Boolean
        Try
            ErrorStr = ""

            If Not GetRecordByAuto(pAutoNo) Then
                ErrorStr = "Record Not Found for Authorisation"
                Return False
            End If

            If Status <> Solroza.Banking.CBS.Enums.EnumClass.AcFreezEnum.UnFreeze Then
                ErrorStr = "Account is not Marked as UnFreez"
                Return False
            End If

            If UnFreezAuthorised = Solroza.Banking.CBS.Enums.EnumClass.UserAuthoEnum.Authorised Then
                ErrorStr = "Record is Already Authorised"
                Return False
            End If

            If pPassReject = EnumClass.TransactionPassRejectEnum.Pass Then

                ' As in the freeze path, entry operator and supervisor must differ for a pass.
                If UnFreezOperator = pSpr Then
                    ErrorStr = "Entry Operator and Authorision operator can not be same"
                    Return False
                End If
                UnFreezAuthorised = 1
                UnFreezSupervisor = pSpr
                UnFreezAuthoNode = pAuthoNode
                UnFreezAuthorisetime = Now
                chk = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                ' Unlike the freeze path, the indicator passed is the fixed AcFreezEnum.UnFreeze
                ' rather than the stored FreezingInd. The first flag is True instead of False, and
                ' UnFreezOperator goes in as the entry operator.
                If chk Then
                    rsTemp = New Solroza.Banking.CBS.CBSData.dAccountFreez
                    rsTemp.UpdateAccountFeezDetails(AcNo, Solroza.Banking.CBS.Enums.EnumClass.AcFreezEnum.UnFreeze, FreezingAmount, CShort(gBaseType(AcNo)), True, False, pSpr, pAuthoNode, UnFreezOperator)
                End If

            Else

                ' Rejection sets Status to UNFreezRejected, so the record fails the UnFreeze check
                ' on any later call and the account details stay as they are.
                UnFreezAuthorised = 1
                UnFreezSupervisor = pSpr
                UnFreezAuthoNode = pAuthoNode
                UnFreezAuthorisetime = Now
                Status = Solroza.Banking.CBS.Enums.EnumClass.AcFreezEnum.UNFreezRejected
                chk = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            End If

            PassRejectUnFreez = chk: Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectUnFreez", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes pBranchCode and shFreezUnfreez unchanged to the data class and returns its table.
    ''' Neither rsMain nor the fields are touched.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer, ByVal shFreezUnfreez As Short) As DataTable
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dAccountFreez
        Try
            rsTemp = New Solroza.Banking.CBS.CBSData.dAccountFreez
            GetListForAuthorisation = rsTemp.GetListForAuthorisation(pBranchCode, shFreezUnfreez)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Also a pass-through: returns the data class's table for mAcno and leaves rsMain and the
    ''' fields as they are.
    ''' </summary>
    Public Function GetListByAcnoForFreezUnMark(ByVal mAcno As Double) As DataTable
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dAccountFreez
        Try
            rsTemp = New Solroza.Banking.CBS.CBSData.dAccountFreez
            GetListByAcnoForFreezUnMark = rsTemp.GetListByAcnoForFreezUnMark(mAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcnoForFreezUnMark", gModuleName)
        End Try
    End Function
End Class
