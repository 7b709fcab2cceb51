' Holds one charge record for an account as typed properties and moves it to and from a DataTable
' supplied by the dChgAppAcWithZeroBal data object. GetRecord loads the table into rsMain and
' copies row 0 into the properties, while InsertUpdateRecord copies the properties back into row 0
' and passes the table to the data object to save. Zero numbers and DBNull columns are treated as
' the same value in both directions. Each method rethrows any failure through LANVOVEXError,
' tagged with the method name and gModuleName.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bChgAppAcWithZeroBal
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChgAppAcWithZeroBal"

    ''' <summary>
    ''' Table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only its first row
    ''' is ever read or written.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Only GetRecord sets this, when no row comes back; callers should read it after a False
    ''' result.
    ''' </summary>
    Public strError As String

    Private WithEvents _
        objData As New Solroza.Banking.CBS.CBSData.dChgAppAcWithZeroBal

    Private mvarAuto As Integer
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(value As Integer)
            mvarAuto = value
        End Set
    End Property
    Private mvarAcno As Double
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(value As Double)
            mvarAcno = value
        End Set
    End Property
    Private mvarChargesAmount As Decimal
    Public Property ChargesAmount() As Decimal
        Get
            ChargesAmount = mvarChargesAmount
        End Get
        Set(value As Decimal)
            mvarChargesAmount = value
        End Set
    End Property
    Private mvarChargesNo As Integer
    Public Property ChargesNo() As Integer
        Get
            ChargesNo = mvarChargesNo
        End Get
        Set(value As Integer)
            mvarChargesNo = value
        End Set
    End Property
    Private mvarChargesPattern As Integer
    Public Property ChargesPattern() As Integer
        Get
            ChargesPattern = mvarChargesPattern
        End Get
        Set(value As Integer)
            mvarChargesPattern = value
        End Set
    End Property
    Private mvarChargesApplyDate As Object
    Public Property ChargesApplyDate() As Object
        Get
            ChargesApplyDate = mvarChargesApplyDate
        End Get
        Set(value As Object)
            mvarChargesApplyDate = value
        End Set
    End Property
    Private mvarOPR As Integer
    Public Property OPR() As Integer
        Get
            OPR = mvarOPR
        End Get
        Set(value As Integer)
            mvarOPR = value
        End Set
    End Property
    Private mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(value As Integer)
            mvarEntryNode = value
        End Set
    End Property
    Private mvarEntryDate As Object
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(value As Object)
            mvarEntryDate = value
        End Set
    End Property
    
    ''' <summary>
    ''' FillProperties : Procedure to set the properties from the recordset
    ''' </summary>
    Private Sub FillProperties()
        ' Skips silently when nothing has been loaded, but a table with no rows makes Rows(0)
        ' throw, and the error is wrapped below.
        If rsMain Is Nothing = False Then
            With rsMain.Rows(0)
                Try
                    ' DBNull becomes 0 for every numeric column, so a null Auto and a stored 0
                    ' both read back as 0.
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    Acno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                    ChargesAmount = IIf(IsDBNull(.Item("ChargesAmount")), 0, .Item("ChargesAmount"))
                    ChargesNo = IIf(IsDBNull(.Item("ChargesNo")), 0, .Item("ChargesNo"))
                    ChargesPattern = IIf(IsDBNull(.Item("ChargesPattern")), 0, .Item("ChargesPattern"))
                    ChargesApplyDate = GetDateForDB(.Item("ChargesApplyDate"))
                    OPR = IIf(IsDBNull(.Item("OPR")), 0, .Item("OPR"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                    EntryDate = GetDateForDB(.Item("EntryDate"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' FillRs : Procedure to set the values into the recordset
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Assumes rsMain already has a row 0 and the named columns; a fresh empty DataTable
            ' fails here and the error is wrapped.
            With rsMain.Rows(0)
                ' Mirror of FillProperties: 0 is written as DBNull, so setting ChargesAmount to 0
                ' stores null, which later reads back as 0.
                .Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                .Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Item("ChargesAmount") = IIf(ChargesAmount = 0, DBNull.Value, ChargesAmount)
                .Item("ChargesNo") = IIf(ChargesNo = 0, DBNull.Value, ChargesNo)
                .Item("ChargesPattern") = IIf(ChargesPattern = 0, DBNull.Value, ChargesPattern)
                .Item("ChargesApplyDate") = GetDateForDB(ChargesApplyDate)
                .Item("OPR") = IIf(OPR = 0, DBNull.Value, OPR)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("EntryDate") = GetDateForDB(EntryDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    
    ''' <summary>
    ''' GetRecord : Function to get a record
    ''' </summary>
    Public Function GetRecord( _
            ByVal pAuto As Integer _
            ) As Boolean
        Try
            rsMain = objData.GetRecord(pAuto)
            ' A Nothing table and an empty table are both reported as not found, so FillProperties
            ' never runs without a row.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' InsertUpdateRecord : Function to save the record
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        InsertUpdateRecord = False
        Try
            ' Creates an empty table with no columns when nothing was loaded earlier.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            ' In Update mode the table is reloaded through GetRecord(0) and its Boolean result is
            ' ignored; a blank row is then appended, and FillRs writes into whichever row is
            ' first.
            If UpdateMode = DataUpdateEnum.Update Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            ' The result from the data object becomes this function's return value, which stays
            ' False if an exception is thrown first.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                ' After a successful save the properties are reloaded from row 0, so they show the
                ' stored values with nulls turned back into 0.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' GetList : Get the List of Records
    ''' </summary>
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            ' Returns the data object's table unchanged; GetList neither reads nor changes rsMain.
            GetList = objData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
