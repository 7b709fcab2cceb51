' Holds one statement-by-email record for an account as typed properties and moves it between
' those properties and a DataTable supplied by dStatementByEmail. GetRecord loads that table into
' rsMain and, when it has a row, FillProperties copies row 0 into the properties.
' InsertUpdateRecord goes the other way: FillRs writes the properties into the row and the table
' goes back to the data layer. rsMain is the state these methods share, so an update needs
' GetRecord first to load the row it overwrites. GetList and AddToStatementByEmailHistory only
' forward their arguments to dStatementByEmail, and every failure is rethrown through
' LANVOVEXError with the method's name.
Imports Solroza.Banking.CBS.CBSData

Public Class bStatementByEmail
    Inherits BusinessCommon

    ''' <summary>
    ''' Every method passes this name to LANVOVEXError, so wrapped errors show which class raised them.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bStatementByEmail"
    Private mvarAcno As Double
    Private mvarSTatementDate As Object
    Private mvarFrequency As Integer
    Private mvarOprator As Integer
    Private mvarEntryNode As Integer
    Private mvarEntryDate As Object
    Private mvarStatus As Object
    Private mvarEmailSendDate As Object
    Private mvarIsCreditCard As Short
    Private mvarPaymentDueDate As Object
    Private mvarReportType As Short
    Private mvaremailid As String
    Private mvarSpr As Integer
    Private mvarAuthorised As Short
    Private mvarAuthonode As Integer
    Private mvarAuthoDate As Object
    ''' <summary>
    ''' Backs RefAuto and is read from and written to the row's Auto column.
    ''' </summary>
    Private mvarauto As Integer
    Private mvarAdditionalEmailId As String

    ''' <summary>
    ''' Holds the table last returned by the data layer. FillProperties and FillRs only ever touch
    ''' its first row, and it stays Nothing until GetRecord or the insert path sets it.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property STatementDate() As Object
        Get
            STatementDate = mvarSTatementDate
        End Get
        Set(ByVal value As Object)
            mvarSTatementDate = value
        End Set
    End Property

    Public Property Frequency() As Integer
        Get
            Frequency = mvarFrequency
        End Get
        Set(ByVal value As Integer)
            mvarFrequency = value
        End Set
    End Property

    Public Property Oprator() As Integer
        Get
            Oprator = mvarOprator
        End Get
        Set(ByVal value As Integer)
            mvarOprator = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is an Object, so the getter converts it to Integer. Before any set or load
    ''' that field is Nothing, which converts to 0.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Public Property EmailSendDate() As Object
        Get
            EmailSendDate = mvarEmailSendDate
        End Get
        Set(ByVal value As Object)
            mvarEmailSendDate = value
        End Set
    End Property

    Public Property IsCreditCard() As Short
        Get
            IsCreditCard = mvarIsCreditCard
        End Get
        Set(ByVal value As Short)
            mvarIsCreditCard = value
        End Set
    End Property

    Public Property PaymentDueDate() As Object
        Get
            PaymentDueDate = mvarPaymentDueDate
        End Get
        Set(ByVal value As Object)
            mvarPaymentDueDate = value
        End Set
    End Property

    Public Property ReportType() As Short
        Get
            ReportType = mvarReportType
        End Get
        Set(ByVal value As Short)
            mvarReportType = value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property Authonode() As Integer
        Get
            Authonode = mvarAuthonode
        End Get
        Set(ByVal value As Integer)
            mvarAuthonode = value
        End Set
    End Property

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarAuthoDate = value
        End Set
    End Property

    Public Property RefAuto() As Integer
        Get
            RefAuto = mvarauto
        End Get
        Set(ByVal value As Integer)
            mvarauto = value
        End Set
    End Property

    Public Property Emailid() As String
        Get
            Emailid = mvaremailid
        End Get
        Set(ByVal value As String)
            mvaremailid = value
        End Set
    End Property

    Public Property AdditionalEmailId() As String
        Get
            AdditionalEmailId = mvarAdditionalEmailId
        End Get
        Set(ByVal value As String)
            mvarAdditionalEmailId = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. DBNull numbers become 0 and DBNull strings
    ''' become an empty string, so a null Acno reads as 0 and a null Emailid as "". Date columns go
    ''' through GetDateForDB instead. Any further rows are ignored, and an empty or missing table
    ''' throws, which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        Try
            rsTemp = rsMain
            ' IIf evaluates both arguments before choosing, and each is only a column read. The
            ' chosen Object is converted implicitly to the property's type, so a value that cannot
            ' convert throws.
            Acno = IIf(IsDBNull(rsTemp.Rows(0).Item("Acno")), 0, rsTemp.Rows(0).Item("Acno"))
            STatementDate = GetDateForDB(rsTemp.Rows(0).Item("STatementDate"))
            Frequency = IIf(IsDBNull(rsTemp.Rows(0).Item("Frequency")), 0, rsTemp.Rows(0).Item("Frequency"))
            Oprator = IIf(IsDBNull(rsTemp.Rows(0).Item("Oprator")), 0, rsTemp.Rows(0).Item("Oprator"))
            EntryNode = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryNode")), 0, rsTemp.Rows(0).Item("EntryNode"))
            EntryDate = GetDateForDB(rsTemp.Rows(0).Item("EntryDate"))
            Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status"))
            EmailSendDate = GetDateForDB(rsTemp.Rows(0).Item("EmailSendDate"))
            IsCreditCard = IIf(IsDBNull(rsTemp.Rows(0).Item("IsCreditCard")), 0, rsTemp.Rows(0).Item("IsCreditCard"))
            PaymentDueDate = GetDateForDB(rsTemp.Rows(0).Item("PaymentDueDate"))
            ReportType = IIf(IsDBNull(rsTemp.Rows(0).Item("ReportType")), 0, rsTemp.Rows(0).Item("ReportType"))
            Spr = IIf(IsDBNull(rsTemp.Rows(0).Item("Spr")), 0, rsTemp.Rows(0).Item("Spr"))
            Authorised = IIf(IsDBNull(rsTemp.Rows(0).Item("Authorised")), 0, rsTemp.Rows(0).Item("Authorised"))
            Authonode = IIf(IsDBNull(rsTemp.Rows(0).Item("Authonode")), 0, rsTemp.Rows(0).Item("Authonode"))
            AuthoDate = GetDateForDB(rsTemp.Rows(0).Item("AuthoDate"))
            RefAuto = IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto"))
            Emailid = IIf(IsDBNull(rsTemp.Rows(0).Item("Emailid")), "", rsTemp.Rows(0).Item("Emailid"))
            AdditionalEmailId = IIf(IsDBNull(rsTemp.Rows(0).Item("AdditionalEmailId")), "", rsTemp.Rows(0).Item("AdditionalEmailId"))
            rsTemp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0 of rsMain, the reverse of FillProperties. rsMain must
    ''' already hold a row, so this runs only after GetRecord or the insert path has supplied one.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Zero is written as 0 rather than DBNull, so a null column read as 0 by
                ' FillProperties is saved back as 0.
                .Rows(0).Item("Acno") = IIf(Acno = 0, 0, Acno)
                .Rows(0).Item("STatementDate") = GetDateForDB(STatementDate)
                .Rows(0).Item("Frequency") = IIf(Frequency = 0, 0, Frequency)
                .Rows(0).Item("Oprator") = IIf(Oprator = 0, 0, Oprator)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                .Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("EmailSendDate") = GetDateForDB(EmailSendDate)
                .Rows(0).Item("IsCreditCard") = IsCreditCard
                .Rows(0).Item("PaymentDueDate") = GetDateForDB(PaymentDueDate)
                .Rows(0).Item("ReportType") = ReportType
                .Rows(0).Item("Spr") = Spr
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Authonode") = Authonode
                .Rows(0).Item("AuthoDate") = GetDateForDB(AuthoDate)
                .Rows(0).Item("auto") = RefAuto
                .Rows(0).Item("Emailid") = Emailid
                .Rows(0).Item("AdditionalEmailId") = AdditionalEmailId

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Asks the data layer for the record of pAcno and returns True only when a table with at least
    ''' one row comes back; the properties then hold row 0. On False the properties keep their
    ''' earlier values, while rsMain still points at whatever came back.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim lBSBS As dStatementByEmail

        Try

            lBSBS = New dStatementByEmail

            lBSBS = New dStatementByEmail
            rsMain = lBSBS.GetRecord(pAcno)
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            lBSBS = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for pMOF unchanged, passing 0 when the caller omits it.
    ''' rsMain and the properties are left untouched.
    ''' </summary>
    Public Function GetList(Optional ByVal pMOF As Short = 0) As DataTable
        Dim lBSBS As dStatementByEmail
        Dim dt As New DataTable
        Try
            lBSBS = New dStatementByEmail
            dt = lBSBS.GetList(pMOF)
            GetList = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns its result. UpdateMode is
    ''' only read. Outside insert mode it writes into the row GetRecord loaded, so calling it with
    ''' no earlier load throws in FillRs.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim lBSBS As New dStatementByEmail
        Dim rst As Boolean
        Try
            lBSBS = New dStatementByEmail
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the table the data layer returns for account 0, so the row
                ' added next takes that table's columns. FillRs writes Rows(0), which is the new
                ' row only when that table came back empty.
                Call GetRecord(0)
                Dim dRow As DataRow
                dRow = rsMain.NewRow
                rsMain.Rows.Add(dRow)
            End If
            FillRs()
            rst = lBSBS.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save, so they report whatever the data
            ' layer left in that row.
            FillProperties()
            lBSBS = Nothing
            InsertUpdateRecord = rst
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards a history entry straight to the data layer and returns its result. It reads neither
    ''' rsMain nor the properties, so it needs no earlier GetRecord.
    ''' </summary>
    Public Function AddToStatementByEmailHistory(ByVal pAcno As Long, ByVal pStatementDate As Object, ByVal pFrequency As Short, ByVal pEmailSendDate As Object, ByVal pOprator As Integer, ByVal pEntryNode As Integer, ByVal pEntryDate As Object, ByVal pStatus As Short, ByVal pRemarks As String, ByVal pPDFCreated As Short, ByVal pWorkingdate As Date) As Boolean
        Dim lBSBS As dStatementByEmail
        Try
            lBSBS = New dStatementByEmail
            AddToStatementByEmailHistory = lBSBS.AddToStatementByEmailHistory(pAcno, pStatementDate, pFrequency, pEmailSendDate, pOprator, pEntryNode, pEntryDate, pStatus, pRemarks, pPDFCreated, pWorkingdate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddToStatementByEmailHistory", gModuleName)
        End Try
    End Function
End Class
