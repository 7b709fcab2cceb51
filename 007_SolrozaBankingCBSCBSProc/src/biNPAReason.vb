Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSTypes
Imports Solroza.Banking.CBS.Enums

''' This Class Is Used To Code The Business Logic RelatedTo NPA Reason
''' Tabels .The class inherits from the class BusinessCommon
Public Class biNPAReason
    Inherits BusinessCommon

    ''' <summary>
    ''' Holds one NPA reason, keyed by Code, and loads, saves and lists reasons through diNPAReason.
    ''' Errors are wrapped by LANVOVEXError with the method and module name.
    ''' </summary>
    Private Const gModuleName As String = "biNPAReason"
    Private mvarCode As Short 'local copy
    Private mvarDescription As String 'local copy
    Private mvarCalculation As String 'local copy
    Private mvarLoanApply As Short 'local copy
    Private mvarAdvApply As Short 'local copy
    Private rsMain As DataTable

    Public Property Code() As Short
        Get
            Return mvarCode
        End Get
        Set(ByVal value As Short)
            mvarCode = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    Public Property Calculation() As String
        Get
            Return mvarCalculation
        End Get
        Set(ByVal value As String)
            mvarCalculation = value
        End Set
    End Property

    Public Property LoanApply() As Short
        Get
            Return mvarLoanApply
        End Get
        Set(ByVal value As Short)
            mvarLoanApply = value
        End Set
    End Property

    Public Property AdvApply() As Short
        Get
            Return mvarAdvApply
        End Get
        Set(ByVal value As Short)
            mvarAdvApply = value
        End Set
    End Property

    Private Sub FillProperties()
        'Purpose : Fill The Property Variables From The Database Table Values

        With rsMain
            Code = CShort(IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code")))
            ' A NULL text becomes an empty string and a NULL number becomes 0.
            Description = CStr(IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description")))
            Calculation = CStr(IIf(IsDBNull(.Rows(0).Item("Calculation")), "", .Rows(0).Item("Calculation")))
            LoanApply = CShort(IIf(IsDBNull(.Rows(0).Item("LoanApply")), 0, .Rows(0).Item("LoanApply")))
            AdvApply = CShort(IIf(IsDBNull(.Rows(0).Item("AdvApply")), 0, .Rows(0).Item("AdvApply")))
        End With
    End Sub

    ''' <summary>
    ''' Code is not copied into the row. An empty Description or Calculation is stored as NULL, and
    ''' so is Nothing, since VB compares it equal to "". Zero flags are stored as NULL too.
    ''' </summary>
    Private Sub FillRs()
        'Purpose : Update The Database Table Values From The Property Variables

        With rsMain
            .Rows(0).Item("Description") = IIf(Description = "", DBNull.Value, Description)
            .Rows(0).Item("Calculation") = IIf(Calculation = "", DBNull.Value, Calculation)
            .Rows(0).Item("LoanApply") = IIf(LoanApply = 0, DBNull.Value, LoanApply)
            .Rows(0).Item("AdvApply") = IIf(AdvApply = 0, DBNull.Value, AdvApply)
        End With

    End Sub

    Public Function GetRecord(ByVal pCode As Short) As Boolean
        '**************************************************************
        'Purpose     : Get The Record Values From The Database Table
        '**************************************************************
        Try
            Dim obj As New diNPAReason

            rsMain = obj.GetRecord(pCode, Nothing)
            ' When nothing matches, rsMain is still replaced and False is returned, and the
            ' properties keep their earlier values.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                obj = Nothing
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
    '**************************************************************
    'Purpose     : Update Record
    'Parameters  : UpdateMode - 0=Modify, 1=Insert
    '**************************************************************
        Try

    Dim obj As New diNPAReason
    Dim ret As Boolean
            ' This follows the same order as the provision class. GetRecord(0) loads the columns
            ' before NewRow, and a modify writes into row 0 of the last loaded table.
            If (rsMain Is Nothing) Or (UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate) Then
                rsMain = New DataTable
    GetRecord(0)
            End If
    If UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate Then
        Dim dr As DataRow
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

    If rsMain.Rows.Count = 0 Then Return False
    FillRs()
    ret = obj.InsertUpdateRecord(rsMain)
    obj = Nothing
    If ret Then FillProperties()

            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        ' For Get List purpose
        Dim rsTemp As New DataTable
        Dim obj As diNPAReason
        Try
            obj = New diNPAReason
            rsTemp = obj.GetList
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' Return has already taken the table, so clearing the local here does not change what
            ' the caller gets.
            rsTemp = Nothing
            obj = Nothing
        End Try
    End Function

End Class
