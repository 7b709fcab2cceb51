' Holds one buyer record, with its branch, code, name, address, pin and bank details, in member
' fields, and moves it between those fields and a DataTable supplied by CBSData.dBuyerMaster.
' GetRecord loads that table and copies its first row into the properties. InsertUpdateRecord
' copies the properties back into that row, hands the table to the data layer, and reloads the
' properties when the save succeeds. The field rsMain links these steps, so an update relies on an
' earlier GetRecord having filled it. Option Strict Off lets the Object results of IIf be assigned
' to the Integer and String properties by implicit conversion.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Public Class bBuyerMaster
	Inherits BusinessCommon
	
	''' <summary>
	''' Passed with each procedure name to basGen.LANVOVEXError, so every rethrown error carries its
	''' module of origin.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBuyerMaster"
	
	Private mvarBranchCode As Integer
	Private mvarCode As Integer
	Private mvarBuyerName As String
	Private mvarAddress1 As String
	Private mvarAddress2 As String
	Private mvarAddress3 As String
	Private mvarCity As String
	Private mvarPinCode As Integer
	Private mvarBankName As String
	Private mvarBankAddress1 As String
	Private mvarBankAddress2 As String
	Private mvarBankAddress3 As String
	Private mvarBankCity As String
	Private mvarBankPinCode As Integer
	
	''' <summary>
	''' Table for the current record, whose row 0 is the buyer. It is set only by GetRecord or
	''' InsertUpdateRecord, and the two Fill methods read and write it.
	''' </summary>
	Private rsMain As DataTable
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarBranchCode = Value
		End Set
	End Property
	
	
	Public Property Code() As Integer
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As Integer)
			mvarCode = Value
		End Set
	End Property
	
	
	Public Property BuyerName() As String
		Get
			BuyerName = mvarBuyerName
		End Get
		Set(ByVal Value As String)
			mvarBuyerName = Value
		End Set
	End Property
	
	
	Public Property Address1() As String
		Get
			Address1 = mvarAddress1
		End Get
		Set(ByVal Value As String)
			mvarAddress1 = Value
		End Set
	End Property
	
	
	Public Property Address2() As String
		Get
			Address2 = mvarAddress2
		End Get
		Set(ByVal Value As String)
			mvarAddress2 = Value
		End Set
	End Property
	
	
	Public Property Address3() As String
		Get
			Address3 = mvarAddress3
		End Get
		Set(ByVal Value As String)
			mvarAddress3 = Value
		End Set
	End Property
	
	
	Public Property City() As String
		Get
			City = mvarCity
		End Get
		Set(ByVal Value As String)
			mvarCity = Value
		End Set
	End Property
	
	
	Public Property PinCode() As Integer
		Get
			PinCode = mvarPinCode
		End Get
        Set(ByVal Value As Integer)
            mvarPinCode = Value
        End Set
    End Property

    ''''''''''''''''' Bank info

    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
        End Set
    End Property

    Public Property BankAddress1() As String
        Get
            BankAddress1 = mvarBankAddress1
        End Get
        Set(ByVal Value As String)
            mvarBankAddress1 = Value
        End Set
    End Property

    Public Property BankAddress2() As String
        Get
            BankAddress2 = mvarBankAddress2
        End Get
        Set(ByVal Value As String)
            mvarBankAddress2 = Value
        End Set
    End Property

    Public Property BankAddress3() As String
        Get
            BankAddress3 = mvarBankAddress3
        End Get
        Set(ByVal Value As String)
            mvarBankAddress3 = Value
        End Set
    End Property

    Public Property BankCity() As String
        Get
            BankCity = mvarBankCity
        End Get
        Set(ByVal Value As String)
            mvarBankCity = Value
        End Set
    End Property

    Public Property BankPinCode() As Integer
        Get
            BankPinCode = mvarBankPinCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankPinCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 into the properties, mapping DBNull to 0 for numbers and "" for text; for
    ''' example, a null PinCode becomes 0. A table with no rows makes .Rows(0) throw, and that error
    ''' is wrapped like any other.
    ''' </summary>
    Private Sub FillProperties()
        Const ProcName As String = "FillProperties"
        Try
            With rsMain

                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))

                Code = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))

                BuyerName = IIf(IsDBNull(.Rows(0)("BuyerName")), "", .Rows(0)("BuyerName"))

                Address1 = IIf(IsDBNull(.Rows(0)("Address1")), "", .Rows(0)("Address1"))

                Address2 = IIf(IsDBNull(.Rows(0)("Address2")), "", .Rows(0)("Address2"))

                Address3 = IIf(IsDBNull(.Rows(0)("Address3")), "", .Rows(0)("Address3"))

                City = IIf(IsDBNull(.Rows(0)("City")), "", .Rows(0)("City"))

                PinCode = IIf(IsDBNull(.Rows(0)("PinCode")), 0, .Rows(0)("PinCode"))

                ''''''''' Bank info

                BankName = IIf(IsDBNull(.Rows(0)("BankName")), "", .Rows(0)("BankName"))

                BankAddress1 = IIf(IsDBNull(.Rows(0)("BankAddress1")), "", .Rows(0)("BankAddress1"))

                BankAddress2 = IIf(IsDBNull(.Rows(0)("BankAddress2")), "", .Rows(0)("BankAddress2"))

                BankAddress3 = IIf(IsDBNull(.Rows(0)("BankAddress3")), "", .Rows(0)("BankAddress3"))

                BankCity = IIf(IsDBNull(.Rows(0)("BankCity")), "", .Rows(0)("BankCity"))

                BankPinCode = IIf(IsDBNull(.Rows(0)("BankPinCode")), 0, .Rows(0)("BankPinCode"))

            End With
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, ProcName, gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties: 0 and "" are written as DBNull, so a record loaded with nulls saves
    ''' back with nulls, and a real PinCode of 0 is also stored as null. Code is not copied, so the
    ''' row keeps whatever Code it already holds.
    ''' </summary>
    Private Sub FillRs()
        Const ProcName As String = "FillRs"
        Try

            With rsMain

                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)

                .Rows(0)("BuyerName") = IIf(BuyerName = "", DBNull.Value, BuyerName)

                .Rows(0)("Address1") = IIf(Address1 = "", DBNull.Value, Address1)

                .Rows(0)("Address2") = IIf(Address2 = "", DBNull.Value, Address2)

                .Rows(0)("Address3") = IIf(Address3 = "", DBNull.Value, Address3)

                .Rows(0)("City") = IIf(City = "", DBNull.Value, City)

                .Rows(0)("PinCode") = IIf(PinCode = 0, DBNull.Value, PinCode)

                ''''''''' Bank info

                .Rows(0)("BankName") = IIf(BankName = "", DBNull.Value, BankName)

                .Rows(0)("BankAddress1") = IIf(BankAddress1 = "", DBNull.Value, BankAddress1)

                .Rows(0)("BankAddress2") = IIf(BankAddress2 = "", DBNull.Value, BankAddress2)

                .Rows(0)("BankAddress3") = IIf(BankAddress3 = "", DBNull.Value, BankAddress3)

                .Rows(0)("BankCity") = IIf(BankCity = "", DBNull.Value, BankCity)

                .Rows(0)("BankPinCode") = IIf(BankPinCode = 0, DBNull.Value, BankPinCode)

            End With

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, ProcName, gModuleName)
        End Try
    End Sub
    
    ''' <summary>
    ''' Returns True only when the data layer gives a non-null table with at least one row. Only
    ''' then are the properties overwritten.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal BuyerID As Integer) As Boolean
        Const ProcName As String = "GetRecord"

        Dim bRetstatus As Boolean = False

        Dim myData As CBSData.dBuyerMaster

        Try
            myData = New CBSData.dBuyerMaster

            ' rsMain is replaced even when the lookup finds nothing, so a later save works on this
            ' new table.
            rsMain = myData.GetRecord(BranchID, BuyerID, "")

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    bRetstatus = True
                End If
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            ' Only drops this object's reference to the data-access object.
            myData = Nothing
        End Try

        Return bRetstatus

    End Function
    ''' <summary>
    ''' Saves the current property values, after an insert or after a GetRecord when updating. On
    ''' success the properties are refreshed from the saved row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Const ProcName As String = "InsertUpdateRecord"

        Dim myData As CBSData.dBuyerMaster

        Dim BussRet As Boolean
        Try
            myData = New CBSData.dBuyerMaster

            ' Ensures rsMain is not Nothing before the insert branch or FillRs touches it.
            If rsMain Is Nothing Then rsMain = New DataTable

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The lookup with zeros loads a table carrying the buyer columns, and a blank row
                ' is then appended to it. Its Boolean result is ignored. Because FillRs and
                ' FillProperties work on Rows(0), the new row receives the values only when this
                ' lookup returns no rows.
                GetRecord(0, 0)
                Dim dataRow As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(dataRow)

            End If

            FillRs()

            ' The whole table goes to the data layer. If the data layer changes row 0 while
            ' saving, the FillProperties call after a True result makes those changes visible
            ' through the properties.
            BussRet = myData.InsertUpdateRecord(rsMain)

            If BussRet Then
                FillProperties()
            End If

            ' Returning inside Try still runs the Finally block below before the caller gets the
            ' result.
            Return BussRet
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            myData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' The local rsMain hides the field, so listing never disturbs the record loaded by GetRecord.
    ''' The table comes straight from the data layer, filtered by the list option.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As Enums.EnumClass.myListOptions) As DataTable

        Const ProcName As String = "GetList"

        Dim myData As CBSData.dBuyerMaster

        Dim rsMain As DataTable

        Try
            myData = New CBSData.dBuyerMaster

            rsMain = myData.GetList(intListOpt)

            Return rsMain
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as GetList but also passes pBrCode to the data layer. It likewise uses a local table
    ''' and leaves the current record alone.
    ''' </summary>
    Public Function GetListForBrCode(ByRef intListOpt As Enums.EnumClass.myListOptions, ByVal pBrCode As Integer) As DataTable

        Const ProcName As String = "GetListForBrCode"
        Dim myData As CBSData.dBuyerMaster
        Dim rsMain As DataTable
        Try
            myData = New CBSData.dBuyerMaster
            rsMain = myData.GetListForBrCode(intListOpt, pBrCode)
            Return rsMain
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            myData = Nothing
        End Try
    End Function


End Class
