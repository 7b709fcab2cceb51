' Holds one loan guarantee record, keyed by a Double account number, with its guarantor, amounts,
' mark and claim details and authorisation fields. GetRecord loads the row through dLoanGuarantee
' into rsMain and copies row 0 into the properties. InsertUpdateRecord copies the properties back
' into row 0 before it hands the table to the same data class. Reading and writing are not
' symmetric: nulls become 0 or an empty string on the way in, and most zero or empty values become
' DBNull on the way out, while the date fields stay Objects so a null date passes through
' unchanged. GetList and GetUnauthorisedList only pass on DataTables from the data layer.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bLoanGuarantee
    Inherits BusinessCommon
#Region "Class and DB variables "
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanGuarantee"
    Public message As String
    Public AddEdit         As AcAddEditEnum
    ''' <summary>
    ''' Table from the last GetRecord. FillProperties, FillRs and InsertUpdateRecord all act on its
    ''' first row, so an update needs a row that is already loaded.
    ''' </summary>
    Private rsMain As DataTable
#End Region
#Region "Properties Procedure"
    Private mvarAcno As Double 'local copy
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property


    Private mvarGuaranteedby As Integer 'local copy
    Public Property Guaranteedby() As Integer
        Get
            Guaranteedby = mvarGuaranteedby
        End Get
        Set(ByVal value As Integer)
            mvarGuaranteedby = value
        End Set
    End Property


    Private mvarGuaranteeAmount As Decimal 'local copy
    Public Property GuaranteeAmount() As Decimal
        Get
            GuaranteeAmount = mvarGuaranteeAmount
        End Get
        Set(ByVal value As Decimal)
            mvarGuaranteeAmount = value
        End Set
    End Property


    Private mvarMarkby As Short 'local copy
    Public Property Markby() As Short
        Get
            Markby = mvarMarkby
        End Get
        Set(ByVal value As Short)
            mvarMarkby = value
        End Set
    End Property


    Private mvarMarkNode As Integer 'local copy
    Public Property MarkNode() As Integer
        Get
            MarkNode = mvarMarkNode
        End Get
        Set(ByVal value As Integer)
            mvarMarkNode = value
        End Set
    End Property


    ''' <summary>
    ''' Declared with no type, so it is Object like its property; it can hold a date, DBNull or
    ''' Nothing exactly as taken from the row.
    ''' </summary>
    Private mvarMarkDate
    Public Property MarkDate() As Object
        Get
            MarkDate = mvarMarkDate
        End Get
        Set(ByVal value As Object)
            mvarMarkDate = value
        End Set
    End Property


    Private mvarMarkStatus As Short 'local copy
    Public Property MarkStatus() As Short
        Get
            MarkStatus = mvarMarkStatus
        End Get
        Set(ByVal value As Short)
            mvarMarkStatus = value
        End Set
    End Property


    ''' <summary>
    ''' Object for the same reason as MarkDate, so a null ClaimDate stays DBNull and is not turned
    ''' into 0.
    ''' </summary>
    Private mvarClaimDate
    Public Property ClaimDate() As Object
        Get
            ClaimDate = mvarClaimDate
        End Get
        Set(ByVal value As Object)
            mvarClaimDate = value
        End Set
    End Property


    Private mvarClaimAmount As Decimal 'local copy
    Public Property ClaimAmount() As Decimal
        Get
            ClaimAmount = mvarClaimAmount
        End Get
        Set(ByVal value As Decimal)
            mvarClaimAmount = value
        End Set
    End Property


    Private mvarClaimRemarks As String 'local copy
    Public Property ClaimRemarks() As String
        Get
            ClaimRemarks = mvarClaimRemarks
        End Get
        Set(ByVal value As String)
            mvarClaimRemarks = value
        End Set
    End Property


    Private mvaropr As Short 'local copy
    Public Property opr() As Short
        Get
            opr = mvaropr
        End Get
        Set(ByVal value As Short)
            mvaropr = value
        End Set
    End Property


    Private mvarEntryNode As Integer 'local copy
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property


    Private mvarSpr As Short 'local copy
    Public Property spr() As Short
        Get
            spr = mvarSpr
        End Get
        Set(ByVal value As Short)
            mvarSpr = value
        End Set
    End Property


    Private mvarAuthonode As Integer 'local copy
    Public Property Authonode() As Integer
        Get
            Authonode = mvarAuthonode
        End Get
        Set(ByVal value As Integer)
            mvarAuthonode = value
        End Set
    End Property


    Private mvarStatus As Short 'local copy
    Public Property status() As Short
        Get
            status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property


    Private mvarAuthorised As Short 'local copy
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property


    Private mvarDailyAuto As Integer 'local copy
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal value As Integer)
            mvarDailyAuto = value
        End Set
    End Property


    Private mvartrndate
    Public Property trndate() As Object
        Get
            trndate = mvartrndate
        End Get
        Set(ByVal value As Object)
            mvartrndate = value
        End Set
    End Property


    Private mvarTdbatchnumber As Integer 'local copy
    Public Property Tdbatchnumber() As Integer
        Get
            Tdbatchnumber = mvarTdbatchnumber
        End Get
        Set(ByVal value As Integer)
            mvarTdbatchnumber = value
        End Set
    End Property

#End Region
#Region "Property fill and read Procedure"
    ''' <summary>
    ''' Copies row 0 into the properties. Numeric columns turn DBNull into 0 and ClaimRemarks turns
    ''' it into "", while MarkDate, ClaimDate and trndate are copied raw and may hold DBNull. With
    ''' no row, Rows(0) throws and the error is rethrown through LANVOVEXError; a value that does
    ''' not fit its property type fails the same way.
    ''' </summary>
    Private Sub FillProperties()
        ''*****************************************************************
        '' This will fill the Class properties from the Recordsets.
        ''*****************************************************************
        Try
            With rsMain
                Me.AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                Me.Guaranteedby = IIf(IsDBNull(.Rows(0).Item("Guaranteedby")), 0, .Rows(0).Item("Guaranteedby"))
                Me.GuaranteeAmount = IIf(IsDBNull(.Rows(0).Item("GuaranteeAmount")), 0, .Rows(0).Item("GuaranteeAmount"))
                Me.Markby = IIf(IsDBNull(.Rows(0).Item("Markby")), 0, .Rows(0).Item("Markby"))
                Me.MarkNode = IIf(IsDBNull(.Rows(0).Item("MarkNode")), 0, .Rows(0).Item("MarkNode"))
                ' No IIf here: the Object property keeps DBNull as it is, and FillRs later hands
                ' it to IsDateNull.
                Me.MarkDate = .Rows(0).Item("MarkDate")
                Me.MarkStatus = IIf(IsDBNull(.Rows(0).Item("MarkStatus")), 0, .Rows(0).Item("MarkStatus"))
                Me.ClaimDate = .Rows(0).Item("ClaimDate")
                Me.ClaimAmount = IIf(IsDBNull(.Rows(0).Item("ClaimAmount")), 0, .Rows(0).Item("ClaimAmount"))
                Me.ClaimRemarks = IIf(IsDBNull(.Rows(0).Item("ClaimRemarks")), "", .Rows(0).Item("ClaimRemarks"))
                Me.opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Me.EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                Me.spr = IIf(IsDBNull(.Rows(0).Item("spr")), 0, .Rows(0).Item("spr"))
                Me.Authonode = IIf(IsDBNull(.Rows(0).Item("Authonode")), 0, .Rows(0).Item("Authonode"))
                Me.status = IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status"))
                Me.Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Me.DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
                Me.trndate = .Rows(0).Item("trndate")
                Me.Tdbatchnumber = IIf(IsDBNull(.Rows(0).Item("Tdbatchnumber")), 0, .Rows(0).Item("Tdbatchnumber"))

            End With
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0 for saving. Most numeric fields store DBNull for 0: a
    ''' GuaranteeAmount of 0 is saved as null and 2500 as 2500, so a null that FillProperties read
    ''' as 0 is written back as null. AcNo, MarkStatus, Opr, EntryNode, status and authorised are
    ''' written as they are, so 0 stays 0 in those columns.
    ''' </summary>
    Private Sub FillRs()
        ''*************************************************************
        '' This will fill the Record Set before Updation
        ''*************************************************************
        Try
            With rsMain
                .Rows(0).Item("AcNo") = AcNo
                ' IIf evaluates both arguments and returns Object, which is why DBNull.Value and
                ' an Integer can share one expression.
                .Rows(0).Item("Guaranteedby") = IIf(Guaranteedby = 0, DBNull.Value, Guaranteedby)
                .Rows(0).Item("GuaranteeAmount") = IIf(GuaranteeAmount = 0, DBNull.Value, GuaranteeAmount)
                .Rows(0).Item("Markby") = IIf(Markby = 0, DBNull.Value, Markby)
                .Rows(0).Item("MarkNode") = IIf(MarkNode = 0, DBNull.Value, MarkNode)
                ' Dates are checked with IsDateNull rather than a zero test. When it is true the
                ' column is set to DBNull; otherwise the column takes GetDateForDB's result.
                If IsDateNull(MarkDate) Then
                    .Rows(0).Item("MarkDate") = DBNull.Value
                Else
                    .Rows(0).Item("MarkDate") = GetDateForDB(MarkDate)
                End If
                .Rows(0).Item("MarkStatus") = MarkStatus
                If IsDateNull(ClaimDate) Then
                    .Rows(0).Item("ClaimDate") = DBNull.Value
                Else
                    .Rows(0).Item("ClaimDate") = GetDateForDB(ClaimDate)
                End If
                .Rows(0).Item("ClaimAmount") = IIf(ClaimAmount = 0, DBNull.Value, ClaimAmount)
                ' In Visual Basic a Nothing string compares equal to "", so both an empty and an
                ' unset ClaimRemarks are saved as DBNull.
                .Rows(0).Item("ClaimRemarks") = IIf(ClaimRemarks = "", DBNull.Value, ClaimRemarks)
                .Rows(0).Item("Opr") = opr
                .Rows(0).Item("EntryNode") = EntryNode
                ' Spr, AuthoNode and authorised differ in case from the names read in
                ' FillProperties. DataTable column lookup falls back to a case-insensitive match,
                ' so they reach the same columns unless the table has names that differ only by
                ' case.
                .Rows(0).Item("Spr") = IIf(spr = 0, DBNull.Value, spr)
                .Rows(0).Item("AuthoNode") = IIf(Authonode = 0, DBNull.Value, Authonode)
                .Rows(0).Item("status") = status
                .Rows(0).Item("authorised") = Authorised
                .Rows(0).Item("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
                If IsDateNull(trndate) Then
                    .Rows(0).Item("trndate") = DBNull.Value
                Else
                    .Rows(0).Item("trndate") = GetDateForDB(trndate)
                End If
                .Rows(0).Item("Tdbatchnumber") = IIf(Tdbatchnumber = 0, DBNull.Value, Tdbatchnumber)

            End With
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region
    Public Function GetRecord(ByVal pAcno As Double) As Boolean
        '**************************************************************
        '   Class       : bLoanGuarantee
        '   Procedure   : GetRecord
        '   Action      : This will get the record from the table based
        '                 on given criteria. The same name properties &
        '                 corresponding database field will get filled
        '                 from the recordset. message will be filled
        '                 as 'Record not Found' if record is missing
        '   Arguments   : Primary Key values
        '   Returns     : True if record found else False
        '**************************************************************
        Try
            Dim objData As New dLoanGuarantee
            ' rsMain is replaced by the returned table even when it is empty, so a lookup that
            ' misses discards any row loaded before.
            rsMain = objData.GetRecord(pAcno, "")
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            Else
                message = "Record Not Found"
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's result. Update mode writes into the row 0 left by an earlier
    ''' successful GetRecord; without that row, Rows(0) fails and the error is rethrown. UpdateMode
    ''' is ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        message = ""
        Try
            Dim dataObj As New dLoanGuarantee
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain with account number 0, so the blank row added next takes the
                ' columns of the table the data layer returns. When nothing matches, message is
                ' left as "Record Not Found", even though it was cleared at the start.
                GetRecord(0)
                Dim r As DataRow = rsMain.NewRow
                rsMain.Rows.Add(r)
            End If
            Call FillRs()
            InsertUpdateRecord = dataObj.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save, so the properties show the row as the data layer left
            ' it, with nulls mapped back to 0, "" or DBNull dates.
            FillProperties()
            dataObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the account number straight to the data layer. Any failure is rethrown through
    ''' LANVOVEXError with this procedure and module name.
    ''' </summary>
    Public Function GetList(ByVal pAcno As Double) As DataTable
        ''*************************************************
        ''   This will fill the Collection object with the
        ''   records from the table. You can take this object
        ''   to any control to display.
        ''*************************************************
        Dim objData As New dLoanGuarantee
        ' objData is created before Try, so a failure while constructing dLoanGuarantee is not
        ' wrapped by LANVOVEXError; only the data layer call is.
        Try
            GetList = objData.GetList(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' Clears only this local reference, and it runs on success and failure alike.
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Hands the branch code to the data layer and returns its table unchanged. As in GetList, the
    ''' data object is built outside Try, so only the call itself is wrapped through LANVOVEXError.
    ''' </summary>
    Public Function GetUnauthorisedList(ByVal pBranchCode As Integer) As DataTable
        ''*************************************************
        ''   This will fill the Collection object with the
        ''   unauthorised records from the table. You can
        ''   take this object to any control to authorise.
        ''*************************************************
        Dim objData As New dLoanGuarantee
        Try
            GetUnauthorisedList = objData.GetUnauthorisedList(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
