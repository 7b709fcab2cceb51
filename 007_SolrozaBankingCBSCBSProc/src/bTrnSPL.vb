' Loads, edits and saves a single-row transaction record, and runs standalone checks on related
' transaction data. GetRecord fetches rows from dTrnSpl into rsMain and copies row 0 into the
' properties through FillProperties. InsertUpdateRecord reuses or reloads rsMain, writes the
' properties back through FillRs and hands the table to dTrnSpl. rsMain is the state these calls
' share, so FillRs depends on an earlier load having left a row in it. The other methods check
' cheque and bank reference numbers against daily or monthly transactions, reporting conflicts in
' strError, and build warning text. Every non-property method rethrows errors through
' LANVOVEXError tagged with gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.Enums

Public Class bTrnSpl
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to every LANVOVEXError call so a rethrown error identifies this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnSpl"

    Private mvarTrnNo As Integer
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value, which FillProperties stores for a null column and
    ''' FillRs writes back unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarScrollID As Integer
    Private mvarParticulars As String
    Private mvarStatus As Short
    Private mvarCorrAcNo As Long
    Private mvarMOFParticulars As String
    Private mvarCorrAcName As String
    Private mvarCorrBranchCode As Integer
    Private mvarCorrBranchName As String
    Private mvarChequeNo As Long
    Private mvarMOFCurrencyCode As String
    Private mvarMOFAmount As Decimal
    Private mvarMOFDiffAmt As Decimal

    ''' <summary>
    ''' Set only by IsValidMOfCheque and IsValidBankRefNo when they find a conflicting transaction;
    ''' nothing here resets it, so it can still hold text from an earlier call.
    ''' </summary>
    Public strError As String


    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only row 0 is ever read
    ''' or written.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Null numeric columns become 0, null Particulars
    ''' becomes "", TrnDate keeps DBNull, and ToString turns null text columns into "". With Option
    ''' Strict Off, each IIf result (an Object) is converted implicitly to the property type. The
    ''' table must have at least one row; GetRecord checks this before calling.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.TrnNo = IIf(IsDBNull(.Rows(0).Item("TrnNo")), 0, .Rows(0).Item("TrnNo"))
                Me.TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Me.ScrollID = IIf(IsDBNull(.Rows(0).Item("ScrollID")), 0, .Rows(0).Item("ScrollID"))
                Me.Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Me.CorrAcNo = IIf(IsDBNull(.Rows(0).Item("CorrAcNo")), 0, .Rows(0).Item("CorrAcNo"))
                Me.MOFParticulars = .Rows(0).Item("MOFParticulars").ToString
                Me.CorrAcName = .Rows(0).Item("CorrAcName").ToString
                Me.CorrBranchCode = IIf(IsDBNull(.Rows(0).Item("CorrBranchCode")), 0, .Rows(0).Item("CorrBranchCode"))
                Me.CorrBranchName = .Rows(0).Item("CorrBranchName").ToString
                Me.ChequeNo = IIf(IsDBNull(.Rows(0).Item("ChequeNo")), 0, .Rows(0).Item("ChequeNo"))
                Me.MOFAmount = IIf(IsDBNull(.Rows(0).Item("MOFAmount")), 0, .Rows(0).Item("MOFAmount"))
                Me.MOFCurrencyCode = .Rows(0).Item("MOFCurrencyCode").ToString
                Me.MOFDiffAmt = IIf(IsDBNull(.Rows(0).Item("MOFDiffAmt")), 0, .Rows(0).Item("MOFDiffAmt"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: zero or non-positive numbers and blank text become DBNull, so
    ''' such values read back as 0 or "". For example, CorrAcNo -5 is stored as null and reads back
    ''' as 0. Status is always written as is, including 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("TrnNo") = IIf(Me.TrnNo = 0, DBNull.Value, Me.TrnNo)
                .Rows(0).Item("TrnDate") = Me.TrnDate
                .Rows(0).Item("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
                .Rows(0).Item("ScrollID") = IIf(Me.ScrollID = 0, DBNull.Value, Me.ScrollID)
                .Rows(0).Item("Particulars") = IIf(Me.Particulars = "", DBNull.Value, Me.Particulars)
                .Rows(0).Item("Status") = Me.Status
                If Me.CorrAcNo <= 0 Then
                    .Rows(0).Item("CorrAcNo") = DBNull.Value
                Else
                    .Rows(0).Item("CorrAcNo") = Me.CorrAcNo
                End If
                ' The IsNothing test with OrElse keeps Trim from running on a Nothing string;
                ' stored text is trimmed.
                If IsNothing(MOFParticulars) OrElse MOFParticulars.Trim.Length = 0 Then
                    .Rows(0).Item("MOFParticulars") = DBNull.Value
                Else
                    .Rows(0).Item("MOFParticulars") = MOFParticulars.Trim()
                End If
                If IsNothing(CorrAcName) OrElse CorrAcName.Trim.Length = 0 Then
                    .Rows(0).Item("CorrAcName") = DBNull.Value
                Else
                    .Rows(0).Item("CorrAcName") = CorrAcName.Trim()
                End If
                If CorrBranchCode <= 0 Then
                    .Rows(0).Item("CorrBranchCode") = DBNull.Value
                Else
                    .Rows(0).Item("CorrBranchCode") = CorrBranchCode
                End If
                If IsNothing(CorrBranchName) OrElse CorrBranchName.Trim.Length = 0 Then
                    .Rows(0).Item("CorrBranchName") = DBNull.Value
                Else
                    .Rows(0).Item("CorrBranchName") = CorrBranchName.Trim()
                End If
                If ChequeNo <= 0 Then
                    .Rows(0).Item("ChequeNo") = DBNull.Value
                Else
                    .Rows(0).Item("ChequeNo") = ChequeNo
                End If
                ' MOFAmount of zero or below is stored as null, but MOFDiffAmt is nulled only at
                ' exactly 0, so a difference of -2.50 is kept.
                If MOFAmount <= 0 Then
                    .Rows(0).Item("MOFAmount") = DBNull.Value
                Else
                    .Rows(0).Item("MOFAmount") = MOFAmount
                End If
                ' Appending "" lets a Nothing code test as blank. Non-blank codes are stored
                ' trimmed and upper-cased, so " usd " is stored as "USD".
                If (MOFCurrencyCode & "").Trim() = "" Then
                    .Rows(0).Item("MOFCurrencyCode") = DBNull.Value
                Else
                    .Rows(0).Item("MOFCurrencyCode") = MOFCurrencyCode.Trim().ToUpper
                End If
                If MOFDiffAmt = 0 Then
                    .Rows(0).Item("MOFDiffAmt") = DBNull.Value
                Else
                    .Rows(0).Item("MOFDiffAmt") = MOFDiffAmt
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#Region " Properties "

    Public Property TrnNo() As Integer
        Get
            Return mvarTrnNo
        End Get
        Set(ByVal Value As Integer)
            mvarTrnNo = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property ScrollID() As Integer
        Get
            Return mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Return mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property CorrAcNo() As Long
        Get
            Return mvarCorrAcNo
        End Get
        Set(ByVal Value As Long)
            mvarCorrAcNo = Value
        End Set
    End Property

    Public Property MOFParticulars() As String
        Get
            Return mvarMOFParticulars
        End Get
        Set(ByVal Value As String)
            mvarMOFParticulars = Value
        End Set
    End Property

    Public Property CorrAcName() As String
        Get
            Return mvarCorrAcName
        End Get
        Set(ByVal Value As String)
            mvarCorrAcName = Value
        End Set
    End Property

    Public Property CorrBranchCode() As Integer
        Get
            Return mvarCorrBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarCorrBranchCode = Value
        End Set
    End Property

    Public Property CorrBranchName() As String
        Get
            Return mvarCorrBranchName
        End Get
        Set(ByVal Value As String)
            mvarCorrBranchName = Value
        End Set
    End Property

    Public Property ChequeNo() As Long
        Get
            Return mvarChequeNo
        End Get
        Set(ByVal Value As Long)
            mvarChequeNo = Value
        End Set
    End Property

    Public Property MOFCurrencyCode() As String
        Get
            Return mvarMOFCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarMOFCurrencyCode = Value
        End Set
    End Property

    Public Property MOFAmount() As Decimal
        Get
            Return mvarMOFAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarMOFAmount = Value
        End Set
    End Property

    Public Property MOFDiffAmt() As Decimal
        Get
            Return mvarMOFDiffAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMOFDiffAmt = Value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Sub SaveAll()
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the three keys into rsMain. If a row exists, the properties are
    ''' refreshed and the function returns True. With no rows, it returns the Boolean default False,
    ''' leaves the properties untouched and leaves rsMain as the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal TrnNo As Integer, ByVal TrnDate As Object, _
                            ByVal BranchID As Integer, Optional ByRef sQuery As Object = Nothing) _
                            As Boolean
        Dim objData As dTrnSpl
        Try
            objData = New dTrnSpl
            rsMain = objData.GetRecord(TrnNo, TrnDate, BranchID)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. In Update mode with rsMain already loaded, row 0 of the last
    ''' GetRecord result is overwritten, so the record to update must have been loaded first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim Data As dTrnSpl
        Dim rNew As DataRow = Nothing
        Try
            Data = New dTrnSpl
            ' GetRecord with TrnNo 0 and the current date and branch replaces rsMain, giving
            ' FillRs the columns it writes to. If that lookup returns a row, FillProperties
            ' overwrites the properties with it before FillRs runs.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, Me.TrnDate, Me.BranchCode)
            End If

            ' FillRs always writes row 0, so this appended row is the one filled only when the
            ' lookup above returned no rows.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rNew = rsMain.NewRow
                rsMain.Rows.Add(rNew)
            End If
            FillRs()
            ' The result is exactly what dTrnSpl reports for saving the table.
            InsertUpdateRecord = Data.InsertUpdateRecord(rsMain)
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            Data = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a warning from the record's Particulars. If field 1 equals NotFound ignoring case and
    ''' fields 2 and 3 have equal numeric values, Msg0060 is appended. If field 1 is anything else
    ''' and the values differ, Msg0061 is appended, formatted with field 3. Each message ends in "|"
    ''' and the function returns True; otherwise pMsg stays "" and it returns False.
    ''' </summary>
    Public Function GetWarningMsgForConstChq(ByRef pMsg As String, _
                                             ByVal pTrnNo As Integer, _
                                             ByVal pTrnDate As Object, _
                                             ByVal pBranchCode As Integer) As Boolean
        Dim Data As dTrnSpl
        Dim rsTemp As DataTable
        Dim arrValues
        Try
            Data = New dTrnSpl
            rsTemp = Data.GetRecord(pTrnNo, pTrnDate, pBranchCode)
            pMsg = ""
            GetWarningMsgForConstChq = False

            If rsTemp.Rows.Count <> 0 Then
                ' Particulars holds fields separated by Chr(28). At least four fields are
                ' needed, because indexes 1 to 3 are read. A DBNull Particulars makes CStr
                ' throw, and the error is rethrown through LANVOVEXError.
                arrValues = Split(CStr(rsTemp.Rows(0).Item("Particulars")), Chr(28))
                If UCase(arrValues(1)) = UCase("NotFound") Then
                    ' Val reads leading digits only, so "100" and "100abc" both give 100, and two
                    ' non-numeric fields both give 0 and compare equal.
                    If Val(arrValues(2)) = Val(arrValues(3)) Then
                        pMsg = pMsg & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0060") & "|"
                        Return True
                    End If
                Else
                    If Val(arrValues(2)) <> Val(arrValues(3)) Then
                        pMsg = pMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0061"), CStr(arrValues(3))) & "|"
                        Return True
                    End If
                End If
            End If
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetWarningMsgForConstChq", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes all ten arguments unchanged to dTrnSpl and returns its table.
    ''' </summary>
    Public Function GetMofAcTrnsForDAB(ByVal pInd As Short, ByVal pPeriodInd As Short, ByVal pFromAcNo As Long, ByVal pToAcNo As Long, ByVal pFromGrpNo As Short, ByVal pToGrpNo As Short, ByVal pFromTrnDate As DateTime, ByVal pToTrnDate As DateTime, ByVal pWorkingDate As DateTime, ByVal pCrDrInd As Short) As DataTable
        Dim Data As dTrnSpl
        GetMofAcTrnsForDAB = Nothing
        Try
            Data = New dTrnSpl
            GetMofAcTrnsForDAB = Data.GetMofAcTrnsForDAB(pInd, pPeriodInd, pFromAcNo, pToAcNo, pFromGrpNo, pToGrpNo, pFromTrnDate, pToTrnDate, pWorkingDate, pCrDrInd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMofAcTrnsForDAB", gModuleName)
        Finally
            Data = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks whether a cheque number is already paid. Each transaction carrying that number is
    ''' checked in daily data if it is dated on the head office working date, and in monthly data
    ''' otherwise. Returns True when no conflicting row exists, including when the cheque number is
    ''' not found at all.
    ''' </summary>
    Public Function IsValidMOfCheque(ByVal lngChequeNo As Long, ByVal pAuto As Integer, ByVal pBranchCode As Integer) As Boolean
        Dim Data As dTrnSpl
        Dim rs As DataTable = Nothing
        Dim rs1 As DataTable = Nothing
        Dim dtWorkingDate As Date
        Dim objbBankParameters As bBankParameters
        Dim objdDailytransactions As dDailytransactions
        Try
            Data = New dTrnSpl
            rs = Data.GetRecordByChequeNo(lngChequeNo)
            objbBankParameters = New bBankParameters
            ' Working date is taken once from bBankParameters and the object is released at once;
            ' every row is compared to this value.
            dtWorkingDate = objbBankParameters.gWorkingDateOfHO
            objbBankParameters = Nothing
            objdDailytransactions = New dDailytransactions
            For K As Integer = 0 To rs.Rows.Count - 1
                'DAILY TRANS IS CHECK
                If CDate(rs.Rows(K)("TrnDate")) = dtWorkingDate Then

                    ' Skips the transaction being edited: for example, a cheque found at branch 5
                    ' with TrnNo 12 is ignored when the caller passes branch 5 and pAuto 12.
                    If pBranchCode = rs.Rows(K)("branchCode") And pAuto = rs.Rows(K)("TrnNo") Then
                        'SAME TRANSACTION NEED NOT CHECK DUPLICATION
                    Else
                        rs1 = objdDailytransactions.GetRecord(rs.Rows(K)("branchCode"), rs.Rows(K)("Trndate"), rs.Rows(K)("TrnNo"))
                        ' A null Status counts as 0, which marks the cheque as paid. If the daily
                        ' lookup returns no row, Rows(0) throws and the error is rethrown.
                        If IIf(IsDBNull(rs1.Rows(0).Item("Status")), 0, rs1.Rows(0).Item("Status")) = 0 Then
                            strError = "Given Cheque Number Already Paid"
                            Return False
                        End If
                    End If
                Else  'MONTHLY TRANS IS CHECKED
                    rs1 = objdDailytransactions.GetRecordFromMonthly(rs.Rows(K)("branchCode"), rs.Rows(K)("Trndate"), rs.Rows(K)("TrnNo"))
                    ' A monthly row blocks the cheque only if its status is 0 and it is
                    ' authorised. A null Authorised becomes "" and Val gives 0, so it counts as
                    ' not authorised.
                    If IIf(IsDBNull(rs1.Rows(0).Item("Status")), 0, rs1.Rows(0).Item("Status")) = 0 AndAlso Val(rs1.Rows(0).Item("Authorised") & "") = 1 Then
                        strError = "Given Cheque Number Already Paid"
                        Return False
                    End If
                End If
                ' Releases each lookup table per iteration; the Finally block repeats this for
                ' paths that return from inside the loop.
                If Not rs1 Is Nothing Then
                    rs1.Rows.Clear()
                    rs1.Clear()
                    rs1.Dispose()
                    rs1 = Nothing
                End If
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidMOfCheque", gModuleName)
        Finally
            Data = Nothing
            objdDailytransactions = Nothing
            If Not rs1 Is Nothing Then
                rs1.Rows.Clear()
                rs1.Clear()
                rs1.Dispose()
                rs1 = Nothing
            End If
            objbBankParameters = Nothing
            If Not rs Is Nothing Then
                rs.Rows.Clear()
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the account details exist, ISMOF is 1 and BaseType is 2 or 3. AndAlso
    ''' makes an empty result return False before Rows(0) is read.
    ''' </summary>
    Public Function IsAccountMOf(ByVal dblacno As Double) As Boolean
        Dim rs As DataTable = Nothing
        Dim Data As dTrnSpl

        Try
            Data = New dTrnSpl
            rs = Data.GetAcDetails(dblacno)


            If rs.Rows.Count > 0 AndAlso (rs.Rows(0).Item("ISMOF") = 1 And (rs.Rows(0).Item("BaseType") = 2 Or rs.Rows(0).Item("BaseType") = 3)) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAccountMOf", gModuleName)
        Finally
            Data = Nothing
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Validates a bank reference number for a purpose code. A blank number is rejected only when
    ''' the prevention flag is 1. Every earlier use of the number is then checked like a cheque:
    ''' same-day rows in daily data, older rows in monthly data.
    ''' </summary>
    Public Function IsValidBankRefNo(ByVal pWorkingDate As Date, ByVal pTrnDate As Date, ByVal pPurposeCode As Short, _
                                     ByVal pBankRefNo As Integer, ByVal pDailyAuto As Integer, ByVal pTrnBranch As Integer) As Boolean
        Dim Data As dTrnSpl
        Dim rs As DataTable = Nothing
        Dim rs1 As DataTable = Nothing
        Dim pPreventign As Short
        Dim pConfirmation As Short
        Dim objwDailytransactions As dDailytransactions

        Try
            Data = New dTrnSpl


            ' The two flags are read only after this call; if they stay at their default 0, a
            ' blank number is allowed and duplicates only warn.
            Data.GetBankRefNoParameters(pPurposeCode, pPreventign, pConfirmation)
            If pBankRefNo = 0 AndAlso pPreventign = 1 Then
                strError = "Bank Ref No can not be Blank"
                Return False
            End If

            ' Runs even for a blank number when blanks are allowed, so uses of 0 are checked too.
            rs1 = Data.GetPurposeDetailsByRefNo(pBankRefNo)

            objwDailytransactions = New dDailytransactions
            For K As Integer = 0 To rs1.Rows.Count - 1
                'DAILY TRANS IS CHECK
                If CDate(rs1.Rows(K)("TrnDate")) = pWorkingDate Then

                    ' The pDailyAuto > 0 test means nothing is skipped for an unsaved transaction.
                    ' When editing DailyAuto 40 at branch 3, the row for 40 at branch 3 is
                    ' skipped.
                    If pDailyAuto > 0 And pDailyAuto = rs1.Rows(K)("DailyAuto") And pTrnBranch = rs1.Rows(K)("TrnBranch") Then
                        ' SKIP CHK OF BANK REF NO & DELETE MODE IN SAME TRANS
                    Else
                        rs = objwDailytransactions.GetRecord(rs1.Rows(K)("TrnBranch"), rs1.Rows(K)("Trndate"), rs1.Rows(K)("DailyAuto"))
                        If IIf(IsDBNull(rs.Rows(0).Item("Status")), 0, rs.Rows(0).Item("Status")) = 0 Then
                            strError = "Given Bank Ref No is Duplicate."
                            ' When the confirmation flag is not 1, the loop ends and the method
                            ' returns True with the duplicate text still in strError, so the
                            ' caller gets a warning instead of a rejection.
                            If pConfirmation <> 1 Then
                                Exit For
                            End If
                            Return False
                        End If
                    End If
                Else  'MONTHLY TRANS IS CHECKED
                    rs = objwDailytransactions.GetRecordFromMonthly(rs1.Rows(K)("TrnBranch"), rs1.Rows(K)("Trndate"), rs1.Rows(K)("DailyAuto"))
                    If IIf(IsDBNull(rs.Rows(0).Item("Status")), 0, rs.Rows(0).Item("Status")) = 0 AndAlso Val(rs.Rows(0).Item("Authorised") & "") = 1 Then
                        strError = "Given Bank Ref No is Duplicate."
                        If pConfirmation <> 1 Then
                            Exit For
                        End If
                        Return False
                    End If
                End If

                If Not rs Is Nothing Then
                    rs.Rows.Clear()
                    rs.Clear()
                    rs.Dispose()
                    rs = Nothing
                End If
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidMOfCheque", gModuleName)
        Finally
            Data = Nothing
            objwDailytransactions = Nothing
            If Not rs Is Nothing Then
                rs.Rows.Clear()
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If

            If Not rs1 Is Nothing Then
                rs1.Rows.Clear()
                rs1.Clear()
                rs1.Dispose()
                rs1 = Nothing
            End If
        End Try
    End Function
#End Region




End Class
