' Holds one row from dWaiveCharges as typed properties and copies it between those properties and
' a DataTable. GetRecord fetches the row by its Auto key into rsMain and fills the properties from
' row 0. InsertUpdateRecord writes the properties back into row 0, passes the table to the data
' object to save, and refreshes the properties when the save reports success. Both directions
' share rsMain.Rows(0), so an update needs a successful GetRecord first. Auto and DailyAuto are
' written unchanged, while other numeric and text fields turn empty values into DBNull, and the
' two date properties pass through GetDateForDB both ways.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bWaiveCharges
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bWaiveCharges"

    ''' <summary>
    ''' Table from the last GetRecord call. Only its first row is read or written by FillProperties
    ''' and FillRs, and the whole table is what InsertUpdateRecord saves.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Business message set when GetRecord finds no row. It is not reset by later successful calls,
    ''' so check it only after a False result.
    ''' </summary>
    Public strError As String


    Private mvarAuto As Integer
    ''' <summary>
    ''' Key that GetRecord looks up. Unlike the other numeric fields, FillRs writes it unchanged, so
    ''' 0 is stored as 0 and not as DBNull.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property


    Private mvarBranchCode As Integer
    Public Property Branchcode() As Integer
        Get
            Branchcode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Private mvarAcNo As Double
    Public Property Acno() As Double
        Get
            Acno = mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property

    ''' <summary>
    ''' Held as Object, not Date, because both FillProperties and FillRs pass it through
    ''' GetDateForDB. The property therefore holds whatever that helper returns. DailyTrnDate below
    ''' follows the same path.
    ''' </summary>
    Private mvarTrndate As Object
    Public Property Trndate() As Object
        Get
            Trndate = mvarTrndate
        End Get
        Set(ByVal value As Object)
            mvarTrndate = value
        End Set
    End Property

    ''' <summary>
    ''' Written to the row as is, like Auto, so 0 stays 0 in the column. A DBNull read back still
    ''' becomes 0.
    ''' </summary>
    Private mvarDailyAuto As Integer
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal value As Integer)
            mvarDailyAuto = value
        End Set
    End Property


    Private mvarDailyTrnDate As Object
    Public Property DailyTrnDate() As Object
        Get
            DailyTrnDate = mvarDailyTrnDate
        End Get
        Set(ByVal value As Object)
            mvarDailyTrnDate = value
        End Set
    End Property

    Private mvarAmount As Decimal
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Private mvarRevChgAmt As Decimal
    Public Property RevChgAmt() As Decimal
        Get
            RevChgAmt = mvarRevChgAmt
        End Get
        Set(ByVal value As Decimal)
            mvarRevChgAmt = value
        End Set
    End Property


    ''' <summary>
    ''' An empty string and DBNull map to each other. FillRs stores "" as DBNull, and FillProperties
    ''' reads DBNull back as "".
    ''' </summary>
    Private mvarRemarks As String
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    Private mvarOpr As Short
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As Short)
            mvarOpr = value
        End Set
    End Property


    Private mvarentryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarentryNode
        End Get
        Set(ByVal value As Integer)
            mvarentryNode = value
        End Set
    End Property


    Private mvarSpr As Short
    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal value As Short)
            mvarSpr = value
        End Set
    End Property

    Private mvarAuthoNode As Integer
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal value As Integer)
            mvarAuthoNode = value
        End Set
    End Property


    ''' <summary>
    ''' Short field. A zero is stored as DBNull, and a stored NULL or 0 both read back as 0, so the
    ''' two cannot be told apart here. Spr and Authorised behave the same way.
    ''' </summary>
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property


    Private mvarAuthorised As Short
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property



    ''' <summary>
    ''' Data object created with this instance and shared by GetRecord and InsertUpdateRecord. The
    ''' ReadOnly property below only returns it.
    ''' </summary>
    Private _ObjData As New dWaiveCharges
    Private ReadOnly Property ObjData() As dWaiveCharges
        Get
            ObjData = _ObjData
        End Get
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. DBNull becomes 0 for numbers and "" for Remarks.
    ''' Nothing is done when rsMain is Nothing, and GetRecord checks for an empty table before
    ''' calling here.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    ' IIf returns Object, and the conversion to each property type happens at run
                    ' time. A value too large for a Short column such as Status throws and is
                    ' rethrown through LANVOVEXError.
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    Branchcode = IIf(IsDBNull(.Item("Branchcode")), 0, .Item("Branchcode"))
                    Acno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                    ' The date columns skip the IsDBNull test used by the other columns. Any
                    ' DBNull handling for them happens inside GetDateForDB.
                    Trndate = GetDateForDB(.Item("Trndate"))
                    DailyAuto = IIf(IsDBNull(.Item("DailyAuto")), 0, .Item("DailyAuto"))
                    DailyTrnDate = GetDateForDB(.Item("DailyTrnDate"))
                    Amount = IIf(IsDBNull(.Item("Amount")), 0, .Item("Amount"))
                    RevChgAmt = IIf(IsDBNull(.Item("RevChgAmt")), 0, .Item("RevChgAmt"))
                    Remarks = IIf(IsDBNull(.Item("Remarks")), "", .Item("Remarks"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                    Spr = IIf(IsDBNull(.Item("Spr")), 0, .Item("Spr"))
                    AuthoNode = IIf(IsDBNull(.Item("AuthoNode")), 0, .Item("AuthoNode"))
                    Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                    Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties, writing into row 0 of rsMain. Most zero or empty values are
    ''' stored as DBNull so that FillProperties maps them back to 0 or "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' Auto and DailyAuto bypass the zero-to-DBNull rule. A new record with Auto 0
                ' writes 0 into that column.
                .Item("Auto") = Auto
                .Item("Branchcode") = IIf(Branchcode = 0, DBNull.Value, Branchcode)
                .Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Item("Trndate") = GetDateForDB(Trndate)
                .Item("DailyAuto") = DailyAuto
                .Item("DailyTrnDate") = GetDateForDB(DailyTrnDate)
                .Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Item("RevChgAmt") = IIf(RevChgAmt = 0, DBNull.Value, RevChgAmt)
                .Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False with strError set when the data object returns Nothing or no rows. Otherwise
    ''' it fills the properties from the first row and returns True.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            rsMain = ObjData.GetRecord(pAuto, Nothing)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Update mode reuses the table left by the last GetRecord, while Insert mode first builds a
    ''' table with a blank row. A False result from the data object is returned without touching the
    ''' properties.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpDateMode As DataUpdateEnum) As Boolean
        Dim blnFlag As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable()
            End If
            If UpDateMode = DataUpdateEnum.Insert Then
                ' Result and strError are ignored. The call is made for the table it leaves in
                ' rsMain. FillRs fills Rows(0), so the appended row receives the values only when
                ' the table for key 0 has no rows.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            blnFlag = ObjData.InsertUpdateRecord(rsMain)

            If blnFlag Then
                ' Reloads the properties from row 0 so they match the row as the data object left
                ' it after saving.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

        Return blnFlag
    End Function
End Class
