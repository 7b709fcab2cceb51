' Business object for one loan-details transaction record, kept as a DataTable that the
' CBSData.dTrnLoanDetails data layer loads and saves. GetRecord fetches rows for a transaction
' date, daily number and branch, then copies the first row's columns into the properties through
' FillProperties. Callers set properties and call InsertUpdateRecord, which reloads or adds a row,
' copies the properties back with FillRs and passes the whole table to the data layer. rsMain and
' dr hold the state these methods share, so a table must exist before FillRs runs. RevertIntAppAmt
' works on its own, spreading an amount across an account's rows.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTrnLoanDetails : Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch, so wrapped errors show where
    ''' they came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnLoanDetails"
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the stored date is null; FillRs writes it back
    ''' unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarDailyAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarRecPrinciple As Decimal
    Private mvarRecInterest As Decimal
    Private mvarRecPenal As Decimal
    Private mvarRecCharges As Decimal
    Private mvarDuePrinciple As Decimal
    Private mvarDueInterest As Decimal
    Private mvarDuePenal As Decimal
    Private mvarDueCharges As Decimal
    Private mvarDueSilentCharges As Decimal
    Private mvarDueSilentInterest As Decimal
    Private mvarDueSilentPenal As Decimal
    Private mvarStatus As Short
    Private mvarPrinciple As Decimal
    Private mvarLateIntDue As Decimal
    Private mvarLateIntRec As Decimal
    Private mvarInsuranceChg As Decimal
    ''' <summary>
    ''' Table from the last GetRecord call, reused by InsertUpdateRecord; stays Nothing until a load
    ''' has run.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs fills; it is reassigned to rsMain.Rows(0) there.
    ''' </summary>
    Private dr As DataRow
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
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

    Public Property RecPrinciple() As Decimal
        Get
            RecPrinciple = mvarRecPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarRecPrinciple = Value
        End Set
    End Property

    Public Property RecInterest() As Decimal
        Get
            RecInterest = mvarRecInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarRecInterest = Value
        End Set
    End Property

    Public Property RecPenal() As Decimal
        Get
            RecPenal = mvarRecPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarRecPenal = Value
        End Set
    End Property

    Public Property RecCharges() As Decimal
        Get
            RecCharges = mvarRecCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarRecCharges = Value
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

    Public Property Principle() As Decimal
        Get
            Principle = mvarPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarPrinciple = Value
        End Set
    End Property

    Public Property DuePrinciple() As Decimal
        Get
            DuePrinciple = mvarDuePrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarDuePrinciple = Value
        End Set
    End Property

    Public Property DueInterest() As Decimal
        Get
            DueInterest = mvarDueInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarDueInterest = Value
        End Set
    End Property
    Public Property DuePenal() As Decimal
        Get
            DuePenal = mvarDuePenal
        End Get
        Set(ByVal Value As Decimal)
            mvarDuePenal = Value
        End Set
    End Property
    Public Property DueCharges() As Decimal
        Get
            DueCharges = mvarDueCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarDueCharges = Value
        End Set
    End Property
    Public Property DueSilentCharges() As Decimal
        Get
            DueSilentCharges = mvarDueSilentCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarDueSilentCharges = Value
        End Set
    End Property
    Public Property DueSilentInterest() As Decimal
        Get
            DueSilentInterest = mvarDueSilentInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarDueSilentInterest = Value
        End Set
    End Property
    Public Property DueSilentPenal() As Decimal
        Get
            DueSilentPenal = mvarDueSilentPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarDueSilentPenal = Value
        End Set
    End Property

    Public Property LateIntDue() As Decimal
        Get
            LateIntDue = mvarLateIntDue
        End Get
        Set(ByVal Value As Decimal)
            mvarLateIntDue = Value
        End Set
    End Property
    Public Property LateIntRec() As Decimal
        Get
            LateIntRec = mvarLateIntRec
        End Get
        Set(ByVal Value As Decimal)
            mvarLateIntRec = Value
        End Set
    End Property
    Public Property InsuranceChg() As Decimal
        Get
            InsuranceChg = mvarInsuranceChg
        End Get
        Set(ByVal Value As Decimal)
            mvarInsuranceChg = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads only the first row of rsMain, so the caller must make sure the table has at least one
    ''' row. Null numeric columns become 0 and a null TrnDate stays DBNull. Because IIf evaluates
    ''' both branches, each column is read twice; the Object result is converted to the property
    ''' type on assignment, such as Short for Status.
    ''' </summary>
    Private Sub FillProperties()
        Try
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), _
                        System.DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            DailyAuto = IIf(IsDBNull(rsMain.Rows(0).Item("DailyAuto")), _
                        0, rsMain.Rows(0).Item("DailyAuto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), _
                        0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), _
                        0, rsMain.Rows(0).Item("Acno"))
            Principle = IIf(IsDBNull(rsMain.Rows(0).Item("Principle")), _
                        0, rsMain.Rows(0).Item("Principle"))
            RecPrinciple = IIf(IsDBNull(rsMain.Rows(0).Item("RecPrinciple")), _
                        0, rsMain.Rows(0).Item("RecPrinciple"))
            RecInterest = IIf(IsDBNull(rsMain.Rows(0).Item("RecInterest")), _
                        0, rsMain.Rows(0).Item("RecInterest"))
            RecPenal = IIf(IsDBNull(rsMain.Rows(0).Item("RecPenal")), _
                        0, rsMain.Rows(0).Item("RecPenal"))
            RecCharges = IIf(IsDBNull(rsMain.Rows(0).Item("RecCharges")), _
                        0, rsMain.Rows(0).Item("RecCharges"))
            DuePrinciple = IIf(IsDBNull(rsMain.Rows(0).Item("DuePrinciple")), _
                        0, rsMain.Rows(0).Item("DuePrinciple"))
            DueInterest = IIf(IsDBNull(rsMain.Rows(0).Item("DueInterest")), _
                       0, rsMain.Rows(0).Item("DueInterest"))
            DuePenal = IIf(IsDBNull(rsMain.Rows(0).Item("DuePenal")), _
                       0, rsMain.Rows(0).Item("DuePenal"))
            DueCharges = IIf(IsDBNull(rsMain.Rows(0).Item("DueCharges")), _
                       0, rsMain.Rows(0).Item("DueCharges"))
            DueSilentInterest = IIf(IsDBNull(rsMain.Rows(0).Item("DueSilentInterest")), _
                       0, rsMain.Rows(0).Item("DueSilentInterest"))
            DueSilentPenal = IIf(IsDBNull(rsMain.Rows(0).Item("DueSilentPenal")), _
                       0, rsMain.Rows(0).Item("DueSilentPenal"))
            DueSilentCharges = IIf(IsDBNull(rsMain.Rows(0).Item("DueSilentCharges")), _
                       0, rsMain.Rows(0).Item("DueSilentCharges"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), _
                       0, rsMain.Rows(0).Item("Status"))
            LateIntDue = IIf(IsDBNull(rsMain.Rows(0).Item("LateIntDue")), _
                       0, rsMain.Rows(0).Item("LateIntDue"))
            LateIntRec = IIf(IsDBNull(rsMain.Rows(0).Item("LateIntRec")), _
                       0, rsMain.Rows(0).Item("LateIntRec"))
            InsuranceChg = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceChg")), _
                       0, rsMain.Rows(0).Item("InsuranceChg"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into the first row of rsMain, not into a row passed in. This is the
    ''' reverse of FillProperties for DailyAuto, BranchCode, Acno, LateIntDue and LateIntRec: a zero
    ''' there is stored as DBNull, and FillProperties reads it back as 0. For example, LateIntDue 0
    ''' becomes null in the row and loads again as 0. The other amounts are written as they are, so
    ''' a zero stays zero.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("TrnDate") = TrnDate
            dr.Item("DailyAuto") = IIf(DailyAuto = 0, System.DBNull.Value, DailyAuto)
            dr.Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
            dr.Item("Principle") = Principle
            dr.Item("RecPrinciple") = RecPrinciple
            dr.Item("RecInterest") = RecInterest
            dr.Item("RecPenal") = RecPenal
            dr.Item("RecCharges") = RecCharges
            dr.Item("DuePrinciple") = DuePrinciple
            dr.Item("DueInterest") = DueInterest
            dr.Item("DuePenal") = DuePenal
            dr.Item("DueCharges") = DueCharges
            dr.Item("DueSilentCharges") = DueSilentCharges
            dr.Item("DueSilentInterest") = DueSilentInterest
            dr.Item("DueSilentPenal") = DueSilentPenal
            dr.Item("Status") = Status
            dr.Item("LateIntDue") = IIf(LateIntDue = 0, System.DBNull.Value, LateIntDue)
            dr.Item("LateIntRec") = IIf(LateIntRec = 0, System.DBNull.Value, LateIntRec)
            dr.Item("InsuranceChg") = InsuranceChg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns a table with at least one row. In that case
    ''' the properties are refreshed from the first row. Otherwise the function ends with its
    ''' default False and leaves the properties as they were. rsMain is replaced either way.
    ''' </summary>
    Public Function GetRecord(ByVal vrTrnDate As Object, ByVal lgDailyAuto As Integer, ByVal lgBranchId As Integer) As Boolean
        Dim mDatAccess As CBSData.dTrnLoanDetails
        Try
            mDatAccess = New CBSData.dTrnLoanDetails
            ' The empty string is passed through unchanged as the fourth argument of the
            ' data-layer call.
            rsMain = mDatAccess.GetRecord(vrTrnDate, lgDailyAuto, lgBranchId, "")
            If Not rsMain Is Nothing Then
                ' A nonzero row count converts to True, so any row count of one or more enters
                ' this branch.
                If rsMain.Rows.Count Then
                    Call FillProperties()
                    GetRecord = True
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' Runs on success and on failure, so the data-access object is released whichever way
            ' the function ends.
            mDatAccess = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim mDatAccess As CBSData.dTrnLoanDetails
        Try
            Dim mFuncValue As Boolean
            mDatAccess = New CBSData.dTrnLoanDetails()
            ' Update mode always reloads by TrnDate, with 0 for the daily number and branch. When
            ' a row comes back, FillProperties runs too, so property values set before this call
            ' are replaced by the stored ones before FillRs copies them back. Insert mode reloads
            ' only when no table has been loaded yet.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Update Then GetRecord(TrnDate, 0, 0)
            ' The new row goes at the end of the table. FillRs then writes to Rows(0), and that is
            ' this new row only when the loaded table was empty.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            FillRs()        'Fill global table with designer variable values
            ' The whole table is handed over, so every row in rsMain reaches the data layer's save
            ' call, not just the one FillRs filled.
            mFuncValue = mDatAccess.InsertUpdateRecord(rsMain)
            Return mFuncValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            mDatAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Spreads decTrnAmt over the IntAppAmt of the account's rows, in the order the data layer
    ''' lists them. It always returns True unless an exception is thrown, and an empty list makes no
    ''' updates.
    ''' </summary>
    Public Function RevertIntAppAmt(ByVal dblacno As Double, ByVal decTrnAmt As Decimal) As Boolean
        Dim mDatAccess As CBSData.dTrnLoanDetails
        Dim i As Integer
        Dim rsTemp As DataTable
        Try
            mDatAccess = New CBSData.dTrnLoanDetails
            rsTemp = mDatAccess.GetListToRevertIntAppAmt(dblacno)
            For i = 0 To rsTemp.Rows.Count - 1
                ' A row whose IntAppAmt is below the remaining amount is reverted in full, and the
                ' remainder carries on to the next row. For example, with rows of 300 and 500 and
                ' an amount of 600, the first row reverts 300 and leaves 300. The second row is
                ' not below 300, so the else branch reverts 300 and sets the remainder to 0.
                If rsTemp.Rows(i).Item("IntAppAmt") < decTrnAmt Then
                    mDatAccess.UpdateRevertIntAppAmt(CDec(dblacno), rsTemp.Rows(i).Item("SerialNo"), rsTemp.Rows(i).Item("IntAppAmt"))
                    decTrnAmt = decTrnAmt - rsTemp.Rows(i).Item("IntAppAmt")
                Else
                    ' Reverts only what remains, and this ends the loop. If decTrnAmt starts at
                    ' zero or below and the first IntAppAmt is not below it, this line runs once
                    ' with that amount before the loop exits.
                    mDatAccess.UpdateRevertIntAppAmt(CDec(dblacno), rsTemp.Rows(i).Item("SerialNo"), CDec(decTrnAmt))
                    decTrnAmt = 0
                End If
                ' Stops once the amount is used up. If the amount is larger than the sum of all
                ' rows, the loop ends with a remainder that is never applied.
                If decTrnAmt <= 0 Then
                    Exit For
                End If
            Next i
            RevertIntAppAmt = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RevertIntAppAmt", g_modName)
        Finally
            ' Tests for Nothing because the data-layer call may have thrown before rsTemp was
            ' assigned.
            If Not rsTemp Is Nothing Then
                rsTemp.Rows.Clear()
                rsTemp.Clear()
                rsTemp.Dispose()
            End If
            mDatAccess = Nothing
        End Try
    End Function


End Class
