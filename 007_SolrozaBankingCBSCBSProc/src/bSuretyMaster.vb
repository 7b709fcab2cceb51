' Holds one surety record as properties and moves it between those properties and a DataTable from
' dSuretyMaster. GetRecord and GetRecordByCustomer load rsMain, and FillProperties copies its
' first row into the properties. InsertUpdateRecord goes the other way: FillRs writes the
' properties into that row, the table is handed to dSuretyMaster.InsertUpdateRecord, and the
' properties are reloaded on success. Pass and Reject reload a record by customer, set the
' authorisation fields and save it again. Their blnPass and blnReject flags tell
' InsertUpdateRecord to keep those values. IsValid and IsValidSurety build ErrorStr as messages
' joined by "|".
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bSuretyMaster
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSuretyMaster"

    Private mvarAuto As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarCustNo As Double 'local copy
    Private mvarDocNo As String 'local copy
    ''' <summary>
    ''' The date fields are Object rather than Date so they can hold DBNull.Value, which
    ''' FillProperties stores for a null column and FillRs writes for anything that is not a date.
    ''' </summary>
    Private mvarDocOrgDate As Object 'local copy
    Private mvarDocLastRenDate As Object 'local copy
    Private mvarDocNextRenDate As Object 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarRelation As Short 'local copy
    Private mvarITaxAmount As Decimal 'local copy
    Private mvarITLastYearDate As Object 'local copy
    Private mvarWealthTaxDate As Object 'local copy
    Private mvarWealthTaxAmount As Decimal 'local copy
    Private mvarMemberCode As Integer 'local copy
    Private mvarShareCertiNo As Integer 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarCorrectionOpr As Integer 'local copy
    Private mvarCorrectionSpr As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarCreatedOn As Object 'local copy
    Private mvarModifiedOn As Object 'local copy
    Private mvarFlag As Short 'local copy
    Private mvarCustomerName As String 'local copy
    ''' <summary>
    ''' IsValid clears this before its checks. IsValidCustomer and IsValidSurety only append to it,
    ''' so their messages pile up until IsValid runs or the caller clears it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Set by GetRecord, GetRecordByCustomer and the Insert path of InsertUpdateRecord.
    ''' FillProperties and FillRs read and write only Rows(0).
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow
    ''' <summary>
    ''' While either flag is True, the Update branch of InsertUpdateRecord keeps the Authorised and
    ''' CorrectionSpr values that Pass or Reject set, instead of forcing Authorised to 2. Both are
    ''' set back to False before Pass and Reject return.
    ''' </summary>
    Private blnPass As Boolean = False
    Private blnReject As Boolean = False
    'local variable(s) to hold property value(s)

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    Public Property CustNo() As Double
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Double)
            mvarCustNo = Value
        End Set
    End Property


    Public Property DocNo() As String
        Get
            DocNo = mvarDocNo
        End Get
        Set(ByVal Value As String)
            mvarDocNo = Value
        End Set
    End Property
    Public Property DocOrgDate() As Object
        Get
            DocOrgDate = mvarDocOrgDate
        End Get
        Set(ByVal Value As Object)
            mvarDocOrgDate = Value
        End Set
    End Property
    Public Property DocLastRenDate() As Object
        Get
            DocLastRenDate = mvarDocLastRenDate
        End Get
        Set(ByVal Value As Object)
            mvarDocLastRenDate = Value
        End Set
    End Property
    Public Property DocNextRenDate() As Object
        Get
            DocNextRenDate = mvarDocNextRenDate
        End Get
        Set(ByVal Value As Object)
            mvarDocNextRenDate = Value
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
    Public Property Relation() As Short
        Get
            Relation = mvarRelation
        End Get
        Set(ByVal Value As Short)
            mvarRelation = Value
        End Set
    End Property
    Public Property ITaxAmount() As Decimal
        Get
            ITaxAmount = mvarITaxAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarITaxAmount = Value
        End Set
    End Property
    Public Property ITLastYearDate() As Object
        Get
            ITLastYearDate = mvarITLastYearDate
        End Get
        Set(ByVal Value As Object)
            mvarITLastYearDate = Value
        End Set
    End Property
    Public Property WealthTaxDate() As Object
        Get
            WealthTaxDate = mvarWealthTaxDate
        End Get
        Set(ByVal Value As Object)
            mvarWealthTaxDate = Value
        End Set
    End Property
    Public Property WealthTaxAmount() As Decimal
        Get
            WealthTaxAmount = mvarWealthTaxAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarWealthTaxAmount = Value
        End Set
    End Property
    Public Property MemberCode() As Integer
        Get
            MemberCode = mvarMemberCode
        End Get
        Set(ByVal Value As Integer)
            mvarMemberCode = Value
        End Set
    End Property
    Public Property ShareCertiNo() As Integer
        Get
            ShareCertiNo = mvarShareCertiNo
        End Get
        Set(ByVal Value As Integer)
            mvarShareCertiNo = Value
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
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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
    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property
    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
        End Set
    End Property
    Public Property Flag() As Short
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Short)
            mvarFlag = Value
        End Set
    End Property
    Public Property CorrectionOpr() As Integer
        Get
            CorrectionOpr = mvarCorrectionOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOpr = Value
        End Set
    End Property
    Public Property CorrectionSpr() As Integer
        Get
            CorrectionSpr = mvarCorrectionSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionSpr = Value
        End Set
    End Property



    ''' <summary>
    ''' Read-only here; only IsValidCustomer sets the backing field, from the trimmed name that
    ''' bCustomer returns.
    ''' </summary>
    Public ReadOnly Property CustomerName() As String
        Get
            CustomerName = mvarCustomerName
        End Get
    End Property
    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties. A null numeric column becomes 0, a null string
    ''' becomes "", and a null date stays DBNull.Value. With Option Strict Off, each Object value
    ''' converts implicitly to the property's type. An empty table makes Rows(0) throw, and the
    ''' exception is rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            CustNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")), 0, rsMain.Rows(0).Item("CustNo"))
            DocNo = IIf(IsDBNull(rsMain.Rows(0).Item("DocNo")), "", rsMain.Rows(0).Item("DocNo"))
            DocOrgDate = IIf(IsDBNull(rsMain.Rows(0).Item("DocOrgDate")), System.DBNull.Value, rsMain.Rows(0).Item("DocOrgDate"))
            DocLastRenDate = IIf(IsDBNull(rsMain.Rows(0).Item("DocLastRenDate")), System.DBNull.Value, rsMain.Rows(0).Item("DocLastRenDate"))
            DocNextRenDate = IIf(IsDBNull(rsMain.Rows(0).Item("DocNextRenDate")), System.DBNull.Value, rsMain.Rows(0).Item("DocNextRenDate"))
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
            Relation = IIf(IsDBNull(rsMain.Rows(0).Item("Relation")), 0, rsMain.Rows(0).Item("Relation"))
            ITaxAmount = IIf(IsDBNull(rsMain.Rows(0).Item("ITaxAmount")), 0, rsMain.Rows(0).Item("ITaxAmount"))
            ITLastYearDate = IIf(IsDBNull(rsMain.Rows(0).Item("ITLastYearDate")), System.DBNull.Value, rsMain.Rows(0).Item("ITLastYearDate"))
            WealthTaxDate = IIf(IsDBNull(rsMain.Rows(0).Item("WealthTaxDate")), System.DBNull.Value, rsMain.Rows(0).Item("WealthTaxDate"))
            WealthTaxAmount = IIf(IsDBNull(rsMain.Rows(0).Item("WealthTaxAmount")), 0, rsMain.Rows(0).Item("WealthTaxAmount"))
            MemberCode = IIf(IsDBNull(rsMain.Rows(0).Item("MemberCode")), 0, rsMain.Rows(0).Item("MemberCode"))
            ShareCertiNo = IIf(IsDBNull(rsMain.Rows(0).Item("ShareCertiNo")), 0, rsMain.Rows(0).Item("ShareCertiNo"))
            Remarks = IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            CorrectionOpr = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionOpr")), 0, rsMain.Rows(0).Item("CorrectionOpr"))
            CorrectionSpr = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionSpr")), 0, rsMain.Rows(0).Item("CorrectionSpr"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            ' CreatedOn and ModifiedOn are copied as they stand, so a null column arrives as
            ' DBNull.Value in the Object property.
            CreatedOn = rsMain.Rows(0).Item("CreatedOn")
            ModifiedOn = rsMain.Rows(0).Item("ModifiedOn")
            Flag = IIf(IsDBNull(rsMain.Rows(0).Item("Flag")), 0, rsMain.Rows(0).Item("Flag"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties, writing into Rows(0). A numeric 0 or an empty string is written
    ''' as DBNull, so a round trip turns a stored 0 into null: Amount 0 is saved as null and read
    ''' back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try

            dr = rsMain.Rows(0)

            dr("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr("CustNo") = IIf(CustNo = 0, System.DBNull.Value, CustNo)
            dr("DocNo") = IIf(DocNo = "", System.DBNull.Value, DocNo)
            ' Any value that is not a date, such as Nothing or the text "abc", is replaced by
            ' DBNull.Value in the property as well as in the column. After the save, the property
            ' then reads DBNull.Value rather than the bad input.
            If IsNothing(DocOrgDate) Or Not IsDate(DocOrgDate) Then
                DocOrgDate = DBNull.Value
            End If
            dr("DocOrgDate") = DocOrgDate
            If IsNothing(DocLastRenDate) Or Not IsDate(DocLastRenDate) Then
                DocLastRenDate = DBNull.Value
            End If
            dr("DocLastRenDate") = DocLastRenDate
            If IsNothing(DocNextRenDate) Or Not IsDate(DocNextRenDate) Then
                DocNextRenDate = DBNull.Value
            End If
            dr("DocNextRenDate") = DocNextRenDate
            dr("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
            dr("Relation") = IIf(Relation = 0, System.DBNull.Value, Relation)
            dr("ITaxAmount") = IIf(ITaxAmount = 0, System.DBNull.Value, ITaxAmount)
            If IsNothing(ITLastYearDate) Or Not IsDate(ITLastYearDate) Then
                ITLastYearDate = DBNull.Value
            End If
            dr("ITLastYearDate") = ITLastYearDate
            If IsNothing(WealthTaxDate) Or Not IsDate(WealthTaxDate) Then
                WealthTaxDate = DBNull.Value
            End If
            dr("WealthTaxDate") = WealthTaxDate
            dr("WealthTaxAmount") = IIf(WealthTaxAmount = 0, System.DBNull.Value, WealthTaxAmount)
            dr("MemberCode") = IIf(MemberCode = 0, System.DBNull.Value, MemberCode)
            dr("ShareCertiNo") = IIf(ShareCertiNo = 0, System.DBNull.Value, ShareCertiNo)
            dr("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)
            ' Status, Operator and Authorised are written even when 0. Authorised = 0 is the value
            ' Pass and Reject store and the one IsValidSurety accepts, so it must not become null.
            dr("Status") = Status
            dr("Operator") = Operator_Renamed
            dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            dr("CorrectionOpr") = IIf(CorrectionOpr = 0, System.DBNull.Value, CorrectionOpr)
            dr("CorrectionSpr") = IIf(CorrectionSpr = 0, System.DBNull.Value, CorrectionSpr)
            dr("Authorised") = Authorised
            ' Only Nothing is turned into DBNull here; unlike the other date fields, no IsDate
            ' check is made.
            dr("CreatedOn") = IIf(IsNothing(CreatedOn), System.DBNull.Value, CreatedOn)
            dr("ModifiedOn") = IIf(IsNothing(ModifiedOn), System.DBNull.Value, ModifiedOn)
            dr("Flag") = IIf(Flag = 0, System.DBNull.Value, Flag)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)


        End Try


    End Sub


    ''' <summary>
    ''' Returns False when no row matches and leaves the properties unchanged. rsMain still receives
    ''' the empty table, which the Insert path of InsertUpdateRecord relies on to get a table it can
    ''' add a row to.
    ''' </summary>
    Public Function GetRecord(ByVal iAuto As Integer) As Boolean

        Dim mData As dSuretyMaster
        Try
            mData = New dSuretyMaster
            rsMain = mData.GetRecord(iAuto, Nothing)
            If rsMain.Rows.Count = 0 Then
                Return False
            End If
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)


        Finally
            mData = Nothing

        End Try

    End Function


    ''' <summary>
    ''' In Insert mode, or when no table is loaded yet, GetRecord with the current Auto value
    ''' supplies rsMain and a new row is added with defaults. Otherwise FillRs writes into the row
    ''' already loaded. Because the operator is Or rather than OrElse, both sides of the test are
    ''' always evaluated.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim mdata As dSuretyMaster
        Try
            mdata = New dSuretyMaster
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(Auto_Renamed)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' These defaults apply to every new row: Status 0, Authorised 1 and both
                ' correction fields 0. An Update call that arrives with no table loaded also
                ' passes through here and is then changed to Authorised 2 by the block below.
                Status = 0
                Authorised = 1
                CorrectionOpr = 0
                CorrectionSpr = 0
            End If

            ' Example: an ordinary edit saved with Update stores Authorised 2 and CorrectionSpr 0.
            ' When Pass calls this with blnPass True, the Authorised 0 it set is saved unchanged.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                If Not blnPass And Not blnReject Then

                    Authorised = 2
                    CorrectionSpr = 0
                End If
            End If
            FillRs()
            InsertUpdateRecord = mdata.InsertUpdateRecord(rsMain)
            mdata = Nothing
            ' Reloading makes the properties reflect the table as the data layer left it after the
            ' save.
            If InsertUpdateRecord Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        Finally
            mdata = Nothing

        End Try

    End Function

    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Each check runs on its own, so every missing field adds a message and none stops the others.
    ''' The checks depend on GetBankNature: DocNo is required unless it returns 10 or 11, and
    ''' MemberCode and ShareCertiNo are required unless it returns 10. Example: with GetBankNature
    ''' 11, DocNo "" and MemberCode 0, only the MemberCode message is added.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            IsValid = True
            ErrorStr = ""

            If CustNo = 0 Then
                IsValid = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0198") & "|"
            End If

            If BranchCode = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0149") & "|"
            End If

            If Amount = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0199") & "|"
            End If
            If GetBankNature() <> 11 And GetBankNature() <> 10 Then
                If DocNo = "" Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0200") & "|"
                End If
            End If
            If (GetBankNature() <> 10) Then
                If MemberCode = 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0201") & "|"
                End If
            End If
            If (GetBankNature() <> 10) Then
                If ShareCertiNo = 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0202") & "|"
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's table for the branch straight through. Clearing tmpDt in Finally
    ''' does not affect the reference already assigned as the return value.
    ''' </summary>
    Public Function GetList(ByVal iBranchId As Integer) As DataTable
        Dim mData As dSuretyMaster
        Dim tmpDt As DataTable
        Try
            mData = New dSuretyMaster
            tmpDt = mData.GetList(iBranchId)
            GetList = tmpDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)

        Finally
            mData = Nothing
            tmpDt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Replaces rsMain even when no row matches. In that case the function returns its default
    ''' False and the properties keep whatever they held before.
    ''' </summary>
    Public Function GetRecordByCustomer(ByVal iBranchId As Integer, ByVal iCustNo As Double) As Boolean
        Dim mData As dSuretyMaster
        Try
            mData = New dSuretyMaster
            rsMain = mData.GetRecordByCustomer(iBranchId, iCustNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByCustomer = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustomer", g_modName)


        Finally
            mData = Nothing

        End Try
    End Function


    ''' <summary>
    ''' Delegates to bCustomer with the number converted by CInt, which rounds a fractional value
    ''' and throws on values outside the Integer range; that error is rethrown wrapped. On failure
    ''' the customer's ErrorStr is appended to this one. On success the trimmed name becomes
    ''' CustomerName.
    ''' </summary>
    Public Function IsValidCustomer(ByVal iCustNo As Double, ByVal iOperations As Short) As Boolean
        Dim mData As bCustomer
        Try
            mData = New bCustomer
            IsValidCustomer = True
            If Not mData.IsValidCustomer(CInt(iCustNo), iOperations, Nothing, False, False) Then
                IsValidCustomer = False
                ErrorStr &= mData.ErrorStr

            Else
                mvarCustomerName = Trim(mData.Name)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", g_modName)

        Finally
            mData = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Operation 1 fails when a surety record already exists for the branch and customer; otherwise
    ''' it checks the customer through IsValidCustomer, passing operation code 2. Operation 2 needs
    ''' an existing record and then checks its Status and Authorised values. Any other operation
    ''' value returns True without checks. Both branches call GetRecordByCustomer, so rsMain and the
    ''' properties are reloaded from the database as a side effect.
    ''' </summary>
    Public Function IsValidSurety(ByVal lgBranchId As Integer, ByVal lgCustCd As Integer, ByVal iOperations As Short) As Boolean
        Const mOperationNew As Short = 1
        Const mOpeationUpdate As Short = 2
        Try
            IsValidSurety = True
            If iOperations = mOperationNew Then
                If GetRecordByCustomer(lgBranchId, lgCustCd) Then
                    IsValidSurety = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0203") & "|" 'Surety Member record already available."
                    Exit Function
                End If
                If Not IsValidCustomer(lgCustCd, mOpeationUpdate) Then
                    IsValidSurety = False
                    Exit Function
                End If
            ElseIf iOperations = mOpeationUpdate Then
                If Not GetRecordByCustomer(lgBranchId, lgCustCd) Then
                    IsValidSurety = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0204") & "|" 'Surety Member record not available."
                    Exit Function
                End If
                ' The two tests are exclusive in their messages. Example: Status 9 with Authorised
                ' 2 gives only the first message, while Status 1 with Authorised 2 gives only the
                ' second.
                If Status = 9 Then
                    IsValidSurety = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0205") & "|" 'Surety Member account already closed."
                End If
                If Not Authorised = 0 And Not Status = 9 Then
                    IsValidSurety = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0206") & "|" 'Surety Member current account status is not authorised."
                End If

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidSurety", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Only Deletion and Correction do anything; any other AuthoId returns False without touching
    ''' the database. Supervisor is captured before GetRecordByCustomer overwrites the properties,
    ''' so for Deletion the caller's Supervisor value survives the reload and is saved.
    ''' </summary>
    Public Function Pass(ByVal BranchID As Integer, ByVal iCustNo As Integer, ByRef AuthoId As Enums.EnumClass.AuthoIDEnum) As Boolean
        Dim lgSPR As Integer
        Dim lgSPRCor As Integer
        Try

            lgSPR = Supervisor
            lgSPRCor = CorrectionSpr

            blnPass = False
            blnReject = False
            Pass = False

            If AuthoId = Enums.EnumClass.AuthoIDEnum.Deletion Or AuthoId = Enums.EnumClass.AuthoIDEnum.Correction Then
                If GetRecordByCustomer(BranchID, iCustNo) Then
                    If AuthoId = Enums.EnumClass.AuthoIDEnum.Deletion Then
                        Supervisor = lgSPR
                    ElseIf AuthoId = Enums.EnumClass.AuthoIDEnum.Correction Then
                        ' For Correction, CorrectionOpr takes the CorrectionSpr value of the
                        ' reloaded record.
                        CorrectionOpr = CorrectionSpr
                    End If
                    Authorised = 0

                    ' This flag makes InsertUpdateRecord keep Authorised = 0 instead of resetting
                    ' it to 2.
                    blnPass = True
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then Pass = True

                End If
            End If
            ' Clearing both flags here, and again in Catch, means a later direct
            ' InsertUpdateRecord call behaves as a normal edit again.
            blnPass = False
            blnReject = False
        Catch ex As Exception
            blnPass = False
            blnReject = False
            Throw LANVOVEXError(ex, "Pass", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' A Deletion rejection removes the record, while a Correction rejection saves it back with
    ''' Authorised 0 in the same way Pass does, using blnReject. Other AuthoId values return False
    ''' without any change.
    ''' </summary>
    Public Function Reject(ByVal BranchID As Integer, ByVal iCustNo As Integer, ByRef AuthoId As Enums.EnumClass.AuthoIDEnum) As Boolean
        Dim mData As dSuretyMaster
        Dim lgSPR As Integer
        Dim lgSPRCor As Integer
        Try

            lgSPR = Supervisor
            lgSPRCor = CorrectionSpr

            blnPass = False
            blnReject = False
            Reject = False

            If AuthoId = Enums.EnumClass.AuthoIDEnum.Deletion Or AuthoId = Enums.EnumClass.AuthoIDEnum.Correction Then
                If GetRecordByCustomer(BranchID, iCustNo) Then
                    If AuthoId = Enums.EnumClass.AuthoIDEnum.Deletion Then
                        mData = New dSuretyMaster
                        ' Delete only marks the row as Deleted rather than removing it, so the
                        ' table handed to the data layer still carries the row in that state.
                        rsMain.Rows(0).Delete()
                        If mData.InsertUpdateRecord(rsMain) Then Reject = True
                    ElseIf AuthoId = Enums.EnumClass.AuthoIDEnum.Correction Then
                        CorrectionOpr = CorrectionSpr
                        Authorised = 0
                        blnReject = True
                        If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then Reject = True
                    End If

                End If
            End If
            mData = Nothing
            blnPass = False
            blnReject = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)

        Finally
            mData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's result for the given Auto value straight through; any exception is
    ''' rethrown wrapped.
    ''' </summary>
    Public Function getStaffCustomer(ByVal suretyAuto As Long) As Short
        Try
            Dim suretyMember As New Solroza.Banking.CBS.CBSData.dSuretyMaster
            getStaffCustomer = suretyMember.GetStaffCustomer(suretyAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getStaffCustomer", g_modName)
        End Try
    End Function
End Class
