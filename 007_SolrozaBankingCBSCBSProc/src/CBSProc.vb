' Two business classes that both inherit BusinessCommon: bDummy declares only a module-name
' constant, and bECSClientMaster holds one ECS client master record and moves it between its
' properties and a DataTable supplied by dECSClientMaster. The working table rsMain is the shared
' state. GetRecord loads it and calls FillProperties to copy its first row into the backing
' fields. InsertUpdateRecord calls FillRs to copy the fields back into that row, passes the table
' to the data layer, then refreshes the fields from it. A record must be loaded, or the insert
' path taken, before either fill method runs, since both index row 0.
Option Explicit On
Imports Solroza.Banking.CBS.Interfaces
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Declares nothing but its own module-name constant, so it adds no behaviour beyond
''' BusinessCommon.
''' </summary>
Public Class bDummy
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDummy"


    '***********************************************>>> DUMMY File <<< *********************************************
    'This class will help in creating new business files easily.
    '*****************************************************************************************************************************


End Class
'***********************************************Class Name:bECSClientMaster************************************************
'This File Keeps the Record of ECS Account Transactions 
'**************************************************************************************************************************
Public Class bECSClientMaster
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bECSClientMaster"

    ''' <summary>
    ''' Record key, read from column "Auto"; the same number is what GetRecord looks up.
    ''' </summary>
    Private mvarAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarAcno As Double
    Private mvarUserNumber As Double
    Private mvarECSTransAmount As Decimal
    ''' <summary>
    ''' Typed as Object rather than Date so it can hold whatever GetDateForDB returns when reading
    ''' or writing the column.
    ''' </summary>
    Private mvarECSFirstTrnDate As Object
    Private mvarECSTotalInst As Integer
    Private mvarLedgerNo As String
    Private mvarUserName As String
    Private mvarUserDebit As String
    Private mvarDestAcType As Int16
    Private mvarDestAcno As String
    Private mvarDestSortCode As String
    Private mvarDestAcHolder As String
    Private mvarStatus As Int16
    Private mvarAuthorised As Int16
    ''' <summary>
    ''' Backed by column "Operator", not a column named after the property.
    ''' </summary>
    Private mvarOperatorId As String
    Private mvarSupervisor As String

    ''' <summary>
    ''' Working table whose first row FillProperties reads and FillRs writes; it is Nothing until
    ''' GetRecord or an insert assigns it.
    ''' </summary>
    Private rsMain As DataTable


    Public Property Auto() As Int32
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Int32)
            mvarAuto = value
        End Set
    End Property


    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Int32)
            mvarBranchCode = value
        End Set
    End Property


    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property


    Public Property UserNumber() As Double
        Get
            UserNumber = mvarUserNumber
        End Get
        Set(ByVal value As Double)
            mvarUserNumber = value
        End Set
    End Property


    Public Property ECSTransAmount() As Decimal
        Get
            ECSTransAmount = mvarECSTransAmount
        End Get
        Set(ByVal value As Decimal)
            mvarECSTransAmount = value
        End Set
    End Property


    Public Property ECSFirstTrnDate() As Object
        Get
            ECSFirstTrnDate = mvarECSFirstTrnDate
        End Get
        Set(ByVal value As Object)
            mvarECSFirstTrnDate = value
        End Set
    End Property


    Public Property ECSTotalInst() As Integer
        Get
            ECSTotalInst = mvarECSTotalInst
        End Get
        Set(ByVal value As Integer)
            mvarECSTotalInst = value
        End Set
    End Property


    Public Property LedgerNo() As String
        Get
            LedgerNo = mvarLedgerNo
        End Get
        Set(ByVal value As String)
            mvarLedgerNo = value
        End Set
    End Property


    Public Property UserName() As String
        Get
            UserName = mvarUserName
        End Get
        Set(ByVal value As String)
            mvarUserName = value
        End Set
    End Property


    Public Property UserDebit() As String
        Get
            UserDebit = mvarUserDebit
        End Get
        Set(ByVal value As String)
            mvarUserDebit = value
        End Set
    End Property


    Public Property DestAcType() As Int16
        Get
            DestAcType = mvarDestAcType
        End Get
        Set(ByVal value As Int16)
            mvarDestAcType = value
        End Set
    End Property


    Public Property DestAcno() As String
        Get
            DestAcno = mvarDestAcno
        End Get
        Set(ByVal value As String)
            mvarDestAcno = value
        End Set
    End Property


    Public Property DestSortCode() As String
        Get
            DestSortCode = mvarDestSortCode
        End Get
        Set(ByVal value As String)
            mvarDestSortCode = value
        End Set
    End Property


    Public Property DestAcHolder() As String
        Get
            DestAcHolder = mvarDestAcHolder
        End Get
        Set(ByVal value As String)
            mvarDestAcHolder = value
        End Set
    End Property


    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Int16)
            mvarStatus = value
        End Set
    End Property


    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Int16)
            mvarAuthorised = value
        End Set
    End Property


    Public Property OperatorId() As String
        Get
            OperatorId = mvarOperatorId
        End Get
        Set(ByVal value As String)
            mvarOperatorId = value
        End Set
    End Property


    Public Property Supervisor() As String
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As String)
            mvarSupervisor = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numbers and "" for
    ''' strings. For example, a DBNull Acno becomes 0 and a BranchCode of 12 stays 12. IIf returns
    ''' Object, so each value is converted to the property's type by late binding. With rsMain
    ''' Nothing or empty, Rows(0) throws and the error is wrapped below.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                UserNumber = IIf(IsDBNull(.Rows(0).Item("UserNumber")), 0, .Rows(0).Item("UserNumber"))
                ECSTransAmount = IIf(IsDBNull(.Rows(0).Item("ECSTransAmount")), 0, .Rows(0).Item("ECSTransAmount"))
                ' The date is not tested for DBNull here; GetDateForDB gets the raw column value
                ' instead.
                ECSFirstTrnDate = GetDateForDB(.Rows(0).Item("ECSFirstTrnDate"))
                ECSTotalInst = IIf(IsDBNull(.Rows(0).Item("ECSTotalInst")), 0, .Rows(0).Item("ECSTotalInst"))
                LedgerNo = IIf(IsDBNull(.Rows(0).Item("LedgerNo")), "", .Rows(0).Item("LedgerNo"))
                UserName = IIf(IsDBNull(.Rows(0).Item("UserName")), "", .Rows(0).Item("UserName"))
                UserDebit = IIf(IsDBNull(.Rows(0).Item("UserDebit")), "", .Rows(0).Item("UserDebit"))
                DestAcType = IIf(IsDBNull(.Rows(0).Item("DestAcType")), 0, .Rows(0).Item("DestAcType"))
                DestAcno = IIf(IsDBNull(.Rows(0).Item("DestAcno")), "", .Rows(0).Item("DestAcno"))
                DestSortCode = IIf(IsDBNull(.Rows(0).Item("DestSortCode")), "", .Rows(0).Item("DestSortCode"))
                DestAcHolder = IIf(IsDBNull(.Rows(0).Item("DestAcHolder")), "", .Rows(0).Item("DestAcHolder"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                ' Column "Operator" feeds the OperatorId property.
                OperatorId = IIf(IsDBNull(.Rows(0).Item("Operator")), "", .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), "", .Rows(0).Item("Supervisor"))

            End With
        Catch ex As Exception
            ' Each method rethrows through LANVOVEXError with its own name and the module name, so
            ' the error report shows where it happened.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes each property into row 0 of rsMain. Each IIf yields the
    ''' property value on both branches, so 0 and "" are stored as values, not DBNull. A string
    ''' property left as Nothing compares equal to "" in Visual Basic, so it is written as "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = IIf(Auto = 0, 0, Auto)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, 0, Acno)
                .Rows(0).Item("UserNumber") = IIf(UserNumber = 0, 0, UserNumber)
                .Rows(0).Item("ECSTransAmount") = IIf(ECSTransAmount = 0, 0, ECSTransAmount)
                ' The date goes through GetDateForDB in this direction too, mirroring the read in
                ' FillProperties.
                .Rows(0).Item("ECSFirstTrnDate") = GetDateForDB(ECSFirstTrnDate)
                .Rows(0).Item("ECSTotalInst") = IIf(ECSTotalInst = 0, 0, ECSTotalInst)
                .Rows(0).Item("LedgerNo") = IIf(LedgerNo = "", "", LedgerNo)
                .Rows(0).Item("UserName") = IIf(UserName = "", "", UserName)
                .Rows(0).Item("UserDebit") = IIf(UserDebit = "", "", UserDebit)
                .Rows(0).Item("DestAcType") = IIf(DestAcType = 0, 0, DestAcType)
                .Rows(0).Item("DestAcno") = IIf(DestAcno = "", "", DestAcno)
                .Rows(0).Item("DestSortCode") = IIf(DestSortCode = "", "", DestSortCode)
                .Rows(0).Item("DestAcHolder") = IIf(DestAcHolder = "", "", DestAcHolder)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Rows(0).Item("Operator") = IIf(OperatorId = "", "", OperatorId)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = "", "", Supervisor)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the branch code straight to dECSClientMaster.GetList and returns its table in place
    ''' of the empty one created first. It does not touch rsMain or the properties.
    ''' </summary>
    Public Function GetList(ByVal mBranchcode As Integer) As DataTable

        GetList = New DataTable

        Dim odECSClientMaster As dECSClientMaster

        Try
            odECSClientMaster = New dECSClientMaster
            GetList = odECSClientMaster.GetList(mBranchcode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            odECSClientMaster = Nothing

        End Try
    End Function
    ''' <summary>
    ''' The parameter Auto shadows the Auto property inside this method. It returns True and refills
    ''' the properties only when the data layer returns a table with at least one row. On Nothing or
    ''' an empty table it returns False, and the properties keep their earlier values even though
    ''' rsMain has already been replaced.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Int32, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim odECSClientMaster As dECSClientMaster

        Try
            odECSClientMaster = New dECSClientMaster
            odECSClientMaster = New dECSClientMaster
            rsMain = odECSClientMaster.GetRecord(Auto, Nothing)

            GetRecord = False
            ' AndAlso stops Rows being read when the data layer returned Nothing.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

        odECSClientMaster = Nothing
    End Function
    ''' <summary>
    ''' On Insert, rsMain is reloaded through GetRecord(0) and a blank row is appended before FillRs
    ''' writes the properties into row 0. If key 0 returns a row, GetRecord also refills the
    ''' properties from it first. In other modes rsMain must already hold the record from an earlier
    ''' GetRecord, or FillRs fails on Rows(0).
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim odECSClientMaster As New dECSClientMaster

        Try
            odECSClientMaster = New dECSClientMaster
            ' This empty table is replaced as soon as GetRecord(0) assigns rsMain from the data
            ' layer.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                Dim mNewRow = rsMain.NewRow
                rsMain.Rows.Add(mNewRow)
            End If
            FillRs()

            ' The result of the data layer's save becomes the function result.
            InsertUpdateRecord = odECSClientMaster.InsertUpdateRecord(rsMain)

            ' Re-reads row 0 so the properties reflect any values the data layer wrote into the
            ' table during the save.
            FillProperties()
            odECSClientMaster = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Hands out the next record number from the data layer. The data object is created before
    ''' the Try, so a failure while creating it is not wrapped by LANVOVEXError.
    ''' </summary>
    Public Function AutoNo() As Integer

        Dim odECSClientMaster As dECSClientMaster

        odECSClientMaster = New dECSClientMaster
        Try
            ' The number is only returned; neither the Auto property nor rsMain is updated, so the
            ' caller must assign it before saving.
            AutoNo = odECSClientMaster.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            odECSClientMaster = Nothing
        End Try
    End Function

End Class
