' Holds one loan reference record and moves it between public properties and a DataTable supplied
' by the dLoanReference data object. GetRecord or GetRecordAcno puts the data layer's table in
' rsMain and copies its first row into the fields through FillProperties. InsertUpdateRecord does
' the reverse: FillRs writes the fields into row 0, the table goes to the data layer, and on
' success the fields are reloaded. ReverseLoanReferenceDetails replays history rows onto loaded
' records. Each public method rethrows any exception wrapped by LANVOVEXError with its own name
' and gModuleName.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bLoanReference
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so a wrapped error names this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanReference"
    ''' <summary>
    ''' Last table returned by the data layer; every property load and save goes through its row 0,
    ''' so it must hold at least one row before FillRs runs.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Set to the Trn0551 business message when a lookup finds no row; a later successful lookup
    ''' does not clear it.
    ''' </summary>
    Public ErrorStr As String
    Private WithEvents objData As New dLoanReference
    Private mvarAuto As Integer
    Private mvarAcNo As Double
    Private mvarRefName As String
    Private mvarBranchCode As Integer
    Private mvarAdd1 As String
    Private mvarAdd2 As String
    Private mvarAdd3 As String
    Private mvarCity As String
    Private mvarPin As String
    Private mvarPhone As String
    Private mvarFax As String
    Private mvarStatus As Integer

    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            Return mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property

    Public Property RefName() As String
        Get
            Return mvarRefName
        End Get
        Set(ByVal value As String)
            mvarRefName = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Add1() As String
        Get
            Return mvarAdd1
        End Get
        Set(ByVal value As String)
            mvarAdd1 = value
        End Set
    End Property

    Public Property Add2() As String
        Get
            Return mvarAdd2
        End Get
        Set(ByVal value As String)
            mvarAdd2 = value
        End Set
    End Property

    Public Property Add3() As String
        Get
            Return mvarAdd3
        End Get
        Set(ByVal value As String)
            mvarAdd3 = value
        End Set
    End Property

    Public Property City() As String
        Get
            Return mvarCity
        End Get
        Set(ByVal value As String)
            mvarCity = value
        End Set
    End Property

    Public Property Pin() As String
        Get
            Return mvarPin
        End Get
        Set(ByVal value As String)
            mvarPin = value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return mvarPhone
        End Get
        Set(ByVal value As String)
            mvarPhone = value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return mvarFax
        End Get
        Set(ByVal value As String)
            mvarFax = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the fields, mapping DBNull to 0 for numeric columns and "" for text
    ''' columns. When rsMain is Nothing the fields keep their earlier values; Rows(0) sits outside
    ''' the Try, so callers check for a row first.
    ''' </summary>
    Private Sub FillProperties()
        Dim DataRw As DataRow
        If Not rsMain Is Nothing Then
            DataRw = rsMain.Rows(0)
            Try
                mvarAuto = CType(IIf(IsDBNull(DataRw("Auto")), 0, DataRw("Auto")), Integer)
                mvarAcNo = CType(IIf(IsDBNull(DataRw("AcNo")), 0, DataRw("AcNo")), Double)
                mvarRefName = CType(IIf(IsDBNull(DataRw("RefName")), "", DataRw("RefName")), String)
                mvarBranchCode = CType(IIf(IsDBNull(DataRw("BranchCode")), 0, DataRw("BranchCode")), Integer)
                mvarAdd1 = CType(IIf(IsDBNull(DataRw("Add1")), "", DataRw("Add1")), String)
                mvarAdd2 = CType(IIf(IsDBNull(DataRw("Add2")), "", DataRw("Add2")), String)
                mvarAdd3 = CType(IIf(IsDBNull(DataRw("Add3")), "", DataRw("Add3")), String)
                mvarCity = CType(IIf(IsDBNull(DataRw("City")), "", DataRw("City")), String)
                mvarPin = CType(IIf(IsDBNull(DataRw("Pin")), "", DataRw("Pin")), String)
                mvarPhone = CType(IIf(IsDBNull(DataRw("Phone")), "", DataRw("Phone")), String)
                mvarFax = CType(IIf(IsDBNull(DataRw("Fax")), "", DataRw("Fax")), String)
                mvarStatus = CType(IIf(IsDBNull(DataRw("Status")), 0, DataRw("Status")), Integer)

            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: a zero number or an empty string is stored as DBNull, so an AcNo
    ''' of 0 saves as null. A string never assigned is Nothing, which VB compares equal to "", so it
    ''' also saves as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Dim DataRw As DataRow
        Try
            DataRw = rsMain.Rows(0)
            DataRw("Auto") = IIf(mvarAuto = Nothing, DBNull.Value, mvarAuto)
            DataRw("AcNo") = IIf(mvarAcNo = Nothing, DBNull.Value, mvarAcNo)
            DataRw("RefName") = IIf(mvarRefName = "", DBNull.Value, mvarRefName)
            DataRw("BranchCode") = IIf(mvarBranchCode = Nothing, DBNull.Value, mvarBranchCode)
            DataRw("Add1") = IIf(mvarAdd1 = "", DBNull.Value, mvarAdd1)
            DataRw("Add2") = IIf(mvarAdd2 = "", DBNull.Value, mvarAdd2)
            DataRw("Add3") = IIf(mvarAdd3 = "", DBNull.Value, mvarAdd3)
            DataRw("City") = IIf(mvarCity = "", DBNull.Value, mvarCity)
            DataRw("Pin") = IIf(mvarPin = "", DBNull.Value, mvarPin)
            DataRw("Phone") = IIf(mvarPhone = "", DBNull.Value, mvarPhone)
            DataRw("Fax") = IIf(mvarFax = "", DBNull.Value, mvarFax)
            ' Unlike the other numeric fields, Status of zero is written as 0 rather than DBNull.
            DataRw("Status") = IIf(mvarStatus = Nothing, 0, mvarStatus)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub
    ''' <summary>
    ''' Loads by branch and auto number; it returns False with ErrorStr set when the table is
    ''' Nothing or empty, otherwise it fills the properties and returns True.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal iAutoNo As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(pBranchCode, iAutoNo)
            If (IsNothing(rsMain) OrElse rsMain.Rows.Count = 0) Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same flow keyed by account number; if several rows come back only the first reaches the
    ''' properties.
    ''' </summary>
    Public Function GetRecordAcno(ByVal pAcno As Double) As Boolean
        Try
            rsMain = objData.GetRecordAcno(pAcno)
            If (IsNothing(rsMain) OrElse rsMain.Rows.Count = 0) Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAcno", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For Insert, GetRecord(0, 0) refreshes rsMain from the data layer and a row is appended;
    ''' FillRs then writes row 0, which is the appended row only when that lookup returned an empty
    ''' table. If the lookup does find a row, FillProperties overwrites the fields first. Status is
    ''' reset to 0 for every insert.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, 0)
                rsMain.Rows.Add(rsMain.NewRow)
                Status = 0
            End If

            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Reloading after a successful save makes the properties match whatever the data layer
            ' left in row 0.
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table for the account as is; rsMain and the properties are
    ''' untouched.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double) As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Result is the data layer's Boolean; nothing in rsMain or the properties changes.
    ''' </summary>
    Public Function RemoveContents(ByVal AcnoID As Double) As Boolean
        Try
            RemoveContents = objData.RemoveContents(AcnoID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Deletes through the data layer only, so rsMain and the properties still hold any record
    ''' loaded earlier.
    ''' </summary>
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Try

            DeleteRecord = objData.DeleteRecord(pBranchCode, lgAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For each history row, loads the record by BranchCode and FirstCode and treats FieldCode as a
    ''' column position in rsMain. For example, FieldCode 3 with OldValue "x" puts "x" back into
    ''' column 3 and saves. Rows whose record is not found or whose FieldCode is not below the
    ''' column count are skipped. The result is True unless an exception is thrown.
    ''' </summary>
    Public Function ReverseLoanReferenceDetails(ByRef rsHist As DataTable) As Boolean
        Try
            Dim blnUpdated As Boolean
            Dim dRow As DataRow
            Dim intFieldCode As Short
            ReverseLoanReferenceDetails = True
            blnUpdated = False
            For Each dRow In rsHist.Rows
                If GetRecord(dRow("BranchCode"), dRow("FirstCode")) Then
                    For intFieldCode = 0 To rsMain.Columns.Count - 1
                        If dRow("FieldCode") = intFieldCode Then
                            ' Appending "" turns a DBNull OldValue into a string, so Trim and
                            ' UCase do not fail. The match ignores case and surrounding spaces.
                            If UCase(Trim(dRow("OldValue") & "")) = "NEW RECORD" Then
                                ' A history value of NEW RECORD means the row was first created
                                ' here, so it is marked with Status 9 instead of having a value
                                ' restored.
                                rsMain.Rows(0)("Status") = 9
                            Else
                                rsMain.Rows(0)(intFieldCode) = dRow("OldValue")
                            End If
                            ' Saves straight from rsMain without FillRs, so the properties keep
                            ' the values loaded before this change.
                            objData.InsertUpdateRecord(rsMain)
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseLoanReferenceDetails", gModuleName)
        End Try
    End Function
End Class
