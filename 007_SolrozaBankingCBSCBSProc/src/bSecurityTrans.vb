' Keeps one row of the SecurityTrans table in properties, loading it through dSecurityTrans and
' saving it through dSecurityMaster. GetRecord or GetRecordBySecurityID put the fetched DataTable
' in rsMain and copy its first row into the properties. InsertUpdateRecord copies the properties
' back into that row, saves the table, and then reloads the properties from it. So rsMain is
' shared state: Update mode needs an earlier load, while Insert mode builds the row itself. Each
' method with a Try block rethrows failures through LANVOVEXError, tagged with the method name and
' gModuleName.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bSecurityTrans : Inherits BusinessCommon


    ''' <summary>
    ''' Passed to every LANVOVEXError call so wrapped errors identify this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityTrans"

    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Maps to the "Auto" column, which holds the number that GetNextAutoNo assigns on insert.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Private mvarBranchCode As Integer 'local copy
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Private mvarSecurityId As Integer 'local copy
    Public Property SecurityId() As Integer
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal Value As Integer)
            mvarSecurityId = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object rather than Date so it can hold DBNull.Value for a missing date; FillRs writes
    ''' it to the row unchanged.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property
    Private mvarTrnType As Short 'local copy
    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Short)
            mvarTrnType = Value
        End Set
    End Property
    Private mvarAcNo As Double 'local copy
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Private mvarRemarks As String 'local copy
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    Private mvarOpr As Short 'local copy
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property
    Private mvarSpr As Short 'local copy
    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object for the same reason as TrnDate, so a null entry time survives a load and save.
    ''' </summary>
    Private mvarEntryTime As Object 'local copy
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Private mvarEntryNode As Short 'local copy
    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property
    Private mvarAuthorised As Short 'local copy
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Private mvarAuthoNode As Short 'local copy
    Public Property AuthoNode() As Short
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthoNode = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other numeric properties, FillRs writes this as is, so a Status of 0 is stored as
    ''' 0 rather than null.
    ''' </summary>
    Private mvarStatus As Short 'local copy
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' Set by each GetRecord method and stays Nothing until then; only row 0 is ever read or
    ''' written.
    ''' </summary>
    Dim rsMain As DataTable 'Database recordset to maintain this table

    ''' <summary>
    ''' Loading turns nulls into defaults: numbers become 0, Remarks becomes "", and the two date
    ''' values keep DBNull.Value. Option Strict Off lets each Object from IIf narrow to the property
    ''' type. An empty or unset rsMain raises an error here, which is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()

        Try

            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                SecurityId = IIf(IsDBNull(.Rows(0)("SecurityId")), 0, .Rows(0)("SecurityId"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
                TrnType = IIf(IsDBNull(.Rows(0)("TrnType")), 0, .Rows(0)("TrnType"))
                AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
                Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
                Opr = IIf(IsDBNull(.Rows(0)("Opr")), 0, .Rows(0)("Opr"))
                Spr = IIf(IsDBNull(.Rows(0)("Spr")), 0, .Rows(0)("Spr"))
                EntryTime = IIf(IsDBNull(.Rows(0)("EntryTime")), DBNull.Value, .Rows(0)("EntryTime"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: 0 or "" becomes DBNull.Value. For example, BranchCode 0 is stored
    ''' as null and loads back as 0, so the round trip keeps the value.
    ''' </summary>
    Private Sub FillRs()

        Try

            With rsMain
                .Rows(0)("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("SecurityId") = IIf(SecurityId = 0, DBNull.Value, SecurityId)
                .Rows(0)("TrnDate") = TrnDate
                .Rows(0)("TrnType") = IIf(TrnType = 0, DBNull.Value, TrnType)
                .Rows(0)("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Rows(0)("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Rows(0)("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Rows(0)("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Rows(0)("EntryTime") = EntryTime
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Rows(0)("Status") = Status
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when at least one row came back. Otherwise it returns the default False,
    ''' but rsMain is still replaced by the empty table and the properties keep their earlier
    ''' values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal pSecurityId As Integer = 0) As Boolean

        Try

            rsMain = New dSecurityTrans().GetRecord(pAuto, pSecurityId, Nothing)

            ' Under Option Strict Off the row count converts to Boolean, so any nonzero count
            ' counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Builds the query by appending a securityId filter to the base select that dbHelper returns,
    ''' and passes zeros for the id arguments. If several transactions share the security, only the
    ''' first returned row fills the properties.
    ''' </summary>
    Public Function GetRecordBySecurityID(ByVal pAuto As Integer, ByVal pSecurityId As Integer) As Boolean
        Dim strQuery As String = ""
        Try
            strQuery = dbHelper.GetSelectQuery("SecurityTrans") & " where securityId = " & pSecurityId
            rsMain = New dSecurityTrans().GetRecordBySecurityId(0, 0, strQuery)

            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySecurityID", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' In Update mode, rsMain must already hold the record from a GetRecord call, because FillRs
    ''' overwrites its row 0. The Boolean from the save becomes the return value. The properties are
    ''' then refreshed from the saved table, so null columns read back as their defaults.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objSecurityMaster As New dSecurityMaster()

        Try


            objSecurityMaster = New dSecurityMaster()

            If UpdateMode = DataUpdateEnum.Insert And rsMain Is Nothing Then rsMain = New DataTable()

            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, 0)
                ' Assigned after GetRecord, so a row loaded there cannot overwrite the new number
                ' before FillRs writes it.
                Auto_Renamed = objSecurityMaster.GetNextAutoNo("SecurityTrans")
                ' The new row is appended to the table GetRecord(0, 0) produced. FillRs fills row
                ' 0, which is this row when that table came back empty.
                Dim dr As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            InsertUpdateRecord = objSecurityMaster.InsertUpdateRecord(rsMain)
            FillProperties()
            objSecurityMaster = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the result straight through without touching rsMain or the properties, so it can be
    ''' called on any instance.
    ''' </summary>
    Public Function GetUnauthorisedRecord(ByVal pTrnType As Short) As DataTable
        Dim objSecurityTrans As New dSecurityTrans()

        Try

            Return objSecurityTrans.GetUnauthorisedRecord(pTrnType)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's table rather than a Boolean, so the caller decides validity from
    ''' the rows it holds.
    ''' </summary>
    Public Function IsValidForRelease(ByVal pSecurityId As Integer) As DataTable
        Dim objSecurityTrans As New dSecurityTrans()

        Try

            Return objSecurityTrans.IsValidForRelease(pSecurityId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForRelease", gModuleName)
        End Try

    End Function

End Class
