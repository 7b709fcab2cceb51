' Keeps one ecsrbifiledtl row as properties, moves it to and from the database through
' dECSRBIFileDtl, and posts the vouchers that follow when ECS items are passed, returned or
' charged. GetRecord and the Boolean GetRecordForAutho fill rsMain and copy its first row into the
' properties through FillProperties. InsertUpdateRecord copies the properties back through FillRs
' and saves, so an update needs a record already loaded. The posting methods build
' bDailyTransactions entries in pairs, a first leg and a contra leg, and take operator and
' supervisor from the AuthoOperator backing field. Business failures are appended to ErrorStr and
' returned as False, while exceptions are rethrown.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bECSRBIFileDtl : Inherits BusinessCommon

    ''' <summary>
    ''' Holds the table last loaded by GetRecord or the Boolean GetRecordForAutho. Its row 0 is the
    ''' record the properties mirror, and FillRs and InsertUpdateRecord write back into that same
    ''' row, so reloading between load and save changes which row is updated.
    ''' </summary>
    Private rsMain As New DataTable
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bECSRBIFileDtl"
    ''' <summary>
    ''' While blnPass and blnReject are both False, InsertUpdateRecord saves an update whose
    ''' Authorised is 0 with Authorised 2 instead. Setting either one skips that change and the
    ''' follow-up save.
    ''' </summary>
    Private blnPass As Boolean = False
    Private blnReject As Boolean = False
    Public AddEdit As EnumClass.DataUpdateEnum
    ''' <summary>
    ''' The posting methods append their messages here and no method here clears it, so an instance
    ''' used for several postings keeps all earlier messages. Each "Account Number not found" entry
    ''' ends with "|".
    ''' </summary>
    Public ErrorStr As String
    Public iBatchID As Integer

    ''' <summary>
    ''' Cleared at the start and end of InsertUpdateRecord. The second save there, which forces
    ''' Authorised to 2, runs only when this is True after the first save.
    ''' </summary>
    Dim bFieldsUpdated As Boolean
    ''' <summary>
    ''' When these are greater than 0, UpdateECSTransaction stamps them on the customer leg. After
    ''' posting it copies back the numbers that leg ended up with, so later calls on the same
    ''' instance keep using that batch and scroll until the caller resets them to 0.
    ''' </summary>
    Public mTDBatchNumber As Integer
    Public mScrollID As Integer
    Private mvarAuto As Int32
    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property
    Private mvarECSFileAuto As Int32
    Public Property ECSFileAuto() As Int32
        Get
            ECSFileAuto = mvarECSFileAuto
        End Get
        Set(ByVal Value As Int32)
            mvarECSFileAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared Object so it can hold DBNull: FillProperties keeps a NULL date as DBNull.Value, and
    ''' FillRs writes the value back unchanged instead of mapping empty to NULL as it does for other
    ''' fields.
    ''' </summary>
    Private mvarECSTransDate As Object

    Public Property ECSTransDate() As Object
        Get
            ECSTransDate = mvarECSTransDate
        End Get
        Set(ByVal Value As Object)
            mvarECSTransDate = Value
        End Set
    End Property
    Private mvarECSTransCode As Int16
    Public Property ECSTransCode() As Int16
        Get
            ECSTransCode = mvarECSTransCode
        End Get
        Set(ByVal Value As Int16)
            mvarECSTransCode = Value
        End Set
    End Property
    Private mvarECSTransAmount As Decimal
    Public Property ECSTransAmount() As Decimal
        Get
            ECSTransAmount = mvarECSTransAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarECSTransAmount = Value
        End Set
    End Property
    Private mvarLedgerNo As String
    Public Property LedgerNo() As String
        Get
            LedgerNo = mvarLedgerNo
        End Get
        Set(ByVal Value As String)
            mvarLedgerNo = Value
        End Set
    End Property
    Private mvarDestAcHolder As String
    Public Property DestAcHolder() As String
        Get
            DestAcHolder = mvarDestAcHolder
        End Get
        Set(ByVal Value As String)
            mvarDestAcHolder = Value
        End Set
    End Property
    Private mvarDestAcType As Int32
    Public Property DestAcType() As Int32
        Get
            DestAcType = mvarDestAcType
        End Get
        Set(ByVal Value As Int32)
            mvarDestAcType = Value
        End Set
    End Property
    Private mvarDestAcno As String
    Public Property DestAcno() As String
        Get
            DestAcno = mvarDestAcno
        End Get
        Set(ByVal Value As String)
            mvarDestAcno = Value
        End Set
    End Property
    Private mvarDestSortCode As String
    Public Property DestSortCode() As String
        Get
            DestSortCode = mvarDestSortCode
        End Get
        Set(ByVal Value As String)
            mvarDestSortCode = Value
        End Set
    End Property
    Private mvarUserNumber As Double
    Public Property UserNumber() As Double
        Get
            UserNumber = mvarUserNumber
        End Get
        Set(ByVal Value As Double)
            mvarUserNumber = Value
        End Set
    End Property
    Private mvarUserName As String
    Public Property UserName() As String
        Get
            UserName = mvarUserName
        End Get
        Set(ByVal Value As String)
            mvarUserName = Value
        End Set
    End Property
    Private mvarUserDebit As String
    Public Property UserDebit() As String
        Get
            UserDebit = mvarUserDebit
        End Get
        Set(ByVal Value As String)
            mvarUserDebit = Value
        End Set
    End Property
    Private mvarItemSeqNo As String
    Public Property ItemSeqNo() As String
        Get
            ItemSeqNo = mvarItemSeqNo
        End Get
        Set(ByVal Value As String)
            mvarItemSeqNo = Value
        End Set
    End Property
    Private mvarCheckSum As String
    Public Property CheckSum() As String
        Get
            CheckSum = mvarCheckSum
        End Get
        Set(ByVal Value As String)
            mvarCheckSum = Value
        End Set
    End Property
    Private mvarUserShortName As String
    Public Property UserShortName() As String
        Get
            UserShortName = mvarUserShortName
        End Get
        Set(ByVal Value As String)
            mvarUserShortName = Value
        End Set
    End Property
    Private mvarStatus As Int16
    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property
    Private mvarAuthorised As Int16
    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Int16)
            mvarAuthorised = Value
        End Set
    End Property
    Private mvarOperator As String
    Public Property Operator_Renamed() As String
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As String)
            mvarOperator = Value
        End Set
    End Property
    Private mvarSupervisor As String
    Public Property Supervisor() As String
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As String)
            mvarSupervisor = Value
        End Set
    End Property
    ''' <summary>
    ''' The posting methods read this backing field directly as OperatorID and Supervisor of the
    ''' vouchers they build, and as the operator of pending-charge records. FillProperties does not
    ''' load it, so it keeps whatever the caller assigned.
    ''' </summary>
    Private mvarAuthoOperator As Integer
    Public Property AuthoOperator() As Int16
        Get
            AuthoOperator = mvarAuthoOperator
        End Get
        Set(ByVal Value As Int16)
            mvarAuthoOperator = Value
        End Set
    End Property
    Private mvarEntryGenerated As Int16
    Public Property EntryGenerated() As Int16
        Get
            EntryGenerated = mvarEntryGenerated
        End Get
        Set(ByVal Value As Int16)
            mvarEntryGenerated = Value
        End Set
    End Property
    Private mvarReason As String
    Public Property Reason() As String
        Get
            Reason = mvarReason
        End Get
        Set(ByVal Value As String)
            mvarReason = Value
        End Set
    End Property
    Private mvarInvalidAcno As String
    Public Property InvalidAcno() As String
        Get
            InvalidAcno = mvarInvalidAcno
        End Get
        Set(ByVal Value As String)
            mvarInvalidAcno = Value
        End Set
    End Property
    Private mvarBranchCode As Int32
    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    ''' <summary>
    ''' FillRs writes this as-is, so a charge of 0 is stored as 0 rather than NULL.
    ''' </summary>
    Private mvarReturnCharge As Decimal
    Public Property ReturnCharge() As Decimal
        Get
            ReturnCharge = mvarReturnCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarReturnCharge = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads whatever strSql selects; with at least one row the first becomes the current record
    ''' and True is returned. With no rows, rsMain becomes the empty result, the properties keep
    ''' their previous values and False is returned. InsertUpdateRecord also calls this with a
    ''' "where 1=2" query only to get the table's columns.
    ''' </summary>
    Public Function GetRecord(Optional ByVal strSql As String = "") As Boolean
        Dim oData As New dECSRBIFileDtl
        Try
            rsMain = oData.GetRecord(strSql)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            ' Errors leave as the exception LANVOVEXError returns, tagged with this method and module
            ' name. Every method here follows the same pattern.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns a branch's unauthorised items (authorised NULL or 0, status other than 9) ordered by
    ''' Auto, limited to one Auto when mIsForsinglerec is True; otherwise mauto is ignored. It only
    ''' returns the table and leaves rsMain and the properties alone. A call whose second argument
    ''' is Boolean binds here, while an Integer second argument binds to the overload below.
    ''' </summary>
    Public Function GetRecordForAutho(ByVal mBranchCode As Integer, ByVal mIsForsinglerec As Boolean, Optional ByVal mauto As Integer = 0) As DataTable
        Dim oData As New dECSRBIFileDtl
        Dim strSql As String
        Try
            If mIsForsinglerec Then
                ' GetIsNullForSQL supplies the data layer's null-substitution function name, so
                ' "(authorised,0)=0" matches rows where authorised is NULL as well as 0. The
                ' branch and auto numbers are concatenated straight into the SQL text.
                strSql = dbHelper.GetSelectQuery("ecsrbifiledtl") & " where branchcode = " & mBranchCode & " and auto =" & mauto & " and " & oData.GetIsNullForSQL & "(authorised,0)=0  and status <> 9 order by Auto "
            Else
                strSql = dbHelper.GetSelectQuery("ecsrbifiledtl") & " where branchcode = " & mBranchCode & " and " & oData.GetIsNullForSQL & "(authorised,0)=0  and status <> 9 order by Auto "
            End If
            GetRecordForAutho = oData.GetRecord(strSql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForAutho", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same filter for one Auto, but puts the result into rsMain and the first row into
    ''' the properties, making it the current record for a later InsertUpdateRecord. Returns False
    ''' and leaves the properties unchanged when the item is already authorised, has status 9 or
    ''' does not exist.
    ''' </summary>
    Public Function GetRecordForAutho(ByVal mBranchCode As Integer, ByVal mAuto As Integer) As Boolean
        Dim oDailyTrans As New dECSRBIFileDtl
        Dim strSql As String
        Try
            strSql = dbHelper.GetSelectQuery("ecsrbifiledtl") & " where branchcode = " & mBranchCode & " and " & oDailyTrans.GetIsNullForSQL & "(authorised,0)=0  and status <> 9  and auto =" & mAuto & " order by Auto "
            rsMain = oDailyTrans.GetRecord(strSql)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordForAutho = True
            Else
                GetRecordForAutho = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForAutho", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists unauthorised, status-not-9 items of one transaction code for bulk authorisation: code
    ''' 22 when mIsCredit is True, otherwise 66. IsForDisplay returns only seven columns, aliased
    ''' AcNo, AcName, Amount and Opr among them; otherwise the full column list from GetSelectQuery
    ''' is used. Items whose operator equals mOperator are left out, so an operator sees only
    ''' entries keyed by others.
    ''' </summary>
    Public Function GetRecordForGlobalAutho(ByVal mBranchCode As Integer, ByVal IsForDisplay As Boolean, ByVal mIsCredit As Boolean, ByVal mOperator As String) As DataTable

        Dim oDailyTrans As New dECSRBIFileDtl
        Dim strSql As String, mStr As String = String.Empty
        ' Doubles each single quote so the operator name stays inside its quoted SQL literal; for
        ' example, ab'c becomes ab''c.
        Dim mSafeOperator As String = Replace(mOperator, "'", "''")
        Try

            ' A branch code of -1 leaves mStr empty, so every branch is listed. Any other value
            ' yields " branchcode = n and ", which is why each where clause is followed directly
            ' by mStr.
            If mBranchCode = -1 Then
                mStr = String.Empty
            Else
                mStr = " branchcode = " & mBranchCode & " and "
            End If
            If mIsCredit Then
                If IsForDisplay Then
                    strSql = "select Auto,BranchCode,ECSTransDate,DestAcno as AcNo,DestAcHolder as AcName,EcsTransAmount as Amount,operator as Opr from ecsrbifiledtl where " & mStr & " ECSTransCode = 22  and " & oDailyTrans.GetIsNullForSQL & "(authorised,0)=0  and status <> 9 and operator <>'" & mSafeOperator & "' order by Auto "
                Else
                    strSql = dbHelper.GetSelectQuery("ecsrbifiledtl") & " where " & mStr & " ECSTransCode = 22  and " & oDailyTrans.GetIsNullForSQL & "(authorised,0)=0  and status <> 9 and operator <>'" & mSafeOperator & "' order by Auto "
                End If

            Else
                If IsForDisplay Then
                    strSql = "select Auto,BranchCode,ECSTransDate,DestAcno as AcNo,DestAcHolder as AcName,EcsTransAmount as Amount,operator as Opr  from ecsrbifiledtl where " & mStr & " ECSTransCode = 66  and " & oDailyTrans.GetIsNullForSQL & "(authorised,0)=0  and status <> 9 and operator <>'" & mSafeOperator & "' order by Auto "
                Else
                    strSql = dbHelper.GetSelectQuery("ecsrbifiledtl") & " where " & mStr & " ECSTransCode = 66  and " & oDailyTrans.GetIsNullForSQL & "(authorised,0)=0  and status <> 9 and operator <>'" & mSafeOperator & "' order by Auto "
                End If
            End If
            GetRecordForGlobalAutho = oDailyTrans.GetRecord(strSql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForGlobalAutho", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numeric columns and ""
    ''' for string columns; only the date keeps DBNull. Does nothing when rsMain has no rows. Values
    ''' pass through IIf as Object and are converted late-bound to each property's type, so a value
    ''' that cannot convert raises an error that is rethrown below.
    ''' </summary>
    Private Sub FillProperties()
        Dim dr As DataRow
        Try

            If rsMain.Rows.Count > 0 Then
                With rsMain
                    dr = .Rows(0)
                    Auto_Renamed = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
                    ECSFileAuto = IIf(IsDBNull(dr("ECSFileAuto")), 0, dr("ECSFileAuto"))
                    ECSTransDate = IIf(IsDBNull(dr("ECSTransDate")), System.DBNull.Value, dr("ECSTransDate"))
                    ECSTransCode = IIf(IsDBNull(dr("ECSTransCode")), 0, dr("ECSTransCode"))
                    ECSTransAmount = IIf(IsDBNull(dr("ECSTransAmount")), 0, dr("ECSTransAmount"))
                    LedgerNo = IIf(IsDBNull(dr("LedgerNo")), "", dr("LedgerNo"))
                    DestAcHolder = IIf(IsDBNull(dr("DestAcHolder")), "", dr("DestAcHolder"))
                    DestAcType = IIf(IsDBNull(dr("DestAcType")), 0, dr("DestAcType"))
                    DestAcno = IIf(IsDBNull(dr("DestAcno")), "", dr("DestAcno"))
                    DestSortCode = IIf(IsDBNull(dr("DestSortCode")), "", dr("DestSortCode"))
                    UserNumber = IIf(IsDBNull(dr("UserNumber")), 0, dr("UserNumber"))
                    UserName = IIf(IsDBNull(dr("UserName")), "", dr("UserName"))
                    UserDebit = IIf(IsDBNull(dr("UserDebit")), "", dr("UserDebit"))
                    ItemSeqNo = IIf(IsDBNull(dr("ItemSeqNo")), "", dr("ItemSeqNo"))
                    CheckSum = IIf(IsDBNull(dr("CheckSum")), "", dr("CheckSum"))
                    UserShortName = IIf(IsDBNull(dr("UserShortName")), "", dr("UserShortName"))
                    Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
                    Authorised = IIf(IsDBNull(dr("Authorised")), 0, dr("Authorised"))
                    Operator_Renamed = IIf(IsDBNull(dr("Operator")), "", dr("Operator"))
                    Supervisor = IIf(IsDBNull(dr("Supervisor")), "", dr("Supervisor"))

                    EntryGenerated = IIf(IsDBNull(dr("EntryGenerated")), 0, dr("EntryGenerated"))
                    Reason = IIf(IsDBNull(dr("Reason")), "", dr("Reason"))
                    InvalidAcno = IIf(IsDBNull(dr("InvalidAcno")), "", dr("InvalidAcno"))
                    BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))

                    ReturnCharge = IIf(IsDBNull(dr("ReturnCharge")), 0, dr("ReturnCharge"))
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties: a numeric property of 0 or a string of "" is written as NULL.
    ''' Status, Authorised, ReturnCharge and ECSTransDate are written unchanged. For example,
    ''' DestAcType 0 is saved as NULL and comes back as 0 on the next FillProperties, so a load-save
    ''' round trip keeps the property values. Nothing is written when rsMain has no rows, which is
    ''' why an insert first adds a blank row.
    ''' </summary>
    Private Sub FillRs()

        Dim drMain As DataRow
        Try
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    drMain = .Rows(0)

                    drMain("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
                    drMain("ECSFileAuto") = IIf(ECSFileAuto = 0, System.DBNull.Value, ECSFileAuto)
                    drMain("ECSTransDate") = ECSTransDate
                    drMain("ECSTransCode") = IIf(ECSTransCode = 0, System.DBNull.Value, ECSTransCode)
                    drMain("ECSTransAmount") = IIf(ECSTransAmount = 0, System.DBNull.Value, ECSTransAmount)
                    drMain("LedgerNo") = IIf(LedgerNo = "", System.DBNull.Value, LedgerNo)
                    drMain("DestAcHolder") = IIf(DestAcHolder = "", System.DBNull.Value, DestAcHolder)
                    drMain("DestAcType") = IIf(DestAcType = 0, System.DBNull.Value, DestAcType)
                    drMain("DestAcno") = IIf(DestAcno = "", System.DBNull.Value, DestAcno)
                    drMain("DestSortCode") = IIf(DestSortCode = "", System.DBNull.Value, DestSortCode)
                    drMain("UserNumber") = IIf(UserNumber = 0, System.DBNull.Value, UserNumber)
                    drMain("UserName") = IIf(UserName = "", System.DBNull.Value, UserName)
                    drMain("UserDebit") = IIf(UserDebit = "", System.DBNull.Value, UserDebit)
                    drMain("ItemSeqNo") = IIf(ItemSeqNo = "", System.DBNull.Value, ItemSeqNo)
                    drMain("CheckSum") = IIf(CheckSum = "", System.DBNull.Value, CheckSum)
                    drMain("UserShortName") = IIf(UserShortName = "", System.DBNull.Value, UserShortName)
                    drMain("Status") = Status
                    drMain("Authorised") = Authorised
                    drMain("Operator") = IIf(Operator_Renamed = "", System.DBNull.Value, Operator_Renamed)
                    drMain("Supervisor") = IIf(Supervisor = "", System.DBNull.Value, Supervisor)

                    drMain("EntryGenerated") = IIf(EntryGenerated = 0, System.DBNull.Value, EntryGenerated)
                    drMain("Reason") = IIf(Reason = "", System.DBNull.Value, Reason)
                    drMain("InvalidAcno") = IIf(InvalidAcno = "", System.DBNull.Value, InvalidAcno)
                    drMain("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                    drMain("ReturnCharge") = ReturnCharge

                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current properties. On insert it fetches an empty result that carries the table's
    ''' columns, adds one blank row and fills it; because GetRecord finds no rows there, the
    ''' caller's properties survive. On update it needs a record already in rsMain from GetRecord or
    ''' GetRecordForAutho, otherwise Rows(0) fails. After a successful save the properties are
    ''' refreshed from rsMain as the data layer left it. Returns the result of the last save
    ''' attempted; UpdateMode is passed ByRef but not changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim UpdateFlag As Boolean
        Dim oData As dECSRBIFileDtl
        Dim Status As Short
        Dim mWorkingDate As Object

        bFieldsUpdated = False

        Try

            oData = New dECSRBIFileDtl

            mWorkingDate = FetchWorkingDate(BranchCode)
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(dbHelper.GetSelectQuery("ecsrbifiledtl") & " where 1=2")
                Dim dr As DataRow
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)

            ElseIf UpdateMode = EnumClass.DataUpdateEnum.Update Then
                ' On update the branch is taken back from the loaded row, so a BranchCode property
                ' changed by the caller is not saved.
                BranchCode = rsMain.Rows(0)("BranchCode")
                Status = Authorised
                ' An item with Authorised 0 is saved with Authorised 2 unless blnPass or blnReject
                ' is set; items with any other value keep it.
                If Not blnPass And Not blnReject Then
                    If Authorised = 0 Then
                        Authorised = 2
                    End If
                End If
            End If

            ' FillRs copies the properties into the row, so it must follow the Authorised change
            ' above for that change to be written.
            FillRs()

            UpdateFlag = oData.InsertUpdateRecord(rsMain)

            If UpdateFlag Then

                ' Reloads the properties so values the data layer put on the row during the save
                ' are visible to the caller.
                FillProperties()

                If Not blnPass And Not blnReject Then
                    If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                        ' Saves a second time, with Authorised forced to 2 in the row, only when
                        ' bFieldsUpdated is True and the reloaded Authorised is still 0.
                        If bFieldsUpdated And Authorised = 0 Then
                            rsMain.Rows(0)("Authorised") = 2
                            UpdateFlag = oData.InsertUpdateRecord(rsMain)
                        End If
                    End If
                End If

            End If

            bFieldsUpdated = False
            InsertUpdateRecord = UpdateFlag

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            oData = Nothing
        End Try

    End Function

    Private Function GetDoubleValue(ByVal s As Object) As Double
        Try
            GetDoubleValue = Convert.ToDouble(s.ToString().Trim)
        Catch ex As Exception
            GetDoubleValue = 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest auto in mTableName plus one; for example, autos 1, 2 and 7 give 8. The
    ''' null substitution makes an empty table give 0 + 1 = 1. The table name is concatenated into
    ''' the SQL and the result is returned as Single.
    ''' </summary>
    Function GetNextAuto(ByVal mTableName As String) As Single
        Dim rs As DataTable
        Dim strSql As String
        Dim oData As New dECSRBIFileDtl
        Try
            strSql = "select " & oData.GetIsNullForSQL & "(max(auto),0) +1 as lAuto from " & mTableName

            rs = oData.GetRecord(strSql)
            If rs.Rows.Count <> 0 Then
                GetNextAuto = rs.Rows(0).Item("lAuto")
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Posts one ECS item as up to two vouchers for the same amount with opposite natures: the
    ''' customer leg on mAcno and the contra leg on the clearing account mClgAcno. blnGlobalGLVch
    ''' and blnForGlobalVchonly choose which legs this call posts. Returns True only when it reaches
    ''' the end; a zero amount, a missing account or a failed debit check leaves it False. mErrStr
    ''' receives ErrorStr only on those early exits, because the success path leaves through Exit
    ''' Function before that assignment.
    ''' </summary>
    Function UpdateECSTransaction(ByVal mBranchCode As Integer, ByVal mTerminalId As Integer, _
                                 ByVal mCRDR As Long, _
                                 ByVal mAcno As Long, ByVal Mamount As Double, _
                                 ByVal mClgAcno As Long, ByVal mClgtype As Integer, _
                                 ByVal mUserRefNo As String, _
                                 Optional ByVal blnGlobalGLVch As Boolean = False, _
                                 Optional ByVal mECSAmt As Decimal = 0, _
                                 Optional ByVal blnForGlobalVchonly As Boolean = False, _
                                 Optional ByVal mECSGLSuspense As Double = 0, Optional ByVal blnSuspenseValid As Boolean = False, _
                                 Optional ByRef mErrStr As String = "") As Boolean

        Dim oDailyTrans As bDailyTransactions
        Dim Accounts As bAccounts
        Dim blnOK As Boolean
        Try
            oDailyTrans = New bDailyTransactions
            Dim UpdateMode As EnumClass.DataUpdateEnum

            Dim UpdateOK As Boolean

            ' A zero amount posts nothing and returns False.
            If Mamount = 0 Then
                Exit Try
            End If

            ' The customer leg is skipped when blnForGlobalVchonly is True.
            If blnForGlobalVchonly = False Then

                Accounts = oDailyTrans.Accounts
                ' When the account is not found, the message is appended and neither leg is
                ' posted.
                blnOK = Accounts.GetRecord(mAcno, Nothing, 0, 0, True, True)
                If blnOK = False Then
                    ErrorStr = ErrorStr & "Account Number not found" & "|"
                    oDailyTrans = Nothing
                    Exit Try
                End If

                oDailyTrans.InitTrn()
                oDailyTrans.AcNo = mAcno
                oDailyTrans.Amount = Mamount
                oDailyTrans.BranchCode = mBranchCode
                ' Code 22 posts CashCredit on the customer account and any other code posts
                ' TransferDebit. The block below sets the same natures again and adds "ECS from
                ' <mUserRefNo>" as particulars only for 22 and 66, so other codes keep whatever
                ' particulars InitTrn left.
                If mCRDR = 22 Then
                    oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.CashCredit
                Else
                    oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.TransferDebit
                End If
                oDailyTrans.AcType = oDailyTrans.Accounts.AcType
                oDailyTrans.Amount = Mamount
                oDailyTrans.TrnType = 9
                If mCRDR = 22 Then
                    oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.CashCredit
                    oDailyTrans.TrnType = 9
                    oDailyTrans.Particulars = "ECS from " & mUserRefNo & ""
                ElseIf mCRDR = 66 Then
                    oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.TransferDebit
                    oDailyTrans.TrnType = 9
                    oDailyTrans.Particulars = "ECS from " & mUserRefNo & ""
                End If
                oDailyTrans.EntryNode = mTerminalId
                oDailyTrans.Authorised = 1
                oDailyTrans.OperatorID = mvarAuthoOperator
                oDailyTrans.Supervisor = mvarAuthoOperator
                oDailyTrans.AuthorisationNode = mTerminalId
                oDailyTrans.AuthorisationTime = Now
                oDailyTrans.LedgerNumber = oDailyTrans.Accounts.Ledger
                oDailyTrans.VoucherNumber = 1
                oDailyTrans.VoucherTakenFrom = EnumClass.ModuleTypesEnum.Daily
                oDailyTrans.VoucherType = EnumClass.VoucherTypesEnum.BRICS
                ' Zero means no batch or scroll yet, so the transaction object's own values stand
                ' for the first posting.
                If mTDBatchNumber > 0 Then
                    oDailyTrans.TDBatchNumber = mTDBatchNumber
                End If
                If mScrollID > 0 Then

                    oDailyTrans.ScrollID = mScrollID
                End If

                oDailyTrans.TrnProcessType = 5 ' ECS will not be purged ever
                oDailyTrans.DepositNumber = 0
                oDailyTrans.SystemGenerated = 1
                oDailyTrans.CurrencyCode = oDailyTrans.Accounts.CurrencyCode


                ' Only code 66 goes through IsValid, IsPassing and IsBalanceShort. Any failure
                ' appends the object's error, passing and warning messages and returns False
                ' before either leg is posted. Other codes are posted without these checks.
                If mCRDR = 66 Then

                    If oDailyTrans.IsValid Then
                        If Not oDailyTrans.IsPassing(0, mvarAuthoOperator, "") Then
                            UpdateOK = False
                            ErrorStr = ErrorStr & oDailyTrans.ErrorStr
                            ErrorStr = ErrorStr & oDailyTrans.PassingMessages & oDailyTrans.WarningMessages
                            oDailyTrans = Nothing
                            Exit Try
                        Else
                            If oDailyTrans.IsBalanceShort Then
                                UpdateOK = False
                                ErrorStr = ErrorStr & oDailyTrans.ErrorStr
                                ErrorStr = ErrorStr & oDailyTrans.PassingMessages & oDailyTrans.WarningMessages
                                oDailyTrans = Nothing
                                Exit Try
                            Else
                                UpdateOK = True
                            End If
                        End If
                    Else
                        UpdateOK = False
                        ErrorStr = ErrorStr & oDailyTrans.ErrorStr
                        ErrorStr = ErrorStr & oDailyTrans.PassingMessages & oDailyTrans.WarningMessages
                        oDailyTrans = Nothing
                        Exit Try
                    End If
                Else
                    UpdateOK = True
                End If
                If UpdateOK = True Then
                    UpdateMode = EnumClass.DataUpdateEnum.Insert
                    oDailyTrans.InsertUpdateRecord(UpdateMode)
                End If

                ' Copies back the batch and scroll the customer leg received, so the contra leg
                ' below and later calls on this instance use them.
                mTDBatchNumber = oDailyTrans.TDBatchNumber
                mScrollID = oDailyTrans.ScrollID
            End If

            ' The contra leg runs unless blnGlobalGLVch is True and blnForGlobalVchonly is False.
            ' With blnForGlobalVchonly True it is the only leg and carries the global particulars
            ' text. For example, a 500 item with code 22 posts CashCredit 500 on mAcno and
            ' TransferDebit 500 on mClgAcno.
            If blnGlobalGLVch = False Or blnForGlobalVchonly Then
                ' Reuses the same object after InitTrn. Account type is fixed at 1, and batch and
                ' scroll come from the fields, which on a global-only call hold whatever earlier
                ' calls left there.
                oDailyTrans.InitTrn()
                Accounts = oDailyTrans.Accounts
                blnOK = Accounts.GetRecord(mClgAcno, Nothing, 0, 0, True, True)
                If blnOK = False Then
                    ErrorStr = ErrorStr & "Account Number not found" & "|"
                    oDailyTrans = Nothing
                    Exit Try
                End If
                oDailyTrans.VoucherNumber = 1
                If mCRDR <> 22 Then
                    oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.CashCredit
                Else
                    oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.TransferDebit
                End If
                oDailyTrans.TrnType = 9
                oDailyTrans.AcType = 1
                oDailyTrans.AcNo = mClgAcno
                oDailyTrans.ChequeNumber = 0
                oDailyTrans.Amount = Mamount
                oDailyTrans.LedgerNumber = oDailyTrans.Accounts.Ledger
                oDailyTrans.BranchCode = mBranchCode
                oDailyTrans.OperatorID = mvarAuthoOperator
                oDailyTrans.Supervisor = mvarAuthoOperator
                oDailyTrans.EntryNode = mTerminalId
                If blnForGlobalVchonly = True Then
                    oDailyTrans.Particulars = "ECS Clearing Contra Global Voucher"
                Else
                    oDailyTrans.Particulars = "ECS Clearing Contra in A/c " & mAcno
                End If
                oDailyTrans.EntryNode = mTerminalId
                oDailyTrans.Authorised = 1
                oDailyTrans.AuthorisationNode = mTerminalId
                oDailyTrans.AuthorisationTime = Now
                oDailyTrans.VoucherTakenFrom = EnumClass.ModuleTypesEnum.Daily
                oDailyTrans.VoucherType = EnumClass.VoucherTypesEnum.BRICS
                oDailyTrans.TrnProcessType = 5 ' ECS will not be purged ever 
                oDailyTrans.DepositNumber = 0

                oDailyTrans.SystemGenerated = 1

                oDailyTrans.TDBatchNumber = mTDBatchNumber
                oDailyTrans.ScrollID = mScrollID
                UpdateMode = EnumClass.DataUpdateEnum.Insert

                oDailyTrans.InsertUpdateRecord(UpdateMode)
            End If

            UpdateECSTransaction = True

            oDailyTrans = Nothing
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateECSTransaction", gModuleName)

        Finally
            oDailyTrans = Nothing
        End Try
        mErrStr = ErrorStr
    End Function
    ''' <summary>
    ''' Delegates to the data layer and passes the Supervisor property as the authorising
    ''' supervisor, so it must be set before the call. The reject flag, reason and return charges
    ''' pass through unchanged.
    ''' </summary>
    Function markECSAuthorised(ByVal mauto As Double, ByVal mBranchCode As Integer, Optional ByVal mReject As Boolean = False, Optional ByVal mReason As String = "", Optional ByVal pReturnCharges As Decimal = 0) As Boolean
        Dim oLod As dECSRBIFileDtl
        Try
            oLod = New dECSRBIFileDtl

            markECSAuthorised = oLod.markECSAuthorised(mauto, mBranchCode, mvarSupervisor, mReject, mReason, pReturnCharges)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "markECSAuthorised", gModuleName)
        Finally
            oLod = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data layer with mIsCredit passed as-is.
    ''' </summary>
    Public Function GetECSReturnReason(ByVal mIsCredit As Boolean) As DataTable
        Dim oLoad As dECSRBIFileDtl
        Try
            oLoad = New dECSRBIFileDtl
            GetECSReturnReason = oLoad.GetECSReturnReason(mIsCredit)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetECSReturnReason", gModuleName)
        Finally
            oLoad = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Debits an ECS return charge from mAcno and credits the same amount to the charges account
    ''' mChgPLAcno. It debits only as much as the account's withdrawable fund allows and records any
    ''' shortfall as a pending charge. Mamount is ByRef and on return holds the amount actually
    ''' debited. For example, a charge of 100 with 30 withdrawable debits 30, credits 30 and records
    ''' a pending charge of total 100 and pending 70. Returns True only after both legs are posted.
    ''' </summary>
    Function GenerateECSreturnChargesVoucher(ByVal mBranchCode As Integer, ByVal mTerminalId As Integer, _
                                   ByVal mAcno As Long, ByRef Mamount As Double, _
                                   ByVal mChgPLAcno As Long, _
                                   ByVal mECSreturnReason As String, ByVal mWorkingdate As Object, Optional ByVal mChgNo As Integer = 0) As Boolean
        Dim oDailyTrans As bDailyTransactions
        Dim Accounts As bAccounts
        Dim blnOK As Boolean, blnPass As Boolean
        Try
            oDailyTrans = New bDailyTransactions
            Dim UpdateMode As EnumClass.DataUpdateEnum
            Dim mAvlFund As Decimal, mTotalChg As Decimal, mPendingChg As Decimal
            Dim lClgTDBatchNumber As Integer, lClgScrollID As Integer


            ' A zero charge posts nothing and returns False.
            If Mamount = 0 Then
                Exit Try
            End If
            Accounts = oDailyTrans.Accounts
            blnOK = Accounts.GetRecord(mAcno, Nothing, 0, 0, True, True)
            If blnOK = False Then
                ErrorStr = ErrorStr & "Account Number not found" & "|"
                oDailyTrans = Nothing
                Exit Try
            End If
            mAvlFund = oDailyTrans.Accounts.AccountMaster.WithdrawableFund
            ' A negative fund counts as 0, so with a fund of -20 and a charge of 100, the whole
            ' 100 becomes pending and Mamount drops to 0. When the fund covers the charge,
            ' mTotalChg and mPendingChg stay 0 and no pending record is written.
            If Mamount > mAvlFund Then
                If mAvlFund < 0 Then
                    mAvlFund = 0
                End If
                mTotalChg = Mamount
                mPendingChg = Mamount - mAvlFund
                Mamount = mAvlFund
            End If
            ' When nothing can be debited, only the pending record is written and the method
            ' returns False.
            If Mamount = 0 Then
                AddRecToPendingCharges(mBranchCode, mAcno, mWorkingdate, mTotalChg, mPendingChg, mChgNo, mTerminalId, mChgPLAcno)
                Exit Try
            End If
            oDailyTrans.InitTrn()
            oDailyTrans.AcNo = mAcno
            oDailyTrans.TrnDate = mWorkingdate
            oDailyTrans.Amount = Mamount
            oDailyTrans.BranchCode = mBranchCode
            oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.TransferDebit
            oDailyTrans.AcType = oDailyTrans.Accounts.AcType
            oDailyTrans.Amount = Mamount
            oDailyTrans.TrnType = 15
            oDailyTrans.Particulars = "ECS Return Charges :" & mECSreturnReason.Trim
            oDailyTrans.EntryNode = mTerminalId
            oDailyTrans.Authorised = 1
            oDailyTrans.OperatorID = mvarAuthoOperator
            oDailyTrans.Supervisor = mvarAuthoOperator
            oDailyTrans.AuthorisationNode = mTerminalId
            oDailyTrans.AuthorisationTime = Now
            oDailyTrans.LedgerNumber = oDailyTrans.Accounts.Ledger
            oDailyTrans.VoucherNumber = 1
            oDailyTrans.VoucherTakenFrom = EnumClass.ModuleTypesEnum.Daily
            oDailyTrans.VoucherType = EnumClass.VoucherTypesEnum.ICBS
            oDailyTrans.TrnProcessType = 5   ' ECS will not be purged ever 
            oDailyTrans.DepositNumber = 0
            oDailyTrans.SystemGenerated = 1
            oDailyTrans.CurrencyCode = oDailyTrans.Accounts.CurrencyCode

            ' On failed validation nothing is posted, but any shortfall is still recorded as
            ' pending.
            If Not oDailyTrans.IsValid Then
                ErrorStr = ErrorStr & oDailyTrans.ErrorStr
                oDailyTrans = Nothing
                If mPendingChg > 0 Then
                    AddRecToPendingCharges(mBranchCode, mAcno, mWorkingdate, mTotalChg, mPendingChg, mChgNo, mTerminalId, mChgPLAcno)
                End If
                Exit Try
            End If
            ' blnPass is a local that is set True just before the test, so a valid debit is always
            ' inserted.
            blnPass = True
            If blnPass Then
                UpdateMode = EnumClass.DataUpdateEnum.Insert
                oDailyTrans.InsertUpdateRecord(UpdateMode)
                ' The debit leg's batch and scroll are kept so the credit leg below is posted
                ' under the same numbers.
                lClgTDBatchNumber = oDailyTrans.TDBatchNumber
                lClgScrollID = oDailyTrans.ScrollID
                If mPendingChg > 0 Then
                    AddRecToPendingCharges(mBranchCode, mAcno, mWorkingdate, mTotalChg, mPendingChg, mChgNo, mTerminalId, mChgPLAcno)
                End If
            End If

            oDailyTrans.InitTrn()
            Accounts = oDailyTrans.Accounts
            ' If the charges account is not found, the debit above has already been posted; the
            ' message is appended and False is returned.
            blnOK = Accounts.GetRecord(mChgPLAcno, Nothing, 0, 0, True, True)
            If blnOK = False Then
                ErrorStr = ErrorStr & "Account Number not found" & "|"
                oDailyTrans = Nothing
                Exit Try
            End If
            oDailyTrans.VoucherNumber = 1
            oDailyTrans.TrnDate = mWorkingdate
            oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.CashCredit
            oDailyTrans.TrnType = 3
            oDailyTrans.AcType = 1
            oDailyTrans.AcNo = mChgPLAcno
            oDailyTrans.ChequeNumber = 0
            ' The credit uses the capped amount, so both legs match.
            oDailyTrans.Amount = Mamount
            oDailyTrans.LedgerNumber = oDailyTrans.Accounts.Ledger
            oDailyTrans.BranchCode = mBranchCode
            oDailyTrans.OperatorID = mvarAuthoOperator
            oDailyTrans.Supervisor = mvarAuthoOperator
            oDailyTrans.EntryNode = mTerminalId
            oDailyTrans.Particulars = "ECS PL Charges From A/c : " & mAcno
            oDailyTrans.EntryNode = mTerminalId
            oDailyTrans.Authorised = 1
            oDailyTrans.AuthorisationNode = mTerminalId
            oDailyTrans.AuthorisationTime = Now
            oDailyTrans.VoucherTakenFrom = EnumClass.ModuleTypesEnum.Daily
            oDailyTrans.VoucherType = EnumClass.VoucherTypesEnum.ICBS
            oDailyTrans.TrnProcessType = 5    ' ECS will not be purged ever 
            oDailyTrans.DepositNumber = 0
            oDailyTrans.SystemGenerated = 1
            oDailyTrans.TDBatchNumber = lClgTDBatchNumber
            oDailyTrans.ScrollID = lClgScrollID
            UpdateMode = EnumClass.DataUpdateEnum.Insert
            oDailyTrans.InsertUpdateRecord(UpdateMode)
            GenerateECSreturnChargesVoucher = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateECSreturnChargesVoucher", gModuleName)

        Finally
            oDailyTrans = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes one bPendingCharges record for the uncollected part of a charge, numbered with the
    ''' next auto from dPendingCharges. CollectedAmount is total minus pending; for example, a total
    ''' of 100 with 70 pending gives 30. Operator and supervisor come from the AuthoOperator field.
    ''' </summary>
    Private Function AddRecToPendingCharges(ByVal pBranchCode As Integer, ByVal mAcNo As Double, _
                                             ByVal mChgDate As Object, ByVal mTotalChg As Decimal, _
                                             ByVal mPendingChg As Decimal, ByVal mChargesNo As Integer, _
                                             ByVal mTerminalId As Integer, ByVal mChargesPlAcNo As Double) As Boolean
        Dim oChgCalc As dChargeCalc
        Dim oPendingCharges As dPendingCharges
        Dim oLoad As bPendingCharges
        Dim mAuto As Integer
        Try
            oChgCalc = New dChargeCalc
            oLoad = New bPendingCharges
            oPendingCharges = New dPendingCharges
            mAuto = oPendingCharges.GetNextAutoForPendingCharges
            With oLoad
                .Auto_Renamed = mAuto
                .Acno = mAcNo
                .ChargesDate = mChgDate
                .Amount = mTotalChg
                .PendingAmount = mPendingChg
                .ChargesNo = mChargesNo
                .OperatorID = mvarAuthoOperator
                .Supervisor = mvarAuthoOperator
                .EntryNode = mTerminalId
                .PLAcNo = mChargesPlAcNo
                .BranchCode = pBranchCode
                .CollectedAmount = mTotalChg - mPendingChg
                AddRecToPendingCharges = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToPendingCharges", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Posts the GL reversal for a returned ECS item described by dr. Code, amount and Auto are
    ''' read with Val on their text, so a NULL or non-numeric value reads as 0. A zero amount or a
    ''' zero mECSDrRetGLAccount ends with True and nothing posted, for code 22 items too. For
    ''' example, code 66 for 250 debits the return GL 250 and credits mECSGLAcNo 250.
    ''' </summary>
    Function GenerateReturnVoucher(ByVal dr As DataRow, ByVal mBranchCode As Integer, ByVal mTerminalId As Integer, ByVal mECSSuspenseGL As Long, ByVal mECSDrRetGLAccount As Long, ByVal mECSGLAcNo As Long) As Boolean
        Dim oDailyTrans As bDailyTransactions

        Dim lECSTransAmount As Decimal, lstrUserName As String
        Dim lstrECSTransCode As Int16
        Dim lECSFileAuto As Integer
        Try

            lstrECSTransCode = Val(dr("ECSTransCode").ToString)
            lECSTransAmount = Val(dr("ECSTransAmount").ToString)
            lstrUserName = dr("UserName").ToString
            lECSFileAuto = Val(dr("Auto").ToString)

            If lECSTransAmount = 0 Then
                GenerateReturnVoucher = True
                Exit Try
            End If
            If mECSDrRetGLAccount = 0 Then
                GenerateReturnVoucher = True
                Exit Try
            End If
            oDailyTrans = New bDailyTransactions

            oDailyTrans.InitTrn()
            ' Code 22 puts the first leg on the suspense GL as CashCredit; any other code puts it
            ' on the debit-return GL as TransferDebit.
            If lstrECSTransCode = 22 Then
                oDailyTrans.AcNo = mECSSuspenseGL
            Else
                oDailyTrans.AcNo = mECSDrRetGLAccount
            End If
            oDailyTrans.Amount = lECSTransAmount
            oDailyTrans.BranchCode = mBranchCode
            oDailyTrans.TrnType = 3
            If lstrECSTransCode = 22 Then
                oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.CashCredit
            Else
                oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.TransferDebit
            End If

            oDailyTrans.Particulars = "ECS Return GL Entry, Against Trans# " & lECSFileAuto & " Ref:" & lstrUserName
            oDailyTrans.EntryNode = mTerminalId
            oDailyTrans.OperatorID = mvarAuthoOperator
            oDailyTrans.Supervisor = mvarAuthoOperator
            oDailyTrans.AuthorisationNode = mTerminalId
            oDailyTrans.AuthorisationTime = Now
            oDailyTrans.VoucherTakenFrom = EnumClass.ModuleTypesEnum.Daily
            oDailyTrans.VoucherType = EnumClass.VoucherTypesEnum.CA
            oDailyTrans.Authorised = 1
            oDailyTrans.TrnProcessType = 5 ' ECS will not be purged ever 
            oDailyTrans.SystemGenerated = 1
            oDailyTrans.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)


            ' The second leg reuses the object without InitTrn and sets only account, nature and
            ' type; amount, branch, particulars and authorisation fields are not set again.
            oDailyTrans.AcNo = mECSGLAcNo
            If lstrECSTransCode <> 22 Then
                oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.CashCredit
            Else
                oDailyTrans.CrDr = EnumClass.TransactionNatureEnum.TransferDebit
            End If
            oDailyTrans.TrnType = 3
            oDailyTrans.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

            GenerateReturnVoucher = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateReturnVoucher", gModuleName)
        Finally
            oDailyTrans = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks an ECS item against the customer's mandate: an ecsmandate row with authorised 1 and
    ''' status not 9 for the account, user number and the BranchCode property, which must be set
    ''' first. Only the first matching row is checked. Returns True by jumping to markOK. Each
    ''' failing check sets mStatusMsg and leaves through Exit Try with the result still False.
    ''' mStatusMsg is not cleared on success.
    ''' </summary>
    Public Function CheckUserMandate(ByVal mAcno As Double, ByVal mUserNo As Integer, _
                            ByVal mAmt As Double, ByVal mValiddate As Date, ByVal mWorkingDate As Object, ByRef mStatusMsg As String) As Boolean
        Dim rs As DataTable
        Dim strSql As String
        Dim oECS As dECSRBIFileDtl
        Try
            oECS = New dECSRBIFileDtl
            strSql = dbHelper.GetSelectQuery("ecsmandate") & " where Acno=" & mAcno & " and userNumber=" & mUserNo & " and status<>9 and " & oECS.GetIsNullForSQL & "(authorised,0)=1 and branchcode = " & mvarBranchCode
            rs = oECS.GetRecord(strSql)
            If rs.Rows.Count > 0 Then
                ' An amount equal to the limit passes; only a larger amount fails. The "#.00"
                ' format shows 0.5 as .50.
                If CDbl(rs.Rows(0).Item("LimitAmount")) < mAmt Then
                    mStatusMsg = "(" & Format(mAmt, "#.00") & ") Amount is more then Limit Amount (" & Format(rs.Rows(0).Item("LimitAmount"), "#.00") & ") Given By Party In ECS Mandate"
                    Exit Try
                End If
                ' The mandate is treated as expired when validupto is earlier than mValiddate; the
                ' same day passes.
                If CDate(rs.Rows(0).Item("validupto")) < mValiddate Then
                    mStatusMsg = "ECS Validity Expire as per set in ECS Mandate"
                    Exit Try
                End If
                ' A NULL or non-date execution date skips the frequency check. Otherwise the
                ' working date must be later than the last execution plus the ECSFreq interval:
                ' none for 0 or 1, seven days for 2, one month for 3, one quarter for 4, six
                ' months for 5 and one year for 6; other values skip the check. For example,
                ' ECSFreq 3 with a last execution on 15 Jan rejects a working date of 15 Feb and
                ' accepts 16 Feb.
                If Not IsDBNull(rs.Rows(0).Item("ECSExecutionDate")) AndAlso IsDate(rs.Rows(0).Item("ECSExecutionDate")) Then
                    Select Case Val(rs.Rows(0).Item("ECSFreq"))
                        Case 0, 1
                            If CDate(mWorkingDate) > CDate(rs.Rows(0).Item("ECSExecutionDate")) Then
                                GoTo markOK
                            Else
                                ' The en-US culture keeps the month abbreviation in English
                                ' whatever the machine culture is.
                                mStatusMsg = "ECS Execution Already Done For Given A/c on " & CDate(rs.Rows(0).Item("ECSExecutionDate")).ToString("dd/MMM/yyyy", New Globalization.CultureInfo("en-US"))
                                Exit Try
                            End If
                        Case 2
                            If CDate(mWorkingDate) > DateAdd(DateInterval.Day, 7, CDate(rs.Rows(0).Item("ECSExecutionDate"))) Then
                                GoTo markOK
                            Else
                                mStatusMsg = "ECS Execution Already Done For Given A/c in a Week on " & CDate(rs.Rows(0).Item("ECSExecutionDate")).ToString("dd/MMM/yyyy", New Globalization.CultureInfo("en-US"))
                                Exit Try
                            End If

                        Case 3
                            ' DateAdd clamps to month end, so a last execution on 31 Jan allows
                            ' the next one from the day after 28 or 29 Feb.
                            If CDate(mWorkingDate) > DateAdd(DateInterval.Month, 1, CDate(rs.Rows(0).Item("ECSExecutionDate"))) Then
                                GoTo markOK
                            Else
                                mStatusMsg = "ECS Execution Already Done For Given A/c in a Month on " & CDate(rs.Rows(0).Item("ECSExecutionDate")).ToString("dd/MMM/yyyy", New Globalization.CultureInfo("en-US"))
                                Exit Try
                            End If
                        Case 4
                            If CDate(mWorkingDate) > DateAdd(DateInterval.Quarter, 1, CDate(rs.Rows(0).Item("ECSExecutionDate"))) Then
                                GoTo markOK
                            Else
                                mStatusMsg = "ECS Execution Already Done For Given A/c in a Quarter on " & CDate(rs.Rows(0).Item("ECSExecutionDate")).ToString("dd/MMM/yyyy", New Globalization.CultureInfo("en-US"))
                                Exit Try
                            End If
                        Case 5
                            If CDate(mWorkingDate) > DateAdd(DateInterval.Month, 6, CDate(rs.Rows(0).Item("ECSExecutionDate"))) Then
                                GoTo markOK
                            Else
                                mStatusMsg = "ECS Execution Already Done For Given A/c in a Half Year on " & CDate(rs.Rows(0).Item("ECSExecutionDate")).ToString("dd/MMM/yyyy", New Globalization.CultureInfo("en-US"))
                                Exit Try
                            End If
                        Case 6
                            If CDate(mWorkingDate) > DateAdd(DateInterval.Year, 1, CDate(rs.Rows(0).Item("ECSExecutionDate"))) Then
                                GoTo markOK
                            Else
                                mStatusMsg = "ECS Execution Already Done For Given A/c in a Year on " & CDate(rs.Rows(0).Item("ECSExecutionDate")).ToString("dd/MMM/yyyy", New Globalization.CultureInfo("en-US"))
                                Exit Try
                            End If

                    End Select
                End If
                GoTo markOK

            Else
                ' No authorised mandate row for this account, user and branch means the item
                ' fails.
                mStatusMsg = "User Mandate not entered for Given a/c and User"
                CheckUserMandate = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckUserMandate", gModuleName)
        Finally
            oECS = Nothing
            rs = Nothing
        End Try

        ' Failed checks end here; the label below is entered only by GoTo.
        Exit Function
markOK:
        CheckUserMandate = True
    End Function
    ''' <summary>
    ''' Delegates to the data layer with the arguments unchanged; pCrDr defaults to 0.
    ''' </summary>
    Public Function GenerateECSReturnAscii(ByVal pBranchCode As String, ByVal toBrCode As Integer, ByVal pTrnDate As Object, Optional ByVal pCrDr As Int16 = 0) As DataTable
        Dim oData As dECSRBIFileDtl

        Try

            oData = New dECSRBIFileDtl
            GenerateECSReturnAscii = oData.GenerateECSReturnAscii(pBranchCode, toBrCode, pTrnDate, pCrDr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateECSReturnAscii", gModuleName)
        Finally
            oData = Nothing
        End Try
    End Function

End Class
