' Business object for one charges sub-pattern record, keyed by pattern number and sub-pattern
' number. GetRecord loads rows from the CBSData.dChargesSubPattern data layer into rsMain and
' copies row 0 into the properties. InsertUpdateRecord writes the properties back into that row
' and saves it. On update, the row's old values are first compared with the properties, and each
' difference is written to change history under one batch id; on insert, one history entry is
' added instead. PassReject reuses this load, edit and save path to authorise or reject a record,
' and the remaining functions pass list and lookup queries straight to the data layer.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bChargesSubPattern
Inherits BusinessCommon


''' <summary>
''' Passed to every LANVOVEXError call, so a wrapped exception names this class together with the
''' method that failed.
''' </summary>
Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesSubPattern"

    'local variable(s) to hold property value(s)
Private mvarAuto As Short 'local copy
Private mvarPatternNo As String 'local copy
Private mvarSubPatternNo As String 'local copy
Private mvarDescription As String 'local copy
Private mvarPeriod As Short 'local copy
Private mvarRoundOff As Decimal 'local copy
Private mvarApplyAmtType As Short 'local copy
Private mvarBaseType As Short 'local copy
Private mvarSupervisor As Integer 'local copy
Private mvarOperator As Integer 'local copy
Private mvarIsAuthorised As Byte 'local copy
Private mvarAuthorisationDate As Object 'local copy
Private mvarStatus As Byte 'local copy
Private mvarExempted As Byte 'local copy
''' <summary>
''' Table behind the current record, filled by GetRecord or built by InsertUpdateRecord for an
''' insert. FillProperties, FillRs and RecordChanges all read or write Rows(0), so rsMain must hold
''' at least one row before they run; with no row they throw, and the error is wrapped.
''' </summary>
Private rsMain As DataTable


''' <summary>
''' Message text for callers. GetRecord replaces it when no row is found, and InsertUpdateRecord
''' appends to it on a duplicate insert. Nothing in this class clears it, so it can still hold text
''' from an earlier call.
''' </summary>
Public ErrorStr As String


    Public Property Auto() As Short
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Short)
            mvarAuto = Value
        End Set
    End Property

    Public Property PatternNo() As String
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As String)
            mvarPatternNo = Value
        End Set
    End Property

    Public Property SubPatternNo() As String
        Get
            SubPatternNo = mvarSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarSubPatternNo = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property Period() As Short
        Get
            Period = mvarPeriod
        End Get
        Set(ByVal Value As Short)
            mvarPeriod = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs the RoundOff column; FillProperties, FillRs and RecordChanges map it under that column
    ''' name.
    ''' </summary>
    Public Property RoundOff1() As Decimal
        Get
            RoundOff1 = mvarRoundOff
        End Get
        Set(ByVal Value As Decimal)
            mvarRoundOff = Value
        End Set
    End Property

    Public Property ApplyAmtType() As Short
        Get
            ApplyAmtType = mvarApplyAmtType
        End Get
        Set(ByVal Value As Short)
            mvarApplyAmtType = Value
        End Set
    End Property

    Public Property BaseType() As Short
        Get
            BaseType = mvarBaseType
        End Get
        Set(ByVal Value As Short)
            mvarBaseType = Value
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

    ''' <summary>
    ''' Backs the Operator column in rsMain.
    ''' </summary>
    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so it can hold either a date or the 0 that FillProperties stores when the
    ''' column is NULL.
    ''' </summary>
    Public Property AuthorisationDate() As Object
        Get
            AuthorisationDate = mvarAuthorisationDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationDate = Value
        End Set
    End Property

    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Byte)
            mvarStatus = Value
        End Set
    End Property

    Public Property Exempted() As Byte
        Get
            Exempted = mvarExempted
        End Get
        Set(ByVal Value As Byte)
            mvarExempted = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties and turns NULL columns into 0 or "". With
    ''' Option Strict Off, each Object value is converted to the property's type at run time, so a
    ''' column value that cannot be converted throws here.
    ''' </summary>
    Private Sub FillProperties()

        Dim rsTmp As DataTable

        Try
            rsTmp = rsMain
            ' IIf evaluates both branches before choosing one; this is harmless here because
            ' reading a DBNull cell does not throw.
            Auto = IIf(IsDBNull(rsTmp.Rows(0)("auto")), 0, rsTmp.Rows(0)("auto"))
            PatternNo = IIf(IsDBNull(rsTmp.Rows(0)("PatternNo")), "", rsTmp.Rows(0)("PatternNo"))
            SubPatternNo = IIf(IsDBNull(rsTmp.Rows(0)("SubPatternNo")), "", rsTmp.Rows(0)("SubPatternNo"))
            Description = IIf(IsDBNull(rsTmp.Rows(0)("Description")), "", rsTmp.Rows(0)("Description"))
            Period = IIf(IsDBNull(rsTmp.Rows(0)("Period")), 0, rsTmp.Rows(0)("Period"))
            RoundOff1 = IIf(IsDBNull(rsTmp.Rows(0)("RoundOff")), 0, rsTmp.Rows(0)("RoundOff"))
            ApplyAmtType = IIf(IsDBNull(rsTmp.Rows(0)("ApplyAmtType")), 0, rsTmp.Rows(0)("ApplyAmtType"))
            BaseType = IIf(IsDBNull(rsTmp.Rows(0)("BaseType")), 0, rsTmp.Rows(0)("BaseType"))
            Supervisor = IIf(IsDBNull(rsTmp.Rows(0)("Supervisor")), 0, rsTmp.Rows(0)("Supervisor"))
            Operator1 = IIf(IsDBNull(rsTmp.Rows(0)("Operator")), 0, rsTmp.Rows(0)("Operator"))
            IsAuthorised = IIf(IsDBNull(rsTmp.Rows(0)("IsAuthorised")), 0, rsTmp.Rows(0)("IsAuthorised"))
            ' A NULL authorisation date becomes the number 0, not Nothing; FillRs and
            ' RecordChanges pass this value through IsDateNull.
            AuthorisationDate = IIf(IsDBNull(rsTmp.Rows(0)("AuthorisationDate")), 0, rsTmp.Rows(0)("AuthorisationDate"))
            Status = IIf(IsDBNull(rsTmp.Rows(0)("Status")), 0, rsTmp.Rows(0)("Status"))
            Exempted = IIf(IsDBNull(rsTmp.Rows(0)("Exempted")), 0, rsTmp.Rows(0)("Exempted"))
            rsTmp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties. Empty strings and zeros are written as DBNull, so Period
    ''' = 0 stores NULL and reads back as 0 again; a stored 0 and a NULL therefore look the same
    ''' once loaded. Auto is not written, so the row keeps whatever auto value it already holds.
    ''' </summary>
    Private Sub FillRs()

        Dim rsTmp As DataTable
        Try

            rsTmp = rsMain
            rsTmp.Rows(0)("PatternNo") = IIf(PatternNo = "", System.DBNull.Value, PatternNo)
            rsTmp.Rows(0)("SubPatternNo") = IIf(SubPatternNo = "", System.DBNull.Value, SubPatternNo)
            rsTmp.Rows(0)("Description") = IIf(Description = "", System.DBNull.Value, Description)
            rsTmp.Rows(0)("Period") = IIf(Period = 0, System.DBNull.Value, Period)
            rsTmp.Rows(0)("RoundOff") = IIf(RoundOff1 = 0, System.DBNull.Value, RoundOff1)
            rsTmp.Rows(0)("ApplyAmtType") = IIf(ApplyAmtType = 0, System.DBNull.Value, ApplyAmtType)
            ' BaseType is written as it stands, so 0 is stored as 0 rather than NULL.
            rsTmp.Rows(0)("BaseType") = BaseType
            rsTmp.Rows(0)("supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            rsTmp.Rows(0)("operator") = IIf(Operator1 = 0, System.DBNull.Value, Operator1)
            rsTmp.Rows(0)("IsAuthorised") = IIf(IsAuthorised = 0, System.DBNull.Value, IsAuthorised)
            ' IsDateNull decides whether the date is stored or written as DBNull, which covers the
            ' 0 that FillProperties puts in for a NULL date.
            rsTmp.Rows(0)("AuthorisationDate") = IIf(IsDateNull(AuthorisationDate), System.DBNull.Value, AuthorisationDate)
            rsTmp.Rows(0)("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            rsTmp.Rows(0)("Exempted") = IIf(Exempted = 0, System.DBNull.Value, Exempted)
            rsTmp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the data layer finds at least one row, and then loads the properties
    ''' from it. When nothing is found it returns False and leaves the properties as they were.
    ''' sQuery is accepted but not used.
    ''' </summary>
    Public Function GetRecord(ByRef pPatternNo As String, ByRef pSubPatternNo As String, Optional ByRef sQuery As Object = Nothing) As Boolean
        Try

            Dim ds As CBSData.dChargesSubPattern
            ds = New CBSData.dChargesSubPattern
            ' rsMain is replaced even when the lookup finds nothing, so later FillRs calls work on
            ' the table returned here.
            rsMain = ds.GetRecord(pPatternNo, pSubPatternNo, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                ' The function's default return value of False stands when it exits here.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0214")
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the check to the data layer with an empty third argument; sQuery is not used.
    ''' </summary>
    Public Function IsValidPattern(ByRef pPatternNo As String, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim ds As CBSData.dChargesSubPattern

        Try
            ds = New CBSData.dChargesSubPattern
            IsValidPattern = ds.IsValidPattern(pPatternNo, "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidPattern", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. Insert first rejects a duplicate key and then builds a new
    ''' row. Update logs field changes before the row is overwritten. Both paths then fill the row,
    ''' save it and reload the properties from it. The caller should set LastCorrectionOpr and
    ''' CorrectedNode first, because both history paths record them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim ds As CBSData.dChargesSubPattern

        Try

            ds = New CBSData.dChargesSubPattern

            With rsMain
                If UpdateMode = DataUpdateEnum.Insert Then
                    ' Checks the database, not rsMain, for an existing PatternNo and SubPatternNo
                    ' pair; if one is found nothing is saved and the function returns False.
                    If IsExisting(PatternNo, SubPatternNo) Then
                        InsertUpdateRecord = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0215")
                        Exit Function
                    Else
                        ' Because IsExisting just found no row, the GetRecord call below returns
                        ' an empty table without calling FillProperties, so the property values
                        ' set by the caller are kept. That call also sets ErrorStr to its
                        ' not-found message. The returned table gives NewRow its columns.
                        rsMain = New DataTable
                        Call Me.GetRecord(PatternNo, SubPatternNo, Nothing)
                        Dim dRow As DataRow
                        dRow = rsMain.NewRow
                        rsMain.Rows.Add(dRow)
                    End If
                End If
                ' RecordChanges must run before FillRs: it compares the untouched Rows(0), which
                ' still holds the loaded values, with the properties. Once FillRs has run, every
                ' difference would vanish.
                If Not rsMain Is Nothing And UpdateMode = EnumClass.DataUpdateEnum.Update Then
                    Call RecordChanges()
                End If
                FillRs()
                ' Whatever the data layer returns here is the function's result.
                InsertUpdateRecord = ds.InsertUpdateRecord(rsMain)
                ' Re-reads the properties from Rows(0) after the save, so values the row holds
                ' after the data layer call replace the in-memory ones.
                Call FillProperties()
                If UpdateMode = DataUpdateEnum.Insert Then
                    ' An insert adds one history entry keyed by Auto under branch code 9999, the
                    ' same code RecordChanges uses; no per-field changes are recorded for a new
                    ' record.
                    Call ADDChangeHistory(9999, "ChargesSubPattern", "Auto", Auto, "New Sub Pattern " & Auto, Auto, 0, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, Auto, 0, Nothing, Nothing, 0)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects one sub-pattern. It returns True only when the record exists, the
    ''' choice is Pass or Reject, and the save reports success. Any other value of pntPassReject
    ''' saves nothing and returns False.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pPatternNo As String, _
                                ByVal pSubPatternNo As String, ByVal pntPassReject As EnumClass.TransactionPassRejectEnum) As Boolean

        Dim dtAuthorisationDate As Object

        Try

            ' The authorisation date is the head-office working date, not the current clock time.
            dtAuthorisationDate = gWorkingDateOfHO
            PassReject = False

            ' A missing record leaves PassReject False and nothing is changed.
            If GetRecord(pPatternNo, pSubPatternNo) Then
                ' These edits go through InsertUpdateRecord in Update mode, so RecordChanges logs
                ' each field that differs. For example, a first authorisation changes IsAuthorised
                ' from 0 to 1 and is logged, but the date itself is not, because its old value was
                ' NULL.
                IsAuthorised = 1
                Supervisor = pnSpr
                AuthorisationDate = dtAuthorisationDate


                ' Status 1 marks a passed record and 9 a rejected one; both branches also stamp
                ' IsAuthorised, Supervisor and the date.
                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Status = 1
                    ' A failed save exits here with PassReject still False.
                    If InsertUpdateRecord(DataUpdateEnum.Update) = False Then
                        Exit Function
                    Else
                        PassReject = True
                    End If
                ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    Status = 9
                    If InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                        PassReject = True
                    End If
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the call to the data layer and returns its table unchanged; the list functions below
    ''' follow the same pattern.
    ''' </summary>
    Public Function GetUnAuthorisedList() As DataTable
        Dim ds As CBSData.dChargesSubPattern

        Try
            ds = New CBSData.dChargesSubPattern
            GetUnAuthorisedList = ds.GetUnAuthorisedList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function GetListForPatternNos() As DataTable
        Dim ds As CBSData.dChargesSubPattern
        Try

            ds = New CBSData.dChargesSubPattern
            GetListForPatternNos = ds.GetListForPatternNos()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNos", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function GetListForPatternNosDesc() As DataTable
        Dim ds As CBSData.dChargesSubPattern
        Try
            ds = New CBSData.dChargesSubPattern
            GetListForPatternNosDesc = ds.GetListForPatternNosDesc()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNosDesc", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pPatternNo has no declared type, so with Option Strict Off it is an Object and is handed to
    ''' the data layer as received.
    ''' </summary>
    Public Function GetDataForPatternNos(ByVal pPatternNo) As DataTable
        Dim ds As CBSData.dChargesSubPattern
        Try

            ds = New CBSData.dChargesSubPattern
            GetDataForPatternNos = ds.GetDATAForPatternNos(pPatternNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForPatternNos", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's sub-pattern list for the given pattern number; the parameter is an
    ''' untyped Object, as above.
    ''' </summary>
    Public Function GetSubPatListForPatternNos(ByVal pPatternNo) As DataTable
        Dim ds As CBSData.dChargesSubPattern
        Try

            ds = New CBSData.dChargesSubPattern
            GetSubPatListForPatternNos = ds.GetSubPatListForPatternNos(pPatternNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubPatListForPatternNos", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns a branch code into that branch's grade and asks the data layer for the sub-patterns
    ''' that match the grade and the charge group. If bBranchMaster finds no branch, the query still
    ''' runs, with an empty grade.
    ''' </summary>
    Public Function GetSubPatternListForAcMst(ByVal pBrCode As Integer, ByVal pChgGrp As Byte) As DataTable
        Dim ds As CBSData.dChargesSubPattern
        Dim objBranch As bBranchMaster
        Dim BrGrade As Object
        BrGrade = ""

        Try

            ds = New CBSData.dChargesSubPattern
            objBranch = New bBranchMaster

            If objBranch.GetRecord(pBrCode) Then
                BrGrade = objBranch.BranchGrade
            Else
                BrGrade = ""
            End If

            ' BrGrade is an Object, so it passes either the branch's BranchGrade value or ""
            ' unchanged.
            GetSubPatternListForAcMst = ds.GetSubPatternListForAcMst(BrGrade, pChgGrp)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubPatternListForAcMst", gModuleName)
        Finally
            ds = Nothing
            objBranch = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same lookup as GetSubPatternListForAcMst, but it calls the data layer's transaction-side
    ''' list; both branches of the If assign BrGrade before it is used.
    ''' </summary>
    Public Function GetSubPatternListForTrn(ByVal pBrCode As Integer, ByVal pChgGrp As Byte) As DataTable

        Dim ds As CBSData.dChargesSubPattern
        Dim objBranch As bBranchMaster
        Dim BrGrade As Object

        Try

            ds = New CBSData.dChargesSubPattern
            objBranch = New bBranchMaster

            If objBranch.GetRecord(pBrCode) Then
                BrGrade = objBranch.BranchGrade
            Else
                BrGrade = ""
            End If

            GetSubPatternListForTrn = ds.GetSubPatternListForTrn(BrGrade, pChgGrp)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubPatternListForTrn", gModuleName)
        Finally
            ds = Nothing
            objBranch = Nothing
        End Try

    End Function

    Private Function IsValid() As Boolean

        IsValid = True

    End Function

    ''' <summary>
    ''' True only when the data layer returns a table with at least one row; a Nothing table or an
    ''' empty one both give False. InsertUpdateRecord uses this to block duplicate inserts.
    ''' </summary>
    Private Function IsExisting(ByVal pPatternNo As String, ByVal pSubPatternNo As String) As Boolean
        Dim ds As CBSData.dChargesSubPattern
        Dim rsSubPattern As DataTable

        Try

            ds = New CBSData.dChargesSubPattern
            rsSubPattern = ds.GetRecord(pPatternNo, pSubPatternNo, "")


            If rsSubPattern Is Nothing Then
                IsExisting = False
                Exit Function
            End If

            If rsSubPattern.Rows.Count = 0 Then
                IsExisting = False
            Else
                IsExisting = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExisting", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The optional arguments are passed through as given: an account type of 0, an empty currency
    ''' code and pCheckBankPara = True when the caller leaves them out.
    ''' </summary>
    Public Function GetListByChargeId(ByVal pChargeId As Integer, ByVal pBranchId As Integer, Optional ByVal pAcType As Integer = 0, Optional ByVal pCurrencyCode As String = "", Optional ByVal pCheckBankPara As Boolean = True) As DataTable
        Dim ds As CBSData.dChargesSubPattern

        Try
            ds = New CBSData.dChargesSubPattern
            GetListByChargeId = ds.GetListByChargeId(pChargeId, pBranchId, pAcType, pCurrencyCode, pCheckBankPara)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByChargeId", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The data layer's answer is returned as a ChgApplyAmtTypeEnum value, even though the name
    ''' refers to the base type.
    ''' </summary>
    Public Function GetBaseTypeForPatSubPat(ByVal pPatternNo As String, ByVal pSubPatterNo As String) As EnumClass.ChgApplyAmtTypeEnum
        Dim ds As CBSData.dChargesSubPattern

        Try
            ds = New CBSData.dChargesSubPattern
            GetBaseTypeForPatSubPat = ds.GetBaseTypeForPatSubPat(pPatternNo, pSubPatterNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeForPatSubPat", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function
    Public Function GetList() As DataTable
        Dim ds As CBSData.dChargesSubPattern
        Try
            ds = New CBSData.dChargesSubPattern
            GetList = ds.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

#Region "Correction Process Implementation"

    ''' <summary>
    ''' Set True by RecordChanges when any compared field differs. No code in this class sets it
    ''' back to False.
    ''' </summary>
    Private bDataChanged As Boolean
    Private Const vcAcClosing As Short = 1
    Private Const vcStopPay As Short = 2
    Private Const vcDDIssue As Short = 3
    Private Const vcOCC As Short = 4
    Private Const vcClearRet As Short = 5
    Private Const vcChqBookIssue As Short = 6
    Private Const vcStatPrint As Short = 7
    Private Const vcBCIssue As Short = 8
    Private Const vcOBC As Short = 9
    Private Const vcFolio As Short = 10
    ''' <summary>
    ''' Batch id shared by all change-history rows from one RecordChanges call; each call replaces
    ''' it with a new number.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Operator recorded in every history entry, both the per-field entries and the insert entry;
    ''' callers set it before saving.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' Node value written into each history entry, alongside LastCorrectionOpr.
    ''' </summary>
    Public CorrectedNode As Integer
    ''' <summary>
    ''' For an update, reads the old values from Rows(0) of rsMain and writes one history row for
    ''' each property that differs from them. All rows share one new batch id, branch code 9999 and
    ''' that branch's working date. It has to run before FillRs overwrites the row.
    ''' </summary>
    Private Sub RecordChanges()

        Dim dtOpDate As Object
        Dim lOldAuto As Short
        Dim lOldSubPatternNo As String
        Dim lOldPatternNo As String
        Dim lOldDescription As String
        Dim lOldPeriod As Short
        Dim lOldRoundOff As Decimal
        Dim lOldApplyAmtType As Short
        Dim lOldBaseType As Short
        Dim lOldsupervisor As Integer
        Dim lOldOperator As Integer
        Dim lOldIsAuthorised As Byte
        Dim lOldAuthorisationDate As Object
        Dim lOldStatus As Byte
        Dim lOldExempted As Byte
        Dim nBrCode As Short

        ' Branch code 9999 is used both for the working-date lookup and as the branch of every
        ' history row written here.
        nBrCode = 9999

        Try
            dtOpDate = FetchWorkingDate(nBrCode)

            ' A new batch number is drawn on every call, even when no field turns out to differ.
            iBatchID = GetCorrectionBatchID()

            With rsMain
                ' Old values get the same NULL defaults as FillProperties. For example, a NULL
                ' Period loads as 0, so if the Period property is also 0 no entry is written.
                lOldAuto = IIf(IsDBNull(.Rows(0)("auto")), 0, .Rows(0)("auto"))
                lOldPatternNo = IIf(IsDBNull(.Rows(0)("PatternNo")), "", .Rows(0)("PatternNo"))
                lOldSubPatternNo = IIf(IsDBNull(.Rows(0)("SubPatternNo")), "", .Rows(0)("SubPatternNo"))
                lOldDescription = IIf(IsDBNull(.Rows(0)("Description")), "", .Rows(0)("Description"))
                lOldPeriod = IIf(IsDBNull(.Rows(0)("Period")), 0, .Rows(0)("Period"))
                lOldRoundOff = IIf(IsDBNull(.Rows(0)("RoundOff")), 0, .Rows(0)("RoundOff"))
                lOldApplyAmtType = IIf(IsDBNull(.Rows(0)("ApplyAmtType")), 0, .Rows(0)("ApplyAmtType"))
                lOldBaseType = IIf(IsDBNull(.Rows(0)("BaseType")), 0, .Rows(0)("BaseType"))
                lOldsupervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                lOldOperator = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                lOldIsAuthorised = IIf(IsDBNull(.Rows(0)("IsAuthorised")), 0, .Rows(0)("IsAuthorised"))
                lOldAuthorisationDate = IIf(IsDBNull(.Rows(0)("AuthorisationDate")), 0, .Rows(0)("AuthorisationDate"))
                lOldStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                lOldExempted = IIf(IsDBNull(.Rows(0)("Exempted")), 0, .Rows(0)("Exempted"))

                Dim objhistory As New bChangeHistory

                ' Each block below follows the same pattern: mark the data as changed and record
                ' the field name, the old and new values as text, "Old"/"New" captions, and Auto
                ' as the record key.
                If lOldAuto <> Auto Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "Auto", CStr(lOldAuto), "Old Auto : " & lOldAuto, CStr(Auto), "New Auto : " & Auto, Auto, 0, dtOpDate, _
                                           LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldPatternNo <> PatternNo Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "PatternNo", lOldPatternNo, "Old PatternNo : " & lOldPatternNo, PatternNo, "New PatternNo : " & PatternNo, Auto, 0, dtOpDate, _
                                            LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldSubPatternNo <> SubPatternNo Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "SubPatternNo", lOldSubPatternNo, "Old SubPatternNo : " & lOldSubPatternNo, SubPatternNo, "New SubPatternNo : " & SubPatternNo, Auto, 0, dtOpDate, _
                                            LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldDescription <> Description Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "Description", lOldDescription, "Old Description : " & lOldDescription, Description, "New Description : " & Description, Auto, 0, dtOpDate, _
                                             LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldPeriod <> Period Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "Period", CStr(lOldPeriod), "Old Period : " & lOldPeriod, CStr(Period), "New Period : " & Period, Auto, 0, dtOpDate, _
                                          LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldRoundOff <> RoundOff1 Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "RoundOff", CStr(lOldRoundOff), "Old RoundOff : " & lOldRoundOff, CStr(RoundOff1), "New RoundOff : " & RoundOff1, Auto, 0, dtOpDate, _
                                         LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldApplyAmtType <> ApplyAmtType Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "ApplyAmtType", CStr(lOldApplyAmtType), "Old ApplyAmtType : " & lOldApplyAmtType, CStr(ApplyAmtType), "New ApplyAmtType : " & ApplyAmtType, Auto, 0, dtOpDate, _
                                            LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldBaseType <> BaseType Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "BaseType", CStr(lOldBaseType), "Old BaseType : " & lOldBaseType, CStr(BaseType), "New BaseType : " & BaseType, Auto, 0, dtOpDate, _
                                           LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldsupervisor <> Supervisor Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "Supervisor", CStr(lOldsupervisor), "Old Supervisor : " & lOldsupervisor, CStr(Supervisor), "New Supervisor : " & Supervisor, Auto, 0, dtOpDate, _
                                             LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldOperator <> Operator1 Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "Operator", CStr(lOldOperator), "Old Operator : " & lOldOperator, CStr(Operator1), "New Operator : " & Operator1, Auto, 0, dtOpDate, _
                                          LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldIsAuthorised <> IsAuthorised Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "IsAuthorised", CStr(lOldIsAuthorised), "Old IsAuthorised : " & lOldIsAuthorised, CStr(IsAuthorised), "New IsAuthorised : " & IsAuthorised, Auto, 0, dtOpDate, _
                                             LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' The date is compared only when both the old and the new values pass IsDateNull
                ' as non-null. Moving from no date to a date, or from a date to none, writes no
                ' history row.
                If Not IsDateNull(lOldAuthorisationDate) Then
                    If Not IsDateNull(AuthorisationDate) Then
                        ' Both sides are Object, so with Option Strict Off the comparison is
                        ' resolved at run time from the actual value types.
                        If lOldAuthorisationDate <> AuthorisationDate Then
                            bDataChanged = True
                            Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "AuthorisationDate", CStr(lOldAuthorisationDate), "Old AuthorisationDate : " & lOldAuthorisationDate, CStr(AuthorisationDate), "New AuthorisationDate : " & AuthorisationDate, Auto, 0, dtOpDate, _
                                                     LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                        End If
                    End If
                End If

                If lOldStatus <> Status Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "Status", CStr(lOldStatus), "Old Status : " & lOldStatus, CStr(Status), "New Status : " & Status, Auto, 0, dtOpDate, _
                                              LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If lOldExempted <> Exempted Then
                    bDataChanged = True
                    Call objhistory.AddChanges(nBrCode, iBatchID, "ChargesSubPattern", "Exempted", CStr(lOldExempted), "Old Exempted : " & lOldExempted, CStr(Exempted), "New Exempted : " & Exempted, Auto, 0, dtOpDate, _
                                                                              LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the next value of the ChangeHistoryBatchID running number and converts it with CInt;
    ''' it throws if that value does not fit an Integer.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim objRun As New bRunningNumbers
        Try
            GetCorrectionBatchID = CInt(objRun.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function
#End Region
End Class
