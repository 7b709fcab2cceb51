' Keeps an in-memory, 1-based list of bSignatures entries (signature and photo images with their
' owner keys) for one account, customer or user, fills it from several stores, and writes pending
' changes back. GetAcRecords reads the account's type, joint flag and minor flag and routes to
' FillCustSignPhoto or FillSignatoriesColl, and GetUserRecord routes to FillUserCollection. Each
' fill method first empties the list through RemoveContents and then appends through Add, so after
' a load the list holds only that load's items. Save then walks the list and acts on each item's
' Status: eNew items are inserted after a duplicate check, and eDelete or eDelete_Update items
' mark the stored row, with eDelete_Update also inserting a replacement. The value of
' GetBankNature selects several branches, so the same account can load different items depending
' on it.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bSignaturesColl
    Inherits BusinessCommon
    Implements IEnumerable
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block, so each rethrown error
    ''' carries this class and the failing method.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSignaturesColl"
    Private objCust As bCustomer
    ''' <summary>
    ''' Created fresh by GetAcRecords; FillIndividualColl reads its CustomerNumber and JointNames.
    ''' </summary>
    Private objAccount As bAccounts
    ''' <summary>
    ''' The list itself is a VB Collection. Positions start at 1, Count and Remove work by position,
    ''' and Add gives each item a string key.
    ''' </summary>
    Private mcolSignatures As New Collection
    ''' <summary>
    ''' Tells Save which key to use for each item: customer number, account plus signatory number,
    ''' user id, or account plus employee code. The same key drives the duplicate check, the
    ''' stored-row lookup and the change-history entry.
    ''' </summary>
    Enum eSignType


        eCustomer = 1
        eSignatories = 2
        eUser = 3
        eEmpCode = 4

    End Enum
    ''' <summary>
    ''' Save clears this, then appends "Duplicate record &lt;name&gt;|" for each new item it skips
    ''' as a duplicate. Save still returns True in that case, so callers must read this string to
    ''' learn that something was skipped.
    ''' </summary>
    Public ErrorStr As String
    Public lCustID As Integer
    Public lUserID As Integer
    Public dAcno As Double
    Public iSignatoriesNo As Short

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolSignatures.Count
        End Get
    End Property

    Public Function Item(ByRef Index As Object) As bSignatures
        Try

            ' An index past the end returns a new empty bSignatures instead of raising. An index
            ' below 1 still reaches Collection.Item, and its error is rethrown through LANVOVEXError.
            If Index > mcolSignatures.Count() Then
                Item = New bSignatures
                Exit Function
            Else
                Item = mcolSignatures.Item(Index)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)

        End Try


    End Function
    ''' <summary>
    ''' Removes by position, so every later item moves down one place. A position out of range
    ''' raises inside Collection.Remove, and the error is rethrown, so the result is True whenever
    ''' the call returns at all.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean
        Try


            mcolSignatures.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Builds a fresh bSignatures from the arguments and appends it to the end of the list. The
    ''' optional ByRef arguments default to Nothing, which is stored as 0 for operator, supervisor,
    ''' authorised and node, and as eNew for Status. Returns True on success; any error is rethrown
    ''' rather than reported as False.
    ''' </summary>
    Public Function Add(ByVal pBranchCode As Integer, ByVal pCustId As Integer, ByVal pAcno As Double, ByVal pSignatoriesNo As Integer, ByVal pUserId As Integer, ByVal pName As String, ByVal pSign As Object, ByVal pPhoto As Object, Optional ByRef pOperator As Object = Nothing, Optional ByRef pSupervisor As Object = Nothing, Optional ByRef pAuthorised As Object = Nothing, Optional ByRef pAuthorisedDate As Object = Nothing, Optional ByRef pNodeId As Object = Nothing, Optional ByRef pStatus As Object = Nothing, Optional ByVal pPhotoFilePath As String = "", Optional ByVal pSignFilePath As String = "", Optional ByVal pEmpCode As String = "") As Boolean
        Dim objSignature As bSignatures

        Try
            With Me
                Dim lNextORder As Short


                lNextORder = NextFreeKey(mcolSignatures)


                objSignature = New bSignatures

                With objSignature

                    .BranchCode = pBranchCode
                    .CustNo = pCustId
                    .AcNo = pAcno
                    .SignatoriesNo = pSignatoriesNo
                    .UserId = pUserId
                    .Name = pName
                    .Sign = pSign
                    .Photo = pPhoto
                    ' IIf evaluates both branches and returns Object. A supplied value is stored
                    ' as passed, and Nothing becomes 0.
                    .OperatorID = IIf(IsNothing(pOperator), 0, pOperator)
                    .Supervisor = IIf(IsNothing(pSupervisor), 0, pSupervisor)
                    .Authorised = IIf(IsNothing(pAuthorised), 0, pAuthorised)
                    .NodeID = IIf(IsNothing(pNodeId), 0, pNodeId)
                    ' EntryTime is always the moment Add runs, not a time carried by the source
                    ' record. The fill methods pass a history row's entry time only as text in the
                    ' sign-file-path argument.
                    .EntryTime = Now
                    ' Because an omitted status becomes eNew, Save will try to insert such an item
                    ' as a new stored row.
                    .Status = IIf(IsNothing(pStatus), bSignatures.eSignStatus.eNew, pStatus)
                    .PhotoFilePath = pPhotoFilePath
                    .SignFilePath = pSignFilePath
                    .EmpCode = pEmpCode

                    ' The key is the position the item takes when appended, as text; the third
                    ' item gets key "3". A number another item holds is skipped.
                    mcolSignatures.Add(objSignature, CStr(lNextORder))

                End With
                Add = True
                objSignature = Nothing
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "Add", g_modName)
        Finally

            objSignature = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Returns the same enumerator as GetEnumerator. Both walk mcolSignatures in insertion order
    ''' and yield bSignatures items, which is what For Each over this class sees.
    ''' </summary>
    Function NewEnum() As Object
        NewEnum = mcolSignatures.GetEnumerator
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        GetEnumerator = mcolSignatures.GetEnumerator
    End Function
    ''' <summary>
    ''' Decides which fill method loads the list for account pAcno. pCustNo, when above 0, overrides
    ''' the account's own customer. pDate is forwarded so the date-based history lookup can run;
    ''' omitted, it is the Date default.
    ''' </summary>
    Public Sub GetAcRecords(ByVal pCustNo As Integer, ByVal pAcno As Double, Optional ByVal pDate As Date = Nothing)
        Dim dAccounts As dSignatures
        Try
            Dim mavType As Byte
            Dim mshMinor As Byte
            Dim mshJoint As Byte
            Dim mlngCustId As Integer
            Dim lngLoanProdId As Integer
            Dim mlngOperator As Integer
            Dim lngSuperviser As Integer
            Dim bcontinue As Boolean
            Dim mlngBnker As Integer


            ' The bank nature is read once here for the joint-account test. The fill methods call
            ' GetBankNature again on their own.
            mlngBnker = GetBankNature()


            objAccount = New bAccounts
            dAccounts = New dSignatures

            ' GetAcDtl receives the account number and the locals whose values drive the routing
            ' below: customer id, account type, joint flag, minor flag and product id.
            bcontinue = dAccounts.GetAcDtl(pAcno, mlngCustId, mavType, mshJoint, mshMinor, lngLoanProdId)


            ' When GetAcDtl returns False, no fill method runs, so mcolSignatures keeps whatever
            ' an earlier load left in it.
            If Not bcontinue Then

                Exit Sub
            End If


            ' A joint account under bank nature 12 or 19 takes the signatory path whatever its
            ' account type, and passes the account's own customer id and minor flag.
            If mshJoint = 1 Then
                If mlngBnker = 12 OrElse mlngBnker = 19 Then

                    FillSignatoriesColl(lngLoanProdId, mlngCustId, pAcno, mshMinor, pDate)
                    Exit Sub

                End If

            End If


            ' Account types 1, 2 and 5 load a customer's own signature and photo. For example,
            ' pCustNo 0 with account customer 57 loads customer 57, while pCustNo 80 loads
            ' customer 80 instead.
            Select Case mavType


                Case 1, 2, 5
                    If pCustNo > 0 Then

                        FillCustSignPhoto(lngLoanProdId, pCustNo, pAcno, mshMinor, pDate)
                    Else
                        FillCustSignPhoto(lngLoanProdId, mlngCustId, pAcno, mshMinor, pDate)
                    End If

                ' Every other account type loads by signatory with branch code and customer number
                ' 0. The guardian step in FillSignatoriesColl then looks up customer 0 when the
                ' minor flag is 1.
                Case Else
                    FillSignatoriesColl(0, 0, pAcno, mshMinor, pDate)

            End Select


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcRecords", g_modName)
        Finally
            dAccounts = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Replaces the list with at most one item, the stored signature for pUserId, by way of
    ''' FillUserCollection.
    ''' </summary>
    Public Sub GetUserRecord(ByVal pUserId As Integer)
        Dim objSignature As bSignatures
        Try
            objSignature = New bSignatures
            FillUserCollection(pUserId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserRecord", g_modName)
        Finally
            objSignature = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Empties the list by deleting from the last position down to 1. With three items it removes
    ''' positions 3, 2 and then 1. Counting upward instead would shift items down and make a later
    ''' position run past the end.
    ''' </summary>
    Public Sub RemoveContents()
        Try
            Dim lCount As Short

            If mcolSignatures.Count > 0 Then
                For lCount = mcolSignatures.Count To 1 Step -1

                    Delete(lCount)
                Next
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Refills the list with the primary customer's stored signature of objAccount, followed by one
    ''' entry for each joint name whose customer record is found, in JointNames order.
    ''' </summary>
    Private Sub FillIndividualColl()
        Dim objSignatures As bSignatures
        Try
            Dim mblnrec As Boolean
            Dim lSignCount As Short
            Call RemoveContents()
            objSignatures = New bSignatures

            ' Nothing is appended unless the primary customer has a stored record; only then are
            ' the joint names visited.
            mblnrec = objSignatures.GetRecordByCustID(objAccount.CustomerNumber)
            If mblnrec Then
                mblnrec = Add(objSignatures.BranchCode, objSignatures.CustNo, objSignatures.AcNo, objSignatures.SignatoriesNo, objSignatures.UserId, objSignatures.Name, objSignatures.Sign, objSignatures.Photo, objSignatures.OperatorID, objSignatures.Supervisor, objSignatures.Authorised, objSignatures.AuthorisedDateTime, objSignatures.NodeID, objSignatures.Status)
                With objAccount.JointNames
                    For lSignCount = 1 To .Count
                        If objSignatures.GetRecordByCustID(.Item(lSignCount).CustNo) Then mblnrec = True
                        If mblnrec Then
                            mblnrec = Add(objSignatures.BranchCode, objSignatures.CustNo, objSignatures.AcNo, objSignatures.SignatoriesNo, objSignatures.UserId, objSignatures.Name, objSignatures.Sign, objSignatures.Photo, objSignatures.OperatorID, objSignatures.Supervisor, objSignatures.Authorised, objSignatures.AuthorisedDateTime, objSignatures.NodeID, objSignatures.Status)
                        End If
                    Next
                End With


            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillIndividualColl", g_modName)
        Finally
            objSignatures = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' Refills the list for account pAcno in a fixed order. First comes a guardian entry for a
    ''' minor, under natures 12, 19 and 18. Next come, for each signatory, the customer's own record
    ''' (nature 19 only) and the signatory's stored record, or for nature 17 an older copy valid on
    ''' pDate. Last come the joint holders' customer records, under natures 12 and 19. Any step
    ''' whose record is missing adds nothing.
    ''' </summary>
    Private Sub FillSignatoriesColl(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pCustNo As Integer = 0, Optional ByVal pAcno As Double = 0, Optional ByVal bytMinor As Byte = 0, Optional ByVal pDate As DateTime = Nothing)
        Dim objCustomerSignatures As bCustomerSignatures
        Dim objJoint As bJointNamesColl
        Dim objSignatoriesColl As bSignatoriesColl
        Dim objGuardianSignatures As bGuardianSignatures
        Dim objSignatures As bSignatures
        Try
            Dim mblnrec As Boolean
            Dim dCustomerSignatures As DataTable
            Dim mRowView As DataRowView
            Dim dView As DataView
            Dim i As Short
            Dim lSBSignCount As Short
            Dim lSignCount As Short
            Dim lTmpCollection As Object
            Dim lCustSign As Short
            Dim lSigneCount As Short
            Dim lOldestEntryPhotos As Short
            Dim dtPhotoTime As DateTime
            Dim dtSigntime As DateTime
            Dim bytPhoto As Object = Nothing
            Dim bytSign As Object = Nothing

            Call RemoveContents()

            ' The guardian entry goes in first, so it takes position 1 and key "1". It is added
            ' with signatory number 0 and the guardian's operator id as user id.
            If GetBankNature() = 12 OrElse GetBankNature() = 19 OrElse GetBankNature() = 18 Then
                If bytMinor = 1 Then
                    objGuardianSignatures = New bGuardianSignatures

                    If objGuardianSignatures.GetRecordByCustmerId(pCustNo) Then

                        mblnrec = Me.Add(pBranchCode, pCustNo, pAcno, 0, objGuardianSignatures.OperatorId, objGuardianSignatures.Name, objGuardianSignatures.Sign, objGuardianSignatures.Photo, objGuardianSignatures.OperatorId, objGuardianSignatures.Supervisor, objGuardianSignatures.Authorised)

                    End If

                End If
            End If

            ' One bSignatures instance serves every signatory lookup below. Each GetRecordByAcNo
            ' call loads its fields before they are passed to Add.
            objSignatures = New bSignatures
            objSignatoriesColl = New bSignatoriesColl

            With objSignatures


                With objSignatoriesColl
                    ' Loads the account's signatories. Each signatory's AutoID serves as the
                    ' signatory number in the lookups and in the items added below.
                    .GetRecords(pAcno, Nothing)


                    For lSignCount = 1 To .Count
                        ' Under nature 19, a signatory linked to a customer (CustNo above 0) also
                        ' contributes that customer's own signature record, so one signatory can
                        ' yield two items. The bCustomerSignatures instance is created on first
                        ' need and then reused.
                        If GetBankNature() = 19 Then
                            If .Item(lSignCount).CustNo > 0 Then

                                If objCustomerSignatures Is Nothing Then

                                    objCustomerSignatures = New bCustomerSignatures
                                End If

                                If objCustomerSignatures.GetRecord(.Item(lSignCount).CustNo, Nothing) Then

                                    With .Item(lSignCount)

                                        ' The customer-level item takes the signatory's branch,
                                        ' customer and account, uses AutoID as signatory number
                                        ' and user id 0, and gets its name from gCustomerName. The
                                        ' images, operator data and status come from the customer
                                        ' signature record.
                                        mblnrec = Me.Add(.BranchCode, .CustNo, .Acno, .AutoID, 0, gCustomerName(.CustNo), objCustomerSignatures.Sign, objCustomerSignatures.Photo, objCustomerSignatures.Operator_Renamed, objCustomerSignatures.Supervisor, objCustomerSignatures.Authorised, objCustomerSignatures.AuthorisedDateTime, objCustomerSignatures.AuthoNode, objCustomerSignatures.Status, objCustomerSignatures.PhotoFilePath, objCustomerSignatures.SignFilePath)

                                    End With
                                End If
                            End If


                        End If

                        ' The signatory-level stored record is looked up by account and AutoID
                        ' under every bank nature. From here mblnrec is True only if that record
                        ' was found and appended.
                        mblnrec = objSignatures.GetRecordByAcNo(.Item(lSignCount).Acno, .Item(lSignCount).AutoID)

                        If mblnrec Then

                            With objSignatures
                                mblnrec = Add(.BranchCode, .CustNo, .AcNo, .SignatoriesNo, .UserId, .Name, .Sign, .Photo, .OperatorID, .Supervisor, .Authorised, .AuthorisedDateTime, .NodeID, .Status, objSignatures.PhotoFilePath, objSignatures.SignFilePath)

                            End With

                        End If


                        ' Under nature 17 with a pDate given, the current record is kept when it
                        ' existed by pDate; otherwise an older copy is searched for.
                        If GetBankNature() = 17 Then
                            If Not IsDateNull(pDate) Then
                                ' The stored entry time is cut to midnight, but pDate is not, so
                                ' any pDate on the same day counts as "on or after". This Continue
                                ' For moves on to the next signatory. For example, a record
                                ' entered two days after pDate fails the test and falls through to
                                ' the history search.
                                If mblnrec And (IsDateNull(objSignatures.EntryTime) OrElse pDate >= New Date(objSignatures.EntryTime.Year, objSignatures.EntryTime.Month, objSignatures.EntryTime.Day)) Then
                                    Continue For
                                End If


                                Dim dOldSign As New dOldSignPhoto

                                ' Fetches the older sign/photo rows kept for this account and
                                ' signatory number.
                                dCustomerSignatures = dOldSign.GetListByAcNoSignNo(.Item(lSignCount).Acno, .Item(lSignCount).AutoID)

                                dView = dCustomerSignatures.DefaultView
                                ' Newest row first by AutoNo. The loop appends the first row whose
                                ' entry day is not after pDate and then exits, so at most one
                                ' historic item is added per signatory.
                                dView.Sort = "AutoNo Desc"
                                For Each mRowView In dView
                                    bytPhoto = Nothing

                                    bytSign = Nothing

                                    ' A row with no entry time always qualifies. This Continue For
                                    ' skips only the current history row, because it sits in the
                                    ' inner For Each.
                                    If Not IsDateNull(mRowView("EntryTime")) Then
                                        If pDate < New Date(CDate(mRowView("EntryTime")).Year, CDate(mRowView("EntryTime")).Month, CDate(mRowView("EntryTime")).Day) Then
                                            Continue For
                                        End If
                                    End If
                                    ' Sign and photo are reset for every row, so a null column
                                    ' yields Nothing instead of the previous row's image.
                                    If Not IsDBNull(mRowView("sign")) Then bytSign = CType(mRowView("sign"), Byte())
                                    If Not IsDBNull(mRowView("photo")) Then bytPhoto = CType(mRowView("photo"), Byte())

                                    With objSignatures
                                        ' The historic item reuses objSignatures' keys, names and
                                        ' status, and takes its images from the row. "RED" goes in
                                        ' the photo-file-path slot, and the row's entry time as
                                        ' text goes in the sign-file-path slot.
                                        mblnrec = Add(.BranchCode, .CustNo, .AcNo, .SignatoriesNo, .UserId, .Name, bytSign, bytPhoto, .OperatorID, .Supervisor, .Authorised, .AuthorisedDateTime, .NodeID, .Status, "RED", mRowView("EntryTime").ToString)

                                    End With
                                    Exit For

                                Next
                                bytPhoto = Nothing
                                bytSign = Nothing

                                dView = Nothing
                                ' A new history table is fetched for each signatory, so each one
                                ' is cleared and disposed before the next pass.
                                dCustomerSignatures.Rows.Clear()
                                dCustomerSignatures.Clear()
                                dCustomerSignatures.Dispose()
                                dCustomerSignatures = Nothing

                            End If
                        End If


                    Next


                End With
                ' Joint holders are added only under natures 12 and 19, after all signatory items.
                ' Each uses the pBranchCode and pAcno arguments and signatory number 0.
                If GetBankNature() = 12 OrElse GetBankNature() = 19 Then




                    objJoint = New bJointNamesColl
                    objCustomerSignatures = New bCustomerSignatures


                    objJoint.GetRecords(pAcno, Nothing)

                    With objJoint

                        For lSignCount = 1 To .Count
                            mblnrec = objCustomerSignatures.GetRecord(.Item(lSignCount).CustNo, Nothing)
                            If mblnrec Then

                                With objCustomerSignatures
                                    ' The name comes from the joint record, while the images,
                                    ' operator data and status come from that holder's customer
                                    ' signature record.
                                    mblnrec = Me.Add(pBranchCode, .CustNo, pAcno, 0, .Operator_Renamed, objJoint.Item(lSignCount).Name, .Sign, .Photo, .Operator_Renamed, .Supervisor, .Authorised, , , .Status, objCustomerSignatures.PhotoFilePath, objCustomerSignatures.SignFilePath)
                                End With

                            End If

                        Next
                    End With


                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillSignatoriesColl", g_modName)
        Finally

            ' Both collections are disposed whether the fill finished or threw, and the other
            ' references are released.
            If Not objSignatoriesColl Is Nothing Then objSignatoriesColl.Dispose()
            If Not objJoint Is Nothing Then objJoint.Dispose()
            objSignatures = Nothing
            objGuardianSignatures = Nothing
            objSignatoriesColl = Nothing
            objJoint = Nothing
            objCustomerSignatures = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Empties the list, then appends the stored record for pUserId if one exists. pUserId is only
    ''' read, even though it is passed ByRef.
    ''' </summary>
    Private Sub FillUserCollection(ByRef pUserId As Integer)
        Dim objSignatures As bSignatures
        Try


            Dim mblnrec As Boolean
            Dim lSignCount As Short

            RemoveContents()
            objSignatures = New bSignatures
            mblnrec = objSignatures.GetRecordByUserID(pUserId)
            If mblnrec Then
                With objSignatures
                    mblnrec = Add(.BranchCode, .CustNo, .AcNo, .SignatoriesNo, .UserId, .Name, .Sign, .Photo, .OperatorID, .Supervisor, .Authorised, .AuthorisedDateTime, .NodeID, .Status)

                End With

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillUserCollection", g_modName)
        Finally

            objSignatures = Nothing


        End Try

    End Sub
    ''' <summary>
    ''' Writes pending changes for every item, according to its Status. Items with any status other
    ''' than eNew, eDelete or eDelete_Update are left alone. iType selects the key for duplicate
    ''' checks, stored-row lookups and change history.
    ''' </summary>
    Public Function Save(ByRef iType As eSignType) As Boolean
        Dim ldtSignatures As DataTable = Nothing
        Dim objSignatures As bSignatures
        Dim mavColl As bSignaturesColl
        Try

            Dim mDuplicate As Boolean
            Dim dSignatures As dSignatures
            Dim lCount As Short
            Dim lRecID As Integer
            Dim lSignCount As Short

            objSignatures = New bSignatures
            mavColl = New bSignaturesColl

            ErrorStr = ""

            With Me.mcolSignatures

                For lCount = 1 To .Count
                    ' eNew items are checked against the stored rows by the key for iType before
                    ' being inserted.
                    If .Item(lCount).Status = bSignatures.eSignStatus.eNew Then

                        If iType = eSignType.eCustomer Then
                            mDuplicate = CustomerIsDuplicate(.Item(lCount).CustNo)

                        ElseIf iType = eSignType.eSignatories Then
                            mDuplicate = SignatoriesIsDuplicate(.Item(lCount).AcNo, .Item(lCount).SignatoriesNo)
                        ElseIf iType = eSignType.eUser Then
                            mDuplicate = UserIsDuplicate(.Item(lCount).UserId)
                        ElseIf iType = eSignType.eEmpCode Then
                            mDuplicate = EmpSignsIsDuplicate(.Item(lCount).AcNo, .Item(lCount).EmpCode)
                        End If


                        ' A non-duplicate is copied into the shared objSignatures and inserted as
                        ' eCurrent. EntryTime is set now, the authorised time is cleared and
                        ' AuthoNode is set to 0, whatever the item held.
                        If mDuplicate = False Then

                            With objSignatures
                                .BranchCode = mcolSignatures.Item(lCount).BranchCode
                                .CustNo = mcolSignatures.Item(lCount).CustNo
                                .AcNo = mcolSignatures.Item(lCount).AcNo
                                .SignatoriesNo = mcolSignatures.Item(lCount).SignatoriesNo
                                .UserId = mcolSignatures.Item(lCount).UserId
                                .EmpCode = mcolSignatures.Item(lCount).EmpCode
                                .Name = mcolSignatures.Item(lCount).Name
                                .Sign = mcolSignatures.Item(lCount).Sign
                                .Photo = mcolSignatures.Item(lCount).Photo
                                .OperatorID = mcolSignatures.Item(lCount).OperatorID
                                .Supervisor = mcolSignatures.Item(lCount).Supervisor
                                .Authorised = mcolSignatures.Item(lCount).Authorised
                                .NodeID = mcolSignatures.Item(lCount).NodeID
                                .EntryTime = Now
                                .Status = bSignatures.eSignStatus.eCurrent
                                .PhotoFilePath = mcolSignatures.Item(lCount).PhotoFilePath
                                .SignFilePath = mcolSignatures.Item(lCount).SignFilePath
                                .AuthorisedDateTime = Nothing
                                .AuthoNode = 0

                                ' The insert goes through bSignatures.InsertUpdateRecord before
                                ' the history entry is written, so a failed insert raises and no
                                ' history is recorded for that item.
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                                ' Each inserted item gets a change-history entry. The record id
                                ' and the text name the customer number, signatory number, user id
                                ' or employee code, depending on iType.
                                If iType = eSignType.eCustomer Then

                                    lRecID = .CustNo
                                    ADDChangeHistory(.BranchCode, "Signatures", "Acno", "Sign-Photo Add ", "Sign-Photo Add  For Customer :" & .CustNo, .CustNo, 0, .OperatorID, 0, 0, .NodeID, .AcNo, lRecID, Nothing, Nothing, 0)

                                ElseIf iType = eSignType.eSignatories Then
                                    lRecID = .SignatoriesNo
                                    ADDChangeHistory(.BranchCode, "Signatures", "Acno", "Sign-Photo Add ", "Sign-Photo Add For A/c :" & .AcNo, .AcNo, 0, .OperatorID, 0, 0, .NodeID, .AcNo, lRecID, Nothing, Nothing, 0)
                                ElseIf iType = eSignType.eUser Then
                                    lRecID = .UserId

                                    ADDChangeHistory(.BranchCode, "Signatures", "Acno", "Sign-Photo Add ", "Sign-Photo Add  For User :" & .UserId, .UserId, 0, .OperatorID, 0, 0, .NodeID, .AcNo, lRecID, Nothing, Nothing, 0)
                                ElseIf iType = eSignType.eEmpCode Then
                                    ' Val reads only the leading digits, so employee code "123AB"
                                    ' gives record id 123 and "AB" gives 0.
                                    lRecID = Val(.EmpCode)

                                    ADDChangeHistory(.BranchCode, "Signatures", "Acno", "Sign-Photo Add ", "Sign-Photo Add  For Employee :" & .EmpCode, .EmpCode, 0, .OperatorID, 0, 0, .NodeID, .AcNo, lRecID, Nothing, Nothing, 0)
                                End If


                            End With

                        Else
                            ' A duplicate is not inserted. Its name is added to ErrorStr, and the
                            ' loop continues with the next item.
                            ErrorStr = ErrorStr & "Duplicate record " & .Item(lCount).Name & "|"

                        End If
                    ' Both delete statuses first fetch the stored row by the iType key, using a
                    ' new dSignatures for each item.
                    ElseIf .Item(lCount).Status = bSignatures.eSignStatus.eDelete Or .Item(lCount).Status = bSignatures.eSignStatus.eDelete_Update Then
                        dSignatures = New dSignatures
                        If iType = eSignType.eCustomer Then


                            ldtSignatures = dSignatures.GetRecordByCustID(.Item(lCount).CustNo, Nothing)


                        ElseIf iType = eSignType.eSignatories Then
                            ldtSignatures = dSignatures.GetRecordByAcNo(.Item(lCount).AcNo, .Item(lCount).SignatoriesNo, Nothing)

                        ElseIf iType = eSignType.eUser Then
                            ldtSignatures = dSignatures.GetRecordByUserID(.Item(lCount).UserId, Nothing)

                        ElseIf iType = eSignType.eEmpCode Then
                            ldtSignatures = dSignatures.GetRecordByEmpCode(.Item(lCount).AcNo, .Item(lCount).EmpCode)

                        End If

                        ' Only the first matching row is changed. If no row comes back, nothing is
                        ' marked.
                        If Not ldtSignatures Is Nothing Then
                            If ldtSignatures.Rows.Count > 0 Then

                                ' Sets that row's Status column to 9 and writes the table back
                                ' through dSignatures.InsertUpdateRecord.
                                ldtSignatures.Rows(0).Item("Status") = 9
                                dSignatures.InsertUpdateRecord(ldtSignatures)

                            End If
                        End If

                        ' Delete_Update builds its new row from the stored row fetched above. Key
                        ' fields other than the customer number come from that row when not null,
                        ' and customer number, sign, photo and operator data come from the
                        ' collection item. PrevAuto points the new row at the old row's Auto.
                        If .Item(lCount).Status = bSignatures.eSignStatus.eDelete_Update Then


                            If Not ldtSignatures.Rows(0).IsNull("BranchCode") Then objSignatures.BranchCode = ldtSignatures.Rows(0).Item("BranchCode")
                            objSignatures.CustNo = .Item(lCount).CustNo

                            If Not ldtSignatures.Rows(0).IsNull("AcNo") Then objSignatures.AcNo = ldtSignatures.Rows(0).Item("AcNo")
                            If Not ldtSignatures.Rows(0).IsNull("SignatoriesNo") Then objSignatures.SignatoriesNo = ldtSignatures.Rows(0).Item("SignatoriesNo")
                            If Not ldtSignatures.Rows(0).IsNull("UserId") Then objSignatures.UserId = ldtSignatures.Rows(0).Item("UserId")
                            If Not ldtSignatures.Rows(0).IsNull("EmpCode") Then objSignatures.EmpCode = ldtSignatures.Rows(0).Item("EmpCode")
                            If Not ldtSignatures.Rows(0).IsNull("Name") Then objSignatures.Name = ldtSignatures.Rows(0).Item("Name")

                            objSignatures.PrevAuto = ldtSignatures.Rows(0).Item("Auto")
                            objSignatures.Sign = .Item(lCount).Sign
                            objSignatures.Photo = .Item(lCount).Photo
                            objSignatures.OperatorID = .Item(lCount).OperatorID
                            objSignatures.Supervisor = .Item(lCount).Supervisor
                            objSignatures.Authorised = .Item(lCount).Authorised
                            objSignatures.NodeID = .Item(lCount).NodeID
                            objSignatures.EntryTime = Now
                            objSignatures.Status = bSignatures.eSignStatus.eCurrent
                            objSignatures.PhotoFilePath = .Item(lCount).PhotoFilePath
                            objSignatures.SignFilePath = .Item(lCount).SignFilePath
                            objSignatures.AuthorisedDateTime = Nothing
                            objSignatures.AuthoNode = 0

                            ' The replacement row is inserted after the old row's status update,
                            ' so it is created even though the old row is already marked.
                            objSignatures.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                            ' The history text says "Update/Delete" and carries the same per-type
                            ' key as on the insert path. For employee codes, Val turns the code
                            ' into both the record id and the key argument.
                            If iType = eSignType.eCustomer Then

                                lRecID = objSignatures.CustNo

                                ADDChangeHistory(objSignatures.BranchCode, "Signatures", "Acno", "Sign-Photo Update/Delete ", "Sign-Photo Update/Delete  For Customer :" & objSignatures.CustNo, objSignatures.CustNo, 0, objSignatures.OperatorID, 0, 0, objSignatures.NodeID, objSignatures.AcNo, lRecID, Nothing, Nothing, 0)

                            ElseIf iType = eSignType.eSignatories Then
                                lRecID = objSignatures.SignatoriesNo

                                ADDChangeHistory(objSignatures.BranchCode, "Signatures", "Acno", "Sign-Photo Update/Delete ", "Sign-Photo Update/Delete For A/c :" & objSignatures.AcNo, objSignatures.AcNo, 0, objSignatures.OperatorID, 0, 0, objSignatures.NodeID, objSignatures.AcNo, lRecID, Nothing, Nothing, 0)

                            ElseIf iType = eSignType.eUser Then
                                lRecID = objSignatures.UserId

                                ADDChangeHistory(objSignatures.BranchCode, "Signatures", "Acno", "Sign-Photo Update/Delete ", "Sign-Photo Update/Delete For User :" & objSignatures.UserId, objSignatures.UserId, 0, objSignatures.OperatorID, 0, 0, objSignatures.NodeID, objSignatures.AcNo, lRecID, Nothing, Nothing, 0)

                            ElseIf iType = eSignType.eEmpCode Then
                                lRecID = Val(objSignatures.EmpCode)

                                ADDChangeHistory(objSignatures.BranchCode, "Signatures", "Acno", "Sign-Photo Update/Delete ", "Sign-Photo Update/Delete For Employee :" & objSignatures.EmpCode, Val(objSignatures.EmpCode), 0, objSignatures.OperatorID, 0, 0, objSignatures.NodeID, objSignatures.AcNo, lRecID, Nothing, Nothing, 0)
                            End If

                        End If

                    End If

                Next


            End With


            ' Returns True once every item has been handled, including when duplicates were
            ' skipped or no stored row was found.
            Save = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Save", g_modName)
        Finally
            objSignatures = Nothing
            mavColl = Nothing

            ' Only the table from the last delete item is still referenced here, and it is cleared
            ' and disposed on both success and error.
            If Not ldtSignatures Is Nothing Then

                ldtSignatures.Rows.Clear()
                ldtSignatures.Dispose()
                ldtSignatures = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns True when GetRecordByCustID returns a table with at least one row, otherwise False.
    ''' Exit Function inside Try still runs Finally, so the table is disposed before the result goes
    ''' back. Save uses this for eCustomer.
    ''' </summary>
    Public Function CustomerIsDuplicate(ByVal pCustNo As Integer) As Boolean
        Dim dSignatures As dSignatures
        Dim dData As DataTable
        Try

            dSignatures = New dSignatures
            dData = dSignatures.GetRecordByCustID(pCustNo, Nothing)
            If Not dData Is Nothing Then
                If dData.Rows.Count > 0 Then
                    CustomerIsDuplicate = True
                    Exit Function
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustomerIsDuplicate", g_modName)
        Finally
            dSignatures = Nothing
            If Not dData Is Nothing Then
                dData.Rows.Clear()
                dData.Dispose()
                dData = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Same test, keyed by account and signatory number. Save uses it for eSignatories, so an
    ''' account may hold one stored row per signatory number.
    ''' </summary>
    Public Function SignatoriesIsDuplicate(ByVal pAcno As Double, ByVal pSigNo As Integer) As Boolean
        Dim dSignatures As dSignatures
        Dim dData As DataTable
        Try

            dSignatures = New dSignatures
            dData = dSignatures.GetRecordByAcNo(pAcno, pSigNo, Nothing)
            If Not dData Is Nothing Then
                If dData.Rows.Count > 0 Then
                    SignatoriesIsDuplicate = True
                    Exit Function
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SignatoriesIsDuplicate ", g_modName)

        Finally
            dSignatures = Nothing
            If Not dData Is Nothing Then
                dData.Rows.Clear()
                dData.Dispose()
                dData = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Same test, keyed by account and employee code. Save uses it for eEmpCode.
    ''' </summary>
    Public Function EmpSignsIsDuplicate(ByVal pAcno As Double, ByVal pEmpCode As String) As Boolean
        Dim dSignatures As dSignatures
        Dim dData As DataTable
        Try

            dSignatures = New dSignatures
            dData = dSignatures.GetRecordByEmpCode(pAcno, pEmpCode)
            If Not dData Is Nothing Then
                If dData.Rows.Count > 0 Then
                    EmpSignsIsDuplicate = True
                    Exit Function
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "EmpSignsIsDuplicate ", g_modName)

        Finally
            dSignatures = Nothing
            If Not dData Is Nothing Then
                dData.Rows.Clear()
                dData.Dispose()
                dData = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Same test, keyed by user id. Save uses it for eUser.
    ''' </summary>
    Public Function UserIsDuplicate(ByVal pUserId As Integer) As Boolean
        Dim dSignatures As dSignatures
        Dim dData As DataTable
        Try

            dSignatures = New dSignatures
            dData = dSignatures.GetRecordByUserID(pUserId, Nothing)
            If Not dData Is Nothing Then
                If dData.Rows.Count > 0 Then
                    UserIsDuplicate = True
                    Exit Function
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "UserIsDuplicate ", g_modName)


        Finally
            dSignatures = Nothing
            If Not dData Is Nothing Then
                dData.Rows.Clear()
                dData.Dispose()
                dData = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Refills the list for one customer on account pAcno. First comes a guardian entry for a
    ''' minor, under natures 12, 19, 15 and 18. Next comes the customer's own record, or for nature
    ''' 17 an older copy valid on pDate. Last comes each joint holder's record, with the same date
    ''' rule. Unlike FillSignatoriesColl, joint holders are added here under every bank nature.
    ''' </summary>
    Private Sub FillCustSignPhoto(ByVal pBranchCode As Integer, ByVal pCustNo As Integer, ByVal pAcno As Double, Optional ByVal bytMinor As Byte = 0, Optional ByVal pDate As DateTime = Nothing)
        Dim objCustomerSignatures As bCustomerSignatures
        Dim objJoint As bJointNamesColl
        Try
            Dim mblnrec As Boolean
            Dim dCustomerSignatures As DataTable
            Dim mRowView As DataRowView
            Dim dView As DataView
            Dim objSignatoriesColl As bSignatoriesColl
            Dim i As Short
            Dim lSBSignCount As Short
            Dim lSignCount As Short
            Dim lTmpCollection As Object
            Dim lCustSign As Short
            Dim lSigneCount As Short
            Dim lOldestEntryPhotos As Short
            Dim dtPhotoTime As DateTime
            Dim bytPhoto As Object = Nothing
            Dim bytSign As Object = Nothing
            Dim objGuardianSignatures As bGuardianSignatures
            Dim objSignatures As bSignatures
            Dim dtsigntime As DateTime

            RemoveContents()

            objCustomerSignatures = New bCustomerSignatures


            ' Nature 15 is included here, not in FillSignatoriesColl. The guardian entry, when
            ' found, is added first, with signatory number 0 and the guardian's operator id as
            ' user id.
            If (GetBankNature() = 12 OrElse GetBankNature() = 19 OrElse GetBankNature() = 15 OrElse GetBankNature() = 18) And bytMinor = 1 Then
                objGuardianSignatures = New bGuardianSignatures

                If objGuardianSignatures.GetRecordByCustmerId(pCustNo) Then
                    With Me

                        mblnrec = .Add(pBranchCode, pCustNo, pAcno, 0, objGuardianSignatures.OperatorId, objGuardianSignatures.Name, objGuardianSignatures.Sign, objGuardianSignatures.Photo, objGuardianSignatures.OperatorId, objGuardianSignatures.Supervisor, objGuardianSignatures.Authorised)

                    End With
                End If

            End If

            ' The customer's own item gets signatory number 0, the operator id as user id and a
            ' name from gCustomerName. Status is omitted, so it becomes eNew.
            If objCustomerSignatures.GetRecord(pCustNo, Nothing) Then

                With Me

                    mblnrec = .Add(pBranchCode, pCustNo, pAcno, 0, objCustomerSignatures.Operator_Renamed, gCustomerName(pCustNo), objCustomerSignatures.Sign, objCustomerSignatures.Photo, objCustomerSignatures.Operator_Renamed, objCustomerSignatures.Supervisor, objCustomerSignatures.Authorised, , , , objCustomerSignatures.PhotoFilePath, objCustomerSignatures.SignFilePath)

                    If GetBankNature() = 17 Then

                        If Not IsDateNull(pDate) Then
                            ' This is the inverse of the keep test in FillSignatoriesColl. The
                            ' history search runs when no current record was added, or when its
                            ' entry day falls after pDate.
                            If Not (mblnrec And (IsDateNull(objCustomerSignatures.EntryTime) OrElse pDate >= New Date(objCustomerSignatures.EntryTime.Year, objCustomerSignatures.EntryTime.Month, objCustomerSignatures.EntryTime.Day))) Then

                                Dim dOldSign As New dOldSignPhoto

                                ' History here is fetched by customer number alone, sorted newest
                                ' first by AutoNo, and only the first row whose entry day is not
                                ' after pDate is appended.
                                dCustomerSignatures = dOldSign.GetListByCustNo(pCustNo)

                                dView = dCustomerSignatures.DefaultView
                                dView.Sort = "AutoNo Desc"
                                For Each mRowView In dView
                                    bytPhoto = Nothing

                                    bytSign = Nothing

                                    If Not IsDateNull(mRowView("EntryTime")) Then
                                        If pDate < New Date(CDate(mRowView("EntryTime")).Year, CDate(mRowView("EntryTime")).Month, CDate(mRowView("EntryTime")).Day) Then
                                            Continue For
                                        End If
                                    End If

                                    If Not IsDBNull(mRowView("sign")) Then bytSign = CType(mRowView("sign"), Byte())
                                    If Not IsDBNull(mRowView("photo")) Then bytPhoto = CType(mRowView("photo"), Byte())

                                    With Me
                                        .Add(pBranchCode, pCustNo, pAcno, 0, objCustomerSignatures.Operator_Renamed, gCustomerName(pCustNo), bytSign, bytPhoto, objCustomerSignatures.Operator_Renamed, objCustomerSignatures.Supervisor, objCustomerSignatures.Authorised, , , , "RED", mRowView("EntryTime").ToString)

                                    End With

                                    Exit For
                                Next

                                bytPhoto = Nothing
                                bytSign = Nothing

                                dView = Nothing
                                dCustomerSignatures.Rows.Clear()
                                dCustomerSignatures.Clear()
                                dCustomerSignatures.Dispose()
                                dCustomerSignatures = Nothing


                            End If
                        End If
                    End If

                End With
            End If


            ' Joint holders are read for pAcno on every bank nature. Each found holder is appended
            ' with the holder's customer number, the joint record's name and signatory number 0.
            objJoint = New bJointNamesColl

            objJoint.GetRecords(pAcno, Nothing)

            With objJoint

                For lSignCount = 1 To .Count
                    mblnrec = objCustomerSignatures.GetRecord(.Item(lSignCount).CustNo, Nothing)
                    If mblnrec Then

                        With objCustomerSignatures
                            mblnrec = Me.Add(pBranchCode, .CustNo, pAcno, 0, .Operator_Renamed, objJoint.Item(lSignCount).Name, .Sign, .Photo, .Operator_Renamed, .Supervisor, .Authorised, , , .Status, objCustomerSignatures.PhotoFilePath, objCustomerSignatures.SignFilePath)

                        End With

                    End If

                    ' Under nature 17, the same keep-or-search rule runs for each joint holder.
                    ' The Continue For here moves to the next holder, while the inner one skips a
                    ' history row.
                    If GetBankNature() = 17 Then
                        If Not IsDateNull(pDate) Then
                            If mblnrec And (IsDateNull(objCustomerSignatures.EntryTime) OrElse pDate >= New Date(objCustomerSignatures.EntryTime.Year, objCustomerSignatures.EntryTime.Month, objCustomerSignatures.EntryTime.Day)) Then
                                Continue For
                            End If


                            Dim dOldSign As New dOldSignPhoto

                            dCustomerSignatures = dOldSign.GetListByCustNo(.Item(lSignCount).CustNo)

                            dView = dCustomerSignatures.DefaultView
                            dView.Sort = "AutoNo Desc"
                            For Each mRowView In dView
                                If Not IsDateNull(mRowView("EntryTime")) Then
                                    If pDate < New Date(CDate(mRowView("EntryTime")).Year, CDate(mRowView("EntryTime")).Month, CDate(mRowView("EntryTime")).Day) Then
                                        Continue For
                                    End If
                                End If

                                bytPhoto = Nothing
                                bytSign = Nothing

                                If Not IsDBNull(mRowView("sign")) Then bytSign = CType(mRowView("sign"), Byte())
                                If Not IsDBNull(mRowView("photo")) Then bytPhoto = CType(mRowView("photo"), Byte())

                                With objCustomerSignatures
                                    ' The historic joint item takes the customer number and name
                                    ' from the joint record, and the operator data and status from
                                    ' the last customer signature lookup.
                                    Add(pBranchCode, objJoint.Item(lSignCount).CustNo, pAcno, 0, .Operator_Renamed, objJoint.Item(lSignCount).Name, bytSign, bytPhoto, .Operator_Renamed, .Supervisor, .Authorised, , , .Status, "RED", mRowView("EntryTime").ToString)

                                End With
                                Exit For
                            Next

                            bytPhoto = Nothing
                            bytSign = Nothing

                            dView = Nothing
                            dCustomerSignatures.Rows.Clear()
                            dCustomerSignatures.Clear()
                            dCustomerSignatures.Dispose()
                            dCustomerSignatures = Nothing

                        End If
                    End If

                Next
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCustSignPhoto", g_modName)
        Finally
            ' The references are released on both success and error. The history tables are
            ' already disposed inside the loops.
            objCustomerSignatures = Nothing
            objJoint = Nothing

        End Try
    End Sub

End Class
