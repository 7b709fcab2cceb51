' Holds one PDC transaction header and its cheque detail collection, and moves it between the
' properties and a DataTable that dPDCTransaction loads and saves. GetRecord fills rsMain and
' copies its first row into the properties. InsertUpdateRecord copies the properties back, saves
' the header, reloads it and then saves the details under the header's AutoNo. Pass and Reject
' authorise a loaded record through the same save path. IsOverMergingIntoBookingClg walks pending
' cheques and posts each one as an authorised clearing credit, splitting cash-credit recoveries
' across loan heads. Every load overwrites the shared properties, so callers must reload before
' saving.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bPDCTransaction
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to every LANVOVEXError call together with the method name, so each rethrown exception
    ''' is tagged with this class and method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPDCTransaction"
    ''' <summary>
    ''' The table from the last GetRecord. FillProperties reads its first row, FillRs writes that
    ''' same row, and InsertUpdateRecord sends the whole table to the data layer.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Holds a single message from GetRecord, Pass or Reject. IsValid instead collects several
    ''' messages, each followed by '|'.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Created once per instance and used by every query except GetrecordForLotEntryChecking, which
    ''' builds its own dPDCTransaction.
    ''' </summary>
    Private __objData As New Solroza.Banking.CBS.CBSData.dPDCTransaction

    Private ReadOnly Property objData() As Solroza.Banking.CBS.CBSData.dPDCTransaction
        Get
            Return __objData
        End Get
    End Property

    ''' <summary>
    ''' Saved after the header. Its PDCAuto is set from AutoNo on each load and after each header
    ''' save, so the details point at the header.
    ''' </summary>
    Private mvarPDCTrnDtlColl As New bPDCTransactionDetColl

    Public ReadOnly Property PDCTrnDtlColl() As bPDCTransactionDetColl
        Get
            Return mvarPDCTrnDtlColl
        End Get
    End Property

    Private mvarAutoNo As Long
    Public Property AutoNo() As Long
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal vNewValue As Long)
            mvarAutoNo = vNewValue
        End Set
    End Property
    Private mvarAcNo As Long
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal vNewValue As Long)
            mvarAcNo = vNewValue
        End Set
    End Property
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' TrnDate and EntryTime are typed Object so they can hold whatever GetDateFromDB returns.
    ''' GetDateForDB converts them back when the row is written.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarTotalAmount As Decimal
    Private mvarNoOfCheques As Integer
    Private mvarCollAgentCode As Integer
    Private mvarTrnType As Short
    Private mvarClgType As Short
    Private mvarBankCode As Integer
    ''' <summary>
    ''' Only GetOtherDetails fills the two name fields, and no row column feeds them.
    ''' </summary>
    Private mvarBankName As String
    Private mvarClgBranch As Integer
    Private mvarClgBranchName As String
    Private mvarDrawerName As String
    Private mvarRemarks As String
    Private mvarStatus As Short
    Private mvarOpr As Integer
    Private mvarSpr As Integer
    Private mvarEntryNode As Integer
    Private mvarEntryTime As Object
    Private mvarAuthorised As Short
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal vNewValue As Object)
            mvarTrnDate = vNewValue
        End Set
    End Property
    Public Property TotalAmount() As Decimal
        Get
            TotalAmount = mvarTotalAmount
        End Get
        Set(ByVal vNewValue As Decimal)
            mvarTotalAmount = vNewValue
        End Set
    End Property
    Public Property NoOfCheques() As Integer
        Get
            NoOfCheques = mvarNoOfCheques
        End Get
        Set(ByVal vNewValue As Integer)
            mvarNoOfCheques = vNewValue
        End Set
    End Property
    Public Property CollAgentCode() As Integer
        Get
            CollAgentCode = mvarCollAgentCode
        End Get
        Set(ByVal vNewValue As Integer)
            mvarCollAgentCode = vNewValue
        End Set
    End Property
    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal vNewValue As Short)
            mvarTrnType = vNewValue
        End Set
    End Property
    Public Property ClgType() As Short
        Get
            ClgType = mvarClgType
        End Get
        Set(ByVal vNewValue As Short)
            mvarClgType = vNewValue
        End Set
    End Property
    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal vNewValue As Integer)
            mvarBankCode = vNewValue

        End Set
    End Property
    Public ReadOnly Property BankName() As String
        Get
            BankName = mvarBankName

        End Get
    End Property
    Public ReadOnly Property ClgBranchName() As String
        Get
            ClgBranchName = mvarClgBranchName
        End Get
    End Property

    Public Property ClgBranch() As Integer
        Get
            ClgBranch = mvarClgBranch
        End Get
        Set(ByVal vNewValue As Integer)
            mvarClgBranch = vNewValue
        End Set
    End Property
    Public Property DrawerName() As String
        Get
            DrawerName = mvarDrawerName
        End Get
        Set(ByVal vNewValue As String)
            mvarDrawerName = vNewValue
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal vNewValue As String)
            mvarRemarks = vNewValue
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vNewValue As Short)
            mvarStatus = vNewValue
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal vNewValue As Integer)
            mvarOpr = vNewValue
        End Set
    End Property
    Public Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal vNewValue As Integer)
            mvarSpr = vNewValue
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal vNewValue As Integer)
            mvarEntryNode = vNewValue
        End Set
    End Property
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal vNewValue As Object)
            mvarEntryTime = vNewValue
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal vNewValue As Short)
            mvarAuthorised = vNewValue
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vNewValue As Integer)
            mvarBranchCode = vNewValue
        End Set
    End Property

    ''' <summary>
    ''' The four loan recovery components are written only by setLoanRecValues during a merge. They
    ''' are then copied onto the clearing transaction.
    ''' </summary>
    Private mvarLoanRecPrinciple As Decimal
    Public Property LoanRecPrinciple() As Decimal
        Get
            Return mvarLoanRecPrinciple
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecPrinciple = value
        End Set
    End Property

    Private mvarLoanRecInterest As Decimal
    Public Property LoanRecInterest() As Decimal
        Get
            Return mvarLoanRecInterest
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecInterest = value
        End Set
    End Property

    Private mvarLoanRecCharges As Decimal
    Public Property LoanRecCharges() As Decimal
        Get
            Return mvarLoanRecCharges
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecCharges = value
        End Set
    End Property

    Private mvarLoanRecPenal As Decimal
    Public Property LoanRecPenal() As Decimal
        Get
            Return mvarLoanRecPenal
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecPenal = value
        End Set
    End Property

    ''' <summary>
    ''' Works on the first row of rsMain only, and does nothing when there is no table or the table
    ''' has no rows.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Nullable columns become 0 here, which matches FillRs storing values of 0 or less as NULL.
    ''' Auto, AcNo, BranchCode, TotalAmount and NoOfCheques are converted without a null check, so a
    ''' NULL in any of them raises a cast error, which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            AutoNo = CLng(dr("Auto"))
            ' Keeps the detail collection tied to the header just loaded.
            PDCTrnDtlColl.PDCAuto = CInt(AutoNo)
            AcNo = CLng(dr("AcNo"))
            Me.BranchCode = CInt(dr("BranchCode"))
            Me.TrnDate = GetDateFromDB(dr("TrnDate"))
            Me.TotalAmount = CDec(dr("TotalAmount"))
            Me.NoOfCheques = CInt(dr("NoOfCheques"))
            If dr.IsNull("CollAgentCode") Then
                Me.CollAgentCode = 0
            Else
                Me.CollAgentCode = CInt(dr("CollAgentCode"))
            End If
            If dr.IsNull("TrnType") Then
                TrnType = 0
            Else
                ' The value is converted to Integer and then to Short, so a stored value outside
                ' the Short range raises an overflow, which is rethrown.
                TrnType = CShort(CInt(dr("TrnType")))
            End If

            If dr.IsNull("ClgType") Then
                ClgType = 0
            Else
                ClgType = CShort(CInt(dr("ClgType")))
            End If

            If dr.IsNull("BankCode") Then
                BankCode = 0
            Else
                BankCode = CInt(dr("BankCode"))
            End If
            If dr.IsNull("ClgBranch") Then
                ClgBranch = 0
            Else
                ClgBranch = CInt(dr("ClgBranch"))
            End If
            ' ToString turns DBNull into an empty string, so after a load DrawerName and Remarks
            ' are never Nothing.
            Me.DrawerName = dr("DrawerName").ToString
            Me.Remarks = dr("Remarks").ToString
            If dr.IsNull("Status") Then
                Status = 0
            Else
                Status = CShort(dr("Status"))
            End If
            If dr.IsNull("Opr") Then
                Opr = 0
            Else
                Opr = CInt(dr("Opr"))
            End If
            If dr.IsNull("Spr") Then
                Spr = 0
            Else
                Spr = CInt(dr("Spr"))
            End If
            If dr.IsNull("EntryNode") Then
                EntryNode = 0
            Else
                EntryNode = CInt(dr("EntryNode"))
            End If
            Me.EntryTime = GetDateFromDB(dr("EntryTime"))
            If dr.IsNull("Authorised") Then
                Authorised = 0
            Else
                Authorised = CShort(dr("Authorised"))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties on the same row. The Auto column is not written here.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            dr("AcNo") = AcNo
            dr("BranchCode") = Me.BranchCode
            dr("TrnDate") = GetDateForDB(Me.TrnDate)
            dr("TotalAmount") = Me.TotalAmount
            dr("NoOfCheques") = Me.NoOfCheques
            ' Zero or negative codes are stored as NULL, so a save followed by a load gives 0
            ' back.
            If Me.CollAgentCode <= 0 Then
                dr("CollAgentCode") = DBNull.Value
            Else
                dr("CollAgentCode") = Me.CollAgentCode
            End If

            ' These four columns are written as they are, so a 0 is stored as 0 and not as NULL.
            dr("TrnType") = TrnType
            dr("ClgType") = ClgType
            dr("BankCode") = BankCode
            dr("ClgBranch") = ClgBranch

            dr("DrawerName") = Me.DrawerName
            dr("Remarks") = Me.Remarks
            If Status <= 0 Then
                dr("Status") = DBNull.Value
            Else
                dr("Status") = Status
            End If

            If Opr <= 0 Then
                dr("Opr") = DBNull.Value
            Else
                dr("Opr") = Opr
            End If

            If Spr <= 0 Then
                dr("Spr") = DBNull.Value
            Else
                dr("Spr") = Spr
            End If

            ' Parentheses on the property call make no difference; it reads EntryNode like the
            ' other checks.
            If EntryNode() <= 0 Then
                dr("EntryNode") = DBNull.Value
            Else
                dr("EntryNode") = EntryNode
            End If

            dr("EntryTime") = GetDateForDB(Me.EntryTime)
            If Authorised <= 0 Then
                dr("Authorised") = DBNull.Value
            Else
                dr("Authorised") = Authorised
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when no check added a message. The account check runs first and assigns
    ''' its message, because ErrorStr is still empty at that point. Branch, clearing bank and
    ''' clearing branch are checked as a chain: a link is checked only if the one before it was
    ''' found. Amount, cheque count and drawer are checked on their own. Example: TotalAmount 0 and
    ''' DrawerName of spaces gives "Trn0592 text|Trn0594 text|" and the result is False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objAcDB As bAccounts
        Dim objBranch As bBranchMaster
        Dim objbanks As bClearingBanks
        Dim objBranches As bClearingBranches

        Try
            ErrorStr = ""
            objAcDB = New bAccounts
            If Not objAcDB.GetRecord(Me.AcNo) Then
                ErrorStr = objAcDB.ErrorStr
            ElseIf Not objAcDB.IsValidAccount Then
                ErrorStr = objAcDB.ErrorStr
            End If
            objBranch = New bBranchMaster
            If Not objBranch.GetRecord(Me.BranchCode) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0589") & "|"
            Else

                objbanks = New bClearingBanks
                ' The clearing bank is looked up by the branch's CityCode together with BankCode,
                ' so the same BankCode can resolve differently for branches in different cities.
                If Not objbanks.GetRecord(objBranch.CityCode, Me.BankCode) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0590") & "|"
                Else
                    objBranches = New bClearingBranches
                    If Not objBranches.GetRecord(objBranch.CityCode, Me.BankCode, Me.ClgBranch) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0591") & "|"
                    End If
                End If

            End If

            If Me.TotalAmount <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0592") & "|"
            End If
            If Me.NoOfCheques <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0593") & "|"
            End If
            ' Nothing and whitespace-only names both fail.
            If IsNothing(Me.DrawerName) OrElse Me.DrawerName.Trim.Length = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0594") & "|"
            End If

            ' When any message exists, the function result stays at its default of False.
            If ErrorStr.Trim.Length = 0 Then
                IsValid = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objAcDB = Nothing
            objBranch = Nothing
            objbanks = Nothing
            objBranches = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks up display names along the same chain as IsValid: branch city, then clearing bank,
    ''' then clearing branch. It returns True even when a lookup fails, so an empty name is the only
    ''' sign of a miss. The names are cleared first so that values from an earlier call do not carry
    ''' over.
    ''' </summary>
    Public Function GetOtherDetails() As Boolean
        Dim objBranch As bBranchMaster
        Dim objbanks As bClearingBanks
        Dim objBranches As bClearingBranches
        Try
            mvarBankName = ""
            mvarClgBranchName = ""

            objBranch = New bBranchMaster
            If objBranch.GetRecord(Me.BranchCode) Then
                objbanks = New bClearingBanks
                If objbanks.GetRecord(objBranch.CityCode, Me.BankCode) Then
                    mvarBankName = objbanks.Name
                    objBranches = New bClearingBranches
                    If objBranches.GetRecord(objBranch.CityCode, Me.BankCode, Me.ClgBranch) Then
                        mvarClgBranchName = objBranches.Name
                    End If
                End If
            End If
            GetOtherDetails = True
        Catch ex As Exception
            ' The wrapped error is tagged "IsValid", not with this method's name.
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objBranch = Nothing
            objbanks = Nothing
            objBranches = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces rsMain with the data layer's result. On a miss it sets Trn0551 and returns False,
    ''' and the properties keep the values from any earlier load.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(pAutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For an update, rsMain must already hold the loaded record, because FillRs writes to its
    ''' first row. After the header saves, FillProperties reads the row back so AutoNo reflects what
    ''' the data layer left in it. The details are then saved in the same mode, and their result
    ''' becomes the return value.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The result is ignored. When the table for auto number 0 comes back empty,
                ' FillProperties is skipped, so the caller's property values survive, and the row
                ' added next is the first row, which FillRs fills.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
                ' New headers always start unauthorised with Status 1, whatever the caller set.
                Authorised = 0
                Status = 1
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                FillProperties()
                PDCTrnDtlColl.PDCAuto = CInt(AutoNo)
                InsertUpdateRecord = PDCTrnDtlColl.SaveCollection(UpdateMode)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Reloads the record and refuses if it is already authorised or if the approving supervisor is
    ''' the same as the operator who entered it. It then marks the record authorised and saves it
    ''' through the Update path, which also re-saves the detail collection.
    ''' </summary>
    Public Function Pass(ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Pass = False
        Try
            ErrorStr = ""
            If Not GetRecord(pAutoNo) Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            If Me.Authorised = 1 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0238")
                Exit Function
            End If
            ' Example: a record entered with Opr 12 cannot be passed with pSpr 12; the call
            ' returns False with Trn0586.
            If Me.Opr = pSpr Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0586")
                Exit Function
            End If
            Me.Authorised = 1
            Me.Spr = pSpr
            Pass = InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Only the already-authorised check applies here. Status 9 is saved together with Authorised
    ''' 1, so any later Pass or Reject on this record stops at that check.
    ''' </summary>
    Public Function Reject(ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Reject = False
        Try
            ErrorStr = ""
            If Not GetRecord(pAutoNo) Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            If Me.Authorised = 1 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0238")
                Exit Function
            End If

            Me.Status = 9
            Me.Authorised = 1
            Me.Spr = pSpr
            Reject = InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Hands the query to the data layer; any exception is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetUnauthorisedEntryList(ByVal pBranchCode As Integer, ByVal pTrnDate As Object) As DataTable
        GetUnauthorisedEntryList = Nothing
        Try
            GetUnauthorisedEntryList = objData.GetUnauthorisedEntryList(pBranchCode, pTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedEntryList", gModuleName)
        End Try
    End Function

    Public Function GetListForTransactionForClearingMerge(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pClgType As Integer, ByVal pTrnType As Integer) As DataTable
        GetListForTransactionForClearingMerge = Nothing
        Try
            GetListForTransactionForClearingMerge = objData.GetListForTransactionForClearingMerge(pBranchCode, pTrnDate, pClgType, pTrnType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTransactionForClearingMerge", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Takes its list either from strInfo, which is cast to DataTable so any other type throws, or
    ''' from GetListForTransactionForClearingMerge. Each row supplies the header auto number in
    ''' column 0, a date in column 1 and the detail serial in "SrNo". The return value is the
    ''' outcome of the last merge attempted, not of all of them. Example: if row A merges and row B
    ''' fails, the result is False even though A was posted. If no row loads, the result is False.
    ''' </summary>
    Public Function IsOverMergingIntoBookingClg(ByVal lgBranchId As Integer, ByVal mWorkingDate As Object, _
                                                ByVal mClgType As Integer, ByVal mTrnType As Integer, _
                                                ByVal mEntryOpr As Integer, ByVal mEntryNode As Integer, Optional ByRef strInfo As Object = Nothing) As Boolean
        Dim retval As Boolean
        Dim dTrans As New DataTable
        Try
            If IsNothing(strInfo) Then
                dTrans = GetListForTransactionForClearingMerge(lgBranchId, mWorkingDate, mClgType, mTrnType)
            Else
                dTrans = CType(strInfo, DataTable)
            End If
            ' An empty list returns False and leaves Msg0684 in ErrorStr.
            If dTrans.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0684") & "|"
                Return False
            End If
            Dim lgAutoNo As Integer
            Dim vrTrnDate As Object
            ' One detail object is reused for all rows, and each GetRecord reloads it.
            Dim objPDCDet As New bPDCTransactionDet
            For Each dr As DataRow In dTrans.Rows
                lgAutoNo = CInt(dr.Item(0))
                vrTrnDate = dr.Item(1)
                ' This overwrites this instance's header properties on every row, so after the
                ' loop they describe the last header loaded.
                If Me.GetRecord(lgAutoNo) Then
                    If objPDCDet.GetRecord(lgAutoNo, CInt(dr("SrNo"))) Then
                        retval = MergeIntoBookingClg(lgAutoNo, vrTrnDate, lgBranchId, mEntryOpr, mEntryNode, objPDCDet)
                        If retval = True Then
                            ' Only a detail whose clearing entry was inserted is moved to Status
                            ' 3. The result of that detail save is not checked.
                            objPDCDet.Status = 3 'Merged in Clearing
                            objPDCDet.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
                End If
            Next
            Return retval
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOverMergingIntoBooking", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reloads the header and inserts one clearing credit to its account for a single cheque's
    ''' amount. The entry is already authorised: mEntryOpr is used as both operator and supervisor,
    ''' and mEntryNode as both entry and authorisation node. If the header does not load, the
    ''' function result stays False.
    ''' </summary>
    Private Function MergeIntoBookingClg(ByVal lgAutoNo As Integer, ByVal vrTrnDate As Object, ByVal lgBranchId As Integer, ByVal mEntryOpr As Integer, ByVal mEntryNode As Integer, ByVal objPDCDet As bPDCTransactionDet) As Boolean
        Dim retval As Boolean
        Dim objTrn As New bClearingTransactions
        Try
            objTrn = New bClearingTransactions
            retval = True
            If Me.GetRecord(lgAutoNo) Then
                With objTrn
                    .BranchCode = lgBranchId
                    .Acno = AcNo
                    .CrDr = TransactionNatureEnum.Credit
                    .TrnType = TrnType
                    .Amount = objPDCDet.Amount
                    .CreditMultiIndicator = 0
                    .DepositNumber = 0
                    .Particulars = objPDCDet.Particulars
                    ' Cash-credit accounts are posted as recoveries with a loan split; all other
                    ' account types get OTHERSVOUCHER and no split.
                    If .gBaseType(AcNo) = EnumBaseAcTypes.CashCredit Then
                        .VoucherType = VoucherTypesEnum.CashCreditRecovery
                        ' These resets are required because setLoanRecValues assigns only the
                        ' heads that still have dues. Without them, amounts from the previous
                        ' cheque would carry over.
                        mvarLoanRecPrinciple = 0
                        mvarLoanRecInterest = 0
                        mvarLoanRecCharges = 0
                        mvarLoanRecPenal = 0
                        setLoanRecValues(AcNo, objPDCDet.Amount, gAccountType(AcNo))

                        .LoanRecPrinciple = Me.mvarLoanRecPrinciple
                        .LoanRecInterest = Me.mvarLoanRecInterest
                        .LoanRecCharges = Me.mvarLoanRecCharges
                        .LoanRecPenal = Me.mvarLoanRecPenal
                    Else
                        .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                    End If
                    .VoucherTakenFrom = ModuleTypesEnum.PDCTransactions
                    .LedgerNumber = 0
                    .drawername = Me.DrawerName
                    .ClgType = Me.ClgType
                    .ClgBranch = Me.ClgBranch
                    .BankCode = Me.BankCode
                    .ChequeNumber = objPDCDet.ChequeNo
                    .ChequeDate = objPDCDet.ChequeDate
                    .Authorised = 1
                    .OperatorID = mEntryOpr
                    .Supervisor = mEntryOpr
                    .EntryNode = mEntryNode
                    .EntryTime = Now
                    .AuthorisationNode = mEntryNode
                    .AuthorisationTime = Now
                    retval = .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
                MergeIntoBookingClg = retval
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MergeIntoBookingClg", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Counts entries still pending merge for the branch and date. Returns True only when the count
    ''' is zero; otherwise pStrErr gets the count, for example "5 No. Of PDC are pending for merging
    ''' in clearing".
    ''' </summary>
    Public Function GetrecordForLotEntryChecking(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByRef pStrErr As String) As Boolean
        Try
            Dim objData As New dPDCTransaction
            Dim TotRows As Integer
            TotRows = objData.GetrecordForLotEntryChecking(pBranchCode, pTrnDate)
            If TotRows <> 0 Then
                pStrErr = TotRows & " No. Of PDC are pending for merging in clearing"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetrecordForLotEntryChecking", gModuleName)
        End Try
    End Function

    Public Function GetListByAcNo(ByVal pBranchCode As Integer, ByVal pAcNo As Long) As DataTable
        GetListByAcNo = Nothing
        Try
            GetListByAcNo = objData.GetListByAcNo(pBranchCode, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Splits pAmount across principal, interest, charges and penal in the order given by the
    ''' account type's four-digit pattern. Digit 1 means principal, 2 interest, 3 charges and 4
    ''' penal. Each head takes the lesser of its outstanding amount and what remains. Any leftover
    ''' is added to principal. The results go into the mvarLoanRec fields.
    ''' </summary>
    Private Function setLoanRecValues(ByVal pAcno As Long, ByVal pAmount As Decimal, ByVal pActype As Integer) As Boolean
        Dim mINTRepPattern As String
        Dim mAmount As Decimal, mDueCharges As Decimal, mDueInterest As Decimal, mDuePenal As Decimal, mDuePrinciple As Decimal
        Dim mRecCharges As Decimal, mRecPrinciple As Decimal
        Dim mRecInterest As Decimal, mRecPenal As Decimal
        Dim mDueSilentCharges As Decimal, mDueSilentInterest As Decimal, mDueSilentPenal As Decimal

        Dim mTotalDue As Decimal, mTotalRec As Decimal
        Dim mShadowCharges As Decimal, mShadowPrinciple As Decimal
        Dim mShadowInterest As Decimal, mShadowPenal As Decimal

        Dim mAvailableForRecovery As Decimal
        Dim objAcType As New bAccountType
        Dim objLoan As New bLoanDetails
        Try
            objLoan = New bLoanDetails
            ' A newly declared String compares equal to "" in VB, so the account type is always
            ' looked up.
            If mINTRepPattern = "" Then
                objAcType = New bAccountType
                If objAcType.GetRecord(pActype, gAcCurrency(pAcno)) Then mINTRepPattern = objAcType.LoanRepPattern
            End If
            ' This default is used when the account type is not found or has an empty pattern.
            If mINTRepPattern = "" Then mINTRepPattern = "3421"
            If objLoan.GetRecord(Me.mvarAcNo) Then
                mAmount = pAmount
                mAvailableForRecovery = pAmount 'Available For Recovery (11.09.2006) 
                With objLoan
                    mDuePrinciple = .DuePrinciple
                    mDueInterest = .DueInterest
                    mDueCharges = .DueCharges
                    mDuePenal = .DuePenal

                    mDueSilentCharges = .DueSilentCharges
                    mDueSilentInterest = .DueSilentInterest
                    mDueSilentPenal = .DueSilentPenal

                    mRecPrinciple = .RecPrinciple
                    mRecInterest = .RecInterest
                    mRecCharges = .RecCharges
                    mRecPenal = .RecPenal

                    mShadowPrinciple = .ShadowPrinciple
                    mShadowCharges = .ShadowCharges
                    mShadowInterest = .ShadowInterest
                    mShadowPenal = .ShadowPenal

                    mTotalDue = mDuePrinciple + mDueInterest + mDueCharges + mDuePenal + mDueSilentInterest + mDueSilentCharges + mDueSilentPenal

                    mTotalRec = mRecPrinciple + mRecInterest + mRecCharges + mRecPenal + mShadowCharges + mShadowInterest + mShadowPenal + mShadowPrinciple
                    ' Outstanding is due minus already recovered. A result of zero or less means
                    ' nothing is taken for that head, because each branch below requires a value
                    ' above zero.
                    mDuePrinciple = mDuePrinciple - mRecPrinciple
                    mDueInterest = mDueInterest - mRecInterest
                    mDueCharges = mDueCharges - mRecCharges
                    mDuePenal = mDuePenal - mRecPenal
                End With
                ' Any pattern not exactly four characters long skips the split, leaving all four
                ' components at the zero the caller set.
                If Len(mINTRepPattern) = 4 Then
                    Dim mSource As String = Mid$(mINTRepPattern, 1, 1)
                    Dim mTotalInterest As Decimal
                    Dim ctr As Short = 1
                    mTotalInterest = 0
                    ' Example with pattern "3421", amount 1000, outstanding charges 100, penal 50,
                    ' interest 300 and principal 2000: charges 100 leaves 900, penal 50 leaves
                    ' 850, interest 300 leaves 550, and principal takes 550, leaving 0.
                    Do
                        If mAmount <= 0 Then Exit Do
                        mSource = Mid$(mINTRepPattern, ctr, 1)
                        If mSource = "1" And mDuePrinciple > 0 Then
                            mvarLoanRecPrinciple = mDuePrinciple
                            ' Caps the head at what remains, so the remaining amount never goes
                            ' negative.
                            If mDuePrinciple >= mAmount Then mvarLoanRecPrinciple = mAmount

                            mTotalInterest = mTotalInterest + mvarLoanRecPrinciple
                            mAmount = mAmount - mvarLoanRecPrinciple
                        End If

                        If mSource = "2" And mDueInterest > 0 Then
                            mvarLoanRecInterest = mDueInterest
                            If mDueInterest >= mAmount Then mvarLoanRecInterest = mAmount
                            mAmount = mAmount - mvarLoanRecInterest
                            mTotalInterest = mTotalInterest - mvarLoanRecInterest
                        End If

                        If mSource = "3" And mDueCharges > 0 Then
                            mvarLoanRecCharges = mDueCharges
                            If mDueCharges >= mAmount Then mvarLoanRecCharges = mAmount
                            mTotalInterest = mTotalInterest + mvarLoanRecCharges
                            mAmount = mAmount - mvarLoanRecCharges
                        End If

                        If mSource = "4" And mDuePenal > 0 Then
                            mvarLoanRecPenal = mDuePenal
                            If mDuePenal >= mAmount Then mvarLoanRecPenal = mAmount
                            mAmount = mAmount - mvarLoanRecPenal
                            mTotalInterest = mTotalInterest - mvarLoanRecPenal
                        End If

                        ctr = ctr + 1
                        ' The loop stops after the fourth digit or as soon as nothing remains.
                        If ctr > 4 Then Exit Do
                    Loop
                    ' Money beyond all outstanding dues goes to principal. Example: amount 1000
                    ' with only 200 principal outstanding gives principal 200 + 800 = 1000.
                    If mAmount > 0 Then
                        mvarLoanRecPrinciple = mvarLoanRecPrinciple + mAmount
                    End If
                End If
            End If
            objAcType = Nothing
            objLoan = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "setLoanRecValues", gModuleName)
        End Try
    End Function

End Class
