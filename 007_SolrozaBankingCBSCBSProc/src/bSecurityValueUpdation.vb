' Loads, edits and saves one security value revision for a loan account limit, and approves or
' rejects it. A lookup through GetRecord or GetValuationRecord pulls a table from the
' CBSData.dSecurityValueUpdation layer into rsMain and copies its first row into the properties.
' Callers change the properties, and the save methods copy them back into that row with FillRs
' before handing the whole table to the data layer. PassReject uses this flow to load a revision
' and mark it authorised or rejected; on approval it also moves the value difference into the
' limit account and the security data. rsMain and dr are shared by every method, so a save either
' uses the table from an earlier lookup or runs a lookup itself from the current properties.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bSecurityValueUpdation
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSecurityValueUpdation"

    Private mvarAcno As Double
    Private mvarBranchCode As Integer
    Private mvarBatchId As Integer
    Private mvarLimitNo As Integer
    Private mvarSecurityType As String
    Private mvarSecuritySrNo As Integer
    Private mvarOldValue As String
    Private mvarNewValue As String
    Private mvarAuthorised As Integer
    ''' <summary>
    ''' Holds a Date or DBNull.Value. FillProperties stores DBNull.Value here for a null column, and
    ''' FillRs writes it back unchanged because IsNothing is False for DBNull, so a null date stays
    ''' null across a load and a save.
    ''' </summary>
    Private mvarAuthorisedDate As Object
    Private mvarStatus As Integer
    Private mvarTerminalId As Integer
    Private mvarOperatorID As String
    Private mvarSupervisor As String
    Private mvarValutionCharge As Decimal
    Private mvarValuerName As String
    ''' <summary>
    ''' Like mvarAuthorisedDate, this holds either a Date or DBNull.Value after a load.
    ''' </summary>
    Private mvarValuationDate As Object
    Private mvarRemarks As String
    Private mvarNewValutionAmount As Decimal

    ''' <summary>
    ''' Table from the last lookup. FillProperties and FillRs only touch its first row, so the class
    ''' works on one record at a time.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Current row. FillProperties and FillRs reset it to Rows(0), and the insert paths point it at
    ''' the new row before that row is added.
    ''' </summary>
    Private dr As DataRow
    Private ErrorStr As String
    Public strError As String

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal value As Integer)
            mvarBatchId = value
        End Set
    End Property

    Public Property LimitNo() As Integer
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal value As Integer)
            mvarLimitNo = value
        End Set
    End Property
    Public Property SecurityType() As String
        Get
            SecurityType = mvarSecurityType
        End Get
        Set(ByVal value As String)
            mvarSecurityType = value
        End Set
    End Property
    Public Property SecuritySrNo() As Integer
        Get
            SecuritySrNo = mvarSecuritySrNo
        End Get
        Set(ByVal value As Integer)
            mvarSecuritySrNo = value
        End Set
    End Property
    Public Property OldValue() As String
        Get
            OldValue = mvarOldValue
        End Get
        Set(ByVal value As String)
            mvarOldValue = value
        End Set
    End Property
    Public Property NewValue() As String
        Get
            NewValue = mvarNewValue
        End Get
        Set(ByVal value As String)
            mvarNewValue = value
        End Set
    End Property
    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Integer)
            mvarAuthorised = value
        End Set
    End Property

    Public Property AuthorisedDate() As Object
        Get
            AuthorisedDate = mvarAuthorisedDate
        End Get
        Set(ByVal value As Object)
            mvarAuthorisedDate = value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property
    Public Property TerminalId() As Integer
        Get
            TerminalId = mvarTerminalId
        End Get
        Set(ByVal value As Integer)
            mvarTerminalId = value
        End Set
    End Property
    Public Property OperatorID() As String
        Get
            OperatorID = mvarOperatorID
        End Get
        Set(ByVal value As String)
            mvarOperatorID = value
        End Set
    End Property
    Public Property Supervisor() As String
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As String)
            mvarSupervisor = value
        End Set
    End Property
    Public Property ValutionCharge() As Decimal
        Get
            ValutionCharge = mvarValutionCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarValutionCharge = Value
        End Set
    End Property
    Public Property ValuerName() As String
        Get
            ValuerName = mvarValuerName
        End Get
        Set(ByVal Value As String)
            mvarValuerName = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    Public Property ValuationDate() As Object
        Get
            ValuationDate = mvarValuationDate
        End Get
        Set(ByVal Value As Object)
            mvarValuationDate = Value
        End Set
    End Property
    Public Property NewValutionAmount() As Decimal
        Get
            NewValutionAmount = mvarNewValutionAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNewValutionAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties and turns nulls into 0, empty text or
    ''' DBNull.Value. It needs at least one row; otherwise Rows(0) throws and the error is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)

            Acno = IIf(IsDBNull(dr.Item("Acno")), 0, dr.Item("Acno"))
            BranchCode = IIf(IsDBNull(dr.Item("BranchCode")), 0, dr.Item("BranchCode"))
            BatchId = IIf(IsDBNull(dr.Item("BatchId")), 0, dr.Item("BatchId"))
            LimitNo = IIf(IsDBNull(dr.Item("LimitNo")), 0, dr.Item("LimitNo"))
            ' A null SecurityType becomes the text "0", because the property converts the 0 to
            ' String.
            SecurityType = IIf(IsDBNull(dr.Item("SecurityType")), 0, dr.Item("SecurityType"))
            SecuritySrNo = IIf(IsDBNull(dr.Item("SecuritySrNo")), 0, dr.Item("SecuritySrNo"))
            OldValue = IIf(IsDBNull(dr.Item("OldValue")), "", dr.Item("OldValue"))
            NewValue = IIf(IsDBNull(dr.Item("NewValue")), "", dr.Item("NewValue"))
            Authorised = IIf(IsDBNull(dr.Item("Authorised")), 0, dr.Item("Authorised"))
            AuthorisedDate = IIf(IsDBNull(dr.Item("AuthorisedDate")), DBNull.Value, dr.Item("AuthorisedDate"))
            Status = IIf(IsDBNull(dr.Item("Status")), 0, dr.Item("Status"))
            TerminalId = IIf(IsDBNull(dr.Item("TerminalId")), 0, dr.Item("TerminalId"))
            ' The column names differ from the property names here and for ValutionAmount below.
            OperatorID = IIf(IsDBNull(dr.Item("Operator")), "", dr.Item("Operator"))
            Supervisor = IIf(IsDBNull(dr.Item("Supervisor")), "", dr.Item("Supervisor"))
            ValutionCharge = IIf(IsDBNull(dr.Item("ValutionCharge")), 0, dr.Item("ValutionCharge"))
            ValuerName = IIf(IsDBNull(dr.Item("ValuerName")), "", dr.Item("ValuerName"))
            Remarks = IIf(IsDBNull(dr.Item("Remarks")), "", dr.Item("Remarks"))
            ValuationDate = IIf(IsDBNull(dr.Item("ValuationDate")), DBNull.Value, dr.Item("ValuationDate"))
            NewValutionAmount = IIf(IsDBNull(dr.Item("ValutionAmount")), 0, dr.Item("ValutionAmount"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties and writes the properties into row 0. Where a test picks
    ''' 0 for 0, the value just passes through. The real substitutions are on text: an empty
    ''' SecurityType, OperatorID or Supervisor is stored as 0, and an empty ValuerName or Remarks is
    ''' stored as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr.Item("Acno") = IIf(Acno = 0, 0, Acno)
            dr.Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
            dr.Item("BatchId") = IIf(BatchId = 0, 0, BatchId)
            dr.Item("LimitNo") = IIf(LimitNo = 0, 0, LimitNo)
            ' An empty SecurityType is saved as 0 and later reads back as "0", not as empty text.
            dr.Item("SecurityType") = IIf(SecurityType = "", 0, SecurityType)
            dr.Item("SecuritySrNo") = IIf(SecuritySrNo = 0, 0, SecuritySrNo)
            dr.Item("OldValue") = IIf(OldValue = "", "", OldValue)
            dr.Item("NewValue") = IIf(NewValue = "", "", NewValue)
            dr.Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
            dr.Item("AuthorisedDate") = IIf(IsNothing(AuthorisedDate), DBNull.Value, AuthorisedDate)
            dr.Item("Status") = IIf(Status = 0, 0, Status)
            dr.Item("TerminalId") = IIf(TerminalId = 0, 0, TerminalId)
            dr.Item("Operator") = IIf(OperatorID = "", 0, OperatorID)
            dr.Item("Supervisor") = IIf(Supervisor = "", 0, Supervisor)
            dr.Item("ValutionCharge") = IIf(ValutionCharge = 0, 0, ValutionCharge)
            dr.Item("ValuerName") = IIf(ValuerName = "", DBNull.Value, ValuerName)
            dr.Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            dr.Item("ValuationDate") = IIf(IsNothing(ValuationDate), DBNull.Value, ValuationDate)
            dr.Item("ValutionAmount") = IIf(NewValutionAmount = 0, 0, NewValutionAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the table for this branch, account and limit, even when that table is
    ''' empty. It returns True only when rows came back, after filling the properties from the first
    ''' row. With no rows, the properties keep their earlier values and the result is False.
    ''' </summary>
    Public Function GetRecord(ByRef BranchID As Integer, ByRef pAcno As Double, ByRef pLimitNo As Integer) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dSecurityValueUpdation
        Try
            rsTemp = New CBSData.dSecurityValueUpdation
            rsMain = rsTemp.GetRecord(BranchID, pAcno, pLimitNo, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dSecurityValueUpdation
        Try
            ErrorStr = ""
            rsTemp = New CBSData.dSecurityValueUpdation

            ' With no table loaded, this loads one from the current BranchCode, Acno and LimitNo
            ' so FillRs has a row to overwrite. In update mode, if this lookup finds nothing,
            ' FillRs fails on Rows(0).
            If rsMain Is Nothing Then GetRecord(BranchCode, Acno, LimitNo)

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The insert path needs this lookup to leave rsMain empty, so that the added row
                ' becomes Rows(0), the row FillRs fills. If the lookup returned rows,
                ' FillProperties would overwrite the properties and FillRs would write into the
                ' existing row.
                GetRecord(0, 0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()

            InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after a successful save so the properties match the row as it stands
            ' after the data layer call.
            If InsertUpdateRecord = True Then FillProperties()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty table, when the branch has no rows, so callers must test for
    ''' Nothing. Clearing rs in Finally does not affect the table already assigned as the result.
    ''' </summary>
    Public Function GetList(ByRef BranchCode As Integer) As DataTable
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dSecurityValueUpdation
        Dim rs As DataTable
        Try
            rsTemp = New CBSData.dSecurityValueUpdation
            rs = rsTemp.GetList(BranchCode)
            If rs.Rows.Count Then
                GetList = rs
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            rsTemp = Nothing
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects the revision for an account limit on behalf of supervisor pSpr. It
    ''' returns True only when the revision row is saved; on a failure path it returns False and
    ''' leaves a message ending in "|" in strError. A pntPassReject that is neither Pass nor Reject
    ''' returns False with no message.
    ''' </summary>
    Public Function PassReject(ByVal pSpr As Integer, ByVal pAcNo As Double, ByVal pntPassReject As TransactionPassRejectEnum, ByVal pLimitNo As Integer, ByVal pBranchCode As Integer, ByVal mSecCode As Integer) As Boolean
        Dim rsData As CBSData.dSecurityData
        Dim mLimitAmount As Decimal
        Try
            If GetRecord(pBranchCode, pAcNo, pLimitNo) Then
                ' pSpr is stored as text, so 15 becomes "15", and is compared with the operator
                ' saved on the revision. A match stops here with Msg0026 before anything is
                ' written.
                Supervisor = pSpr
                If Supervisor = OperatorID Then
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") & "|"
                    Exit Function
                End If
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    AuthorisedDate = Now
                    Authorised = 1
                    Supervisor = pSpr
                    ' The revision row is saved first, and the limit and security updates below
                    ' run only after that save succeeds.
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        Dim objLimit As New bLimitAccount
                        If objLimit.GetRecord(pAcNo, pLimitNo) Then
                            ' OldValue and NewValue are strings, so VB converts them to numbers
                            ' here. Amount 100000 with old "50000" and new "65000" becomes 115000.
                            ' Text that is not numeric throws, and PassReject rethrows it through
                            ' LANVOVEXError after the revision row is already saved as authorised.
                            objLimit.Amount = objLimit.Amount + mvarNewValue - mvarOldValue
                            objLimit.StockValue = objLimit.StockValue + mvarNewValue - mvarOldValue
                            ' Drawing power is the new stock value less its margin share plus
                            ' 0.005, capped at the already adjusted limit amount when that amount
                            ' is nonzero. StockValue 200000 with MarginPercentage 0.25 gives
                            ' 200000 - 50000.005 = 149999.995. With Amount 120000 it becomes
                            ' 120000, and with Amount 0 the cap is skipped.
                            mLimitAmount = objLimit.StockValue - (objLimit.StockValue * objLimit.MarginPercentage + 0.005)
                            If mLimitAmount > objLimit.Amount And objLimit.Amount <> 0 Then mLimitAmount = objLimit.Amount
                            objLimit.DrawingPower = mLimitAmount
                            ' The Boolean result of this save does not feed into what PassReject
                            ' returns.
                            objLimit.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                        ' Runs whether or not the limit account was found, and writes the new
                        ' value into the security data chosen by mSecCode.
                        rsData = New CBSData.dSecurityData
                        rsData.UpdateSecurityValue(mvarNewValue, pAcNo, pLimitNo, mSecCode)
                        PassReject = True
                    Else
                        strError = "Error While Passing The Record" & "|"
                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    ' A rejection only sets Status to 9 on the revision. Authorised, the limit
                    ' account and the security data are left as they were.
                    Status = 9
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        PassReject = True
                    Else
                        strError = "Error While Passing The Record" & "|"
                    End If
                End If

            Else
                ' Reached when no revision exists for this branch, account and limit.
                strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Works like GetRecord but looks up by security type instead of limit number, through the data
    ''' layer's valuation query. rsMain is replaced even when the result is empty.
    ''' </summary>
    Public Function GetValuationRecord(ByRef BranchID As Integer, ByRef pAcno As Double, ByRef pSecurityType As Integer) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dSecurityValueUpdation
        Try
            rsTemp = New CBSData.dSecurityValueUpdation
            rsMain = rsTemp.GetValuationRecord(BranchID, pAcno, pSecurityType, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetValuationRecord = True
            Else
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValuationRecord", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Valuation counterpart of InsertUpdateRecord. It saves through the same data layer
    ''' InsertUpdateRecord call, so both kinds of record share the column mapping in FillRs.
    ''' </summary>
    Public Function InsertUpdateValuationRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dSecurityValueUpdation
        Try
            ErrorStr = ""
            rsTemp = New CBSData.dSecurityValueUpdation

            ' SecurityType is text and is converted to Integer for this lookup, so non-numeric
            ' text throws here.
            If rsMain Is Nothing Then GetValuationRecord(BranchCode, Acno, SecurityType)

            If UpdateMode = DataUpdateEnum.Insert Then
                ' As in InsertUpdateRecord, the new row becomes Rows(0) only if this lookup leaves
                ' rsMain empty.
                GetValuationRecord(0, 0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()

            InsertUpdateValuationRecord = rsTemp.InsertUpdateRecord(rsMain)
            ' Refreshes the properties from row 0 after a successful save.
            If InsertUpdateValuationRecord = True Then FillProperties()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateValuationRecord", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

End Class
