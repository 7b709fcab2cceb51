' Holds the fields of one traveller's cheque record and moves them between those fields and the
' first row of a DataTable from the CBSData dTravellersCheque class. Both lookups are keyed on
' branch, date and either a daily or a cashier number. Each replaces the table and loads its first
' row into the fields when one exists. InsertUpdateRecord copies the fields back and passes the
' table to the data layer to save. The two dates go through the inherited GetDateForDB and
' GetDateFromDB, while zeros and empty strings become DBNull; the value LANVOVEXError returns on
' any failure is thrown.
#Region "Imports..."

Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Public Class bTravellersCheque
    Inherits BusinessCommon

    #Region "Constants..."
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError so a raised error identifies this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTravellersCheque"
    #End Region

    #Region "Variables..."
    ''' <summary>
    ''' Table from the last lookup. FillRS and FillProperties read and write only Rows(0), and
    ''' Nothing here makes InsertUpdateRecord create a new row.
    ''' </summary>
    Private rsMain As DataTable
    Private mvarTrnDate As Date
    Private mvarTransBrCode As Integer
    Private mvarDailyAutoNo As Integer
    Private mvarCashierAutoNo As Integer
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarTCNumber As String
    Private mvarTCIssueDate As Date
    Private mvarTCCurrency As String
    Private mvarTCAmount As Decimal
    Private mvarTCIssueBank As String
    Private mvarTCBeneficiaryCode As Integer
    ''' <summary>
    ''' Authorised and Status are written by FillRS without a zero check, so 0 is saved as 0 rather
    ''' than DBNull.
    ''' </summary>
    Private mvarAuthorised As Integer
    Private mvarStatus As Integer
    #End Region

    #Region "Properties..."
    Public Property TrnDate()As Date
        Set(value as Date)
            mvarTrnDate = value
        End Set
        Get
            Return mvarTrnDate
        End Get
    End Property

    Public Property TransBrCode()As Integer
        Set(value as Integer)
            mvarTransBrCode = value
        End Set
        Get
            Return mvarTransBrCode
        End Get
    End Property

    Public Property DailyAutoNo()As Integer
        Set(value as Integer)
            mvarDailyAutoNo = value
        End Set
        Get
            Return mvarDailyAutoNo
        End Get
    End Property

    Public Property CashierAutoNo()As Integer
        Set(value as Integer)
            mvarCashierAutoNo = value
        End Set
        Get
            Return mvarCashierAutoNo
        End Get
    End Property

    Public Property ScrollID()As Integer
        Set(value as Integer)
            mvarScrollID = value
        End Set
        Get
            Return mvarScrollID
        End Get
    End Property

    Public Property TDBatchNumber()As Integer
        Set(value as Integer)
            mvarTDBatchNumber = value
        End Set
        Get
            Return mvarTDBatchNumber
        End Get
    End Property

    Public Property TCNumber()As String
        Set(value as String)
            mvarTCNumber = value
        End Set
        Get
            Return mvarTCNumber
        End Get
    End Property

    Public Property TCIssueDate()As Date
        Set(value as Date)
            mvarTCIssueDate = value
        End Set
        Get
            Return mvarTCIssueDate
        End Get
    End Property

    Public Property TCCurrency()As String
        Set(value as String)
            mvarTCCurrency = value
        End Set
        Get
            Return mvarTCCurrency
        End Get
    End Property

    Public Property TCAmount()As Decimal
        Set(value as Decimal)
            mvarTCAmount = value
        End Set
        Get
            Return mvarTCAmount
        End Get
    End Property

    Public Property TCIssueBank()As String
        Set(value as String)
            mvarTCIssueBank = value
        End Set
        Get
            Return mvarTCIssueBank
        End Get
    End Property

    Public Property TCBeneficiaryCode()As Integer
        Set(value as Integer)
            mvarTCBeneficiaryCode = value
        End Set
        Get
            Return mvarTCBeneficiaryCode
        End Get
    End Property

    Public Property Authorised()As Integer
        Set(value as Integer)
            mvarAuthorised = value
        End Set
        Get
            Return mvarAuthorised
        End Get
    End Property

    Public Property Status()As Integer
        Set(value as Integer)
            mvarStatus = value
        End Set
        Get
            Return mvarStatus
        End Get
    End Property

    #End Region

    #Region "Fill Functions..."

    ''' <summary>
    ''' Copies the fields into Rows(0). A TCAmount of 0 and a TCCurrency of "" are both saved as
    ''' DBNull, so after a reload a zero amount and a missing amount both come back as 0.
    ''' </summary>
    Private Sub FillRS()
        Try
            With rsMain.Rows(0)
                ' Dates get no zero check here; what is stored for an unset Date depends entirely
                ' on GetDateForDB.
                .Item("TrnDate") = GetDateForDB(mvarTrnDate)
                .Item("TransBrCode") = IIf(mvarTransBrCode = 0, DBNull.Value, mvarTransBrCode)
                .Item("DailyAutoNo") = IIf(mvarDailyAutoNo = 0, DBNull.Value, mvarDailyAutoNo)
                .Item("CashierAutoNo") = IIf(mvarCashierAutoNo = 0, DBNull.Value, mvarCashierAutoNo)
                .Item("ScrollID") = IIf(mvarScrollID = 0, DBNull.Value, mvarScrollID)
                .Item("TDBatchNumber") = IIf(mvarTDBatchNumber = 0, DBNull.Value, mvarTDBatchNumber)
                .Item("TCNumber") = IIf(mvarTCNumber = "", DBNull.Value, mvarTCNumber)
                .Item("TCIssueDate") = GetDateForDB(mvarTCIssueDate)
                .Item("TCCurrency") = IIf(mvarTCCurrency = "", DBNull.Value, mvarTCCurrency)
                .Item("TCAmount") = IIf(mvarTCAmount = 0, DBNull.Value, mvarTCAmount)
                .Item("TCIssueBank") = IIf(mvarTCIssueBank = "", DBNull.Value, mvarTCIssueBank)
                .Item("TCBeneficiaryCode") = IIf(mvarTCBeneficiaryCode = 0, DBNull.Value, mvarTCBeneficiaryCode)
                .Item("Authorised") = mvarAuthorised
                .Item("Status") = mvarStatus

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillRS: DBNull text columns become "" and DBNull numeric columns 0, and the two
    ''' dates are handed to GetDateFromDB.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain.Rows(0)
                mvarTrnDate = GetDateFromDB(.Item("TrnDate"))
                mvarTransBrCode = IIf(IsDBNull(.Item("TransBrCode")), 0, .Item("TransBrCode"))
                mvarDailyAutoNo = IIf(IsDBNull(.Item("DailyAutoNo")), 0, .Item("DailyAutoNo"))
                mvarCashierAutoNo = IIf(IsDBNull(.Item("CashierAutoNo")), 0, .Item("CashierAutoNo"))
                mvarScrollID = IIf(IsDBNull(.Item("ScrollID")), 0, .Item("ScrollID"))
                mvarTDBatchNumber = IIf(IsDBNull(.Item("TDBatchNumber")), 0, .Item("TDBatchNumber"))
                mvarTCNumber = IIf(IsDBNull(.Item("TCNumber")), "", .Item("TCNumber"))
                mvarTCIssueDate = GetDateFromDB(.Item("TCIssueDate"))
                mvarTCCurrency = IIf(IsDBNull(.Item("TCCurrency")), "", .Item("TCCurrency"))
                mvarTCAmount = IIf(IsDBNull(.Item("TCAmount")), 0, .Item("TCAmount"))
                mvarTCIssueBank = IIf(IsDBNull(.Item("TCIssueBank")), "", .Item("TCIssueBank"))
                mvarTCBeneficiaryCode = IIf(IsDBNull(.Item("TCBeneficiaryCode")), 0, .Item("TCBeneficiaryCode"))
                mvarAuthorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                mvarStatus = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    #End Region

    #Region "Get Functions..."

    ''' <summary>
    ''' Returns True and loads the fields only when a row exists. On no match it returns the default
    ''' False and leaves the fields untouched, though rsMain is still replaced by the returned
    ''' table.
    ''' </summary>
    Public Function GetRecordByCashierAuto(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pCashierAuto As Long) As Boolean
        Dim l_dTravellersCheque As Solroza.Banking.CBS.CBSData.dTravellersCheque
        Try
            l_dTravellersCheque = New Solroza.Banking.CBS.CBSData.dTravellersCheque
            rsMain = l_dTravellersCheque.GetRecordByCashierAuto(pBranchCode, pTrnDate, pCashierAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByCashierAuto = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", gModuleName)
        Finally
            l_dTravellersCheque = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same flow keyed on the daily number; InsertUpdateRecord also calls it with placeholder
    ''' arguments to obtain an empty table.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pDailyAuto As Long) As Boolean
        Dim l_dTravellersCheque As Solroza.Banking.CBS.CBSData.dTravellersCheque
        Try
            l_dTravellersCheque = New Solroza.Banking.CBS.CBSData.dTravellersCheque
            rsMain = l_dTravellersCheque.GetRecordByDailyAuto(pBranchCode, pTrnDate, pDailyAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByDailyAuto = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        Finally
            l_dTravellersCheque = Nothing
        End Try
    End Function

    #End Region

    #Region "Save / Add / Update / Delete Functions..."

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim l_dTravellersCheque As Solroza.Banking.CBS.CBSData.dTravellersCheque
        Dim l_row As DataRow
        Try
            l_dTravellersCheque = New Solroza.Banking.CBS.CBSData.dTravellersCheque
            ' Either a missing table or Insert mode adds a new row; in Update mode the row from
            ' this instance's last lookup is overwritten instead.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Nothing passed for a Date argument gives Date's default value. Together with the
                ' two -1 numbers, this call is relied on to return no rows. A match would let
                ' FillProperties overwrite the caller's fields and leave the fetched row at index
                ' 0 for FillRS.
                GetRecordByDailyAuto(-1, Nothing, -1)
                l_row = rsMain.NewRow
                rsMain.Rows.Add(l_row)
            End If

            FillRS()
            ' The data layer's result is returned as is. No column is read back from the row
            ' afterwards, so any value the data layer writes into it does not reach the fields.
            InsertUpdateRecord = l_dTravellersCheque.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            l_dTravellersCheque = Nothing
        End Try
    End Function

    #End Region

    
End Class
