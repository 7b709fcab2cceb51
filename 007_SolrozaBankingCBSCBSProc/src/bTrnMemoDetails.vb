' Keeps the memo remark attached to one daily transaction, identified by branch, date and the
' transaction's daily auto number, and moves it between properties and a DataTable from
' dTrnMemoDetails. GetRecord and GetRecordByDailyAuto load rsMain and copy row 0 into the
' properties, and InsertUpdateRecord writes the properties back into row 0 and saves the table.
' IsValidEntryForMemo checks through bDailyTransactions whether the transaction can take a memo.
' It fills the public transaction fields for display and leaves any reason for refusal in
' ErrorStr.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSUtility
Public Class bTrnMemoDetails
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnMemoDetails"
    Private mvarAuto As Integer
    Private mvarDailyAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarTrnDate As Object
    Private mvarRemarks As String
    Private mvarOperator As Integer

    ''' <summary>
    ''' Public fields set only by IsValidEntryForMemo from the daily transaction; nothing here
    ''' writes them to the database.
    ''' </summary>
    Public Acno As Double
    Public AccountName As String
    Public CrDr As Short
    Public TrnTypeDesc As String
    Public ChequeNo As Integer
    Public ChequeDate As Object
    Public Amount As Decimal
    Public TrnOperator As String
    Public TrnSupervisor As String
    Public Particular As String
    ''' <summary>
    ''' Message text ending in "|", set by IsValidEntryForMemo on refusal; it is not cleared when a
    ''' later call succeeds.
    ''' </summary>
    Public ErrorStr As String
    Private rsMain As DataTable

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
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

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 of rsMain, so it runs only after a lookup found a row. Null numbers become 0, a
    ''' null Remarks becomes "", and a null TrnDate stays DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Dim rs As DataTable
        Try
            rs = rsMain
            AutoID = IIf(IsDBNull(rs.Rows(0)("Auto")), 0, rs.Rows(0)("Auto"))
            DailyAuto = IIf(IsDBNull(rs.Rows(0)("DailyAuto")), 0, rs.Rows(0)("DailyAuto"))
            BranchCode = IIf(IsDBNull(rs.Rows(0)("BranchCode")), 0, rs.Rows(0)("BranchCode"))
            TrnDate = IIf(IsDBNull(rs.Rows(0)("TrnDate")), DBNull.Value, rs.Rows(0)("TrnDate"))
            Remarks = IIf(IsDBNull(rs.Rows(0)("Remarks")), "", rs.Rows(0)("Remarks"))
            OperatorID = IIf(IsDBNull(rs.Rows(0)("Operator")), 0, rs.Rows(0)("Operator"))
            rs = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes five columns of row 0, turning zero and empty values into null as the mirror of
    ''' FillProperties; the Auto column is not written, so an AutoID set by a caller never reaches
    ''' the row.
    ''' </summary>
    Private Sub FillRs()
        Dim rs As DataTable
        Try
            rs = rsMain
            rs.Rows(0)("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
            rs.Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            rs.Rows(0)("TrnDate") = TrnDate
            rs.Rows(0)("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            rs.Rows(0)("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads by the memo's own auto number; when no row comes back the function ends without a
    ''' Return and so yields False, leaving the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Dim Obj As dTrnMemoDetails
        Try
            'these three line of code is must
            Obj = New dTrnMemoDetails()
            rsMain = Obj.GetRecord(lgAuto, "")

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            Obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only Insert mode appends a blank row, so FillRs, which needs a row 0, depends on an earlier
    ''' successful load in Update mode. Returns the success flag from dTrnMemoDetails.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim Obj As dTrnMemoDetails
        Try
            Obj = New dTrnMemoDetails
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The new table is replaced by whatever GetRecord returns, and Nothing is passed
                ' to it as auto number 0.
                GetRecord(Nothing)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim dr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()

            Dim blnSuccess As Boolean = Obj.InsertUpdateRecord(rsMain)
            If blnSuccess Then

            End If
            Return blnSuccess


        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            Obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the memo for a daily transaction by daily auto number, branch and date; like GetRecord
    ''' it yields False by falling through when nothing is found.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal lgDailyAuto As Integer, ByVal lgBranchId As Integer, ByVal vTrnDate As Object) As Boolean
        Dim Obj As dTrnMemoDetails

        Try
            Obj = New dTrnMemoDetails
            rsMain = Obj.GetRecordByDailyAuto(lgDailyAuto, lgBranchId, vTrnDate)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        Finally
            Obj = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the user's AlphaCode, or Nothing when bUsers finds no such user.
    ''' </summary>
    Private Function GetUserAlpha(ByVal lgUserId As Integer) As String
        'Added on 11-May-2006
        Try
            Dim oUser As New bUsers
            If oUser.GetRecord(lgUserId) Then
                GetUserAlpha = oUser.AlphaCode
            End If
            oUser = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        End Try
    End Function
    'Added function on 08-July-2006
    Public Function IsValidEntryForMemo(ByVal lgDailyAuto As Integer, ByVal lgBranchId As Integer, ByVal vTrnDate As Object, ByRef blnRcdFound As Boolean) As Boolean
        Dim oDailyTrn As bDailyTransactions
        Try
            oDailyTrn = New bDailyTransactions
            ' Starts as valid and not found, and each refusal below turns the result False. A True
            ' result has two forms: a memo exists and its transaction is found (blnRcdFound True),
            ' or there is no memo yet and the transaction has Authorised 1 and Status 0
            ' (blnRcdFound False).
            blnRcdFound = False
            IsValidEntryForMemo = True
            ' A memo exists, and its properties are now loaded; blnRcdFound then tells the caller
            ' it is editing a memo rather than adding one.
            If GetRecordByDailyAuto(lgDailyAuto, lgBranchId, vTrnDate) Then
                If oDailyTrn.GetRecord(lgBranchId, vTrnDate, lgDailyAuto, Nothing, Nothing) Then
                    Acno = oDailyTrn.AcNo
                    AccountName = oDailyTrn.Accounts.Name
                    CrDr = oDailyTrn.CrDr
                    TrnTypeDesc = oDailyTrn.TrnTypeDesc
                    ChequeNo = oDailyTrn.ChequeNumber
                    ChequeDate = oDailyTrn.ChequeDate
                    Amount = oDailyTrn.Amount
                    TrnOperator = GetUserAlpha(oDailyTrn.OperatorID)
                    TrnSupervisor = GetUserAlpha(oDailyTrn.Supervisor)
                    Particular = oDailyTrn.Particulars
                    blnRcdFound = True
                Else
                    IsValidEntryForMemo = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0068") & "|"
                End If
            Else
                If oDailyTrn.GetRecord(lgBranchId, vTrnDate, lgDailyAuto, Nothing, Nothing) Then
                    ' And evaluates both tests, and a new memo needs an authorised transaction
                    ' with Status 0.
                    If oDailyTrn.Authorised = 1 And oDailyTrn.Status = 0 Then
                        Acno = oDailyTrn.AcNo
                        AccountName = oDailyTrn.Accounts.Name
                        CrDr = oDailyTrn.CrDr
                        TrnTypeDesc = oDailyTrn.TrnTypeDesc
                        ChequeNo = oDailyTrn.ChequeNumber
                        ChequeDate = oDailyTrn.ChequeDate
                        Amount = oDailyTrn.Amount
                        TrnOperator = GetUserAlpha(oDailyTrn.OperatorID)
                        TrnSupervisor = GetUserAlpha(oDailyTrn.Supervisor)
                        Particular = oDailyTrn.Particulars

                    Else
                        ' Both checks run in turn: with Authorised 0 and Status 1 the result is
                        ' False, and ErrorStr ends with the Msg0070 text because the second
                        ' assignment overwrites the first.
                        If oDailyTrn.Authorised = 0 Then
                            IsValidEntryForMemo = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0069") & "|"
                        End If
                        If oDailyTrn.Status = 1 Then
                            IsValidEntryForMemo = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0070") & "|"
                        End If
                    End If
                Else
                    ' No transaction has these keys, so the call gets the same refusal as a memo
                    ' whose transaction is missing.
                    IsValidEntryForMemo = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0068") & "|"
                    Exit Function
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidEntryForMemo", gModuleName)
        Finally
            oDailyTrn = Nothing
        End Try
    End Function


End Class
