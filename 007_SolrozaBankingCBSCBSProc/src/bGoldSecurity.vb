' Business object for one gold-security record, keyed by account number and limit number, which it
' loads through CBSData.dGoldSecurity into the rsMain table and writes back through the same data
' class. GetRecord fills rsMain and copies its first row into the properties. InsertUpdateRecord
' copies the properties back into that row and passes the table to the data layer. IsValidGoldMain
' checks the account and its limit before loading, and sets AcName, CurrencyCode and AlphaCode. An
' update relies on an earlier successful GetRecord or IsValidGoldMain on the same instance,
' because rsMain must already hold the row.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bGoldSecurity
    Inherits BusinessCommon
    '*****************************************************************
    '  Class Name : bGoldSecurity
    '
    '******************************************************************

    '****************************************************************
    'Name Of the Module for Error Handling
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGoldSecurity"

    Private mvarAcno As Double
    Private mvarLimitNo As Short
    Private mvarBranchCode As Integer
    Private mvarGrossWeight As Decimal
    Private mvarNetWeight As Decimal
    Private mvarRate As Decimal
    Private mvarTotalValue As Decimal
    Private mvarCategory As String
    Private mvarTotalItems As Short
    Private mvarRemarks As String
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short

    ''' <summary>
    ''' IsValidGoldMain fills these from the account once it is found. ErrorStr is set only when a
    ''' check fails, so it keeps its earlier text after a passing call and should be read only when
    ''' the result is False.
    ''' </summary>
    Public AcName, CurrencyCode, AlphaCode As String
    Public ErrorStr As String
    ''' <summary>
    ''' Holds the table last returned by the data layer. It starts empty, so FillRs, which writes
    ''' Rows(0), throws until GetRecord has loaded a row or InsertUpdateRecord has added one.
    ''' </summary>
    Private rsMain As New DataTable


    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property


    Public Property LimitNo() As Short
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal Value As Short)
            mvarLimitNo = Value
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


    Public Property GrossWeight() As Decimal
        Get
            GrossWeight = mvarGrossWeight
        End Get
        Set(ByVal Value As Decimal)
            mvarGrossWeight = Value
        End Set
    End Property


    Public Property NetWeight() As Decimal
        Get
            NetWeight = mvarNetWeight
        End Get
        Set(ByVal Value As Decimal)
            mvarNetWeight = Value
        End Set
    End Property


    ''' <summary>
    ''' Read from and written to the column named Rate.
    ''' </summary>
    Public Property Rate_Renamed() As Decimal
        Get
            Rate_Renamed = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property


    Public Property TotalValue() As Decimal
        Get
            TotalValue = mvarTotalValue
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalValue = Value
        End Set
    End Property


    Public Property Category() As String
        Get
            Category = mvarCategory
        End Get
        Set(ByVal Value As String)
            mvarCategory = Value
        End Set
    End Property


    Public Property TotalItems() As Short
        Get
            TotalItems = mvarTotalItems
        End Get
        Set(ByVal Value As Short)
            mvarTotalItems = Value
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


    ''' <summary>
    ''' Read from and written to the column named Operator.
    ''' </summary>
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


    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies only the first row of rsMain into the properties. The table must hold at least
    ''' one row, or the indexer throws and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' A NULL column becomes 0 or an empty string. With Option Strict Off the Object
                ' from IIf is converted at run time, so a stored value outside the property's
                ' type, such as above 32767 for a Short field, throws and is wrapped below.
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                LimitNo = IIf(IsDBNull(.Rows(0).Item("LimitNo")), 0, .Rows(0).Item("LimitNo"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                GrossWeight = IIf(IsDBNull(.Rows(0).Item("GrossWeight")), 0, .Rows(0).Item("GrossWeight"))
                NetWeight = IIf(IsDBNull(.Rows(0).Item("NetWeight")), 0, .Rows(0).Item("NetWeight"))
                Rate_Renamed = IIf(IsDBNull(.Rows(0).Item("Rate")), 0, .Rows(0).Item("Rate"))
                TotalValue = IIf(IsDBNull(.Rows(0).Item("TotalValue")), 0, .Rows(0).Item("TotalValue"))
                Category = IIf(IsDBNull(.Rows(0).Item("Category")), "", .Rows(0).Item("Category"))
                TotalItems = IIf(IsDBNull(.Rows(0).Item("TotalItems")), 0, .Rows(0).Item("TotalItems"))
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try


    End Sub
    ''' <summary>
    ''' Inverse of FillProperties: every zero number and empty string is written as DBNull, so a
    ''' record read with Authorised stored as 0 goes back as NULL, while Status 9 is written as 9.
    ''' VB compares Nothing as equal to an empty string, so a Category or Remarks left as Nothing is
    ''' also stored as NULL.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("LimitNo") = IIf(LimitNo = 0, DBNull.Value, LimitNo)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("GrossWeight") = IIf(GrossWeight = 0, DBNull.Value, GrossWeight)
                .Rows(0).Item("NetWeight") = IIf(NetWeight = 0, DBNull.Value, NetWeight)
                .Rows(0).Item("Rate") = IIf(Rate_Renamed = 0, DBNull.Value, Rate_Renamed)
                .Rows(0).Item("TotalValue") = IIf(TotalValue = 0, DBNull.Value, TotalValue)
                .Rows(0).Item("Category") = IIf(Category = "", DBNull.Value, Category)
                .Rows(0).Item("TotalItems") = IIf(TotalItems = 0, DBNull.Value, TotalItems)
                .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer yields at least one row, and the properties then hold
    ''' that first row. With no row it returns False, leaves the properties as they were, and leaves
    ''' rsMain holding the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intLimitNo As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objCO As New CBSData.dGoldSecurity
        Try
            objCO = New CBSData.dGoldSecurity
            ' CLng rounds a fractional account number to the nearest whole number with ties to
            ' even, so 1234.5 is looked up as 1234 and 1235.5 as 1236.
            rsMain = objCO.GetRecord(CLng(dblAcNo), intLimitNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objCO = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objCO As New CBSData.dGoldSecurity
        Try
            objCO = New CBSData.dGoldSecurity
            ' In insert mode rsMain is always replaced by whatever table the data layer returns
            ' for this account with limit number 0. In update mode the table from the last load is
            ' reused.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(Acno, 0)
            End If
            ' The new row is appended after any rows already loaded, and FillRs writes to Rows(0),
            ' so the new row is the one filled when the lookup above came back empty.
            If UpdateMode = DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)
            Call FillRs()
            ' The result is what the data layer's InsertUpdateRecord reports. Errors there are
            ' wrapped by LANVOVEXError, as in every method of this class.
            InsertUpdateRecord = objCO.InsertUpdateRecord(rsMain)
            objCO = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, so ErrorStr carries one message.
    ''' True with blnRcdFound False means the account and limit are usable but no gold record exists
    ''' yet. True with blnRcdFound True means the record was loaded into the properties and rsMain,
    ''' ready for an update.
    ''' </summary>
    Public Function IsValidGoldMain(ByRef blnRcdFound As Boolean, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objLimit As New bLimit
        Dim objAC As New bAccounts
        Try
            IsValidGoldMain = True
            blnRcdFound = False
            objLimit = New bLimit
            objAC = New bAccounts
            ' When the account is not found, the message has no trailing pipe, unlike the other
            ' failure messages.
            If objAC.GetRecord(Acno, Nothing, 0, 0, True, True) Then
                AcName = objAC.Name : CurrencyCode = objAC.CurrencyCode : AlphaCode = objAC.AccountType.AlphaCode
                If Not objAC.IsValidAccount() Then
                    IsValidGoldMain = False : ErrorStr = objAC.ErrorStr & "|"
                ElseIf Not objLimit.GetRecord(Acno, LimitNo) Then
                    IsValidGoldMain = False : ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0705") & "|"
                ElseIf objLimit.Authorised <> 0 Then
                    IsValidGoldMain = False : ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0599") & "|"
                ElseIf objLimit.Status = 9 Then 'closed
                    IsValidGoldMain = False : ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0598") & "|"
                ElseIf GetRecord(Acno, LimitNo) Then
                    blnRcdFound = True
                End If
            Else
                IsValidGoldMain = False : ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0171")
            End If
            objLimit = Nothing
            objAC = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidGoldMain", g_modName)
        End Try
    End Function

End Class
