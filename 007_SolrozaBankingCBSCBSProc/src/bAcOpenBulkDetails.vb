' Wraps the dAcOpenBulkDetails data layer as a business object that holds one record of a bulk
' account-opening batch in the shared table rsMain. GetRecord loads the record by its Auto key and
' FillProperties copies row 0 into the properties. InsertUpdateRecord does the reverse: FillRs
' copies the properties into row 0 and the whole table goes to the data layer. Update mode needs a
' record already loaded, either through GetRecord or through the Auto_Renamed key. GetRS and
' GetNextBatchId pass straight through to the data layer.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bAcOpenBulkDetails
    Inherits BusinessCommon


    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAcOpenBulkDetails"

    ''' <summary>
    ''' Key of the record: FillProperties fills it, FillRs never writes it back, and
    ''' InsertUpdateRecord uses it to load a record when none is held.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBatchID As Integer
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarCustomerNumber As Integer
    Private mvarCustomerName As String
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull.Value for an empty column, which FillRs writes
    ''' back unchanged.
    ''' </summary>
    Private mvarOpeningDate As Object
    Private mvarSaveStatus As String


    ''' <summary>
    ''' Table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; row 0 is always
    ''' the current record.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Dim lReturn As Integer = mvarAuto
            Return lReturn
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property BatchID() As Integer
        Get
            Dim lReturn As Integer = mvarBatchID
            Return lReturn
        End Get
        Set(ByVal value As Integer)
            mvarBatchID = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            Dim lReturn As Integer = mvarBranchCode
            Return lReturn
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            Dim lReturn As Double = mvarAcNo
            Return lReturn
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property
    Public Property CustomerNumber() As Integer
        Get
            Dim lReturn As Integer = mvarCustomerNumber
            Return lReturn
        End Get
        Set(ByVal value As Integer)
            mvarCustomerNumber = value
        End Set
    End Property
    Public Property CustomerName() As String
        Get
            Dim lReturn As String = mvarCustomerName
            Return lReturn
        End Get
        Set(ByVal value As String)
            mvarCustomerName = value
        End Set
    End Property
    Public Property OpeningDate() As Object
        Get
            Dim lReturn As Object = mvarOpeningDate
            Return lReturn
        End Get
        Set(ByVal value As Object)
            mvarOpeningDate = value
        End Set
    End Property
    Public Property SaveStatus() As String
        Get
            Dim lReturn As String = mvarSaveStatus
            Return lReturn
        End Get
        Set(ByVal value As String)
            mvarSaveStatus = value
        End Set
    End Property


#Region " MainMethod Functions "

    ''' <summary>
    ''' Reads only row 0, so the table needs at least one row; nulls become 0 for numbers, "" for
    ''' text and DBNull for the date, e.g. a null BatchId gives BatchID = 0.
    ''' </summary>
    Private Sub FillProperties()
        'This method assigns data on Recordset to a Property

        Dim rsTemp As DataTable

        rsTemp = rsMain

        Auto_Renamed = IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto"))
        BatchID = IIf(IsDBNull(rsTemp.Rows(0).Item("BatchId")), 0, rsTemp.Rows(0).Item("BatchId"))
        BranchCode = IIf(IsDBNull(rsTemp.Rows(0).Item("BranchCode")), 0, rsTemp.Rows(0).Item("BranchCode"))
        AcNo = IIf(IsDBNull(rsTemp.Rows(0).Item("AcNo")), 0, rsTemp.Rows(0).Item("AcNo"))
        CustomerNumber = IIf(IsDBNull(rsTemp.Rows(0).Item("CustomerNumber")), 0, rsTemp.Rows(0).Item("CustomerNumber"))
        CustomerName = IIf(IsDBNull(rsTemp.Rows(0).Item("CustomerName")), "", rsTemp.Rows(0).Item("CustomerName"))
        OpeningDate = IIf(IsDBNull(rsTemp.Rows(0).Item("OpeningDate")), DBNull.Value, rsTemp.Rows(0).Item("OpeningDate"))
        SaveStatus = IIf(IsDBNull(rsTemp.Rows(0).Item("SaveStatus")), "", rsTemp.Rows(0).Item("SaveStatus"))


        ' Drops only the local reference; rsMain still holds the table.
        rsTemp = Nothing

    End Sub


    ''' <summary>
    ''' Mirror of FillProperties: empty strings go back as DBNull, so CustomerName "" is stored as
    ''' null and reads back as "".
    ''' </summary>
    Private Sub FillRs()
        'This function assigns Property to a Recordset 
        Dim rsTemp As DataTable

        rsTemp = rsMain

        rsTemp.Rows(0).Item("BatchId") = BatchID
        rsTemp.Rows(0).Item("BranchCode") = BranchCode
        rsTemp.Rows(0).Item("AcNo") = AcNo
        rsTemp.Rows(0).Item("CustomerNumber") = CustomerNumber
        rsTemp.Rows(0).Item("CustomerName") = IIf(CustomerName = "", DBNull.Value, CustomerName)
        rsTemp.Rows(0).Item("OpeningDate") = OpeningDate
        rsTemp.Rows(0).Item("SaveStatus") = IIf(SaveStatus = "", DBNull.Value, SaveStatus)

        rsTemp = Nothing

    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back a table with rows; otherwise properties
    ''' stay as they were, but rsMain still takes whatever came back.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int16) As Boolean
        Dim lData As dAcOpenBulkDetails
        Dim lReturn As Boolean
        Try

            lData = New dAcOpenBulkDetails
            rsMain = lData.GetRecord(pAuto)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    lReturn = True
                End If
            End If

            lData = Nothing

            Return lReturn


        Catch ex As Exception
            ' Rethrows through LANVOVEXError with the method name and gModuleName, as every method
            ' here does.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function


    ''' <summary>
    ''' Returns the data layer's result; UpdateMode is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim lData As dAcOpenBulkDetails
        Dim lReturn As Boolean
        Try

            lData = New dAcOpenBulkDetails

            ' With no table held, loads the record keyed by Auto_Renamed so update mode has a row
            ' 0 to edit; GetRecord replaces the empty table created just before.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(Auto_Renamed)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' A blank row built from the table's columns goes first, so FillRs fills it and
                ' any loaded row moves to index 1.
                rsMain.Rows.InsertAt(rsMain.NewRow, 0)
            End If
            FillRs()
            lReturn = lData.InsertUpdateRecord(rsMain)
            lData = Nothing
            Return lReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lData = Nothing
        End Try
    End Function

    Public Function GetRS(ByVal pBranchCode As Int16, Optional ByVal Stdate As Object = Nothing, Optional ByVal EndDate As Object = Nothing) As DataTable
        Dim lData As dAcOpenBulkDetails
        Try
            lData = New dAcOpenBulkDetails
            ' Stdate and EndDate are forwarded as given, Nothing when omitted.
            GetRS = lData.GetRS(pBranchCode, Stdate, EndDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRS", gModuleName)
        Finally
            lData = Nothing
        End Try
    End Function

    Public Function GetNextBatchId() As Integer
        Dim lData As dAcOpenBulkDetails
        Try
            lData = New dAcOpenBulkDetails
            ' The number is only returned; BatchID is not set from it.
            GetNextBatchId = lData.GetNextBatchId()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        Finally
            lData = Nothing
        End Try
    End Function


#End Region
End Class
