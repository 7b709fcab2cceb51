' Holds one security-data row for an account limit as typed properties and moves it to and from
' the data layer through dSecurityData. GetRecord loads a row into the shared rsMain table and
' copies it into the properties with FillProperties. InsertUpdateRecord writes the properties back
' into rsMain with FillRs and hands the table to dSecurityData. In update mode, RecordChanges runs
' before FillRs, so the row still holds the stored values and each difference can be logged
' through bChangeHistory. The remaining functions are pass-through queries, deletes and lookups
' that do not touch rsMain. Option Strict Off lets the Object results of IIf be assigned to typed
' properties by late conversion.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bSecurityData : Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityData"

    ''' <summary>
    ''' Backing fields for the public properties. Each property only reads or writes its field, so
    ''' all mapping to and from DBNull happens in FillProperties and FillRs.
    ''' </summary>
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarLimitNumber As Short 'local copy
    Private mvarSerialNumber As Short 'local copy
    Private mvarSecurityBaseCode As Short 'local copy
    Private mvarFieldNumber As Short 'local copy
    Private mvarCaption As String 'local copy
    Private mvarValueV As String 'local copy
    Private mvarValueN As Decimal 'local copy
    ''' <summary>
    ''' Typed as Object rather than Date so it can hold DBNull.Value, which FillProperties stores
    ''' when the column is null.
    ''' </summary>
    Private mvarValueD As Object 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarSecurityCode As Short 'local copy
    Private mvarSecurityId As Integer 'local copy
    Private mvarSecurityType As Short 'local copy

    ''' <summary>
    ''' Passed into every change-history entry written by RecordChanges, so callers set it before an
    ''' update.
    ''' </summary>
    Public CorrOpr As Integer
    Public CorrNode As Integer
    ''' <summary>
    ''' Filled by GetInsuranceDetails and otherwise left as it is. Its contents come from the last
    ''' lookup where insurance was required.
    ''' </summary>
    Public InsuranceObj As bInsuranceDetails

    ''' <summary>
    ''' Table from the most recent GetRecord. InsertUpdateRecord reuses it, and RecordChanges reads
    ''' the stored values from its first row.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal value As Short)
            mvarLimitNumber = value
        End Set
    End Property

    Public Property SerialNumber() As Short
        Get
            SerialNumber = mvarSerialNumber
        End Get
        Set(ByVal value As Short)
            mvarSerialNumber = value
        End Set
    End Property

    Public Property SecurityBaseCode() As Short
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal value As Short)
            mvarSecurityBaseCode = value
        End Set
    End Property

    Public Property FieldNumber() As Short
        Get
            FieldNumber = mvarFieldNumber
        End Get
        Set(ByVal value As Short)
            mvarFieldNumber = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
        Set(ByVal value As String)
            mvarCaption = value
        End Set
    End Property

    Public Property ValueV() As String
        Get
            ValueV = mvarValueV
        End Get
        Set(ByVal value As String)
            mvarValueV = value
        End Set
    End Property

    Public Property ValueN() As Decimal
        Get
            ValueN = mvarValueN
        End Get
        Set(ByVal Value As Decimal)
            mvarValueN = Value
        End Set
    End Property

    Public Property ValueD() As Object
        Get
            ValueD = mvarValueD
        End Get
        Set(ByVal value As Object)
            mvarValueD = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal value As Short)
            mvarSecurityCode = value
        End Set
    End Property

    Public Property SecurityId() As Integer
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal value As Integer)
            mvarSecurityId = value
        End Set
    End Property

    Public Property SecurityType() As Short
        Get
            SecurityType = mvarSecurityType
        End Get
        Set(ByVal value As Short)
            mvarSecurityType = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the first row of rsMain into the properties, so rsMain must hold at least one row.
    ''' Null numeric columns become 0, null text becomes "", and a null ValueD stays DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            ' IIf evaluates both branches, so dr.Item is always read. The Object result is
            ' converted to the property type at run time.
            BranchCode = IIf(IsDBNull(dr.Item("BranchCode")), 0, dr.Item("BranchCode"))
            Acno = IIf(IsDBNull(dr.Item("Acno")), 0, dr.Item("Acno"))
            LimitNumber = IIf(IsDBNull(dr.Item("LimitNumber")), 0, dr.Item("LimitNumber"))
            SerialNumber = IIf(IsDBNull(dr.Item("SerialNumber")), 0, dr.Item("SerialNumber"))
            SecurityBaseCode = IIf(IsDBNull(dr.Item("SecurityBaseCode")), 0, dr.Item("SecurityBaseCode"))
            SecurityCode = IIf(IsDBNull(dr.Item("SecurityCode")), 0, dr.Item("SecurityCode"))
            FieldNumber = IIf(IsDBNull(dr.Item("FieldNumber")), 0, dr.Item("FieldNumber"))
            Caption = IIf(IsDBNull(dr.Item("Caption")), "", dr.Item("Caption"))
            ValueV = IIf(IsDBNull(dr.Item("ValueV")), "", dr.Item("ValueV"))
            ValueN = IIf(IsDBNull(dr.Item("ValueN")), 0, dr.Item("ValueN"))
            ValueD = IIf(IsDBNull(dr.Item("ValueD")), DBNull.Value, dr.Item("ValueD"))
            Status = IIf(IsDBNull(dr.Item("Status")), 0, dr.Item("Status"))
            SecurityId = IIf(IsDBNull(dr.Item("SecurityId")), 0, dr.Item("SecurityId"))
            SecurityType = IIf(IsDBNull(dr.Item("SecurityType")), 0, dr.Item("SecurityType"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties for the first row of rsMain. A numeric 0 or an empty string
    ''' becomes DBNull, so a stored NULL read as 0 is written back as NULL. For example, ValueN = 0
    ''' is saved as NULL, not 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("LimitNumber") = IIf(LimitNumber = 0, DBNull.Value, LimitNumber)
            dr.Item("SerialNumber") = IIf(SerialNumber = 0, DBNull.Value, SerialNumber)
            dr.Item("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
            ' SecurityCode, Status, SecurityId and SecurityType are written as they are, so 0 is
            ' stored as 0, unlike the other numeric columns.
            dr.Item("SecurityCode") = SecurityCode
            dr.Item("FieldNumber") = IIf(FieldNumber = 0, DBNull.Value, FieldNumber)
            dr.Item("Caption") = IIf(Caption = "", DBNull.Value, Caption)
            dr.Item("ValueV") = IIf(ValueV = "", DBNull.Value, ValueV)
            dr.Item("ValueN") = IIf(ValueN = 0, DBNull.Value, ValueN)
            ' IsDateNull decides whether ValueD counts as empty, which covers the DBNull that
            ' FillProperties may have stored.
            dr.Item("ValueD") = IIf(IsDateNull(ValueD), DBNull.Value, ValueD)
            dr.Item("Status") = Status
            dr.Item("SecurityId") = SecurityId
            dr.Item("SecurityType") = SecurityType
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the lookup yields a row. Otherwise it falls through to the default
    ''' False, and rsMain keeps the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pLimitNumber As Int16, ByVal pSerialNumber As Short, ByVal pFieldNumber As Short) As Boolean
        Dim objData As dSecurityData
        Try
            objData = New dSecurityData
            rsMain = objData.GetRecord(pBranchCode, pAcNo, pLimitNumber, pSerialNumber, pFieldNumber, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objData As New dSecurityData
            ' Loads rsMain when nothing has been loaded yet, and always for an insert, using
            ' serial and field number 0. This gives NewRow a table with the right columns.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(BranchCode, Acno, LimitNumber, 0, 0)
            End If
            ' Insert appends a new blank row to rsMain. Any other mode works on the first row
            ' already loaded.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            ' Must run before FillRs, because RecordChanges compares the row's stored values with
            ' the properties, and FillRs overwrites those values.
            If UpdateMode = DataUpdateEnum.Update Then RecordChanges()
            FillRs()
            ' The result from dSecurityData becomes the function's return value.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing instead of an empty table, so callers test for Nothing. The local rsMain
    ''' shadows the field, which leaves the loaded record untouched.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        Try
            Dim objData As dSecurityData
            Dim rsMain As DataTable
            objData = New dSecurityData
            rsMain = objData.GetList(pAcNo, pLimitNumber)
            If rsMain.Rows.Count <> 0 Then
                Return rsMain
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as GetList, narrowed to one serial number: Nothing on no rows, and the field
    ''' rsMain is untouched.
    ''' </summary>
    Public Function GetList_SerialNo(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSerialNumber As Short) As DataTable
        Try
            Dim objData As New dSecurityData
            Dim rsMain As DataTable
            rsMain = objData.GetList_SerialNo(pAcNo, pLimitNumber, pSerialNumber)
            If rsMain.Rows.Count > 0 Then
                Return rsMain
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table as it comes, even when it is empty, unlike GetList.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        Try
            Dim objData As dSecurityData
            Dim rsMain As New DataTable
            objData = New dSecurityData
            rsMain = objData.GetSecurityDataListForDisplay(pAcNo, pLimitNumber)
            Return rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Two-argument overload: passes the table through unchanged, including an empty one.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        Try
            Dim objData As dSecurityData
            Dim rsMain As New DataTable
            objData = New dSecurityData
            rsMain = objData.GetSecurityDataList(pAcNo, pLimitNumber)
            Return rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Three-argument overload: unlike the two-argument form, it returns Nothing when no rows
    ''' match.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSerialNo As Short) As DataTable
        Dim rsTemp As DataTable
        Dim objData As dSecurityData

        Try
            objData = New dSecurityData
            rsTemp = objData.GetSecurityDataList(pAcNo, pLimitNumber, pSerialNo)
            If rsTemp.Rows.Count > 0 Then
                Return rsTemp
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object, and always Nothing. The useful result is
    ''' left in InsuranceObj.
    ''' </summary>
    Public Function GetInsuranceDetails(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSerialNumber As Short)
        Try
            Dim objSecNat As New bSecurityNature
            ' Insurance is loaded only when the security nature record exists and its
            ' InsuranceReqd flag equals 1.
            If objSecNat.GetRecord(pSecurityCode) Then
                If objSecNat.InsuranceReqd = 1 Then
                    ' Reuses an existing InsuranceObj, so repeated calls refill the same instance.
                    If InsuranceObj Is Nothing Then InsuranceObj = New bInsuranceDetails()
                    InsuranceObj.GetRecord(pAcNo, pLimitNumber, pSecurityCode, pSerialNumber)
                End If
            End If
            objSecNat = Nothing
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInsuranceDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the delete call completes. Any failure surfaces as an exception rather
    ''' than a False result.
    ''' </summary>
    Public Function DeleteSecurityDataWithoutLimit(ByVal pAcNo As Double) As Boolean
        Try
            Dim objData As New dSecurityData
            objData.DeleteSecurityDataWithoutLimit(pAcNo)
            DeleteSecurityDataWithoutLimit = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteSecurityDataWithoutLimit", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's Boolean result straight back to the caller.
    ''' </summary>
    Public Function CloseMarkingForAcClose(ByVal pAcno As Double, ByVal pLimitno As Integer) As Boolean
        Try
            Dim objData As New dSecurityData
            CloseMarkingForAcClose = objData.CloseMarkingForAcClose(pAcno, pLimitno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CloseMarkingForAcClose", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The local rsMain shadows the field. The total comes from column TotalSec of the first row,
    ''' and 0 is returned when no row comes back.
    ''' </summary>
    Public Function GetTotalSecurityAmtForSecId(ByVal pSecId As Integer) As Decimal
        Dim objData As dSecurityData
        Dim rsMain As DataTable
        Try
            objData = New dSecurityData
            rsMain = objData.GetTotalSecurityAmtForSecId(pSecId)
            If rsMain.Rows.Count > 0 Then
                ' DBNull is read as 0; any other value is converted to Decimal directly.
                Return CDec(IIf(IsDBNull(rsMain.Rows(0).Item("TotalSec")), 0, rsMain.Rows(0).Item("TotalSec")))
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalSecurityAmtForSecId", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history entry for each tracked field whose stored value in rsMain differs
    ''' from the current property. Tracked fields are ValueV, ValueN, ValueD, SecurityCode,
    ''' SecurityId and SecurityType. The local dr shadows the field dr.
    ''' </summary>
    Private Sub RecordChanges()
        Dim ChangeHistory As bChangeHistory
        Dim ISeqNo As Integer
        Dim dateS As Date
        Dim dr As DataRow
        Dim RunNumObj As bRunningNumbers
        Try
            ChangeHistory = New bChangeHistory
            RunNumObj = New bRunningNumbers
            ' One batch number is drawn per call and shared by every entry below, which groups all
            ' changes from a single save.
            ISeqNo = RunNumObj.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            RunNumObj = Nothing

            ' Entries are dated with the branch's working date from FetchWorkingDate.
            dateS = CDate(FetchWorkingDate(Me.BranchCode))

            ' Row 0 still holds the values as loaded, because InsertUpdateRecord calls this before
            ' FillRs.
            dr = rsMain.Rows(0)

            ' A stored NULL counts as "", so NULL against an empty ValueV logs nothing. The
            ' Caption text goes into both the old and new description.
            If IIf(IsDBNull(dr.Item("ValueV")), "", dr.Item("ValueV")) <> ValueV Then
                ChangeHistory.AddChanges(BranchCode, ISeqNo, "securitydata", "ValueV", dr.Item("ValueV") & "", "Old " & dr.Item("Caption") & ":" & dr.Item("ValueV") & "", ValueV, "New " & dr.Item("Caption") & ":" & ValueV, Acno, 0, dateS, CorrOpr, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' NULL counts as 0. For example, a stored 100 against ValueN 150 logs "Old
            ' <Caption>:100" and "New <Caption>:150", while NULL against 0 logs nothing.
            If IIf(IsDBNull(dr.Item("ValueN")), 0, dr.Item("ValueN")) <> ValueN Then
                ChangeHistory.AddChanges(BranchCode, ISeqNo, "securitydata", "ValueN", dr.Item("ValueN") & "", "Old " & dr.Item("Caption") & ":" & dr.Item("ValueN") & "", ValueN, "New " & dr.Item("Caption") & ":" & (ValueN), Acno, 0, dateS, CorrOpr, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' Date equality is left to CompareDate, which receives the stored column value and
            ' ValueD. Either of them may be DBNull.
            If CompareDate(dr.Item("ValueD"), ValueD) = False Then
                ChangeHistory.AddChanges(BranchCode, ISeqNo, "securitydata", "ValueD", dr.Item("ValueD") & "", "Old " & dr.Item("Caption") & ":" & dr.Item("ValueD"), ValueD, "New " & dr.Item("Caption") & ":" & ValueD, Acno, 0, dateS, CorrOpr, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' These three code fields use the same NULL-as-0 rule, with fixed labels in place of
            ' Caption.
            If IIf(IsDBNull(dr.Item("SecurityCode")), 0, dr.Item("SecurityCode")) <> SecurityCode Then
                ChangeHistory.AddChanges(BranchCode, ISeqNo, "securitydata", "SecurityCode", dr.Item("SecurityCode") & "", "Old SecurityCode :" & dr.Item("SecurityCode") & "", SecurityCode, "New SecurityCode:" & SecurityCode, Acno, 0, dateS, CorrOpr, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If IIf(IsDBNull(dr.Item("SecurityId")), 0, dr.Item("SecurityId")) <> SecurityId Then
                ChangeHistory.AddChanges(BranchCode, ISeqNo, "securitydata", "SecurityId", dr.Item("SecurityId") & "", "Old SecurityId :" & dr.Item("SecurityId") & "", SecurityId, "New SecurityId:" & SecurityId, Acno, 0, dateS, CorrOpr, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If IIf(IsDBNull(dr.Item("SecurityType")), 0, dr.Item("SecurityType")) <> SecurityType Then
                ChangeHistory.AddChanges(BranchCode, ISeqNo, "securitydata", "SecurityType", dr.Item("SecurityType") & "", "Old SecurityType :" & dr.Item("SecurityType") & "", SecurityType, "New SecurityType:" & SecurityType, Acno, 0, dateS, CorrOpr, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            ChangeHistory = Nothing
            RunNumObj = Nothing
        End Try
    End Sub
End Class
