' Holds one record from dNPAReasion as properties, sharing rsMain and the row field dr between
' calls. GetRecord fetches a table by key and copies row 0 into the properties. InsertUpdateRecord
' refetches when needed, appends a blank row, writes the properties into row 0 and passes the
' whole table to dNPAReasion to save. Zero numbers and empty strings are saved as DBNull and read
' back as zero or empty, so the two count as the same value.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bNpaReasion
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bNpaReasion"
    Private mvarCode As Short                                           'Local copy
    Private mvarDescription As String                                   'Local copy
    Private mvarCalculation As String                                   'local copy
    Private mvarLoanApply As Short                                      'Local copy
    Private mvarAdvApply As Short                                       'local copy
    Private rsMain As DataTable                      'Recordset
    ''' <summary>
    ''' Row last touched by a write; InsertUpdateRecord points it at the freshly added row, and
    ''' FillRs then repoints it to row 0.
    ''' </summary>
    Private dr As DataRow
#Region "Class Properties"
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Public Property Calculation() As String
        Get
            Calculation = mvarCalculation
        End Get
        Set(ByVal Value As String)
            mvarCalculation = Value
        End Set
    End Property
    Public Property LoanApply() As Short
        Get
            LoanApply = mvarLoanApply
        End Get
        Set(ByVal Value As Short)
            mvarLoanApply = Value
        End Set
    End Property
    Public Property AdvApply() As Short
        Get
            AdvApply = mvarAdvApply
        End Get
        Set(ByVal Value As Short)
            mvarAdvApply = Value
        End Set
    End Property
#End Region
#Region "Class Methods"
    Private Sub FillProperties()
        Try
            Code = CType(IIf(IsDBNull(rsMain.Rows(0)("Code")), 0, rsMain.Rows(0)("Code")), Short)
            Description = CType(IIf(IsDBNull(rsMain.Rows(0)("Description")), "", rsMain.Rows(0)("Description")), String)
            Calculation = CType(IIf(IsDBNull(rsMain.Rows(0)("Calculation")), "", rsMain.Rows(0)("Calculation")), String)
            LoanApply = CType(IIf(IsDBNull(rsMain.Rows(0)("LoanApply")), 0, rsMain.Rows(0)("LoanApply")), Short)
            AdvApply = CType(IIf(IsDBNull(rsMain.Rows(0)("AdvApply")), 0, rsMain.Rows(0)("AdvApply")), Short)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Always writes row 0, so after an insert the appended row is the one filled only when the
    ''' fetched table was empty. Example: LoanApply = 0 is saved as DBNull, and FillProperties turns
    ''' it back into 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("Code") = IIf(Code = 0, DBNull.Value, Code)
            dr("Description") = IIf(Description = "", DBNull.Value, Description)
            dr("Calculation") = IIf(Calculation = "", DBNull.Value, Calculation)
            dr("LoanApply") = IIf(LoanApply = 0, DBNull.Value, LoanApply)
            dr("AdvApply") = IIf(AdvApply = 0, DBNull.Value, AdvApply)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    Public Function GetRecord(ByRef PrimKey As Short) As Boolean
        Dim vRs As dNPAReasion
        Try
            vRs = New dNPAReasion
            rsMain = vRs.GetRecord(PrimKey, Nothing)
            ' Rows.Count is converted to Boolean, so any nonzero count is True. Both statements
            ' after Then belong to this single-line If, and with no rows the function returns its
            ' default False. A Nothing table raises here and is rethrown through LANVOVEXError.
            If rsMain.Rows.Count Then FillProperties() : GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            vRs = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim ret As Boolean
        Dim vRs As dNPAReasion
        Try
            vRs = New dNPAReasion
            ' Or evaluates both sides. The table is refetched by the current Code whenever it was
            ' never loaded or an insert is requested, and a row is then added for FillRs to fill.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(Code)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ret = vRs.InsertUpdateRecord(rsMain)
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            vRs = Nothing
        End Try
    End Function
#End Region
End Class
