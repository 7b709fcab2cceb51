' Loads, saves and lists statement print log entries by moving values between a cached DataTable
' and public properties, with all database work done by CBSData.dStatementPrintLog. GetRecord or
' GetRecordByAuto fills rsMain and copies its first row into the properties. InsertUpdateRecord
' copies the properties back into that row through FillRs, hands the table to the data layer and,
' on success, reloads the properties from the row. rsMain and dr are the shared state, so a save
' in update mode relies on an earlier fetch having left the wanted row first in rsMain. GetList
' and AddInStatementPrintDtl pass their arguments straight through.
Option Strict Off
Option Explicit On

Public Class bStatementPrintLog
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed, together with the method name, to LANVOVEXError whenever a method wraps
    ''' and rethrows an exception.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bStatementPrintLog"
    Dim mvarAuto As Integer
    Dim mvarCustNo As Integer
    Dim mvarAcno As Double
    Dim mvarDepositNo As Short
    Dim mvarStatementDate As Date
    Dim mvarTotalRecords As Integer
    Dim mvarChargesApplied As Short
    Dim mvarOperator As Integer
    Dim mvarStartdate As Date
    Dim mvarEndDate As Date
    Dim mvarNodeID As Integer
    Dim mvarClientIP As String
    Dim mvarBranchCode As Integer
    Dim mvarNoOfTimePrinted As Integer

    Dim rsMain As DataTable 'This recordset holds the record for this scheme
    Dim dr As DataRow 	'This is used in FillProperties. Once record is fetched
    'FillProperties needs the current record row indicated
    'by this variable. In previous versions of VB this was done
    'automatically, but for .NET we need to explicitly assign it
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property DepositNo() As Short
        Get
            DepositNo = mvarDepositNo
        End Get
        Set(ByVal Value As Short)
            mvarDepositNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Object but stored in a Date field, so under Option Strict Off the setter converts
    ''' its value at run time and throws InvalidCastException if it cannot become a date; the getter
    ''' returns the boxed Date.
    ''' </summary>
    Public Property StatementDate() As Object
        Get
            StatementDate = mvarStatementDate
        End Get
        Set(ByVal Value As Object)
            mvarStatementDate = Value
        End Set
    End Property

    Public Property TotalRecords() As Integer
        Get

            TotalRecords = mvarTotalRecords


        End Get
        Set(ByVal Value As Integer)

            mvarTotalRecords = Value


        End Set
    End Property

    Public Property ChargesApplied() As Short
        Get

            ChargesApplied = mvarChargesApplied


        End Get
        Set(ByVal Value As Short)

            mvarChargesApplied = Value


        End Set
    End Property

    Public Property Oprator() As Integer
        Get

            Oprator = mvarOperator


        End Get
        Set(ByVal Value As Integer)

            mvarOperator = Value


        End Set
    End Property
    ''' <summary>
    ''' Read from the Auto column by FillProperties but never written by FillRs, so setting it does
    ''' not change what InsertUpdateRecord saves.
    ''' </summary>
    Public Property Auto() As Integer
        Get

            Auto = mvarAuto


        End Get
        Set(ByVal Value As Integer)

            mvarAuto = Value


        End Set
    End Property

    Public Property Startdate() As Date
        Get

            Startdate = mvarStartdate


        End Get
        Set(ByVal Value As Date)

            mvarStartdate = Value


        End Set
    End Property

    Public Property EndDate() As Date
        Get

            EndDate = mvarEndDate


        End Get
        Set(ByVal Value As Date)

            mvarEndDate = Value


        End Set
    End Property

    Public Property NodeID() As Integer
        Get

            NodeID = mvarNodeID


        End Get
        Set(ByVal Value As Integer)

            mvarNodeID = Value


        End Set
    End Property

    Public Property ClientIP() As String
        Get

            ClientIP = mvarClientIP


        End Get
        Set(ByVal Value As String)

            mvarClientIP = Value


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

    Public Property NoOfTimePrinted() As Integer
        Get

            NoOfTimePrinted = mvarNoOfTimePrinted


        End Get
        Set(ByVal Value As Integer)

            mvarNoOfTimePrinted = Value


        End Set
    End Property



    ''' <summary>
    ''' Copies the first row of rsMain into the properties, turning DBNull into 0 for numbers and ""
    ''' for ClientIP, and passing dates through GetDateFromDB. rsMain must hold at least one row,
    ''' otherwise Rows(0) throws and the error is wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            'The function assumes that the dr row is properly assigned
            dr = rsMain.Rows(0)
            ' IIf evaluates both branches, so each column is read even when it is null; a missing
            ' column throws rather than defaulting to 0.
            Auto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            CustNo = IIf(IsDBNull(dr("CustNo")), 0, dr("CustNo"))
            Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            DepositNo = IIf(IsDBNull(dr("DepositNo")), 0, dr("DepositNo"))
            StatementDate = GetDateFromDB(dr("StatementDate"))
            TotalRecords = IIf(IsDBNull(dr("TotalRecords")), 0, dr("TotalRecords"))
            ChargesApplied = IIf(IsDBNull(dr("ChargesApplied")), 0, dr("ChargesApplied"))
            Oprator = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))
            Startdate = GetDateFromDB(dr("Startdate"))
            EndDate = GetDateFromDB(dr("EndDate"))
            NodeID = IIf(IsDBNull(dr("NodeID")), 0, dr("NodeID"))
            ClientIP = IIf(IsDBNull(dr("ClientIP")), "", dr("ClientIP"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            NoOfTimePrinted = IIf(IsDBNull(dr("NoOfTimePrinted")), 0, dr("NoOfTimePrinted"))

        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain, whatever row dr pointed to before. Zero
    ''' numbers and an empty ClientIP become DBNull, so a CustNo of 0 is stored as NULL and comes
    ''' back as 0 through FillProperties.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            ' Unlike the other numeric columns, DepositNo is never nulled: 0 is written as 0.
            dr("DepositNo") = IIf(DepositNo = 0, 0, DepositNo)
            dr("StatementDate") = GetDateForDB(StatementDate)
            dr("TotalRecords") = IIf(TotalRecords = 0, DBNull.Value, TotalRecords)
            dr("ChargesApplied") = IIf(ChargesApplied = 0, DBNull.Value, ChargesApplied)
            dr("Operator") = IIf(Oprator = 0, DBNull.Value, Oprator)
            dr("Startdate") = GetDateForDB(Startdate)
            dr("EndDate") = GetDateForDB(EndDate)
            dr("NodeID") = IIf(NodeID = 0, DBNull.Value, NodeID)
            dr("ClientIP") = IIf(ClientIP = "", DBNull.Value, ClientIP)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("NoOfTimePrinted") = IIf(NoOfTimePrinted = 0, DBNull.Value, NoOfTimePrinted)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' When pDepositNo is omitted, the data layer's two-argument lookup is used. Rows.Count is
    ''' treated as a Boolean, so any count above zero loads the first row and returns True; with no
    ''' rows the properties keep their previous values and False is returned.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pStmtDate As Object, Optional ByVal pDepositNo As Object = Nothing) As Boolean
        Try
            Dim pData As New CBSData.dStatementPrintLog
            If IsNothing(pDepositNo) Then
                rsMain = pData.GetRecord(pAcNo, pStmtDate)
            Else
                rsMain = pData.GetRecord(pAcNo, pStmtDate, pDepositNo)
            End If
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
            Exit Function

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetRecord but keyed on the Auto value; with no match rsMain holds the empty
    ''' result and the properties are untouched.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Integer) As Boolean
        Try
            Dim pData As New CBSData.dStatementPrintLog
            rsMain = pData.GetRecordByAuto(pAuto)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordByAuto = True
            Else
                GetRecordByAuto = False
            End If
            Exit Function
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordByAuto", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' An UpdateMode of 1 appends a new row; any other value overwrites the first row of rsMain.
    ''' After a successful save FillProperties rereads row 0, so values normalised by FillRs, such
    ''' as an empty ClientIP saved as DBNull, come back in their property form.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim pData As New CBSData.dStatementPrintLog
            Dim RetVal As Boolean

            ' Or evaluates both sides. The lookup with zero arguments gives rsMain the table's
            ' columns before NewRow is called, and it also runs when nothing was fetched before an
            ' update.
            If rsMain Is Nothing Or UpdateMode = 1 Then GetRecord(0, 0, 0)

            If UpdateMode = 1 Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            FillRs()
            ' The data layer's Boolean result decides both the return value and whether the
            ' properties are refreshed.
            RetVal = pData.InsertUpdateRecord(rsMain)
            pData = Nothing

            If RetVal Then FillProperties()
            InsertUpdateRecord = RetVal
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Enum eStmtLogType
        eChargesApplied = 1
        eChargesNotApplied = 2
        eAll = 3
    End Enum

    ''' <summary>
    ''' Omitting pAcNo selects the data layer's overload without an account filter; the resulting
    ''' DataTable is returned as is.
    ''' </summary>
    Public Function GetList(ByVal pOption As eStmtLogType, Optional ByVal pAcNo As Object = Nothing) As DataTable
        Try
            If IsNothing(pAcNo) Then
                GetList = New CBSData.dStatementPrintLog().GetList(pOption)
            Else
                GetList = New CBSData.dStatementPrintLog().GetList(pOption, pAcNo)
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the log entry's Auto value, page range, print type and format straight to the data
    ''' layer and returns its Boolean result; pData is released in Finally whether or not the call
    ''' throws.
    ''' </summary>
    Public Function AddInStatementPrintDtl(ByVal pLogAuto As Integer, ByVal pStartPage As Integer, ByVal pEndPage As Integer, ByVal pPrintType As Short, ByVal pPrintFormat As String) As Boolean
        Dim pData As CBSData.dStatementPrintLog
        Try
            pData = New CBSData.dStatementPrintLog
            AddInStatementPrintDtl = pData.AddInStatementPrintDtl(pLogAuto, pStartPage, pEndPage, pPrintType, pPrintFormat)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "AddInStatementPrintDtl", gModuleName)
        Finally
            pData = Nothing
        End Try
    End Function


End Class
