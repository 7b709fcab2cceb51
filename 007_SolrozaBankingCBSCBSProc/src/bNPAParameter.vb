' Maps one parameter record between a data-layer DataTable and typed properties, and passes reads,
' inserts and updates to the matching data class. GetRecord fills rsMain from the data layer and
' copies its first row into the properties through FillProperties. Callers then change the
' properties, and InsertUpdateRecord copies them back with FillRs before sending the whole table
' to the data layer. rsMain and dr are the state these methods share, so an update in place
' depends on a GetRecord call having loaded rsMain first. Every method wraps its failures with
' LANVOVEXError, tagged with the method name and g_modName.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bNPAParameter
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError in every catch block, so errors raised here can be
    ''' traced back to this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bNPAParameter"

    Private mvarAuto As Integer
    Private mvarCode As Short
    Private mvarClassification As String
    Private mvarStartRangeLoanInstallment As Integer
    Private mvarEndRangeLoanInstallment As Integer
    Private mvarStartRangeLoanInterest As Integer
    Private mvarEndRangeLoanInterest As Integer
    Private mvarStartRangeAdvavce As Integer
    Private mvarEndRangeAdvance As Integer
    Private mvarAmtProRateLoan As Decimal
    Private mvarIntProRateLoan As Decimal
    Private mvarAmtProRateAdvance As Decimal
    Private mvarIntProRateAdvance As Decimal
    ''' <summary>
    ''' Kept as Object so it can hold DBNull.Value when the column is null; FillRs writes it back
    ''' unchanged in that case.
    ''' </summary>
    Private mvarCreatDate As Object
    ''' <summary>
    ''' Held as a string but exposed as an Integer through Operator_Renamed, which converts on every
    ''' get and set.
    ''' </summary>
    Private mvarOperator As String
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Held as an Integer even though the AuthoriseDate property takes and returns Object; the
    ''' setter runs CInt on whatever it is given.
    ''' </summary>
    Private mvarAuthoriseDate As Integer
    Private mvarStatus As Short
    Private mvarReceivableIntReversReq As Byte

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    Public Property Classification() As String
        Get
            Classification = mvarClassification
        End Get
        Set(ByVal Value As String)
            mvarClassification = Value
        End Set
    End Property
    Public Property StartRangeLoanInstallment() As Integer
        Get
            StartRangeLoanInstallment = mvarStartRangeLoanInstallment
        End Get
        Set(ByVal Value As Integer)
            mvarStartRangeLoanInstallment = Value
        End Set
    End Property
    Public Property EndRangeLoanInstallment() As Integer
        Get
            EndRangeLoanInstallment = mvarEndRangeLoanInstallment
        End Get
        Set(ByVal Value As Integer)
            mvarEndRangeLoanInstallment = Value
        End Set
    End Property
    Public Property StartRangeLoanInterest() As Integer
        Get
            StartRangeLoanInterest = mvarStartRangeLoanInterest
        End Get
        Set(ByVal Value As Integer)
            mvarStartRangeLoanInterest = Value
        End Set
    End Property
    Public Property EndRangeLoanInterest() As Integer
        Get
            EndRangeLoanInterest = mvarEndRangeLoanInterest
        End Get
        Set(ByVal Value As Integer)
            mvarEndRangeLoanInterest = Value
        End Set
    End Property
    Public Property StartRangeAdvavce() As Integer
        Get
            StartRangeAdvavce = mvarStartRangeAdvavce
        End Get
        Set(ByVal Value As Integer)
            mvarStartRangeAdvavce = Value
        End Set
    End Property
    Public Property EndRangeAdvance() As Integer
        Get
            EndRangeAdvance = mvarEndRangeAdvance
        End Get
        Set(ByVal Value As Integer)
            mvarEndRangeAdvance = Value
        End Set
    End Property
    Public Property AmtProRateLoan() As Decimal
        Get
            AmtProRateLoan = mvarAmtProRateLoan
        End Get
        Set(ByVal Value As Decimal)
            mvarAmtProRateLoan = Value
        End Set
    End Property
    Public Property IntProRateLoan() As Decimal
        Get
            IntProRateLoan = mvarIntProRateLoan
        End Get
        Set(ByVal Value As Decimal)
            mvarIntProRateLoan = Value
        End Set
    End Property
    Public Property AmtProRateAdvance() As Decimal
        Get
            AmtProRateAdvance = mvarAmtProRateAdvance
        End Get
        Set(ByVal Value As Decimal)
            mvarAmtProRateAdvance = Value
        End Set
    End Property
    Public Property IntProRateAdvance() As Decimal
        Get
            IntProRateAdvance = mvarIntProRateAdvance
        End Get
        Set(ByVal Value As Decimal)
            mvarIntProRateAdvance = Value
        End Set
    End Property
    Public Property CreatDate() As Object
        Get
            CreatDate = mvarCreatDate
        End Get
        Set(ByVal Value As Object)
            mvarCreatDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Converts between the string field and an Integer: setting 42 stores "42", and reading it
    ''' back gives 42.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = CInt(mvarOperator)
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = CStr(Value)
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    ''' <summary>
    ''' Because the getter returns a boxed Integer, it is never Nothing, so the IsNothing test in
    ''' FillRs never picks DBNull for this column.
    ''' </summary>
    Public Property AuthoriseDate() As Object
        Get
            AuthoriseDate = mvarAuthoriseDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoriseDate = CInt(Value)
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
    Public Property ReceivableIntReversReq() As Byte
        Get
            ReceivableIntReversReq = mvarReceivableIntReversReq
        End Get
        Set(ByVal Value As Byte)
            mvarReceivableIntReversReq = Value
        End Set
    End Property
    ''' <summary>
    ''' Table from the last GetRecord call. InsertUpdateRecord reuses it for updates and sends it
    ''' whole to the data layer.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into. It is set to rsMain.Rows(0) before each write.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Copies only the first row of rsMain into the properties, replacing each null column with 0,
    ''' an empty string or DBNull.Value. The caller must make sure rsMain has at least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf evaluates both of its branches, but the conversion runs only on the branch it
            ' picks. A null column therefore gives CInt(0) and never CInt(DBNull).
            Auto_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto")))
            Code = CShort(IIf(IsDBNull(rsMain.Rows(0)("Code")), 0, rsMain.Rows(0)("Code")))
            Classification = CStr(IIf(IsDBNull(rsMain.Rows(0)("Classification")), "", rsMain.Rows(0)("Classification")))
            StartRangeLoanInstallment = CInt(IIf(IsDBNull(rsMain.Rows(0)("StartRangeLoanInstallment")), 0, rsMain.Rows(0)("StartRangeLoanInstallment")))
            EndRangeLoanInstallment = CInt(IIf(IsDBNull(rsMain.Rows(0)("EndRangeLoanInstallment")), 0, rsMain.Rows(0)("EndRangeLoanInstallment")))
            StartRangeLoanInterest = CInt(IIf(IsDBNull(rsMain.Rows(0)("StartRangeLoanInterest")), 0, rsMain.Rows(0)("StartRangeLoanInterest")))
            EndRangeLoanInterest = CInt(IIf(IsDBNull(rsMain.Rows(0)("EndRangeLoanInterest")), 0, rsMain.Rows(0)("EndRangeLoanInterest")))
            StartRangeAdvavce = CInt(IIf(IsDBNull(rsMain.Rows(0)("StartRangeAdvavce")), 0, rsMain.Rows(0)("StartRangeAdvavce")))
            EndRangeAdvance = CInt(IIf(IsDBNull(rsMain.Rows(0)("EndRangeAdvance")), 0, rsMain.Rows(0)("EndRangeAdvance")))
            AmtProRateLoan = CDec(IIf(IsDBNull(rsMain.Rows(0)("AmtProRateLoan")), 0, rsMain.Rows(0)("AmtProRateLoan")))
            IntProRateLoan = CDec(IIf(IsDBNull(rsMain.Rows(0)("IntProRateLoan")), 0, rsMain.Rows(0)("IntProRateLoan")))
            AmtProRateAdvance = CDec(IIf(IsDBNull(rsMain.Rows(0)("AmtProRateAdvance")), 0, rsMain.Rows(0)("AmtProRateAdvance")))
            IntProRateAdvance = CDec(IIf(IsDBNull(rsMain.Rows(0)("IntProRateAdvance")), 0, rsMain.Rows(0)("IntProRateAdvance")))
            ' Date columns keep DBNull.Value instead of a default value, so a null survives the
            ' round trip through FillRs.
            CreatDate = IIf(IsDBNull(rsMain.Rows(0)("CreatDate")), DBNull.Value, rsMain.Rows(0)("CreatDate"))
            Operator_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator")))
            Supervisor = CInt(IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor")))
            AuthoriseDate = IIf(IsDBNull(rsMain.Rows(0)("AuthoriseDate")), DBNull.Value, rsMain.Rows(0)("AuthoriseDate"))
            Status = CShort(IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status")))
            ReceivableIntReversReq = CByte(IIf(IsDBNull(rsMain.Rows(0)("ReceivableIntReversReq")), 0, rsMain.Rows(0)("ReceivableIntReversReq")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every property into the first row of rsMain. Most columns get the value as it is:
    ''' IIf(x = 0, 0, x) writes x in both cases, so a zero is stored as 0, not null.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Always writes to the first row. When the table held no row before InsertUpdateRecord
            ' appended one, this is the new row.
            dr = rsMain.Rows(0)
            dr("Auto") = IIf(Auto_Renamed = 0, 0, Auto_Renamed)
            dr("Code") = IIf(Code = 0, 0, Code)
            dr("Classification") = IIf(Classification = "", "", Classification)
            dr("StartRangeLoanInstallment") = IIf(StartRangeLoanInstallment = 0, 0, StartRangeLoanInstallment)
            dr("EndRangeLoanInstallment") = IIf(EndRangeLoanInstallment = 0, 0, EndRangeLoanInstallment)
            dr("StartRangeLoanInterest") = IIf(StartRangeLoanInterest = 0, 0, StartRangeLoanInterest)
            dr("EndRangeLoanInterest") = IIf(EndRangeLoanInterest = 0, 0, EndRangeLoanInterest)
            dr("StartRangeAdvavce") = IIf(StartRangeAdvavce = 0, 0, StartRangeAdvavce)
            dr("EndRangeAdvance") = IIf(EndRangeAdvance = 0, 0, EndRangeAdvance)
            dr("AmtProRateLoan") = IIf(AmtProRateLoan = 0, 0, AmtProRateLoan)
            dr("IntProRateLoan") = IIf(IntProRateLoan = 0, 0, IntProRateLoan)
            dr("AmtProRateAdvance") = IIf(AmtProRateAdvance = 0, 0, AmtProRateAdvance)
            dr("IntProRateAdvance") = IIf(IntProRateAdvance = 0, 0, IntProRateAdvance)
            ' DBNull.Value is not Nothing, so a null date loaded by FillProperties is written back
            ' as DBNull through the CreatDate branch itself.
            dr("CreatDate") = IIf(IsNothing(CreatDate), DBNull.Value, CreatDate)
            dr("Operator") = IIf(Operator_Renamed = 0, 0, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, 0, Supervisor)
            dr("AuthoriseDate") = IIf(IsNothing(AuthoriseDate), DBNull.Value, AuthoriseDate)
            ' Unlike the numeric columns above, Status and ReceivableIntReversReq turn zero into a
            ' database null. A Status of 0 is stored as null and reads back as 0.
            dr("Status") = IIf(Status = 0, DBNull.Value, Status)
            dr("ReceivableIntReversReq") = IIf(ReceivableIntReversReq = 0, DBNull.Value, ReceivableIntReversReq)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise it returns the
    ''' default False and leaves the properties as they were. A nonzero NpCode is looked up by code;
    ''' otherwise PrimKey is used.
    ''' </summary>
    Public Function GetRecord(Optional ByRef PrimKey As Short = 0, Optional ByRef NpCode As Short = 0) As Boolean
        Dim cnData As Solroza.Banking.CBS.CBSData.dNPAParameter
        Try
            cnData = New Solroza.Banking.CBS.CBSData.dNPAParameter
            ' IsNothing on a Short value always yields False, and both branches make the same
            ' calls anyway. The choice depends only on whether NpCode is zero.
            If IsNothing(NpCode) Then
                ' Comparing a Short with Nothing compares it with 0. NpCode = 5 looks up by code
                ' 5, and NpCode = 0 falls back to PrimKey.
                If NpCode <> Nothing Then
                    rsMain = cnData.GetRecord(Nothing, NpCode, Nothing)
                Else
                    rsMain = cnData.GetRecord(PrimKey, Nothing, Nothing)
                End If
            Else
                If NpCode <> Nothing Then
                    rsMain = cnData.GetRecord(Nothing, NpCode, Nothing)
                Else
                    rsMain = cnData.GetRecord(PrimKey, Nothing, Nothing)
                End If
            End If
            ' On an empty result FillProperties is skipped, so it never reads Rows(0) from an
            ' empty table.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            cnData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever next value the data layer computes for the Auto column. No row is reserved
    ''' here.
    ''' </summary>
    Public Function getNextAuto() As Integer
        Dim cnData As Solroza.Banking.CBS.CBSData.dNPAParameter
        Try
            cnData = New Solroza.Banking.CBS.CBSData.dNPAParameter
            getNextAuto = cnData.getNextAuto()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", g_modName)
        Finally
            cnData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the data layer's list table straight through. None of this object's properties or
    ''' rsMain change.
    ''' </summary>
    Public Function GetNpaTypeList() As DataTable
        Dim cnData As Solroza.Banking.CBS.CBSData.dNPAParameter
        Try
            cnData = New Solroza.Banking.CBS.CBSData.dNPAParameter
            GetNpaTypeList = cnData.GetNpaTypeList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNpaTypeList", g_modName)
        Finally
            cnData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's next Code value. The caller has to assign it to Code before
    ''' inserting.
    ''' </summary>
    Public Function GetNewCode() As Short
        Dim cnData As Solroza.Banking.CBS.CBSData.dNPAParameter
        Try
            cnData = New Solroza.Banking.CBS.CBSData.dNPAParameter
            GetNewCode = cnData.GetNewCode()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewCode", g_modName)
        Finally
            cnData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The returned value is the data layer's result for saving the whole rsMain table, which
    ''' includes any rows already loaded in it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim cnData As Solroza.Banking.CBS.CBSData.dNPAParameter
        Dim mblnAdded As Boolean
        Try
            cnData = New Solroza.Banking.CBS.CBSData.dNPAParameter
            ' Or evaluates both sides. The block runs for every insert, and also for an update
            ' when no GetRecord call has loaded rsMain yet.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain by primary key, using the current Code, so the table has the data
                ' layer's column layout. If a row matches, FillProperties overwrites the
                ' properties with that row's values first.
                GetRecord(Code)
                ' NewRow gives the row the table's schema. Adding it makes sure Rows(0) exists for
                ' FillRs when the lookup returned nothing.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Runs on both paths. For an update it writes into the row that the earlier GetRecord
            ' loaded.
            FillRs()
            ' The whole table goes to the data layer, which works out from each row's state
            ' whether to insert or update.
            mblnAdded = cnData.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = mblnAdded
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            cnData = Nothing
        End Try
    End Function
End Class
