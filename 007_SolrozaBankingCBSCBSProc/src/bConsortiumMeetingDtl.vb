' Holds one consortium meeting detail record (meeting date, who held it, remarks, next meeting
' date) in properties, and moves it to and from the first row of a DataTable from the
' dConsortiumMeetingDtl data class. GetRecord fetches by key into rsMain and fills the properties.
' InsertUpdateRecord writes the properties back into that row through FillRs, saves through the
' data class, and then re-reads the row. GetList returns a per-account table from the data class,
' and errors are rethrown through LANVOVEXError.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bConsortiumMeetingDtl
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bConsortiumMeetingDtl"

    Private mvarAuto As Integer
    Private mvarAcno As Double
    ''' <summary>
    ''' Typed as Object so it can hold DBNull as well as a date. FillProperties and FillRs copy it
    ''' without conversion, and the same applies to mvarNextMeetingdate.
    ''' </summary>
    Private mvarmeetingdate As Object
    Private mvarMeetingBy As String
    Private mvarRemarks As String
    Private mvarNextMeetingdate As Object
    Private mvarOpr As Short
    Private mvarEntryNode As Integer
    ''' <summary>
    ''' Set to "Record Not Found" by GetRecord when nothing is fetched, and cleared at the start of
    ''' InsertUpdateRecord.
    ''' </summary>
    Public message As String
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' Table from the last GetRecord; only Rows(0) is read or written by the fill methods.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property Meetingdate() As Object
        Get
            Meetingdate = mvarmeetingdate
        End Get
        Set(ByVal Value As Object)
            mvarmeetingdate = Value
        End Set
    End Property
    Public Property MeetingBy() As String
        Get
            MeetingBy = mvarMeetingBy
        End Get
        Set(ByVal Value As String)
            mvarMeetingBy = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    Public Property NextMeetingdate() As Object
        Get
            NextMeetingdate = mvarNextMeetingdate
        End Get
        Set(ByVal Value As Object)
            mvarNextMeetingdate = Value
        End Set
    End Property
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Requires rsMain to hold at least one row. The two dates are copied raw, so a null date stays
    ''' DBNull, while a null MeetingBy or Remarks becomes an empty string.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("Auto"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("acno")) = True, 0, .Rows(0).Item("acno"))
                Meetingdate = .Rows(0).Item("Meetingdate")
                MeetingBy = IIf(IsDBNull(.Rows(0).Item("MeetingBy")) = True, "", .Rows(0).Item("MeetingBy"))
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")) = True, "", .Rows(0).Item("Remarks"))
                NextMeetingdate = .Rows(0).Item("NextMeetingdate")
                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")) = True, 0, .Rows(0).Item("Opr"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")) = True, 0, .Rows(0).Item("EntryNode"))


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Auto is not written, so the key comes from the row itself. Strings are written as they are,
    ''' so a MeetingBy that loaded as DBNull (and became "") is saved back as an empty string, while
    ''' null dates go back as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("AcNo") = AcNo
                .Rows(0).Item("Meetingdate") = Meetingdate
                .Rows(0).Item("MeetingBy") = MeetingBy
                .Rows(0).Item("Remarks") = Remarks
                .Rows(0).Item("NextMeetingdate") = NextMeetingdate
                .Rows(0).Item("Opr") = Opr
                .Rows(0).Item("EntryNode") = EntryNode


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The Auto parameter shadows the property here. An empty result still replaces rsMain, leaves
    ''' the properties unchanged and returns False.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer) As Boolean
        Dim objData As dConsortiumMeetingDtl
        Try
            objData = New dConsortiumMeetingDtl
            rsMain = objData.GetRecord(Auto, "")
            If rsMain.Rows.Count <> 0 Then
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
    ''' Saves rsMain, then reloads the properties from Rows(0) so values the save leaves there,
    ''' such as Auto, reach the caller. In update mode a prior GetRecord is required, because
    ''' a new DataTable has no columns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim isSuccess As Boolean
        Dim lrow As DataRow
        message = ""
        Dim objData As dConsortiumMeetingDtl
        Try
            objData = New dConsortiumMeetingDtl
            If rsMain Is Nothing Then rsMain = New DataTable
            ' In insert mode rsMain becomes the table for key 0 with a blank row appended.
            ' FillRs writes Rows(0), which is the new row only when that table was empty.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                lrow = rsMain.NewRow
                rsMain.Rows.Add(lrow)
            End If
            FillRs()
            ' The properties are reloaded on the next line whether this returns True or False, as
            ' long as it does not throw.
            isSuccess = objData.InsertUpdateRecord(rsMain)
            FillProperties()
            objData = Nothing
            Return isSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data class's table for the account number unchanged; rsMain and the properties
    ''' are not touched.
    ''' </summary>
    Public Function GetList(ByVal pAcno As Double) As DataTable
        Dim objData As New dConsortiumMeetingDtl
        Try
            Return objData.GetList(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
