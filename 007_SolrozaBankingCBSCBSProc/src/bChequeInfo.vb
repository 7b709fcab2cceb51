' Two business-layer wrappers each keep one database row as private fields behind public
' properties and move values between those properties and row 0 of the DataTable in rsMain.
' GetRecord gets the table from a data-layer class and, when it has rows, copies row 0 into the
' properties through FillProperties. InsertUpdateRecord copies the properties back into row 0
' through FillRs and hands the table to the data layer to save; in Insert mode it first refetches
' the table and adds a new row. Most columns convert both ways: NULL reads as 0 or "", and 0 or ""
' writes as NULL, so after a round trip a stored zero looks the same as a NULL. Each failure is
' rethrown wrapped by LANVOVEXError with the method name and g_modName.
Imports System.Data.SqlClient
''' <summary>
''' Wraps one row that GetRecord finds by branch code, TrnAuto and TrnDate.
''' </summary>
Public Class bRDOtherDet
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError with each method name so a raised error shows which class it came
    ''' from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bRDOtherDet"

    'local variable(s) to hold property value(s)
    Private mvarBranchCode As Integer
    Private mvarTrnAuto As Integer
    Private mvarTrnDate As Date
    Private mvarAcNo As Double
    ''' <summary>
    ''' Held as Integer but only ever set through the Short property below, so the CShort in its
    ''' getter always fits.
    ''' </summary>
    Private mvardepositnumber As Integer
    Private mvarInstAmt As Decimal
    Private mvarAgentCommAcno As Double
    Private mvarCommission As Decimal
    Private mvarLoanAcNo As Double
    Private mvarLoanInstAmt As Decimal
    Private mvarstatus As Short
    Private mvarOpr As Short



    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property TrnAuto() As Integer
        Get
            TrnAuto = mvarTrnAuto
        End Get
        Set(ByVal Value As Integer)
            mvarTrnAuto = Value
        End Set
    End Property
    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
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
    Public Property depositnumber() As Short
        Get
            depositnumber = CShort(mvardepositnumber)
        End Get
        Set(ByVal Value As Short)
            mvardepositnumber = Value
        End Set
    End Property
    Public Property InstAmt() As Decimal
        Get
            InstAmt = mvarInstAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarInstAmt = Value
        End Set
    End Property
    Public Property AgentCommAcno() As Double
        Get
            AgentCommAcno = mvarAgentCommAcno
        End Get
        Set(ByVal Value As Double)
            mvarAgentCommAcno = Value
        End Set
    End Property

    Public Property Commission() As Decimal
        Get
            Commission = mvarCommission
        End Get
        Set(ByVal Value As Decimal)
            mvarCommission = Value
        End Set
    End Property


    Public Property LoanAcNo() As Double
        Get
            LoanAcNo = mvarLoanAcNo
        End Get
        Set(ByVal Value As Double)
            mvarLoanAcNo = Value
        End Set
    End Property
    Public Property LoanInstAmt() As Decimal
        Get
            LoanInstAmt = mvarLoanInstAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanInstAmt = Value
        End Set
    End Property
    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal Value As Short)
            mvarstatus = Value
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

    Public ErrorStr As String
    ''' <summary>
    ''' Starts as an empty table with no rows, so FillRs can work only after GetRecord finds a row
    ''' or InsertUpdateRecord adds one.
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    ''' <summary>
    ''' Holds the blank row that InsertUpdateRecord adds in Insert mode.
    ''' </summary>
    Private dr As DataRow


    Private Sub FillProperties()
        Try
            'Fills the Data to the properties of the object
            Dim dtTemp As DataTable = rsMain

            ' IIf evaluates both branches, which is harmless here because both only read the row;
            ' a NULL BranchCode becomes 0.
            BranchCode = CInt(IIf(IsDBNull(dtTemp.Rows(0)("BranchCode")), 0, dtTemp.Rows(0)("BranchCode")))

            TrnAuto = CInt(IIf(IsDBNull(dtTemp.Rows(0)("TrnAuto")), 0, dtTemp.Rows(0)("TrnAuto")))

            ' This column has no zero fallback, so a NULL TrnDate makes CDate(DBNull.Value) raise
            ' an InvalidCastException, which the Catch below wraps.
            TrnDate = CDate(IIf(IsDBNull(dtTemp.Rows(0)("TrnDate")), DBNull.Value, dtTemp.Rows(0)("TrnDate")))
            AcNo = CDbl(IIf(IsDBNull(dtTemp.Rows(0)("AcNo")), 0, dtTemp.Rows(0)("AcNo")))


            ' CShort raises an OverflowException for a stored value outside -32768..32767.
            depositnumber = CShort(IIf(IsDBNull(dtTemp.Rows(0)("depositnumber")), 0, dtTemp.Rows(0)("depositnumber")))
            InstAmt = CDec(IIf(IsDBNull(dtTemp.Rows(0)("InstAmt")), 0, dtTemp.Rows(0)("InstAmt")))
            AgentCommAcno = CDbl(IIf(IsDBNull(dtTemp.Rows(0)("AgentCommAcno")), 0, dtTemp.Rows(0)("AgentCommAcno")))
            Commission = CDec(IIf(IsDBNull(dtTemp.Rows(0)("Commission")), 0, dtTemp.Rows(0)("Commission")))
            LoanAcNo = CDbl(IIf(IsDBNull(dtTemp.Rows(0)("LoanAcNo")), 0, dtTemp.Rows(0)("LoanAcNo")))
            LoanInstAmt = CDec(IIf(IsDBNull(dtTemp.Rows(0)("LoanInstAmt")), 0, dtTemp.Rows(0)("LoanInstAmt")))
            status = CShort(IIf(IsDBNull(dtTemp.Rows(0)("status")), 0, dtTemp.Rows(0)("status")))
            Opr = CShort(IIf(IsDBNull(dtTemp.Rows(0)("Opr")), 0, dtTemp.Rows(0)("Opr")))


        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            'Fills the Recordset with the values
            'of the properties of the object
            Dim dtTemp As DataTable = rsMain

            ' Each zero value is written as NULL; for example, BranchCode 0 stores DBNull.Value
            ' and reads back as 0 through FillProperties.
            dtTemp.Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dtTemp.Rows(0)("TrnAuto") = IIf(TrnAuto = 0, DBNull.Value, TrnAuto)



            ' TrnDate is always written as it stands, so a TrnDate that was never set stores the
            ' default Date value rather than NULL.
            dtTemp.Rows(0)("TrnDate") = TrnDate
            dtTemp.Rows(0)("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)


            dtTemp.Rows(0)("depositnumber") = IIf(depositnumber = 0, DBNull.Value, depositnumber)
            dtTemp.Rows(0)("InstAmt") = IIf(InstAmt = 0, DBNull.Value, InstAmt)
            dtTemp.Rows(0)("AgentCommAcno") = IIf(AgentCommAcno = 0, DBNull.Value, AgentCommAcno)
            dtTemp.Rows(0)("Commission") = IIf(Commission = 0, DBNull.Value, Commission)
            dtTemp.Rows(0)("LoanAcNo") = IIf(LoanAcNo = 0, DBNull.Value, LoanAcNo)
            dtTemp.Rows(0)("LoanInstAmt") = IIf(LoanInstAmt = 0, DBNull.Value, LoanInstAmt)
            ' A status or Opr of 0 is stored as NULL, so zero and "not set" read back the same.
            dtTemp.Rows(0)("status") = IIf(status = 0, DBNull.Value, status)
            dtTemp.Rows(0)("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and loads the properties from row 0 when the data layer returns any row.
    ''' Otherwise the properties keep their old values and a message is appended to ErrorStr, which
    ''' grows with each miss because it is never cleared here.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pTrnAuto As Integer, ByVal pTrnDate As Date) As Boolean
        Dim dRDOtherDet As Solroza.Banking.CBS.CBSData.dRDOtherDet
        Try
            dRDOtherDet = New Solroza.Banking.CBS.CBSData.dRDOtherDet
            ' rsMain is replaced by the table returned here even when that table is empty, so a
            ' failed lookup also drops any row loaded earlier.
            rsMain = dRDOtherDet.GetRecord(pBranchCode, pTrnAuto, pTrnDate, "")

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                ErrorStr = ErrorStr & " Selected Agent Code not found !! |"
                GetRecord = False
                Exit Function
            End If

            GetRecord = True
            Exit Function
        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "GetRecord", g_modName)
        Finally
            ' Runs on every exit path, including the early Exit Function and a thrown error.
            dRDOtherDet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In any mode but NEW_RECORD, this writes into the row loaded by the last successful
    ''' GetRecord. If rsMain still has no rows, FillRs fails on Rows(0) and the error is raised
    ''' through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dRDOtherDet As New Solroza.Banking.CBS.CBSData.dRDOtherDet
        Dim blnSuccessful As Boolean
        Try

            ' Only Insert builds a fresh row; any other mode reuses the row already in rsMain.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Called with keys 0 and 0 so rsMain takes the data layer's table, whose columns
                ' NewRow copies. When that lookup finds nothing, GetRecord also appends its
                ' not-found text to ErrorStr.
                GetRecord(0, 0, TrnDate)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The result is the data layer's success flag unchanged; this method adds no checks of
            ' its own.
            blnSuccessful = dRDOtherDet.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = blnSuccessful
        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "InsertUpdateRecord", g_modName)
        Finally
            dRDOtherDet = Nothing
        End Try
    End Function

End Class
''' <summary>
''' Wraps one row that GetRecord finds by branch code and file name.
''' </summary>
Public Class bDailyAsciiImpLog
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDailyAsciiImpLog"


    'local variable(s) to hold property value(s)
    Private mvarBranchCode As Integer
    Private mvarFileName As String
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value read from the row and pass it back unchanged.
    ''' </summary>
    Private mvarImportDate As Object
    ''' <summary>
    ''' The three counts are Short, so FillProperties raises an OverflowException for a stored count
    ''' above 32767.
    ''' </summary>
    Private mvarTotalRecords As Short
    Private mvarProcessedRecords As Short
    Private mvarUnProcessedRecords As Short
    Private mvarOperator As Integer
    'local copy
    Private rsMain As DataTable = New DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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

    Public Property ImportDate() As Object
        Get
            ImportDate = mvarImportDate
        End Get
        Set(ByVal Value As Object)
            mvarImportDate = Value
        End Set
    End Property

    Public Property TotalRecords() As Short
        Get
            TotalRecords = mvarTotalRecords
        End Get
        Set(ByVal Value As Short)
            mvarTotalRecords = Value
        End Set
    End Property

    Public Property ProcessedRecords() As Short
        Get
            ProcessedRecords = mvarProcessedRecords
        End Get
        Set(ByVal Value As Short)
            mvarProcessedRecords = Value
        End Set
    End Property

    Public Property UnProcessedRecords() As Short
        Get
            UnProcessedRecords = mvarUnProcessedRecords
        End Get
        Set(ByVal Value As Short)
            mvarUnProcessedRecords = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the column named "Operator" in both FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property


    Private Sub FillProperties()
        Try
            'Fills the Data to the properties of the object
            Dim dtTemp As DataTable = rsMain

            BranchCode = CInt(IIf(IsDBNull(dtTemp.Rows(0)("BranchCode")), 0, dtTemp.Rows(0)("BranchCode")))

            ' A NULL FileName reads as "", which FillRs writes back as NULL.
            FileName = CStr(IIf(IsDBNull(dtTemp.Rows(0)("FileName")), "", dtTemp.Rows(0)("FileName")))

            ' No conversion is made, so a NULL ImportDate stays DBNull.Value in the property
            ' rather than becoming a default date.
            ImportDate = IIf(IsDBNull(dtTemp.Rows(0)("ImportDate")), DBNull.Value, dtTemp.Rows(0)("ImportDate"))

            TotalRecords = CShort(IIf(IsDBNull(dtTemp.Rows(0)("TotalRecords")), 0, dtTemp.Rows(0)("TotalRecords")))

            ProcessedRecords = CShort(IIf(IsDBNull(dtTemp.Rows(0)("ProcessedRecords")), 0, dtTemp.Rows(0)("ProcessedRecords")))

            UnProcessedRecords = CShort(IIf(IsDBNull(dtTemp.Rows(0)("UnProcessedRecords")), 0, dtTemp.Rows(0)("UnProcessedRecords")))

            Operator_Renamed = CInt(IIf(IsDBNull(dtTemp.Rows(0)("Operator")), 0, dtTemp.Rows(0)("Operator")))

        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try

            Dim dtTemp As DataTable = rsMain

            dtTemp.Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)

            ' In VB, Nothing = "" is True, so a FileName that was never set is also written as
            ' NULL.
            dtTemp.Rows(0)("FileName") = IIf(FileName = "", DBNull.Value, FileName)

            ' ImportDate goes in without the zero-to-NULL rule, so whatever object the property
            ' holds, including DBNull.Value, is stored as is.
            dtTemp.Rows(0)("ImportDate") = ImportDate

            ' A count of 0 is stored as NULL; for example, TotalRecords 0 saves NULL and reads
            ' back as 0.
            dtTemp.Rows(0)("TotalRecords") = IIf(TotalRecords = 0, DBNull.Value, TotalRecords)

            dtTemp.Rows(0)("ProcessedRecords") = IIf(ProcessedRecords = 0, DBNull.Value, ProcessedRecords)

            dtTemp.Rows(0)("UnProcessedRecords") = IIf(UnProcessedRecords = 0, DBNull.Value, UnProcessedRecords)

            dtTemp.Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "FillRs", g_modName)
        End Try
    End Sub

    Private Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Returns True after loading the properties when any row is found. When none is found the
    ''' function never sets its result, so it returns False, leaves the properties and ErrorStr as
    ''' they were, and still replaces rsMain with the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pFileName As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dClass As New Solroza.Banking.CBS.CBSData.dDailyAsciiImpLog
        Try

            dClass = New Solroza.Banking.CBS.CBSData.dDailyAsciiImpLog
            ' The optional dt is passed to the data layer unchanged, and the empty string fills
            ' the third argument.
            rsMain = dClass.GetRecord(pBranchCode, pFileName, "", dt)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            ' Reached only when no row was found, because a found row leaves the method through
            ' the Exit Function above.
            dClass = Nothing
        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "GetRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Any mode other than Insert writes into the row already in rsMain, so it needs a successful
    ''' GetRecord first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dClass As New Solroza.Banking.CBS.CBSData.dDailyAsciiImpLog
        Dim rowTemp As DataRow
        Dim success As Boolean
        Try

            dClass = New Solroza.Banking.CBS.CBSData.dDailyAsciiImpLog

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Uses the current BranchCode and FileName as keys so rsMain takes the data
                ' layer's table, whose columns NewRow copies.
                GetRecord(BranchCode, FileName)
                rowTemp = rsMain.NewRow
                rsMain.Rows.Add(rowTemp)
            End If

            ' FillRs writes into row 0 of rsMain, so the table must already hold a row, either
            ' added above or from an earlier GetRecord.
            FillRs()

            ' Returns whatever the data layer reports; a thrown error is wrapped by LANVOVEXError
            ' instead of being returned as False.
            success = dClass.InsertUpdateRecord(rsMain)

            dClass = Nothing
            InsertUpdateRecord = success

        Catch expError As Exception
            'Raise the error to the parent
            Throw LANVOVEXError(expError, "InsertUpdateRecord", g_modName)
        End Try
    End Function


End Class
