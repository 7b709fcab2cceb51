Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Utils.FilterCollection
Imports System.Transactions

''' <summary>
''' Holds one customer remark. The properties mirror the columns of row 0 of rsMain, which is the
''' table last loaded by GetRecord.
''' </summary>
Public Class bCustomerRemarks
    Inherits BusinessCommon
    'Define the Module Name
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerRemarks"

    'Local variables to store the properties
    Private mvarAuto As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarBranchCode As Integer
    Private mvarRemType As Short 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarStatus As Short 'local copy

    'Local variable to store the recordset
    Private rsMain As DataTable

    Public Property AutoID() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AutoID
            AutoID = Me.mvarAuto
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AutoID = 5
            Me.mvarAuto = Value
        End Set
    End Property
    Public Property CustNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CustNo
            CustNo = Me.mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CustNo = 5
            Me.mvarCustNo = Value
        End Set
    End Property
    Public Property RemType() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.RemType
            RemType = Me.mvarRemType
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.RemType = 5
            Me.mvarRemType = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Remarks
            Remarks = Me.mvarRemarks
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Remarks = 5
            Me.mvarRemarks = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Status
            Status = Me.mvarStatus
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Status = 5
            Me.mvarStatus = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 only, so rsMain must hold at least one row. A null column becomes 0, or an empty
    ''' string for Remarks.
    ''' </summary>
    Private Sub FillProperties()
        'Purpose : Transfer from resultset to the properties

        Dim r As DataTable

        Try

            r = rsMain

            AutoID = IIf(IsDBNull(r.Rows(0)("Auto")), 0, r.Rows(0)("Auto"))
            CustNo = IIf(IsDBNull(r.Rows(0)("CustNo")), 0, r.Rows(0)("CustNo"))
            BranchCode = IIf(IsDBNull(r.Rows(0)("BranchCode")), 0, r.Rows(0)("BranchCode"))
            RemType = IIf(IsDBNull(r.Rows(0)("RemType")), 0, r.Rows(0)("RemType"))
            Remarks = IIf(IsDBNull(r.Rows(0)("Remarks")), "", r.Rows(0)("Remarks"))
            Status = IIf(IsDBNull(r.Rows(0)("Status")), 0, r.Rows(0)("Status"))
            r = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain. Auto is not written, so an update keeps the
    ''' row's own Auto.
    ''' </summary>
    Private Sub FillRs()
        'Purpose : Transfer from properties to the resultset

        Dim r As DataTable

        Try

            r = rsMain
            r.Rows(0)("BranchCode") = BranchCode
            r.Rows(0)("CustNo") = CustNo
            ' A RemType of 0 and an empty Remarks are stored as null. FillProperties turns them
            ' back into 0 and "", so the values survive a round trip.
            r.Rows(0)("RemType") = IIf(RemType = 0, DBNull.Value, RemType)
            r.Rows(0)("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            r.Rows(0)("Status") = Status
            r = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when no row matches. rsMain is still replaced by the empty table, and the
    ''' properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        'To retrieve the record with the given Auto ID
        Dim clsTemp As CBSData.dCustomerRemarks

        Try
            clsTemp = New CBSData.dCustomerRemarks

            'Get the record
            rsMain = clsTemp.GetRecord(lgAuto, "", Nothing)

            'Fill the record into the collection
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            clsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For an update, rsMain must already hold the row loaded by GetRecord. Otherwise a new row is
    ''' built, the same as for an insert.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim clsTemp As CBSData.dCustomerRemarks
        'Purpose : Update a record to the Database

        Dim lgStatus As Boolean
        Dim rsRow As DataRow

        Try
            clsTemp = New CBSData.dCustomerRemarks


            If (rsMain Is Nothing) Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Loads the table for Auto 0 to get its columns. FillRs writes to row 0, so the
                ' row appended below is used only when this call returns no rows.
                GetRecord(0)
                rsRow = rsMain.NewRow()
                rsMain.Rows.Add(rsRow)
            End If

            FillRs()

            lgStatus = clsTemp.InsertUpdateRecord(rsMain)
            ' Rereads row 0 after saving, so any value the data layer puts back into the row
            ' reaches the properties. Save reads AutoID after an insert for its history entry.
            FillProperties()

            If lgStatus = True Then
            End If

            InsertUpdateRecord = lgStatus

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            clsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' FillCollection reads this table by column position, in the order Auto, BranchCode, CustNo,
    ''' Remarks, RemType, Status.
    ''' </summary>
    Public Function GetList(ByVal lgCustNo As Integer) As DataTable
        'Purpose : Get Record list
        Dim clsTemp As CBSData.dCustomerRemarks

        Try
            clsTemp = New CBSData.dCustomerRemarks
            Return clsTemp.GetList(lgCustNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            clsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each history row names the remark Auto in FirstCode and the column position in FieldCode.
    ''' Rows whose remark is not found are skipped. Always returns True, because errors are thrown.
    ''' </summary>
    Public Function ReverseRemarksDetails(ByRef rsHist As DataTable) As Boolean
        Dim xCount As Short
        Dim objHist As CBSData.dCustomerRemarks
        Dim lgStatus As Boolean

        Dim objRow As DataRow

        Try

            objHist = New CBSData.dCustomerRemarks
            lgStatus = True

            If rsHist.Rows.Count > 0 Then

                For Each objRow In rsHist.Rows
                    If GetRecord(objRow("FirstCode")) Then
                        'Loop through the record set
                        For xCount = 0 To rsMain.Columns.Count - 1
                            'Check if the fields are the same
                            If objRow("FieldCode") = xCount Then
                                'Reverse the fields
                                If UCase(Trim(objRow("OldValue") & "")) = "NEW RECORD" Then
                                    rsMain.Rows(0)("Status") = 9
                                Else
                                    rsMain.Rows(0)(xCount) = objRow("OldValue")
                                End If
                                ' Saves straight through the data layer, with one write per
                                ' history row, so the properties of this object are not refreshed.
                                objHist.InsertUpdateRecord(rsMain)
                                Exit For
                            End If
                        Next
                    End If
                Next

            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseRemarksDetails", gModuleName)
        End Try

        Return lgStatus

    End Function


End Class
