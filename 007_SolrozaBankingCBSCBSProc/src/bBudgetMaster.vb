' Business-layer record for one budget header (name, group, Opr, Spr, status, authorisation and
' entry date); CBSData.dBudgetMaster does all the storage work. GetRecord fills rsMain from the
' data layer, and FillProperties copies its first row into the properties. InsertUpdateRecord
' writes the properties back into that row through FillRs and sends the whole table to the data
' layer. Zero, empty and missing values become database nulls on the way out, and they come back
' as 0, "" or DBNull on the way in. List, delete and next-number calls pass straight through, and
' every failure is rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums

Public Class bBudgetMaster
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBudgetMaster"
    Private mvarBudgetGroupId As Integer
    Private mvarBudgetName As String
    ''' <summary>
    ''' Held as text; the BudgetId property converts it to Integer on read.
    ''' </summary>
    Private mvarBudgetID As String
    Private mvarOpr As Short
    Private mvarSpr As Short
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Declared as Object so it can hold either a date or DBNull.Value, which FillProperties stores
    ''' when the column is null.
    ''' </summary>
    Private mvarEntryDate As Object
    'local variable to hold properties value
    Private rsMain As DataTable

    Public Property BudgetGroupId() As Integer
        Get
            BudgetGroupId = mvarBudgetGroupId
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetGroupId = Value
        End Set
    End Property
    Public Property BudgetId() As Integer
        Get
            BudgetId = CInt(mvarBudgetID)
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetID = Value
        End Set
    End Property

    Public Property BudgetName() As String
        Get
            BudgetName = mvarBudgetName
        End Get
        Set(ByVal Value As String)
            mvarBudgetName = Value
        End Set
    End Property

    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property

    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                ' Each null column loads as 0 or "", except EntryDate, which keeps DBNull.Value
                ' rather than Nothing.
                BudgetGroupId = IIf(IsDBNull(.Rows(0).Item("BudgetGroupId")), 0, .Rows(0).Item("BudgetGroupId"))
                BudgetId = IIf(IsDBNull(.Rows(0).Item("BudgetId")), 0, .Rows(0).Item("BudgetId"))
                BudgetName = IIf(IsDBNull(.Rows(0).Item("BudgetName")), "", .Rows(0).Item("BudgetName"))
                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Spr = IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            ' BudgetId is not written here, so the row keeps whatever id it already holds.
            With rsMain
                ' In VB an unset (Nothing) name compares equal to "", so it also writes DBNull;
                ' for example, BudgetName = "" and Status = 0 both store nulls.
                .Rows(0).Item("BudgetName") = IIf(BudgetName = "", DBNull.Value, BudgetName)
                .Rows(0).Item("BudgetGroupID") = IIf(BudgetGroupId = 0, DBNull.Value, BudgetGroupId)
                .Rows(0).Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Rows(0).Item("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                ' A DBNull.Value loaded by FillProperties is not Nothing, so it is written back as
                ' itself, which is still a null.
                .Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim objData As CBSData.dBudgetMaster
        Try
            objData = New CBSData.dBudgetMaster
            rsMain = objData.GetRecord(pAuto, "")
            ' With zero rows the function returns its default False and leaves the properties
            ' unchanged.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dataObject As CBSData.dBudgetMaster
        ' This local hides the Status property for the rest of the method, so Status below means
        ' the save result, not the record's status.
        Dim Status As Boolean
        Try
            dataObject = New CBSData.dBudgetMaster
            ' When rsMain is still Nothing, GetRecord(BudgetId) fetches the stored row and, if it
            ' finds one, overwrites the properties with it, so set the values to save after an
            ' explicit GetRecord.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(BudgetId)
            End If
            ' Existing rows are kept and FillRs writes only Rows(0), so the added row receives the
            ' values only when the table held no rows before.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim dr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            Status = dataObject.InsertUpdateRecord(rsMain)
            If Status Then
            End If
            InsertUpdateRecord = Status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dataObject = Nothing
        End Try
    End Function
    Public Function GetList(ByVal pAuto As Integer) As DataTable
        Dim objData As CBSData.dBudgetMaster
        Try
            objData = New CBSData.dBudgetMaster
            GetList = objData.GetList(pAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends the group id to the same data-layer GetList that GetList uses, and failures from here
    ''' are tagged "GetList".
    ''' </summary>
    Public Function GetListForBudgetGroup(ByVal BudgetGroupId As Integer) As DataTable
        Dim objData As CBSData.dBudgetMaster
        Try
            objData = New CBSData.dBudgetMaster
            GetListForBudgetGroup = objData.GetList(BudgetGroupId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding whatever the data layer's
    ''' delete returns.
    ''' </summary>
    Public Function DeleteBudget(ByVal iAuto As Integer)
        Try
            Dim ObjData As New CBSData.dBudgetMaster
            Return ObjData.DeleteBudget(iAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBudget", gModuleName)
        End Try
    End Function

    Public Function GetNextAutoNo() As Integer
        Dim objData As CBSData.dBudgetMaster
        Try
            objData = New CBSData.dBudgetMaster
            ' The number comes from the data layer; errors from here are also tagged "GetList".
            GetNextAutoNo = objData.GetNextAutoNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
