' Loads, edits and saves one subsidy scheme record by copying values between the properties and
' the first row of the DataTable held in rsMain, with dSubsidyScheme doing all data access.
' GetRecord fills rsMain and then loads the properties through FillProperties. InsertUpdateRecord
' writes the properties back into that row with FillRs, hands the table to the data layer and
' reloads the properties from it. FillRs and FillProperties both work on Rows(0) of the shared
' rsMain, so an update needs a successful GetRecord first, while an insert fetches its own table.
' The list and lookup functions return tables straight from dSubsidyScheme and keep no state here.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Holds one subsidy scheme. The properties mirror the first row of rsMain, and every method passes
''' errors through LANVOVEXError with its own name and this module name.
''' </summary>
Public Class bSubsidyScheme
    Inherits BusinessCommon

    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bSubsidyScheme"

    ''' <summary>
    ''' Backing fields for the public properties; FillProperties loads them from rsMain and FillRs
    ''' writes them back into it.
    ''' </summary>
    Private mvarCode As Integer                                'local copy
    Private mvarSchemeName As String                           'local copy
    Private mvarNature As String                               'local copy
    Private mvarPercentage As Double                           'local copy
    Private mvarMaxAmount As Double                            'local copy
    Private mvarStartDate As Date                              'local copy
    Private mvarEndDate As Date                           'local copy
    Private mvarGLReceivable As Double                         'local copy
    Private mvarGLContra As Double                             'local copy
    Private mvarGLSuspense As Double
    Private mvarRefAcType As Integer                            'local copy
    Private mvarFDIntRate As Double                              'local copy
    Private mvarRatePattern As Integer                           'local copy
    Private mvarACType As String
    ''' <summary>
    ''' Table from the most recent GetRecord, or the one InsertUpdateRecord loads for an insert;
    ''' FillProperties and FillRs read and write only its first row.
    ''' </summary>
    Private rsMain As DataTable

    Public Sub New()
        MyBase.New()
    End Sub
    Public Property Code() As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property
    Public Property SchemeName() As String
        Get
            Return mvarSchemeName
        End Get
        Set(ByVal value As String)
            mvarSchemeName = value
        End Set
    End Property
    Public Property Nature() As String
        Get
            Return mvarNature
        End Get
        Set(ByVal value As String)
            mvarNature = value
        End Set
    End Property
    Public Property Percentage() As Double
        Get
            Return mvarPercentage
        End Get
        Set(ByVal value As Double)
            mvarPercentage = value
        End Set
    End Property
    Public Property MaxAmount() As Double
        Get
            Return mvarMaxAmount
        End Get
        Set(ByVal value As Double)
            mvarMaxAmount = value
        End Set
    End Property
    Public Property StartDate() As Date
        Get
            Return mvarStartDate
        End Get
        Set(ByVal value As Date)
            mvarStartDate = value
        End Set
    End Property
    Public Property EndDate() As Date
        Get
            Return mvarEndDate
        End Get
        Set(ByVal value As Date)
            mvarEndDate = value
        End Set
    End Property
    Public Property GLReceivable() As Double
        Get
            Return mvarGLReceivable
        End Get
        Set(ByVal value As Double)
            mvarGLReceivable = value
        End Set
    End Property
    Public Property GLContra() As Double
        Get
            Return mvarGLContra
        End Get
        Set(ByVal value As Double)
            mvarGLContra = value
        End Set
    End Property
    Public Property GLSuspense() As Double
        Get
            Return mvarGLSuspense
        End Get
        Set(ByVal value As Double)
            mvarGLSuspense = value
        End Set
    End Property
    Public Property RefAcType() As Integer
        Get
            Return mvarRefAcType
        End Get
        Set(ByVal value As Integer)
            mvarRefAcType = value
        End Set
    End Property
    Public Property FDIntRate() As Double
        Get
            Return mvarFDIntRate
        End Get
        Set(ByVal value As Double)
            mvarFDIntRate = value
        End Set
    End Property
    Public Property RatePattern() As Integer
        Get
            Return mvarRatePattern
        End Get
        Set(ByVal value As Integer)
            mvarRatePattern = value
        End Set
    End Property
    Public Property AccountType() As String
        Get
            Return mvarACType
        End Get
        Set(ByVal value As String)
            mvarACType = value
        End Set
    End Property
    Public Function GetList() As DataTable
        Dim objSubsidyScheme As dSubsidyScheme
        ' The Finally block clears dt only after Return has already taken the table reference, so
        ' the caller still receives the table.
        Dim dt As New DataTable
        Try
            objSubsidyScheme = New dSubsidyScheme
            dt = objSubsidyScheme.GetList
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            objSubsidyScheme = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces rsMain with the table dSubsidyScheme returns for code pAuto and returns True only
    ''' when that table has at least one row, in which case the properties are reloaded from
    ''' Rows(0). On False the properties keep their previous values, but rsMain has already been
    ''' replaced, so a following update has no row to write into and FillRs fails.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objSubsidyScheme As dSubsidyScheme

        Try
            objSubsidyScheme = New dSubsidyScheme

            rsMain = objSubsidyScheme.GetRecord(pAuto)

            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objSubsidyScheme = Nothing
        End Try
    End Function
    ''' <summary>
    ''' For an update, FillRs writes the current properties into the row loaded by the last
    ''' GetRecord, so that call must come first; the Boolean result is whatever
    ''' dSubsidyScheme.InsertUpdateRecord returns. After saving, FillProperties reads Rows(0) again
    ''' so the properties match the table as the data layer left it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objSubsidyScheme As New dSubsidyScheme

        Try
            objSubsidyScheme = New dSubsidyScheme

            If UpdateMode = DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            ' GetRecord(0) replaces rsMain with the table returned for code 0 and supplies the
            ' columns for NewRow. If it returns Nothing, NewRow fails and the error goes through
            ' LANVOVEXError. FillRs writes Rows(0), so the new row is the one saved only when that
            ' table starts empty.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                Dim drRows As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drRows)
            End If

            Call FillRs()
            InsertUpdateRecord = objSubsidyScheme.InsertUpdateRecord(rsMain)
            FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objSubsidyScheme = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Needs rsMain to hold at least one row, or Rows(0) throws and the error goes through
    ''' LANVOVEXError. Each null column becomes 0, an empty string or Date.MinValue, and the Object
    ''' values are converted late-bound to the property types.
    ''' </summary>
    Private Sub FillProperties()
        Dim dr As DataRow
        ' This local shadows the field of the same name and is pointed at it on the next line.
        Dim rsMain As DataTable
        Try
            rsMain = Me.rsMain
            dr = rsMain.Rows(0)

            ' IIf evaluates both branches, so dr(column) is read even when it is null; only the
            ' chosen value is assigned. For example, a null MaxAmount yields MaxAmount = 0, which
            ' FillRs later writes back as 0 rather than as null.
            Me.Code = IIf(IsDBNull(dr("code")), 0, dr("code"))
            Me.SchemeName = IIf(IsDBNull(dr("SchemeName")), "", dr("SchemeName"))
            Me.Nature = IIf(IsDBNull(dr("Nature")), "", dr("Nature"))
            Me.Percentage = IIf(IsDBNull(dr("Percentage")), 0, dr("Percentage"))
            Me.MaxAmount = IIf(IsDBNull(dr("MaxAmount")), 0, dr("MaxAmount"))
            Me.StartDate = IIf(IsDBNull(dr("startDate")), Date.MinValue, dr("startDate"))
            Me.EndDate = IIf(IsDBNull(dr("EndDate")), Date.MinValue, dr("EndDate"))
            Me.GLReceivable = IIf(IsDBNull(dr("GLReceivable")), 0, dr("GLReceivable"))
            Me.GLContra = IIf(IsDBNull(dr("GLContra")), 0, dr("GLContra"))
            Me.GLSuspense = IIf(IsDBNull(dr("GLSuspense")), 0, dr("GLSuspense"))
            Me.RefAcType = IIf(IsDBNull(dr("RefAcType")), 0, dr("RefAcType"))
            Me.FDIntRate = IIf(IsDBNull(dr("FDIntRate")), 0, dr("FDIntRate"))
            Me.RatePattern = IIf(IsDBNull(dr("RatePattern")), 0, dr("RatePattern"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Copies every mapped property into Rows(0) of rsMain, so the row must already exist; with an
    ''' empty or missing table the indexer throws and the error is wrapped. Zero or empty values are
    ''' written as 0 or an empty string, never as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Dim rs As DataTable
        Try
            rs = Me.rsMain
            With rs.Rows(0)
                .Item("code") = IIf(Code = 0, 0, Code)
                .Item("SchemeName") = IIf(SchemeName = "", "", SchemeName)
                .Item("Nature") = IIf(Nature = "", "", Nature)
                .Item("Percentage") = IIf(Percentage = 0, 0, Percentage)
                .Item("MaxAmount") = IIf(MaxAmount = 0, 0, MaxAmount)
                ' Dates are written unchanged, so a scheme that was read with a null date is saved
                ' back with Date.MinValue.
                .Item("StartDate") = StartDate
                .Item("EndDate") = EndDate
                .Item("GLReceivable") = IIf(GLReceivable = 0, 0, GLReceivable)
                .Item("GLContra") = IIf(GLContra = 0, 0, GLContra)
                .Item("GLSuspense") = IIf(GLSuspense = 0, 0, GLSuspense)
                .Item("RefAcType") = IIf(RefAcType = 0, 0, RefAcType)
                .Item("FDIntRate") = IIf(FDIntRate = 0, 0, FDIntRate)
                .Item("RatePattern") = IIf(RatePattern = 0, 0, RatePattern)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns the number produced by dSubsidyScheme.GetAutoNo; the value is not stored in Code
    ''' here.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim objSubsidyScheme As New dSubsidyScheme
        Try
            AutoNo = objSubsidyScheme.GetAutoNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            objSubsidyScheme = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetList: the table comes from the data layer unchanged, and clearing dt in
    ''' Finally does not affect the reference already returned.
    ''' </summary>
    Public Function GetACType() As DataTable
        Dim objSubsidyScheme As dSubsidyScheme
        Dim dt As New DataTable
        Try
            objSubsidyScheme = New dSubsidyScheme
            dt = objSubsidyScheme.GetACType
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetACType", gModuleName)
        Finally
            dt = Nothing
            objSubsidyScheme = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the data layer's table through unchanged, as GetList does.
    ''' </summary>
    Public Function GetTDRate() As DataTable
        Dim objSubsidyScheme As dSubsidyScheme
        Dim dt As New DataTable
        Try
            objSubsidyScheme = New dSubsidyScheme
            dt = objSubsidyScheme.GetTDRate
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDRate", gModuleName)
        Finally
            dt = Nothing
            objSubsidyScheme = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes pAccountNumber straight to dSubsidyScheme.GetOnlyAccName and returns its string.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal pAccountNumber As Double) As String
        Dim objSubsidyScheme As New dSubsidyScheme
        Try
            GetOnlyAccName = objSubsidyScheme.GetOnlyAccName(pAccountNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", gModuleName)
        Finally
            objSubsidyScheme = Nothing
        End Try
    End Function

End Class
