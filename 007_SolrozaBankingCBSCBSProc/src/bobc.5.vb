' Validates and saves bill records for this class, mainly changes to a bill's due date and their
' authorisation, and returns the lookup lists its screens need. InsUpdDueDtChange always runs
' IsValid first, which rebuilds ErrorStr from the object's properties and decides the result.
' After validation, the properties are copied into rsMain through FillRs and saved by the dobc
' data object. Lists come from the master business objects: branch, bank, buyer, bills-control and
' commission. Every public and private routine wraps any exception with its own name and g_modName
' through LANVOVEXError and rethrows it.
#Region "Imports .. "

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.ModuleData

#End Region


Partial Public Class bobc
    Inherits BusinessCommon

#Region "Declarations ... "

#End Region

#Region "Member Var ..."

#End Region

#Region "Class Level Const ... "

#End Region

#Region "Class Level Variables .."

#End Region

#Region "Instance Functions, Procedures ... "

    ''' <summary>
    ''' Returns False with no database work when IsValid fails, and ErrorStr then holds the reasons.
    ''' Otherwise OperationType picks one of three paths. UpdateChangeDueDate reloads the due-date
    ''' fields from history and saves them. DueDateChange copies the current row into history and
    ''' then saves the new values. AuthorizeChangeDueDate moves the original due date forward and
    ''' marks it authorised. Any other operation type only calls FillRs, and returns False.
    ''' </summary>
    Public Function InsUpdDueDtChange() As Boolean
        Dim retval As Boolean
        Dim myDO As dobc
        Dim rsTemp As DataTable

        Try

            If IsValid() = False Then Return False

            ' The data object exists only for this call and is released in Finally.
            myDO = New dobc

            'insert record ....
            If OperationType = EnOBCOperationType.UpdateChangeDueDate Then

                'first insert into hist table the existing record

                rsTemp = myDO.GetHistRec(BranchCode, CShort(BillCtrlType), Number, OBCYear)

                ' When no history row exists, the due-date properties keep their current values
                ' and are saved as they are.
                If rsTemp.Rows.Count > 0 Then

                    With rsTemp
                        ' Each DBNull column falls back to an empty string for dates and 0 for
                        ' numbers. The supervisor and authorising node are forced to 0, so the
                        ' restored row always reads as unauthorised by anyone.
                        OrgDueDate = IIf(IsDBNull(.Rows(0)("OrgDueDate")), "", .Rows(0)("OrgDueDate"))
                        ExtendedDays = IIf(IsDBNull(.Rows(0)("ExtendedDays")), 0, .Rows(0)("ExtendedDays"))
                        DueDtOperator = IIf(IsDBNull(.Rows(0)("DueDtOperator")), 0, .Rows(0)("DueDtOperator"))
                        IsDueDtAuthorised = IIf(IsDBNull(.Rows(0)("IsDueDtAuthorised")), 0, .Rows(0)("IsDueDtAuthorised"))
                        DueDtSupervisor = 0
                        DueDtChangeDt = IIf(IsDBNull(.Rows(0)("DueDtChangeDt")), "", .Rows(0)("DueDtChangeDt"))
                        DueDtChangeNode = IIf(IsDBNull(.Rows(0)("DueDtChangeNode")), 0, .Rows(0)("DueDtChangeNode"))
                        DueDtAuthoNode = 0
                        duedays = IIf(IsDBNull(.Rows(0)("DueDays")), 0, .Rows(0)("DueDays"))

                    End With
                End If

                ' FillRs has to run after the properties are set, because InsertUpdateRecord saves
                ' rsMain and not the properties.
                FillRs()

                retval = myDO.InsertUpdateRecord(rsMain)
            Else
                'in case of BuyerAcc Authorization
                If OperationType = EnOBCOperationType.AuthorizeChangeDueDate Then
                    ' A missing or non-date original due date falls back to purchasedate as the
                    ' base for the extension.
                    If Not IsDate(OrgDueDate) Then OrgDueDate = purchasedate
                    ' The new due date is the base plus ExtendedDays calendar days. For example,
                    ' an OrgDueDate of 10-Mar with ExtendedDays of 15 becomes 25-Mar. A zero
                    ' extension leaves the date as it was, and a negative one moves it earlier.
                    OrgDueDate = DateAdd(DateInterval.Day, ExtendedDays, OrgDueDate)
                    IsDueDtAuthorised = EnumClass.YesNoEnum.Yes
                    ' The interest period decides which interest date follows the new due date.
                    ' One-time interest is next charged on it. A period of None records it as the
                    ' last interest date. Any other period changes neither date.
                    If InterestPrd = OCCOBCIntPrd.OB_OneTime Then
                        NextIntDate = OrgDueDate
                    ElseIf InterestPrd = OCCOBCIntPrd.OB_None Then
                        LastIntDate = OrgDueDate
                    End If
                End If


                ' This single FillRs serves both later branches. Anything assigned after it is not
                ' part of the saved row.
                FillRs()

                If OperationType = EnOBCOperationType.DueDateChange Then

                    ' The history copy is taken before the update so that it keeps the previous
                    ' due date. The status of this call is overwritten by the update's status on
                    ' the next line.
                    retval = myDO.InsRecInHistory(BranchCode, CShort(BillCtrlType), Number, OBCYear)
                    retval = myDO.InsertUpdateRecord(rsMain)
                    ' These resets happen after FillRs, so they change only the in-memory object
                    ' and not the row just saved.
                    IsDueDtAuthorised = EnumClass.YesNoEnum.No
                    DueDtSupervisor = 0
                    DueDtAuthoNode = 0
                End If
                If OperationType = EnOBCOperationType.AuthorizeChangeDueDate Then
                    retval = myDO.InsertUpdateRecord(rsMain)
                    ' A difference voucher for the extended days is posted only when there is no
                    ' interest period. Its result does not change retval, because the jump and the
                    ' normal path reach the same Return.
                    If IsDBNull(InterestPrd) Or InterestPrd = OCCOBCIntPrd.OB_None Then
                        If fPostDiffVoucher(ExtendedDays) Then
                            GoTo Completed
                        End If
                    ElseIf InterestPrd = OCCOBCIntPrd.OB_OneTime Then
                    End If
                End If
            End If
Completed:
            Return retval

        Catch excp As Exception
            ' The original exception is wrapped with this method's name and rethrown. No partial
            ' result is returned.
            Throw LANVOVEXError(excp, "InsUpdDueDtChange", g_modName)
        Finally
            myDO = Nothing
        End Try


    End Function

    Public Function SaveAll()

    End Function

    Public Function AbortAll()

    End Function


    ''' <summary>
    ''' Picks the data source from the bill-control type's base type. Types with a base type below 4
    ''' are listed through the docc data object, and the others through dobc. Both filter on the
    ''' object's own BranchCode. Nothing is returned when the bill-control type cannot be loaded.
    ''' </summary>
    Public Function GetList(ByRef pBillCtrlType As Int32, ByRef pyear As Int32, Optional ByRef pForOperation As EnOCCOperationType = EnOCCOperationType.Normal, Optional ByRef pBranchCode As Int32 = Nothing) As DataTable

        Dim myDO As dobc
        Dim myDOOCC As docc
        Dim myBO As bBillsControl
        Try

            myDO = New dobc
            myDOOCC = New docc

            myBO = New bBillsControl
            If myBO.GetRecord(pBillCtrlType) Then
                If myBO.BaseType < 4 Then
                    ' The trailing 0 is passed through unchanged to docc's list call.
                    Return myDOOCC.GetList(BranchCode, pBillCtrlType, pyear, pForOperation, 0)
                Else

                    Return myDO.GetList(BranchCode, pBillCtrlType, pyear, pForOperation)
                End If


            Else
                Return Nothing
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", g_modName)
        Finally
            myDO = Nothing
            myDOOCC = Nothing
            myBO = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Clears ErrorStr and then appends one message per failed rule, so a single call reports every
    ''' problem at once. Some failures set retval to False directly, but the final result is
    ''' recomputed from ErrorStr. Any message therefore makes the call fail. BaseType is also loaded
    ''' from the bill-control record as a side effect, and the later send-branch rule uses it.
    ''' </summary>
    Public Function IsValid() As Boolean
#Region "Declaration.."
        Dim retval As Boolean
        Dim myBO As bBillsControl
        Dim myBOCBR As bBillsControlBranch
        Dim datBranchDate As Object
        Dim myBOBank As bBankMaster

#End Region

        Try
            '-----------------------------------------------------------------------
            '   Checks the following Conditions :
            '       1.  Base Type
            '       2.  Branch Code
            '       3. Acno
            '       4. LrNumber
            '       5. LrDate
            '       6. BillDate
            '       7. BillAmount
            '       8.  GoodsValue
            '       9.  ByWhom
            '       10.  Commission
            '       11.  Adjustment
            '       12.  Operator
            '       13.  TransportName
            '       14.  ActName
            '       15.  CollBranch
            '       16.  SendBranch
            '       17.  DueDate
            '       18. Duedaysfrom
            '       Return Value based on ErrorStr
            '-----------------------------------------------------------------------
            ErrorStr = ""
            ' myBO is created but not used. The base-type lookup runs through the class-level
            ' mBillsControl instead.
            myBO = New bBillsControl
            myBOCBR = New bBillsControlBranch
            myBOBank = New bBankMaster

            retval = True

            '---------------------------------
            '1.  Validating BaseType
            '-------------------------------
            With mBillsControl
                ' When the bill-control type is not found, BaseType keeps its previous value for
                ' the send-branch rule below.
                If .GetRecord(BillCtrlType) Then
                    BaseType = .BaseType
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1107")
                    retval = False
                End If
            End With

            '---------------------------------
            '1.5 validate branch 
            '---------------------------------
            mBranchMaster = New bBranchMaster
            ' A fresh mBranchMaster is created on each call and set to Nothing in Finally. Other
            ' methods cannot rely on it after validation.
            With mBranchMaster
                ' An unknown branch is recorded, but the remaining checks still run.
                If Not .GetRecord(BranchCode) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0274") & vbCrLf
                    retval = False
                Else
                    datBranchDate = .WorkingDate
                    ' A system lock or maintenance mode jumps straight to the return, skipping
                    ' every later check. ErrorStr then holds only the branch messages, and the
                    ' result is False.
                    If .SystemLock <> False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0301") & vbCrLf
                        retval = False
                        GoTo Completed
                    End If
                    ''check branch maintenance mode
                    If .MaintainanceMode <> False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0302") & vbCrLf
                        retval = False
                        GoTo Completed
                    End If
                    If CDate(.WorkingDate) <> CDate(OBCdate) Then
                    End If
                End If
            End With

            '---------------------------------
            '2.  Validating Branch Code (Not Required)
            '-------------------------------

            '---------------------------------
            '3.  Validating Account Number 
            ''--------------------------------
            If Acno <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1108") & vbCrLf
            Else
                ' A positive account number must also exist, be valid, and belong to one of the
                ' bill account base types accepted by fIsAcNoValid.
                If Not fIsAcNoValid(Acno) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1109") & vbCrLf
                End If
            End If

            '------------------------------
            '4. Validating LrNumber
            '------------------------------
            If String.IsNullOrEmpty(lrnumber) OrElse lrnumber.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1110") & vbCrLf
            End If

            '------------------------------
            '5. Validating LrDate
            '------------------------------
            If IsDateNull(lrdate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1111") & vbCrLf
            End If

            '------------------------------
            '6. Validating BillDate
            '------------------------------
            If IsDateNull(BillDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1112") & vbCrLf
            End If

            '------------------------------
            '6.5 additional validations
            '------------------------------
            If Not IsDateNull(lrdate) AndAlso Not IsDateNull(BillDate) AndAlso CDate(lrdate) < CDate(BillDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1113") & vbCrLf
            End If

            '-----------------------------
            '7. Validating BillAmount
            '-----------------------------
            If billamount <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1114") & vbCrLf
            End If

            '-----------------------------
            '8. Validating GodsValue
            '-----------------------------
            If goodsvalue <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1115") & vbCrLf
            End If

            '-----------------------------
            '9. Validating ByWhom
            '-----------------------------
            If String.IsNullOrEmpty(bywhom) OrElse bywhom.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1116") & vbCrLf
            End If

            '------------------------------
            '9.5 Validating BillNumber
            '------------------------------
            If String.IsNullOrEmpty(billnumber) OrElse billnumber.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0785") & vbCrLf
            End If
            If IsDateNull(BillDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1112") & vbCrLf
            End If

            '-----------------------------
            '10.Validating Commission
            '-----------------------------
            If Commission > billamount Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1117") & vbCrLf
            End If

            '-----------------------------
            '11.Validating Adjustment
            '-----------------------------
            If adjustment > billamount Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1118") & vbCrLf
            End If

            '-----------------------------
            '12. Validating Operator
            '-----------------------------
            If Operator_Renamed <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1119") & vbCrLf
            End If

            '-----------------------------
            '13. Validating TransportName 
            '-----------------------------
            If String.IsNullOrEmpty(transportname) OrElse transportname.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1120") & vbCrLf
            End If

            '-----------------------------
            '14. Validating ActName
            '-----------------------------
            If String.IsNullOrEmpty(actname) OrElse actname.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1121") & vbCrLf
            End If

            '------------------------------
            '15.  Validating CollBranch
            '------------------------------
            With myBOCBR
                ' The branch must have a collection setup for this bill-control type. The lookup
                ' uses the same BranchCode and BillCtrlType as the main record.
                If Not .GetRecord(BranchCode, BillCtrlType) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1122") & vbCrLf
                End If
            End With

            '------------------------------
            '16.  Validating SendBranch 
            '------------------------------
            If BaseType <> 3 Then
                If sendbankcode = vcOwnBank Then
                    If sendbranchcode <= 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0804") & vbCrLf
                        retval = False
                    Else
                        If sendbranchcode = BranchCode Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1123") & vbCrLf
                            retval = False
                        Else
                            If Not mBranchMaster.GetRecord(sendbranchcode) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0805") & vbCrLf
                                retval = False
                            End If
                        End If
                    End If
                End If
            End If
            ' For another bank, sendbranchcode is looked up in the bank master and not the branch
            ' master. Both this rule and the own-bank rule run when both conditions hold.
            If recbank = vcOtherBank Then
                If sendbranchcode = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0804") & vbCrLf
                    retval = False
                End If
                With myBOBank
                    If Not .GetRecord(sendbranchcode) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0805") & vbCrLf
                        retval = False
                    End If
                End With
            End If

            '-----------------------------
            '18.  Validating duedaysfrom
            '-----------------------------

            If duedaysfrom <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1124") & vbCrLf
                retval = False
            End If


            '------------------------------
            '19.  Validating DueDate
            '------------------------------
            If IsDateNull(DueDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1125") & vbCrLf
                retval = False
            End If


            ' This recomputation overrides every earlier retval assignment. Rules that only append
            ' to ErrorStr still fail the validation.
            If String.IsNullOrEmpty(ErrorStr) OrElse ErrorStr.Trim = "" Then
                retval = True
            Else
                retval = False
            End If

            ' Checked after the recomputation so that it adds its own failure. A purchase amount
            ' equal to the bill amount passes.
            If OperationType = EnOBCOperationType.Purchase Then


                If purchaseamount > billamount Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1126") & vbCrLf
                    retval = False
                End If

            End If

Completed:
            Return retval

        Catch excp As Exception
            Throw LANVOVEXError(excp, "IsValid", g_modName)
        Finally
            ' mAccounts is cleared along with the locals, even though this method does not assign
            ' it.
            mBranchMaster = Nothing
            mAccounts = Nothing
            myBOBank = Nothing
        End Try

    End Function


    Public Function fGetOwnBranchList() As DataTable

        Dim myBO As bBranchMaster

        Try
            myBO = New bBranchMaster


            ' The empty string and 0 are passed through unchanged to the branch master's list call
            ' with the Normal list option.
            Return myBO.GetList(myListOptions.Normal, "", 0)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "fgeOwnBranchList", g_modName)
        Finally
            myBO = Nothing
        End Try
    End Function

    Public Function fGetBankList() As DataTable

        Dim myBO As bBankMaster

        Try
            myBO = New bBankMaster

            Return myBO.GetList(myListOptions.Normal)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "fGetBankList", g_modName)
        Finally
            myBO = Nothing
        End Try


    End Function

    Public Function fGetOCCBaseTypeList() As DataTable

        Dim myBO As bBillsControl
        Try
            myBO = New bBillsControl

            ' Only base types of the OCC bills module are returned. The 0 is passed through
            ' unchanged.
            Return myBO.fGetBaseTypeList(EnBillsModule.OCC, 0)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fGetOCCBaseTypeList", g_modName)
        Finally
            myBO = Nothing
        End Try

    End Function

    Public Function fGetBuyerList() As DataTable
        Dim myBO As bBuyerMaster
        Try
            myBO = New bBuyerMaster
            Return myBO.GetList(myListOptions.Normal)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fGetBuyerList", g_modName)
        Finally
            myBO = Nothing
        End Try

    End Function

    Private Function fIsBranchValid(ByVal pBranchCode As Integer) As Boolean

        Try
            Return True

        Catch excp As Exception
            Throw LANVOVEXError(excp, "fIsBranchValid", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only for a positive account number whose record loads, is valid, and has one of
    ''' the four OBC base types. A number of zero or below counts as valid only when pNullAsValid is
    ''' True. If GetRecord fails, no Return runs, so the function yields Boolean's default, False.
    ''' </summary>
    Private Function fIsAcNoValid(ByVal pAcNo As Double, Optional ByRef pNullAsValid As Boolean = False) As Boolean
        Dim myBO As bAccounts
        Try
            If pAcNo <= 0 Then
                If pNullAsValid Then
                    Return True
                Else
                    Return False
                End If
            End If
            myBO = New bAccounts
            With myBO
                ' Nothing, 0, 0, True and True are passed unchanged to the accounts lookup along
                ' with the account number.
                If .GetRecord(pAcNo, Nothing, 0, 0, True, True) Then
                    If .IsValidAccount Then
                        Select Case .BaseType
                            ' For example, an account whose base type is BuyerBaseType passes,
                            ' while a valid account of any other base type falls to Case Else and
                            ' is rejected.
                            Case OBCBaseType.BaseType, OBCBaseType.BuyerBaseType, OBCBaseType.OBCParty, OBCBaseType.InwBaseType
                                Return True
                            Case Else
                                Return False
                        End Select
                    Else
                        Return False
                    End If
                End If
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fIsAcNoValid", g_modName)
        Finally
            myBO = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the commission patterns for the given charge type, straight from the commission
    ''' business object.
    ''' </summary>
    Private Function fGetCommiPostReturnList(ByVal pValueType As ChargesPatternIdEnum) As DataTable

        Dim myBO As bCommission
        Try

            myBO = New bCommission

            Return myBO.GetPatternList(pValueType)

        Catch excp As Exception
            ' The error label given to LANVOVEXError differs from this method's name, so wrapped
            ' exceptions from here report that label.
            Throw LANVOVEXError(excp, "fGetCommiPostExchangeList", g_modName)
        Finally
            myBO = Nothing
        End Try

    End Function

    Private Function fGetCommiPostReturnAmt(ByVal pValueType As ChargesPatternIdEnum, ByVal pBranchCode As Double, ByVal pBillType As Integer) As Double

        Try

            Return 0

        Catch excp As Exception
            Throw LANVOVEXError(excp, "fGetCommiPostReturnAmt", g_modName)
        End Try

    End Function


    Private Function fCreateClearingTransaction() As Boolean
        Try
            Return True

        Catch excp As Exception
            Throw LANVOVEXError(excp, "sCreateClearingTransaction", g_modName)
        End Try


    End Function

    Private Function fCreateReceiveTransaction() As Boolean

        Try
            Return True

        Catch excp As Exception
            Throw LANVOVEXError(excp, "fCreateReceiveTransaction", g_modName)
        End Try

    End Function

    Private Sub sPostAccountingEntries()
        Try

        Catch excp As Exception
            Throw LANVOVEXError(excp, "fCreateReceiveTransaction", g_modName)

        End Try

    End Sub

#End Region


End Class
