' Holds one customer nominee record as properties and moves it between those properties and a
' one-row DataTable supplied by dCustomerNominee. GetRecord loads the table and copies row 0 into
' the properties through FillProperties, and InsertUpdateRecord copies the properties back through
' FillRs before handing the table to the data layer. The shared rsMain table ties these steps
' together, so an update needs an earlier GetRecord on the same instance, or else the insert path
' builds a fresh row. ReverseNomineeDetails replays history rows against stored records. Each
' method rethrows errors through LANVOVEXError with its own name and the module name.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions

Public Class bCustomerNominee
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerNominee"

    Private mvarCustNo As Int32
    Private mvarAutoNo As Int32
    Private mvarBranchCode As Integer
    Private mvarName As String
    Private mvarRelation As String
    ''' <summary>
    ''' Typed Object so it can carry DBNull.Value for a missing date as well as a Date.
    ''' </summary>
    Private mvarBirthDate As Object
    Private mvarPercentage As Decimal
    Private mvarRelationCode As Int16
    Private mvarStatus As Int16
    Private mvarNomineeCustNo As Int32
    ''' <summary>
    ''' Last table loaded by GetRecord. Row 0 is the record that FillProperties reads and FillRs
    ''' writes, so both need at least one row.
    ''' </summary>
    Private rsMain As DataTable

    Public Property CustNo() As Int32
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Int32)
            mvarCustNo = Value
        End Set
    End Property

    Public Property AutoID() As Int32
        Get
            AutoID = mvarAutoNo
        End Get
        Set(ByVal Value As Int32)
            mvarAutoNo = Value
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

    Public Property BirthDate() As Object
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal Value As Object)
            mvarBirthDate = Value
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

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property RelationCode() As Int16
        Get
            RelationCode = mvarRelationCode
        End Get
        Set(ByVal Value As Int16)
            mvarRelationCode = Value
        End Set
    End Property

    Public Property NomineeCustNo() As Int32
        Get
            NomineeCustNo = mvarNomineeCustNo
        End Get
        Set(ByVal Value As Int32)
            mvarNomineeCustNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Database nulls become 0 or an empty string, except BirthDate, which keeps DBNull.Value. Only
    ''' row 0 is read, and an empty table makes the Rows(0) access throw.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                Relation = IIf(IsDBNull(.Rows(0).Item("Relation")), "", .Rows(0).Item("Relation"))
                BirthDate = IIf(IsDBNull(.Rows(0).Item("BirthDate")), DBNull.Value, .Rows(0).Item("BirthDate"))
                RelationCode = IIf(IsDBNull(.Rows(0).Item("RelationCode")), 0, .Rows(0).Item("RelationCode"))
                Percentage = IIf(IsDBNull(.Rows(0).Item("Percentage")), 0, .Rows(0).Item("Percentage"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                NomineeCustNo = IIf(IsDBNull(.Rows(0).Item("NomineeCustNo")), 0, .Rows(0).Item("NomineeCustNo"))
            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillProperties", gModuleName))
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Mirrors FillProperties: a CustNo, BranchCode or RelationCode of 0 and an empty
                ' Name or Relation are stored as DBNull, so values read back from null as 0 or ""
                ' go back to null.
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0).Item("Relation") = IIf(Relation = "", DBNull.Value, Relation)
                ' DBNull.Value.ToString returns an empty string, so a BirthDate left as DBNull by
                ' FillProperties is caught before CDate runs. Date.MinValue is also treated as no
                ' date.
                If IsNothing(BirthDate) OrElse BirthDate.ToString = "" OrElse CDate(BirthDate) = Date.MinValue Then
                    .Rows(0).Item("BirthDate") = DBNull.Value
                Else
                    .Rows(0).Item("BirthDate") = BirthDate
                End If
                .Rows(0).Item("RelationCode") = IIf(RelationCode = 0, DBNull.Value, RelationCode)
                ' Unlike the fields above, these three are written as they are, so 0 is stored as
                ' 0 rather than null.
                .Rows(0).Item("Percentage") = Percentage
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("NomineeCustNo") = NomineeCustNo
            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillRs", gModuleName))
        End Try
    End Sub

    ''' <summary>
    ''' With no lgBranchCode the data layer's one-argument overload is used. Passing any object,
    ''' even one holding 0, selects the branch-filtered overload.
    ''' </summary>
    Public Function GetList(ByVal lgCustNo As Int32, Optional ByRef lgBranchCode As Object = Nothing) As DataTable
        Dim dNominee As dCustomerNominee
        Try
            dNominee = New dCustomerNominee
            If IsNothing(lgBranchCode) Then
                Return (dNominee.GetList(lgCustNo))
            Else
                Return (dNominee.GetList(lgCustNo, lgBranchCode))
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetList", gModuleName))
        Finally
            dNominee = Nothing
        End Try
    End Function

    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        Dim dNominee As dCustomerNominee
        Try
            dNominee = New dCustomerNominee
            rsMain = dNominee.GetRecord(AutoNo)
            ' When no row matches, the result stays False and the properties keep their previous
            ' values. A nonzero row count converts to True under Option Strict Off.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName))
        Finally
            dNominee = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim dNominee As New dCustomerNominee
            ' A missing table forces the insert path even when UpdateMode asks for an update.
            ' GetRecord(0) replaces rsMain with the data layer's table so the added row gets its
            ' columns, and FillRs below writes row 0.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                Dim RowNew As DataRow = rsMain.NewRow
                rsMain.Rows.Add(RowNew)
            End If

            FillRs()
            InsertUpdateRecord = dNominee.InsertUpdateRecord(rsMain)

            dNominee = Nothing
            ' On success the properties are reloaded from row 0 so they match the table that was
            ' saved.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", gModuleName))
        End Try
    End Function

    Public Function RemoveContents(ByVal lgCustNo As Int32, Optional ByRef lgBranchId As Object = Nothing) As Boolean
        Dim dNominee As dCustomerNominee
        Try
            dNominee = New dCustomerNominee
            If IsNothing(lgBranchId) Then
                Return (dNominee.RemoveContents(lgCustNo))
            Else
                RemoveContents = (dNominee.RemoveContents(lgCustNo, lgBranchId))
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RemoveContents", gModuleName))
        Finally
            dNominee = Nothing
        End Try
    End Function

    Public Function ReverseNomineeDetails(ByRef rsHist As DataTable) As Boolean
        'Function to reverse the changes in Nominee Details for a given history
        Dim lgFieldCode As Int16
        Dim dNominee As dCustomerNominee
        Try
            dNominee = New dCustomerNominee
            ' Stays True unless an exception is thrown. History rows that are skipped do not
            ' change it.
            ReverseNomineeDetails = True

            If rsHist.Rows.Count > 0 Then
                Dim Row As DataRow
                For Each Row In rsHist.Rows()
                    ' FirstCode is the nominee's AutoNo. GetRecord replaces rsMain and this
                    ' object's properties with that record, and a record that is not found skips
                    ' the history row.
                    If GetRecord(Row.Item("FirstCode")) Then
                        ' FieldCode is a column ordinal in rsMain, and the loop acts only when it
                        ' falls in 0 to Columns.Count - 1. For example, FieldCode 3 restores
                        ' column 3 when the table has more than 3 columns, while a FieldCode past
                        ' the last column does nothing.
                        For lgFieldCode = 0 To rsMain.Columns.Count - 1
                            If Row.Item("FieldCode") = lgFieldCode Then
                                ' Appending "" turns a null OldValue into an empty string. An old
                                ' value of NEW RECORD, in any case, sets Status to 9 instead of
                                ' restoring a column value.
                                If UCase(Trim(Row.Item("OldValue") & "")) = "NEW RECORD" Then
                                    rsMain.Rows(0).Item("Status") = 9
                                Else
                                    rsMain.Rows(0).Item(lgFieldCode) = Row.Item("OldValue")
                                End If
                                ' Each history row is saved straight away, so several changes to
                                ' one nominee produce one save each.
                                dNominee.InsertUpdateRecord(rsMain)
                                Exit For
                            End If
                        Next lgFieldCode
                    End If
                Next Row
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "ReverseNomineeDetails", gModuleName))
        Finally
            dNominee = Nothing
        End Try
    End Function

End Class
