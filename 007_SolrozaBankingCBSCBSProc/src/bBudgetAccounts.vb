' Business-layer record for one link between a budget and an account, holding a budget id and an
' account number; CBSData.dBudgetAccounts does all the storage work. GetRecord loads a DataTable
' into rsMain and copies its first row into the properties. InsertUpdateRecord copies the
' properties back into that same row and hands the whole table to the data layer, so rsMain is the
' state the two share. The list and delete calls pass straight through. Every failure is rethrown
' through LANVOVEXError, tagged with the method name and this module's name.
Imports Solroza.Banking.CBS.Enums
Public Class bBudgetAccounts
    Inherits BusinessCommon

    ''' <summary>
    ''' Held as text; the BudgetId property converts it to Integer on read and stores the Integer on
    ''' write.
    ''' </summary>
    Private mvarBudgetID As String
    Private mvarAcno As Double
    ''' <summary>
    ''' Table from the last GetRecord call; FillProperties and FillRs read and write only its first
    ''' row.
    ''' </summary>
    Private rsMain As DataTable
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBudgetAccounts"

    Public Property BudgetId() As Integer
        Get
            BudgetId = CInt(mvarBudgetID)
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetID = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                ' Nulls load as 0, the reverse of FillRs, so to callers a null column and a zero
                ' value are the same thing.
                AcNo = IIf(IsDBNull(.Rows(0).Item("acno")), 0, .Rows(0).Item("acno"))
                BudgetId = IIf(IsDBNull(.Rows(0).Item("BudgetId")), 0, .Rows(0).Item("BudgetId"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Example: with AcNo = 0, DBNull is stored in AcNo, and a later load turns that
                ' null back into 0.
                .Rows(0).Item("BudgetID") = IIf(BudgetId = 0, DBNull.Value, BudgetId)
                .Rows(0).Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' No return type is declared, so the result is an Object holding whatever the data layer's
    ''' delete returns.
    ''' </summary>
    Public Function DeleteBudgetAccounts(ByVal iAuto As Integer)
        Try
            Dim ObjData As New CBSData.dBudgetAccounts
            Return ObjData.DeleteBudgetAccounts(iAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBudgetAccounts", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dataObject As CBSData.dBudgetAccounts
        Dim Status As Boolean
        Try
            dataObject = New CBSData.dBudgetAccounts
            ' Set properties after an explicit GetRecord call: when rsMain is still Nothing, this
            ' call fetches the stored row and, if one exists, FillProperties overwrites the
            ' property values with it.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(BudgetId)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                Dim dr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Only Rows(0) is written; for an insert the rows held before are cleared, so the added
            ' row is that row.
            FillRs()
            Status = dataObject.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = Status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dataObject = Nothing
        End Try
    End Function

    ''' <summary>
    ''' BudgetId here is a Long parameter that hides the property of the same name; all three
    ''' arguments go unchanged to the data layer.
    ''' </summary>
    Public Function GetAccountList(ByVal BalanceSheetType As Short, ByVal BudgetId As Long, Optional ByVal chkBalance As Boolean = False) As DataTable
        Dim objData As CBSData.dBudgetAccounts
        Try
            objData = New CBSData.dBudgetAccounts
            Return objData.GetAccountList(BalanceSheetType, BudgetId, chkBalance)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetList(ByVal pAuto As Integer) As DataTable
        Dim objData As CBSData.dBudgetAccounts
        Try
            objData = New CBSData.dBudgetAccounts
            Return objData.GetList(pAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim objData As CBSData.dBudgetAccounts
        Try
            objData = New CBSData.dBudgetAccounts
            rsMain = objData.GetRecord(pAuto, "")
            ' A count of zero converts to False, so the function returns its default False and the
            ' properties keep their earlier values.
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


End Class
