' Moves one field-visit row between a DataTable from dFieldOffWorkDetail and typed properties,
' keyed by Fieldid. GetRecord fills rsMain and copies its first row into the properties through
' FillProperties. InsertUpdateRecord writes the properties into that first row with FillRs, hands
' the table to the data class to save, then reads the row back. An update relies on rsMain already
' holding a row from GetRecord, while an insert appends a new row first.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bFieldOffWorkDetail
    Inherits BusinessCommon
    ''' <summary>
    ''' Every Catch in the class passes this name, together with the method name, to LANVOVEXError.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bFieldOffWorkDetail"

    ''' <summary>
    ''' FillRs never writes this value, so it does not decide which row a save affects.
    ''' </summary>
    Private mvarFieldid As Integer
    Public Property Fieldid() As Integer
        Get
            Fieldid = mvarFieldid
        End Get
        Set(ByVal Value As Integer)
            mvarFieldid = Value
        End Set
    End Property

    Private mvarBatchid As Integer
    Public Property Batchid() As Integer
        Get
            Batchid = mvarBatchid
        End Get
        Set(ByVal Value As Integer)
            mvarBatchid = Value
        End Set
    End Property

    ''' <summary>
    ''' VisitDate and NextCallDate are Object so they can hold DBNull.Value read from the row.
    ''' </summary>
    Private mvarVisitDate As Object
    Public Property VisitDate() As Object
        Get
            VisitDate = mvarVisitDate
        End Get
        Set(ByVal Value As Object)
            mvarVisitDate = Value
        End Set
    End Property

    Private mvarMeettowhom As String
    Public Property Meettowhom() As String
        Get
            Meettowhom = mvarMeettowhom
        End Get
        Set(ByVal Value As String)
            mvarMeettowhom = Value
        End Set
    End Property

    Private mvarVisitPeriod As String
    Public Property VisitPeriod() As String
        Get
            VisitPeriod = mvarVisitPeriod
        End Get
        Set(ByVal Value As String)
            mvarVisitPeriod = Value
        End Set
    End Property

    ''' <summary>
    ''' A null column loads as 0, so after GetRecord a missing amount and a zero amount look the
    ''' same.
    ''' </summary>
    Private mvarCollectionAmount As Decimal
    Public Property CollectionAmount() As Decimal
        Get
            CollectionAmount = mvarCollectionAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCollectionAmount = Value
        End Set
    End Property

    Private mvarNextCallDate As Object
    Public Property NextCallDate() As Object
        Get
            NextCallDate = mvarNextCallDate
        End Get
        Set(ByVal Value As Object)
            mvarNextCallDate = Value
        End Set
    End Property

    Private mvarRemarks As String
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Private mvarstatus As Short
    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal Value As Short)
            mvarstatus = Value
        End Set
    End Property

    Private mvaropr As Integer
    ''' <summary>
    ''' The backing field is Integer but the property is Short, so only values from -32768 to 32767
    ''' pass through.
    ''' </summary>
    Public Property opr() As Short
        Get
            opr = mvaropr
        End Get
        Set(ByVal Value As Short)
            mvaropr = Value
        End Set
    End Property

    Private mvarentrynode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarentrynode
        End Get
        Set(ByVal Value As Integer)
            mvarentrynode = Value
        End Set
    End Property

#Region " Custom Mapped Fields "
    Private mvarAcNo As Long 'NUMBER(13)
    ''' <summary>
    ''' A Long holds any numeric(13) value, up to 9,999,999,999,999.
    ''' </summary>
    Public Property AcNo() As Long
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' GetRecord sets this on an empty lookup and InsertUpdateRecord clears it at entry. Nothing
    ''' here resets it after the GetRecord(0) call on insert, so it can still read "Record Not
    ''' Found" when the save returns.
    ''' </summary>
    Public message As String
    Public AddEdit As AcAddEditEnum

    ''' <summary>
    ''' This is the table shared by all four methods, and only Rows(0) is touched.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Needs at least one row in rsMain. Null numbers become 0 and null strings become "", while
    ''' the two date columns are copied as they are, DBNull included.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                Fieldid = IIf(IsDBNull(.Rows(0)("Fieldid")), 0, .Rows(0)("Fieldid")) 'int(10)
                Batchid = IIf(IsDBNull(.Rows(0)("Batchid")), 0, .Rows(0)("Batchid")) 'int(10)
                VisitDate = .Rows(0)("VisitDate") 'datetime(8)
                Meettowhom = IIf(IsDBNull(.Rows(0)("Meettowhom")), "", .Rows(0)("Meettowhom")) 'char(50)
                VisitPeriod = IIf(IsDBNull(.Rows(0)("VisitPeriod")), "", .Rows(0)("VisitPeriod")) 'char(10)
                CollectionAmount = IIf(IsDBNull(.Rows(0)("CollectionAmount")), 0, .Rows(0)("CollectionAmount")) 'decimal(18)
                NextCallDate = .Rows(0)("NextCallDate") 'datetime(8)
                Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks")) 'char(200)
                status = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status")) 'smallint(2)
                opr = IIf(IsDBNull(.Rows(0)("Opr")), 0, .Rows(0)("Opr")) 'smallint(2)
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode")) 'int(10)
                AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo")) 'numeric(13)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Every written column comes from a property, and both dates are sent as DBNull when
    ''' IsDateNull judges them empty.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Batchid") = Batchid 'int(10)
                If IsDateNull(VisitDate) Then
                    .Rows(0)("VisitDate") = DBNull.Value 'datetime(8)
                Else
                    .Rows(0)("VisitDate") = VisitDate 'datetime(8)
                End If
                .Rows(0)("Meettowhom") = Meettowhom 'char(50)
                .Rows(0)("VisitPeriod") = VisitPeriod 'char(10)
                .Rows(0)("CollectionAmount") = CollectionAmount 'decimal(18)
                If IsDateNull(NextCallDate) Then
                    .Rows(0)("NextCallDate") = DBNull.Value 'datetime(8)
                Else
                    .Rows(0)("NextCallDate") = NextCallDate 'datetime(8)
                End If
                .Rows(0)("Remarks") = Remarks 'char(200)
                .Rows(0)("status") = status 'smallint(2)
                .Rows(0)("Opr") = opr 'smallint(2)
                .Rows(0)("EntryNode") = EntryNode 'int(10)
                .Rows(0)("AcNo") = AcNo 'numeric(13)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' rsMain is replaced by the lookup result even when it is empty. In that case the properties
    ''' keep their earlier values and False is returned.
    ''' </summary>
    Public Function GetRecord(ByVal pFieldid As Integer) As Boolean

        Try
            Dim objData As New dFieldOffWorkDetail
            rsMain = objData.GetRecord(pFieldid, "")
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            Else
                message = "Record Not Found"
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is only read here even though it is ByRef. An update with no prior GetRecord
    ''' leaves an empty table, so FillRs fails at Rows(0) and the error comes back wrapped.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        message = ""
        Try
            Dim objData As New dFieldOffWorkDetail
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The new row gets the columns of the table returned for id 0. Because FillRs
                ' writes Rows(0), the added row is the one filled only when that lookup came back
                ' empty.
                GetRecord(0)
                Dim dtrow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dtrow)
            End If
            FillRs()
            Dim b As Boolean = objData.InsertUpdateRecord(rsMain)
            ' Reads the saved row back so the properties reflect any values
            ' objData.InsertUpdateRecord left in the table.
            FillProperties()
            objData = Nothing
            Return b
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function

End Class
