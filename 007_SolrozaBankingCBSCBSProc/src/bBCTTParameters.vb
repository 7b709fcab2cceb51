' Holds one BCTTParameters row (branch, account type, customer base type, limit, tax, payable and
' GL accounts, minimum and maximum tax) as properties, and loads and saves it through
' dBCTTParameters. GetRecord or GetRecordNew loads a DataTable into rsMain, and FillProperties
' copies row 0 into the fields. InsertUpdateRecord copies the fields back into row 0 with FillRs
' and passes the table to the data layer. On an update, RecordChanges first compares row 0, which
' still holds the loaded values, with the current properties and writes change-history entries.
' Every public method rethrows errors wrapped by LANVOVEXError with its own name and gModuleName.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bBCTTParameters
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped errors carry this class's full name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBCTTParameters"
    ''' <summary>
    ''' Record key, read from the "Auto" column by FillProperties but never written back by FillRs;
    ''' DeleteRecord deletes by it and each change-history entry carries it.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarBranchcode As Integer 'local copy
    Private mvarAccountType As Short 'local copy
    Private mvarCustomerBaseType As Short 'local copy
    Private mvarLimit As Decimal 'local copy
    Private mvarTax As Decimal 'local copy
    Private mvarPayableAcno As Double 'local copy
    ''' <summary>
    ''' Public field recorded as the operator in every change-history entry, so callers set it
    ''' before an update.
    ''' </summary>
    Public Operator_Renamed As Integer 'local copy
    Private mvarMinTaxAmt As Decimal 'local copy
    Private mvarMaxTaxAmt As Decimal 'local copy
    Private mvarGlAcno As Double 'local copy
    ''' <summary>
    ''' Table from the last load; row 0 is the working row that FillProperties, RecordChanges and
    ''' FillRs all read or write.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property Branchcode() As Integer
        Get
            Branchcode = mvarBranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchcode = Value
        End Set
    End Property

    Public Property AccountType() As Short
        Get
            AccountType = mvarAccountType
        End Get
        Set(ByVal Value As Short)
            mvarAccountType = Value
        End Set
    End Property

    Public Property CustomerBaseType() As Short
        Get
            CustomerBaseType = mvarCustomerBaseType
        End Get
        Set(ByVal Value As Short)
            mvarCustomerBaseType = Value
        End Set
    End Property

    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarLimit = Value
        End Set
    End Property

    Public Property Tax() As Decimal
        Get
            Tax = mvarTax
        End Get
        Set(ByVal Value As Decimal)
            mvarTax = Value
        End Set
    End Property

    Public Property PayableAcno() As Double
        Get
            PayableAcno = mvarPayableAcno
        End Get
        Set(ByVal Value As Double)
            mvarPayableAcno = Value
        End Set
    End Property

    Public Property MinTaxAmt() As Decimal
        Get
            MinTaxAmt = mvarMinTaxAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinTaxAmt = Value
        End Set
    End Property

    Public Property MaxTaxAmt() As Decimal
        Get
            MaxTaxAmt = mvarMaxTaxAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxTaxAmt = Value
        End Set
    End Property

    Public Property GLAcno() As Double
        Get
            GLAcno = mvarGlAcno
        End Get
        Set(ByVal Value As Double)
            mvarGlAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the fields, turning DBNull into 0; callers check that rsMain has a row
    ''' first, because .Rows(0) needs at least one.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            mvarAuto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("auto"))
            Branchcode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
            AccountType = IIf(IsDBNull(.Rows(0)("AccountType")), 0, .Rows(0)("AccountType"))
            CustomerBaseType = IIf(IsDBNull(.Rows(0)("CustomerBaseType")), 0, .Rows(0)("CustomerBaseType"))
            Limit = IIf(IsDBNull(.Rows(0)("Limit")), 0, .Rows(0)("Limit"))
            Tax = IIf(IsDBNull(.Rows(0)("Tax")), 0, .Rows(0)("Tax"))
            mvarPayableAcno = IIf(IsDBNull(.Rows(0)("payableacno")), 0, .Rows(0)("payableacno"))
            mvarMinTaxAmt = IIf(IsDBNull(.Rows(0)("MinTaxAmt")), 0, .Rows(0)("MinTaxAmt"))
            mvarMaxTaxAmt = IIf(IsDBNull(.Rows(0)("MaxTaxAmt")), 0, .Rows(0)("MaxTaxAmt"))
            mvarGlAcno = IIf(IsDBNull(.Rows(0)("GlAcno")), 0, .Rows(0)("GlAcno"))
        End With
    End Sub

    ''' <summary>
    ''' Writes the fields into row 0 for saving; Auto is left untouched, so the key column keeps
    ''' whatever value the row already holds.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0)("BranchCode") = mvarBranchcode
            .Rows(0)("AccountType") = mvarAccountType
            .Rows(0)("CustomerBaseType") = mvarCustomerBaseType
            .Rows(0)("Limit") = mvarLimit
            .Rows(0)("Tax") = mvarTax
            .Rows(0)("payableacno") = mvarPayableAcno
            .Rows(0)("MinTaxAmt") = mvarMinTaxAmt
            .Rows(0)("MaxTaxAmt") = mvarMaxTaxAmt
            .Rows(0)("GlAcno") = mvarGlAcno
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row; with no rows the result
    ''' stays False and the properties keep their earlier values, though rsMain is still replaced by
    ''' the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal iAuto As Integer) As Boolean
        Dim objDB As dBCTTParameters
        Try
            ' Create an instance
            objDB = New dBCTTParameters
            With Me
                .rsMain = objDB.GetRecord(iAuto)
                ' With Option Strict Off the row count converts to Boolean, so any nonzero count
                ' loads the properties and zero skips them.
                If .rsMain.Rows.Count Then
                    FillProperties()
                    GetRecord = True
                End If
            End With
            objDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' On Insert, adds a new blank row at index 0 of rsMain; otherwise it records the changes
    ''' against the loaded row 0. Either way it then fills row 0 from the properties and returns the
    ''' data layer's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim Result As Boolean
        Dim rsData As DataTable
        Dim objDB As dBCTTParameters
        Try
            'Create an object
            objDB = New dBCTTParameters
            'Insert the record
            If rsMain Is Nothing Then
                rsMain = New DataTable    ' Recordset
                ' Fetches a table from the data layer for key 0, so rsMain holds the data layer's
                ' table and not just the empty one created above.
                GetRecord(0)
            End If
            ' Insert puts a blank row at index 0 so FillRs and the data layer work on it; an
            ' update keeps the loaded row, and RecordChanges must run before FillRs because it
            ' reads the old values from that row.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim row As DataRow = rsMain.NewRow()
                rsMain.Rows.InsertAt(row, 0)
            Else
                RecordChanges()
            End If

            FillRs()
            Result = objDB.InsertUpdateRecord(rsMain)
            objDB = Nothing
            If Result = True Then

            End If
            InsertUpdateRecord = Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objDB = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares six columns in row 0 (branch, account type, customer base type, limit, tax, payable
    ''' account) with the properties; MinTaxAmt, MaxTaxAmt and GlAcno are not compared. Each
    ''' difference becomes one AddChanges entry, and all entries from one save share RefSerial, e.g.
    ''' Limit 5000 changed to 7500 writes "Old Limit: 5000" and "New Limit: 7500".
    ''' </summary>
    Private Sub RecordChanges()
        Dim Changed As Boolean
        Dim OldBranchcode As Integer
        Dim OldAccountType As Short
        Dim OldCustomerBaseType As Short
        Dim OldLimit As Decimal
        Dim OldTax As Decimal
        Dim OldPayableAcno As Double
        Dim How As Short
        Dim WorkingDate As Object
        Dim nrsChanges As bChangeHistory
        Dim RefSerial As Integer
        Try

            How = ChangeEnum.Changes
            ' Uses the current Branchcode property, so after a branch change the working date
            ' comes from the new branch.
            WorkingDate = FetchWorkingDate(Branchcode)
            Dim objNextNumber As New bRunningNumbers
            ' A batch number is drawn on every update, even when no field differs.
            RefSerial = objNextNumber.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                OldBranchcode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                OldAccountType = IIf(IsDBNull(.Rows(0)("AccountType")), 0, .Rows(0)("AccountType"))
                OldCustomerBaseType = IIf(IsDBNull(.Rows(0)("CustomerBaseType")), 0, .Rows(0)("CustomerBaseType"))
                OldLimit = IIf(IsDBNull(.Rows(0)("Limit")), 0, .Rows(0)("Limit"))
                OldTax = IIf(IsDBNull(.Rows(0)("Tax")), 0, .Rows(0)("Tax"))
                OldPayableAcno = IIf(IsDBNull(.Rows(0)("payableacno")), 0, .Rows(0)("payableacno"))
                nrsChanges = New bChangeHistory
                If OldBranchcode <> Branchcode Then
                    Changed = True
                    ' The first argument is the new branch code, the same one used for the working
                    ' date.
                    nrsChanges.AddChanges(Branchcode, RefSerial, "BCTTParameters", "Branchcode", OldBranchcode, "Old Branchcode: " & OldBranchcode, Branchcode, "New Branchcode: " & Branchcode, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, , Val(How))
                End If
                If OldAccountType <> AccountType Then
                    Changed = True
                    nrsChanges.AddChanges(Branchcode, RefSerial, "BCTTParameters", "AccountType", OldAccountType, "Old AccountType: " & OldAccountType, AccountType, "New AccountType: " & AccountType, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, , Val(How))
                End If
                If OldCustomerBaseType <> CustomerBaseType Then
                    Changed = True
                    nrsChanges.AddChanges(Branchcode, RefSerial, "BCTTParameters", "CustomerBaseType", OldCustomerBaseType, "Old CustomerBaseType: " & OldCustomerBaseType, CustomerBaseType, "New CustomerBaseType: " & CustomerBaseType, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, , Val(How))
                End If
                If OldLimit <> Limit Then
                    Changed = True
                    nrsChanges.AddChanges(Branchcode, RefSerial, "BCTTParameters", "Limit", OldLimit, "Old Limit: " & OldLimit, Limit, "New Limit: " & Limit, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, , Val(How))
                End If
                If OldTax <> Tax Then
                    Changed = True
                    nrsChanges.AddChanges(Branchcode, RefSerial, "BCTTParameters", "Tax", OldTax, "Old Tax: " & OldTax, Tax, "New Tax: " & Tax, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, , Val(How))
                End If
                If OldPayableAcno <> PayableAcno Then
                    Changed = True
                    nrsChanges.AddChanges(Branchcode, RefSerial, "BCTTParameters", "PayableAcno", OldPayableAcno, "Old PayableAcno: " & OldPayableAcno, PayableAcno, "New PayableAcno: " & PayableAcno, 0, 0, WorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarAuto, , Val(How))
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Passes both filters to the data layer unchanged, so how it treats the zero defaults is
    ''' decided there; the returned table is unaffected by clearing the local reference in Finally.
    ''' </summary>
    Public Function GetList(Optional ByVal pBranchCode As Short = 0, Optional ByVal pAcType As Short = 0) As DataTable
        Dim objList As dBCTTParameters
        Dim rsData As DataTable
        Try
            objList = New dBCTTParameters
            rsData = objList.GetList(pBranchCode, pAcType)
            GetList = rsData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objList = Nothing
            rsData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the single row matching branch, account type and customer base type together, using a
    ''' query built here in place of a key lookup; it returns True and fills the properties only if
    ''' a row is found.
    ''' </summary>
    Public Function GetRecordNew(ByVal pBranchCode As Short, ByVal pAcType As Short, ByVal pCustType As Short) As Boolean
        Dim objDB As dBCTTParameters
        Try
            ' Create an instance
            objDB = New dBCTTParameters
            With Me
                ' The Short arguments concatenate as plain digits, e.g. 3, 2, 1 gives "where
                ' BranchCode = 3 and AccountType = 2 And CustomerBaseType = 1" after the select
                ' text for BCTTParameters.
                .rsMain = objDB.GetRecord(0, dbHelper.GetSelectQuery("BCTTParameters") & " where BranchCode = " & pBranchCode & " and AccountType = " & pAcType & " And CustomerBaseType = " & pCustType)
                If .rsMain.Rows.Count Then
                    FillProperties()
                    GetRecordNew = True
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordNew", gModuleName)
        Finally
            objDB = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes by Auto_Renamed, so a record must have been loaded or the key set first; rsMain and
    ''' the properties are left as they were, and the data layer's result is returned.
    ''' </summary>
    Public Function DeleteRecord() As Boolean
        Dim Result As Boolean
        Dim objDBHelper As dBCTTParameters
        Try
            objDBHelper = New dBCTTParameters
            Result = objDBHelper.DeleteRecord(Auto_Renamed)
            DeleteRecord = Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        Finally
            objDBHelper = Nothing
        End Try
    End Function

End Class
