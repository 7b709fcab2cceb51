' Loads and saves one cheque-book indent parameter record through the dChequeBookIndentPara data
' object. The record is identified by branch grade, pages, cheque type, stationery type, scheme
' alpha and series. GetRecord fetches a table into rsMain and copies its first row into the
' property fields. Callers then change properties and call InsertUpdateRecord, which copies the
' fields back into that row with FillRs, saves it, and reloads the fields with FillProperties. An
' Update therefore needs an earlier GetRecord that found a row on the same instance. Failures are
' rethrown through LANVOVEXError with the method name and gModuleName.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bChequeBookIndentPara
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookIndentPara"

    Public ErrorStr As String

#Region "Property Variables"
    Private mvarBranchGrade As Short
    Private mvarPages As Short
    Private mvarChequeType As Short
    Private mvarMinStock As Integer
    Private mvarIndentSize As Integer
    Private mvarStationaryType As Short
    Private mvarSchemeAlpha As String
    Private mvarSeries As String
#End Region

#Region "Properties"
    Public Property BranchGrade() As Short
        Get
            BranchGrade = mvarBranchGrade
        End Get
        Set(ByVal Value As Short)
            mvarBranchGrade = Value
        End Set
    End Property

    Public Property StationaryType() As Short
        Get
            StationaryType = mvarStationaryType
        End Get
        Set(ByVal Value As Short)
            mvarStationaryType = Value
        End Set
    End Property

    Public Property SchemeAlpha() As String
        Get
            SchemeAlpha = mvarSchemeAlpha
        End Get
        Set(ByVal Value As String)
            mvarSchemeAlpha = Value
        End Set
    End Property

    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property

    Public Property ChequeType() As Short
        Get
            ChequeType = mvarChequeType
        End Get
        Set(ByVal Value As Short)
            mvarChequeType = Value
        End Set
    End Property

    Public Property MinStock() As Integer
        Get
            MinStock = mvarMinStock
        End Get
        Set(ByVal Value As Integer)
            mvarMinStock = Value
        End Set
    End Property

    Public Property IndentSize() As Integer
        Get
            IndentSize = mvarIndentSize
        End Get
        Set(ByVal Value As Integer)
            mvarIndentSize = Value
        End Set
    End Property
#End Region

#Region "Data Control"
    ''' <summary>
    ''' Working table from the last GetRecord, or built for an insert; only Rows(0) is read or
    ''' written, and the property fields are copied to and from it by FillRs and FillProperties.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' BranchGrade, Pages and ChequeType are read without a DBNull check, so a null in any of
    ''' them throws and is rethrown through LANVOVEXError. Other numeric nulls become 0 and text
    ''' nulls become "".
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain

                mvarBranchGrade = .Rows(0)("BranchGrade")
                mvarPages = .Rows(0)("Pages")
                mvarChequeType = .Rows(0)("ChequeType")
                mvarMinStock = IIf(IsDBNull(.Rows(0)("MinStock")), Nothing, .Rows(0)("MinStock"))
                mvarIndentSize = IIf(IsDBNull(.Rows(0)("IndentSize")), Nothing, .Rows(0)("IndentSize"))
                mvarStationaryType = IIf(IsDBNull(.Rows(0)("StationaryType")), Nothing, .Rows(0)("StationaryType"))
                mvarSchemeAlpha = IIf(IsDBNull(.Rows(0)("schemeAlpha")), "", .Rows(0)("schemeAlpha"))
                mvarSeries = IIf(IsDBNull(.Rows(0)("Series")), "", .Rows(0)("Series"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the fields into Rows(0), which must already exist. MinStock and IndentSize of 0 are
    ''' stored as DBNull, since an Integer equals Nothing only at 0; FillProperties reads that
    ''' DBNull back as 0. BranchGrade, Pages, ChequeType and StationaryType are written unchanged,
    ''' so 0 stays 0. Text passes through String.Concat with "" so Nothing becomes "" rather than
    ''' DBNull, then is trimmed, so " A1 " is saved as "A1".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchGrade") = mvarBranchGrade
                .Rows(0)("Pages") = mvarPages
                .Rows(0)("ChequeType") = mvarChequeType
                .Rows(0)("MinStock") = IIf(mvarMinStock = Nothing, DBNull.Value, mvarMinStock)
                .Rows(0)("IndentSize") = IIf(mvarIndentSize = Nothing, DBNull.Value, mvarIndentSize)
                .Rows(0)("StationaryType") = mvarStationaryType
                .Rows(0)("schemeAlpha") = String.Concat(mvarSchemeAlpha, "").Trim
                .Rows(0)("Series") = String.Concat(mvarSeries, "").Trim

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

#Region "DB Operations"
    ''' <summary>
    ''' Returns True only when at least one row comes back, and only the first row fills the
    ''' properties. On no match the properties keep their earlier values while rsMain becomes the
    ''' empty result, so an Update-mode InsertUpdateRecord needs a GetRecord that did find a row.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchGrade As Short, ByVal pPages As Integer, ByVal pChequeType As Short, ByVal pStationaryType As enChqStationaryType, ByVal pSchemeAlpha As String, ByVal pSeries As String) As Boolean
        Dim objData As dChequeBookIndentPara

        Try
            Dim blnReturnValue As Boolean = False

            objData = New dChequeBookIndentPara()
            rsMain = objData.GetRecord(pBranchGrade, pPages, pChequeType, pStationaryType, pSchemeAlpha, pSeries)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                blnReturnValue = True
            End If

            Return blnReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As dChequeBookIndentPara
        Dim blnReturnValue As Boolean

        Try
            objData = New dChequeBookIndentPara()
            ' Insert mode, or an instance that never loaded, rebuilds rsMain: GetRecord with
            ' placeholder keys swaps in the data layer's table so NewRow carries its columns, then
            ' a blank row is added to receive the property values.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable()
                GetRecord(Nothing, -1, -1, -1, "", "")
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            FillRs()

            blnReturnValue = objData.InsertUpdateRecord(rsMain)

            ' Reloads the fields from the saved row, so any value the data layer changed in rsMain
            ' during the save shows in the properties.
            FillProperties()

            Return blnReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Hands the data layer's branch-grade table straight to the caller without touching rsMain or
    ''' the properties.
    ''' </summary>
    Public Function GetBranchGrade() As DataTable
        Try
            Dim objData As dChequeBookIndentPara = New dChequeBookIndentPara()
            Return objData.GetBranchGrade

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchGrade", gModuleName)
        End Try
    End Function

#End Region

End Class
