' Holds one transaction record (party, bill, reference, address and charge details) as properties
' and moves it between those properties and the first row of a DataTable obtained from
' dTrnUtility. GetRecord fetches the table and copies row 0 into the properties through
' FillProperties. InsertUpdateRecord prepares the table, adds a row for inserts, copies the
' properties back with FillRs and passes the table to the data layer. rsMain is the state these
' calls share, so an update depends on an earlier GetRecord having loaded it. Dispose clears and
' releases that table.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bTrnUtility
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Passed with each function's name to LANVOVEXError so that wrapped exceptions identify where
    ''' they came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnUtility"
    ''' <summary>
    ''' Set on the first Dispose call so that later calls do nothing.
    ''' </summary>
    Private disposed As Boolean = False

    Private mvarAuto As Integer
    ''' <summary>
    ''' Typed as Object, as are BillDate and RefDate, so it can hold DBNull.Value as well as a date;
    ''' FillProperties stores DBNull here when the column is null.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarServiceType As Short
    Private mvarPartyName As String
    Private mvarBillNo As String
    Private mvarBillDate As Object
    Private mvarRefNo As String
    Private mvarRefDate As Object
    Private mvarValid As Short
    Private mvarCharges As Double
    Private mvarPANNo As String
    Private mvarAdd1 As String
    Private mvaradd2 As String
    Private mvarCity As String
    Private mvarpaymenttype As Byte

    ''' <summary>
    ''' Table returned by dTrnUtility.GetRecord; FillProperties and FillRs read and write only
    ''' Rows(0), so it must hold at least one row before either runs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Lives only for the length of FillRs, which creates it for the ScrollId lookup and clears it
    ''' in Finally.
    ''' </summary>
    Private objDailyTransactions As uDailyTransactions


    Public Property Charges() As Double
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Double)
            mvarCharges = Value
        End Set
    End Property

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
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
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property ServiceType() As Short
        Get
            ServiceType = mvarServiceType
        End Get
        Set(ByVal Value As Short)
            mvarServiceType = Value
        End Set
    End Property
    Public Property PartyName() As String
        Get
            PartyName = mvarPartyName
        End Get
        Set(ByVal Value As String)
            mvarPartyName = Value
        End Set
    End Property
    Public Property BillNo() As String
        Get
            BillNo = mvarBillNo
        End Get
        Set(ByVal Value As String)
            mvarBillNo = Value
        End Set
    End Property
    Public Property BillDate() As Object
        Get
            BillDate = mvarBillDate
        End Get
        Set(ByVal Value As Object)
            mvarBillDate = Value
        End Set
    End Property
    Public Property RefNo() As String
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property
    Public Property RefDate() As Object
        Get
            RefDate = mvarRefDate
        End Get
        Set(ByVal Value As Object)
            mvarRefDate = Value
        End Set
    End Property
    Public Property Valid() As Short
        Get
            Valid = mvarValid
        End Get
        Set(ByVal Value As Short)
            mvarValid = Value
        End Set
    End Property
    Public Property PANNo() As String
        Get
            PANNo = mvarPANNo
        End Get
        Set(ByVal Value As String)
            mvarPANNo = Value
        End Set
    End Property
    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal Value As String)
            mvarAdd1 = Value
        End Set
    End Property
    Public Property add2() As String
        Get
            add2 = mvaradd2
        End Get
        Set(ByVal Value As String)
            mvaradd2 = Value
        End Set
    End Property
    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property
    Public Property paymenttype() As Byte
        Get
            paymenttype = mvarpaymenttype
        End Get
        Set(ByVal Value As Byte)
            mvarpaymenttype = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping null columns to 0, an empty string or
    ''' DBNull.Value by field type; IIf returns Object, which is converted to each property's type
    ''' on assignment.
    ''' </summary>
    Private Sub FillProperties()
        Const cFuncName As String = "FillProperties"

        Try

            With rsMain
                Me.AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("Auto"))
                Me.TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")) = True, System.DBNull.Value, .Rows(0).Item("TrnDate"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
                Me.Acno = IIf(IsDBNull(.Rows(0).Item("Acno")) = True, 0, .Rows(0).Item("Acno"))
                Me.ServiceType = IIf(IsDBNull(.Rows(0).Item("ServiceType")) = True, 0, .Rows(0).Item("ServiceType"))
                Me.PartyName = IIf(IsDBNull(.Rows(0).Item("PartyName")) = True, "", .Rows(0).Item("PartyName"))
                Me.BillNo = IIf(IsDBNull(.Rows(0).Item("BillNo")) = True, "", .Rows(0).Item("BillNo"))
                Me.BillDate = IIf(IsDBNull(.Rows(0).Item("BillDate")) = True, System.DBNull.Value, .Rows(0).Item("BillDate"))
                Me.RefNo = IIf(IsDBNull(.Rows(0).Item("RefNo")) = True, "", .Rows(0).Item("RefNo"))
                Me.RefDate = IIf(IsDBNull(.Rows(0).Item("RefDate")) = True, System.DBNull.Value, .Rows(0).Item("RefDate"))
                Me.Valid = IIf(IsDBNull(.Rows(0).Item("Valid")) = True, 0, .Rows(0).Item("Valid"))
                ' Tests with IsNumeric rather than IsDBNull, so DBNull or any non-numeric value
                ' gives 0; for example 125.5 is kept, while a null charge becomes 0.
                mvarCharges = IIf(IsNumeric(.Rows(0).Item("Charges")) = False, 0, .Rows(0).Item("Charges"))
                Me.PANNo = IIf(IsDBNull(.Rows(0).Item("PANNo")) = True, "", .Rows(0).Item("PANNo"))
                Me.Add1 = IIf(IsDBNull(.Rows(0).Item("Add1")) = True, "", .Rows(0).Item("Add1"))
                Me.add2 = IIf(IsDBNull(.Rows(0).Item("add2")) = True, "", .Rows(0).Item("add2"))
                Me.City = IIf(IsDBNull(.Rows(0).Item("City")) = True, "", .Rows(0).Item("City"))
                Me.paymenttype = IIf(IsDBNull(.Rows(0).Item("paymenttype")) = True, 0, .Rows(0).Item("paymenttype"))
            End With

        Catch ex As Exception
            ' Any failure, including a missing column or an empty table, is wrapped by
            ' LANVOVEXError and rethrown.
            Throw LANVOVEXError(ex, cFuncName, gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The reverse of FillProperties: zero numbers and empty strings are written as DBNull, so 0 or
    ''' "" cannot be stored for those fields. TrnDate, Valid and paymenttype are written as they
    ''' are, so Valid = 0 is stored as 0.
    ''' </summary>
    Private Sub FillRs()
        Const cFuncName As String = "FillRs"

        Try
            With rsMain
                .Rows(0).Item("Auto") = IIf(Me.AutoID = 0, System.DBNull.Value, Me.AutoID)
                .Rows(0).Item("TrnDate") = Me.TrnDate
                .Rows(0).Item("BranchCode") = IIf(Me.BranchCode = 0, System.DBNull.Value, Me.BranchCode)
                .Rows(0).Item("Acno") = IIf(Me.Acno = 0, System.DBNull.Value, Me.Acno)
                .Rows(0).Item("ServiceType") = IIf(Me.ServiceType = 0, System.DBNull.Value, Me.ServiceType)
                .Rows(0).Item("PartyName") = IIf(Me.PartyName = "", System.DBNull.Value, Me.PartyName)
                .Rows(0).Item("BillNo") = IIf(Me.BillNo = "", System.DBNull.Value, Me.BillNo)
                ' Dates that IsDateNull reports as null are stored as DBNull rather than as the
                ' property value.
                .Rows(0).Item("BillDate") = IIf(IsDateNull(Me.BillDate) = True, System.DBNull.Value, Me.BillDate)
                .Rows(0).Item("RefNo") = IIf(Me.RefNo = "", System.DBNull.Value, Me.RefNo)
                .Rows(0).Item("RefDate") = IIf(IsDateNull(Me.RefDate) = True, System.DBNull.Value, Me.RefDate)
                .Rows(0).Item("Valid") = Me.Valid
                .Rows(0).Item("Charges") = IIf(mvarCharges = 0, System.DBNull.Value, mvarCharges)
                .Rows(0).Item("PANNo") = IIf(Me.PANNo = "", System.DBNull.Value, Me.PANNo)
                .Rows(0).Item("Add1") = IIf(Me.Add1 = "", System.DBNull.Value, Me.Add1)
                .Rows(0).Item("add2") = IIf(Me.add2 = "", System.DBNull.Value, Me.add2)
                .Rows(0).Item("City") = IIf(Me.City = "", System.DBNull.Value, Me.City)
                ' ScrollId comes from the daily transaction matching this branch, date and AutoID;
                ' when GetRecord finds none, the column keeps its current value, which is null on
                ' a newly added row.
                objDailyTransactions = New uDailyTransactions
                If (objDailyTransactions.GetRecord(Val(Me.BranchCode), Me.TrnDate, Val(Me.AutoID), Nothing)) Then
                    .Rows(0).Item("ScrollId") = objDailyTransactions.ScrollID
                End If
                .Rows(0).Item("paymenttype") = Me.paymenttype


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFuncName, gModuleName)
        Finally
            ' Runs on success and on failure, so the helper never outlives this call.
            objDailyTransactions = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns False, the default, when no row matches, leaving the properties unchanged; rsMain is
    ''' still replaced by the returned table in that case, which InsertUpdateRecord relies on when
    ''' it passes AutoID 0.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As Boolean
        Const cFuncName As String = "GetRecord"
        Dim db As dTrnUtility

        Try
            db = New dTrnUtility
            Me.rsMain = db.GetRecord(pAutoNo, pTrnDate, pBranchCode, Nothing)
            If (Me.rsMain.Rows.Count = 0) Then
                Exit Function
            Else
                ' Only a non-empty result reaches here, so FillProperties can read Rows(0).
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFuncName, gModuleName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates the current record and returns whatever dTrnUtility.InsertUpdateRecord
    ''' reports. UpdateMode is passed ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Const cFuncName As String = "InsertUpdateRecord"
        Dim db As dTrnUtility

        Try
            db = New dTrnUtility

            ' For an update with a table already loaded, the row from the last GetRecord is reused
            ' and its values overwritten; an update with nothing loaded falls into this branch
            ' too, and FillRs then needs Rows(0) to exist.
            If Me.rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                Me.rsMain = New DataTable
                ' Replaces the New DataTable above with the result for AutoID 0 at this date and
                ' branch, giving the table its columns; the boolean result is ignored.
                GetRecord(0, TrnDate, Me.BranchCode)
            End If

            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                Dim rsNew As DataRow
                ' Created from rsMain so that it has the table's columns.
                rsNew = rsMain.NewRow
                ' FillRs writes into Rows(0), which is this new row when the AutoID 0 lookup
                ' returned no rows.
                rsMain.Rows.Add(rsNew)
            End If

            ' Must follow the table preparation above, because it writes into Rows(0).
            FillRs()
            InsertUpdateRecord = db.InsertUpdateRecord(Me.rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFuncName, gModuleName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the shared cleanup and stops the garbage collector from finalizing this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears the table's rows, then disposes the table, only on the first call, as the disposed
    ''' flag ensures.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check that Dispose has already been called. 
        If Not Me.disposed Then
            Me.disposed = True

            'Cleanup objects
            If Not Me.rsMain Is Nothing Then
                If Not Me.rsMain.Rows.Count = 0 Then
                    Me.rsMain.Rows.Clear()
                End If
                Me.rsMain.Dispose()
            End If

            ' Leaves rsMain as Nothing, so a later InsertUpdateRecord takes the branch that builds
            ' a new table.
            Me.rsMain = Nothing
        End If
    End Sub
End Class
