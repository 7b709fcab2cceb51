' Maps one row of the ECSRBIINVALIDTRANS table onto a set of typed properties and saves them back
' through the data-layer class dECSRBIINVALIDTRANS. GetRecord loads a query result into rsMain and
' copies its first row into the properties through FillProperties. InsertUpdateRecord does the
' reverse: FillRs copies the properties into row 0 of rsMain, and the whole table is handed to the
' data layer. An update therefore needs an earlier GetRecord so that rsMain already holds the row;
' an insert builds its own empty row. Option Strict Off lets the Object values returned by IIf be
' assigned to the typed properties with implicit conversion.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bECSRBIINVALIDTRANS
    Inherits BusinessCommon
    ''' <summary>
    ''' Shared by every method as the single working row set. GetRecord replaces it, and both fill
    ''' routines read or write only Rows(0).
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    ''' <summary>
    ''' Only read in this class, never reassigned. While both flags stay False, the Authorised
    ''' defaulting in InsertUpdateRecord applies.
    ''' </summary>
    Private blnPass As Boolean = False
    Private blnReject As Boolean = False

    'Private Declarations
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.dECSRBIINVALIDTRANS"

    'Public Variables
    Public AddEdit As EnumClass.DataUpdateEnum
    Public ErrorStr As String
    Public iBatchID As Integer
    ''' <summary>
    ''' Cleared on entry to and exit from InsertUpdateRecord. The second save in that method runs
    ''' only when this is True.
    ''' </summary>
    Private bFieldsUpdated As Boolean

    'Datafields
    Private mvarAuto As Integer
    Private mvarECSFileAuto As Integer
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value, which FillProperties stores for a null date and
    ''' FillRs writes back unchanged.
    ''' </summary>
    Private mvarECSTransDate As Object
    Private mvarECSTransCode As Short
    Private mvarECSTransAmount As Decimal
    Private mvarLedgerNo As String
    Private mvarDestAcHolder As String
    Private mvarDestAcType As Integer
    Private mvarDestAcno As String
    Private mvarDestSortCode As String
    Private mvarUserNumber As Double
    Private mvarUserName As String
    Private mvarUserDebit As String
    Private mvarItemSeqNo As String
    Private mvarCheckSum As String
    Private mvarUserShortName As String
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarOperator As String
    Private mvarSupervisor As String
    Private mvarReason As String
    Private mvarBranchCode As Integer
    Private mvarIndicator As Short

    ''' <summary>
    ''' Maps to the column "Auto".
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property ECSFileAuto() As Integer
        Get
            ECSFileAuto = mvarECSFileAuto
        End Get
        Set(ByVal Value As Integer)
            mvarECSFileAuto = Value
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

    Public Property ECSTransCode() As Short
        Get
            ECSTransCode = mvarECSTransCode
        End Get
        Set(ByVal Value As Short)
            mvarECSTransCode = Value
        End Set
    End Property

    Public Property ECSTransAmount() As Decimal
        Get
            ECSTransAmount = mvarECSTransAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarECSTransAmount = Value
        End Set
    End Property

    Public Property LedgerNo() As String
        Get
            LedgerNo = mvarLedgerNo
        End Get
        Set(ByVal Value As String)
            mvarLedgerNo = Value
        End Set
    End Property

    Public Property DestAcHolder() As String
        Get
            DestAcHolder = mvarDestAcHolder
        End Get
        Set(ByVal Value As String)
            mvarDestAcHolder = Value
        End Set
    End Property

    Public Property DestAcType() As Integer
        Get
            DestAcType = mvarDestAcType
        End Get
        Set(ByVal Value As Integer)
            mvarDestAcType = Value
        End Set
    End Property

    Public Property DestAcno() As String
        Get
            DestAcno = mvarDestAcno
        End Get
        Set(ByVal Value As String)
            mvarDestAcno = Value
        End Set
    End Property

    Public Property DestSortCode() As String
        Get
            DestSortCode = mvarDestSortCode
        End Get
        Set(ByVal Value As String)
            mvarDestSortCode = Value
        End Set
    End Property

    Public Property UserNumber() As Double
        Get
            UserNumber = mvarUserNumber
        End Get
        Set(ByVal Value As Double)
            mvarUserNumber = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = mvarUserName
        End Get
        Set(ByVal Value As String)
            mvarUserName = Value
        End Set
    End Property

    Public Property UserDebit() As String
        Get
            UserDebit = mvarUserDebit
        End Get
        Set(ByVal Value As String)
            mvarUserDebit = Value
        End Set
    End Property

    Public Property ItemSeqNo() As String
        Get
            ItemSeqNo = mvarItemSeqNo
        End Get
        Set(ByVal Value As String)
            mvarItemSeqNo = Value
        End Set
    End Property

    Public Property CheckSum() As String
        Get
            CheckSum = mvarCheckSum
        End Get
        Set(ByVal Value As String)
            mvarCheckSum = Value
        End Set
    End Property

    Public Property UserShortName() As String
        Get
            UserShortName = mvarUserShortName
        End Get
        Set(ByVal Value As String)
            mvarUserShortName = Value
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

    ''' <summary>
    ''' Maps to the column "Operator".
    ''' </summary>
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

    Public Property Reason() As String
        Get
            Reason = mvarReason
        End Get
        Set(ByVal Value As String)
            mvarReason = Value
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
    ''' Exposed as Integer but stored as Short. CShort throws an OverflowException for values
    ''' outside -32768 to 32767, for example 40000.
    ''' </summary>
    Public Property Indicator() As Integer
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Integer)
            mvarIndicator = CShort(Value)
        End Set
    End Property

    ''' <summary>
    ''' Passes strSql to the data layer and keeps the returned table in rsMain. Returns True only
    ''' when at least one row came back, and then fills the properties from the first row. On an
    ''' empty result rsMain is still replaced, but the properties keep their earlier values. Any
    ''' exception is rethrown wrapped with the method and module names.
    ''' </summary>
    Public Function GetRecord(Optional ByVal strSql As String = "") As Boolean

        Dim dbECSRBIINVALIDTRANS As dECSRBIINVALIDTRANS = New dECSRBIINVALIDTRANS

        Try

            rsMain = dbECSRBIINVALIDTRANS.GetRecord(strSql)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function

    'Fill the properties with the recordset values
    Private Sub FillProperties()

        Try

            ' Guards against an empty table so that Rows(0) is never read without a row.
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    ' IIf evaluates both branches, and its Object result is narrowed implicitly to
                    ' each property's type. A null column becomes 0 or "", so the properties never
                    ' hold DBNull, except for ECSTransDate. A value that does not convert throws
                    ' and is wrapped below.
                    Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                    ECSFileAuto = IIf(IsDBNull(.Rows(0).Item("ECSFileAuto")), 0, .Rows(0).Item("ECSFileAuto"))
                    ' A null date is kept as DBNull.Value rather than replaced by a default date.
                    ECSTransDate = IIf(IsDBNull(.Rows(0).Item("ECSTransDate")), DBNull.Value, .Rows(0).Item("ECSTransDate"))
                    ECSTransCode = IIf(IsDBNull(.Rows(0).Item("ECSTransCode")), 0, .Rows(0).Item("ECSTransCode"))
                    ECSTransAmount = IIf(IsDBNull(.Rows(0).Item("ECSTransAmount")), 0, .Rows(0).Item("ECSTransAmount"))
                    LedgerNo = IIf(IsDBNull(.Rows(0).Item("LedgerNo")), "", .Rows(0).Item("LedgerNo"))
                    DestAcHolder = IIf(IsDBNull(.Rows(0).Item("DestAcHolder")), "", .Rows(0).Item("DestAcHolder"))
                    DestAcType = IIf(IsDBNull(.Rows(0).Item("DestAcType")), 0, .Rows(0).Item("DestAcType"))
                    DestAcno = IIf(IsDBNull(.Rows(0).Item("DestAcno")), "", .Rows(0).Item("DestAcno"))
                    DestSortCode = IIf(IsDBNull(.Rows(0).Item("DestSortCode")), "", .Rows(0).Item("DestSortCode"))
                    UserNumber = IIf(IsDBNull(.Rows(0).Item("UserNumber")), 0, .Rows(0).Item("UserNumber"))
                    UserName = IIf(IsDBNull(.Rows(0).Item("UserName")), "", .Rows(0).Item("UserName"))
                    UserDebit = IIf(IsDBNull(.Rows(0).Item("UserDebit")), "", .Rows(0).Item("UserDebit"))
                    ItemSeqNo = IIf(IsDBNull(.Rows(0).Item("ItemSeqNo")), "", .Rows(0).Item("ItemSeqNo"))
                    CheckSum = IIf(IsDBNull(.Rows(0).Item("CheckSum")), "", .Rows(0).Item("CheckSum"))
                    UserShortName = IIf(IsDBNull(.Rows(0).Item("UserShortName")), "", .Rows(0).Item("UserShortName"))
                    Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                    Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                    Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), "", .Rows(0).Item("Operator"))
                    Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), "", .Rows(0).Item("Supervisor"))
                    Reason = IIf(IsDBNull(.Rows(0).Item("Reason")), "", .Rows(0).Item("Reason"))
                    BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                    ' Assigned to the field directly, bypassing the CShort setter; the implicit
                    ' conversion still narrows the value to Short.
                    mvarIndicator = IIf(IsDBNull(.Rows(0).Item("Indicator")), 0, .Rows(0).Item("Indicator"))
                End With
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    'Fill the recordset with the properties values
    Private Sub FillRs()

        Try

            ' With no row present nothing is written, which is why the insert path adds a row
            ' before calling this.
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    ' Reverses FillProperties: 0 and "" are written as DBNull. A null round-trips
                    ' as null → 0 → null, but a real zero is saved as null too; for example, an
                    ' ECSTransAmount of 0 is stored as NULL.
                    .Rows(0).Item("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
                    .Rows(0).Item("ECSFileAuto") = IIf(ECSFileAuto = 0, DBNull.Value, ECSFileAuto)
                    .Rows(0).Item("ECSTransDate") = ECSTransDate
                    .Rows(0).Item("ECSTransCode") = IIf(ECSTransCode = 0, DBNull.Value, ECSTransCode)
                    .Rows(0).Item("ECSTransAmount") = IIf(ECSTransAmount = 0, DBNull.Value, ECSTransAmount)
                    .Rows(0).Item("LedgerNo") = IIf(LedgerNo = "", DBNull.Value, LedgerNo)
                    .Rows(0).Item("DestAcHolder") = IIf(DestAcHolder = "", DBNull.Value, DestAcHolder)
                    .Rows(0).Item("DestAcType") = IIf(DestAcType = 0, DBNull.Value, DestAcType)
                    .Rows(0).Item("DestAcno") = IIf(DestAcno = "", DBNull.Value, DestAcno)
                    .Rows(0).Item("DestSortCode") = IIf(DestSortCode = "", DBNull.Value, DestSortCode)
                    .Rows(0).Item("UserNumber") = IIf(UserNumber = 0, DBNull.Value, UserNumber)
                    .Rows(0).Item("UserName") = IIf(UserName = "", DBNull.Value, UserName)
                    .Rows(0).Item("UserDebit") = IIf(UserDebit = "", DBNull.Value, UserDebit)
                    .Rows(0).Item("ItemSeqNo") = IIf(ItemSeqNo = "", DBNull.Value, ItemSeqNo)
                    .Rows(0).Item("CheckSum") = IIf(CheckSum = "", DBNull.Value, CheckSum)
                    .Rows(0).Item("UserShortName") = IIf(UserShortName = "", DBNull.Value, UserShortName)
                    ' Status and Authorised always receive their numeric value, because both IIf
                    ' branches yield the same number. A zero here is stored as 0, not as NULL.
                    .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                    .Rows(0).Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
                    .Rows(0).Item("Operator") = IIf(Operator_Renamed = "", DBNull.Value, Operator_Renamed)
                    .Rows(0).Item("Supervisor") = IIf(Supervisor = "", DBNull.Value, Supervisor)
                    .Rows(0).Item("Reason") = IIf(Reason = "", DBNull.Value, Reason)
                    .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                    .Rows(0).Item("Indicator") = IIf(mvarIndicator = 0, DBNull.Value, mvarIndicator)
                End With
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Saves the current properties as a new row or as an update of the loaded row and returns the
    ''' data layer's success flag. For updates, an Authorised value of 0 is raised to 2 before
    ''' saving.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        bFieldsUpdated = False
        Dim dbECSRBIINVALIDTRANS As dECSRBIINVALIDTRANS

        Try

            dbECSRBIINVALIDTRANS = New dECSRBIINVALIDTRANS

            Dim dbWorkingDate As Object

            dbWorkingDate = FetchWorkingDate(BranchCode)

            ' Covers rsMain having been set to Nothing, so the later Rows calls have a table to
            ' work on.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then

                ' The condition 1=2 matches no rows, so GetRecord returns False and leaves the
                ' properties alone. rsMain still receives the table's column schema, and the blank
                ' row added next is what FillRs then fills.
                GetRecord(dbHelper.GetSelectQuery("ECSRBIINVALIDTRANS") & " where 1=2")
                Dim dRow As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(dRow)

            End If

            ' Update expects rsMain to already hold the row from a prior GetRecord. If it is
            ' empty, Rows(0) throws and the error is wrapped below.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then

                ' Reloads BranchCode from the stored row, so any change made to the BranchCode
                ' property is not saved on update.
                BranchCode = rsMain.Rows(0).Item("BranchCode")

                Dim StatusValue As Short = Authorised

                If Not blnPass And Not blnReject Then
                    ' Example: a record loaded with Authorised 0 is saved with Authorised 2, while
                    ' a record with Authorised 1 keeps 1.
                    If Authorised = 0 Then Authorised = 2
                End If

            End If

            ' Must run after the insert row is added and after the Authorised adjustment, so that
            ' both reach the row being saved.
            FillRs()

            InsertUpdateRecord = dbECSRBIINVALIDTRANS.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then

                ' Refreshes the properties from the saved row, so the nulls written by FillRs come
                ' back as 0 or "".
                FillProperties()

                If Not blnPass And Not blnReject Then
                    If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                        ' Writes 2 straight into the Authorised column and saves a second time,
                        ' without updating the Authorised property. The result of this second save
                        ' becomes the return value.
                        If bFieldsUpdated And Authorised = 0 Then
                            rsMain.Rows(0).Item("Authorised") = 2
                            InsertUpdateRecord = dbECSRBIINVALIDTRANS.InsertUpdateRecord(rsMain)
                        End If
                    End If
                End If
            End If

            ' Reset so that the next call starts from False regardless of this call's outcome.
            bFieldsUpdated = False
            Return InsertUpdateRecord

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally

            ' Runs on both success and failure, releasing the data-layer object reference.
            dbECSRBIINVALIDTRANS = Nothing

        End Try

    End Function

End Class
