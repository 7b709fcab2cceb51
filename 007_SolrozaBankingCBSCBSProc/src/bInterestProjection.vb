' Two business-layer classes each hold one projection record as properties backed by a single-row
' DataTable. They pass loading, saving, deleting and reporting to their data classes. GetRecord
' fills the table from the data class and, when a row comes back, copies it into the properties
' through FillProperties. InsertUpdateRecord goes the other way: FillRS copies the properties into
' the row, the data class saves the table, and FillProperties reads the row back. The table is the
' state these steps share, so an update needs an earlier GetRecord, while an insert builds a fresh
' row itself. Every failure is rethrown through LANVOVEXError with the method name and the class's
' module name.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Holds one projection record whose columns include TDSAmount and a WithoutTDS flag.
''' bInterestProjection below follows the same steps but keeps Dueinterest instead of WithoutTDS.
''' </summary>
Public Class bTDSProjection : Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch, so a wrapped error shows which
    ''' class raised it.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTDSProjection"


    Dim mVarBranchCode As Integer
    Dim mVarAcno As Double
    Dim mvarDepositNumber As Short
    ''' <summary>
    ''' Typed Object rather than Date so it can hold Nothing or DBNull.Value as well as a date.
    ''' FillProperties stores DBNull.Value here when the column is empty.
    ''' </summary>
    Dim mVarFromDate As [Object] 'date
    Dim mVarToDate As [Object] 'date
    Dim mVarIntAmount As Decimal
    Dim mVarTDSAmount As Decimal
    Dim mVarWithoutTDS As Short

    ''' <summary>
    ''' The working record. GetRecord replaces this table, and FillRS and FillProperties touch only
    ''' Rows(0). It starts as an empty table with no rows, so FillRS fails until GetRecord or an
    ''' insert has supplied a row.
    ''' </summary>
    Dim rsMain As New DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mVarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mVarBranchCode = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mVarAcno
        End Get
        Set(ByVal Value As Double)
            mVarAcno = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property FromDate() As Object 'date
        Get
            FromDate = mVarFromDate
        End Get
        Set(ByVal Value As Object) 'date)
            mVarFromDate = Value
        End Set
    End Property

    Public Property ToDate() As Object 'date
        Get
            ToDate = mVarToDate
        End Get
        Set(ByVal Value As Object) 'date)
            mVarToDate = Value
        End Set
    End Property

    Public Property InterestAmount() As Decimal
        Get
            InterestAmount = mVarIntAmount
        End Get
        Set(ByVal Value As Decimal)
            mVarIntAmount = Value
        End Set
    End Property

    Public Property TDSAmount() As Decimal
        Get
            TDSAmount = mVarTDSAmount
        End Get
        Set(ByVal Value As Decimal)
            mVarTDSAmount = Value
        End Set
    End Property

    Public Property WithoutTDS() As Short
        Get
            WithoutTDS = mVarWithoutTDS
        End Get
        Set(ByVal Value As Short)
            mVarWithoutTDS = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to hold at least one row, because only Rows(0) is written. With no row the
    ''' index fails and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillRS()
        Try
            With rsMain
                ' Zero is saved as DBNull rather than 0 for BranchCode, Acno, the amounts and the
                ' flag. For example, InterestAmount = 0 writes DBNull to Interest, and
                ' FillProperties reads that back as 0, so zero and an empty column look the same
                ' after a round trip.
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                ' DepositNumber is written as is, so 0 is stored as 0 and not as DBNull.
                .Rows(0).Item("DepositNumber") = DepositNumber

                ' Only Nothing becomes DBNull. A DBNull.Value already held in the property, as
                ' FillProperties leaves it, is written through unchanged, which gives the same
                ' column value.
                .Rows(0).Item("FromDate") = IIf(IsNothing(FromDate) = True, System.DBNull.Value, FromDate)
                .Rows(0).Item("ToDate") = IIf(IsNothing(ToDate) = True, System.DBNull.Value, ToDate)

                .Rows(0).Item("Interest") = IIf(InterestAmount = 0, System.DBNull.Value, InterestAmount)
                .Rows(0).Item("TDSAmount") = IIf(TDSAmount = 0, System.DBNull.Value, TDSAmount)
                .Rows(0).Item("WithoutTDS") = IIf(WithoutTDS = 0, System.DBNull.Value, WithoutTDS)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillRS: DBNull becomes 0 for the numeric properties but stays DBNull for the
    ''' dates, so an empty FromDate leaves the property holding DBNull.Value, not Nothing. Like
    ''' FillRS, it needs a row in rsMain.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches and returns Object. With Option Strict Off, the
                ' result is converted to the property type only at run time.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")) = True, 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")) = True, 0, .Rows(0).Item("DepositNumber"))

                FromDate = IIf(IsDBNull(.Rows(0).Item("FromDate")) = True, System.DBNull.Value, .Rows(0).Item("FromDate"))
                ToDate = IIf(IsDBNull(.Rows(0).Item("ToDate")) = True, System.DBNull.Value, .Rows(0).Item("ToDate"))

                InterestAmount = IIf(IsDBNull(.Rows(0).Item("Interest")) = True, 0, .Rows(0).Item("Interest"))
                TDSAmount = IIf(IsDBNull(.Rows(0).Item("TDSAmount")) = True, 0, .Rows(0).Item("TDSAmount"))
                ' With Option Strict Off, the Object from the row is converted to Short at run
                ' time. A value outside the Short range raises an overflow, which is wrapped
                ' by LANVOVEXError.
                WithoutTDS = IIf(IsDBNull(.Rows(0).Item("WithoutTDS")) = True, 0, .Rows(0).Item("WithoutTDS"))


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for AccountID and SerialNumber into rsMain. The properties are copied only
    ''' when a row comes back, so with no match they keep their earlier values. The function returns
    ''' True unless it throws; it never returns False.
    ''' </summary>
    Public Function GetRecord(ByVal AccountID As Double, ByRef SerialNumber As Short, Optional ByRef pTrnFDType As Enums.EnumClass.TrnFDOptionEnum = 0, Optional ByVal dt As DataTable = Nothing, Optional ByVal pIntRateForPremature As Short = 0) As Boolean
        Try
            GetRecord = False
            Dim dataClass As New dTDSProjection()
            With dataClass
                ' rsMain is replaced, not merged, so a row held from an earlier call is no longer
                ' used after this.
                rsMain = .GetRecord(AccountID, SerialNumber)
                If rsMain.Rows.Count <> 0 Then FillProperties()
                GetRecord = True
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Insert mode, or a missing table, starts from a new row. Any other mode writes into the row
    ''' already in rsMain from an earlier GetRecord. Returns True or throws, because a False from
    ''' the data class is raised as an error.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim drNew As DataRow
        Dim dataClass As New dTDSProjection
        Dim Success As Boolean

        Try
            dataClass = New dTDSProjection
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Replaces the table created just above with what the data class returns for
                ' account 0 and serial 0. This gives rsMain its columns, so NewRow builds a row
                ' with the same schema. FillRS then writes Rows(0), which is this new row when
                ' that call returns no rows.
                GetRecord(0, 0)
                drNew = rsMain.NewRow
                rsMain.Rows.Add(drNew)
            End If
            ' The properties are written into the row only after the row exists, so the data class
            ' receives whatever values were set before this call.
            FillRS()
            Success = dataClass.InsertUpdateRecord(rsMain)
            If Not Success Then
                ' Raised inside the Try, so the Catch below wraps it through LANVOVEXError like
                ' any other failure.
                Err.Raise(-2147220503, g_modName, "Data Update Failed")
            End If
            ' Reads the saved row back into the properties, so a zero saved as DBNull returns as 0
            ' and an empty date returns as DBNull.Value.
            FillProperties()
            dataClass = Nothing
            InsertUpdateRecord = Success
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the account-number range to the data class, which decides which rows are removed.
    ''' rsMain and the properties are not touched.
    ''' </summary>
    Public Function DeleteAllRecord(ByVal mFromAcNo As Double, ByVal mToAcNo As Double) As Boolean
        Dim dataClass As New dTDSProjection
        Try
            DeleteAllRecord = dataClass.DeleteAllRecord(mFromAcNo, mToAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteAllRecord", g_modName)
        Finally
            dataClass = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data class's table for the account and deposit-number ranges and the date, as
    ''' is. rsMain and the properties are not used.
    ''' </summary>
    Public Function GetReport(ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDepNo As Short, ByVal mToDepNo As Short, ByVal mDate As Date) As DataTable
        Dim dataClass As New dTDSProjection
        Try
            GetReport = dataClass.GetReport(mFromAcno, mToAcno, mFromDepNo, mToDepNo, mDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReport", g_modName)
        Finally
            dataClass = Nothing
        End Try
    End Function
End Class

'*****************************************************************************************************
'*   Purpose          : Provide Interest Projection Records manipulation
'*****************************************************************************************************
Public Class bInterestProjection : Inherits BusinessCommon

    ''' <summary>
    ''' Names this class in errors rethrown by LANVOVEXError, as in bTDSProjection.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInterestProjection"


    Dim mVarBranchCode As Integer
    Dim mVarAcno As Double
    Dim mvarDepositNumber As Short
    Dim mVarFromDate As [Object] 'date
    Dim mVarToDate As [Object] 'date
    Dim mVarIntAmount As Decimal
    Dim mVarTDSAmount As Decimal
    ''' <summary>
    ''' Stored in the Dueinterest column and follows the same zero-to-DBNull rule as the other
    ''' amounts.
    ''' </summary>
    Dim mVarDueInterest As Decimal
    ''' <summary>
    ''' The same single-row working table as in bTDSProjection, empty until GetRecord or an insert
    ''' supplies a row.
    ''' </summary>
    Dim rsMain As New DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mVarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mVarBranchCode = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mVarAcno
        End Get
        Set(ByVal Value As Double)
            mVarAcno = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property FromDate() As Object 'date
        Get
            FromDate = mVarFromDate
        End Get
        Set(ByVal Value As Object) 'date)
            mVarFromDate = Value
        End Set
    End Property

    Public Property ToDate() As Object 'date
        Get
            ToDate = mVarToDate
        End Get
        Set(ByVal Value As Object) 'date)
            mVarToDate = Value
        End Set
    End Property

    Public Property InterestAmount() As Decimal
        Get
            InterestAmount = mVarIntAmount
        End Get
        Set(ByVal Value As Decimal)
            mVarIntAmount = Value
        End Set
    End Property

    Public Property TDSAmount() As Decimal
        Get
            TDSAmount = mVarTDSAmount
        End Get
        Set(ByVal Value As Decimal)
            mVarTDSAmount = Value
        End Set
    End Property

    Public Property DueInterest() As Decimal
        Get
            DueInterest = mVarDueInterest
        End Get
        Set(ByVal Value As Decimal)
            mVarDueInterest = Value
        End Set
    End Property


    ''' <summary>
    ''' Same mapping as bTDSProjection.FillRS, with DueInterest in place of WithoutTDS. Zero amounts
    ''' and IDs go out as DBNull, DepositNumber goes as is, and Rows(0) must exist.
    ''' </summary>
    Private Sub FillRS()
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0).Item("DepositNumber") = DepositNumber

                .Rows(0).Item("FromDate") = IIf(IsNothing(FromDate) = True, System.DBNull.Value, FromDate)
                .Rows(0).Item("ToDate") = IIf(IsNothing(ToDate) = True, System.DBNull.Value, ToDate)

                .Rows(0).Item("Interest") = IIf(InterestAmount = 0, System.DBNull.Value, InterestAmount)
                .Rows(0).Item("TDSAmount") = IIf(TDSAmount = 0, System.DBNull.Value, TDSAmount)
                .Rows(0).Item("Dueinterest") = IIf(DueInterest = 0, System.DBNull.Value, DueInterest)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillRS. For example, a row with Dueinterest DBNull and Interest 125.50 sets
    ''' DueInterest to 0 and InterestAmount to 125.50.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")) = True, 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")) = True, 0, .Rows(0).Item("DepositNumber"))

                FromDate = IIf(IsDBNull(.Rows(0).Item("FromDate")) = True, System.DBNull.Value, .Rows(0).Item("FromDate"))
                ToDate = IIf(IsDBNull(.Rows(0).Item("ToDate")) = True, System.DBNull.Value, .Rows(0).Item("ToDate"))

                InterestAmount = IIf(IsDBNull(.Rows(0).Item("Interest")) = True, 0, .Rows(0).Item("Interest"))
                TDSAmount = IIf(IsDBNull(.Rows(0).Item("TDSAmount")) = True, 0, .Rows(0).Item("TDSAmount"))
                DueInterest = IIf(IsDBNull(.Rows(0).Item("Dueinterest")) = True, 0, .Rows(0).Item("Dueinterest"))


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True unless it throws. When no row is found, the properties keep their previous
    ''' values.
    ''' </summary>
    Public Function GetRecord(ByVal AccountID As Double, ByRef SerialNumber As Short, Optional ByRef pTrnFDType As Enums.EnumClass.TrnFDOptionEnum = 0, Optional ByVal dt As DataTable = Nothing, Optional ByVal pIntRateForPremature As Short = 0) As Boolean
        Try
            GetRecord = False
            Dim dataClass As New dInterestProjection()
            With dataClass
                rsMain = .GetRecord(AccountID, SerialNumber)
                If rsMain.Rows.Count <> 0 Then FillProperties()
                GetRecord = True
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim drNew As DataRow
        Dim dataClass As New dInterestProjection
        Dim Success As Boolean

        Try
            dataClass = New dInterestProjection
            ' For an insert, rsMain is rebuilt from the table returned for account 0 and serial 0,
            ' plus one appended row, so the row carries the data class's columns. An update relies
            ' on a row already loaded by GetRecord.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, 0)
                drNew = rsMain.NewRow
                rsMain.Rows.Add(drNew)
            End If
            FillRS()
            Success = dataClass.InsertUpdateRecord(rsMain)
            ' A False from the data class becomes an error inside the Try, so the caller sees a
            ' LANVOVEXError-wrapped failure rather than a False result.
            If Not Success Then
                Err.Raise(-2147220503, g_modName, "Data Update Failed")
            End If
            ' Reloads the properties from the saved row, turning DBNull back into 0 for the
            ' numeric fields.
            FillProperties()
            dataClass = Nothing
            InsertUpdateRecord = Success
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the bTDSProjection version, this passes no account range, so the scope of the delete
    ''' is set entirely by the data class.
    ''' </summary>
    Public Function DeleteAllRecord() As Boolean
        Dim dataClass As New dInterestProjection
        Try
            DeleteAllRecord = dataClass.DeleteAllRecord()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteAllRecord", g_modName)
        Finally
            dataClass = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the ranges and the date to the data class and returns its table; instance state is
    ''' not used.
    ''' </summary>
    Public Function GetReport(ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDepNo As Short, ByVal mToDepNo As Short, ByVal mDate As Date) As DataTable
        Dim dataClass As New dInterestProjection
        Try
            GetReport = dataClass.GetReport(mFromAcno, mToAcno, mFromDepNo, mToDepNo, mDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReport", g_modName)
        Finally
            dataClass = Nothing
        End Try
    End Function
End Class
