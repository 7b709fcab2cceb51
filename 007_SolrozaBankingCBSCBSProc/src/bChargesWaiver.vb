' Keeps one charges-waiver record as properties a form can edit: an account and branch tied to a
' charge type, a waiver percentage or flat amount, a status and an operator. GetRecord loads a row
' by its auto number, and GetRecordByAcno_ChgType_Date loads one by account, date and charge type.
' Both go through dChargesWaiver into rsMain and then into the properties via FillProperties.
' IsValid checks the account and the amounts and builds a pipe-separated error text.
' InsertUpdateRecord copies the properties back into rsMain's first row with FillRs, stamps new
' rows with the branch working date and saves through the same data class.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges
Imports Solroza.Banking.CBS.DBCommon
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon

Public Class bChargesWaiver
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesWaiver"

    Private mvarAuto As Integer
    Private mvarAcno As Double
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Declared as Object so it can hold DBNull, which FillProperties keeps and FillRs writes back
    ''' unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarChargesType As Short
    Private mvarPercentage As Decimal
    Private mvarFlatAmount As Decimal
    Private mvarStatus As Short
    Private mvarOperator As Integer
    'local variables to hold value of form variables
    Public AccountName As String
    ''' <summary>
    ''' Filled only by IsValid, with messages separated by "|".
    ''' </summary>
    Public ErrorStr As String

    'Incase of multiple records to be fetched and manipulated
    Private rsMain As DataTable

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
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
    Public Property ChargesType() As Short
        Get
            ChargesType = mvarChargesType
        End Get
        Set(ByVal Value As Short)
            mvarChargesType = Value
        End Set
    End Property
    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property
    Public Property FlatAmount() As Decimal
        Get
            FlatAmount = mvarFlatAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarFlatAmount = Value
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
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads only the first row. A NULL TrnDate stays DBNull, and every other NULL becomes 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), System.DBNull.Value, .Rows(0)("TrnDate"))
                ChargesType = IIf(IsDBNull(.Rows(0)("ChargesType")), 0, .Rows(0)("ChargesType"))
                Percentage = IIf(IsDBNull(.Rows(0)("Percentage")), 0, .Rows(0)("Percentage"))
                FlatAmount = IIf(IsDBNull(.Rows(0)("FlatAmount")), 0, .Rows(0)("FlatAmount"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                OperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The Auto column is never written here. Acno, BranchCode and Operator turn 0 into DBNull,
    ''' while ChargesType, Percentage, FlatAmount and Status are stored even when they are 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0)("TrnDate") = TrnDate
                .Rows(0)("ChargesType") = ChargesType
                .Rows(0)("Percentage") = Percentage
                .Rows(0)("FlatAmount") = FlatAmount
                .Rows(0)("Status") = Status
                .Rows(0)("Operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when at least one row comes back. Otherwise rsMain holds the empty table
    ''' and the properties keep their values.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Dim rsData As dChargesWaiver = Nothing

        Try
            rsData = New dChargesWaiver

            rsMain = rsData.GetRecord(lgAuto)
            If rsMain.Rows.Count() = 0 Then
            Else
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' BranchCode must be set before the call on the insert path, because the working date is
    ''' fetched for that branch.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim vBrnDate As Object
        Dim rsData As dChargesWaiver = Nothing
        Try
            rsData = New dChargesWaiver
            Dim pRow As DataRow

            ' This path runs whenever rsMain is Nothing, even in update mode. GetRecord(0)
            ' replaces the bare table with the data class's result, and a blank row is appended.
            ' TrnDate is then overwritten with the branch working date, so a TrnDate set by the
            ' caller is not saved on this path.
            If rsMain Is Nothing Or (UpdateMode = DataUpdateEnum.Insert) Then
                rsMain = New DataTable
                GetRecord(0)
                vBrnDate = FetchWorkingDate(BranchCode)

                pRow = rsMain.NewRow
                rsMain.Rows.Add(pRow)
                TrnDate = vBrnDate
            End If

            FillRs()
            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The account checks and the amount check are independent, so both can fail in one call.
    ''' Messages from this class get a trailing "|", but a failed IsValidAccount replaces ErrorStr
    ''' with the account's own text. For example, Acno 0 with both amounts 0 gives the Msg0218 text,
    ''' "|", the Msg0220 text and "|". AccountName is set only when the account loads.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim rsAccounts As bAccounts

        Try
            IsValid = True
            ErrorStr = ""

            If (Acno = 0) Then
                IsValid = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0218") & "|"
            Else
                rsAccounts = New bAccounts
                If rsAccounts.GetRecord(Acno) Then
                    AccountName = rsAccounts.Name
                    If Not rsAccounts.IsValidAccount() Then
                        IsValid = False
                        ErrorStr = rsAccounts.ErrorStr
                    End If
                Else
                    IsValid = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0219") & "|"
                End If
            End If

            ' A waiver needs at least one non-zero amount, and negative values are not rejected
            ' here.
            If (FlatAmount = 0 And Percentage = 0) Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0220") & "|"
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any row matches, and only the first row is copied into the properties.
    ''' </summary>
    Public Function GetRecordByAcno_ChgType_Date(ByVal dblAcNo As Double, ByVal vTrnDate As Object, ByVal iChgType As ChargesEnum) As Boolean
        Dim rsData As dChargesWaiver = Nothing

        Try
            rsData = New dChargesWaiver

            ' CDate throws for DBNull or for text that is not a date. That error is rethrown
            ' through LANVOVEXError.
            rsMain = rsData.GetRecordByAcno_ChgType_Date(dblAcNo, CDate(vTrnDate), iChgType)
            If rsMain.Rows.Count() <> 0 Then
                GetRecordByAcno_ChgType_Date = True
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcno_ChgType_Date", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function


End Class
