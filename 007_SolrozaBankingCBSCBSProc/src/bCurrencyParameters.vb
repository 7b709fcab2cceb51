' Reads and writes one currency parameter record through dCurrencyParameters, mirroring row 0 of
' the working table rsMain in Code and SICreateChgPLAcNo. GetRecord loads the table.
' InsertUpdateRecord writes the properties back into row 0 and saves the table. Two further
' methods pass lookups for OTT details and for cross-currency voucher rates straight to the data
' layer.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bCurrencyParameters : Inherits BusinessCommon

#Const DebugMode = 1
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCurrencyParameters"

#Region "Enums"

#End Region

#Region "Variable Declarations"

#Region "Property Variables"

    Private mvarCode As String
    Private mvarSICreateChgPLAcNo As Long

#End Region

#Region "Other Variables"

    ''' <summary>
    ''' Working table from the last GetRecord or prepared by an insert; only its first row is read
    ''' or written.
    ''' </summary>
    Private rsMain As DataTable

#End Region

#End Region

#Region "Public Properties"

    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As String)
            mvarCode = value
        End Set
    End Property

    Public Property SICreateChgPLAcNo() As Long
        Get
            SICreateChgPLAcNo = mvarSICreateChgPLAcNo
        End Get
        Set(ByVal value As Long)
            mvarSICreateChgPLAcNo = value
        End Set
    End Property

#End Region

#Region "Private Methods"

    '///-------------------------------------------------------------------------------------------------
    '/// <summary>   Fill the old style propery variables with the new DataRow values. </summary>
    '///-------------------------------------------------------------------------------------------------

    Private Sub FillProperties()
        ' Copies row 0 into the properties, turning a null Code into "" and a null
        ' SICreateChgPLAcNo into 0. An empty table leaves the properties unchanged, but rsMain
        ' must not be Nothing.
        Dim rw As DataRow

        Try

            If rsMain.Rows.Count > 0 Then
                rw = rsMain.Rows(0)   'Obtain the first row from rsMain
                Code = IIf(IsDBNull(rw("Code")) = True, "", rw("Code"))
                SICreateChgPLAcNo = IIf(IsDBNull(rw("SICreateChgPLAcNo")) = True, 0, rw("SICreateChgPLAcNo"))
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        Finally
            rw = Nothing

        End Try
    End Sub

    '///-------------------------------------------------------------------------------------------------
    '/// <summary>   Fill the DataRow with the property variable's values. </summary>
    '///-------------------------------------------------------------------------------------------------

    Private Sub FillRs()
        ' Writes the properties into row 0, storing "" and 0 as null; nothing is written when the
        ' table has no rows.
        Dim rw As DataRow

        Try
            If rsMain.Rows.Count > 0 Then
                rw = rsMain.Rows(0)  'Obtain the first row from rsMain
                rw("Code") = IIf(Code = "", DBNull.Value, Code)
                rw("SICreateChgPLAcNo") = IIf(SICreateChgPLAcNo = 0, DBNull.Value, SICreateChgPLAcNo)

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        Finally
            rw = Nothing
        End Try
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for pCode; a False result leaves the properties
    ''' as they were. A Nothing result fails on Rows and is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String) As Boolean
        Dim DAL As dCurrencyParameters
        Try
            '///Call the DAL function to retrieve the requested record
            DAL = New dCurrencyParameters
            rsMain = DAL.GetRecord(pCode)

            GetRecord = False

            '///See if the record exists
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            DAL = Nothing

        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim Existing As Boolean
        Dim rw As DataRow
        Dim DAL As dCurrencyParameters
        Try
            '///Call the DAL function to save the record
            DAL = New dCurrencyParameters

            ' When no table is loaded or an insert is asked for, GetRecord("") reloads rsMain from
            ' the data layer and a new row is appended. FillRs then fills row 0, which is that new
            ' row only when the lookup returned no rows.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Existing = GetRecord("")
                rw = rsMain.NewRow()
                rsMain.Rows.Add(rw)
            End If

            '///Populate the DataSet with the Property variable values to save the record
            FillRs()
            ' The value from GetRecord is overwritten here, so the method returns the data layer's
            ' save result.
            Existing = DAL.InsertUpdateRecord(rsMain)
            DAL = Nothing
            Return Existing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            DAL = Nothing

        End Try
    End Function

    Public Function GetCurrencyDetailsForOTT(ByVal pDrAcNo As Long, ByVal pCurrencyCode As String) As DataTable
        Dim DAL As dCurrencyParameters
        Try
            DAL = New dCurrencyParameters
            GetCurrencyDetailsForOTT = DAL.GetCurrencyDetailsForOTT(pDrAcNo, pCurrencyCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyDetailsForOTT", gModuleName)
        Finally
            DAL = Nothing
        End Try
    End Function

    Public Function GetDataForCrossCurrencyVouchers(ByVal pDrAcNo As Long, ByVal pCrAcNo As Long, ByVal pType As Integer, ByRef pBuyingRate As Double, ByRef pSellingRate As Double) As Boolean
        Dim DAL As dCurrencyParameters
        Try
            DAL = New dCurrencyParameters
            ' pBuyingRate and pSellingRate are passed ByRef through to the data layer, so rates it
            ' sets reach the caller; the Boolean returned is the data layer's result.
            GetDataForCrossCurrencyVouchers = DAL.GetDataForCrossCurrencyVouchers(pDrAcNo, pCrAcNo, pType, pBuyingRate, pSellingRate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForCrossCurrencyVouchers", gModuleName)

        Finally
            DAL = Nothing
        End Try
    End Function

#End Region

End Class
