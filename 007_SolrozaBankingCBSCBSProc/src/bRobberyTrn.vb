''' <summary>
''' Maps one stored record to typed properties and writes those properties back through the data
''' class dRobberyTrn. GetRecord loads a DataTable into rsMain, and FillProperties copies its first
''' row into the backing fields. InsertUpdateRecord does the reverse. When no table is loaded, or
''' the mode is Insert, it first appends a new row with a fresh Auto. FillRs then copies the
''' properties into the table's first row, and the whole table goes to the data class. rsMain and dr
''' are shared across these calls, so an update expects GetRecord to have run on the same instance.
''' PassReject stands apart and uses neither the table nor the properties.
''' </summary>
Public Class bRobberyTrn
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so rethrown exceptions identify where they
    ''' came from.
    ''' </summary>
    Const g_modName = "Solroza.Banking.CBS.CBSProc.bRobberyTrn"

    ''' <summary>
    ''' Table from the last GetRecord call; FillProperties, FillRs and InsertUpdateRecord all read
    ''' and change it.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Row being written; the insert path points it at the new row, then FillRs points it at row 0.
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' Set only by PassReject, when the data class reports failure.
    ''' </summary>
    Public strError As String

    Dim mvarAuto As Integer
    ''' <summary>
    ''' Left untyped so it can hold DBNull.Value when the stored date is null.
    ''' </summary>
    Dim mvarTrnDate
    Dim mvarBranchCode As Integer
    Dim mvarAcNo As Double
    Dim mvarAmount As Decimal
    Dim mvarParticulars As String
    Dim mvarRefCashierAuto As Integer
    Dim mvarRefDailyAuto As Integer
    Dim mvarOpr As Integer
    Dim mvarEntryNode As Integer
    ''' <summary>
    ''' Backing field of the Spr property; the column name is also Spr.
    ''' </summary>
    Dim mvarSup As Integer
    Dim mvarAuthoNode As Integer
    Dim mvarAuthorised As Integer
    Dim mvarStatus As Integer

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so a null date round-trips as DBNull; FillRs converts it through GetDateForDB
    ''' before storing.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property RefDailyAuto() As Integer
        Get
            RefDailyAuto = mvarRefDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarRefDailyAuto = Value
        End Set
    End Property

    Public Property RefCashierAuto() As Integer
        Get
            RefCashierAuto = mvarRefCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarRefCashierAuto = Value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Public Property Spr() As Integer
        Get
            Spr = mvarSup
        End Get
        Set(ByVal Value As Integer)
            mvarSup = Value
        End Set
    End Property
    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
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

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs at least one row in rsMain; GetRecord only calls this after checking the row count.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' Null columns become 0 here, "" for Particulars and DBNull for TrnDate, so
                ' callers never see a DBNull except in TrnDate.
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), System.DBNull.Value, .Rows(0).Item("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                RefDailyAuto = IIf(IsDBNull(.Rows(0).Item("RefDailyAuto")), 0, .Rows(0).Item("RefDailyAuto"))
                RefCashierAuto = IIf(IsDBNull(.Rows(0).Item("RefCashierAuto")), 0, .Rows(0).Item("RefCashierAuto"))
                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Spr = IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Auto is never written here; only the insert path in InsertUpdateRecord sets it, so an update
    ''' keeps the loaded key.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain

                dr = rsMain.Rows(0)
                dr("TrnDate") = GetDateForDB(TrnDate)
                dr("BranchCode") = BranchCode
                dr("AcNo") = AcNo
                dr("Amount") = Amount
                ' An empty Particulars is stored as null, the reverse of FillProperties turning
                ' null into "".
                dr("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
                dr("RefDailyAuto") = RefDailyAuto
                dr("RefCashierAuto") = RefCashierAuto
                dr("Opr") = Opr
                dr("Spr") = Spr
                dr("Authorised") = Authorised
                dr("Status") = Status
                dr("EntryNode") = EntryNode
                dr("AuthoNode") = AuthoNode

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row came back; otherwise it returns the default False and leaves
    ''' the properties as they were, though rsMain is still replaced.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Dim objData As New Solroza.Banking.CBS.CBSData.dRobberyTrn
        Try
            rsMain = objData.GetRecord(pCode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The result is whatever the data class returns for saving the table; UpdateMode is not
    ''' changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As New Solroza.Banking.CBS.CBSData.dRobberyTrn
        Try
            ' Or does not short-circuit, so both conditions are evaluated; either one selects the
            ' insert path.
            If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain with key 0 to get a table whose columns NewRow can copy; the
                ' Boolean result is ignored.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' A new number is drawn from the data class on each insert, before any property is
                ' copied.
                dr("Auto") = GetAutoNo()
            End If
            ' Copies the current property values into the table before it is handed over.
            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper; the numbering comes entirely from the data class's GetAutoNo.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Dim objData As New Solroza.Banking.CBS.CBSData.dRobberyTrn
        Try
            GetAutoNo = objData.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Forwards every argument to the data class, including pSpr by reference, and ignores rsMain
    ''' and all the properties.
    ''' </summary>
    Public Function PassReject(ByVal pStatus As Integer, ByVal pTrnDate As Date, ByVal pDailyAuto As Integer, ByVal pCashierAuto As Integer, ByRef pSpr As Integer, ByVal pTerminalId As Integer) As Boolean

        Dim objData As New Solroza.Banking.CBS.CBSData.dRobberyTrn
        Try
            If objData.PassReject(pStatus, pTrnDate, pDailyAuto, pCashierAuto, pSpr, pTerminalId) = True Then
                PassReject = True
            Else
                ' The message ends with "|", and strError keeps it until another failure
                ' overwrites it.
                strError = "Error While Passing The Record|"
                PassReject = False
            End If
        Catch ex As Exception
            ' Reports under the name "Pass", not "PassReject", in the rethrown error.
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

End Class
