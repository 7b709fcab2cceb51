' Holds one collector work detail record and moves it between public properties and a single-row
' DataTable. The record covers a visit with its date, the person met, the amount collected, the
' next call date, remarks, status, operator, entry node and account number. GetRecord fetches the
' row through the dCollectorWorkDetail data class and copies it into the properties with
' FillProperties. InsertUpdateRecord goes the other way: FillRs copies the properties into the
' row, the table goes to the data class, and the row is read back. rsMain is the shared state, so
' FillRs and FillProperties only work once GetRecord or the insert path has given it a first row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bCollectorWorkDetail
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name, so a wrapped exception shows where it
    ''' arose.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCollectorWorkDetail"

    Private mvarCollid As Integer 'local copy
    Public Property Collid() As Integer
        Get
            Collid = mvarCollid
        End Get
        Set(ByVal Value As Integer)
            mvarCollid = Value
        End Set
    End Property

    Private mvarBatchid As Integer 'local copy
    Public Property Batchid() As Integer
        Get
            Batchid = mvarBatchid
        End Get
        Set(ByVal Value As Integer)
            mvarBatchid = Value
        End Set

    End Property
    ''' <summary>
    ''' Typed Object so it can carry either a date or DBNull.Value straight from the row;
    ''' NextCallDate follows the same rule.
    ''' </summary>
    Private mvarVisitDate As Object 'local copy
    Public Property VisitDate() As Object
        Get
            VisitDate = mvarVisitDate
        End Get
        Set(ByVal Value As Object)
            mvarVisitDate = Value
        End Set
    End Property

    Private mvarMeettowhom As String 'local copy
    Public Property Meettowhom() As String
        Get
            Meettowhom = mvarMeettowhom
        End Get
        Set(ByVal Value As String)
            mvarMeettowhom = Value
        End Set
    End Property
    Private mvarCollectionAmount As Decimal 'local copy
    Public Property CollectionAmount() As Decimal
        Get
            CollectionAmount = mvarCollectionAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCollectionAmount = Value
        End Set
    End Property
    Private mvarNextCallDate As Object 'local copy
    Public Property NextCallDate() As Object
        Get
            NextCallDate = mvarNextCallDate
        End Get
        Set(ByVal Value As Object)
            mvarNextCallDate = Value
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
    Private mvarstatus As Short 'local copy
    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal Value As Short)
            mvarstatus = Value
        End Set
    End Property
    Private mvaropr As Integer 'local copy
    Public Property opr() As Short
        Get
            opr = mvaropr
        End Get
        Set(ByVal Value As Short)
            mvaropr = Value
        End Set
    End Property
    Private mvarentrynode As Integer 'local copy
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarentrynode
        End Get
        Set(ByVal Value As Integer)
            mvarentrynode = Value
        End Set
    End Property
    Private mvarAcNo As Long 'local copy
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property
    Public message As String

    Public AddEdit As AcAddEditEnum

    ''' <summary>
    ''' Table most recently loaded or saved; every read and write works on Rows(0) only.
    ''' </summary>
    Private rsMain As DataTable
    'to fill properties from recordset
    Private Sub FillProperties()
        ' Copies Rows(0) into the properties and turns DBNull into 0 or "" for every column except
        ' the two dates, which are copied as they are so a null date stays DBNull.Value; an empty
        ' table raises an error, which is rethrown wrapped.
        Try
            With rsMain
                ' IIf evaluates both branches and yields Object, which Option Strict Off converts
                ' to the property type, so a DBNull Collid becomes 0 and a stored 17 stays 17.
                Collid = IIf(IsDBNull(.Rows(0).Item("Collid")), 0, .Rows(0).Item("Collid"))
                Batchid = IIf(IsDBNull(.Rows(0).Item("Batchid")), 0, .Rows(0).Item("Batchid"))
                VisitDate = .Rows(0).Item("VisitDate")
                Meettowhom = IIf(IsDBNull(.Rows(0).Item("Meettowhom")), "", .Rows(0).Item("Meettowhom"))
                CollectionAmount = IIf(IsDBNull(.Rows(0).Item("CollectionAmount")), 0, .Rows(0).Item("CollectionAmount"))
                NextCallDate = .Rows(0).Item("NextCallDate")
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                status = IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status"))
                opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into Rows(0); Collid is not written, so the row keeps the key it
    ''' was loaded or created with.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Batchid") = Batchid
                ' A date that IsDateNull treats as empty is stored as DBNull.Value rather than as
                ' a date.
                If IsDateNull(VisitDate) Then
                    .Rows(0).Item("VisitDate") = DBNull.Value
                Else
                    .Rows(0).Item("VisitDate") = VisitDate
                End If
                .Rows(0).Item("Meettowhom") = Meettowhom
                .Rows(0).Item("CollectionAmount") = CollectionAmount
                If IsDateNull(NextCallDate) Then
                    .Rows(0).Item("NextCallDate") = DBNull.Value
                Else
                    .Rows(0).Item("NextCallDate") = NextCallDate
                End If
                .Rows(0).Item("Remarks") = Remarks
                .Rows(0).Item("status") = status
                .Rows(0).Item("Opr") = opr
                .Rows(0).Item("EntryNode") = EntryNode
                .Rows(0).Item("AcNo") = AcNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    'common for all module in all project
    Public Function GetRecord(ByVal pCollid As Integer) As Boolean
        ' Returns False and sets message when no row matches. Any data-layer error is
        ' rethrown, wrapped by LANVOVEXError.
        Try
            Dim dAcMast As New Solroza.Banking.CBS.CBSData.dCollectorWorkDetail
            rsMain = dAcMast.GetRecord(pCollid, "")

            ' Only a nonempty table is copied into the properties; when nothing matches, the
            ' properties keep their earlier values.
            If Not rsMain.Rows.Count = 0 Then
                FillProperties()
                GetRecord = True
            Else
                message = "Record Not Found"
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    'common for all module in all project
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim flag As Boolean
        message = ""
        Try
            Dim dAcMast As New Solroza.Banking.CBS.CBSData.dCollectorWorkDetail
            If rsMain Is Nothing Then rsMain = New DataTable

            ' For an insert, GetRecord(0) reloads rsMain from the data layer to get a table with
            ' the record's columns, and a blank row is appended for FillRs to fill; for an update,
            ' the row loaded by an earlier GetRecord is edited in place.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                Dim aRow As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(aRow)
            End If

            FillRs()
            ' The data class's return value becomes this method's result.
            flag = dAcMast.InsertUpdateRecord(rsMain)
            ' Reads the saved row back so the properties match whatever the data layer left in the
            ' table after saving.
            FillProperties()
            dAcMast = Nothing
            Return flag
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
