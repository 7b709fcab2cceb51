' Holds one ECSTransactions row as typed properties over a DataTable, rsMain, which is read and
' saved through the dECSTransactions data class. GetRecord loads rows for a caller's SQL and
' copies row 0 into the properties. InsertUpdateRecord copies the properties back into row 0 with
' FillRs and hands the whole table to the data class. An insert first swaps rsMain for an empty
' table with the same columns and adds a row with a new Auto number, while an update needs rsMain
' to still hold the row from an earlier successful GetRecord.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Public Class bECSTransactions
    Inherits BusinessCommon
    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only row 0 is read or
    ''' written, and any further rows a query returns are ignored.
    ''' </summary>
    Private rsMain As New DataTable
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bECSTransactions"
    ''' <summary>
    ''' When blnPass and blnReject are both False, an update turns an Authorised of 0 into 2; when
    ''' either is True, Authorised is saved as it stands.
    ''' </summary>
    Dim blnPass As Boolean
    Dim blnReject As Boolean
    Public AddEdit As Enums.EnumClass.DataUpdateEnum
    Public ErrorStr As String
    Public iBatchID As Integer
    Private bFieldsUpdated As Boolean
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarECSClientAuto As Integer
    Private mvarSrNo As Integer
    Private mvarECSTrnDate As Object
    Private mvarECSTransAmount As Decimal
    Private mvarStatus As Integer
    Private mvarIsCreditGiven As Byte
    Private mvarFileCreated As Byte
    Private mvarFileCreateDate As Object
    Private mvarOpr As Integer
    Private mvarSpr As Integer
    Private mvarAuthorised As Byte
    Private mvarCrDr As Short
    Private mvarDepNo As Integer
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property
    Public Property ECSClientAuto() As Integer
        Get
            ECSClientAuto = mvarECSClientAuto
        End Get
        Set(ByVal value As Integer)
            mvarECSClientAuto = value
        End Set
    End Property
    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal value As Integer)
            mvarSrNo = value
        End Set
    End Property
    Public Property ECSTrnDate() As Object
        Get
            ECSTrnDate = mvarECSTrnDate
        End Get
        Set(ByVal value As Object)
            mvarECSTrnDate = value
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
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property
    Public Property IsCreditGiven() As Byte
        Get
            IsCreditGiven = mvarIsCreditGiven
        End Get
        Set(ByVal value As Byte)
            mvarIsCreditGiven = value
        End Set
    End Property
    Public Property FileCreated() As Byte
        Get
            FileCreated = mvarFileCreated
        End Get
        Set(ByVal value As Byte)
            mvarFileCreated = value
        End Set
    End Property
    Public Property FileCreateDate() As Object
        Get
            FileCreateDate = mvarFileCreateDate
        End Get
        Set(ByVal value As Object)
            mvarFileCreateDate = value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As Integer)
            mvarOpr = value
        End Set
    End Property
    Public Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal value As Integer)
            mvarSpr = value
        End Set
    End Property
    Public Property Authorised() As Byte
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Byte)
            mvarAuthorised = value
        End Set
    End Property
    Public Property CRDr() As Short
        Get
            CRDr = mvarCrDr
        End Get
        Set(ByVal value As Short)
            mvarCrDr = value
        End Set
    End Property
    Public Property DepNo() As Integer
        Get
            DepNo = mvarDepNo
        End Get
        Set(ByVal value As Integer)
            mvarDepNo = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces rsMain with whatever the data class returns for strSql. With rows, row 0 goes into
    ''' the properties and the result is True; with none, the properties keep their old values and
    ''' the result is False. InsertUpdateRecord relies on the empty case to get the columns only.
    ''' </summary>
    Public Function GetRecord(Optional ByVal strSql As String = "") As Boolean
        Dim objData As New dECSTransactions ''objData instance of dECSTransactions class
        Try
            rsMain = objData.GetRecord(strSql)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Numeric nulls become 0, but the two date columns keep DBNull.Value, so callers must test
    ''' ECSTrnDate and FileCreateDate with IsDBNull. Needs a row 0, which GetRecord checks before
    ''' calling.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                ECSClientAuto = IIf(IsDBNull(.Rows(0).Item("ECSClientAuto")), 0, .Rows(0).Item("ECSClientAuto"))
                SrNo = IIf(IsDBNull(.Rows(0).Item("SrNo")), 0, .Rows(0).Item("SrNo"))
                ECSTrnDate = IIf(IsDBNull(.Rows(0).Item("ECSTrnDate")), DBNull.Value, .Rows(0).Item("ECSTrnDate"))
                ECSTransAmount = IIf(IsDBNull(.Rows(0).Item("ECSTransAmount")), 0, .Rows(0).Item("ECSTransAmount"))
                IsCreditGiven = IIf(IsDBNull(.Rows(0).Item("IsCreditGiven")), 0, .Rows(0).Item("IsCreditGiven"))
                FileCreated = IIf(IsDBNull(.Rows(0).Item("FileCreated")), 0, .Rows(0).Item("FileCreated"))
                FileCreateDate = IIf(IsDBNull(.Rows(0).Item("FileCreateDate")), DBNull.Value, .Rows(0).Item("FileCreateDate"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Spr = IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                CRDr = IIf(IsDBNull(.Rows(0).Item("CRDr")), 0, .Rows(0).Item("CRDr"))
                DepNo = IIf(IsDBNull(.Rows(0).Item("DepNo")), 0, .Rows(0).Item("DepNo"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' AcNo, ECSClientAuto, SrNo, ECSTransAmount and Authorised are stored as null when 0, and
    ''' FillProperties reads those nulls back as 0, so for example an amount of 0 survives a save
    ''' and reload. The other numeric columns are written even when 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = Auto
                .Rows(0).Item("BranchCode") = BranchCode

                .Rows(0).Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Rows(0).Item("ECSClientAuto") = IIf(ECSClientAuto = 0, DBNull.Value, ECSClientAuto)
                .Rows(0).Item("SrNo") = IIf(SrNo = 0, DBNull.Value, SrNo)
                .Rows(0).Item("ECSTrnDate") = ECSTrnDate
                .Rows(0).Item("ECSTransAmount") = IIf(ECSTransAmount = 0, DBNull.Value, ECSTransAmount)
                .Rows(0).Item("IsCreditGiven") = IsCreditGiven
                .Rows(0).Item("FileCreated") = FileCreated

                ' A missing date leaves the column as it is: the loaded value on an update, the
                ' new row's default on an insert, so this path cannot clear a stored
                ' FileCreateDate.
                If IsNothing(FileCreateDate) Or IsDBNull(FileCreateDate) Then
                Else
                    .Rows(0).Item("FileCreateDate") = FileCreateDate
                End If

                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Opr") = Opr
                .Rows(0).Item("Spr") = Spr
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0).Item("CRDr") = CRDr
                .Rows(0).Item("DepNo") = DepNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Update mode reuses the row in rsMain, so GetRecord must have returned True first or Rows(0)
    ''' fails. When the save succeeds, the properties are refreshed from the written row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dECSTransactions ''objData instance of dECSTransactions class
        Dim PrevAuth As Short
        bFieldsUpdated = False
        Try
            objData = New dECSTransactions
            Dim dtWorkingDate As Object = FetchWorkingDate(BranchCode)
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The where clause matches no row, so GetRecord returns False, leaves the caller's
                ' property values alone and leaves rsMain with the columns only.
                GetRecord(dbHelper.GetSelectQuery("ECSTransactions") & " where 1=2")
                Dim drNewRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drNewRow)
                ' Numbered before FillRs, so the generated value is the one written into the Auto
                ' column.
                Auto = GenerateAutoNo()
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then

                ' The branch comes from the loaded row, so a BranchCode set by the caller is
                ' ignored on an update.
                BranchCode = rsMain.Rows(0).Item("BranchCode")
                PrevAuth = Authorised
                ' For example, a record read with Authorised 0 is saved with 2, while one read
                ' with 1 keeps 1.
                If blnPass = False And blnReject = False Then
                    If Authorised = 0 Then
                        Authorised = 2
                    End If
                End If
            End If

            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)


            If InsertUpdateRecord Then
                ' Nulls written for zero values come back as 0, and the Authorised set above
                ' becomes visible to the caller.
                FillProperties()

                ''''need to uddate status after entry is recordded
                If blnPass = False And blnReject = False Then

                    If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                        ' This second write sets the column directly and not through FillRs, so
                        ' the Authorised property stays 0 even though the stored value becomes 2;
                        ' the function then returns this write's result.
                        If bFieldsUpdated = True And Authorised = 0 Then
                            rsMain.Rows(0).Item("Authorised") = 2
                            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
                        End If
                    End If
                End If
            End If

            bFieldsUpdated = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' InsertUpdateRecord calls this once for each insert to get the new Auto value.
    ''' </summary>
    Public Function GenerateAutoNo() As Integer
        Dim objData As New dECSTransactions ''objData instance of dECSTransactions class
        Try
            GenerateAutoNo = objData.GenerateAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateAutoNo", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the same data-class query as GetRecord but returns the whole table, leaving rsMain and
    ''' the properties untouched.
    ''' </summary>
    Public Function GetList(ByVal strsql As String) As DataTable
        Dim objData As New dECSTransactions ''objData instance of dECSTransactions class
        Try
            GetList = objData.GetRecord(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
