Option Explicit On

Imports System.Transactions

Public Class bChequePaid
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError to identify where an error came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequePaid"

    Private rsMain As DataTable

    Private mvarAcno As Double
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Private mvarChequeAlpha As String
    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(ByVal Value As String)
            mvarChequeAlpha = Value
        End Set
    End Property

    Private mvarChequeNo As Integer
    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNo = Value
        End Set
    End Property

    Private mvarAmount As Decimal
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Private mvarPaidDate As Object
    Public Property PaidDate() As Object
        Get
            PaidDate = mvarPaidDate
        End Get
        Set(ByVal Value As Object)
            mvarPaidDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only the first row of rsMain. NULL numbers become 0 and a NULL ChequeAlpha becomes "".
    ''' PaidDate stays DBNull rather than Nothing, so FillRs writes it back as NULL.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                'Acno
                Acno = CDbl(IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno")))
                'ChequeAlpha
                ChequeAlpha = CStr(IIf(IsDBNull(.Rows(0)("ChequeAlpha")), "", .Rows(0)("ChequeAlpha")))
                'ChequeNo
                ChequeNo = CInt(IIf(IsDBNull(.Rows(0)("ChequeNo")), 0, .Rows(0)("ChequeNo")))
                'Amount
                Amount = CDec(IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount")))
                'PaidDate
                PaidDate = IIf(IsDBNull(.Rows(0)("PaidDate")), System.DBNull.Value, .Rows(0)("PaidDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Zero Acno, ChequeNo and Amount, and an empty ChequeAlpha, are stored as NULL. A PaidDate of
    ''' Nothing is also stored as NULL, and a DBNull PaidDate passes through unchanged.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                'Acno
                .Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                'ChequeAlpha
                .Rows(0)("ChequeAlpha") = IIf(ChequeAlpha = "", System.DBNull.Value, ChequeAlpha)
                'ChequeNo
                .Rows(0)("ChequeNo") = IIf(ChequeNo = 0, System.DBNull.Value, ChequeNo)
                'Amount
                .Rows(0)("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
                'PaidDate
                .Rows(0)("PaidDate") = IIf(IsNothing(PaidDate), System.DBNull.Value, PaidDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' ChqAlpha is ByRef Object. When a value is given, it is converted to String, used for the
    ''' lookup and written back. The caller's variable therefore ends up holding a String.
    ''' </summary>
    Public Function GetRecord(ByVal Acno As Double, ByVal ChqNo As Integer, Optional ByRef ChqAlpha As Object = Nothing) As Boolean
        'Function that gets the record into the Business Object properties after fetching
        'the records into the rsMain recordset for selected recordid
        'Returns   ---> True or Flase
        '         True ---> Record Exists
        '         False --> Record Does not exists

        Dim lClsChequePaidData As CBSData.dChequePaid
        Dim lstrChqAlpha As String
        Try
            lClsChequePaidData = New CBSData.dChequePaid

            'Update the recordset from the database
            If IsNothing(ChqAlpha) Then
                rsMain = lClsChequePaidData.GetRecord(Acno, ChqNo, "", "")
            Else
                lstrChqAlpha = CStr(ChqAlpha)
                rsMain = lClsChequePaidData.GetRecord(Acno, ChqNo, lstrChqAlpha, "")
                ChqAlpha = lstrChqAlpha
            End If
            ' When no row is found the properties keep their earlier values.
            If rsMain.Rows.Count = 0 Then
                Return False
            End If
            'fill in the values to the properties
            FillProperties()

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lClsChequePaidData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' In MODIFY mode rsMain must already hold a row from a successful GetRecord. Otherwise the new
    ''' empty table has no rows and FillRs fails on the first row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        'Function either inserts a new record or updates a existing record
        Dim lblnExists As Boolean
        Dim lClsChequePaid As CBSData.dChequePaid
        Dim lrowNew As DataRow

        Try
            lClsChequePaid = New CBSData.dChequePaid
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Fetching with zeros gives rsMain the table's columns, which the new row and
                ' FillRs need.
                lblnExists = GetRecord(0, 0)
                lrowNew = rsMain.NewRow
                rsMain.Rows.Add(lrowNew)
            End If

            'Update the recordset with the new values in the properties
            FillRs()

            InsertUpdateRecord = lClsChequePaid.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
            Else ' IF INSERTUPDATERECORD
            End If

            Return InsertUpdateRecord

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lClsChequePaid = Nothing
        End Try
    End Function
    Public Function DeleteChequePaidRecord(ByVal pAcNo As Double, ByVal pChequeNo As Integer, ByVal pPaidDate As Object, ByVal pChequeAlpha As String) As Boolean
        'This function deletes the record from the ChequePaid table given the AcNo, PaidDate and ChequeNo

        Dim lClsChequePaidData As CBSData.dChequePaid

        Try

            lClsChequePaidData = New CBSData.dChequePaid
            ' pPaidDate must convert to a Date. A DBNull value fails CDate, and the error is
            ' rethrown through LANVOVEXError.
            Return lClsChequePaidData.DeleteChequePaidRecord(pAcNo, pChequeNo, CDate(pPaidDate), pChequeAlpha)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteChequePaidRecord", gModuleName)
        Finally
            lClsChequePaidData = Nothing
        End Try
    End Function


End Class
