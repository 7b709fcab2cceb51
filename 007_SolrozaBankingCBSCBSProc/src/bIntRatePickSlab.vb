Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Holds one amount slab row and wraps the data-layer slab lookups: by category, by full key,
''' by basic key, and by loan amount with a date.
''' </summary>
Public Class bIntRatePickSlab : Inherits BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntRatePickSlab"
    Private mvarOrgCode As Integer
    Private mvarSecurityCode As Integer 'local copy
    Private mvarPurposeCode As Integer
    Private mvarPrioritySectorCode As Integer
    Private mvarCategoryCode As Integer
    Private mvarPKSlab As String
    Private mvarFKCategory As String
    Private rsMain As DataTable
    Private dr As DataRow
    Public Property OrgCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.OrgCode
            OrgCode = mvarOrgCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OrgCode = 5
            mvarOrgCode = Value
        End Set
    End Property
    Public Property SecurityCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SecurityCode
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SecurityCode = 5
            mvarSecurityCode = Value
        End Set
    End Property
    Public Property PurposeCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.PurposeCode
            PurposeCode = mvarPurposeCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PurposeCode = 5
            mvarPurposeCode = Value
        End Set
    End Property
    Public Property PrioritySectorCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.PrioritySectorCode
            PrioritySectorCode = mvarPrioritySectorCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PrioritySectorCode = 5
            mvarPrioritySectorCode = Value
        End Set
    End Property
    Public Property CategoryCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CategoryCode
            CategoryCode = mvarCategoryCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CategoryCode = 5
            mvarCategoryCode = Value
        End Set
    End Property
    Public Property PKSlab() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.PKSlab
            PKSlab = mvarPKSlab
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PKSlab = 5
            mvarPKSlab = Value
        End Set
    End Property
    Public Property FKCategory() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FKCategory
            FKCategory = mvarFKCategory
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FKCategory = 5
            mvarFKCategory = Value
        End Set
    End Property
    Private Sub FillProperties()
        Try
            ' DBNull is read as 0 for the integer codes and as "" for the two keys. FillRs
            ' maps 0 and "" back to DBNull, so a code of 0 cannot be stored and reads back the
            ' same as a missing one.
            OrgCode = IIf(IsDBNull(rsMain.Rows(0)("OrgCode")) = True, 0, rsMain.Rows(0)("OrgCode"))
            SecurityCode = IIf(IsDBNull(rsMain.Rows(0)("SecurityCode")) = True, 0, rsMain.Rows(0)("SecurityCode"))
            PurposeCode = IIf(IsDBNull(rsMain.Rows(0)("PurposeCode")) = True, 0, rsMain.Rows(0)("PurposeCode"))
            PrioritySectorCode = IIf(IsDBNull(rsMain.Rows(0)("PrioritySectorCode")) = True, 0, rsMain.Rows(0)("PrioritySectorCode"))
            CategoryCode = IIf(IsDBNull(rsMain.Rows(0)("CategoryCode")) = True, 0, rsMain.Rows(0)("CategoryCode"))
            PKSlab = IIf(IsDBNull(rsMain.Rows(0)("PKSlab")) = True, "", rsMain.Rows(0)("PKSlab"))
            FKCategory = IIf(IsDBNull(rsMain.Rows(0)("FKCategory")) = True, "", rsMain.Rows(0)("FKCategory"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' Zero codes and empty keys are written as DBNull.
            dr("OrgCode") = IIf(OrgCode = 0, DBNull.Value, OrgCode)
            dr("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
            dr("PurposeCode") = IIf(PurposeCode = 0, DBNull.Value, PurposeCode)
            dr("PrioritySectorCode") = IIf(PrioritySectorCode = 0, DBNull.Value, PrioritySectorCode)
            dr("CategoryCode") = IIf(CategoryCode = 0, DBNull.Value, CategoryCode)
            dr("PKSlab") = IIf(PKSlab = "", DBNull.Value, PKSlab)
            dr("FKCategory") = IIf(FKCategory = "", DBNull.Value, FKCategory)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' When no row is found, the function reaches End Function without a Return, so it yields
    ''' Boolean's default, False. The properties are then left unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As String) As Boolean
        Dim objData As CBSData.dIntRatePickSlab
        Try
            objData = New CBSData.dIntRatePickSlab
            rsMain = objData.GetRecord(PrimKey)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                objData = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim blnSucceed As Boolean
        Dim objData As CBSData.dIntRatePickSlab
        Try
            objData = New CBSData.dIntRatePickSlab
            ' The table is read directly from the data layer, so properties set before this
            ' call are kept. A new row is added only when the lookup returned no rows, and
            ' FillRs then writes the properties into Rows(0).
            If rsMain Is Nothing Then
                rsMain = objData.GetRecord(PKSlab)
                If rsMain.Rows.Count = 0 Then
                    dr = rsMain.NewRow
                    rsMain.Rows.Add(dr)
                End If
            End If
            FillRs()
            blnSucceed = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            If blnSucceed Then
            End If
            Return blnSucceed
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The three key lookups differ only in the SearchBasisEnum value passed to GetSlabForCode.
    ''' Each returns the data-layer table as is, including an empty or Nothing result.
    ''' </summary>
    Public Function GetSlabForCategory(ByVal pCatCode As String) As DataTable
        Dim objData As CBSData.dIntRatePickSlab, rsReturn As DataTable
        Try
            objData = New CBSData.dIntRatePickSlab
            rsReturn = objData.GetSlabForCode(pCatCode, EnumClass.SearchBasisEnum.FETCH_BY_COMMONCODE)
            Return rsReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabForCategory", g_modName)
        Finally
            objData = Nothing
            ' Clearing rsReturn in Finally does not affect the caller, because Return has
            ' already taken the reference.
            rsReturn = Nothing
        End Try
    End Function
    Public Function GetSlabByFullKey(ByVal pFullKey As String) As DataTable
        Dim objData As CBSData.dIntRatePickSlab, rsReturn As DataTable
        Try
            objData = New CBSData.dIntRatePickSlab
            rsReturn = objData.GetSlabForCode(pFullKey, EnumClass.SearchBasisEnum.FETCH_BY_FULLKEY)
            Return rsReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabByFullKey", g_modName)
        Finally
            objData = Nothing
            rsReturn = Nothing
        End Try
    End Function
    Public Function GetSlabByBasicKey(ByVal pBasicKey As String) As DataTable
        Dim objData As CBSData.dIntRatePickSlab, rsReturn As DataTable
        Try
            objData = New CBSData.dIntRatePickSlab
            rsReturn = objData.GetSlabForCode(pBasicKey, EnumClass.SearchBasisEnum.FETCH_BY_BASICKEY)
            Return rsReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabByBasicKey", g_modName)
        Finally
            objData = Nothing
            rsReturn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Amount and date are passed on unconverted. pForDate is Object, so the caller decides its
    ''' type.
    ''' </summary>
    Public Function GetSlabForAcMaster(ByVal pKeyCode As String, ByVal pCurLoanAmt As Decimal, ByVal pForDate As Object) As DataTable
        Dim objData As CBSData.dIntRatePickSlab, rsReturn As DataTable
        Try
            objData = New CBSData.dIntRatePickSlab
            rsReturn = objData.GetSlabForAcMaster(pKeyCode, pCurLoanAmt, pForDate)
            Return rsReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabForAcMaster", g_modName)
        Finally
            objData = Nothing
            rsReturn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves all rows of pRS in one call. rsView is read with key "-1" and passed together with
    ''' pRS to CopyUIRsToDBRs before the save. pRS is what gets saved, not rsView.
    ''' </summary>
    Public Function InsertByRs(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum, _
                        ByRef pRS As DataTable) As Boolean
        Dim objData As CBSData.dIntRatePickSlab, rsView As DataTable
        Try
            objData = New CBSData.dIntRatePickSlab
            rsView = objData.GetRecord("-1")
            CopyUIRsToDBRs(pRS, rsView)
            InsertByRs = objData.InsertUpdateRecord(pRS)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertByRs", g_modName)
        Finally
            objData = Nothing
            ' Clearing the locals in Finally has no effect on the Boolean already assigned to
            ' InsertByRs.
            rsView = Nothing
        End Try
    End Function
End Class
