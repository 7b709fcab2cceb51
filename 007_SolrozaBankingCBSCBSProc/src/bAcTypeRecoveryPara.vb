' Holds one row of parameters keyed by account type, as Short fields, a Decimal PerForRespected
' value and entry fields, and moves that row between a DataTable and the properties. GetRecord
' asks dAcTypeRecoveryPara for the row of the given type, keeps the returned table in rsMain and
' copies row 0 into the properties. InsertUpdateRecord writes the properties back into row 0 and
' hands the whole table to the same data class. An update therefore depends on rsMain still
' holding the row from an earlier GetRecord, while an insert rebuilds rsMain itself.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bAcTypeRecoveryPara
    Inherits BusinessCommon
#Region "Class and DB variables "
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAcTypeRecoveryPara"
    Public message As String
    Public AddEdit         As AcAddEditEnum
    ''' <summary>
    ''' Table from the last GetRecord call. FillProperties and FillRs, and InsertUpdateRecord
    ''' through them, all work only on its first row.
    ''' </summary>
    Private rsMain As DataTable
#End Region
#Region "Properties Procedure"
    Private mvarAcType As Short 'local copy
    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal value As Short)
            mvarAcType = value
        End Set
    End Property


    Private mvarNotice1Prd As Short 'local copy
    Public Property Notice1Prd() As Short
        Get
            Notice1Prd = mvarNotice1Prd
        End Get
        Set(ByVal value As Short)
            mvarNotice1Prd = value
        End Set
    End Property


    Private mvarCallerPrd As Short 'local copy
    Public Property CallerPrd() As Short
        Get
            CallerPrd = mvarCallerPrd
        End Get
        Set(ByVal value As Short)
            mvarCallerPrd = value
        End Set
    End Property


    Private mvarNotice2Prd As Short 'local copy
    Public Property Notice2Prd() As Short
        Get
            Notice2Prd = mvarNotice2Prd
        End Get
        Set(ByVal value As Short)
            mvarNotice2Prd = value
        End Set
    End Property


    Private mvarFieldOfficerPrd As Short 'local copy
    Public Property FieldOfficerPrd() As Short
        Get
            FieldOfficerPrd = mvarFieldOfficerPrd
        End Get
        Set(ByVal value As Short)
            mvarFieldOfficerPrd = value
        End Set
    End Property


    Private mvarCollectorPrd As Short 'local copy
    Public Property CollectorPrd() As Short
        Get
            CollectorPrd = mvarCollectorPrd
        End Get
        Set(ByVal value As Short)
            mvarCollectorPrd = value
        End Set
    End Property


    Private mvarnotice3Prd As Short 'local copy
    Public Property notice3Prd() As Short
        Get
            notice3Prd = mvarnotice3Prd
        End Get
        Set(ByVal value As Short)
            mvarnotice3Prd = value
        End Set
    End Property


    Private mvarInsuranceCancelPrd As Short 'local copy
    Public Property InsuranceCancelPrd() As Short
        Get
            InsuranceCancelPrd = mvarInsuranceCancelPrd
        End Get
        Set(ByVal Value As Short)
            mvarInsuranceCancelPrd = Value
        End Set
    End Property


    Private mvarPerForRespected As Decimal 'local copy
    Public Property PerForRespected() As Decimal
        Get
            PerForRespected = mvarPerForRespected
        End Get
        Set(ByVal Value As Decimal)
            mvarPerForRespected = Value
        End Set
    End Property


    ''' <summary>
    ''' The backing field is Integer, but it is set only through the Short setter, so it always
    ''' holds a value that fits back into the Short the getter returns.
    ''' </summary>
    Private mvaropr As Integer 'local copy
    Public Property opr() As Short
        Get
            opr = mvaropr
        End Get
        Set(ByVal Value As Short)
            mvaropr = Value
        End Set
    End Property

    Private mvarEntryNode As Integer 'local copy
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
#End Region
#Region "Property fill and read Procedure"
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties and turns each DBNull into 0; a null Notice2Prd
    ''' becomes 0 and a stored 15 stays 15. At least one row is required; with none, Rows(0) throws
    ''' and the error is rethrown through LANVOVEXError. Values are converted implicitly to each
    ''' property's type, so a number too large for Short fails the same way.
    ''' </summary>
    Private Sub FillProperties()
        ''*****************************************************************
        '' This will fill the Class properties from the Recordsets.
        ''*****************************************************************
        Try
            With rsMain
                Me.AcType = IIf(IsDBNull(.Rows(0).Item("AcType")), 0, .Rows(0).Item("AcType"))
                Me.Notice1Prd = IIf(IsDBNull(.Rows(0).Item("Notice1Prd")), 0, .Rows(0).Item("Notice1Prd"))
                Me.CallerPrd = IIf(IsDBNull(.Rows(0).Item("CallerPrd")), 0, .Rows(0).Item("CallerPrd"))
                Me.Notice2Prd = IIf(IsDBNull(.Rows(0).Item("Notice2Prd")), 0, .Rows(0).Item("Notice2Prd"))
                Me.FieldOfficerPrd = IIf(IsDBNull(.Rows(0).Item("FieldOfficerPrd")), 0, .Rows(0).Item("FieldOfficerPrd"))
                Me.CollectorPrd = IIf(IsDBNull(.Rows(0).Item("CollectorPrd")), 0, .Rows(0).Item("CollectorPrd"))
                Me.notice3Prd = IIf(IsDBNull(.Rows(0).Item("notice3Prd")), 0, .Rows(0).Item("notice3Prd"))
                Me.InsuranceCancelPrd = IIf(IsDBNull(.Rows(0).Item("InsuranceCancelPrd")), 0, .Rows(0).Item("InsuranceCancelPrd"))
                Me.PerForRespected = IIf(IsDBNull(.Rows(0).Item("PerForRespected")), 0, .Rows(0).Item("PerForRespected"))
                Me.opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Me.EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))


            End With
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every property into row 0 as it is, with no mapping back to DBNull, so a column read
    ''' as null and then saved is stored as 0. The column names must match those read in
    ''' FillProperties.
    ''' </summary>
    Private Sub FillRs()
        ''*************************************************************
        '' This will fill the Record Set before Updation
        ''*************************************************************
        Try
            With rsMain
                .Rows(0).Item("AcType") = AcType
                .Rows(0).Item("Notice1Prd") = Notice1Prd
                .Rows(0).Item("CallerPrd") = CallerPrd
                .Rows(0).Item("Notice2Prd") = Notice2Prd
                .Rows(0).Item("FieldOfficerPrd") = FieldOfficerPrd
                .Rows(0).Item("CollectorPrd") = CollectorPrd
                .Rows(0).Item("notice3Prd") = notice3Prd
                .Rows(0).Item("InsuranceCancelPrd") = InsuranceCancelPrd
                .Rows(0).Item("PerForRespected") = PerForRespected
                .Rows(0).Item("Opr") = opr
                .Rows(0).Item("EntryNode") = EntryNode

            End With
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region
    Public Function GetRecord(ByVal pActype As Short) As Boolean
        '**************************************************************
        '   Class       : bAcTypeRecoveryPara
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
            Dim objData As New dAcTypeRecoveryPara
            ' rsMain is replaced by whatever table the data layer returns, even an empty one, so a
            ' lookup that misses also discards a row loaded earlier.
            rsMain = objData.GetRecord(pActype, "")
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
    ''' Returns the result of the data layer's InsertUpdateRecord. In update mode it writes into the
    ''' existing row 0 of rsMain, so GetRecord must have found a record first; otherwise Rows(0)
    ''' fails and the error is rethrown. UpdateMode is passed ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        message = ""
        Try
            Dim dataObj As New dAcTypeRecoveryPara
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain from the data layer with key 0, so the blank row added next takes
                ' the columns of the table that comes back. If no row has key 0, GetRecord sets
                ' message to "Record Not Found", and that text is still there after the insert
                ' because message was cleared only at the start.
                GetRecord(0)
                Dim r As DataRow = rsMain.NewRow
                rsMain.Rows.Add(r)
            End If
            Call FillRs()
            InsertUpdateRecord = dataObj.InsertUpdateRecord(rsMain)
            ' Reads row 0 back after the save, so the properties show whatever the row holds once
            ' the data layer has handled it, with 0 for any column that is null there.
            FillProperties()
            dataObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
