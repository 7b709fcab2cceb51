' Loads, validates and saves one card transaction, and keeps the card master's available cash and
' credit limits in step with it. GetRecord fills rsMain from the data layer, and FillProperties
' copies its first row into the properties. InsertUpdateRecord copies the properties back with
' FillRs and runs IsValid when no card master is held. It then adjusts that master in
' UpdateCardMasterDetails, and only after that writes the transaction row. The master loaded by
' IsValid is shared through objMst, so IsValid must succeed before UpdateCardMasterDetails runs.
' CRDR selects both the limit check and the limit adjustment.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bGPRSCreditCardTrn
	Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    'Property Variables
    Private mvarAuto As Long
    Private mvarCardNo As Decimal
    Private mvarTrnDate As Date
    Private mvarAmount As Decimal
    Private mvarParticulars As String
    Private mvarPOSNO As Long
    Private mvarBilled As Short
    ''' <summary>
    ''' Transaction type code. A value of 3 or less raises the available limits. A value of 4 is
    ''' checked against, and draws on, both the cash and the credit limit. A value of 6 is checked
    ''' against and draws on the credit limit only. Other values fail IsValid without setting
    ''' ErrorStr.
    ''' </summary>
    Private mvarCRDR As Short
    Private mvarDebitAcNo As Long
    Private mvarScrollId As Integer

   
    Public ErrorStr As String 'Contains the last error raised by the class.
    'Variables
    Private objMst As bGPRSCreditCardMaster
    Private rsMain As DataTable 'Recordset For Transactions.
    'Used For Error Handling.
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bGPRSCreditCardTrn" '<-----Module Name

    Public Property Auto() As Long
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property

    Public Property CardNo() As Decimal
        Get
            CardNo = mvarCardNo
        End Get
        Set(ByVal Value As Decimal)
            mvarCardNo = Value
        End Set
    End Property

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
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

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property POSNO() As Long
        Get
            POSNO = mvarPOSNO
        End Get
        Set(ByVal Value As Long)
            mvarPOSNO = Value
        End Set
    End Property

    Public Property Billed() As Short
        Get
            Billed = mvarBilled
        End Get
        Set(ByVal Value As Short)
            mvarBilled = Value
        End Set
    End Property

    Public Property CRDR() As Short
        Get
            CRDR = mvarCRDR
        End Get
        Set(ByVal Value As Short)
            mvarCRDR = Value
        End Set
    End Property

    Public Property DebitAcNo() As Long
        Get
            DebitAcNo = mvarDebitAcNo
        End Get
        Set(ByVal Value As Long)
            mvarDebitAcNo = Value
        End Set
    End Property

    Public Property ScrollId() As Integer
        Get
            ScrollId = mvarScrollId
        End Get
        Set(ByVal Value As Integer)
            mvarScrollId = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 only, so the caller must have checked that rsMain has a row. DBNull numbers
    ''' become 0 and a DBNull Particulars becomes an empty string.
    ''' </summary>
    Private Sub FillProperties()
        'Purpose Mapping The Database Recordset To Properties.
        Dim rsTemp As DataTable 'Shortcut To Access
        rsTemp = rsMain
        Auto = IIf(IsDBNull(rsTemp.Rows(0)("Auto")), 0, rsTemp.Rows(0)("Auto"))
		CardNo = iif(IsDBNull(rsTemp.Rows(0)("CardNumber")),0,rsTemp.Rows(0)("CardNumber"))
		TrnDate = GetDateFromDB(rsTemp.Rows(0)("TrnDate"))
		Amount = iif(IsDBNull(rsTemp.Rows(0)("Amount")),0,rsTemp.Rows(0)("Amount"))
		Particulars = iif(IsDBNull(rsTemp.Rows(0)("Particulars")),"",rsTemp.Rows(0)("Particulars"))
		POSNO = iif(IsDBNull(rsTemp.Rows(0)("POSNO")),0,rsTemp.Rows(0)("POSNO"))
		Billed = iif(IsDBNull(rsTemp.Rows(0)("Billed")),0,rsTemp.Rows(0)("Billed"))
		CRDR = iif(IsDBNull(rsTemp.Rows(0)("CRDR")),0,rsTemp.Rows(0)("CRDR"))
		DebitAcNo = iif(IsDBNull(rsTemp.Rows(0)("DebitAcNo")),0,rsTemp.Rows(0)("DebitAcNo"))
		ScrollId = iif(IsDBNull(rsTemp.Rows(0)("ScrollId")),0,rsTemp.Rows(0)("ScrollId"))
        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties for row 0: every 0 or empty value is stored as DBNull, so an
    ''' Amount of 0 is saved as NULL and reads back as 0. Auto is not written here;
    ''' InsertUpdateRecord reads it back after the save.
    ''' </summary>
    Private Sub FillRs()
        'Purpose Mapping The Properties To Database Recordset
        Dim rsTemp As DataTable 'Shortcut To Access
        rsTemp = rsMain
        rsTemp.Rows(0)("CardNumber") = IIf(CardNo = 0, DBNull.Value, CardNo)
        rsTemp.Rows(0)("TrnDate") = GetDateForDB(TrnDate)
        rsTemp.Rows(0)("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
        rsTemp.Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
        rsTemp.Rows(0)("POSNO") = IIf(POSNO = 0, DBNull.Value, POSNO)
        rsTemp.Rows(0)("Billed") = IIf(Billed = 0, DBNull.Value, Billed)
        rsTemp.Rows(0)("CRDR") = IIf(CRDR = 0, DBNull.Value, CRDR)
        rsTemp.Rows(0)("DebitAcNo") = IIf(DebitAcNo = 0, DBNull.Value, DebitAcNo)
        rsTemp.Rows(0)("ScrollId") = IIf(ScrollId = 0, DBNull.Value, ScrollId)
        rsTemp = Nothing
    End Sub

    Public Function GetRecord(ByVal pAutoNo As Long) As Boolean
        'Purpose Retrieving A Transaction From Database.
        Try
            Dim dtTrn As New dGPRSCreditCardTrn
            rsMain = dtTrn.GetRecord(pAutoNo)
            dtTrn = Nothing
            ' Count converts to Boolean under Option Strict Off, so any nonzero count is True.
            ' With no rows the function returns False and the properties keep their previous
            ' values.
            If rsMain.Rows.Count Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        'Purpose Saving A Transaction To Database.
        Dim dtTrn As dGPRSCreditCardTrn
        Try
            dtTrn = New dGPRSCreditCardTrn
            Dim rswork As DataRow
            ' Or evaluates both sides. Whenever rsMain is empty or mode 1 is asked, rsMain is
            ' reloaded through GetRecord(0) so a row can be added to a table with the data layer's
            ' columns.
            If rsMain Is Nothing Or UpdateMode = 1 Then
                Call GetRecord(0)
            End If
            ' Mode 1 appends a new row; any other mode edits row 0 of the table loaded earlier.
            ' FillRs writes row 0 in both cases.
            If UpdateMode = 1 Then
                rswork = rsMain.NewRow
                rsMain.Rows.Add(rswork)
            Else
                rswork = rsMain.Rows(0)
            End If
            FillRs()
            InsertUpdateRecord = True
            ' objMst is kept only by an IsValid that passed and cleared after each save. When
            ' the caller has already run IsValid, the master loaded there is reused and
            ' validation is not repeated.
            If objMst Is Nothing Then InsertUpdateRecord = IsValid() 'If it is reversal we need not do this.
            ' The card master is updated and saved before the transaction row is written, and only
            ' if validation passed.
            If InsertUpdateRecord Then InsertUpdateRecord = UpdateCardMasterDetails()
            If InsertUpdateRecord Then
                InsertUpdateRecord = dtTrn.InsertUpdateRecord(rsMain)
                ' Auto is taken from row 0 after the data layer's save.
                Auto = rsMain.Rows(0)("Auto")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dtTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Requires CardNo, CRDR and Amount to be set. Example: with CRDR 4, Amount 600 and
    ''' AvailableCashLimit 500, the check fails with ErrorStr "Available Cash Limit is 500.00". With
    ''' Amount 500 it passes, because the test is &gt;=.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            objMst = New bGPRSCreditCardMaster
            If objMst.GetRecordByCardNo(CardNo) = False Then
                ErrorStr = "Card Master Record Not Found"
                IsValid = False : Exit Function
            End If
            Select Case CRDR
                Case Is <= 3 : IsValid = True
                Case 4
                    If objMst.AvailableCashLimit >= Amount Then
                        IsValid = True
                    Else
                        ErrorStr = "Available Cash Limit is " & objMst.AvailableCashLimit.ToString("0.00")
                        IsValid = False : Exit Function
                    End If
                Case 6
                    If objMst.AvailableCreditLimit >= Amount Then
                        IsValid = True
                    Else
                        ErrorStr = "Available Credit Limit is " & objMst.AvailableCreditLimit.ToString("0.00")
                        IsValid = False : Exit Function
                    End If
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            ' A master that failed the check is not kept, so the next save checks again.
            If Not IsValid Then objMst = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies the transaction to objMst, which IsValid must have loaded, and saves the master with
    ''' mode 2. Example for a credit: CashLimit 1000, AvailableCashLimit 900 and Amount 300 give
    ''' 1200, which is capped to 1000. AvailableCreditLimit rises by the full 300 with no cap.
    ''' </summary>
    Private Function UpdateCardMasterDetails() As Boolean
        Try
            If CRDR <= 3 Then
                'Increase the limits
                objMst.AvailableCashLimit += Amount
                If objMst.AvailableCashLimit > objMst.CashLimit Then
                    objMst.AvailableCashLimit = objMst.CashLimit
                End If
                objMst.AvailableCreditLimit += Amount
                Return objMst.InsertUpdateRecord(2)
            ElseIf CRDR > 3 Then  'Purchase/ Cash Withdrawal
                ' Only CRDR 4 reduces the cash limit, while every type above 3 reduces the credit
                ' limit. So a CRDR 6 purchase of 200 lowers AvailableCreditLimit by 200 and leaves
                ' the cash limit alone.
                If CRDR = 4 Then objMst.AvailableCashLimit -= Amount
                objMst.AvailableCreditLimit -= Amount
                Return objMst.InsertUpdateRecord(2)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCardMasterDetails", gModuleName)
        Finally
            ' Cleared even on success, so the next InsertUpdateRecord runs IsValid again with a
            ' freshly read master.
            objMst = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the filters to the data layer unchanged; pNoOfTrn defaults to 10, but any count may
    ''' be asked.
    ''' </summary>
    Public Function GetLastTenTransactionList(ByVal pCardNo As Decimal, ByVal pBilledUnBilled As Short, ByVal pCrDr As Short, Optional ByVal pNoOfTrn As Long = 10) As DataTable
        Try
            Dim objGPRSTrn As New dGPRSCreditCardTrn
            Return objGPRSTrn.GetLastTenTransactionList(pCardNo, pBilledUnBilled, pCrDr, pNoOfTrn)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastTenTransactionList", gModuleName)
        End Try
    End Function
End Class
