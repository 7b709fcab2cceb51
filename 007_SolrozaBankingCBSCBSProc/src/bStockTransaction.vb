' Keeps one stock-statement transaction in memory, loads and saves it through dStockTransaction,
' and on authorisation pushes its stock and drawing-power figures either to a limit account or to
' a customer security line. GetRecord fills the shared table rsMain and copies its first row into
' the private fields through FillProperties. InsertUpdateRecord copies the fields back with
' FillRs, saves the table and then re-reads the fields from it. PassReject ties these together: it
' loads a record, edits the fields for a pass or a reject, updates the linked limit or security
' line on a pass, and then saves. In update mode the record must first have been loaded into
' rsMain, and the list methods simply return tables from the data layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

Public Class bStockTransaction
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed, together with the method name, to LANVOVEXError in each Catch block of
    ''' this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bStockTransaction"

    Private mvarAuto As Integer
    Private mvarAcno As Double
    Private mvarBranchCode As Integer
    Private mvarSecurityCode As Short
    Private mvarStockMth As Short
    Private mvarStockYr As Integer
    Private mvarCustNo As Integer
    Private mvarLimitNo As Short
    Private mvarCustSecLineNo As Integer
    ''' <summary>
    ''' Object-typed date fields hold either a date or DBNull.Value, never a typed Nothing after a
    ''' load, because FillProperties maps a NULL column to DBNull.Value.
    ''' </summary>
    Private mvarDueDate As Object
    Private mvarStockValue As Decimal
    Private mvarStockDate As Object
    Private mvarDPEffectiveDate As Object
    Private mvarRemarks As String
    Private mvarMargin As Decimal
    Private mvarDrawingPower As Decimal
    Private mvarOperator As Integer
    Private mvarTrnDate As Object
    Private mvarSupervisor As Integer
    Private mvarAuthoDate As Object
    Private mvarAuthorised As Short
    Private mvarAgainstCustSecLine As Short
    Private mvarBookDebts As Decimal
    Private mvarCreditors As Decimal
    Private mvarBDMargin As Decimal
    Dim blnPass As Boolean
    Dim blnReject As Boolean
    ''' <summary>
    ''' Table from the last dStockTransaction.GetRecord call. Row 0 is the record that the
    ''' properties mirror, and FillProperties, FillRs and InsertUpdateRecord all rely on it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row currently being written. FillRs always resets it to rsMain.Rows(0), so on insert the row
    ''' added by InsertUpdateRecord is only the one written if the reloaded table holds no other
    ''' rows.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Maps the "Auto" column, which is the key GetRecord and PassReject look a record up by.
    ''' FillRs never writes it back, so the row keeps whatever Auto value the table already has.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityCode = Value
        End Set
    End Property

    Public Property StockMth() As Short
        Get
            StockMth = mvarStockMth
        End Get
        Set(ByVal Value As Short)
            mvarStockMth = Value
        End Set
    End Property

    Public Property StockYr() As Integer
        Get
            StockYr = mvarStockYr
        End Get
        Set(ByVal Value As Integer)
            mvarStockYr = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property DueDate() As Object
        Get
            DueDate = mvarDueDate
        End Get
        Set(ByVal Value As Object)
            mvarDueDate = Value
        End Set
    End Property

    Public Property StockValue() As Decimal
        Get
            StockValue = mvarStockValue
        End Get
        Set(ByVal Value As Decimal)
            mvarStockValue = Value
        End Set
    End Property

    Public Property StockDate() As Object
        Get
            StockDate = mvarStockDate
        End Get
        Set(ByVal Value As Object)
            mvarStockDate = Value
        End Set
    End Property

    Public Property DPEffectiveDate() As Object
        Get
            DPEffectiveDate = mvarDPEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarDPEffectiveDate = Value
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

    Public Property Margin() As Decimal
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal Value As Decimal)
            mvarMargin = Value
        End Set
    End Property

    Public Property DrawingPower() As Decimal
        Get
            DrawingPower = mvarDrawingPower
        End Get
        Set(ByVal Value As Decimal)
            mvarDrawingPower = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the "Operator" column. FillRs stores 0 as NULL, and FillProperties reads NULL back as
    ''' 0.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to 1 by PassReject on a pass and left unchanged on a reject. FillRs writes it literally,
    ''' so 0 is stored as 0 rather than NULL.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property LimitNo() As Short
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal Value As Short)
            mvarLimitNo = Value
        End Set
    End Property


    Public Property CustSecLineNo() As Integer
        Get
            CustSecLineNo = mvarCustSecLineNo
        End Get

        Set(ByVal value As Integer)
            mvarCustSecLineNo = Value
        End Set
    End Property

    Public Property AgainstCustSecLine() As Short
        Get
            AgainstCustSecLine = mvarAgainstCustSecLine
        End Get

        Set(ByVal value As Short)
            mvarAgainstCustSecLine = Value
        End Set
    End Property

    Public Property BookDebts() As Decimal
        Get
            BookDebts = mvarBookDebts
        End Get

        Set(ByVal value As Decimal)
            mvarBookDebts = Value
        End Set
    End Property


    Public Property Creditors() As Decimal
        Get
            Creditors = mvarCreditors
        End Get

        Set(ByVal value As Decimal)
            mvarCreditors = Value
        End Set
    End Property

    Public Property BDMargin() As Decimal
        Get
            BDMargin = mvarBDMargin
        End Get

        Set(ByVal value As Decimal)
            mvarBDMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies rsMain row 0 into the properties, turning NULL into 0 for numbers, "" for Remarks and
    ''' DBNull.Value for dates. With Option Strict Off, each IIf result is converted implicitly to
    ''' the property's type. If rsMain has no rows, Rows(0) throws and the error is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            SecurityCode = IIf(IsDBNull(rsMain.Rows(0).Item("SecurityCode")), 0, rsMain.Rows(0).Item("SecurityCode"))
            StockMth = IIf(IsDBNull(rsMain.Rows(0).Item("StockMth")), 0, rsMain.Rows(0).Item("StockMth"))
            StockYr = IIf(IsDBNull(rsMain.Rows(0).Item("StockYr")), 0, rsMain.Rows(0).Item("StockYr"))
            CustNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")), 0, rsMain.Rows(0).Item("CustNo"))
            DueDate = IIf(IsDBNull(rsMain.Rows(0).Item("DueDate")), DBNull.Value, rsMain.Rows(0).Item("DueDate"))
            StockValue = IIf(IsDBNull(rsMain.Rows(0).Item("StockValue")), 0, rsMain.Rows(0).Item("StockValue"))
            StockDate = IIf(IsDBNull(rsMain.Rows(0).Item("StockDate")), DBNull.Value, rsMain.Rows(0).Item("StockDate"))
            DPEffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("DPEffectiveDate")), DBNull.Value, rsMain.Rows(0).Item("DPEffectiveDate"))
            Remarks = IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks"))
            Margin = IIf(IsDBNull(rsMain.Rows(0).Item("Margin")), 0, rsMain.Rows(0).Item("Margin"))
            DrawingPower = IIf(IsDBNull(rsMain.Rows(0).Item("DrawingPower")), 0, rsMain.Rows(0).Item("DrawingPower"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            AuthoDate = IIf(IsDBNull(rsMain.Rows(0).Item("AuthoDate")), DBNull.Value, rsMain.Rows(0).Item("AuthoDate"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            LimitNo = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNo")), 0, rsMain.Rows(0).Item("LimitNo"))
            CustSecLineNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustSecLineNo")), 0, rsMain.Rows(0).Item("CustSecLineNo"))
            AgainstCustSecLine = IIf(IsDBNull(rsMain.Rows(0).Item("AgainstCustSecLine")), 0, rsMain.Rows(0).Item("AgainstCustSecLine"))
            BookDebts = IIf(IsDBNull(rsMain.Rows(0).Item("BookDebts")), 0, rsMain.Rows(0).Item("BookDebts"))
            Creditors = IIf(IsDBNull(rsMain.Rows(0).Item("Creditors")), 0, rsMain.Rows(0).Item("Creditors"))
            BDMargin = IIf(IsDBNull(rsMain.Rows(0).Item("BDMargin")), 0, rsMain.Rows(0).Item("BDMargin"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties for row 0. Most numeric fields and Remarks are stored as NULL when
    ''' they are zero or empty, so a StockValue of 0 is saved as NULL and reads back as 0.
    ''' Authorised, LimitNo, CustSecLineNo, AgainstCustSecLine, BookDebts, Creditors and BDMargin
    ''' are written literally, so 0 stays 0. DueDate is written unchanged.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)


            dr.Item("Acno") = IIf(Acno = 0.0#, DBNull.Value, Acno)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
            dr.Item("StockMth") = IIf(StockMth = 0, DBNull.Value, StockMth)
            dr.Item("StockYr") = IIf(StockYr = 0, DBNull.Value, StockYr)
            dr.Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            dr.Item("DueDate") = DueDate
            dr.Item("StockValue") = IIf(StockValue = 0, DBNull.Value, StockValue)
            ' Turns Nothing into DBNull.Value in the property itself as well as in the row. The
            ' same pattern is used for DPEffectiveDate, TrnDate and AuthoDate.
            If IsNothing(StockDate) OrElse IsDBNull(StockDate) Then StockDate = DBNull.Value
            dr.Item("StockDate") = StockDate
            If IsNothing(DPEffectiveDate) OrElse IsDBNull(DPEffectiveDate) Then DPEffectiveDate = DBNull.Value
            dr.Item("DPEffectiveDate") = DPEffectiveDate
            dr.Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            dr.Item("Margin") = IIf(Margin = 0, DBNull.Value, Margin)
            dr.Item("DrawingPower") = IIf(DrawingPower = 0, DBNull.Value, DrawingPower)
            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            If IsNothing(TrnDate) OrElse IsDBNull(TrnDate) Then TrnDate = DBNull.Value
            dr.Item("TrnDate") = TrnDate
            dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            If IsNothing(AuthoDate) OrElse IsDBNull(AuthoDate) Then AuthoDate = DBNull.Value
            dr.Item("AuthoDate") = AuthoDate
            dr.Item("Authorised") = Authorised
            dr.Item("LimitNo") = LimitNo
            dr.Item("CustSecLineNo") = CustSecLineNo
            dr.Item("AgainstCustSecLine") = AgainstCustSecLine
            dr.Item("BookDebts") = BookDebts
            dr.Item("Creditors") = Creditors
            dr.Item("BDMargin") = BDMargin
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the lookup yields at least one row. Otherwise the Boolean default
    ''' False is returned, but rsMain is still replaced by the empty result. InsertUpdateRecord
    ''' calls this with 0 to obtain the table that a new row is added to.
    ''' </summary>
    Public Function GetRecord(ByVal lngAuto As Integer) As Boolean

        Dim obj As dStockTransaction

        Try

            obj = New dStockTransaction

            rsMain = obj.GetRecord(lngAuto, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) _
        As Boolean
        Dim objData As dStockTransaction
        Dim blnTrans As Boolean
        Dim mWorkingDate As Object

        Try
            objData = New dStockTransaction
            mWorkingDate = FetchWorkingDate(BranchCode)

            ' A reload happens only for an insert or when nothing is loaded yet. An UPDATE
            ' therefore writes into the table from the caller's earlier GetRecord, so the
            ' properties must have been loaded, and then edited, on this same instance.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.INSERT Then
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Copy the properties into the row before saving. Values of zero or empty become NULL
            ' at this point.
            FillRs()
            blnTrans = objData.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save so that the properties mirror what the row now holds.
            FillProperties()
            If blnTrans Then

            End If
            ' Result of the data-layer save, and the value PassReject returns as well.
            Return blnTrans
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A single Double carries the account or customer number, and blnByCustNo is passed alongside
    ''' it. How the pair is interpreted, and how mWorkingDate is used, is up to dStockTransaction.
    ''' </summary>
    Public Function GetListForStockTrn(ByVal pAcno_CustNo As Double, ByVal blnByCustNo As Boolean, Optional ByVal mWorkingDate As Object = Nothing) As DataTable
        Dim objData As dStockTransaction
        Dim rsTrans As DataTable

        Try
            objData = New dStockTransaction

            rsTrans = objData.GetListForStockTrn(pAcno_CustNo, blnByCustNo, mWorkingDate)
            Return rsTrans

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForStockTrn", g_modName)
        Finally
            objData = Nothing
            rsTrans = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Loads the record by lgAuto and returns False when it is not found. On a pass it stamps
    ''' AuthoDate with the branch working date, sets the supervisor and Authorised, and updates
    ''' either the security line or the limit before the transaction itself is saved. On a reject it
    ''' clears the stock figures. Any other enum value saves the record unchanged. The returned
    ''' value comes from the final save only, because it overwrites the result of the limit or
    ''' security-line update.
    ''' </summary>
    Public Function PassReject(ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum, ByVal lgAuto As Integer, ByVal iSpr As Integer) As Boolean
        Dim blnTrans As Boolean
        Dim mWorkingDate As Object
        Try


            If GetRecord(lgAuto) = True Then

                If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.PASS Then
                    mWorkingDate = FetchWorkingDate(BranchCode)
                    AuthoDate = mWorkingDate
                    Supervisor = iSpr
                    Authorised = 1    'Authorisation Code for Passing Entry (-1 is using forr updating AccountMaster

                    ' Only the value 1 sends the figures to the customer security line. Any other
                    ' value, including 0, updates the limit account.
                    If AgainstCustSecLine = 1 Then
                        blnTrans = UpdateSecurityLineInfo()
                    Else
                        blnTrans = UpdateLimitInfo()
                    End If

                ElseIf intPassReject = Enums.EnumClass.TransactionPassRejectEnum.REJECT Then

                    ' Reject clears these fields, and FillRs then stores the zero or empty values
                    ' as NULL. Authorised, Supervisor and AuthoDate are not touched on this path.
                    TrnDate = DBNull.Value
                    DPEffectiveDate = DBNull.Value
                    DrawingPower = 0.0
                    Remarks = ""
                    StockValue = 0
                End If
                ' UPDATE mode reuses the rsMain loaded by GetRecord(lgAuto) above, so the edited
                ' properties land in that same row.
                blnTrans = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)
                Return blnTrans
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Loads the limit for Acno and LimitNo and compares DPEffectiveDate with the limit's
    ''' StockEffectiveDate, or with its EffectiveDate when StockEffectiveDate is NULL. The limit is
    ''' updated only when this transaction's date is strictly later. It returns True only when the
    ''' limit save succeeds; it returns False when the limit is missing or the date is not newer.
    ''' </summary>
    Private Function UpdateLimitInfo() As Boolean
        Dim objData      As bLimitAccount
        Dim objSecurity  As bSecurityData
        Dim objRS        As DataTable
        Dim dtEffectiveDate As DateTime

        Try
            objData = New bLimitAccount

            If objData.GetRecord(Acno, LimitNo) Then
                'Update LimitAccount
                ''Check Whether stock transaction effective date is grater than current effective date .
                ''If it is latest one then Utilised amount should be changed(automatically changed if acc. based)
                If Not IsDBNull(objData.StockEffectiveDate) Then
                    dtEffectiveDate = objData.StockEffectiveDate
                Else
                    dtEffectiveDate = objData.EffectiveDate
                End If

                ' An equal or earlier date leaves the limit untouched, so an older statement
                ' authorised late cannot overwrite newer figures. The comparison is late-bound
                ' because DPEffectiveDate is an Object.
                If DPEffectiveDate > dtEffectiveDate Then
                    objData.DrawingPower = DrawingPower
                    ' Net stock value: for example, StockValue 500000 plus BookDebts 200000 minus
                    ' Creditors 100000 gives 600000.
                    objData.StockValue = StockValue + BookDebts - Creditors
                    objData.StockEffectiveDate = DPEffectiveDate
                    ' The renewal date is set one month after DueDate, which is converted with
                    ' CDate and so must hold a date at this point.
                    objData.StockRenewalDate = CDate(DueDate).AddMonths(1)
                    objData.UpdateDirect = True
                    UpdateLimitInfo = objData.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)

                    ' Only limits whose SecurityBaseCode is 24 also get their security detail
                    ' values updated. Each detail below is looked up by branch, account, limit
                    ' number and two further keys, and it is written only when its lookup
                    ' succeeds, so a missing detail is skipped without error. The results of these
                    ' saves do not affect the return value.
                    If objData.SecurityBaseCode = 24 Then

                        objSecurity = New bSecurityData
                        If objSecurity.GetRecord(objData.BranchCode, objData.Acno, objData.LimitNumber, 1, 1) Then
                            objSecurity.ValueD = StockDate
                            objSecurity.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)
                        End If

                        If objSecurity.GetRecord(objData.BranchCode, objData.Acno, objData.LimitNumber, 1, 2) Then
                            objSecurity.ValueN = BookDebts
                            objSecurity.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)
                        End If

                        If objSecurity.GetRecord(objData.BranchCode, objData.Acno, objData.LimitNumber, 1, 3) Then
                            objSecurity.ValueN = Creditors
                            objSecurity.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)
                        End If


                        ' Key 99 receives the same net figure that was stored as the limit's
                        ' StockValue.
                        If objSecurity.GetRecord(objData.BranchCode, objData.Acno, objData.LimitNumber, 1, 99) Then
                            objSecurity.ValueN = StockValue + BookDebts - Creditors
                            objSecurity.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)
                        End If

                        ' The details keyed 91 (gross StockValue) and 90 (BDMargin) are updated
                        ' only when GetBankNature returns 20.
                        If GetBankNature() = 20 Then

                            If objSecurity.GetRecord(objData.BranchCode, objData.Acno, objData.LimitNumber, 1, 91) Then
                                objSecurity.ValueN = StockValue
                                objSecurity.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)
                            End If

                            If objSecurity.GetRecord(objData.BranchCode, objData.Acno, objData.LimitNumber, 1, 90) Then
                                objSecurity.ValueN = BDMargin
                                objSecurity.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.UPDATE)
                            End If

                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLimit", g_modName)
        Finally
            objData = Nothing
            objRS = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Loads the customer security line for CustNo and CustSecLineNo and overwrites its
    ''' SecurityValue and DrawingPower. There is no date comparison on this path. SecurityValue
    ''' takes the gross StockValue, without adding BookDebts or subtracting Creditors as the limit
    ''' path does. It returns False when no line is found, otherwise the result of the save.
    ''' </summary>
    Private Function UpdateSecurityLineInfo() As Boolean
        Dim objData As dCustomerSecurityMaster
        Dim objRS As DataTable

        Try

            objData = New dCustomerSecurityMaster

            objRS = objData.GetRecord(CustNo, CustSecLineNo, "", Nothing)
            If objRS.Rows.Count > 0 Then
                objRS.Rows(0).Item("SecurityValue") = StockValue
                objRS.Rows(0).Item("DrawingPower") = DrawingPower
                UpdateSecurityLineInfo = objData.InsertUpdateRecord(objRS)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSecurityLineInfo", g_modName)
        Finally
            objData = Nothing
            objRS = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Takes no arguments and returns whatever table dStockTransaction produces. On failure it
    ''' reports through LANVOVEXError under the name "GetListForStockTrn".
    ''' </summary>
    Public Function GetListForLimitStockTrans() As DataTable
        Dim objData As dStockTransaction
        Dim rsTrans As DataTable


        Try
            objData = New dStockTransaction

            rsTrans = objData.GetListForLimitStockTrans
            Return rsTrans

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForStockTrn", g_modName)
        Finally
            objData = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Passes the account range straight to dStockTransaction and returns its table. How the bounds
    ''' are applied, and whether they are inclusive, is decided in the data layer.
    ''' </summary>
    Public Function GetListForStockGenerate(ByVal mFromAcno As Double, ByVal mToAcno As Double) As DataTable
        Dim objData As dStockTransaction
        Dim rsTrans As DataTable
        Try
            objData = New dStockTransaction
            rsTrans = objData.GetListForStockGenerate(mFromAcno, mToAcno)
            Return rsTrans
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForStockGenerate", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

End Class
