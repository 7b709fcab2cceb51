' Wraps one customer-number change record for a branch: the old and new customer numbers, plus
' entry, operator and authorisation fields. GetRecord loads a table for an Auto id from
' dCustomerChangeHistory into rsMain and copies its first row into the properties.
' InsertUpdateRecord copies the properties back into that row, hands the table to the data layer
' to save, then reloads the properties from the row. PassReject uses both to record a supervisor's
' pass or reject, and GetListForAuthorisation passes the data layer's list straight through. Every
' error is rethrown wrapped by LANVOVEXError with the method name and module name.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData

Public Class bCustomerChangeHistory
    Inherits BusinessCommon

    '=============================
    'Description : Change of Customer Number
    'Created     : 20th JAN 2009
    '=============================

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerChangeHistory"

    'Column Name = Field Name in Database
    Private mvarAuto As Integer                 'Auto
    Private mvarBranchCode As Integer           'BranchCode
    Private mvarOldCustNo As Integer            'OldCustNo
    Private mvarNewCustNo As Integer            'NewCustNo
    Private mvarEntryDate As Object             'EntryDate
    Private mvarOperator As Integer             'Operator
    Private mvarAuthorised As Short             'Authorised
    Private mvarStatus As Short                 'Status
    Private mvarAuthorisedDate As Object        'AuthorisedDate
    Private mvarSupervisor As Integer           'Supervisor

    ''' <summary>
    ''' Table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; the property
    ''' copies use only its first row, and it stays Nothing until a record is loaded or an insert is
    ''' prepared.
    ''' </summary>
    Private rsMain As DataTable 'dCustomerChangeHistory.ChangeRecordSet

    Private blnPass As Boolean
    Private blnReject As Boolean

    Public Property AutoID() As Integer 'Auto
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Integer  'BranchCode
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property OldCustNo() As Integer  'OldCustNo
        Get
            OldCustNo = mvarOldCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarOldCustNo = Value
        End Set
    End Property

    Public Property NewCustNo() As Integer  'NewCustNo
        Get
            NewCustNo = mvarNewCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarNewCustNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as Object so it can carry DBNull.Value from FillProperties; FillRs writes it back to
    ''' the row unchanged.
    ''' </summary>
    Public Property EntryDate() As Object 'EntryDate
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property OperatorID() As Integer 'Operator
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Authorised() As Short 'Authorised
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Short 'Status
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Object like EntryDate; PassReject stores the value from gWorkingDateOfHO here.
    ''' </summary>
    Public Property AuthorisedDate() As Object 'AuthorisedDate
        Get
            AuthorisedDate = mvarAuthorisedDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisedDate = Value
        End Set
    End Property

    Public Property Supervisor() As Integer 'Supervisor
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the first row into the properties, turning a null integer or short column into 0
    ''' while null dates stay DBNull.Value, so a record with a null BranchCode reads back as
    ''' BranchCode = 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain

                ' Rows(0) must exist; with an empty table this throws, and the error is rethrown
                ' through LANVOVEXError.
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))                   'Auto
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))                   'BranchCode
                OldCustNo = IIf(IsDBNull(.Rows(0)("OldCustNo")), 0, .Rows(0)("OldCustNo"))                   'OldCustNo
                NewCustNo = IIf(IsDBNull(.Rows(0)("NewCustNo")), 0, .Rows(0)("NewCustNo"))                   'NewCustNo
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), System.DBNull.Value, .Rows(0)("EntryDate"))                   'EntryDate
                OperatorID = IIf(IsDBNull(.Rows(0)("Operator")) = True, 0, .Rows(0)("Operator"))                      'Operator
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")) = True, 0, .Rows(0)("Authorised"))               'Authorised
                Status = IIf(IsDBNull(.Rows(0)("Status")) = True, 0, .Rows(0)("Status"))                'Status
                AuthorisedDate = IIf(IsDBNull(.Rows(0)("AuthorisedDate")), System.DBNull.Value, .Rows(0)("AuthorisedDate"))                'AuthorisedDate
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))                   'Supervisor
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties. Integer properties compared with Nothing are tested against 0, so
    ''' a zero BranchCode, customer number, operator or supervisor is stored as NULL; Authorised and
    ''' Status are written as they are, so 0 stays 0. Auto is never written, which leaves its value
    ''' to the row.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = Nothing, System.DBNull.Value, BranchCode)
                .Rows(0)("OldCustNo") = IIf(OldCustNo = Nothing, System.DBNull.Value, OldCustNo)
                .Rows(0)("NewCustNo") = IIf(NewCustNo = Nothing, System.DBNull.Value, NewCustNo)
                .Rows(0)("EntryDate") = EntryDate
                .Rows(0)("Operator") = IIf(OperatorID = Nothing, System.DBNull.Value, OperatorID)
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Status") = Status
                ' DBNull.Value is not Nothing, so a null date loaded by FillProperties passes
                ' through unchanged; only an Object that was never set becomes DBNull here.
                .Rows(0)("AuthorisedDate") = IIf(IsNothing(AuthorisedDate), System.DBNull.Value, AuthorisedDate)
                .Rows(0)("Supervisor") = IIf(Supervisor = Nothing, System.DBNull.Value, Supervisor)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's table for lngAuto even when that table is empty. A
    ''' nonzero row count counts as True. With no rows the function ends without Return and yields
    ''' False, and the properties keep whatever they held before.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer) As Boolean
        Try
            Dim objRec As New dCustomerChangeHistory
            rsMain = objRec.GetRecord(lngAuto)
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objRec As New dCustomerChangeHistory
            Dim draRow As DataRow
            ' A fresh table is prepared for an insert or when nothing has been loaded. An update
            ' of a loaded record reuses the existing rsMain and its first row, so GetRecord must
            ' have succeeded first.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Reloads rsMain from the data layer with id 0 so the table has its columns before
                ' a blank row is appended; the New DataTable above is replaced by this call.
                GetRecord(0)

                Dim strCurrentDate As String = gWorkingDateOfHO()
                draRow = rsMain.NewRow
                rsMain.Rows.Add(draRow)
            End If
            ' Copies the properties into row 0 of rsMain before the data layer saves the whole
            ' table.
            FillRs()

            '~~~ Insert record in Database ~~~
            Dim blnSuccess As Boolean = objRec.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save, so the properties end up matching
            ' whatever the row holds once the data layer has finished with it.
            FillProperties()

            If blnSuccess = True Then
            End If
            Return blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Loads record lngAuto and stamps it with Authorised = 1, supervisor iSpr and the head-office
    ''' working date. It then saves in Update mode, which reuses the table GetRecord just loaded.
    ''' Returns False when the record is missing, when the save fails, or when intPassReject is
    ''' neither Pass nor Reject.
    ''' </summary>
    Public Function PassReject(ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            Dim dtCurrentDate As Object
            dtCurrentDate = gWorkingDateOfHO()

            PassReject = False

            If GetRecord(lngAuto) = True Then
                Me.Authorised = 1
                Me.Supervisor = iSpr
                Me.AuthorisedDate = dtCurrentDate

                If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                        Return True
                    End If

                ElseIf intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    ' Only the reject path changes Status, setting it to 9 before the same update;
                    ' a pass leaves Status as it was loaded.
                    Me.Status = 9
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                        PassReject = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table unchanged; objRec is released in Finally whether or not the
    ''' call throws.
    ''' </summary>
    Public Function GetListForAuthorisation() As DataTable
        Dim objRec As dCustomerChangeHistory
        Try
            objRec = New dCustomerChangeHistory

            '~~~ Retrieves data from Database ~~~
            GetListForAuthorisation = objRec.GetListForAuthorisation()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            objRec = Nothing
        End Try
    End Function

End Class
