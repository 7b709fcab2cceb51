' Holds one other-bank account record for a customer, copying between properties and the DataTable
' in rsMain that the dCustOtherBankDetails data class loads and saves. GetRecord fills the
' properties from the first row found for a customer number. InsertUpdateRecord writes them back
' through FillRs and refreshes them after the save, and GetList returns all rows for the same
' lookup. PassRecord, RejectRecord and DeleteRecord take a customer number and pass straight
' through to the data class.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCustOtherBankDetails
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustOtherBankDetails"
    Private mvarSrNo As Integer
    Private mvarCustNo As Integer
    Private mvarAcName As String
    Private mvarAcType As String
    Private mvarBankName As String
    Private mvarBankAddress As String
    Private mvarStatus As Integer
    Private mvarAcNumber As String
    ''' <summary>
    ''' Shared state: an Update save writes into the row that the last GetRecord left here.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Exposed and stored as String, so the text is kept as given. "00123" reads back as "00123".
    ''' </summary>
    Public Property AcNumber() As String
        Get
            AcNumber = mvarAcNumber
        End Get
        Set(ByVal Value As String)
            mvarAcNumber = Value
        End Set
    End Property
    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal Value As Integer)
            mvarSrNo = Value
        End Set
    End Property
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property
    Public Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
        Set(ByVal Value As String)
            mvarAcName = Value
        End Set
    End Property
    Public Property AcType() As String
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As String)
            mvarAcType = Value
        End Set
    End Property
    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
        End Set
    End Property
    Public Property BankAddress() As String
        Get
            BankAddress = mvarBankAddress
        End Get
        Set(ByVal Value As String)
            mvarBankAddress = Value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads only the first row of rsMain, so for a customer with several rows the others are
    ''' ignored here. GetList returns all of them.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                SrNo = IIf(IsDBNull(.Rows(0).Item("SrNo")), 0, .Rows(0).Item("SrNo"))
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                AcName = IIf(IsDBNull(.Rows(0).Item("AcName")), "", .Rows(0).Item("AcName"))
                AcType = IIf(IsDBNull(.Rows(0).Item("AcType")), "", .Rows(0).Item("AcType"))
                BankName = IIf(IsDBNull(.Rows(0).Item("BankName")), "", .Rows(0).Item("BankName"))
                BankAddress = IIf(IsDBNull(.Rows(0).Item("BankAddress")), "", .Rows(0).Item("BankAddress"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                ' The fallback is the number 0, converted to the String "0", so a NULL account
                ' number reads back as "0" rather than as an empty string.
                AcNumber = IIf(IsDBNull(.Rows(0).Item("AcNumber")), 0, .Rows(0).Item("AcNumber"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' SrNo, CustNo and Status are written as 0 rather than DBNull, since each of their IIf calls
    ''' yields the same value on both branches. Only the text fields map an empty string to DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("SrNo") = IIf(SrNo = 0, 0, SrNo)
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, 0, CustNo)
                .Rows(0).Item("AcName") = IIf(AcName = "", DBNull.Value, AcName)
                .Rows(0).Item("AcType") = IIf(AcType = "", DBNull.Value, AcType)
                .Rows(0).Item("BankName") = IIf(BankName = "", DBNull.Value, BankName)
                .Rows(0).Item("BankAddress") = IIf(BankAddress = "", DBNull.Value, BankAddress)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                ' An empty AcNumber is stored as 0, which FillProperties later reads back as "0".
                .Rows(0).Item("AcNumber") = IIf(AcNumber = "", 0, AcNumber)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The parameter shadows the CustNo property, so the lookup uses the argument, and
    ''' FillProperties then sets the property from the row. When no row is found, the properties
    ''' keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal CustNo As Integer) As Boolean
        Dim objData As dCustOtherBankDetails
        Try
            objData = New dCustOtherBankDetails
            rsMain = objData.GetRecord(CustNo, "")
            GetRecord = False
            If Not (rsMain Is Nothing) AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For Insert, the table comes from GetRecord(0), replacing the empty one created just before,
    ''' and a row is appended. FillRs targets Rows(0), which is that new row only if the reload
    ''' returned none. For Update, the row loaded earlier is overwritten.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dCustOtherBankDetails, lNewRow As DataRow
        Dim lOk As Boolean
        Try
            objData = New dCustOtherBankDetails
            If UpdateMode = EnumClass.DataUpdateEnum.Insert And rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                lNewRow = rsMain.NewRow
                rsMain.Rows.Add(lNewRow)
            End If
            FillRs()
            lOk = objData.InsertUpdateRecord(rsMain)
            ' Reloads the properties from Rows(0) after the save, so anything the data layer
            ' writes back into that row becomes visible.
            FillProperties()
            objData = Nothing
            InsertUpdateRecord = lOk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function
    Public Function PassRecord(ByVal CustNo As Integer) As Boolean
        Dim objData As dCustOtherBankDetails
        Dim lOk As Boolean
        Try
            objData = New dCustOtherBankDetails
            lOk = objData.PassRecord(CustNo)
            PassRecord = lOk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRecord", gModuleName)
        End Try
    End Function
    Public Function RejectRecord(ByVal CustNo As Integer) As Boolean
        Dim objData As dCustOtherBankDetails
        Dim lOk As Boolean
        Try
            objData = New dCustOtherBankDetails
            lOk = objData.RejectRecord(CustNo)
            RejectRecord = lOk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetRecord, but the whole table is returned and rsMain is left untouched.
    ''' </summary>
    Public Function GetList(ByVal CustNo As Integer) As DataTable
        Dim objData As dCustOtherBankDetails
        Dim rsTemp As DataTable
        Try
            objData = New dCustOtherBankDetails
            rsTemp = New DataTable
            rsTemp = objData.GetRecord(CustNo, "")
            GetList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function DeleteRecord(ByVal CustNo As Integer) As Boolean
        Dim objData As dCustOtherBankDetails
        Try
            objData = New dCustOtherBankDetails
            DeleteRecord = objData.DeleteRecord(CustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function
End Class
