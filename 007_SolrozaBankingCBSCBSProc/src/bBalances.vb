#Region "Namespace"
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

#End Region

''' <summary>
''' Holds one balance row for an account and date, and passes the period and as-on balance lookups
''' through to dBalances.
''' </summary>
Public Class bBalances
    Inherits BusinessCommon

#Region "Private Variables"
    '*************************************************
    'Class Name     bBalances
    'Project Name   iCBSBusiness
    'Type           Class Module
    'Date Created   Thursday, July 28, 2005
    'Purpose        This Class Module has two waiys of working
    '               1) Single Moethod : In this the class will handle everything
    '                   from its own.Eg : Insert and retriving the records
    '               2) Collection of records : Here you will have to accept a record set and
    '               then recursively have to call this class to get the records.A method to insert
    '               /update all the records present in the collection class is also present
    '               This will deal with addition of new records, update of all the existing records
    '               and deletion of the selected records
    'ChangeLog      Created
    '*************************************************


    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBalances"

    Private mvarAcno As Double
    Private mvarTrnDate As Object
    Private mvarOpeningBalance As Decimal
    Private mvarClosingBalance As Decimal
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Starts as Nothing, so InsertUpdateRecord loads the table's columns first. GetRecord replaces
    ''' it with whatever table dBalances returns.
    ''' </summary>
    Private rsMain As DataTable

#End Region


#Region "Public Property Procedures"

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

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property OpeningBalance() As Decimal
        Get

            OpeningBalance = mvarOpeningBalance
        End Get
        Set(ByVal Value As Decimal)

            mvarOpeningBalance = Value
        End Set
    End Property

    Public Property ClosingBalance() As Decimal
        Get

            ClosingBalance = mvarClosingBalance
        End Get
        Set(ByVal Value As Decimal)

            mvarClosingBalance = Value
        End Set
    End Property



#End Region

#Region "Fill Properties and Fill Rs"
    Private Sub FillProperties()
        Try
            With rsMain
                ' Null columns load as 0, so a missing balance and a zero balance look the same to
                ' callers.
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                ' TrnDate is an Object so that it can keep DBNull.Value when the stored date is
                ' null. Callers must allow for DBNull as well as a date.
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                OpeningBalance = IIf(IsDBNull(.Rows(0).Item("OpeningBalance")), 0, .Rows(0).Item("OpeningBalance"))
                ClosingBalance = IIf(IsDBNull(.Rows(0).Item("ClosingBalance")), 0, .Rows(0).Item("ClosingBalance"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Acno") = mvarAcno
                .Rows(0).Item("TrnDate") = TrnDate
                ' Zero balances are written as DBNull, and FillProperties reads DBNull back as 0.
                ' For example, a ClosingBalance of 0 is stored as null and reads back as 0.
                .Rows(0).Item("OpeningBalance") = IIf(OpeningBalance = 0, DBNull.Value, OpeningBalance)
                .Rows(0).Item("ClosingBalance") = IIf(ClosingBalance = 0, DBNull.Value, ClosingBalance)
                ' Acno, TrnDate and BranchCode are written as they stand, even when they are 0, so
                ' they never become null on this path.
                .Rows(0).Item("BranchCode") = BranchCode
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub
#End Region


#Region "Single Collection"


    ''' <summary>
    ''' Returns True only when a row is found, and only row 0 is loaded. When nothing is found the
    ''' result is False and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal vTrnDate As Object) As Boolean
        'Parameters     
        '     ByVal dblAcNo as Double - 
        '     ByVal vTrnDate as Object - 
        'Returns        GetRecord as Boolean - 
        'Date Created   Thursday, July 28, 2005
        'Changelog      Created
        Try
            Dim objDBalances As New dBalances
            rsMain = objDBalances.GetRecord(dblAcNo, vTrnDate)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                Return True
            End If
            objDBalances = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        'Parameters     
        '     ByRef UpdateMode as DataUpdateEnum - 
        'Returns        InsertUpdateRecord as Boolean - 
        'Date Created   Thursday, July 28, 2005
        'Changelog      Created

        Try
            Dim objDBalances As New dBalances
            Dim blnResult As Boolean
            ' Loads the stored row for the current Acno and TrnDate, so set both before saving on
            ' a fresh object. The properties keep the values the caller set.
            If rsMain Is Nothing Then
                rsMain = objDBalances.GetRecord(Acno, TrnDate)
            End If
            ' FillRs always writes into Rows(0). The row added here is the one filled only when
            ' the table was empty beforehand.
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                Dim drow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drow)
            End If

            ' In edit mode row 0 must already exist from GetRecord. If it does not, Rows(0) throws
            ' and the error is rethrown through LANVOVEXError.
            Call FillRs()
            blnResult = objDBalances.InsertUpdateRecord(rsMain)
            objDBalances = Nothing
            Return blnResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

#End Region

#Region "Balance for specified dates"
    ''' <summary>
    ''' Returns False and leaves crRetOpeningBal unchanged when no row comes back. A null in the
    ''' first column gives 0 and still returns True.
    ''' </summary>
    Public Function GetOpeningBalForSpecificDates(ByVal dblAcNo As Double, ByVal vSTrnDate As Date, ByVal vETrnDate As Date, ByRef crRetOpeningBal As Decimal) As Boolean

        Dim rsTemp As New DataTable

        Try
            Dim objDBalances As New dBalances

            rsTemp = objDBalances.GetOpeningBalForSpecificDates(dblAcNo, vSTrnDate, vETrnDate, Nothing)

            GetOpeningBalForSpecificDates = False

            If rsTemp.Rows.Count <> 0 Then
                crRetOpeningBal = IIf(IsDBNull(rsTemp.Rows(0).Item(0)), 0, rsTemp.Rows(0).Item(0))

                GetOpeningBalForSpecificDates = True
            End If

            rsTemp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpeningBalForSpecificDates", gModuleName)

        End Try
    End Function
#End Region

    Public Function GetMinBalForAcNoPeriod(ByVal pdblAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object, Optional ByVal mIsForOpeningBalance As Boolean = False) As Decimal
        Try
            Dim objDBalances As New dBalances

            GetMinBalForAcNoPeriod = objDBalances.GetMinBalForAcNoPeriod(pdblAcNo, pStartDate, pEndDate, mIsForOpeningBalance)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinBalForAcNoPeriod", gModuleName)
        End Try

    End Function

    Public Function GetOpBalOnDate(ByVal pAcNo As Double, ByVal pAsOn As Object) As Decimal
        Try
            Dim objDBalances As New dBalances

            GetOpBalOnDate = objDBalances.GetOpBalOnDate(pAcNo, pAsOn)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpBalOnDate", gModuleName)
        End Try
    End Function

    Public Function GetRDInterestAsOnDate(ByVal pAcNo As Double, ByVal pAsOn As Object) As Decimal
        Try
            Dim objDBalances As New dBalances

            ' The data layer takes no purpose argument (its third is the branch code), so none is passed.
            GetRDInterestAsOnDate = objDBalances.GetRDInterestAsOnDate(pAcNo, pAsOn)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRDInterestAsOnDate", gModuleName)
        End Try

    End Function


End Class
