' Loads one inward-cheque-return row through dReturnInwardChqTrn into a DataTable, exposes its
' columns as properties, and writes the properties back for insert or update. GetRecord fetches
' the table into rsMain and, when a row exists, FillProperties copies row 0 into the fields.
' InsertUpdateRecord reverses this with FillRs and hands the whole table to the data layer. rsMain
' is the state both paths share, so an update relies on an earlier GetRecord having left the row
' to change in row 0. Zero numbers and DBNull map onto each other in both directions.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bReturnInwardChqTrn
    Inherits BusinessCommon


    ''' <summary>
    ''' Module name passed with the method name to LANVOVEXError, so a wrapped exception says which
    ''' class and method failed.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bReturnInwardChqTrn"

    Private mvarAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarPages As Int16
    Private mvarStartNo As Int32
    Private mvarNoofBooks As Int32
    Private mvarRcdOperator As Int32
    ''' <summary>
    ''' Object rather than a date type so it can hold DBNull.Value, which FillRs copies into the row
    ''' unchanged.
    ''' </summary>
    Private mvarRcdEntryDate As Object
    Private mvarRcdSupervisor As Int32
    Private mvarRcdAuthoDate As Object
    Private mvarRcdAuthorised As Int16
    Private mvarStatus As Int16
    Private mvarDespatch As Int16
    Private mvarDespatchAutho As Int16

    Private blnPass As Boolean
    Private blnReject As Boolean

    ''' <summary>
    ''' Table from the last GetRecord; FillProperties and FillRs both work only on its first row.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

#Region "Properties "
    Public Property TrnAuto() As Int32
        Get
            TrnAuto = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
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

    Public Property StartNo() As Int32
        Get
            StartNo = mvarStartNo
        End Get

        Set(ByVal Value As Int32)
            mvarStartNo = Value
        End Set
    End Property

    Public Property NoofBooks() As Int32
        Get
            NoofBooks = mvarNoofBooks
        End Get

        Set(ByVal Value As Int32)
            mvarNoofBooks = Value
        End Set
    End Property

    Public Property RcdOperator() As Int32
        Get
            RcdOperator = mvarRcdOperator
        End Get
        Set(ByVal Value As Int32)
            mvarRcdOperator = Value
        End Set
    End Property


    Public Property RcdEntryDate() As Object
        Get
            RcdEntryDate = mvarRcdEntryDate
        End Get

        Set(ByVal Value As Object)
            mvarRcdEntryDate = Value
        End Set
    End Property

    Public Property RcdSupervisor() As Int32
        Get
            RcdSupervisor = mvarRcdSupervisor
        End Get

        Set(ByVal Value As Int32)
            mvarRcdSupervisor = Value
        End Set
    End Property


    Public Property RcdAuthoDate() As Object
        Get
            RcdAuthoDate = mvarRcdAuthoDate
        End Get

        Set(ByVal Value As Object)
            mvarRcdAuthoDate = Value
        End Set
    End Property

    Public Property RcdAuthorised() As Int16
        Get
            RcdAuthorised = mvarRcdAuthorised
        End Get

        Set(ByVal Value As Int16)
            mvarRcdAuthorised = Value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get

        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property Despatch() As Int16
        Get
            Despatch = mvarDespatch
        End Get

        Set(ByVal Value As Int16)
            mvarDespatch = Value
        End Set
    End Property

    Public Property DespatchAutho() As Int16
        Get
            DespatchAutho = mvarDespatchAutho
        End Get

        Set(ByVal Value As Int16)
            mvarDespatchAutho = Value
        End Set
    End Property


#End Region

#Region "Methods"
    Private Sub FillProperties()

        Try

            ' Only called after GetRecord has seen at least one row, so Rows(0) exists. IIf
            ' returns Object, and with Option Strict Off each result is converted to the property
            ' type at run time. A column value outside the property's range, such as 40000 for the
            ' Short Pages, raises an error that the Catch wraps. A DBNull number becomes 0, while
            ' the two date columns keep DBNull.
            dr = rsMain.Rows(0)

            TrnAuto = IIf(IsDBNull(dr("Auto")) = True, 0, dr("Auto"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")) = True, 0, dr("BranchCode"))
            Pages = IIf(IsDBNull(dr("Pages")) = True, 0, dr("Pages"))
            StartNo = IIf(IsDBNull(dr("StartNo")) = True, 0, dr("StartNo"))
            NoofBooks = IIf(IsDBNull(dr("NoofBooks")) = True, 0, dr("NoofBooks"))
            RcdOperator = IIf(IsDBNull(dr("RcdOperator")) = True, 0, dr("RcdOperator"))
            RcdEntryDate = IIf(IsDBNull(dr("RcdEntryDate")) = True, System.DBNull.Value, dr("RcdEntryDate"))
            RcdSupervisor = IIf(IsDBNull(dr("RcdSupervisor")) = True, 0, dr("RcdSupervisor"))
            RcdAuthoDate = IIf(IsDBNull(dr("RcdAuthoDate")) = True, System.DBNull.Value, dr("RcdAuthoDate"))
            RcdAuthorised = IIf(IsDBNull(dr("RcdAuthorised")) = True, 0, dr("RcdAuthorised"))
            Status = IIf(IsDBNull(dr("Status")) = True, 0, dr("Status"))
            Despatch = IIf(IsDBNull(dr("Despatch")) = True, 0, dr("Despatch"))
            DespatchAutho = IIf(IsDBNull(dr("DespatchAutho")) = True, 0, dr("DespatchAutho"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    Private Sub FillRs()
        Try

            dr = rsMain.Rows(0)

            ' Inverse of FillProperties: each zero is stored as DBNull, so a real value of 0
            ' cannot be saved. For example, Status = 0 writes DBNull, which reads back as 0. The
            ' dates go through as they are.
            dr("Auto") = IIf(mvarAuto = 0, System.DBNull.Value, mvarAuto)
            dr("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr("Pages") = IIf(Pages = 0, System.DBNull.Value, Pages)
            dr("StartNo") = IIf(StartNo = 0, System.DBNull.Value, StartNo)
            dr("NoofBooks") = IIf(NoofBooks = 0, System.DBNull.Value, NoofBooks)
            dr("RcdOperator") = IIf(RcdOperator = 0, System.DBNull.Value, RcdOperator)
            dr("RcdEntryDate") = RcdEntryDate
            dr("RcdSupervisor") = IIf(RcdSupervisor = 0, System.DBNull.Value, RcdSupervisor)
            dr("RcdAuthoDate") = RcdAuthoDate
            dr("RcdAuthorised") = IIf(RcdAuthorised = 0, System.DBNull.Value, RcdAuthorised)
            dr("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            dr("Despatch") = IIf(Despatch = 0, System.DBNull.Value, Despatch)
            dr("DespatchAutho") = IIf(DespatchAutho = 0, System.DBNull.Value, DespatchAutho)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub


    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row for lgAuto. Otherwise it
    ''' falls through to the default False and leaves the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Int32) As Boolean

        Dim dReturnInward As dReturnInwardChqTrn

        Try

            dReturnInward = New dReturnInwardChqTrn()
            rsMain = dReturnInward.GetRecord(lgAuto, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim Retval As Boolean
        Dim dReturnInward As dReturnInwardChqTrn

        Try

            dReturnInward = New dReturnInwardChqTrn

            ' In insert mode, or when there is no table yet, it fetches with key 0 so rsMain has
            ' the columns to build a row from. Properties set by the caller survive only if that
            ' fetch finds no row, since a found row is copied over them by FillProperties.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                Call GetRecord(0)
            End If

            ' FillRs always writes into Rows(0), so on insert the added row receives the values
            ' when it is the table's only row.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            Call FillRs()

            Retval = dReturnInward.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save so the properties show any values the data layer wrote
            ' back into the table.
            FillProperties()

            dReturnInward = Nothing
            If Retval = True Then
            End If

            Return Retval

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

#End Region


End Class
