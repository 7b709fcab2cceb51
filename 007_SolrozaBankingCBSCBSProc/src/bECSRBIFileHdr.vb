Public Class bECSRBIFileHdr : Inherits BusinessCommon
    ''' <summary>
    ''' Working table whose first row is the record that GetRecord loads, FillProperties reads,
    ''' FillRs writes and InsertUpdateRecord saves, so these methods must run on the same instance.
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bECSRBIFileHdr"
    'Pass or Reject bit
    Private blnPass As Boolean = False
    Private blnReject As Boolean = False
    Public AddEdit As Enums.EnumClass.DataUpdateEnum
    'Public Properties
    Public ErrorStr As String
    Public iBatchID As Integer
    ''' <summary>
    ''' Reset to False at the start and end of InsertUpdateRecord; the second save there runs only
    ''' while it is True.
    ''' </summary>
    Private bFieldsUpdated As Boolean
    'local copies of the class properties
    Private mvarAuto As Integer 'local copy
    Private mvarclgBranchCode As String 'local copy
    Private mvarFileName As String 'local copy
    ''' <summary>
    ''' Held as Object, so it can carry DBNull.Value as well as a date; FillRs writes it to the row
    ''' unchanged.
    ''' </summary>
    Private mvarECSTransDate As Object 'local copy
    Private mvarFileImportDate As Object 'local copy
    Private mvarTotalRecords As Double 'local copy
    Private mvarTotalAmount As Decimal 'local copy
    Private mvarIsFileMerged As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarOperator As String 'local copy
    Private mvarSupervisor As String 'local copy
    Private mvarBranchCode As Integer 'local copy
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property clgBranchCode() As String
        Get
            clgBranchCode = mvarclgBranchCode
        End Get
        Set(ByVal Value As String)
            mvarclgBranchCode = Value
        End Set
    End Property
    Public Property FileName() As String
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property
    Public Property ECSTransDate() As Object
        Get
            ECSTransDate = mvarECSTransDate
        End Get
        Set(ByVal Value As Object)
            mvarECSTransDate = Value
        End Set
    End Property
    Public Property FileImportDate() As Object
        Get
            FileImportDate = mvarFileImportDate
        End Get
        Set(ByVal Value As Object)
            mvarFileImportDate = Value
        End Set
    End Property
    Public Property TotalRecords() As Double
        Get
            TotalRecords = mvarTotalRecords
        End Get
        Set(ByVal Value As Double)
            mvarTotalRecords = Value
        End Set
    End Property
    Public Property TotalAmount() As Decimal
        Get
            TotalAmount = mvarTotalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalAmount = Value
        End Set
    End Property
    Public Property IsFileMerged() As Short
        Get
            IsFileMerged = mvarIsFileMerged
        End Get
        Set(ByVal Value As Short)
            mvarIsFileMerged = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property Operator_Renamed() As String
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As String)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As String
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As String)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns, then copies only the first row into
    ''' the properties. It returns False on zero rows, and the properties then keep their earlier
    ''' values.
    ''' </summary>
    Public Function GetRecord(Optional ByVal strSql As String = "") As Boolean
        'Purpose: Retreive record of current business entity.
        Dim oECSRBIFileHDR As CBSData.dECSRBIFileHDR
        oECSRBIFileHDR = New CBSData.dECSRBIFileHDR
        Try
            rsMain = oECSRBIFileHDR.GetRecord(strSql)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module name.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Private Sub FillProperties()
        Try
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    ' A DBNull column maps to 0, "" or DBNull.Value; otherwise the raw column
                    ' value goes through the property's implicit conversion. IIf evaluates both
                    ' branches, so each column is read twice.
                    Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                    clgBranchCode = IIf(IsDBNull(.Rows(0)("clgBranchCode")), "", .Rows(0)("clgBranchCode"))
                    FileName = IIf(IsDBNull(.Rows(0)("FileName")), "", .Rows(0)("FileName"))
                    ECSTransDate = IIf(IsDBNull(.Rows(0)("ECSTransDate")), System.DBNull.Value, .Rows(0)("ECSTransDate"))
                    FileImportDate = IIf(IsDBNull(.Rows(0)("FileImportDate")), System.DBNull.Value, .Rows(0)("FileImportDate"))
                    TotalRecords = IIf(IsDBNull(.Rows(0)("TotalRecords")), 0, .Rows(0)("TotalRecords"))
                    TotalAmount = IIf(IsDBNull(.Rows(0)("TotalAmount")), 0, .Rows(0)("TotalAmount"))
                    IsFileMerged = IIf(IsDBNull(.Rows(0)("IsFileMerged")), 0, .Rows(0)("IsFileMerged"))
                    Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                    Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                    Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), "", .Rows(0)("Operator"))
                    Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), "", .Rows(0)("Supervisor"))
                    BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FillProperties, except that 0 and "" become DBNull. Example: TotalAmount 0 is stored
    ''' as NULL and read back as 0, so a null column and a zero value look the same.
    ''' </summary>
    Private Sub FillRs()
        'Purpose: Fills record with current value of property.
        Try
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    .Rows(0)("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
                    .Rows(0)("clgBranchCode") = IIf(clgBranchCode = "", System.DBNull.Value, clgBranchCode)
                    .Rows(0)("FileName") = IIf(FileName = "", System.DBNull.Value, FileName)
                    .Rows(0)("ECSTransDate") = ECSTransDate
                    .Rows(0)("FileImportDate") = FileImportDate
                    .Rows(0)("TotalRecords") = IIf(TotalRecords = 0, System.DBNull.Value, TotalRecords)
                    .Rows(0)("TotalAmount") = IIf(TotalAmount = 0, System.DBNull.Value, TotalAmount)
                    .Rows(0)("IsFileMerged") = IIf(IsFileMerged = 0, System.DBNull.Value, IsFileMerged)
                    ' Unlike the other numeric fields, Status and Authorised store 0 rather than
                    ' NULL, since both IIf branches yield the same value.
                    .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                    .Rows(0)("Authorised") = IIf(Authorised = 0, 0, Authorised)
                    .Rows(0)("Operator") = IIf(Operator_Renamed = "", System.DBNull.Value, Operator_Renamed)
                    .Rows(0)("Supervisor") = IIf(Supervisor = "", System.DBNull.Value, Supervisor)
                    .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' For Insert, rsMain is rebuilt empty and a new row is added. For Update, rsMain must already
    ''' hold the row from an earlier GetRecord, or Rows(0) fails. Either way the row is filled from
    ''' the properties, saved, and read back.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        'Purpose: Update existing record or creates a new record based on
        'updatemode value.

        Dim oECSRBIFileHDR As CBSData.dECSRBIFileHDR
        Dim bResult As Boolean
        Dim nAuthorise As Short

        bFieldsUpdated = (False)

        Try
            oECSRBIFileHDR = New CBSData.dECSRBIFileHDR
            ' Called with the caller's BranchCode before Update mode reloads that property from
            ' the stored row.
            Dim dtself As Object = FetchWorkingDate(BranchCode)


            If (rsMain Is Nothing) Then
                rsMain = New DataTable
            End If

            If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                ' The always-false filter returns the table's columns and no rows. GetRecord
                ' therefore returns False here, which is ignored, and leaves every property
                ' unchanged.
                GetRecord(CBSData.dbHelper.GetSelectQuery("ECSRBIFileHDR") & " where 1=2")
                Dim nRow As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(nRow)
            End If

            If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Update) Then
                ' On Update, the stored BranchCode wins over any value set through the property,
                ' so this save cannot move a record to another branch.
                BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
                nAuthorise = Authorised

                If (blnPass = False And blnReject = False) Then
                    ' A record saved as unauthorised (0) is marked 2 before FillRs copies it to
                    ' the row.
                    If (Authorised = 0) Then
                        Authorised = 2
                    End If
                End If
            End If

            FillRs()
            bResult = oECSRBIFileHDR.InsertUpdateRecord(rsMain)

            If (bResult) Then
                ' Reloads the properties from the saved row, so values that FillRs turned into
                ' NULL come back as 0 or "".
                FillProperties()
                If (blnPass = False And blnReject = False) Then
                    If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Update) Then
                        If (bFieldsUpdated = True) Then
                            If (Authorised = 0) Then
                                ' Writes 2 straight into the row and saves again, bypassing
                                ' FillRs, so the Authorised property keeps its reloaded value.
                                rsMain.Rows(0)("Authorised") = 2
                                bResult = oECSRBIFileHDR.InsertUpdateRecord(rsMain)
                            End If
                        End If
                    End If
                End If
            End If


            If (bResult = True) Then
                If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Update) Then
                End If
            End If

            ' Cleared so the next call starts from a known state.
            bFieldsUpdated = False
            InsertUpdateRecord = bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            oECSRBIFileHDR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears ErrorStr and always returns True; no field is checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        ErrorStr = ""
        Try
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the file name already exists in ecsrbifilehdr. With pBranchCode 0 it
    ''' checks every branch, and otherwise only that branch.
    ''' </summary>
    Function checkAlreadyImported(ByVal pFileName As String, Optional ByVal pBranchCode As Integer = 0) As Boolean
        Dim rs As DataTable
        Dim dataext As CBSData.dExternalFileHdr
        Try
            dataext = New CBSData.dExternalFileHdr
            Dim sqlText As String
            If pBranchCode = 0 Then
                ' The match ignores case because both sides are upper-cased. Single quotes are
                ' doubled for the SQL literal, e.g. O'Brien.txt becomes 'O''BRIEN.TXT'.
                sqlText = "select count(*) from ecsrbifilehdr where UPPER(filename)='" & pFileName.ToUpper.Replace("'", "''") & "'"
            Else
                sqlText = "select count(*) from ecsrbifilehdr where UPPER(filename)='" & pFileName.ToUpper.Replace("'", "''") & "' and BranchCode = " & pBranchCode
            End If


            rs = dataext.GetRecord(1, 1, sqlText, Nothing)
            ' The first cell holds count(*), and any non-zero count means the file was imported
            ' before. Because And does not short-circuit, Rows(0) is read even when Count is 0.
            If rs.Rows.Count > 0 And rs.Rows(0).Item(0) <> 0 Then
                checkAlreadyImported = True
            Else
                checkAlreadyImported = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkAlreadyImported", gModuleName)
        Finally
            rs = Nothing
            dataext = Nothing
        End Try
    End Function
End Class
