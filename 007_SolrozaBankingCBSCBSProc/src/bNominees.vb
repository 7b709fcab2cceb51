' Keeps one nominee row of an account in private fields behind plain properties and moves it
' between those fields and a one-row DataTable from dNominees. GetRecord loads the table into
' rsMain and copies its columns into the properties through FillProperties. InsertUpdateRecord
' copies the properties back with FillRs, hands the table to the data layer and reads it back.
' rsMain and dr are shared by all of these, so an update-mode save writes whatever row the last
' GetRecord left in rsMain. ReverseNomineesDetails replays a change history through GetRecord and
' saves rsMain directly, without the properties.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' One nominee of an account (table Nominees, keyed by BranchCode and Auto), as bNomineesColl holds
''' them. Number is the NomineeNo column; the data layer gives a new row its Auto and, when Number
''' is 0, its NomineeNo.
''' </summary>
Public Class bNominees
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bNominees"

    ''' <summary>
    ''' FillProperties and FillRs read and write only Rows(0) of this table, so an inserted row is
    ''' the one written only when the table it is added to has no other rows.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Shared working row: set by FillProperties, FillRs and the insert branch, each of which
    ''' reassigns it before use.
    ''' </summary>
    Private dr As DataRow
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarDepositNumber As Integer
    Private mvarName As String
    Private mvarRelation As String
    Private mvarRelationCode As Short
    ' DBNull until set, so ToString of an unset date gives "".
    Private mvarBirthDate As Object = DBNull.Value
    Private mvarNumber As Integer
    Private mvarStatus As Short
    Private mvarPercentage As Decimal
    Private mvarNomineeCustNo As Integer
    Private mvarAddress1 As String
    Private mvarPhoneNo As String
    Private mvarAuthoPerson As String
    Private mvarAuthoPersonRelation As Short

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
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
    Public Property DepositNumber() As Integer
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Integer)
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
    Public Property Relation() As String
        Get
            Relation = mvarRelation
        End Get
        Set(ByVal Value As String)
            mvarRelation = Value
        End Set
    End Property
    Public Property RelationCode() As Short
        Get
            RelationCode = mvarRelationCode
        End Get
        Set(ByVal Value As Short)
            mvarRelationCode = Value
        End Set
    End Property
    Public Property BirthDate() As Object
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal Value As Object)
            mvarBirthDate = Value
        End Set
    End Property
    Public Property Number() As Integer
        Get
            Number = mvarNumber
        End Get
        Set(ByVal Value As Integer)
            mvarNumber = Value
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
    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property
    Public Property NomineeCustNo() As Integer
        Get
            NomineeCustNo = mvarNomineeCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarNomineeCustNo = Value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property
    Public Property PhoneNo() As String
        Get
            PhoneNo = mvarPhoneNo
        End Get
        Set(ByVal Value As String)
            mvarPhoneNo = Value
        End Set
    End Property
    Public Property AuthoPerson() As String
        Get
            AuthoPerson = mvarAuthoPerson
        End Get
        Set(ByVal Value As String)
            mvarAuthoPerson = Value
        End Set
    End Property
    Public Property AuthoPersonRelation() As Short
        Get
            AuthoPersonRelation = mvarAuthoPersonRelation
        End Get
        Set(ByVal Value As Short)
            mvarAuthoPersonRelation = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            ' Under Option Strict Off the Object that IIf returns converts to the property type; a
            ' null column becomes 0 or "", so a nominee with a null Percentage loads as 0.
            Me.Auto_Renamed = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            Me.BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            Me.Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            Me.DepositNumber = IIf(IsDBNull(dr("DepositNumber")), 0, dr("DepositNumber"))
            Me.Name = IIf(IsDBNull(dr("Name")), "", dr("Name"))
            Me.Relation = IIf(IsDBNull(dr("Relation")), "", dr("Relation"))
            Me.RelationCode = IIf(IsDBNull(dr("RelationCode")), 0, dr("RelationCode"))
            ' Copied as it is, so a null BirthDate stays DBNull instead of being coerced like the
            ' other columns.
            Me.BirthDate = dr("BirthDate")
            Me.Number = IIf(IsDBNull(dr("NomineeNo")), 0, dr("NomineeNo"))
            Me.Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            Me.Percentage = IIf(IsDBNull(dr("Percentage")), 0, dr("Percentage"))
            Me.NomineeCustNo = IIf(IsDBNull(dr("NomineeCustNo")), 0, dr("NomineeCustNo"))
            Me.Address1 = IIf(IsDBNull(dr("Address1")), "", dr("Address1"))
            Me.PhoneNo = IIf(IsDBNull(dr("PhoneNo")), "", dr("PhoneNo"))
            Me.AuthoPerson = IIf(IsDBNull(dr("AuthoPerson")), "", dr("AuthoPerson"))
            Me.AuthoPersonRelation = IIf(IsDBNull(dr("AuthoPersonRelation")), 0, dr("AuthoPersonRelation"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Auto is never written from the property; the data layer numbers new rows.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' For an insert this is the row just added, given the empty table that GetRecord(...,
            ' 0) is expected to return.
            dr = rsMain.Rows(0)
            dr("BranchCode") = Me.BranchCode
            dr("Acno") = Me.Acno
            dr("DepositNumber") = Me.DepositNumber
            dr("Name") = Me.Name
            dr("Relation") = Me.Relation
            dr("RelationCode") = Me.RelationCode
            ' BirthDate goes through FormatDateForDB rather than being assigned raw, since it may
            ' still hold DBNull or a non-date Object.
            dr("BirthDate") = FormatDateForDB(Me.BirthDate)
            dr("NomineeNo") = Me.Number
            dr("Status") = Me.Status
            dr("Percentage") = Me.Percentage
            dr("NomineeCustNo") = Me.NomineeCustNo
            dr("Address1") = Me.Address1
            dr("PhoneNo") = Me.PhoneNo
            dr("AuthoPerson") = Me.AuthoPerson
            dr("AuthoPersonRelation") = Me.AuthoPersonRelation
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when no row is found; the properties then keep their values.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer) As Boolean
        Try
            Dim lgNominees As New dNominees
            rsMain = lgNominees.GetRecord(pBranchCode, RecordNumber)
            ' On a miss rsMain still holds the empty result, so a following update-mode
            ' InsertUpdateRecord finds no row 0 to write.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Insert appends a row to an empty table of the Nominees columns; any other mode rewrites
    ''' the row the last GetRecord loaded. The properties are read back afterwards, so a new
    ''' nominee carries the Auto the data layer gave it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lgNominees As New dNominees
        Try
            ' Reloads when nothing has been loaded yet or when inserting; in update mode with a
            ' table present, the row from the earlier GetRecord is kept and overwritten.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' The return value is ignored here; only the table shape in rsMain is needed, and
                ' any row it did return would be filled into the properties first.
                Call GetRecord(Me.mvarBranchCode, 0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' NewRow gives default column values; FillRs fills them just below, and Auto is
                ' left for the data layer.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The function's result is whatever the data layer reports for the save.
            InsertUpdateRecord = lgNominees.InsertUpdateRecord(rsMain)
            ' Reads row 0 back after the save, so the properties reflect what the data layer
            ' stored.
            FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The stored nominees of the account (and deposit, when SerialNumber is above 0).
    ''' </summary>
    Public Function GetList(ByVal Acno As Double, ByVal SerialNumber As Short) As DataTable
        Try
            ' Uses its own dNominees and leaves rsMain and the properties of this object
            ' untouched.
            Return New dNominees().GetList(Acno, SerialNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Undoes a correction batch: each ChangeHistory row puts its OldValue back into the nominee
    ''' named by FirstCode, in the column whose position equals FieldCode, as
    ''' bSignatories.ReverseSignatoriesDetails does. A "NEW RECORD" entry marks the nominee
    ''' removed (Status 9, the rows GetList leaves out).
    ''' </summary>
    Public Function ReverseNomineesDetails(ByRef rsHist As DataTable) As Boolean
        Try
            Dim lgNominees As New dNominees
            Dim lgI As Short
            Dim lgOldValue As DataRow
            ' Stays True whenever no exception occurs, including history rows whose nominee is not
            ' found and are skipped.
            ReverseNomineesDetails = True

            ' Rows are applied in table order and each one reloads the nominee, so two entries for
            ' the same column both run and the later one's value wins.
            For Each lgOldValue In rsHist.Rows
                ' GetRecord also refills this object's properties, so after the loop they describe
                ' the last nominee found.
                If GetRecord(lgOldValue("BranchCode"), lgOldValue("FirstCode")) Then
                    ' FieldCode is matched against the column ordinal, so it depends on the column
                    ' order dNominees returns; FieldCode 4 targets the fifth column, and a code
                    ' outside 0 to Count-1 matches nothing and saves nothing.
                    For lgI = 0 To rsMain.Columns.Count - 1
                        If lgOldValue("FieldCode") = lgI Then
                            ' Appending "" turns a DBNull OldValue into "" before the compare, and
                            ' Trim and UCase make a value such as " new record " match as well.
                            If UCase(Trim(lgOldValue("OldValue") & "")) = "NEW RECORD" Then
                                rsMain.Rows(0)("Status") = 9
                            Else
                                ' The old value goes back exactly as stored in the history, DBNull
                                ' included, without the defaults FillProperties would apply.
                                rsMain.Rows(0)(lgI) = lgOldValue("OldValue")
                            End If
                            ' Saved once per history row, right after its single column changes;
                            ' Exit For then stops the column scan.
                            lgNominees.InsertUpdateRecord(rsMain)
                            Exit For
                        End If
                    Next lgI
                End If
            Next lgOldValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseNomineesDetails", gModuleName)
        End Try
    End Function

End Class
