' Holds one customer–director relation record as properties and moves it between those properties
' and a single-row DataTable that the dCustDirRelation data layer reads and saves. GetRecord loads
' rsMain and copies its first row into the properties through FillProperties. InsertUpdateRecord
' copies the properties back into that row through FillRs, saves the table, reloads the properties
' from it, and then updates the customer's director status. An update therefore needs an earlier
' successful GetRecord, because FillRs writes into rsMain.Rows(0). Every method wraps its
' exceptions through LANVOVEXError with its own name and gModuleName.
Imports System.Data.SqlClient
Imports System.Math
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bCustDirRelation
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with each method name, so a wrapped error shows which class raised
    ''' it.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustDirRelation"
    Private mvarAuto As Integer                     'local copy
    Private mvarBranchCode As Integer                     'local copy
    Private mvarCustNo As Integer                     'local copy
    Private mvarAcno As Double                    'local copy
    Private mvarDirCode As Short                     'local copy
    Private mvarRelCode As Short                     'local copy
    ''' <summary>
    ''' Declared with no type, so it is an Object holding whatever GetDateForDB returns; mvardelDate
    ''' below works the same way.
    ''' </summary>
    Private mvarMapDate                     'local copy
    Private mvaropr As Short                     'local copy
    Private mvarEntrynode As Integer                     'local copy
    Private mvarStatus As Short                     'local copy
    Private mvarDelOpr As Short                     'local copy
    Private mvarDelNode As Integer                     'local copy
    Private mvardelDate                     'local copy
    ''' <summary>
    ''' The one table that GetRecord, FillProperties, FillRs and InsertUpdateRecord all use; only
    ''' Rows(0) is ever read or written.
    ''' </summary>
    Dim rsMain As DataTable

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

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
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


    Public Property DirCode() As Short
        Get
            DirCode = mvarDirCode
        End Get
        Set(ByVal value As Short)
            mvarDirCode = value
        End Set
    End Property

    Public Property RelCode() As Short
        Get
            RelCode = mvarRelCode
        End Get
        Set(ByVal value As Short)
            mvarRelCode = value
        End Set
    End Property


    Public Property MapDate()
        Get
            MapDate = mvarMapDate
        End Get
        Set(ByVal value)
            mvarMapDate = value
        End Set
    End Property

    Public Property opr() As Short
        Get
            opr = mvaropr
        End Get
        Set(ByVal value As Short)
            mvaropr = value
        End Set
    End Property

    Public Property Entrynode() As Integer
        Get
            Entrynode = mvarEntrynode
        End Get
        Set(ByVal value As Integer)
            mvarEntrynode = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property


    Public Property DelOpr() As Short
        Get
            DelOpr = mvarDelOpr
        End Get
        Set(ByVal value As Short)
            mvarDelOpr = value
        End Set
    End Property

    Public Property DelNode() As Integer
        Get
            DelNode = mvarDelNode
        End Get
        Set(ByVal value As Integer)
            mvarDelNode = value
        End Set
    End Property

    Public Property delDate()
        Get
            delDate = mvardelDate
        End Get
        Set(ByVal value)
            mvardelDate = value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) into the properties. Null columns become 0, and the two dates go through
    ''' GetDateForDB. With no row it throws, and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        '' Can replace this code for selective properties
        Try
            With rsMain
                ' IIf evaluates both branches, so the column is read either way; a DBNull becomes
                ' 0, and any other value is converted implicitly to the property's type, so a
                ' DBNull Status gives Status = 0.
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                DirCode = IIf(IsDBNull(.Rows(0).Item("DirCode")), 0, .Rows(0).Item("DirCode"))
                RelCode = IIf(IsDBNull(.Rows(0).Item("RelCode")), 0, .Rows(0).Item("RelCode"))
                ' The date columns skip the DBNull test and rely on GetDateForDB alone for both
                ' null and non-null values.
                MapDate = GetDateForDB(.Rows(0).Item("MapDate"))
                opr = IIf(IsDBNull(.Rows(0).Item("opr")), 0, .Rows(0).Item("opr"))
                Entrynode = IIf(IsDBNull(.Rows(0).Item("Entrynode")), 0, .Rows(0).Item("Entrynode"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                DelOpr = IIf(IsDBNull(.Rows(0).Item("DelOpr")), 0, .Rows(0).Item("DelOpr"))
                DelNode = IIf(IsDBNull(.Rows(0).Item("DelNode")), 0, .Rows(0).Item("DelNode"))
                delDate = GetDateForDB(.Rows(0).Item("delDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties, needing rsMain to hold at least one row; with none, the Rows(0)
    ''' index throws and the error is wrapped as FillRs.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' IIf(x = 0, 0, x) yields x in every case, so each numeric property is written as
                ' it stands and a zero is stored as 0, not as DBNull.
                .Rows(0).Item("Auto") = IIf(Auto = 0, 0, Auto)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, 0, CustNo)
                .Rows(0).Item("Acno") = IIf(Acno = 0, 0, Acno)
                .Rows(0).Item("DirCode") = IIf(DirCode = 0, 0, DirCode)
                .Rows(0).Item("RelCode") = IIf(RelCode = 0, 0, RelCode)
                ' Dates are normalised through GetDateForDB on the way in as well as on the way
                ' out.
                .Rows(0).Item("MapDate") = GetDateForDB(MapDate)
                .Rows(0).Item("opr") = IIf(opr = 0, 0, opr)
                .Rows(0).Item("Entrynode") = IIf(Entrynode = 0, 0, Entrynode)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                .Rows(0).Item("DelOpr") = IIf(DelOpr = 0, 0, DelOpr)
                .Rows(0).Item("DelNode") = IIf(DelNode = 0, 0, DelNode)
                .Rows(0).Item("delDate") = GetDateForDB(delDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the branch code straight to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetList(ByVal mBranchcode As Integer) As DataTable
        Dim dt As New DataTable
        Dim daCustDirRelation As dCustDirRelation
        Try
            daCustDirRelation = New dCustDirRelation()
            dt = daCustDirRelation.GetList(mBranchcode)

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' The Return value is already evaluated before this Finally runs, so clearing dt here
            ' does not affect what the caller receives.
            dt = Nothing
            daCustDirRelation = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetList, filtered by customer number instead of branch.
    ''' </summary>
    Public Function GetListByCustNo(ByVal mCustNo As Integer) As DataTable
        Dim dt As New DataTable
        Dim daCustDirRelation As dCustDirRelation
        Try
            daCustDirRelation = New dCustDirRelation()
            dt = daCustDirRelation.GetListByCustNo(mCustNo)

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName)
        Finally
            dt = Nothing
            daCustDirRelation = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The Auto parameter shadows the Auto property inside this method, and the data layer is
    ''' always called with Nothing as its second argument.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Try
            Dim daCustDirRelation As New dCustDirRelation
            daCustDirRelation = New dCustDirRelation
            rsMain = daCustDirRelation.GetRecord(Auto, Nothing)
            GetRecord = False

            ' When the table is Nothing or empty, the method returns False and leaves the
            ' properties as they were, so values set by the caller survive.
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            daCustDirRelation = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' In Insert mode a fresh row is appended. Otherwise the method saves into the row that an
    ''' earlier GetRecord loaded into rsMain.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim daCustDirRelation As New dCustDirRelation
        Try
            daCustDirRelation = New dCustDirRelation()

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' This reloads rsMain from the data layer with key 0, so the new row is added to
                ' the table it returns. If that table has no rows, the properties set by the
                ' caller are not overwritten before FillRs copies them.
                GetRecord(0)

                Dim drRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drRow)
            End If
            ' In Insert mode this fills the newly added row; in update mode it overwrites the
            ' loaded Rows(0) with the current property values.
            FillRs()
            InsertUpdateRecord = daCustDirRelation.InsertUpdateRecord(rsMain)
            ' This reads Rows(0) back after the save, so the properties pick up any values the
            ' data layer wrote into the row.
            FillProperties()
            ' This runs after the record has been passed to the data layer and uses CustNo as just
            ' reloaded. If it throws, the exception is wrapped like any other error here.
            daCustDirRelation.UpdateCustomerDirectorStatus(CustNo)
            daCustDirRelation = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
