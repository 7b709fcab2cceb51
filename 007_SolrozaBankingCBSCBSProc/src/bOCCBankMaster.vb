' Maintains bank master records, each holding a bank code and name. GetRecord loads rsMain through
' dOCCBankMaster and FillProperties copies row 0 into the properties. InsertUpdateRecord validates
' the properties and either appends a new row after a duplicate check or logs a name change. It
' then writes the properties back with FillRs and saves. An edit needs a prior GetRecord so that
' row 0 holds the stored values.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bOCCBankMaster
Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bOCCBankMaster"

    ''' <summary>
    ''' Recorded as both operators in change-history entries, along with NodeId.
    ''' </summary>
    Public Operator_Renamed As Integer
    Public NodeId As Integer
    ''' <summary>
    ''' Cleared at the start of GetRecord and InsertUpdateRecord, and holds the last validation or
    ''' lookup message.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Holds the loaded record. All row access uses index 0.
    ''' </summary>
    Private rsMain As DataTable

    Private mvarBankCode As Integer
    Private mvarBankName As String

    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property

    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                ' NULL columns become 0 and "", so a missing name reads as empty.
                BankCode = CInt(IIf(IsDBNull(.Item("BankCode")), 0, .Item("BankCode")))
                BankName = IIf(IsDBNull(.Item("BankName")), "", .Item("BankName"))
            End With
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                .Item("BankCode") = BankCode
                .Item("BankName") = BankName
            End With
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The BankCode parameter shadows the property, and the property changes only through
    ''' FillProperties when a row is found.
    ''' </summary>
    Public Function GetRecord(ByVal BankCode As Integer) As Boolean
        Dim DOCCBankMaster As dOCCBankMaster
        Try : ErrorStr = ""
            DOCCBankMaster = New dOCCBankMaster
            rsMain = DOCCBankMaster.GetRecord(BankCode, "")
            If (rsMain.Rows.Count <> 0) Then
                FillProperties()
                GetRecord = True
            Else
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0032")
                GetRecord = False
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim DOCCBankMaster As dOCCBankMaster
        Dim BSTNew As bOCCBankMaster
        Dim rwOCCBankMaster As DataRow
        Dim blnAdded As Boolean
        ErrorStr = ""
        Try
            ' Zero and negative codes are rejected before any data access.
            If BankCode <= 0 Then
                ErrorStr = "Bank Code is required."
                Return False
            End If
            ' A name of only spaces trims to "" and is rejected.
            If String.IsNullOrEmpty(BankName) OrElse BankName.Trim = "" Then
                ErrorStr = "Bank Name is required."
                Return False
            End If
            DOCCBankMaster = New dOCCBankMaster
            If (rsMain Is Nothing) Then rsMain = New DataTable
            If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then 'Add new record
                BSTNew = New bOCCBankMaster
                ' A separate instance performs the duplicate lookup so this object's rsMain and
                ' properties stay untouched.
                If BSTNew.GetRecord(BankCode) Then
                    ErrorStr = "Bank Code " & BankCode & " already exists."
                    BSTNew = Nothing
                    Return False
                End If
                BSTNew = Nothing
                ' Reloads rsMain for code 0, which the validation above rules out as a real bank.
                ' ErrorStr is then cleared of the not-found message GetRecord sets.
                GetRecord(0)
                ErrorStr = ""
                rwOCCBankMaster = rsMain.NewRow
                ' FillRs writes into row 0, so the appended row gets the values only when the
                ' reload for code 0 returns no rows.
                rsMain.Rows.Add(rwOCCBankMaster)
            Else 'Editing existing record
                ' Must run before FillRs, because it reads the stored name from row 0 before the
                ' new name overwrites it.
                RecordChanges()
            End If
            FillRs()
            ' The save result is not inspected, and success is reported once no exception occurs.
            blnAdded = DOCCBankMaster.InsertUpdateRecord(rsMain)
            FillProperties()
            DOCCBankMaster = Nothing
            Return True
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Private Sub RecordChanges()
        Dim BChanged As Boolean
        Dim EffDate As Object
        Dim RowId As Integer
        Dim oldBankName As String
        Dim bChangeHist As bChangeHistory
        Try
            ' The effective date and branch for the change history come from
            ' FetchWorkingDate(9999).
            EffDate = FetchWorkingDate(9999)
            Dim bRunNum As New bRunningNumbers
            ' A batch ID is drawn on every edit, even when the name turns out unchanged.
            RowId = CInt(bRunNum.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
            With rsMain
                oldBankName = IIf(IsDBNull(.Rows(0).Item("BankName")), "", .Rows(0).Item("BankName"))
            End With
            'Creating Change History rows
            bChangeHist = New bChangeHistory
            ' Only BankName is tracked. A change of bank code produces no history entry, and the
            ' entry is keyed on the code held in mvarBankCode.
            If oldBankName <> BankName Then
                BChanged = True
                bChangeHist.AddChanges(9999, RowId, "OCCBankMaster", "BankName", oldBankName, "Old BankName: " & oldBankName, BankName, "New BankName: " & BankName, 0, 0, EffDate, Operator_Renamed, Operator_Renamed, 1, NodeId, System.DBNull.Value, mvarBankCode, 0, 0, Nothing)
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "RecordChanges", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the list from dOCCBankMaster for the given option without touching rsMain.
    ''' </summary>
    Public Function GetList(ByVal intListOpt As Enums.EnumClass.myListOptions) As DataTable
        Dim DOCCBankMaster As dOCCBankMaster
        Try
            DOCCBankMaster = New dOCCBankMaster
            GetList = DOCCBankMaster.GetList(intListOpt)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetList", gModuleName)
        End Try
    End Function

End Class
