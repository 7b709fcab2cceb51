Option Explicit On

Imports System.Data.SqlClient
Imports System.Transactions

Public Class bChequeBookSummary
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError to identify where an error came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookSummary"

    ''' <summary>
    ''' Page sizes that UpdateSummarisedPosition maps to the Pages10 to Pages100 counters.
    ''' </summary>
    Private Const CSTPAGE10 As Short = 10
    Private Const CSTPAGE20 As Short = 20
    Private Const CSTPAGE25 As Short = 25
    Private Const CSTPAGE50 As Short = 50
    Private Const CSTPAGE100 As Short = 100

    Private rsMain As DataTable

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Private mvarPages10 As Integer
    Public Property Pages10() As Integer
        Get
            Pages10 = mvarPages10
        End Get
        Set(ByVal Value As Integer)
            mvarPages10 = Value
        End Set
    End Property

    Private mvarPages20 As Integer
    Public Property Pages20() As Integer
        Get
            Pages20 = mvarPages20
        End Get
        Set(ByVal Value As Integer)
            mvarPages20 = Value
        End Set
    End Property

    Private mvarPages25 As Integer
    Public Property Pages25() As Integer
        Get
            Pages25 = mvarPages25
        End Get
        Set(ByVal Value As Integer)
            mvarPages25 = Value
        End Set
    End Property

    Private mvarPages50 As Integer
    Public Property Pages50() As Integer
        Get
            Pages50 = mvarPages50
        End Get
        Set(ByVal Value As Integer)
            mvarPages50 = Value
        End Set
    End Property

    Private mvarPages100 As Integer
    Public Property Pages100() As Integer
        Get
            Pages100 = mvarPages100
        End Get
        Set(ByVal Value As Integer)
            mvarPages100 = Value
        End Set
    End Property

    Private mvarD1 As Integer
    Public Property D1() As Integer
        Get
            D1 = mvarD1
        End Get
        Set(ByVal Value As Integer)
            mvarD1 = Value
        End Set
    End Property

    Private mvarD2 As Integer
    Public Property D2() As Integer
        Get
            D2 = mvarD2
        End Get
        Set(ByVal Value As Integer)
            mvarD2 = Value
        End Set
    End Property

    Private mvarD3 As Integer
    Public Property D3() As Integer
        Get
            D3 = mvarD3
        End Get
        Set(ByVal Value As Integer)
            mvarD3 = Value
        End Set
    End Property

    Private mvarD4 As Integer
    Public Property D4() As Integer
        Get
            D4 = mvarD4
        End Get
        Set(ByVal Value As Integer)
            mvarD4 = Value
        End Set
    End Property

    Private mvarD5 As Integer
    Public Property D5() As Integer
        Get
            D5 = mvarD5
        End Get
        Set(ByVal Value As Integer)
            mvarD5 = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads only the first row of rsMain, so rsMain must hold at least one row. A NULL count
    ''' becomes 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                'BranchCode
                BranchCode = CInt(IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode")))
                'Pages10
                Pages10 = CInt(IIf(IsDBNull(.Rows(0)("Pages10")), 0, .Rows(0)("Pages10")))
                'Pages20
                Pages20 = CInt(IIf(IsDBNull(.Rows(0)("Pages20")), 0, .Rows(0)("Pages20")))
                'Pages25
                Pages25 = CInt(IIf(IsDBNull(.Rows(0)("Pages25")), 0, .Rows(0)("Pages25")))
                'Pages50
                Pages50 = CInt(IIf(IsDBNull(.Rows(0)("Pages50")), 0, .Rows(0)("Pages50")))
                'Pages100
                Pages100 = CInt(IIf(IsDBNull(.Rows(0)("Pages100")), 0, .Rows(0)("Pages100")))
                'D1
                D1 = CInt(IIf(IsDBNull(.Rows(0)("D1")), 0, .Rows(0)("D1")))
                'D2
                D2 = CInt(IIf(IsDBNull(.Rows(0)("D2")), 0, .Rows(0)("D2")))
                'D3
                D3 = CInt(IIf(IsDBNull(.Rows(0)("D3")), 0, .Rows(0)("D3")))
                'D4
                D4 = CInt(IIf(IsDBNull(.Rows(0)("D4")), 0, .Rows(0)("D4")))
                'D5
                D5 = CInt(IIf(IsDBNull(.Rows(0)("D5")), 0, .Rows(0)("D5")))
            End With
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module names, so callers
            ' get one wrapped exception type.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes to the first row of rsMain and is the reverse of FillProperties. A zero value is
    ''' stored as NULL, which reads back as 0. For example, Pages50 = 0 is saved as NULL and loads
    ''' again as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                'BranchCode
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                'Pages10
                .Rows(0)("Pages10") = IIf(Pages10 = 0, System.DBNull.Value, Pages10)
                'Pages20
                .Rows(0)("Pages20") = IIf(Pages20 = 0, System.DBNull.Value, Pages20)
                'Pages25
                .Rows(0)("Pages25") = IIf(Pages25 = 0, System.DBNull.Value, Pages25)
                'Pages50
                .Rows(0)("Pages50") = IIf(Pages50 = 0, System.DBNull.Value, Pages50)
                'Pages100
                .Rows(0)("Pages100") = IIf(Pages100 = 0, System.DBNull.Value, Pages100)
                'D1
                .Rows(0)("D1") = IIf(D1 = 0, System.DBNull.Value, D1)
                'D2
                .Rows(0)("D2") = IIf(D2 = 0, System.DBNull.Value, D2)
                'D3
                .Rows(0)("D3") = IIf(D3 = 0, System.DBNull.Value, D3)
                'D4
                .Rows(0)("D4") = IIf(D4 = 0, System.DBNull.Value, D4)
                'D5
                .Rows(0)("D5") = IIf(D5 = 0, System.DBNull.Value, D5)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the summary row for one branch into rsMain and the properties. When no row is found it
    ''' returns False and leaves every property holding its previous value, so a caller must check
    ''' the result before reading them.
    ''' </summary>
    Public Function GetRecord(ByVal lgBranchId As Integer) As Boolean
        'Function that gets the record into the Business Object properties after fetching
        'the records into the rsMain recordset for selected recordid
        'Returns   ---> True or Flase
        '         True ---> Record Exists
        '         False --> Record Does not exists

        Dim lClsChequeBookSummaryData As CBSData.dChequeBookSummary

        Try
            lClsChequeBookSummaryData = New CBSData.dChequeBookSummary
            'Update the recordset from the database
            rsMain = lClsChequeBookSummaryData.GetRecord(lgBranchId, "")
            If rsMain.Rows.Count = 0 Then
                Return False
            End If
            'fill in the values to the properties
            FillProperties()

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lClsChequeBookSummaryData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        'Function either inserts a new record or updates a existing record

        Dim lClsChequeBkSummary As CBSData.dChequeBookSummary
        Dim lrowNew As DataRow

        Try
            lClsChequeBkSummary = New CBSData.dChequeBookSummary
            ' Or evaluates both sides, which is harmless here. A MODIFY call with no table loaded
            ' also takes this branch.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                'We need to create a new recordset if 
                ' 1) It is not created
                ' 2) If the calling procedure wants to insert a new record

                'Create a recordset with just one record
                rsMain = New DataTable

                'We also need the layout of the table, without keeping any of its existing rows
                'or changing the properties
                rsMain = lClsChequeBkSummary.GetRecord(0, "")
                rsMain.Clear()

                'Create a new record
                lrowNew = rsMain.NewRow
                rsMain.Rows.Add(lrowNew)
            End If

            'Update the recordset with the new values in the properties
            FillRs()

            ' The data layer saves whatever rows rsMain holds, so a MODIFY call writes back the
            ' row loaded by the last GetRecord.
            InsertUpdateRecord = lClsChequeBkSummary.InsertUpdateRecord(rsMain)
            lClsChequeBkSummary = Nothing
            If InsertUpdateRecord Then
            Else ' IF INSERTUPDATERECORD
            End If

            Return InsertUpdateRecord

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lClsChequeBkSummary = Nothing
        End Try
    End Function

    ''' <summary>
    ''' GetRecord must run first. It loads the stored counts into the properties and leaves the
    ''' branch row in rsMain, which the MODIFY save then writes back. Without that row the save has
    ''' nothing to update.
    ''' </summary>
    Public Function UpdateSummarisedPosition(ByVal lgBranchId As Integer, ByVal intChqPage As Short, ByVal lgNoofBooks As Integer) As Boolean
        'Procedure to update the Cheque Book Summary Table after
        'issuing a cheque book
        'Returns True if successful

        Dim lblnExists As Boolean

        Try
            'We need to get the total no of pages issued so far in this quarter
            'from the table
            lblnExists = GetRecord(lgBranchId)

            ' When the branch has no summary row, nothing is inserted and the method returns
            ' False.
            If lblnExists Then
                'On inserting the following fields also should get updated
                'Depending on the page count given return the respective numbers
                Select Case intChqPage
                    Case CSTPAGE10
                        Pages10 = Pages10 + lgNoofBooks
                    Case CSTPAGE20
                        Pages20 = Pages20 + lgNoofBooks
                    Case CSTPAGE25
                        Pages25 = Pages25 + lgNoofBooks
                    Case CSTPAGE50
                        Pages50 = Pages50 + lgNoofBooks
                    Case CSTPAGE100
                        Pages100 = Pages100 + lgNoofBooks
                End Select

                lblnExists = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)

            End If
            Return lblnExists
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSummarisedPosition", gModuleName)
        End Try
    End Function
End Class
