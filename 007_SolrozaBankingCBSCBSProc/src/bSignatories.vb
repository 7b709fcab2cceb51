' Loads, saves and reverses account signatory records, keeping one loaded signatory's columns as
' properties. GetRecord fills the shared table rsMain through dSignatories, and FillProperties
' copies its row 0 into the properties. InsertUpdateRecord goes the other way: it makes sure
' rsMain is loaded, uses FillRs to write the properties into the row, saves the table through
' dSignatories, and then refreshes the properties. The list, removal and delete calls pass
' straight through to dSignatories. Every method rethrows failures through LANVOVEXError, tagged
' with its own name and gModuleName.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bSignatories
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to every LANVOVEXError call so a wrapped error names this class as its source.
    ''' </summary>
    Private Const gModuleName As String = "bSignatories"

    ''' <summary>
    ''' Replaced on each GetRecord call, including calls from InsertUpdateRecord and
    ''' ReverseSignatoriesDetails, so any of these discards the previously loaded table.
    ''' </summary>
    Private rsMain As DataTable 'Handle to the data
    Private dr As DataRow 'Handle to the current record

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarName As String
    Private mvarDesignation As String
    Private mvarLimit As Decimal
    Private mvarDepositNumber As Short
    ''' <summary>
    ''' Object rather than Date because FillProperties copies the date columns without a DBNull
    ''' check, so these may hold DBNull.Value.
    ''' </summary>
    Private mvarExpiryDate As Object
    Private mvarStatus As Short
    Private mvarEffectiveDate As Object
    Private mvarCustNo As Integer

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    Public Property Designation() As String
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As String)
            mvarDesignation = Value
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
    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarExpiryDate = Value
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
    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 only, so the table must hold at least one row or Rows(0) throws and the error is
    ''' wrapped. GetRecord checks the count first. Null numeric columns become 0 and null text
    ''' columns become "", but the two dates keep DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try

            dr = rsMain.Rows(0)

            Me.AutoID = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            Me.BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            Me.Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            Me.DepositNumber = IIf(IsDBNull(dr("depositnumber")), 0, dr("depositnumber"))
            Me.Name = IIf(IsDBNull(dr("Name")), "", dr("Name"))
            Me.Designation = IIf(IsDBNull(dr("Designation")), "", dr("Designation"))
            Me.Limit = IIf(IsDBNull(dr("Limit")), 0, dr("Limit"))
            Me.EffectiveDate = dr("EffectiveDate")
            Me.ExpiryDate = dr("ExpiryDate")
            Me.Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            Me.CustNo = IIf(IsDBNull(dr("CustNo")), 0, dr("CustNo"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties. For BranchCode, Acno, Name, Designation and Limit, a 0 or ""
    ''' value becomes DBNull, so a null Limit read as 0 is written back as null. depositnumber,
    ''' Status and CustNo are written as they are, so a null in any of them returns as 0. The Auto
    ''' column is not written.
    ''' </summary>
    Private Sub FillRs()
        Try

            dr = rsMain.Rows(0)

            dr("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
            dr("Acno") = IIf(Me.Acno = 0, DBNull.Value, Me.Acno)
            dr("depositnumber") = Me.DepositNumber
            dr("Name") = IIf(Me.Name = "", DBNull.Value, Me.Name)
            dr("Designation") = IIf(Me.Designation = "", DBNull.Value, Me.Designation)
            dr("Limit") = IIf(Me.Limit = 0, DBNull.Value, Me.Limit)
            dr("EffectiveDate") = FormatDateForDB(Me.EffectiveDate)
            dr("ExpiryDate") = FormatDateForDB(Me.ExpiryDate)
            dr("Status") = Me.Status
            dr("CustNo") = Me.CustNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row. On an empty result
    ''' nothing is assigned, so the function returns False and the properties keep their earlier
    ''' values, while rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer) As Boolean
        Try
            Dim lgSignatories As New dSignatories
            rsMain = lgSignatories.GetRecord(pBranchCode, RecordNumber)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lgSignatories As New dSignatories
        Try

            ' Uses Or, so both conditions are always evaluated. An insert reloads rsMain with
            ' record number 0 before a row is added, and an update only loads when nothing has
            ' been fetched yet.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                Call GetRecord(Me.mvarBranchCode, 0)
            End If

            ' Insert appends a new row built from rsMain's columns; update mode works on the
            ' already loaded row 0.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            FillRs()

            ' The Boolean result is whatever dSignatories reports. FillProperties then reloads the
            ' properties from row 0, so any change made to that row during the save is reflected.
            InsertUpdateRecord = lgSignatories.InsertUpdateRecord(rsMain)

            'Send back filled in data !!
            FillProperties()

            lgSignatories = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A missing SerialNumber is replaced with 0 before the query. Because it is ByRef, a caller's
    ''' variable holding Nothing is also set to 0.
    ''' </summary>
    Public Function GetList(ByVal Acno As Double, Optional ByRef SerialNumber As Object = Nothing) As DataTable
        Dim rsTemp As DataTable
        Dim lgSignatories As New dSignatories
        Try
            If IsNothing(SerialNumber) Then
                SerialNumber = 0
            Else
                SerialNumber = SerialNumber
            End If
            rsTemp = lgSignatories.GetList(Acno, SerialNumber)

            GetList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same SerialNumber defaulting as GetList, then removal is delegated for the given account
    ''' number.
    ''' </summary>
    Public Function RemoveContents(ByVal AcnoID As Double, Optional ByRef SerialNumber As Object = Nothing) As Boolean
        Dim lgSignatories As dSignatories
        Try
            If IsNothing(SerialNumber) Then
                SerialNumber = 0
            Else
                SerialNumber = SerialNumber
            End If

            lgSignatories = New dSignatories

            RemoveContents = lgSignatories.RemoveContents(AcnoID, SerialNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        Finally
            lgSignatories = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes by branch and Auto id in the data layer only. rsMain and the properties are left
    ''' unchanged.
    ''' </summary>
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Dim lgSignatories As New dSignatories
        Try
            DeleteRecord = lgSignatories.DeleteRecord(pBranchCode, lgAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Each history row names a record (BranchCode, FirstCode), a column index (FieldCode) and an
    ''' OldValue. For example, FieldCode 3 with OldValue "x" sets column 3 of row 0 to "x" and saves
    ''' the table. Records that fail to load, and FieldCode values outside 0 to column count minus
    ''' 1, are skipped. Each matching history row triggers its own save, and the function returns
    ''' True unless an exception is thrown.
    ''' </summary>
    Public Function ReverseSignatoriesDetails(ByRef rsHist As DataTable) As Boolean
        Try
            Dim lgSignatories As New dSignatories
            Dim lgI As Short
            Dim lgFound As Boolean
            Dim lgOldValue As DataRow
            ReverseSignatoriesDetails = True

            For Each lgOldValue In rsHist.Rows
                If GetRecord(lgOldValue("BranchCode"), lgOldValue("FirstCode")) Then

                    For lgI = 0 To rsMain.Columns.Count - 1
                        If lgOldValue("FieldCode") = lgI Then
                            ' A trimmed OldValue of "NEW RECORD", in any case, is not copied back;
                            ' the record's Status is set to TimerMasterStatus.SetThirdTimer
                            ' instead.
                            If UCase(Trim(lgOldValue("OldValue") & "")) = "NEW RECORD" Then
                                rsMain.Rows(0)("Status") = TimerMasterStatus.SetThirdTimer
                            Else
                                rsMain.Rows(0)(lgI) = lgOldValue("OldValue")
                            End If
                            lgFound = lgSignatories.InsertUpdateRecord(rsMain)

                            Exit For
                        End If
                    Next lgI
                End If
            Next lgOldValue


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseSignatoriesDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pure pass-through by account and deposit number; the rows returned are decided by
    ''' dSignatories.
    ''' </summary>
    Public Function GetValidSignatoriesList(ByVal pAcNo As Double, ByVal pDepNo As Integer) As DataTable
        Try
            Dim lgSignatories As New dSignatories
            Return lgSignatories.GetValidSignatoriesList(pAcNo, pDepNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidSignatoriesList", gModuleName)
        End Try
    End Function
End Class
