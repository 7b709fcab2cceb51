' Exposes touch-screen inquiry lookups over dTouchScreen. Three pass-through methods return
' DataTables for a customer's account list or a fixed-deposit rate pattern. GetTScrBalInq instead
' fills instance fields that the TScr properties expose. A caller must run GetTScrBalInq for an
' account before reading those properties, since they return whatever the last call or setter
' stored.
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Business wrapper over dTouchScreen for touch-screen inquiries. Each call makes a new data
''' object, and errors are rethrown through LANVOVEXError with the method and module names.
''' </summary>
Public Class bTouchScreen
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTouchScreen"

    Private strError As String
    Private strJointName As String
    Private strGuardian As String
    Private strSignatouries As String
    Private strRemark As String
    Private strAcDetail As String
    Private strLimitDetail As String

    Public Property strErr() As String
        Get
            Return strError
        End Get
        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property
    ''' <summary>
    ''' TScrJointName, TScrGuardian, TScrSignatouries and TScrRemark hold the other-detail values
    ''' copied in by GetTScrBalInq, and are blank after an inquiry whose other-detail lookup did not
    ''' return True.
    ''' </summary>
    Public Property TScrJointName() As String
        Get
            Return strJointName
        End Get
        Set(ByVal Value As String)
            strJointName = Value
        End Set
    End Property

    Public Property TScrGuardian() As String
        Get
            Return strGuardian
        End Get
        Set(ByVal Value As String)
            strGuardian = Value
        End Set
    End Property

    Public Property TScrSignatouries() As String
        Get
            Return strSignatouries
        End Get
        Set(ByVal Value As String)
            strSignatouries = Value
        End Set
    End Property

    Public Property TScrRemark() As String
        Get
            Return strRemark
        End Get
        Set(ByVal Value As String)
            strRemark = Value
        End Set
    End Property


    ''' <summary>
    ''' TScrAcDetail and TScrLimitDetail hold the strings from the two detail lookups made by
    ''' GetTScrBalInq for the last account number passed to it.
    ''' </summary>
    Public Property TScrAcDetail() As String
        Get
            Return strAcDetail
        End Get
        Set(ByVal Value As String)
            strAcDetail = Value
        End Set
    End Property

    Public Property TScrLimitDetail() As String
        Get
            Return strLimitDetail
        End Get
        Set(ByVal Value As String)
            strLimitDetail = Value
        End Set
    End Property


    '=== Method to Get Account List on the basis of CustNo ================================================
    Public Function GetTScrAcLstGrid(ByVal lngCustNo As Integer) As DataTable
        Dim d As dTouchScreen
        Try
            d = New dTouchScreen
            Return d.GetTScrAcLstGrid(lngCustNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTScrAcLstGrid", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills all six inquiry fields for one account from a single dTouchScreen instance; on success
    ''' it returns True, and failures surface as exceptions rethrown through LANVOVEXError rather
    ''' than as a False result.
    ''' </summary>
    Public Function GetTScrBalInq(ByVal dblAcNo As Double) As Boolean
        Dim d As dTouchScreen
        Try
            GetTScrBalInq = False

            d = New dTouchScreen

            strAcDetail = d.GetTScrAcDetail(dblAcNo)
            strLimitDetail = d.GetTScrLimitDetail(dblAcNo)

            ' The four other-detail fields are cleared here so that values from an earlier account
            ' on the same instance are not shown for one without other details; they are copied
            ' from the data object's properties only after GetTScrOtherDetail returns True.
            If d.GetTScrOtherDetail(dblAcNo) <> True Then
                strJointName = ""
                strGuardian = ""
                strSignatouries = ""
                strRemark = ""
            Else
                strJointName = d.TScrJointName
                strGuardian = d.TScrGuardian
                strSignatouries = d.TScrSignatouries
                strRemark = d.TScrRemark
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTScrBalInq", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the rate pattern rows for the given pattern and branch, while FDRatePatternNew
    ''' selects by working date instead of branch.
    ''' </summary>
    Public Function FDRatePattern(ByVal intRatePattern As Short, ByVal pBranchId As Integer) As DataTable
        Dim d As dTouchScreen
        Try
            d = New dTouchScreen
            Return d.FDRatePattern(intRatePattern, pBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDRatePattern", g_modName)
        Finally
            d = Nothing
        End Try
    End Function
    Public Function FDRatePatternNew(ByVal intRatePattern As Short, ByVal pWorkingdate As Date) As DataTable
        Try
            Dim d As New dTouchScreen
            Return d.FDRatePatternNew(intRatePattern, pWorkingdate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDRatePatternNew", g_modName)
        End Try
    End Function
End Class
