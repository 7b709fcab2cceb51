' Loads, edits and saves one record identified by account number, month and year, working between
' a data-layer object and a set of public properties. GetRecord fetches a DataTable into rsMain,
' and FillProperties copies its first row into the backing fields. InsertUpdateRecord then writes
' the fields back with FillRs and hands the table to the data layer. PassReject chains these steps
' to authorise or reject a loaded record. GetListForTransaction works out the end date of the
' current quarter from the bank's year-end date before requesting a list.
#Region "Imports.........."

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Public Class bQISTransaction
    Inherits BusinessCommon

#Region "Members/variables"
    ''' <summary>
    ''' GetRecord fills these fields from the first row, and FillRs writes them back to it. Most
    ''' numeric fields become DBNull when they are zero.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarBranchCode As Long
    Private mvarQISMth As Integer
    Private mvarQISYr As Integer
    ''' <summary>
    ''' The date fields are typed Object because FillProperties copies the date columns without a
    ''' null check, so they can hold DBNull.
    ''' </summary>
    Private mvarDueDate As Object
    Private mvarQISRecdDate As Object
    Private mvarRemarks As String
    Private mvarActionTaken As Integer
    Private mvarOperator As Integer
    Private mvarTrnDate As Object
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Integer

    ''' <summary>
    ''' PassReject sets these flags, InsertUpdateRecord reads them, and its Finally block clears
    ''' them again. While either flag is set, TrnDate is not overwritten with the head-office
    ''' working date.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean

    ''' <summary>
    ''' Holds the table from the last GetRecord. InsertUpdateRecord sets it to Nothing after every
    ''' save, so the next update needs a fresh GetRecord.
    ''' </summary>
    Private rsMain As DataTable
#End Region


    ''' <summary>
    ''' Each method passes this name to the error wrapper along with its own name.
    ''' </summary>
    Protected Const g_modName As String =
        "Solroza.Banking.CBS.CBSProc.bQISTransaction"

#Region "Properties"
    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is Double but the field is Long, so an assigned value is rounded to a whole
    ''' number when it is stored.
    ''' </summary>
    Public Property BranchCode() As Double
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Double)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property QISMth() As Integer
        Get
            Return mvarQISMth
        End Get
        Set(ByVal Value As Integer)
            mvarQISMth = Value
        End Set
    End Property

    Public Property DueDate() As Object
        Get
            Return mvarDueDate
        End Get
        Set(ByVal Value As Object)
            mvarDueDate = Value
        End Set
    End Property

    Public Property QISRecdDate() As Object
        Get
            Return mvarQISRecdDate
        End Get
        Set(ByVal Value As Object)
            mvarQISRecdDate = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property ActionTaken() As Integer
        Get
            Return mvarActionTaken
        End Get
        Set(ByVal Value As Integer)
            mvarActionTaken = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Operator" column in both FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property Authorised() As Integer
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property QISYr() As Integer
        Get
            Return mvarQISYr
        End Get
        Set(ByVal value As Integer)
            mvarQISYr = value
        End Set
    End Property
#End Region

    Private Sub FillProperties()
        Try
            ' If no row was loaded, the properties keep their current values.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                Acno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                QISMth = IIf(IsDBNull(.Item("QISMth")), 0, .Item("QISMth"))
                QISYr = IIf(IsDBNull(.Item("QISYr")), 0, .Item("QISYr"))
                ' Dates are copied as they are, so a null column leaves DBNull in the property.
                DueDate = .Item("DueDate")
                QISRecdDate = .Item("QISRecdDate")
                Remarks = IIf(IsDBNull(.Item("Remarks")), "", .Item("Remarks"))
                ActionTaken = IIf(IsDBNull(.Item("ActionTaken")), 0, .Item("ActionTaken"))
                Operator_Renamed = IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator"))
                TrnDate = .Item("TrnDate")
                Supervisor = IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the properties into the first row of rsMain, so rsMain must already hold at least one
    ''' row. Zero numbers, empty Remarks and null dates become DBNull. For example, ActionTaken = 0
    ''' is stored as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Dim drNew As DataRow
        Try
            With rsMain
                drNew = .Rows(0)
                drNew.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                drNew.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                ' The month and year are always written, even when zero, unlike the other numeric
                ' columns.
                drNew.Item("QISMth") = QISMth
                drNew.Item("QISYr") = QISYr
                drNew.Item("DueDate") = IIf(IsDateNull(DueDate), DBNull.Value, DueDate)
                drNew.Item("QISRecdDate") = IIf(IsDateNull(QISRecdDate), DBNull.Value, QISRecdDate)
                drNew.Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                drNew.Item("ActionTaken") = IIf(ActionTaken = 0, DBNull.Value, ActionTaken)
                drNew.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                drNew.Item("TrnDate") = IIf(IsDateNull(TrnDate), DBNull.Value, TrnDate)
                drNew.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                ' Authorised is always written, so 0 is stored as 0 and not as DBNull.
                drNew.Item("Authorised") = Authorised
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub


    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intMth As Integer, ByVal intYr As Integer) As Boolean
        Try
            Dim dtemp As New dQISTransaction
            rsMain = dtemp.GetRecord(dblAcNo, intMth, intYr)
            ' With no rows, the function returns the Boolean default of False and the properties
            ' stay unchanged.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                dtemp = Nothing
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dTemp As dQISTransaction


        Dim drNew As DataRow
        Try
            Dim WorkingDateOfHO As Object
            dTemp = New dQISTransaction
            WorkingDateOfHO = gWorkingDateOfHO()

            ' This branch also runs when rsMain is Nothing, which is the case after any earlier
            ' save. GetRecord(0, 0, 0) supplies the table's columns, and then a blank row is added
            ' to receive the properties.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0, 0, 0)

                drNew = rsMain.NewRow
                rsMain.Rows.Add(drNew)
            Else
                drNew = rsMain.Rows(0)
            End If

            ' Only an ordinary save stamps TrnDate with the head-office working date. A pass keeps
            ' the loaded TrnDate, and a reject keeps the Nothing that PassReject set.
            If Not blnPass And Not blnReject Then
                TrnDate = WorkingDateOfHO
            End If
            FillRs()
            InsertUpdateRecord = dTemp.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ' Runs whether the save succeeds or fails. It leaves the object with no loaded table
            ' and both flags clear.
            rsMain = Nothing
            blnPass = False
            blnReject = False
            dTemp = Nothing
        End Try
    End Function


    Public Function GetListForTransaction(ByVal dblAcNo As Double) As DataTable
        Dim dTemp As dQISTransaction
        Dim dtRecord As DataTable
        Dim vQtr As Object
        Dim vDt As Object
        dtRecord = Nothing
        Try
            dTemp = New dQISTransaction
            ' The working date comes from the branch that owns the account, not from the caller's
            ' branch.
            vDt = FetchWorkingDate(gBranchCode(dblAcNo))
            vQtr = GetQtrDate(vDt)
            dtRecord = dTemp.GetListForTransaction(dblAcNo, vQtr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTransaction", g_modName)
        Finally
            dTemp = Nothing
        End Try
        Return dtRecord
    End Function


    ''' <summary>
    ''' Returns the end date of the quarter that contains vDate, counting quarters from the day
    ''' after the previous year end. For a year ending on the last day of March, the first quarter
    ''' starts on the first of April. The candidates are then the last days of June, September and
    ''' December, and the year-end itself. The earliest candidate on or after vDate wins.
    ''' </summary>
    Private Function GetQtrDate(ByVal vDate As Object) As Object
        Dim vTkp, vThp, vNnp, v1KEnd As Object
        Dim BS As bBankParameters
        Dim blnModified As Boolean
        Try
            BS = New bBankParameters
            blnModified = BS.GetRecord
            With BS
                ' These two steps give the start of the financial year: one year before
                ' YearEndDate, plus one day.
                v1KEnd = DateAdd("yyyy", -1, .YearEndDate)
                v1KEnd = DateAdd("d", 1, v1KEnd)
                vTkp = DateAdd("m", 3, v1KEnd)
                vTkp = DateAdd("d", -1, vTkp)
                ' A vDate before the start of the year still matches here and returns the first
                ' quarter end.
                If CDate(vTkp) >= CDate(vDate) Then
                    GetQtrDate = vTkp
                    BS = Nothing
                    Exit Function
                End If
                vThp = DateAdd("m", 6, v1KEnd)
                vThp = DateAdd("d", -1, vThp)
                If CDate(vThp) >= CDate(vDate) Then
                    GetQtrDate = vThp
                    BS = Nothing
                    Exit Function
                End If
                vNnp = DateAdd("m", 9, v1KEnd)
                vNnp = DateAdd("d", -1, vNnp)
                If CDate(vNnp) >= CDate(vDate) Then
                    GetQtrDate = vNnp
                    BS = Nothing
                    Exit Function
                End If
                ' Reached when vDate falls after the third quarter end, including any date past
                ' YearEndDate.
                GetQtrDate = .YearEndDate
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetQtrDate", g_modName)
        End Try
    End Function


    Public Function GetListForAuthorisation(ByVal lngBranchcode As Long, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsTemp As DataTable
        Dim dTemp As dQISTransaction
        rsTemp = Nothing
        Try
            dTemp = New dQISTransaction
            ' pSpr is passed through unchanged and defaults to 0.
            rsTemp = dTemp.GetListForAuthorisation(lngBranchcode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        End Try
        Return rsTemp
    End Function

    Public Function PassReject(ByVal dblAcNo As Double, ByVal intMth As Integer, _
    ByVal intYr As Integer, ByVal iSpr As Long, ByVal intPassReject As TransactionPassRejectEnum) As Boolean
        Try
            ' If the record is not found, the function returns False and nothing is saved.
            PassReject = GetRecord(dblAcNo, intMth, intYr)
            If PassReject Then
                If intPassReject = TransactionPassRejectEnum.Pass Then
                    ' Passing records the supervisor and sets Authorised to 1. blnPass keeps the
                    ' existing TrnDate through the save.
                    Supervisor = iSpr
                    Authorised = 1
                    blnPass = True
                    PassReject = InsertUpdateRecord(DataUpdateEnum.Update)
                ElseIf intPassReject = TransactionPassRejectEnum.Reject Then
                    ' Rejecting clears the received date, remarks and transaction date but leaves
                    ' Authorised as it was. The empty Remarks is saved as DBNull.
                    QISRecdDate = Nothing
                    Remarks = ""
                    TrnDate = Nothing
                    blnReject = True
                    PassReject = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function


End Class
