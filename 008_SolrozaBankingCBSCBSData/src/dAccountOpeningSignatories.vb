' Data access for the signatories of an account opening record, linked to their parent by RefAuto.
' It can fetch one signatory by Auto and RefAuto, all signatories of a parent, or a review list
' with country, state and city names. Saving writes the DataTable unchanged, and deleting removes
' every signatory of a parent at once.
Imports System.Data
Imports System.Data.OleDb
Public Class dAccountOpeningSignatories
    Inherits DataCommon
    Const TableName As String = "AccountOpeningSignatories"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountOpeningSignatories"
    ''' <summary>
    ''' Both the Auto and the RefAuto must match, so an Auto that belongs to another parent returns
    ''' an empty table.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pRefAuto As Integer, ByVal pAutoNo As Integer) As DataTable
        Try
            Dim pSelectQuery As String = dbHelper.GetSelectQuery(TableName) + " where Auto= " + CStr(pAutoNo) + " and RefAuto=" & pRefAuto
            GetRecordByAuto = OpenDataTable(pSelectQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' No Auto numbers are assigned here, so added rows are saved with whatever key values
            ' they already hold.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Function RemoveListByRefAuto(ByVal pRefAuto As Integer) As Boolean
        Try
            Dim pDeleteQuery As String
            ' Every signatory of the parent is removed in a single statement.
            pDeleteQuery = "Delete From AccountOpeningSignatories where RefAuto=" + CStr(pRefAuto)
            ExecuteQuery(pDeleteQuery, True, 180)
            ' True is returned whatever the number of deleted rows, even zero, while a failure
            ' surfaces as a thrown error.
            RemoveListByRefAuto = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveListByRefAuto", gModuleName, True)
        End Try
    End Function

    Function GetListByRefAuto(ByVal pRefAuto As Integer) As DataTable
        Try
            Dim pQuery As String = dbHelper.GetSelectQuery(TableName) + " where RefAuto=" + CStr(pRefAuto)
            GetListByRefAuto = OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByRefAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetListForReview(ByVal pRefAuto As Integer) As DataTable
        Try
            ' Columns are returned under aliases such as Add1, DOB and Email, so readers of this
            ' table must use those names. Left outer joins keep a signatory whose location codes
            ' have no match, and its names then come back null.
            Dim pQry As String = " Select S.Auto,S.Title,S.FirstName,S.MiddleName,S.Surname,S.Address1 Add1,S.Address2 Add2,S.Address3 Add3, " + _
                " S.DateOfBirth DOB, S.CountryCode, S.StateCode, S.CityCode, S.PinCode,S.EmailAddress Email,  country.CountryName,States.Name StateName,cities.Name CityName " + _
                " from AccountOpeningSignatories S " + _
                " Left Outer Join (" + GetSubQueryForLangDesc("country", "Descr", "CountryName", "Code") + ") country on S.CountryCode=country.Code  Left Outer Join States on S.StateCode=States.Code  Left Outer Join cities on S.CityCode=cities.Code " + _
                " where S.RefAuto=" & pRefAuto
            GetListForReview = OpenDataTable(pQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReview", gModuleName, True)
        End Try
    End Function
End Class
